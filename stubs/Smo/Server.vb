' Stand-in for SQL Server Management Objects (SMO), Microsoft.SqlServer.Management.Smo: the
' Server members that 008_WeldaTec calls. Each information property asks the server with T-SQL
' (SERVERPROPERTY, @@LANGUAGE, sys.dm_server_services) over the wrapped SqlConnection.
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Common

Namespace Global.Microsoft.SqlServer.Management.Smo

    Public Class Server

        Public Sub New(serverConnection As ServerConnection)
            Me.ConnectionContext = serverConnection
            Me.Information = New Information(Me)
        End Sub

        Public ReadOnly Property ConnectionContext As ServerConnection

        Public ReadOnly Property Information As Information

        ''' <summary>
        ''' Every property read sends its query to the server again, while SMO loads a property once
        ''' and serves it from its cache afterwards.
        ''' </summary>
        Friend Function GetServerValue(strSql As String) As String
            Dim objVal As Object = ConnectionContext.ExecuteScalar(strSql)
            If objVal Is Nothing Then Return ""
            Return objVal.ToString
        End Function

        Public ReadOnly Property Edition As String
            Get
                Return GetServerValue("SELECT SERVERPROPERTY('Edition')")
            End Get
        End Property

        Public ReadOnly Property NetName As String
            Get
                Return GetServerValue("SELECT SERVERPROPERTY('MachineName')")
            End Get
        End Property

        Public ReadOnly Property ServiceAccount As String
            Get
                Return GetServerValue("SELECT TOP 1 service_account FROM sys.dm_server_services")
            End Get
        End Property

        Public ReadOnly Property DefaultFile As String
            Get
                Return GetServerValue("SELECT SERVERPROPERTY('InstanceDefaultDataPath')")
            End Get
        End Property

        Public ReadOnly Property DefaultLog As String
            Get
                Return GetServerValue("SELECT SERVERPROPERTY('InstanceDefaultLogPath')")
            End Get
        End Property

        Public ReadOnly Property BackupDirectory As String
            Get
                Return GetServerValue("SELECT SERVERPROPERTY('InstanceDefaultBackupPath')")
            End Get
        End Property

        Public ReadOnly Property Language As String
            Get
                Return GetServerValue("SELECT @@LANGUAGE")
            End Get
        End Property

        Public ReadOnly Property Collation As String
            Get
                Return GetServerValue("SELECT SERVERPROPERTY('Collation')")
            End Get
        End Property

        Public ReadOnly Property SqlSortOrderName As String
            Get
                Return GetServerValue("SELECT SERVERPROPERTY('SqlSortOrderName')")
            End Get
        End Property

        ''' <summary>
        ''' True when the connection to the server runs over TCP.
        ''' </summary>
        Public ReadOnly Property TcpEnabled As Boolean
            Get
                Return GetServerValue("SELECT CONNECTIONPROPERTY('net_transport')").Equals("TCP", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>
        ''' Engine edition 5 (SQL Database) and above 5 are Azure engines, the rest stand alone.
        ''' </summary>
        Public ReadOnly Property DatabaseEngineType As DatabaseEngineType
            Get
                Dim intEdition As Integer
                If Not Integer.TryParse(GetServerValue("SELECT SERVERPROPERTY('EngineEdition')"), intEdition) Then Return DatabaseEngineType.Unknown
                If intEdition >= 5 Then Return DatabaseEngineType.SqlAzureDatabase
                Return DatabaseEngineType.Standalone
            End Get
        End Property

        Public ReadOnly Property ServerType As DatabaseEngineType
            Get
                Return DatabaseEngineType
            End Get
        End Property

    End Class

    Public Class Information

        Private ReadOnly _Server As Server

        Friend Sub New(srv As Server)
            _Server = srv
        End Sub

        Public ReadOnly Property VersionString As String
            Get
                Return _Server.GetServerValue("SELECT SERVERPROPERTY('ProductVersion')")
            End Get
        End Property

    End Class

End Namespace
