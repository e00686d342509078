''' <summary>
''' A Windows Forms front end that replaces one file with another by passing two paths, a silent
''' flag and a timeout to modMain.ReplaceFile. The values come from text boxes, file pickers or up
''' to four command-line arguments read at load. When at least both paths arrive on the command
''' line, the form runs the replacement on its own and closes on success. Otherwise it waits for the
''' button. RunReplace is the one path both routes share.
''' </summary>
Public Class Form1

    Private Sub btnReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReplace.Click
        Try
            If RunReplace() Then
                MsgBox("OK")
            Else
                MsgBox("ERROR!" & vbNewLine & "Ersetzen NICHT erfolgreich ausgeführt!", MsgBoxStyle.Exclamation)
            End If
        Catch x As Exception
            MsgBox(x.Message)
        End Try
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' i records how far the arguments were read, since each step raises it only when its
        ' argument exists.
        Dim i As Integer = 0
        Try
            Try
                txtFileToReplaceFullPath.Text = My.Application.CommandLineArgs(0)
                i = 1
            Catch EX1 As Exception
                'do nothing
            End Try
            Try
                txtReplaceByFileFullPath.Text = My.Application.CommandLineArgs(1)
                i = 2
            Catch EX2 As Exception
                'do nothing
            End Try
            Try
                ' A missing argument or text CBool cannot convert, such as "abc", falls back to
                ' False.
                cbxSilent.Checked = CBool(My.Application.CommandLineArgs(2))
                i = 3
            Catch EX3 As Exception
                cbxSilent.Checked = False
            End Try
            Try
                txtTimeout.Text = My.Application.CommandLineArgs(3)
                i = 4
            Catch EX4 As Exception
                txtTimeout.Text = "60"
            End Try
            ' Both paths (i >= 2) are needed before auto-running, so two arguments alone start the
            ' replacement.
            If i < 2 Then
                'kein Auto-Reponse auf Button-Klick
            Else
                If RunReplace() Then
                    ' On failure the form stays open, so the user can correct the inputs.
                    Me.Close()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    Public Function RunReplace() As Boolean
        Dim timeout As Integer = 60
        Try
            ' Non-numeric text keeps the default of 60. Numeric text outside Integer range, such
            ' as "1e20", makes Parse throw, and the method returns False.
            If IsNumeric(txtTimeout.Text) Then
                timeout = Integer.Parse(txtTimeout.Text)
            End If
            Return modMain.ReplaceFile(txtFileToReplaceFullPath.Text, txtReplaceByFileFullPath.Text, cbxSilent.Checked, timeout)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function


    Private Sub btnGetFileToReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetFileToReplace.Click
        Dim ofDlg As New OpenFileDialog
        Try
            ofDlg.Title = "Zu ersetzende Datei auswählen..."

            If ofDlg.ShowDialog = DialogResult.OK Then
                Me.txtFileToReplaceFullPath.Text = ofDlg.FileName
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnGetReplaceByFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetReplaceByFile.Click
        Dim ofDlg As New OpenFileDialog
        Try
            ofDlg.Title = "Neue Datei auswählen..."

            If ofDlg.ShowDialog = DialogResult.OK Then
                Me.txtReplaceByFileFullPath.Text = ofDlg.FileName
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
