' Wraps one WebClient for COM callers, offering synchronous and asynchronous downloads of files
' and strings, with an optional progress form. Each download starts by clearing the outcome flags.
' A synchronous call sets them in its own Catch block. An asynchronous call returns at once, and
' the Handles methods set the flags when WebClient reports progress or completion. Callers either
' poll the read-only properties or handle the three events. The proxy and text encoding are stored
' on the shared WebClient, so they persist for every later download until changed.
Option Explicit On
Option Strict On

Imports System
Imports System.Net
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<ComClass()>
<ComVisible(True)>
Public Class clsWebClient

    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive this instance's progress and completion
    ''' events.
    ''' </summary>
    Private WithEvents _wc As WebClient

    Private _DownLoadError As Boolean = False
    Private _DownloadedString As String = ""
    ''' <summary>
    ''' Event arguments report 64-bit byte counts, so they are stored as Double and clamped to
    ''' Integer only when read.
    ''' </summary>
    Private _TotalBytesToReceive As Double = 0
    Private _BytesReceived As Double = 0
    Private _ProgressPercentage As Integer = 0
    ''' <summary>
    ''' Set only by the asynchronous completion handlers, so it stays False after DownloadFile or
    ''' DownloadString.
    ''' </summary>
    Private _DownloadCompleted As Boolean = False
    Private _DownloadCancelled As Boolean = False
    ''' <summary>
    ''' Once InitProgresseBar sets this flag, the progress and completion handlers update and close
    ''' _ProgressBarForm.
    ''' </summary>
    Private _ShowProgressBar As Boolean = False
    Private _ProgressBarForm As frmProgressBar = Nothing

    <ComVisible(True)>
    Public ReadOnly Property DownLoadError As Boolean
        Get
            Return _DownLoadError
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property DownloadedString As String
        Get
            Return _DownloadedString
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property TotalBytesToReceive As Integer
        Get
            ' COM callers get a 32-bit Integer, so larger counts are capped, e.g. 3,000,000,000
            ' bytes reads as 2147483647.
            Return CInt(Math.Min(_TotalBytesToReceive, Integer.MaxValue))
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property BytesReceived As Integer
        Get
            Return CInt(Math.Min(_BytesReceived, Integer.MaxValue))
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property ProgressPercentage As Integer
        Get
            Return _ProgressPercentage
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property DownloadCompleted As Boolean
        Get
            Return _DownloadCompleted
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property DownloadCancelled As Boolean
        Get
            Return _DownloadCancelled
        End Get
    End Property

    Public Sub New()
        _wc = New WebClient
        '### Default: no proxy
        SetWebClientProxyMode(ProxyModeEnum.noProxy)
    End Sub

    <ComVisible(False)>
    Public Sub SetWebClientProxy(p As IWebProxy)
        _wc.Proxy = p
    End Sub

    ''' <summary>
    ''' Only the outcome flags are cleared, so byte counts, percentage and DownloadedString keep the
    ''' previous download's values until overwritten.
    ''' </summary>
    Private Sub ResetDownloadState()
        _DownLoadError = False
        _DownloadCompleted = False
        _DownloadCancelled = False
    End Sub


    <ComVisible(True)>
    Public Enum ProxyModeEnum
        ''' <summary>
        ''' These values are seen by COM callers, so changing them breaks existing clients.
        ''' </summary>
        noProxy = 0
        useSettingsFromIE = 1
        useGivenParameters = 2
    End Enum

    ''' <summary>
    ''' CreateProxyObj catches its own errors and returns Nothing, so this Catch only sees a failure
    ''' while assigning the proxy, and True can come back with a Nothing proxy set.
    ''' </summary>
    <ComVisible(True)>
    Public Function SetWebClientProxyMode(intProxyMode As ProxyModeEnum, Optional strProxyAddress As String = "", Optional intProxyPort As Integer = Nothing, Optional strUserName As String = "", Optional strUserPWD As String = "") As Boolean
        Try
            _wc.Proxy = CreateProxyObj(intProxyMode, strProxyAddress, intProxyPort, strUserName, strUserPWD)
            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An Integer parameter defaulting to Nothing receives 0, which the port check below treats as
    ''' "no port".
    ''' </summary>
    Public Shared Function CreateProxyObj(intProxyMode As ProxyModeEnum, Optional strProxyAddress As String = "", Optional intProxyPort As Integer = Nothing, Optional strUserName As String = "", Optional strUserPWD As String = "") As IWebProxy
        Dim p As IWebProxy = Nothing

        Try
            Select Case intProxyMode
                Case ProxyModeEnum.noProxy
                    p = New WebProxy()
                Case ProxyModeEnum.useSettingsFromIE
                    p = WebRequest.GetSystemWebProxy
                Case ProxyModeEnum.useGivenParameters
                    ' An Integer Nothing is 0, so the default port, like a negative port, builds
                    ' the proxy from the address alone.
                    If intProxyPort > 0 Then
                        p = New WebProxy(strProxyAddress, intProxyPort)
                    Else
                        p = New WebProxy(strProxyAddress)
                    End If
                    ' Credentials are attached only for a non-empty user name, so an anonymous
                    ' proxy leaves Credentials untouched.
                    If strUserName.Length > 0 Then
                        Dim myCred As ICredentials
                        ' A password of "$DIALOG$", in any letter case, asks the user for the
                        ' password in a dialog, and the answer replaces the argument.
                        If strUserPWD.Equals("$DIALOG$", StringComparison.OrdinalIgnoreCase) Then
                            Dim objToolsDiv As New clsToolsDiv
                            strUserPWD = objToolsDiv.GetPwdFromDialog("Passort für Proxy-Anmeldung für User: " & strUserName, clsEnums.DialogResultEnum.None)
                        End If
                        myCred = New NetworkCredential(strUserName, strUserPWD)
                        p.Credentials = myCred
                    End If
                Case Else
                    ' Unknown modes show a message and return Nothing, so SetWebClientProxyMode
                    ' then stores a Nothing proxy.
                    MsgBox("Ungültige Angaben für Proxy-Modus!")
                    p = Nothing
            End Select

            Return p
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Blocks the calling thread until the file is written, so no progress events reach a form. The
    ''' optional form is only a wait notice. Failures are routed through DisplayError with
    ''' intExHandlingMode, and False is returned only if that call returns normally.
    ''' </summary>
    <ComVisible(True)>
    Public Function DownloadFile(strURL As String, strLocalFileName As String, Optional blnShowProgressBarAnim As Boolean = False, Optional intExHandlingMode As clsErrHandler.ExHandlingModeEnum = clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow) As Boolean

        Dim animForm As frmProgressBar = Nothing
        ResetDownloadState()

        Try
            If blnShowProgressBarAnim Then
                animForm = New frmProgressBar()
                animForm.Init1(0, 100, 1, "Download", "Download läuft..." & vbCrLf & "Es muss gewartet werden, bis der Download beendet ist! Da der Download synchron ausgeführt wird, ist keine Fortschrittsanzeige möglich.", False, clsEnums.ShowFormMode.show)
                ' Refresh paints the form now, because the UI thread is blocked during the
                ' download and cannot repaint it later.
                animForm.Refresh()
            End If

            _wc.DownloadFile(strURL, strLocalFileName)

            If blnShowProgressBarAnim Then animForm.CloseForm()

            Return True
        Catch ex As Exception
            _DownLoadError = True
            ' The check is needed because the failure may come from creating the form itself,
            ' before animForm is set.
            If animForm IsNot Nothing Then animForm.CloseForm()
            clsErrHandler.DisplayError(ex, "", intExHandlingMode)
            Return False
        End Try

    End Function

    ' ReSharper disable once MemberCanBePrivate.Global
    <ComVisible(True)>
    Public Sub DownloadFileAsync(strURL As String, strLocalFileName As String, Optional blnShowProgressBar As Boolean = False)

        Dim uri As Uri
        ResetDownloadState()

        Try
            uri = New Uri(strURL)

        Catch ex As Exception
            _DownLoadError = True
            clsErrHandler.DisplayError(ex)
            Return
        End Try

        If blnShowProgressBar = True Then InitProgresseBar()

        ' Returns at once. WebClient raises progress and completion events through the
        ' synchronization context of the starting thread when one exists, such as a Windows Forms
        ' UI thread.
        _wc.DownloadFileAsync(uri, strLocalFileName)
    End Sub

    <ComVisible(True)>
    Public Function DownloadString(strURL As String, Optional strEncodingNoOrName As String = "", Optional strRetOnError As String = "$ERROR$", Optional blnShowProgressBarAnim As Boolean = False) As String

        Dim uri As Uri
        Dim animForm As frmProgressBar = Nothing
        ResetDownloadState()

        Try
            If blnShowProgressBarAnim = True Then
                animForm = New frmProgressBar()
                animForm.Init1(0, 100, 1, "Download", "Download läuft..." & vbCrLf & "Es muss gewartet werden, bis der Download beendet ist! Da der Download synchron ausgeführt wird, ist keine Fortschrittsanzeige möglich.", False, clsEnums.ShowFormMode.show)
                animForm.Refresh()
            End If

            ' Its False result is not checked here, so an unknown encoding shows an error and the
            ' download still runs with the WebClient's current encoding.
            SetWebClientEncoding(strEncodingNoOrName)

            uri = New Uri(strURL)

            _DownloadedString = _wc.DownloadString(uri)
            If blnShowProgressBarAnim = True Then animForm.CloseForm()

            Return _DownloadedString

        Catch ex As Exception
            _DownLoadError = True
            If animForm IsNot Nothing Then animForm.CloseForm()
            clsErrHandler.DisplayError(ex)
            Return strRetOnError
        End Try

    End Function

    ' ReSharper disable once MemberCanBePrivate.Global
    <ComVisible(True)>
    Public Sub DownloadStringAsync(strURL As String, Optional strEncodingNoOrName As String = "", Optional blnShowProgressBar As Boolean = False)

        Dim uri As Uri
        ResetDownloadState()

        ' Unlike DownloadString, an unknown encoding stops the call before anything starts, with
        ' DownLoadError left False.
        If SetWebClientEncoding(strEncodingNoOrName) = False Then Return

        Try
            uri = New Uri(strURL)
        Catch ex As Exception
            _DownLoadError = True
            clsErrHandler.DisplayError(ex)
            Return
        End Try

        If blnShowProgressBar = True Then InitProgresseBar()

        _wc.DownloadStringAsync(uri)

    End Sub

    ''' <summary>
    ''' The completion handler still runs afterwards, with Cancelled set True.
    ''' </summary>
    <ComVisible(True)>
    Public Sub CancleAsyncDownload()
        _wc.CancelAsync()
    End Sub

    ''' <summary>
    ''' Copies the counts for polling, raises the clamped COM event, then updates the form. Dividing
    ''' by 1048576 (2^20) gives megabytes, e.g. 5242880 of 10485760 bytes shows "5.00 / 10.00 MB".
    ''' </summary>
    Private Sub _wc_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles _wc.DownloadProgressChanged
        _TotalBytesToReceive = e.TotalBytesToReceive
        _BytesReceived = e.BytesReceived
        _ProgressPercentage = e.ProgressPercentage

        RaiseEvent DownloadProgressChanged(e.ProgressPercentage, CInt(Math.Min(e.BytesReceived, Integer.MaxValue)), CInt(Math.Min(e.TotalBytesToReceive, Integer.MaxValue)))

        If _ShowProgressBar = True Then
            _ProgressBarForm.pgb1.Value = e.ProgressPercentage
            _ProgressBarForm.lblValueInfoText1.Text = (e.BytesReceived / 1048576).ToString("0.00") & " / " & (e.TotalBytesToReceive / 1048576).ToString("0.00") & " MB"
            ' The form's cancel flag is only checked here, so a cancel click takes effect when the
            ' next progress event arrives.
            If _ProgressBarForm.CancelIndicator = True Then CancleAsyncDownload()
        End If
    End Sub


    Private Sub _wc_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles _wc.DownloadFileCompleted
        ' The flags are set before the event is raised, so handlers of AsyncDownloadFileCompleted
        ' already see the final state.
        _DownloadCompleted = True
        _DownloadCancelled = e.Cancelled
        If IsNothing(e.Error) = False Then
            _DownLoadError = True
            clsErrHandler.DisplayError(e.Error)
        End If
        RaiseEvent AsyncDownloadFileCompleted(e.Cancelled)

        If _ShowProgressBar = True Then CloseProgressBar()
    End Sub

    Private Sub _wc_DownloadStringCompleted(sender As Object, e As System.Net.DownloadStringCompletedEventArgs) Handles _wc.DownloadStringCompleted
        Dim strResult As String = ""
        ' Reading e.Result throws when the operation failed or was cancelled, so in those cases an
        ' empty string is reported instead.
        If IsNothing(e.Error) AndAlso Not e.Cancelled Then strResult = e.Result
        _DownloadedString = strResult
        _DownloadCompleted = True
        _DownloadCancelled = e.Cancelled
        If IsNothing(e.Error) = False Then
            _DownLoadError = True
            clsErrHandler.DisplayError(e.Error)
        End If

        RaiseEvent AsyncDownloadStringCompledet(e.Cancelled, strResult)

        If _ShowProgressBar = True Then CloseProgressBar()
    End Sub

    ''' <summary>
    ''' An empty argument leaves the current encoding unchanged and returns True. An unknown name
    ''' shows an error, returns False, and also keeps the current encoding.
    ''' </summary>
    <ComVisible(True)>
    Public Function SetWebClientEncoding(Optional strEncodingNoOrName As String = "") As Boolean
        If strEncodingNoOrName.Length > 0 Then
            Dim e As Text.Encoding
            Try
                e = Text.Encoding.GetEncoding(strEncodingNoOrName)
            Catch ex As Exception
                clsErrHandler.DisplayError(ex)
                Return False
            End Try
            _wc.Encoding = e
        End If
        Return True
    End Function

    ''' <summary>
    ''' Each call creates a new form and replaces the stored reference without closing a form shown
    ''' earlier.
    ''' </summary>
    <ComVisible(True)>
    Public Sub InitProgresseBar()
        Try
            _ShowProgressBar = True
            _ProgressBarForm = New frmProgressBar
            _ProgressBarForm.Init1(0, 100, 1, "Downloader", "Download läuft...", True, clsEnums.ShowFormMode.show)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub

    <ComVisible(True)>
    Public Sub CloseProgressBar()
        Try
            ' The reference is kept after closing, and _ShowProgressBar stays True for later
            ' asynchronous downloads.
            If _ProgressBarForm Is Nothing = False Then _ProgressBarForm.CloseForm()
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub

    ' ReSharper disable once UnusedMember.Global
    Public Event AsyncDownloadFileCompleted(ByVal blnCancelled As Boolean)
    ' ReSharper disable once UnusedMember.Global
    Public Event AsyncDownloadStringCompledet(ByVal blnCancelled As Boolean, ByVal strDownloadedString As String)
    ' ReSharper disable once UnusedMember.Global
    Public Event DownloadProgressChanged(ByVal intPercent As Integer, ByVal intBytesReceived As Integer, ByVal intTotalBytesToReceive As Integer)


End Class
