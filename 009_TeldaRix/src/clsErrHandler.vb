Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Zentrale Fehlerbehandlung: zeigt, speichert oder reicht eine Exception weiter, je nach ExHandlingModeEnum.
''' Verlangt der OK-Protection-Level einen Code, erscheint frmErrorDisplay, das sich erst nach Eingabe des Codes schließen lässt, sonst eine MessageBox.
''' </summary>
<ComVisible(False)>
Public Class clsErrHandler

    ''' <summary>
    ''' Art der Fehlerbehandlung. Namen aus anderen Versionen haben den Wert des Verhaltens, das sie meinen:
    ''' Ignore (nichts anzeigen), Show (anzeigen und weiter), ShowAndReThrow, ReThrow (nur weiterreichen), Store (merken und weiter).
    ''' </summary>
    Public Enum ExHandlingModeEnum
        Ignore = 0
        Show = 1
        ShowAndReThrow = 2
        ReThrow = 3
        Store = 4

        ErrorToExceptDataAndIgnore = Ignore

        Display = Show
        DisplayErr = Show
        DisplayMessage = Show
        DisplayMsgBox = Show
        ErrDisplay = Show
        ErrMsgBox = Show
        EX_EXCEPTION_WITH_STACKTRACE_MSGBOX = Show
        LogAndShow = Show
        MsgChatOnly = Show
        MSGBOXEX = Show
        NoErrorHandling = Show
        Normal = Show
        ShowError = Show
        ShowMessage = Show
        ShowMessageBoxNonOkDetailed = Show
        ShowMsg = Show
        ErrHILAndContinue = Show

        ShowMsgAndReThrow = ShowAndReThrow
        NotifyThrowAndStoreException = ShowAndReThrow

        ThrowEx = ReThrow
        ThrowExc = ReThrow
        Throw2Caller = ReThrow
        ExcepUp = ReThrow

        StoreMsgAndException = Store
    End Enum

    Private Shared _LastException As Exception = Nothing

    ''' <summary>
    ''' die zuletzt behandelte Exception (auch bei Store und Ignore)
    ''' </summary>
    Public Shared ReadOnly Property LastException As Exception
        Get
            Return _LastException
        End Get
    End Property

    ''' <summary>
    ''' Behandelt eine Exception.
    ''' </summary>
    ''' <param name="ex">die Exception</param>
    ''' <param name="strInfo">Zusatzinfo, wird der Meldung vorangestellt und in ex.Data abgelegt</param>
    ''' <param name="intExHandlingMode">Art der Behandlung</param>
    ''' <param name="intOkProtectionLevel">&gt; NoProtection: frmErrorDisplay mit OK-Protection-Code</param>
    ''' <param name="strRet">erhält die Fehlermeldung</param>
    ''' <param name="strTitle">Fenstertitel</param>
    ''' <param name="blnWithStackTrace">Stacktrace in der Meldung</param>
    Public Shared Sub DisplayError(ByVal ex As Exception,
                                   Optional ByVal strInfo As String = "",
                                   Optional ByVal intExHandlingMode As ExHandlingModeEnum = ExHandlingModeEnum.Show,
                                   Optional ByVal intOkProtectionLevel As clsEnums.OkProtectionLevelEnum = clsEnums.OkProtectionLevelEnum.NoProtection,
                                   Optional ByRef strRet As String = "",
                                   Optional ByVal strTitle As String = "Error-Display",
                                   Optional ByVal blnWithStackTrace As Boolean = True)
        If ex Is Nothing Then Return
        _LastException = ex
        If Not String.IsNullOrEmpty(strInfo) Then
            Dim strKey As String = "Info"
            Dim i As Integer = 1
            While ex.Data.Contains(strKey)
                i += 1
                strKey = "Info" & i.ToString
            End While
            ex.Data.Add(strKey, strInfo)
        End If
        strRet = If(String.IsNullOrEmpty(strInfo), "", strInfo & vbNewLine) & ex.Message

        Select Case intExHandlingMode
            Case ExHandlingModeEnum.Ignore, ExHandlingModeEnum.Store
                Return
            Case ExHandlingModeEnum.ReThrow
                Throw ex
            Case Else
                ShowError(ex, strInfo, intOkProtectionLevel, strTitle, blnWithStackTrace)
                If intExHandlingMode = ExHandlingModeEnum.ShowAndReThrow Then Throw ex
        End Select
    End Sub

    Private Shared Sub ShowError(ex As Exception, strInfo As String, intOkProtectionLevel As clsEnums.OkProtectionLevelEnum, strTitle As String, blnWithStackTrace As Boolean)
        Dim strMsg As String = If(String.IsNullOrEmpty(strInfo), "", strInfo & vbNewLine & vbNewLine) & ex.Message
        Dim sbDetailed As New StringBuilder(ex.GetType.FullName & ": " & ex.Message)
        Dim exInner As Exception = ex.InnerException
        While exInner IsNot Nothing
            sbDetailed.Append(vbNewLine & "---> " & exInner.GetType.FullName & ": " & exInner.Message)
            exInner = exInner.InnerException
        End While
        If blnWithStackTrace Then sbDetailed.Append(vbNewLine & ex.StackTrace)
        Dim strData As String = GetExDataAsString(ex)
        If strData.Length > 0 Then sbDetailed.Append(vbNewLine & strData)

        If intOkProtectionLevel > clsEnums.OkProtectionLevelEnum.NoProtection Then
            Dim frm As New frmErrorDisplay
            frm.Text = strTitle
            frm.ExceptionObj = ex
            frm.OkProtectionLevel = intOkProtectionLevel
            frm.OkProtectionCode = CreateOkProtectionCode(intOkProtectionLevel)
            frm.txtErrorString.Text = strMsg
            frm.txtErrorStringDetailed.Text = sbDetailed.ToString
            frm.btnOK.Enabled = False
            frm.ShowDialog()
            frm.Dispose()
        Else
            MsgBox(strMsg & If(blnWithStackTrace, vbNewLine & vbNewLine & sbDetailed.ToString, ""), MsgBoxStyle.Critical, strTitle)
        End If
    End Sub

    ''' <summary>
    ''' Zufallscode, den der Benutzer vor dem Schließen von frmErrorDisplay abtippen muss: 1-3 Ziffern bzw. 4-5 Zeichen.
    ''' </summary>
    Private Shared Function CreateOkProtectionCode(intLevel As clsEnums.OkProtectionLevelEnum) As String
        Const conDigits As String = "0123456789"
        Const conChars As String = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789"
        Dim rnd As New Random
        Dim intLen As Integer
        Dim strPool As String = conDigits
        Select Case intLevel
            Case clsEnums.OkProtectionLevelEnum.OneDigit : intLen = 1
            Case clsEnums.OkProtectionLevelEnum.TwoDigits : intLen = 2
            Case clsEnums.OkProtectionLevelEnum.ThreeDigits : intLen = 3
            Case clsEnums.OkProtectionLevelEnum.FourCharCode : intLen = 4 : strPool = conChars
            Case Else : intLen = 5 : strPool = conChars
        End Select
        Dim sb As New StringBuilder
        For i As Integer = 1 To intLen
            sb.Append(strPool(rnd.Next(strPool.Length)))
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Inhalt von ex.Data (auch der inneren Exceptions) als Text, eine Zeile je Eintrag "Schlüssel: Wert".
    ''' </summary>
    Public Shared Function GetExDataAsString(ByVal ex As Exception) As String
        Dim sb As New StringBuilder
        Dim exCur As Exception = ex
        While exCur IsNot Nothing
            For Each de As DictionaryEntry In exCur.Data
                sb.Append(Convert.ToString(de.Key) & ": " & Convert.ToString(de.Value) & vbNewLine)
            Next
            exCur = exCur.InnerException
        End While
        Return sb.ToString.TrimEnd
    End Function

End Class
