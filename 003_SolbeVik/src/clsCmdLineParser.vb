Imports System.Collections.ObjectModel

''' <summary>
''' Reads command line arguments of the form Name=Value (e.g. ExpDfn=C:\dfn.xml Run=true).
''' Names are compared without regard to case; a later argument with the same name wins.
''' </summary>
Public Class clsCmdLineParser

    Private _Params As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub ParseArguments(ByVal args As ReadOnlyCollection(Of String))
        _Params.Clear()
        For Each strArg As String In args
            Dim intPos As Integer = strArg.IndexOf("="c)
            If intPos > 0 Then
                _Params(strArg.Substring(0, intPos).Trim) = strArg.Substring(intPos + 1).Trim
            Else
                ' An argument without a value counts as a given switch with an empty value.
                _Params(strArg.Trim) = ""
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the value of the named argument, or strDefault ("" unless given) when it is absent.
    ''' </summary>
    Public Function GetParamValueByName(ByVal strName As String, Optional ByVal strDefault As String = "") As String
        Dim strValue As String = Nothing
        If _Params.TryGetValue(strName, strValue) Then
            Return strValue
        End If
        Return strDefault
    End Function

End Class
