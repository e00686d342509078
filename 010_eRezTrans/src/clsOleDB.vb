''' <summary>
''' Opens password-protected Access database files through the Jet 4.0 OLE DB provider and returns
''' an open connection, or Nothing after showing the error.
''' </summary>
Friend Class clsOleDB
    '  Diese Klasse dient als Hilfsklasse um die DB's mittels Oledb zu öffnen

    Private Const conMSJetOLEDB40 = "Microsoft.Jet.OLEDB.4.0"

    ''' <summary>
    ''' Path and password go into the connection string exactly as given. The caller owns the
    ''' returned connection and must close it, and must expect Nothing on failure.
    ''' </summary>
    Friend Shared Function OpenAccessDBAsConnection(strDBFullPath As String, strPwd As String) As OleDb.OleDbConnection
        ' Öffnet die gewünscht DB

        Dim objConnection As New OleDb.OleDbConnection
        Dim oleDbConnStr As String = String.Empty

        Try
            oleDbConnStr = "Provider=" & conMSJetOLEDB40 & _
                           ";Data Source=" & strDBFullPath & _
                           ";Jet OLEDB:Database Password=" & strPwd & ";"

            objConnection.ConnectionString = oleDbConnStr
            objConnection.Open()
            OpenAccessDBAsConnection = objConnection
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            OpenAccessDBAsConnection = Nothing
        End Try
    End Function

End Class
