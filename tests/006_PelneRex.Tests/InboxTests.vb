Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports PelneRex

Public Class InboxTests

    ''' <summary>
    ''' Writes a copy of the shipped import file into a sub folder of the test folder, Inbox by
    ''' default. The fixed ExportID and ExportDate texts are replaced, so several files can differ
    ''' only in ID and date.
    ''' </summary>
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
            ' b.xml is written before a.xml but carries the later export date, and the test
            ' expects it to come second.
            NewInboxFile(db, "b.xml", "E2", "2026-12-02T08:00:00")
            NewInboxFile(db, "a.xml", "E1", "2026-12-01T08:00:00")
            File.WriteAllText(Path.Combine(db.Dir, "Inbox", "nomgmt.xml"), "<IXLAROExport><Artikel><ArtID>1</ArtID></Artikel></IXLAROExport>")
            frm.cnn = db.Cnn
            frm.DBSysID = TeldaRix.clsDataSQLTools.DBSysEnum.MSAccess
            ' No explicit load is called before the asserts, so setting InboxDir fills
            ' InboxFilesTable. Rows.Find by file name needs that table to have a primary key.
            frm.InboxDir = Path.Combine(db.Dir, "Inbox")

            ' The file without management info is reported and left out.
            Assert.Equal(2, frm.InboxFilesTable.Rows.Count)
            Assert.Contains("nomgmt.xml", box.AllText)
            Assert.Equal(2, CInt(frm.InboxFilesTable.Rows.Find("a.xml")("SenderExtSysID")))
            Assert.Equal("Artikel", frm.InboxFilesTable.Rows.Find("a.xml")("Theme"))

            Dim intBefore As Integer = 0
            Dim strFirst As String = ""
            ' Returns False for b.xml and fills the ByRef arguments: one file comes before it, and
            ' a.xml is the first.
            Assert.False(frm.FileIsFirstToBeImported("b.xml", intBefore, strFirst))
            Assert.Equal(1, intBefore)
            Assert.Equal("a.xml", strFirst)
            intBefore = 0
            Assert.True(frm.FileIsFirstToBeImported("a.xml", intBefore, strFirst))
        End Using
    End Sub

    ''' <summary>
    ''' Calls a non-public instance method by name. Reflection copies ByRef results back into the
    ''' args array, which is how the tests read the returned paths from args(1) and args(2).
    ''' </summary>
    Private Function CallPrivate(frm As frmInboxMgr, strName As String, ParamArray args As Object()) As Object
        Return GetType(frmInboxMgr).GetMethod(strName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, args)
    End Function

    <Fact>
    Public Sub InboxMgr_Step2StepsMoveTheFileToDoneAndWriteTheLog()
        ' Step 2 after its licence check: move to the process folder, import from there, archive, log.
        Using db As New TestDb, box As New MsgBoxCatcher, frm As New frmInboxMgr
            Dim strInbox As String = Path.Combine(db.Dir, "Inbox")
            NewInboxFile(db, "a.xml", "E1", "2026-12-01T08:00:00")
            frm.cnn = db.Cnn
            frm.DBSysID = TeldaRix.clsDataSQLTools.DBSysEnum.MSAccess
            frm.InboxDir = strInbox

            Dim args As Object() = {"a.xml", ""}
            ' Moves the file from the inbox into the !InProcess sub folder and returns the new
            ' path through the second argument.
            Assert.True(CBool(CallPrivate(frm, "MoveInboxFileToProcessDir", args)))
            Dim strProcessFile As String = CStr(args(1))
            Assert.Equal(Path.Combine(strInbox, "!InProcess", "a.xml"), strProcessFile)

            Dim imp As New clsDataImport With {.DBSysID = frm.DBSysID, .cnn_rcvr = db.Cnn, .MyExtSysID = 1, .MyExtApplID = 1, .ScrDataXmlFileFullPath = strProcessFile}
            BehindLicCheck.InitImport(imp)
            imp.PrepareImport(False)
            Assert.True(imp.SaveToDB())

            args = {"a.xml", imp.dtImpLog, ""}
            ' With every log row succeeded, the file is expected in Done, and the path comes back
            ' in the third argument.
            Assert.True(CBool(CallPrivate(frm, "MoveProcessDirFileToDone", args)))
            Assert.Equal(Path.Combine(strInbox, "Done", "a.xml"), CStr(args(2)))
            ' Writes one log file into the Log sub folder. Its name is expected to end in
            ' "-Artikel-e2.xml", and it holds both ActionLog entries.
            Assert.True(CBool(CallPrivate(frm, "SaveActionLog", imp.dtImpLog, imp.dtMgmtInfo.Copy)))
            Dim strLog As String = Directory.GetFiles(Path.Combine(strInbox, "Log")).Single
            Assert.EndsWith("-Artikel-e2.xml", strLog)
            Assert.Equal(2, Xml.Linq.XDocument.Load(strLog).Root.Elements("ActionLog").Count)

            ' Rebuilding the table finds no files, because a.xml left the inbox and the Done, Log
            ' and !InProcess sub folders are not listed.
            frm.CreateInboxFilesTable()
            Assert.Equal(0, frm.InboxFilesTable.Rows.Count)
            Assert.Empty(box.Texts)

            ' A log with a failed row sends the next file of that name to the error folder.
            File.Copy(Path.Combine(strInbox, "Done", "a.xml"), Path.Combine(strInbox, "!InProcess", "a.xml"))
            imp.dtImpLog.Rows(0)("SuccessInfo") = clsDataImport.ActionLogSuccessInfoEnum.FailedByException
            args = {"a.xml", imp.dtImpLog, ""}
            ' Because the log now holds a failed row, the same call moves the file to Error
            ' instead of Done and still returns True.
            Assert.True(CBool(CallPrivate(frm, "MoveProcessDirFileToDone", args)))
            Assert.Equal(Path.Combine(strInbox, "Error", "a.xml"), CStr(args(2)))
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
            ' The source folders are separated by "|". The trailing "||" gives empty entries that
            ' are not kept, so two folders remain.
            col.InitSettings(strInbox, Path.Combine(db.Dir, "Out1") & "|" & Path.Combine(db.Dir, "Out2") & "||", "*.xml")
            Assert.Equal(2, col.InboxesToCollectFrom.Count)

            ' One file is moved: Out1's a.xml matches *.xml, c.txt in Out2 does not. Since the
            ' inbox already has an a.xml, the new one arrives as a(1).xml.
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
            ' Counts CollectionFinished events; the test expects at least two at a 200 ms
            ' interval.
            AddHandler col.CollectionFinished, Sub(s, n) intRuns += 1
            NewInboxFile(db, "a.xml", "E1", "2026-12-01T08:00:00", "Out1")
            col.TimerIntervall_ms = 200
            col.StartCollectByTimer()
            Assert.True(col.TimerIsActive)
            ' The timer ticks in a message loop: a dialog runs one until the second collection.
            Using frm As New Form, tmrMax As New Timer With {.Interval = 10000}
                ' The dialog closes on the second finished collection, or after 10 seconds through
                ' tmrMax, so the test cannot hang in ShowDialog.
                AddHandler col.CollectionFinished, Sub(s, n) If intRuns >= 2 Then frm.Close()
                AddHandler tmrMax.Tick, Sub(s, e) frm.Close()
                tmrMax.Start()
                frm.ShowDialog()
            End Using
            col.StoppTimer()
            Assert.True(intRuns >= 2)
            Assert.False(col.TimerIsActive)
            ' The file placed in Out1 before the timer started is in the inbox after the
            ' collections.
            Assert.True(File.Exists(Path.Combine(strInbox, "a.xml")))
        End Using
    End Sub

End Class
