' Part of the SQL Server stand-in: T-SQL tokens and their translation to SQLite, only as far as
' the parts' SQL needs it (names, TOP, the T-SQL functions and variables, string "+").
Imports System.Globalization
Imports System.Text

Namespace SqlServerStandIn

    Friend Enum TokKind
        Word
        QIdent
        Str
        Num
        Var
        SysVar
        Op
    End Enum

    Friend Class Tok
        Public Kind As TokKind
        Public Text As String
        ''' <summary>Identifier without quotes, or the content of a string literal.</summary>
        Public Name As String

        Public Sub New(kind As TokKind, text As String, name As String)
            Me.Kind = kind
            Me.Text = text
            Me.Name = name
        End Sub

        Public Function IsWord(ParamArray words As String()) As Boolean
            If Kind <> TokKind.Word Then Return False
            For Each w In words
                If Name.Equals(w, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        Public Function IsOp(op As String) As Boolean
            Return Kind = TokKind.Op AndAlso Text = op
        End Function

        Public ReadOnly Property IsName As Boolean
            Get
                Return Kind = TokKind.Word OrElse Kind = TokKind.QIdent
            End Get
        End Property

        Public Shared Function Ident(name As String) As Tok
            Return New Tok(TokKind.QIdent, "[" & name & "]", name)
        End Function

        Public Shared Function Literal(v As Object) As Tok
            If v Is Nothing OrElse v Is DBNull.Value Then Return New Tok(TokKind.Word, "NULL", "NULL")
            If TypeOf v Is String Then Return StrLit(DirectCast(v, String))
            If TypeOf v Is Boolean Then Return New Tok(TokKind.Num, If(DirectCast(v, Boolean), "1", "0"), "")
            If TypeOf v Is Date Then Return StrLit(SqlFunctions.DateText(DirectCast(v, Date)))
            Return New Tok(TokKind.Num, Convert.ToString(v, CultureInfo.InvariantCulture), "")
        End Function

        Public Shared Function StrLit(s As String) As Tok
            Return New Tok(TokKind.Str, "'" & s.Replace("'", "''") & "'", s)
        End Function

        Public Shared Function Raw(text As String) As Tok
            Return New Tok(TokKind.Op, text, text)
        End Function

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Friend Module SqlTranslator

        Public Function Lex(sql As String) As List(Of Tok)
            Dim toks As New List(Of Tok)
            Dim i As Integer = 0
            Dim n As Integer = sql.Length
            While i < n
                Dim c As Char = sql(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                    While i < n AndAlso sql(i) <> vbLf
                        i += 1
                    End While
                ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                    Dim e As Integer = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                    i = If(e < 0, n, e + 2)
                ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                    If c <> "'"c Then i += 1
                    Dim sb As New StringBuilder()
                    i += 1
                    While i < n
                        If sql(i) = "'"c Then
                            If i + 1 < n AndAlso sql(i + 1) = "'"c Then
                                sb.Append("'"c)
                                i += 2
                            Else
                                i += 1
                                Exit While
                            End If
                        Else
                            sb.Append(sql(i))
                            i += 1
                        End If
                    End While
                    toks.Add(Tok.StrLit(sb.ToString()))
                ElseIf c = "["c OrElse c = """"c Then
                    Dim close As Char = If(c = "["c, "]"c, """"c)
                    Dim sb As New StringBuilder()
                    i += 1
                    While i < n
                        If sql(i) = close Then
                            If i + 1 < n AndAlso sql(i + 1) = close Then
                                sb.Append(close)
                                i += 2
                            Else
                                i += 1
                                Exit While
                            End If
                        Else
                            sb.Append(sql(i))
                            i += 1
                        End If
                    End While
                    toks.Add(Tok.Ident(sb.ToString()))
                ElseIf c = "0"c AndAlso i + 1 < n AndAlso (sql(i + 1) = "x"c OrElse sql(i + 1) = "X"c) Then
                    Dim s As Integer = i + 2
                    i = s
                    While i < n AndAlso Uri.IsHexDigit(sql(i))
                        i += 1
                    End While
                    Dim hex As String = sql.Substring(s, i - s)
                    If hex.Length Mod 2 = 1 Then hex = "0" & hex
                    toks.Add(New Tok(TokKind.Num, "X'" & hex & "'", hex))
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                    Dim s As Integer = i
                    While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c)
                        i += 1
                    End While
                    If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) Then
                        i += 2
                        While i < n AndAlso Char.IsDigit(sql(i))
                            i += 1
                        End While
                    End If
                    toks.Add(New Tok(TokKind.Num, sql.Substring(s, i - s), ""))
                ElseIf c = "@"c Then
                    Dim s As Integer = i
                    i += 1
                    Dim sys As Boolean = i < n AndAlso sql(i) = "@"c
                    If sys Then i += 1
                    While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "#"c OrElse sql(i) = "$"c)
                        i += 1
                    End While
                    Dim t As String = sql.Substring(s, i - s)
                    toks.Add(New Tok(If(sys, TokKind.SysVar, TokKind.Var), t, t))
                ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                    Dim s As Integer = i
                    While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "#"c OrElse sql(i) = "$"c)
                        i += 1
                    End While
                    Dim w As String = sql.Substring(s, i - s)
                    If w.StartsWith("#") Then
                        toks.Add(Tok.Ident(w))
                    Else
                        toks.Add(New Tok(TokKind.Word, w, w))
                    End If
                Else
                    Dim two As String = If(i + 1 < n, sql.Substring(i, 2), "")
                    If two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" OrElse two = "||" OrElse two = "!<" OrElse two = "!>" Then
                        toks.Add(Tok.Raw(two))
                        i += 2
                    Else
                        toks.Add(Tok.Raw(c.ToString()))
                        i += 1
                    End If
                End If
            End While
            Return toks
        End Function

        Public Function Join(toks As IEnumerable(Of Tok)) As String
            Return String.Join(" ", toks.Select(Function(t) t.Text))
        End Function

        ''' <summary>"[dbo].[T]" -> "T".</summary>
        Public Function LastNamePart(name As String) As String
            Dim toks As List(Of Tok) = Lex(name)
            For i As Integer = toks.Count - 1 To 0 Step -1
                If toks(i).IsName Then Return toks(i).Name
            Next
            Return name
        End Function

        ''' <summary>Index of the ")" that closes the "(" at openIdx.</summary>
        Public Function CloseParen(toks As List(Of Tok), openIdx As Integer) As Integer
            Dim depth As Integer = 0
            For i As Integer = openIdx To toks.Count - 1
                If toks(i).IsOp("(") Then depth += 1
                If toks(i).IsOp(")") Then
                    depth -= 1
                    If depth = 0 Then Return i
                End If
            Next
            Return toks.Count - 1
        End Function

        ''' <summary>The arguments between "(" at openIdx and its ")", split at top-level commas.</summary>
        Public Function SplitArgs(toks As List(Of Tok), openIdx As Integer, closeIdx As Integer) As List(Of List(Of Tok))
            Dim args As New List(Of List(Of Tok))
            Dim cur As New List(Of Tok)
            Dim depth As Integer = 0
            For i As Integer = openIdx + 1 To closeIdx - 1
                Dim t As Tok = toks(i)
                If t.IsOp("(") Then depth += 1
                If t.IsOp(")") Then depth -= 1
                If depth = 0 AndAlso t.IsOp(",") Then
                    args.Add(cur)
                    cur = New List(Of Tok)
                Else
                    cur.Add(t)
                End If
            Next
            If cur.Count > 0 OrElse args.Count > 0 Then args.Add(cur)
            Return args
        End Function

        Public Function ArgText(arg As List(Of Tok)) As String
            Return String.Join("", arg.Select(Function(t) If(t.IsName, t.Name, t.Text)))
        End Function

    End Module

    Partial Friend Class SqlSession

        Private Shared ReadOnly IsoDateT As New Text.RegularExpressions.Regex("^\d{4}-\d{2}-\d{2}T\d{2}:\d{2}(:\d{2}(\.\d{1,7})?)?$")
        Private Shared ReadOnly HintWords As String() = {"NOLOCK", "READUNCOMMITTED", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "TABLOCK", "TABLOCKX", "PAGLOCK", "READPAST", "XLOCK", "NOWAIT", "SERIALIZABLE", "READCOMMITTED", "REPEATABLEREAD"}

        ''' <summary>Translates one statement's tokens to SQLite text.</summary>
        Public Function Translate(toks As List(Of Tok)) As String
            Dim t As List(Of Tok) = ResolveNames(RemoveHints(toks))
            ' date literals in ISO form with "T" compare like the stored text "yyyy-MM-dd HH:mm:ss.fff"
            For k As Integer = 0 To t.Count - 1
                If t(k).Kind = TokKind.Str AndAlso IsoDateT.IsMatch(t(k).Name) Then
                    t(k) = Tok.StrLit(SqlFunctions.DateText(Date.Parse(t(k).Name, CultureInfo.InvariantCulture, DateTimeStyles.None)))
                End If
            Next
            t = RewriteFunctions(t)
            t = RewriteTop(t)
            t = RewriteConcat(t)
            Return Join(t)
        End Function

        ''' <summary>Multi-part names: drops the dbo schema, maps sys.* and INFORMATION_SCHEMA.* to the
        ''' stand-in's views, and attaches another database for a three-part name.</summary>
        Private Function ResolveNames(toks As List(Of Tok)) As List(Of Tok)
            Dim res As New List(Of Tok)
            Dim i As Integer = 0
            While i < toks.Count
                Dim t As Tok = toks(i)
                If Not t.IsName OrElse (i > 0 AndAlso toks(i - 1).IsOp(".")) Then
                    res.Add(t)
                    i += 1
                    Continue While
                End If
                ' collect name parts: a.b.c, a..c
                Dim parts As New List(Of String) From {t.Name}
                Dim partToks As New List(Of Tok) From {t}
                Dim j As Integer = i + 1
                While j < toks.Count AndAlso toks(j).IsOp(".")
                    If j + 1 < toks.Count AndAlso toks(j + 1).IsName Then
                        parts.Add(toks(j + 1).Name)
                        partToks.Add(toks(j + 1))
                        j += 2
                    ElseIf j + 1 < toks.Count AndAlso toks(j + 1).IsOp(".") Then
                        parts.Add("")
                        partToks.Add(Nothing)
                        j += 1
                    ElseIf j + 1 < toks.Count AndAlso toks(j + 1).IsOp("*") Then
                        Exit While
                    Else
                        Exit While
                    End If
                End While
                If parts.Count = 1 Then
                    res.Add(t)
                    i += 1
                    Continue While
                End If
                Dim out As List(Of Tok) = ResolveName(parts, partToks)
                res.AddRange(out)
                i = j
            End While
            Return res
        End Function

        Private Shared Function IsSchemaName(s As String) As Boolean
            Return s = "" OrElse s.Equals("dbo", StringComparison.OrdinalIgnoreCase) OrElse s.Equals("sys", StringComparison.OrdinalIgnoreCase) OrElse s.Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase) OrElse s.Equals("guest", StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function CatalogView(schema As String, name As String) As Tok
            If schema.Equals("sys", StringComparison.OrdinalIgnoreCase) Then Return Tok.Ident("sys_" & name.ToLowerInvariant())
            Return Tok.Ident("INFORMATION_SCHEMA_" & name.ToUpperInvariant())
        End Function

        Private Function ResolveName(parts As List(Of String), partToks As List(Of Tok)) As List(Of Tok)
            Dim res As New List(Of Tok)
            If parts.Count = 4 Then
                ' The first of four name parts is dropped without being used, so a name on a
                ' linked server is read from this server; SQL Server sends that query to the
                ' linked server.
                parts.RemoveAt(0)
                partToks.RemoveAt(0)
            End If
            If parts.Count = 2 Then
                Dim schema As String = parts(0)
                If schema.Equals("sys", StringComparison.OrdinalIgnoreCase) OrElse schema.Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase) Then
                    res.Add(CatalogView(schema, parts(1)))
                ElseIf schema.Equals("dbo", StringComparison.OrdinalIgnoreCase) OrElse schema.Equals("guest", StringComparison.OrdinalIgnoreCase) Then
                    res.Add(partToks(1))
                Else
                    res.Add(partToks(0)) : res.Add(Tok.Raw(".")) : res.Add(partToks(1))
                End If
                Return res
            End If
            ' three parts: db.schema.obj or schema.table.column
            If parts(0).Equals("dbo", StringComparison.OrdinalIgnoreCase) AndAlso Not IsSchemaName(parts(1)) Then
                res.Add(partToks(1)) : res.Add(Tok.Raw(".")) : res.Add(partToks(2))
                Return res
            End If
            Dim db As String = parts(0)
            If parts(1).Equals("sys", StringComparison.OrdinalIgnoreCase) OrElse parts(1).Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase) Then
                If Not db.Equals(CurrentDatabase, StringComparison.OrdinalIgnoreCase) AndAlso Not IsServerView(parts(2)) Then
                    ' Catalog views of another database are refused here, except the server-wide
                    ' ones listed in IsServerView; SQL Server accepts names such as
                    ' otherdb.sys.tables.
                    Throw New SqlError(40515, "Reference to catalog views of another database ('" & db & "') is not supported by the stand-in.")
                End If
                res.Add(CatalogView(parts(1), parts(2)))
                Return res
            End If
            If db.Equals(CurrentDatabase, StringComparison.OrdinalIgnoreCase) Then
                res.Add(partToks(2))
            Else
                res.Add(Tok.Ident(AttachDatabase(db))) : res.Add(Tok.Raw(".")) : res.Add(partToks(2))
            End If
            Return res
        End Function

        Private Shared Function IsServerView(name As String) As Boolean
            Select Case name.ToLowerInvariant()
                Case "databases", "server_principals", "sql_logins", "server_role_members", "syslogins", "sysdatabases" : Return True
                Case Else : Return False
            End Select
        End Function

        Private Function RewriteFunctions(toks As List(Of Tok)) As List(Of Tok)
            Dim res As New List(Of Tok)
            Dim i As Integer = 0
            While i < toks.Count
                Dim t As Tok = toks(i)
                If t.Kind = TokKind.SysVar Then
                    res.Add(Tok.Literal(SystemVariable(t.Name)))
                    i += 1
                    Continue While
                End If
                If t.IsWord("CURRENT_TIMESTAMP") Then
                    res.Add(Tok.Raw("strftime('%Y-%m-%d %H:%M:%f','now','localtime')"))
                    i += 1
                    Continue While
                End If
                If t.IsWord("SYSTEM_USER", "SESSION_USER", "CURRENT_USER") AndAlso Not (i + 1 < toks.Count AndAlso toks(i + 1).IsOp("(")) Then
                    res.Add(Tok.StrLit(If(t.IsWord("SYSTEM_USER"), Login.Name, "dbo")))
                    i += 1
                    Continue While
                End If
                If t.Kind <> TokKind.Word OrElse i + 1 >= toks.Count OrElse Not toks(i + 1).IsOp("(") OrElse (i > 0 AndAlso toks(i - 1).IsOp(".")) Then
                    res.Add(t)
                    i += 1
                    Continue While
                End If
                Dim close As Integer = CloseParen(toks, i + 1)
                Dim args As List(Of List(Of Tok)) = SplitArgs(toks, i + 1, close)
                Dim fn As String = t.Name.ToUpperInvariant()
                Dim inner As Func(Of Integer, String) = Function(k) Translate(args(k))
                Dim repl As String = Nothing
                Select Case fn
                    Case "GETDATE", "SYSDATETIME" : repl = "strftime('%Y-%m-%d %H:%M:%f','now','localtime')"
                    Case "GETUTCDATE", "SYSUTCDATETIME" : repl = "strftime('%Y-%m-%d %H:%M:%f','now')"
                    Case "ISNULL" : repl = "IFNULL(" & inner(0) & ", " & inner(1) & ")"
                    Case "LEN" : repl = "ss_len(" & inner(0) & ")"
                    ' SQLite's length() counts characters for text, so a 3-character nvarchar
                    ' value gives 3 here, while SQL Server's DATALENGTH gives 6 bytes.
                    Case "DATALENGTH" : repl = "length(" & inner(0) & ")"
                    Case "SUBSTRING" : repl = "substr(" & String.Join(", ", args.Select(Function(a) Translate(a))) & ")"
                    Case "CHARINDEX" : repl = "ss_charindex(" & String.Join(", ", args.Select(Function(a) Translate(a))) & ")"
                    Case "NEWID" : repl = "ss_newid()"
                    Case "LEFT", "RIGHT", "SPACE", "REPLICATE" : repl = "ss_" & fn.ToLowerInvariant() & "(" & String.Join(", ", args.Select(Function(a) Translate(a))) & ")"
                    Case "DATEADD", "DATEDIFF", "DATEPART", "DATENAME"
                        repl = "ss_" & If(fn = "DATENAME", "datepart", fn.ToLowerInvariant()) & "('" & ArgText(args(0)) & "', " & String.Join(", ", args.Skip(1).Select(Function(a) Translate(a))) & ")"
                    Case "YEAR", "MONTH", "DAY" : repl = "ss_datepart('" & fn.ToLowerInvariant() & "', " & inner(0) & ")"
                    Case "CONVERT"
                        repl = "ss_convert('" & ArgText(args(0)) & "', " & inner(1) & If(args.Count > 2, ", " & inner(2), "") & ")"
                    Case "CAST"
                        Dim a As List(Of Tok) = args(0)
                        Dim asIdx As Integer = a.FindLastIndex(Function(x) x.IsWord("AS"))
                        repl = "ss_convert('" & ArgText(a.Skip(asIdx + 1).ToList()) & "', " & Translate(a.Take(asIdx).ToList()) & ")"
                    ' Only tables and views are found, and any second argument (the object type)
                    ' is ignored; in SQL Server, OBJECT_ID also finds procedures, functions and
                    ' constraints, and it filters by that type.
                    Case "OBJECT_ID" : repl = "(SELECT rowid FROM sqlite_master WHERE name = ss_objname(" & inner(0) & ") COLLATE NOCASE AND type IN ('table','view'))"
                    Case "OBJECT_NAME" : repl = "(SELECT name FROM sqlite_master WHERE rowid = (" & inner(0) & "))"
                    Case "COL_NAME" : repl = "(SELECT name FROM pragma_table_info((SELECT name FROM sqlite_master WHERE rowid = (" & inner(0) & "))) WHERE cid + 1 = (" & inner(1) & "))"
                    Case "SERVERPROPERTY" : repl = Tok.Literal(ServerProperty(ArgValue(args(0)))).Text
                    ' Only net_transport and protocol_type get an answer, and that answer is fixed
                    ' text; every other property gives NULL in this stub, while SQL Server reports
                    ' the values of the actual connection.
                    Case "CONNECTIONPROPERTY" : repl = If(ArgValue(args(0)).Equals("net_transport", StringComparison.OrdinalIgnoreCase), "'TCP'", If(ArgValue(args(0)).Equals("protocol_type", StringComparison.OrdinalIgnoreCase), "'TSQL'", "NULL"))
                    Case "DB_NAME" : repl = Tok.StrLit(CurrentDatabase).Text
                    Case "DB_ID" : repl = Tok.Literal(DatabaseId(If(args.Count = 0, CurrentDatabase, ArgValue(args(0))))).Text
                    Case "SUSER_SNAME", "SUSER_NAME", "ORIGINAL_LOGIN" : repl = Tok.StrLit(Login.Name).Text
                    ' Every login maps to 'dbo' here, and a user id argument to USER_NAME is
                    ' ignored; SQL Server returns the database user of the session or of that id.
                    Case "USER_NAME", "CURRENT_USER" : repl = "'dbo'"
                    ' This gives the name of the machine running the stub; in SQL Server,
                    ' HOST_NAME returns the workstation name that the client sent at login.
                    Case "HOST_NAME" : repl = Tok.StrLit(Environment.MachineName).Text
                    ' This is always an empty string here, while SQL Server returns the
                    ' application name sent in the login packet.
                    Case "APP_NAME" : repl = "''"
                    Case "IS_SRVROLEMEMBER"
                        repl = Tok.Literal(IsServerRoleMember(ArgValue(args(0)), If(args.Count > 1, ArgValue(args(1)), Login.Name))).Text
                    ' The argument is ignored and only sysadmin membership is tested; SQL Server
                    ' checks the named Windows group or database role.
                    Case "IS_MEMBER" : repl = Tok.Literal(If(CBool(IsServerRoleMember("sysadmin", Login.Name)), 1, 0)).Text
                    Case "SCOPE_IDENTITY" : repl = Tok.Literal(LastIdentity).Text
                    Case "IDENT_CURRENT" : repl = Tok.Literal(IdentCurrent(ArgValue(args(0)))).Text
                    Case "COLUMNPROPERTY"
                        repl = "(SELECT CASE WHEN EXISTS (SELECT 1 FROM __ss_identity WHERE tbl = (SELECT name FROM sqlite_master WHERE rowid = (" & inner(0) & ")) AND col = " & inner(1) & ") THEN 1 ELSE 0 END)"
                End Select
                If repl Is Nothing Then
                    res.Add(t)
                    i += 1
                Else
                    res.Add(Tok.Raw(repl))
                    i = close + 1
                End If
            End While
            Return res
        End Function

        ''' <summary>The value of a function argument the stand-in answers itself: a literal, a variable or an expression.</summary>
        Private Function ArgValue(arg As List(Of Tok)) As String
            If arg.Count = 1 AndAlso arg(0).Kind = TokKind.Str Then Return arg(0).Name
            If arg.Count = 1 AndAlso arg(0).Kind = TokKind.Var Then
                Dim v As Object = Nothing
                If _vars.TryGetValue(arg(0).Name, v) AndAlso Not SqlFunctions.IsNull(v) Then Return Convert.ToString(v, CultureInfo.InvariantCulture)
                Return ""
            End If
            Return Convert.ToString(QueryScalar("SELECT " & Translate(arg)), CultureInfo.InvariantCulture)
        End Function

        ''' <summary>SELECT TOP n -> LIMIT n at the end of that SELECT.</summary>
        Private Function RewriteTop(toks As List(Of Tok)) As List(Of Tok)
            Dim res As New List(Of Tok)(toks)
            Dim i As Integer = 0
            While i < res.Count
                If res(i).IsWord("SELECT", "UPDATE", "DELETE") Then
                    Dim j As Integer = i + 1
                    If j < res.Count AndAlso res(j).IsWord("DISTINCT", "ALL") Then j += 1
                    If j < res.Count AndAlso res(j).IsWord("TOP") Then
                        Dim lim As List(Of Tok)
                        Dim endTop As Integer
                        If res(j + 1).IsOp("(") Then
                            endTop = CloseParen(res, j + 1)
                            lim = res.GetRange(j + 1, endTop - j)
                        Else
                            endTop = j + 1
                            lim = New List(Of Tok) From {res(j + 1)}
                        End If
                        ' PERCENT is dropped and n becomes a row count, so TOP 10 PERCENT returns
                        ' at most 10 rows here; SQL Server returns ten percent of the rows.
                        If endTop + 1 < res.Count AndAlso res(endTop + 1).IsWord("PERCENT") Then endTop += 1
                        res.RemoveRange(j, endTop - j + 1)
                        ' find the end of this SELECT: a ")" closing an outer paren, or the end
                        Dim depth As Integer = 0
                        Dim k As Integer = j
                        While k < res.Count
                            If res(k).IsOp("(") Then depth += 1
                            If res(k).IsOp(")") Then
                                If depth = 0 Then Exit While
                                depth -= 1
                            End If
                            If depth = 0 AndAlso res(k).IsWord("UNION", "EXCEPT", "INTERSECT") Then Exit While
                            k += 1
                        End While
                        res.Insert(k, Tok.Raw("LIMIT " & Join(lim)))
                    End If
                End If
                i += 1
            End While
            Return res
        End Function

        ''' <summary>"+" next to a string literal is T-SQL's string concatenation.</summary>
        Private Function RewriteConcat(toks As List(Of Tok)) As List(Of Tok)
            Dim res As New List(Of Tok)(toks)
            For i As Integer = 1 To res.Count - 2
                If res(i).IsOp("+") Then
                    Dim prev As Tok = res(i - 1), nxt As Tok = res(i + 1)
                    ' The choice rests on the neighbouring tokens, not on data types, so two
                    ' string columns joined by + stay +, which SQLite adds as numbers; SQL Server
                    ' concatenates them.
                    If prev.Kind = TokKind.Str OrElse nxt.Kind = TokKind.Str OrElse prev.IsOp("||") OrElse IsTextExpr(prev) OrElse IsTextExpr(nxt) Then
                        res(i) = Tok.Raw("||")
                    End If
                End If
            Next
            ' a chain a + b || 'x': make the earlier "+" of the same chain a concatenation too
            For i As Integer = res.Count - 2 To 1 Step -1
                If res(i).IsOp("+") AndAlso i + 2 < res.Count AndAlso res(i + 2).IsOp("||") Then res(i) = Tok.Raw("||")
            Next
            Return res
        End Function

        Private Shared Function IsTextExpr(t As Tok) As Boolean
            Return t.Kind = TokKind.Op AndAlso (t.Text.StartsWith("ss_convert('nvarchar", StringComparison.OrdinalIgnoreCase) OrElse t.Text.StartsWith("ss_convert('varchar", StringComparison.OrdinalIgnoreCase) OrElse t.Text.StartsWith("ss_convert('char", StringComparison.OrdinalIgnoreCase) OrElse t.Text.StartsWith("ss_convert('nchar", StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Removes table hints "WITH (NOLOCK)" and "(NOLOCK)".</summary>
        Public Shared Function RemoveHints(toks As List(Of Tok)) As List(Of Tok)
            Dim res As New List(Of Tok)(toks)
            Dim i As Integer = 0
            While i < res.Count
                Dim start As Integer = -1
                ' Hints are removed, so NOLOCK, UPDLOCK, HOLDLOCK and the others change no locking
                ' or isolation here; SQL Server applies them.
                If res(i).IsWord("WITH") AndAlso i + 2 < res.Count AndAlso res(i + 1).IsOp("(") AndAlso res(i + 2).IsWord(HintWords) Then start = i
                If start < 0 AndAlso res(i).IsOp("(") AndAlso i + 1 < res.Count AndAlso res(i + 1).IsWord(HintWords) Then start = i
                If start >= 0 Then
                    Dim open As Integer = If(res(start).IsOp("("), start, start + 1)
                    Dim close As Integer = CloseParen(res, open)
                    res.RemoveRange(start, close - start + 1)
                Else
                    i += 1
                End If
            End While
            Return res
        End Function

    End Class

End Namespace
