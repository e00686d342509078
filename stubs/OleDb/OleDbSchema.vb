' Stand-in for System.Data.OleDb with the Jet 4.0 provider: the schema rowsets (Tables, Columns,
' Primary_Keys, Foreign_Keys) that GetOleDbSchemaTable and GetSchema answer, read from the SQLite
' catalog of the database file, with the column names and types the Jet provider gives.
Imports System.Collections
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("4d7dfe9b-b9f6-4188-a6fd-c92fd98821d8")
        Public Shared ReadOnly Columns As New Guid("92e20fb4-23a9-41db-8829-98d9b39ff699")
        Public Shared ReadOnly Primary_Keys As New Guid("530cf073-0884-43ac-b3c2-b946c0034593")
        Public Shared ReadOnly Foreign_Keys As New Guid("00523f47-de94-4d15-9559-c48c4c26299a")

        ''' <summary>The GetSchema collection names, as the OleDb provider takes them (any case).</summary>
        Friend Shared Function FromName(strName As String) As Guid
            Select Case If(strName, "").ToUpperInvariant
                Case "TABLES" : Return Tables
                Case "COLUMNS" : Return Columns
                Case "PRIMARY_KEYS" : Return Primary_Keys
                Case "FOREIGN_KEYS" : Return Foreign_Keys
            End Select
            Throw New ArgumentException("The requested collection (" & strName & ") is not defined.")
        End Function
    End Class

    Friend NotInheritable Class OleDbSchema

        Friend Shared Function GetTable(cnn As OleDbConnection, schema As Guid, restrictions As IList) As DataTable
            Dim sq As SqliteConnection = cnn.Inner
            Dim strTable As String = Restriction(restrictions, 2)
            Dim dt As DataTable
            If schema = OleDbSchemaGuid.Tables Then
                ' This Tables rowset has five columns, whereas the real Jet one also carries
                ' TABLE_GUID, TABLE_PROPID, DATE_CREATED and DATE_MODIFIED.
                dt = NewTable("Tables", "TABLE_CATALOG", GetType(String), "TABLE_SCHEMA", GetType(String), "TABLE_NAME", GetType(String),
                              "TABLE_TYPE", GetType(String), "DESCRIPTION", GetType(String))
                Dim strType As String = Restriction(restrictions, 3)
                For Each row As Object() In Query(sq, "SELECT name, type FROM sqlite_master WHERE type IN ('table','view') ORDER BY name")
                    Dim strName As String = CStr(row(0))
                    Dim strKind As String = If(strName.StartsWith("sqlite_", StringComparison.OrdinalIgnoreCase), "SYSTEM TABLE", CStr(row(1)).ToUpperInvariant)
                    If Matches(strTable, strName) AndAlso Matches(strType, strKind) Then dt.Rows.Add(Nothing, Nothing, strName, strKind, Nothing)
                Next
            ElseIf schema = OleDbSchemaGuid.Columns Then
                dt = NewTable("Columns", "TABLE_CATALOG", GetType(String), "TABLE_SCHEMA", GetType(String), "TABLE_NAME", GetType(String),
                              "COLUMN_NAME", GetType(String), "ORDINAL_POSITION", GetType(Long), "COLUMN_HASDEFAULT", GetType(Boolean),
                              "COLUMN_DEFAULT", GetType(String), "IS_NULLABLE", GetType(Boolean), "DATA_TYPE", GetType(Integer),
                              "CHARACTER_MAXIMUM_LENGTH", GetType(Long), "NUMERIC_PRECISION", GetType(Integer), "NUMERIC_SCALE", GetType(Short),
                              "DESCRIPTION", GetType(String))
                Dim strColumn As String = Restriction(restrictions, 3)
                For Each strName As String In TableNames(sq, strTable)
                    For Each col As Object() In Query(sq, "PRAGMA table_info(" & Quote(strName) & ")")
                        ' table_info: cid, name, type, notnull, dflt_value, pk
                        If Not Matches(strColumn, CStr(col(1))) Then Continue For
                        Dim strDecl As String = Convert.ToString(col(2)).ToUpperInvariant
                        Dim intType As OleDbType = TypeOfDeclaration(strDecl)
                        Dim objLen As Object = DBNull.Value
                        If intType = OleDbType.WChar Then
                            Dim m As Match = Regex.Match(strDecl, "\(\s*(\d+)")
                            objLen = If(m.Success, CLng(m.Groups(1).Value), If(Regex.IsMatch(strDecl, "MEMO|NOTE|LONG"), 0L, 255L))
                        End If
                        ' NUMERIC_PRECISION, NUMERIC_SCALE and DESCRIPTION are always DBNull here,
                        ' whereas Jet fills precision and scale for numeric columns.
                        dt.Rows.Add(Nothing, Nothing, strName, col(1), CLng(col(0)) + 1, Not IsDBNull(col(4)), col(4),
                                    CLng(col(3)) = 0 AndAlso CLng(col(5)) = 0, CInt(intType), objLen, DBNull.Value, DBNull.Value, DBNull.Value)
                    Next
                Next
            ElseIf schema = OleDbSchemaGuid.Primary_Keys Then
                dt = NewTable("Primary_Keys", "TABLE_CATALOG", GetType(String), "TABLE_SCHEMA", GetType(String), "TABLE_NAME", GetType(String),
                              "COLUMN_NAME", GetType(String), "ORDINAL", GetType(Long), "PK_NAME", GetType(String))
                For Each strName As String In TableNames(sq, strTable)
                    For Each col As Object() In Query(sq, "PRAGMA table_info(" & Quote(strName) & ")")
                        ' PK_NAME is always PrimaryKey in this stub, whereas Jet gives the name of
                        ' the key's index.
                        If CLng(col(5)) > 0 Then dt.Rows.Add(Nothing, Nothing, strName, col(1), CLng(col(5)), "PrimaryKey")
                    Next
                Next
            ElseIf schema = OleDbSchemaGuid.Foreign_Keys Then
                dt = NewTable("Foreign_Keys", "PK_TABLE_CATALOG", GetType(String), "PK_TABLE_SCHEMA", GetType(String), "PK_TABLE_NAME", GetType(String),
                              "PK_COLUMN_NAME", GetType(String), "FK_TABLE_CATALOG", GetType(String), "FK_TABLE_SCHEMA", GetType(String),
                              "FK_TABLE_NAME", GetType(String), "FK_COLUMN_NAME", GetType(String), "ORDINAL", GetType(Long),
                              "UPDATE_RULE", GetType(String), "DELETE_RULE", GetType(String), "PK_NAME", GetType(String), "FK_NAME", GetType(String))
                Dim strFkTable As String = Restriction(restrictions, 5)
                For Each strName As String In TableNames(sq, strFkTable)
                    ' Relations between the same two tables are named Parent & Child, then with 1, 2, ...
                    Dim dicFkNames As New Generic.Dictionary(Of Long, String)
                    For Each fk As Object() In Query(sq, "PRAGMA foreign_key_list(" & Quote(strName) & ")")
                        ' foreign_key_list: id, seq, table, from, to, on_update, on_delete, match
                        Dim strPkTable As String = CStr(fk(2))
                        If Not Matches(strTable, strPkTable) Then Continue For
                        Dim objPkCol As Object = fk(4)
                        If IsDBNull(objPkCol) Then
                            ' REFERENCES without a column names the parent's primary key.
                            For Each col As Object() In Query(sq, "PRAGMA table_info(" & Quote(strPkTable) & ")")
                                If CLng(col(5)) = CLng(fk(1)) + 1 Then objPkCol = col(1)
                            Next
                        End If
                        If Not dicFkNames.ContainsKey(CLng(fk(0))) Then
                            Dim strFkName As String = strPkTable & strName
                            Dim intNo As Integer = 0
                            While dicFkNames.ContainsValue(strFkName & If(intNo = 0, "", intNo.ToString))
                                intNo += 1
                            End While
                            dicFkNames.Add(CLng(fk(0)), strFkName & If(intNo = 0, "", intNo.ToString))
                        End If
                        ' Jet reports the stored relation and index names, but here FK_NAME is
                        ' built from the two table names and PK_NAME is fixed. For an Orders table
                        ' referencing Customers, the first relation is CustomersOrders and the
                        ' next one is CustomersOrders1.
                        dt.Rows.Add(Nothing, Nothing, strPkTable, objPkCol, Nothing, Nothing, strName, fk(3), CLng(fk(1)) + 1,
                                    fk(5), fk(6), "PrimaryKey", dicFkNames(CLng(fk(0))))
                    Next
                Next
            Else
                ' Only these four rowsets are answered, whereas the real provider supports many
                ' more schema GUIDs.
                Throw New ArgumentException("The schema rowset " & schema.ToString & " is not supported.")
            End If
            Return dt
        End Function

        Private Shared Function TypeOfDeclaration(strDecl As String) As OleDbType
            Select Case True
                Case Regex.IsMatch(strDecl, "BIT|BOOL|YESNO|LOGICAL") : Return OleDbType.Boolean
                Case Regex.IsMatch(strDecl, "TINYINT|BYTE") : Return OleDbType.UnsignedTinyInt
                Case Regex.IsMatch(strDecl, "SMALLINT|SHORT") : Return OleDbType.SmallInt
                Case Regex.IsMatch(strDecl, "INT|LONG$|COUNTER|AUTOINCREMENT") : Return OleDbType.Integer
                Case Regex.IsMatch(strDecl, "SINGLE") : Return OleDbType.Single
                Case Regex.IsMatch(strDecl, "DOUBLE|FLOAT|REAL") : Return OleDbType.Double
                Case Regex.IsMatch(strDecl, "CURRENCY|MONEY") : Return OleDbType.Currency
                Case Regex.IsMatch(strDecl, "DECIMAL|NUMERIC") : Return OleDbType.Decimal
                Case Regex.IsMatch(strDecl, "DATE|TIME") : Return OleDbType.Date
                Case Regex.IsMatch(strDecl, "GUID|UNIQUEIDENTIFIER") : Return OleDbType.Guid
                Case Regex.IsMatch(strDecl, "BLOB|BINARY|IMAGE|OLEOBJECT") : Return OleDbType.Binary
            End Select
            Return OleDbType.WChar
        End Function

        Private Shared Function NewTable(strName As String, ParamArray nameTypePairs() As Object) As DataTable
            Dim dt As New DataTable(strName)
            For i As Integer = 0 To nameTypePairs.Length - 1 Step 2
                dt.Columns.Add(CStr(nameTypePairs(i)), CType(nameTypePairs(i + 1), Type))
            Next
            Return dt
        End Function

        Private Shared Function Restriction(restrictions As IList, index As Integer) As String
            If restrictions Is Nothing OrElse restrictions.Count <= index OrElse restrictions(index) Is Nothing Then Return Nothing
            Return Convert.ToString(restrictions(index))
        End Function

        ''' <summary>A restriction left empty matches every value; names compare without case, as in Jet.</summary>
        Private Shared Function Matches(strRestriction As String, strValue As String) As Boolean
            Return String.IsNullOrEmpty(strRestriction) OrElse String.Equals(strRestriction, strValue, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function TableNames(sq As SqliteConnection, strRestriction As String) As Generic.List(Of String)
            Dim lst As New Generic.List(Of String)
            For Each row As Object() In Query(sq, "SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite\_%' ESCAPE '\' ORDER BY name")
                If Matches(strRestriction, CStr(row(0))) Then lst.Add(CStr(row(0)))
            Next
            Return lst
        End Function

        Private Shared Function Quote(strName As String) As String
            Return """" & strName.Replace("""", """""") & """"
        End Function

        Private Shared Function Query(sq As SqliteConnection, strSql As String) As Generic.List(Of Object())
            Dim lst As New Generic.List(Of Object())
            Using cmd As SqliteCommand = sq.CreateCommand
                cmd.CommandText = strSql
                Using rdr As SqliteDataReader = cmd.ExecuteReader
                    While rdr.Read
                        Dim values(rdr.FieldCount - 1) As Object
                        rdr.GetValues(values)
                        lst.Add(values)
                    End While
                End Using
            End Using
            Return lst
        End Function

    End Class

End Namespace
