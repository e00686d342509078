Option Strict On
Option Explicit On 




'******************************************************************************************************************
'* clsDiagnostics: Methoden und Dialfunktionen für Diagnose und Debugging
'******************************************************************************************************************

<Microsoft.VisualBasic.ComClass()>
<Runtime.InteropServices.ComVisible(True)>
Public Class clsDiagnostics


    '* ENUM Fensterstyle beim Start eines Prozesses
    <Runtime.InteropServices.ComVisible(True)>
    Public Enum ProcessWindowStyleEnum
        ''' <summary>
        ''' Each member takes its value from ProcessWindowStyle, so the CType in StartProcess
        ''' maps it straight across without a lookup.
        ''' </summary>
        windowStyle_Normal = ProcessWindowStyle.Normal
        windowStyle_Hidden = ProcessWindowStyle.Hidden
        windowStyle_Minimized = ProcessWindowStyle.Minimized
        windowStyle_Maximized = ProcessWindowStyle.Maximized
    End Enum


    ''' <summary>
    ''' Hidden from COM as a Shared member; COM clients reach it through the instance wrapper
    ''' StartProcessCOM.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)>
    Public Shared Function StartProcess(ByVal strFileName As String,
                             Optional ByVal strArguments As String = "",
                             Optional ByVal intWindowStyle As ProcessWindowStyleEnum = ProcessWindowStyleEnum.windowStyle_Normal,
                             Optional ByVal intWaitForExit_ms As Integer = -1,
                             Optional ByVal blnExpandEnvironmentStrings As Boolean = True) As Integer
        Dim objPr As New Process()
        Dim objSi As New ProcessStartInfo()
        Try

            ' Expands %NAME% references in both the file name and the arguments before
            ' starting, e.g. %TEMP%\x.cmd; pass False to keep literal percent signs.
            If blnExpandEnvironmentStrings Then
                strFileName = Environment.ExpandEnvironmentVariables(strFileName)
                strArguments = Environment.ExpandEnvironmentVariables(strArguments)
            End If

            '* Prozessinfos
            objSi.FileName = strFileName
            objSi.Arguments = strArguments
            objSi.WindowStyle = CType(intWindowStyle, ProcessWindowStyle)

            '* Prozess starten
            objPr.StartInfo = objSi
            objPr.Start()

            ' Any negative wait value returns at once with the process ID and does not wait.
            If intWaitForExit_ms < 0 Then
                Try
                    ' Id throws when Start did not attach to a new process, e.g. when the
                    ' shell hands a document to an instance that is already running; the
                    ' caller then gets 0.
                    Return objPr.Id
                Catch ex As Exception
                    Return 0
                End Try
            End If

            '* Warten bis fertig
            If intWaitForExit_ms = 0 Then
                ' Zero means no time limit: this blocks until the process exits.
                objPr.WaitForExit()
            Else
                ' The result of the timed wait is ignored, so after e.g. 5000 ms the process
                ' may still be running and 0 is returned anyway.
                objPr.WaitForExit(intWaitForExit_ms)
            End If

            ' Both wait modes return 0, so a caller can't tell a finished process from a
            ' timed-out one.
            Return 0
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex)
            ' Every failure, e.g. a missing file, is shown to the user first and then reported
            ' as -1.
            Return -1
        Finally
            objPr.Dispose()
        End Try
    End Function


    '*************************************************************************
    '* Startet einen Prozess
    '* Parameter: - [strFileName] = Datei
    '*            - [strArguments] = Dateiargumente
    '*            - [intWindowStyle] = Windowstyle
    '*            - [intWaitForExit_ms] = Wartezeit wie lange auf Prozessende gewartet wird in Millisekunden
    '*                                    Standardwert = -1 ... nicht warten, Prozess-ID zurückgeben
    '*                                                  0 ... Warten bis Prozess beendet ist und Rückgabewert 0
    '*                                                  >0 .. höchstens so lange warten, dann Rückgabewert 0
    '*                                                          (Prozess läuft ggf. weiter)
    '* Rückgabe:  - bei Fehler: -1
    '*            - kein Fehler: 0 oder ProzessID bei [intWaitForExit_ms] = -1
    '*************************************************************************
    Public Function StartProcessCOM(ByVal strFileName As String,
                             Optional ByVal strArguments As String = "",
                             Optional ByVal intWindowStyle As ProcessWindowStyleEnum = ProcessWindowStyleEnum.windowStyle_Normal,
                             Optional ByVal intWaitForExit_ms As Integer = -1,
                             Optional ByVal blnExpandEnvironmentStrings As Boolean = True,
                             Optional ByVal intDelayStart_ms As Integer = -1) As Integer

        ' A positive start delay is waited out here; the other arguments are forwarded to StartProcess.
        If intDelayStart_ms > 0 Then
            Threading.Thread.Sleep(intDelayStart_ms)
        End If
        StartProcessCOM = StartProcess(strFileName, strArguments, intWindowStyle, intWaitForExit_ms, blnExpandEnvironmentStrings)
    End Function


    '*************************************************************************
    '* Vollen Dateipfad der aktuell ausgeführten EXE-Datei zurückgeben
    '*************************************************************************
    Public Function GetCurrentExeFullPath() As String
        GetCurrentExeFullPath = Process.GetCurrentProcess().MainModule.FileName
    End Function


    '*************************************************************************
    '* Session ID des aktuellen Windowsbenutzers zurückgeben
    '*  (bei Ausführung als Dienst i. d. R. = 0)
    '*************************************************************************
    Public Function GetWindowsSessionID() As Integer
        GetWindowsSessionID = Process.GetCurrentProcess.SessionId
    End Function


End Class
