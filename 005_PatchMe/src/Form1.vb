Option Compare Text

Imports System.Net
Imports System.Xml
Imports System.IO
Imports Ionic
Imports Ionic.Zip

''' <summary>
''' Form that runs a patch described by an XML file on a web server. It waits until the
''' application's registry flag says the program has ended, then sets up the proxy and reads the
''' patch descriptor. It checks the installed version against the descriptor and runs the
''' descriptor's commands in order. When the form closes, it can hand over to a helper that swaps
''' this executable for an update file.
''' </summary>
Public Class Form1
    'Konstanten
    Private Const conPatchWebBaseDir As String = "http://updates.example/download/SteriBase/setup/patch/"
    ''' <summary>
    ''' File name of the XML descriptor. It is fetched either straight from the base folder or from
    ''' a subfolder named after the target version.
    ''' </summary>
    Private Const conPatchInfoFileName As String = "!PatchUpdInfo.xml"
    ''' <summary>
    ''' Subkey path opened under both HKEY_CURRENT_USER and HKEY_LOCAL_MACHINE. From it the code
    ''' reads the IsRunning flag and the CurProgVer values.
    ''' </summary>
    Private Const conApplRegMainPath As String = "Software\IXLARO\SteriBase"

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Start button: it is disabled, so each form instance runs RunPatch once. A failed run turns
    ''' the form red, a successful run shows pbxOK, and the quit button appears in both cases.
    ''' </summary>
    Private Sub btnStartPatch_Click(sender As Object, e As EventArgs) Handles btnStartPatch.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            btnStartPatch.Enabled = False
            If Not RunPatch(BuildPatchInfoFileURL) Then
                BackColor = Color.Red
            Else
                pbxOK.Visible = True
            End If
            Me.Cursor = Cursors.Default
            btnQuit.Visible = True
            btnQuit.Focus()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Does the whole patch in a fixed order: wait for the application to end, set the proxy,
    ''' download and parse the descriptor, check versions, then run each Cmd node. It stops with
    ''' False at the first failing command, and steps already done stay applied. It also returns
    ''' True when the user declines to re-run an already current version. Any exception that escapes
    ''' the inner handlers is shown and gives False.
    ''' </summary>
    Private Function RunPatch(strPatchInfoFileURI As String) As Boolean
        Dim strPatchWebBaseDir As String = String.Empty
        Dim strSrcFileName As String = String.Empty
        Dim strTempDownloadFilePath As String = String.Empty
        Dim strDestFilePath As String = String.Empty
        Dim strApplPath As String = String.Empty
        Dim strMinInstalledRelease As String = String.Empty
        Dim strInstalledRelease As String = String.Empty
        Dim strUpdRelease As String = String.Empty
        Dim xmlPatchInfoFile As New XmlDocument()
        Dim xmlnodlistCmdList As XmlNodeList
        Dim xmlnodCmd As XmlNode
        Dim webClientObj As New WebClient
        Dim webProxyObj As IWebProxy
        Dim webCredObj As ICredentials

        Dim strData As String = String.Empty
        Dim intCmdNr As Integer = 0
        Dim strAction As String = String.Empty
        Dim strExecuteMode As String = String.Empty
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim intIsRunningCheckCounter As Integer = 0

        Try

            lblProgressInfo.Text = "Prüfe, ob SteriBase beendet ist...."
            Me.Refresh()
            Try
                ' OpenSubKey returns Nothing for a missing key, and GetValue returns Nothing for a
                ' missing value. The resulting exception (null reference, or Boolean.Parse on
                ' Nothing) lands in the empty Catch below, so any failure to read the flag skips
                ' the wait.
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(conApplRegMainPath)
                intIsRunningCheckCounter = 0
                ' The value is read again on every pass, with a 2 s pause, until it parses as
                ' False. On every tenth pass (about 20 s, e.g. counter 10, 20, …) the user is
                ' asked, and Cancel ends the run with False.
                Do While Boolean.Parse(regKey.GetValue("IsRunning"))
                    intIsRunningCheckCounter += 1
                    lblProgressInfo.Text = "SteriBase ist noch nicht BEENDET!!! Bitte beenden!"
                    System.Threading.Thread.Sleep(2000)
                    If intIsRunningCheckCounter Mod 10 = 0 Then
                        If MsgBox("SteriBase ist noch nicht beendet oder wurde zuletzt ggf. nicht korrekt beendet (Eintrag ""IsRunning=TRUE"" in der Registry vorhanden)!" & vbNewLine &
                               "Bitte zunächst beenden bzw. neu starten und versuchen, korrekt zu beenden.", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                            Return False
                        End If
                    End If
                Loop
                regKey.Close()
                lblProgressInfo.Text = "SteriBase ist beendet"
            Catch ex As Exception
            End Try

            lblProgressInfo.Text = "Connecting..."
            Me.Refresh()

            ' 1. Get Base Paths for DEST and SOURCE
            '   1.1 Get AppPath for DEST
            strApplPath = My.Application.Info.DirectoryPath
            '   1.2 Get WebUpdateBaseDir for SOURCE
            strPatchWebBaseDir = strPatchInfoFileURI.Substring(0, strPatchInfoFileURI.LastIndexOf("/") + 1)

            '   1.3 Install Proxy settings ----------------------------------------------------
            ' 0-kein Proxy", "1-Automatisch aus IE", "2-Manuell
            Select Case Integer.Parse(cboProxyMode.Text.Substring(0, 1))
                ' The mode is the first character of the combo text ("0", "1" or "2"). An empty or
                ' non-digit text makes Integer.Parse throw, which ends the run through the outer
                ' Catch. The same happens in case 2 when the port is not a number.
                Case 0
                    webProxyObj = Nothing
                Case 1
                    webProxyObj = WebRequest.GetSystemWebProxy
                Case 2
                    webProxyObj = New WebProxy(txtProxyHost.Text.Trim(), Integer.Parse(txtProxyPort.Text.Trim()))
                    webCredObj = New NetworkCredential(txtProxyUser.Text, txtProxyPWD.Text)
                    webProxyObj.Credentials = webCredObj
                Case Else
                    MsgBox("Ungültige Angaben für Proxy-Modus!")
                    webProxyObj = Nothing
            End Select
            ' One WebClient serves the descriptor and every later download, so this proxy setting
            ' applies to all of them.
            webClientObj.Proxy = webProxyObj


            ' 2. Download AusgangsDatei --> strPatchInfoFileURI
            strData = webClientObj.DownloadString(strPatchInfoFileURI)
            ' An empty response aborts the run. Text that is not valid XML makes LoadXml throw
            ' instead, which also ends in the outer Catch.
            If strData.Length > 0 Then
                xmlPatchInfoFile.LoadXml(strData)
            Else
                MsgBox("Fehler beim Download des Patch-Info-File!")
                Return False
            End If

            ' The descriptor must hold VersionInfo/MinInstalledVersion and VersionInfo/UpdVersion
            ' under its root. A missing node gives Nothing, and the following InnerText access
            ' throws.
            strMinInstalledRelease = xmlPatchInfoFile.DocumentElement.SelectSingleNode("VersionInfo/MinInstalledVersion").InnerText
            strUpdRelease = xmlPatchInfoFile.DocumentElement.SelectSingleNode("VersionInfo/UpdVersion").InnerText

            txtDestVersion.Text = strUpdRelease
            Me.Refresh()

            Try
                ' The installed version is the greater of the HKLM and HKCU CurProgVer values,
                ' with "0.00.000" when a value is absent. The comparison is by string, so it only
                ' matches numeric order for fixed-width fields. For example, "1.2.000" sorts above
                ' "1.10.000" because "2" is greater than "1".
                regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(conApplRegMainPath)
                strInstalledRelease = regKey.GetValue("CurProgVer", "0.00.000").ToString()
                regKey.Close()
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(conApplRegMainPath)
                If regKey.GetValue("CurProgVer", "0.00.000").ToString().CompareTo(strInstalledRelease) > 0 Then
                    strInstalledRelease = regKey.GetValue("CurProgVer", "0.00.000").ToString()
                End If
                regKey.Close()
                ' Below the minimum version the user may still go on. No is the default button.
                If strInstalledRelease.CompareTo(strMinInstalledRelease) < 0 Then
                    If MsgBox("Die aktuell (über die Win-Registry ermittelbare) installierte Version " & strInstalledRelease &
                              " entspricht nicht der minimal erforderlichen Version für dieses Patch (" & strMinInstalledRelease & ")!" & vbNewLine &
                              "Dennoch Fortfahren?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
                        Return False
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.Message & vbNewLine & ex.StackTrace)
                If MsgBox("Probleme beim Ermitteln der aktuell installieren Version!" & vbNewLine &
                              "Dennoch fortfahren?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
                    Return False
                End If
            End Try

            ' Feststellen, ob UpdVersion- bereits installiert ist
            If strInstalledRelease.CompareTo(strUpdRelease) = 0 Then
                lblProgressInfo.Text = "Die Version ist bereits aktuell"
                Me.Refresh()
                If MsgBox("Die installierte Version " & strInstalledRelease & " ist bereits aktuell." & vbNewLine &
                       "Möchten Sie das Patch dennoch ausführen?",
                       MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
                    Return True
                End If
            End If

            ' Nachholen - Laden der Ausgangs-Datei-Pfade!
            xmlnodlistCmdList = xmlPatchInfoFile.DocumentElement.SelectNodes("CmdList/Cmd")

            pgbFiles.Visible = True
            pgbFiles.Style = ProgressBarStyle.Blocks
            pgbFiles.Step = 1
            pgbFiles.Minimum = 0
            ' Each command calls PerformStep twice, once before and once after it runs. For
            ' example, 3 Cmd nodes give a maximum of 6.
            pgbFiles.Maximum = xmlnodlistCmdList.Count * 2    ' *2, wenn wie folgt zwei Steps je durchgang gesetzt werden
            pgbFiles.Value = 0
            lblProgressInfo.Text = ""
            pgbFiles.Refresh()
            pbxOK.Visible = False

            ' Cmd nodes run in document order. Each one needs an Action child, and the "download"
            ' and "unzip" branches also read Src, Dest and ExecuteMode.
            For Each xmlnodCmd In xmlnodlistCmdList
                intCmdNr += 1
                strAction = xmlnodCmd.SelectSingleNode("Action").InnerText
                lblProgressInfo.Text = "Running step...  " & intCmdNr.ToString & "/" & xmlnodlistCmdList.Count.ToString
                pgbFiles.PerformStep()
                Me.Refresh()
                System.Threading.Thread.Sleep(1000)
                ' Option Compare Text makes these Case matches ignore case, e.g. "Download"
                ' matches. An unknown action runs nothing but still advances the progress bar.
                Select Case strAction
                    Case "download"
                        strSrcFileName = xmlnodCmd.SelectSingleNode("Src").InnerText
                        If Not strSrcFileName.StartsWith("http://", StringComparison.InvariantCultureIgnoreCase) Then
                            strSrcFileName = strPatchWebBaseDir & xmlnodCmd.SelectSingleNode("Src").InnerText
                        End If
                        ' An existing target file is deleted first, so the download always writes
                        ' a new file at the resolved path.
                        strDestFilePath = BuildLocalDestPath(xmlnodCmd, strApplPath) ' Everyhere except a zip file to be extracted)
                        If File.Exists(strDestFilePath) Then
                            File.Delete(strDestFilePath)
                        End If
                        webClientObj.DownloadFile(strSrcFileName, strDestFilePath)
                        ' ExecuteMode decides whether, and how, the downloaded file is started. An
                        ' empty value means the file is only stored.
                        strExecuteMode = xmlnodCmd.SelectSingleNode("ExecuteMode").InnerText
                        If ExecuteFile(strDestFilePath, strExecuteMode) = False Then Return False

                    Case "unzip"
                        strSrcFileName = xmlnodCmd.SelectSingleNode("Src").InnerText
                        ' Unlike the download branch, this prefix test is case-sensitive.
                        If Not strSrcFileName.StartsWith("http://") Then
                            strSrcFileName = strPatchWebBaseDir & xmlnodCmd.SelectSingleNode("Src").InnerText
                        End If
                        ' Here Dest names a file inside the archive. Its folder is the extraction
                        ' target, and the file itself is what ExecuteFile may start afterwards.
                        strDestFilePath = BuildLocalDestPath(xmlnodCmd, strApplPath) 'UnZip to only!
                        strExecuteMode = xmlnodCmd.SelectSingleNode("ExecuteMode").InnerText
                        ' Every unzip command reuses one fixed temp file name. It is removed
                        ' before the download and again after a successful extraction.
                        strTempDownloadFilePath = Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "~IXLARO~Upd~TMPDownload.zip")
                        If File.Exists(strTempDownloadFilePath) Then
                            File.Delete(strTempDownloadFilePath)
                        End If
                        webClientObj.DownloadFile(strSrcFileName, strTempDownloadFilePath)
                        If ExtractZip(strTempDownloadFilePath, Path.GetDirectoryName(strDestFilePath)) = False Then Return False
                        File.Delete(strTempDownloadFilePath)
                        If ExecuteFile(strDestFilePath, strExecuteMode) = False Then Return False

                    Case "startprocess"
                        ' A startprocess command uses Src, Arguments and ExecuteMode directly and
                        ' does not touch the progress path variables.
                        If StartProcess(xmlnodCmd) = False Then Return False

                End Select
                pgbFiles.PerformStep()
                pgbFiles.Refresh()
                Me.Refresh()

            Next
            lblProgressInfo.Text = intCmdNr.ToString & " Schritte beendet"
            Return True

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns a Cmd's Dest into a full local path. It first expands %VAR% names, then replaces
    ''' &lt;registry&gt; placeholders. A result with no ":" and no leading "\\" is then put under
    ''' strApplPath: e.g. "Bin\a.dll" becomes strApplPath\Bin\a.dll. By default the parent folder is
    ''' created. On error it shows the exception and returns an empty string.
    ''' </summary>
    Private Function BuildLocalDestPath(n As XmlNode, strApplPath As String, Optional blnCreatDirIfNotExists As Boolean = True) As String
        ' Ermittelt sowohl in der Var <Dest> vorhandene Pfad-Angaben (via Environment.ExpandEnvironmentVariables) als auch vorhandene Reg-Keys in <>
        ' Pfad-Angaben im <Dest> in "..\xxxx\" werden abhängig vom Wert strApplPath aufgelöst
        Dim strDestPath As String = String.Empty
        Try
            strDestPath = n.SelectSingleNode("Dest").InnerText
            If strDestPath.IndexOf("%") >= 0 Then strDestPath = Environment.ExpandEnvironmentVariables(strDestPath)
            strDestPath = ResolveRegistryValues(strDestPath)
            If Not (strDestPath.Contains(":") Or strDestPath.StartsWith("\\")) Then strDestPath = Path.Combine(strApplPath, strDestPath)
            If blnCreatDirIfNotExists Then
                If Not Directory.Exists(Path.GetDirectoryName(strDestPath)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(strDestPath))
                End If
            End If
            Return strDestPath
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Replaces each &lt;hive\key path\value name&gt; in the text with that registry value. The
    ''' loop repeats until no start and end markers remain. Example:
    ''' "&lt;HKEY_CURRENT_USER\Software\Foo\Dir&gt;\bin" reads value "Dir" of key
    ''' HKEY_CURRENT_USER\Software\Foo. A missing value yields strRetIfRegValNotExists. A missing
    ''' key makes Registry.GetValue return Nothing, so ToString throws and strRetOnError is
    ''' returned.
    ''' </summary>
    Private Function ResolveRegistryValues(strToParse As String, Optional strStartChr As String = "<", Optional strEndChr As String = ">", Optional strRetIfRegValNotExists As String = "", Optional strRetOnError As String = "") As String
        Dim strRet As String = String.Empty
        Dim strRegKey As String = String.Empty
        Dim strRegKeyValue As String = String.Empty
        Try
            strRet = strToParse
            While (strRet.IndexOf(strStartChr) >= 0) And (strRet.IndexOf(strEndChr) > 0)
                strRegKey = GetStringBetween(strRet, strStartChr, strEndChr)
                ' The part after the last "\" is the value name, and everything before it is the
                ' full key path passed to Registry.GetValue.
                strRegKeyValue = Microsoft.Win32.Registry.GetValue(strRegKey.Substring(0, strRegKey.LastIndexOf("\")), strRegKey.Substring(strRegKey.LastIndexOf("\") + 1), strRetIfRegValNotExists).ToString()
                strRet = strRet.Replace("<" & strRegKey & ">", strRegKeyValue)
            End While
            Return strRet
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            Return strRetOnError
        End Try
    End Function

    ''' <summary>
    ''' Returns the text between the first strStart and the first strEnd after it. For "a&lt;b&gt;c"
    ''' with "&lt;" and "&gt;", intStart is 2, intEnd is 3, and the result is "b". Without a
    ''' following strEnd, IndexOf gives -1, Substring throws, and an empty string is returned.
    ''' </summary>
    Private Function GetStringBetween(strTotal As String, strStart As String, strEnd As String) As String
        Dim strSearched As String = String.Empty
        Dim intStart As Integer = 0, intEnd As Integer = 0
        Try
            intStart = strTotal.IndexOf(strStart) + strStart.Length
            intEnd = strTotal.IndexOf(strEnd, intStart)
            strSearched = strTotal.Substring(intStart, intEnd - intStart)
            Return strSearched
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Starts the program named in Src with Arguments. Both may contain %VAR% and &lt;registry&gt;
    ''' placeholders, and a relative Src is not joined to the application folder. All four child
    ''' nodes are read before the Try, so a missing one throws into RunPatch's Catch. "+Wait" (any
    ''' case) blocks until the process exits, and its exit code is not checked.
    ''' </summary>
    Private Function StartProcess(CmdNode As XmlNode) As Boolean
        Dim proc As New System.Diagnostics.Process()
        Dim procInfo As New System.Diagnostics.ProcessStartInfo
        Dim strAction As String = CmdNode.SelectSingleNode("Action").InnerText
        Dim strFileName As String = CmdNode.SelectSingleNode("Src").InnerText
        Dim strArguments As String = CmdNode.SelectSingleNode("Arguments").InnerText
        Dim strExecuteMode As String = CmdNode.SelectSingleNode("ExecuteMode").InnerText

        Try
            ' Under Option Compare Text this test ignores case, matching the Select Case in
            ' RunPatch.
            If strAction = "startprocess" Then
                If strFileName.IndexOf("%") >= 0 Then strFileName = Environment.ExpandEnvironmentVariables(strFileName)
                strFileName = ResolveRegistryValues(strFileName)
                If strArguments.IndexOf("%") >= 0 Then strArguments = Environment.ExpandEnvironmentVariables(strArguments)
                strArguments = ResolveRegistryValues(strArguments)
                procInfo.FileName = strFileName
                procInfo.Arguments = strArguments
                proc.StartInfo = procInfo
                proc.Start()
                If strExecuteMode.IndexOf("+Wait", StringComparison.OrdinalIgnoreCase) >= 0 Then proc.WaitForExit()
                Return True
            Else
                MsgBox("Ungültiger Wert für -Action- (" & strAction & ")")
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts an already stored file according to ExecuteMode. An empty mode starts nothing and
    ''' still returns True. "+Wait" is matched ignoring case, while "+Hide" must match case exactly.
    ''' Example: "+ShowFL2+WAIT" waits and shows the window normally. A missing file is only
    ''' reported, and the run goes on.
    ''' </summary>
    Private Function ExecuteFile(strFileFullPath As String, strExecuteMode As String) As Boolean
        'ExecuteMode-Formatbreispiele
        '   "+HideFL0"
        '   "+ShowFL2+WAIT"
        '   "+ShowFL2+AsAdmin"
        Dim blnWait As Boolean = True
        Try
            If strExecuteMode.Length > 0 Then
                If (strExecuteMode.IndexOf("+Wait", StringComparison.OrdinalIgnoreCase) >= 0) Then blnWait = True Else blnWait = False
                Dim style As AppWinStyle
                If (strExecuteMode.IndexOf("+Hide") >= 0) Then style = AppWinStyle.Hide Else style = AppWinStyle.NormalFocus
                If File.Exists(strFileFullPath) Then
                    ' The path is wrapped in quotes so that paths with spaces reach Shell as one
                    ' program name. With blnWait True, Shell blocks until that program ends.
                    Call Shell(Chr(34) & strFileFullPath & Chr(34), style, blnWait)
                Else
                    MsgBox("Die Datei" & vbNewLine & strFileFullPath & vbNewLine & "ist nicht verfügbar!")
                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Uses the Ionic (DotNetZip) library to unpack every entry below strExtractDirFullPath,
    ''' silently overwriting existing files. Any error gives False, which stops RunPatch.
    ''' </summary>
    Private Function ExtractZip(strZipFileFullPath As String, strExtractDirFullPath As String) As Boolean
        Try
            Using zip1 As ZipFile = ZipFile.Read(strZipFileFullPath)
                Dim e As ZipEntry
                For Each e In zip1
                    e.Extract(strExtractDirFullPath, ExtractExistingFileAction.OverwriteSilently)
                Next
            End Using
            Return True
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The text box overrides the constant base folder, and a trailing "/" is added when it is
    ''' missing. A non-empty target version adds a subfolder: base "…/patch/" with "2.01.005" gives
    ''' "…/patch/2.01.005/" plus the descriptor name. On error it returns an empty string.
    ''' </summary>
    Private Function BuildPatchInfoFileURL() As String
        Dim strTargetVersion As String = String.Empty
        Dim strWebAdr As String = String.Empty
        Try
            strWebAdr = txtPatchWebBaseDir.Text
            If strWebAdr.Length = 0 Then strWebAdr = conPatchWebBaseDir
            If Not strWebAdr.EndsWith("/") Then strWebAdr = strWebAdr & "/"

            strTargetVersion = txtDestVersion.Text.Trim
            If strTargetVersion.Length = 0 Then
                Return strWebAdr & conPatchInfoFileName
            Else
                Return strWebAdr & strTargetVersion & "/" & conPatchInfoFileName
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            Return String.Empty
        End Try
    End Function

    Private Sub btnQuit_Click(sender As Object, e As EventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the field that can override the default patch folder.
    ''' </summary>
    Private Sub btnShowMore_Click(sender As Object, e As EventArgs) Handles btnShowMore.Click
        txtPatchWebBaseDir.Visible = True
        lblPatchWebBaseDir.Visible = True
    End Sub

    ''' <summary>
    ''' Closing the form checks, without asking, whether an update for this executable is waiting.
    ''' </summary>
    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        CheckForNewPatchMe(False)
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Text = Application.ProductName & " | " & Application.ProductVersion & " | " & Application.CompanyName
            ' Index 1 selects the system proxy. RunPatch reads only the first character of the
            ' chosen item's text.
            cboProxyMode.SelectedIndex = 1 ' 0-kein Proxy,1- SytemProxy, 2-Manuell
            btnStartPatch.Focus()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' If "&lt;AssemblyName&gt;.upd" lies next to the executable, it starts ReplaceFile.exe from
    ''' the same folder and then exits the application. ReplaceFile.exe receives the quoted current
    ''' exe path, the quoted .upd path and " 1 60". With blnAskBeforeUpd the user can decline, and
    ''' the form's close handler passes False.
    ''' </summary>
    Private Sub CheckForNewPatchMe(Optional blnAskBeforeUpd As Boolean = False)
        Dim strApplDirPath As String = String.Empty
        Dim strPatchMeUpdFileName As String = String.Empty
        Dim strReplaceFileExeName As String = String.Empty
        Dim procInfo As New System.Diagnostics.ProcessStartInfo
        Dim proc As New System.Diagnostics.Process()
        Try
            strApplDirPath = My.Application.Info.DirectoryPath
            strPatchMeUpdFileName = Path.Combine(strApplDirPath, My.Application.Info.AssemblyName & ".upd")
            strReplaceFileExeName = Path.Combine(strApplDirPath, "ReplaceFile.exe")
            If File.Exists(strPatchMeUpdFileName) Then
                If blnAskBeforeUpd Then
                    If MsgBox("Es liegt ein Update für " & My.Application.Info.AssemblyName & " selbst vor." & vbNewLine & "Möchten Sie die neue Version verwenden?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
                procInfo.FileName = strReplaceFileExeName
                procInfo.Arguments = Chr(34) & Path.Combine(strApplDirPath, My.Application.Info.AssemblyName & ".exe") & Chr(34) & " " & Chr(34) & strPatchMeUpdFileName & Chr(34) & " 1 60"
                proc.StartInfo = procInfo
                proc.Start()
                Application.Exit()
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Version 6.1 returns True and 6.0 returns False. Any major version below 6 returns False
    ''' before the minor number is checked.
    ''' </summary>
    Private Function IsWin7orHigher() As Boolean
        Dim OSVersionInfo As OperatingSystem
        Try
            OSVersionInfo = Environment.OSVersion
            'member	operating system	version number
            'Windows 7	Windows NT 6.1
            'Windows Server 2008 R2	Windows NT 6.1
            'Windows Server 2008	Windows NT 6.0
            'Windows Vista	Windows NT 6.0
            'Windows Server 2003 R2	Windows NT 5.2
            'Windows Server 2003	Windows NT 5.2
            'Windows XP	Windows NT 5.1
            'Windows 2000	Windows NT 5.0
            'Windows NT 4.0	Windows NT 4.0
            'Windows Me	Windows 4.90
            'Windows 98	Windows 4.10
            'Windows 95	Windows 4.00
            'Windows CE	Windows CE 1.0
            If OSVersionInfo.Version.Major < 6 Then Return False
            If OSVersionInfo.Version.Minor < 1 Then Return False Else Return True 'vista or low
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            Return String.Empty
        End Try
    End Function

End Class
