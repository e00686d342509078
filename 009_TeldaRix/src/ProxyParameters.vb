' Holds proxy connection settings for COM callers. Setting UserPwd to the marker "$DIALOG$" (in
' any letter case) replaces it with a password the user types into a dialog.
Imports System.Runtime.InteropServices

<ComClass()> _
<ComVisible(True)> _
Public Class ProxyParameters

    Public Property Address As String

    Public Property Port As Integer

    Public Property UserName As String

    Private _userPwd As String
    Public Property UserPwd As String
        Get
            Return _userPwd
        End Get
        Set(value As String)
            ' UserName is built into the prompt text, so it should be set before UserPwd for the
            ' dialog to show the right user.
            If value.ToUpper.Equals("$DIALOG$") Then
                value = New clsToolsDiv().GetPwdFromDialog("Kennwort für Proxy-User-Anmeldung  (" & UserName & ")", clsEnums.DialogResultEnum.None)
            End If
            _userPwd = value
        End Set
    End Property

End Class
