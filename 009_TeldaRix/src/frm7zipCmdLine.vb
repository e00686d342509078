' A Windows Forms dialog, exposed to COM, that compresses one file into a 7z or zip archive and
' extracts an archive into a folder. It does both by launching the 7-Zip command-line executable
' as a separate process. The path and option properties raise PropertyChanged and are data-bound
' to the form's text boxes and combo boxes, so buttons, file dialogs, drag-and-drop and outside
' callers all work by setting properties. Setting the source path fills in an empty archive path,
' which in turn fills in an empty extract folder, and changing the format rewrites the archive's
' extension. ZipFile and UnzipFile validate these properties, build the argument string, start the
' process and can wait for its exit code.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' ComClass and ComVisible expose the public members, including the overloaded Show, ShowDialog and
''' Close and the zip functions, to COM clients. Through INotifyPropertyChanged the form is also the
''' binding source for its own controls.
''' </summary>
<ComClass(), ComVisible(True)> _
Public Class frm7zipCmdLine
    Inherits Form

    Implements INotifyPropertyChanged

#Region "Common Properties"
    ''' <summary>
    ''' Backing fields for the bound properties. The path fields start as empty strings, which the
    ''' setters treat as "not yet chosen", so the first assignment to a neighbouring path can fill
    ''' them with a default.
    ''' </summary>
    Private _SrcFileFullPath As String = ""
    Private _ZipFileFullPath As String = ""
    Private _ZipFormat As String = ""
    Private _ComressionLevel As Integer
    Private _ExtractFolderFullPath As String = ""
    Private _SevenZipExeFullPath As String = ""
    ''' <summary>
    ''' Search pattern for FindSevenZipExePath. The constructor runs that search once, so a later
    ''' change through SevenZipExeFileName only matters for later explicit calls of
    ''' FindSevenZipExePath.
    ''' </summary>
    Private _SevenZipExeFileName As String = "7za.exe"
    ''' <summary>
    ''' These counters go up only when a run ends with exit code Success, which needs
    ''' blnWaitForExit; a run started without waiting is never counted.
    ''' </summary>
    Private _ZipExecutionCount As Integer = 0
    Private _UnZipExecutionCount As Integer = 0
    ''' <summary>
    ''' Id of the most recently started 7-Zip process. It is kept after the Process object is
    ''' disposed, so a caller that did not wait can still identify the running process.
    ''' </summary>
    Private _SevenZipExeProcessID As Integer = 0

    ''' <summary>
    ''' Title raises no PropertyChanged, so the bound label shows the value that was present when
    ''' SetBindings ran.
    ''' </summary>
    Private _Title As String = ""
#End Region

#Region "Constants"
    ''' <summary>
    ''' Each key serves three uses: the value after the -t switch, the extension applied by
    ''' Path.ChangeExtension, and the ID column of dtZipFormat that the format combo box binds to.
    ''' All three must keep the same string.
    ''' </summary>
    Public Const conZipFormat_7zip As String = "7z"
    Public Const conZipFormat_zip As String = "zip"
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Public lookup tables built by CreateLookupTables and used as the combo boxes' data sources.
    ''' Their ID columns are what the SelectedValue bindings write into ZipFormat and
    ''' CompressionLevel.
    ''' </summary>
    Public dtCompressionLevel As DataTable
    Public dtZipFormat As DataTable
    ''' <summary>
    ''' Exit codes of the 7-Zip process. ZipFile and UnzipFile also set NotAvailable when they do
    ''' not wait. The click handlers report only positive values as errors, so the negative members
    ''' never produce an error message.
    ''' </summary>
    Public Enum ExitCodes
        NotAvailable = -1
        Success = 0
        Warning = 1
        FatalError = 2
        CmdLineError = 7
        NotEnoughMemory = 8
        UserStoppedProcess = 255
        CmdLineWindowClosed = -1073741510   'Win-Control-Box is closed -> cancel by user
    End Enum

#End Region

#Region "Constructor"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "IXLARO ZIP / UNZIP (with 7-zip) - " & My.Application.Info.Version.ToString()
        Me.Title = "ZIP and UnZIP with the 7-zip-Commandline-Tool"

        ' Title is set before SetBindings because the label receives no later updates. SetDefaults
        ' runs after the lookup tables exist, so the bound combo boxes have rows whose IDs match
        ' the defaults "7z" and 5.
        SetBindings()
        CreateLookupTables()
        SetDefaults()
        ' The executable search runs once, before the form is shown, and may walk large folder
        ' trees. An empty result leaves the path box empty, and ZipFile and UnzipFile then refuse
        ' to run until a path is chosen.
        Me.SevenZipExeFullPath = FindSevenZipExePath()
    End Sub
#End Region

#Region "Overrides"
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
    End Sub
#End Region

#Region "Public Functions and Subs"
    ''' <summary>
    ''' These Overloads declarations hide the inherited Form members of the same name and call
    ''' straight through to them. ShowDialog here is a Sub, so the DialogResult of the base call is
    ''' dropped.
    ''' </summary>
    Public Overloads Sub Show()
        MyBase.Show()
    End Sub

    Public Overloads Sub ShowDialog()
        MyBase.ShowDialog()
    End Sub

    Public Overloads Sub Close()
        MyBase.Close()
    End Sub

    Private Sub SetBindings()
        '------------------------------
        'Setup Databindings
        '------------------------------
        Me.lblTitle.DataBindings.Add("Text", Me, "Title")

        Me.txtSevenZipExeFullPath.DataBindings.Add("Text", Me, "SevenZipExeFullPath")
        ' Both archive text boxes, the compress one and the extract one, bind to the same
        ' ZipFileFullPath. An edit in either reaches the other through PropertyChanged.
        Me.txtZipFileFullPathDest.DataBindings.Add("Text", Me, "ZipFileFullPath")
        Me.txtZipFileFullPathSrc.DataBindings.Add("Text", Me, "ZipFileFullPath")
        Me.txtSrcFileFullPath.DataBindings.Add("Text", Me, "SrcFileFullPath")
        Me.txtExtractFolderFullPath.DataBindings.Add("Text", Me, "ExtractFolderFullPath")
        ' The combo boxes bind SelectedValue, so the ID column of the lookup table, not the
        ' display text, is written to ZipFormat and CompressionLevel.
        Me.cboZipFormat.DataBindings.Add("SelectedValue", Me, "ZipFormat")
        Me.cboCompressionLevel.DataBindings.Add("SelectedValue", Me, "CompressionLevel")
    End Sub

    Private Sub SetDefaults()
        '------------------------------
        'Setup Defaults
        '------------------------------
        Me.ZipFormat = conZipFormat_7zip
        Me.CompressionLevel = 5
    End Sub

    ''' <summary>
    ''' Each lookup table has an ID column used as ValueMember and a Name column used as
    ''' DisplayMember. DataSource is assigned last, after both members are named.
    ''' </summary>
    Private Sub CreateLookupTables()
        '-------------------------------------------------------------------
        ' Create Lookup tables for comboboxes
        '-------------------------------------------------------------------
        Dim objComboArray() As Object
        Dim lngRecs As Integer
        Dim lngCntr As Integer

        'Compression Level
        dtCompressionLevel = New DataTable("CompressionLevel")
        With dtCompressionLevel
            '----------------------------
            'Define Data Table Columns
            '----------------------------
            .Columns.Add("ID", GetType(Integer))
            .Columns.Add("Name", GetType(String))

            '----------------------------
            'Define Table-Data
            '----------------------------
            objComboArray = {0, "no compression", 1, "fastest compression", 3, "fast compression", 5, "normal compression", 7, "maximum compression", 9, "ultra compression"}
            ' The array holds alternating ID and text pairs, 12 elements. So lngRecs is 11, and
            ' the loop visits 0, 2, ..., 10, adding six rows from (0, "no compression") to (9,
            ' "ultra compression"). The array needs an even element count, or lngCntr + 1 runs
            ' past its end.
            lngRecs = objComboArray.Count - 1
            For lngCntr = 0 To lngRecs Step 2
                .Rows.Add(objComboArray(lngCntr), objComboArray(lngCntr + 1).ToString)
            Next lngCntr
        End With
        cboCompressionLevel.ValueMember = "ID"
        cboCompressionLevel.DisplayMember = "Name"
        cboCompressionLevel.DataSource = dtCompressionLevel

        '------------------------
        'Datatable for ZIP Format
        '------------------------
        dtZipFormat = New DataTable("ZipFormat")
        With dtZipFormat
            '----------------------------
            'Define Data Table Columns
            '----------------------------
            .Columns.Add("ID", GetType(String))
            .Columns.Add("Name", GetType(String))

            '----------------------------
            'Define Table-Data
            '----------------------------
            .Rows.Add(conZipFormat_7zip, "7-ZIP (*.7z)")
            .Rows.Add(conZipFormat_zip, "ZIP (*.zip)")
        End With
        cboZipFormat.ValueMember = "ID"
        cboZipFormat.DisplayMember = "Name"
        cboZipFormat.DataSource = dtZipFormat
    End Sub

    Public Function ZipFile(
               Optional blnWaitForExit As Boolean = False,
               Optional ByRef intExitCode As ExitCodes = ExitCodes.NotAvailable,
               Optional ByVal intCmdWindowStyle As clsEnums.ProcessWindowStyleEnum = clsEnums.ProcessWindowStyleEnum.normal
    ) As Boolean
        '-------------------------------------------------------------
        'DESCRIPTION: Zip File with 7-Zip
        'INPUT PARAMETER:
        '   blnWaitForExit:
        '       True => Wait for end of process
        '       False:  No Waiting
        '   intExitCode: RetVal for execution-status
        'RETURN PARAMETER:
        '   True:   Successfull
        '   False:  Error
        'CREATED: 09.05.2017
        '-------------------------------------------------------------
        Dim objProcess As Process
        Dim strCmdLine As String = ""

        ' Checks run in this order: executable, source, destination. Each failure shows a message
        ' box and returns False before any process starts, and intExitCode is left as the caller
        ' passed it.
        If String.IsNullOrEmpty(Me.SevenZipExeFullPath) OrElse Not System.IO.File.Exists(Me.SevenZipExeFullPath) Then
            MsgBox("The 7-ZIP-Command-Line-Exe-File ist not defined or does not exist!")
            Return False
        End If

        If String.IsNullOrEmpty(Me.SrcFileFullPath) Then
            MsgBox("Please select a file to be zipped first!")
            Return False
        End If

        If String.IsNullOrEmpty(Me.ZipFileFullPath) Then
            MsgBox("Please select the destination-ZIP-File first!")
            Return False
        End If

        'Create (Sub-)Folder if not available
        Dim strFolderFullPath As String
        ' Only the folder part of the archive path is created. CreateFolder builds every missing
        ' level, e.g. C:\Data\Backup for C:\Data\Backup\Report.7z.
        strFolderFullPath = System.IO.Path.GetDirectoryName(Me.ZipFileFullPath)
        If Not CreateFolder(strFolderFullPath) Then
            MsgBox("The folder " & vbNewLine &
                   strFolderFullPath & vbNewLine &
                   " can not be created!")
            Return False
        End If

        'Setup Argument-String
        strCmdLine = "a -t" & Me.ZipFormat & " " & Chr(34) & Me.ZipFileFullPath & Chr(34) & " " & Chr(34) & Me.SrcFileFullPath & Chr(34)
        strCmdLine = strCmdLine & " -mx" & Me.CompressionLevel.ToString
        ' The -ms switch is appended only for the 7z format, compared case-insensitively, so zip
        ' archives get only the type and level switches.
        If Me.ZipFormat.Equals(conZipFormat_7zip, StringComparison.OrdinalIgnoreCase) Then
            strCmdLine = strCmdLine & " -ms"
        End If

        'Execute ZIP-Command
        objProcess = New Process()
        objProcess.StartInfo.FileName = Me.SevenZipExeFullPath
        objProcess.StartInfo.Arguments = strCmdLine
        objProcess.StartInfo.WindowStyle = intCmdWindowStyle
        ' Start returns as soon as the process is launched. 7-Zip then runs independently of this
        ' form unless WaitForExit is called.
        objProcess.Start()
        Me._SevenZipExeProcessID = objProcess.Id
        ' Waiting blocks the UI thread until 7-Zip exits. The exit code is then cast to ExitCodes;
        ' a code with no matching member keeps its numeric value.
        If blnWaitForExit Then
            objProcess.WaitForExit()
            intExitCode = CType(objProcess.ExitCode, ExitCodes)
        Else
            intExitCode = ExitCodes.NotAvailable
        End If
        ' Dispose releases only the Process object, not the process, so a run that was not awaited
        ' carries on after this line.
        objProcess.Dispose()

        'Increment execution-counter
        If intExitCode = ExitCodes.Success Then
            _ZipExecutionCount += 1
            Return True
        End If

    End Function

    Public Function UnzipFile(
                Optional blnWaitForExit As Boolean = False,
                Optional ByRef intExitCode As ExitCodes = ExitCodes.NotAvailable,
                Optional intCmdWindowStyle As clsEnums.ProcessWindowStyleEnum = clsEnums.ProcessWindowStyleEnum.normal
    ) As Boolean
        '-------------------------------------------------------------
        'DESCRIPTION: UnZip File with 7-Zip
        'INPUT PARAMETER:
        '   blnWaitForExit:
        '       True => Wait for end of process
        '       False:  No Waiting
        '   intExitCode: RetVal for execution-status
        'RETURN PARAMETER:
        '   True:   Successfull
        '   False:  Error
        'CREATED: 09.05.2017
        '-------------------------------------------------------------
        Dim objProcess As Process
        Dim strCmdLine As String = ""

        If String.IsNullOrEmpty(Me.SevenZipExeFullPath) OrElse Not System.IO.File.Exists(Me.SevenZipExeFullPath) Then
            MsgBox("The 7-ZIP-Command-Line-Exe-File ist not defined or does not exist!")
            Return False
        End If

        ' Unlike ZipFile, the archive must already exist on disk before extraction is attempted.
        If String.IsNullOrEmpty(Me.ZipFileFullPath) OrElse Not System.IO.File.Exists(Me.ZipFileFullPath) Then
            MsgBox("Please select the ZIP-File first or ZIP-File is not available!")
            Return False
        End If

        'Create (Sub-)Folder if not available
        If Not CreateFolder(Me.ExtractFolderFullPath) Then
            MsgBox("The folder " & vbNewLine &
                   Me.ExtractFolderFullPath & vbNewLine &
                   " can not be created!")
            Return False
        End If

        'Setup Argument-String
        strCmdLine = "e " & Chr(34) & Me.ZipFileFullPath & Chr(34) & " -o" & Chr(34) & Me.ExtractFolderFullPath & Chr(34) & " -aoa"
        ' Whether -ms is added follows the current ZipFormat setting, not the extension of the
        ' archive being extracted.
        If Me.ZipFormat.Equals(conZipFormat_7zip, StringComparison.OrdinalIgnoreCase) Then
            strCmdLine = strCmdLine & " -ms"
        End If

        'Execute UnZIP-Command
        objProcess = New Process()
        objProcess.StartInfo.FileName = Me.SevenZipExeFullPath
        objProcess.StartInfo.Arguments = strCmdLine
        objProcess.StartInfo.WindowStyle = intCmdWindowStyle
        objProcess.Start()
        Me._SevenZipExeProcessID = objProcess.Id
        ' Without waiting, intExitCode is set to NotAvailable, so the Success check below fails.
        If blnWaitForExit Then
            objProcess.WaitForExit()
            intExitCode = CType(objProcess.ExitCode, ExitCodes)
        Else
            intExitCode = ExitCodes.NotAvailable
        End If
        objProcess.Dispose()

        'Increment execution-counter
        If intExitCode = ExitCodes.Success Then
            ' As in ZipFile, only an awaited run with exit code Success is counted and returns
            ' True.
            _UnZipExecutionCount += 1
            Return True
        End If
    End Function

    ''' <summary>
    ''' Enable and disable work on the whole group box, so every control in the compress section or
    ''' the extract section changes together.
    ''' </summary>
    Public Sub EnableZip(Optional blnEnable As Boolean = True)
        Me.gbxCompress.Enabled = blnEnable
    End Sub

    Public Sub EnableUnZip(Optional blnEnable As Boolean = True)
        Me.gbxExtrakt.Enabled = blnEnable
    End Sub

    ''' <summary>
    ''' HideZip and HideUnZip invert their argument, so the default True hides the group and False
    ''' shows it again.
    ''' </summary>
    Public Sub HideZip(Optional blnHide As Boolean = True)
        Me.gbxCompress.Visible = Not blnHide
    End Sub

    Public Sub HideUnZip(Optional blnHide As Boolean = True)
        Me.gbxExtrakt.Visible = Not blnHide
    End Sub

    ''' <summary>
    ''' Only the caption changes; the Click handlers still run ZipFile or UnzipFile.
    ''' </summary>
    Public Overloads Sub SetZipButtonCaption(strCaption As String)
        Me.btnStartZIP.Text = strCaption
    End Sub

    Public Overloads Sub SetUnzipButtonCaption(strCaption As String)
        Me.btnStartUnzip.Text = strCaption
    End Sub

    ''' <summary>
    ''' The dialog helper returns its choice in DialogReturn, and an empty value (cancel) leaves the
    ''' property unchanged. Otherwise the SrcFileFullPath setter may also fill in the archive path
    ''' and the extract folder.
    ''' </summary>
    Private Sub btnSelectSrcFile_Click(sender As Object, e As EventArgs) Handles btnSelectSrcFile.Click
        Dim objFileDialogs As clsFileDialogs
        objFileDialogs = New clsFileDialogs
        objFileDialogs.OpenFileFromDialog("", "Select File to be compressed...", "", "All files (*.*)|*.*", False, "")
        If Not String.IsNullOrEmpty(objFileDialogs.DialogReturn) Then
            Me.SrcFileFullPath = objFileDialogs.DialogReturn
        End If
    End Sub

    ''' <summary>
    ''' Choosing an existing archive goes through the ZipFileFullPath setter, which fills the
    ''' extract folder if it is still empty.
    ''' </summary>
    Private Sub btnSelectZipFile_Click(sender As Object, e As EventArgs) Handles btnSelectZipFile.Click
        Dim objFileDialogs As clsFileDialogs
        objFileDialogs = New clsFileDialogs
        objFileDialogs.OpenFileFromDialog("", "Select existing zip-file...", "", "7z-files (*.7z)|*.7z|zip-files (*.zip)|*.zip", False, "")
        If Not String.IsNullOrEmpty(objFileDialogs.DialogReturn) Then
            Me.ZipFileFullPath = objFileDialogs.DialogReturn
        End If
    End Sub

    ''' <summary>
    ''' The dialog is prefilled with the folder and name of the current archive path. The
    ''' default-extension argument is the 7z key whatever ZipFormat currently holds.
    ''' </summary>
    Private Sub btnSaveAsZipFile_Click(sender As Object, e As EventArgs) Handles btnSaveAsZipFile.Click
        Dim objFileDialogs As clsFileDialogs
        Dim strFileName As String = ""
        Dim strFilePath As String = ""
        objFileDialogs = New clsFileDialogs

        If Not String.IsNullOrEmpty(Me.ZipFileFullPath) Then
            strFilePath = System.IO.Path.GetDirectoryName(Me.ZipFileFullPath)
            strFileName = System.IO.Path.GetFileName(Me.ZipFileFullPath)
        End If

        objFileDialogs.SaveFileFromDialog(strFilePath, "Save as zip-file...", strFileName, "7z-files (*.7z)|*.7z|zip-files (*.zip)|*.zip", conZipFormat_7zip, True, "")
        If Not String.IsNullOrEmpty(objFileDialogs.DialogReturn) Then
            Me.ZipFileFullPath = objFileDialogs.DialogReturn
        End If
    End Sub

    ''' <summary>
    ''' When an archive path exists, the folder dialog starts in the archive's folder.
    ''' </summary>
    Private Sub btnSelectExtractFolderFullPath_Click(sender As Object, e As EventArgs) Handles btnSelectExtractFolderFullPath.Click
        Dim objFileDialogs As clsFileDialogs
        Dim strFolderPath As String = ""
        objFileDialogs = New clsFileDialogs

        If Not String.IsNullOrEmpty(Me.ZipFileFullPath) Then
            strFolderPath = System.IO.Path.GetDirectoryName(Me.ZipFileFullPath)
        End If

        objFileDialogs.OpenFolderFromDialog(strFolderPath, "Destination-Folder for extracted file(s)", Environment.SpecialFolder.MyComputer, True, "")
        If Not String.IsNullOrEmpty(objFileDialogs.DialogReturn) Then
            Me.ExtractFolderFullPath = objFileDialogs.DialogReturn
        End If
    End Sub

    Private Sub btnSelectSevenZipExeFullPath_Click(sender As Object, e As EventArgs) Handles btnSelectSevenZipExeFullPath.Click
        Dim objFileDialogs As clsFileDialogs
        objFileDialogs = New clsFileDialogs
        objFileDialogs.OpenFileFromDialog("", "7-ZIP-exe-File  (7za.exe)", "7za.exe", "exe-Files (*.exe)|*.exe", False, "")
        If Not String.IsNullOrEmpty(objFileDialogs.DialogReturn) Then
            Me.SevenZipExeFullPath = objFileDialogs.DialogReturn
        End If
    End Sub

    ''' <summary>
    ''' Me.Modal is True only when the form was opened with ShowDialog. So only a modal form waits
    ''' for 7-Zip and can report its exit code; a non-modal form gets NotAvailable and shows
    ''' nothing.
    ''' </summary>
    Private Sub btnStartZIP_Click(sender As Object, e As EventArgs) Handles btnStartZIP.Click
        '-------------------------------------------------------------------
        'DESCRIPTION:   Start Zipping
        'CREATED:       22.05.2017
        '-------------------------------------------------------------------
        Dim blnWaitForExit As Boolean = Me.Modal
        ' intExitCode starts at 0, which is Success. If ZipFile returns early on a failed check,
        ' it keeps that value, so only ZipFile's own message box appears.
        Dim intExitCode As ExitCodes

        Try
            'Set Mouse-Cursor
            If blnWaitForExit Then Me.Cursor = Cursors.WaitCursor

            'Execute real function
            ZipFile(blnWaitForExit, intExitCode, clsEnums.ProcessWindowStyleEnum.normal)

            'Reset Mouse-Cursor
            If blnWaitForExit Then Me.Cursor = Cursors.Default

            'ExitCode > 0 => Error
            If intExitCode > 0 Then
                ' Positive codes such as Warning or FatalError show a short message, then raise an
                ' exception whose text carries the number, e.g. "7-zip-ExitCode:2". The Catch
                ' passes it to the shared error display.
                MsgBox("Action NOT successful!!!")
                Throw New Exception("ERROR on zipping" & vbNewLine &
                                    "7-zip-ExitCode:" & CInt(intExitCode).ToString)
            End If

        Catch ex As Exception
            ' The Catch also receives any exception raised inside ZipFile itself, for example from
            ' starting the process.
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
        End Try
    End Sub

    Private Sub btnStartUnzip_Click(sender As Object, e As EventArgs) Handles btnStartUnzip.Click
        '-------------------------------------------------------------------
        'DESCRIPTION:   Start UnZipping
        'CREATED:       22.05.2017
        '-------------------------------------------------------------------
        Dim blnWaitForExit As Boolean = Me.Modal
        ' Same flow as btnStartZIP_Click, with UnzipFile and the unzip wording; a failed check
        ' inside UnzipFile leaves the code at 0 and shows only UnzipFile's own message.
        Dim intExitCode As ExitCodes

        Try
            'Set Mouse-Cursor
            If blnWaitForExit Then Me.Cursor = Cursors.WaitCursor

            'Execute real function
            UnzipFile(blnWaitForExit, intExitCode, clsEnums.ProcessWindowStyleEnum.normal)

            'Reset Mouse-Cursor
            If blnWaitForExit Then Me.Cursor = Cursors.Default

            'ExitCode > 0 => Error
            If intExitCode > 0 Then
                MsgBox("Action NOT successful!!!")
                Throw New Exception("ERROR on unzipping" & vbNewLine &
                                    "7-zip-ExitCode:" & CInt(intExitCode).ToString)
            End If

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
        End Try
    End Sub

    Private Sub btnDateTimeToZipFile_Click(sender As Object, e As EventArgs) Handles btnDateTimeToZipFile.Click
        AddDateTimeToZipFileFullPath()
    End Sub

    Private Sub btnSubFolderToZipFile_Click(sender As Object, e As EventArgs) Handles btnSubFolderToZipFile.Click
        ' The default "Backup" is only the text prefilled in the input box.
        Const SubDirName = "Backup"
        Dim strSubDirName As String

        strSubDirName = InputBox("Enter one Sub-Folder-Name or a path of Sub-Folder-Names (e.g.: Backup\MyFolder", "SubFolder-Name(s)", SubDirName)
        ' InputBox returns "" on cancel, which leaves the path unchanged. Otherwise
        ' C:\Data\Report.7z with Backup becomes C:\Data\Backup\Report.7z; the folder itself is
        ' created only when ZipFile runs.
        If Not String.IsNullOrEmpty(strSubDirName) Then
            Me.ZipFileFullPath = AddSubFolderPathToFileFullPath(Me.ZipFileFullPath, strSubDirName)
        End If
    End Sub

    Private Sub btnTodayFolderToZipFile_Click(sender As Object, e As EventArgs) Handles btnTodayFolderToZipFile.Click
        AddTodaySubFolderToZipFileFullPath()
    End Sub

    Private Sub btnSetExtractFolderFullPathToZipFileFolder_Click(sender As Object, e As EventArgs) Handles btnSetExtractFolderFullPathToZipFileFolder.Click
        ' Sets the extract folder to the archive's own folder, replacing any earlier value. The
        ' automatic default in the ZipFileFullPath setter adds a subfolder named after the archive
        ' instead.
        If Not String.IsNullOrEmpty(Me.ZipFileFullPath) Then
            Me.ExtractFolderFullPath = System.IO.Path.GetDirectoryName(Me.ZipFileFullPath)
        End If
    End Sub

    Private Sub btnShowZipFileInWinExplorer_Click(sender As Object, e As EventArgs) Handles btnShowZipFileInWinExplorer.Click
        ' An empty archive path does nothing; a path whose file is missing gets a message instead
        ' of opening Explorer.
        If Not String.IsNullOrEmpty(Me.ZipFileFullPath) Then
            If Not System.IO.File.Exists(Me.ZipFileFullPath) Then
                MsgBox("Zip-File is not available!")
                Return
            End If
            clsToolsDiv.ShowWinExplorer(Me.ZipFileFullPath, clsEnums.ProcessWindowStyleEnum.normal)
        End If
    End Sub

#Region "Drag and Drop"
    ''' <summary>
    ''' One DragEnter handler serves the four path boxes and allows Copy only for file-list data.
    ''' The DragDrop handlers below act only when that Copy effect was set.
    ''' </summary>
    Private Sub PathControl_DragEnter(sender As Object, e As DragEventArgs) Handles txtSrcFileFullPath.DragEnter, txtZipFileFullPathSrc.DragEnter, txtExtractFolderFullPath.DragEnter, txtSevenZipExeFullPath.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub txtSrcFileFullPath_DragDrop(sender As Object, e As DragEventArgs) Handles txtSrcFileFullPath.DragDrop
        Dim strFiles() As String
        Dim strFileFullPath As String = ""

        If e.Data.GetDataPresent(DataFormats.FileDrop) AndAlso
          e.Effect = DragDropEffects.Copy Then
            ' Only the first of several dropped items is used. It is trimmed and assigned without
            ' an existence check, so the setter's default cascade runs on it.
            strFiles = CType(e.Data.GetData(DataFormats.FileDrop), String())
            strFileFullPath = strFiles(0).Trim
            Me.SrcFileFullPath = strFileFullPath
        End If
    End Sub

    Private Sub txtZipFileFullPathSrc_DragDrop(sender As Object, e As DragEventArgs) Handles txtZipFileFullPathSrc.DragDrop
        Dim strFiles() As String
        Dim strFileFullPath As String = ""

        If e.Data.GetDataPresent(DataFormats.FileDrop) AndAlso
          e.Effect = DragDropEffects.Copy Then
            strFiles = CType(e.Data.GetData(DataFormats.FileDrop), String())
            strFileFullPath = strFiles(0).Trim
            ' The dropped path goes through the ZipFileFullPath setter, which fills an empty
            ' extract folder.
            Me.ZipFileFullPath = strFileFullPath
        End If
    End Sub

    Private Sub txtExtractFolderFullPath_DragDrop(sender As Object, e As DragEventArgs) Handles txtExtractFolderFullPath.DragDrop
        Dim strFiles() As String
        Dim strPath As String = ""

        If e.Data.GetDataPresent(DataFormats.FileDrop) AndAlso
          e.Effect = DragDropEffects.Copy Then
            strFiles = CType(e.Data.GetData(DataFormats.FileDrop), String())
            strPath = strFiles(0).Trim
            ' A dropped folder is used as is, and a dropped file contributes its containing
            ' folder. Anything that is neither leaves the property unchanged.
            If IO.Directory.Exists(strPath) Then
                Me.ExtractFolderFullPath = strPath
            ElseIf IO.File.Exists(strPath) Then
                Me.ExtractFolderFullPath = IO.Path.GetDirectoryName(strPath)
            End If
        End If
    End Sub

    Private Sub txtSevenZipExeFullPath_DragDrop(sender As Object, e As DragEventArgs) Handles txtSevenZipExeFullPath.DragDrop
        Dim strFiles() As String
        Dim strFileFullPath As String = ""

        If e.Data.GetDataPresent(DataFormats.FileDrop) AndAlso
          e.Effect = DragDropEffects.Copy Then
            strFiles = CType(e.Data.GetData(DataFormats.FileDrop), String())
            strFileFullPath = strFiles(0).Trim
            ' The path is taken without checking that it names an executable; ZipFile and
            ' UnzipFile later verify only that the file exists.
            Me.SevenZipExeFullPath = strFileFullPath
        End If
    End Sub
#End Region

    Private Sub btnShowExtractFolderInWinExplorer_Click(sender As Object, e As EventArgs) Handles btnShowExtractFolderInWinExplorer.Click
        If Not String.IsNullOrEmpty(Me.ExtractFolderFullPath) Then
            ' An empty folder path does nothing; a folder that does not exist gets a message.
            If IO.Directory.Exists(Me.ExtractFolderFullPath) Then
                clsToolsDiv.ShowWinExplorer(Me.ExtractFolderFullPath, clsEnums.ProcessWindowStyleEnum.normal)
            Else
                MsgBox("Folder does not exist / is not available!")
            End If
        End If
    End Sub

    Public Function FindSevenZipExePath() As String
        '-------------------------------------------------------------
        'DESCRIPTION:   Find 7-Zip-Commandline-Executable
        'CREATED:       17.05.2017
        '-------------------------------------------------------------
        Dim strSevenZipExeFullPath As String = ""
        Dim strSearchPath As String = ""
        Dim objDirInfo As DirectoryInfo
        Dim arrFileInfo() As FileInfo

        '----------------------------------
        'Try to Find Executable in sub-folders of the assembly's folder
        '----------------------------------
        Dim objAssembly As Reflection.Assembly
        Dim objAssemblyUri As System.Uri
        objAssembly = Reflection.Assembly.GetExecutingAssembly()
        ' CodeBase is a file URI; LocalPath gives its unescaped path part so the folder can be
        ' taken from it.
        objAssemblyUri = New System.Uri(objAssembly.GetName().CodeBase)
        strSearchPath = New System.IO.FileInfo(objAssemblyUri.LocalPath).Directory.FullName

        ' The search stops at the first hit, in this order: every folder below the assembly's
        ' folder, the application folder, a fixed tools folder under %ProgramFiles%, every folder
        ' below %ProgramFiles%\7-Zip, and finally all of %ProgramFiles%. An empty string means
        ' nothing was found.
        If System.IO.Directory.Exists(strSearchPath) Then
            objDirInfo = New DirectoryInfo(strSearchPath)
            arrFileInfo = objDirInfo.GetFiles(_SevenZipExeFileName, SearchOption.AllDirectories)
            If arrFileInfo.Length > 0 Then
                ' GetFiles with AllDirectories returns every match in the tree, and the first one
                ' in the returned order is taken.
                strSevenZipExeFullPath = arrFileInfo(0).FullName
                Return strSevenZipExeFullPath
            End If
        End If


        '----------------------------------
        'Try to Find Executable in the current process-directory
        '----------------------------------
        strSevenZipExeFullPath = System.IO.Path.Combine(My.Application.Info.DirectoryPath, _SevenZipExeFileName)
        ' The application folder is checked directly for the file, without searching subfolders.
        If System.IO.File.Exists(strSevenZipExeFullPath) Then
            Return strSevenZipExeFullPath
        End If


        '##### Standard-Dir.ex. %ProgramFiles%\IXLARO\Tools\7zipCmdLine
        '----------------------------------
        'FindIn Path of %ProgramFiles%\IXLARO\Tools\7zipCmdLine
        '----------------------------------
        strSevenZipExeFullPath = System.IO.Path.Combine("%ProgramFiles%\IXLARO\Tools\7zipCmdLine", _SevenZipExeFileName)
        ' ExpandEnvironmentVariables replaces %ProgramFiles% with that variable's value in the
        ' running process's environment.
        strSevenZipExeFullPath = System.Environment.ExpandEnvironmentVariables(strSevenZipExeFullPath)
        If System.IO.File.Exists(strSevenZipExeFullPath) Then
            Return strSevenZipExeFullPath
        End If

        '##### Standard-Installation-Folder-Path
        '----------------------------------
        'Find Executable in the standard installation-path
        '   => C:\Programme (x86)\7-Zip
        '----------------------------------
        strSearchPath = System.Environment.ExpandEnvironmentVariables("%ProgramFiles%\7-Zip")
        If System.IO.Directory.Exists(strSearchPath) Then
            'In alle Sub-Folders suchen
            Me.Cursor = Cursors.WaitCursor
            objDirInfo = New DirectoryInfo(strSearchPath)
            arrFileInfo = objDirInfo.GetFiles(_SevenZipExeFileName, SearchOption.AllDirectories)
            If arrFileInfo.Length > 0 Then
                Me.Cursor = Cursors.Default
                strSevenZipExeFullPath = arrFileInfo(0).FullName
                Return strSevenZipExeFullPath
            End If
        End If

        '----------------------------------
        'Find Executable in the %ProgramFiles% Folder (x64/x86)
        '   => C:\Programme
        '----------------------------------
        strSearchPath = System.Environment.ExpandEnvironmentVariables("%ProgramFiles%")
        'In alle Sub-Folders suchen
        Me.Cursor = Cursors.WaitCursor
        ' Unlike the earlier searches, this one is inside a Try. An UnauthorizedAccessException
        ' from a protected subfolder ends it with no result, and Finally restores the cursor on
        ' every exit, including the Return inside.
        Try
            objDirInfo = New DirectoryInfo(strSearchPath)
            arrFileInfo = objDirInfo.GetFiles(_SevenZipExeFileName, SearchOption.AllDirectories)
            If arrFileInfo.Length > 0 Then
                strSevenZipExeFullPath = arrFileInfo(0).FullName
                Return strSevenZipExeFullPath
            End If
        Catch ex As UnauthorizedAccessException
        Finally
            Me.Cursor = Cursors.Default
        End Try

        '----------------------------------
        'RETURN
        '----------------------------------
        Return ""
    End Function

    Public Function GetDftZipFileFullPath(strSrcFileFullPath As String,
                                          Optional strSubFolderPath As String = "",
                                          Optional blnAddDateTimeToZipFileName As Boolean = False
    ) As String
        '-----------------------------------------------------------
        'DESCRIPTION:   Get ZipFileFullPath of SrcFileFullPath
        'CREATED:       16.05.2017
        'PARAMETER:
        '   strSrcFileFullPath:     FullPath of Source-File
        '   strSubFolderPath:       Sub-Folder-Path (optional/not required)
        'RETURN:
        '   Default ZipFileFullPath
        '-----------------------------------------------------------
        Dim strZipFileFullPath As String
        Dim strZipFormat As String

        ' VB's = treats Nothing like "", so both give "". The steps run in order: optional
        ' subfolder, optional timestamp, then the extension swap. C:\Data\Report.txt with "Backup"
        ' and format 7z gives C:\Data\Backup\Report.7z.
        If strSrcFileFullPath = "" Then Return ""
        strZipFileFullPath = strSrcFileFullPath

        If Not String.IsNullOrEmpty(strSubFolderPath) Then
            strZipFileFullPath = AddSubFolderPathToFileFullPath(strZipFileFullPath, strSubFolderPath)
        End If

        If blnAddDateTimeToZipFileName Then
            strZipFileFullPath = AddDateTimeToFileName(strZipFileFullPath)
        End If

        'Exchange file-extension with the selected one
        strZipFormat = Me.ZipFormat
        ' ChangeExtension supplies the dot and replaces only the last extension, e.g.
        ' Report.tar.gz becomes Report.tar.7z.
        strZipFileFullPath = System.IO.Path.ChangeExtension(strZipFileFullPath, strZipFormat)

        Return strZipFileFullPath
    End Function

    Public Function GetDftExtractFolderFullPath(strZipFileFullPath As String,
                                                Optional strSubFolderPath As String = ""
    ) As String
        '-----------------------------------------------------------
        'DESCRIPTION:   Get ExtractFolderFullPath of the ZipFileFullPath
        'CREATED:       16.05.2017
        'PARAMETER:
        '   strZipFileFullPath:     FullPath of Zip-File
        '   strSubFolderPath:       Sub-Folder-Path (optional/not required)
        'RETURN:
        '   Default ExtractFolderFullPath
        '-----------------------------------------------------------
        Dim strExtractFolderFullPath As String

        ' Returns the archive's folder plus the optional subfolder. The ZipFileFullPath setter
        ' passes the archive name without its extension, so C:\Data\Report.7z gives
        ' C:\Data\Report.
        If strZipFileFullPath = "" Then Return ""
        strExtractFolderFullPath = System.IO.Path.GetDirectoryName(strZipFileFullPath)

        If Not String.IsNullOrEmpty(strSubFolderPath) Then
            strExtractFolderFullPath = System.IO.Path.Combine(strExtractFolderFullPath, strSubFolderPath)
        End If

        Return strExtractFolderFullPath
    End Function

    Public Sub AddDateTimeToZipFileFullPath()
        Dim strZipFileFullPath As String
        ' Each call appends another stamp, so two clicks give
        ' Report-yyyyMMdd-HHmm-yyyyMMdd-HHmm.7z.
        If Not String.IsNullOrEmpty(Me.ZipFileFullPath) Then
            strZipFileFullPath = AddDateTimeToFileName(Me.ZipFileFullPath)
            Me.ZipFileFullPath = strZipFileFullPath
        End If
    End Sub

    Public Sub AddTodaySubFolderToZipFileFullPath()
        Dim strTodaySubFolderName As String
        Dim strZipFileFullPath As String

        If Not String.IsNullOrEmpty(Me.ZipFileFullPath) Then
            ' The subfolder name is the local date as yyyyMMdd, inserted between the folder and
            ' the file name.
            strTodaySubFolderName = Now().ToString("yyyyMMdd")
            strZipFileFullPath = AddSubFolderPathToFileFullPath(Me.ZipFileFullPath, strTodaySubFolderName)
            Me.ZipFileFullPath = strZipFileFullPath
        End If
    End Sub

    ''' <summary>
    ''' The stamp "-yyyyMMdd-HHmm" uses local time at minute resolution, so calls within the same
    ''' minute produce the same name. For a bare file name, GetDirectoryName gives "" and
    ''' Path.Combine returns just the new name.
    ''' </summary>
    Public Function AddDateTimeToFileName(strFileName As String) As String
        '-----------------------------------------------------------
        'DESCRIPTION:   Add DateTime to Filename (before extension)
        '               => e.g.: File.txt => File-20170516-0950.txt
        'CREATED:       16.05.2017
        'PARAMETER:
        '   strFileName:            FileName or FileFullPath
        'RETURN:
        '   File.txt => File-20170516-0950.txt
        '-----------------------------------------------------------
        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(strFileName), System.IO.Path.GetFileNameWithoutExtension(strFileName) & "-" & Now().ToString("yyyyMMdd-HHmm") & System.IO.Path.GetExtension(strFileName))
    End Function
    Public Function AddSubFolderPathToFileFullPath(strFileFullPath As String, strSubFolderPath As String) As String
        '-----------------------------------------------------------
        'DESCRIPTION:   Add Sub-Folder(s) / Sub-Path between path and filename
        '               => e.g.: C:\MyFolder\File.txt + "\Backup" => C:\MyFolder\Backup\File.txt
        'CREATED:       16.05.2017
        'PARAMETER:
        '   strFileFullPath:            FileName or FileFullPath
        '   strSubFolderPath:           Sub-Folder(s) / Sub-Path to be inserted
        'RETURN:
        '   e.g.: C:\MyFolder\Backup\File.txt
        '-----------------------------------------------------------
        Dim strFileName As String
        Dim strPath As String
        ' An empty or Nothing subfolder returns the input unchanged.
        If String.IsNullOrEmpty(strSubFolderPath) Then
            Return strFileFullPath
        End If

        strFileName = System.IO.Path.GetFileName(strFileFullPath)
        strPath = System.IO.Path.GetDirectoryName(strFileFullPath)
        ' Path.Combine restarts at a rooted argument, so the subfolder must be relative, e.g.
        ' Backup\MyFolder. A leading backslash as in "\Backup" replaces the whole folder part.
        Return System.IO.Path.Combine(strPath, strSubFolderPath, strFileName)
    End Function

    Public Function CreateFolder(strFolderFullPath As String) As Boolean
        '-------------------------------------------------------------
        'DESCRIPTION:   Create Folder
        'CREATED:       16.05.2017
        'PARAMETER:
        '   strFolderFullPath:      Folder-Path to be created
        'RETURN:
        '   True    => Directory exists now / created
        '   False   => Error
        '-------------------------------------------------------------
        Try
            ' Create builds all missing parent folders and is skipped when the folder exists. Any
            ' exception, such as invalid characters, an empty path or denied access, is shown in
            ' full and turned into False.
            Dim di As New IO.DirectoryInfo(strFolderFullPath)
            If Not di.Exists Then di.Create()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' These return the format keys, so callers can set ZipFormat without referring to the
    ''' constants.
    ''' </summary>
    Public Function GetZipFormatKeyString_7zip() As String
        Return conZipFormat_7zip
    End Function

    Public Function GetZipFormatKeyString_zip() As String
        Return conZipFormat_zip
    End Function

#End Region

#Region "PropertyChangedEventHandler"
    ''' <summary>
    ''' Raised by the setters of the bound properties; Title and SevenZipExeFileName do not raise
    ''' it.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Properties"
    Public Property SrcFileFullPath As String
        Get
            Return Me._SrcFileFullPath
        End Get
        Set(value As String)
            Me._SrcFileFullPath = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(SrcFileFullPath)))

            '------------------------------------------------------
            'Default-ZipFileFullPath, if NOT available!
            '------------------------------------------------------
            If String.IsNullOrEmpty(Me.ZipFileFullPath) Then
                ' The event is raised first, then an empty archive path is filled from the source,
                ' and that assignment cascades to the extract folder. On a fresh form,
                ' C:\Data\Report.txt yields archive C:\Data\Report.7z and extract folder
                ' C:\Data\Report. Once an archive path exists, later source changes leave it
                ' alone.
                Me.ZipFileFullPath = GetDftZipFileFullPath(Me.SrcFileFullPath)
            End If
        End Set
    End Property

    Public Property ZipFileFullPath As String
        Get
            Return _ZipFileFullPath
        End Get
        Set(value As String)
            _ZipFileFullPath = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(ZipFileFullPath)))

            '------------------------------------------------------
            'Default-ExtractFolder, if Extract-Folder NOT available!
            '------------------------------------------------------
            If String.IsNullOrEmpty(Me.ExtractFolderFullPath) Then
                ' Only an empty extract folder is filled. The default is a subfolder named after
                ' the archive, without extension, placed next to the archive.
                Me.ExtractFolderFullPath = GetDftExtractFolderFullPath(Me.ZipFileFullPath, System.IO.Path.GetFileNameWithoutExtension(Me.ZipFileFullPath))
            End If
        End Set
    End Property

    Public Property ZipFormat As String
        Get
            Return _ZipFormat
        End Get
        Set(value As String)
            _ZipFormat = value
            If Not String.IsNullOrEmpty(Me.ZipFileFullPath) Then
                ' An existing archive extension is rewritten through the ZipFileFullPath setter,
                ' e.g. C:\Data\Report.7z becomes C:\Data\Report.zip. The ZipFormat event is raised
                ' afterwards, so bound controls see the updated path first.
                Me.ZipFileFullPath = System.IO.Path.ChangeExtension(Me.ZipFileFullPath, Me.ZipFormat)
            End If
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(ZipFormat)))
        End Set
    End Property

    Public Property CompressionLevel As Integer
        Get

            Return _ComressionLevel
        End Get
        Set(value As Integer)
            ' The value is stored without a range check and goes straight into the -mx switch, so
            ' a level outside the lookup table's IDs reaches 7-Zip as given.
            _ComressionLevel = (value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(CompressionLevel)))

        End Set
    End Property

    Public Property ExtractFolderFullPath As String
        Get
            Return _ExtractFolderFullPath
        End Get
        Set(value As String)
            _ExtractFolderFullPath = (value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(ExtractFolderFullPath)))
        End Set
    End Property

    Public Property SevenZipExeFullPath As String
        Get
            Return _SevenZipExeFullPath
        End Get
        Set(value As String)
            _SevenZipExeFullPath = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(SevenZipExeFullPath)))

        End Set
    End Property

    Public Property SevenZipExeFileName As String
        Get

            Return _SevenZipExeFileName
        End Get
        Set(value As String)
            ' The setter stores the name without raising PropertyChanged; the value is read only
            ' by FindSevenZipExePath.
            _SevenZipExeFileName = (value)
        End Set
    End Property

    Public ReadOnly Property ZipExecutionCount As Integer
        Get

            ' Read-only counters of awaited, successful runs, incremented in ZipFile and
            ' UnzipFile.
            Return _ZipExecutionCount
        End Get
    End Property

    Public ReadOnly Property UnZipExecutionCount As Integer
        Get

            Return _UnZipExecutionCount
        End Get
    End Property

    Public ReadOnly Property SevenZipExeProcessID As Integer
        Get

            ' Zero until the first process is started; after that it holds the Id of the latest
            ' run, even once that process has ended.
            Return _SevenZipExeProcessID
        End Get
    End Property

    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            ' No PropertyChanged is raised here, so the bound title label does not follow later
            ' changes.
            _Title = value

        End Set
    End Property

#End Region

End Class
