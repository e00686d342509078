' Part of the SQL Server stand-in: TDS token writing, request reading and the SQL type encodings.
Imports System.Globalization
Imports System.IO
Imports System.Numerics
Imports System.Text

Namespace SqlServerStandIn

    ''' <summary>A SQL Server error raised while a statement runs (number, message, class).</summary>
    Friend Class SqlError
        Inherits Exception
        Public ReadOnly Number As Integer
        Public ReadOnly ErrorClass As Byte

        Public Sub New(number As Integer, message As String, Optional errorClass As Byte = 16)
            MyBase.New(message)
            Me.Number = number
            Me.ErrorClass = errorClass
        End Sub
    End Class

    ''' <summary>A result column: its SQL type and, for key info, where it comes from.</summary>
    Friend Class ColumnInfo
        Public Name As String = ""
        Public TypeName As String = "nvarchar"
        Public Length As Integer = 4000 ' characters or bytes; -1 = max
        Public Precision As Byte = 18
        Public Scale As Byte = 0
        Public Nullable As Boolean = True
        Public IsIdentity As Boolean
        Public IsKey As Boolean
        Public IsHidden As Boolean
        Public BaseTable As String
        Public BaseColumn As String

        Public Function Clone() As ColumnInfo
            Return DirectCast(MemberwiseClone(), ColumnInfo)
        End Function

        ''' <summary>Sets type, length, precision and scale from a declaration like "nvarchar(50)".</summary>
        Public Sub SetDeclaredType(decl As String)
            Dim d As String = If(decl, "").Trim().ToLowerInvariant().Replace("[", "").Replace("]", "")
            Dim args As String = ""
            Dim p As Integer = d.IndexOf("("c)
            If p >= 0 Then
                Dim q As Integer = d.IndexOf(")"c, p)
                If q < 0 Then q = d.Length
                args = d.Substring(p + 1, q - p - 1)
                d = d.Substring(0, p).Trim()
            End If
            If d.Contains(" ") Then d = d.Split(" "c)(0)
            Dim a As String() = args.Split(","c).Select(Function(x) x.Trim()).ToArray()
            Select Case d
                Case "int", "integer", "mediumint" : TypeName = "int"
                Case "bigint", "int8" : TypeName = "bigint"
                Case "smallint", "int2" : TypeName = "smallint"
                Case "tinyint" : TypeName = "tinyint"
                Case "bit", "boolean", "bool" : TypeName = "bit"
                Case "float", "double", "real8" : TypeName = "float"
                Case "real" : TypeName = "real"
                Case "decimal", "numeric"
                    TypeName = d
                    Precision = 18 : Scale = 0
                    ' A precision above 38 is clamped to 38 in this stub, whereas SQL Server
                    ' rejects a decimal or numeric precision above 38 with an error.
                    If a(0) <> "" Then Precision = CByte(Math.Min(38, Integer.Parse(a(0))))
                    If a.Length > 1 Then Scale = CByte(Integer.Parse(a(1)))
                Case "money", "currency" : TypeName = "money"
                Case "smallmoney" : TypeName = "smallmoney"
                ' smalldatetime is folded into datetime in this stub, while SQL Server keeps
                ' smalldatetime as its own type with its own size and type id.
                Case "datetime", "smalldatetime", "timestamp_text" : TypeName = "datetime"
                Case "date" : TypeName = "date"
                ' datetimeoffset is folded into datetime2 in this stub, so its offset is lost,
                ' whereas SQL Server keeps datetimeoffset as a distinct type that stores the
                ' offset.
                Case "datetime2", "datetimeoffset" : TypeName = "datetime2"
                Case "time" : TypeName = "time"
                Case "uniqueidentifier", "guid" : TypeName = "uniqueidentifier"
                Case "nvarchar", "nchar", "varchar", "char", "sysname", "nvarchar2"
                    TypeName = If(d = "sysname", "nvarchar", d)
                    Length = If(d = "sysname", 128, If(d.EndsWith("char") AndAlso Not d.Contains("var"), 1, 4000))
                    If d = "varchar" Then Length = 8000
                    If a(0) = "max" Then
                        Length = -1
                    ElseIf a(0) <> "" Then
                        Length = Integer.Parse(a(0))
                    End If
                ' In this stub text becomes varchar(max), and ntext and xml become nvarchar(max).
                ' SQL Server keeps text, ntext and xml as distinct types with their own type ids.
                Case "text" : TypeName = "varchar" : Length = -1
                Case "ntext", "xml", "clob" : TypeName = "nvarchar" : Length = -1
                Case "varbinary", "binary"
                    TypeName = d
                    Length = If(d = "binary", 1, 8000)
                    If a(0) = "max" Then
                        Length = -1
                    ElseIf a(0) <> "" Then
                        Length = Integer.Parse(a(0))
                    End If
                Case "image", "blob" : TypeName = "varbinary" : Length = -1
                Case "timestamp", "rowversion" : TypeName = "binary" : Length = 8
                ' An unknown type name quietly becomes nvarchar(4000) in this stub, whereas SQL
                ' Server raises an error that the data type cannot be found.
                Case Else : TypeName = "nvarchar" : Length = 4000
            End Select
            ' Oversized lengths are widened to max in this stub. SQL Server instead rejects a size
            ' above 4000 for nvarchar or nchar, or above 8000 for varchar, char, varbinary or
            ' binary, with an error.
            If (TypeName = "nvarchar" OrElse TypeName = "nchar") AndAlso Length > 4000 Then Length = -1
            If (TypeName = "varchar" OrElse TypeName = "char" OrElse TypeName = "varbinary" OrElse TypeName = "binary") AndAlso Length > 8000 Then Length = -1
        End Sub

        ''' <summary>The declaration as T-SQL writes it, e.g. "nvarchar(50)".</summary>
        Public Function Declaration() As String
            Select Case TypeName
                Case "nvarchar", "nchar", "varchar", "char", "varbinary", "binary"
                    Return TypeName & "(" & If(Length < 0, "max", Length.ToString()) & ")"
                Case "decimal", "numeric"
                    Return TypeName & "(" & Precision & "," & Scale & ")"
                Case Else
                    Return TypeName
            End Select
        End Function

        ''' <summary>Bytes the type takes as SQL Server reports it (max_length).</summary>
        Public Function MaxLength() As Integer
            Select Case TypeName
                Case "int", "real", "smallmoney" : Return 4
                Case "bigint", "float", "money", "datetime", "datetime2" : Return 8
                Case "smallint" : Return 2
                Case "tinyint", "bit" : Return 1
                ' decimal and numeric always report 17 bytes in this stub, whereas SQL Server's
                ' max_length for them depends on the precision: 5, 9, 13 or 17.
                Case "decimal", "numeric" : Return 17
                Case "date" : Return 3
                Case "time" : Return 5
                Case "uniqueidentifier" : Return 16
                Case "nvarchar", "nchar" : Return If(Length < 0, -1, Length * 2)
                Case Else : Return Length
            End Select
        End Function

        ''' <summary>SQL Server's system_type_id of the type.</summary>
        Public Function SystemTypeId() As Integer
            Select Case TypeName
                Case "int" : Return 56
                Case "bigint" : Return 127
                Case "smallint" : Return 52
                Case "tinyint" : Return 48
                Case "bit" : Return 104
                Case "float" : Return 62
                Case "real" : Return 59
                Case "decimal" : Return 106
                Case "numeric" : Return 108
                Case "money" : Return 60
                Case "smallmoney" : Return 122
                Case "datetime" : Return 61
                Case "date" : Return 40
                Case "datetime2" : Return 42
                Case "time" : Return 41
                Case "uniqueidentifier" : Return 36
                Case "nvarchar" : Return 231
                Case "nchar" : Return 239
                Case "varchar" : Return 167
                Case "char" : Return 175
                Case "varbinary" : Return 165
                Case "binary" : Return 173
                Case Else : Return 231
            End Select
        End Function
    End Class

    ''' <summary>Reads a request body (little-endian).</summary>
    Friend Class TdsReader
        Private ReadOnly _b As Byte()
        Public Position As Integer

        Public Sub New(data As Byte(), start As Integer)
            _b = data
            Position = start
        End Sub

        Public ReadOnly Property Length As Integer
            Get
                Return _b.Length
            End Get
        End Property

        Public Function PeekByte() As Byte
            Return _b(Position)
        End Function

        Public Function ReadByte() As Byte
            Position += 1
            Return _b(Position - 1)
        End Function

        Public Function ReadBytes(n As Integer) As Byte()
            Dim r(n - 1) As Byte
            Buffer.BlockCopy(_b, Position, r, 0, n)
            Position += n
            Return r
        End Function

        Public Function ReadUInt16() As Integer
            Position += 2
            Return BitConverter.ToUInt16(_b, Position - 2)
        End Function

        Public Function ReadUInt32() As UInteger
            Position += 4
            Return BitConverter.ToUInt32(_b, Position - 4)
        End Function

        Public Function ReadInt32() As Integer
            Position += 4
            Return BitConverter.ToInt32(_b, Position - 4)
        End Function

        Public Function ReadUInt64() As ULong
            Position += 8
            Return BitConverter.ToUInt64(_b, Position - 8)
        End Function

        Public Function ReadUnicode(chars As Integer) As String
            Dim s As String = Encoding.Unicode.GetString(_b, Position, chars * 2)
            Position += chars * 2
            Return s
        End Function

        Public Function ReadBVarchar() As String
            Return ReadUnicode(ReadByte())
        End Function

        Public Function ReadUsVarchar() As String
            Return ReadUnicode(ReadUInt16())
        End Function
    End Class

    ''' <summary>A TYPE_INFO as the client sends it (RPC parameters, bulk load columns).</summary>
    Friend Class TdsTypeInfo
        Public TdsType As Byte
        Public MaxLen As Integer
        Public Precision As Byte
        Public Scale As Byte
        Public IsPlp As Boolean

        Public Shared Function Read(r As TdsReader, inColMetadata As Boolean) As TdsTypeInfo
            Dim t As New TdsTypeInfo()
            t.TdsType = r.ReadByte()
            Select Case t.TdsType
                Case &H1F : t.MaxLen = 0
                Case &H30, &H32 : t.MaxLen = 1
                Case &H34 : t.MaxLen = 2
                Case &H38, &H3A, &H3B, &H7A : t.MaxLen = 4
                Case &H3C, &H3D, &H3E, &H7F : t.MaxLen = 8
                Case &H24, &H26, &H68, &H6D, &H6E, &H6F : t.MaxLen = r.ReadByte()
                Case &H6A, &H6C
                    t.MaxLen = r.ReadByte()
                    t.Precision = r.ReadByte()
                    t.Scale = r.ReadByte()
                Case &H28
                Case &H29, &H2A, &H2B : t.Scale = r.ReadByte()
                Case &HA5, &HAD
                    t.MaxLen = r.ReadUInt16()
                    t.IsPlp = (t.MaxLen = &HFFFF)
                Case &HA7, &HAF, &HE7, &HEF
                    t.MaxLen = r.ReadUInt16()
                    t.IsPlp = (t.MaxLen = &HFFFF)
                    r.ReadBytes(5)
                Case &H23, &H63, &H22
                    t.MaxLen = r.ReadInt32()
                    If t.TdsType <> &H22 Then r.ReadBytes(5)
                    If inColMetadata Then
                        Dim parts As Integer = r.ReadByte()
                        For i As Integer = 1 To parts
                            r.ReadUsVarchar()
                        Next
                    End If
                Case &HF1
                    t.IsPlp = True
                    If r.ReadByte() <> 0 Then
                        r.ReadBVarchar() : r.ReadBVarchar() : r.ReadUsVarchar()
                    End If
                Case Else
                    ' Any type byte not listed above is refused with error 8009 in this stub,
                    ' including types such as sql_variant or table-valued parameters that SQL
                    ' Server accepts.
                    Throw New SqlError(8009, "The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Type 0x" & t.TdsType.ToString("X2") & " is not supported by the stand-in.")
            End Select
            Return t
        End Function

        Private Function ReadPlp(r As TdsReader) As Byte()
            Dim total As ULong = r.ReadUInt64()
            If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
            Dim ms As New MemoryStream()
            Do
                Dim chunk As Integer = CInt(r.ReadUInt32())
                If chunk = 0 Then Exit Do
                Dim b As Byte() = r.ReadBytes(chunk)
                ms.Write(b, 0, b.Length)
            Loop
            Return ms.ToArray()
        End Function

        Public Function ReadValue(r As TdsReader) As Object
            Dim data As Byte()
            Select Case TdsType
                Case &H1F : Return DBNull.Value
                Case &H30, &H32, &H34, &H38, &H3A, &H3B, &H7A, &H3C, &H3D, &H3E, &H7F
                    data = r.ReadBytes(MaxLen)
                Case &H24, &H26, &H68, &H6D, &H6E, &H6F, &H6A, &H6C, &H28, &H29, &H2A, &H2B
                    Dim n As Integer = r.ReadByte()
                    If n = 0 Then Return DBNull.Value
                    data = r.ReadBytes(n)
                Case &HA5, &HAD, &HA7, &HAF, &HE7, &HEF, &HF1
                    If IsPlp Then
                        data = ReadPlp(r)
                        If data Is Nothing Then Return DBNull.Value
                    Else
                        Dim n As Integer = r.ReadUInt16()
                        If n = &HFFFF Then Return DBNull.Value
                        data = r.ReadBytes(n)
                    End If
                Case &H23, &H63, &H22
                    Dim ptrLen As Integer = r.ReadByte()
                    If ptrLen = 0 Then Return DBNull.Value
                    r.ReadBytes(ptrLen + 8)
                    data = r.ReadBytes(r.ReadInt32())
                Case Else
                    Return DBNull.Value
            End Select
            Return Decode(data)
        End Function

        Private Function Decode(d As Byte()) As Object
            Select Case TdsType
                Case &H30 : Return d(0)
                Case &H32 : Return d(0) <> 0
                Case &H34 : Return BitConverter.ToInt16(d, 0)
                Case &H38 : Return BitConverter.ToInt32(d, 0)
                Case &H7F : Return BitConverter.ToInt64(d, 0)
                Case &H26
                    Select Case d.Length
                        Case 1 : Return d(0)
                        Case 2 : Return BitConverter.ToInt16(d, 0)
                        Case 4 : Return BitConverter.ToInt32(d, 0)
                        Case Else : Return BitConverter.ToInt64(d, 0)
                    End Select
                Case &H68 : Return d(0) <> 0
                Case &H3B : Return CDbl(BitConverter.ToSingle(d, 0))
                Case &H3E : Return BitConverter.ToDouble(d, 0)
                Case &H6D : Return If(d.Length = 4, CDbl(BitConverter.ToSingle(d, 0)), BitConverter.ToDouble(d, 0))
                Case &H3C, &H7A, &H6E
                    If d.Length = 4 Then Return CDec(BitConverter.ToInt32(d, 0)) / 10000D
                    Dim v As Long = (CLng(BitConverter.ToInt32(d, 0)) << 32) Or CLng(BitConverter.ToUInt32(d, 4))
                    Return CDec(v) / 10000D
                Case &H3D, &H3A, &H6F
                    If d.Length = 4 Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(d, 0)).AddMinutes(BitConverter.ToUInt16(d, 2))
                    Return TdsWriter.DateTimeFromTds(BitConverter.ToInt32(d, 0), BitConverter.ToUInt32(d, 4))
                Case &H6A, &H6C
                    Dim mag(d.Length - 1) As Byte
                    Buffer.BlockCopy(d, 1, mag, 0, d.Length - 1)
                    Dim bi As New BigInteger(mag)
                    Dim v As Decimal = CDec(bi.ToString()) / CDec(Math.Pow(10, Scale))
                    Return If(d(0) = 0, -v, v)
                Case &H24 : Return New Guid(d)
                Case &H28 : Return New Date(1, 1, 1).AddDays(d(0) Or (CInt(d(1)) << 8) Or (CInt(d(2)) << 16))
                ' For datetimeoffset the trailing offset bytes are never read and a plain Date
                ' comes back, whereas SQL Server keeps the offset as part of the value.
                Case &H29, &H2A, &H2B
                    Dim tlen As Integer = If(Scale <= 2, 3, If(Scale <= 4, 4, 5))
                    Dim ticks As Long = 0
                    For i As Integer = tlen - 1 To 0 Step -1
                        ticks = (ticks << 8) Or d(i)
                    Next
                    ticks *= CLng(Math.Pow(10, 7 - Scale))
                    If TdsType = &H29 Then Return New TimeSpan(ticks)
                    Dim days As Integer = d(tlen) Or (CInt(d(tlen + 1)) << 8) Or (CInt(d(tlen + 2)) << 16)
                    Return New Date(1, 1, 1).AddDays(days).AddTicks(ticks)
                Case &HA7, &HAF, &H23 : Return TdsWriter.AnsiEncoding.GetString(d)
                Case &HE7, &HEF, &H63, &HF1 : Return Encoding.Unicode.GetString(d)
                Case Else : Return d
            End Select
        End Function

        ''' <summary>The column a parameter of this type would be (for output parameters).</summary>
        Public Function ToColumn() As ColumnInfo
            Dim c As New ColumnInfo()
            Select Case TdsType
                Case &H30 : c.TypeName = "tinyint"
                Case &H32, &H68 : c.TypeName = "bit"
                Case &H34 : c.TypeName = "smallint"
                Case &H38 : c.TypeName = "int"
                Case &H7F : c.TypeName = "bigint"
                Case &H26 : c.TypeName = If(MaxLen = 1, "tinyint", If(MaxLen = 2, "smallint", If(MaxLen = 4, "int", "bigint")))
                Case &H3B, &H3E, &H6D : c.TypeName = "float"
                Case &H3C, &H7A, &H6E : c.TypeName = "money"
                ' Output parameters of date, datetime2 and datetimeoffset come back typed as
                ' datetime in this stub, and real comes back as float. SQL Server returns an
                ' output parameter with its declared type.
                Case &H3D, &H3A, &H6F, &H28, &H2A, &H2B : c.TypeName = "datetime"
                Case &H6A, &H6C : c.TypeName = "decimal" : c.Precision = Precision : c.Scale = Scale
                Case &H24 : c.TypeName = "uniqueidentifier"
                Case &HA5, &HAD, &H22 : c.TypeName = "varbinary" : c.Length = -1
                Case &HA7, &HAF, &H23 : c.TypeName = "varchar" : c.Length = -1
                Case Else : c.TypeName = "nvarchar" : c.Length = -1
            End Select
            Return c
        End Function
    End Class

    ''' <summary>Builds a reply: tokens and row data.</summary>
    Friend Class TdsWriter
        Public Const DoneMore As Integer = &H1
        Public Const DoneError As Integer = &H2
        Public Const DoneCount As Integer = &H10
        Public Const DoneAttn As Integer = &H20

        ''' <summary>Latin1_General_CI_AS.</summary>
        Public Shared ReadOnly DefaultCollation As Byte() = {&H9, &H4, &HD0, &H0, &H0}
        Public Shared ReadOnly AnsiEncoding As Encoding = Encoding.GetEncoding(1252)

        Private ReadOnly _ms As New MemoryStream()
        Private ReadOnly _w As BinaryWriter

        Public Sub New()
            _w = New BinaryWriter(_ms, Encoding.Unicode)
        End Sub

        Public Function ToArray() As Byte()
            _w.Flush()
            Return _ms.ToArray()
        End Function

        Private Sub WriteBVarchar(s As String)
            s = If(s, "")
            _w.Write(CByte(s.Length))
            _w.Write(Encoding.Unicode.GetBytes(s))
        End Sub

        Private Sub WriteUsVarchar(s As String)
            s = If(s, "")
            _w.Write(CUShort(s.Length))
            _w.Write(Encoding.Unicode.GetBytes(s))
        End Sub

        Public Sub WriteDone(status As Integer, curCmd As Integer, rowCount As Long)
            _w.Write(CByte(&HFD))
            WriteDoneBody(status, curCmd, rowCount)
        End Sub

        Public Sub WriteDoneProc(status As Integer, curCmd As Integer, rowCount As Long)
            _w.Write(CByte(&HFE))
            WriteDoneBody(status, curCmd, rowCount)
        End Sub

        Public Sub WriteDoneKind(inProc As Boolean, status As Integer, curCmd As Integer, rowCount As Long)
            _w.Write(If(inProc, CByte(&HFF), CByte(&HFD)))
            WriteDoneBody(status, curCmd, rowCount)
        End Sub

        Private Sub WriteDoneBody(status As Integer, curCmd As Integer, rowCount As Long)
            _w.Write(CUShort(status))
            _w.Write(CUShort(curCmd))
            _w.Write(rowCount)
        End Sub

        Public Sub WriteError(number As Integer, state As Byte, errClass As Byte, message As String, Optional token As Byte = &HAA)
            Dim body As New TdsWriter()
            body._w.Write(number)
            body._w.Write(state)
            body._w.Write(errClass)
            body.WriteUsVarchar(message)
            ' The server name in every error and info message is fixed here, the procedure name is
            ' empty and the line number is always 1. SQL Server sends its own name and the line of
            ' the failing statement.
            body.WriteBVarchar("SQLSTANDIN")
            body.WriteBVarchar("")
            body._w.Write(1)
            Dim b As Byte() = body.ToArray()
            _w.Write(token)
            _w.Write(CUShort(b.Length))
            _w.Write(b)
        End Sub

        Public Sub WriteInfo(number As Integer, state As Byte, errClass As Byte, message As String)
            WriteError(number, state, errClass, message, &HAB)
        End Sub

        Public Sub WriteEnvChange(type As Byte, newValue As String, oldValue As String)
            Dim body As New TdsWriter()
            body._w.Write(type)
            body.WriteBVarchar(newValue)
            body.WriteBVarchar(oldValue)
            Dim b As Byte() = body.ToArray()
            _w.Write(CByte(&HE3))
            _w.Write(CUShort(b.Length))
            _w.Write(b)
        End Sub

        Public Sub WriteEnvChangeBytes(type As Byte, newValue As Byte(), oldValue As Byte())
            _w.Write(CByte(&HE3))
            _w.Write(CUShort(3 + newValue.Length + oldValue.Length))
            _w.Write(type)
            _w.Write(CByte(newValue.Length))
            _w.Write(newValue)
            _w.Write(CByte(oldValue.Length))
            _w.Write(oldValue)
        End Sub

        Public Sub WriteLoginAck(progName As String, tdsVersion As UInteger, progVersion As Byte())
            Dim body As New TdsWriter()
            body._w.Write(CByte(1))
            body._w.Write(CByte(tdsVersion >> 24))
            body._w.Write(CByte((tdsVersion >> 16) And &HFF))
            body._w.Write(CByte((tdsVersion >> 8) And &HFF))
            body._w.Write(CByte(tdsVersion And &HFF))
            body.WriteBVarchar(progName)
            body._w.Write(progVersion)
            Dim b As Byte() = body.ToArray()
            _w.Write(CByte(&HAD))
            _w.Write(CUShort(b.Length))
            _w.Write(b)
        End Sub

        Public Sub WriteReturnStatus(value As Integer)
            _w.Write(CByte(&H79))
            _w.Write(value)
        End Sub

        Public Sub WriteReturnValue(p As RpcParam)
            Dim c As ColumnInfo = p.Type.ToColumn()
            _w.Write(CByte(&HAC))
            _w.Write(CUShort(0))
            WriteBVarchar(p.Name)
            _w.Write(CByte(1))
            _w.Write(0)
            _w.Write(CUShort(1))
            WriteTypeInfo(c)
            WriteValue(c, p.Value)
        End Sub

        Private Shared Function IsPlp(c As ColumnInfo) As Boolean
            Return c.Length < 0 AndAlso (c.TypeName = "nvarchar" OrElse c.TypeName = "varchar" OrElse c.TypeName = "varbinary" OrElse c.TypeName = "nchar" OrElse c.TypeName = "char" OrElse c.TypeName = "binary")
        End Function

        ''' <summary>The fixed-length token of a NOT NULL column (as SQL Server sends it), or 0.</summary>
        Private Shared Function FixedToken(c As ColumnInfo) As Byte
            If c.Nullable Then Return 0
            Select Case c.TypeName
                Case "int" : Return &H38
                Case "bigint" : Return &H7F
                Case "smallint" : Return &H34
                Case "tinyint" : Return &H30
                Case "bit" : Return &H32
                Case "float" : Return &H3E
                Case "real" : Return &H3B
                Case "money" : Return &H3C
                Case "smallmoney" : Return &H7A
                Case "datetime" : Return &H3D
                Case Else : Return 0
            End Select
        End Function

        Private Sub WriteTypeInfo(c As ColumnInfo)
            Dim fixedTok As Byte = FixedToken(c)
            If fixedTok <> 0 Then
                _w.Write(fixedTok)
                Return
            End If
            Select Case c.TypeName
                Case "int" : _w.Write(CByte(&H26)) : _w.Write(CByte(4))
                Case "bigint" : _w.Write(CByte(&H26)) : _w.Write(CByte(8))
                Case "smallint" : _w.Write(CByte(&H26)) : _w.Write(CByte(2))
                Case "tinyint" : _w.Write(CByte(&H26)) : _w.Write(CByte(1))
                Case "bit" : _w.Write(CByte(&H68)) : _w.Write(CByte(1))
                Case "float" : _w.Write(CByte(&H6D)) : _w.Write(CByte(8))
                Case "real" : _w.Write(CByte(&H6D)) : _w.Write(CByte(4))
                Case "decimal", "numeric"
                    _w.Write(If(c.TypeName = "decimal", CByte(&H6A), CByte(&H6C)))
                    _w.Write(CByte(17)) : _w.Write(c.Precision) : _w.Write(c.Scale)
                Case "money" : _w.Write(CByte(&H6E)) : _w.Write(CByte(8))
                Case "smallmoney" : _w.Write(CByte(&H6E)) : _w.Write(CByte(4))
                Case "datetime" : _w.Write(CByte(&H6F)) : _w.Write(CByte(8))
                Case "date" : _w.Write(CByte(&H28))
                ' datetime2 and time are always described with scale 7 here, whatever scale was
                ' declared, while SQL Server sends the declared scale.
                Case "datetime2" : _w.Write(CByte(&H2A)) : _w.Write(CByte(7))
                Case "time" : _w.Write(CByte(&H29)) : _w.Write(CByte(7))
                Case "uniqueidentifier" : _w.Write(CByte(&H24)) : _w.Write(CByte(16))
                Case "varbinary", "binary"
                    _w.Write(If(c.TypeName = "binary" AndAlso c.Length > 0, CByte(&HAD), CByte(&HA5)))
                    _w.Write(CUShort(If(c.Length < 0, &HFFFF, c.Length)))
                Case "varchar", "char"
                    _w.Write(If(c.TypeName = "char" AndAlso c.Length > 0, CByte(&HAF), CByte(&HA7)))
                    _w.Write(CUShort(If(c.Length < 0, &HFFFF, c.Length)))
                    _w.Write(DefaultCollation)
                Case Else ' nvarchar, nchar
                    _w.Write(If(c.TypeName = "nchar" AndAlso c.Length > 0, CByte(&HEF), CByte(&HE7)))
                    _w.Write(CUShort(If(c.Length < 0, &HFFFF, c.Length * 2)))
                    _w.Write(DefaultCollation)
            End Select
        End Sub

        Public Sub WriteColMetadata(cols As List(Of ColumnInfo))
            _w.Write(CByte(&H81))
            _w.Write(CUShort(cols.Count))
            For Each c In cols
                _w.Write(0) ' user type
                Dim flags As Integer = If(c.Nullable, 1, 0) Or If(c.IsIdentity, &H10, 0)
                flags = flags Or If(c.BaseTable IsNot Nothing AndAlso Not c.IsIdentity, &H8, 0) ' updateable: read/write
                If c.IsHidden Then flags = flags Or &H2000
                If c.IsKey Then flags = flags Or &H4000
                _w.Write(CUShort(flags))
                WriteTypeInfo(c)
                WriteBVarchar(c.Name)
            Next
        End Sub

        ''' <summary>TABNAME and COLINFO (browse mode): the base table of each column and its key flag.</summary>
        Public Sub WriteBrowseInfo(cols As List(Of ColumnInfo))
            Dim tables As New List(Of String)
            For Each c In cols
                If c.BaseTable IsNot Nothing AndAlso Not tables.Contains(c.BaseTable) Then tables.Add(c.BaseTable)
            Next
            Dim tb As New TdsWriter()
            For Each t In tables
                tb._w.Write(CByte(1))
                tb.WriteUsVarchar(t)
            Next
            Dim b As Byte() = tb.ToArray()
            _w.Write(CByte(&HA4))
            _w.Write(CUShort(b.Length))
            _w.Write(b)
            Dim ci As New TdsWriter()
            For i As Integer = 0 To cols.Count - 1
                Dim c As ColumnInfo = cols(i)
                ci._w.Write(CByte(i + 1))
                Dim status As Byte = 0
                If c.BaseTable Is Nothing Then
                    ci._w.Write(CByte(0))
                    status = 4 ' expression
                    ci._w.Write(status)
                Else
                    ci._w.Write(CByte(tables.IndexOf(c.BaseTable) + 1))
                    If c.IsKey Then status = status Or CByte(8)
                    If c.IsHidden Then status = status Or CByte(&H10)
                    Dim renamed As Boolean = c.BaseColumn IsNot Nothing AndAlso c.BaseColumn <> c.Name
                    If renamed Then status = status Or CByte(&H20)
                    ci._w.Write(status)
                    If renamed Then ci.WriteBVarchar(c.BaseColumn)
                End If
            Next
            b = ci.ToArray()
            _w.Write(CByte(&HA5))
            _w.Write(CUShort(b.Length))
            _w.Write(b)
        End Sub

        Public Sub WriteRow(cols As List(Of ColumnInfo), row As Object())
            _w.Write(CByte(&HD1))
            For i As Integer = 0 To cols.Count - 1
                WriteValue(cols(i), row(i))
            Next
        End Sub

        Public Shared Function DateTimeFromTds(days As Integer, ticks As UInteger) As Date
            Return New Date(1900, 1, 1).AddDays(days).AddTicks(CLng(Math.Round(ticks * 10000000.0 / 300.0)))
        End Function

        Private Sub WriteNull(c As ColumnInfo)
            If IsPlp(c) Then
                _w.Write(&HFFFFFFFFFFFFFFFFUL)
            ElseIf c.TypeName = "nvarchar" OrElse c.TypeName = "nchar" OrElse c.TypeName = "varchar" OrElse c.TypeName = "char" OrElse c.TypeName = "varbinary" OrElse c.TypeName = "binary" Then
                _w.Write(CUShort(&HFFFF))
            Else
                _w.Write(CByte(0))
            End If
        End Sub

        Private Sub WriteLenBytes(c As ColumnInfo, b As Byte())
            If IsPlp(c) Then
                _w.Write(CULng(b.Length))
                If b.Length > 0 Then
                    _w.Write(b.Length)
                    _w.Write(b)
                End If
                _w.Write(0)
            Else
                Dim max As Integer = If(c.TypeName.StartsWith("n"), c.Length * 2, c.Length)
                If b.Length > max Then ReDim Preserve b(max - 1)
                _w.Write(CUShort(b.Length))
                _w.Write(b)
            End If
        End Sub

        Public Sub WriteValue(c As ColumnInfo, v As Object)
            ' A null in a NOT NULL fixed-length column is sent as zero, or as 1900-01-01 for
            ' datetime, instead of being refused. SQL Server never lets a NOT NULL column hold a
            ' null.
            If (v Is Nothing OrElse v Is DBNull.Value) AndAlso FixedToken(c) <> 0 Then v = If(c.TypeName = "datetime", CObj(New Date(1900, 1, 1)), CObj(0))
            If v Is Nothing OrElse v Is DBNull.Value Then
                WriteNull(c)
                Return
            End If
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            If FixedToken(c) <> 0 Then
                ' a fixed-length type: the value without its length byte
                Dim t As New TdsWriter()
                t.WriteValue(New ColumnInfo With {.TypeName = c.TypeName}, v)
                Dim b As Byte() = t.ToArray()
                _w.Write(b, 1, b.Length - 1)
                Return
            End If
            Select Case c.TypeName
                Case "int" : _w.Write(CByte(4)) : _w.Write(Convert.ToInt32(ToNumber(v), inv))
                Case "bigint" : _w.Write(CByte(8)) : _w.Write(Convert.ToInt64(ToNumber(v), inv))
                Case "smallint" : _w.Write(CByte(2)) : _w.Write(Convert.ToInt16(ToNumber(v), inv))
                Case "tinyint" : _w.Write(CByte(1)) : _w.Write(Convert.ToByte(ToNumber(v), inv))
                Case "bit" : _w.Write(CByte(1)) : _w.Write(CByte(If(ToBoolean(v), 1, 0)))
                Case "float" : _w.Write(CByte(8)) : _w.Write(Convert.ToDouble(ToNumber(v), inv))
                Case "real" : _w.Write(CByte(4)) : _w.Write(Convert.ToSingle(ToNumber(v), inv))
                Case "decimal", "numeric"
                    Dim d As Decimal = Decimal.Round(Convert.ToDecimal(ToNumber(v), inv), c.Scale)
                    Dim digits As String = Math.Abs(d).ToString("F" & c.Scale, inv).Replace(".", "")
                    Dim mag As Byte() = BigInteger.Parse(digits, inv).ToByteArray()
                    _w.Write(CByte(17))
                    _w.Write(CByte(If(d < 0, 0, 1)))
                    Dim buf(15) As Byte
                    Buffer.BlockCopy(mag, 0, buf, 0, Math.Min(16, mag.Length))
                    _w.Write(buf)
                Case "money"
                    Dim m As Long = CLng(Decimal.Round(Convert.ToDecimal(ToNumber(v), inv) * 10000D))
                    _w.Write(CByte(8))
                    _w.Write(CInt(m >> 32))
                    _w.Write(CUInt(m And &HFFFFFFFFL))
                Case "smallmoney"
                    _w.Write(CByte(4))
                    _w.Write(CInt(Decimal.Round(Convert.ToDecimal(ToNumber(v), inv) * 10000D)))
                Case "datetime"
                    Dim dt As Date = ToDate(v)
                    Dim days As Integer = CInt((dt.Date - New Date(1900, 1, 1)).TotalDays)
                    Dim ticks As UInteger = CUInt(Math.Round((dt - dt.Date).Ticks * 300.0 / 10000000.0))
                    _w.Write(CByte(8)) : _w.Write(days) : _w.Write(ticks)
                Case "date"
                    Dim days As Integer = CInt((ToDate(v).Date - New Date(1, 1, 1)).TotalDays)
                    _w.Write(CByte(3)) : _w.Write(CByte(days And &HFF)) : _w.Write(CByte((days >> 8) And &HFF)) : _w.Write(CByte((days >> 16) And &HFF))
                Case "datetime2"
                    Dim dt As Date = ToDate(v)
                    Dim t As Long = (dt - dt.Date).Ticks
                    Dim days As Integer = CInt((dt.Date - New Date(1, 1, 1)).TotalDays)
                    _w.Write(CByte(8))
                    For i As Integer = 0 To 4
                        _w.Write(CByte((t >> (8 * i)) And &HFF))
                    Next
                    _w.Write(CByte(days And &HFF)) : _w.Write(CByte((days >> 8) And &HFF)) : _w.Write(CByte((days >> 16) And &HFF))
                Case "time"
                    Dim t As Long = If(TypeOf v Is TimeSpan, DirectCast(v, TimeSpan).Ticks, TimeSpan.Parse(Convert.ToString(v, inv), inv).Ticks)
                    _w.Write(CByte(5))
                    For i As Integer = 0 To 4
                        _w.Write(CByte((t >> (8 * i)) And &HFF))
                    Next
                Case "uniqueidentifier"
                    Dim g As Guid = If(TypeOf v Is Guid, DirectCast(v, Guid), If(TypeOf v Is Byte(), New Guid(DirectCast(v, Byte())), New Guid(Convert.ToString(v, inv))))
                    _w.Write(CByte(16)) : _w.Write(g.ToByteArray())
                Case "varbinary", "binary"
                    ' A value that is not a byte array is written as its UTF-8 bytes here, whereas
                    ' SQL Server converts an nvarchar to varbinary as its UTF-16 bytes.
                    WriteLenBytes(c, If(TypeOf v Is Byte(), DirectCast(v, Byte()), Encoding.UTF8.GetBytes(Convert.ToString(v, inv))))
                Case "varchar", "char"
                    WriteLenBytes(c, AnsiEncoding.GetBytes(ToText(v)))
                Case Else
                    WriteLenBytes(c, Encoding.Unicode.GetBytes(ToText(v)))
            End Select
        End Sub

        Public Shared Function ToText(v As Object) As String
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            ' Dates turn into text as yyyy-MM-dd HH:mm:ss.fff here. SQL Server's default CAST of
            ' datetime to varchar gives a form such as "Jan  1 1900 12:00AM" instead.
            If TypeOf v Is Date Then Return DirectCast(v, Date).ToString("yyyy-MM-dd HH:mm:ss.fff", inv)
            If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), "1", "0")
            If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(DirectCast(v, Byte()))
            If TypeOf v Is Double Then Return DirectCast(v, Double).ToString("R", inv)
            Return Convert.ToString(v, inv)
        End Function

        Private Shared Function ToNumber(v As Object) As Object
            If TypeOf v Is String Then
                Dim s As String = DirectCast(v, String).Trim()
                Dim d As Decimal
                If Decimal.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
                Dim dbl As Double
                If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, dbl) Then Return dbl
                Throw New SqlError(245, "Conversion failed when converting the nvarchar value '" & s & "' to a number.")
            End If
            If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), 1, 0)
            Return v
        End Function

        Public Shared Function ToBoolean(v As Object) As Boolean
            If TypeOf v Is Boolean Then Return DirectCast(v, Boolean)
            If TypeOf v Is String Then
                Dim s As String = DirectCast(v, String).Trim()
                If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return True
                If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return False
            End If
            Return Convert.ToDouble(ToNumber(v), CultureInfo.InvariantCulture) <> 0
        End Function

        Public Shared Function ToDate(v As Object) As Date
            If TypeOf v Is Date Then Return DirectCast(v, Date)
            If TypeOf v Is DateTimeOffset Then Return DirectCast(v, DateTimeOffset).DateTime
            If TypeOf v Is String Then
                Dim s As String = DirectCast(v, String).Trim()
                Dim d As Date
                Dim formats As String() = {"yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-dd", "yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-ddTHH:mm:ss.FFFFFFFK"}
                If Date.TryParseExact(s, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
                If Date.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
                Throw New SqlError(241, "Conversion failed when converting date and/or time from character string.")
            End If
            ' A number is a day count since 1900-01-01, as SQL Server casts it.
            Return New Date(1900, 1, 1).AddDays(Convert.ToDouble(v, CultureInfo.InvariantCulture))
        End Function
    End Class

End Namespace
