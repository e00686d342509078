' Shared helper routines for a Windows Forms DataGridView: they configure columns, pick and move
' through row selections, hide rows, and apply a fixed visual style. AddComboBoxColumn and
' AddCheckBoxColumn can replace an existing column with a new typed column, taking over its
' position, display position, read-only flag and name. AddButtonColumn and both replacement
' methods fall back to CreateDataGridViewColumnControlAutoName when no name is given, so each new
' column gets a name that is unique in the grid. The class is COM-visible, and a few instance
' methods with a COM suffix forward to the shared methods, because COM clients reach only instance
' members. Errors are not rethrown: they are shown in a message box or through
' clsErrHandler.DisplayError, and the method returns Nothing, -1 or False.
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices

<ComClass()>
<ComVisible(True)>
Public Class clsDataGrid

#Region "Class-Enum-Definition"
	''' <summary>
	''' Each member takes the value of the matching WinForms enum member, so a value can be cast
	''' directly to DataGridViewAutoSizeColumnMode and back.
	''' </summary>
	Public Enum DataGridViewAutoSizeColumsModeEnum
		None = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		AllCells = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
		AllCellsExceptHeader = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
		ColumnHeader = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
		DisplayedCells = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
		DisplayedCellsExceptHeader = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader
		Fill = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
	End Enum

	''' <summary>
	''' Each member mirrors DataGridViewAutoSizeRowsMode by value, so casting between the two enums
	''' keeps its meaning.
	''' </summary>
	Public Enum DataGridViewAutoSizeRowsModeEnum
		None = System.Windows.Forms.DataGridViewAutoSizeRowsMode.None
		AllCells = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
		AllCellsExceptHeadres = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
		AllHeaders = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllHeaders
		DisplayedCells = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
		DisplayedCellsExceptHeaders = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
		DisplayedHeaders = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedHeaders
	End Enum

	''' <summary>
	''' Selects the style branch in ApplyDefaultCellStyle; any other value reaches that method's
	''' Case Else message.
	''' </summary>
	Public Enum DataGridViewCellStyleEnum
		Standard = 1
	End Enum

#End Region

#Region "Properties-Definitions"

#Region "Columns"

	''' <summary>
	''' Visible is always assigned. Every other property changes only when its argument differs from
	''' its sentinel default (an empty string or -1), so a call with only col and blnVisible does
	''' nothing else. Returns False after showing the exception in a message box.
	''' </summary>
	Public Shared Function SetColumnPrp(ByVal col As DataGridViewColumn, _
	  Optional ByVal strHeaderText As String = "", Optional intDisplayIndex As Integer = -1, _
		Optional ByVal strDefaultCellStyleFormat As String = "", _
		Optional ByVal blnVisible As Boolean = True, Optional ByVal intWidth As Integer = -1) As Boolean

		Try
			col.Visible = blnVisible
			If strHeaderText.Length > 0 Then col.HeaderText = strHeaderText
			If intDisplayIndex >= 0 Then col.DisplayIndex = intDisplayIndex
			If strDefaultCellStyleFormat.Length > 0 Then col.DefaultCellStyle.Format = strDefaultCellStyleFormat
			If intWidth >= 0 Then col.Width = intWidth
			SetColumnPrp = True
		Catch exp As Exception
			MsgBox(exp.Message & vbNewLine & exp.Source)
			SetColumnPrp = False
		End Try
	End Function

	''' <summary>
	''' Instance wrapper that lets COM clients reach the shared SetColumnPrp.
	''' </summary>
	Public Function SetColumnPrpCOM(ByVal col As DataGridViewColumn, _
		Optional ByVal strHeaderText As String = "", Optional intDisplayIndex As Integer = -1, _
		Optional ByVal strDefaultCellStyleFormat As String = "", _
		Optional ByVal blnVisible As Boolean = True, Optional ByVal intWidth As Integer = -1) As Boolean

		SetColumnPrpCOM = clsDataGrid.SetColumnPrp(col, strHeaderText, intDisplayIndex, _
			strDefaultCellStyleFormat, blnVisible, intWidth)
	End Function

	''' <summary>
	''' sets the readonly property of all columns in the dgv which are databound and the fiels are in the FldNameList to readOnly = true
	''' </summary>
	''' <param name="dgv"></param>
	''' <param name="FldNameList">If nothing is set, no column is changed</param>
	''' <param name="blnHideControlsAdditionally">specifies that the readonly columns are additionally set invisible</param>
	''' <returns>-1 if an error is encounted, othherwise number of columns that have been set to readonly</returns>
	''' <remarks></remarks>
	Public Shared Function SetColumnsBoundToFieldsReadOnly(ByVal dgv As DataGridView,
									  ByVal FldNameList As List(Of String),
										Optional ByVal blnHideControlsAdditionally As Boolean = False,
										Optional ByRef intErrCnt As Integer = 0) As Integer
		' Matching compares DataPropertyName with each list entry, case-sensitively, and looks
		' only at data-bound columns. The count grows once for each pair of field name and column.
		' A name listed twice therefore counts its column twice, although the column changes only
		' once.
		Dim intSetCnt As Integer = 0

		Try
			intSetCnt = 0

			' A missing list is not an error: the method returns 0 and leaves every column as it
			' was.
			If FldNameList Is Nothing Then Return intSetCnt

			For Each FldName In FldNameList
				For Each col As DataGridViewColumn In dgv.Columns
					If col.IsDataBound Then
						If col.DataPropertyName.Equals(FldName) Then
							col.ReadOnly = True
							If blnHideControlsAdditionally Then
								col.Visible = False
							End If
							intSetCnt += 1
						End If
					End If
				Next
			Next
			Return intSetCnt
		Catch exp As Exception
			' intErrCnt is ByRef and is incremented rather than reset, so one counter can collect
			' the errors of several calls.
			intErrCnt += 1
			Call clsErrHandler.DisplayError(exp)
			Return -1
		End Try

	End Function


	''' <summary>
	''' Builds a combo box column bound to strDataPropertyName and inserts it in place of the
	''' existing column of that name, or appends it when there is none. cboBoxDataSource can be a
	''' DataTable or other list, or a string. A string together with a connection is turned into a
	''' query and loaded into a DataTable. strValueMember and strDisplayMember may be column names
	''' or numeric column positions; the defaults "0" and "1" mean the first and second columns of
	''' the table.
	''' </summary>
	Public Shared Function AddComboBoxColumn(ByVal dgv As DataGridView, ByVal strDataPropertyName As String, _
		ByVal cboBoxDataSource As Object, _
		Optional ByVal cnn As DbConnection = Nothing, _
		Optional ByVal strValueMember As String = "0", Optional ByVal strDisplayMember As String = "1", _
		Optional ByVal blnAddNullValueRow As Boolean = False, _
		Optional ByVal intIdx As Integer = -1, Optional ByVal intDisplayIdx As Integer = -1, _
		Optional ByVal blnRemoveExistingColumn As Boolean = True, _
		Optional ByVal strHeaderTxt As String = "", Optional ByVal strName As String = "", _
		Optional ByVal blnSetReadOnly As Boolean? = Nothing, _
		Optional ByVal intDisplayStyle As DataGridViewComboBoxDisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox, _
		Optional ByVal intFlatStyle As FlatStyle = FlatStyle.Flat, _
		Optional ByVal intWidth As Integer = -1, _
		Optional ByVal strDisplayValueForDBNull As String = " ", _
		Optional ByVal intDropdownWidth As Integer = -1) As DataGridViewComboBoxColumn
		' The column object is created before the Try block and is discarded if any step fails;
		' the method then returns Nothing.
		Dim cColTmp As DataGridViewComboBoxColumn = New DataGridViewComboBoxColumn

		Try
			'txt: Falls cboBoxDataSource ein String ist, so wird dieser als Tabellen- bzw. View-Name angesehen 
			'       und die entsprechenden Daten hierfür auch von der DB abgefragt
			If (cboBoxDataSource.GetType = GetType(String)) AndAlso (Not cnn Is Nothing) Then
				' The string is used as-is. If it is already a SELECT statement, it runs
				' unchanged. If either member is numeric, every column is selected so that the
				' position can be resolved afterwards. Otherwise only the two named columns are
				' queried.
				Dim strTableOrViewName = cboBoxDataSource.ToString()
				Dim strSelect As String = ""
				If Not clsDataSQLTools.IsSelectStatement(strTableOrViewName) Then
					If IsNumeric(strValueMember) OrElse IsNumeric(strDisplayMember) Then
						strSelect = "SELECT * FROM " & strTableOrViewName
					Else
						strSelect = "SELECT " & strValueMember & ", " & strDisplayMember & " FROM " &
						  strTableOrViewName
					End If
				Else
					strSelect = strTableOrViewName
				End If
				Dim TblTmp As DataTable = clsDataSQLTools.GetDataTableByReader(cnn, strSelect)
				cboBoxDataSource = TblTmp
			End If

			' Numeric members are turned into real column names here. With a table holding columns
			' (ID, Name, Code), "0" becomes "ID" and "1" becomes "Name". This resolution happens
			' only when the source ends up as a DataTable.
			If IsNumeric(strValueMember) AndAlso cboBoxDataSource.GetType Is GetType(DataTable) Then
				strValueMember = CType(cboBoxDataSource, DataTable).Columns(Integer.Parse(strValueMember)).ColumnName
			End If
			If IsNumeric(strDisplayMember) AndAlso cboBoxDataSource.GetType Is GetType(DataTable) Then
				strDisplayMember = CType(cboBoxDataSource, DataTable).Columns(Integer.Parse(strDisplayMember)).ColumnName
			End If

			' Adds a leading choice whose value is DBNull and whose text is
			' strDisplayValueForDBNull, so the user can clear the cell. AllowDBNull is relaxed on
			' every column first, because otherwise the row with empty fields could break the
			' table's non-null rules. The row goes in at position 0, so it is listed first.
			If blnAddNullValueRow AndAlso cboBoxDataSource.GetType Is GetType(DataTable) Then
				Dim TblTmp As DataTable = CType(cboBoxDataSource, DataTable)
				For Each Col As DataColumn In TblTmp.Columns
					If Col.AllowDBNull = False Then Col.AllowDBNull = True
				Next
				Dim rowNullValue As DataRow = TblTmp.NewRow
				rowNullValue(strValueMember) = DBNull.Value
				rowNullValue(strDisplayMember) = strDisplayValueForDBNull
				TblTmp.Rows.InsertAt(rowNullValue, 0)
			End If

			Dim columnToReplace As DataGridViewColumn = dgv.Columns(strDataPropertyName)
			' The Index, DisplayIndex and ReadOnly values of the old column are captured before it
			' is removed, so the new column can take the same place. When there is nothing to
			' replace, removal is switched off and the column defaults to editable.
			If Not columnToReplace Is Nothing Then
				If intIdx < 0 Then intIdx = columnToReplace.Index
				If intDisplayIdx < 0 Then intDisplayIdx = columnToReplace.DisplayIndex
				If Not blnSetReadOnly.HasValue Then blnSetReadOnly = columnToReplace.ReadOnly
			Else
				blnRemoveExistingColumn = False
				If Not blnSetReadOnly.HasValue Then blnSetReadOnly = False
			End If
			' Unset positions mean "at the end". ColumnCount is read before the removal, so in the
			' replacement case the captured index is kept.
			If intIdx < 0 Then intIdx = dgv.ColumnCount
			If intDisplayIdx < 0 Then intDisplayIdx = dgv.ColumnCount

			If blnRemoveExistingColumn Then dgv.Columns.Remove(columnToReplace)

			With cColTmp
				.DataSource = cboBoxDataSource
				.DataPropertyName = strDataPropertyName
				.ValueMember = strValueMember
				.DisplayMember = strDisplayMember
				.ReadOnly = blnSetReadOnly
				.DisplayStyle = intDisplayStyle
				.FlatStyle = intFlatStyle
				.HeaderText = IIf(String.IsNullOrEmpty(strHeaderTxt), strDataPropertyName, strHeaderTxt)
				If String.IsNullOrEmpty(strName) Then
					If blnRemoveExistingColumn Then
						strName = columnToReplace.Name
					Else
						' Called with cColTmp after DataPropertyName is set, so the auto name is
						' built from the property name, for example "cbo_CustomerID".
						strName = CreateDataGridViewColumnControlAutoName(dgv, cColTmp)
					End If
				End If
				.Name = strName
				If intWidth >= 0 Then .Width = intWidth
				If intDropdownWidth > 0 Then
					.DropDownWidth = intDropdownWidth
				Else
					' Without an explicit drop-down width, a narrow column gets a list twice its
					' own width. A 100-pixel column in a 400-pixel grid gets a 200-pixel
					' drop-down. A column of 200 pixels or more keeps the default width.
					If .Width < dgv.Width / 2 Then
						.DropDownWidth = .Width * 2
					End If
				End If
			End With

			' DisplayIndex is set only after the insert, because it can be assigned only once the
			' column belongs to the grid.
			dgv.Columns.Insert(intIdx, cColTmp)
			cColTmp.DisplayIndex = intDisplayIdx
			AddComboBoxColumn = cColTmp
		Catch exp As Exception
			Call clsErrHandler.DisplayError(exp)
			AddComboBoxColumn = Nothing
		End Try
	End Function

	''' <summary>
	''' Works like AddComboBoxColumn without the data source handling. It looks up the existing
	''' column by Name, takes over its position, display position, read-only flag and name, then
	''' removes it and inserts the check box column in its place. When no column has that name, the
	''' new column is appended and is editable unless blnSetReadOnly says otherwise.
	''' </summary>
	Public Shared Function AddCheckBoxColumn(ByVal dgv As DataGridView, ByVal strDataPropertyName As String, _
		Optional ByVal intIdx As Integer = -1, Optional ByVal intDisplayIdx As Integer = -1, _
		Optional ByVal blnRemoveExistingColumn As Boolean = True, _
		Optional ByVal strHeaderTxt As String = "", Optional ByVal strName As String = "", _
		Optional ByVal blnSetReadOnly As Boolean? = Nothing, _
		Optional ByVal intFlatStyle As FlatStyle = FlatStyle.Flat, _
		Optional ByVal intWidth As Integer = -1, Optional ByVal strDisplayValueForDBNull As String = " ") _
		As DataGridViewCheckBoxColumn
		Dim CheckBoxCol As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn

		Try
			' Index and DisplayIndex are captured before Remove, so inserting at the same index
			' puts the new column back in the old column's slot.
			Dim columnToReplace As DataGridViewColumn = dgv.Columns(strDataPropertyName)
			If Not columnToReplace Is Nothing Then
				If intIdx < 0 Then intIdx = columnToReplace.Index
				If intDisplayIdx < 0 Then intDisplayIdx = columnToReplace.DisplayIndex
				If Not blnSetReadOnly.HasValue Then blnSetReadOnly = columnToReplace.ReadOnly
			Else
				blnRemoveExistingColumn = False
				If Not blnSetReadOnly.HasValue Then blnSetReadOnly = False
			End If
			If intIdx < 0 Then intIdx = dgv.ColumnCount
			If intDisplayIdx < 0 Then intDisplayIdx = dgv.ColumnCount

			If blnRemoveExistingColumn Then dgv.Columns.Remove(columnToReplace)

			With CheckBoxCol
				.DataPropertyName = strDataPropertyName
				.ReadOnly = blnSetReadOnly
				.FlatStyle = intFlatStyle
				.HeaderText = IIf(String.IsNullOrEmpty(strHeaderTxt), strDataPropertyName, strHeaderTxt)
				If String.IsNullOrEmpty(strName) Then
					If blnRemoveExistingColumn Then
						strName = columnToReplace.Name
					Else
						strName = CreateDataGridViewColumnControlAutoName(dgv, CheckBoxCol)
					End If
				End If
				.Name = strName
				If intWidth >= 0 Then .Width = intWidth
			End With

			dgv.Columns.Insert(intIdx, CheckBoxCol)
			CheckBoxCol.DisplayIndex = intDisplayIdx
			AddCheckBoxColumn = CheckBoxCol
		Catch exp As Exception
			Call clsErrHandler.DisplayError(exp)
			AddCheckBoxColumn = Nothing
		End Try
	End Function

	''' <summary>
	''' The button text comes from the column (UseColumnTextForButtonValue), so every row shows
	''' strButtonTxt whatever the cell value is. The column has no data binding and never replaces
	''' an existing column. It is appended unless an index is given.
	''' </summary>
	Public Shared Function AddButtonColumn(ByVal dgv As DataGridView, _
		Optional ByVal intIdx As Integer = -1, _
		Optional intDisplayIdx As Integer = -1, _
		Optional ByVal strHeaderTxt As String = "", _
		Optional ByVal strButtonTxt As String = "...", _
		Optional ByVal strName As String = "", _
		Optional ByVal intFlatStyle As FlatStyle = FlatStyle.Standard, _
		Optional ByVal intWidth As Integer = -1) As DataGridViewButtonColumn
		Dim btnColTmp As DataGridViewButtonColumn = New DataGridViewButtonColumn

		Try
			With btnColTmp
				.Text = strButtonTxt ' BTN Text
				.HeaderText = strHeaderTxt ' Text on Column Header, User friendly
				.UseColumnTextForButtonValue = True
				.FlatStyle = intFlatStyle
			End With

			If intIdx < 0 Then intIdx = dgv.ColumnCount
			If intDisplayIdx < 0 Then intDisplayIdx = dgv.ColumnCount
			If intWidth >= 0 Then btnColTmp.Width = intWidth

			' A button column has no DataPropertyName, so the auto name comes from the header text
			' with non-letters removed, or "Control" if that is empty. For example, "btn_Control",
			' then "btn_Control_1" on the next call.
			If String.IsNullOrEmpty(strName) Then strName = CreateDataGridViewColumnControlAutoName(dgv, btnColTmp)
			btnColTmp.Name = strName

			dgv.Columns.Insert(intIdx, btnColTmp)
			btnColTmp.DisplayIndex = intDisplayIdx
			AddButtonColumn = btnColTmp
		Catch exp As Exception
			Call clsErrHandler.DisplayError(exp)
			AddButtonColumn = Nothing
		End Try
	End Function

	''' <summary>
	''' Builds a column name from DataPropertyName, or else from the header text with every
	''' character outside A–Z and a–z removed, or else "Control". A type prefix is put in front, and
	''' a numeric suffix is added until the name is unused in dgv. Returns "$Error$" if an exception
	''' occurs.
	''' </summary>
	Public Shared Function CreateDataGridViewColumnControlAutoName( _
	  ByVal dgv As DataGridView, ByVal ctl As DataGridViewColumn) As String
		Dim strTmp As String = ""
		Dim strPrefix As String = ""
		Dim intCnt As Integer = 0

		Try
			strTmp = ctl.DataPropertyName
			If String.IsNullOrEmpty(strTmp) Then
				If Not String.IsNullOrEmpty(ctl.HeaderText) Then
					strTmp = ctl.HeaderText
					strTmp = System.Text.RegularExpressions.Regex.Replace(strTmp, "[^a-zA-Z]", "")
				End If
			End If
			If String.IsNullOrEmpty(strTmp) Then strTmp = "Control"

			Dim typCtrl As Type = ctl.GetType
			Dim blnFound As Boolean = True

			' The type is compared exactly, so a subclass of one of these column types falls
			' through to the generic "ctl_" prefix.
			blnFound = (typCtrl = GetType(DataGridViewComboBoxColumn))
			If blnFound Then
				strPrefix = "cbo_"
			Else
				blnFound = (typCtrl = GetType(DataGridViewButtonColumn))
				If blnFound Then
					strPrefix = "btn_"
				Else
					blnFound = (typCtrl = GetType(DataGridViewTextBoxColumn))
					If blnFound Then
						strPrefix = "txt_"
					Else
						blnFound = (typCtrl = GetType(DataGridViewCheckBoxColumn))
						If blnFound Then
							strPrefix = "cbx_"
						Else
							blnFound = (typCtrl = GetType(DataGridViewImageColumn))
							If blnFound Then
								strPrefix = "img_"
							Else
								strPrefix = "ctl_"
							End If
						End If
					End If
				End If
			End If

			strTmp = strPrefix & strTmp
			' Example: if "cbo_Country" exists, the first pass (intCnt = 0) appends "_1". If
			' "cbo_Country_1" also exists, the next pass cuts at the last underscore back to
			' "cbo_Country" and appends "_2". The cut happens only after a suffix has been added,
			' so underscores already in the base name are kept.
			Do While Not dgv.Columns(strTmp) Is Nothing
				If intCnt > 0 Then strTmp = strTmp.Substring(0, strTmp.LastIndexOf("_"))
				intCnt += 1
				strTmp = strTmp & "_" & intCnt.ToString
			Loop

			CreateDataGridViewColumnControlAutoName = strTmp
		Catch exp As Exception
			Call clsErrHandler.DisplayError(exp)
			CreateDataGridViewColumnControlAutoName = "$Error$"
		End Try
	End Function

	''' <summary>
	''' Walks the columns in collection (Index) order, not in display order. Returns -1 when every
	''' column is hidden or the grid has no columns.
	''' </summary>
	Public Shared Function GetFirstVisibleColumnIdx(ByVal dgv As DataGridView) As Integer
		Dim intTmp As Integer = -1

		For Each col As DataGridViewColumn In dgv.Columns
			If col.Visible Then
				intTmp = col.Index
				Exit For
			End If
		Next

		GetFirstVisibleColumnIdx = intTmp
	End Function

	''' <summary>
	''' intVisibleNo counts from 1 over the visible columns in Index order. With column 0 hidden and
	''' columns 1 and 2 visible, intVisibleNo = 2 returns 2. Returns -1 when there are fewer visible
	''' columns than requested.
	''' </summary>
	Public Shared Function GetVisibleColumnIdx(ByVal dgv As DataGridView, _
		Optional ByVal intVisibleNo As Integer = 1) As Integer
		Dim intTmp As Integer = -1
		Dim intCnt As Integer = 0

		For Each col As DataGridViewColumn In dgv.Columns
			If col.Visible Then
				intCnt += 1
				If intCnt = intVisibleNo Then
					intTmp = col.Index
					Exit For
				End If
			End If
		Next

		GetVisibleColumnIdx = intTmp
	End Function

	''' <summary>
	''' Makes the column as wide as the client area next to the row headers. An index of 0 or below
	''' is ignored, so the first column is never resized by this method.
	''' </summary>
	Public Shared Sub SetColumnWidthToDgvControlWidth(ByVal dgv As DataGridView, ByVal intColIdx As Integer)
		Dim intW As Integer

		If intColIdx > 0 Then
			intW = dgv.Width - dgv.RowHeadersWidth
			dgv.Columns(intColIdx).Width = intW
		End If
	End Sub

	''' <summary>
	''' Widens one column by the unused space, so the columns together span the grid width less the
	''' row headers. Example: a grid of 500 pixels with 40-pixel row headers leaves 460; if the
	''' columns add up to 300, the chosen column grows by 160. The sum includes hidden columns.
	''' Nothing shrinks when the columns are already wider, and index 0 is ignored.
	''' </summary>
	Public Shared Sub SetColumnWidthToFitDgvControlWidth(ByVal dgv As DataGridView, ByVal intColIdx As Integer)
		Dim intDgvW As Integer
		Dim intColsW As Integer

		If intColIdx > 0 Then
			intDgvW = dgv.Width - dgv.RowHeadersWidth
			intColsW = 0
			For Each col As DataGridViewColumn In dgv.Columns
				intColsW += col.Width
			Next
			If intColsW < intDgvW Then
				' Spaltenbreite um die Differenz vergrößern
				dgv.Columns(intColIdx).Width = dgv.Columns(intColIdx).Width + (intDgvW - intColsW)
			End If
		End If

	End Sub

#End Region

#Region "Rows"

	''' <summary>
	''' Returns Nothing when no row is selected. In a MultiSelect grid it also returns Nothing when
	''' blnReturnFirstSelectedIfMultiSelect is False, even if exactly one row is selected.
	''' </summary>
	Public Shared Function GetSelectedRow(ByVal dgv As DataGridView, _
	  Optional ByVal blnReturnFirstSelectedIfMultiSelect As Boolean = True) As DataGridViewRow

		If dgv.SelectedRows.Count > 0 Then
			If dgv.MultiSelect = False Then
				GetSelectedRow = dgv.SelectedRows.Item(0)
			Else
				If blnReturnFirstSelectedIfMultiSelect Then
					GetSelectedRow = dgv.SelectedRows.Item(0)
				Else
					GetSelectedRow = Nothing
				End If
			End If
		Else
			GetSelectedRow = Nothing
		End If
	End Function

	Public Shared Function GetCurrentColumnByCurrentCell(ByVal dgv As DataGridView) As DataGridViewColumn
		If Not dgv.CurrentCell Is Nothing Then
			GetCurrentColumnByCurrentCell = dgv.Columns(dgv.CurrentCell.ColumnIndex)
		Else
			GetCurrentColumnByCurrentCell = Nothing
		End If
	End Function

	''' <summary>
	''' SelectedRow is ByRef and receives the selected row, or Nothing when the grid is empty. The
	''' current cell is not moved.
	''' </summary>
	Public Shared Sub SelectFirstRow(ByVal dgv As DataGridView, _
			Optional ByRef SelectedRow As DataGridViewRow = Nothing, _
			Optional ByVal blnClearSelectionFirst As Boolean = True)

		If dgv.Rows.Count > 0 Then
			If blnClearSelectionFirst Then dgv.ClearSelection()
			dgv.Rows(0).Selected = True
			SelectedRow = dgv.Rows(0)
		Else
			SelectedRow = Nothing
		End If
	End Sub

	''' <summary>
	''' Selects the highest-index row, which in an editable grid can be the new-row placeholder,
	''' since Rows.Count includes it.
	''' </summary>
	Public Shared Sub SelectLastRow(ByVal dgv As DataGridView, _
			Optional ByRef SelectedRow As DataGridViewRow = Nothing, _
			Optional ByVal blnClearSelectionFirst As Boolean = True)
		Dim intRowIdx As Integer

		If dgv.Rows.Count > 0 Then
			If blnClearSelectionFirst Then dgv.ClearSelection()
			intRowIdx = dgv.Rows.Count - 1
			dgv.Rows(intRowIdx).Selected = True
			SelectedRow = dgv.Rows(intRowIdx)
		Else
			SelectedRow = Nothing
		End If
	End Sub

	''' <summary>
	''' Only the upper bound of intRowIdx is checked. An index past the last row clears SelectedRow
	''' and changes nothing. Making the row current moves CurrentCell to the row's first visible
	''' column, as found by GetFirstVisibleColumnIdx.
	''' </summary>
	Public Shared Sub SelectSpecificRow(ByVal dgv As DataGridView, ByVal intRowIdx As Integer, _
		Optional ByRef SelectedRow As DataGridViewRow = Nothing, _
		Optional ByVal blnSetAsCurrentRow As Boolean = True, _
		Optional ByVal blnClearSelectionFirst As Boolean = True)

		If dgv.Rows.Count - 1 >= intRowIdx Then
			If blnClearSelectionFirst Then dgv.ClearSelection()
			dgv.Rows(intRowIdx).Selected = True
			SelectedRow = dgv.Rows(intRowIdx)
			If blnSetAsCurrentRow Then dgv.CurrentCell = _
				SelectedRow.Cells(clsDataGrid.GetFirstVisibleColumnIdx(dgv))
		Else
			SelectedRow = Nothing
		End If
	End Sub

	''' <summary>
	''' Adds to the caller's intCntSelected instead of resetting it. Only rows that were not already
	''' selected are counted, so the count is the number of newly selected rows.
	''' </summary>
	Public Shared Sub SelectAllRows(ByVal dgv As DataGridView, Optional ByRef intCntSelected As Integer = 0)

		For Each Row As DataGridViewRow In dgv.Rows
			If Not Row.Selected Then
				Row.Selected = True
				intCntSelected += 1
			End If
		Next
	End Sub

	''' <summary>
	''' objColNameOrColIdx is a column index if it is numeric, and a column name otherwise. Rows are
	''' compared with objSearchValue.Equals, which also checks the type: an Integer 5 does not match
	''' a Long 5 in the cell. The existing selection is cleared and SelectedRowList is replaced with
	''' a new list.
	''' </summary>
	Public Shared Sub SelectRowsByCellValue(ByVal dgv As DataGridView, ByVal objSearchValue As Object,
		Optional objColNameOrColIdx As Object = 0,
		Optional ByRef SelectedRowList As List(Of DataGridViewRow) = Nothing,
		Optional ByRef intRetRowIdxIfNoMultiselect As Integer = -1,
		Optional ByVal blnSelectFirstFoundOnlyIfMultiselect As Boolean = False)
		Dim intCellValIdx As Integer

		If IsNumeric(objColNameOrColIdx) Then
			intCellValIdx = Convert.ToInt32(objColNameOrColIdx)
		Else
			intCellValIdx = dgv.Columns.Item(objColNameOrColIdx.ToString()).Index
		End If

		SelectedRowList = New List(Of DataGridViewRow)
		dgv.ClearSelection()

		For Each Row As DataGridViewRow In dgv.Rows
			If objSearchValue.Equals(Row.Cells(intCellValIdx).Value) Then
				Row.Selected = True
				SelectedRowList.Add(Row)
				' In a single-select grid, or when only the first match is wanted, the search
				' stops at the first match and records its row index.
				If dgv.MultiSelect = False OrElse blnSelectFirstFoundOnlyIfMultiselect Then
					intRetRowIdxIfNoMultiselect = Row.Index
					Exit For
				End If
			End If
		Next

		' In a MultiSelect grid the returned index is always reset to -1, even after a first-only
		' search, so a row index is reported only for single-select grids.
		If dgv.MultiSelect Then intRetRowIdxIfNoMultiselect = -1
	End Sub

	''' <summary>
	''' Sets all of the listed columns on the particular grid invisible
	''' </summary>
	''' <param name="dgv">The DataGridView, where the columns should be set invisible</param>
	''' <param name="strColNameOrIdxList">List of columns on the grid to be set to invisible (list can consist of Column-Names and/or indexes), separator is: ";"</param>
	''' <remarks>The strings in the list will be parsed and if a string represents a number this number will be used as index</remarks>
	Public Shared Sub SetColumnsInvisible(ByVal dgv As DataGridView, ByVal strColNameOrIdxList As String)

		' Commas are turned into semicolons first, so "Name,2;Price" works as a list with either
		' separator. Entries that are numeric are used as column indexes. Each entry is handled in
		' its own Try block, so a missing column shows a message and the remaining entries are
		' still processed.
		For Each ColNameOrIdx In clsString.ValueListStringToList(Replace(strColNameOrIdxList, ",", ";"), ";")
			Dim vColNameOrIdx As Object
			If IsNumeric(ColNameOrIdx) Then
				vColNameOrIdx = Convert.ToInt32(ColNameOrIdx)
			Else
				vColNameOrIdx = ColNameOrIdx
			End If
			Try
				dgv.Columns.Item(vColNameOrIdx).Visible = False
			Catch exp As Exception
				MsgBox("Die Spalte " & vColNameOrIdx.ToString & " konnte im Grid " & dgv.Name & " nicht gefunden werden!")
			End Try

		Next

	End Sub

	''' <summary>
	''' COM-callable forwarder to the shared SetColumnsInvisible.
	''' </summary>
	Public Sub SetColumnsInvisibleCOM(ByVal dgv As DataGridView, ByVal strColNameOrIdxList As String)
		clsDataGrid.SetColumnsInvisible(dgv, strColNameOrIdxList)
	End Sub

	''' <summary>
	''' Sets the displayed string in the cells of the listed columns in the dgv to bold font style
	''' </summary>
	''' <param name="dgv">The grid to be modified</param>
	''' <param name="strColNameOrIdxList">List of columns on the grid (can contain column names and/or indexes)</param>
	''' <remarks></remarks>
	Public Shared Sub SetColumnsFontBold(ByVal dgv As DataGridView, ByVal strColNameOrIdxList As String)
		' The list is parsed as in SetColumnsInvisible. The new font is built from the column's
		' own default font, or from the grid font when the column has none. Because the
		' Font(prototype, style) constructor replaces the style, the result is bold only, and
		' italic or underline are dropped.
		Dim col As DataGridViewColumn = Nothing
		Dim fnt As System.Drawing.Font

		For Each strColNameOrIdx In clsString.ValueListStringToList(Replace(strColNameOrIdxList, ",", ";"), ";")
			Dim vColNameOrIdx As Object
			If IsNumeric(strColNameOrIdx) Then
				vColNameOrIdx = Convert.ToInt32(strColNameOrIdx)
			Else
				vColNameOrIdx = strColNameOrIdx
			End If
			Try
				col = dgv.Columns.Item(vColNameOrIdx)
				fnt = col.DefaultCellStyle.Font
				If fnt Is Nothing Then fnt = dgv.Font
				col.DefaultCellStyle.Font = New Drawing.Font(fnt, Drawing.FontStyle.Bold)
			Catch exp As Exception
				Call clsErrHandler.DisplayError(exp, "Column:" & strColNameOrIdx)
			End Try
		Next
	End Sub

	''' <summary>
	''' COM-callable forwarder to the shared SetColumnsFontBold.
	''' </summary>
	Public Sub SetColumnsFontBoldCOM(ByVal dgv As DataGridView, ByVal strColNameOrIdxList As String)
		clsDataGrid.SetColumnsFontBold(dgv, strColNameOrIdxList)
	End Sub

	''' <summary>
	''' Applies one .NET format string to the DefaultCellStyle of each listed column. The list rules
	''' are the same as in SetColumnsInvisible. A failing entry is reported with its column text and
	''' the loop goes on.
	''' </summary>
	Public Shared Sub SetColumnsFormat(ByVal dgv As DataGridView, ByVal strColNameOrIdxList As String, ByVal strFormat As String)
		Dim col As DataGridViewColumn = Nothing

		For Each strColNameOrIdx In clsString.ValueListStringToList(Replace(strColNameOrIdxList, ",", ";"), ";")
			Dim vColNameOrIdx As Object
			If IsNumeric(strColNameOrIdx) Then
				vColNameOrIdx = Convert.ToInt32(strColNameOrIdx)
			Else
				vColNameOrIdx = strColNameOrIdx
			End If
			Try
				col = dgv.Columns.Item(vColNameOrIdx)
				col.DefaultCellStyle.Format = strFormat
			Catch exp As Exception
				Call clsErrHandler.DisplayError(exp, "Column:" & strColNameOrIdx)
			End Try
		Next
	End Sub

	''' <summary>
	''' Description:   Sets the format of the particular column in the grid
	''' </summary>
	''' <param name="dgv">grid</param>
	''' <param name="strColNameOrIdxList">List of columns on the grid (can contain column names and/or indexes)</param>
	''' <param name="strFormat">The format of the string: msdn.microsoft.com/de-de/library/26etazsy(v=vs.110).aspx</param>
	''' <remarks></remarks>
	Public Sub SetColumnsFormatCOM(ByVal dgv As DataGridView, ByVal strColNameOrIdxList As String, ByVal strFormat As String)
		' COM-callable forwarder to the shared SetColumnsFormat.
		clsDataGrid.SetColumnsFormat(dgv, strColNameOrIdxList, strFormat)
	End Sub

	''' <summary>
	''' selects the next (visible) row in the DataGridView
	''' </summary>
	''' <param name="dgv"></param>
	''' <param name="rowRelative">The row relativ to which the next is searched, if nothing the current row is used</param>
	''' <param name="blnSuccess">True if a next visible row has been found</param>
	''' <returns>The next row or nothing if none is found</returns>
	''' <remarks></remarks>
	Public Shared Function SelectNextRow(ByVal dgv As DataGridView, Optional ByVal rowRelative As DataGridViewRow = Nothing,
	  Optional ByRef blnSuccess As Boolean = False) As DataGridViewRow
		' Searches forward from the row after rowRelative, skipping hidden rows. Example: with
		' RowCount 6 and current row 2, if row 3 is hidden and row 4 is visible, row 4 is
		' selected. The existing selection is not cleared. blnSuccess, not the returned row, shows
		' whether a visible row was found, because the row returned after an unsuccessful search
		' can be the last row examined.
		Dim intMaxGridRowIdxIncB As Integer
		Dim rowXY As DataGridViewRow = Nothing

		Try
			If dgv.RowCount = 0 Then
				blnSuccess = False
				Return Nothing
			End If

			intMaxGridRowIdxIncB = dgv.RowCount - 1
			blnSuccess = False
			' With no explicit row, the search starts from the grid's CurrentRow.
			If rowRelative Is Nothing Then rowRelative = dgv.CurrentRow

			If intMaxGridRowIdxIncB > rowRelative.Index Then
				For i = 1 To intMaxGridRowIdxIncB - rowRelative.Index
					rowXY = dgv.Rows(rowRelative.Index + i)
					If rowXY.Visible Then
						blnSuccess = True
						Exit For
					End If
				Next
			Else
				blnSuccess = False
			End If

			If blnSuccess Then rowXY.Selected = True
			SelectNextRow = rowXY
		Catch exp As Exception
			Call clsErrHandler.DisplayError(exp)
			SelectNextRow = Nothing
		End Try
	End Function

	''' <summary>
	''' selects the previous (visible) row in the DataGridView
	''' </summary>
	''' <param name="dgv"></param>
	''' <param name="rowRelative">The row relativ to which the previous is searched, if nothing the current row is used</param>
	''' <param name="blnSuccess">True if a previous visible row has been found</param>
	''' <returns>The previous row or nothing if none is found</returns>
	''' <remarks></remarks>
	Public Shared Function SelectPreviousRow(ByVal dgv As DataGridView, Optional ByVal rowRelative As DataGridViewRow = Nothing,
	  Optional ByRef blnSuccess As Boolean = False) As DataGridViewRow
		' Mirror image of SelectNextRow. It walks backwards from the row before rowRelative down
		' to row 0, skipping hidden rows, and selects the first visible one without clearing the
		' existing selection. As there, blnSuccess tells whether a row was found.
		Dim rowXY As DataGridViewRow = Nothing

		Try
			If dgv.RowCount = 0 Then
				blnSuccess = False
				Return Nothing
			End If

			blnSuccess = False
			If rowRelative Is Nothing Then rowRelative = dgv.CurrentRow

			If 0 < rowRelative.Index Then
				For i = 1 To rowRelative.Index
					rowXY = dgv.Rows(rowRelative.Index - i)
					If rowXY.Visible Then
						blnSuccess = True
						Exit For
					End If
				Next
			Else
				blnSuccess = False
			End If

			If blnSuccess Then rowXY.Selected = True
			SelectPreviousRow = rowXY
		Catch exp As Exception
			Call clsErrHandler.DisplayError(exp)
			SelectPreviousRow = Nothing
		End Try
	End Function

	''' <summary>
	''' The first attempt hides the row directly. For a bound grid, WinForms refuses to hide the row
	''' at the currency manager's current position. The fallback suspends binding on the form's
	''' CurrencyManager for the grid's DataSource, hides the row, and resumes binding in a Finally
	''' block, so binding is restored even if hiding fails.
	''' </summary>
	Public Shared Sub HideRow(ByVal r As DataGridViewRow, Optional ByRef blnSuccess As Boolean = False)
		blnSuccess = False
		Dim dgv As DataGridView = r.DataGridView
		' The binding context is read before the Try block, so the grid must already be on a form
		' when this runs.
		Dim BindCtx As BindingContext = dgv.FindForm.BindingContext

		Try
			r.Visible = False
			blnSuccess = True
		Catch
			Try
				Dim currencyM As CurrencyManager = BindCtx(dgv.DataSource)
				currencyM.SuspendBinding()
				Try
					r.Visible = False
				Finally
					currencyM.ResumeBinding()
				End Try
				blnSuccess = True
			Catch exp As Exception
				Call clsErrHandler.DisplayError(exp)
				blnSuccess = False
			End Try
		End Try
	End Sub

	''' <summary>
	''' Meant for a KeyDown handler. When the given key (Delete by default) is pressed and exactly
	''' one row is selected, that row is hidden rather than deleted, so its data stays in the
	''' source. The result of HideRow is not passed back.
	''' </summary>
	Public Shared Sub HideSelectedRowOnKey(ByVal dgv As DataGridView, ByVal e As KeyEventArgs,
	  Optional ByVal onKey As Keys = Keys.Delete)

		If e.KeyCode.Equals(onKey) Then
			If dgv.SelectedRows.Count = 1 Then
				Dim RowTmp As DataGridViewRow = GetSelectedRow(dgv)
				Dim blnSuccess As Boolean = False
				clsDataGrid.HideRow(RowTmp, blnSuccess)
			End If
		End If
	End Sub

	''' <summary>
	''' Auto-sizes all columns in the given mode, then clamps each width into the range intMinPix to
	''' intMaxPix. With the defaults, a 30-pixel column grows to 50 and a 250-pixel one shrinks to
	''' 200. A negative limit switches that side off, and with both negative only the auto-size
	''' happens.
	''' </summary>
	Public Shared Sub AutoResizeColumsOnMinMaxWidth(ByVal dgv As DataGridView, _
	 Optional ByVal intMode As DataGridViewAutoSizeColumnMode = DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader, _
	 Optional ByVal intMinPix As Integer = 50, Optional ByVal intMaxPix As Integer = 200)
		Dim col As DataGridViewColumn

		dgv.AutoResizeColumns(intMode)
		If Not (intMinPix < 0 AndAlso intMaxPix < 0) Then
			For Each col In dgv.Columns
				If intMinPix >= 0 AndAlso col.Width < intMinPix Then col.Width = intMinPix
				If intMaxPix >= 0 AndAlso col.Width > intMaxPix Then col.Width = intMaxPix
			Next
		End If
	End Sub

#End Region

	''' <summary>
	''' For a row bound to a DataRowView, the underlying DataRow itself is returned, so changes to
	''' it go to the source table. For any other bound item, a detached row is built in a new table,
	''' with one column per cell named after its grid column and typed by the cell's runtime value
	''' type. Turning the flag off returns Nothing in that case instead.
	''' </summary>
	Public Shared Function GetDataGridViewRowAsDataTableDataRow(ByVal r As DataGridViewRow, _
			Optional ByVal blnCreateDataRowIfOtherDataSourceType As Boolean = True) As DataRow
		Dim drTmp As DataRow = Nothing

		Try
			If Not r Is Nothing Then
				Dim typRowBoundItem As Type = r.DataBoundItem.GetType

				If typRowBoundItem = GetType(DataRowView) Then
					Dim drvRow As DataRowView = CType(r.DataBoundItem, DataRowView)
					drTmp = drvRow.Row
					GetDataGridViewRowAsDataTableDataRow = drTmp
				Else
					If blnCreateDataRowIfOtherDataSourceType Then
						Dim TmpTbl As DataTable = New DataTable("TmpTbl")
						For Each c As DataGridViewCell In r.Cells
							Dim dcTmp As DataColumn
							dcTmp = New DataColumn(c.OwningColumn.Name, c.Value.GetType)
							TmpTbl.Columns.Add(dcTmp)
						Next
						drTmp = TmpTbl.NewRow()
						For Each c As DataGridViewCell In r.Cells
							drTmp.Item(c.ColumnIndex) = c.Value
						Next
						GetDataGridViewRowAsDataTableDataRow = drTmp
					Else
						GetDataGridViewRowAsDataTableDataRow = Nothing
					End If
				End If
			Else
				GetDataGridViewRowAsDataTableDataRow = Nothing
			End If
		Catch exp As Exception
			Call clsErrHandler.DisplayError(exp)
			GetDataGridViewRowAsDataTableDataRow = Nothing
		End Try
	End Function

	''' <summary>
	''' Replaces the grid's alternating-row, column-header, default-cell and row-header styles with
	''' newly built style objects. Font name and size default to the hosting form's font, so the
	''' grid must already be on a form. EnableHeadersVisualStyles is switched off because otherwise
	''' the system visual style would override the header colors set here. Row headers are fixed at
	''' 20 pixels.
	''' </summary>
	Public Shared Sub ApplyDefaultCellStyle(ByVal dgv As DataGridView,
	  Optional ByVal intStyleID As DataGridViewCellStyleEnum = DataGridViewCellStyleEnum.Standard,
	  Optional ByVal strFontName As String = "", Optional ByVal sngFontSize As Single = -1)
		Dim dgvStyAlternatingRows As DataGridViewCellStyle = New DataGridViewCellStyle
		Dim dgvStyColumnHeaders As DataGridViewCellStyle = New DataGridViewCellStyle
		Dim dgvStyDefault As DataGridViewCellStyle = New DataGridViewCellStyle
		Dim dgvStyRowHeaders As DataGridViewCellStyle = New DataGridViewCellStyle

		If String.IsNullOrEmpty(strFontName) Then strFontName = dgv.FindForm.Font.Name
		If sngFontSize < 0 Then sngFontSize = dgv.FindForm.Font.Size

		Select Case intStyleID
			Case DataGridViewCellStyleEnum.Standard
				dgvStyAlternatingRows.BackColor = Drawing.Color.FromArgb(235, 235, 235)
				dgv.AlternatingRowsDefaultCellStyle = dgvStyAlternatingRows
				dgv.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
				dgvStyColumnHeaders.Alignment = DataGridViewContentAlignment.MiddleLeft
				dgvStyColumnHeaders.BackColor = Drawing.Color.DarkGray
				dgvStyColumnHeaders.Font = New Drawing.Font(strFontName, sngFontSize)
				dgvStyColumnHeaders.ForeColor = Drawing.Color.WhiteSmoke
				dgvStyColumnHeaders.SelectionBackColor = Drawing.SystemColors.Highlight
				dgvStyColumnHeaders.SelectionForeColor = Drawing.SystemColors.HighlightText
				dgvStyColumnHeaders.WrapMode = DataGridViewTriState.True
				dgv.ColumnHeadersDefaultCellStyle = dgvStyColumnHeaders
				dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
				dgvStyDefault.Alignment = DataGridViewContentAlignment.MiddleLeft
				dgvStyDefault.BackColor = Drawing.Color.WhiteSmoke
				dgvStyDefault.Font = New Drawing.Font(strFontName, sngFontSize)
				dgvStyDefault.ForeColor = Drawing.Color.Navy
				dgvStyDefault.SelectionBackColor = Drawing.Color.Gray
				dgvStyDefault.SelectionForeColor = Drawing.Color.WhiteSmoke
				dgvStyDefault.WrapMode = DataGridViewTriState.True
				dgv.DefaultCellStyle = dgvStyDefault
				dgv.EnableHeadersVisualStyles = False
				dgv.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
				dgvStyRowHeaders.Alignment = DataGridViewContentAlignment.MiddleLeft
				dgvStyRowHeaders.BackColor = Drawing.Color.WhiteSmoke
				dgvStyRowHeaders.Font = New Drawing.Font(strFontName, sngFontSize)
				dgvStyRowHeaders.ForeColor = Drawing.SystemColors.WindowText
				dgvStyRowHeaders.SelectionBackColor = Drawing.Color.DarkGray
				dgvStyRowHeaders.SelectionForeColor = Drawing.SystemColors.HighlightText
				dgvStyRowHeaders.WrapMode = DataGridViewTriState.True
				dgv.RowHeadersDefaultCellStyle = dgvStyRowHeaders
				dgv.RowHeadersWidth = 20
			' Only Standard is defined, so any other style ID just shows a message and leaves the
			' grid unchanged.
			Case Else
				MsgBox("Die angegebenen Style-ID für das DataGridview ist nicht vorhanden!")
		End Select
	End Sub
#End Region

End Class
