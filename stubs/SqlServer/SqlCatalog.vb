' Part of the SQL Server stand-in: the catalog views (sys.*, INFORMATION_SCHEMA.*) as SQLite views
' over the database file, system variables and properties, and the system procedures the parts call.
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace SqlServerStandIn

    Partial Friend Class SqlSession

        Private Const UserTables As String = "m.type IN ('table','view') AND m.name NOT LIKE 'sqlite!_%' ESCAPE '!' AND substr(m.name, 1, 5) <> '__ss_'"

        ''' <summary>Creates the catalog views as TEMP views of the session's SQLite connection.</summary>
        Private Sub CreateCatalogViews()
            Dim srv As String = If(CurrentDatabase.Equals("master", StringComparison.OrdinalIgnoreCase), "main", AttachDatabase("master"))
            Dim db As String = "'" & CurrentDatabase.Replace("'", "''") & "'"
            Dim isText As String = "(ss_typeinfo(decl, 'name') LIKE '%char%')"
            ' A column default in SQL Server's form: ('text'), ((5)), (getdate()), (newid())
            Dim dfltExpr As String = "CASE WHEN trim(dflt, '( )') LIKE '''%' THEN '(' || trim(dflt, '( )') || ')' WHEN dflt LIKE '%strftime(%localtime%' THEN '(getdate())' " &
                "WHEN dflt LIKE '%strftime(%' THEN '(getutcdate())' WHEN dflt LIKE '%ss_newid()%' THEN '(newid())' ELSE '((' || replace(trim(dflt, '( )'), ' ', '') || '))' END"
            ' In these views a table's create_date and modify_date are NULL, and default_object_id
            ' is always 0. sys_extended_properties is always empty, and sys_database_files reports
            ' a fixed size of 1024. SQL Server instead fills in the dates, gives the object id of
            ' a column's default constraint, keeps extended properties and reports each file's
            ' real size.
            Dim views As New List(Of String) From {
                "__ss_cols AS SELECT m.rowid AS object_id, m.name AS table_name, m.type AS table_type, p.name AS name, p.cid + 1 AS column_id, " &
                    "COALESCE((SELECT i.sqltype FROM main.__ss_identity i WHERE i.tbl = m.name AND i.col = p.name), p.type) AS decl, " &
                    "p.""notnull"" AS nn, p.dflt_value AS dflt, p.pk AS pk, " &
                    "(SELECT COUNT(*) FROM main.__ss_identity i WHERE i.tbl = m.name AND i.col = p.name) AS is_identity " &
                    "FROM main.sqlite_master m, pragma_table_info(m.name, 'main') p WHERE " & UserTables,
                "__ss_idx AS SELECT m.rowid AS object_id, m.name AS table_name, il.name AS idx_name, il.seq AS seq, il.""unique"" AS is_unique, il.origin AS origin " &
                    "FROM main.sqlite_master m, pragma_index_list(m.name, 'main') il WHERE m.type = 'table' AND " & UserTables,
                "__ss_pk AS SELECT DISTINCT object_id, table_name FROM __ss_cols WHERE pk > 0 AND table_type = 'table'",
                "sys_schemas AS SELECT 1 AS schema_id, 'dbo' COLLATE NOCASE AS name, 1 AS principal_id UNION ALL SELECT 3, 'INFORMATION_SCHEMA', 3 UNION ALL SELECT 4, 'sys', 4",
                "sys_tables AS SELECT m.rowid AS object_id, m.name COLLATE NOCASE AS name, 1 AS schema_id, NULL AS principal_id, 'U' AS type, 'USER_TABLE' AS type_desc, NULL AS create_date, NULL AS modify_date, 0 AS is_ms_shipped, 0 AS parent_object_id " &
                    "FROM main.sqlite_master m WHERE m.type = 'table' AND " & UserTables,
                "sys_views AS SELECT m.rowid AS object_id, m.name COLLATE NOCASE AS name, 1 AS schema_id, 'V' AS type, 'VIEW' AS type_desc, 0 AS is_ms_shipped FROM main.sqlite_master m WHERE m.type = 'view' AND " & UserTables,
                "sys_columns AS SELECT object_id, name COLLATE NOCASE AS name, column_id, ss_typeinfo(decl, 'id') AS system_type_id, ss_typeinfo(decl, 'id') AS user_type_id, " &
                    "ss_typeinfo(decl, 'max_length') AS max_length, ss_typeinfo(decl, 'precision') AS precision, ss_typeinfo(decl, 'scale') AS scale, " &
                    "CASE WHEN " & isText & " THEN 'Latin1_General_CI_AS' END AS collation_name, CASE WHEN nn = 1 OR pk > 0 THEN 0 ELSE 1 END AS is_nullable, " &
                    "is_identity, 0 AS is_computed, 0 AS is_rowguidcol, 0 AS default_object_id FROM __ss_cols",
                "sys_all_columns AS SELECT * FROM sys_columns",
                "sys_types AS SELECT column1 COLLATE NOCASE AS name, column2 AS system_type_id, column2 AS user_type_id, 4 AS schema_id FROM (VALUES ('int',56),('bigint',127),('smallint',52),('tinyint',48),('bit',104),('float',62),('real',59),('decimal',106),('numeric',108),('money',60),('smallmoney',122),('datetime',61),('date',40),('datetime2',42),('time',41),('uniqueidentifier',36),('nvarchar',231),('nchar',239),('varchar',167),('char',175),('varbinary',165),('binary',173),('ntext',99),('text',35),('image',34),('xml',241))",
                "sys_identity_columns AS SELECT c.object_id, c.name, c.column_id, i.seed AS seed_value, i.incr AS increment_value, " &
                    "COALESCE((SELECT seq FROM main.sqlite_sequence s WHERE s.name = c.table_name), NULL) AS last_value, ss_typeinfo(c.decl, 'id') AS system_type_id " &
                    "FROM __ss_cols c JOIN main.__ss_identity i ON i.tbl = c.table_name AND i.col = c.name",
                "sys_indexes AS SELECT object_id, 'PK_' || table_name AS name, 1 AS index_id, 1 AS type, 'CLUSTERED' AS type_desc, 1 AS is_unique, 1 AS data_space_id, 0 AS ignore_dup_key, 1 AS is_primary_key, 0 AS is_unique_constraint, 0 AS is_disabled, 0 AS is_hypothetical FROM __ss_pk " &
                    "UNION ALL SELECT object_id, CASE WHEN origin = 'u' THEN 'UQ_' || table_name || '_' || seq ELSE idx_name END, seq + 2, 2, 'NONCLUSTERED', is_unique, 1, 0, 0, CASE WHEN origin = 'u' THEN 1 ELSE 0 END, 0, 0 FROM __ss_idx WHERE origin <> 'pk'",
                "sys_index_columns AS SELECT object_id, 1 AS index_id, pk AS index_column_id, column_id, pk AS key_ordinal, 0 AS is_descending_key, 0 AS is_included_column, 0 AS partition_ordinal FROM __ss_cols WHERE pk > 0 AND table_type = 'table' " &
                    "UNION ALL SELECT x.object_id, x.seq + 2, ii.seqno + 1, ii.cid + 1, ii.seqno + 1, 0, 0, 0 FROM __ss_idx x, pragma_index_info(x.idx_name, 'main') ii WHERE x.origin <> 'pk'",
                "sys_key_constraints AS SELECT 2000000 + object_id AS object_id, 'PK_' || table_name AS name, 1 AS schema_id, 'PK' AS type, 'PRIMARY_KEY_CONSTRAINT' AS type_desc, object_id AS parent_object_id, 1 AS unique_index_id FROM __ss_pk",
                "sys_foreign_keys AS SELECT 1000000 + MIN(f.rowid) AS object_id, f.fk_name COLLATE NOCASE AS name, 1 AS schema_id, 'F' AS type, 'FOREIGN_KEY_CONSTRAINT' AS type_desc, " &
                    "(SELECT rowid FROM main.sqlite_master WHERE name = f.tbl AND type = 'table') AS parent_object_id, " &
                    "(SELECT rowid FROM main.sqlite_master WHERE name = f.reftbl AND type = 'table') AS referenced_object_id, 1 AS key_index_id, " &
                    "MAX(f.is_disabled) AS is_disabled, MAX(f.is_not_trusted) AS is_not_trusted, 0 AS is_not_for_replication, " &
                    "MAX(f.on_delete) AS delete_referential_action, CASE MAX(f.on_delete) WHEN 1 THEN 'CASCADE' WHEN 2 THEN 'SET_NULL' WHEN 3 THEN 'SET_DEFAULT' ELSE 'NO_ACTION' END AS delete_referential_action_desc, " &
                    "MAX(f.on_update) AS update_referential_action, CASE MAX(f.on_update) WHEN 1 THEN 'CASCADE' WHEN 2 THEN 'SET_NULL' WHEN 3 THEN 'SET_DEFAULT' ELSE 'NO_ACTION' END AS update_referential_action_desc " &
                    "FROM main.__ss_fkeys f GROUP BY f.fk_name, f.tbl",
                "sys_foreign_key_columns AS SELECT (SELECT 1000000 + MIN(g.rowid) FROM main.__ss_fkeys g WHERE g.fk_name = f.fk_name AND g.tbl = f.tbl) AS constraint_object_id, f.ord AS constraint_column_id, " &
                    "(SELECT rowid FROM main.sqlite_master WHERE name = f.tbl AND type = 'table') AS parent_object_id, " &
                    "(SELECT column_id FROM __ss_cols c WHERE c.table_name = f.tbl AND c.name = f.col) AS parent_column_id, " &
                    "(SELECT rowid FROM main.sqlite_master WHERE name = f.reftbl AND type = 'table') AS referenced_object_id, " &
                    "(SELECT column_id FROM __ss_cols c WHERE c.table_name = f.reftbl AND c.name = f.refcol) AS referenced_column_id FROM main.__ss_fkeys f",
                "sys_objects AS SELECT object_id, name, schema_id, 'U' AS type, 'USER_TABLE' AS type_desc, 0 AS parent_object_id, 0 AS is_ms_shipped FROM sys_tables " &
                    "UNION ALL SELECT object_id, name, schema_id, 'V', 'VIEW', 0, 0 FROM sys_views " &
                    "UNION ALL SELECT object_id, name, schema_id, 'PK', 'PRIMARY_KEY_CONSTRAINT', parent_object_id, 0 FROM sys_key_constraints " &
                    "UNION ALL SELECT object_id, name, schema_id, 'F', 'FOREIGN_KEY_CONSTRAINT', parent_object_id, 0 FROM sys_foreign_keys",
                "sys_all_objects AS SELECT * FROM sys_objects",
                "sys_dm_server_services AS SELECT 'SQL Server (MSSQLSERVER)' AS servicename, 2 AS startup_type, 'Automatic' AS startup_type_desc, 4 AS status, 'Running' AS status_desc, 'NT Service\MSSQLSERVER' AS service_account",
                "sys_extended_properties AS SELECT 0 AS class, '' AS class_desc, 0 AS major_id, 0 AS minor_id, '' AS name, NULL AS value WHERE 0",
                "sys_database_files AS SELECT 1 AS file_id, 0 AS type, 'ROWS' AS type_desc, " & db & " AS name, " & Tok.StrLit(_catalog.DatabaseFile(CurrentDatabase)).Text & " AS physical_name, 0 AS state, 'ONLINE' AS state_desc, 1024 AS size, -1 AS max_size, 128 AS growth " &
                    "UNION ALL SELECT 2, 1, 'LOG', " & db & " || '_log', " & Tok.StrLit(_catalog.DatabaseFile(CurrentDatabase) & "-wal").Text & ", 0, 'ONLINE', 128, -1, 10",
                "sys_databases AS SELECT name COLLATE NOCASE AS name, database_id, create_date, recovery_model, CASE recovery_model WHEN 1 THEN 'FULL' WHEN 2 THEN 'BULK_LOGGED' ELSE 'SIMPLE' END AS recovery_model_desc, " &
                    "0 AS state, 'ONLINE' AS state_desc, collation_name, 150 AS compatibility_level, 0 AS is_read_only, 'SID1' AS owner_sid, 0 AS user_access, 'MULTI_USER' AS user_access_desc, NULL AS source_database_id FROM " & srv & ".__ss_databases",
                "sys_server_principals AS SELECT name COLLATE NOCASE AS name, principal_id, 'SID' || principal_id AS sid, type, CASE type WHEN 'S' THEN 'SQL_LOGIN' WHEN 'U' THEN 'WINDOWS_LOGIN' ELSE 'SERVER_ROLE' END AS type_desc, " &
                    "is_disabled, create_date, create_date AS modify_date, default_database AS default_database_name, 'us_english' AS default_language_name, CASE WHEN type = 'R' THEN 1 ELSE 0 END AS is_fixed_role FROM " & srv & ".__ss_logins",
                "sys_sql_logins AS SELECT *, 0 AS is_policy_checked, 0 AS is_expiration_checked FROM sys_server_principals WHERE type = 'S'",
                "sys_server_role_members AS SELECT role_id AS role_principal_id, member_id AS member_principal_id FROM " & srv & ".__ss_role_members",
                "sys_syslogins AS SELECT name, name AS loginname, 'SID' || principal_id AS sid, default_database AS dbname, createdate, " &
                    "(SELECT COUNT(*) FROM " & srv & ".__ss_role_members rm WHERE rm.member_id = l.principal_id AND rm.role_id = 3) AS sysadmin, CASE type WHEN 'U' THEN 1 ELSE 0 END AS isntname FROM (SELECT *, create_date AS createdate FROM " & srv & ".__ss_logins) l WHERE type <> 'R'",
                "sys_database_principals AS SELECT u.name COLLATE NOCASE AS name, u.principal_id, " &
                    "CASE WHEN u.type = 'R' THEN 'R' WHEN (SELECT type FROM " & srv & ".__ss_logins l WHERE l.name = u.login) = 'U' THEN 'U' ELSE 'S' END AS type, " &
                    "CASE WHEN u.type = 'R' THEN 'DATABASE_ROLE' WHEN (SELECT type FROM " & srv & ".__ss_logins l WHERE l.name = u.login) = 'U' THEN 'WINDOWS_USER' ELSE 'SQL_USER' END AS type_desc, " &
                    "CASE WHEN u.type = 'R' THEN NULL ELSE 'dbo' END AS default_schema_name, u.create_date, u.create_date AS modify_date, " &
                    "(SELECT 'SID' || l.principal_id FROM " & srv & ".__ss_logins l WHERE l.name = u.login) AS sid, CASE WHEN u.principal_id >= 16384 THEN 1 ELSE 0 END AS is_fixed_role FROM main.__ss_users u",
                "sys_database_role_members AS SELECT role_id AS role_principal_id, member_id AS member_principal_id FROM main.__ss_user_roles",
                "INFORMATION_SCHEMA_TABLES AS SELECT " & db & " AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, m.name COLLATE NOCASE AS TABLE_NAME, CASE m.type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM main.sqlite_master m WHERE " & UserTables,
                "INFORMATION_SCHEMA_COLUMNS AS SELECT " & db & " AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, table_name COLLATE NOCASE AS TABLE_NAME, name COLLATE NOCASE AS COLUMN_NAME, column_id AS ORDINAL_POSITION, " &
                    dfltExpr & " AS COLUMN_DEFAULT, CASE WHEN nn = 1 OR pk > 0 THEN 'NO' ELSE 'YES' END AS IS_NULLABLE, ss_typeinfo(decl, 'name') AS DATA_TYPE, ss_typeinfo(decl, 'chars') AS CHARACTER_MAXIMUM_LENGTH, " &
                    "CASE WHEN ss_typeinfo(decl, 'name') IN ('decimal','numeric','int','bigint','smallint','tinyint','float','real','money','smallmoney') THEN ss_typeinfo(decl, 'precision') END AS NUMERIC_PRECISION, " &
                    "CASE WHEN ss_typeinfo(decl, 'name') IN ('decimal','numeric','int','bigint','smallint','tinyint','money','smallmoney') THEN ss_typeinfo(decl, 'scale') END AS NUMERIC_SCALE, " &
                    "CASE WHEN ss_typeinfo(decl, 'name') = 'datetime' THEN 3 END AS DATETIME_PRECISION, CASE WHEN " & isText & " THEN 'Latin1_General_CI_AS' END AS COLLATION_NAME FROM __ss_cols",
                "INFORMATION_SCHEMA_TABLE_CONSTRAINTS AS SELECT " & db & " AS CONSTRAINT_CATALOG, 'dbo' AS CONSTRAINT_SCHEMA, 'PK_' || table_name AS CONSTRAINT_NAME, " & db & " AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, table_name COLLATE NOCASE AS TABLE_NAME, 'PRIMARY KEY' AS CONSTRAINT_TYPE FROM __ss_pk " &
                    "UNION ALL SELECT " & db & ", 'dbo', 'UQ_' || table_name || '_' || seq, " & db & ", 'dbo', table_name, 'UNIQUE' FROM __ss_idx WHERE origin = 'u' " &
                    "UNION ALL SELECT DISTINCT " & db & ", 'dbo', fk_name, " & db & ", 'dbo', tbl, 'FOREIGN KEY' FROM main.__ss_fkeys",
                "INFORMATION_SCHEMA_KEY_COLUMN_USAGE AS SELECT " & db & " AS CONSTRAINT_CATALOG, 'dbo' AS CONSTRAINT_SCHEMA, 'PK_' || table_name AS CONSTRAINT_NAME, " & db & " AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, table_name COLLATE NOCASE AS TABLE_NAME, name COLLATE NOCASE AS COLUMN_NAME, pk AS ORDINAL_POSITION FROM __ss_cols WHERE pk > 0 AND table_type = 'table' " &
                    "UNION ALL SELECT " & db & ", 'dbo', fk_name, " & db & ", 'dbo', tbl, col, ord FROM main.__ss_fkeys"
            }
            For Each v In views
                Dim name As String = v.Substring(0, v.IndexOf(" AS ", StringComparison.Ordinal))
                ServerCatalog.Exec(_db, "DROP VIEW IF EXISTS temp.[" & name & "]")
                ServerCatalog.Exec(_db, "CREATE TEMP VIEW [" & name & "]" & v.Substring(name.Length))
            Next
        End Sub

#Region "System variables and properties"

        Private Function SystemVariable(name As String) As Object
            Select Case name.ToUpperInvariant()
                Case "@@ROWCOUNT" : Return _lastRowCount
                Case "@@IDENTITY" : Return LastIdentity
                ' @@TRANCOUNT is only ever 0 or 1 here, unlike SQL Server, which counts each
                ' nested BEGIN TRANSACTION.
                Case "@@TRANCOUNT" : Return If(_tx Is Nothing, 0, 1)
                Case "@@VERSION" : Return "Microsoft SQL Server 2019 (RTM) - 15.0.2000.5 (stand-in on SQLite)"
                Case "@@SERVERNAME" : Return Environment.MachineName
                Case "@@SERVICENAME" : Return "MSSQLSERVER"
                Case "@@SPID" : Return Spid
                ' @@ERROR is always 0 here, unlike SQL Server, where it holds the error number of
                ' the last statement.
                Case "@@ERROR", "@@LANGID", "@@OPTIONS" : Return 0
                Case "@@LANGUAGE" : Return "us_english"
                Case "@@MAX_PRECISION" : Return 38
                ' @@FETCH_STATUS is always -1 here, unlike SQL Server, where it reports the result
                ' of the last cursor FETCH.
                Case "@@FETCH_STATUS" : Return -1
                Case Else : Return DBNull.Value
            End Select
        End Function

        Private Function ServerProperty(name As String) As Object
            Select Case name.ToLowerInvariant()
                Case "productversion" : Return "15.0.2000.5"
                Case "productmajorversion" : Return "15"
                Case "productminorversion" : Return "0"
                Case "productlevel" : Return "RTM"
                Case "edition" : Return "Developer Edition (64-bit)"
                Case "engineedition" : Return 3
                Case "machinename", "computernamephysicalnetbios", "servername" : Return Environment.MachineName
                Case "instancename" : Return DBNull.Value
                Case "collation" : Return "Latin1_General_CI_AS"
                Case "isintegratedsecurityonly", "isclustered", "isfulltextinstalled", "issingleuser", "ishadrenabled" : Return 0
                Case "processid" : Return Diagnostics.Process.GetCurrentProcess().Id
                Case "buildclrversion" : Return "v4.0.30319"
                Case "instancedefaultdatapath", "instancedefaultlogpath", "instancedefaultbackuppath" : Return _catalog.DataDir & IO.Path.DirectorySeparatorChar
                Case "sqlsortordername" : Return "nocase_iso"
                Case Else : Return DBNull.Value
            End Select
        End Function

        Private Function DatabaseId(name As String) As Object
            Using m As SqliteConnection = _catalog.OpenMaster()
                Dim id As Object = ServerCatalog.Scalar(m, "SELECT database_id FROM __ss_databases WHERE name = @a0", name)
                Return If(id, DBNull.Value)
            End Using
        End Function

        Private Function IdentCurrent(table As String) As Object
            table = LastNamePart(table)
            Dim ident As Object() = IdentityOf(table)
            If ident Is Nothing Then Return DBNull.Value
            Dim seq As Object = QueryScalar("SELECT seq FROM sqlite_sequence WHERE name = @a0", table)
            If seq IsNot DBNull.Value Then Return seq
            ' If there is no sqlite_sequence row and the table is empty, this gives NULL. SQL
            ' Server's IDENT_CURRENT instead returns the seed for a table that has never held
            ' rows.
            Return QueryScalar("SELECT MAX([" & CStr(ident(0)) & "]) FROM [" & table & "]")
        End Function

#End Region

#Region "Procedures"

        ''' <summary>An RPC request: sp_executesql or a system procedure with its parameters.</summary>
        Public Function ExecuteRpc(procName As String, params As List(Of RpcParam)) As List(Of StatementResult)
            Dim name As String = LastNamePart(procName)
            If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Dim stmt As String = Convert.ToString(params(0).Value)
                ' The second parameter, the parameter definition string, is skipped without being
                ' read. SQL Server instead checks the passed parameters against it.
                Return ExecuteBatch(stmt, params.Skip(2).ToList())
            End If
            _results = New List(Of StatementResult)
            Try
                Dim args As New List(Of KeyValuePair(Of String, Object))
                For Each p In params
                    args.Add(New KeyValuePair(Of String, Object)(p.Name, p.Value))
                Next
                CallProc(name, args)
            Catch ex As SqlError
                _results.Add(StatementResult.FromError(ex))
            Catch ex As SqliteException
                _results.Add(StatementResult.FromError(MapSqliteError(ex)))
            End Try
            Return _results
        End Function

        Private Function ExecProcStatement(toks As List(Of Tok)) As StatementResult
            Dim i As Integer = 1
            If toks(i).IsOp("(") Then
                ' EXEC ('sql')
                Dim sql As String = Convert.ToString(QueryScalar("SELECT " & Translate(toks.GetRange(i, CloseParen(toks, i) - i + 1))))
                Dim saved As List(Of StatementResult) = _results
                Dim inner As List(Of StatementResult) = ExecuteBatch(sql, Nothing)
                _results = saved
                _results.AddRange(inner)
                If inner.Any(Function(r) r.ErrorNumber <> 0) Then
                    Dim e As StatementResult = inner.First(Function(r) r.ErrorNumber <> 0)
                    _results.Remove(e)
                    Throw New SqlError(e.ErrorNumber, e.ErrorMessage, e.ErrorClass)
                End If
                Return Nothing
            End If
            ' A return-status variable (EXEC @rc = proc) is skipped and never assigned, unlike SQL
            ' Server, which stores the procedure's return code in it.
            If toks(i).Kind = TokKind.Var AndAlso toks(i + 1).IsOp("=") Then i += 2
            Dim nextIdx As Integer
            Dim name As String = TableNameAt(toks, i, nextIdx)
            If nextIdx = i + 1 AndAlso toks(i).IsOp(".") Then name = TableNameAt(toks, i + 2, nextIdx)
            Dim args As New List(Of KeyValuePair(Of String, Object))
            If nextIdx < toks.Count Then
                For Each a In SplitArgs(toks, nextIdx - 1, toks.Count)
                    If a.Count = 0 Then Continue For
                    Dim pname As String = Nothing
                    If a.Count > 2 AndAlso a(0).Kind = TokKind.Var AndAlso a(1).IsOp("=") Then
                        pname = a(0).Name
                        a = a.Skip(2).ToList()
                    End If
                    ' OUTPUT and OUT are dropped, so the argument is only evaluated as a value and
                    ' nothing is written back to the variable, unlike SQL Server, which assigns
                    ' output parameters after the call.
                    a.RemoveAll(Function(x) x.IsWord("OUTPUT", "OUT"))
                    Dim v As Object
                    If a.Count = 1 AndAlso a(0).IsName AndAlso Not a(0).IsWord("NULL") Then
                        v = a(0).Name
                    Else
                        v = QueryScalar("SELECT " & Translate(a))
                    End If
                    args.Add(New KeyValuePair(Of String, Object)(pname, v))
                Next
            End If
            If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Dim ps As New List(Of RpcParam)
                For Each kv In args.Skip(2)
                    ps.Add(New RpcParam With {.Name = kv.Key, .Value = kv.Value})
                Next
                Dim saved As List(Of StatementResult) = _results
                Dim savedVars As New Dictionary(Of String, Object)(_vars, StringComparer.OrdinalIgnoreCase)
                Dim inner As List(Of StatementResult) = ExecuteBatch(Convert.ToString(args(0).Value), ps)
                _vars = savedVars
                _results = saved
                _results.AddRange(inner)
                Return Nothing
            End If
            CallProc(name, args)
            Return Nothing
        End Function

        ''' <summary>Arguments by name (positional ones take the procedure's parameter order).</summary>
        Private Shared Function ArgMap(args As List(Of KeyValuePair(Of String, Object)), ParamArray names As String()) As Dictionary(Of String, Object)
            Dim map As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For k As Integer = 0 To args.Count - 1
                Dim n As String = If(String.IsNullOrEmpty(args(k).Key), If(k < names.Length, names(k), "@arg" & k), args(k).Key)
                If Not n.StartsWith("@") Then n = "@" & n
                map(n) = args(k).Value
            Next
            For Each n In names
                If Not map.ContainsKey(n) Then map(n) = DBNull.Value
            Next
            Return map
        End Function

        Private Shared Function Str(v As Object) As String
            If v Is Nothing OrElse v Is DBNull.Value Then Return Nothing
            Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Function

        Private Sub CallProc(name As String, args As List(Of KeyValuePair(Of String, Object)))
            Select Case name.ToLowerInvariant()
                Case "sp_tablecollations_100", "sp_tablecollations_90", "sp_tablecollations"
                    Dim a As Dictionary(Of String, Object) = ArgMap(args, "@object")
                    Dim table As String = LastNamePart(Str(a("@object")))
                    AddQuery("SELECT column_id AS colid, name, CASE WHEN (ss_typeinfo(decl, 'name') LIKE '%char%') THEN X'0904D00000' END AS tds_collation_100, " &
                             "CASE WHEN (ss_typeinfo(decl, 'name') LIKE '%char%') THEN 'Latin1_General_CI_AS' END AS collation_100 " &
                             "FROM __ss_cols WHERE table_name = @a0 COLLATE NOCASE ORDER BY column_id", table)
                Case "sp_pkeys"
                    Dim a As Dictionary(Of String, Object) = ArgMap(args, "@table_name", "@table_owner", "@table_qualifier")
                    Dim qual As String = If(Str(a("@table_qualifier")), CurrentDatabase)
                    If Not qual.Equals(CurrentDatabase, StringComparison.OrdinalIgnoreCase) Then Throw New SqlError(15250, "The database name component of the object qualifier must be the name of the current database.")
                    AddQuery("SELECT " & Tok.StrLit(CurrentDatabase).Text & " AS TABLE_QUALIFIER, 'dbo' AS TABLE_OWNER, table_name AS TABLE_NAME, name AS COLUMN_NAME, pk AS KEY_SEQ, 'PK_' || table_name AS PK_NAME " &
                             "FROM __ss_cols WHERE pk > 0 AND table_type = 'table' AND table_name = @a0 COLLATE NOCASE ORDER BY pk", Str(a("@table_name")))
                Case "sp_fkeys"
                    Dim a As Dictionary(Of String, Object) = ArgMap(args, "@pktable_name", "@pktable_owner", "@pktable_qualifier", "@fktable_name", "@fktable_owner", "@fktable_qualifier")
                    Dim pk As String = Str(a("@pktable_name")), fk As String = Str(a("@fktable_name"))
                    If pk Is Nothing AndAlso fk Is Nothing Then Throw New SqlError(15250, "sp_fkeys needs @pktable_name or @fktable_name.")
                    Dim q As String = Tok.StrLit(CurrentDatabase).Text
                    AddQuery("SELECT " & q & " AS PKTABLE_QUALIFIER, 'dbo' AS PKTABLE_OWNER, f.reftbl AS PKTABLE_NAME, f.refcol AS PKCOLUMN_NAME, " &
                             q & " AS FKTABLE_QUALIFIER, 'dbo' AS FKTABLE_OWNER, f.tbl AS FKTABLE_NAME, f.col AS FKCOLUMN_NAME, f.ord AS KEY_SEQ, " &
                             "CASE f.on_update WHEN 1 THEN 0 ELSE 1 END AS UPDATE_RULE, CASE f.on_delete WHEN 1 THEN 0 ELSE 1 END AS DELETE_RULE, f.fk_name AS FK_NAME, 'PK_' || f.reftbl AS PK_NAME, 7 AS DEFERRABILITY " &
                             "FROM __ss_fkeys f WHERE (@a0 IS NULL OR f.reftbl = @a0) AND (@a1 IS NULL OR f.tbl = @a1) ORDER BY f.tbl, f.fk_name, f.ord", If(CObj(pk), DBNull.Value), If(CObj(fk), DBNull.Value))
                Case "sp_addsrvrolemember", "sp_dropsrvrolemember"
                    Dim a As Dictionary(Of String, Object) = ArgMap(args, "@loginame", "@rolename")
                    SetServerRole(Str(a("@loginame")), Str(a("@rolename")), name.StartsWith("sp_add", StringComparison.OrdinalIgnoreCase))
                Case "sp_addrolemember", "sp_droprolemember"
                    Dim a As Dictionary(Of String, Object) = ArgMap(args, "@rolename", "@membername")
                    SetDbRole(Str(a("@rolename")), Str(a("@membername")), name.StartsWith("sp_add", StringComparison.OrdinalIgnoreCase))
                Case "sp_msforeachtable"
                    Dim a As Dictionary(Of String, Object) = ArgMap(args, "@command1", "@replacechar", "@command2", "@command3")
                    Dim tables As List(Of Object()) = QueryList("SELECT name FROM sys_tables ORDER BY name")
                    For Each cmdKey In {"@command1", "@command2", "@command3"}
                        Dim cmdText As String = Str(a(cmdKey))
                        If String.IsNullOrEmpty(cmdText) Then Continue For
                        For Each t In tables
                            Dim saved As List(Of StatementResult) = _results
                            ' The @replacechar argument is ignored and '?' is always the
                            ' placeholder, unlike SQL Server, where @replacechar sets the
                            ' character that is replaced by each table name.
                            Dim inner As List(Of StatementResult) = ExecuteBatch(cmdText.Replace("?", "[dbo].[" & CStr(t(0)) & "]"), Nothing)
                            _results = saved
                            _results.AddRange(inner)
                            Dim err As StatementResult = inner.FirstOrDefault(Function(r) r.ErrorNumber <> 0)
                            If err IsNot Nothing Then
                                _results.Remove(err)
                                Throw New SqlError(err.ErrorNumber, err.ErrorMessage, err.ErrorClass)
                            End If
                        Next
                    Next
                Case "sp_databases"
                    ' DATABASE_SIZE is a fixed 1024 for every database, unlike SQL Server, which
                    ' reports each database's actual size.
                    AddQuery("SELECT name AS DATABASE_NAME, 1024 AS DATABASE_SIZE, NULL AS REMARKS FROM sys_databases ORDER BY name")
                ' These procedures return nothing and change nothing. Called without arguments,
                ' sp_configure gives no option list, and sp_defaultdb leaves default_database as
                ' it was. SQL Server instead lists the options and changes the login's default
                ' database.
                Case "sp_addextendedproperty", "sp_dropextendedproperty", "sp_updateextendedproperty", "sp_configure", "sp_reset_connection", "sp_changedbowner", "sp_defaultdb"
                    ' nothing the stand-in keeps
                Case Else
                    Throw New SqlError(2812, "Could not find stored procedure '" & name & "'.")
            End Select
        End Sub

        Private Sub AddQuery(sql As String, ParamArray args As Object())
            Dim saved As Dictionary(Of String, Object) = _vars
            _vars = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To args.Length - 1
                _vars("@a" & i) = args(i)
            Next
            Try
                _results.Add(RunQuery(sql))
            Finally
                _vars = saved
            End Try
        End Sub

#End Region

    End Class

End Namespace
