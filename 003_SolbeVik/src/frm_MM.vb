' Provides a Windows form that gathers an export-definition XML path, a target file path, an
' output format and a schema option, then runs the export and writes each resulting DataSet to
' disk. At load time the controls are filled either from command-line parameters or from saved
' settings. When the command line asks for a run, the export starts in the Shown handler, so
' RunExport reads controls that are already filled. RunExport loads the definition, gets a list of
' DataSets from the export object and saves each one in the chosen format, numbering every file
' after the first. Other handlers pick paths, open files in external programs, and write the
' source database, start criteria and management info back into the definition file.
Imports System.Xml
Imports System.IO
Imports TeldaRix
Imports TeldaRix.clsErrHandler
Imports TeldaRix.clsEnums
Imports PelneRex.clsDataExport
Imports PelneRex.clsDataImport
Imports TeldaRix.clsToolsDiv

Public Class frm_MM

    ''' <summary>
    ''' Set only in OnLoad, when the Run parameter equals "true" ignoring case; the Shown handler
    ''' reads it to start the export without a button click.
    ''' </summary>
    Private _RunByCmdLine As Boolean = False

    'Handler for Getting Path of Export-Definition
    Private Sub btnGetExpDfnDlg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetExpDfnDlg.Click

        Dim DialogOpen As New System.Windows.Forms.OpenFileDialog

        Try
            ' Pipe-separated pairs of display text and pattern; the first pair is the dialog's
            ' default.
            DialogOpen.Filter = "xml files (*.xml)|*.xml|All files (*.*)|*.*"
            If DialogOpen.ShowDialog = Windows.Forms.DialogResult.OK Then

                txtExpDfnFileFullPath.Text = DialogOpen.FileName

            End If
        Catch ex As Exception
            DisplayError(ex)
        End Try

    End Sub


    'Handler for Getting Path of Export-Target
    Private Sub btnGetSaveAsDlg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetSaveAsDlg.Click

        Dim DialogSave As New System.Windows.Forms.SaveFileDialog
        Dim strExtension As String = ""
        Dim strFilter As String = ""

        Try
            strExtension = GetExportFormatFileNameExtension(cboExportFormat.SelectedValue, strFilter)

            DialogSave.DefaultExt = strExtension
            DialogSave.Filter = strFilter

            If DialogSave.ShowDialog = Windows.Forms.DialogResult.OK Then

                txtExpToFullPath.Text = DialogSave.FileName

            End If

        Catch ex As Exception
            DisplayError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Do the Export
    ''' </summary>
    Friend Sub RunExport()

        ' Inputs are checked in a fixed order: the definition path is present, the definition file
        ' exists, and a target path is present. Each failure shows a message and leaves before
        ' anything is loaded.
        Dim expDat As New clsDataExport
        Dim expDS As New List(Of DataSet)
        Dim expDsPart As DataSet = Nothing
        Dim strExpXmlDfnFile As String = ""
        Dim strExpToFile As String = ""
        Dim strExpToDir As String = ""
        Dim XmlWriteMode As XmlWriteMode = XmlWriteMode.IgnoreSchema
        Dim expFormat As ExportFormatEnum
        Dim lngPartsCounter As Long


        Try
            strExpXmlDfnFile = Me.txtExpDfnFileFullPath.Text
            If strExpXmlDfnFile.Length = 0 Then
                MsgBox("Bitte zunächst eine Export-Definition angeben!")
                Exit Sub
            End If
            If Not File.Exists(strExpXmlDfnFile) Then
                MsgBox("Die Export-Definition" & vbCrLf & strExpXmlDfnFile & vbCrLf & "ist nicht verfügbar!")
                Exit Sub
            End If

            strExpToFile = Me.txtExpToFullPath.Text
            If strExpToFile.Length = 0 Then
                MsgBox("Bitte zunächst eine Export-Zieldatei angeben!")
                Exit Sub
            End If

            ' GetDirectoryName gives an empty string for a bare name such as "out.xml", so no
            ' directory is created and the file lands in the current directory.
            strExpToDir = Path.GetDirectoryName(strExpToFile)
            If Not String.IsNullOrEmpty(strExpToDir) AndAlso Not Directory.Exists(strExpToDir) Then
                Directory.CreateDirectory(strExpToDir)
            End If

            expFormat = CType(Me.cboExportFormat.SelectedValue, ExportFormatEnum)
            ' IIf evaluates both arguments and returns Object, which is converted back to
            ' XmlWriteMode on assignment.
            XmlWriteMode = IIf(cbxXMLWriteMode.Checked, XmlWriteMode.WriteSchema, XmlWriteMode.IgnoreSchema)
            ' Refresh repaints the cursor and status text now, because the export then runs on the
            ' UI thread and blocks painting until it ends.
            Me.Cursor = Cursors.WaitCursor
            Me.lblStatusInfo.Text = "Export running..."
            Me.Refresh()

            'Get ExportSteps
            expDat.LoadExpDfnXml(strExpXmlDfnFile, True)

            'Run Exports
            expDS = expDat.RunExport("IXLAROExport")
            ' RunExport keeps an error it caught (such as the licence check's) and returns Nothing.
            If expDS Is Nothing Then Throw clsErrHandler.LastException
            ' Part 0 is written to the exact target name; later parts get a numeric suffix.
            lngPartsCounter = 0

            For Each expDsPart In expDS

                Dim expToFileFullPath As String

                If lngPartsCounter = 0 Then
                    expToFileFullPath = strExpToFile
                Else
                    ' Example: with target C:\out\data.xml, the part where the counter is 2 goes
                    ' to C:\out\data-2.xml, in the same directory with the same extension.
                    expToFileFullPath = Path.Combine(Path.GetDirectoryName(strExpToFile), Path.GetFileNameWithoutExtension(strExpToFile) & "-" & lngPartsCounter.ToString) & Path.GetExtension(strExpToFile)
                End If

                ' A format outside these three cases saves nothing for the part, but the counter
                ' still advances.
                Select Case expFormat

                    Case ExportFormatEnum.XML
                        expDat.SaveExportDataSetAsXmlFile(expDsPart, expToFileFullPath, XmlWriteMode, True)

                    Case ExportFormatEnum.CSV
                        expDat.SaveExportDataSetAsCsvFiles(expDsPart, expToFileFullPath)

                    Case ExportFormatEnum.Excel
                        expDat.SaveExportDataSetAsExcelFiles(expDsPart, expToFileFullPath)

                End Select

                lngPartsCounter += 1

            Next

            Me.lblStatusInfo.Text = "Export finished..."
            Me.Refresh()

        Catch ex As Exception
            ' Any exception lands here, including the one rethrown from LastException. Parts saved
            ' before the failure stay on disk.
            DisplayError(ex)
            Me.lblStatusInfo.Text = "Export ERROR..."
            Me.Refresh()
        Finally
            ' Finally also runs on the early Exit Sub paths above, so the cursor is always
            ' restored.
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub btnRunExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRunExport.Click

        RunExport()

    End Sub

    Private Sub btnShowExpDfnFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowExpDfnFile.Click

        Dim appProc As Process
        Dim strIExplorerArgument As String

        Try

            appProc = New Process
            ' The trimmed path is wrapped in quotes so a path with spaces reaches the program as
            ' one argument; unlike the result-file button, existence is not checked here.
            strIExplorerArgument = txtExpDfnFileFullPath.Text.Trim
            If strIExplorerArgument.Length = 0 Then
                MsgBox("Bitte zunächst eine Export-Definitionsdatei auswählen!")
                Exit Sub
            End If

            ' The program is started by executable name only, so it must be found through the
            ' system's lookup; a start failure falls into the Catch.
            appProc.StartInfo.FileName = "iexplore.exe"
            appProc.StartInfo.Arguments = """" & strIExplorerArgument & """"
            appProc.Start()

        Catch ex As Exception
            DisplayError(ex)
        End Try

    End Sub

    Private Sub btnEditExpDfnFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditExpDfnFile.Click

        Dim appProc As Process
        Dim strEditorArgument As String

        Try

            appProc = New Process
            strEditorArgument = txtExpDfnFileFullPath.Text.Trim
            If strEditorArgument.Length = 0 Then
                MsgBox("Bitte zunächst eine Export-Definitionsdatei auswählen!")
                Exit Sub
            End If

            Dim ChoiceValueList As Object()
            ' The array alternates ids and labels; the Select below treats 0 as a cancel and 1 to
            ' 3 as the ids listed here.
            ChoiceValueList = {1, "IXLARO-XML-Editor", 2, "Notepad", 3, "Notepad++ (falls installiert)"}

            Select Case GetValueFromDialog(ChoiceValueList, "Editor für die Bearbeitung")

                Case 0
                    Exit Sub

                Case 1
                    Dim frmEditor As New frmXmlTreeViewEditor
                    ' Input and output point to the same path, so saving in the editor overwrites
                    ' the definition file itself.
                    frmEditor.XmlFileFullPathIn = strEditorArgument
                    frmEditor.XmlFileFullPathOut = strEditorArgument
                    ' The editor opens non-modally; the tree is filled after Show, and this
                    ' handler returns while the editor stays open.
                    frmEditor.Show()
                    frmEditor.ShowXmlInTreeView()

                Case 2
                    appProc.StartInfo.FileName = "notepad.exe"
                    appProc.StartInfo.Arguments = """" & strEditorArgument & """"
                    appProc.Start()

                Case 3
                    appProc.StartInfo.FileName = "notepad++.exe"
                    appProc.StartInfo.Arguments = """" & strEditorArgument & """"
                    appProc.Start()

            End Select

        Catch ex As Exception
            DisplayError(ex)
        End Try

    End Sub

    Private Sub btnShowExpResultFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowExpResultFile.Click

        Dim appProc As Process
        Dim strIExplorerArgument As String

        Try

            appProc = New Process
            strIExplorerArgument = txtExpToFullPath.Text.Trim
            If strIExplorerArgument.Length = 0 Then
                MsgBox("Bitte zunächst eine Export-Definitionsdatei auswählen!")
                Exit Sub
            End If
            ' The result file must already exist, so this only works after an export has written
            ' the target name.
            If Not File.Exists(strIExplorerArgument) Then
                MsgBox("Die Datei ist nicht verfügbar!")
                Exit Sub
            End If

            appProc.StartInfo.FileName = "iexplore.exe"
            appProc.StartInfo.Arguments = """" & strIExplorerArgument & """"
            appProc.Start()

        Catch ex As Exception
            DisplayError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' On Loading Form, get application parameters
    ''' </summary>
    ''' <param name="e">default parameter</param>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Dim MyParser As New clsCmdLineParser
        Try
            Me.Text = "IXLARO-Exporter " & Application.ProductVersion.ToString

            'Init Export-Format Combobox: Add items from export format enumeration
            EnumToComboBox(Me.cboExportFormat, GetType(ExportFormatEnum))
            ' The value is set as an Integer, matching the combo values that EnumToComboBox fills
            ' in. The target box is filled only afterwards, so any SelectedIndexChanged raised
            ' here finds it empty and changes no extension.
            Me.cboExportFormat.SelectedValue = CInt(ExportFormatEnum.XML)

            ' Command-line values replace the saved settings completely; the export format cannot
            ' be given this way and stays XML.
            If My.Application.CommandLineArgs.Count > 0 Then
                MyParser.ParseArguments(My.Application.CommandLineArgs)
                txtExpDfnFileFullPath.Text = MyParser.GetParamValueByName("ExpDfn")
                txtExpToFullPath.Text = MyParser.GetParamValueByName("ExpTo")
                ' WriteSchema defaults to "true". Boolean.Parse throws on anything other than
                ' true/false (any case), and the Catch then skips the Run check below, so no
                ' automatic export happens.
                cbxXMLWriteMode.Checked = Boolean.Parse(MyParser.GetParamValueByName("WriteSchema", "true"))
                If String.Equals(MyParser.GetParamValueByName("Run").ToString, "true", StringComparison.OrdinalIgnoreCase) Then
                    _RunByCmdLine = True
                End If
            Else
                ' Used only when no arguments are given, so an interactive start restores the last
                ' saved paths and schema option.
                txtExpDfnFileFullPath.Text = My.Settings.ExpDfnFileFullPath
                txtExpToFullPath.Text = My.Settings.ExpToFullPath
                cbxXMLWriteMode.Checked = My.Settings.WriteSchema
            End If

        Catch ex As Exception
            DisplayError(ex)
        End Try

        ' Called outside the Try, so base load processing and Load event handlers run even after
        ' an error above.
        MyBase.OnLoad(e)
    End Sub

    Private Sub frm_MM_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Shown fires after the form is first displayed, so the window is visible while the export
        ' blocks; nothing here closes the form afterwards.
        If _RunByCmdLine Then
            RunExport()
        End If
    End Sub

    Private Sub btnSetSrcDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetSrcDB.Click
        Dim strExpDfnFileFullPath As String = Me.txtExpDfnFileFullPath.Text
        Dim strSrcDBFilePath As String

        ' The definition must exist because the chosen database path is written into that file.
        If String.IsNullOrEmpty(strExpDfnFileFullPath) Then
            MsgBox("Bitte zuerst den Pfad zur Export-Definition angeben!")
            Exit Sub
        End If
        If Not File.Exists(strExpDfnFileFullPath) Then
            MsgBox("Die angegebenen Export-Definition ist nicht verfügbar!")
            Exit Sub
        End If

        'Datei-Auswahl-Dialog zur Auswahl der Quell-DB aufrufen
        Dim dlgFileDialogs As New clsFileDialogs
        dlgFileDialogs.OpenFileFromDialog("",
                                          "Quell-DB auswählen", "",
                                          "Alle Files|*.*|Access-DB|*.mdb",
                                          False)
        ' An empty return means the dialog was cancelled or nothing was chosen, and the definition
        ' stays unchanged.
        If String.IsNullOrEmpty(dlgFileDialogs.DialogReturn) Then
            Exit Sub
        End If
        ' The path is then passed to SetExpDfnFileSrcDB with a fixed token, the MSAccess database
        ' type and empty strings for the two other text arguments.
        strSrcDBFilePath = dlgFileDialogs.DialogReturn

        'Setzen des source-db-Pfades in der initialen tbl-Action
        SetExpDfnFileSrcDB(strExpDfnFileFullPath, "", strSrcDBFilePath, "", "$SteriBase$", TeldaRix.clsDataSQLTools.DBSysEnum.MSAccess)
    End Sub

    Private Sub ctlSetInitTblCrit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlSetInitTblCrit.Click
        Dim strExpDFNFileFullPath As String = Me.txtExpDfnFileFullPath.Text
        If String.IsNullOrEmpty(strExpDFNFileFullPath) Then
            MsgBox("Bitte zuerst den Pfad zur Export-Definition angeben!")
            Exit Sub
        End If

        ' The current criterion is read from the definition to prefill the input box, so the user
        ' edits the existing value rather than retyping it.
        Dim strInitTblCrit As String = GetExpDfnFileInitTblCrit(strExpDFNFileFullPath)
        Dim dlgInputBox As New frmInputBox
        dlgInputBox.lblPromt.Text = "Kriterien eingeben" & vbCrLf & "(z.B. ZubID=12345)"
        dlgInputBox.txtInput.Text = strInitTblCrit
        Dim dlgResult As DialogResult = dlgInputBox.ShowDialog
        If dlgResult <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If
        strInitTblCrit = dlgInputBox.txtInput.Text
        ' An empty entry is treated like a cancel, so this dialog cannot clear an existing
        ' criterion.
        If String.IsNullOrEmpty(strInitTblCrit) Then
            Exit Sub
        End If

        'Setzen der Kriterien in der init-tbl-Action
        SetExpDfnFileInitTblCrit(strExpDFNFileFullPath, strInitTblCrit)
    End Sub

    'Setzen von Management-Infos (dateiübergreifende Steuerinfos) in der Export-Definitions-Datei
    '-------------------------------------------------------------------------------------------------
    Private Sub ctlSetMgmtInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlSetMgmtInfo.Click
        Dim strExpDFNFileFullPath As String = Me.txtExpDfnFileFullPath.Text
        If String.IsNullOrEmpty(strExpDFNFileFullPath) Then
            MsgBox("Bitte zuerst den Pfad zur Export-Definition angeben!")
            Exit Sub
        End If

        Try
            Dim intSenderExtApplID As Integer
            Dim intSenderExtSysID As Integer
            Dim intReceiverExtApplID As Integer
            Dim intReceiverExtSysID As Integer
            Dim strVersion As String
            Dim strProcessName As String
            Dim strMgmtInfo1 As String
            Dim strMgmtInfo2 As String

            ' InputBox returns "" on Cancel, and CInt("") or any non-numeric entry throws; the
            ' Catch then shows the error and nothing is written to the file.
            intSenderExtApplID = CInt(InputBox("Sender Externe Appl.-ID", , "0"))
            intSenderExtSysID = CInt(InputBox("Sender Externe System-ID", , "0"))
            intReceiverExtApplID = CInt(InputBox("Empfänger Externe Appl.-ID", , "0"))
            intReceiverExtSysID = CInt(InputBox("Empfänger Externe System-ID", , "0"))
            ' These four values are fixed in code; the $EVAL: strings are passed on as plain text
            ' and are not evaluated here.
            strVersion = "4.31.000"
            strProcessName = "OrderImport"
            strMgmtInfo1 = "$EVAL:System.Guid.NewGuid()"
            strMgmtInfo2 = "$EVAL:System.DateTime.Now()"
            SetExpDfnFileMgmtInfo(strExpDFNFileFullPath, intSenderExtApplID, intSenderExtSysID, intReceiverExtApplID, intReceiverExtSysID,
                                  strVersion, strProcessName, strMgmtInfo1, strMgmtInfo2, ImportStatEnum.ToBeImported)

        Catch ex As Exception
            DisplayError(ex)
        End Try

    End Sub

#Region "Path-Control-Handlers"

    'DragDrop-Handler for Drop Allowed
    Private Sub PathControl_DragEnter(sender As Object, e As DragEventArgs) Handles txtExpToFullPath.DragEnter, txtExpDfnFileFullPath.DragEnter
        ' Without the Copy effect the drop is refused, and the DragDrop handler also checks for
        ' this effect before using the data.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub

    'DragDrop-Handler for Drop Event
    Private Sub PathControl_DragDrop(sender As Object, e As DragEventArgs) Handles txtExpToFullPath.DragDrop, txtExpDfnFileFullPath.DragDrop
        Dim strDroppedItemPath As String = ""
        Dim strDroppedItem() As String
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            If e.Effect = DragDropEffects.Copy Then
                strDroppedItem = e.Data.GetData(DataFormats.FileDrop)
                ' Only the first of several dropped items is used; a dropped folder path is
                ' accepted the same way as a file.
                strDroppedItemPath = strDroppedItem(0).Trim
                CType(sender, TextBox).Text = strDroppedItemPath
            End If
        End If
    End Sub

    Private Sub cboExportFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboExportFormat.SelectedIndexChanged

        Dim strOutFullPath As String = txtExpToFullPath.Text.Trim
        ' SelectedValue is converted implicitly to the enum, relying on the combo holding the
        ' enum's integer values.
        Dim expFormat As ExportFormatEnum = Me.cboExportFormat.SelectedValue

        'reset extension in out-file-path
        If Not String.IsNullOrEmpty(strOutFullPath) Then
            Dim strExtension As String
            Dim strFilter As String = ""
            strExtension = GetExportFormatFileNameExtension(expFormat, strFilter)
            ' ChangeExtension replaces an existing extension or appends one: with "csv",
            ' C:\out\data.xml becomes C:\out\data.csv.
            strOutFullPath = Path.ChangeExtension(strOutFullPath, strExtension)
            txtExpToFullPath.Text = strOutFullPath
        End If
        ' The schema option is enabled only for XML, because RunExport passes XmlWriteMode only to
        ' the XML save.
        cbxXMLWriteMode.Enabled = (expFormat = ExportFormatEnum.XML)

    End Sub

#End Region

End Class
