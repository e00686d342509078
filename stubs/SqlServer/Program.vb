' Stand-in for Microsoft SQL Server (no SQL Server runs on these machines).
' A console program that listens on 127.0.0.1 and speaks the part of the TDS protocol that
' Mono's System.Data.SqlClient uses: prelogin without encryption, login with SQL authentication,
' SQL batches, RPC (sp_executesql and the system procedures the parts call), transactions and
' bulk load (SqlBulkCopy). Each database is a SQLite file in the data folder (Mono.Data.Sqlite);
' "master" holds the catalog of databases and logins. T-SQL is handed on to SQLite with only
' what the parts' own SQL needs (see SqlTranslator.vb).
'
' Start: mono SqlServerStandIn.exe --port N --data DIR [--sa-password PWD] [--browser-port U]
'   --sa-password sets the password of the login "sa" (created on the first start).
'   --browser-port answers the instance search (SSRP, SqlBrowser.vb) on UDP port U.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace SqlServerStandIn

    Public Module Program

        Public Function Main(args As String()) As Integer
            Dim port As Integer = 0
            Dim dataDir As String = ""
            Dim saPwd As String = Nothing
            Dim browserPort As Integer = 0
            Dim i As Integer = 0
            While i < args.Length
                Select Case args(i).ToLowerInvariant()
                    Case "--port" : i += 1 : port = Integer.Parse(args(i))
                    Case "--data" : i += 1 : dataDir = args(i)
                    Case "--sa-password" : i += 1 : saPwd = args(i)
                    Case "--browser-port" : i += 1 : browserPort = Integer.Parse(args(i))
                    Case "--log" : ServerLog.Enabled = True
                    Case Else
                        Console.Error.WriteLine("unknown option: " & args(i))
                        Return 2
                End Select
                i += 1
            End While
            If port <= 0 OrElse dataDir = "" Then
                Console.Error.WriteLine("usage: SqlServerStandIn.exe --port N --data DIR [--sa-password PWD] [--browser-port U] [--log]")
                Return 2
            End If

            IO.Directory.CreateDirectory(dataDir)
            Dim catalog As New ServerCatalog(IO.Path.GetFullPath(dataDir))
            catalog.Init(saPwd)

            If browserPort > 0 Then
                Dim browser As New Thread(AddressOf New SqlBrowser(browserPort, port).Run)
                browser.IsBackground = True
                browser.Start()
                Console.WriteLine("SQL Server Browser (SSRP) on 127.0.0.1 UDP " & browserPort)
            End If
            Dim listener As New TcpListener(IPAddress.Loopback, port)
            listener.Start()
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & port & ", data " & catalog.DataDir)
            Dim spid As Integer = 50
            Do
                Dim client As TcpClient = listener.AcceptTcpClient()
                spid += 1
                Dim conn As New TdsConnection(client, catalog, spid)
                Dim t As New Thread(AddressOf conn.Run)
                t.IsBackground = True
                t.Start()
            Loop
        End Function

    End Module

    Friend Module ServerLog
        Public Enabled As Boolean

        Public Sub Write(text As String)
            If Enabled Then
                SyncLock GetType(ServerLog)
                    Console.WriteLine(Date.Now.ToString("HH:mm:ss.fff") & " " & text)
                End SyncLock
            End If
        End Sub
    End Module

End Namespace
