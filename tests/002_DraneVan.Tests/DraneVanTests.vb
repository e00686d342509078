Imports System.IO
Imports System.Windows.Forms
Imports Mono.Data.Sqlite
Imports Xunit

Public Class DraneVanTests

    <Fact>
    Public Sub Button1_CompactsTheDatabaseInPlace()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strDir)
        ' The file is SQLite, but it gets the .mdb name the form works with.
        Dim strDb As String = Path.Combine(strDir, "Data.mdb")
        SqliteConnection.CreateFile(strDb)
        Using cnn As New SqliteConnection("Data Source=" & strDb)
            cnn.Open()
            Using cmd As SqliteCommand = cnn.CreateCommand
                ' 2000 rows of which 1900 are deleted again leave free pages to compact away.
                cmd.CommandText = "CREATE TABLE Kunden (ID INTEGER PRIMARY KEY, Name VARCHAR(50));" &
                    "WITH RECURSIVE c(x) AS (SELECT 1 UNION ALL SELECT x + 1 FROM c WHERE x < 2000) INSERT INTO Kunden (Name) SELECT 'Kunde ' || x FROM c;" &
                    "DELETE FROM Kunden WHERE ID > 100;"
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' The size before the compact is kept so the test can prove the file shrank.
        Dim lngSizeBefore As Long = New FileInfo(strDb).Length

        Dim frm As New Global.DraneVan.Form1
        Try
            ' The form is shown and pending messages are pumped before the click, so the form is
            ' fully up when the compact starts.
            frm.Show()
            Application.DoEvents()
            frm.DBFullPath = strDb
            frm.Pwd = ""
            ' The click starts the compact, and the form reports progress only through
            ' lblStatusInfo, which the loop below polls.
            frm.Button1.PerformClick()
            ' The loop waits up to 60 seconds while the running text is shown, pumping messages so
            ' the form can update the label. On timeout, the next assertion fails with the running
            ' text.
            Dim dtmEnd As DateTime = DateTime.Now.AddSeconds(60)
            While frm.lblStatusInfo.Text = "DB-Compact is running..." AndAlso DateTime.Now < dtmEnd
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While

            Assert.Equal("DB-Compact finished!", frm.lblStatusInfo.Text)
            ' Only the database file may be left in the folder, with no temporary or backup copy
            ' beside it.
            Assert.Equal(New String() {strDb}, Directory.GetFiles(strDir))
            Assert.True(New FileInfo(strDb).Length < lngSizeBefore)
            Using cnn As New SqliteConnection("Data Source=" & strDb)
                cnn.Open()
                Using cmd As SqliteCommand = cnn.CreateCommand
                    cmd.CommandText = "SELECT COUNT(*) || ' ' || MAX(ID) FROM Kunden"
                    ' The 100 surviving rows must come through unchanged, with 100 still the
                    ' highest ID.
                    Assert.Equal("100 100", CStr(cmd.ExecuteScalar()))
                End Using
            End Using
        Finally
            frm.Dispose()
            Directory.Delete(strDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub ParseCmdLine_GivesUpperCaseKeysAndTheUnnamedArgumentUnderEmptyKey()
        ' A quoted value keeps its quotes, and "/Pwd=" gives an empty value. A key without a slash
        ' is still read, and an argument quoted as a whole is unquoted before being split; all
        ' keys come back in upper case.
        Dim dict = Global.DraneVan.clsCmdLineParser2.ParseCmdLine("/DBFullPath=""C:\Daten\S B.mdb"" /Pwd= JetFormat=5 ""/Run=true""", True, True)
        Assert.Equal(4, dict.Count)
        Assert.Equal("""C:\Daten\S B.mdb""", dict("DBFULLPATH"))
        Assert.Equal("", dict("PWD"))
        Assert.Equal("5", dict("JETFORMAT"))
        Assert.Equal("true", dict("RUN"))

        ' An argument with no key is stored under the empty-string key, with its quotes kept.
        dict = Global.DraneVan.clsCmdLineParser2.ParseCmdLine("""C:\Daten\S B.mdb""", True, True)
        Assert.Equal(1, dict.Count)
        Assert.True(dict.ContainsKey(""))
        Assert.Equal("""C:\Daten\S B.mdb""", dict(""))
    End Sub

End Class
