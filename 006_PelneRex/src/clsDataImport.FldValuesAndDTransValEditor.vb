' Builds the field name and value list used to write one imported row into the receiver database,
' and opens a grid editor for mapping sender ID values to internal receiver values.
' CreateFieldNamesAndValuesArrayOnDataRow reads table and field settings from an XML table node.
' For updates it first loads the stored record, then walks the row's columns, deciding per field
' whether to skip it, take the source value, or use a configured or function value.
' ShowDTransValEditor binds _dtDTransValMissing to a form and adds combo and lookup button
' columns. Its click and Return-key handlers both call LookupAndSetIntVal, which writes the chosen
' ID and display name into the row and recolours the grid through FormatDTransValGrid. Errors are
' shown with DisplayError instead of being passed to callers.
Imports clsDataSQLTools = TeldaRix.clsDataSQLTools
Imports clsDataMgr = TeldaRix.clsDataMgr
Imports clsDataMgrUI = TeldaRix.clsDataMgrUI
Imports TeldaRix.clsErrHandler
Imports clsNullAndNothing = TeldaRix.clsNullAndNothing
Imports clsDataGrid = TeldaRix.clsDataGrid
Imports clsDTrans = PelneRexEnums.clsDTrans
Imports System.Data.Common
Imports TeldaRix

Partial Public Class clsDataImport


#Region "Funktionen/Methoden/Subs/Properties"


#Region "CreateFieldNamesAndValuesArrayOnDataRow"
    ''' <summary>
    ''' Returns a flat array of alternating entries (name1, value1, name2, value2, ...), or Nothing
    ''' after any error. Example update with columns ID (key), Name and Qty, both resolving to
    ''' OrigVal, stored Name "A", Qty 3, source Name "A", Qty 5: ID is dropped as key, Name equals
    ''' the stored value and is dropped, so the result is {"Qty", 5}.
    ''' </summary>
    Private Function CreateFieldNamesAndValuesArrayOnDataRow(ByVal dr As DataRow, ByVal intDataAction As clsDataSQLTools.DataActionEnum, nTblParam As Xml.XmlNode, Optional ByVal intPrimKeyFldValueGenMode As clsDataSQLTools.PrimKeyFldValueGenModeEnum = Nothing) As Object()

        Dim dc As DataColumn
        Dim strFldName As String = ""
        Dim strFldDataType As String = ""
        Dim oFldValue As Object = Nothing
        Dim nFld As Xml.XmlNode
        Dim strTblName As String = ""
        Dim strPrimKeyFldName As String = ""
        Dim lstFldNamesAndVals As New List(Of Object)
        Dim strFldVal As String = Nothing
        Dim dtRecForUpd As DataTable = Nothing
        Dim drRecForUpd As DataRow = Nothing

        Try

            ' Table name and key column come from the table parameter node and drive both the
            ' update lookup and the key checks below.
            strTblName = GetTblTblName(nTblParam)
            strPrimKeyFldName = GetTblPrimKeyFldName(nTblParam)


            '*** Für Updates: Bisherigen Datensatz lesen um DB-Defaults berücksichtigen zu können ***
            If intDataAction = clsDataSQLTools.DataActionEnum.clsDataSQL_Update Then
                ' The key value is converted to the configured .NET type with _ci so the record
                ' lookup compares like with like.
                strFldDataType = GetTblPrimKeyFldDataType(nTblParam)

                oFldValue = dr.Item(strPrimKeyFldName)
                oFldValue = Convert.ChangeType(oFldValue, Type.GetType(strFldDataType), _ci)
                dtRecForUpd = clsDataSQLTools.GetRecAsDataTableByReader(_cnn_rcvr, strTblName, strPrimKeyFldName, oFldValue, "*")

                ' Exactly one stored row becomes the comparison base. With zero rows a message is
                ' shown and drRecForUpd stays Nothing, so no field is skipped as unchanged. With
                ' several rows the method throws.
                If dtRecForUpd.Rows.Count = 1 Then
                    drRecForUpd = dtRecForUpd.Rows(0)
                Else
                    drRecForUpd = Nothing
                    If dtRecForUpd.Rows.Count = 0 Then
                        MsgBox("ToDo: Der Datensatz für das Update ist nicht mehr verfügbar?" + vbCrLf + "Soll evtl. das Update in ein INSERT geändert werden???")
                    Else
                        Throw New Exception("Der Datensatz für das Update ist nicht eindeutig - Ein Update ist somit nicht möglich")
                    End If
                End If
            End If


            '*** Create FldNames and FldValues Array ***
            For Each dc In dr.Table.Columns
                strFldName = dc.ColumnName

                ' Key detection ignores case, so "id" and "ID" both count as the key column.
                Dim bolIsPrimKey As Boolean = strFldName.Equals(strPrimKeyFldName, StringComparison.OrdinalIgnoreCase)
                Dim bolIsDBNull As Boolean = dr.Item(dc.Ordinal) Is DBNull.Value
                Dim intDefDataMode As FldDataModeEnum = FldDataModeEnum.NotDefined
                Dim bolDefValHasHigherPrio As Boolean = False
                Dim ret As Integer


                '*** Falls kein allf. mögliches Feld im Import-RAW-Rec enthalten ist (wie es bei den DTValTrans.xml-Datensätzen der Fall sein kann um bereits vorhandene Feldnamen zu erhalten) ***
                ret = dr.Item(dc.Ordinal).ToString.IndexOf(FldMissingInRawDataIndicatorKeyValue, System.StringComparison.Ordinal)
                ' A value containing FldMissingInRawDataIndicatorKeyValue marks a column that was
                ' absent in the raw data. Such columns are left out entirely, but a missing key
                ' column is an error.
                If ret >= 0 Then
                    If bolIsPrimKey Then
                        Throw New Exception("Die PrimKey-Spalte der Tabelle " + strTblName + " fehlt - dies ist nicht erlaubt/möglich!")
                    End If
                    Continue For
                End If


                '*** ID-Feld ist beim INSERT standardmässig NICHT und beim UPDATE standardmässig ein OrigVal ***
                If bolIsPrimKey Then
                    ' On insert, the key is dropped when one of the four listed generation modes
                    ' lets the database or a generator supply it. On update, the key is always
                    ' dropped because it only identifies the record.
                    Select Case intDataAction
                        Case clsDataSQLTools.DataActionEnum.clsDataSQL_Insert
                            Select Case intPrimKeyFldValueGenMode
                                Case clsDataSQLTools.PrimKeyFldValueGenModeEnum.clsDataSQL_SetPrimKeyFldVal2DBDft, _
                                     clsDataSQLTools.PrimKeyFldValueGenModeEnum.clsDataSQL_GetPrimKeyFldValBySeq, _
                                     clsDataSQLTools.PrimKeyFldValueGenModeEnum.clsDataSQL_GetPrimKeyFldValByMaxPlus1, _
                                     clsDataSQLTools.PrimKeyFldValueGenModeEnum.clsDataSQL_GetPrimKeyFldValByIdentity
                                    Continue For
                            End Select
                        Case clsDataSQLTools.DataActionEnum.clsDataSQL_Update
                            Continue For
                    End Select
                End If


                '*** Get Fld-Data-Mode (DateMode on Update for intVals is: use \ preserve exist value IF source value is DBNull) ***
                nFld = GetTblFldNode(nTblParam, strFldName)
                ' The mode is first read for the real null state. If the value is DBNull and no
                ' mode is defined for that case, the default has priority and the mode is read
                ' again as if a value were present.
                intDefDataMode = GetTblFldDataMode(nFld, intDataAction, bolIsDBNull, FldDataModeEnum.NotDefined, FldDataModeEnum.NotDefined)
                bolDefValHasHigherPrio = bolIsDBNull AndAlso intDefDataMode = FldDataModeEnum.NotDefined
                If bolDefValHasHigherPrio Then
                    intDefDataMode = GetTblFldDataMode(nFld, intDataAction, False, FldDataModeEnum.NotDefined, FldDataModeEnum.NotDefined)
                End If

                ' For an insert with DoNotChange, the key is forced to OrigVal so the source key
                ' value is written as is.
                If bolIsPrimKey AndAlso intDataAction = clsDataSQLTools.DataActionEnum.clsDataSQL_Insert AndAlso intPrimKeyFldValueGenMode = clsDataSQLTools.PrimKeyFldValueGenModeEnum.clsDataSQL_DoNotChange Then
                    intDefDataMode = FldDataModeEnum.OrigVal
                Else
                    '*** 20090408: Defaultvalue immer berücksichtigen! ***
                    If intDefDataMode = FldDataModeEnum.DBDefaultValOnIns OrElse intDefDataMode = FldDataModeEnum.PreserveExistValOnUpd Then
                        ' Fields left to the database default on insert, or to the stored value on
                        ' update, are not written at all.
                        Continue For
                    End If
                End If


                '*** Feld-Value Daten übernehmen ***
                Dim strNullStr2DBNull As String = GetTblFldNodeValue(nFld, "DBNullKeyString", DBNullKeyString, DBNullKeyString, False)
                ' The null key string and the translation flag fall back to the class-wide
                ' DBNullKeyString and TranslateNullStr2DBNull. Boolean.Parse throws on text other
                ' than True or False, which ends in the catch below.
                Dim bolTranslateNullStr2DBNull As Boolean = Boolean.Parse(GetTblFldNodeValue(nFld, "NullStr2DBNull", TranslateNullStr2DBNull.ToString, TranslateNullStr2DBNull.ToString, False))
                If intDefDataMode = FldDataModeEnum.OrigVal OrElse intDefDataMode = FldDataModeEnum.DTransVal Then
                    ' For source-based modes, DBNull is replaced by the null key string so the
                    ' null handling below can map it back.
                    strFldVal = If(bolIsDBNull, strNullStr2DBNull, dr.Item(dc.Ordinal).ToString)
                Else
                    ' For other modes, the value comes from the field's configured mode value,
                    ' read with the same null state used to pick the mode.
                    If Not bolDefValHasHigherPrio Then
                        '*** Bei normalem Funktionsablauf: in allen Situationen (bsp. Insert, Update) gilt die beim Feld definierte InitValue ***
                        strFldVal = GetTblFldDataModeValue(nFld, intDataAction, bolIsDBNull, "", Nothing, False)
                    Else
                        '*** Wenn oben die DefVal einen höheren Prio hat als ein definierter InitVal ***
                        strFldVal = GetTblFldDataModeValue(nFld, intDataAction, False, "", Nothing, False)
                    End If
                    ' Only fixed import values and functions are valid here; any other mode is
                    ' rejected with the table and field in the message.
                    If intDefDataMode <> FldDataModeEnum.FixValOnImpDfn AndAlso intDefDataMode <> FldDataModeEnum.Funct Then
                        strFldVal = "$ERROR$"
                        oFldValue = strFldVal
                        Throw New Exception("Ungültiger DataMode (" + intDefDataMode.ToString + ") bei: " + strTblName + "." + strFldName)
                    End If
                End If


                '*** Falls kein ValEvalFunct: OldValMode untersuchen/anpassen ***
                If intDefDataMode <> FldDataModeEnum.Funct Then
                    ' The string runs through the null settings; a Nothing result is stored as
                    ' DBNull.Value instead of being converted.
                    strFldVal = GetSndrFldValOnDBNullSettingsAsString(strFldVal, bolTranslateNullStr2DBNull, strNullStr2DBNull, False)


                    '*** Falls Übersteuerung DBNull usw. ***
                    If strFldVal IsNot Nothing Then
                        strFldDataType = GetTblFldDataType(nFld)
                        ' Conversion uses the field's configured type and _ci; a value that does
                        ' not convert throws, and the whole array is lost.
                        oFldValue = Convert.ChangeType(strFldVal, Type.GetType(strFldDataType), _ci)
                    Else
                        '*** else set DBValue DBNull.Value ***
                        oFldValue = DBNull.Value
                    End If
                Else
                    ' In Funct mode, strFldVal holds the expression that EvalDataModeValueFunction
                    ' evaluates, with "$ERROR$" passed as its error value.
                    oFldValue = EvalDataModeValueFunction(strFldVal, strTblName, strFldName, "$ERROR$")
                End If


                '*** Bei einem Update normal nur auf Dtsst-Unterschiede updaten ***
                If intDataAction = clsDataSQLTools.DataActionEnum.clsDataSQL_Update Then
                    ' Uses Object.Equals against the stored column, so both the value and the
                    ' boxed type must match for the field to be skipped.
                    If drRecForUpd IsNot Nothing AndAlso oFldValue.Equals(drRecForUpd.Item(strFldName)) Then
                        '*** Neuer Wert ist gleich wie bisheriger Wert - Also: keinen Update ausführen ***
                        Continue For
                    End If
                End If


                '*** Neu aufnehmen und bis zum Schluss reservieren ***
                lstFldNamesAndVals.Add(strFldName)
                ' Name and value are always appended together, keeping the pairs aligned for the
                ' caller.
                lstFldNamesAndVals.Add(oFldValue)

            Next


            '*** Namen und Values über Liste als Array zurückgeben ***
            Return lstFldNamesAndVals.ToArray


        Catch ex As Exception

            ' The message names table, field and last string value; callers get Nothing and must
            ' check for it.
            DisplayError(ex, "TblName:" + strTblName + vbCrLf + "FldName:" + strFldName + vbCrLf + "Value:" + strFldVal)
            Return Nothing

        End Try

    End Function
#End Region


#Region "View/Set/Create DataTable DTransValMissing"
    ''' <summary>
    ''' intPermVal is passed to SetData and limits what the user may do with the mapping rows.
    ''' </summary>
    Public Sub ShowDTransValEditor(Optional intPermVal As clsEnums.PermValEnum = clsEnums.PermValEnum.clsEnums_ALL)
        Dim dgv As DataGridView
        Dim frmDTransVal As frmDTransVal
        Dim fDTransVal As clsDataMgrUI = Nothing
        Dim btn As DataGridViewButtonColumn
        Dim intDisplayIndexIntVal As Integer
        Dim intFrmDTransValWidth As Integer


        Try
            frmDTransVal = New frmDTransVal

            frmDTransVal.lblTopLeft.Text = "Mapping von ID-Werten zwischen Sender und Receiver."
            ' The form's own data action buttons are disabled; changes go through the grid's
            ' automatic saving instead.
            frmDTransVal.EnableDataActionButtons(False, False, False, False)


            '*** Init Manager DTransValMissing ***
            fDTransVal = frmDTransVal.DataMgr
            ' Init must come before SetData, because it ties the manager to the form, the grid
            ' binding type and the receiver connection.
            fDTransVal.Init(frmDTransVal, clsDataMgr.DataBndObjTypeEnum.clsDataMgr_BndDataGridView, _cnn_rcvr)


            '*** SetDataPrepare ***
            fDTransVal.SetData("DTransVal", Nothing, _dtDTransValMissing, "", "DTValID", clsDataSQLTools.SetDataTableColumDftValModeEnum.clsDataSQL_SetDftVal2Nothing, clsDataSQLTools.PrimKeyFldValueGenModeEnum.clsDataSQL_SetPrimKeyFldVal2DBDft, intPermVal, False)
            ' SetData binds _dtDTransValMissing as table DTransVal with key DTValID. Adding rows
            ' is blocked, so only the existing missing-value rows can be edited.
            fDTransVal.MyDataGridView.AllowUserToAddRows = False


            '*** Save Options ***
            fDTransVal.MySaveCurrentRecordOnly = True
            ' Every add, change or delete is saved to the database at once, and add and change do
            ' not ask for confirmation.
            fDTransVal.MySaveToDBOnRowAdded = True
            fDTransVal.MySaveToDBOnRowChanged = True
            fDTransVal.MySaveToDBOnRowDeleted = True
            fDTransVal.MyAskBeforeAddRowModeID = clsDataMgr.AskBeforeAddChangeDeleteEnum.clsDataMgr_AB_NoQuestion
            fDTransVal.MyAskBeforeChangeRowModeID = clsDataMgr.AskBeforeAddChangeDeleteEnum.clsDataMgr_AB_NoQuestion


            '*** Formatierung ***
            fDTransVal.MyReadOnlyColumnNameList = "DTValID;ExtApplID;ExtSysID;ExtID;IntID;InsDate;ChangeDate"


            '*** BindAndFillDataGridView ***
            fDTransVal.BindAndFillDataGridView()

            ' The grid is taken after binding because its columns exist only from then on.
            dgv = fDTransVal.MyDataGridView


            '*** Combo-Felder ersetzen ***
            clsDataGrid.AddComboBoxColumn(dgv, "ContextID", "DTransContextDfn", frmDTransVal.DataMgr.MyCnn, "0", "1", False, -1, -1, True, "", "ContextID", True, DataGridViewComboBoxDisplayStyle.[Nothing], FlatStyle.Flat, -1, " ", -1)
            ' The ExtApplID and ExtSysID columns are replaced by combos filled from Ext_Appl and
            ' Ext_Sys, like ContextID above.
            clsDataGrid.AddComboBoxColumn(dgv, "ExtApplID", "Ext_Appl", frmDTransVal.DataMgr.MyCnn, "0", "1", False, -1, -1, True, "", "Ext_Appl", True, DataGridViewComboBoxDisplayStyle.ComboBox, FlatStyle.Flat, -1, " ", -1)
            clsDataGrid.AddComboBoxColumn(dgv, "ExtSysID", "Ext_Sys", frmDTransVal.DataMgr.MyCnn, "0", "1", False, -1, -1, True, "", "ExtSys", True, DataGridViewComboBoxDisplayStyle.ComboBox, FlatStyle.Flat, -1, " ", -1)


            '*** Buttons ersetzen ***
            btn = clsDataGrid.AddButtonColumn(dgv, dgv.Columns.Item("IntID").Index + 1, dgv.Columns.Item("IntID").Index + 1, "Lookup", "...", "LookupIntVal", FlatStyle.Standard, -1)
            ' Mouse clicks and the Return key both open the same lookup.
            AddHandler dgv.CellClick, AddressOf FrmDTransValDgvCellClick
            AddHandler dgv.KeyDown, AddressOf FrmDTransValDgvCellKeyDown


            '*** Show Form ***
            frmDTransVal.Show()


            ' Widths and styles are set after Show, once the columns are displayed.
            clsDataGrid.SetColumnsFontBold(dgv, "IntID")
            clsDataGrid.SetColumnsFontBold(dgv, "ExtID")
            clsDataGrid.SetColumnsFontBold(dgv, "ExtName")
            clsDataGrid.AutoResizeColumsOnMinMaxWidth(dgv, DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader, 50, 150)
            dgv.Columns.Item("ExtName").Width = 200
            dgv.Columns.Item("IntID").Width = 100
            dgv.Columns.Item("IntName").Width = 100
            dgv.Columns.Item("LookupIntVal").Width = 50
            ' DTValID is moved to the last display position.
            dgv.Columns.Item("DTValID").DisplayIndex = dgv.Columns.Count - 1
            intDisplayIndexIntVal = dgv.Columns.Item("IntName").DisplayIndex
            ' Form width is the sum of visible column widths up to IntName, plus grid offset, row
            ' header and a 50 pixel margin. Example: 100+200+100 with Left 10 and header 41 gives
            ' 501, so a 450-wide form grows to 501. The form is only widened, never narrowed.
            intFrmDTransValWidth = 0
            For Each col As DataGridViewColumn In dgv.Columns
                If col.DisplayIndex <= intDisplayIndexIntVal AndAlso col.Visible Then intFrmDTransValWidth += col.Width
            Next
            intFrmDTransValWidth += dgv.Left
            intFrmDTransValWidth += dgv.RowHeadersWidth + 50
            If frmDTransVal.Width < intFrmDTransValWidth Then frmDTransVal.Width = intFrmDTransValWidth

            ' Colouring runs last, after the rows are bound and shown.
            FormatDTransValGrid(dgv)

        Catch ex As Exception
            DisplayError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' IntID cells whose text starts with DTransValMissingFldValInitKeyStr turn orange. All other
    ''' cells get the default colour, so a cell mapped later loses the orange.
    ''' </summary>
    Private Sub FormatDTransValGrid(ByRef dgv As DataGridView)
        ' Layout is suspended so rows are recoloured without a redraw per cell.
        dgv.SuspendLayout()
        For Each row As DataGridViewRow In dgv.Rows
            Dim cell As DataGridViewCell
            cell = row.Cells.Item("IntID")

            If cell.Value.ToString.StartsWith(DTransValMissingFldValInitKeyStr) Then
                cell.Style.BackColor = Color.Orange
            Else
                cell.Style.BackColor = dgv.DefaultCellStyle.BackColor
            End If
        Next
        dgv.ResumeLayout()
    End Sub

    Private Sub FrmDTransValDgvCellClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim dgv As DataGridView = CType(sender, DataGridView)
        ' Header clicks have a negative row or column index and are ignored.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        Dim col As DataGridViewColumn = dgv.Columns(e.ColumnIndex)
        Dim cell As DataGridViewCell = dgv.Rows(e.RowIndex).Cells(e.ColumnIndex)
        Dim intDTransContextID As PelneRexEnums.clsDTrans.DTransContextEnum


        Select Case col.Name

            Case "LookupIntVal"
                ' The row's ContextID selects which internal lookup table the dialog shows.
                intDTransContextID = CType(CInt(dgv.Rows(e.RowIndex).Cells("ContextID").Value), PelneRexEnums.clsDTrans.DTransContextEnum)
                LookupAndSetIntVal(intDTransContextID, dgv.Rows(e.RowIndex).Cells("IntID"), dgv.Rows(e.RowIndex).Cells("IntName"), dgv.Rows(e.RowIndex).Cells("ExtName").Value.ToString)

        End Select
    End Sub

    Private Sub FrmDTransValDgvCellKeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs)
        Dim intDTransContextID As PelneRexEnums.clsDTrans.DTransContextEnum


        Select Case e.KeyCode

            Case Keys.Return
                Dim dgv As DataGridView = CType(sender, DataGridView)
                Dim cell As DataGridViewCell = dgv.CurrentCell
                ' Without a current cell, or on a header, Return is left to the grid.
                If cell Is Nothing OrElse cell.RowIndex < 0 OrElse cell.ColumnIndex < 0 Then Return
                Dim col As DataGridViewColumn = dgv.Columns(cell.ColumnIndex)

                Select Case col.Name

                    Case "LookupIntVal"
                        intDTransContextID = CType(CInt(dgv.Rows(cell.RowIndex).Cells("ContextID").Value), PelneRexEnums.clsDTrans.DTransContextEnum)
                        LookupAndSetIntVal(intDTransContextID, dgv.Rows(cell.RowIndex).Cells("IntID"), dgv.Rows(cell.RowIndex).Cells("IntName"), dgv.Rows(cell.RowIndex).Cells("ExtName").Value.ToString)

                End Select
                ' Return is marked handled for every column, not only the lookup column.
                e.Handled = True

        End Select
    End Sub

    ''' <summary>
    ''' Shows a modal selection dialog on the receiver connection for the given context. If a value
    ''' is chosen, its ID goes to the IntID cell as a string and its display name to the IntName
    ''' cell. A cancelled dialog returns Nothing and leaves the row unchanged.
    ''' </summary>
    Public Sub LookupAndSetIntVal(intDTransContextID As PelneRexEnums.clsDTrans.DTransContextEnum, dgvCellDestIntID As DataGridViewCell, dgvCellDestIntName As DataGridViewCell, Optional strExtName As String = "")
        Dim strSQL As String = ""
        Dim oNewIntVal As Object = Nothing
        Dim oNewIntName As String
        Dim oTmp As Object

        Try
            strSQL = GetDTransContextLookupTblHumanDisplaySelect(intDTransContextID)
            ' Sorting by the second selected column orders the list by its display text rather
            ' than by ID.
            strSQL += " ORDER BY 2"
            oNewIntVal = clsToolsDiv.GetValueFromDialog(_cnn_rcvr, strSQL, "Bitte einen Eintrag aus der Liste auswählen.", "Internen Wert für externen Wert """ + strExtName + """ zuordnen.", "0", Nothing, "0", False, Nothing, , clsEnums.ShowFormMode.clsEnums_Modal)
            If Not oNewIntVal Is Nothing Then
                dgvCellDestIntID.Value = DirectCast(Convert.ChangeType(oNewIntVal, GetType(System.String), _ci), String)
                ' A failed name lookup is reported separately, so the chosen ID stays set.
                Try
                    oTmp = GetIntHumanDisplayName(intDTransContextID, oNewIntVal)
                    oNewIntName = Convert.ToString(oTmp)
                    dgvCellDestIntName.Value = oNewIntName
                Catch ex As Exception
                    DisplayError(ex)
                End Try
                ' Recolours the whole grid, so the mapped IntID cell loses its orange background.
                FormatDTransValGrid(dgvCellDestIntID.DataGridView)
            End If

        Catch ex As Exception
            DisplayError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads one display value for an internal ID, using the context's display expression, lookup
    ''' table and key column. Returns an empty string path only through the lookup; errors give
    ''' Nothing.
    ''' </summary>
    Private Function GetIntHumanDisplayName(intDTransContextID As PelneRexEnums.clsDTrans.DTransContextEnum, ByRef objIntVal As Object) As String
        Dim functReturn As String

        Try
            functReturn = ""

            Dim strSQLDispExp As String = GetDTransContextIntValHumanDisplayFldExpression(intDTransContextID)
            Dim strIntTblName As String = GetDTransContextLookupTblName(intDTransContextID)
            Dim strIntTblPrimKeyFldName As String = GetDTransContextLookupTblPrimKeyFldName(intDTransContextID)
            ' The key value is formatted for the WHERE clause by CreateSQLWhereForm for the
            ' database type _DBSysID. Example: a query of the form SELECT expr FROM table WHERE
            ' key=value.
            Dim strSQL As String = "SELECT " + strSQLDispExp + " FROM " + strIntTblName + " WHERE " + strIntTblPrimKeyFldName + "=" + clsDataSQLTools.CreateSQLWhereForm(objIntVal, _DBSysID)
            Dim oRetD As Object = clsDataSQLTools.DLookup(cnn_rcvr, strSQL)

            ' A DBNull result becomes Nothing before the string conversion.
            functReturn = CStr(clsNullAndNothing.DBNull2Nothing(oRetD))

        Catch ex As Exception
            DisplayError(ex)
            functReturn = Nothing
        End Try

        Return functReturn
    End Function


#End Region

#End Region


End Class
