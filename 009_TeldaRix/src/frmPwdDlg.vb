''' <summary>
''' Hides itself rather than closing, so a caller can still read txtPwd afterwards; Cancel empties
''' txtPwd first, and Enter in txtPwd sets DialogResult to OK and runs the OK handler.
''' </summary>
Public Class frmPwdDlg
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        txtPwd.Text = ""
        Me.Hide()
    End Sub

    Private Sub txtPwd_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPwd.KeyPress
        If (e.KeyChar = ControlChars.Cr) Then
            e.Handled = True
            Me.DialogResult = Windows.Forms.DialogResult.OK
            btnOK_Click(sender, e)
        End If
    End Sub
End Class
