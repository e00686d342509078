Imports System.Data.Common
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The Access tools of frm_MM (clsAccessPrepare) on the sample Access database.
''' </summary>
Public Class AccessToolsTests

    ''' <summary>
    ''' An OleDbConnection of the part's own (compiled-in) OleDb stand-in, as btnAccDBTools
    ''' builds it.
    ''' </summary>
    Private Shared Function OpenAccessDB(strPath As String) As DbConnection
        ' The string is built for the non-secure OleDb system with only the file path filled in,
        ' as the form's button does.
        Dim strCnn As String = TeldaRix.clsDataSQLTools.BuildConnetionString(TeldaRix.clsDataSQLTools.DBSysEnum.OleDB_NonSecure, "", strPath, "", "")
        ' The connection type is looked up by name inside clsAccessPrepare's assembly, so the test
        ' uses the OleDbConnection class that assembly carries; if none is found, GetType returns
        ' Nothing and CreateInstance throws.
        Dim typCnn As Type = GetType(Global.WeldaTec.clsAccessPrepare).Assembly.GetType("System.Data.OleDb.OleDbConnection")
        ' CreateInstance calls the constructor that takes the connection string; the connection is
        ' handed over unopened.
        Return CType(Activator.CreateInstance(typCnn, strCnn), DbConnection)
    End Function

    <Fact>
    Public Sub CleanTextColumnsWhiteSpaceToDBNull_SetsBlankTextsToNull_AndLogsEachColumnsOwnCount()
        Using dbs As New TestDatabases
            ' UsrName holds '', ' ' and 'Eva', and the last Usr column holds ' ', 'CD' and NULL;
            ' ST has one empty name.
            Dim strPath As String = dbs.CreateAccessDB("WAESB.mdb",
                "INSERT INTO Usr VALUES (1, 'AB', '', 1, ' '), (2, 'CD', ' ', 1, 'CD'), (3, 'EF', 'Eva', 1, NULL)",
                "INSERT INTO ST VALUES (10, '', 1)")

            Dim lstLog As List(Of String) = New Global.WeldaTec.clsAccessPrepare().CleanTextColumnsWhiteSpaceToDBNull(OpenAccessDB(strPath))

            ' One log line per column that had blanks: UsrName 2, SqlSrvUserName 1, STName 1; a
            ' column without blanks logs nothing, so the total is 3.
            Assert.Equal(3, lstLog.Count)
            Assert.Contains("Usr: UsrName  (2)", lstLog)
            Assert.Contains("Usr: SqlSrvUserName  (1)", lstLog)
            Assert.Contains("ST: STName  (1)", lstLog)
            ' Both blank UsrName values became NULL, while 'Eva' is kept.
            Assert.Equal(2L, CLng(TestDatabases.AccessScalar(strPath, "SELECT COUNT(*) FROM Usr WHERE UsrName IS NULL")))
            ' NOT NULL columns are left alone.
            Assert.Equal(3L, CLng(TestDatabases.AccessScalar(strPath, "SELECT COUNT(*) FROM Usr WHERE UsrShort IS NOT NULL")))
        End Using
    End Sub

    <Fact>
    Public Sub CleanSBMainDBTempData_EmptiesTheTempTables_AndEndsOpenSessions()
        Using dbs As New TestDatabases
            ' Each of the six temp tables gets one row; ApplSet, Usr and SnLog hold rows of which
            ' only some should survive.
            Dim strPath As String = dbs.CreateAccessDB("WAESB.mdb",
                "INSERT INTO ApplReports VALUES (1, 'R')", "INSERT INTO ZubSSSnap VALUES (1, 5)", "INSERT INTO InventurPos_TMP VALUES (1, 10)",
                "INSERT INTO ZubArtDoku_TaxDia VALUES (1, 5)", "INSERT INTO RezPrintHead VALUES (1, 5)", "INSERT INTO RezPrintDet VALUES (1, 1)",
                "INSERT INTO ApplSet VALUES (1, 1, 'a'), (2, 100, 'b'), (3, 2, 'c')",
                "INSERT INTO Usr VALUES (1, 'AB', 'Anna', 1, NULL)",
                "INSERT INTO SnLog VALUES (1, 1, '2025-01-02 08:00:00', NULL, 1), (2, 1, '2025-01-01 08:00:00', '2025-01-01 09:00:00', 0)")

            Call New Global.WeldaTec.clsAccessPrepare().CleanSBMainDBTempData(OpenAccessDB(strPath))

            ' Every temp table must be empty afterwards, not merely reduced.
            For Each strTable As String In {"ApplReports", "ZubSSSnap", "InventurPos_TMP", "ZubArtDoku_TaxDia", "RezPrintHead", "RezPrintDet"}
                Assert.Equal(0L, CLng(TestDatabases.AccessScalar(strPath, "SELECT COUNT(*) FROM " & strTable)))
            Next
            ' Only the ApplSet row with SetVal 'c' remains; GROUP_CONCAT is available because the
            ' file is a SQLite database.
            Assert.Equal("c", CStr(TestDatabases.AccessScalar(strPath, "SELECT GROUP_CONCAT(SetVal) FROM ApplSet")))
            ' SnLog row 1 was open (Stop NULL, IsActive 1); afterwards no row may be active or
            ' lack a Stop.
            Assert.Equal(0L, CLng(TestDatabases.AccessScalar(strPath, "SELECT COUNT(*) FROM SnLog WHERE IsActive<>0 OR Stop IS NULL")))
            ' The open session is closed with Stop set to its own Start value, not to a current
            ' time.
            Assert.Equal(1L, CLng(TestDatabases.AccessScalar(strPath, "SELECT COUNT(*) FROM SnLog WHERE SnLogID=1 AND Stop=Start")))
        End Using
    End Sub

    <Fact>
    Public Sub TableEditor_OpensTheTableOfThePartsOwnAccessConnection()
        Using dbs As New TestDatabases
            Dim strPath As String = dbs.CreateAccessDB("WAESB.mdb", "INSERT INTO Usr VALUES (1, 'AB', 'Anna', 1, NULL), (2, 'CD', 'Carl', 1, NULL)")

            ' The permissions are combined by adding the enum values; the filter UsrShort='CD'
            ' should load Carl's row only.
            Dim frm As TeldaRix.frmDataGridEditorBasic = New TeldaRix.clsDataSQLTools().OpenTableEditorBasicAccessDB(OpenAccessDB(strPath), "Usr", "UsrShort='CD'", "",
                TeldaRix.clsEnums.PermValEnum.DataAdding + TeldaRix.clsEnums.PermValEnum.DataChanging + TeldaRix.clsEnums.PermValEnum.DataDeleting + TeldaRix.clsEnums.PermValEnum.DataView, "Tabelle Usr bearbeiten")
            Try
                Assert.NotNull(frm)
                Assert.Equal(1, frm.DataMgr.MyDataTable.Rows.Count)
                Assert.Equal("Carl", CStr(frm.DataMgr.MyDataTable.Rows(0)("UsrName")))
            Finally
                ' Closing in Finally keeps a failed assertion from leaving the editor open while
                ' later tests run.
                If frm IsNot Nothing Then frm.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SelectAccDBPath_TakesTheFileChosenInTheDialog()
        Using dbs As New TestDatabases
            Dim strPath As String = dbs.CreateAccessDB("WAESB.mdb")
            Dim frm As New frm_MM
            frm.Show()
            Dim boxes As New MessageBoxWatch(frm)
            ' Mono's open dialog (its own form): the file name typed into its name box, then "Open".
            Dim tmr As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler tmr.Tick, Sub()
                                     Dim f As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso x.GetType.Name = "DialogForm")
                                     ' Keeps polling until the dialog form is visible; the timer
                                     ' is stopped only once it is found, so it answers a single
                                     ' time.
                                     If f Is Nothing Then Return
                                     tmr.Stop()
                                     ' The exact-type check skips combo boxes of derived classes;
                                     ' the first plain editable drop-down is taken as the
                                     ' file-name box.
                                     f.Controls.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = strPath
                                     f.Controls.OfType(Of Button).Single(Function(b) b.Text = "Open").PerformClick()
                                 End Sub
            tmr.Start()
            Try
                ' Returns only after the timer handler has pressed Open in the dialog.
                frm.btnSelectAccDBPath.PerformClick()
                Assert.Empty(boxes.Texts)
                Assert.Equal(strPath, frm.txtAccDBFullPath.Text)
                ' The label's first line must end with the file size in MB.
                Assert.EndsWith(" MB", frm.lblAccDBInfoShow.Text.Split({vbCrLf}, StringSplitOptions.None)(0))
            Finally
                tmr.Dispose()
                boxes.Dispose()
                frm.Close()
                ' The handler keeps the folder beside the running program (here the test host).
                IO.File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), "_LastOpenFileInitDir.txt"))
            End Try
        End Using
    End Sub

End Class
