' Builds and runs a list of copy jobs held in a grid-bound DataTable. Each job copies one file or
' a whole directory tree from a source path to a destination path. Jobs come from
' btnAddJobDlg_Click or AddCopyJob, and double-clicking the Src or Dest cell of an existing row
' picks a new path. RunCopyJobs walks the rows in order: it copies single files directly and hands
' directories to CopyFolderRecursive, which calls CopyFolderFiles for each folder and then
' recurses into its subfolders. Counts travel back through ByRef parameters, and folder failures
' collect in the shared _LogText builder, whose content ends up in the row's ReturnInfo column.
Imports System.IO
Imports System.Text

Public Class frmFileCopyJob

    ''' <summary>
    ''' Backing store for dgvCopyList. Every job is one row, and RunCopyJobs writes each job's
    ''' result into its ReturnInfo column.
    ''' </summary>
    Private _dtCopyList As DataTable

    ''' <summary>
    ''' NotDefined (0) marks a row whose job type has not been chosen yet. The double-click handler
    ''' refuses to open path dialogs while a row still has it.
    ''' </summary>
    Public Enum FileOrDirEnum
        NotDefined = 0
        File = 1
        Directory = 2
    End Enum

    Private Sub CreateCopyListTable()
        ' Only JobID, FileOrDir, Src and Dest are made non-nullable below. Title and ReturnInfo
        ' stay optional, and new rows store DBNull in them.
        _dtCopyList = clsDataSQLTools.CreateDataTableDfn(
            New Object() {
                "JobID", GetType(Integer),
                "FileOrDir", GetType(Integer),
                "Src", GetType(String),
                "Dest", GetType(String),
                "Title", GetType(String),
                "ReturnInfo", GetType(String)},
            "JobID",
            "CopyList",
            "JobID")
        _dtCopyList.Columns("JobID").AllowDBNull = False
        _dtCopyList.Columns("FileOrDir").AllowDBNull = False
        _dtCopyList.Columns("Src").AllowDBNull = False
        _dtCopyList.Columns("Dest").AllowDBNull = False
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        ' The table has to exist before it becomes the grid's data source, so the setup calls
        ' below work on the bound columns.
        CreateCopyListTable()
        dgvCopyList.DataSource = _dtCopyList

        Dim dtCbxLookup As DataTable
        ' Lookup list for the FileOrDir combo column, built from FileOrDirEnum so the choices
        ' follow the enum values.
        dtCbxLookup = clsEnums.EnumToDataTable(GetType(FileOrDirEnum), "ID", " ", "", "ID<>0", False, "(n/a)")

        clsDataGrid.AutoResizeColumsOnMinMaxWidth(dgvCopyList, DataGridViewAutoSizeColumnMode.ColumnHeader, 50, 200)

        clsDataGrid.AddComboBoxColumn(dgvCopyList,
                                      "FileOrDir",
                                      dtCbxLookup,
                                      Nothing, "0", "1", False, -1, -1, True, "", "", Nothing,
                                      DataGridViewComboBoxDisplayStyle.ComboBox, FlatStyle.Flat, -1, " ", -1)
        clsDataGrid.ApplyDefaultCellStyle(dgvCopyList, clsDataGrid.DataGridViewCellStyleEnum.Standard, "", -1)

        ' Calling the base last raises the Load event only after the grid is bound and styled.
        MyBase.OnLoad(e)
    End Sub

    Private Sub btnAddJobDlg_Click(sender As Object, e As EventArgs) Handles btnAddJobDlg.Click
        Dim strSrc As String = ""
        Dim strDest As String = ""
        Dim FileOrDir As FileOrDirEnum
        Try

            ' The dialog's result is converted back to FileOrDirEnum, and a NotDefined result ends
            ' the handler without adding a job.
            FileOrDir = CInt(clsToolsDiv.GetValueFromDialog(
                                {FileOrDirEnum.Directory, FileOrDirEnum.Directory.ToString,
                                  FileOrDirEnum.File, FileOrDirEnum.File.ToString},
                                            "Verzeichnis oder Datei kopieren?",
                                            "Eintrag auswählen...",
                                            FileOrDirEnum.Directory, False, FileOrDirEnum.NotDefined,
                                            "", clsEnums.ShowFormMode.ShowDialog, False,
                                            clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow, 2, "0", False, 0,
                                            clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None))
            If FileOrDir = FileOrDirEnum.NotDefined Then Exit Sub
            ' The source is chosen first because its full path seeds the proposed file name and
            ' default extension of the save dialog below.
            Select Case FileOrDir
                Case FileOrDirEnum.File
                    strSrc = Me.OpenFileDlg()
                    If String.IsNullOrEmpty(strSrc) Then Exit Sub
                Case FileOrDirEnum.Directory
                    strSrc = Me.OpenDirDlg()
                    If String.IsNullOrEmpty(strSrc) Then Exit Sub
            End Select
            Select Case FileOrDir
                Case FileOrDirEnum.File
                    strDest = Me.SaveFileDlg(strSrc)
                    If String.IsNullOrEmpty(strDest) Then Exit Sub
                    ' Cancel abandons the job. OK keeps it, and RunCopyJobs later deletes and
                    ' replaces the existing file.
                    If File.Exists(strDest) Then
                        If MsgBox("Die Datei existiert bereits!" & vbCrLf & vbCrLf &
                                  "Datei überschreiben?", MsgBoxStyle.OkCancel + MsgBoxStyle.Question) = MsgBoxResult.Cancel Then
                            Exit Sub
                        End If
                    End If
                Case FileOrDirEnum.Directory
                    strDest = Me.SaveDirDlg()
                    If String.IsNullOrEmpty(strDest) Then Exit Sub
            End Select
            ' AddCopyJob throws when source and destination match, and the catch below shows that
            ' as a message instead of adding the row.
            AddCopyJob(FileOrDir, strSrc, strDest)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
        End Try
    End Sub

    Private Function OpenFileDlg() As String
        Dim dlg As New OpenFileDialog
        dlg.Title = "Bitte die zu kopierende Datei auswählen."
        dlg.Multiselect = False
        dlg.CheckPathExists = True
        dlg.CheckFileExists = True
        ' An empty string means the dialog was cancelled; callers treat an empty path as abort or
        ' no change.
        If dlg.ShowDialog <> Windows.Forms.DialogResult.OK Then Return ""
        Return dlg.FileName
    End Function

    Private Function SaveFileDlg(Optional strSrcFilePath As String = "") As String
        Dim dlg As New SaveFileDialog
        dlg.Title = "Bitte Ziel-Datei auswählen."
        ' The source path becomes the proposed name. For C:\Data\report.pdf the default extension
        ' becomes .pdf, so a typed name copy is saved as copy.pdf.
        dlg.FileName = strSrcFilePath
        dlg.DefaultExt = Path.GetExtension(strSrcFilePath)
        dlg.AddExtension = True
        dlg.OverwritePrompt = True
        dlg.CheckFileExists = False
        ' The target folder need not exist yet, since RunCopyJobs creates a missing parent
        ' directory before copying.
        dlg.CheckPathExists = False
        If dlg.ShowDialog <> Windows.Forms.DialogResult.OK Then Return ""
        Return dlg.FileName
    End Function

    Private Function OpenDirDlg() As String
        Dim dlg As New FolderBrowserDialog
        dlg.Description = "Bitte das zu kopierende Verzeichnis auswählen."
        ' Browsing starts at the computer level so that any drive can be picked.
        dlg.RootFolder = Environment.SpecialFolder.MyComputer
        If dlg.ShowDialog <> Windows.Forms.DialogResult.OK Then Return ""
        Return dlg.SelectedPath
    End Function

    ''' <summary>
    ''' Same as OpenDirDlg apart from the prompt, and it returns an empty string when the dialog is
    ''' cancelled.
    ''' </summary>
    Private Function SaveDirDlg() As String
        Dim dlg As New FolderBrowserDialog
        dlg.Description = "Bitte das Ziel-Verzeichnis auswählen."
        dlg.RootFolder = Environment.SpecialFolder.MyComputer
        If dlg.ShowDialog <> Windows.Forms.DialogResult.OK Then Return ""
        Return dlg.SelectedPath
    End Function

    Public Sub AddCopyJob(FileOrDir As FileOrDirEnum, strSrc As String, strDest As String, Optional strTitle As String = "")
        ' Trailing backslashes are removed and case is ignored before comparing, so C:\Data\ and
        ' c:\data count as the same path and are rejected.
        If strSrc.TrimEnd("\"c).Equals(strDest.TrimEnd("\"c), StringComparison.OrdinalIgnoreCase) Then
            Throw New Exception("Quelle und Ziel dürfen nicht identisch sein!")
        End If
        ' An empty title and the not-yet-run result are both stored as DBNull.
        _dtCopyList.Rows.Add(
                            Nothing,
                            FileOrDir,
                            strSrc,
                            strDest,
                            If(String.IsNullOrEmpty(strTitle), DBNull.Value, CObj(strTitle)),
                            DBNull.Value)
        ' Columns are refit to their content, with widths kept between 50 and 500.
        clsDataGrid.AutoResizeColumsOnMinMaxWidth(dgvCopyList, DataGridViewAutoSizeColumnMode.AllCells, 50, 500)
    End Sub

    Private Sub btnStartCopy_Click(sender As Object, e As EventArgs) Handles btnStartCopy.Click
        ' Only btnStartCopy is wired to this handler, so the cast to Button holds.
        Dim btnClicked As Button = CType(sender, Button)
        Dim BtnOriginalBack As System.Drawing.Color
        BtnOriginalBack = btnClicked.BackColor
        Try
            ' The copy runs on the UI thread, so Refresh and DoEvents paint the yellow colour
            ' before the blocking work starts. Finally restores the colour even when the run
            ' throws.
            btnClicked.BackColor = Color.Yellow
            btnClicked.Refresh()
            Application.DoEvents()
            RunCopyJobs()
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
        Finally
            btnClicked.BackColor = BtnOriginalBack
        End Try
    End Sub

    ''' <summary>
    ''' When False, RunCopyJobs and CopyFolderFiles skip grid resizing and progress label updates.
    ''' </summary>
    Public Property UpdateDisplayedForm As Boolean = True

    Private _InfoShowText As String = ""
    Public Property InfoShowText As String
        Set(value As String)
            ' The label is refreshed at once because long copies block the message loop, and it
            ' would otherwise not repaint.
            _InfoShowText = value
            lblInfoShow.Text = _InfoShowText
            lblInfoShow.Refresh()
        End Set
        Get
            Return _InfoShowText
        End Get
    End Property

    Public Sub RunCopyJobs()
        ' Declared outside the loop so the catch block can mark the row that was being processed
        ' when the exception occurred.
        Dim r As DataRow = Nothing
        Dim FileOrDir As FileOrDirEnum
        Dim strSource As String = ""
        Dim strTarget As String = ""
        Dim strTargetPath As String
        Try
            ' Rows run in grid order. A FileOrDir value other than File or Directory matches no
            ' case, and that row gets no result.
            For Each r In _dtCopyList.Rows
                FileOrDir = CInt(r("FileOrDir"))
                strSource = CStr(r("Src"))
                strTarget = CStr(r("Dest"))
                Select Case FileOrDir
                    Case FileOrDirEnum.File
                        ' Repeated here because rows edited directly in the grid never pass
                        ' through AddCopyJob's check.
                        If strSource.TrimEnd("\"c).Equals(strTarget.TrimEnd("\"c), StringComparison.OrdinalIgnoreCase) Then
                            Throw New Exception("Quelle und Ziel dürfen nicht identisch sein!")
                        End If
                        ' An existing target is deleted first and a missing parent folder is
                        ' created, so a destination in a new folder still works. The copy itself
                        ' also overwrites.
                        If File.Exists(strTarget) Then
                            File.Delete(strTarget)
                        End If
                        strTargetPath = Path.GetDirectoryName(strTarget)
                        If Not Directory.Exists(strTargetPath) Then
                            Directory.CreateDirectory(strTargetPath)
                        End If
                        File.Copy(strSource, strTarget, True)
                        r("ReturnInfo") = "OK"
                    Case FileOrDirEnum.Directory
                        Dim intCopied As Integer = 0
                        Dim intError As Integer = 0
                        Dim intProc As Integer = 0
                        ' The log is shared with CopyFolderRecursive through WriteToLogFile.
                        ' Clearing it before each directory job keeps each row's error text
                        ' limited to that job.
                        _LogText.Clear()
                        ' The omitted arguments take their defaults: the target is not deleted
                        ' first, and the mode is alwaysCopy. The three counters come back through
                        ' ByRef.
                        Me.CopyFolderRecursive(strSource, strTarget, , , intCopied, intError, intProc)
                        ' Example: 12 files seen, 10 copied and 2 failed gives "$ERROR$ ~ 2
                        ' Errors; 10 copied; 12 processed" followed by the log lines. With no
                        ' errors the result is "OK ~ 10 copied".
                        If intError = 0 Then
                            r("ReturnInfo") = "OK ~ " & intCopied.ToString & " copied"
                        Else
                            r("ReturnInfo") = "$ERROR$ ~ " & intError.ToString & " Errors; " & intCopied.ToString & " copied; " & intProc.ToString & " processed" & vbCrLf & _LogText.ToString
                        End If

                End Select
                If UpdateDisplayedForm Then clsDataGrid.AutoResizeColumsOnMinMaxWidth(dgvCopyList, DataGridViewAutoSizeColumnMode.AllCells, 50, 500)
            Next
        Catch ex As Exception
            ' The try surrounds the whole loop, so one failing file job stops all later rows, and
            ' only the current row is marked $ERROR$.
            If r IsNot Nothing Then
                r("ReturnInfo") = "$ERROR$"
            End If
            clsErrHandler.DisplayError(ex, strSource & " ->" & strTarget, clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
        End Try
    End Sub

    ''' <summary>
    ''' copyNewerOnly copies whenever the UTC last-write times differ, in either direction.
    ''' alwaysCopy overwrites existing files. copyRenamedWithLastWriteTime writes a timestamped copy
    ''' and skips it if that name already exists.
    ''' </summary>
    Enum CopyModeEnum
        copyNewerOnly = 1
        alwaysCopy = 2
        copyRenamedWithLastWriteTime = 3
    End Enum

    ''' <summary>
    ''' Raised by CopyFolderFiles once per folder, after that folder's files are handled, with the
    ''' source folder path.
    ''' </summary>
    Public Event FolderCopied(strFolderName As String)

    ''' <summary>
    ''' Destination root of the running recursion, stored without a trailing backslash. It is
    ''' Nothing between runs.
    ''' </summary>
    Private _strRootDestFolder As String = Nothing

    Public Sub CopyFolderRecursive(strSrcFolderFullPath As String, strDestFolderFullPath As String,
                    Optional blnDeleteDestFolderFirst As Boolean = False,
                    Optional intCopyMode As CopyModeEnum = CopyModeEnum.alwaysCopy,
                    Optional ByRef intRetCopied As Integer = 0, Optional ByRef intRetError As Integer = 0, Optional ByRef intRetProcessed As Integer = 0,
                    Optional strSearchPattern As String = "*",
                    Optional strFileExtensionExclusionList As String = "",
                    Optional dblMaxFileSizeMB As Double = 0,
                    Optional dblMinFileSizeMB As Double = 0,
                    Optional dtmMinFileLastWriteTime As Nullable(Of Date) = Nothing,
                    Optional ByVal LogInfo As StringBuilder = Nothing)
        Dim strSubDirectory As String = String.Empty
        Dim strSubDirectoryName As String = String.Empty
        Dim blnIsRoot As Boolean = False
        Try
            ' Only the outermost call finds this Nothing, so it records the root and later clears
            ' it in Finally. Nested calls keep the value.
            If _strRootDestFolder Is Nothing Then
                _strRootDestFolder = strDestFolderFullPath.TrimEnd("\"c)
                blnIsRoot = True
            End If

            ' Files of this folder are copied before its subfolders are visited.
            CopyFolderFiles(strSrcFolderFullPath, strDestFolderFullPath, blnDeleteDestFolderFirst, intCopyMode, intRetCopied, intRetError, intRetProcessed, strSearchPattern, strFileExtensionExclusionList, dblMaxFileSizeMB, dblMinFileSizeMB, dtmMinFileLastWriteTime, LogInfo)

            For Each strSubDirectory In Directory.GetDirectories(strSrcFolderFullPath)
                ' Normalised to match the root path, which was stored without a trailing
                ' backslash.
                If strSubDirectory.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString) Then
                    strSubDirectory = strSubDirectory.Substring(0, strSubDirectory.Length - 1)
                End If
                ' Skipping the destination root keeps a copy from being copied into itself. For
                ' source C:\Data and destination C:\Data\Backup, the subfolder C:\Data\Backup is
                ' not descended into.
                If strSubDirectory.Equals(_strRootDestFolder, StringComparison.OrdinalIgnoreCase) Then Continue For
                strSubDirectoryName = Path.GetFileName(strSubDirectory)
                ' The destination mirrors the source tree. All counters and filters are passed
                ' down, so the totals are cumulative over the whole tree.
                CopyFolderRecursive(strSubDirectory, Path.Combine(strDestFolderFullPath, strSubDirectoryName), blnDeleteDestFolderFirst, intCopyMode, intRetCopied, intRetError, intRetProcessed, strSearchPattern, strFileExtensionExclusionList, dblMaxFileSizeMB, dblMinFileSizeMB, dtmMinFileLastWriteTime, LogInfo)
            Next
        Catch ex As System.UnauthorizedAccessException
            ' An unreadable folder counts as one error and is logged. Because each level catches
            ' its own errors, sibling folders still get processed.
            Console.WriteLine("Zugriff nicht erlaubt auf: " & strSubDirectory)
            intRetError += 1
            WriteToLogFile("No Access on Folder: " & strSrcFolderFullPath)
        Catch ex As Exception
            intRetError += 1
            WriteToLogFile(ex.Message & " " & ex.StackTrace)
        Finally
            ' Clearing the root only in the outermost call lets the next top-level run record a
            ' fresh root.
            If blnIsRoot Then _strRootDestFolder = Nothing
        End Try
    End Sub

    Public Sub CopyFolderFiles(strSrcFolderFullPath As String, strDestFolderFullPath As String,
                    Optional blnDeleteDestFolderFirst As Boolean = False,
                    Optional intCopyMode As CopyModeEnum = CopyModeEnum.alwaysCopy,
                    Optional ByRef intRetCopied As Integer = 0, Optional ByRef intRetError As Integer = 0, Optional ByRef intRetProcessed As Integer = 0,
                    Optional strSearchPattern As String = "*",
                    Optional strFileExtensionExclusionList As String = "",
                    Optional dblMaxFileSizeMB As Double = 0,
                    Optional dblMinFileSizeMB As Double = 0,
                    Optional dtmMinFileLastWriteTime As Nullable(Of Date) = Nothing,
                    Optional ByVal LogInfo As StringBuilder = Nothing)
        Dim fiSrcFile As FileInfo = Nothing
        Dim fiDestFile As FileInfo = Nothing
        Dim diDestFolder As DirectoryInfo = Nothing
        Dim diSrcFolder As DirectoryInfo = Nothing
        Dim strCopyDestFileName As String 'Destination-Dateiname
        Dim blnDoCopy As Boolean = True
        Dim blnDestFileExists As Boolean = False
        Dim blnCreateNewDestDirectory As Boolean = False
        Dim intCopyCount As Integer = 0
        Dim intErrorCount As Integer = 0
        Dim errInfo As New System.Text.StringBuilder


        Try
            If UpdateDisplayedForm Then
                lblPgrInfo.Text = strSrcFolderFullPath
            End If
            ' A missing source folder returns without counting an error. The same happens when
            ' source and destination match after backslashes are trimmed at both ends.
            If Not Directory.Exists(strSrcFolderFullPath) Then Exit Sub

            If strSrcFolderFullPath.Trim("\"c).Equals(strDestFolderFullPath.Trim("\"c), StringComparison.OrdinalIgnoreCase) Then Return
            ' LogInfo, when given, receives the folder path followed by one tab-indented line for
            ' each copied file.
            If LogInfo IsNot Nothing Then
                LogInfo.Append(strSrcFolderFullPath).Append(vbCrLf)
            End If
            diSrcFolder = New DirectoryInfo(strSrcFolderFullPath)
            If blnDeleteDestFolderFirst Then
                Dim blnError As Boolean

                blnError = False
                ' The first delete can fail on read-only files. In that case all file attributes
                ' in the tree are reset and the delete is tried once more; a second failure
                ' reaches the outer catch.
                If Directory.Exists(strDestFolderFullPath) Then
                    diDestFolder = New DirectoryInfo(strDestFolderFullPath)
                    Try
                        Directory.Delete(strDestFolderFullPath, True)
                    Catch ex As UnauthorizedAccessException
                        blnError = True
                    End Try
                    If blnError Then
                        ' -- Read-Only Attribut entfernen
                        For Each fiDestFile In diDestFolder.GetFiles("*", SearchOption.AllDirectories)
                            ResetFileAttributes(fiDestFile)
                        Next
                        Directory.Delete(strDestFolderFullPath, True)
                    End If
                End If
            End If

            If Not Directory.Exists(strDestFolderFullPath) Then
                Directory.CreateDirectory(strDestFolderFullPath)
                blnCreateNewDestDirectory = True
            Else
                blnCreateNewDestDirectory = False
            End If

            ' Entries must include the leading dot, since they are compared with
            ' FileInfo.Extension. For example, ";.TMP;.log;" becomes the list .tmp and .log.
            ' Spaces are not trimmed, so " .log" would never match.
            strFileExtensionExclusionList = strFileExtensionExclusionList.ToLower.Trim(";"c)
            Dim extBlackList As List(Of String) = Nothing
            If Not String.IsNullOrEmpty(strFileExtensionExclusionList) Then
                extBlackList = New List(Of String)(strFileExtensionExclusionList.Split(";"c))
            End If

            For Each fiSrcFile In diSrcFolder.GetFiles(strSearchPattern)
                ' Counts every file matched by the pattern, including files the filters later
                ' skip.
                intRetProcessed += 1
                strCopyDestFileName = Path.Combine(strDestFolderFullPath, fiSrcFile.Name)
                fiDestFile = Nothing
                blnDestFileExists = False
                ' For report.pdf the target becomes report~yyyyMMdd-HHmmss.pdf, built from the
                ' local last-write time, so each version of a file gets its own copy.
                If intCopyMode = CopyModeEnum.copyRenamedWithLastWriteTime Then
                    strCopyDestFileName = strCopyDestFileName.Substring(0, strCopyDestFileName.Length - fiSrcFile.Extension.Length) _
                      & "~" & fiSrcFile.LastWriteTime.ToString("yyyyMMdd-HHmmss") & fiSrcFile.Extension
                End If
                ' Files with an excluded extension are never copied. Otherwise a missing target is
                ' always copied, and an existing one is decided by the copy mode.
                If extBlackList IsNot Nothing AndAlso extBlackList.Contains(fiSrcFile.Extension.ToLower) Then
                    blnDoCopy = False
                Else
                    If Not File.Exists(strCopyDestFileName) Then
                        blnDoCopy = True
                    Else
                        fiDestFile = New FileInfo(strCopyDestFileName)
                        blnDestFileExists = True
                        If intCopyMode = CopyModeEnum.alwaysCopy Then
                            blnDoCopy = True
                        ElseIf intCopyMode = CopyModeEnum.copyNewerOnly Then
                            If fiSrcFile.LastWriteTimeUtc <> fiDestFile.LastWriteTimeUtc Then
                                blnDoCopy = True
                            Else
                                blnDoCopy = False
                            End If
                        ElseIf intCopyMode = CopyModeEnum.copyRenamedWithLastWriteTime Then
                            blnDoCopy = False
                        End If
                    End If
                End If
                ' Sizes are measured in MB of 1024² bytes. A 3,145,728-byte file is 3 MB and is
                ' skipped when the maximum is 2; a limit of 0 turns the check off.
                If blnDoCopy And dblMaxFileSizeMB > 0 Then
                    If fiSrcFile.Length / 1024 ^ 2 > dblMaxFileSizeMB Then
                        blnDoCopy = False
                    End If
                End If
                If blnDoCopy And dblMinFileSizeMB > 0 Then
                    If fiSrcFile.Length / 1024 ^ 2 < dblMinFileSizeMB Then
                        blnDoCopy = False
                    End If
                End If
                ' This check runs even when blnDoCopy is already False, and it skips files last
                ' written before the given time.
                If dtmMinFileLastWriteTime.HasValue Then
                    If fiSrcFile.LastWriteTime < dtmMinFileLastWriteTime Then
                        blnDoCopy = False
                    End If
                End If
                If blnDoCopy Then
                    Try
                        ' Resetting the existing target's attributes lets a read-only file be
                        ' overwritten.
                        If blnDestFileExists Then
                            ResetFileAttributes(fiDestFile)
                        End If
                        fiSrcFile.CopyTo(strCopyDestFileName, True)
                        intRetCopied += 1
                        intCopyCount += 1
                        If LogInfo IsNot Nothing Then
                            LogInfo.Append(vbTab & fiSrcFile.Name).Append(vbCrLf)
                        End If
                    Catch ex As Exception
                        ' A failing file is counted and recorded, but the loop goes on. Line
                        ' breaks in the message become " ^ " so each entry stays on one line.
                        intRetError += 1
                        intErrorCount += 1
                        errInfo.Append(fiSrcFile.FullName & vbTab & Replace(ex.Message, vbCrLf, " ^ ") & vbCrLf)
                    End Try
                End If
            Next
            RaiseEvent FolderCopied(strSrcFolderFullPath)
            ' The printed numbers are running totals for the whole recursion, not for this folder
            ' alone.
            Console.WriteLine("Copied: " & intRetCopied.ToString & ",  Error: " & intRetError.ToString & ",  Processed: " & intRetProcessed.ToString & vbCrLf)
        Catch ex As System.UnauthorizedAccessException
            ' These catches end work on this folder only and count one error, so the caller
            ' continues with the next folder.
            intRetError += 1
            WriteToLogFile("No Access on Folder: " & strSrcFolderFullPath)
        Catch ex As System.Security.SecurityException
            intRetError += 1
            WriteToLogFile("Security Error on Folder: " & strSrcFolderFullPath & " | " & ex.Message)
        Catch ex As Exception
            intRetError += 1
            WriteToLogFile("Error on Folder: " & strSrcFolderFullPath & " | " & ex.ToString)
        Finally
        End Try
    End Sub

    Public Sub ResetFileAttributes(ByRef fi As FileInfo)
        ' Setting Normal clears read-only and other flags so the file can be overwritten or
        ' deleted.
        fi.Attributes = FileAttributes.Normal
    End Sub

    ''' <summary>
    ''' In-memory error log for directory jobs. RunCopyJobs clears it before each directory job and
    ''' copies it into ReturnInfo.
    ''' </summary>
    Private _LogText As New Text.StringBuilder

    ''' <summary>
    ''' Appends one line to _LogText in memory; nothing is written to disk.
    ''' </summary>
    Private Sub WriteToLogFile(strLogText As String)
        _LogText.AppendLine(strLogText)
    End Sub

    Private Sub SetGridCellPathValue(c As DataGridViewCell, strPathValue As String)
        ' An empty path from a cancelled dialog leaves the cell unchanged.
        If Not String.IsNullOrEmpty(strPathValue) Then
            c.Value = strPathValue
        End If
    End Sub

    Private Sub dgvCopyList_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvCopyList.CellDoubleClick
        Try
            ' Header clicks have a row index of -1 and are ignored.
            If e.RowIndex < 0 Then Exit Sub
            Dim dgv As DataGridView = sender
            Dim c As DataGridViewCell = dgv.CurrentCell

            Dim FileOrDir As FileOrDirEnum
            Dim strColName As String = dgv.Columns(c.ColumnIndex).Name
            Dim strDirectory As String = ""
            ' The row's job type decides which dialog opens, with NotDefined passed as the
            ' fallback for an empty cell.
            FileOrDir = clsNullAndNothing.DBNull2Value(dgv.Rows(e.RowIndex).Cells("FileOrDir").Value, FileOrDirEnum.NotDefined)
            If FileOrDir = FileOrDirEnum.NotDefined Then
                MsgBox("Bitte zuerst angeben, ob sich die Aktion auf eine Datei (File) oder ein Verzeichnis (Directory) bezieht!")
                ' Focus moves to the type cell so the user can set it before choosing a path.
                Dim cbxCell As DataGridViewComboBoxCell = dgv.Rows(c.RowIndex).Cells("FileOrDir")
                dgv.CurrentCell = cbxCell
                Exit Sub
            End If
            Select Case FileOrDir
                Case FileOrDirEnum.File
                    ' Only the Src and Dest columns open a dialog. On any other column
                    ' strDirectory stays empty and nothing changes. The save dialog gets no source
                    ' path here, so it starts without a proposed name.
                    Select Case strColName.ToUpper
                        Case "SRC"
                            strDirectory = OpenFileDlg()
                        Case "DEST"
                            strDirectory = SaveFileDlg()
                    End Select
                Case FileOrDirEnum.Directory
                    Select Case strColName.ToUpper
                        Case "SRC"
                            strDirectory = OpenDirDlg()
                        Case "DEST"
                            strDirectory = SaveDirDlg()
                    End Select
            End Select
            SetGridCellPathValue(c, strDirectory)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
        Finally

        End Try
    End Sub

End Class
