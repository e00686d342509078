' Implements a COM-visible inbox manager form that lists XML export files from an inbox directory,
' checks that a sender's files are imported oldest first, and drives a clsDataImport through
' preparation and saving to the database. CreateInboxFilesTable reads each file's MgmtInfo into an
' in-memory table, a sorted view of it, and a sender lookup table, and ShowInboxFilesGrid binds
' them to the grid and the sender filter combo. A file being imported moves from the inbox to the
' process folder, then to the done or error folder, and an action log is written next to them.
' Most user actions end by rebuilding the table, so setting InboxDir or changing the sender filter
' reloads the grid.
Imports System.ComponentModel
Imports TeldaRix

<ComClass(),
System.Runtime.InteropServices.ComVisible(True)>
Public Class frmInboxMgr
    Implements INotifyPropertyChanged
    Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged for the data bindings set up in SetBindings; the empty default name
    ''' reports that all properties changed.
    ''' </summary>
    Protected Sub RaisePropertyChanged(Optional ByVal strPropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
    End Sub


    Private _cnn As Common.DbConnection = Nothing
    Public Property cnn As Common.DbConnection
        Get
            Return _cnn
        End Get
        Set(value As Common.DbConnection)
            _cnn = value
        End Set
    End Property

    Private _InboxDir As String = ""
    Public Property InboxDir As String
        Get
            Return _InboxDir
        End Get
        Set(value As String)
            _InboxDir = value
            RaisePropertyChanged(NameOf(InboxDir))
            CreateInboxFilesTable(True)
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt from scratch on every CreateInboxFilesTable call, so any reference taken from this
    ''' property goes stale after the next refresh.
    ''' </summary>
    Private _InboxFilesTable As DataTable = Nothing
    Public ReadOnly Property InboxFilesTable As DataTable
        Get
            Return _InboxFilesTable
        End Get
    End Property

    ''' <summary>
    ''' Sorted view over _InboxFilesTable that the grid binds to; ShowInboxFilesGrid throws if it
    ''' has not been built yet.
    ''' </summary>
    Private _InboxFilesTableView As DataView = Nothing
    ''' <summary>
    ''' Distinct sender IDs found in the inbox, filled before the sender filter is applied, so the
    ''' filter combo still offers senders whose files are currently hidden.
    ''' </summary>
    Private _SenderExtSysIDList As List(Of Integer)
    Private _SenderExtSysIDTable As DataTable


    Private _DBSysID As clsDataSQLTools.DBSysEnum = 0
    Public Property DBSysID As clsDataSQLTools.DBSysEnum
        Get
            Return _DBSysID
        End Get
        Set(value As clsDataSQLTools.DBSysEnum)
            _DBSysID = value
            RaisePropertyChanged(NameOf(DBSysID))
        End Set
    End Property

    Private _MyExtSysID As Integer
    Public Property MyExtSysID As Integer
        Get
            Return _MyExtSysID
        End Get
        Set(value As Integer)
            _MyExtSysID = value
        End Set
    End Property

    Private _MyExtApplID As Integer
    Public Property MyExtApplID As Integer
        Get
            Return _MyExtApplID
        End Get
        Set(value As Integer)
            _MyExtApplID = value
        End Set
    End Property

    Private _SrcDataXmlFileFullPath As String = "$Dialog$"
    Public Property SrcDataXmlFileFullPath As String
        Get
            Return _SrcDataXmlFileFullPath
        End Get
        Set(value As String)
            _SrcDataXmlFileFullPath = value
        End Set
    End Property

    Private _SelectedFileName As String = ""
    Public Property SelectedFileName As String
        Get
            Return _SelectedFileName
        End Get
        Set(value As String)
            If Not value.Equals(_SelectedFileName) Then
                btnSave2DBSelectedFile.Enabled = False
            End If
            _SelectedFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents, so assigning a new instance in the prepare handler moves the
    ''' status-label handlers below to that instance automatically.
    ''' </summary>
    Private WithEvents _cImp As clsDataImport = Nothing
    Public Property cImp As clsDataImport
        Get
            Return _cImp
        End Get
        Set(value As clsDataImport)
            _cImp = value
        End Set
    End Property

    Private _AllowDTransEdit As Boolean = True
    Public Property AllowDTransEdit As Boolean
        Get
            Return _AllowDTransEdit
        End Get
        Set(value As Boolean)
            _AllowDTransEdit = value
        End Set
    End Property

    ''' <summary>
    ''' Sender ID used to filter the table; 0 means no filter, matching the "Alle" row that
    ''' CreateSenderExtSysIDTable adds with ID 0.
    ''' </summary>
    Private _SenderExtSysIDFilterDft As Integer = 0
    Public Property SenderExtSysIDFilterDft As Integer
        Get
            Return _SenderExtSysIDFilterDft
        End Get
        Set(value As Integer)
            _SenderExtSysIDFilterDft = value
            RaisePropertyChanged(NameOf(SenderExtSysIDFilterDft))
        End Set
    End Property

    Private _FileNameSearchPattern As String = "*.xml"
    Public Property FileNameSearchPattern As String
        Get
            Return _FileNameSearchPattern
        End Get
        Set(value As String)
            _FileNameSearchPattern = value
        End Set
    End Property

    Private WithEvents _InboxCollector As New clsInboxCollector
    Public Property InboxCollector As clsInboxCollector
        Get
            Return _InboxCollector
        End Get
        Set(value As clsInboxCollector)
            _InboxCollector = value
        End Set
    End Property

    ''' <summary>
    ''' Counts every file matching the search pattern, including files that CreateInboxFilesTable
    ''' would reject, and returns -1 after showing the error, for example when InboxDir is empty,
    ''' because DirectoryInfo throws on an empty path.
    ''' </summary>
    Public Function GetInboxFilesCount() As Integer
        Try
            Dim dbi As New IO.DirectoryInfo(_InboxDir)
            GetInboxFilesCount = dbi.GetFiles(_FileNameSearchPattern).Length
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", CType(1, clsErrHandler.ExHandlingModeEnum), CType(0, clsEnums.OkProtectionLevelEnum), "", "Error-Display", True)
            GetInboxFilesCount = -1
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the inbox table, its view and the sender lookup table from the files currently in
    ''' the directory, first pulling files in from the collector's source inboxes when asked to, and
    ''' optionally rebinds the grid.
    ''' </summary>
    Public Sub CreateInboxFilesTable(Optional blnShowInDataGrid As Boolean = False, Optional blnDoInboxesCollect As Boolean = True)
        Try
            ' Collection runs before the scan so that freshly collected files appear in the same
            ' rebuild; FileIsFirstToBeImported keeps this default, so an order check also
            ' collects.
            If blnDoInboxesCollect Then
                If InboxCollector.InboxesToCollectFrom.Count > 0 Then
                    InboxCollector.CollectInboxes()
                End If
            End If

            _SenderExtSysIDList = New List(Of Integer)
            _InboxFilesTable = clsDataSQLTools.CreateDataTableDfn(
                {"SenderExtSysID", GetType(Integer),
                "ExportDate", GetType(Date),
                "Theme", GetType(String),
                "FileName", GetType(String),
                "ExportID", GetType(String),
                "No", GetType(Integer)},
                "FileName",
                "InboxDirFiles",
                "No")

            ' Two files from the same sender may not share an ExportID; a duplicate makes Rows.Add
            ' throw, and the inner Catch reports that file and skips it.
            Dim SortCols(1) As DataColumn
            SortCols(0) = _InboxFilesTable.Columns("SenderExtSysID")
            SortCols(1) = _InboxFilesTable.Columns("ExportID")
            Dim uc As New System.Data.UniqueConstraint(SortCols)
            _InboxFilesTable.Constraints.Add(uc)

            Dim inboxDir As New IO.DirectoryInfo(_InboxDir)
            Dim strFileName As String = ""
            Dim XDocData As New Xml.Linq.XDocument
            Dim row As DataRow
            Dim intNo As Integer = 1
            For Each dfiFile As IO.FileInfo In inboxDir.EnumerateFiles(_FileNameSearchPattern)
                strFileName = IO.Path.Combine(_InboxDir, dfiFile.Name)
                ' Errors are handled per file, so one unreadable or malformed file produces a
                ' message and the scan carries on with the next file.
                Try
                    XDocData = Xml.Linq.XDocument.Load(strFileName)

                    ' Files without a MgmtInfo element under the root are reported and skipped,
                    ' because sender, date and export ID all come from it.
                    Dim MgmtInfoElem = XDocData.Root.Element("MgmtInfo")
                    If MgmtInfoElem Is Nothing Then
                        MsgBox("Die Datei " & vbCrLf &
                               strFileName & vbCrLf &
                               "enthält keine Mgmt-Info und kann daher nicht eingelesen werden!" & vbCrLf & vbCrLf &
                               conWarnungImportOrderMsgPart)
                        Continue For
                    End If

                    ' Only files whose ImportStatID still equals ToBeImported are listed; any
                    ' other status is reported and the file is skipped.
                    Dim impStat As clsDataImport.ImportStatEnum = Integer.Parse(MgmtInfoElem.Element("ImportStatID").Value)

                    If impStat <> clsDataImport.ImportStatEnum.ToBeImported Then
                        MsgBox("Die Datei " & vbCrLf &
                               strFileName & vbCrLf &
                               "hat nicht mehr den Status " & clsDataImport.ImportStatEnum.ToBeImported.ToString & "!" & vbCrLf & vbCrLf &
                               conWarnungImportOrderMsgPart)
                        Continue For
                    End If

                    row = _InboxFilesTable.NewRow
                    row.Item("FileName") = dfiFile.Name
                    Dim SenderExtSysID As Integer = Integer.Parse(MgmtInfoElem.Element("SenderExtSysID").Value)
                    row.Item("SenderExtSysID") = SenderExtSysID
                    row.Item("Theme") = MgmtInfoElem.Element("Theme").Value
                    ' Date.Parse uses the current culture, and the result drives both the view
                    ' sort and the oldest-first check in FileIsFirstToBeImported.
                    row.Item("ExportDate") = Date.Parse(MgmtInfoElem.Element("ExportDate").Value)
                    row.Item("ExportID") = MgmtInfoElem.Element("ExportID").Value

                    ' The sender is recorded before the filter test below, so for example with
                    ' filter 3 a file from sender 5 is left out of the table but 5 still appears
                    ' in the combo.
                    If Not _SenderExtSysIDList.Contains(SenderExtSysID) Then
                        _SenderExtSysIDList.Add(
                            Integer.Parse(MgmtInfoElem.Element("SenderExtSysID").Value))
                    End If

                    ' A filter of 0 lets every row in; otherwise only rows of the chosen sender
                    ' are added.
                    If _SenderExtSysIDFilterDft = 0 OrElse _SenderExtSysIDFilterDft = row.Item("SenderExtSysID") Then
                        _InboxFilesTable.Rows.Add(row)
                    End If
                    intNo += 1
                Catch ex As Exception
                    MsgBox("Datei" & strFileName & vbCrLf &
                           "Error beim Erstellen/Analysieren der Inbox-Dateien!" & vbCrLf & vbCrLf &
                           conWarnungImportOrderMsgPart & vbCrLf & vbCrLf &
                           ex.Message)

                End Try
            Next
            _InboxFilesTableView = New DataView(_InboxFilesTable)

            ' Oldest export first within each sender, with the file name as a tiebreak, which puts
            ' the files in the order they have to be imported.
            Dim strViewSort As String = ""
            strViewSort = "SenderExtSysID ASC, ExportDate ASC, FileName ASC"
            _InboxFilesTableView.Sort = strViewSort

            ' Must run after the loop because it reads the sender IDs that the loop collected.
            CreateSenderExtSysIDTable()

            If blnShowInDataGrid Then
                ShowInboxFilesGrid()
            End If
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", CType(1, clsErrHandler.ExHandlingModeEnum), CType(0, clsEnums.OkProtectionLevelEnum), "", "Error-Display", True)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the ID and name of every sender seen in the inbox from Ext_Sys, sorted by name, and
    ''' puts an "Alle" row with ID 0 at the top for the unfiltered view.
    ''' </summary>
    Private Sub CreateSenderExtSysIDTable()
        ' For senders 3 and 7 the loop builds "3,7," and CutString then leads to the condition
        ' "ExtSysID IN(3,7)".
        Dim strExtSysIDList As String = ""
        For Each intID As Integer In _SenderExtSysIDList
            strExtSysIDList = strExtSysIDList & intID.ToString & ","
        Next
        strExtSysIDList = clsString.CutString(strExtSysIDList, ",")
        If Not String.IsNullOrEmpty(strExtSysIDList) Then
            strExtSysIDList = "ExtSysID IN(" & strExtSysIDList & ")"
        Else
            strExtSysIDList = "1=2"
        End If

        _SenderExtSysIDTable = clsDataSQLTools.GetDataTableByReader(_cnn,
                                                       "SELECT ExtSysID, ExtSysBez FROM Ext_Sys" &
                                        " WHERE " & strExtSysIDList & " ORDER BY ExtSysBez")
        ' Columns are set by position, so the query's column order (ExtSysID, then ExtSysBez) has
        ' to stay as it is.
        Dim rowNewEmpty As DataRow = _SenderExtSysIDTable.NewRow
        rowNewEmpty.Item(0) = 0
        rowNewEmpty.Item(1) = "Alle"
        _SenderExtSysIDTable.Rows.InsertAt(rowNewEmpty, 0)
    End Sub

    Private _InboxCollectTimerBtnText As String = ""

    ''' <summary>
    ''' Runs after InitializeComponent because it reads control properties; the original timer
    ''' button text is kept so the timer handler can restore it.
    ''' </summary>
    Private Sub Init()
        _InboxCollectTimerBtnText = btnInboxCollectTimer.Text
        clsDataGrid.ApplyDefaultCellStyle(dgvInboxFiles, CType(1, clsDataGrid.DataGridViewCellStyleEnum), "", -1.0F)

        ' The combo is filled with the DBSysEnum values before the binding is added, so the bound
        ' SelectedValue has items to match.
        clsEnums.EnumToComboBox(cboDBSysID, GetType(clsDataSQLTools.DBSysEnum), "ID", " ", "", "")
        SetBindings()
    End Sub
    ''' <summary>
    ''' Two-way bindings: editing txtInboxDir sets InboxDir, which rescans the directory, and both
    ''' properties raise PropertyChanged so the controls follow changes made in code.
    ''' </summary>
    Private Sub SetBindings()
        txtInboxDir.DataBindings.Add("Text", Me, NameOf(InboxDir))
        cboDBSysID.DataBindings.Add("SelectedValue", Me, NameOf(DBSysID))
    End Sub

    ''' <summary>
    ''' Binds the grid to the sorted view, shows the sender column as a lookup combo, formats the
    ''' export date, and refills the sender filter combo with the current filter selected.
    ''' </summary>
    Public Sub ShowInboxFilesGrid()
        Try
            ' Filling the combo below changes its selected value; with the handler attached, that
            ' would call CreateInboxFilesTable(True), which calls this method again. If an
            ' exception occurs before the AddHandler, the handler stays detached until this method
            ' next succeeds.
            RemoveHandler cboSenderExtSysID.SelectedValueChanged, AddressOf cboSenderExtSysID_SelectedValueChanged
            If _InboxFilesTableView Is Nothing Then
                Throw New Exception("InboxFilesTable must be set first!")
            End If
            dgvInboxFiles.DataSource = _InboxFilesTableView
            clsDataGrid.AddComboBoxColumn(dgvInboxFiles,
                                                     "SenderExtSysID",
                                                     _SenderExtSysIDTable,
                                                     Nothing,
                                                     "0",
                                                     "1",
                                                     False,
                                                     -1,
                                                     -1,
                                                     True,
                                                     "Sender",
                                                     "",
                                                     True,
                                                     DataGridViewComboBoxDisplayStyle.ComboBox,
                                                     FlatStyle.Flat,
                                                     -1,
                                                     " ",
                                                     -1)

            With dgvInboxFiles.Columns("ExportDate")
                .DefaultCellStyle.Font = New Font(dgvInboxFiles.Font, FontStyle.Bold)
                .DefaultCellStyle.Format = clsDateTime.GetDateFormatString(clsDateTime.DateTimeFormatEnum.LocalDateAndTime, True)
            End With
            dgvInboxFiles.AutoResizeColumns()
            clsListControl.SetDataSource(cboSenderExtSysID, _SenderExtSysIDTable, "", "", SenderExtSysIDFilterDft, -1)
            AddHandler cboSenderExtSysID.SelectedValueChanged, AddressOf cboSenderExtSysID_SelectedValueChanged
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", CType(1, clsErrHandler.ExHandlingModeEnum), CType(0, clsEnums.OkProtectionLevelEnum), "", "Error-Display", True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when no other listed file from the same sender has an earlier export date;
    ''' through the ByRef parameters it also returns how many such files exist and the name of the
    ''' earliest one.
    ''' </summary>
    Public Function FileIsFirstToBeImported(strFileName As String,
                                            Optional ByRef intCntFilesToBeProcessedBefore As Integer = Nothing,
                                            Optional ByRef strFileNameToBeProcessedFirst As String = "") As Boolean
        Dim intSenderExtSysID As Integer = Nothing
        Dim OldestExportDate As Date
        Dim OldestExportDateByStat As Date
        Dim rowsFound() As DataRow
        Dim strFilter As String

        ' Rescans the inbox first, so the check reflects the directory at this moment rather than
        ' the grid's last state.
        Call CreateInboxFilesTable()

        ' Rows.Find relies on FileName being the table's primary key as set up through
        ' CreateDataTableDfn; a file that was rejected during the scan or hidden by the sender
        ' filter is not found and gives False, with the count unchanged and no file name.
        Dim row As DataRow = _InboxFilesTable.Rows.Find(strFileName)
        If row Is Nothing Then
            Return False
        End If
        intSenderExtSysID = CInt(row("SenderExtSysID"))
        OldestExportDate = CDate(row("ExportDate"))
        OldestExportDateByStat = OldestExportDate

        ' Selects the same sender's rows with an earlier ExportDate, leaving out the file itself.
        strFilter = "SenderExtSysID=" & intSenderExtSysID.ToString &
                " AND ExportDate<" & clsDataSQLTools.CreateSQLDate(OldestExportDate, _DBSysID, False) &
                " AND FileName<>" & clsDataSQLTools.CreateSQLText(strFileName, "NULL")
        rowsFound = _InboxFilesTable.Select(strFilter)
        ' Example: the selected file is dated 10 March and the same sender also has files dated 1
        ' and 5 March. The count rises by 2 and the earliest name is the 1 March file. The count
        ' adds to whatever value the caller passed in, so callers start it at 0.
        For Each row In rowsFound
            Dim dt = CDate(row("ExportDate"))
            If dt < OldestExportDate Then
                intCntFilesToBeProcessedBefore += 1

                If dt < OldestExportDateByStat Then
                    OldestExportDateByStat = dt
                    strFileNameToBeProcessedFirst = CStr(row("FileName"))
                End If
            End If
        Next

        If intCntFilesToBeProcessedBefore > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Moves a file from the inbox into the process folder, creating that folder on first use, and
    ''' returns the new full path through the ByRef parameter, or an empty string on failure.
    ''' </summary>
    Private Function MoveInboxFileToProcessDir(strFileName As String,
                                               Optional ByRef strNewFileFullPath As String = "") As Boolean
        Try
            Dim dfiFile As New IO.FileInfo(IO.Path.Combine(_InboxDir, strFileName))
            Dim ProcessDir As String = IO.Path.Combine(_InboxDir, _ProcessDirName)
            If Not IO.Directory.Exists(ProcessDir) Then
                IO.Directory.CreateDirectory(ProcessDir)
            End If
            strNewFileFullPath = IO.Path.Combine(ProcessDir, strFileName)
            ' A file of the same name already in the process folder blocks the move instead of
            ' being overwritten, and the import of the selected file stops.
            If IO.File.Exists(strNewFileFullPath) Then
                MsgBox("Es liegt bereits eine gleichnamige Datei (" & strFileName & ") im Verzeichnis" & vbCrLf &
                    "(" & _ProcessDirName & ") vor!" & vbCrLf &
                    "Die ausgewählte Datei kann daher aktuell nicht verarbeitet werden.", vbCritical)
                strNewFileFullPath = ""
                Return False
            End If
            dfiFile.MoveTo(strNewFileFullPath)
            Return True
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", CType(1, clsErrHandler.ExHandlingModeEnum), CType(0, clsEnums.OkProtectionLevelEnum), "", "Error-Display", True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Archives a processed file from the process folder into the error folder when the import log
    ''' contains any FailedByException row, and into the done folder otherwise.
    ''' </summary>
    Private Function MoveProcessDirFileToDone(strFileName As String,
                                              dtImpLog As DataTable,
                                               Optional ByRef strNewFileFullPath As String = "") As Boolean
        Try
            Dim blnHasError As Boolean = False
            ' ToString("D") puts the enum's numeric value into the filter expression.
            Dim dra() As DataRow = dtImpLog.Select("SuccessInfo= " &
                                         clsDataImport.ActionLogSuccessInfoEnum.
                                         FailedByException.ToString("D"))
            blnHasError = dra.Length > 0

            Dim ProcessDir As String = IO.Path.Combine(_InboxDir, _ProcessDirName)
            Dim dfiFile As New IO.FileInfo(IO.Path.Combine(ProcessDir, strFileName))
            Dim DoneDirName As String = IIf(blnHasError, _ErrorDirName, _DoneDirName)
            Dim DoneDir As String = IO.Path.Combine(_InboxDir, DoneDirName)
            If Not IO.Directory.Exists(DoneDir) Then
                IO.Directory.CreateDirectory(DoneDir)
            End If
            Dim tmpName As String = IO.Path.GetFileNameWithoutExtension(strFileName)
            Dim tmpExt As String = IO.Path.GetExtension(strFileName)
            ' Existing names get a suffix: if x.xml is taken the next try is x~2.xml, then
            ' x~2~3.xml, since each new suffix is added to the name already extended.
            strNewFileFullPath = IO.Path.Combine(DoneDir, tmpName & tmpExt)
            Dim c As Integer = 2
            While IO.File.Exists(strNewFileFullPath)
                tmpName = tmpName & "~" & c.ToString
                strNewFileFullPath = IO.Path.Combine(DoneDir, tmpName & tmpExt)
                c += 1
            End While
            dfiFile.MoveTo(strNewFileFullPath)
            Return True
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", CType(1, clsErrHandler.ExHandlingModeEnum), CType(0, clsEnums.OkProtectionLevelEnum), "", "Error-Display", True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the management info, the import log and two enum lookup tables into one timestamped
    ''' XML file in the log folder; it returns False after showing the error if anything fails, for
    ''' example when dtMgmtInfo has no rows.
    ''' </summary>
    Private Function SaveActionLog(dtImpLog As DataTable, dtMgmtInfo As DataTable) As Boolean
        Dim strALPath As String = ""
        Try
            Dim ActionLogDir As String = IO.Path.Combine(_InboxDir, _ActionLogDirName)
            If Not IO.Directory.Exists(ActionLogDir) Then
                IO.Directory.CreateDirectory(ActionLogDir)
            End If
            Dim ExtSysID As Integer = Convert.ToInt32(dtMgmtInfo.Rows(0)("SenderExtSysID"))
            Dim Theme As String = dtMgmtInfo.Rows(0)("Theme")

            ' The name combines a sortable timestamp, the theme and "e" plus the sender ID, and a
            ' clash is resolved with the same "~" suffix scheme as in MoveProcessDirFileToDone.
            Dim tmpName As String = clsDateTime.FormatDateTimeIXLARO(Now, clsDateTime.GetDateFormatString(clsDateTime.DateTimeFormatEnum.FilenameSortable, False), "") & "-" &
                                                                Theme & "-" &
                                                                "e" & ExtSysID.ToString
            strALPath = IO.Path.Combine(ActionLogDir, tmpName & ".xml")
            Dim c As Integer = 2
            While IO.File.Exists(strALPath)
                tmpName = tmpName & "~" & c.ToString
                strALPath = IO.Path.Combine(ActionLogDir, tmpName & ".xml")
                c += 1
            End While

            ' Adding a table to this DataSet attaches it, which is why the caller hands in a copy
            ' of the management info rather than cImp's own table.
            Dim dsAL As New DataSet
            dsAL.Tables.Add(dtMgmtInfo)
            dsAL.Tables.Add(dtImpLog)
            Dim dtDAE As DataTable
            ' The enum tables go into the log so that the numeric action and success codes in the
            ' import log can be read without the program.
            dtDAE = clsEnums.EnumToDataTable(GetType(clsDataSQLTools.DataActionEnum), "ID", " ", "", "", False, "(n/a)")
            dtDAE.TableName = "DataActionEnum"
            dsAL.Tables.Add(dtDAE)
            Dim dtALSE As DataTable
            dtALSE = clsEnums.EnumToDataTable(GetType(clsDataImport.ActionLogSuccessInfoEnum), "ID", " ", "", "", False, "(n/a)")
            dtALSE.TableName = "ActionLogSuccessInfoEnum"
            dsAL.Tables.Add(dtALSE)
            dsAL.WriteXml(strALPath, XmlWriteMode.IgnoreSchema)

            Return True
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", CType(1, clsErrHandler.ExHandlingModeEnum), CType(0, clsEnums.OkProtectionLevelEnum), "", "Error-Display", True)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks the import order, creates and configures a fresh clsDataImport for the selected file,
    ''' prepares it, and enables saving only when all missing value translations are settled.
    ''' </summary>
    Private Sub btnImportPrepareSelectedFile_Click(sender As Object, e As EventArgs) Handles btnImportPrepareSelectedFile.Click
        Dim strFileToBeProcessedFirst As String = ""
        Dim blnOrderOK As Boolean
        Dim intCntFilesToBeProcessedBefore As Integer = 0

        ' With nothing selected, the inbox is rescanned and the grid redrawn so the user can pick
        ' again.
        If dgvInboxFiles.SelectedRows.Count = 0 Then
            MsgBox("Bitte wählen Sie zunächst eine Datei für den Import aus.")
            CreateInboxFilesTable(True)
            Exit Sub
        Else
            blnOrderOK = Me.FileIsFirstToBeImported(_SelectedFileName,
                                                     intCntFilesToBeProcessedBefore,
                                                     strFileToBeProcessedFirst)

            ' Refreshes the grid so that the rescan done by the order check is also visible, then
            ' names the file that has to be imported first.
            If Not blnOrderOK Then
                Me.ShowInboxFilesGrid()
                MsgBox("Die für den Import ausgewählte Datei" & vbCrLf &
                       "ist gemäß der korrekten Import-Reihenfolge der von diesem Absender vorliegenden Dateien nicht die 'älteste' (die zuerst zu importierende)!" & vbCrLf & vbCrLf &
                       "Bitte importieren Sie zunächst die älteste Datei (" & strFileToBeProcessedFirst & ")!" & vbCrLf & vbCrLf &
                       conWarnungImportOrderMsgPart)
                Exit Sub
            End If
        End If

        Me.SrcDataXmlFileFullPath = IO.Path.Combine(_InboxDir, _SelectedFileName)

        ' A new instance for every preparation, so no state is carried over from an earlier file;
        ' WithEvents rewires the progress handlers to it.
        _cImp = New clsDataImport
        _cImp.DBSysID = _DBSysID
        _cImp.cnn_rcvr = _cnn
        _cImp.MyExtSysID = _MyExtSysID
        _cImp.MyExtApplID = _MyExtApplID
        _cImp.ScrDataXmlFileFullPath = _SrcDataXmlFileFullPath
        _cImp.AllowDTransEdit = _AllowDTransEdit
        _cImp.ShowDebugForms = cbxShowDebugForms.Checked
        Me.UseWaitCursor = True
        If Not _cImp.InitImport Then
            Me.UseWaitCursor = False
            Exit Sub
        End If
        _cImp.PrepareImport(True)
        Me.UseWaitCursor = False
        ' The grid stays locked from here on so the selection cannot change between preparation
        ' and saving; only a successful save unlocks it again.
        dgvInboxFiles.Enabled = False

        Dim blnAllTranslatableOrMissing As Boolean
        ' Example: 0 rows in dtDTransValMissing gives green, some rows with the check passing give
        ' khaki, and some rows with the check failing give coral; only the first two cases enable
        ' the save button.
        blnAllTranslatableOrMissing = _cImp.CheckAllDTransValMissingDone(Nothing, True, "", True)
        Dim DTransValMissingCount As Integer = _cImp.dtDTransValMissing.Rows.Count
        If DTransValMissingCount = 0 Then
            lblImportPrepareInfo.BackColor = Color.YellowGreen
            lblImportPrepareInfo.Text = "All values known :-)"
        Else
            If blnAllTranslatableOrMissing Then
                lblImportPrepareInfo.BackColor = Color.Khaki
                lblImportPrepareInfo.Text = DTransValMissingCount.ToString & " values could be translated"
            Else
                lblImportPrepareInfo.BackColor = Color.Coral
                lblImportPrepareInfo.Text = DTransValMissingCount.ToString & " values must be translated"
            End If
        End If
        btnSave2DBSelectedFile.Enabled = blnAllTranslatableOrMissing
        lblEventInfoShow.Text = "---"
    End Sub

    Public Event ImportDone(strImportTheme As String)
    ''' <summary>
    ''' Shared warning added to every import-order and file-problem message.
    ''' </summary>
    Private Const conWarnungImportOrderMsgPart As String = "Bitte prüfen/klären Sie dies vor dem Einlesen jeglicher Dateien!" & vbCrLf &
                                                           "Es könnten ggf. fatale inhaltliche/medizinische/pharmazeutische Fehler entstehen!"
    ''' <summary>
    ''' Subfolder names resolved under InboxDir for files in process, finished files, failed files
    ''' and action logs.
    ''' </summary>
    Private _ProcessDirName As String = "!InProcess"
    Private _DoneDirName As String = "Done"
    Private _ErrorDirName As String = "Error"
    Private _ActionLogDirName As String = "Log"

    ''' <summary>
    ''' Saves the prepared import: it rechecks licence and translations, moves the file into the
    ''' process folder, reinitialises the import from there, writes to the database, archives the
    ''' file, writes the action log and finally reloads the inbox.
    ''' </summary>
    Private Sub btnSave2DBSelectedFile_Click(sender As Object, e As EventArgs) Handles btnSave2DBSelectedFile.Click
        Try
            If Not _cImp.CheckLic Then
                Exit Sub
            End If
            ' The Finally block resets the cursor on every way out, including the early Exit Sub
            ' lines.
            Me.Cursor = Cursors.WaitCursor

            If Not _cImp.CheckAllDTransValMissingDone(Nothing, True, "", True) Then
                Exit Sub
            End If

            Dim strNewFileFullPath As String = ""

            ' The file leaves the inbox before SaveToDB runs, so a later rescan no longer lists
            ' it, even if saving fails.
            If Me.MoveInboxFileToProcessDir(_SelectedFileName, strNewFileFullPath) Then
                Me.SrcDataXmlFileFullPath = strNewFileFullPath
            Else
                Exit Sub
            End If

            ' InitImport has to run again because the source file now lives at its new path in the
            ' process folder.
            _cImp.ScrDataXmlFileFullPath = _SrcDataXmlFileFullPath

            If Not _cImp.InitImport Then
                Exit Sub
            End If

            _cImp.PrepareImport(False)
            If _cImp.SaveToDB() Then
                Dim hasError As Boolean
                strNewFileFullPath = ""

                If Me.MoveProcessDirFileToDone(_SelectedFileName, _cImp.dtImpLog, strNewFileFullPath) Then
                    Me.SrcDataXmlFileFullPath = strNewFileFullPath
                    _cImp.ScrDataXmlFileFullPath = strNewFileFullPath
                Else
                    hasError = True
                    MsgBox("Quell-Datei konnte nicht in das Archiv-Verzeichnis verschoben werden!" & vbCrLf & _SrcDataXmlFileFullPath, vbCritical)
                End If
                If Not SaveActionLog(_cImp.dtImpLog, cImp.dtMgmtInfo.Copy) Then
                    hasError = True
                    MsgBox("Import-Log konnte nicht explizit gespeichert werden!", vbCritical)
                End If
                ' After an archive or log failure the grid stays disabled and ImportDone is not
                ' raised.
                If hasError Then
                    Exit Sub
                End If
                dgvInboxFiles.Enabled = True
                dgvInboxFiles.Select()
                btnSave2DBSelectedFile.Enabled = False
                ' Also disables the save button so a second save cannot run without a new
                ' preparation.
                CreateInboxFilesTable(True)
                lblImportPrepareInfo.BackColor = Color.Transparent
                lblEventInfoShow.Text = "---"
                ' Lets the host react to a finished import; the argument is the theme reported by
                ' clsDataImport.
                RaiseEvent ImportDone(_cImp.ImportTheme)
            Else
                MsgBox("Error beim Einlesen der Daten in die Ziel-Datenbank!", vbCritical)
            End If
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", CType(1, clsErrHandler.ExHandlingModeEnum), CType(0, clsEnums.OkProtectionLevelEnum), "", "Error-Display", True)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' An empty dialog return, which is taken to mean cancel, leaves InboxDir unchanged; any other
    ''' value rescans through the property setter.
    ''' </summary>
    Private Sub btnSelectInboxDir_Click(sender As Object, e As EventArgs) Handles btnSelectInboxDir.Click
        Dim dlgGet As New clsFileDialogs

        dlgGet.OpenFolderFromDialog("", "Verzeichnis auswählen...", Environment.SpecialFolder.MyComputer, True, "")

        If dlgGet.DialogReturn <> "" Then
            Me.InboxDir = dlgGet.DialogReturn
        End If
    End Sub

    ''' <summary>
    ''' Passes the selected row's file name to SelectedFileName, which disables saving when the file
    ''' changes; when no row maps to a data row, the previous name is kept.
    ''' </summary>
    Private Sub dgvInboxFiles_SelectionChanged(sender As Object, e As EventArgs) Handles dgvInboxFiles.SelectionChanged
        Dim drXDocInfo As DataRow = clsDataGrid.GetDataGridViewRowAsDataTableDataRow(clsDataGrid.GetSelectedRow(dgvInboxFiles, True), True)
        If drXDocInfo IsNot Nothing Then
            Me.SelectedFileName = drXDocInfo("FileName").ToString
        End If
    End Sub

    Private Sub btnShowSettings_Click(sender As Object, e As EventArgs) Handles btnShowSettings.Click
        pnlSettings.Visible = Not pnlSettings.Visible
    End Sub

    Private Sub btnShowInboxFileInIE_Click(sender As Object, e As EventArgs) Handles btnShowInboxFileInIE.Click
        Try
            Dim strFullFileName As String = IO.Path.Combine(Me.InboxDir, Me.SelectedFileName)

            Dim objProcess As New System.Diagnostics.Process()
            objProcess.StartInfo.FileName = "iexplore.exe"
            ' The path is passed with a space on each side and no quotes.
            objProcess.StartInfo.Arguments = Chr(32).ToString & strFullFileName & Chr(32).ToString
            objProcess.Start()

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", CType(1, clsErrHandler.ExHandlingModeEnum), CType(0, clsEnums.OkProtectionLevelEnum), "", "Error-Display", True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the translation value editor only when editing is allowed and a connection has been
    ''' set.
    ''' </summary>
    Private Sub btnEditDTransVal_Click(sender As Object, e As EventArgs) Handles btnEditDTransVal.Click
        If Not AllowDTransEdit Then
            MsgBox("Sie haben leider nicht die Berechtigung zum Bearbeiten der Schnittstellen-Tabellen!")
        Else
            If cnn Is Nothing Then
                MsgBox("Es ist noch keine Connection zur Datenquelle gesetzt!")
            Else
                clsDTrans.OpenDTransValEditor(cnn, "", 0, 0, Nothing, Nothing, Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each dialog returns 0 when nothing is chosen; for the context enum 0 equals Nothing, so the
    ''' overload without a context is used and deletion is limited only by the external system ID.
    ''' </summary>
    Private Sub btnDeleteDTransValOnNotExistRecords_Click(sender As Object, e As EventArgs) Handles btnDeleteDTransValOnNotExistRecords.Click
        Dim DTransContextID As PelneRexEnums.clsDTrans.DTransContextEnum = clsToolsDiv.GetValueFromDialog(
            _cnn,
            "SELECT ContextID, ContextName FROM DTransContextDfn",
            "Auf einen bestimmtn Context einschränken?",
            "Auf einen bestimmtn Context einschränken?",
            "0", 0, "0", False, Nothing, "")
        Dim ExtSysID As Integer = clsToolsDiv.GetValueFromDialog(
            _cnn,
            "SELECT ExtSysID, ExtSysBez FROM Ext_Sys WHERE Active=" & clsDataSQLTools.CreateSQLBoolean(True, clsDataSQLTools.GetDBSystemIDFromConnectionType(_cnn)),
            "Auf ein bestimmtes externenes System einschränken?",
            "Auf ein bestimmtes externenes System einschränken?",
            "0", 0, "0", False, Nothing, "")
        If MsgBox("Nun nach verwaisten Datensätzen suchen und diese löschen?", vbYesNo Or vbQuestion) = vbNo Then
            Exit Sub
        End If
        Dim cnt As Integer
        If DTransContextID <> Nothing Then
            cnt = clsDTrans.DeleteDTransValOnNotExistingContextRecords(_cnn, DTransContextID, ExtSysID)
        Else
            cnt = clsDTrans.DeleteDTransValOnNotExistingContextRecords(_cnn, ExtSysID)
        End If
        MsgBox(cnt.ToString & " Einträge gefunden und gelöscht!")
    End Sub

    Private Sub btnOpenInboxDir_Click(sender As Object, e As EventArgs) Handles btnOpenInboxDir.Click
        If Not String.IsNullOrEmpty(Me.InboxDir) Then
            clsToolsDiv.ShowWinExplorer(Me.InboxDir, CType(0, clsEnums.ProcessWindowStyleEnum))
        Else
            MsgBox("Das Inbox-Verzeichnis ist nicht definiert!")
        End If
    End Sub

    Private Sub btnRefreshInboxFiles_Click(sender As Object, e As EventArgs) Handles btnRefreshInboxFiles.Click
        Me.CreateInboxFilesTable(True)
        btnRefreshInboxFiles.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' Asks for a collection interval in minutes; 0 stops timed collection and restores the button,
    ''' and any other value restarts the timer, for example 2.5 minutes gives 2.5 × 60 × 1000 =
    ''' 150000 ms.
    ''' </summary>
    Private Sub btnInboxCollectTimer_Click(sender As Object, e As EventArgs) Handles btnInboxCollectTimer.Click
        If InboxCollector.InboxesToCollectFrom.Count = 0 Then
            MsgBox("Es sind keine Inbox-Verzeichnisse eingestellt, aus denen Dateien eingesammelt werden sollen.")
            Exit Sub
        End If
        Dim dblTimerMinutes As Double = Convert.ToDouble(clsToolsDiv.GetNumValueFromDialog(
                "Timer-Intervall in Minuten",
                "Inbox-Collect-Timer", 1, 1D, 0.5D, 1440D, 0D).Value)
        ' A running timer is always stopped first, so entering a new interval restarts it rather
        ' than starting a second one.
        If InboxCollector.TimerIsActive Then
            InboxCollector.StoppTimer()
        End If
        If dblTimerMinutes = 0 Then
            btnInboxCollectTimer.Text = _InboxCollectTimerBtnText
            btnInboxCollectTimer.BackColor = Color.Transparent
        Else
            InboxCollector.TimerIntervall_ms = CInt(dblTimerMinutes * 60 * 1000)
            InboxCollector.StartCollectByTimer()
            btnInboxCollectTimer.Text = _InboxCollectTimerBtnText & vbCrLf & dblTimerMinutes.ToString & " min."
            btnInboxCollectTimer.BackColor = Color.Thistle
        End If
    End Sub

    ''' <summary>
    ''' Only marks the refresh button; the grid is not reloaded until the user refreshes.
    ''' </summary>
    Private Sub _InboxCollector_CollectionFinished(sender As Object, intCntFilesCollected As Integer) Handles _InboxCollector.CollectionFinished
        If intCntFilesCollected > 0 Then
            btnRefreshInboxFiles.BackColor = Color.Thistle
        End If
    End Sub

    ''' <summary>
    ''' The import runs on the UI thread, so Refresh is needed to repaint the label while the long
    ''' operation still blocks the message loop; the handlers below do the same.
    ''' </summary>
    Private Sub _cImp_ImportStepStarted(strStepDescription As String) Handles _cImp.ImportStepStarted
        lblEventInfoShow.Text = strStepDescription
        lblEventInfoShow.Refresh()
    End Sub

    Private Sub _cImp_PrepareImportTableStart(strTblName As String) Handles _cImp.PrepareImportTableStart
        lblEventInfoShow.Text = "Prepare Table:" & vbCrLf & strTblName
        lblEventInfoShow.Refresh()
    End Sub
    Private Sub _cImp_TranslateSenderDataRowStarted(strTblName As String, strPrimKeyExtID As String) Handles _cImp.TranslateSenderDataRowStarted
        lblEventInfoShow.Text = "Translate:" & vbCrLf & strTblName & " (" & strPrimKeyExtID & ")"
        lblEventInfoShow.Refresh()
    End Sub
    Private Sub _cImp_SaveSenderDataRow2DBStarted(strTblName As String, strPrimKeyExtID As String) Handles _cImp.SaveSenderDataRow2DBStarted
        lblEventInfoShow.Text = "Save to DB:" & vbCrLf & strTblName & " (" & strPrimKeyExtID & ")"
        lblEventInfoShow.Refresh()
    End Sub
    Private Sub _cImp_SaveToDBFinished(blnSuccess As Boolean) Handles _cImp.SaveToDBFinished
        lblEventInfoShow.Text = "Save to DB finished" & vbCrLf & "Success: " & blnSuccess.ToString
        lblEventInfoShow.Refresh()
    End Sub

    ''' <summary>
    ''' Stores the chosen sender as the filter and rebuilds the table; ShowInboxFilesGrid detaches
    ''' this handler while it refills the combo, so the rebuild does not trigger itself again.
    ''' </summary>
    Private Sub cboSenderExtSysID_SelectedValueChanged(sender As Object, e As EventArgs) Handles cboSenderExtSysID.SelectedValueChanged
        SenderExtSysIDFilterDft = cboSenderExtSysID.SelectedValue
        Me.CreateInboxFilesTable(True)
    End Sub
    ''' <summary>
    ''' These wrappers declare the window methods on this class so that they belong to the members
    ''' that ComClass exposes to COM callers.
    ''' </summary>
    Public Sub Show()
        MyBase.Show()
    End Sub
    Public Overloads Sub ShowDialog()
        MyBase.ShowDialog()
    End Sub
    Public Overloads Sub Close()
        MyBase.Close()
    End Sub
    Public Overloads Sub Hide()
        MyBase.Hide()
    End Sub
    ''' <summary>
    ''' Also restores the window from minimized, since activating a minimized form would leave it
    ''' minimized.
    ''' </summary>
    Public Overloads Sub Activate()
        MyBase.Activate()
        If MyBase.WindowState = FormWindowState.Minimized Then
            MyBase.WindowState = FormWindowState.Normal
        End If
    End Sub
    Public Overloads Property WindowState As FormWindowState
        Get
            Return MyBase.WindowState
        End Get
        Set(value As FormWindowState)
            MyBase.WindowState = value
        End Set
    End Property

    ''' <summary>
    ''' Init has to follow InitializeComponent because it reads button text and binds controls that
    ''' only exist afterwards.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.
        Init()
    End Sub
End Class
