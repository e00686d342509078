' Part of the SQL Server stand-in: the statements, as far as the parts send them (queries, DML with
' identity columns, SET options, DDL, logins and users, DBCC, bulk load).
Imports System.Globalization
Imports System.Text
Imports Mono.Data.Sqlite

Namespace SqlServerStandIn

    Partial Friend Class SqlSession

        ''' <summary>The unquoted object name at toks(i), skipping db/schema parts.</summary>
        Private Shared Function TableNameAt(toks As List(Of Tok), i As Integer, Optional ByRef nextIdx As Integer = 0) As String
            Dim name As String = toks(i).Name
            Dim j As Integer = i + 1
            While j + 1 < toks.Count AndAlso toks(j).IsOp(".")
                If toks(j + 1).IsOp(".") Then
                    j += 1
                Else
                    name = toks(j + 1).Name
                    j += 2
                End If
            End While
            nextIdx = j
            Return name
        End Function

#Region "Queries and DML"

        Private Function ExecQuery(toks As List(Of Tok)) As StatementResult
            ' SELECT @v = expr, ... assigns variables
            If toks.Count > 2 AndAlso toks(1).Kind = TokKind.Var AndAlso toks(2).IsOp("=") Then
                Dim names As New List(Of String)
                Dim q As New List(Of Tok) From {toks(0)}
                Dim depth As Integer = 0
                Dim i As Integer = 1
                While i < toks.Count
                    Dim t As Tok = toks(i)
                    If depth = 0 AndAlso (i = 1 OrElse toks(i - 1).IsOp(",")) AndAlso t.Kind = TokKind.Var AndAlso i + 1 < toks.Count AndAlso toks(i + 1).IsOp("=") Then
                        names.Add(t.Name)
                        i += 2
                        Continue While
                    End If
                    If t.IsOp("(") Then depth += 1
                    If t.IsOp(")") Then depth -= 1
                    q.Add(t)
                    i += 1
                End While
                Dim rows As List(Of Object()) = QueryList(Translate(q))
                If rows.Count > 0 Then
                    For k As Integer = 0 To names.Count - 1
                        _vars(names(k)) = rows(rows.Count - 1)(k)
                    Next
                End If
                _lastRowCount = rows.Count
                Return NoResult()
            End If
            Return RunQuery(Translate(toks))
        End Function

        Private Function ExecDml(toks As List(Of Tok), curCmd As Integer) As StatementResult
            Dim n As Integer = ExecSql(Translate(toks))
            Return CountResult(n, curCmd)
        End Function

        Private Function ExecInsert(toks As List(Of Tok)) As StatementResult
            If toks.Count > 1 AndAlso toks(1).IsWord("BULK") Then Return PrepareBulk(toks)
            Dim i As Integer = If(toks(1).IsWord("INTO"), 2, 1)
            Dim nextIdx As Integer
            Dim table As String = TableNameAt(toks, i, nextIdx)
            Dim ident As Object() = IdentityOf(table)
            If ident IsNot Nothing AndAlso nextIdx < toks.Count AndAlso toks(nextIdx).IsOp("(") Then
                Dim cols As List(Of List(Of Tok)) = SplitArgs(toks, nextIdx, CloseParen(toks, nextIdx))
                Dim hasIdent As Boolean = cols.Any(Function(c) c.Count > 0 AndAlso c(c.Count - 1).Name.Equals(CStr(ident(0)), StringComparison.OrdinalIgnoreCase))
                ' Unlike SQL Server, which raises error 545 when IDENTITY_INSERT is ON for this
                ' table and the column list leaves out the identity column, this stub raises
                ' nothing in that case and lets the identity value be generated as usual.
                If hasIdent AndAlso Not table.Equals(_identityInsert, StringComparison.OrdinalIgnoreCase) Then
                    Throw New SqlError(544, "Cannot insert explicit value for identity column in table '" & table & "' when IDENTITY_INSERT is set to OFF.")
                End If
            End If
            Dim n As Integer = ExecSql(Translate(toks))
            If ident IsNot Nothing AndAlso n > 0 Then
                LastIdentity = QueryScalar("SELECT [" & CStr(ident(0)) & "] FROM [" & table & "] WHERE rowid = last_insert_rowid()")
            End If
            Return CountResult(n, &HC3)
        End Function

        Private Function ExecSet(toks As List(Of Tok)) As StatementResult
            If toks(1).Kind = TokKind.Var Then
                Dim expr As List(Of Tok) = toks.Skip(3).ToList()
                Dim v As Object = QueryScalar("SELECT " & Translate(expr))
                ' Only plain '=' is accepted here, and anything else raises error 102. SQL Server
                ' also accepts compound assignments such as SET @x += 1 and applies the operator
                ' to the variable's current value.
                If toks(2).IsOp("=") Then
                    _vars(toks(1).Name) = v
                Else
                    Throw New SqlError(102, "Incorrect syntax near '" & toks(2).Text & "'.", 15)
                End If
                Return NoResult()
            End If
            Dim opt As String = toks(1).Name.ToUpperInvariant()
            Dim onOff As Boolean = toks(toks.Count - 1).IsWord("ON")
            Select Case opt
                Case "NOCOUNT" : _noCount = onOff
                Case "FMTONLY" : _fmtOnly = onOff
                Case "NO_BROWSETABLE" : _browse = onOff
                Case "IDENTITY_INSERT"
                    Dim table As String = TableNameAt(toks, 2)
                    If IdentityOf(table) Is Nothing Then Throw New SqlError(8106, "Table '" & table & "' does not have the identity property. Cannot perform SET operation.")
                    ' SQL Server allows IDENTITY_INSERT ON for only one table per session and
                    ' raises error 8107 when another table already has it ON. This stub simply
                    ' replaces the stored table. Any OFF clears the setting, even when it names a
                    ' different table.
                    _identityInsert = If(onOff, table, Nothing)
                Case Else
                    ' ANSI_NULLS, QUOTED_IDENTIFIER, DATEFORMAT, TRANSACTION ISOLATION LEVEL, ...: accepted as they are
            End Select
            Return NoResult()
        End Function

        Private Function ExecDeclare(toks As List(Of Tok)) As StatementResult
            Dim args As List(Of List(Of Tok)) = SplitArgs(toks, 0, toks.Count)
            For Each a In args
                If a.Count = 0 OrElse a(0).Kind <> TokKind.Var Then Continue For
                Dim eq As Integer = a.FindIndex(Function(x) x.IsOp("="))
                _vars(a(0).Name) = If(eq > 0, QueryScalar("SELECT " & Translate(a.Skip(eq + 1).ToList())), DBNull.Value)
            Next
            Return NoResult()
        End Function

        Private Function ExecDbcc(toks As List(Of Tok)) As StatementResult
            Select Case toks(1).Name.ToUpperInvariant()
                Case "CHECKIDENT"
                    Dim args As List(Of List(Of Tok)) = SplitArgs(toks, 2, CloseParen(toks, 2))
                    Dim table As String = LastNamePart(args(0)(0).Name)
                    If IdentityOf(table) Is Nothing Then Throw New SqlError(7997, "'" & table & "' does not contain an identity column.")
                    ' With RESEED and no value, SQL Server resets the current identity to the
                    ' column's maximum only when the current value is below that maximum. This
                    ' stub always writes the maximum, or 0 for an empty table, so it can also
                    ' lower a higher current value.
                    If args.Count > 1 AndAlso args(1)(0).IsWord("RESEED") Then
                        Dim seed As Long
                        If args.Count > 2 Then
                            seed = Convert.ToInt64(QueryScalar("SELECT " & Translate(args(2))))
                        Else
                            Dim ident As Object() = IdentityOf(table)
                            seed = Convert.ToInt64(QueryScalar("SELECT IFNULL(MAX([" & CStr(ident(0)) & "]), 0) FROM [" & table & "]"))
                        End If
                        ExecSql("DELETE FROM sqlite_sequence WHERE name = @a0", table)
                        ExecSql("INSERT INTO sqlite_sequence (name, seq) VALUES (@a0, @a1)", table, seed)
                    End If
                    Return NoResult()
                Case Else
                    ' SHRINKFILE, SHRINKDATABASE, FREEPROCCACHE, ...: nothing to do for a SQLite file
                    Return NoResult()
            End Select
        End Function

#End Region

#Region "DDL"

        Private Shared ReadOnly TypeWords As String() = {"int", "integer", "bigint", "smallint", "tinyint", "bit", "float", "real", "decimal", "numeric", "money", "smallmoney", "datetime", "smalldatetime", "date", "datetime2", "time", "datetimeoffset", "uniqueidentifier", "nvarchar", "nchar", "varchar", "char", "ntext", "text", "varbinary", "binary", "image", "xml", "timestamp", "rowversion", "sysname", "sql_variant"}

        Private Function ExecCreate(toks As List(Of Tok)) As StatementResult
            Dim k As Integer = 1
            While k < toks.Count AndAlso toks(k).IsWord("UNIQUE", "CLUSTERED", "NONCLUSTERED", "OR")
                k += 1
            End While
            Select Case toks(k).Name.ToUpperInvariant()
                Case "TABLE" : Return CreateTable(toks, k + 1)
                Case "INDEX"
                    Dim t As New List(Of Tok)(toks)
                    t.RemoveAll(Function(x) x.IsWord("CLUSTERED", "NONCLUSTERED"))
                    Dim w As Integer = t.FindIndex(Function(x) x.IsWord("WITH", "INCLUDE"))
                    If w > 0 Then t.RemoveRange(w, t.Count - w)
                    Dim onPrim As Integer = t.FindLastIndex(Function(x) x.IsWord("ON"))
                    If onPrim > 0 AndAlso onPrim + 1 < t.Count AndAlso onPrim = t.Count - 2 AndAlso Not t(onPrim + 1).IsOp("(") Then t.RemoveRange(onPrim, 2)
                    ExecSql(Translate(t))
                    Return NoResult()
                Case "VIEW"
                    ExecSql(Translate(toks))
                    Return NoResult()
                Case "DATABASE"
                    If Not IsServerRoleMember("dbcreator", Login.Name).Equals(1) AndAlso Not IsServerRoleMember("sysadmin", Login.Name).Equals(1) Then Throw New SqlError(262, "CREATE DATABASE permission denied in database 'master'.", 14)
                    _catalog.CreateDatabase(toks(k + 1).Name)
                    Return NoResult()
                Case "LOGIN" : Return CreateLogin(toks, k + 1)
                Case "USER" : Return CreateUser(toks, k + 1)
                ' SQL Server creates the schema or database role here. This stub accepts both
                ' statements and records nothing, so a later ALTER ROLE ... ADD MEMBER finds no
                ' such role unless the role already exists in the users table.
                Case "SCHEMA", "ROLE" : Return NoResult()
                Case Else
                    Throw New SqlError(102, "CREATE " & toks(k).Name & " is not supported by the stand-in.", 15)
            End Select
        End Function

        ''' <summary>CREATE TABLE: T-SQL column types stay as declared (text columns compare case-insensitively),
        ''' IDENTITY becomes AUTOINCREMENT (or a trigger), foreign keys go to the stand-in's key table.</summary>
        Private Function CreateTable(toks As List(Of Tok), i As Integer) As StatementResult
            Dim nextIdx As Integer
            Dim table As String = TableNameAt(toks, i, nextIdx)
            Dim open As Integer = nextIdx
            Dim close As Integer = CloseParen(toks, open)
            Dim defs As List(Of List(Of Tok)) = SplitArgs(toks, open, close)
            Dim colDefs As New List(Of String)
            Dim tableCons As New List(Of String)
            Dim identCol As String = Nothing, identType As String = Nothing
            Dim seed As Long = 1, incr As Long = 1
            Dim pkCols As New List(Of String)
            Dim fks As New List(Of Object())
            For Each d In defs
                If d.Count = 0 Then Continue For
                Dim consName As String = Nothing
                Dim p As Integer = 0
                If d(0).IsWord("CONSTRAINT") Then
                    consName = d(1).Name
                    p = 2
                End If
                If d(p).IsWord("PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then
                    ' table constraint
                    If d(p).IsWord("PRIMARY") Then
                        Dim o As Integer = d.FindIndex(p, Function(x) x.IsOp("("))
                        pkCols.AddRange(SplitArgs(d, o, CloseParen(d, o)).Select(Function(a) a(0).Name))
                    ElseIf d(p).IsWord("UNIQUE") Then
                        Dim o As Integer = d.FindIndex(p, Function(x) x.IsOp("("))
                        tableCons.Add("UNIQUE (" & String.Join(", ", SplitArgs(d, o, CloseParen(d, o)).Select(Function(a) "[" & a(0).Name & "]")) & ")")
                    ElseIf d(p).IsWord("FOREIGN") Then
                        fks.Add(ParseForeignKey(table, consName, d, p))
                    End If
                    Continue For
                End If
                ' column definition
                Dim colName As String = d(0).Name
                Dim sb As New StringBuilder("[" & colName & "]")
                Dim typeDecl As String = ""
                Dim j As Integer = 1
                If j < d.Count AndAlso d(j).IsName AndAlso Not d(j).IsWord("NOT", "NULL", "IDENTITY", "PRIMARY", "DEFAULT", "CONSTRAINT") Then
                    typeDecl = d(j).Name.ToLowerInvariant()
                    j += 1
                    If j < d.Count AndAlso d(j).IsOp("(") Then
                        Dim c As Integer = CloseParen(d, j)
                        typeDecl &= "(" & String.Join(",", d.GetRange(j + 1, c - j - 1).Select(Function(x) x.Name & If(x.Kind = TokKind.Num, x.Text, ""))) & ")"
                        j = c + 1
                    End If
                End If
                Dim isText As Boolean = typeDecl.Contains("char") OrElse typeDecl.Contains("text") OrElse typeDecl = "sysname" OrElse typeDecl = "xml"
                Dim rest As New List(Of String)
                Dim inlinePk As Boolean = False
                Dim hasCollate As Boolean = False
                While j < d.Count
                    Dim t As Tok = d(j)
                    If t.IsWord("IDENTITY") Then
                        identCol = colName
                        identType = typeDecl
                        If j + 1 < d.Count AndAlso d(j + 1).IsOp("(") Then
                            Dim c As Integer = CloseParen(d, j + 1)
                            Dim a As List(Of List(Of Tok)) = SplitArgs(d, j + 1, c)
                            seed = Long.Parse(ArgText(a(0)), CultureInfo.InvariantCulture)
                            If a.Count > 1 Then incr = Long.Parse(ArgText(a(1)), CultureInfo.InvariantCulture)
                            j = c + 1
                        Else
                            j += 1
                        End If
                    ElseIf t.IsWord("PRIMARY") Then
                        inlinePk = True
                        j += 2
                    ElseIf t.IsWord("CLUSTERED", "NONCLUSTERED", "ROWGUIDCOL", "SPARSE") Then
                        j += 1
                    ElseIf t.IsWord("CONSTRAINT") Then
                        consName = d(j + 1).Name
                        j += 2
                    ElseIf t.IsWord("COLLATE") Then
                        ' Whatever collation is named, the column gets NOCASE, so a case-sensitive
                        ' SQL Server collation such as a _CS_ one still compares
                        ' case-insensitively in this stub.
                        rest.Add("COLLATE NOCASE")
                        hasCollate = True
                        j += 2
                    ElseIf t.IsWord("REFERENCES") Then
                        Dim refTable As String = TableNameAt(d, j + 1, j)
                        Dim refCol As String = colName
                        If j < d.Count AndAlso d(j).IsOp("(") Then
                            refCol = d(j + 1).Name
                            j = CloseParen(d, j) + 1
                        End If
                        fks.Add(New Object() {If(consName, "FK_" & table & "_" & refTable), New List(Of String) From {colName}, refTable, New List(Of String) From {refCol}, 0, 0})
                        While j < d.Count AndAlso d(j).IsWord("ON")
                            j += 3
                            If j < d.Count AndAlso d(j - 1).IsWord("NO", "SET") Then j += 1
                        End While
                    ElseIf t.IsWord("DEFAULT") Then
                        If j + 1 < d.Count AndAlso d(j + 1).IsOp("(") Then
                            Dim c As Integer = CloseParen(d, j + 1)
                            rest.Add("DEFAULT " & Translate(d.GetRange(j + 1, c - j)))
                            j = c + 1
                        Else
                            rest.Add("DEFAULT " & Translate(New List(Of Tok) From {d(j + 1)}))
                            j += 2
                        End If
                    ElseIf t.IsWord("NOT") AndAlso j + 1 < d.Count AndAlso d(j + 1).IsWord("FOR") Then
                        j += 3 ' NOT FOR REPLICATION
                    ElseIf t.IsWord("CHECK") Then
                        ' Column CHECK constraints are skipped, and table-level CHECK constraints
                        ' are dropped as well. SQL Server enforces both on INSERT and UPDATE, but
                        ' this stub enforces neither.
                        j = CloseParen(d, j + 1) + 1
                    Else
                        rest.Add(Translate(New List(Of Tok) From {t}))
                        j += 1
                    End If
                End While
                If inlinePk Then pkCols.Add(colName)
                If isText AndAlso Not hasCollate Then rest.Add("COLLATE NOCASE")
                colDefs.Add(sb.ToString() & "|" & typeDecl & "|" & String.Join(" ", rest))
            Next
            Dim autoPk As Boolean = identCol IsNot Nothing AndAlso pkCols.Count = 1 AndAlso pkCols(0).Equals(identCol, StringComparison.OrdinalIgnoreCase)
            Dim cols As New List(Of String)
            For Each cd In colDefs
                Dim parts As String() = cd.Split("|"c)
                Dim name As String = parts(0).Trim("["c, "]"c)
                If autoPk AndAlso name.Equals(identCol, StringComparison.OrdinalIgnoreCase) Then
                    ' The AUTOINCREMENT column always steps by 1, so an IDENTITY(seed, incr)
                    ' primary key whose increment is not 1 gives consecutive values here. For
                    ' IDENTITY(10, 5), rows get 10, 11, 12 rather than SQL Server's 10, 15, 20.
                    cols.Add(parts(0) & " INTEGER PRIMARY KEY AUTOINCREMENT " & parts(2).Replace("NOT NULL", "").Replace("NULL", ""))
                Else
                    cols.Add(parts(0) & " " & parts(1) & " " & parts(2))
                End If
            Next
            If pkCols.Count > 0 AndAlso Not autoPk Then cols.Add("PRIMARY KEY (" & String.Join(", ", pkCols.Select(Function(c) "[" & c & "]")) & ")")
            cols.AddRange(tableCons)
            ExecSql("CREATE TABLE [" & table & "] (" & String.Join(", ", cols) & ")")
            If identCol IsNot Nothing Then
                ExecSql("INSERT INTO __ss_identity VALUES (@a0, @a1, @a2, @a3, @a4)", table, identCol, seed, incr, identType)
                If autoPk Then
                    If seed <> 1 Then ExecSql("INSERT INTO sqlite_sequence (name, seq) VALUES (@a0, @a1)", table, seed - 1)
                Else
                    ' This trigger takes the next value from the current MAX, so after the highest
                    ' rows are deleted, their values are handed out again. SQL Server does not
                    ' reuse identity values this way. On an empty table the first row gets (seed -
                    ' incr) + incr, which is the seed.
                    ExecSql("CREATE TRIGGER [__ss_identity_" & table & "] AFTER INSERT ON [" & table & "] WHEN NEW.[" & identCol & "] IS NULL BEGIN " &
                            "UPDATE [" & table & "] SET [" & identCol & "] = (SELECT IFNULL(MAX([" & identCol & "]), " & (seed - incr) & ") + " & incr & " FROM [" & table & "]) WHERE rowid = NEW.rowid; END")
                End If
            End If
            For Each fk In fks
                SaveForeignKey(table, fk)
            Next
            ' date columns hold one text form, so that they compare like SQL Server's datetime values
            Dim dateCols As List(Of String) = colDefs.Select(Function(cd) cd.Split("|"c)).Where(Function(x) x(1).StartsWith("date") OrElse x(1) = "smalldatetime").Select(Function(x) x(0)).ToList()
            If dateCols.Count > 0 Then
                Dim sets As String = String.Join(", ", dateCols.Select(Function(c) c & " = ss_convert('datetime', " & c & ")"))
                For Each ev In {"INSERT", "UPDATE"}
                    ExecSql("CREATE TRIGGER [__ss_dates_" & ev.ToLowerInvariant() & "_" & table & "] AFTER " & ev & " ON [" & table & "] BEGIN UPDATE [" & table & "] SET " & sets & " WHERE rowid = NEW.rowid; END")
                Next
            End If
            Return NoResult()
        End Function

        ''' <summary>FOREIGN KEY (cols) REFERENCES t (cols) [ON DELETE/UPDATE ...] -> {name, cols, reftable, refcols, del, upd}.</summary>
        Private Shared Function ParseForeignKey(table As String, consName As String, d As List(Of Tok), p As Integer) As Object()
            Dim o As Integer = d.FindIndex(p, Function(x) x.IsOp("("))
            Dim c As Integer = CloseParen(d, o)
            Dim cols As List(Of String) = SplitArgs(d, o, c).Select(Function(a) a(0).Name).ToList()
            Dim r As Integer = d.FindIndex(c, Function(x) x.IsWord("REFERENCES"))
            Dim j As Integer
            Dim refTable As String = TableNameAt(d, r + 1, j)
            Dim refCols As List(Of String) = cols
            If j < d.Count AndAlso d(j).IsOp("(") Then
                Dim c2 As Integer = CloseParen(d, j)
                refCols = SplitArgs(d, j, c2).Select(Function(a) a(0).Name).ToList()
                j = c2 + 1
            End If
            Dim onDel As Integer = 0, onUpd As Integer = 0
            While j + 2 < d.Count AndAlso d(j).IsWord("ON")
                Dim action As Integer = If(d(j + 2).IsWord("CASCADE"), 1, If(d(j + 2).IsWord("SET"), If(d(j + 3).IsWord("NULL"), 2, 3), 0))
                If d(j + 1).IsWord("DELETE") Then onDel = action Else onUpd = action
                j += If(d(j + 2).IsWord("SET", "NO"), 4, 3)
            End While
            Return New Object() {If(consName, "FK_" & table & "_" & refTable), cols, refTable, refCols, onDel, onUpd}
        End Function

        Private Sub SaveForeignKey(table As String, fk As Object(), Optional notTrusted As Integer = 0, Optional disabled As Integer = 0)
            Dim cols As List(Of String) = DirectCast(fk(1), List(Of String))
            Dim refCols As List(Of String) = DirectCast(fk(3), List(Of String))
            For k As Integer = 0 To cols.Count - 1
                ExecSql("INSERT INTO __ss_fkeys VALUES (@a0, @a1, @a2, @a3, @a4, @a5, @a6, @a7, @a8, @a9)", fk(0), k + 1, table, cols(k), fk(2), refCols(Math.Min(k, refCols.Count - 1)), fk(4), fk(5), disabled, notTrusted)
            Next
        End Sub

        Private Function ExecDrop(toks As List(Of Tok)) As StatementResult
            Dim kind As String = toks(1).Name.ToUpperInvariant()
            Dim k As Integer = 2
            Dim ifExists As Boolean = False
            If k + 1 < toks.Count AndAlso toks(k).IsWord("IF") AndAlso toks(k + 1).IsWord("EXISTS") Then
                ifExists = True
                k += 2
            End If
            Select Case kind
                Case "TABLE", "VIEW"
                    Dim args As List(Of List(Of Tok)) = SplitArgs(toks, k - 1, toks.Count)
                    For Each a In args
                        Dim name As String = TableNameAt(a, 0)
                        Dim exists As Boolean = Convert.ToInt64(QueryScalar("SELECT COUNT(*) FROM sqlite_master WHERE name = @a0 COLLATE NOCASE AND type = @a1", name, kind.ToLowerInvariant())) > 0
                        If Not exists Then
                            If ifExists Then Continue For
                            Throw New SqlError(3701, "Cannot drop the " & kind.ToLowerInvariant() & " '" & name & "', because it does not exist or you do not have permission.", 11)
                        End If
                        ExecSql("DROP " & kind & " [" & name & "]")
                        If kind = "TABLE" Then
                            ExecSql("DELETE FROM __ss_identity WHERE tbl = @a0", name)
                            ExecSql("DELETE FROM __ss_fkeys WHERE tbl = @a0", name)
                        End If
                    Next
                Case "INDEX"
                    Dim name As String = toks(k).Name
                    If k + 1 < toks.Count AndAlso toks(k + 1).IsOp(".") Then name = toks(k + 2).Name
                    ExecSql("DROP INDEX " & If(ifExists, "IF EXISTS ", "") & "[" & name & "]")
                Case "DATABASE"
                    Dim name As String = toks(k).Name
                    If ifExists AndAlso Not _catalog.DatabaseExists(name) Then Return NoResult()
                    If name.Equals(CurrentDatabase, StringComparison.OrdinalIgnoreCase) Then Throw New SqlError(3702, "Cannot drop database """ & name & """ because it is currently in use.")
                    _catalog.DropDatabase(name)
                Case "LOGIN"
                    Using m As SqliteConnection = _catalog.OpenMaster()
                        If ServerCatalog.Exec(m, "DELETE FROM __ss_logins WHERE name = @a0 AND type <> 'R'", toks(k).Name) = 0 AndAlso Not ifExists Then
                            Throw New SqlError(15151, "Cannot drop the login '" & toks(k).Name & "', because it does not exist or you do not have permission.")
                        End If
                    End Using
                Case "USER"
                    If ExecSql("DELETE FROM __ss_users WHERE name = @a0 AND type <> 'R'", toks(k).Name) = 0 AndAlso Not ifExists Then
                        Throw New SqlError(15151, "Cannot drop the user '" & toks(k).Name & "', because it does not exist or you do not have permission.")
                    End If
                Case Else
                    Throw New SqlError(102, "DROP " & kind & " is not supported by the stand-in.", 15)
            End Select
            Return NoResult()
        End Function

        Private Function ExecAlter(toks As List(Of Tok)) As StatementResult
            Select Case toks(1).Name.ToUpperInvariant()
                Case "TABLE" : Return AlterTable(toks)
                Case "DATABASE"
                    Dim name As String = If(toks(2).IsWord("CURRENT"), CurrentDatabase, toks(2).Name)
                    If Not _catalog.DatabaseExists(name) Then Throw New SqlError(5011, "User does not have permission to alter database '" & name & "', the database does not exist, or the database is not in a state that allows access checks.", 14)
                    Dim r As Integer = toks.FindIndex(Function(x) x.IsWord("RECOVERY"))
                    If r > 0 Then
                        Dim model As Integer = If(toks(r + 1).IsWord("FULL"), 1, If(toks(r + 1).IsWord("BULK_LOGGED"), 2, 3))
                        Using m As SqliteConnection = _catalog.OpenMaster()
                            ServerCatalog.Exec(m, "UPDATE __ss_databases SET recovery_model = @a0 WHERE name = @a1", model, name)
                        End Using
                    End If
                    Return NoResult()
                Case "SERVER", "ROLE"
                    ' ALTER SERVER ROLE r ADD|DROP MEMBER m / ALTER ROLE r ADD|DROP MEMBER m
                    Dim server As Boolean = toks(1).IsWord("SERVER")
                    Dim p As Integer = If(server, 3, 2)
                    Dim role As String = toks(p).Name
                    Dim add As Boolean = toks(p + 1).IsWord("ADD")
                    Dim member As String = toks(p + 3).Name
                    If server Then SetServerRole(member, role, add) Else SetDbRole(role, member, add)
                    Return NoResult()
                Case "LOGIN"
                    Dim name As String = toks(2).Name
                    Using m As SqliteConnection = _catalog.OpenMaster()
                        If toks.Any(Function(x) x.IsWord("DISABLE")) Then ServerCatalog.Exec(m, "UPDATE __ss_logins SET is_disabled = 1 WHERE name = @a0", name)
                        If toks.Any(Function(x) x.IsWord("ENABLE")) Then ServerCatalog.Exec(m, "UPDATE __ss_logins SET is_disabled = 0 WHERE name = @a0", name)
                        Dim pw As Integer = toks.FindIndex(Function(x) x.IsWord("PASSWORD"))
                        If pw > 0 AndAlso toks(pw + 2).Kind = TokKind.Str Then ServerCatalog.Exec(m, "UPDATE __ss_logins SET pwd_hash = @a0 WHERE name = @a1", ServerCatalog.HashPassword(toks(pw + 2).Name), name)
                    End Using
                    Return NoResult()
                Case Else
                    ' ALTER INDEX ... REBUILD/REORGANIZE, ALTER AUTHORIZATION, ALTER USER: nothing to do here
                    Return NoResult()
            End Select
        End Function

        Private Function AlterTable(toks As List(Of Tok)) As StatementResult
            Dim j As Integer
            Dim table As String = TableNameAt(toks, 2, j)
            If Convert.ToInt64(QueryScalar("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = @a0 COLLATE NOCASE", table)) = 0 Then
                Throw New SqlError(4902, "Cannot find the object """ & table & """ because it does not exist or you do not have permissions.")
            End If
            Dim withCheck As Integer = -1
            If toks(j).IsWord("WITH") Then
                withCheck = If(toks(j + 1).IsWord("CHECK"), 1, 0)
                j += 2
            End If
            If toks(j).IsWord("CHECK", "NOCHECK") Then
                ' [WITH CHECK|NOCHECK] CHECK|NOCHECK CONSTRAINT name|ALL
                Dim enable As Boolean = toks(j).IsWord("CHECK")
                Dim name As String = toks(j + 2).Name
                Dim crit As String = If(toks(j + 2).IsWord("ALL"), "", " AND fk_name = @a1")
                ExecSql("UPDATE __ss_fkeys SET is_disabled = " & If(enable, 0, 1) & If(withCheck = 1 AndAlso enable, ", is_not_trusted = 0", If(enable, "", ", is_not_trusted = 1")) & " WHERE tbl = @a0" & crit, table, name)
                Return NoResult()
            End If
            If toks(j).IsWord("ADD") Then
                Dim p As Integer = j + 1
                Dim consName As String = Nothing
                If toks(p).IsWord("CONSTRAINT") Then
                    consName = toks(p + 1).Name
                    p += 2
                End If
                If toks(p).IsWord("FOREIGN") Then
                    SaveForeignKey(table, ParseForeignKey(table, consName, toks, p), If(withCheck = 0, 1, 0))
                    Return NoResult()
                End If
                ' SQL Server adds and enforces these constraints. This stub accepts ADD PRIMARY
                ' KEY, UNIQUE, CHECK and DEFAULT and changes nothing, so the constraints have no
                ' effect here.
                If toks(p).IsWord("PRIMARY", "UNIQUE", "CHECK", "DEFAULT") Then Return NoResult()
                ' ADD column [, column]
                Dim cols As List(Of List(Of Tok)) = SplitArgs(toks, p - 1, toks.Count)
                For Each c In cols
                    Dim def As New List(Of Tok)(c)
                    def.RemoveAll(Function(x) x.IsWord("CLUSTERED", "NONCLUSTERED"))
                    If def.Count > 1 AndAlso def(1).IsName AndAlso (def(1).Name.Contains("char") OrElse def(1).Name.Contains("text")) AndAlso Not def.Any(Function(x) x.IsWord("COLLATE")) Then def.Add(New Tok(TokKind.Word, "COLLATE NOCASE", "COLLATE NOCASE"))
                    If def.Count > 1 AndAlso def(1).Kind = TokKind.QIdent Then def(1) = New Tok(TokKind.Word, def(1).Name, def(1).Name)
                    ExecSql("ALTER TABLE [" & table & "] ADD COLUMN " & Translate(def))
                Next
                Return NoResult()
            End If
            If toks(j).IsWord("DROP") Then
                If toks(j + 1).IsWord("CONSTRAINT") Then
                    Dim name As String = toks(j + 2 + If(toks(j + 2).IsWord("IF"), 2, 0)).Name
                    ExecSql("DELETE FROM __ss_fkeys WHERE tbl = @a0 AND fk_name = @a1", table, name)
                    Return NoResult()
                End If
                Dim p As Integer = j + If(toks(j + 1).IsWord("COLUMN"), 2, 1)
                ' Only the first named column is dropped. SQL Server accepts a comma-separated
                ' list of columns in one DROP COLUMN.
                ExecSql("ALTER TABLE [" & table & "] DROP COLUMN [" & toks(p).Name & "]")
                Return NoResult()
            End If
            ' ALTER COLUMN: SQLite keeps any value in any column; nothing to change
            Return NoResult()
        End Function

#End Region

#Region "Logins, users, roles"

        Private Sub RequireSysadmin()
            If Not IsServerRoleMember("sysadmin", Login.Name).Equals(1) AndAlso Not IsServerRoleMember("securityadmin", Login.Name).Equals(1) Then
                Throw New SqlError(15247, "User does not have permission to perform this action.")
            End If
        End Sub

        Private Function CreateLogin(toks As List(Of Tok), i As Integer) As StatementResult
            RequireSysadmin()
            Dim name As String = toks(i).Name
            Dim isWindows As Boolean = i + 2 < toks.Count AndAlso toks(i + 1).IsWord("FROM") AndAlso toks(i + 2).IsWord("WINDOWS")
            Dim hash As String = Nothing
            Dim defDb As String = "master"
            Dim pw As Integer = toks.FindIndex(Function(x) x.IsWord("PASSWORD"))
            If pw > 0 Then
                Dim v As Tok = toks(pw + 2)
                If v.Kind = TokKind.Str Then
                    hash = ServerCatalog.HashPassword(v.Name)
                ElseIf v.Kind = TokKind.Num AndAlso v.Text.StartsWith("X'") Then
                    ' a SQL Server password hash (HASHED): kept, but no password matches it here
                    hash = "mssql:" & v.Name
                Else
                    Throw New SqlError(102, "Incorrect syntax near '" & v.Text & "'.", 15)
                End If
            ElseIf Not isWindows Then
                Throw New SqlError(102, "Incorrect syntax near '" & name & "'.", 15)
            End If
            Dim dd As Integer = toks.FindIndex(Function(x) x.IsWord("DEFAULT_DATABASE"))
            If dd > 0 Then defDb = toks(dd + 2).Name
            Using m As SqliteConnection = _catalog.OpenMaster()
                If ServerCatalog.Scalar(m, "SELECT principal_id FROM __ss_logins WHERE name = @a0", name) IsNot Nothing Then
                    Throw New SqlError(15025, "The server principal '" & name & "' already exists.")
                End If
                ServerCatalog.Exec(m, "INSERT INTO __ss_logins (principal_id, name, pwd_hash, type, default_database, create_date, is_disabled) VALUES ((SELECT MAX(principal_id) + 1 FROM __ss_logins WHERE principal_id < 65536) + 256, @a0, @a1, @a2, @a3, @a4, 0)",
                                   name, hash, If(isWindows, "U", "S"), defDb, ServerCatalog.Now())
            End Using
            Return NoResult()
        End Function

        Private Function CreateUser(toks As List(Of Tok), i As Integer) As StatementResult
            Dim name As String = toks(i).Name
            Dim login As String = name
            Dim f As Integer = toks.FindIndex(Function(x) x.IsWord("LOGIN"))
            If f > 0 Then login = toks(f + 1).Name
            Using m As SqliteConnection = _catalog.OpenMaster()
                If ServerCatalog.Scalar(m, "SELECT principal_id FROM __ss_logins WHERE name = @a0 AND type <> 'R'", login) Is Nothing Then
                    Throw New SqlError(15007, "'" & login & "' is not a valid login or you do not have permission.")
                End If
            End Using
            If Not QueryScalar("SELECT principal_id FROM __ss_users WHERE name = @a0", name).Equals(DBNull.Value) Then
                Throw New SqlError(15023, "User, group, or role '" & name & "' already exists in the current database.")
            End If
            ' SQL Server requires ALTER ANY USER permission for CREATE USER. This stub checks no
            ' permission here and only verifies that the login exists and the user name is free.
            ExecSql("INSERT INTO __ss_users (principal_id, name, login, type, create_date) VALUES ((SELECT MAX(principal_id) + 1 FROM __ss_users WHERE principal_id < 16384), @a0, @a1, 'S', @a2)", name, login, ServerCatalog.Now())
            Return NoResult()
        End Function

        Private Sub SetServerRole(login As String, role As String, add As Boolean)
            ' RequireSysadmin also admits securityadmin members. SQL Server does not let a
            ' securityadmin who is not sysadmin add members to the sysadmin role, but this stub
            ' does.
            RequireSysadmin()
            Using m As SqliteConnection = _catalog.OpenMaster()
                Dim roleId As Object = ServerCatalog.Scalar(m, "SELECT principal_id FROM __ss_logins WHERE name = @a0 AND type = 'R'", role)
                If roleId Is Nothing Then Throw New SqlError(15014, "The role '" & role & "' does not exist in the current database.")
                Dim memberId As Object = ServerCatalog.Scalar(m, "SELECT principal_id FROM __ss_logins WHERE name = @a0 AND type <> 'R'", login)
                If memberId Is Nothing Then Throw New SqlError(15007, "'" & login & "' is not a valid login or you do not have permission.")
                ServerCatalog.Exec(m, "DELETE FROM __ss_role_members WHERE role_id = @a0 AND member_id = @a1", roleId, memberId)
                If add Then ServerCatalog.Exec(m, "INSERT INTO __ss_role_members VALUES (@a0, @a1)", roleId, memberId)
            End Using
        End Sub

        Private Sub SetDbRole(role As String, user As String, add As Boolean)
            Dim roleId As Object = QueryScalar("SELECT principal_id FROM __ss_users WHERE name = @a0 AND type = 'R'", role)
            If roleId Is DBNull.Value Then Throw New SqlError(15014, "The role '" & role & "' does not exist in the current database.")
            Dim memberId As Object = QueryScalar("SELECT principal_id FROM __ss_users WHERE name = @a0 AND type <> 'R'", user)
            If memberId Is DBNull.Value Then Throw New SqlError(15151, "Cannot add the principal '" & user & "', because it does not exist or you do not have permission.")
            ExecSql("DELETE FROM __ss_user_roles WHERE role_id = @a0 AND member_id = @a1", roleId, memberId)
            If add Then ExecSql("INSERT INTO __ss_user_roles VALUES (@a0, @a1)", roleId, memberId)
        End Sub

        ''' <summary>1 if the login is in the server role, 0 if not, NULL for an unknown role or login.</summary>
        Private Function IsServerRoleMember(role As String, login As String) As Object
            Using m As SqliteConnection = _catalog.OpenMaster()
                If ServerCatalog.Scalar(m, "SELECT principal_id FROM __ss_logins WHERE name = @a0 AND type = 'R'", role) Is Nothing Then Return DBNull.Value
                If ServerCatalog.Scalar(m, "SELECT principal_id FROM __ss_logins WHERE name = @a0", login) Is Nothing Then Return DBNull.Value
                Dim n As Object = ServerCatalog.Scalar(m, "SELECT COUNT(*) FROM __ss_role_members rm JOIN __ss_logins r ON r.principal_id = rm.role_id JOIN __ss_logins l ON l.principal_id = rm.member_id WHERE r.name = @a0 AND l.name = @a1", role, login)
                Return If(Convert.ToInt64(n) > 0, 1, 0)
            End Using
        End Function

#End Region

#Region "Bulk load"

        Private Function PrepareBulk(toks As List(Of Tok)) As StatementResult
            Dim j As Integer
            Dim table As String = TableNameAt(toks, 2, j)
            If IdentityOf(table) Is Nothing AndAlso Convert.ToInt64(QueryScalar("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = @a0 COLLATE NOCASE", table)) = 0 Then
                Throw New SqlError(4701, "Cannot find the object """ & table & """ because it does not exist or you do not have permissions.")
            End If
            Dim w As Integer = toks.FindIndex(j, Function(x) x.IsWord("WITH"))
            Dim opts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            If w > 0 Then
                For Each a In SplitArgs(toks, w + 1, CloseParen(toks, w + 1))
                    ' Only KEEP_NULLS is read from the options. CHECK_CONSTRAINTS, FIRE_TRIGGERS,
                    ' TABLOCK and the rest are ignored. SQL Server skips triggers on a bulk load
                    ' unless FIRE_TRIGGERS is given, whereas inserts here always fire the stub's
                    ' identity and date triggers.
                    If a.Count > 0 Then opts.Add(a(0).Name)
                Next
            End If
            ' SqlClient sends the identity column only when it keeps identity values (KeepIdentity)
            _bulk = New BulkTarget With {.Table = table, .KeepIdentity = True, .KeepNulls = opts.Contains("KEEP_NULLS")}
            Return NoResult()
        End Function

        ''' <summary>The rows of a bulk-load stream go into the table named by the INSERT BULK before it.</summary>
        Public Function ExecuteBulkLoad(names As List(Of String), rows As List(Of Object())) As StatementResult
            If _bulk Is Nothing Then Throw New SqlError(4804, "While reading current row from host, a premature end-of-message was encountered (no INSERT BULK before the bulk-load stream).")
            Dim target As BulkTarget = _bulk
            _bulk = Nothing
            Dim ident As Object() = IdentityOf(target.Table)
            Dim useCols As New List(Of Integer)
            For k As Integer = 0 To names.Count - 1
                If ident IsNot Nothing AndAlso Not target.KeepIdentity AndAlso names(k).Equals(CStr(ident(0)), StringComparison.OrdinalIgnoreCase) Then Continue For
                useCols.Add(k)
            Next
            Dim ownTx As Boolean = (_tx Is Nothing)
            Dim tx As SqliteTransaction = If(ownTx, _db.BeginTransaction(), _tx)
            Dim count As Long = 0
            Try
                Dim cache As New Dictionary(Of String, SqliteCommand)
                For Each row In rows
                    Dim cols As List(Of Integer) = If(target.KeepNulls, useCols, useCols.Where(Function(k) row(k) IsNot DBNull.Value).ToList())
                    Dim key As String = String.Join(",", cols)
                    Dim cmd As SqliteCommand = Nothing
                    If Not cache.TryGetValue(key, cmd) Then
                        cmd = _db.CreateCommand()
                        cmd.Transaction = tx
                        cmd.CommandText = If(cols.Count = 0, "INSERT INTO [" & target.Table & "] DEFAULT VALUES",
                            "INSERT INTO [" & target.Table & "] (" & String.Join(", ", cols.Select(Function(k) "[" & names(k) & "]")) & ") VALUES (" & String.Join(", ", cols.Select(Function(k) "@b" & k)) & ")")
                        For Each k In cols
                            cmd.Parameters.Add(New SqliteParameter("@b" & k))
                        Next
                        cache(key) = cmd
                    End If
                    For Each k In cols
                        cmd.Parameters("@b" & k).Value = ToSqliteValue(row(k))
                    Next
                    count += cmd.ExecuteNonQuery()
                Next
                For Each c In cache.Values
                    c.Dispose()
                Next
                If ownTx Then tx.Commit()
            Catch ex As SqliteException
                If ownTx Then tx.Rollback()
                Throw MapSqliteError(ex)
            End Try
            Return CountResult(count, &HC3)
        End Function

#End Region

    End Class

End Namespace
