Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit
Imports SQLTools = TeldaRix.clsDataSQLTools

' Access connections come from clsDataSQLTools.CreateCnn, so they are the OleDb stand-in compiled
' into TeldaRix (a copy compiled into this project would be another type that TeldaRix does not
' recognise as Access).
Public Class DataSQLToolsTests

    ''' <summary>
    ''' Creates a fresh zero-byte .mdb under a GUID name, opens it through CreateCnn and runs one
    ''' CREATE TABLE, returning the connection still open; the caller owns and disposes it.
    ''' </summary>
    Private Shared Function NewAccessDb(strCreateTableSql As String) As DbConnection
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "TeldaRixTest-" & Guid.NewGuid().ToString("N") & ".mdb")
        File.WriteAllBytes(strFile, New Byte() {})
        Dim cnn As DbConnection = SQLTools.CreateCnn(SQLTools.DBSysEnum.MSAccess, "", strFile, "", "")
        cnn.Open()
        Dim cmd As DbCommand = cnn.CreateCommand
        cmd.CommandText = strCreateTableSql
        cmd.ExecuteNonQuery()
        Return cnn
    End Function

    Private Shared Function Placeholders(strSql As String) As List(Of String)
        Return Regex.Matches(strSql, "@\w+").Cast(Of Match).Select(Function(m) m.Value).ToList
    End Function

    <Fact>
    Public Sub BuildCritString_PlaceholdersMatchTheParametersFillCritStringParametersAdds()
        Dim blnOps, blnUsePk, blnUseMore, blnError As Boolean
        Dim intCnt As Integer
        ' Flat name/value pairs: the Nothing value for Ort becomes IS NULL without a parameter,
        ' and the placeholder suffixes follow the pair number, so Kennung is _1 and Menge is _3,
        ' with _2 skipped.
        Dim objCrit() As Object = {"Kennung", "A1", "Ort", Nothing, "Menge", 5}
        Dim objMore() As Object = {"@Min", 2}
        Dim strCrit As String = SQLTools.BuildCritString("ID", 7, SQLTools.conPrimKeyValParamName, objCrit, "Menge > @Min", objMore,
                                                         blnOps, blnUsePk, intCnt, blnUseMore, blnError, "1=2", False)
        Assert.False(blnError)
        Assert.Equal("[ID] = @PrimKeyFldCritVal AND [Kennung] = @Kennung_CritVal_1 AND [Ort] IS NULL AND [Menge] = @Menge_CritVal_3 AND (Menge > @Min)", strCrit)

        ' OleDb binds by position: the parameters must come in the order of the placeholders.
        Dim cmd As DbCommand = New SqlClient.SqlCommand()
        ' Four parameters: the key value 7, Kennung, Menge and @Min from the extra criterion; Ort
        ' gets none.
        Dim intParams As Integer = SQLTools.FillCritStringParameters(cmd, SQLTools.DBSysEnum.MSSQLServer, "ID", 7, blnUsePk, intCnt, blnUseMore, blnOps, objCrit, objMore, blnError)
        Assert.Equal(4, intParams)
        Assert.Equal(Placeholders(strCrit), cmd.Parameters.Cast(Of DbParameter).Select(Function(p) p.ParameterName).ToList)

        ' Triples of name, value and operator carry their operator; a null key value matches nothing and adds no parameter.
        Dim objTriples() As Object = {"Menge", 5, ">=", "Ort", Nothing, "<>"}
        ' A DBNull key puts the fallback criterion 1=2 in place of the key clause, and blnOps
        ' reports that the array was read as triples.
        strCrit = SQLTools.BuildCritString("ID", DBNull.Value, SQLTools.conPrimKeyValParamName, objTriples, "", Nothing,
                                           blnOps, blnUsePk, intCnt, blnUseMore, blnError, "1=2", False)
        Assert.True(blnOps)
        Assert.Equal("1=2 AND [Menge] >= @Menge_CritVal_1 AND [Ort] IS NOT NULL", strCrit)
        cmd = New SqlClient.SqlCommand()
        SQLTools.FillCritStringParameters(cmd, SQLTools.DBSysEnum.MSSQLServer, "ID", DBNull.Value, blnUsePk, intCnt, blnUseMore, blnOps, objTriples, Nothing, blnError)
        Assert.Equal(Placeholders(strCrit), cmd.Parameters.Cast(Of DbParameter).Select(Function(p) p.ParameterName).ToList)
    End Sub

    <Fact>
    Public Sub SaveDataTableToDB_DeletesInsertsAndUpdatesAndSetsTheNewIdentity()
        ' The table starts with customers 1 and 2; one update, one delete and one insert are then
        ' pending in the DataTable at the same time.
        Using cnn As DbConnection = NewAccessDb("CREATE TABLE Kunden (KundenID INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT, Ort TEXT)")
            Dim cmd As DbCommand = cnn.CreateCommand
            cmd.CommandText = "INSERT INTO Kunden (Name, Ort) VALUES ('Alt', 'Bern')"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "INSERT INTO Kunden (Name, Ort) VALUES ('Weg', 'Basel')"
            cmd.ExecuteNonQuery()

            ' Loaded ordered by KundenID, so Rows(0) is customer 1 and Rows(1) is customer 2.
            Dim dt As DataTable = SQLTools.GetDataTable(cnn, "Kunden", "", "KundenID", "Kunden", Nothing, Nothing, Nothing, True)
            dt.PrimaryKey = {dt.Columns("KundenID")}
            dt.Rows(0)("Ort") = "Zürich"
            dt.Rows(1).Delete()
            Dim drNew As DataRow = dt.NewRow
            drNew("Name") = "Neu"
            drNew("Ort") = "Chur"
            dt.Rows.Add(drNew)

            Dim blnError As Boolean = False, blnPermMissing As Boolean = False
            Dim intDel, intIns, intUpd As Integer
            SQLTools.SaveDataTableToDB(cnn, dt, Global.TeldaRix.clsEnums.PermValEnum.permVal_EditAddDelete, "Kunden", "KundenID",
                                       SQLTools.PrimKeyFldValueGenModeEnum.IdentitySBAutoInc, blnError:=blnError, blnPermMissing:=blnPermMissing,
                                       intCntDel:=intDel, intCntIns:=intIns, intCntUpd:=intUpd)

            Assert.False(blnError)
            Assert.Equal({1, 1, 1}, {intDel, intIns, intUpd})
            ' The new row receives key 3, not the freed key 2, and its Unchanged state shows that
            ' the inserted row was accepted after the identity was written back.
            Assert.Equal(3, CInt(drNew("KundenID")))
            Assert.Equal("Zürich", SQLTools.DLookup(cnn, "SELECT Ort FROM Kunden WHERE KundenID=1"))
            Assert.Equal("Chur", SQLTools.DLookup(cnn, "SELECT Ort FROM Kunden WHERE KundenID=3"))
            Assert.Equal(0, SQLTools.CountRec(cnn, "Kunden", "KundenID=2"))
            Assert.Equal(DataRowState.Unchanged, drNew.RowState)
        End Using
    End Sub

    <Fact>
    Public Sub InsertRecordToDB_KeyModesGiveMaxPlusOneOrNegativeKeysAndRefuseAMissingUserKey()
        Using cnn As DbConnection = NewAccessDb("CREATE TABLE Pos (PosID INTEGER NOT NULL PRIMARY KEY, Txt TEXT)")
            Dim ex As Exception = Nothing
            Dim modeIgnore = Global.TeldaRix.clsErrHandler.ExHandlingModeEnum.ErrorToExceptDataAndIgnore
            ' On the empty table the next free number is 1.
            Assert.Equal(1, SQLTools.InsertRecordToDB(cnn, {"Txt", "a"}, "Pos", SQLTools.PrimKeyFldValueGenModeEnum.IntSBFindNextNumber, "PosID", modeIgnore, ex))
            ' The max-plus-one mode ignores the supplied 99 and takes the highest key 1 plus one,
            ' giving 2.
            Assert.Equal(2, SQLTools.InsertRecordToDB(cnn, {"PosID", 99, "Txt", "b"}, "Pos", SQLTools.PrimKeyFldValueGenModeEnum.clsDataSQL_GetPrimKeyFldValByMaxPlus1, "PosID", modeIgnore, ex))
            ' With no key below zero yet, the negative mode starts at -1.
            Assert.Equal(-1, SQLTools.InsertRecordToDB(cnn, {"Txt", "c"}, "Pos", SQLTools.PrimKeyFldValueGenModeEnum.MaxPrimKeyFldToNegativeMinOneOrLessValue, "PosID", modeIgnore, ex))
            ' The descending mode continues below the existing -1 and gives -2.
            Assert.Equal(-2, SQLTools.InsertRecordToDB(cnn, {"Txt", "d"}, "Pos", SQLTools.PrimKeyFldValueGenModeEnum.IntSBFindNextNumberDesc, "PosID", modeIgnore, ex))
            ' The user-provided mode keeps the given 50 as the key.
            Assert.Equal(50, SQLTools.InsertRecordToDB(cnn, {"PosID", 50, "Txt", "e"}, "Pos", SQLTools.PrimKeyFldValueGenModeEnum.userProvidedValues, "PosID", modeIgnore, ex))
            Assert.Null(ex)

            ' DoNotChange with no PosID in the values is refused; with the ignore mode the
            ' exception comes back in ex, whose Data names the table, and the return is Nothing.
            Assert.Null(SQLTools.InsertRecordToDB(cnn, {"Txt", "f"}, "Pos", SQLTools.PrimKeyFldValueGenModeEnum.clsDataSQL_DoNotChange, "PosID", modeIgnore, ex))
            Assert.NotNull(ex)
            Assert.Contains("Table:Pos", Global.TeldaRix.clsErrHandler.GetExDataAsString(ex))
            ' Five rows: each of the five accepted inserts added one, and the refused insert added
            ' none.
            Assert.Equal(5, SQLTools.CountRec(cnn, "Pos", ""))
        End Using
    End Sub

    <Fact>
    Public Sub GetListOfValuesInteger_ClosesTheConnectionItOpenedWhenANullValueFails()
        Using cnn As DbConnection = NewAccessDb("CREATE TABLE Zahl (Wert INTEGER)")
            Dim cmd As DbCommand = cnn.CreateCommand
            cmd.CommandText = "INSERT INTO Zahl (Wert) VALUES (NULL)"
            cmd.ExecuteNonQuery()
            ' Closing first means GetListOfValuesInteger has to open the connection itself; the
            ' NULL row then makes the integer read throw, and the test checks the connection is
            ' closed again afterwards.
            cnn.Close()
            Assert.ThrowsAny(Of Exception)(Sub() SQLTools.GetListOfValuesInteger(cnn, "Wert", "Zahl"))
            Assert.Equal(ConnectionState.Closed, cnn.State)
        End Using
    End Sub

    <Fact>
    Public Sub GetDataColumnDataTypeMaxStringLength_UnsignedTypesCountTheirLargestValue()
        ' Byte's largest value, 255, has 3 digits, and UInt32's largest, 4294967295, has 10.
        Assert.Equal({3, 10}, {New DataColumn("B", GetType(Byte)), New DataColumn("U", GetType(UInt32))}.Select(Function(c) SQLTools.GetDataColumnDataTypeMaxStringLength(c)).ToArray())
    End Sub

End Class
