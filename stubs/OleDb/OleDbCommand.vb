' Stand-in for System.Data.OleDb with the Jet 4.0 provider: the command, its parameters, its data
' reader and the data adapter. The command translates its Jet SQL (JetSql.vb) and runs it on the
' connection's SQLite database; parameters are bound by position as OLE DB does.
Imports System.Collections.Generic
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbCommand
        Inherits DbCommand

        Private _Connection As OleDbConnection
        Private _Transaction As OleDbTransaction
        Private ReadOnly _Parameters As New OleDbParameterCollection
        Private _CommandText As String = ""

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String)
            _CommandText = cmdText
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            _CommandText = cmdText
            _Connection = connection
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return _CommandText
            End Get
            Set(value As String)
                _CommandText = If(value, "")
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.Both

        Public Shadows Property Connection As OleDbConnection
            Get
                Return _Connection
            End Get
            Set(value As OleDbConnection)
                _Connection = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _Connection
            End Get
            Set(value As DbConnection)
                _Connection = CType(value, OleDbConnection)
            End Set
        End Property

        Public Shadows Property Transaction As OleDbTransaction
            Get
                Return _Transaction
            End Get
            Set(value As OleDbTransaction)
                _Transaction = value
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return _Transaction
            End Get
            Set(value As DbTransaction)
                _Transaction = CType(value, OleDbTransaction)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _Parameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _Parameters
            End Get
        End Property

        Public Shadows Function CreateParameter() As OleDbParameter
            Return New OleDbParameter
        End Function

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return CreateParameter()
        End Function

        ''' <summary>Builds the SQLite command: translated text, and the n-th parameter bound to the n-th placeholder.</summary>
        Private Function CreateInner() As SqliteCommand
            If _Connection Is Nothing Then Throw New InvalidOperationException("ExecuteReader: Connection property has not been initialized.")
            Dim strSql As String = _CommandText
            ' A table name alone (CommandType.TableDirect) reads the whole table.
            If CommandType = CommandType.TableDirect Then strSql = "SELECT * FROM [" & strSql & "]"
            Dim intPlaceholders As Integer
            Dim cmd As SqliteCommand = _Connection.Inner.CreateCommand
            cmd.CommandText = JetSql.Translate(strSql, intPlaceholders)
            cmd.CommandTimeout = CommandTimeout
            If _Transaction IsNot Nothing Then cmd.Transaction = _Transaction.Inner
            If _Parameters.Count < intPlaceholders Then
                cmd.Dispose()
                Throw New InvalidOperationException("No value given for one or more required parameters.")
            End If
            For i As Integer = 1 To intPlaceholders
                Dim value As Object = _Parameters(i - 1).Value
                ' A parameter left at Nothing is bound as DBNull here, whereas the real
                ' OleDbCommand sends no value for it and Jet then reports that the parameter has
                ' no default value.
                If value Is Nothing Then value = DBNull.Value
                cmd.Parameters.Add(New SqliteParameter("@p" & i.ToString, value))
            Next
            Return cmd
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = CreateInner()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using cmd As SqliteCommand = CreateInner()
                Return OleDbDataReader.AsJetValue(cmd.ExecuteScalar())
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As OleDbDataReader
            Dim cmd As SqliteCommand = CreateInner()
            Return New OleDbDataReader(cmd, cmd.ExecuteReader(behavior And Not CommandBehavior.CloseConnection), behavior, _Connection)
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function

        ''' <summary>
        ''' Does nothing in this stub, whereas the real OleDbCommand.Prepare needs an open
        ''' connection and prepares the statement on the provider.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        ''' <summary>
        ''' Does nothing in this stub, whereas the real Cancel asks the provider to stop a running
        ''' command.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

    End Class

    Public NotInheritable Class OleDbParameter
        Inherits DbParameter

        Private _OleDbType As OleDbType = OleDbType.VarWChar
        Private _Value As Object

        Public Sub New()
        End Sub

        Public Sub New(name As String, value As Object)
            ParameterName = name
            _Value = value
        End Sub

        Public Sub New(name As String, dataType As OleDbType)
            ParameterName = name
            _OleDbType = dataType
        End Sub

        ''' <summary>
        ''' OleDbType and DbType are kept apart in this stub, and CreateInner binds only Value, so
        ''' neither type is used. The real OleDbParameter keeps the two in step, so setting one
        ''' changes the other.
        ''' </summary>
        Public Property OleDbType As OleDbType
            Get
                Return _OleDbType
            End Get
            Set(value As OleDbType)
                _OleDbType = value
            End Set
        End Property

        Public Overrides Property DbType As DbType = DbType.String
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current

        Public Overrides Property Value As Object
            Get
                Return _Value
            End Get
            Set(value As Object)
                _Value = value
            End Set
        End Property

        ''' <summary>
        ''' Always goes back to String here, whereas the real ResetDbType lets the type be inferred
        ''' again from Value.
        ''' </summary>
        Public Overrides Sub ResetDbType()
            DbType = DbType.String
        End Sub

    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly _List As New List(Of OleDbParameter)

        ''' <summary>
        ''' This list takes Nothing and takes a parameter that already belongs to another
        ''' collection, whereas the real collection throws ArgumentNullException or
        ''' ArgumentException for these.
        ''' </summary>
        Public Overloads Function Add(value As OleDbParameter) As OleDbParameter
            _List.Add(value)
            Return value
        End Function

        Public Overrides Function Add(value As Object) As Integer
            _List.Add(CType(value, OleDbParameter))
            Return _List.Count - 1
        End Function

        Public Overloads Function Add(parameterName As String, oleDbType As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, oleDbType))
        End Function

        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

        Public Overrides Sub AddRange(values As Array)
            For Each value As Object In values
                Add(value)
            Next
        End Sub

        Public Overrides Sub Clear()
            _List.Clear()
        End Sub

        Public Overrides Function Contains(value As Object) As Boolean
            Return _List.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(_List, Collections.ICollection).CopyTo(array, index)
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property

        Public Overrides Function GetEnumerator() As Collections.IEnumerator
            Return _List.GetEnumerator()
        End Function

        Public Overrides Function IndexOf(value As Object) As Integer
            Return _List.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return _List.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            _List.Insert(index, CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            _List.Remove(CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(index As Integer)
            _List.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' A name that is not in the list gives index -1, so List throws
        ''' ArgumentOutOfRangeException. The same holds for GetParameter and SetParameter by name.
        ''' The real collection throws IndexOutOfRangeException naming the parameter instead.
        ''' </summary>
        Public Overrides Sub RemoveAt(parameterName As String)
            _List.RemoveAt(IndexOf(parameterName))
        End Sub

        Default Public Shadows Property Item(index As Integer) As OleDbParameter
            Get
                Return _List(index)
            End Get
            Set(value As OleDbParameter)
                _List(index) = value
            End Set
        End Property

        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return _List(index)
        End Function

        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Return _List(IndexOf(parameterName))
        End Function

        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            _List(index) = CType(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            _List(IndexOf(parameterName)) = CType(value, OleDbParameter)
        End Sub

        Public Overrides ReadOnly Property IsFixedSize As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsSynchronized As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _List
            End Get
        End Property

    End Class

    ''' <summary>The OLE DB type codes of the Jet columns and parameters (values as OLE DB numbers them).</summary>
    Public Enum OleDbType
        SmallInt = 2
        [Integer] = 3
        [Single] = 4
        [Double] = 5
        Currency = 6
        [Date] = 7
        [Boolean] = 11
        UnsignedTinyInt = 17
        Guid = 72
        Binary = 128
        WChar = 130
        [Decimal] = 131
        VarChar = 200
        VarWChar = 202
    End Enum

    Public NotInheritable Class OleDbDataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            Me.SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Sub New(selectCommandText As String, selectConnectionString As String)
            Me.SelectCommand = New OleDbCommand(selectCommandText, New OleDbConnection(selectConnectionString))
        End Sub

        Public Shadows Property SelectCommand As OleDbCommand
            Get
                Return CType(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property

    End Class

    ''' <summary>Hands the SQLite reader on; it closes the SQLite command with it, and the connection when asked to.</summary>
    Public NotInheritable Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly _Cmd As SqliteCommand
        Private ReadOnly _Rdr As SqliteDataReader
        Private ReadOnly _Behavior As CommandBehavior
        Private ReadOnly _Connection As OleDbConnection

        Friend Sub New(cmd As SqliteCommand, rdr As SqliteDataReader, behavior As CommandBehavior, cnn As OleDbConnection)
            _Cmd = cmd
            _Rdr = rdr
            _Behavior = behavior
            _Connection = cnn
        End Sub

        Public Overrides Sub Close()
            If Not _Rdr.IsClosed Then
                _Rdr.Close()
                _Cmd.Dispose()
                If (_Behavior And CommandBehavior.CloseConnection) <> 0 Then _Connection.Close()
            End If
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return _Rdr.Depth
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _Rdr.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property VisibleFieldCount As Integer
            Get
                Return _Rdr.VisibleFieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _Rdr.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _Rdr.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _Rdr.RecordsAffected
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            Return _Rdr.Read()
        End Function

        Public Overrides Function NextResult() As Boolean
            Return _Rdr.NextResult()
        End Function

        ''' <summary>
        ''' Returns SQLite's own schema table with only its Long DataType entries changed to
        ''' Integer, so its other columns and flags follow Mono.Data.Sqlite, not Jet.
        ''' </summary>
        Public Overrides Function GetSchemaTable() As DataTable
            Dim dt As DataTable = _Rdr.GetSchemaTable()
            For Each dr As DataRow In dt.Rows
                If dr("DataType") Is GetType(Long) Then dr("DataType") = GetType(Integer)
            Next
            Return dt
        End Function

        Public Overrides Function GetName(ordinal As Integer) As String
            Return _Rdr.GetName(ordinal)
        End Function

        Public Overrides Function GetOrdinal(name As String) As Integer
            Return _Rdr.GetOrdinal(name)
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return _Rdr.GetDataTypeName(ordinal)
        End Function

        ''' <summary>
        ''' Reports Integer for SQLite's 64-bit columns to match Jet's Long type. A stored value
        ''' that does not fit still comes back as Long (see AsJetValue).
        ''' </summary>
        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Dim t As Type = _Rdr.GetFieldType(ordinal)
            Return If(t Is GetType(Long), GetType(Integer), t)
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return AsJetValue(_Rdr.GetValue(ordinal))
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n As Integer = _Rdr.GetValues(values)
            For k As Integer = 0 To n - 1
                values(k) = AsJetValue(values(k))
            Next
            Return n
        End Function

        ''' <summary>Jet's whole numbers are Long (Int32): SQLite's 64-bit integers come back as Int32.</summary>
        Friend Shared Function AsJetValue(value As Object) As Object
            ' 42L comes back as the Integer 42, while 3000000000L is outside Int32 and stays Long.
            If TypeOf value Is Long AndAlso CLng(value) >= Integer.MinValue AndAlso CLng(value) <= Integer.MaxValue Then Return CInt(value)
            Return value
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return _Rdr.IsDBNull(ordinal)
        End Function

        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return _Rdr.GetBoolean(ordinal)
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return _Rdr.GetByte(ordinal)
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return _Rdr.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return _Rdr.GetChar(ordinal)
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return _Rdr.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As DateTime
            Return _Rdr.GetDateTime(ordinal)
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return _Rdr.GetDecimal(ordinal)
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return _Rdr.GetDouble(ordinal)
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return _Rdr.GetFloat(ordinal)
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return _Rdr.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return _Rdr.GetInt16(ordinal)
        End Function

        ''' <summary>
        ''' Converts whatever is stored, so text such as "12" or a Double (rounded) is accepted
        ''' here. The real reader throws InvalidCastException unless the column holds an Int32.
        ''' </summary>
        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return Convert.ToInt32(_Rdr.GetValue(ordinal))
        End Function

        ''' <summary>
        ''' Converts as GetInt32 does, instead of throwing for a column that does not hold an Int64
        ''' as the real reader does.
        ''' </summary>
        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return Convert.ToInt64(_Rdr.GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return _Rdr.GetString(ordinal)
        End Function

        Public Overrides Function GetEnumerator() As Collections.IEnumerator
            Return New DbEnumerator(Me, (_Behavior And CommandBehavior.CloseConnection) <> 0)
        End Function

    End Class

End Namespace
