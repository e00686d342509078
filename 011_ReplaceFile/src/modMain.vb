Module modMain

    ''' <summary>
    ''' Waits up to intTimeoutSec seconds while strOldFileFullPath is still in use, then puts
    ''' strNewFileFullPath in its place (the new file is moved, so it is gone afterwards).
    ''' Messages are shown only when blnSilent is False. Returns True on success.
    ''' </summary>
    Public Function ReplaceFile(ByVal strOldFileFullPath As String, ByVal strNewFileFullPath As String, ByVal blnSilent As Boolean, ByVal intTimeoutSec As Integer) As Boolean
        Try
            If Not System.IO.File.Exists(strNewFileFullPath) Then
                If Not blnSilent Then MsgBox("Neue Datei nicht gefunden:" & vbNewLine & strNewFileFullPath, MsgBoxStyle.Exclamation)
                Return False
            End If

            Dim dtTimeout As Date = Now.AddSeconds(intTimeoutSec)
            Do While System.IO.File.Exists(strOldFileFullPath) AndAlso FileIsInUse(strOldFileFullPath)
                If Now > dtTimeout Then
                    If Not blnSilent Then MsgBox("Datei ist noch in Verwendung:" & vbNewLine & strOldFileFullPath, MsgBoxStyle.Exclamation)
                    Return False
                End If
                System.Threading.Thread.Sleep(500)
            Loop

            If System.IO.File.Exists(strOldFileFullPath) Then System.IO.File.Delete(strOldFileFullPath)
            System.IO.File.Move(strNewFileFullPath, strOldFileFullPath)
            Return True
        Catch ex As Exception
            If Not blnSilent Then MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Return False
        End Try
    End Function

    Private Function FileIsInUse(ByVal strFileFullPath As String) As Boolean
        Try
            Using fs As New System.IO.FileStream(strFileFullPath, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None)
            End Using
            Return False
        Catch ex As System.IO.IOException
            Return True
        End Try
    End Function

End Module
