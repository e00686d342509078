''' <summary>
''' Records which button ended the dialog in mCancel, which stays true unless OK is clicked, then
''' hides the form rather than closing it.
''' </summary>
Public Class LoginForm1

    Friend mCancel As Boolean = True
    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        mCancel = False
        Me.Visible = False
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        mCancel = True
        Me.Visible = False
    End Sub
End Class
