Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' "Datenbank(en) anlegen": frm_MM creates the database and restores it from the bak file beside
''' the program (on the stand-in a T-SQL script, here the Create_WAESB resource).
''' </summary>
Public Class CreateDatabasesTests

    <Fact>
    Public Sub CreateDatabases_RestoresWAESBFromTheBakFileBesideTheProgram()
        Dim strBakDir As String = Path.Combine(Path.GetDirectoryName(GetType(frm_MM).Assembly.Location), "bak")
        Dim strBakFile As String = Path.Combine(strBakDir, "WAESB~4.41.000.bak")
        Directory.CreateDirectory(strBakDir)
        File.WriteAllText(strBakFile, Global.WeldaTec.My.Resources.Create_WAESB)
        Using dbs As New TestDatabases(True)
            Dim frm As frm_MM = dbs.ShowMainForm()
            Dim boxes As New MessageBoxWatch(frm)
            frm.CreateSqlCnn(True)
            Directory.CreateDirectory(frm.GetIXLAROUpdateSharePath())
            ' With the owner login there, the restore also makes it the database owner.
            dbs.SqlScalar("master", "CREATE LOGIN [WAESBSys] WITH PASSWORD = 'Test-sys-1'")

            ' Both dialogs (which database, where its files go) are answered as a user would:
            ' the WAESB row in the first, the preselected default in the second.
            Dim tmr As New Timer With {.Interval = 200}
            AddHandler tmr.Tick, Sub()
                                     Dim f As Form = Application.OpenForms.OfType(Of Global.TeldaRix.frmGetValueFromDialog).FirstOrDefault(Function(x) x.Visible)
                                     If f Is Nothing Then Return
                                     Dim dgv As DataGridView = CType(f.Controls.Find("dgvValueList", True)(0), DataGridView)
                                     For Each row As DataGridViewRow In dgv.Rows
                                         If row.Cells.Cast(Of DataGridViewCell).Any(Function(c) "WAESB".Equals(c.Value)) Then dgv.CurrentCell = row.Cells(1)
                                     Next
                                     CType(f.Controls.Find("btnOK", True)(0), Button).PerformClick()
                                 End Sub
            tmr.Start()
            frm.btnStartCreateDataBases.PerformClick()
            tmr.Dispose()

            Assert.Empty(boxes.Texts)
            Assert.Equal(9, CInt(dbs.SqlScalar("WAESB", "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME IN ('DBInfo','DBInfoFK','Usr','SnLog','ST','UnitCalc','Zub','ZubDet','PatDosHist')")))
            Assert.Equal(3, CInt(dbs.SqlScalar("WAESB", "SELECT COUNT(*) FROM dbo.DBInfoFK")))
            boxes.Dispose()
            frm.Close()
        End Using
        File.Delete(strBakFile)
    End Sub

End Class
