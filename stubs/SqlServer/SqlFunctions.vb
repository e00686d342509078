' Part of the SQL Server stand-in: T-SQL functions that SQLite lacks, registered as SQLite functions.
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace SqlServerStandIn

    Friend Module SqlFunctions
        Private _registered As Boolean

        Public Sub RegisterAll()
            SyncLock GetType(SqlFunctions)
                If _registered Then Return
                _registered = True
                For Each t In {GetType(FnLen), GetType(FnCharIndex), GetType(FnNewId), GetType(FnConvert), GetType(FnDateAdd),
                               GetType(FnDateDiff), GetType(FnDatePart), GetType(FnLeft), GetType(FnRight), GetType(FnObjName),
                               GetType(FnTypeInfo), GetType(FnSpace), GetType(FnReplicate)}
                    SqliteFunction.RegisterFunction(t)
                Next
            End SyncLock
        End Sub

        Public Function IsNull(v As Object) As Boolean
            Return v Is Nothing OrElse v Is DBNull.Value
        End Function

        Public Function Text(v As Object) As String
            Return TdsWriter.ToText(v)
        End Function

        Public Function DateText(d As Date) As String
            Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>CONVERT/CAST to a T-SQL type, with the styles the callers format dates with.</summary>
        Public Function ConvertTo(typeDecl As String, v As Object, style As Integer) As Object
            If IsNull(v) Then Return DBNull.Value
            Dim c As New ColumnInfo()
            c.SetDeclaredType(typeDecl)
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            Select Case c.TypeName
                Case "int", "bigint", "smallint", "tinyint"
                    If TypeOf v Is String Then
                        Dim s As String = DirectCast(v, String).Trim()
                        Dim l As Long
                        If Not Long.TryParse(s, NumberStyles.Integer, inv, l) Then Throw New SqlError(245, "Conversion failed when converting the varchar value '" & s & "' to data type " & c.TypeName & ".")
                        Return l
                    End If
                    If TypeOf v Is Double OrElse TypeOf v Is Decimal Then Return CLng(Math.Truncate(Convert.ToDouble(v, inv)))
                    Return Convert.ToInt64(v, inv)
                Case "bit" : Return If(TdsWriter.ToBoolean(v), 1L, 0L)
                Case "float", "real", "decimal", "numeric", "money", "smallmoney"
                    ' Text converted to decimal, numeric or money is parsed to a Double and not
                    ' rounded to the declared scale, so CONVERT(decimal(5,2), '1.234') gives 1.234
                    ' here but 1.23 in SQL Server; only non-text input is rounded, and only for
                    ' decimal and numeric.
                    If TypeOf v Is String Then Return Double.Parse(DirectCast(v, String).Trim(), NumberStyles.Float, inv)
                    If c.TypeName = "decimal" OrElse c.TypeName = "numeric" Then Return Math.Round(Convert.ToDouble(v, inv), c.Scale)
                    Return Convert.ToDouble(v, inv)
                Case "datetime", "date", "datetime2"
                    ' Date types come back as text with three millisecond digits instead of as a
                    ' date value as in SQL Server, so datetime2 keeps three fractional digits, not
                    ' seven.
                    Dim d As Date = TdsWriter.ToDate(v)
                    If c.TypeName = "date" Then d = d.Date
                    Return DateText(d)
                Case "nvarchar", "varchar", "nchar", "char"
                    Dim s As String
                    If TypeOf v Is String AndAlso style > 0 AndAlso LooksLikeDate(DirectCast(v, String)) Then v = TdsWriter.ToDate(v)
                    If TypeOf v Is Date Then
                        Dim d As Date = DirectCast(v, Date)
                        Select Case style
                            Case 104 : s = d.ToString("dd.MM.yyyy", inv)
                            Case 103 : s = d.ToString("dd/MM/yyyy", inv)
                            Case 112 : s = d.ToString("yyyyMMdd", inv)
                            Case 120 : s = d.ToString("yyyy-MM-dd HH:mm:ss", inv)
                            Case 121 : s = d.ToString("yyyy-MM-dd HH:mm:ss.fff", inv)
                            Case 108 : s = d.ToString("HH:mm:ss", inv)
                            Case 126 : s = d.ToString("yyyy-MM-ddTHH:mm:ss.fff", inv)
                            ' Styles other than the seven listed fall back to the default text
                            ' form, while SQL Server also formats others, such as 101 and 110.
                            Case Else : s = DateText(d)
                        End Select
                    Else
                        s = Text(v)
                    End If
                    If c.Length > 0 AndAlso s.Length > c.Length Then s = s.Substring(0, c.Length)
                    Return s
                Case Else
                    Return v
            End Select
        End Function

        Private Function LooksLikeDate(s As String) As Boolean
            Return s.Length >= 10 AndAlso s(4) = "-"c AndAlso s(7) = "-"c
        End Function

        Public Function DatePartName(p As String) As String
            Select Case p.ToLowerInvariant().Trim("'"c)
                Case "year", "yy", "yyyy" : Return "year"
                Case "quarter", "qq", "q" : Return "quarter"
                Case "month", "mm", "m" : Return "month"
                Case "dayofyear", "dy", "y" : Return "dayofyear"
                Case "day", "dd", "d" : Return "day"
                Case "week", "wk", "ww" : Return "week"
                Case "weekday", "dw" : Return "weekday"
                Case "hour", "hh" : Return "hour"
                Case "minute", "mi", "n" : Return "minute"
                Case "second", "ss", "s" : Return "second"
                Case "millisecond", "ms" : Return "millisecond"
                Case Else : Throw New SqlError(155, "'" & p & "' is not a recognized datepart option.")
            End Select
        End Function
    End Module

    <SqliteFunction(Name:="ss_len", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class FnLen
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return CLng(Text(args(0)).TrimEnd(" "c).Length)
        End Function
    End Class

    <SqliteFunction(Name:="ss_charindex", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Friend Class FnCharIndex
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If IsNull(args(0)) OrElse IsNull(args(1)) Then Return DBNull.Value
            Dim start As Integer = If(args.Length > 2 AndAlso Not IsNull(args(2)), Math.Max(1, CInt(args(2))), 1)
            Dim hay As String = Text(args(1))
            If start > hay.Length Then Return 0L
            Return CLng(hay.IndexOf(Text(args(0)), start - 1, StringComparison.OrdinalIgnoreCase) + 1)
        End Function
    End Class

    <SqliteFunction(Name:="ss_newid", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend Class FnNewId
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            Return Guid.NewGuid().ToString().ToUpperInvariant()
        End Function
    End Class

    <SqliteFunction(Name:="ss_convert", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Friend Class FnConvert
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            Dim style As Integer = If(args.Length > 2 AndAlso Not IsNull(args(2)), CInt(args(2)), 0)
            Return ConvertTo(Text(args(0)), args(1), style)
        End Function
    End Class

    <SqliteFunction(Name:="ss_dateadd", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class FnDateAdd
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If IsNull(args(1)) OrElse IsNull(args(2)) Then Return DBNull.Value
            Dim n As Double = Convert.ToDouble(args(1), CultureInfo.InvariantCulture)
            Dim d As Date = TdsWriter.ToDate(args(2))
            Select Case DatePartName(Text(args(0)))
                ' CInt rounds a fractional count to the nearest even integer, so a count of 1.5
                ' adds 2 units, whereas SQL Server's DATEADD truncates the fraction and adds 1.
                Case "year" : d = d.AddYears(CInt(n))
                Case "quarter" : d = d.AddMonths(CInt(n) * 3)
                Case "month" : d = d.AddMonths(CInt(n))
                Case "week" : d = d.AddDays(7 * CInt(n))
                Case "hour" : d = d.AddHours(CInt(n))
                Case "minute" : d = d.AddMinutes(CInt(n))
                Case "second" : d = d.AddSeconds(CInt(n))
                Case "millisecond" : d = d.AddMilliseconds(CInt(n))
                Case Else : d = d.AddDays(CInt(n))
            End Select
            Return DateText(d)
        End Function
    End Class

    <SqliteFunction(Name:="ss_datediff", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class FnDateDiff
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If IsNull(args(1)) OrElse IsNull(args(2)) Then Return DBNull.Value
            Dim a As Date = TdsWriter.ToDate(args(1)), b As Date = TdsWriter.ToDate(args(2))
            Select Case DatePartName(Text(args(0)))
                Case "year" : Return CLng(b.Year - a.Year)
                Case "quarter" : Return CLng((b.Year - a.Year) * 4 + (b.Month - 1) \ 3 - (a.Month - 1) \ 3)
                Case "month" : Return CLng((b.Year - a.Year) * 12 + b.Month - a.Month)
                ' Week, hour, minute and second give whole elapsed units, floored, while SQL
                ' Server counts the boundaries crossed, so 10:59 to 11:00 gives 0 hours here and 1
                ' in SQL Server.
                Case "week" : Return CLng(Math.Floor((b.Date - a.Date).TotalDays / 7))
                Case "hour" : Return CLng(Math.Floor((b - a).TotalHours))
                Case "minute" : Return CLng(Math.Floor((b - a).TotalMinutes))
                Case "second" : Return CLng(Math.Floor((b - a).TotalSeconds))
                Case "millisecond" : Return CLng((b - a).TotalMilliseconds)
                Case Else : Return CLng((b.Date - a.Date).TotalDays)
            End Select
        End Function
    End Class

    <SqliteFunction(Name:="ss_datepart", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class FnDatePart
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If IsNull(args(1)) Then Return DBNull.Value
            Dim d As Date = TdsWriter.ToDate(args(1))
            Select Case DatePartName(Text(args(0)))
                Case "year" : Return CLng(d.Year)
                Case "quarter" : Return CLng((d.Month - 1) \ 3 + 1)
                Case "month" : Return CLng(d.Month)
                Case "dayofyear" : Return CLng(d.DayOfYear)
                Case "week" : Return CLng(CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday))
                ' Sunday is always 1 here, whereas SQL Server's weekday follows SET DATEFIRST.
                Case "weekday" : Return CLng(d.DayOfWeek) + 1
                Case "hour" : Return CLng(d.Hour)
                Case "minute" : Return CLng(d.Minute)
                Case "second" : Return CLng(d.Second)
                Case "millisecond" : Return CLng(d.Millisecond)
                Case Else : Return CLng(d.Day)
            End Select
        End Function
    End Class

    <SqliteFunction(Name:="ss_left", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class FnLeft
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If IsNull(args(0)) OrElse IsNull(args(1)) Then Return DBNull.Value
            Dim s As String = Text(args(0))
            ' A negative length yields an empty string here and in FnRight, while SQL Server's
            ' LEFT and RIGHT raise an invalid length error.
            Return s.Substring(0, Math.Max(0, Math.Min(s.Length, CInt(args(1)))))
        End Function
    End Class

    <SqliteFunction(Name:="ss_right", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class FnRight
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If IsNull(args(0)) OrElse IsNull(args(1)) Then Return DBNull.Value
            Dim s As String = Text(args(0))
            Dim n As Integer = Math.Max(0, Math.Min(s.Length, CInt(args(1))))
            Return s.Substring(s.Length - n)
        End Function
    End Class

    <SqliteFunction(Name:="ss_space", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class FnSpace
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            ' A negative count gives an empty string here and in FnReplicate, while SQL Server's
            ' SPACE and REPLICATE return NULL.
            Return New String(" "c, Math.Max(0, CInt(args(0))))
        End Function
    End Class

    <SqliteFunction(Name:="ss_replicate", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class FnReplicate
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If IsNull(args(0)) OrElse IsNull(args(1)) Then Return DBNull.Value
            Return String.Concat(Enumerable.Repeat(Text(args(0)), Math.Max(0, CInt(args(1)))))
        End Function
    End Class

    ''' <summary>The object name of "[dbo].[T]" or "db.dbo.T": its last part, unquoted.</summary>
    <SqliteFunction(Name:="ss_objname", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class FnObjName
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return SqlTranslator.LastNamePart(Text(args(0)))
        End Function
    End Class

    ''' <summary>Facts of a declared column type for the catalog views: name, id, max_length, precision, scale, chars.</summary>
    <SqliteFunction(Name:="ss_typeinfo", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class FnTypeInfo
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            Dim c As New ColumnInfo()
            c.SetDeclaredType(If(IsNull(args(0)), "", Text(args(0))))
            Select Case Text(args(1))
                Case "name" : Return c.TypeName
                Case "id" : Return CLng(c.SystemTypeId())
                Case "max_length" : Return CLng(c.MaxLength())
                Case "chars"
                    If c.TypeName.Contains("char") OrElse c.TypeName.Contains("binary") Then Return CLng(c.Length)
                    Return DBNull.Value
                Case "precision"
                    Select Case c.TypeName
                        Case "decimal", "numeric" : Return CLng(c.Precision)
                        Case "int" : Return 10L
                        Case "bigint" : Return 19L
                        Case "smallint" : Return 5L
                        Case "tinyint" : Return 3L
                        Case "float" : Return 53L
                        Case "real" : Return 24L
                        Case "money" : Return 19L
                        Case "datetime" : Return 23L
                        Case Else : Return 0L
                    End Select
                Case "scale"
                    Select Case c.TypeName
                        Case "decimal", "numeric" : Return CLng(c.Scale)
                        Case "money", "smallmoney" : Return 4L
                        Case "datetime" : Return 3L
                        Case Else : Return 0L
                    End Select
                Case Else : Return c.Declaration()
            End Select
        End Function
    End Class

End Namespace
