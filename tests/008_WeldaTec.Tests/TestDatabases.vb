Imports System.Data.SqlClient
Imports System.IO
Imports Mono.Data.Sqlite

''' <summary>
''' The sample Access database (a SQLite file built from the part's db/WeldaTec.sql) and the SQL
''' Server stand-in (SqlServerStandInProcess of the 009 tests), started on a free port with its own data folder.
''' </summary>
Public Class TestDatabases
    Implements IDisposable

    Public Const SaPassword As String = SqlServerStandInProcess.SaPassword

    Public ReadOnly Property WorkDir As String
    Private ReadOnly _StandIn As SqlServerStandInProcess

    Public Sub New(Optional blnWithSqlServer As Boolean = False)
        WorkDir = Path.Combine(Path.GetTempPath(), "WeldaTecTests_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(WorkDir)
        If blnWithSqlServer Then _StandIn = New SqlServerStandInProcess
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return _StandIn.Port
        End Get
    End Property

    Public Shared ReadOnly Property RepoRoot As String
        Get
            Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
            While Not File.Exists(Path.Combine(dir, "ProofsAndAlgorithms.sln"))
                dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Return dir
        End Get
    End Property

    Public Function SqlConnectionString(strDatabase As String) As String
        Return "Server=127.0.0.1," & Port & ";User Id=sa;Password=" & SaPassword & ";Database=" & strDatabase & ";"
    End Function

    ''' <summary>
    ''' Builds an Access database file from the shipped schema and runs the given statements on it.
    ''' </summary>
    Public Function CreateAccessDB(strFileName As String, ParamArray arrSql() As String) As String
        Dim strPath As String = Path.Combine(WorkDir, strFileName)
        Using cnn As New SqliteConnection("Data Source=" & strPath)
            cnn.Open()
            Using cmd As SqliteCommand = cnn.CreateCommand
                cmd.CommandText = File.ReadAllText(Path.Combine(RepoRoot, "008_WeldaTec", "db", "WeldaTec.sql")) & vbLf & String.Join(";" & vbLf, arrSql)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return strPath
    End Function

    ''' <summary>frm_MM shown with the stand-in's server and the sa login typed in, as a user fills them.</summary>
    Public Function ShowMainForm() As frm_MM
        Dim frm As New frm_MM
        frm.Show()
        frm.cboSqlSrvName.Text = "127.0.0.1," & Port.ToString
        frm.txtSqlSrvPort.Text = ""
        frm.txtSqlSrvUser.Text = "sa"
        frm.txtSqlSrvPassword.Text = SaPassword
        Return frm
    End Function

    Public Shared Function AccessScalar(strPath As String, strSql As String) As Object
        Using cnn As New SqliteConnection("Data Source=" & strPath)
            cnn.Open()
            Using cmd As SqliteCommand = cnn.CreateCommand
                cmd.CommandText = strSql
                Return cmd.ExecuteScalar
            End Using
        End Using
    End Function

    Public Function SqlScalar(strDatabase As String, strSql As String) As Object
        Using cnn As New SqlConnection(SqlConnectionString(strDatabase))
            cnn.Open()
            Using cmd As SqlCommand = cnn.CreateCommand
                cmd.CommandText = strSql
                Return cmd.ExecuteScalar
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _StandIn IsNot Nothing Then _StandIn.Dispose()
        Try
            Directory.Delete(WorkDir, True)
        Catch ex As IOException
        End Try
    End Sub

End Class
