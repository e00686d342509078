' Part of the SQL Server stand-in: one login session. Splits a T-SQL batch into statements, runs
' each on the SQLite file of the current database and keeps the session's state (database,
' SET options, identity, row count, transaction, variables, a pending bulk load).
' RESTORE DATABASE reads the stand-in's own backup format (SQL Server's backup files cannot be
' had): the file named by FROM DISK is a T-SQL script with batches split at GO lines, as the
' parts' Create_<DB> scripts are; the restore (re)creates the database (REPLACE drops one that
' exists) and runs the script in it. BACKUP is refused.
Imports System.Data
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace SqlServerStandIn

    ''' <summary>What one statement gives back: a result set, a row count or an error.</summary>
    Friend Class StatementResult
        Public Columns As List(Of ColumnInfo)
        Public Rows As New List(Of Object())
        Public RowCount As Long = -1
        Public CurCmd As Integer
        Public BrowseInfo As Boolean
        Public ErrorNumber As Integer
        Public ErrorClass As Byte
        Public ErrorMessage As String
        ''' <summary>Database changes: new name, old name.</summary>
        Public EnvChanges As New List(Of KeyValuePair(Of String, String))

        Public Shared Function FromError(ex As SqlError) As StatementResult
            Return New StatementResult With {.ErrorNumber = ex.Number, .ErrorClass = ex.ErrorClass, .ErrorMessage = ex.Message}
        End Function
    End Class

    Partial Friend Class SqlSession

        Private Class Stmt
            Public Kind As String = "SIMPLE" ' SIMPLE, IF, BLOCK, TRY
            Public Toks As List(Of Tok)
            Public Body As New List(Of Stmt)
            Public ElseBody As New List(Of Stmt)
        End Class

        Private Class BulkTarget
            Public Table As String
            Public KeepIdentity As Boolean
            Public KeepNulls As Boolean
        End Class

        Private ReadOnly _catalog As ServerCatalog
        Public ReadOnly Login As LoginInfo
        Public ReadOnly Spid As Integer
        Public CurrentDatabase As String = ""
        Public InitialDatabase As String = ""
        Private _db As SqliteConnection
        Private ReadOnly _attached As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Private _tx As SqliteTransaction
        Public TransactionId As Long
        Private _txCounter As Long
        Private _noCount As Boolean
        Private _fmtOnly As Boolean
        Private _browse As Boolean
        Private _identityInsert As String
        Public LastIdentity As Object = DBNull.Value
        Private _lastRowCount As Long
        Private _vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private _bulk As BulkTarget
        Private _results As List(Of StatementResult)

        Public Sub New(catalog As ServerCatalog, login As LoginInfo, spid As Integer)
            _catalog = catalog
            Me.Login = login
            Me.Spid = spid
        End Sub

        Public Sub Close()
            If _tx IsNot Nothing Then
                Try
                    _tx.Rollback()
                Catch
                End Try
                _tx = Nothing
            End If
            If _db IsNot Nothing Then _db.Dispose()
            _db = Nothing
        End Sub

        ''' <summary>A pooled connection handed out again: back to the login's database and options.</summary>
        Public Sub ResetConnection()
            If _tx IsNot Nothing Then RollbackTransaction()
            _noCount = False
            _fmtOnly = False
            _browse = False
            _identityInsert = Nothing
            _vars.Clear()
            If Not CurrentDatabase.Equals(InitialDatabase, StringComparison.OrdinalIgnoreCase) Then UseDatabase(InitialDatabase)
        End Sub

        Public Sub UseDatabase(name As String)
            Dim real As String = _catalog.DatabaseName(name)
            If real Is Nothing Then Throw New SqlError(911, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
            If _tx IsNot Nothing Then Throw New SqlError(574, "USE statement is not allowed within a transaction in the stand-in.")
            If _db IsNot Nothing Then _db.Dispose()
            _attached.Clear()
            _db = ServerCatalog.OpenFile(_catalog.DatabaseFile(real))
            CurrentDatabase = real
            CreateCatalogViews()
        End Sub

        Private Function AttachDatabase(name As String) As String
            Dim real As String = _catalog.DatabaseName(name)
            If real Is Nothing Then Throw New SqlError(208, "Invalid object name '" & name & "'. (database does not exist)")
            If real.Equals(CurrentDatabase, StringComparison.OrdinalIgnoreCase) Then Return "main"
            If Not _attached.Contains(real) Then
                ServerCatalog.Exec(_db, "ATTACH DATABASE @a0 AS [" & real & "]", _catalog.DatabaseFile(real))
                _attached.Add(real)
            End If
            Return real
        End Function

#Region "Transactions"

        Public Sub BeginTransaction()
            ' A BEGIN TRAN inside an open transaction does nothing, and the next COMMIT ends the
            ' whole transaction; SQL Server counts nesting in @@TRANCOUNT and commits only at the
            ' outermost COMMIT.
            If _tx Is Nothing Then
                _tx = _db.BeginTransaction()
                _txCounter += 1
                TransactionId = (CLng(Spid) << 32) Or _txCounter
            End If
        End Sub

        Public Sub CommitTransaction()
            ' A COMMIT with no open transaction passes silently, as does a ROLLBACK below, while
            ' SQL Server raises error 3902 or 3903.
            If _tx IsNot Nothing Then _tx.Commit()
            _tx = Nothing
            TransactionId = 0
        End Sub

        Public Sub RollbackTransaction()
            If _tx IsNot Nothing Then _tx.Rollback()
            _tx = Nothing
            TransactionId = 0
        End Sub

#End Region

#Region "Batches and statements"

        Public Function ExecuteBatch(text As String, params As List(Of RpcParam)) As List(Of StatementResult)
            _results = New List(Of StatementResult)
            If params IsNot Nothing Then
                For Each p In params
                    _vars(p.Name) = p.Value
                Next
            End If
            ' The first error ends the whole batch. SQL Server goes on after statement-level
            ' errors such as a key violation (2627), so statements that SQL Server would still run
            ' are skipped here.
            Try
                Dim toks As List(Of Tok) = Lex(text)
                Dim pos As Integer = 0
                Dim stmts As List(Of Stmt) = ParseList(toks, pos, False)
                For Each s In stmts
                    Run(s)
                Next
            Catch ex As SqlError
                _results.Add(StatementResult.FromError(ex))
            Catch ex As SqliteException
                _results.Add(StatementResult.FromError(MapSqliteError(ex)))
            Catch ex As Exception
                ServerLog.Write("statement failed: " & ex.ToString())
                _results.Add(StatementResult.FromError(New SqlError(50000, ex.Message)))
            End Try
            If params IsNot Nothing Then
                For Each p In params
                    If _vars.ContainsKey(p.Name) Then p.Value = _vars(p.Name)
                    _vars.Remove(p.Name)
                Next
            End If
            Return _results
        End Function

        Private Function MapSqliteError(ex As SqliteException) As SqlError
            Dim msg As String = ex.Message
            ServerLog.Write("sqlite error: " & msg)
            If msg.Contains("no such table") Then Return New SqlError(208, "Invalid object name '" & msg.Substring(msg.IndexOf("no such table") + 15).Trim() & "'.")
            If msg.Contains("no such column") Then Return New SqlError(207, "Invalid column name '" & msg.Substring(msg.IndexOf("no such column") + 16).Trim() & "'.")
            If msg.Contains("UNIQUE constraint failed") OrElse msg.Contains("PRIMARY KEY") Then Return New SqlError(2627, "Violation of PRIMARY KEY or UNIQUE constraint. Cannot insert duplicate key. (" & msg.Replace(vbLf, " ") & ")", 14)
            If msg.Contains("NOT NULL constraint failed") Then Return New SqlError(515, "Cannot insert the value NULL into column. (" & msg.Replace(vbLf, " ") & ")")
            If msg.Contains("already exists") Then Return New SqlError(2714, "There is already an object named in the database. (" & msg.Replace(vbLf, " ") & ")")
            If msg.Contains("syntax error") Then Return New SqlError(102, "Incorrect syntax. (" & msg.Replace(vbLf, " ") & ")", 15)
            Return New SqlError(50000, msg.Replace(vbLf, " "))
        End Function

        Private Shared ReadOnly StartWords As String() = {"SELECT", "INSERT", "UPDATE", "DELETE", "SET", "USE", "CREATE", "DROP", "ALTER", "EXEC", "EXECUTE", "DECLARE", "IF", "BEGIN", "COMMIT", "ROLLBACK", "DBCC", "PRINT", "TRUNCATE", "GRANT", "REVOKE", "DENY", "RESTORE", "BACKUP", "RAISERROR", "THROW", "WAITFOR", "RETURN", "GO", "SAVE", "MERGE", "WHILE"}

        Private Function ParseList(toks As List(Of Tok), ByRef pos As Integer, untilEnd As Boolean) As List(Of Stmt)
            Dim list As New List(Of Stmt)
            While pos < toks.Count
                If toks(pos).IsOp(";") OrElse toks(pos).IsWord("GO") Then
                    pos += 1
                    Continue While
                End If
                If untilEnd AndAlso toks(pos).IsWord("END") Then
                    pos += 1
                    If pos < toks.Count AndAlso toks(pos).IsWord("TRY", "CATCH") Then pos += 1
                    Return list
                End If
                list.Add(ParseOne(toks, pos))
            End While
            Return list
        End Function

        Private Function ParseOne(toks As List(Of Tok), ByRef pos As Integer) As Stmt
            Dim t As Tok = toks(pos)
            If t.IsWord("IF") Then
                Dim s As New Stmt With {.Kind = "IF", .Toks = New List(Of Tok)}
                pos += 1
                Dim depth As Integer = 0
                While pos < toks.Count
                    Dim c As Tok = toks(pos)
                    If c.IsOp("(") Then depth += 1
                    If c.IsOp(")") Then depth -= 1
                    If depth = 0 AndAlso s.Toks.Count > 0 AndAlso c.IsWord(StartWords) Then Exit While
                    s.Toks.Add(c)
                    pos += 1
                End While
                s.Body.Add(ParseOne(toks, pos))
                While pos < toks.Count AndAlso toks(pos).IsOp(";")
                    pos += 1
                End While
                If pos < toks.Count AndAlso toks(pos).IsWord("ELSE") Then
                    pos += 1
                    s.ElseBody.Add(ParseOne(toks, pos))
                End If
                Return s
            End If
            If t.IsWord("BEGIN") AndAlso Not (pos + 1 < toks.Count AndAlso toks(pos + 1).IsWord("TRAN", "TRANSACTION", "DISTRIBUTED")) Then
                pos += 1
                If pos < toks.Count AndAlso toks(pos).IsWord("TRY") Then
                    pos += 1
                    Dim s As New Stmt With {.Kind = "TRY"}
                    s.Body = ParseList(toks, pos, True)
                    If pos + 1 < toks.Count AndAlso toks(pos).IsWord("BEGIN") AndAlso toks(pos + 1).IsWord("CATCH") Then
                        pos += 2
                        s.ElseBody = ParseList(toks, pos, True)
                    End If
                    Return s
                End If
                Return New Stmt With {.Kind = "BLOCK", .Body = ParseList(toks, pos, True)}
            End If
            ' a simple statement
            Dim st As New Stmt With {.Toks = New List(Of Tok) From {t}}
            Dim first As String = t.Name.ToUpperInvariant()
            pos += 1
            Dim d As Integer = 0
            Dim caseDepth As Integer = 0
            Dim seenSelect As Boolean = (first = "SELECT")
            Dim seenValues As Boolean = False
            While pos < toks.Count
                Dim c As Tok = toks(pos)
                If c.IsOp("(") Then d += 1
                If c.IsOp(")") Then d -= 1
                If d = 0 Then
                    If c.IsOp(";") Then
                        pos += 1
                        Exit While
                    End If
                    If c.IsWord("CASE") Then caseDepth += 1
                    If c.IsWord("END") Then
                        If caseDepth > 0 Then
                            caseDepth -= 1
                        Else
                            Exit While
                        End If
                    ElseIf c.IsWord("ELSE") AndAlso caseDepth = 0 Then
                        Exit While
                    ElseIf c.IsWord("GO") Then
                        Exit While
                    ElseIf c.IsWord(StartWords) AndAlso EndsStatement(st.Toks, c, If(pos + 1 < toks.Count, toks(pos + 1), Nothing), seenSelect, seenValues) Then
                        Exit While
                    End If
                    If c.IsWord("SELECT") Then seenSelect = True
                    If c.IsWord("VALUES") Then seenValues = True
                End If
                st.Toks.Add(c)
                pos += 1
            End While
            Return st
        End Function

        Private Shared Function EndsStatement(st As List(Of Tok), k As Tok, nxt As Tok, seenSelect As Boolean, seenValues As Boolean) As Boolean
            Dim first As String = st(0).Name.ToUpperInvariant()
            Dim prev As Tok = st(st.Count - 1)
            Dim second As Tok = If(st.Count > 1, st(1), Nothing)
            If prev.IsOp("(") Then Return False
            If first = "GRANT" OrElse first = "REVOKE" OrElse first = "DENY" Then Return False
            Select Case k.Name.ToUpperInvariant()
                Case "SELECT"
                    If prev.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT", "AS", "FOR") Then Return False
                    If first = "INSERT" AndAlso Not seenSelect AndAlso Not seenValues Then Return False
                    If first = "WITH" AndAlso Not seenSelect Then Return False
                    Return True
                Case "SET"
                    If first = "UPDATE" OrElse first = "MERGE" Then Return False
                    If first = "ALTER" AndAlso second IsNot Nothing AndAlso second.IsWord("DATABASE", "LOGIN", "USER") Then Return False
                    If prev.IsWord("DELETE", "UPDATE") Then Return False
                    Return True
                Case "INSERT", "UPDATE", "DELETE"
                    If first = "MERGE" OrElse prev.IsWord("ON") Then Return False
                    Return True
                Case "EXEC", "EXECUTE"
                    Return first <> "INSERT"
                Case "IF"
                    Return Not prev.IsWord("TABLE", "VIEW", "INDEX", "DATABASE", "LOGIN", "USER", "CONSTRAINT", "COLUMN", "PROCEDURE", "SCHEMA")
                Case "DROP", "ALTER"
                    ' ALTER TABLE t DROP COLUMN c / ALTER COLUMN c stay in the ALTER statement
                    If first = "ALTER" AndAlso Not (nxt IsNot Nothing AndAlso nxt.IsWord("TABLE", "INDEX", "DATABASE", "LOGIN", "USER", "ROLE", "SERVER", "VIEW", "AUTHORIZATION", "SCHEMA")) Then Return False
                    Return True
                Case Else
                    Return True
            End Select
        End Function

        Private Sub Run(s As Stmt)
            Select Case s.Kind
                Case "IF"
                    Dim cond As Object = QueryScalar("SELECT CASE WHEN " & Translate(s.Toks) & " THEN 1 ELSE 0 END")
                    Dim list As List(Of Stmt) = If(Convert.ToInt64(cond) = 1, s.Body, s.ElseBody)
                    For Each x In list
                        Run(x)
                    Next
                Case "BLOCK"
                    For Each x In s.Body
                        Run(x)
                    Next
                Case "TRY"
                    Try
                        For Each x In s.Body
                            Run(x)
                        Next
                    Catch ex As SqlError
                        For Each x In s.ElseBody
                            Run(x)
                        Next
                    End Try
                Case Else
                    ServerLog.Write("  stmt: " & Join(s.Toks))
                    Try
                        Dim r As StatementResult = ExecSimple(RemoveHints(s.Toks))
                        If r IsNot Nothing Then _results.Add(r)
                    Catch ex As SqliteException
                        Throw MapSqliteError(ex)
                    End Try
            End Select
        End Sub

        Private Function NoResult() As StatementResult
            Return New StatementResult()
        End Function

        Private Function CountResult(n As Long, curCmd As Integer) As StatementResult
            _lastRowCount = n
            Return New StatementResult With {.RowCount = If(_noCount, -1, n), .CurCmd = curCmd}
        End Function

        Private Function ExecSimple(toks As List(Of Tok)) As StatementResult
            Dim first As String = toks(0).Name.ToUpperInvariant()
            If _fmtOnly AndAlso first <> "SELECT" AndAlso first <> "SET" AndAlso first <> "WITH" Then Return NoResult()
            Select Case first
                Case "SELECT", "WITH" : Return ExecQuery(toks)
                Case "INSERT" : Return ExecInsert(toks)
                Case "UPDATE" : Return ExecDml(toks, &HC5)
                Case "DELETE"
                    If toks.Count > 1 AndAlso Not toks(1).IsWord("FROM") Then toks.Insert(1, New Tok(TokKind.Word, "FROM", "FROM"))
                    Return ExecDml(toks, &HC4)
                Case "SET" : Return ExecSet(toks)
                Case "USE"
                    Dim old As String = CurrentDatabase
                    UseDatabase(toks(1).Name)
                    Dim r As StatementResult = NoResult()
                    r.EnvChanges.Add(New KeyValuePair(Of String, String)(CurrentDatabase, old))
                    Return r
                Case "CREATE" : Return ExecCreate(toks)
                Case "DROP" : Return ExecDrop(toks)
                Case "ALTER" : Return ExecAlter(toks)
                Case "EXEC", "EXECUTE" : Return ExecProcStatement(toks)
                Case "DECLARE" : Return ExecDeclare(toks)
                Case "BEGIN"
                    BeginTransaction()
                    Return NoResult()
                Case "COMMIT"
                    CommitTransaction()
                    Return NoResult()
                Case "ROLLBACK"
                    ' Any savepoint name after ROLLBACK is ignored and the whole transaction is
                    ' rolled back, and SAVE below does nothing; SQL Server rolls back only to the
                    ' named savepoint.
                    RollbackTransaction()
                    Return NoResult()
                ' PRINT sends no message to the client, WAITFOR returns at once and RETURN does
                ' not stop the batch, unlike in SQL Server; GRANT, REVOKE and DENY change no
                ' permissions.
                Case "SAVE", "PRINT", "WAITFOR", "RETURN", "GRANT", "REVOKE", "DENY" : Return NoResult()
                Case "DBCC" : Return ExecDbcc(toks)
                Case "TRUNCATE"
                    Dim tbl As String = TableNameAt(toks, 2)
                    ExecSql("DELETE FROM [" & tbl & "]")
                    ExecSql("DELETE FROM sqlite_sequence WHERE name = @a0", tbl)
                    Return NoResult()
                Case "RAISERROR"
                    Dim args As List(Of List(Of Tok)) = SplitArgs(toks, 1, CloseParen(toks, 1))
                    ' The error number is always 50000, and the severity is capped at 16. The
                    ' error is thrown even for severity 10 or below, which SQL Server only sends
                    ' as an informational message that no CATCH block receives. Arguments after
                    ' the state are not substituted into the message.
                    Throw New SqlError(50000, Convert.ToString(QueryScalar("SELECT " & Translate(args(0)))), CByte(Math.Min(16, CInt(QueryScalar("SELECT " & Translate(args(1)))))))
                Case "THROW"
                    Dim args As List(Of List(Of Tok)) = SplitArgs(toks, 0, toks.Count)
                    Throw New SqlError(CInt(QueryScalar("SELECT " & Translate(args(0).Skip(1).ToList()))), Convert.ToString(QueryScalar("SELECT " & Translate(args(1)))))
                Case "RESTORE" : Return ExecRestore(toks)
                Case "BACKUP"
                    Throw New SqlError(3201, "BACKUP DATABASE writes SQL Server's own backup files; the stand-in cannot back up '" & If(toks.Count > 2, toks(2).Name, "") & "'.")
                Case Else
                    Throw New SqlError(102, "Incorrect syntax near '" & toks(0).Text & "' (statement not supported by the stand-in).", 15)
            End Select
        End Function

        ''' <summary>RESTORE DATABASE x FROM DISK = file [WITH REPLACE, ...]: the file is a T-SQL script (batches
        ''' split at GO) that is run in the new database x, in a session of its own.</summary>
        Private Function ExecRestore(toks As List(Of Tok)) As StatementResult
            Dim name As String = toks(2).Name
            Dim d As Integer = toks.FindIndex(Function(x) x.IsWord("DISK"))
            Dim file As String = If(toks(d + 2).Kind = TokKind.Var, Convert.ToString(_vars(toks(d + 2).Name)), toks(d + 2).Name)
            If Not IO.File.Exists(file) Then Throw New SqlError(3201, "Cannot open backup device '" & file & "'. Operating system error 2(The system cannot find the file specified.).")
            If _catalog.DatabaseExists(name) Then
                If Not toks.Any(Function(x) x.IsWord("REPLACE")) Then Throw New SqlError(3154, "The database '" & name & "' exists; RESTORE overwrites it only WITH REPLACE.")
                _catalog.DropDatabase(name)
            End If
            _catalog.CreateDatabase(name)
            Dim script As New SqlSession(_catalog, Login, Spid)
            Try
                script.UseDatabase(name)
                For Each r In script.ExecuteBatch(IO.File.ReadAllText(file), Nothing)
                    If r.ErrorNumber <> 0 Then Throw New SqlError(3013, "RESTORE DATABASE is terminating abnormally: " & r.ErrorMessage)
                Next
            Finally
                script.Close()
            End Try
            Return NoResult()
        End Function

#End Region

#Region "SQLite helpers"

        Private Function NewCommand(sql As String) As SqliteCommand
            Dim cmd As SqliteCommand = _db.CreateCommand()
            cmd.CommandText = sql
            If _tx IsNot Nothing Then cmd.Transaction = _tx
            For Each kv In _vars
                If sql.IndexOf(kv.Key, StringComparison.OrdinalIgnoreCase) >= 0 Then
                    cmd.Parameters.AddWithValue(kv.Key, ToSqliteValue(kv.Value))
                End If
            Next
            Return cmd
        End Function

        Public Shared Function ToSqliteValue(v As Object) As Object
            If v Is Nothing OrElse v Is DBNull.Value Then Return DBNull.Value
            If TypeOf v Is Date Then Return SqlFunctions.DateText(DirectCast(v, Date))
            If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), 1L, 0L)
            ' Decimals are stored as Double, so values beyond about 15 significant digits lose
            ' precision that a SQL Server decimal keeps.
            If TypeOf v Is Decimal Then Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
            If TypeOf v Is Guid Then Return DirectCast(v, Guid).ToString().ToUpperInvariant()
            If TypeOf v Is TimeSpan Then Return DirectCast(v, TimeSpan).ToString()
            If TypeOf v Is Byte Then Return CLng(DirectCast(v, Byte))
            If TypeOf v Is Short Then Return CLng(DirectCast(v, Short))
            If TypeOf v Is Integer Then Return CLng(DirectCast(v, Integer))
            Return v
        End Function

        Private Function ExecSql(sql As String, ParamArray args As Object()) As Integer
            ServerLog.Write("    sqlite: " & sql)
            Using cmd As SqliteCommand = NewCommand(sql)
                For i As Integer = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@a" & i, args(i))
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Private Function QueryScalar(sql As String, ParamArray args As Object()) As Object
            ServerLog.Write("    sqlite: " & sql)
            Using cmd As SqliteCommand = NewCommand(sql)
                For i As Integer = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@a" & i, args(i))
                Next
                Dim r As Object = cmd.ExecuteScalar()
                Return If(r Is Nothing, DBNull.Value, r)
            End Using
        End Function

        Private Function QueryList(sql As String, ParamArray args As Object()) As List(Of Object())
            Dim list As New List(Of Object())
            Using cmd As SqliteCommand = NewCommand(sql)
                For i As Integer = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@a" & i, args(i))
                Next
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        Dim row(r.FieldCount - 1) As Object
                        r.GetValues(row)
                        list.Add(row)
                    End While
                End Using
            End Using
            Return list
        End Function

        ''' <summary>Runs a query and builds the result set with the SQL type of each column.</summary>
        Private Function RunQuery(sql As String) As StatementResult
            ServerLog.Write("    sqlite: " & sql)
            Try
                Return RunQuery(sql, CommandBehavior.KeyInfo)
            Catch ex As SqliteException When ex.Message.Contains("no such table column")
                ' key info cannot be had for columns of table-valued pragmas (the catalog views)
                Return RunQuery(sql, CommandBehavior.Default)
            End Try
        End Function

        Private Function RunQuery(sql As String, behavior As CommandBehavior) As StatementResult
            Dim res As New StatementResult With {.CurCmd = &HC1, .Columns = New List(Of ColumnInfo)}
            Using cmd As SqliteCommand = NewCommand(sql)
                Using r As SqliteDataReader = cmd.ExecuteReader(behavior)
                    Dim schema As DataTable = Nothing
                    Try
                        schema = r.GetSchemaTable()
                    Catch
                    End Try
                    Dim ords As New List(Of Integer)
                    Dim decls As New List(Of String)
                    For i As Integer = 0 To r.FieldCount - 1
                        Dim sr As DataRow = If(schema IsNot Nothing AndAlso i < schema.Rows.Count, schema.Rows(i), Nothing)
                        If sr IsNot Nothing AndAlso schema.Columns.Contains("IsHidden") AndAlso TypeOf sr("IsHidden") Is Boolean AndAlso CBool(sr("IsHidden")) Then Continue For
                        Dim c As New ColumnInfo With {.Name = r.GetName(i)}
                        ' an expression without alias has no column name in SQL Server
                        If sr IsNot Nothing AndAlso Convert.ToString(sr("BaseTableName")) = "" AndAlso Not HasAlias(sql, c.Name) Then c.Name = ""
                        Dim decl As String = ""
                        Try
                            decl = r.GetDataTypeName(i)
                        Catch
                        End Try
                        If sr IsNot Nothing Then
                            Dim bt As String = Convert.ToString(sr("BaseTableName"))
                            If bt <> "" AndAlso Not bt.StartsWith("sqlite_") AndAlso Not bt.StartsWith("__ss_") Then
                                c.BaseTable = bt
                                c.BaseColumn = Convert.ToString(sr("BaseColumnName"))
                                c.IsKey = TypeOf sr("IsKey") Is Boolean AndAlso CBool(sr("IsKey"))
                                c.Nullable = Not (TypeOf sr("AllowDBNull") Is Boolean AndAlso Not CBool(sr("AllowDBNull")))
                                Dim ident As Object() = IdentityOf(bt, Convert.ToString(sr("BaseCatalogName")))
                                If ident IsNot Nothing AndAlso CStr(ident(0)).Equals(c.BaseColumn, StringComparison.OrdinalIgnoreCase) Then
                                    c.IsIdentity = True
                                    c.Nullable = False
                                    decl = CStr(ident(1))
                                End If
                            End If
                        End If
                        decls.Add(decl)
                        If decl <> "" Then c.SetDeclaredType(decl)
                        res.Columns.Add(c)
                        ords.Add(i)
                    Next
                    While r.Read()
                        Dim row(ords.Count - 1) As Object
                        For k As Integer = 0 To ords.Count - 1
                            Try
                                row(k) = r.GetValue(ords(k))
                            Catch ex As FormatException
                                row(k) = r.GetString(ords(k))
                            End Try
                        Next
                        If Not _fmtOnly Then res.Rows.Add(row)
                    End While
                    For k As Integer = 0 To ords.Count - 1
                        If decls(k) = "" Then InferType(res.Columns(k), res.Rows, k)
                    Next
                End Using
            End Using
            res.RowCount = If(_noCount, -1, res.Rows.Count)
            _lastRowCount = res.Rows.Count
            res.BrowseInfo = _browse
            Return res
        End Function

        ''' <summary>Whether the query names the result column (an alias, or a plain column of a subquery or view).</summary>
        Private Shared Function HasAlias(sql As String, name As String) As Boolean
            If name = "" Then Return True
            If Char.IsDigit(name(0)) Then Return False
            If Not System.Text.RegularExpressions.Regex.IsMatch(name, "^[\w#$ ]+$") Then Return False
            Return System.Text.RegularExpressions.Regex.IsMatch(sql, "(^|[\s\.\[""])" & System.Text.RegularExpressions.Regex.Escape(name) & "($|[\s\]"",])", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        End Function

        Private Shared Sub InferType(c As ColumnInfo, rows As List(Of Object()), k As Integer)
            Dim kind As String = Nothing
            Dim maxLen As Integer = 1
            Dim big As Boolean = False
            Dim allDates As Boolean = True
            For Each row In rows
                Dim v As Object = row(k)
                If v Is Nothing OrElse v Is DBNull.Value Then Continue For
                Dim vk As String
                If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then
                    vk = "int"
                    Dim l As Long = Convert.ToInt64(v)
                    If l > Integer.MaxValue OrElse l < Integer.MinValue Then big = True
                ElseIf TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then
                    vk = "float"
                ElseIf TypeOf v Is Byte() Then
                    vk = "varbinary"
                ElseIf TypeOf v Is Boolean Then
                    vk = "bit"
                ElseIf TypeOf v Is Date Then
                    vk = "datetime"
                Else
                    vk = "nvarchar"
                    Dim sv As String = TdsWriter.ToText(v)
                    maxLen = Math.Max(maxLen, sv.Length)
                    ' text in the stand-in's own date format (GETDATE(), CONVERT(datetime, ...)) is a datetime
                    Dim dd As Date
                    If Not (sv.Length = 23 AndAlso Date.TryParseExact(sv, "yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture, DateTimeStyles.None, dd)) Then allDates = False
                End If
                If kind Is Nothing Then
                    kind = vk
                ElseIf kind <> vk Then
                    If (kind = "int" AndAlso vk = "float") OrElse (kind = "float" AndAlso vk = "int") Then kind = "float" Else kind = "nvarchar"
                End If
                If kind = "nvarchar" Then maxLen = Math.Max(maxLen, TdsWriter.ToText(v).Length)
            Next
            ' Columns without a declared type take their type from the values returned, not from
            ' the expression as in SQL Server. No non-null rows report int, mixed ints and floats
            ' report float, and text that all matches the millisecond date format reports
            ' datetime.
            If kind = "nvarchar" AndAlso allDates Then kind = "datetime"
            Select Case kind
                Case Nothing : c.TypeName = "int"
                Case "int" : c.TypeName = If(big, "bigint", "int")
                ' Text columns report length 4000, or -1 once any value is longer than 4000
                ' characters, rather than the length SQL Server would derive from the expression.
                Case "nvarchar" : c.TypeName = "nvarchar" : c.Length = If(maxLen > 4000, -1, 4000)
                Case "varbinary" : c.TypeName = "varbinary" : c.Length = -1
                Case Else : c.TypeName = kind
            End Select
        End Sub

        ''' <summary>Identity column of a table: {column, declared type}, or Nothing.</summary>
        Private Function IdentityOf(table As String, Optional schema As String = "main") As Object()
            If String.IsNullOrEmpty(schema) Then schema = "main"
            Try
                Dim rows As List(Of Object()) = QueryList("SELECT col, sqltype FROM [" & schema & "].__ss_identity WHERE tbl = @a0", table)
                If rows.Count = 0 Then Return Nothing
                Return rows(0)
            Catch ex As SqliteException
                Return Nothing
            End Try
        End Function

#End Region

    End Class

End Namespace
