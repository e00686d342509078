' Reads Terminal Services details for the current process through Win32 calls: a system metric
' tells whether the session is remote, WTSQuerySessionInformationA supplies the client and user
' names, and the managed Process class supplies the session id. Both name readers follow the same
' order: the query hands back a pointer to a native ANSI buffer, lstrlenA measures it, lstrcpyA
' copies it into a string sized beforehand, and only then is the buffer released with
' WTSFreeMemory. A failed query shows a message box and yields an empty string.
Imports System.Runtime.InteropServices

Public Class clsWTS

    ''' <summary>
    ''' Handle value 0 makes the WTS calls target the local server.
    ''' </summary>
    Private Const WTS_CURRENT_SERVER_HANDLE As Integer = 0
    ''' <summary>
    ''' Index for GetSystemMetrics; the result is nonzero when the process runs in a remote desktop
    ''' session.
    ''' </summary>
    Private Const SM_REMOTESESSION As Integer = &H1000
    Private Const conWTS_PROCESS_INFO_Lenght As Integer = 16

    Public Enum WTSInfoClass
        WTSInitialProgram = 0
        WTSApplicationName = 1
        WTSWorkingDirectory = 2
        WTSOEMID = 3
        WTSSessionId = 4
        WTSUserName = 5
        WTSWinStationName = 6
        WTSDomainName = 7
        WTSConnectState = 8
        WTSClientBuilderNumber = 9
        WTSClientName = 10
        WTSClientDirectory = 11
        WTSClientProductId = 12
        WTSClientHardwareId = 13
        WTSClientAddress = 14
        WTSClientDisplay = 15
        WTSClientProtocolType = 16
    End Enum

    Private Structure WTS_PROCESS_INFO
        Dim SessionID As Integer
        Dim ProcessId As Integer
        Dim pProcessName As Integer
        Dim pUserSid As Integer
    End Structure

    Structure WTS_SESSION_QUERY
        Dim SessionID As Integer
        Dim pWinStationName As Integer
        Dim senum As WTSInfoClass
    End Structure

    ''' <summary>
    ''' A nonzero return means success. QSbuffer receives the address of memory allocated by the
    ''' API, and pCount receives its size in bytes.
    ''' </summary>
    Private Declare Function WTSQuerySessionInformation _
        Lib "wtsapi32.dll" Alias "WTSQuerySessionInformationA" ( _
            ByVal hServer As Integer, _
            ByVal SessionID As Integer, _
            ByVal WTS_INFO_CLASS As WTSInfoClass, _
            ByRef QSbuffer As Integer, _
            ByRef pCount As Integer) _
        As Integer

    Private Declare Sub WTSFreeMemory _
        Lib "wtsapi32.dll" ( _
            ByVal pMemory As Integer)

    ''' <summary>
    ''' The ByVal String is passed as an ANSI character buffer, so the target string must already
    ''' hold at least as many characters as the source.
    ''' </summary>
    Private Declare Function StrCopyA _
        Lib "kernel32.dll" Alias "lstrcpyA" ( _
            ByVal retVal As String, _
            ByVal Ptr As Integer) _
        As Integer

    Private Declare Function StrLenA _
       Lib "kernel32.dll" Alias "lstrlenA" ( _
           ByVal Ptr As Integer) _
       As Integer

    Private Declare Function GetCurrentProcessId _
        Lib "kernel32" () As Integer

    Private Declare Function WTSEnumerateProcesses _
        Lib "wtsapi32.dll" Alias "WTSEnumerateProcessesA" ( _
            ByVal hServer As Integer, _
            ByVal Reserved As Integer, _
            ByVal Version As Integer, _
            ByRef ppProcessInfo As Integer, _
            ByRef pCount As Integer) _
        As Integer

    Private Declare Function GetSystemMetrics _
       Lib "user32" ( _
           ByVal nIndex As Integer) _
       As Integer


    ''' <summary>
    ''' Gibt zurück, ob Programm in einer Remote Session (RDP) läuft oder TrueIfRDP
    ''' </summary>
    ''' <returns>Gibt an, ob es sich um RDP handelt</returns>
    Public Shared Function IsRemoteSession() As Boolean
        ' CBool turns any nonzero metric into True and 0 into False.
        IsRemoteSession = CBool(GetSystemMetrics(SM_REMOTESESSION))
    End Function

    ''' <summary>
    ''' The default of -1 selects the current session.
    ''' </summary>
    Public Shared Function GetWTSClientName(Optional ByVal SessionID As Integer = -1) As String
        Dim lngReturnCode As Integer
        Dim QSBuffer As Integer
        Dim QSBufferLength As Integer
        Dim lngLength As Integer
        Dim strClientName As String = ""

        lngReturnCode = WTSQuerySessionInformation( _
                        WTS_CURRENT_SERVER_HANDLE, _
                        SessionID, _
                        WTSInfoClass.WTSClientName, _
                        QSBuffer, _
                        QSBufferLength)

        If lngReturnCode <> 0 Then
            ' lstrlenA counts the bytes before the terminating null, so an empty client name gives
            ' 0 and nothing is copied.
            lngLength = StrLenA(QSBuffer)

            If lngLength <> 0 Then
                ' For example, a 7-character name gives a buffer of 7 null characters, which the
                ' copy then overwrites.
                strClientName = New String(Chr(0), lngLength)
                Call StrCopyA(strClientName, QSBuffer)
            End If

            ' The buffer is freed only on the success path, which is the only path where the API
            ' allocated it, and only after the copy.
            Call WTSFreeMemory(QSBuffer)
        Else
            ' Err.LastDllError holds the Win32 error code of the failed query and is shown in the
            ' dialog title.
            MsgBox("Fehler beim Auslesen der RDP-Sitzungsdaten. Es konnten keine Informationen gewonnen werden. ", MsgBoxStyle.Critical, "DLL-Zugriffsfehler " & Err.LastDllError)

        End If

        Return strClientName
    End Function

    Public Shared Function GetWTSUserName(Optional ByVal SessionID As Integer = -1) As String
        Dim lngReturnCode As Integer
        Dim QSBuffer As Integer
        Dim QSBufferLength As Integer
        Dim lngLength As Integer
        Dim strUserName As String = ""

        lngReturnCode = WTSQuerySessionInformation(WTS_CURRENT_SERVER_HANDLE, SessionID, WTSInfoClass.WTSUserName, QSBuffer, QSBufferLength)

        If lngReturnCode <> 0 Then
            lngLength = StrLenA(QSBuffer)

            If lngLength <> 0 Then
                strUserName = New String(Chr(0), lngLength)
                Call StrCopyA(strUserName, QSBuffer)
            End If

            Call WTSFreeMemory(QSBuffer)
        Else
            MsgBox("Fehler beim Auslesen der RDP-Sitzungsdaten. Es konntenkeine Informationen gewonnen werden. ", MsgBoxStyle.Critical, "DLL-Zugriffsfehler " & Err.LastDllError)
        End If

        Return strUserName
    End Function

    ''' <summary>
    ''' Reads the session id from the managed process object rather than through the WTS API.
    ''' </summary>
    Public Shared Function GetWTSSessionId() As Integer
        GetWTSSessionId = Process.GetCurrentProcess.SessionId
    End Function


End Class
