' The stand-in's SQL Server Browser (SSRP over UDP, as SQL Server's Browser service answers it):
' on 127.0.0.1 at the port given with --browser-port it answers the discovery requests
' CLNT_BCAST_EX (0x02) and CLNT_UCAST_EX (0x03) with SVR_RESP (0x05, the length in 2 bytes
' little-endian, then "ServerName;...;InstanceName;...;IsClustered;No;Version;...;tcp;PORT;;")
' for its one instance: the machine name, the default instance MSSQLSERVER, the version it
' reports in SERVERPROPERTY and the TCP port it listens on.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Namespace SqlServerStandIn

    Friend Class SqlBrowser

        Private ReadOnly _udp As UdpClient
        Private ReadOnly _resp As Byte()

        Public Sub New(udpPort As Integer, tcpPort As Integer)
            _udp = New UdpClient(New IPEndPoint(IPAddress.Loopback, udpPort))
            Dim data As Byte() = Encoding.Default.GetBytes("ServerName;" & Environment.MachineName & ";InstanceName;MSSQLSERVER;IsClustered;No;Version;15.0.2000.5;tcp;" & tcpPort & ";;")
            ReDim _resp(data.Length + 2)
            _resp(0) = &H5
            _resp(1) = CByte(data.Length And &HFF)
            _resp(2) = CByte(data.Length >> 8)
            data.CopyTo(_resp, 3)
        End Sub

        Public Sub Run()
            Do
                Dim client As New IPEndPoint(IPAddress.Any, 0)
                Dim req As Byte() = _udp.Receive(client)
                ServerLog.Write("SSRP request 0x" & If(req.Length > 0, req(0).ToString("X2"), "") & " from " & client.ToString())
                If req.Length > 0 AndAlso (req(0) = &H2 OrElse req(0) = &H3) Then
                    _udp.Send(_resp, _resp.Length, client)
                End If
            Loop
        End Sub

    End Class

End Namespace
