Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>A small web server on 127.0.0.1 (free port) that serves the files it is given and notes each request.</summary>
Public Class LocalWebServer
    Implements IDisposable

    ''' <summary>
    ''' Keyed by the unescaped request path with its leading slash, for example
    ''' "/1.01.000/readme.txt"; a missing key gives 404.
    ''' </summary>
    Public ReadOnly Files As New Dictionary(Of String, Byte())
    ''' <summary>
    ''' Holds every request in order of arrival, including those that got 404. It is filled under a
    ''' lock on the list itself.
    ''' </summary>
    Public ReadOnly Requests As New List(Of String)
    Public ReadOnly BaseUrl As String
    Private ReadOnly listener As New HttpListener()

    Public Sub New()
        ' Port 0 lets the system pick a free port; the probe is stopped so that HttpListener can
        ' take that same port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim intPort As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        BaseUrl = "http://127.0.0.1:" & intPort & "/"
        listener.Prefixes.Add(BaseUrl)
        listener.Start()
        ' A background thread, so it cannot keep the test process alive.
        Dim th As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        th.Start()
    End Sub

    Public Sub AddText(strPath As String, strText As String)
        Files(strPath) = Text.Encoding.UTF8.GetBytes(strText)
    End Sub

    ''' <summary>
    ''' Serves one request at a time until the listener stops. GetContext throws once Dispose closes
    ''' the listener, and that ends the loop.
    ''' </summary>
    Private Sub Serve()
        Do While listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = listener.GetContext()
            Catch ex As Exception
                Exit Do
            End Try
            ' Unescaping lets a percent-escaped URL match a key written in plain text.
            Dim strPath As String = Uri.UnescapeDataString(ctx.Request.Url.AbsolutePath)
            SyncLock Requests
                Requests.Add(strPath)
            End SyncLock
            Dim data As Byte() = Nothing
            If Files.TryGetValue(strPath, data) Then
                ctx.Response.StatusCode = 200
                ctx.Response.ContentLength64 = data.Length
                ctx.Response.OutputStream.Write(data, 0, data.Length)
            Else
                ctx.Response.StatusCode = 404
            End If
            ctx.Response.Close()
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub
End Class

''' <summary>Answers each message box that comes up on this thread with the next answer (No when none is left) and keeps its text.</summary>
Public Class MsgBoxAnswerer
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly answers As Queue(Of DialogResult)
    ''' <summary>
    ''' A Windows Forms timer ticks on the thread that created it, so the answerer has to be made on
    ''' the UI thread. Its ticks then run inside the modal loops of the message boxes.
    ''' </summary>
    Private ReadOnly tmr As New Timer With {.Interval = 200}

    Public Sub New(ParamArray answerList As DialogResult())
        answers = New Queue(Of DialogResult)(answerList)
        AddHandler tmr.Tick, AddressOf Answer
        tmr.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        ' The list is copied first because setting DialogResult closes a box, which changes
        ' OpenForms during the loop.
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            ' The Visible check skips a box that is closing but still listed, so no box is
            ' answered twice.
            If frm.GetType().Name = "MessageBoxForm" AndAlso frm.Visible Then
                ' Mono's message box keeps its text in a private field.
                Dim fld = frm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                ' Falls back to the window title when the private field is not there.
                Texts.Add(If(fld Is Nothing, frm.Text, CStr(fld.GetValue(frm))))
                ' Setting DialogResult on a modal form closes it with that result; once the queue
                ' is empty, the answer is No.
                frm.DialogResult = If(answers.Count > 0, answers.Dequeue(), DialogResult.No)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmr.Stop()
        tmr.Dispose()
    End Sub
End Class

''' <summary>Keeps a registry key as it was before a test and puts it back afterwards.</summary>
Public Class RegistryKeySnapshot
    Implements IDisposable

    Private ReadOnly root As RegistryKey
    Private ReadOnly strSubKey As String
    ''' <summary>
    ''' Nothing when the key was absent at construction; Dispose then deletes the whole key again.
    ''' </summary>
    Private ReadOnly values As Dictionary(Of String, Object)

    Public Sub New(rootKey As RegistryKey, strSubKeyPath As String)
        root = rootKey
        strSubKey = strSubKeyPath
        ' OpenSubKey gives Nothing for a missing key, and that leaves values as Nothing.
        Using k As RegistryKey = root.OpenSubKey(strSubKey)
            If k IsNot Nothing Then values = k.GetValueNames().ToDictionary(Function(n) n, Function(n) k.GetValue(n))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If values Is Nothing Then
            ' The throw flag False means no error when the test never created the key.
            root.DeleteSubKeyTree(strSubKey, False)
        Else
            Using k As RegistryKey = root.CreateSubKey(strSubKey)
                ' Values added during the test are deleted; ToList copies the names before any
                ' deletion. Subkeys are not touched.
                For Each strName In k.GetValueNames().Except(values.Keys).ToList()
                    k.DeleteValue(strName)
                Next
                For Each kv In values
                    k.SetValue(kv.Key, kv.Value)
                Next
            End Using
        End If
    End Sub
End Class
