' Stand-in for System.Data.Sql.SqlDataSourceEnumerator, the search for SQL Server instances.
' Mono's class does not work, so this one asks the SQL Server Browser protocol (SSRP, UDP) as
' SQL Server's discovery does: it sends CLNT_BCAST_EX (0x02) to a broadcast address or
' CLNT_UCAST_EX (0x03) to one machine, then builds one row per instance from every SVR_RESP
' answer (0x05, the length in 2 bytes little-endian, then per instance
' "ServerName;S;InstanceName;I;IsClustered;No;Version;V;tcp;PORT;;") that comes in within a
' second. The address and UDP port asked are the environment variable SQLBROWSER_ENDPOINT
' (e.g. "192.168.1.255:1434"); without it this machine, 127.0.0.1:1434.
' Only the members the parts call are here.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Namespace Global.System.Data.Sql

    Public NotInheritable Class SqlDataSourceEnumerator

        Private Const DefaultEndPoint As String = "127.0.0.1:1434"
        Private Const AnswerWaitMs As Integer = 1000

        Public Shared ReadOnly Property Instance As New SqlDataSourceEnumerator

        Private Sub New()
        End Sub

        Public Function GetDataSources() As DataTable
            Dim tbl As New DataTable("SqlDataSources")
            For Each strCol As String In {"ServerName", "InstanceName", "IsClustered", "Version"}
                tbl.Columns.Add(strCol, GetType(String))
            Next
            Dim strEndPoint As String = Environment.GetEnvironmentVariable("SQLBROWSER_ENDPOINT")
            If String.IsNullOrEmpty(strEndPoint) Then strEndPoint = DefaultEndPoint
            Dim intSep As Integer = strEndPoint.LastIndexOf(":"c)
            Dim target As New IPEndPoint(IPAddress.Parse(strEndPoint.Substring(0, intSep)), Integer.Parse(strEndPoint.Substring(intSep + 1)))

            Using udp As New UdpClient()
                udp.EnableBroadcast = True
                udp.Send({If(target.Address.Equals(IPAddress.Broadcast), CByte(&H2), CByte(&H3))}, 1, target)
                Dim dtmUntil As Date = Date.Now.AddMilliseconds(AnswerWaitMs)
                Do
                    Dim intLeft As Integer = CInt((dtmUntil - Date.Now).TotalMilliseconds)
                    If intLeft <= 0 Then Exit Do
                    udp.Client.ReceiveTimeout = intLeft
                    Dim server As New IPEndPoint(IPAddress.Any, 0)
                    Dim bytAnswer As Byte()
                    Try
                        bytAnswer = udp.Receive(server)
                    Catch ex As SocketException
                        Exit Do ' no (further) answer
                    End Try
                    AddInstanceRows(tbl, bytAnswer)
                Loop
            End Using
            Return tbl
        End Function

        Private Shared Sub AddInstanceRows(tbl As DataTable, bytAnswer As Byte())
            If bytAnswer.Length < 3 OrElse bytAnswer(0) <> &H5 Then Return
            Dim intLen As Integer = Math.Min(bytAnswer(1) Or (CInt(bytAnswer(2)) << 8), bytAnswer.Length - 3)
            For Each strInstance As String In Encoding.Default.GetString(bytAnswer, 3, intLen).Split({";;"}, StringSplitOptions.RemoveEmptyEntries)
                Dim arrParts As String() = strInstance.Split(";"c)
                Dim row As DataRow = tbl.NewRow
                For i As Integer = 0 To arrParts.Length - 2 Step 2
                    If tbl.Columns.Contains(arrParts(i)) Then row(arrParts(i)) = arrParts(i + 1)
                Next
                tbl.Rows.Add(row)
            Next
        End Sub

    End Class

End Namespace
