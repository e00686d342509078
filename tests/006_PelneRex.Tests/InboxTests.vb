Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports PelneRex

Public Class InboxTests

    Private Function NewInboxFile(db As TestDb, strName As String, strExportID As String, strExportDate As String, Optional strSubDir As String = "Inbox") As String
        Dim strFile As String = Path.Combine(db.Dir, strSubDir, strName)
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        File.WriteAllText(strFile, File.ReadAllText(TestDb.RepoFile("006_PelneRex/db/Artikel-Import.xml")).
                          Replace("6f1c2a4e-8d3b-4f60-9a51-2b7d0c9e1a01", strExportID).
                          Replace("2026-12-01T10:00:00", strExportDate))
        Return strFile
    End Function

    <Fact>
    Public Sub InboxMgr_ListsTheInboxAndTellsWhichFileComesFirst()
        Using db As New TestDb, box As New MsgBoxCatcher, frm As New frmInboxMgr
            NewInboxFile(db, "b.xml", "E2", "2026-12-02T08:00:00")
            NewInboxFile(db, "a.xml", "E1", "2026-12-01T08:00:00")
            File.WriteAllText(Path.Combine(db.Dir, "Inbox", "nomgmt.xml"), "<IXLAROExport><Artikel><ArtID>1</ArtID></Artikel></IXLAROExport>")
            frm.cnn = db.Cnn
            frm.DBSysID = TeldaRix.clsDataSQLTools.DBSysEnum.MSAccess
            frm.InboxDir = Path.Combine(db.Dir, "Inbox")

            ' The file without management info is reported and left out.
            Assert.Equal(2, frm.InboxFilesTable.Rows.Count)
            Assert.Contains("nomgmt.xml", box.AllText)
            Assert.Equal(2, CInt(frm.InboxFilesTable.Rows.Find("a.xml")("SenderExtSysID")))
            Assert.Equal("Artikel", frm.InboxFilesTable.Rows.Find("a.xml")("Theme"))

            Dim intBefore As Integer = 0
            Dim strFirst As String = ""
            Assert.False(frm.FileIsFirstToBeImported("b.xml", intBefore, strFirst))
            Assert.Equal(1, intBefore)
            Assert.Equal("a.xml", strFirst)
            intBefore = 0
            Assert.True(frm.FileIsFirstToBeImported("a.xml", intBefore, strFirst))
        End Using
    End Sub

    <Fact>
    Public Sub InboxCollector_MovesFilesIntoTheInboxAndRenamesOnClash()
        Using db As New TestDb
            Dim strInbox As String = Path.Combine(db.Dir, "Inbox")
            NewInboxFile(db, "a.xml", "E1", "2026-12-01T08:00:00", "Inbox")
            NewInboxFile(db, "a.xml", "E2", "2026-12-01T09:00:00", "Out1")
            NewInboxFile(db, "c.txt", "E3", "2026-12-01T09:00:00", "Out2")
            Dim col As New clsInboxCollector
            col.InitSettings(strInbox, Path.Combine(db.Dir, "Out1") & "|" & Path.Combine(db.Dir, "Out2") & "||", "*.xml")
            Assert.Equal(2, col.InboxesToCollectFrom.Count)

            Assert.Equal(1, col.CollectInboxes())
            Assert.True(File.Exists(Path.Combine(strInbox, "a(1).xml")))
            Assert.False(File.Exists(Path.Combine(db.Dir, "Out1", "a.xml")))
            Assert.True(File.Exists(Path.Combine(db.Dir, "Out2", "c.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub InboxCollector_TimerCollectsAgainAfterEachInterval()
        Using db As New TestDb
            Dim strInbox As String = Path.Combine(db.Dir, "Inbox")
            Directory.CreateDirectory(strInbox)
            Dim col As New clsInboxCollector
            col.InitSettings(strInbox, Path.Combine(db.Dir, "Out1"), "*.xml")
            Dim intRuns As Integer = 0
            AddHandler col.CollectionFinished, Sub(s, n) intRuns += 1
            NewInboxFile(db, "a.xml", "E1", "2026-12-01T08:00:00", "Out1")
            col.TimerIntervall_ms = 200
            col.StartCollectByTimer()
            Assert.True(col.TimerIsActive)
            ' The timer ticks in a message loop: a dialog runs one until the second collection.
            Using frm As New Form, tmrMax As New Timer With {.Interval = 10000}
                AddHandler col.CollectionFinished, Sub(s, n) If intRuns >= 2 Then frm.Close()
                AddHandler tmrMax.Tick, Sub(s, e) frm.Close()
                tmrMax.Start()
                frm.ShowDialog()
            End Using
            col.StoppTimer()
            Assert.True(intRuns >= 2)
            Assert.False(col.TimerIsActive)
            Assert.True(File.Exists(Path.Combine(strInbox, "a.xml")))
        End Using
    End Sub

End Class
