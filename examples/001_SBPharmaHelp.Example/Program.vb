' Example for 001_SBPharmaHelp: builds a database from the part's schema script with two orders
' (1001 passes, 1002 has its production date in the past), lets clsPharmaHelp write the job files
' into the export folder and prints the returned order list.
' Usage: 001_SBPharmaHelp.Example.exe [work folder]   (run with MONO_IOMAP=all)
Imports Mono.Data.Sqlite

Module Program

    Sub Main(ByVal args() As String)
        Dim strDir As String = If(args.Length > 0, args(0), IO.Path.Combine(IO.Path.GetTempPath(), "SBPharmaHelp.Example"))
        Dim strExpDir As String = IO.Path.Combine(strDir, "export")
        IO.Directory.CreateDirectory(strExpDir)
        Dim strDb As String = IO.Path.Combine(strDir, "SBPharmaHelp.db")
        If IO.File.Exists(strDb) Then IO.File.Delete(strDb)
        SqliteConnection.CreateFile(strDb)
        Using cnn As New SqliteConnection("Data Source=" & strDb)
            cnn.Open()
            Using cmd As SqliteCommand = cnn.CreateCommand
                cmd.CommandText = IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "SBPharmaHelp.sql")) &
                    "INSERT INTO Units VALUES (1, 1000, 1), (2, 1, 1);" &
                    "INSERT INTO ST VALUES (17);" &
                    "INSERT INTO Zub VALUES (1);" &
                    "INSERT INTO ZubDet VALUES (1, 1001, 1, 17, 2.5, 1, 2, 250, 0.1, 'i.v.', NULL, '" & Now.AddDays(1).ToString("yyyy-MM-dd") & " 08:00:00', 'Hexal');" &
                    "INSERT INTO ZubDet VALUES (2, 1002, 1, 17, 1.0, 1, 2, 100, 0.0, 'i.v.', 'Z7', '2020-05-04 09:30:00', 'Hexal');"
                cmd.ExecuteNonQuery()
            End Using
        End Using

        Dim ph As New SBPharmaHelp.clsPharmaHelp
        ph.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDb
        ph.MsgExpDir = strExpDir
        Dim strList As String = ph.CreateJobFiles("<JobList><Job><ZubMixID>1001</ZubMixID></Job><Job><ZubMixID>1002</ZubMixID></Job></JobList>")
        If strList = "" Then
            Console.WriteLine("Fehler: " & ph.ErrorString)
        Else
            Console.WriteLine(strList)
            For Each strFile As String In IO.Directory.GetFiles(strExpDir)
                Console.WriteLine("Job-Datei: " & strFile)
            Next
        End If
    End Sub

End Module
