Imports System.Data.Common
Imports System.IO
Imports Xunit
Imports SQLTools = TeldaRix.clsDataSQLTools

''' <summary>
''' Drives clsDataMgr against a throwaway Access file and checks the database after each edit to its
''' DataTable, with no explicit save call in between.
''' </summary>
Public Class DataMgrTests

    ' The settings of 006's value-mapping editor: every added, changed or deleted row is saved at
    ' once, one record at a time, without asking.
    <Fact>
    Public Sub SaveToDBOnRowEvents_SavesEachAddChangeAndDeleteAtOnce()
        ' A zero-byte file with a GUID name in the temp folder is handed to CreateCnn as the
        ' Access database, so each run starts from its own empty store.
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "TeldaRixTest-" & Guid.NewGuid().ToString("N") & ".mdb")
        File.WriteAllBytes(strFile, New Byte() {})
        Using cnn As DbConnection = SQLTools.CreateCnn(SQLTools.DBSysEnum.MSAccess, "", strFile, "", "")
            SQLTools.ExecuteSqlText(cnn, "CREATE TABLE Kunden (KundenID INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT, Ort TEXT)")
            SQLTools.ExecuteSqlText(cnn, "INSERT INTO Kunden (Name, Ort) VALUES ('A', 'Bern')")
            SQLTools.ExecuteSqlText(cnn, "INSERT INTO Kunden (Name, Ort) VALUES ('B', 'Basel')")

            Dim mgr As New Global.TeldaRix.clsDataMgr
            mgr.Init(cnn)
            Assert.True(mgr.SetData("Kunden", , , , "KundenID", SQLTools.SetDataTableColumDftValModeEnum.DontSet,
                                    SQLTools.PrimKeyFldValueGenModeEnum.DBAutoVal, Global.TeldaRix.clsEnums.PermValEnum.clsEnums_ALL))
            ' All save flags and both no-question modes are set before the first edit, because the
            ' row events raised by the edits below are what write to the database.
            mgr.MySaveCurrentRecordOnly = True
            mgr.MySaveToDBOnRowAdded = True
            mgr.MySaveToDBOnRowChanged = True
            mgr.MySaveToDBOnRowDeleted = True
            mgr.MyAskBeforeAddRowModeID = Global.TeldaRix.clsDataMgr.AskBeforeAddChangeDeleteEnum.clsDataMgr_AB_NoQuestion
            mgr.MyAskBeforeChangeRowModeID = Global.TeldaRix.clsDataMgr.AskBeforeAddChangeDeleteEnum.clsDataMgr_AB_NoQuestion
            Dim dt As DataTable = mgr.MyDataTable

            ' Changing a cell of customer 1 must reach the database at once; the Unchanged state
            ' then shows that the row's changes were accepted after the save.
            dt.Rows(0)("Ort") = "Zürich"
            Assert.Equal("Zürich", SQLTools.DLookup(cnn, "SELECT Ort FROM Kunden WHERE KundenID=1"))
            Assert.Equal(DataRowState.Unchanged, dt.Rows(0).RowState)

            Dim dr As DataRow = dt.NewRow
            dr("Name") = "C"
            dr("Ort") = "Chur"
            dt.Rows.Add(dr)
            ' The new row gets key 3 from the database's autoincrement, and the key is written
            ' back into the DataRow during Rows.Add.
            Assert.Equal(3, CInt(dr("KundenID")))
            Assert.Equal("Chur", SQLTools.DLookup(cnn, "SELECT Ort FROM Kunden WHERE KundenID=3"))

            ' Rows(1) is customer B (key 2), since the rows are A, B, C; after the delete only
            ' keys 1 and 3 remain, hence the count of 2.
            dt.Rows(1).Delete()
            Assert.Equal(0, SQLTools.CountRec(cnn, "Kunden", "KundenID=2"))
            Assert.Equal(2, SQLTools.CountRec(cnn, "Kunden", ""))
        End Using
    End Sub

End Class
