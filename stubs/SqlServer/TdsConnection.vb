' Part of the SQL Server stand-in: one client connection speaking TDS 7.4 (packets, prelogin,
' login, SQL batch, RPC, transaction manager requests, bulk load, attention).
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Namespace SqlServerStandIn

    Friend Class TdsConnection

        Private Const PktBatch As Byte = 1
        Private Const PktRpc As Byte = 3
        Private Const PktReply As Byte = 4
        Private Const PktAttention As Byte = 6
        Private Const PktBulk As Byte = 7
        Private Const PktTransMgr As Byte = 14
        Private Const PktLogin7 As Byte = 16
        Private Const PktPrelogin As Byte = 18

        Private ReadOnly _client As TcpClient
        Private ReadOnly _stream As NetworkStream
        Private ReadOnly _catalog As ServerCatalog
        Private ReadOnly _spid As Integer
        Private _packetSize As Integer = 4096
        Private _session As SqlSession

        Public Sub New(client As TcpClient, catalog As ServerCatalog, spid As Integer)
            _client = client
            _stream = client.GetStream()
            _catalog = catalog
            _spid = spid
        End Sub

        Public Sub Run()
            Try
                Do
                    Dim type As Byte, status As Byte
                    Dim msg As Byte() = ReadMessage(type, status)
                    If msg Is Nothing Then Exit Do
                    ServerLog.Write("spid " & _spid & " packet type " & type & " status " & status & " len " & msg.Length)
                    If _session IsNot Nothing AndAlso (status And &H18) <> 0 Then _session.ResetConnection()
                    Select Case type
                        Case PktPrelogin : HandlePrelogin(msg)
                        Case PktLogin7 : If Not HandleLogin(msg) Then Exit Do
                        Case PktBatch : HandleBatch(msg)
                        Case PktRpc : HandleRpc(msg)
                        Case PktTransMgr : HandleTransMgr(msg)
                        Case PktBulk : HandleBulk(msg)
                        Case PktAttention
                            ' The reply acknowledges the attention but cancels nothing, because
                            ' each request is finished before the next message is read; SQL Server
                            ' stops the running request.
                            Dim w As New TdsWriter()
                            w.WriteDone(TdsWriter.DoneAttn, 0, 0)
                            Send(w)
                        Case Else
                            ServerLog.Write("unsupported packet type " & type)
                            Exit Do
                    End Select
                Loop
            Catch ex As IOException
            Catch ex As Exception
                ServerLog.Write("spid " & _spid & " connection error: " & ex.ToString())
            Finally
                If _session IsNot Nothing Then _session.Close()
                _client.Close()
            End Try
        End Sub

#Region "Packets"

        Private Function ReadExact(buf As Byte(), count As Integer) As Boolean
            Dim off As Integer = 0
            While off < count
                Dim n As Integer = _stream.Read(buf, off, count - off)
                If n <= 0 Then Return False
                off += n
            End While
            Return True
        End Function

        Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
            Dim ms As New MemoryStream()
            Dim header(7) As Byte
            Dim first As Boolean = True
            Do
                If Not ReadExact(header, 8) Then Return Nothing
                If first Then
                    type = header(0)
                    status = header(1)
                    first = False
                End If
                Dim len As Integer = (CInt(header(2)) << 8) Or header(3)
                Dim body(len - 9) As Byte
                If len > 8 AndAlso Not ReadExact(body, len - 8) Then Return Nothing
                ms.Write(body, 0, len - 8)
                If (header(1) And 1) <> 0 Then Exit Do
            Loop
            Return ms.ToArray()
        End Function

        Private Sub Send(w As TdsWriter)
            SendMessage(PktReply, w.ToArray())
        End Sub

        Private Sub SendMessage(type As Byte, data As Byte())
            Dim maxBody As Integer = _packetSize - 8
            Dim off As Integer = 0
            Dim packetId As Integer = 1
            Do
                Dim n As Integer = Math.Min(maxBody, data.Length - off)
                Dim last As Boolean = (off + n >= data.Length)
                Dim pkt(n + 7) As Byte
                pkt(0) = type
                pkt(1) = CByte(If(last, 1, 0))
                pkt(2) = CByte((n + 8) >> 8)
                pkt(3) = CByte((n + 8) And &HFF)
                pkt(4) = CByte((_spid >> 8) And &HFF)
                pkt(5) = CByte(_spid And &HFF)
                pkt(6) = CByte(packetId And &HFF)
                pkt(7) = 0
                Buffer.BlockCopy(data, off, pkt, 8, n)
                _stream.Write(pkt, 0, pkt.Length)
                off += n
                packetId += 1
                If last Then Exit Do
            Loop
            _stream.Flush()
        End Sub

#End Region

#Region "Prelogin and login"

        Private Sub HandlePrelogin(msg As Byte())
            ' Options: 0 VERSION, 1 ENCRYPTION (2 = not supported), 2 INSTOPT, 3 THREADID, 4 MARS.
            Dim opts As New List(Of KeyValuePair(Of Byte, Byte()))
            opts.Add(New KeyValuePair(Of Byte, Byte())(0, New Byte() {15, 0, 7, 208, 0, 0}))
            ' Encryption is always answered with 2 (not supported), whatever the client asked, so
            ' no TLS handshake follows; SQL Server negotiates encryption, and a client that
            ' requires encryption cannot connect to this stub.
            opts.Add(New KeyValuePair(Of Byte, Byte())(1, New Byte() {2}))
            opts.Add(New KeyValuePair(Of Byte, Byte())(2, New Byte() {0}))
            opts.Add(New KeyValuePair(Of Byte, Byte())(3, New Byte() {}))
            opts.Add(New KeyValuePair(Of Byte, Byte())(4, New Byte() {0}))
            Dim headerLen As Integer = opts.Count * 5 + 1
            Dim ms As New MemoryStream()
            Dim offset As Integer = headerLen
            For Each o In opts
                ms.WriteByte(o.Key)
                ms.WriteByte(CByte(offset >> 8)) : ms.WriteByte(CByte(offset And &HFF))
                ms.WriteByte(CByte(o.Value.Length >> 8)) : ms.WriteByte(CByte(o.Value.Length And &HFF))
                offset += o.Value.Length
            Next
            ms.WriteByte(&HFF)
            For Each o In opts
                ms.Write(o.Value, 0, o.Value.Length)
            Next
            SendMessage(PktReply, ms.ToArray())
        End Sub

        Private Shared Function LoginString(msg As Byte(), pos As Integer) As String
            Dim off As Integer = BitConverter.ToUInt16(msg, pos)
            Dim cch As Integer = BitConverter.ToUInt16(msg, pos + 2)
            If cch = 0 Then Return ""
            Return Encoding.Unicode.GetString(msg, off, cch * 2)
        End Function

        Private Shared Function LoginPassword(msg As Byte(), pos As Integer) As String
            Dim off As Integer = BitConverter.ToUInt16(msg, pos)
            Dim cch As Integer = BitConverter.ToUInt16(msg, pos + 2)
            Dim b(cch * 2 - 1) As Byte
            For i As Integer = 0 To b.Length - 1
                Dim x As Integer = msg(off + i) Xor &HA5
                b(i) = CByte(((x And &HF) << 4) Or (x >> 4))
            Next
            Return Encoding.Unicode.GetString(b)
        End Function

        Private Function HandleLogin(msg As Byte()) As Boolean
            Dim requestedPacketSize As Integer = BitConverter.ToInt32(msg, 8)
            Dim userName As String = LoginString(msg, 40)
            Dim password As String = LoginPassword(msg, 44)
            Dim appName As String = LoginString(msg, 48)
            Dim database As String = LoginString(msg, 68)
            ServerLog.Write("login user=" & userName & " app=" & appName & " db=" & database & " packetsize=" & requestedPacketSize)

            Dim w As New TdsWriter()
            Dim login As LoginInfo = _catalog.CheckLogin(userName, password)
            If login Is Nothing Then
                w.WriteError(18456, 1, 14, "Login failed for user '" & userName & "'.")
                w.WriteDone(TdsWriter.DoneError, 0, 0)
                Send(w)
                Return False
            End If
            If database = "" Then database = login.DefaultDatabase
            If Not _catalog.DatabaseExists(database) Then
                w.WriteError(4060, 1, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
                w.WriteError(18456, 1, 14, "Login failed for user '" & userName & "'.")
                w.WriteDone(TdsWriter.DoneError, 0, 0)
                Send(w)
                Return False
            End If
            _session = New SqlSession(_catalog, login, _spid)
            _session.UseDatabase(database)
            _session.InitialDatabase = _session.CurrentDatabase

            If requestedPacketSize >= 512 AndAlso requestedPacketSize <= 32767 Then _packetSize = requestedPacketSize
            w.WriteEnvChange(1, _session.CurrentDatabase, "master")
            w.WriteInfo(5701, 2, 0, "Changed database context to '" & _session.CurrentDatabase & "'.")
            w.WriteEnvChangeBytes(7, TdsWriter.DefaultCollation, New Byte() {})
            ' The language is always reported as us_english, whatever the login asked for; SQL
            ' Server switches to the requested language.
            w.WriteEnvChange(2, "us_english", "")
            w.WriteInfo(5703, 1, 0, "Changed language setting to us_english.")
            w.WriteLoginAck("Microsoft SQL Server", &H74000004UI, New Byte() {15, 0, 7, 208})
            w.WriteEnvChange(4, _packetSize.ToString(), "4096")
            w.WriteDone(0, 0, 0)
            Send(w)
            Return True
        End Function

#End Region

#Region "Requests"

        Private Shared Function SkipAllHeaders(msg As Byte()) As Integer
            If msg.Length < 4 Then Return 0
            Dim total As Integer = BitConverter.ToInt32(msg, 0)
            ' A request without ALL_HEADERS starts directly with text or a procedure name.
            If total < 4 OrElse total > msg.Length Then Return 0
            Return total
        End Function

        Private Sub HandleBatch(msg As Byte())
            Dim start As Integer = SkipAllHeaders(msg)
            Dim text As String = Encoding.Unicode.GetString(msg, start, msg.Length - start)
            ServerLog.Write("batch: " & text)
            Dim w As New TdsWriter()
            Dim results As List(Of StatementResult) = _session.ExecuteBatch(text, Nothing)
            WriteResults(w, results, False)
            Send(w)
        End Sub

        Private Sub HandleRpc(msg As Byte())
            Dim r As New TdsReader(msg, SkipAllHeaders(msg))
            Dim w As New TdsWriter()
            Do While r.Position < msg.Length
                Dim nameLen As Integer = r.ReadUInt16()
                Dim procName As String
                If nameLen = &HFFFF Then
                    Dim procId As Integer = r.ReadUInt16()
                    Select Case procId
                        Case 10 : procName = "sp_executesql"
                        Case 11 : procName = "sp_prepare"
                        Case 12 : procName = "sp_execute"
                        Case 13 : procName = "sp_prepexec"
                        Case 15 : procName = "sp_unprepare"
                        Case Else : procName = "proc#" & procId
                    End Select
                Else
                    procName = r.ReadUnicode(nameLen)
                End If
                r.ReadUInt16() ' option flags
                Dim params As New List(Of RpcParam)
                Do While r.Position < msg.Length
                    Dim b As Byte = r.PeekByte()
                    If b = &H80 OrElse b = &HFF OrElse b = &HFE Then
                        r.ReadByte()
                        Exit Do
                    End If
                    Dim p As New RpcParam()
                    p.Name = r.ReadBVarchar()
                    p.Status = r.ReadByte()
                    p.Type = TdsTypeInfo.Read(r, False)
                    p.Value = p.Type.ReadValue(r)
                    params.Add(p)
                Loop
                ServerLog.Write("rpc " & procName & " " & String.Join(", ", params.Select(Function(x) x.Name & "=" & Convert.ToString(x.Value))))
                Dim results As List(Of StatementResult) = _session.ExecuteRpc(procName, params)
                WriteResults(w, results, True)
                Dim failed As Boolean = results.Any(Function(x) x.ErrorNumber <> 0)
                For Each p In params.Where(Function(x) (x.Status And 1) <> 0)
                    w.WriteReturnValue(p)
                Next
                w.WriteReturnStatus(If(failed, -6, 0))
                w.WriteDoneProc(If(failed, TdsWriter.DoneError, 0) Or If(r.Position < msg.Length, TdsWriter.DoneMore, 0), 0, 0)
            Loop
            Send(w)
        End Sub

        Private Sub HandleTransMgr(msg As Byte())
            Dim r As New TdsReader(msg, SkipAllHeaders(msg))
            Dim req As Integer = r.ReadUInt16()
            Dim w As New TdsWriter()
            ServerLog.Write("transaction manager request " & req)
            Select Case req
                Case 5 ' begin
                    _session.BeginTransaction()
                    w.WriteEnvChangeBytes(8, BitConverter.GetBytes(_session.TransactionId), New Byte() {})
                Case 7, 8 ' commit, rollback
                    Dim old As Long = _session.TransactionId
                    If req = 7 Then _session.CommitTransaction() Else _session.RollbackTransaction()
                    w.WriteEnvChangeBytes(If(req = 7, CByte(9), CByte(10)), New Byte() {}, BitConverter.GetBytes(old))
                    ' A commit or rollback with the begin flag set opens the next transaction.
                    If r.Position + 1 < msg.Length Then
                        r.ReadBVarchar()
                        If r.Position < msg.Length AndAlso (r.ReadByte() And 1) <> 0 Then
                            _session.BeginTransaction()
                            w.WriteEnvChangeBytes(8, BitConverter.GetBytes(_session.TransactionId), New Byte() {})
                        End If
                    End If
                Case Else
                    ' save point and the distributed transaction requests succeed with nothing to do
            End Select
            w.WriteDone(0, 0, 0)
            Send(w)
        End Sub

        Private Sub HandleBulk(msg As Byte())
            Dim r As New TdsReader(msg, 0)
            Dim w As New TdsWriter()
            Dim result As StatementResult
            Try
                If r.ReadByte() <> &H81 Then Throw New SqlError(4815, "Received an invalid column length from the bcp client.")
                Dim cnt As Integer = r.ReadUInt16()
                Dim cols As New List(Of TdsTypeInfo)
                Dim names As New List(Of String)
                For i As Integer = 0 To cnt - 1
                    r.ReadUInt32() ' user type
                    r.ReadUInt16() ' flags
                    Dim t As TdsTypeInfo = TdsTypeInfo.Read(r, True)
                    cols.Add(t)
                    names.Add(r.ReadBVarchar())
                Next
                Dim rows As New List(Of Object())
                Do While r.Position < msg.Length
                    Dim tok As Byte = r.ReadByte()
                    If tok = &HD1 Then
                        Dim row(cnt - 1) As Object
                        For i As Integer = 0 To cnt - 1
                            row(i) = cols(i).ReadValue(r)
                        Next
                        rows.Add(row)
                    Else
                        Exit Do ' DONE
                    End If
                Loop
                ServerLog.Write("bulk load: " & rows.Count & " rows, columns " & String.Join(",", names))
                result = _session.ExecuteBulkLoad(names, rows)
            Catch ex As SqlError
                result = StatementResult.FromError(ex)
            End Try
            WriteResults(w, New List(Of StatementResult) From {result}, False)
            Send(w)
        End Sub

        Private Sub WriteResults(w As TdsWriter, results As List(Of StatementResult), inProc As Boolean)
            If results.Count = 0 Then
                If inProc Then Return
                w.WriteDone(0, 0, 0)
                Return
            End If
            For i As Integer = 0 To results.Count - 1
                Dim res As StatementResult = results(i)
                Dim more As Integer = If(i < results.Count - 1, TdsWriter.DoneMore, 0)
                If inProc Then more = TdsWriter.DoneMore
                For Each env In res.EnvChanges
                    w.WriteEnvChange(1, env.Key, env.Value)
                    w.WriteInfo(5701, 2, 0, "Changed database context to '" & env.Key & "'.")
                Next
                If res.ErrorNumber <> 0 Then
                    w.WriteError(res.ErrorNumber, 1, res.ErrorClass, res.ErrorMessage)
                    w.WriteDoneKind(inProc, more Or TdsWriter.DoneError, res.CurCmd, 0)
                    Continue For
                End If
                If res.Columns IsNot Nothing Then
                    w.WriteColMetadata(res.Columns)
                    If res.BrowseInfo Then w.WriteBrowseInfo(res.Columns)
                    For Each row In res.Rows
                        w.WriteRow(res.Columns, row)
                    Next
                End If
                Dim status As Integer = more
                If res.RowCount >= 0 Then status = status Or TdsWriter.DoneCount
                w.WriteDoneKind(inProc, status, res.CurCmd, Math.Max(res.RowCount, 0))
            Next
        End Sub

#End Region

    End Class

    Friend Class RpcParam
        Public Name As String
        Public Status As Byte
        Public Type As TdsTypeInfo
        Public Value As Object
    End Class

End Namespace
