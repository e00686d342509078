Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit
Imports SQLTools = TeldaRix.clsDataSQLTools

''' <summary>009's SQL Server paths (clsDataSQLTools with DBSysEnum.MSSQLServer) against the stand-in.</summary>
Public Class SqlServerStandInPathsTests
    Implements IClassFixture(Of SqlServerStandInProcess)

    ''' <summary>
    ''' The single server process this test class shares; xUnit creates one fixture per class and
    ''' passes it to the constructor below.
    ''' </summary>
    Private ReadOnly _srv As SqlServerStandInProcess

    Public Sub New(srv As SqlServerStandInProcess)
        _srv = srv
    End Sub

    ''' <summary>A fresh database with a table keyed by an identity column.</summary>
    Private Function NewDatabase() As DbConnection
        ' The name is "T" plus the first 8 hex digits of a new GUID, so it always starts with a
        ' letter and each test gets its own database and tables.
        Dim strDB As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim cnnMaster As DbConnection = _srv.CreateCnn("master")
        ' The database is created through a connection to master. The expected -1 is the usual
        ' ADO.NET result for a statement that affects no rows, such as DDL.
        Assert.Equal(-1, SQLTools.ExecuteSqlText(cnnMaster, "CREATE DATABASE [" & strDB & "]"))
        Dim cnn As DbConnection = _srv.CreateCnn(strDB)
        ' IDENTITY(1,1) numbers the first insert 1 and the next one 2. The later tests rely on
        ' these numbers, for example in Rows.Find(1), the expected "TOP 1" value of 2, and the new
        ' key 3.
        SQLTools.ExecuteSqlText(cnn, "CREATE TABLE [dbo].[Artikel] ([ArtID] [int] IDENTITY(1,1) NOT NULL, [Name] [nvarchar](50) NOT NULL, " &
                                     "[Preis] [money] NULL, [Stand] [datetime] NULL, CONSTRAINT [PK_Artikel] PRIMARY KEY CLUSTERED ([ArtID] ASC))")
        Return cnn
    End Function

    <Fact>
    Public Sub CreateCnn_ExecuteSqlText_DLookup_RoundTrip()
        Dim cnn As DbConnection = NewDatabase()
        Assert.IsType(Of SqlConnection)(cnn)
        ' Broken is only a value that cannot equal Open, so any OpenCnn result other than Opened
        ' fails the assertion.
        Assert.Equal(ConnectionState.Open, If(SQLTools.OpenCnn(cnn) = SQLTools.CnnOpenRetEnum.Opened, cnn.State, ConnectionState.Broken))
        ' Both INSERTs run as one batch, and their affected-row counts are summed to 2.
        Assert.Equal(2, SQLTools.ExecuteSqlText(cnn, "INSERT INTO dbo.Artikel (Name, Preis) VALUES (N'Salbe', 4.5); INSERT INTO dbo.Artikel (Name, Preis) VALUES (N'Tee', 2)"))
        ' The connection is closed here so the DLookup calls below must open it themselves.
        cnn.Close()

        ' DLookup opens and closes the connection itself; names compare case-insensitively as on SQL Server
        Assert.Equal(4.5D, CDec(SQLTools.DLookup(cnn, "SELECT Preis FROM dbo.Artikel WHERE Name = 'salbe'")))
        ' The second row of the batch above ("Tee") got identity 2.
        Assert.Equal(2, SQLTools.DLookup(cnn, "SELECT TOP 1 ArtID FROM Artikel ORDER BY ArtID DESC"))
        ' No row has ArtID 99, so the third argument comes back as the result.
        Assert.Equal("keiner", SQLTools.DLookup(cnn, "SELECT Name FROM Artikel WHERE ArtID = 99", "keiner"))
        Assert.Equal(ConnectionState.Closed, cnn.State)
    End Sub

    <Fact>
    Public Sub ExecuteSqlText_WithNoCount_ReturnsRowCountFromAtAtRowcount()
        Dim cnn As DbConnection = NewDatabase()
        ' Rows A, B and C are added. Only B is excluded by the updates below, so each update
        ' touches 2 rows.
        SQLTools.ExecuteSqlText(cnn, "INSERT INTO Artikel (Name) VALUES ('A'); INSERT INTO Artikel (Name) VALUES ('B'); INSERT INTO Artikel (Name) VALUES ('C')")
        ' Open does not throw here, so ExecuteSqlText has left the connection closed after opening
        ' it for the inserts.
        cnn.Open()
        Try
            ' under NOCOUNT the statement reports no count (-1); the branch for SQL Server asks @@ROWCOUNT
            Assert.Equal(-1, SQLTools.ExecuteSqlText(cnn, "SET NOCOUNT ON; UPDATE Artikel SET Preis = 1 WHERE Name <> 'B'"))
            ' With the extra True argument the count is read back after the batch: rows A and C
            ' give 2.
            Assert.Equal(2, SQLTools.ExecuteSqlText(cnn, "SET NOCOUNT ON; UPDATE Artikel SET Preis = 1 WHERE Name <> 'B'", True))
        Finally
            cnn.Close()
        End Try
        ' clsCOMcmd asks the same way, with its own timeout, and keeps the command for a second run
        Dim cmd As New Global.TeldaRix.clsCOMcmd
        cmd.Cnn = cnn
        ' The expected value is the class's own default timeout, set before any text is given.
        Assert.Equal(600, cmd.Cmd.CommandTimeout)
        cmd.CommandText = "SET NOCOUNT ON; UPDATE Artikel SET Preis = 2 WHERE Name <> 'B'"
        Assert.Equal(2, cmd.ExecuteNonQuery(True))
        ' The second run matches the same two rows again. An UPDATE counts matched rows even when
        ' the value does not change, so it also returns 2.
        Assert.Equal(2, cmd.ExecuteNonQuery(True))
    End Sub

    <Fact>
    Public Sub GetDataTable_FillSchema_ThenSaveDataTableToDB_WritesInsertUpdateDelete()
        Dim cnn As DbConnection = NewDatabase()
        ' Row 1 ("Alt") gets a Stand value. Row 2 ("Weg") is the one deleted below.
        SQLTools.ExecuteSqlText(cnn, "INSERT INTO Artikel (Name, Preis, Stand) VALUES ('Alt', 1, '2024-03-01T10:00:00'); INSERT INTO Artikel (Name, Preis) VALUES ('Weg', 2)")

        Dim dt As DataTable = SQLTools.GetDataTable(cnn, "Artikel", blnFillShema:=True)
        Assert.NotNull(dt)
        ' the schema comes from the server: key, identity, NOT NULL and the column types
        Assert.Equal({"ArtID"}, dt.PrimaryKey.Select(Function(c) c.ColumnName).ToArray())
        Assert.True(dt.Columns("ArtID").AutoIncrement)
        Assert.False(dt.Columns("Name").AllowDBNull)
        Assert.Equal(GetType(Decimal), dt.Columns("Preis").DataType)
        Assert.Equal(GetType(Date), dt.Columns("Stand").DataType)
        ' Rows.Find works only because the schema load set PrimaryKey on ArtID.
        Assert.Equal(New Date(2024, 3, 1, 10, 0, 0), dt.Rows.Find(1)("Stand"))

        ' One changed, one deleted and one added row, so each of the three counts below must be 1.
        dt.Rows.Find(1)("Preis") = 7.25D
        dt.Rows.Find(2).Delete()
        Dim drNew As DataRow = dt.NewRow()
        drNew("Name") = "Neu"
        dt.Rows.Add(drNew)
        Dim blnError As Boolean = False
        Dim intDel, intIns, intUpd As Integer
        ' DBAutoVal leaves ArtID to the identity column, so the new row is sent without a key
        ' value.
        SQLTools.SaveDataTableToDB(cnn, dt, Global.TeldaRix.clsEnums.PermValEnum.permVal_EditAddDelete, "Artikel", "ArtID",
                                   SQLTools.PrimKeyFldValueGenModeEnum.DBAutoVal, blnError:=blnError, intCntDel:=intDel, intCntIns:=intIns, intCntUpd:=intUpd)
        Assert.False(blnError)
        Assert.Equal({1, 1, 1}, {intDel, intIns, intUpd})
        ' the identity value the server gave is set back into the new row
        Assert.Equal(3, CInt(drNew("ArtID")))

        Dim dtDB As DataTable = SQLTools.GetDataTable(cnn, "SELECT ArtID, Name, Preis FROM Artikel ORDER BY ArtID")
        ' Row 2 is gone and row 3 has no price, which gives "3:Neu:". The format "0.##" trims the
        ' trailing zeros of the money value, so it prints "7.25".
        Assert.Equal({"1:Alt:7.25", "3:Neu:"}, dtDB.Rows.Cast(Of DataRow).Select(Function(r) r("ArtID").ToString() & ":" & r("Name").ToString() & ":" & If(r.IsNull("Preis"), "", CDec(r("Preis")).ToString("0.##", Globalization.CultureInfo.InvariantCulture))).ToArray())

        ' inside a transaction the row is read back through that transaction after its update
        dt.Rows.Find(1)("Preis") = 8D
        cnn.Open()
        ' MsgBoxCatcher collects the texts of any message box raised inside the block. The
        ' transaction is opened on the same connection UpdateRecordToDB gets.
        Using box As New MsgBoxCatcher, ta As DbTransaction = cnn.BeginTransaction()
            Dim cmdTa As DbCommand = cnn.CreateCommand()
            ' SqlClient rejects a command on a connection that has a pending transaction unless
            ' the command is enlisted in it.
            cmdTa.Transaction = ta
            ' Stand is changed only in the database, not in dt. A later match in dt can therefore
            ' only come from a read-back.
            cmdTa.CommandText = "UPDATE Artikel SET Stand = '2024-04-01T00:00:00' WHERE ArtID = 1"
            cmdTa.ExecuteNonQuery()
            Assert.Equal(1, SQLTools.UpdateRecordToDB(cnn, dt.Rows.Find(1), "Artikel", "ArtID", Nothing, True, ta))
            ta.Commit()
            ' No message box text means the update reported no error.
            Assert.Empty(box.Texts)
        End Using
        cnn.Close()
        ' dt never held April 1, so this value proves that the update read the row back from the
        ' server.
        Assert.Equal(New Date(2024, 4, 1), dt.Rows.Find(1)("Stand"))
    End Sub

    <Fact>
    Public Sub SqlBulkCopy_OfDataTable_LandsRowsWithKeptIdentity()
        ' SqlBulkCopy needs a concrete SqlConnection, not the DbConnection base type.
        Dim cnn As SqlConnection = DirectCast(NewDatabase(), SqlConnection)
        Dim src As New DataTable()
        src.Columns.Add("ArtID", GetType(Integer))
        src.Columns.Add("Name", GetType(String))
        src.Columns.Add("Preis", GetType(Decimal))
        For i As Integer = 1 To 250
            ' ArtID runs from 101 to 350. Every tenth row (i = 10, 20, …, 250) gets a null price,
            ' 25 rows in all, and the others get i/4.
            src.Rows.Add(100 + i, "Artikel " & i, If(i Mod 10 = 0, CObj(DBNull.Value), CObj(i / 4D)))
        Next
        cnn.Open()
        Try
            ' KeepIdentity writes the given ArtID values instead of new identity values. KeepNulls
            ' stores DBNull as null instead of any column default.
            Using bulkCopy As New SqlBulkCopy(cnn, SqlBulkCopyOptions.KeepIdentity Or SqlBulkCopyOptions.KeepNulls, Nothing)
                bulkCopy.DestinationTableName = "dbo.Artikel"
                ' The 250 rows go to the server in three batches: 100, 100 and 50.
                bulkCopy.BatchSize = 100
                bulkCopy.WriteToServer(src)
            End Using
        Finally
            cnn.Close()
        End Try
        Assert.Equal(250, SQLTools.DLookup(cnn, "SELECT COUNT(*) FROM Artikel"))
        Assert.Equal(350, SQLTools.DLookup(cnn, "SELECT MAX(ArtID) FROM Artikel"))
        Assert.Equal(25, SQLTools.DLookup(cnn, "SELECT COUNT(*) FROM Artikel WHERE Preis IS NULL"))
        ' ArtID 149 is i = 49, and 49/4 = 12.25.
        Assert.Equal(12.25D, CDec(SQLTools.DLookup(cnn, "SELECT Preis FROM Artikel WHERE ArtID = 149")))
        ' the next identity value follows the kept ones
        SQLTools.ExecuteSqlText(cnn, "INSERT INTO Artikel (Name) VALUES ('danach')")
        ' The identity continues after the highest kept value of 350, so the next row gets 351.
        Assert.Equal(351, SQLTools.DLookup(cnn, "SELECT ArtID FROM Artikel WHERE Name = 'danach'"))
    End Sub

    <Fact>
    Public Sub GetDBRelationsTbl_TakesOnlyTheRelationsOfItsFilters()
        Dim cnn As DbConnection = NewDatabase()
        SQLTools.ExecuteSqlText(cnn, "CREATE TABLE dbo.Lager (LagerID int NOT NULL PRIMARY KEY); CREATE TABLE dbo.Bestand (BestandID int NOT NULL PRIMARY KEY, ArtID int NOT NULL, LagerID int NOT NULL, " &
                                     "CONSTRAINT FK_Bestand_Artikel FOREIGN KEY (ArtID) REFERENCES dbo.Artikel (ArtID), CONSTRAINT FK_Bestand_Lager FOREIGN KEY (LagerID) REFERENCES dbo.Lager (LagerID))")
        ' Turns each relation row into "FKTable.FKColumn>PKTable" so the result can be compared as
        ' plain strings.
        Dim relations As Func(Of DataTable, String()) = Function(dt) dt.Rows.Cast(Of DataRow).Select(Function(r) r("FK_TABLE_NAME").ToString() & "." & r("FK_COLUMN_NAME").ToString() & ">" & r("PK_TABLE_NAME").ToString()).ToArray()
        ' Bestand has two foreign keys. Filtering by the referenced table Lager keeps only the one
        ' to Lager.
        Assert.Equal({"Bestand.LagerID>Lager"}, relations(Global.TeldaRix.clsDBStructureInfo.GetDBRelationsTbl(cnn, "Lager")))
        ' Here the filter is on the referencing table Bestand and its column ArtID, which keeps
        ' only the relation to Artikel.
        Assert.Equal({"Bestand.ArtID>Artikel"}, relations(Global.TeldaRix.clsDBStructureInfo.GetDBRelationsTbl(cnn, "", "Bestand", "", "ArtID")))
        ' The list is sorted first because its order is not part of the assertion.
        Assert.Equal({"Artikel", "Bestand", "Lager"}, Global.TeldaRix.clsDBStructureInfo.GetDBTblNameList(cnn).OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub GetDataTable_SetColumnProperties_TakesTheColumnDefaults()
        Dim cnn As DbConnection = NewDatabase()
        ' The three column defaults are a string, an integer and a bit.
        SQLTools.ExecuteSqlText(cnn, "CREATE TABLE dbo.Kunde (KundeID int NOT NULL PRIMARY KEY, Ort nvarchar(50) NULL DEFAULT 'Hof', Rabatt int NULL DEFAULT 5, Aktiv bit NOT NULL DEFAULT (1))")
        Dim dt As DataTable = SQLTools.GetDataTable(cnn, "Kunde", "", "", "Kunde", Nothing, Nothing, Nothing, True, True)
        Dim dr As DataRow = dt.NewRow()
        ' NewRow fills in the column DefaultValue that GetDataTable took from the server. The bit
        ' default comes out as a Boolean, so it prints "True".
        Assert.Equal({"Hof", "5", "True"}, {dr("Ort").ToString(), dr("Rabatt").ToString(), dr("Aktiv").ToString()})
    End Sub

End Class
