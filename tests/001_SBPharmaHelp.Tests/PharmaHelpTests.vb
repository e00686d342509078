Imports System.IO
Imports System.Xml
Imports Mono.Data.Sqlite
Imports Xunit

Public Class PharmaHelpTests

    ''' <summary>Builds a database file from the part's schema script and the given rows.</summary>
    Private Shared Function CreateDb(strDir As String, strRows As String) As String
        ' The database file sits inside the test's own folder, so the recursive delete at the end
        ' removes it along with the job files.
        Dim strDb As String = Path.Combine(strDir, "SBPharmaHelp.db")
        ' The schema script is found by climbing five levels up from the test output directory to
        ' the repository's part folder, so this path breaks if the build output is nested at a
        ' different depth.
        Dim strScript As String = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", "001_SBPharmaHelp", "db", "SBPharmaHelp.sql"))
        ' CreateFile makes the empty database file first; the single command below then builds the
        ' tables and inserts the rows into it.
        SqliteConnection.CreateFile(strDb)
        Using cnn As New SqliteConnection("Data Source=" & strDb)
            cnn.Open()
            Using cmd As SqliteCommand = cnn.CreateCommand
                ' Schema and rows go in one command text, so the inserts must come after the table
                ' definitions in the script; a failing statement throws here, before the part is
                ' ever called.
                cmd.CommandText = strScript & strRows
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return strDb
    End Function

    <Fact>
    Public Sub CreateJobFiles_WritesPassingOrderAndRecordsFirstFailingCheck()
        ' A fresh GUID-named folder keeps job files from other runs from colliding with the names
        ' asserted below.
        Dim strDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strDir)
        Try
            ' Order 1 passes; 2 has two substances, 4 a pseudo substance, 5 a unit that does not
            ' convert, 6 a date in the past; order 3 has no rows.
            Dim strDb As String = CreateDb(strDir,
                "INSERT INTO Units VALUES (1, 1000, 1), (2, 1, 0), (3, 1, 1);" &
                "INSERT INTO ST VALUES (5), (6), (0);" &
                "INSERT INTO Zub VALUES (1);" &
                "INSERT INTO ZubDet VALUES (1, 1, 1, 5, 2.5, 1, 3, 100, 0.1, 'iv', NULL, '2099-01-02 10:00:00', 'Hersteller');" &
                "INSERT INTO ZubDet VALUES (2, 2, 1, 5, 1, 1, 3, 100, 0, 'iv', NULL, '2099-01-02 10:00:00', '');" &
                "INSERT INTO ZubDet VALUES (3, 2, 1, 6, 1, 1, 3, 100, 0, 'iv', NULL, '2099-01-02 10:00:00', '');" &
                "INSERT INTO ZubDet VALUES (4, 4, 1, 0, 1, 1, 3, 100, 0, 'iv', NULL, '2099-01-02 10:00:00', '');" &
                "INSERT INTO ZubDet VALUES (5, 5, 1, 5, 1, 2, 3, 100, 0, 'iv', NULL, '2099-01-02 10:00:00', '');" &
                "INSERT INTO ZubDet VALUES (6, 6, 1, 5, 1, 1, 3, 100, 0, 'iv', NULL, '2000-01-02 10:00:00', '');")
            Dim ph As New Global.SBPharmaHelp.clsPharmaHelp
            ' The connection string keeps the Jet provider form, while its Data Source names the
            ' SQLite file built above.
            ph.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDb
            ' MsgExpDir is where the part writes job files, so pointing it at the test folder
            ' keeps the output inside the cleanup.
            ph.MsgExpDir = strDir

            ' The jobs are requested in ZubMixID order 1 to 6, and the assertions below index the
            ' returned jobs by that same position.
            Dim strList As String = ph.CreateJobFiles("<JobList>" &
                "<Job><ZubMixID>1</ZubMixID></Job><Job><ZubMixID>2</ZubMixID></Job><Job><ZubMixID>3</ZubMixID></Job>" &
                "<Job><ZubMixID>4</ZubMixID></Job><Job><ZubMixID>5</ZubMixID></Job><Job><ZubMixID>6</ZubMixID></Job></JobList>")

            Dim xList As New XmlDocument
            xList.LoadXml(strList)
            Dim jobs As XmlNodeList = xList.SelectNodes("/JobList/Job")
            Assert.Equal(6, jobs.Count)
            ' A passing order gets a JobFileName and no JobInfo, while a failing order gets a
            ' JobInfo with the text of the check it failed.
            Assert.Null(jobs(0).Item("JobInfo"))
            Assert.Equal("STERIBASE_1", jobs(0).Item("JobFileName").InnerText)
            Assert.Equal("Mehr als 1 Stoff in der Zubereitung", jobs(1).Item("JobInfo").InnerText)
            Assert.Equal("Kein Datensatz zu ZubMixId = 3 gefunden", jobs(2).Item("JobInfo").InnerText)
            Assert.Equal("pseudo-Stoff", jobs(3).Item("JobInfo").InnerText)
            Assert.Equal("Ausgangsmenge nicht in mg umrechenbar", jobs(4).Item("JobInfo").InnerText)
            Assert.Equal("Das Herstelldatum liegt in der Vergangenheit", jobs(5).Item("JobInfo").InnerText)
            ' Indices 1 to 5 are orders 2 to 6, none of which gets a file name.
            For i As Integer = 1 To 5
                Assert.Null(jobs(i).Item("JobFileName"))
            Next

            ' The file name is built as the part builds it: MsgExpDir ends in a backslash.
            Dim xJob As New XmlDocument
            ' On disk the ZubMixID is padded to eight digits, for example 1 becomes
            ' STERIBASE_00000001. In the list, JobFileName reads STERIBASE_1.
            xJob.LoadXml(File.ReadAllText(strDir & "\STERIBASE_00000001.xml"))
            Assert.Equal("1", xJob.SelectSingleNode("/ROOT/Msg/Command").InnerText)
            Assert.Equal("1", xJob.SelectSingleNode("/ROOT/Msg/CommandID").InnerText)
            Dim order As XmlNode = xJob.SelectSingleNode("/ROOT/Order")
            ' ORM_OCB carries the row's date unchanged.
            Assert.Equal("2099-01-02 10:00:00", order.Item("ORM_OCB").InnerText)
            ' ORM_OCA is only matched by pattern, because the rows do not fix its value.
            Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d$", order.Item("ORM_OCA").InnerText)
            Assert.Equal("1", order.Item("ORD_EID").InnerText)
            ' 2500 matches the 2.5 of row 1 times the 1000 of unit 1.
            Assert.Equal("2500", order.Item("ORM_DD").InnerText)
            ' 10 matches the 0.1 of row 1 times the 100 in the same row.
            Assert.Equal("10", order.Item("ORM_SPVP").InnerText)
            Assert.Equal("", order.Item("ORM_EID_IVL").InnerText)
            ' 5 is the substance ID of row 1.
            Assert.Equal("5", order.Item("ORM_EID_MD").InnerText)
            Assert.Null(order.Item("UnitMaster"))
            ' ErrorString stays empty even though five orders failed, because failed checks are
            ' reported through JobInfo instead.
            Assert.Equal("", ph.ErrorString)
        Finally
            ' The file is deleted by the same backslash path. Where the backslash is not a
            ' separator, that path names a file beside the folder rather than inside it, so the
            ' recursive delete would not reach it.
            File.Delete(strDir & "\STERIBASE_00000001.xml")
            Directory.Delete(strDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub CreateJobFiles_MissingDatabaseGivesEmptyResultAndErrorString()
        Dim ph As New Global.SBPharmaHelp.clsPharmaHelp
        ' A new GUID name guarantees that no file exists at that path.
        ph.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".mdb")
        ph.MsgExpDir = Path.GetTempPath()
        Assert.Equal("", ph.CreateJobFiles("<JobList><Job><ZubMixID>1</ZubMixID></Job></JobList>"))
        ' Only a fragment of the error message is checked; the failure leaves an empty result and
        ' the message in ErrorString.
        Assert.Contains("Could not find file", ph.ErrorString)
    End Sub

End Class
