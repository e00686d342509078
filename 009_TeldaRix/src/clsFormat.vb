Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<ComClass(clsFormat.ClassId, clsFormat.InterfaceId, clsFormat.EventsId), ComVisible(True)>
Public Class clsFormat

#Region "COM GUIDs"
    Public Const ClassId As String = "BE0AF3AF-E9FB-4134-9B69-DFC387C0CB2A"
    Public Const InterfaceId As String = "C577CA78-534C-437C-B0CF-51BC5169E014"
    Public Const EventsId As String = "251F102A-4561-46D8-85E6-178C56439D70"
#End Region


    ''' <summary>
    ''' Versuch die überall eigenen Zehner/Tausender-(1000er) Trenn-Zeichen zu vereinheitlichen !
    ''' unterstützt können nur dot(.) oder comma(,)
    ''' </summary>
    ''' <param name="objNo">Der zu formatierende numerische Wert</param>
    ''' <param name="strDecSepChar">Dezimaltrennzeichen 'dot(.)' or 'comma(,)' </param>
    ''' <param name="intDigits">Dezimalanzahl</param>
    ''' <param name="strRetOnError">Standard = "$ERROR$" Setzen wenn die strRetOnError andere Values enthalten soll</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Public Shared Function FormatNumberXDigits(ByVal objNo As Object, Optional ByVal strDecSepChar As String = ".", Optional ByVal intDigits As Integer = 2, Optional ByVal strRetOnError As String = "$ERROR$") As String
        Try
            Return Replace(Replace(FormatNumber(objNo, intDigits, TriState.True, TriState.False, TriState.False), ",", ".", 1, , CompareMethod.Binary), ".", strDecSepChar, 1, , CompareMethod.Binary)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return strRetOnError
        End Try
    End Function

    ''' <summary>
    ''' Versuch die überall eigenen Zehner/Tausender-(1000er) Trenn-Zeichen zu vereinheitlichen ! GIBT ES ALS <see cref="FormatNumberXDigits"/>
    ''' unterstützt können nur Punkt(.) oder Komma(,)
    ''' </summary>
    ''' <param name="objNo">Der zu formatierende numerische Wert</param>
    ''' <param name="strDecSepChar">Dezimaltrennzeichen 'Dot(.)' or 'Komma(,)' </param>
    ''' <param name="intDigits">Dezimalanzahl</param>
    ''' <param name="strRetOnError">Standard = "$ERROR$" Setzen wenn die strRetOnError andere Values enthalten soll</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComVisible(True)>
    Public Function FormatNumberXDigitsCOM(ByVal objNo As Object, Optional ByVal strDecSepChar As String = ".", Optional ByVal intDigits As Integer = 2, Optional ByVal strRetOnError As String = "$ERROR$") As String
        Try
            Return FormatNumberXDigits(objNo, strDecSepChar, intDigits, strRetOnError) 'Beim COM-Prepaid dieses Funktionen-Mapping auch beachten!
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return strRetOnError
        End Try
    End Function
End Class
