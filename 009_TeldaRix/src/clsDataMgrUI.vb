''' <summary>
''' Data-Manager mit Anbindung an Windows.Forms-Controls
''' </summary>
Public Class clsDataMgrUI : Inherits clsDataMgr

    '''<summary>
    '''Default-Werte für DataGridView-Columns
    ''' </summary>
    Private _MyDataGridViewDftValuesDict As Dictionary(Of String, Object) = Nothing


    ''' <summary>
    ''' Instanz initialisieren
    ''' </summary>
    ''' <param name="Frm">Referenz auf die Form</param>
    ''' <param name="intDataBndObjType">BindingNavigator und DataGridView oder auch Windows.Forms-Control-Collection?</param>
    ''' <param name="cnn">Datenbank-Verbindung</param>
    ''' <param name="DGV">DataGridView auf Form</param>
    ''' <param name="BndNav">BindingNavigator auf Form</param>
    ''' <param name="blnAddBndNav">True=BindingNavigator hinzufügen und Items Add, Delete etc. hinzufügen</param>
    Overloads Sub Init(ByRef Frm As System.Windows.Forms.Form, _
                ByVal intDataBndObjType As DataBndObjTypeEnum, _
                ByVal cnn As System.Data.Common.DbConnection, _
                Optional ByRef DGV As System.Windows.Forms.DataGridView = Nothing, _
                Optional ByVal BndNav As System.Windows.Forms.BindingNavigator = Nothing, _
                Optional ByVal blnAddBndNav As Boolean = False)

        ' The base Init(cnn) runs before the Form check, so it has already taken effect when Frm
        ' is Nothing.
        Try

            '--------------------------------------------------------------------------------
            '--- Zuerst basis-Initialisierung durchführen
            '--------------------------------------------------------------------------------
            Init(cnn)

            '---
            '--- Tests
            '---
            If Frm Is Nothing Then
                Throw New Exception("Form-Parameter may not be Nothing!")
            End If

            '--- Übertragen
            Me.MyForm = Frm
            Me.MyDataBndObjType = intDataBndObjType

            ' Only DataGridViewControl mode requires a grid. In other modes DGV is stored as
            ' given, possibly Nothing.
            If intDataBndObjType = DataBndObjTypeEnum.DataGridViewControl Then
                If DGV Is Nothing Then 'DataGridView-Parameter nicht übergeben.
                    '--- In Control-Collection des Forms nach irgend einem DataGridView-Control suchen
                    For Each C As System.Windows.Forms.Control In Frm.Controls
                        ' The type check is exact, so a class derived from DataGridView is not
                        ' matched. Only direct children of the form are searched, not controls
                        ' inside panels or other containers.
                        If C.GetType Is GetType(System.Windows.Forms.DataGridView) Then
                            ' DGV is ByRef, so the caller's variable receives the grid found on
                            ' the form.
                            DGV = C
                            Exit For
                        End If
                    Next
                End If
                If DGV Is Nothing Then
                    Throw New Exception("DataGridView-Paramter is Nothing and no DataGridView-Control found on Form!")
                End If
            End If
            Me.MyDataGridView = DGV

            ' A passed navigator always wins; blnAddBndNav is only considered when none is passed.
            If BndNav Is Nothing Then
                If blnAddBndNav Then
                    ' AddBindingNavigator adds the navigator to MyForm, so MyForm must already be
                    ' assigned above before this call.
                    AddBindingNavigator(DockStyle.Top, True)
                    BndNav = Me.MyBndNav
                Else
                    '--- BindingNavigator auf Form suchen
                    For Each C As System.Windows.Forms.Control In Frm.Controls
                        ' Same exact-type search as for the grid: a derived navigator or one
                        ' inside a container is not found, and BndNav stays Nothing.
                        If C.GetType Is GetType(System.Windows.Forms.BindingNavigator) Then
                            BndNav = C
                            Exit For
                        End If
                    Next
                End If
            End If
            Me.MyBndNav = BndNav

            If intDataBndObjType = DataBndObjTypeEnum.WinFormControls Then
                ' Only in form-control mode are pending edits of bound input fields committed on
                ' closing. This commits to the row, not to the database.
                AddHandler Me.MyForm.FormClosing, AddressOf FormClosing
            End If

        Catch ex As Exception
            ' Errors are shown in a message box and not rethrown. Fields assigned before the
            ' failing step keep their new values.
            Call clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.EX_EXCEPTION_WITH_STACKTRACE_MSGBOX, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
        End Try

    End Sub

    ''' <summary>
    ''' Child-DataMgr mit Relation hinzufügen, Instanz erstellen und zurückgeben.
    ''' </summary>
    ''' <param name="Frm">Referenz auf die Form</param>
    ''' <param name="intDataBndObjType">Form oder DataGridView?</param>
    ''' <param name="strChildTblName"></param>
    ''' <param name="strParentFldName"></param>
    ''' <param name="strChildFldName"></param>
    ''' <param name="strDataMgrName"></param>
    ''' <param name="strRelName">Name der Relation, Default="$AutoName$"</param>
    ''' <param name="blnCreateConstraints">True=Constraints erstellen</param>
    ''' <param name="intUpdRule">Cascade=Kinder werden upgedated False=Nur bei neuen Kindern darf der Key verändert werden. Existierende Kinder dürfen nicht übertragen werden.</param>
    ''' <param name="intDelRule">Wenn Eltern gelöscht werden, werden auch Kinder gelöscht</param>
    ''' <param name="intAcceptRejectRule">AcceptRejectRule der Relation</param>
    ''' <param name="strPrimKeyFldName">PrimKeyFldName in der Child-Tabelle. Wird automatisch bestimmt wenn "" übergeben wird</param>
    ''' <param name="intSetDataTableColumnDftValMode">Default-Wert der Spalten in der Data-Table setzen auf:
    ''' SetDataTableColumDftValModeEnum.SetDBColulumnExprToExtendedProp: Wert als Extended-Prop speichern,
    ''' SetDataColumnExpressionValue: Wert als Expression in der Column speichern oder
    ''' SetDataColumnDefaultValue=Wert direkt als DataColumn.DefaultValue speichern</param>
    ''' <param name="intInsertRecPrimKeyMode">Bestimmt die Art wie beim Einfügen neuer Datensätze der Wert des Primär-Schlüssel-Feldes automatisch erstellt wird.
    ''' NotDefined=Wird im Code nicht behandelt, alles bleibt wie ist,
    '''LargestNumberPlusOne=Grösste Zahl + 1, im Moment kann readonly nicht ausgeschalten werden,
    '''MaxPrimKeyFldToNegativeMinOneOrLessValue=Min(PrimKeyFld=-1, Kleinste Zahl -1),
    '''MaxPrimKeyFldToZeroOrLessValue=Min(PrimKeyFld=0, Kleinste Zahl -1)</param>
    ''' <param name="intPermVal">Berechtigungs-Level für Control-Protection</param>
    ''' <param name="blnBuildUpdInsDelCmd"></param>
    ''' <param name="DGV">Optionale Referenz auf DataGridView-Objekt</param>
    ''' <param name="BndNav">Optionale Referenz auf BindingNavigator-Objekt</param>
    ''' <param name="blnAddBndNav">Bindnavigator hinzufügen?</param>
    ''' <returns></returns>
    Public Overloads Function AddChildDataMgr(ByRef Frm As System.Windows.Forms.Form, _
                ByVal intDataBndObjType As DataBndObjTypeEnum, _
                ByVal strChildTblName As String, _
                ByVal strParentFldName As String, _
                ByVal strChildFldName As String, _
                Optional ByRef strDataMgrName As String = "", _
                Optional ByRef strRelName As String = "$AutoName$", _
                Optional ByVal blnCreateConstraints As Boolean = True, _
                Optional ByVal intUpdRule As System.Data.Rule = Data.Rule.None, _
                Optional ByVal intDelRule As System.Data.Rule = Data.Rule.None, _
                Optional ByVal intAcceptRejectRule As System.Data.AcceptRejectRule = AcceptRejectRule.None, _
                Optional ByVal strPrimKeyFldName As String = "", _
                Optional ByVal intSetDataTableColumnDftValMode As clsDataSQLTools.SetDataTableColumDftValModeEnum = clsDataSQLTools.SetDataTableColumDftValModeEnum.SetDBColulumnExprToExtendedProp, _
                Optional ByVal intInsertRecPrimKeyMode As clsDataSQLTools.PrimKeyFldValueGenModeEnum = clsDataSQLTools.PrimKeyFldValueGenModeEnum.NotDefined, _
                Optional ByVal intPermVal As clsEnums.PermValEnum = clsEnums.PermValEnum.permVal_ReadOnly, _
                Optional ByVal blnBuildUpdInsDelCmd As Boolean = False, _
                Optional ByRef DGV As System.Windows.Forms.DataGridView = Nothing, _
                Optional ByVal BndNav As System.Windows.Forms.BindingNavigator = Nothing, _
                Optional ByVal blnAddBndNav As Boolean = False _
                            ) As clsDataMgrUI

        Try

            '--------------------------------------------------------------------------------
            '--- Oberklasse ausführen
            '--------------------------------------------------------------------------------
            Dim ObjChildDataMgr As clsDataMgrUI = AddChildDataMgr(strChildTblName, strParentFldName, strChildFldName, strDataMgrName, strRelName, blnCreateConstraints, intUpdRule, intDelRule, intAcceptRejectRule, strPrimKeyFldName, intSetDataTableColumnDftValMode, intInsertRecPrimKeyMode, intPermVal, blnBuildUpdInsDelCmd)

            '---
            '--- Tests
            '---
            If Frm Is Nothing Then
                Throw New Exception("Form-Parameter may not be Nothing!")
            End If

            '--- Übertragen
            ObjChildDataMgr.MyForm = Frm
            ObjChildDataMgr.MyDataBndObjType = intDataBndObjType

            If intDataBndObjType = DataBndObjTypeEnum.DataGridViewControl Then
                If DGV Is Nothing Then 'DataGridView-Parameter nicht übergeben.
                    '--- In Control-Collection des Forms nach irgend einem DataGridView-Control suchen
                    For Each C As System.Windows.Forms.Control In Frm.Controls
                        If C.GetType Is GetType(System.Windows.Forms.DataGridView) Then
                            DGV = C
                            Exit For
                        End If
                    Next
                End If
                If DGV Is Nothing Then
                    Throw New Exception("DataGridView-Paramter is Nothing and no DataGridView-Control found on Form!")
                End If
            End If
            ObjChildDataMgr.MyDataGridView = DGV

            If BndNav Is Nothing Then
                If blnAddBndNav Then
                    ObjChildDataMgr.AddBindingNavigator(DockStyle.Top, True)
                    BndNav = ObjChildDataMgr.MyBndNav
                Else
                    '--- BindingNavigator auf Form suchen
                    For Each C As System.Windows.Forms.Control In Frm.Controls
                        If C.GetType Is GetType(System.Windows.Forms.BindingNavigator) Then
                            BndNav = C
                            Exit For
                        End If
                    Next
                End If
            End If
            ObjChildDataMgr.MyBndNav = BndNav

            If intDataBndObjType = DataBndObjTypeEnum.WinFormControls Then
                AddHandler ObjChildDataMgr.MyForm.FormClosing, AddressOf ObjChildDataMgr.FormClosing
            End If

            Return ObjChildDataMgr

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.EX_EXCEPTION_WITH_STACKTRACE_MSGBOX, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            ' On any failure the caller gets Nothing after the error display, so the result must
            ' be checked.
            Return Nothing
        End Try

    End Function

    '--------------------------------------------------------------------------------
#Region "Bindings"
    '--------------------------------------------------------------------------------

    ''' <summary>
    ''' BindingSource erstellen, wenn MyBndSrc Nothing ist oder forciert. Überschreibt MyBndSrc
    ''' </summary>
    ''' <param name="blnForceRecreate">True wenn immer erstellen auch wenn vorhanden</param>
    ''' <remarks></remarks>
    Public Sub CreateBndSrc(Optional ByVal blnForceRecreate As Boolean = False)
        '--- BindingSource-Objekt erstellen. 
        If Me.MyBndSrc Is Nothing OrElse blnForceRecreate = True Then

            ' A forced recreate replaces the BindingSource. Controls or a grid bound to the
            ' previous instance are not rebound here; the BindAndFill methods do that.
            Me.MyBndSrc = New System.Windows.Forms.BindingSource
            Me.MyBndSrc.DataSource = Me.MyDataView

        End If

        ' The navigator is re-pointed on every call, even when no new source is created. A
        ' navigator made by AddBindingNavigator before any BindingSource existed gets attached
        ' here.
        If Me.MyBndNav IsNot Nothing Then
            Me.MyBndNav.BindingSource = MyBndSrc
        End If
    End Sub

    ''' <summary>
    ''' BindingSource-Object sortieren
    ''' </summary>
    ''' <param name="strSort">len(strSort)=0 Sortierung wird auf "" gesetzt. Normalerweise strSort="SpaltenName ASC/DESC". Es können auch mehrere Sort-Bedingungen aneinandergereiht werden: "Spaltenname ASC, SpaltenName2 DESC"</param>
    ''' <remarks></remarks>
    Public Sub SortBndSrc(ByVal strSort As String)
        ' Nothing is mapped to an empty string, which removes the sort. MyBndSrc must already
        ' exist, created by CreateBndSrc or a BindAndFill method.
        If String.IsNullOrEmpty(strSort) Then strSort = ""

        Me.MyBndSrc.Sort = strSort
    End Sub

    ''' <summary>
    ''' BindingSource-Object filtern
    ''' </summary>
    ''' <param name="strFilter">len(strFilter)=0 Filter wird auf "" gesetzt. String-Konstanten müssen mit '-Zeichen geschrieben werden: "id='CHILD'"</param>
    ''' <remarks></remarks>
    Public Sub FilterBndSrc(ByVal strFilter As String)
        ' Nothing is mapped to an empty string, which removes the filter. MyBndSrc must already
        ' exist.
        If String.IsNullOrEmpty(strFilter) Then strFilter = ""

        Me.MyBndSrc.Filter = strFilter
    End Sub

    ''' <summary>
    ''' DataGridView binden und Daten in DataGridView-Control laden
    ''' </summary>
    ''' <param name="strFilter">Filter-string oder "$keepCurrent$" um aktuellen beizubehalten</param>
    ''' <param name="intRowStateFilter">Filter nach Row-Status (Insert, Update, Delete) oder keepCurrent um momentanen beizubehalten</param>
    ''' <param name="strSort">Sortier-Ausdruck oder keepCurrent um momentanen beizubehalten</param>
    ''' <param name="intPermVal">Wenn &gt; 0 wird der Perm-Value auf den Wert gesetzt.</param>
    ''' <remarks></remarks>
    Public Sub BindAndFillDataGridView(Optional ByVal strFilter As String = "$keepCurrent$", Optional ByVal intRowStateFilter As DataViewRowState = CType(-1, DataViewRowState), Optional ByVal strSort As String = "$keepCurrent$", Optional ByVal intPermVal As clsEnums.PermValEnum = CType(-1, clsEnums.PermValEnum))

        Try

            '---
            '--- Perm-Value übertragen, falls übergeben
            '---
            If intPermVal > 0 Then
                ' Only positive values are taken over; the default -1 and 0 keep the current
                ' MyPermVal.
                Me.MyPermVal = intPermVal
            End If

            '---
            '--- Check and create bnd-Src object
            '---
            CreateBndSrc()

            '---
            '--- Fill DataView
            '---
            Me.FilterAndSortDataView(strFilter, intRowStateFilter, strSort)

            '---
            '--- Remove columns to simulate auto-generate-coumns=true
            '---
            Me.MyDataGridView.Columns.Clear()

            '--- Bind columns to datagridview
            Me.MyDataGridView.AutoGenerateColumns = True
            ' AutoGenerateColumns is set before DataSource so the grid builds one column per field
            ' of the view. The Columns.Clear above ensures no columns from an earlier binding
            ' remain.
            Me.MyDataGridView.DataSource = Me.MyBndSrc

            '--- Set primary key fields to Readonly
            Dim strBndPropNameList As New List(Of String)({Me.MyPrimKeyFldName})
            ' In the grid the key column is always made read-only, unlike BindAndFillWinForm,
            ' which checks MyPrimKeyColumnIsReadOnly. It is also hidden when
            ' MyPrimKeyColumnIsVisible is False.
            clsDataGrid.SetColumnsBoundToFieldsReadOnly(Me.MyDataGridView, strBndPropNameList, Not Me.MyPrimKeyColumnIsVisible, 0)
            '--- Spalten(n) mit readonly MyReadOnlyColumnNameList
            strBndPropNameList = clsString.ValueListStringToList(Me.MyReadOnlyColumnNameList.Replace(",", ";"), ";", True, True, True)
            ' Commas are turned into semicolons first so MyReadOnlyColumnNameList accepts either
            ' separator; "Name,City;Zip" splits into three names.
            clsDataGrid.SetColumnsBoundToFieldsReadOnly(Me.MyDataGridView, strBndPropNameList, False, 0)

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.EX_EXCEPTION_WITH_STACKTRACE_MSGBOX, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
        End Try
    End Sub

    ''' <summary>
    ''' Data für WinForm Controls laden und in Form einbinden
    ''' </summary>
    ''' <param name="strFilter">Filter-string oder "$keepCurrent$" um aktuellen beizubehalten</param>
    ''' <param name="intRowStateFilter">Filter nach Row-Status (Insert, Update, Delete) oder keepCurrent um momentanen beizubehalten</param>
    ''' <param name="strSort">Sortier-Ausdruck oder keepCurrent um momentanen beizubehalten</param>
    ''' <param name="intPermVal">Wenn &gt; 0 wird der Perm-Value auf den Wert gesetzt.</param>
    ''' <param name="ContainerControl">Nothing=Form, ansonsten Container-Control innerhalb der Form</param>
    ''' <param name="blnBindLabels"></param>
    ''' <remarks></remarks>
    Public Sub BindAndFillWinForm(Optional ByVal strFilter As String = "$keepCurrent$" _
                                  , Optional ByVal intRowStateFilter As DataViewRowState = CType(-1, DataViewRowState) _
                                  , Optional ByVal strSort As String = "$keepCurrent$" _
                                  , Optional ByVal intPermVal As clsEnums.PermValEnum = CType(-1, clsEnums.PermValEnum) _
                                  , Optional ByVal ContainerControl As System.Windows.Forms.Control = Nothing _
                                  , Optional ByVal blnBindLabels As Boolean = False)

        Try

            '---
            '--- Perm-Value übertragen, falls übergeben
            '---
            If intPermVal > 0 Then
                ' Only positive values are taken over; the default -1 and 0 keep the current
                ' MyPermVal.
                Me.MyPermVal = intPermVal
            End If

            '---
            '--- Check and create bnd-Src object
            '---
            CreateBndSrc()

            '---
            '--- Fill DataView
            '---
            Me.FilterAndSortDataView(strFilter, intRowStateFilter, strSort)

            '---
            '--- Bind form controls
            '---
            Dim strBndPropNameList As List(Of String)
            ' Controls are matched by name against these DataTable column names.
            Dim strColNameList As List(Of String) = clsDataSQLTools.GetDataTableColumnNamesList(Me.MyDataTable)
            ' With no container given, the whole form is bound. The read-only steps below use the
            ' same container.
            If ContainerControl Is Nothing Then ContainerControl = Me.MyForm
            clsWinFrmBnd.DoControlsAutoDataBindingsByNames(ContainerControl, Me.MyBndSrc, strColNameList, blnBindLabels, 0)

            '---
            '--- Make primary key columns readonly
            '---
            If Me.MyPrimKeyColumnIsReadOnly Then
                ' The key field is locked only when MyPrimKeyColumnIsReadOnly is set, and hidden
                ' when MyPrimKeyColumnIsVisible is False.
                strBndPropNameList = New List(Of String)({Me.MyPrimKeyFldName})
                clsWinFrmBnd.SetColumnsBoundToFieldsReadOnly(ContainerControl, strBndPropNameList, Not Me.MyPrimKeyColumnIsVisible, 0)
            End If

            '---
            '--- Spalten(n) mit readonly MyReadOnlyColumnNameList
            '---
            strBndPropNameList = clsString.ValueListStringToList(Me.MyReadOnlyColumnNameList.Replace(",", ";"), ";", True, True, True)
            ' Same list handling as in the grid path: commas and semicolons are both accepted as
            ' separators.
            clsWinFrmBnd.SetColumnsBoundToFieldsReadOnly(ContainerControl, strBndPropNameList, False, 0)

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.EX_EXCEPTION_WITH_STACKTRACE_MSGBOX, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
        End Try

    End Sub

    '--------------------------------------------------------------------------------
#End Region
    '--------------------------------------------------------------------------------

    '--------------------------------------------------------------------------------
#Region "NewRecord, DeleteRecord"
    '--------------------------------------------------------------------------------

    ''' <summary>
    ''' Neuen Datensatz hinzufügen
    ''' </summary>
    Public Sub NewRecord()
        Try
            ' AddNew adds the row to the bound DataView and makes it the current record.
            Me.MyBndSrc.AddNew()

            '--- Update select
            If Me.MyDataGridView IsNot Nothing AndAlso Me.MyDataGridView.CanSelect Then
                ' Selecting the grid moves focus to it so the new row can be edited right away.
                Me.MyDataGridView.Select()
            End If

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.EX_EXCEPTION_WITH_STACKTRACE_MSGBOX, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
        End Try
    End Sub

    ''' <summary>
    ''' Datensatz löschen
    ''' </summary>
    ''' <param name="dr">Row to delete. Nothing: aktuellen Datensatz oder Datensatz an intRowIdx löschen</param>
    ''' <param name="intRowIdx"></param>
    ''' <remarks></remarks>
    Public Sub DeleteRecord(Optional ByVal dr As System.Data.DataRow = Nothing, Optional ByVal intRowIdx As Integer = -1)
        Try
            If dr Is Nothing Then

                ' A negative index means the current record. A non-negative index is a position in
                ' the BindingSource list, so it follows the current filter and sort of the view,
                ' not the DataTable order.
                If intRowIdx < 0 Then
                    '--- Aktueller Datensatz löschen
                    Me.MyBndSrc.RemoveCurrent()
                Else
                    '--- Datensatz an Index löschen
                    Me.MyBndSrc.RemoveAt(intRowIdx)
                End If

            Else
                '--- Übergebenen Datensatz löschen (the BindingSource list holds row views, not rows)
                dr.Delete()
            End If

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.EX_EXCEPTION_WITH_STACKTRACE_MSGBOX, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
        End Try

    End Sub

    '--------------------------------------------------------------------------------
#End Region
    '--------------------------------------------------------------------------------


#Region "Änderungen im Form speichern"

    ''' <summary>
    ''' BindingNavigator-Control erstellen und zur Form hinzufügen.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function AddBindingNavigator(Optional ByVal intDockStyle As DockStyle = DockStyle.Top, Optional ByVal blnAddStandardItems As Boolean = True) As Boolean
        Try
            '--- BindingNavigator-Objekt erstellen und parametrisieren. 
            Me.MyBndNav = New System.Windows.Forms.BindingNavigator(blnAddStandardItems)
            ' When called from Init, MyBndSrc can still be Nothing here. The navigator is then
            ' connected later by CreateBndSrc.
            Me.MyBndNav.BindingSource = Me.MyBndSrc
            Me.MyBndNav.Dock = intDockStyle

            '--- Control zur Form hinzufügen
            Me.MyForm.Controls.Add(Me.MyBndNav)

            Return True
        Catch ex As Exception
            ' Errors are only shown here and False is returned. Init does not check this result.
            MsgBox(ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' alle Un-EndEdit-Aktionen in Controls übertragen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' EndEdit pushes the value still being edited in a control into the current row, so it is
        ' not lost when the form closes.
        Me.MyBndSrc.EndEdit()
    End Sub

#End Region

    ''' <summary>
    ''' DataGridView-DefaultValues-Dictionary bereitstellen, welche die Parameter als Default-Wert hinterlegen.
    ''' Die Values werden im MyDataGridView_DefaultValuesNeeded-Event als DefaultValue eingestellt.
    ''' </summary>
    ''' <param name="strColName">Name der Spalte</param>
    ''' <param name="objDftValue">Value welcher der Spalte zugewiesen werden soll, wenn eine neue Datenzeile erstellt wurde</param>
    ''' <returns>True wenn OK</returns>
    Public Function SetDataGridViewColumnDftValue(ByVal strColName As String, ByVal objDftValue As Object) As Boolean

        ' The dictionary is created on first use; while it is Nothing the DefaultValuesNeeded
        ' handler sets no values.
        If _MyDataGridViewDftValuesDict Is Nothing Then
            _MyDataGridViewDftValuesDict = New Dictionary(Of String, Object)
        End If

        ' Remove before Add makes the last call per column win, since Dictionary.Add throws on a
        ' duplicate key. Keys use the default comparer, so they are case-sensitive.
        If _MyDataGridViewDftValuesDict.ContainsKey(strColName) Then
            _MyDataGridViewDftValuesDict.Remove(strColName)
        End If

        _MyDataGridViewDftValuesDict.Add(strColName, objDftValue)

        ' Always returns True.
        Return True

    End Function

    Private Sub MyDataGridView_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles _MyDataGridView.DefaultValuesNeeded
        ' DefaultValuesNeeded is raised by the grid when the user enters its new row, so values
        ' are only filled in for rows added through the grid.
        If _MyDataGridViewDftValuesDict IsNot Nothing Then
            For Each DGVCol As System.Windows.Forms.DataGridViewColumn In MyDataGridView.Columns
                Dim objDftValue As Object = Nothing
                ' Keys are compared with DataGridViewColumn.Name, not DataPropertyName. Dictionary
                ' entries without a matching column are ignored.
                If _MyDataGridViewDftValuesDict.TryGetValue(DGVCol.Name, objDftValue) Then
                    e.Row.Cells(DGVCol.Name).Value = objDftValue
                End If
            Next
        End If
    End Sub
End Class
