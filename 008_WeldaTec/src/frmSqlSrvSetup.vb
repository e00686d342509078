' Installs a SQL Server instance unattended from a package chosen on this form and prepares the
' folder tree a base directory needs. StartSetup drives the run: it creates the database and
' file-server folders, copies the bundled FileSrvFiles subfolders, unpacks the package into a temp
' folder with ExtractSetupPackageAndCopyConfigIni, rewrites keys in the copied
' ConfigurationFile.ini through SetSqlSrvConfigIniValues, and runs SETUP.EXE with RunSilentSetup.
' The steps share only the extract folder path, handed back ByRef, and the form's input controls.
' The other handlers fill those inputs (base folder, sa password, admin accounts) or open system
' tools and help.
Imports System.Configuration
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.IO
Imports System.Reflection
Imports TeldaRix
Imports IXLAROSqlSrvMgmt

Public Class frmSqlSrvSetup
    ''' <summary>
    ''' Name of the folder beside the running assembly that holds the ini template and the help
    ''' image; GetSqlSrvSetupDirFullPath and btnHelp_Click both build on it.
    ''' </summary>
    Public Const conSqlSrvSetupSubDirName = "SqlSrv-Setup"
    ''' <summary>
    ''' File name shared by the template, its copy in the extract folder and the /ConfigurationFile
    ''' argument, so all three point at the same name.
    ''' </summary>
    Public Const conSqlSrvSetupIniFileName = "ConfigurationFile.ini"
    ''' <summary>
    ''' Runs the whole setup under a wait cursor; the Finally restores the cursor even when
    ''' StartSetup throws or the message box is closed.
    ''' </summary>
    Private Sub btnStartSetup_Click(sender As Object, e As EventArgs) Handles btnStartSetup.Click
        Dim blnStartRet As Boolean

        Try
            Me.UseWaitCursor = True

            blnStartRet = StartSetup()
            If blnStartRet Then
                ' On success the user is reminded that the TCP port (50140) and any firewall rule
                ' are left to be set by hand; setup does not set them.
                MsgBox("Setup beendet.

Port einstellen (50140) nicht vergessen!
ggf. Firewall-Regel erstellen, wenn Zugriff von anderen Client-Frontends nötig.")
            Else
                MsgBox("FEHLER beim Setup!")
            End If


        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "")
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when every step succeeded. Most failures show their own message and return
    ''' False early, so later steps never run on a half-prepared system. Unexpected exceptions are
    ''' shown here and also give False.
    ''' </summary>
    Public Function StartSetup() As Boolean
        Dim strWAEBaseDirFullPath As String
        Dim strINSTALLSQLDATADIR As String
        Dim strSQLUSERDBDIR As String
        Dim strSQLBACKUPDIR As String
        Dim strSQLTEMPDBDIR As String
        Dim strSQLSYSADMINACCOUNTS As String
        Dim strADDCURRENTUSERASSQLADMIN As String
        Dim strSAPwd As String

        Dim strSetupConfigIniPath As String
        Dim strSetupExtractDir As String

        Try
            strWAEBaseDirFullPath = Me.txtWAEBaseDirFullPath.Text
            strSAPwd = txtSAPwd.Text.Trim
            ' The sa password is checked before any folder is created, so a missing password
            ' leaves the disk untouched.
            If String.IsNullOrEmpty(strSAPwd) Then
                MsgBox("Es ist kein Passwort für den System-Admin 'sa' übergeben!")
                Return False
            End If

            Dim dbDir As String = ""
            ' The data folder doubles as the user database folder. Example: base D:\WAE gives
            ' D:\WAE\SqlSrvDB for both, with Backup and TEMP created below it.
            dbDir = Path.Combine(strWAEBaseDirFullPath, "SqlSrvDB")
            strINSTALLSQLDATADIR = dbDir
            strSQLUSERDBDIR = dbDir
            ' The folder must exist before DirectoryInfo.GetFiles runs, otherwise that call
            ' throws.
            CreateDir(dbDir)

            Dim myDirInfo As DirectoryInfo
            myDirInfo = New DirectoryInfo(strINSTALLSQLDATADIR)

            ' Both system database files are searched in all subfolders; one hit anywhere below
            ' the data folder, for example files left from an earlier install, stops the setup
            ' before anything is installed.
            If myDirInfo.GetFiles("tempdb.mdf", SearchOption.AllDirectories).Count > 0 OrElse myDirInfo.GetFiles("master.mdf", SearchOption.AllDirectories).Count > 0 Then
                MsgBox("Im Datenverzeichnis für die SQL-Server-Datenbanken befinden sich bereits Systemdatenbanken (tempdb.mdf oder master.mdf)" & vbCrLf _
                        & "Das Setup funktioniert nicht, wenn diese DBs bereits vorhanden sind." & vbCrLf _
                        & "Bitte entfernen (Löschen oder Verschieben")
                Return False
            End If

            dbDir = Path.Combine(strSQLUSERDBDIR, "Backup")
            strSQLBACKUPDIR = dbDir
            CreateDir(dbDir)

            dbDir = Path.Combine(strSQLUSERDBDIR, "TEMP")
            strSQLTEMPDBDIR = dbDir
            CreateDir(dbDir)

            Dim strFileSrvDir As String = ""
            strFileSrvDir = Path.Combine(strWAEBaseDirFullPath, "FileSrv")
            dbDir = strFileSrvDir
            CreateDir(dbDir)

            ' Directory.CreateDirectory also creates missing parent folders, so this one call
            ' yields eRezTrans, ToSend and Archiv together.
            CreateDir(Path.Combine(strFileSrvDir, "eRezTrans", "ToSend", "Archiv"))
            CreateDir(Path.Combine(strFileSrvDir, "Lic"))
            CreateDir(Path.Combine(strFileSrvDir, "MSV3"))
            CreateDir(Path.Combine(strFileSrvDir, "Objects"))
            CreateDir(Path.Combine(strFileSrvDir, "PrdLog"))
            CreateDir(Path.Combine(strFileSrvDir, "PrintExp"))
            CreateDir(Path.Combine(strFileSrvDir, "SBInter"))
            CreateDir(Path.Combine(strFileSrvDir, "SBInter", "InBox"))
            CreateDir(Path.Combine(strFileSrvDir, "SBInter", "OutBox"))
            CreateDir(Path.Combine(strFileSrvDir, "SecurPharm"))
            CreateDir(Path.Combine(strFileSrvDir, "SecurPharm", "Cert"))
            CreateDir(Path.Combine(strFileSrvDir, "UsrLog"))
            CreateDir(Path.Combine(strFileSrvDir, "UsrSpec"))
            CreateDir(Path.Combine(strFileSrvDir, "UsrSpec", "SpezialBefehle"))
            CreateDir(Path.Combine(strFileSrvDir, "PRIVABEX"))

            'Kopieren von Files aus Verzeichnis: FileSrvFiles
            Call CopyFiles(strFileSrvDir)


            ' Builds the admin account list from the text box: commas become semicolons, blank
            ' entries are dropped, and each trimmed entry goes through QuoteString with DQ before
            ' the results are joined by single spaces. Example: "DOM\a, DOM\b;;" yields two
            ' entries. An empty box leaves the string empty.
            strSQLSYSADMINACCOUNTS = ""
            If Not txtSQLSYSADMINACCOUNTS.Text = "" Then
                Dim tmpUserAccArr() As String
                tmpUserAccArr = txtSQLSYSADMINACCOUNTS.Text.Replace(",", ";").Split(";"c)
                For Each itm As String In tmpUserAccArr
                    If itm.Trim = "" Then Continue For
                    strSQLSYSADMINACCOUNTS &= clsString.QuoteString(itm.Trim, DQ) & Space(1)
                Next
                strSQLSYSADMINACCOUNTS = strSQLSYSADMINACCOUNTS.Trim
            End If

            ' The check box becomes the quoted text True or False that replaces the
            ' ADDCURRENTUSERASSQLADMIN value in the ini.
            If cbxADDCURRENTUSERASSQLADMIN.Checked Then
                strADDCURRENTUSERASSQLADMIN = clsString.QuoteString("True", DQ)
            Else
                strADDCURRENTUSERASSQLADMIN = clsString.QuoteString("False", DQ)
            End If

            'ConfigurationPath ermitteln
            strSetupExtractDir = ""
            Dim ret As Boolean
            ' strSetupExtractDir is filled ByRef by the extraction. A False return already means
            ' the package was not unpacked, and the extraction has already shown the message.
            ret = ExtractSetupPackageAndCopyConfigIni(strSetupExtractDir)
            ' Nothing has been installed yet at this point, but the folders created above stay in
            ' place.
            If Not ret Then Return False

            'ini-File zum Command-Parameter
            strSetupConfigIniPath = Path.Combine(strSetupExtractDir, conSqlSrvSetupIniFileName)

            'Einstellen einzelner Werte in der auf Benutzerdaten angepassten ini-Datei
            If Not SetSqlSrvConfigIniValues(strSetupConfigIniPath,
                             clsString.QuoteString(strINSTALLSQLDATADIR, DQ),
                             clsString.QuoteString(strSQLUSERDBDIR, DQ),
                             clsString.QuoteString(strSQLBACKUPDIR, DQ),
                             clsString.QuoteString(strSQLTEMPDBDIR, DQ),
                             strSQLSYSADMINACCOUNTS,
                             strADDCURRENTUSERASSQLADMIN
                        ) Then Return False

            ret = RunSilentSetup(strSetupExtractDir, strSAPwd)
            If Not ret Then Return False

            'IXLAROUpdateShare-Verzeichnis
            Dim strWAEUpdateShareDir As String = ""
            ' The update share folder is created below the data folder and only after SETUP.EXE
            ' reported success.
            strWAEUpdateShareDir = Path.Combine(strSQLUSERDBDIR, frm_MM.conIXLAROUpdShareFolderName)
            CreateDir(strWAEUpdateShareDir)

            Return True

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Copies only the subfolders of FileSrvFiles beside the running assembly, each into a folder
    ''' of the same name under the file-server folder; loose files in the FileSrvFiles root are not
    ''' copied. A missing source folder throws, and with overwrite off a file that already exists in
    ''' a target makes CopyDirectory throw; both end in StartSetup's Catch.
    ''' </summary>
    Private Sub CopyFiles(ByVal strFileSrvDir As String)
        Dim strFileSrvFilesDirFullPath As String
        strFileSrvFilesDirFullPath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location), "FileSrvFiles")

        Dim dirInfo As New DirectoryInfo(strFileSrvFilesDirFullPath)
        Dim dirsInfo As DirectoryInfo() = dirInfo.GetDirectories()

        For Each dirCur As DirectoryInfo In dirsInfo
            Dim target As String = Path.Combine(strFileSrvDir, dirCur.Name)

            My.Computer.FileSystem.CopyDirectory(dirCur.FullName, target)
        Next
    End Sub

    ''' <summary>
    ''' Starts SETUP.EXE from the extract folder and blocks until it exits; its exit code decides
    ''' the result. The label is repainted on each step so the user sees progress in a form that
    ''' otherwise does not redraw during the wait.
    ''' </summary>
    Public Function RunSilentSetup(ByVal strSetupExtractDir As String, ByVal strSAPwd As String) As Boolean
        Dim proc As Process
        Dim strSetupFullPath As String
        Dim args As String
        Try
            proc = New Process

            strSetupFullPath = ""
            args = ""
            Dim sw_total As New Stopwatch()

            strSetupFullPath = Path.Combine(strSetupExtractDir, "SETUP.EXE")
            ' The check box chooses between /UIMODE=AutoAdvance, where setup shows its pages and
            ' moves on by itself, and /QS, which shows progress only. The ini path here is the
            ' same one StartSetup edited.
            args = IIf(cbxShowInstallDialog.Checked, "/UIMODE=AutoAdvance", "/QS") & " " _
                & "/ConfigurationFile=" & clsString.QuoteString(Path.Combine(strSetupExtractDir, conSqlSrvSetupIniFileName), DQ) _
                & " /SAPWD=" & clsString.QuoteString(strSAPwd, DQ)

            proc.StartInfo.FileName = strSetupFullPath
            proc.StartInfo.Arguments = args

            sw_total.Start()

            proc.Start()
            lblInfoMsg.Text = "Installation läuft..." & vbCrLf & "Process-Name: " & proc.ProcessName & vbCrLf & "Process-ID: " & proc.Id.ToString
            lblInfoMsg.BackColor = Color.Khaki
            ' DoEvents and Refresh let the label paint before WaitForExit blocks the UI thread.
            Application.DoEvents()
            Me.lblInfoMsg.Refresh()
            Application.DoEvents()

            ' There is no timeout. True means that the process has ended with exit code 0, or 3010
            ' (done, restart needed).
            proc.WaitForExit()
            sw_total.Stop()
            Application.DoEvents()

            ' Any other exit code leaves the label showing the code, which is the only hint at
            ' what setup reported.
            If proc.ExitCode <> 0 AndAlso proc.ExitCode <> 3010 Then
                lblInfoMsg.Text = "Installation fehlgeschlagen." & vbCrLf & "Exitcode: " & proc.ExitCode.ToString
                Return False
            End If

            ' The duration is shown as hours, minutes and seconds, for example 00:12:34.
            lblInfoMsg.Text = "Installation beendet :-)" & vbCrLf & "Dauer: " & sw_total.Elapsed.ToString("hh\:mm\:ss").Split("."c)(0)
            lblInfoMsg.BackColor = Color.YellowGreen
            Application.DoEvents()

            Return True
        Catch ex As Exception
            ' Unlike the other steps this one shows the full exception text, stack trace included,
            ' in a plain message box.
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks that the ini template and the package exist. The package is copied into
    ''' %TEMP%\SqlSrvSetup and unpacked to its extract subfolder, and the template is copied beside
    ''' SETUP.EXE. All failures are shown and return False.
    ''' </summary>
    Public Function ExtractSetupPackageAndCopyConfigIni(ByRef strRet_ExtractDir As String) As Boolean
        Dim strSetupPackageExeFullPath As String
        Dim strIniFileFullPath As String
        ' Set only after the package has been copied, so the Finally deletes the temp copy and
        ' never the file the user selected.
        Dim blnTempCopy As Boolean = False
        strSetupPackageExeFullPath = ""
        strIniFileFullPath = ""
        Try
            strSetupPackageExeFullPath = Me.txtSetupPackageExeFullPath.Text.Trim
            Dim blnExists As Boolean
            strIniFileFullPath = GetIniFileFullPath(blnExists)
            If Not IO.File.Exists(strIniFileFullPath) Then
                Throw New Exception("Config.ini-Datei nicht verfügbar." & vbCrLf & strIniFileFullPath)
            End If
            If String.IsNullOrEmpty(strSetupPackageExeFullPath) Then
                Throw New Exception("Pfad für Setup-Package fehlt!")
            End If
            If Not IO.File.Exists(strSetupPackageExeFullPath) Then
                Throw New Exception("Setup-Package nicht verfügbar." & vbCrLf & strSetupPackageExeFullPath)
            End If

            Dim procSetup As Process = New Process
            Dim args As String = ""
            ' Timeout in milliseconds: 300000 is the 300 s named in the message at the timeout
            ' branch.
            Dim iExtractTimeOut As Integer = 300000
            Dim tempDir As String = Path.Combine(Path.GetTempPath(), "SqlSrvSetup")
            Dim extractDir As String
            ' The whole temp folder is deleted first, so files from an earlier extraction cannot
            ' mix with the new ones.
            If Directory.Exists(tempDir) Then
                Directory.Delete(tempDir, True)
            End If
            extractDir = Path.Combine(tempDir, "extract")
            CreateDir(extractDir)
            ' The ByRef result is set before the copy and the extraction, so on a later failure
            ' the caller still gets the folder path.
            strRet_ExtractDir = extractDir

            'Kopieren des Setup-Package in temp-Verzeichnis
            File.Copy(strSetupPackageExeFullPath, Path.Combine(tempDir, Path.GetFileName(strSetupPackageExeFullPath)), True)
            strSetupPackageExeFullPath = Path.Combine(tempDir, Path.GetFileName(strSetupPackageExeFullPath))
            blnTempCopy = True

            ' The package is run from its temp copy with /extract into the extract folder and /q
            ' so it shows no dialogs.
            args = "/extract /X:""" & extractDir & """ /q"
            procSetup.StartInfo.FileName = strSetupPackageExeFullPath
            procSetup.StartInfo.Arguments = args
            procSetup.Start()
            If procSetup.WaitForExit(iExtractTimeOut) Then
                ' The template is copied without overwrite; if the package already put a file of
                ' that name in the extract folder, the copy throws and the method returns False.
                File.Copy(strIniFileFullPath, Path.Combine(extractDir, Path.GetFileName(strIniFileFullPath)))
                Return True
            Else
                Throw New Exception("Timeout von " & (iExtractTimeOut / 1000).ToString & "s beim Entpacken des Setup-Packages überschritten.")
            End If
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "")
            Return False
        Finally
            ' Runs after the Return as well, so the temp copy is removed on success too. Errors
            ' from a file that is still locked, for example after the timeout, are swallowed so
            ' they cannot replace the real result.
            If blnTempCopy Then
                Try
                    File.Delete(strSetupPackageExeFullPath)
                Catch exDel As IOException
                Catch exDel As UnauthorizedAccessException
                End Try
            End If

        End Try
    End Function
    Private Sub CreateDir(ByVal strDir As String)
        If Not Directory.Exists(strDir) Then
            Directory.CreateDirectory(strDir)
        End If
    End Sub
    ''' <summary>
    ''' Edits the extracted copy of the ini: loads it, replaces the values of six keys, then writes
    ''' it back. Each key must be present in the file; the first missing one shows a message and
    ''' returns False without saving.
    ''' </summary>
    Public Function SetSqlSrvConfigIniValues(ByVal strIniFullPath As String,
                                              ByVal strINSTALLSQLDATADIR As String,
                                              ByVal strSQLUSERDBDIR As String,
                                              ByVal strSQLBACKUPDIR As String,
                                              ByVal strSQLTEMPDBDIR As String,
                                              ByVal strSQLSYSADMINACCOUNTS As String,
                                              ByVal strADDCURRENTUSERASSQLADMIN As String) As Boolean
        If Not File.Exists(strIniFullPath) Then
            MsgBox("Die Config-Datei für das SQL-Server-Setup ist nicht verfügbar!" & vbCrLf & strIniFullPath)
            Return False
        End If

        Dim strIniFile As String
        Dim iniFileLinesArr As String()
        strIniFile = LoadIniFileAsText(strIniFullPath)

        ' Lines are split on CRLF and later joined with CRLF, so the saved file keeps the
        ' template's line layout.
        iniFileLinesArr = strIniFile.Split({vbCrLf}, StringSplitOptions.None)
        If Not SetIniFileValue(iniFileLinesArr, "INSTALLSQLDATADIR", strINSTALLSQLDATADIR) Then Return False
        If Not SetIniFileValue(iniFileLinesArr, "SQLUSERDBDIR", strSQLUSERDBDIR) Then Return False
        If Not SetIniFileValue(iniFileLinesArr, "SQLBACKUPDIR", strSQLBACKUPDIR) Then Return False
        If Not SetIniFileValue(iniFileLinesArr, "SQLTEMPDBDIR", strSQLTEMPDBDIR) Then Return False
        If Not SetIniFileValue(iniFileLinesArr, "ADDCURRENTUSERASSQLADMIN", strADDCURRENTUSERASSQLADMIN) Then Return False
        ' An empty list, or one that is only the quoted empty string, does not write an empty
        ' value; the SQLSYSADMINACCOUNTS line is commented out with a semicolon instead.
        If Not String.IsNullOrEmpty(strSQLSYSADMINACCOUNTS) AndAlso Not strSQLSYSADMINACCOUNTS = clsString.QuoteString("", DQ) Then
            If Not SetIniFileValue(iniFileLinesArr, "SQLSYSADMINACCOUNTS", strSQLSYSADMINACCOUNTS) Then Return False
        Else
            If Not SetIniFileValue(iniFileLinesArr, "SQLSYSADMINACCOUNTS", ";", True) Then Return False
        End If

        strIniFile = Join(iniFileLinesArr, vbCrLf)

        If Not SaveIniFile(strIniFullPath, strIniFile) Then Return False

        Return True

    End Function
    ''' <summary>
    ''' Finds the first line whose text after leading spaces starts with the key and an equals sign,
    ''' ignoring case, and changes only that line in the array. Example: "  sqlbackupdir=X" becomes
    ''' "SQLBACKUPDIR=" plus the new value, dropping the indent. A line already starting with a
    ''' semicolon does not match, so an already commented key counts as not found.
    ''' </summary>
    Private Function SetIniFileValue(ByRef iniFileLinesArr As String(), ByVal strKeyName As String, ByVal strVal As String, Optional ByVal blnMakeCommentLine As Boolean = False) As Boolean
        Dim iRow As Integer
        Dim strRow As String = ""

        For iRow = 0 To iniFileLinesArr.Length - 1
            strRow = iniFileLinesArr(iRow)
            If strRow.TrimStart.StartsWith(strKeyName & "=", StringComparison.OrdinalIgnoreCase) Then
                If Not blnMakeCommentLine Then
                    strRow = strKeyName & "=" & strVal
                Else
                    ' In comment mode the value is kept and a semicolon is put in front so the
                    ' setup ignores the key.
                    If Not strRow.StartsWith(";") Then
                        strRow = ";" & strRow
                    End If
                End If
                iniFileLinesArr(iRow) = strRow
                Return True
            End If
        Next

        MsgBox("Eintrag " & strKeyName & " nicht gefunden in Config-ini-Datei")

        Return False
    End Function
    ''' <summary>
    ''' Returns the template path in the setup folder beside the assembly; blnExists tells the
    ''' caller whether it is there.
    ''' </summary>
    Private Function GetIniFileFullPath(Optional ByRef blnExists As Boolean = False) As String
        Dim ret As String = ""
        ret = Path.Combine(GetSqlSrvSetupDirFullPath, conSqlSrvSetupIniFileName)
        blnExists = IO.File.Exists(ret)
        Return ret
    End Function
    Private Function GetSqlSrvSetupDirFullPath() As String
        Dim strRet As String
        strRet = ""
        strRet = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location), conSqlSrvSetupSubDirName)
        Return strRet
    End Function
    ''' <summary>
    ''' Returns Nothing after showing the error when the file is missing or cannot be read.
    ''' </summary>
    Private Function LoadIniFileAsText(ByVal strIniFullPath As String) As String
        Try
            Dim strRet As String = ""

            If Not File.Exists(strIniFullPath) Then
                Throw New Exception(String.Format("ini-File ist nicht unter {0} verfügbar!", strIniFullPath))
            End If

            strRet = My.Computer.FileSystem.ReadAllText(strIniFullPath)

            Return strRet

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Overwrites the whole file with the new text; on failure the error is shown and False stops
    ''' StartSetup before SETUP.EXE runs.
    ''' </summary>
    Private Function SaveIniFile(ByVal strIniFullPath As String, ByVal strIniFileText As String) As Boolean
        Try
            My.Computer.FileSystem.WriteAllText(strIniFullPath, strIniFileText, False)
            Return True
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "")
            Return False
        End Try
    End Function
    Private Sub cbxADDCURRENTUSERASSQLADMIN_CheckedChanged(sender As Object, e As EventArgs) Handles cbxADDCURRENTUSERASSQLADMIN.CheckedChanged
    End Sub

    ''' <summary>
    ''' Lets the user pick the package executable, starting in the Downloads folder.
    ''' </summary>
    Private Sub btnSetSqlSrvSetupExeFullPathDlg_Click(sender As Object, e As EventArgs) Handles btnSetSqlSrvSetupExeFullPathDlg.Click
        Dim dlg As New OpenFileDialog
        dlg.InitialDirectory = New clsIO().GetDownloadsPath
        dlg.CheckFileExists = True
        dlg.Filter = "exe files (*.exe)|*.exe"
        If dlg.ShowDialog = DialogResult.OK Then
            Me.txtSetupPackageExeFullPath.Text = dlg.FileName
        End If
    End Sub

    Private Sub btnOpenDownloadPage_Click(sender As Object, e As EventArgs) Handles btnOpenDownloadPage.Click
        ' Opens the package download page in the default browser.
        System.Diagnostics.Process.Start("https://galtetor.example/download/sql-server")
    End Sub

    Private Sub btnShowSystemInfo_Click(sender As Object, e As EventArgs) Handles btnShowSystemInfo.Click
        Process.Start(Environment.ExpandEnvironmentVariables("%windir%\system32\msinfo32.exe"))
    End Sub

    ''' <summary>
    ''' Repeats the folder dialog until an acceptable base folder is chosen; Cancel leaves the text
    ''' box unchanged. The folder must lie on a lettered fixed drive.
    ''' </summary>
    Private Sub btnSetWAEBaseDirFullPathDlg_Click(sender As Object, e As EventArgs) Handles btnSetWAEBaseDirFullPathDlg.Click
        Dim strSelPath As String

        Dim strAvailableDrives As String

        Try
            strAvailableDrives = GetDriveListTypeFixed()
            strSelPath = ""
            Do
                Dim dlg As New FolderBrowserDialog
                dlg.RootFolder = Environment.SpecialFolder.MyComputer
                If dlg.ShowDialog = DialogResult.OK Then
                    strSelPath = dlg.SelectedPath
                    If String.IsNullOrEmpty(strSelPath) Then
                        Exit Sub
                    Else
                        ' The first three characters must look like a drive root. Example:
                        ' "d:\Data" gives "D:\", which matches; a network path does not and gets
                        ' the drive hint. A path shorter than three characters makes Substring
                        ' throw into the Catch.
                        Dim strDrive As String = strSelPath.Substring(0, 3).ToUpper

                        If Not strDrive Like "[A-Z]:\" Then
                            MsgBox("Bitte nur Laufwerke auswähle!" & vbCrLf _
                                    & "A:\ bis Z:\")
                        Else
                            Dim di As New System.IO.DriveInfo(strDrive)
                            If Not di.DriveType = IO.DriveType.Fixed Then
                                MsgBox("Als Laufwerk sind nur lokale Laufwerke zulässig." & vbCrLf _
                                        & "Idealerweise eine SSD-Datenplatte, die nicht die System-Platte (C:\) ist. z.B. D:\" & vbCrLf & vbCrLf _
                                        & strAvailableDrives)
                            Else
                                ' C:\ is accepted without a question only when it is the only
                                ' fixed drive. Otherwise the user is asked: No keeps C:\, Yes
                                ' shows the dialog again. Any other fixed drive is accepted at
                                ' once.
                                If di.Name.ToUpper = "C:\" AndAlso Not strAvailableDrives.ToUpper = "C:\" Then
                                    If MsgBox("Sie sollten nach Möglichkeit nicht die System-Platte (Laufwerk C:\) verwenden!" & vbCrLf _
                                            & "Es sind offensichtlich noch andere Laufwerke vorhanden, die womöglich besser geeignet sind." & vbCrLf _
                                            & strAvailableDrives & vbCrLf & vbCrLf _
                                            & "Möchten Sie Sie ein anderes Laufwerk auswählen?",
                                             MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Do
                                Else
                                    Exit Do
                                End If
                            End If
                        End If
                    End If
                Else
                    Exit Sub
                End If
            Loop

            Me.txtWAEBaseDirFullPath.Text = strSelPath

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "")

        End Try
    End Sub
    ''' <summary>
    ''' Returns the roots of all fixed drives joined by semicolons, for example "C:\;D:\"; it is
    ''' used in the messages and to tell whether C:\ is the only one.
    ''' </summary>
    Private Function GetDriveListTypeFixed() As String
        Dim driveNames As System.IO.DriveInfo()

        driveNames = System.IO.DriveInfo.GetDrives
        Dim fixedDriveNameList As New List(Of String)
        For Each itm As System.IO.DriveInfo In driveNames
            If itm.DriveType = IO.DriveType.Fixed Then fixedDriveNameList.Add(itm.Name)
        Next
        Return Join(fixedDriveNameList.ToArray, ";")
    End Function

    ''' <summary>
    ''' The return value is ignored: the file explorer opens on whatever folder was set, which stays
    ''' empty if the checks failed before the extract folder was made.
    ''' </summary>
    Private Sub btnExtractSetupPackage_Click(sender As Object, e As EventArgs) Handles btnExtractSetupPackage.Click
        Dim strPathOut As String = ""
        ExtractSetupPackageAndCopyConfigIni(strRet_ExtractDir:=strPathOut)
        clsToolsDiv.ShowWinExplorer(vInitDirOrFileToSelect:=strPathOut)
    End Sub

    Private Sub btnCheckFirewallState_Click(sender As Object, e As EventArgs) Handles btnCheckFirewallState.Click
        ' Opens the firewall applet of the Control Panel.
        Process.Start("control.exe", "firewall.cpl")
    End Sub

    Private Sub btnOpenWF_Click(sender As Object, e As EventArgs) Handles btnOpenWF.Click
        ' Opens the Windows Firewall console through cmd.exe.
        Shell("cmd.exe /C " & Path.Combine(Environment.GetFolderPath(
                    Environment.SpecialFolder.SystemX86), "wf.msc"))
    End Sub

    ''' <summary>
    ''' Offers the user's domain and a backslash as a starting value. The entry is appended with a
    ''' semicolon and outer semicolons are trimmed, so an empty box plus "DOM\bob" gives just
    ''' "DOM\bob". Cancel returns an empty string and changes nothing.
    ''' </summary>
    Private Sub btnAddSysAdminUserAccount_Click(sender As Object, e As EventArgs) Handles btnAddSysAdminUserAccount.Click
        Dim userName = Environment.UserDomainName
        Dim userInput = InputBox("Syntax:  Domäne\UserName", "Benutzer hinzufügen...", userName & "\")
        If Not String.IsNullOrEmpty(userInput) Then
            Me.txtSQLSYSADMINACCOUNTS.Text = (Me.txtSQLSYSADMINACCOUNTS.Text & ";" & userInput).Trim(";"c)
        End If
    End Sub

    Private Sub btnOpenSqlSrvConfigMgr_Click(sender As Object, e As EventArgs) Handles btnOpenSqlSrvConfigMgr.Click
        Dim mgr As New clsSqlSrvMgmt
        mgr.OpenSqlSrvConfigMgr()
    End Sub

    ''' <summary>
    ''' The password is asked twice and stored only when both entries match exactly, case included;
    ''' a mismatch clears the box, so StartSetup then refuses to run. Cancel in either dialog keeps
    ''' the old value.
    ''' </summary>
    Private Sub btnSAPwdVerify_Click(sender As Object, e As EventArgs) Handles btnSAPwdVerify.Click
        Dim strPwd1 As String = ""
        Dim strPwd2 As String = ""
        Dim toolsDiv As New clsToolsDiv
        MsgBox("Hinweis:" & vbCrLf & vbCrLf _
               & "Das Password muss ggf. einer Kennwortrichtline für dieses System genügen und daher ausreichend komplex sein." & vbCrLf & vbCrLf _
               & "(Die Installation funktioniert offenbar dennoch ohne Fehlermeldung, aber der SQL-Server-Dienst ist dann ggf. dennoch nicht verfügbar.)")
        Dim dlgResult As clsEnums.DialogResultEnum
        strPwd1 = toolsDiv.GetPwdFromDialog("Password für den SQL-Server 'sa' Login", dlgResult)
        If Not dlgResult = clsEnums.DialogResultEnum.OK Then Return
        strPwd2 = toolsDiv.GetPwdFromDialog("VERIFY / Wiederholen" & vbCrLf & "Password für den SQL-Server 'sa' Login", dlgResult)
        If Not dlgResult = clsEnums.DialogResultEnum.OK Then Return
        If strPwd1.Equals(strPwd2, StringComparison.Ordinal) Then
            Me.txtSAPwd.Text = strPwd1
        Else
            Me.txtSAPwd.Text = ""
            MsgBox("Die Eingabe des Passworts war nicht 2x identisch.")
        End If
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        Dim val As Integer = 0
        val = clsToolsDiv.GetValueFromDialog({1, "TCP/IP Port einstellen im SQL-Server Configuration Manager"},
                                 "Bitte einen Eintrag aus der Liste auswählen.",
                                 "Eintrag auswählen...")
        ' Zero means no entry was chosen; choice 1 opens the help image from the setup folder in
        ' the default viewer.
        If val = 0 Then Exit Sub
        Dim strUserManualFullPath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location), conSqlSrvSetupSubDirName)
        Select Case val
            Case 0
                ' Nop
            Case 1
                Process.Start(Path.Combine(strUserManualFullPath, "hlp_TCP_IP_Port.png"))
        End Select
    End Sub

    Private Sub btnPwdRuleShow_Click(sender As Object, e As EventArgs) Handles btnPwdRuleShow.Click
        Dim strBAT As String
        ' Writes a batch file into the current working folder, overwriting any earlier one. It
        ' shows the local and the domain password policy with net accounts, and the pause keeps
        ' the window open. Shell waits until the window is closed.
        strBAT = "@ECHO ~~~~~~~~~~~~~ lokal: ~~~~~~~~~~~~~" & vbCrLf & "net accounts" & vbCrLf
        strBAT &= "@ECHO ~~~~~~~~~~~~~ domain: ~~~~~~~~~~~~~" & vbCrLf & "net accounts /domain" & vbCrLf
        strBAT &= vbCrLf & "pause"
        My.Computer.FileSystem.WriteAllText("CheckPwdRule.BAT", strBAT, False, System.Text.Encoding.ASCII)
        Shell("CheckPwdRule.BAT", AppWinStyle.NormalFocus, True)
    End Sub

    ''' <summary>
    ''' Opens the setup folder with the ini template in the file explorer, so the template can be
    ''' edited before a run.
    ''' </summary>
    Private Sub btnOpenConfigurationIniDir_Click(sender As Object, e As EventArgs) Handles btnOpenConfigurationIniDir.Click
        Dim dirSetup As String
        dirSetup = GetSqlSrvSetupDirFullPath()
        clsToolsDiv.ShowWinExplorer(dirSetup)
    End Sub
End Class
