Imports System.Security.Cryptography

Public Class frmLic

    Private Sub btnCreateLicCode_Click(sender As Object, e As EventArgs) Handles btnCreateLicCode.Click
        Try
            ' Name, function and expiry text are trimmed before generation, and the returned code
            ' is shown lowercased.
            txtLicCode.Text = clsLic.CreateLicCode(txtLicOnName.Text.Trim, txtLicFunction.Text.Trim, txtLicExpiryDate.Text.Trim).ToLower

        Catch ex As Exception
            ' Any exception from generation is shown with its stack trace rather than rethrown.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

End Class
