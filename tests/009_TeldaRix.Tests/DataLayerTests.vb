Imports System.Data.Common
Imports System.IO
Imports Xunit
Imports SQLTools = TeldaRix.clsDataSQLTools

' Short tests of 009's data layer, on the example database (ExampleDb).
Public Class DataLayerTests

    ' Connections and SQL.
    <Fact>
    Public Sub AccessConnectionScriptAndLookups()
        Dim intCmds As Integer
        ' Create reports through its ByRef argument how many statements it ran.
        Using cnn As DbConnection = ExampleDb.Create(intCmds)
            ' 3 tables and 8 rows; the statements led by comment lines run too.
            Assert.Equal(11, intCmds)
            ' The connection's provider type maps back to MSAccess, and the Access string is a Jet
            ' 4.0 string with only the data source filled in.
            Assert.Equal(SQLTools.DBSysEnum.MSAccess, SQLTools.GetDBSystemIDFromConnectionType(cnn))
            Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=/db/x.mdb;", SQLTools.BuildConnetionString(SQLTools.DBSysEnum.MSAccess, "", "/db/x.mdb", "", ""))
            Assert.Equal(SQLTools.CnnOpenRetEnum.Opened, SQLTools.OpenCnn(cnn))
            ' A second OpenCnn on an open connection leaves it open and reports WasOpenYet instead
            ' of Opened.
            Assert.Equal(SQLTools.CnnOpenRetEnum.WasOpenYet, SQLTools.OpenCnn(cnn))
            cnn.Close()

            ' A script with LF line ends goes out statement by statement.
            Assert.Equal(2, New SQLTools().ExecuteSQLScript(cnn, "UPDATE Artikel SET Preis = 4 WHERE PZN = '01234567';" & vbLf & "DELETE FROM Artikel WHERE PZN = '02345678';" & vbLf))
            ' This runs on the connection closed above, so the helpers open it themselves when
            ' needed.
            Assert.Equal(1, SQLTools.ExecuteSqlText(cnn, "UPDATE Kunden SET Ort = 'Kiel' WHERE KundenID = 3", True))
            Assert.Equal("Kiel", SQLTools.DLookup(cnn, "Kunden", "Ort", "KundenID", 3))
            ' This DLookup overload takes field, table and criteria text with the connection last;
            ' the value 4 comes from the script's UPDATE.
            Assert.Equal(4.0, CDbl(SQLTools.DLookup("Preis", "Artikel", "PZN = '01234567'", cnn)))
            ' Customer 1 has two orders; PZN 02345678 is gone because the script deleted it.
            Assert.Equal(2, SQLTools.CountRec(cnn, "Bestellungen", "KundenID = 1"))
            Assert.True(SQLTools.RecordExists(cnn, "Kunden", "KundenID", 2))
            Assert.False(SQLTools.RecordExists(cnn, "Artikel", "PZN", "02345678"))
            Assert.Equal({"Apotheke am Markt"}, SQLTools.GetListOfValuesString(cnn, "Name", "Kunden", "Ort = 'Berlin'").ToArray)
            ' The values are sorted before comparing, so the result does not depend on read order.
            Assert.Equal({1, 1, 2}, SQLTools.GetListOfValuesInteger(cnn, "KundenID", "Bestellungen").OrderBy(Function(i) i).ToArray)
            ' The dictionary, Hashtable and DataTable variants read the same kind of record
            ' through a reader, keyed by column name.
            Dim dict As Dictionary(Of String, Object) = SQLTools.GetRecAsDictionaryByReader(cnn, "Kunden", "KundenID = 2")
            Assert.Equal("Stern-Apotheke", dict("Name"))
            Assert.Equal("Hamburg", SQLTools.GetRecAsHashTableByReader(cnn, "Kunden", "KundenID = 2")("Ort"))
            Assert.Equal(1, SQLTools.GetRecAsDataTableByReader(cnn, "Kunden", "KundenID", 1).Rows.Count)

            ' The reader is handed back open; the connection it opened closes with it.
            Dim cmd As DbCommand = cnn.CreateCommand
            cmd.CommandText = "SELECT Name FROM Kunden ORDER BY KundenID"
            Using rdr As DbDataReader = SQLTools.CommandExecuteReader(cmd)
                Assert.True(rdr.Read)
                Assert.Equal("Apotheke am Markt", rdr.GetString(0))
            End Using
            Assert.Equal(ConnectionState.Closed, cnn.State)
        End Using
    End Sub

    ' Loading DataTables, with key and defaults from the schema.
    <Fact>
    Public Sub DataTablesWithSchemaAndChildRows()
        Using cnn As DbConnection = ExampleDb.Create()
            ' With both trailing flags set, the table gets KundenID as its PrimaryKey and each
            ' column's database default in its ExtendedProperties.
            Dim dt As DataTable = SQLTools.GetDataTable(cnn, "Kunden", "", "KundenID", "Kunden", Nothing, Nothing, Nothing, True, True)
            Assert.Equal(3, dt.Rows.Count)
            Assert.Equal("KundenID", dt.PrimaryKey.Single.ColumnName)
            ' The default is kept as the SQL expression text, so a string default keeps its single
            ' quotes.
            Assert.Equal("'Berlin'", CStr(dt.Columns("Ort").ExtendedProperties(SQLTools.conDBColumnDftValExprDataColumnExtendedPropName)))

            ' The filter and order are applied to the given SELECT; only the two active customers
            ' come back, sorted by name.
            Dim dtRdr As DataTable = SQLTools.GetDataTableByReader(cnn, "SELECT KundenID, Name FROM Kunden", "Aktiv = 1", "Name", "Aktive")
            Assert.Equal({"Apotheke am Markt", "Stern-Apotheke"}, dtRdr.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).ToArray)

            ' Orders are fetched for the KundenID values of the parent rows; all three orders
            ' belong to customers 1 and 2.
            Dim dtChild As DataTable = SQLTools.GetChildTblDataOnParentTblData(cnn, dtRdr, "KundenID", "Bestellungen", "KundenID")
            Assert.Equal(3, dtChild.Rows.Count)
        End Using
    End Sub

    ' Write-back of single records (SaveDataTableToDB and InsertRecordToDB: DataSQLToolsTests).
    <Fact>
    Public Sub UpdateDeleteAndSyncRecords()
        Using cnn As DbConnection = ExampleDb.Create()
            ' The array alternates column name and value; the result is the number of affected
            ' records.
            Assert.Equal(1, SQLTools.UpdateRecordToDB(cnn, {"Ort", "Bremen", "Rabatt", 3}, "Kunden", "KundenID", 2))
            Assert.Equal("Bremen", SQLTools.DLookup(cnn, "Kunden", "Ort", "KundenID", 2))

            Dim dt As DataTable = SQLTools.GetDataTable(cnn, "Kunden", "", "KundenID", "Kunden", Nothing, Nothing, Nothing, True)
            ' Rows.Find works only because GetDataTable set KundenID as the primary key.
            Dim dr As DataRow = dt.Rows.Find(3)
            dr("Name") = "Linden-Apotheke Süd"
            ' The DataRow overload writes the row's values back and selects the record by the
            ' named key column.
            Assert.Equal(1, SQLTools.UpdateRecordToDB(cnn, dr, "Kunden", "KundenID"))
            Assert.Equal("Linden-Apotheke Süd", SQLTools.DLookup(cnn, "Kunden", "Name", "KundenID", 3))

            ' With no key name given, each column of a two-column key selects the record.
            SQLTools.ExecuteSqlText(cnn, "CREATE TABLE Pos (BestNr INTEGER, PosNr INTEGER, Menge INTEGER, PRIMARY KEY (BestNr, PosNr))")
            SQLTools.ExecuteSqlText(cnn, "INSERT INTO Pos VALUES (1, 1, 5)")
            SQLTools.ExecuteSqlText(cnn, "INSERT INTO Pos VALUES (1, 2, 7)")
            ' A table loaded from a SELECT has neither name nor key, so both are set by hand for
            ' the nameless UpdateRecordToDB call below.
            Dim dtPos As DataTable = SQLTools.GetDataTable(cnn, "SELECT * FROM Pos ORDER BY PosNr")
            dtPos.TableName = "Pos"
            dtPos.PrimaryKey = {dtPos.Columns("BestNr"), dtPos.Columns("PosNr")}
            dtPos.Rows(1)("Menge") = 9
            Using box As New MsgBoxCatcher
                Assert.Equal(1, SQLTools.UpdateRecordToDB(cnn, dtPos.Rows(1)))
            End Using
            ' Only the row with PosNr 2 changed from 7 to 9 while the other keeps 5, which shows
            ' both key columns were in the WHERE clause.
            Assert.Equal({5, 9}, SQLTools.GetListOfValuesInteger(cnn, "Menge", "Pos").OrderBy(Function(i) i).ToArray)

            SQLTools.ExecuteSqlText(cnn, "UPDATE Kunden SET Ort = 'Ulm' WHERE KundenID = 3")
            ' The change made directly in the database is copied into dr, so Ort becomes Ulm; the
            ' result is 1 for the one record read.
            Assert.Equal(1, SQLTools.SyncDataRowToDBValues(cnn, dr, "Kunden", "KundenID"))
            Assert.Equal("Ulm", dr("Ort"))

            ' Without a row, the criteria come as a column/value array: both orders of customer 1
            ' are deleted, giving 2.
            Assert.Equal(2, SQLTools.DeleteRecordInDB(cnn, "Bestellungen", "", Nothing, {"KundenID", 1}))
            ' The DataRow overload deletes by the named key; removing customer 1 leaves two of the
            ' three customers.
            Assert.Equal(1, SQLTools.DeleteRecordInDB(cnn, dt.Rows.Find(1), "Kunden", "KundenID"))
            Assert.Equal(2, SQLTools.CountRec(cnn, "Kunden", ""))
        End Using
    End Sub

    ' Structure read through GetOleDbSchemaTable.
    <Fact>
    Public Sub RelationsInsertOrderTablesAndKeys()
        Using cnn As DbConnection = ExampleDb.Create()
            ' The example schema has exactly one relation, Kunden.KundenID to
            ' Bestellungen.KundenID.
            Dim dtRel As DataTable = Global.TeldaRix.clsDBStructureInfo.GetDBRelationsTbl(cnn)
            Dim rel As DataRow = dtRel.Rows.Cast(Of DataRow).Single
            Assert.Equal({"Kunden", "KundenID", "Bestellungen", "KundenID"}, {rel("PK_TABLE_NAME"), rel("PK_COLUMN_NAME"), rel("FK_TABLE_NAME"), rel("FK_COLUMN_NAME")})

            ' The insert order lists parent tables before the tables that reference them.
            Dim lstOrder As List(Of String) = Global.TeldaRix.clsDBStructureInfo.GetDataInsertOrderTblNameList(Nothing, cnn)
            Assert.True(lstOrder.IndexOf("Kunden") < lstOrder.IndexOf("Bestellungen"))
            Assert.Equal({"Artikel", "Bestellungen", "Kunden"}, Global.TeldaRix.clsDBStructureInfo.GetDBTblNameList(cnn).OrderBy(Function(s) s).ToArray)
            ' Artikel's key is the single column PZN.
            Assert.Equal({"PZN"}, Global.TeldaRix.clsDBStructureInfo.GetDBTablePrimKeyColumnNames(cnn, "Artikel").ToArray)

            ' Two tables that reference each other still come after their other parents.
            Dim dtCycle As New DataTable
            dtCycle.Columns.Add("PK_TABLE_NAME")
            dtCycle.Columns.Add("FK_TABLE_NAME")
            ' Each string is parent>child: Auftrag and Rechnung reference each other, Mandant is
            ' Auftrag's other parent, and Zahlung references Rechnung.
            For Each strRel As String In {"Mandant>Auftrag", "Rechnung>Auftrag", "Auftrag>Rechnung", "Rechnung>Zahlung"}
                dtCycle.Rows.Add(strRel.Split(">"c))
            Next
            ' Mandant has no parent and comes first; the Auftrag–Rechnung cycle follows, and
            ' Zahlung comes after Rechnung; the relations table is built without a connection.
            Assert.Equal({"Mandant", "Auftrag", "Rechnung", "Zahlung"}, Global.TeldaRix.clsDBStructureInfo.GetDataInsertOrderTblNameList(Global.TeldaRix.clsDBStructureInfo.CreateDBRelationsInfoTable(dtCycle)).ToArray)
        End Using
    End Sub

    ' CSV out and CSV to XML (GetCsvFileAsDataTable needs the Jet text driver: README).
    <Fact>
    Public Sub CsvFileAndCsvToXml()
        Using cnn As DbConnection = ExampleDb.Create()
            Dim dt As DataTable = SQLTools.GetDataTable(cnn, "SELECT PZN, Bezeichnung, Preis FROM Artikel ORDER BY PZN")
            Dim strCsv As String = ExampleDb.NewTempPath(".csv")
            ' The result counts data rows only (2); the header line is written in addition, with
            ' ';' between fields and ',' as decimal mark.
            Assert.Equal(2, Global.TeldaRix.clsCSV.DataTableToCSVFile(dt, strCsv, ";", ","))
            Dim lines() As String = File.ReadAllLines(strCsv)
            Assert.Equal("PZN;Bezeichnung;Preis", lines(0))
            ' Text columns are quoted and numbers are not, so PZN stays text with its leading
            ' zero.
            Assert.Equal("""01234567"";""Pflaster 10 Stück"";3,95", lines(1))

            Dim strXml As String = ExampleDb.NewTempPath(".xml")
            ' Header names become element names, and each data line becomes a Rec under RootNode,
            ' so Rec[2] is the second article.
            Call New Global.TeldaRix.clsCSV().CSVFileToXML(strCsv, strXml)
            Dim xml As New Xml.XmlDocument
            xml.Load(strXml)
            Assert.Equal("Salbe 50 g", xml.SelectSingleNode("/RootNode/Rec[2]/Bezeichnung").InnerText)
        End Using
    End Sub

    ' DAO-style recordset.
    <Fact>
    Public Sub DaoRecordsetSnapshotAndDynaset()
        Using cnn As DbConnection = ExampleDb.Create()
            Dim rs As New Global.TeldaRix.DAOsim.DAORecordset
            rs.SetCnn(cnn)
            ' The last two arguments name the table and key column that changes are written back
            ' to.
            rs.LoadDataTable("SELECT * FROM Kunden ORDER BY KundenID", Global.TeldaRix.DAOsim.DAORecordset.OpenDaoRecordsetTypeEnum.dbOpenSnapshot, "Kunden", "KundenID")
            rs.MoveLast()
            Assert.Equal("Linden-Apotheke", rs.Fields("Name").Value)
            ' A snapshot is read-only, so Edit throws.
            Assert.Throws(Of Exception)(Sub() rs.Edit())

            rs = New Global.TeldaRix.DAOsim.DAORecordset
            rs.SetCnn(cnn)
            ' A bare table name as the source loads the whole table; a dynaset allows editing,
            ' adding and deleting.
            rs.LoadDataTable("Kunden", Global.TeldaRix.DAOsim.DAORecordset.OpenDaoRecordsetTypeEnum.dbOpenDynaset, "Kunden", "KundenID")
            ' FindFirst takes a filter expression; NoMatch False means the cursor is on customer
            ' 2, the Hamburg record.
            rs.FindFirst("Ort = 'Hamburg'")
            Assert.False(rs.NoMatch)
            rs.Edit()
            rs.Fields("Rabatt").Value = 7
            rs.Update()
            ' Update has written the edit to the database at once, as the DLookup shows.
            Assert.Equal(7.0, CDbl(SQLTools.DLookup(cnn, "Kunden", "Rabatt", "KundenID", 2)))

            rs.AddNew()
            rs.Fields("Name").Value = "Neue Apotheke"
            rs.Update()
            ' After Update, the added row exists in the database.
            Assert.Equal(1, SQLTools.CountRec(cnn, "Kunden", "Name = 'Neue Apotheke'"))
            ' AddNew then CancelUpdate drops the new row and goes back to the record before.
            rs.AddNew()
            rs.Fields("Name").Value = "Verworfen"
            rs.CancelUpdate()
            Assert.Equal("Neue Apotheke", rs.Fields("Name").Value)

            rs.FindFirst("KundenID = 3")
            ' Delete removes the current record from the database at once.
            rs.Delete()
            Assert.False(SQLTools.RecordExists(cnn, "Kunden", "KundenID", 3))
        End Using
    End Sub

    ' COM wrappers on an Access connection (the SQL Server helpers: SqlServerStandInPathsTests).
    <Fact>
    Public Sub ComCommandDataTableAndDictionary()
        Using cnn As DbConnection = ExampleDb.Create()
            Dim cmd As New Global.TeldaRix.clsCOMcmd
            cmd.Cnn = cnn
            cmd.CommandText = "SELECT Name FROM Kunden WHERE KundenID = 2"
            Using rdr As DbDataReader = cmd.ExecuteReader()
                Assert.True(rdr.Read)
                Assert.Equal("Stern-Apotheke", rdr.GetString(0))
            End Using

            Dim cdt As New Global.TeldaRix.clsCOMDataTable
            Assert.True(cdt.CreateDataTableBySqlSelectCnn(cnn, "SELECT * FROM Artikel", "Artikel"))
            Assert.True(cdt.SetDataTablePrimKey("PZN"))
            Assert.Equal("Salbe 50 g", cdt.GetDataRowColValue(cdt.FindDataRowByPrimKeyVal("02345678"), "Bezeichnung"))
            Assert.Equal(2, cdt.RowCount)

            Dim dict As New Global.TeldaRix.clsCOMDictionary
            Assert.True(dict.AddStringObjEntry("Kunden", cdt.RowCount))
            Dim objVal As Object = Nothing
            Assert.True(dict.GetStringObjValue("Kunden", objVal))
            Assert.Equal(2, objVal)
        End Using
    End Sub

    ''' <summary>
    ''' Builds a dynaset over an in-memory table with Ids 1 to 3 and no connection; AcceptChanges
    ''' marks the rows as unchanged so later deletes and adds show up as row states.
    ''' </summary>
    Private Shared Function NewDynaset() As Global.TeldaRix.DAOsim.DAORecordset
        Dim dt As New DataTable("T")
        dt.Columns.Add("Id", GetType(Integer))
        For i As Integer = 1 To 3
            dt.Rows.Add(i)
        Next
        dt.AcceptChanges()
        Dim rs As New Global.TeldaRix.DAOsim.DAORecordset
        rs.SetDataTable(dt, Global.TeldaRix.DAOsim.DAORecordset.OpenDaoRecordsetTypeEnum.dbOpenDynaset, "T", "Id")
        Return rs
    End Function

    ' Delete the last record, step back, then MoveLast lands on the new last record.
    <Fact>
    Public Sub DaoRecordsetDeleteThenMoveBack()
        Dim rs As Global.TeldaRix.DAOsim.DAORecordset = NewDynaset()
        rs.MoveLast()
        ' Deleting Id 3 leaves the cursor on a deleted row, so MovePrevious and MoveLast must skip
        ' it; RecordCount counts only the two rows left.
        rs.Delete()
        rs.MovePrevious()
        rs.MoveLast()
        Assert.Equal(2, rs.Fields("Id").Value)
        Assert.Equal(2, rs.RecordCount)
    End Sub

    ' Delete a record, then AddNew and Update keep the new record and drop the deleted one.
    <Fact>
    Public Sub DaoRecordsetDeleteThenAddNew()
        Dim rs As Global.TeldaRix.DAOsim.DAORecordset = NewDynaset()
        ' Without a move the cursor is on the first record, so Id 1 is deleted.
        rs.Delete()
        rs.AddNew()
        rs.Fields("Id").Value = 4
        rs.Update()
        Assert.Equal(4, rs.Fields("Id").Value)
        ' DataTable.Select skips rows in the Deleted state by default, so Id 1 is absent even if
        ' its row is still in the table.
        Assert.Equal({2, 3, 4}, rs.DataTable.Select("", "Id").Select(Function(r) CInt(r("Id"))).ToArray())
    End Sub

End Class

' clsCOMcnn's SQL-Server-only helpers against the SQL Server stand-in.
Public Class ComCnnSqlServerTests
    Implements IClassFixture(Of SqlServerStandInProcess)

    Private ReadOnly _srv As SqlServerStandInProcess

    ''' <summary>
    ''' As a class fixture, one SqlServerStandInProcess is created before the first test of this
    ''' class and shared by all of its tests.
    ''' </summary>
    Public Sub New(srv As SqlServerStandInProcess)
        _srv = srv
    End Sub

    <Fact>
    Public Sub ComConnectionHelpersOnSqlServer()
        ' A random eight-character database name keeps each run apart on the shared server.
        Dim strDB As String = "K" & Guid.NewGuid().ToString("N").Substring(0, 8)
        SQLTools.ExecuteSqlText(_srv.CreateCnn("master"), "CREATE DATABASE [" & strDB & "]")
        Dim c As New Global.TeldaRix.clsCOMcnn
        ' Connects as sa to the new database on the fixture's port, which is passed separately
        ' from the server address.
        c.CreateCnnByParameters(SQLTools.DBSysEnum.MSSQLServer, "127.0.0.1", strDB, "sa", SqlServerStandInProcess.SaPassword, False, "$UseDft$", _srv.Port)
        c.ExecuteNonQuerySqlSrv("CREATE TABLE dbo.Kunden (KundenID int IDENTITY(1,1) NOT NULL PRIMARY KEY, Name nvarchar(50), Ort nvarchar(50))", blnReThrowEx:=True)
        ' The result is the number of affected rows (2); the lookup below relies on the second row
        ' getting KundenID 2.
        Assert.Equal(2, c.ExecuteNonQuerySqlSrv("INSERT INTO dbo.Kunden (Name, Ort) VALUES (N'Stern-Apotheke', N'Hamburg'), (N'Linden-Apotheke', N'München')", True, blnReThrowEx:=True))
        Assert.Equal("München", c.LookupValueSqlSrv("Ort", "dbo.Kunden", "KundenID = 2"))
        Assert.Equal(2, c.CountRecSqlSrv("dbo.Kunden"))
        Assert.True(c.RecordExistsSqlSrv("dbo.Kunden", "Name = N'Stern-Apotheke'"))
        Dim objName As Object = Nothing
        ' The first row of the SELECT is read into a clsCOMDictionary keyed by column name.
        Assert.True(c.GetRecAsCOMDict("SELECT Name, Ort FROM dbo.Kunden WHERE KundenID = 1", blnReThrowEx:=True).GetStringObjValue("Name", objName))
        Assert.Equal("Stern-Apotheke", objName)
        Assert.True(c.DeleteRecordOnPrimKeySqlSrv("dbo.Kunden", "KundenID", 1))
        ' After the delete by key 1, one customer remains.
        Assert.Equal(1, c.CountRecSqlSrv("dbo.Kunden"))
    End Sub

End Class
