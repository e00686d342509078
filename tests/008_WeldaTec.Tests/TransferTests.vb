Imports System.IO
Imports IXLAROSqlSrvMgmt
Imports Xunit

''' <summary>
''' The initial transfer of the WAESB Access database into SQL Server (the stand-in), driven
''' through frm_MM as the program runs it.
''' </summary>
Public Class TransferTests

    Private Shared ReadOnly arrSampleRows As String() = {
        "INSERT INTO DBInfo VALUES (1, '4.41.000')",
        "INSERT INTO Usr VALUES (1, 'AB', 'Anna Bauer', 1, 'AB'), (2, 'CD', 'Carl Dorn', 1, NULL)",
        "INSERT INTO SnLog VALUES (1, 1, '2025-01-02 08:00:00', '2025-01-02 17:00:00', 0), (2, 2, '2025-01-03 08:00:00', NULL, 1)",
        "INSERT INTO ST VALUES (10, 'Substanz A', 1), (11, 'Substanz B', 3)",
        "INSERT INTO UnitCalc VALUES (1, 2, 1, 1000)",
        "INSERT INTO Zub (ZubID, Patient, ZubDat) VALUES (5, 100, '2025-01-02 09:00:00'), (7, 101, '2025-01-03 09:00:00')",
        "INSERT INTO ZubDet (ZubDetID, ZubID, STID, DosAbs, DosUnit, PosAnz, ZubStatID) VALUES (1, 5, 10, 5, 2, 2, 1), (2, 5, 11, 1.5, 3, 1, 1), (4, 7, 10, 2, 1, 1, 1)",
        "INSERT INTO PatDosHist VALUES (1, 100, 10, 10000, 1, '2025-01-02 09:30:00')"}

    Private Shared ReadOnly arrTables As String() = {"DBInfo", "Usr", "SnLog", "ST", "UnitCalc", "Zub", "ZubDet", "PatDosHist"}

    <Fact>
    Public Sub InitialTransfer_CopiesEveryTableIntoTheEmptiedDatabase_WithMatchingCounts()
        Using dbs As New TestDatabases(True)
            Dim strAccPath As String = dbs.CreateAccessDB("WAESB.mdb", arrSampleRows)

            Dim frm As frm_MM = dbs.ShowMainForm()
            Dim boxes As New MessageBoxWatch(frm)
            frm.cboBlkCpyBatchSize.Text = "1000"
            frm.cboBlkCpyTimeout.Text = "30"

            ' The database and its tables, as the hidden "create database" button makes them.
            frm.CreateSqlCnn(True)
            Dim mgmt As New clsSqlSrvMgmt
            Assert.True(mgmt.CreateDataBase(frm.cnnSql, "WAESB", False, "", , , clsSqlSrvMgmt.Collatation_Latin1_General_CI_AS))
            frm.CreateDataBaseObjects(frm.cnnSql, "WAESB")

            frm.cboSqlSrvDatabase.SelectedItem = "WAESB"
            frm.txtAccDBFullPath.Text = strAccPath

            ' The second run finds the rows of the first and must empty the database first.
            For intRun As Integer = 1 To 2
                frm.DoTransfer(frm_MM.TransferModeEnum.InitTransfer)
                Assert.Empty(boxes.Texts)
                For Each strTable As String In arrTables
                    Assert.Equal(CLng(TestDatabases.AccessScalar(strAccPath, "SELECT COUNT(*) FROM " & strTable)),
                                 CLng(dbs.SqlScalar("WAESB", "SELECT COUNT(*) FROM dbo." & strTable)))
                Next
            Next

            ' Identity values are kept, and the post-import script has run.
            Assert.Equal(7, CInt(dbs.SqlScalar("WAESB", "SELECT MAX(ZubID) FROM dbo.Zub")))
            Assert.Equal(0, CInt(dbs.SqlScalar("WAESB", "SELECT COUNT(*) FROM dbo.SnLog WHERE IsActive=1")))
            Assert.Equal(0, CInt(dbs.SqlScalar("WAESB", "SELECT COUNT(*) FROM dbo.Usr WHERE SqlSrvUserName IS NOT NULL")))
            ' The transfer log lies beside the Access file.
            Assert.NotEmpty(Directory.GetFiles(dbs.WorkDir, "WAESB.mdb~*.SQLTransferLog.xml"))
            boxes.Dispose()
            frm.Close()
        End Using
    End Sub

End Class
