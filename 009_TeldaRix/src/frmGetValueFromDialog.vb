' Shows a grid of candidate values in a dialog and returns the value of one column from the row
' the user picks, or a list of such values when multi-select is on. The rows come either from a
' DataTable passed to SetDataByDataTable or from the SQLSelect query run over cnn.
' CreateValueListDataSource binds them to the grid through the shared DataView and BindingSource,
' then hides columns, fits widths and preselects DftVal. Callers set the properties (MultiSelect
' before any data is supplied), call ShowForm and read RetVal, which holds RetValOnCancel until
' OK, Enter or a double-click runs SetRetVal. Leaving the search box builds a condition in
' CreateFilterCrit, which FilterValueList applies in memory or by re-querying, depending on
' CreateValueListMode.
Imports System.Data.OleDb
Imports System.Windows.Forms.DataGridView
Imports System.ComponentModel

Partial Public Class frmGetValueFromDialog

    ''' <summary>
    ''' The table behind the grid: the caller's table, its copy with the flag column, or the latest
    ''' query result. Multi-select flags and returned multi-select values are read from it.
    ''' </summary>
    Private _dt As DataTable = Nothing
    ''' <summary>
    ''' Created once and then repointed at each new _dt, so the BindingSource keeps the same
    ''' DataView object across re-queries.
    ''' </summary>
    Private _dv As DataView = Nothing
    ''' <summary>
    ''' Sits between the DataView and the grid; its Filter, Sort, Find and Position drive in-memory
    ''' filtering, ordering and default-row selection.
    ''' </summary>
    Private _bs As New BindingSource
    ''' <summary>
    ''' Name of the Boolean column added in multi-select mode; a row counts as chosen when this
    ''' column is True in _dt.
    ''' </summary>
    Private Const conMultiSelectColName As String = "DLG_MULTISELECT_FLAG"

    ''' <summary>
    ''' The values are distinct bits, but ShowForm and FilterValueList compare them with Select
    ''' Case, so only a single member matches a branch.
    ''' </summary>
    Public Enum GetValueFromDialogCreateValueListModeEnum
        FromSqlOnFormLoad = &H1
        FromSqlOnSearchInput = &H2
        DataTableGiven = &H4
    End Enum

    ''' <summary>
    ''' SetDataByDataTable sets this to DataTableGiven itself; the two SQL modes have to be set by
    ''' the caller through CreateValueListMode.
    ''' </summary>
    Private _CreateValueListMode As GetValueFromDialogCreateValueListModeEnum

    ''' <summary>
    ''' After OK holds the cell value in single-select mode, or a List(Of Object) of values in
    ''' multi-select mode.
    ''' </summary>
    Private _RetValue As Object

    ''' <summary>
    ''' Copied into RetVal when the list is built, on Cancel or Escape, and when OK finds the grid
    ''' empty.
    ''' </summary>
    Private _RetValOnCancel As Object

    Private _RetDataGridViewRow As DataGridViewRow

    Private _RetDataGridViewRowList As New List(Of DataGridViewRow)

    ''' <summary>
    ''' In single-select mode a scalar searched in the return column; in multi-select mode a List(Of
    ''' Object) or an array whose entries get flagged.
    ''' </summary>
    Private _DftVal As Object

    ''' <summary>
    ''' A numeric string such as "2" is treated as a column index, anything else as a column name.
    ''' The same column is used to return the value and to locate DftVal.
    ''' </summary>
    Private _RetValColIdxOrName As String

    Private _DialogInfoText As String

    Private _WindowTitle As String = ""

    ''' <summary>
    ''' Comma- or semicolon-separated names or indexes; for example "ID; 3,Code" hides the column
    ''' named ID, the column at index 3 and the column named Code.
    ''' </summary>
    Private _InvisibleColList As String

    Private _cnnStr As String

    ''' <summary>
    ''' Runs the query in the SQL modes and, in CreateFilterCrit, decides the date literal format
    ''' through the database system derived from it.
    ''' </summary>
    Private _cnn As Data.Common.DbConnection

    Private _SQLSelect As String

    Private _ShowFormMode As clsEnums.ShowFormMode

    Private _DftSort As String = ""

    ''' <summary>
    ''' Keeps GotoRowThatStartWithChar from starting again while a search is still running.
    ''' </summary>
    Private _IsSearchingRow As Boolean = False


    Public Property CreateValueListMode() As GetValueFromDialogCreateValueListModeEnum
        Get
            Return _CreateValueListMode
        End Get
        Set(ByVal value As GetValueFromDialogCreateValueListModeEnum)
            _CreateValueListMode = value
        End Set
    End Property

    Public Property RetVal() As Object
        Get
            Return _RetValue
        End Get
        Set(ByVal value As Object)
            _RetValue = value
        End Set
    End Property

    Public Property RetValOnCancel() As Object
        Get
            Return _RetValOnCancel
        End Get
        Set(ByVal value As Object)
            _RetValOnCancel = value
        End Set
    End Property

    Public ReadOnly Property RetDataGridViewRow() As DataGridViewRow
        Get
            Return _RetDataGridViewRow
        End Get
    End Property

    Public ReadOnly Property RetDataGridViewRowList() As List(Of DataGridViewRow)
        Get
            Return _RetDataGridViewRowList
        End Get
    End Property

    Public Property DftVal() As Object
        Get
            Return _DftVal
        End Get
        Set(ByVal value As Object)
            _DftVal = value
        End Set
    End Property

    Public Property RetValColIdxOrName() As String
        Get
            Return _RetValColIdxOrName
        End Get
        Set(ByVal value As String)
            _RetValColIdxOrName = value
        End Set
    End Property

    Public Property DialogInfoText() As String
        Get
            Return _DialogInfoText
        End Get
        Set(ByVal value As String)
            _DialogInfoText = value
            ' The label is updated at once; clicking it later opens the full text in a separate
            ' window.
            Me.lblDialogInfoText.Text = _DialogInfoText
        End Set
    End Property

    Public Property WindowTitle() As String
        Get
            Return _WindowTitle
        End Get
        Set(ByVal value As String)
            _WindowTitle = value
            Me.Text = _WindowTitle
        End Set
    End Property

    Public Property InvisibleColList As String
        Get
            Return _InvisibleColList
        End Get
        Set(ByVal value As String)
            _InvisibleColList = value
        End Set
    End Property


    Public Property MultiSelect As Boolean
        Get
            Return dgvValueList.MultiSelect
        End Get
        Set(ByVal value As Boolean)
            dgvValueList.MultiSelect = value
            ' The hint label is visible only while multi-select is on.
            lblMultiSelectInfo.Visible = value
        End Set
    End Property

    Public Property AutoSizeRowsMode As clsDataGrid.DataGridViewAutoSizeRowsModeEnum
        Get
            Return dgvValueList.AutoSizeRowsMode
        End Get
        Set(ByVal value As clsDataGrid.DataGridViewAutoSizeRowsModeEnum)
            dgvValueList.AutoSizeRowsMode = value
        End Set
    End Property


    Public Property cnnStr() As String
        Get
            Return _cnnStr
        End Get
        Set(ByVal value As String)
            _cnnStr = value
            ' Each assignment replaces any connection set through cnn with a new OleDbConnection,
            ' so whichever of cnnStr and cnn is set last is the one used.
            _cnn = New OleDbConnection
            _cnn.ConnectionString = _cnnStr
        End Set
    End Property

    Public Property cnn() As Data.Common.DbConnection
        Get
            Return _cnn
        End Get
        Set(ByVal value As Data.Common.DbConnection)
            _cnn = value
        End Set
    End Property

    Public Property SQLSelect() As String
        Get
            Return _SQLSelect
        End Get
        Set(ByVal value As String)
            ' Leading and trailing spaces, CR, LF and tabs are removed. The text is later embedded
            ' as a subquery in SELECT * FROM (...) AS A.
            _SQLSelect = value.Trim(" "c, ControlChars.Cr, ControlChars.Lf, ControlChars.Tab)
        End Set
    End Property

    Public Property ShowFormMode() As clsEnums.ShowFormMode
        Get
            Return _ShowFormMode
        End Get
        Set(ByVal value As clsEnums.ShowFormMode)
            _ShowFormMode = value
        End Set
    End Property


    Public Property DftSort() As String
        Get
            Return _DftSort
        End Get
        Set(ByVal value As String)
            ' Used as the BindingSource sort whenever CreateValueListDataSource gets no sort of
            ' its own, in DataView syntax such as "Name ASC".
            _DftSort = value
        End Set
    End Property


    Public ReadOnly Property WindowHandle As Integer
        Get
            ' Reading Handle creates the window if it does not exist yet.
            Return Me.Handle
        End Get
    End Property


    ''' <summary>
    ''' Exposed to COM together with ShowForm. MultiSelect is read at call time. When it is true,
    ''' the caller's table is copied and only the copy gets a non-null flag column defaulting to
    ''' False. Otherwise _dt refers to the caller's table itself.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(True)>
    Public Sub SetDataByDataTable(ByVal dt As DataTable)
        'Datenquelle für Value-Liste festlegen (DataTable wird übergeben)...

        If MultiSelect Then
            'Hier muss separat eine weitere DataTable angelegt werden,
            'da die übergebene DataTable nicht verändert werden darf:
            Dim dt1 As DataTable = dt.Copy
            'Flag-Spalte zur Kennzeichnung eines selektierten Datensatzes hinzufügen:
            Dim oDataCol As DataColumn = New DataColumn(conMultiSelectColName, GetType(Boolean))
            oDataCol.AllowDBNull = False
            oDataCol.DefaultValue = False
            dt1.Columns.Add(oDataCol)
            _dt = dt1
        Else
            _dt = dt
        End If

        ' Selecting this mode makes the next ShowForm bind this table instead of running
        ' SQLSelect.
        _CreateValueListMode = GetValueFromDialogCreateValueListModeEnum.DataTableGiven
    End Sub


    ''' <summary>
    ''' Builds the list for the current mode, then shows the form through clsToolsDiv.ShowForm in
    ''' the chosen ShowFormMode. It returns the window handle, or -1 after an error has been
    ''' displayed.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(True)>
    Public Function ShowForm() As Long
        Try
            Select Case _CreateValueListMode
                Case GetValueFromDialogCreateValueListModeEnum.DataTableGiven
                    CreateValueListDataSource()

                Case GetValueFromDialogCreateValueListModeEnum.FromSqlOnFormLoad
                    CreateValueListDataSource()

                Case GetValueFromDialogCreateValueListModeEnum.FromSqlOnSearchInput
                    ' The always-false condition runs the query without matching rows. The grid
                    ' gets its columns but stays empty until a search is entered.
                    CreateValueListDataSource("1=2")

            End Select

            ' A modal dialog gets no minimize or maximize buttons.
            If _ShowFormMode = clsEnums.ShowFormMode.showDialog Then
                Me.MinimizeBox = False
                Me.MaximizeBox = False
            End If

            clsToolsDiv.ShowForm(Me, ShowFormMode)

            Return Me.Handle
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' In the SQL modes strFilter becomes a WHERE on the wrapped query; in DataTableGiven mode it
    ''' becomes the BindingSource filter. An empty strSort falls back to DftSort. Errors are
    ''' displayed and not passed on, so ShowForm still shows the form.
    ''' </summary>
    Private Sub CreateValueListDataSource(Optional ByVal strFilter As String = "", Optional ByVal strSort As String = "")
        'Datenquelle für Value-Liste festlegen...
        Try
            If _CreateValueListMode <> GetValueFromDialogCreateValueListModeEnum.DataTableGiven Then
                Dim strSQLCreateValueList As String = ""

                'DataTable über SQLSelect erzeugen:
                strSQLCreateValueList = "SELECT * FROM (" & _SQLSelect & ") AS A"
                If Not String.IsNullOrEmpty(strFilter) Then
                    ' Every * in the condition is replaced, including one inside quoted search
                    ' text, because the database expects % as its LIKE wildcard.
                    strFilter = Replace(strFilter, "*", "%")
                    strSQLCreateValueList &= " WHERE " & strFilter
                End If
                ' Each call fetches a new table; the DataView below is repointed to it.
                _dt = clsDataSQLTools.GetDataTableByReader(cnn, strSQLCreateValueList)
                ' The query's table gets the flag column that SetDataByDataTable adds to a given one.
                If MultiSelect Then _dt.Columns.Add(New DataColumn(conMultiSelectColName, GetType(Boolean)) With {.AllowDBNull = False, .DefaultValue = False})
            Else
                If _dt Is Nothing OrElse _dt.Columns.Count = 0 Then
                    ' A missing table, or one with no columns, is reported by the Catch below, and
                    ' nothing is bound.
                    Throw New Exception("Es wurde noch keine Datentabelle übergeben bzw. die Tabelle hat keine Spalten!")
                End If

                _bs.Filter = strFilter
            End If

            If _dv Is Nothing Then
                _dv = New DataView(_dt)
            Else
                'DataView just gets the data from _dt which was set above:
                _dv.Table = _dt
            End If

            _bs.DataSource = _dv

            If String.IsNullOrEmpty(strSort) Then
                strSort = DftSort
            End If
            If Not String.IsNullOrEmpty(strSort) Then
                _bs.Sort = strSort
            End If

            ' The grid is bound after filter and sort are set. Hiding columns and selecting the
            ' default come next because both look up the grid's columns, which exist only once it
            ' is bound.
            dgvValueList.DataSource = _bs

            SetInvisibleColums()

            SetValueListDftVal()

            ' The flag column is added by SetDataByDataTable or by the query above, so MultiSelect
            ' must be set before either.
            If MultiSelect Then
                Dim dgvCol As DataGridViewColumn = dgvValueList.Columns(conMultiSelectColName)
                dgvCol.HeaderText = "Auswahl"
                ' The flag column moves to the first displayed position and gets a caption, while
                ' its index in Columns stays unchanged.
                dgvCol.DisplayIndex = 0
            End If

            ' RetVal is reset on every rebuild, so a dialog closed any way other than OK returns
            ' the cancel value.
            RetVal = RetValOnCancel

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Hides each listed column, then sizes the visible ones. One visible column fills the grid
    ''' width. With two, the columns are autosized and the second visible one is fitted to the
    ''' control width. With three or more, all are sized to content. For example, five columns with
    ''' InvisibleColList "0;2;3;4" leave one column across the full width.
    ''' </summary>
    Private Sub SetInvisibleColums()
        Dim cnt As Integer = 0
        If Not String.IsNullOrEmpty(_InvisibleColList) Then
            ' Commas become semicolons so both separators split. Any entry matching no column,
            ' such as an empty one after a trailing separator, raises an exception that the empty
            ' Catch swallows.
            For Each strInvColNameOrIdx As String In Split(_InvisibleColList.Replace(",", ";"), ";")
                strInvColNameOrIdx = strInvColNameOrIdx.Trim
                Try
                    If IsNumeric(strInvColNameOrIdx) Then
                        'Spec DGV-Column invisible setzen - Col mit Index strInvColNameOrIdx...
                        dgvValueList.Columns(Integer.Parse(strInvColNameOrIdx)).Visible = False
                    Else
                        'Spec DGV-Column invisible setzen - Col mit Name strInvColNameOrIdx...
                        dgvValueList.Columns(strInvColNameOrIdx).Visible = False
                    End If
                Catch ex As Exception
                    'Wenn in der Spalten-Collection eine vorhandene Col. mit Name oder Idx nicht gefunden wird
                    'wird vom DGV eine Exception ausgelöst (Problem tritt beim magStartApp auf, da die dortige
                    'Col-Namens-Liste im GetValueFrom..-Mode auch mehr Spalten enthält als der dgv selbst).
                    'Wir müssen die Exception also hier abfangen bzw. brauchen uns nicht weiter drum kümmern:
                End Try
            Next
        End If

        'Wenn nur 1 Spalte sichtbar ist diese auf die gesamte Breite des Controls setzen,
        'Wenn 2 Spalten sichtbar sind diese auf die gesamte Breite des Controls setzen,
        'Ansonsten die Spalten Breiten auf Content-Breite einstellen

        For Each dgvCol As DataGridViewColumn In dgvValueList.Columns
            If dgvCol.Visible Then cnt += 1
        Next
        If cnt = 1 Then
            Dim idx As Integer = clsDataGrid.GetFirstVisibleColumnIdx(dgvValueList)
            clsDataGrid.SetColumnWidthToDgvControlWidth(dgvValueList, idx)

        ElseIf cnt = 2 Then
            dgvValueList.AutoResizeColumns()

            Dim idx As Integer = clsDataGrid.GetVisibleColumnIdx(dgvValueList, 2)
            clsDataGrid.SetColumnWidthToFitDgvControlWidth(dgvValueList, idx)

        Else
            'Spaltenbreiten auf Content einstellen:
            dgvValueList.AutoResizeColumns()

        End If
    End Sub


    ''' <summary>
    ''' Preselects DftVal after binding. The lookup column comes from RetValColIdxOrName, so the
    ''' default is matched against the same column SetRetVal returns.
    ''' </summary>
    Private Sub SetValueListDftVal()
        'Wird aufgerufen, wenn ein Wert in der ValueList der Default-Value ist.
        'Der Fokus bleibt dann in der ValueList erhalten, und der Default-Value ist selektiert:

        'Die Id des Wertes in der 1. Spalte der ValueList muss mit clsDialog.ValueListDefaultVal 
        'übereinstimmen - in der Collection ValueListSettings -> entsprechenden Eintrag suchen
        'und den Wert in der Valuelist ggf. selektieren...

        Dim dgvValueListCol As DataGridViewColumn
        Dim intDftValColIdx As Integer = -1
        Dim strDftValColName As String = ""
        Dim intFndPos As Integer
        Try
            ' Nothing and an empty string both mean no default. AndAlso binds tighter than OrElse,
            ' so the String type test guards only the empty-string check.
            If _DftVal Is Nothing OrElse _
                        _DftVal.GetType Is GetType(String) AndAlso _DftVal.ToString = "" Then
                Exit Sub
            End If
            If IsNumeric(_RetValColIdxOrName) Then
                intDftValColIdx = Integer.Parse(_RetValColIdxOrName)
            Else
                intDftValColIdx = dgvValueList.Columns(_RetValColIdxOrName).Index
            End If
            If intDftValColIdx < 0 Then Exit Sub
            dgvValueListCol = dgvValueList.Columns(intDftValColIdx)
            strDftValColName = dgvValueListCol.Name

            Try
                If Not MultiSelect Then
                    'Zeile für Default-Value selektieren:
                    'Suchen in der Spalte mit Label

                    intFndPos = _bs.Find(strDftValColName, _DftVal)
                    ' Find returns -1 when no row of the bound view holds DftVal in that column;
                    ' the position then stays where binding left it.
                    If intFndPos >= 0 Then 'Col.-Value in ValueList gefunden?
                        _bs.Position = intFndPos
                    End If
                Else
                    'Hier mehrere Start-Werte selektieren:
                    If _DftVal.GetType Is GetType(List(Of Object)) OrElse _
                            _DftVal.GetType.IsArray Then
                        ' Reached only for a List(Of Object) or an array; any other DftVal type
                        ' leaves every flag False.
                        Dim oDataColType As Type = _dt.Columns(strDftValColName).DataType
                        For Each vDftVal As Object In _DftVal
                            Dim strSQLWhere As String
                            ' Each entry is converted to the column's data type before
                            ' CreateSQLWhereForm formats it for DataTable.Select; for example, the
                            ' string "7" becomes the Int32 7 for an Int32 column.
                            Dim vVal As Object = Convert.ChangeType(vDftVal, oDataColType)
                            strSQLWhere = clsDataSQLTools.CreateSQLWhereForm(vVal, clsDataSQLTools.DBSysEnum.MSSQLServer, Type.GetTypeCode(oDataColType))
                            Dim dataRow() As DataRow = _dt.Select(strDftValColName & "=" & strSQLWhere)
                            ' Only the first matching row is flagged; entries without a match are
                            ' skipped.
                            If dataRow IsNot Nothing AndAlso dataRow.Length > 0 Then dataRow(0).Item(conMultiSelectColName) = True

                        Next
                    End If

                End If

            Catch ex As Exception
                clsErrHandler.DisplayError(ex, "Suche nach dem übergebenen Default-Value fehlgeschlagen!")
            End Try

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        SetRetVal()
    End Sub

    ''' <summary>
    ''' A double-click on a data cell confirms the choice through the same path as OK.
    ''' </summary>
    Private Sub dgvValueList_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvValueList.CellDoubleClick
        If e.RowIndex < 0 Then Exit Sub 'ColumnHeader wurde dblClicked

        SetRetVal()
    End Sub

    ''' <summary>
    ''' Cancel always hands back RetValOnCancel, whatever was chosen before.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        RetVal = RetValOnCancel
        Me.DialogResult = DialogResult.Cancel
    End Sub


    ''' <summary>
    ''' Enter and Escape are consumed so the grid does not act on them itself. Letters jump to the
    ''' next row whose first visible cell starts with that letter.
    ''' </summary>
    Private Sub dgvValueList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvValueList.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter, Keys.Return
                e.SuppressKeyPress = True
                e.Handled = True
                btnOK_Click(Nothing, Nothing)

            Case Keys.Escape
                e.SuppressKeyPress = True
                e.Handled = True
                btnCancel_Click(Nothing, Nothing)

            Case Keys.A To Keys.Z
                ' Keys.A to Keys.Z share their codes with the upper-case letters, so Chr yields
                ' the letter. The comparison in the search ignores case.
                If Not _IsSearchingRow Then GotoRowThatStartWithChar(Chr(e.KeyCode))
        End Select
    End Sub

    ''' <summary>
    ''' Searches down from the row after the current one, then wraps to the top once. With ten rows,
    ''' the current row at index 4 and key M, rows 5 to 9 are checked first; if none matches, rows 0
    ''' to 9 are checked. Pressing M again continues after the row found.
    ''' </summary>
    Private Sub GotoRowThatStartWithChar(ByVal strStartChr As String)
        Try
            _IsSearchingRow = True

            'Die 1. sichtbare Spalte ermitteln:
            Dim intColIdx As Integer = clsDataGrid.GetFirstVisibleColumnIdx(dgvValueList)

            'nächste Zeile wg. mehrfacher Tastendrücke suchen:
            Dim intRowIdx As Integer = If(dgvValueList.CurrentRow Is Nothing, 0, dgvValueList.CurrentRow.Index + 1)
            Dim dgvr As DataGridViewRow = Nothing
            Dim blnFnd As Boolean = False 'Eintrag gefunden?
            For n As Integer = 1 To 2
                For i As Integer = intRowIdx To dgvValueList.Rows.Count - 1
                    If dgvValueList.Rows(i).Cells(intColIdx).Value.ToString.StartsWith(strStartChr, StringComparison.OrdinalIgnoreCase) Then
                        blnFnd = True
                        clsDataGrid.SelectSpecificRow(dgvValueList, i, dgvr)
                        Exit For
                    End If
                Next
                ' A first pass that already started at row 0 has covered every row, so no second
                ' pass is run.
                If blnFnd OrElse intRowIdx = 0 Then Exit For
                If n = 2 Then Exit For
                intRowIdx = 0
            Next

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)

        Finally
            _IsSearchingRow = False

        End Try
    End Sub

    ''' <summary>
    ''' Validates the selection and stores the result. Setting DialogResult to None after a warning
    ''' keeps a modal dialog open so the user can correct the choice.
    ''' </summary>
    Private Sub SetRetVal()
        Try
            If MultiSelect Then
                ' Flags are counted across all of _dt, so checked rows hidden by the current
                ' filter also count.
                If _dt.Select(conMultiSelectColName & "=TRUE").Length = 0 Then
                    MsgBox("Im Wählen Sie im Mehrfachauswahl-Modus mindestens einen Eintrag aus," & ControlChars.NewLine & _
                           "wenn Sie mit OK abschließen - oder wählen Sie ggf. Abbrechen.")
                    Me.DialogResult = DialogResult.None
                    Exit Sub
                End If
            Else
                If dgvValueList.SelectedRows.Count <= 0 Then
                    MsgBox("Bitte markieren Sie zunächst eine Datenzeile für Ihre Auswahl!")
                    Me.DialogResult = DialogResult.None
                    Exit Sub
                End If
            End If

            'Der Return-Val wird in der Col festgelegt, der der Value von "Sender" entstammt...
            Dim intRetColIdx As Integer
            If IsNumeric(_RetValColIdxOrName) Then
                intRetColIdx = Integer.Parse(_RetValColIdxOrName)
            Else
                intRetColIdx = dgvValueList.Columns(_RetValColIdxOrName).Index
            End If

            'DataTable mit ausgewählten Werten abrufen:
            If dgvValueList.Rows.Count > 0 Then
                If Not MultiSelect Then
                    'SingleSelect
                    RetVal = dgvValueList.SelectedRows(0).Cells(intRetColIdx).Value
                    ' RetDataGridViewRow comes from the current row, while RetVal was read from
                    ' the first selected row.
                    _RetDataGridViewRow = dgvValueList.CurrentRow
                Else
                    'MultiSelect
                    Dim LstVals As New List(Of Object)
                    Dim strFld As String = dgvValueList.Columns(intRetColIdx).Name
                    ' Values are gathered in the order DataTable.Select returns them, independent
                    ' of the grid's sorting, and include flagged rows outside the current filter.
                    For Each dataRow As DataRow In _dt.Select(conMultiSelectColName & "=TRUE")
                        LstVals.Add(dataRow(strFld))
                    Next
                    RetVal = LstVals
                End If

                Me.DialogResult = DialogResult.OK
            Else
                ' An empty grid is treated as a cancel even though OK was pressed.
                RetVal = RetValOnCancel
                _RetDataGridViewRow = Nothing
                Me.DialogResult = DialogResult.Cancel
            End If

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' DataTableGiven and FromSqlOnFormLoad filter the loaded rows in memory. FromSqlOnSearchInput
    ''' rebuilds the list with the condition as the query's WHERE. $RESET$ in any case clears the
    ''' filter. In search-input mode, $RESET$, an empty string, * or % all become 1=2, so the list
    ''' is empty again.
    ''' </summary>
    Public Sub FilterValueList(ByVal strSQLWhere As String)
        'Die ValueList wird nach bestimmten Kriterien (Filter) gefiltert angezeigt
        Try
            Select Case _CreateValueListMode
                Case GetValueFromDialogCreateValueListModeEnum.DataTableGiven
                    If String.IsNullOrEmpty(strSQLWhere) OrElse strSQLWhere = "*" OrElse strSQLWhere = "%" OrElse _
                            strSQLWhere.ToUpper = "$RESET$" Then
                        strSQLWhere = ""
                    End If
                    _bs.Filter = strSQLWhere

                Case GetValueFromDialogCreateValueListModeEnum.FromSqlOnFormLoad
                    ' In this mode only $RESET$ is translated; * and % reach the BindingSource
                    ' unchanged.
                    If strSQLWhere.ToUpper = "$RESET$" Then strSQLWhere = ""
                    _bs.Filter = strSQLWhere

                Case GetValueFromDialogCreateValueListModeEnum.FromSqlOnSearchInput
                    If String.IsNullOrEmpty(strSQLWhere) OrElse strSQLWhere = "*" OrElse strSQLWhere = "%" OrElse _
                            strSQLWhere.ToUpper = "$RESET$" Then
                        strSQLWhere = "1=2"
                    End If
                    CreateValueListDataSource(strSQLWhere)

            End Select

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a condition over every visible column whose value type equals that of the first
    ''' visible column: strings get a LIKE, numbers and dates an equality. For input Ab with visible
    ''' string columns Name and City, the parts are " OR Name LIKE ..." and " OR City LIKE ...", and
    ''' the leading " OR " is handed to CutString. Empty input, *, $RESET$, an unsupported type or
    ''' an error all yield $RESET$.
    ''' </summary>
    Private Function CreateFilterCrit(ByVal strSearchValInput As String) As String
        Dim strFilterCrit As String = ""
        Dim strSQLWhere As String = ""
        Dim strWhere As String = ""
        Dim typCol As Type = Nothing

        Try
            If strSearchValInput.Length = 0 OrElse strSearchValInput = "*" OrElse strSearchValInput.ToUpper = "$RESET$" Then
                strSQLWhere = "$RESET$"
            Else
                '...und die entsprechende Filter-Condition zwischenspeichern
                Dim dgvCol As DataGridViewColumn = dgvValueList.Columns(clsDataGrid.GetFirstVisibleColumnIdx(dgvValueList))
                typCol = dgvCol.ValueType
                Select Case typCol
                    Case GetType(String)
                        ' The trailing * turns the input into a prefix search.
                        strSQLWhere = " LIKE " & clsDataSQLTools.CreateSQLText(strSearchValInput & "*")

                    Case GetType(Int32), GetType(Int16), GetType(Int64)
                        strSQLWhere = " = " & clsDataSQLTools.CreateSQLNo(strSearchValInput)

                    Case GetType(UInt32), GetType(UInt16), GetType(UInt64)
                        strSQLWhere = " = " & clsDataSQLTools.CreateSQLNo(strSearchValInput)

                    Case GetType(Double), GetType(Single), GetType(Decimal)
                        strSQLWhere = " = " & clsDataSQLTools.CreateSQLNo(strSearchValInput)

                    Case GetType(Date)
                        ' The date literal format depends on the database system derived from
                        ' _cnn.
                        strSQLWhere = " = " & clsDataSQLTools.CreateSQLDate(strSearchValInput, clsDataSQLTools.GetDBSystemIDFromConnectionType(_cnn))

                    Case Else
                        MsgBox("Datentyp der Spalte " & dgvCol.Name & " kann nicht gesucht werden.")
                        strSQLWhere = "$RESET$"

                End Select
            End If
            If strSQLWhere = "$RESET$" Then Return "$RESET$"

            For Each col As DataGridViewColumn In dgvValueList.Columns
                ' Columns of other types are skipped because the operator and literal built above
                ' fit only this type.
                If Not col.Visible OrElse col.ValueType IsNot typCol Then Continue For
                strFilterCrit &= " OR " & col.Name & strSQLWhere
            Next
            strFilterCrit = clsString.CutString(strFilterCrit, " OR ", clsEnums.CutStringLeftRightEnum.CutStringLeft, True)

            Return strFilterCrit

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return "$RESET$"

        End Try
    End Function


    ''' <summary>
    ''' Runs when focus leaves the search box after validation, so Tab, a click elsewhere or Enter
    ''' all apply the filter.
    ''' </summary>
    Private Sub txtSearchEntry_1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearchEntry_1.Validated
        Dim strSearchValInput As String = ""
        Dim strFilterCrit As String = ""

        Try
            strSearchValInput = txtSearchEntry_1.Text
            strFilterCrit = CreateFilterCrit(strSearchValInput)
            FilterValueList(strFilterCrit)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub


    Private Sub txtSearchEntry_1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSearchEntry_1.KeyDown
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Return Then
            e.SuppressKeyPress = True
            e.Handled = True
            ' Moving focus on Enter raises Validated, which performs the search.
            Me.SelectNextControl(Me.ActiveControl, True, True, False, True)
        End If
    End Sub

    ''' <summary>
    ''' Applies the shared cell style, then enlarges the row template. The Integer height is
    ''' multiplied by 1.3 and rounded back; for example, 22 becomes 29. With wrapping on, cell text
    ''' can span several lines.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        'DGV-Default-Format...
        clsDataGrid.ApplyDefaultCellStyle(dgvValueList)

        'Dafür, dass DGV-AutoSize-Rows funktioniert:
        dgvValueList.RowTemplate.Height *= 1.3
        dgvValueList.DefaultCellStyle.WrapMode = DataGridViewTriState.True
    End Sub

    ''' <summary>
    ''' Repeats hiding and width fitting once the form is on screen, using the grid's displayed
    ''' width for the width calculations.
    ''' </summary>
    Private Sub frmGetValueFromDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        SetInvisibleColums()
    End Sub

    ''' <summary>
    ''' In multi-select mode, a click on the flag cell toggles the flag in the DataRow behind the
    ''' grid row. It colors that cell orange when set and light grey when cleared. SetRetVal later
    ''' reads these flags from _dt.
    ''' </summary>
    Private Sub dgvValueList_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvValueList.CellContentClick
        Dim colorChecked As Color = Color.Orange
        Dim colorNotChecked As Color = Color.WhiteSmoke
        Try
            If MultiSelect Then
                If e.RowIndex >= 0 AndAlso e.ColumnIndex = dgvValueList.Columns(conMultiSelectColName).Index Then
                    Dim bln As Boolean
                    Dim row As DataGridViewRow = dgvValueList.Rows(e.RowIndex)
                    Dim cell As DataGridViewCell = row.Cells(e.ColumnIndex)
                    Dim colorCurrent As Color = cell.Style.BackColor

                    Dim dataRow As DataRow = clsDataGrid.GetDataGridViewRowAsDataTableDataRow(row)
                    bln = Not dataRow(conMultiSelectColName)
                    dataRow(conMultiSelectColName) = bln

                    cell.Style.BackColor = IIf(bln, colorChecked, colorNotChecked)

                End If
            End If

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Opens the complete info text in its own modal window and disposes that window after it
    ''' closes.
    ''' </summary>
    Private Sub lblDialogInfoText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDialogInfoText.Click
        Dim dlgInfoText As New frmDisplayText
        dlgInfoText.SetDisplayText(lblDialogInfoText.Text)
        dlgInfoText.ShowDialog()
        dlgInfoText.Dispose()
    End Sub
End Class
