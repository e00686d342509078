' Stand-in for the Jet 4.0 OLE DB provider (Microsoft Access) behind System.Data.OleDb: this file
' turns the Jet SQL that the parts send into SQL that SQLite takes, and registers the Jet functions
' they use as SQLite functions. The database named by "Data Source" is a SQLite file.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class JetSql

        Private Shared _Registered As Boolean = False

        ''' <summary>Registers the Jet functions once; SQLite binds them to every connection opened later.</summary>
        Friend Shared Sub RegisterFunctions()
            If _Registered Then Return
            _Registered = True
            For Each t As Type In New Type() {GetType(JetNow), GetType(JetIsNull), GetType(JetCLng), GetType(JetCDbl),
                                              GetType(JetCCur), GetType(JetCBool), GetType(JetCDate), GetType(JetFormat)}
                SqliteFunction.RegisterFunction(t)
            Next
        End Sub

        ''' <summary>
        ''' Rewrites one Jet statement for SQLite. Placeholders (? or @name) become @p1, @p2, ... in
        ''' the order they stand, so that the n-th placeholder takes the n-th parameter.
        ''' </summary>
        Friend Shared Function Translate(strSql As String, ByRef intPlaceholders As Integer) As String
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Dim n As Integer = strSql.Length
            intPlaceholders = 0
            While i < n
                Dim c As Char = strSql(i)
                Select Case c
                    Case "'"c, """"c, "["c, "`"c
                        ' Strings and quoted names go on unchanged.
                        Dim closing As Char = If(c = "["c, "]"c, c)
                        Dim j As Integer = strSql.IndexOf(closing, i + 1)
                        While j > 0 AndAlso closing <> "]"c AndAlso j + 1 < n AndAlso strSql(j + 1) = closing
                            j = strSql.IndexOf(closing, j + 2)
                        End While
                        If j < 0 Then j = n - 1
                        sb.Append(strSql, i, j - i + 1)
                        i = j + 1
                        Continue While
                    Case "#"c
                        ' #yyyy-MM-dd HH:mm:ss# or #M/d/yyyy# becomes a text date as SQLite stores it.
                        Dim j As Integer = strSql.IndexOf("#"c, i + 1)
                        Dim dtm As DateTime
                        If j > i AndAlso DateTime.TryParse(strSql.Substring(i + 1, j - i - 1), CultureInfo.InvariantCulture, DateTimeStyles.None, dtm) Then
                            sb.Append("'"c).Append(dtm.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)).Append("'"c)
                            i = j + 1
                            Continue While
                        End If
                    Case "&"c
                        ' Jet's & takes a NULL side as "": marked here, its operands are wrapped below.
                        sb.Append(ChrW(1))
                        i += 1
                        Continue While
                    Case "+"c
                        ' Jet joins text with +; next to a string literal it is a concatenation.
                        If PrevNonSpace(sb) = "'"c OrElse NextNonSpace(strSql, i + 1) = "'"c Then
                            sb.Append("||")
                            i += 1
                            Continue While
                        End If
                    Case "?"c
                        intPlaceholders += 1
                        sb.Append("@p").Append(intPlaceholders)
                        i += 1
                        Continue While
                    Case "@"c
                        If i + 1 < n AndAlso strSql(i + 1) = "@"c Then
                            Dim m As Match = Regex.Match(strSql.Substring(i), "^@@IDENTITY\b", RegexOptions.IgnoreCase)
                            If m.Success Then
                                sb.Append("last_insert_rowid()")
                                i += m.Length
                                Continue While
                            End If
                        Else
                            Dim m As Match = Regex.Match(strSql.Substring(i), "^@\w+")
                            If m.Success Then
                                intPlaceholders += 1
                                sb.Append("@p").Append(intPlaceholders)
                                i += m.Length
                                Continue While
                            End If
                        End If
                    Case Else
                        ' ISNULL(x) is a Jet function; in SQLite ISNULL is an operator keyword.
                        If Char.IsLetter(c) AndAlso (i = 0 OrElse Not (Char.IsLetterOrDigit(strSql(i - 1)) OrElse strSql(i - 1) = "_"c OrElse strSql(i - 1) = "."c)) Then
                            Dim m As Match = Regex.Match(strSql.Substring(i), "^ISNULL\s*\(", RegexOptions.IgnoreCase)
                            If m.Success Then
                                sb.Append("JET_ISNULL(")
                                i += m.Length
                                Continue While
                            End If
                        End If
                End Select
                sb.Append(c)
                i += 1
            End While
            Return RewriteStatement(JoinAmpersands(sb.ToString))
        End Function

        ''' <summary>a &amp; b becomes IFNULL(a,'') || IFNULL(b,''), as Jet joins a NULL as empty text.</summary>
        Private Shared Function JoinAmpersands(strSql As String) As String
            Dim k As Integer = strSql.IndexOf(ChrW(1))
            While k >= 0
                Dim iLeftEnd As Integer = k - 1
                While iLeftEnd >= 0 AndAlso Char.IsWhiteSpace(strSql(iLeftEnd))
                    iLeftEnd -= 1
                End While
                Dim iLeft As Integer = OperandStart(strSql, iLeftEnd)
                Dim iRight As Integer = k + 1
                While iRight < strSql.Length AndAlso Char.IsWhiteSpace(strSql(iRight))
                    iRight += 1
                End While
                Dim iRightEnd As Integer = OperandEnd(strSql, iRight)
                strSql = strSql.Substring(0, iLeft) & "IFNULL(" & strSql.Substring(iLeft, iLeftEnd - iLeft + 1) & ",'') || IFNULL(" &
                         strSql.Substring(iRight, iRightEnd - iRight + 1) & ",'')" & strSql.Substring(iRightEnd + 1)
                k = strSql.IndexOf(ChrW(1))
            End While
            Return strSql
        End Function

        ''' <summary>Start of the operand that ends at iEnd: a string, a [name], a (group) or call, a dotted name.</summary>
        Private Shared Function OperandStart(s As String, iEnd As Integer) As Integer
            Dim i As Integer = iEnd
            Do
                If i < 0 Then Return 0
                Select Case s(i)
                    Case "'"c
                        i = s.LastIndexOf("'"c, i - 1)
                        While i > 0 AndAlso s(i - 1) = "'"c
                            i = s.LastIndexOf("'"c, i - 2)
                        End While
                        Return i
                    Case "]"c
                        i = s.LastIndexOf("["c, i)
                    Case ")"c
                        Dim intDepth As Integer = 0
                        Do
                            If s(i) = ")"c Then intDepth += 1
                            If s(i) = "("c Then intDepth -= 1
                            If intDepth = 0 Then Exit Do
                            i -= 1
                        Loop
                    Case Else
                        While i > 0 AndAlso (Char.IsLetterOrDigit(s(i - 1)) OrElse s(i - 1) = "_"c OrElse s(i - 1) = "@"c)
                            i -= 1
                        End While
                End Select
                ' A call's name, or the table before a dot, belongs to the operand too.
                If i > 0 AndAlso (s(i - 1) = "."c OrElse (s(i) = "("c AndAlso (Char.IsLetterOrDigit(s(i - 1)) OrElse s(i - 1) = "_"c))) Then
                    i -= If(s(i - 1) = "."c, 2, 1)
                Else
                    Return i
                End If
            Loop
        End Function

        ''' <summary>End of the operand that starts at iStart (the mirror of OperandStart).</summary>
        Private Shared Function OperandEnd(s As String, iStart As Integer) As Integer
            Dim i As Integer = iStart
            Do
                If i >= s.Length Then Return s.Length - 1
                Select Case s(i)
                    Case "'"c
                        i = s.IndexOf("'"c, i + 1)
                        While i >= 0 AndAlso i + 1 < s.Length AndAlso s(i + 1) = "'"c
                            i = s.IndexOf("'"c, i + 2)
                        End While
                        Return If(i < 0, s.Length - 1, i)
                    Case "["c
                        i = s.IndexOf("]"c, i)
                    Case "("c
                        Dim intDepth As Integer = 0
                        Do
                            If s(i) = "("c Then intDepth += 1
                            If s(i) = ")"c Then intDepth -= 1
                            If intDepth = 0 Then Exit Do
                            i += 1
                        Loop
                    Case Else
                        While i + 1 < s.Length AndAlso (Char.IsLetterOrDigit(s(i + 1)) OrElse s(i + 1) = "_"c)
                            i += 1
                        End While
                End Select
                If i + 1 < s.Length AndAlso (s(i + 1) = "."c OrElse s(i + 1) = "("c) Then
                    i += If(s(i + 1) = "."c, 2, 1)
                Else
                    Return i
                End If
            Loop
        End Function

        ''' <summary>SELECT TOP n and DELETE FROM (derived table) are Jet forms that SQLite writes otherwise.</summary>
        Private Shared Function RewriteStatement(strSql As String) As String
            Dim m As Match = Regex.Match(strSql, "^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s+(\d+)\s+(.*?)\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            ' Jet's TOP n also returns every row tied with the n-th under ORDER BY, while the
            ' LIMIT n written here stops at exactly n rows.
            If m.Success Then Return m.Groups(1).Value & m.Groups(3).Value & " LIMIT " & m.Groups(2).Value
            ' Jet deletes the rows of the one table behind a derived table.
            m = Regex.Match(strSql, "^\s*DELETE\s+FROM\s*\(\s*SELECT\s+(.*?)\s+FROM\s+(\[[^\]]+\]|\w+)(.*)\)\s*AS\s+(\w+)\s+WHERE\s+(.*?)\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then
                Return "DELETE FROM " & m.Groups(2).Value & " WHERE rowid IN (SELECT " & m.Groups(4).Value & ".jet_rowid FROM (SELECT rowid AS jet_rowid, " &
                       m.Groups(1).Value & " FROM " & m.Groups(2).Value & m.Groups(3).Value & ") AS " & m.Groups(4).Value & " WHERE " & m.Groups(5).Value & ")"
            End If
            Return strSql
        End Function

        Private Shared Function PrevNonSpace(sb As StringBuilder) As Char
            For k As Integer = sb.Length - 1 To 0 Step -1
                If Not Char.IsWhiteSpace(sb(k)) Then Return sb(k)
            Next
            Return Nothing
        End Function

        Private Shared Function NextNonSpace(s As String, iStart As Integer) As Char
            For k As Integer = iStart To s.Length - 1
                If Not Char.IsWhiteSpace(s(k)) Then Return s(k)
            Next
            Return Nothing
        End Function

        ''' <summary>Jet's numeric conversions round half to even and fail on text that is no number.</summary>
        Friend Shared Function ToDouble(value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            If TypeOf value Is String Then Return Double.Parse(CStr(value), NumberStyles.Any, CultureInfo.InvariantCulture)
            Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
        End Function

    End Class

    <SqliteFunction(Name:="NOW", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend Class JetNow
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            ' Jet's Now gives a date/time value; here it is text in the same yyyy-MM-dd HH:mm:ss
            ' form that the # literals are rewritten to.
            Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Class

    <SqliteFunction(Name:="JET_ISNULL", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetIsNull
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            ' Jet's True is -1.
            Return If(args(0) Is Nothing OrElse TypeOf args(0) Is DBNull, -1L, 0L)
        End Function
    End Class

    <SqliteFunction(Name:="CLNG", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetCLng
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Dim d As Object = JetSql.ToDouble(args(0))
            If d Is Nothing Then Return Nothing
            Return CLng(Math.Round(CDbl(d), MidpointRounding.ToEven))
        End Function
    End Class

    <SqliteFunction(Name:="CDBL", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetCDbl
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Return JetSql.ToDouble(args(0))
        End Function
    End Class

    <SqliteFunction(Name:="CCUR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetCCur
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Dim d As Object = JetSql.ToDouble(args(0))
            If d Is Nothing Then Return Nothing
            ' Jet's CCur gives a Currency value; here the result is a Double rounded half to even
            ' at four decimal places.
            Return Math.Round(CDbl(d), 4, MidpointRounding.ToEven)
        End Function
    End Class

    <SqliteFunction(Name:="CBOOL", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetCBool
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Dim d As Object = JetSql.ToDouble(args(0))
            If d Is Nothing Then Return Nothing
            Return If(CDbl(d) <> 0, -1L, 0L)
        End Function
    End Class

    <SqliteFunction(Name:="CDATE", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetCDate
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull Then Return Nothing
            ' Jet's CDate gives a date/time value; here the parsed date comes back as text in the
            ' yyyy-MM-dd HH:mm:ss form, and the input is read with the invariant culture.
            Return DateTime.Parse(Convert.ToString(args(0), CultureInfo.InvariantCulture), CultureInfo.InvariantCulture).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>
    ''' Jet's Format also accepts the value alone, with the format string optional; only the
    ''' two-argument form is registered here, so a one-argument FORMAT call is not found by SQLite.
    ''' </summary>
    <SqliteFunction(Name:="FORMAT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class JetFormat
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull Then Return Nothing
            Return Global.Microsoft.VisualBasic.Strings.Format(args(0), Convert.ToString(args(1)))
        End Function
    End Class

End Namespace
