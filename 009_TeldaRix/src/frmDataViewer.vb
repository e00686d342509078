' This code is a COM-visible window that shows tabular data in a read-only grid and exports it.
' Data arrives in one of two ways: directly through SetDataGridDataSource, or through
' ShowDataGrid, which runs SQLSelect against Cnn and passes the resulting table to
' SetDataGridDataSource. Both paths leave the shown table in _dt. The XML, CSV and Excel exports,
' started by buttons or by COM callers, first ask for a file path and then read _dt, so a table
' has to be loaded before exporting. Column visibility, format and sizing are handed to
' clsDataGrid.
Imports System.Globalization
Imports System.Data.Common
Imports System.Runtime.InteropServices
Imports TeldaRix.clsEnums

''' <summary>
''' Klasse, um Daten in einem eigenen Fenster in einer DataGridView anzuzeigen (2019-09-08)
''' </summary>
<ComClass(), ComVisible(True)>
Public Class frmDataViewer
    Private _cmd As DbCommand = Nothing
    ''' <summary>
    ''' The table behind the grid. It is Nothing until a source has been set, and afterwards it is
    ''' what GetDataGridDataTable and all three exports work on.
    ''' </summary>
    Private _dt As DataTable = Nothing
    Private _TextInWindowTitle As String = ""

    Public Property TextInWindowTitle As String
        Get
            Return _TextInWindowTitle
        End Get
        Set(value As String)
            _TextInWindowTitle = value
            ' The caption is updated at once, so this works the same whether it is set before or
            ' after the form is shown.
            Me.Text = _TextInWindowTitle
        End Set
    End Property
    
    ''' <summary>
    ''' Has no backing field and reads and writes the label directly.
    ''' </summary>
    Public Property InfoText As String
        Get
            Return Me.lblInfoText.Text
        End Get
        Set(value As String)
            Me.lblInfoText.Text = value
        End Set
    End Property
    
    ''' <summary>
    ''' Must be set before ShowDataGrid; if it is Nothing, CreateCommand throws, and the error is
    ''' caught and displayed there.
    ''' </summary>
    Public Property Cnn As DbConnection
    
    Private _SQLSelect As String
    ''' <summary>
    ''' The setter strips spaces, CR, LF and tabs from both ends and rewrites a leading keyword in
    ''' any casing to upper case, e.g. " select * from t" becomes "SELECT * from t"; only those six
    ''' characters change. Trim is called on the value, so Nothing cannot be assigned.
    ''' </summary>
    Public Property SQLSelect As String
        Get
            Return _SQLSelect
        End Get
        Set(value As String)
            ' Trim
            value = value.Trim(New Char() {" "c, ControlChars.Cr, ControlChars.Lf, ControlChars.Tab})
            ' SELECT
            If value.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then value = "SELECT" & value.Substring(6)
            Me._SQLSelect = value
        End Set
    End Property
    
    Public ReadOnly Property WindowHandle As Integer
        Get
            ' Reading Handle creates the window handle if the form has not been shown yet.
            Return Me.Handle
        End Get
    End Property
    
    Public ReadOnly Property DataGridViewControl As DataGridView
        Get
            Return Me.dgv1
        End Get
    End Property
     
    <ComVisible(True)>
    Public Sub SetDataGridDataSource(objDataSource As Object, Optional intShowForm As ShowFormMode = ShowFormMode.dontShow)
        Try
            ' Every call refills _dt from the new source, so GetDataGridDataTable and the exports
            ' use the table the grid shows. A source that is neither a DataTable, a DataView nor a
            ' BindingSource over a DataView, and a Nothing source, leave _dt as a new empty table.
            Me._dt = New DataTable
            ' TypeOf Is also accepts classes derived from DataTable or DataView.
            If TypeOf objDataSource Is DataTable Then
                Me._dt = CType(objDataSource, DataTable)
            ElseIf TypeOf objDataSource Is DataView Then
                Dim dv = CType(objDataSource, DataView)
                Me._dt = dv.Table
            ElseIf TypeOf objDataSource Is BindingSource AndAlso TypeOf CType(objDataSource, BindingSource).List Is DataView Then
                Me._dt = CType(CType(objDataSource, BindingSource).List, DataView).Table
            End If
            ' The grid binds to the original object rather than to _dt, so a view's sort and
            ' filter apply only on screen.
            Me.dgv1.DataSource = objDataSource
            clsToolsDiv.ShowForm(Me, intShowForm)
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, "")
        End Try
    End Sub
    
    <ComVisible(True)>
    Public Function GetDataGridDataTable() As DataTable
        ' Returns the same instance the window holds, not a copy, and returns Nothing before any
        ' source has been set.
        Return Me._dt
    End Function
    
    Public Sub SetInvisibleColumns(strColNameOrIdxList As String)
        clsDataGrid.SetColumnsInvisible(Me.dgv1, strColNameOrIdxList)
    End Sub
    
    Public Sub SetColumnsFormat(strColNameOrIdxList As String, strFormat As String)
        clsDataGrid.SetColumnsFormat(Me.dgv1, strColNameOrIdxList, strFormat)
    End Sub
    
    Public Sub ShowDataGrid(Optional intShowForm As ShowFormMode = ShowFormMode.show)
        Try
            Me._cmd = Me._Cnn.CreateCommand
            Me._cmd.CommandText = Me._SQLSelect
            
            ' The table is read from Cnn with the SQL text; SetDataGridDataSource then takes _dt
            ' from this same table again and shows the form in the given mode.
            Me._dt = clsDataSQLTools.GetDataTableByReader(Me.Cnn, Me._SQLSelect)
            Me.SetDataGridDataSource(Me._dt, intShowForm)
            ' Columns are auto-sized only up to 1000 rows (1000 is resized, 1001 keeps its
            ' widths), so large results are not measured cell by cell.
            If Me._dt.Rows.Count <= 1000 Then clsDataGrid.AutoResizeColumsOnMinMaxWidth(Me.dgv1, DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader)     ' DisplayedCellsExceptHeader AllCells
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Show, ShowDialog and Close are declared again with Shadows so they are members of this class
    ''' itself; each one only forwards to Form. ShowDialog returns the base result as
    ''' DialogResultEnum.
    ''' </summary>
    Public Shadows Sub Show()
        MyBase.Show()
    End Sub

    Public Shadows Function ShowDialog() As DialogResultEnum
        Return MyBase.ShowDialog()
    End Function

    Public Shadows Sub Close()
        MyBase.Close()
    End Sub
    
    <ComVisible(True)>
    Public Sub AutoSizeDataGridColums(Optional intSizeMode As AutoSizeDataGridColumsEnum = AutoSizeDataGridColumsEnum.AllCells)
        ' The enum value is assigned as it is, so its numbers have to match
        ' DataGridViewAutoSizeColumnsMode. AutoSize also lets the grid control itself grow to fit
        ' its content.
        Me.dgv1.AutoSizeColumnsMode = intSizeMode
        Me.dgv1.AutoSize = True
        Me.dgv1.AllowUserToResizeColumns = True
    End Sub

    <ComVisible(True)>
    Public Sub ExportDataAsXML()
        Dim strFilePath As String = ""
        Try
            Dim FileDlgs = New clsFileDialogs
            strFilePath = FileDlgs.SaveFileFromDialog("", "XML-Datei speichern unter....", "Export-" & clsDateTime.FormatDateTimeIXLARO(Now(), "yyyyMMdd-HHmmss", ""), "*.xml-Datei|*.xml", "xml", True)
            
            If strFilePath <> "" Then
                
                Dim dtGlobCultureInfo = clsGlobalization.GetCultureInfoFromDlg(CultureInfo.InvariantCulture)
                ' wenn aktuelles Globalization übereinstimmt
                ' dann direkter export, sonst Copy
                Dim dtSave As DataTable
                ' When the table's Locale already matches the chosen culture, the table is written
                ' directly. Otherwise a copy gets the new Locale, so the shown table keeps its
                ' own.
                If Me._dt.Locale.Equals(dtGlobCultureInfo) Then
                    dtSave = Me._dt
                Else
                    dtSave = Me._dt.Copy
                    dtSave.Locale = dtGlobCultureInfo
                End If

                ' Tabellennamen befüllen, der die XML-TAGs der Datensätze bestimmt; falls leer, fragt er nach dem Namen.
                Dim strTableName As String
                ' dtSave can be _dt itself, so a name entered here stays on the shown table.
                ' Example: the input " my table " becomes "my_table", and a cancelled InputBox
                ' returns an empty string, which falls back to "Rec".
                If String.IsNullOrEmpty(dtSave.TableName) Then
                    strTableName = InputBox("Möchten Sie der exportierten Tabelle einen bestimmten Tabellennamen geben?" & vbNewLine &
                                      "Dieser bildet den XML-TAG-Name für die Datensätze." & ControlChars.CrLf &
                                      "(Standard ist 'Rec')", "Optional Tabellennamen festlegen", "Rec")
                    If String.IsNullOrEmpty(strTableName) Then
                        strTableName = "Rec"
                    Else
                        strTableName = strTableName.Trim
                        strTableName = strTableName.Replace(" ", "_")
                    End If
                    
                    dtSave.TableName = strTableName
                End If

                ' The schema is written only when the checkbox is ticked.
                dtSave.WriteXml(strFilePath, IIf(Me.cbxExportXMLWithShema.Checked, XmlWriteMode.WriteSchema, XmlWriteMode.IgnoreSchema))
            Else
                MsgBox("Abbruch oder Error")
            End If
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub

    <ComVisible(True)>
    Public Sub ExportDataAsCSV()
        Dim strFilePath As String = ""
        Try
            Dim FileDlgs = New clsFileDialogs
            strFilePath = FileDlgs.SaveFileFromDialog("", "CSV-Datei speichern unter....", "Export-" & clsDateTime.FormatDateTimeIXLARO(Now(), "yyyyMMdd-HHmmss", ""), "*.csv-Datei|*.csv", "csv", True)
            If strFilePath <> "" Then
                Dim dtGlobCultureInfo = clsGlobalization.GetCultureInfoFromDlg(CultureInfo.InvariantCulture)
                ' Writes _dt directly with ";" as separator, "." as decimal point and ISO-style
                ' timestamps; the chosen culture is passed by its name.
                clsCSV.DataTableToCSVFile(Me._dt, strFilePath, ";", ".", "", "yyyy-MM-dd HH:mm:ss", , , , , dtGlobCultureInfo.Name)
            Else
                MsgBox("Abbruch oder Error")
            End If
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub
    
    <ComVisible(True)>
    Public Sub ExportDataAsExcel()
        Dim strFilePath As String = ""
        Try
            Dim FileDlgs = New clsFileDialogs
            strFilePath = FileDlgs.SaveFileFromDialog("", "EXCEL-Datei speichern unter....", "Export-" & clsDateTime.FormatDateTimeIXLARO(Now(), "yyyyMMdd-HHmmss", ""), "*.xlsx-Datei|*.xlsx", "xlsx", True)
            If strFilePath <> "" Then
                ' The wait cursor is reset on every exit path: when Excel is missing, after
                ' success, and in the Catch block.
                Me.UseWaitCursor = True
                Dim dtExcel = New clsExcel
                Dim xlsx As Object = dtExcel.GetExcelAppl
                ' When no Excel application object can be obtained, the user gets a message and
                ' the export stops without writing a file.
                If xlsx Is Nothing Then
                    Me.UseWaitCursor = False
                    MsgBox("Excel scheint auf diesem Computer nicht installiert zu sein." & vbNewLine &
                           "Bitte verwenden Sie für diese Funktion einen Computer, auf sich eine Excel-Installation befindet." & vbNewLine & vbNewLine &
                           "Alternativ erstellen Sie zunächst einen CSV- oder XML-Export, den Sie dann auf einem anderen Computer mit Excel öffnen.")
                    Exit Sub
                End If
                dtExcel.ExportDataTable2Excel(Me._dt, strFilePath, True, xlsx)
                Me.UseWaitCursor = False
            Else
                MsgBox("Abbruch oder Error")
            End If
        Catch ex As Exception
            Me.UseWaitCursor = False
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub

    Private Sub btnExportAsXML_Click(sender As Object, e As EventArgs) Handles btnExportAsXML.Click
        ExportDataAsXML()
    End Sub
    
    Private Sub btnExportAsCSV_Click(sender As Object, e As EventArgs) Handles btnExportAsCSV.Click
        ExportDataAsCSV()
    End Sub
    
    Private Sub btnExportAsExcel_Click(sender As Object, e As EventArgs) Handles btnExportAsExcel.Click
        ExportDataAsExcel()
    End Sub

    ''' <summary>
    ''' The record-count label is bound to the grid's RowCount. Because AllowUserToAddRows is
    ''' switched off below, the count has no extra new-row line.
    ''' </summary>
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.lblRecCountShow.DataBindings.Add("Text", Me.dgv1, "RowCount")
        clsDataGrid.ApplyDefaultCellStyle(Me.dgv1, clsDataGrid.DataGridViewCellStyleEnum.Standard)
        Me.dgv1.ReadOnly = True
        Me.dgv1.AllowUserToAddRows = False
        Me.dgv1.AllowUserToDeleteRows = False
    End Sub

 
    Private Sub Copy_Click(sender As Object, e As EventArgs) Handles Copy.Click
        ' Copies the current selection, always with column headers.
        Me.dgv1.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        System.Windows.Forms.Clipboard.SetDataObject(Me.dgv1.GetClipboardContent())
    End Sub

    Private Sub dgv1_KeyUp(sender As Object, e As KeyEventArgs) Handles dgv1.KeyUp
        Select Case e.KeyCode
            Case Keys.Escape
                ' Escape clears the selection, so the next Copy has nothing selected.
                Me.dgv1.ClearSelection()
        End Select
    End Sub

    Private Sub dgv1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgv1.DataError
        ' Byte-array columns cannot be drawn as cells, so such a column is hidden and the error is
        ' cancelled. Errors in any other column type go on to the grid's default handling.
        Dim dataGridViewColumn As DataGridViewColumn = DirectCast(sender, DataGridView).Columns(e.ColumnIndex)

        If dataGridViewColumn.ValueType Is Type.[GetType]("System.Byte[]") Then
            dataGridViewColumn.Visible = False
            ' to avoid showing an exception-dialog.
            e.Cancel = True
        End If

    End Sub

    Private Sub btnAutoSizeDataGridColums_Click(sender As Object, e As EventArgs) Handles btnAutoSizeDataGridColums.Click
        ' The button sizes by visible cells only, unlike the AllCells default of
        ' AutoSizeDataGridColums.
        Me.AutoSizeDataGridColums(AutoSizeDataGridColumsEnum.DisplayedCells)
    End Sub

End Class
