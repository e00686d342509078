' Stand-in for System.Data.OleDb with the Jet 4.0 provider (Microsoft Access databases). Mono's
' OleDb classes cannot be used (they throw when constructed), so these classes take the Jet
' connection string, open the file named by "Data Source" as a SQLite database through
' Mono.Data.Sqlite and hand the translated Jet SQL on to it. The database password and the share
' mode are not used (SQLite files have none). Only the members the parts call are here.
Imports System.Data.Common
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbConnection
        Inherits DbConnection

        Private _ConnectionString As String = ""
        Private _Inner As SqliteConnection

        Shared Sub New()
            JetSql.RegisterFunctions()
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _ConnectionString
            End Get
            Set(value As String)
                If State <> ConnectionState.Closed Then Throw New InvalidOperationException("The connection is open.")
                _ConnectionString = If(value, "")
            End Set
        End Property

        Private Function GetPart(strKey As String) As String
            Dim csb As New DbConnectionStringBuilder
            csb.ConnectionString = _ConnectionString
            Dim value As Object = Nothing
            If csb.TryGetValue(strKey, value) Then Return CStr(value)
            Return ""
        End Function

        Public ReadOnly Property Provider As String
            Get
                ' The Provider value is only read back, and Open never checks it, so any provider
                ' name opens the file. The real class fails when the provider is not registered.
                Return GetPart("Provider")
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return GetPart("Data Source")
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                If _Inner Is Nothing Then Return ConnectionState.Closed
                Return _Inner.State
            End Get
        End Property

        Friend ReadOnly Property Inner As SqliteConnection
            Get
                If _Inner Is Nothing OrElse _Inner.State <> ConnectionState.Open Then Throw New InvalidOperationException("The connection is not open.")
                Return _Inner
            End Get
        End Property

        ''' <summary>Like Jet, opening fails when the file is missing or is no database.</summary>
        Public Overrides Sub Open()
            If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection is already open.")
            Dim strFile As String = DataSource
            If String.IsNullOrEmpty(strFile) OrElse Not File.Exists(strFile) Then
                ' The real Jet provider reports a missing file as an OleDbException with this
                ' message, not as a FileNotFoundException.
                Throw New FileNotFoundException("Could not find file '" & strFile & "'.", strFile)
            End If
            Dim cnn As New SqliteConnection("Data Source=" & strFile & ";Version=3;Pooling=False")
            cnn.Open()
            Try
                Using cmd As SqliteCommand = cnn.CreateCommand
                    cmd.CommandText = "SELECT COUNT(*) FROM sqlite_master"
                    cmd.ExecuteScalar()
                End Using
            Catch
                cnn.Dispose()
                Throw
            End Try
            _Inner = cnn
            OnStateChange(New StateChangeEventArgs(ConnectionState.Closed, ConnectionState.Open))
        End Sub

        Public Overrides Sub Close()
            If _Inner IsNot Nothing Then
                _Inner.Dispose()
                _Inner = Nothing
                OnStateChange(New StateChangeEventArgs(ConnectionState.Open, ConnectionState.Closed))
            End If
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException("An Access database has no other databases.")
        End Sub

        Public Shadows Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function

        Public Shadows Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Me, Inner.BeginTransaction())
        End Function

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return New OleDbTransaction(Me, Inner.BeginTransaction(isolationLevel))
        End Function

        ''' <summary>Answers the schema rowsets from SQLite's catalog; restrictions are catalog, schema, table, ...</summary>
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            Return OleDbSchema.GetTable(Me, schema, restrictions)
        End Function

        Public Overrides Function GetSchema() As DataTable
            ' With no name this stub answers the Tables collection, whereas the real GetSchema()
            ' returns the MetaDataCollections list.
            Return GetSchema("Tables", Nothing)
        End Function

        Public Overrides Function GetSchema(collectionName As String) As DataTable
            Return GetSchema(collectionName, Nothing)
        End Function

        Public Overrides Function GetSchema(collectionName As String, restrictionValues As String()) As DataTable
            ' Only Tables, Columns, Primary_Keys and Foreign_Keys are known here, and any other
            ' name throws ArgumentException, though the real provider offers more collections.
            Return OleDbSchema.GetTable(Me, OleDbSchemaGuid.FromName(collectionName), restrictionValues)
        End Function

    End Class

    Public NotInheritable Class OleDbTransaction
        Inherits DbTransaction

        Private ReadOnly _Connection As OleDbConnection
        Friend ReadOnly Inner As SqliteTransaction

        Friend Sub New(cnn As OleDbConnection, tx As SqliteTransaction)
            _Connection = cnn
            Inner = tx
        End Sub

        Public Shadows ReadOnly Property Connection As OleDbConnection
            Get
                Return _Connection
            End Get
        End Property

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return _Connection
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Inner.IsolationLevel
            End Get
        End Property

        Public Overrides Sub Commit()
            Inner.Commit()
        End Sub

        Public Overrides Sub Rollback()
            Inner.Rollback()
        End Sub

    End Class

    ''' <summary>
    ''' The OleDb provider factory. On Mono, DbProviderFactories.GetFactory("System.Data.OleDb") keeps
    ''' answering with System.Data's own factory (an app.config entry for that name is not taken), so a
    ''' caller that needs this one names OleDbFactory.Instance.
    ''' </summary>
    Public NotInheritable Class OleDbFactory
        Inherits DbProviderFactory

        Public Shared ReadOnly Instance As New OleDbFactory

        Public Overrides Function CreateConnection() As DbConnection
            Return New OleDbConnection
        End Function

        Public Overrides Function CreateCommand() As DbCommand
            Return New OleDbCommand
        End Function

        Public Overrides Function CreateParameter() As DbParameter
            Return New OleDbParameter
        End Function

        Public Overrides Function CreateDataAdapter() As DbDataAdapter
            Return New OleDbDataAdapter
        End Function

    End Class

End Namespace
