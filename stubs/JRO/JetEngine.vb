' Stand-in for JRO, the COM library "Microsoft Jet and Replication Objects" (JetEngine). With the
' OleDb stand-in (stubs/OleDb) an Access database is a SQLite file, so compacting writes a
' compacted copy of the source file to the destination with SQLite's VACUUM INTO. Only the member
' the parts call is here.
Imports System.Data.Common
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Global.JRO

    Public Class JetEngine

        ''' <summary>
        ''' Compacts the database named by the source connection string's Data Source into the file
        ''' named by the destination's. Like Jet it fails when the source is missing or the
        ''' destination already exists.
        ''' </summary>
        Public Sub CompactDatabase(SourceConnection As String, Destconnection As String)
            Dim strSrc As String = DataSourceOf(SourceConnection)
            Dim strDst As String = DataSourceOf(Destconnection)
            If Not File.Exists(strSrc) Then Throw New FileNotFoundException("Could not find file '" & strSrc & "'.", strSrc)
            If File.Exists(strDst) Then Throw New IOException("Database already exists.")
            Using cnn As New SqliteConnection("Data Source=" & strSrc & ";Version=3;Pooling=False")
                cnn.Open()
                Using cmd As SqliteCommand = cnn.CreateCommand
                    cmd.CommandText = "VACUUM INTO @dst"
                    cmd.Parameters.Add(New SqliteParameter("@dst", strDst))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        Private Shared Function DataSourceOf(strConnection As String) As String
            Dim csb As New DbConnectionStringBuilder
            csb.ConnectionString = strConnection
            Dim value As Object = Nothing
            If csb.TryGetValue("Data Source", value) Then Return CStr(value)
            Return ""
        End Function

    End Class

End Namespace
