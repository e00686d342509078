Imports System.Xml
Imports Xunit
Imports PelneRex

Public Class CreatorAndToolsTests

    <Fact>
    Public Sub CreateImportDfnTemplate_DescribesThePrimaryTableAndItsContext()
        Using db As New TestDb, box As New MsgBoxCatcher
            ' The foreign key from Artikel to Hersteller is what makes Hersteller part of the
            ' template.
            db.Execute("CREATE TABLE Hersteller (HerstID INTEGER PRIMARY KEY, HerstName VARCHAR(50)); ALTER TABLE Artikel ADD COLUMN HerstID INT REFERENCES Hersteller (HerstID)")
            Dim cr As New clsImpDfnCreator
            cr.Cnn = db.Cnn
            cr.DBSysID = TeldaRix.clsDataSQLTools.DBSysEnum.MSAccess
            cr.PrimaryDataTableList = "Artikel"
            Dim strFile As String = IO.Path.Combine(db.Dir, "tpl.xml")
            Dim doc As XmlDocument = cr.CreateImportDfnTemplate(strFile)

            Assert.True(IO.File.Exists(strFile))
            ' The template is both written to the file and returned as a document.
            Dim nTbl As XmlNode = doc.SelectSingleNode("/ImpDfn/InsUpdHandling/Tbl[TblName='Artikel']")
            Assert.Equal("1", nTbl.SelectSingleNode("TblType").InnerText)
            Assert.Equal("ArtID", nTbl.SelectSingleNode("PrimKeyFldName").InnerText)
            Assert.Equal("1", nTbl.SelectSingleNode("PrimKeyFldDTransContextID").InnerText)
            ' The autoincrement key ArtID is marked as generated by the identity mode and bound to
            ' context 1.
            Assert.Equal(CInt(TeldaRix.clsDataSQLTools.PrimKeyFldValueGenModeEnum.IdentitySBAutoInc).ToString, nTbl.SelectSingleNode("PrimKeyFldValueGenMode").InnerText)
            ' The identity key is left to the database on insert; on update a mapped key keeps its translation.
            Dim nKey As XmlNode = nTbl.SelectSingleNode("FldList/Fld[FldName='ArtID']")
            Assert.Equal(CInt(clsDataImport.FldDataModeEnum.DBDefaultValOnIns).ToString, nKey.SelectSingleNode("Ins/DataMode").InnerText)
            Assert.Equal(CInt(clsDataImport.FldDataModeEnum.DTransValOrOriginal).ToString, nKey.SelectSingleNode("Upd/DataMode").InnerText)
            Assert.Equal(CInt(clsDataImport.FldDataModeEnum.OrigVal).ToString, nTbl.SelectSingleNode("FldList/Fld[FldName='ArtName']/Ins/DataMode").InnerText)
            Assert.Equal("Artikel", doc.SelectSingleNode("/ImpDfn/InsUpdHandling/DTransContextSettings/Context[ContextID='1']/LookupTblName").InnerText)
            ' A referenced table gets TblType 0, against 1 for the primary table, and comes first
            ' in DataTablesProcOrder.
            Assert.Equal("0", doc.SelectSingleNode("/ImpDfn/InsUpdHandling/Tbl[TblName='Hersteller']/TblType").InnerText)
            Assert.Equal("Hersteller;Artikel", doc.SelectSingleNode("/ImpDfn/InsUpdHandling/DataTablesProcOrder").InnerText)
            ' No message box may come up while the template is made.
            Assert.Empty(box.Texts)
        End Using
    End Sub

    ''' <summary>
    ''' A parent Auftrag with one row and a child Pos with two rows, tied by the relation
    ''' Auftrag_Pos on AuftrID.
    ''' </summary>
    Private Function NewParentChildDataSet() As DataSet
        Dim ds As New DataSet("dbg")
        Dim dtP As DataTable = ds.Tables.Add("Auftrag")
        dtP.Columns.Add("AuftrID", GetType(Integer))
        dtP.PrimaryKey = {dtP.Columns(0)}
        Dim dtC As DataTable = ds.Tables.Add("Pos")
        dtC.Columns.Add("PosID", GetType(Integer))
        dtC.Columns.Add("AuftrID", GetType(Integer))
        dtC.PrimaryKey = {dtC.Columns(0)}
        ds.Relations.Add("Auftrag_Pos", dtP.Columns(0), dtC.Columns(1))
        dtP.Rows.Add(1) : dtC.Rows.Add(10, 1) : dtC.Rows.Add(11, 1)
        Return ds
    End Function

    <Fact>
    Public Sub ShowDataSetMSGrid_OffersTablesAndTheChildrenOfTheMainTable()
        Dim ds As DataSet = NewParentChildDataSet()
        ds.Tables.Add("Notiz").Columns.Add("Text")
        Using frm As New frmShowDataSetMSGrid
            frm.LoadDataSet(ds, "Auftrag", False)
            ' The main-table list starts with an empty entry and holds the table names sorted,
            ' including Notiz, which has no primary key.
            Assert.Equal({"", "Auftrag", "Notiz", "Pos"}, frm.cboSelectMainTable.Items.Cast(Of String).ToArray)
            Assert.Equal("Auftrag", frm.dgvMaster.DataMember)
            ' Child entries name the child table and its relation column as table.column, after an
            ' empty entry.
            Assert.Equal({"", "Pos.AuftrID"}, frm.cboSelectChildTable.Items.Cast(Of String).ToArray)
            ' A table without a primary key is shown too.
            frm.cboSelectMainTable.SelectedItem = "Notiz"
            Assert.Equal("Notiz", frm.dgvMaster.DataMember)
        End Using
        ' Each relation name is followed by a line break, so one relation gives "Auftrag_Pos" plus
        ' vbCrLf.
        Assert.Equal("Auftrag_Pos" & vbCrLf, clsTools.ListDataSetRelationNames(NewParentChildDataSet()))
    End Sub

    <Fact>
    Public Sub ShowDataTableInGrid_ShowsTheTableInTheDataViewer()
        Dim dt As DataTable = NewParentChildDataSet().Tables("Pos")
        ' The viewer is shown but not returned, so the test looks it up among the open forms;
        ' Single fails if there is none or more than one.
        clsTools.ShowDataTableInGrid(dt)
        Dim frm = Windows.Forms.Application.OpenForms.OfType(Of TeldaRix.frmDataViewer).Single
        Try
            Assert.Equal("Pos", frm.Text)
            ' Assert.Same shows that the grid uses the given table itself, not a copy.
            Assert.Same(dt, frm.GetDataGridDataTable)
            Assert.True(frm.Visible)
        Finally
            frm.Close()
        End Try
    End Sub

End Class
