Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports SQLTools = TeldaRix.clsDataSQLTools

''' <summary>
''' Starts the SQL Server stand-in (stubs/SqlServer, built with the solution) under mono on a free
''' port with an empty data folder and its instance search (SSRP) on a free UDP port, and stops it.
''' </summary>
Public Class SqlServerStandInProcess
    Implements IDisposable

    Public Const SaPassword As String = "Test-sa-1"
    Public ReadOnly Port As Integer
    Public ReadOnly BrowserPort As Integer
    Public ReadOnly DataDir As String
    Private ReadOnly _proc As Process

    Public Sub New()
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(dir, "ProofsAndAlgorithms.sln"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Dim exe As String = Path.Combine(dir, "stubs", "SqlServer", "bin", "Debug", "net48", "SqlServerStandIn.exe")
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Using u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            BrowserPort = CType(u.Client.LocalEndPoint, IPEndPoint).Port
        End Using
        DataDir = Path.Combine(Path.GetTempPath(), "SqlStandIn-" & Guid.NewGuid().ToString("N"))
        _proc = Process.Start(New ProcessStartInfo("mono", """" & exe & """ --port " & Port & " --data """ & DataDir & """ --sa-password " & SaPassword & " --browser-port " & BrowserPort) With {.UseShellExecute = False})
        Dim until As Date = Date.Now.AddSeconds(30)
        Do
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                    Exit Do
                End Using
            Catch ex As SocketException
                If Date.Now > until Then Throw
                Threading.Thread.Sleep(200)
            End Try
        Loop
    End Sub

    ''' <summary>A connection built by 009's CreateCnn, as the parts build it from their settings.</summary>
    Public Function CreateCnn(strDBName As String) As DbConnection
        Return SQLTools.CreateCnn(SQLTools.DBSysEnum.MSSQLServer, "127.0.0.1", strDBName, "sa", SaPassword, False, "$UseDft$", Port)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        SqlConnection.ClearAllPools()
        If Not _proc.HasExited Then _proc.Kill()
        _proc.WaitForExit(5000)
        Try
            Directory.Delete(DataDir, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
