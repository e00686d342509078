Imports System.Data.Common

''' <summary>
''' Data-Manager: lädt eine Tabelle (oder ein SELECT) über clsDataSQLTools in eine DataTable, stellt sie als DataView bereit,
''' filtert und sortiert sie und speichert die Änderungen zurück in die Datenbank. clsDataMgrUI bindet ihn an Form-Controls.
''' </summary>
<Runtime.InteropServices.ComVisible(False)>
Public Class clsDataMgr

    ''' <summary>
    ''' Art der gebundenen Controls.
    ''' </summary>
    Public Enum DataBndObjTypeEnum
        DataGridViewControl = 1
        WinFormControls = 2
        ''' <summary>
        ''' DataGrid and clsDataMgr_BndDataGridView are aliases with the value 1, so they compare
        ''' equal to DataGridViewControl and take the same code paths.
        ''' </summary>
        DataGrid = DataGridViewControl
        clsDataMgr_BndDataGridView = DataGridViewControl
    End Enum

    ''' <summary>
    ''' Nachfrage, bevor ein hinzugefügter bzw. geänderter Datensatz sofort gespeichert wird (MySaveToDBOnRow...).
    ''' </summary>
    Public Enum AskBeforeAddChangeDeleteEnum
        ''' <summary>
        ''' AskBeforeSave returns True at once for this mode. With AskYesNo, any answer except Yes
        ''' skips the immediate save, and the row stays pending for a later SaveToDB.
        ''' </summary>
        clsDataMgr_AB_NoQuestion = 0
        clsDataMgr_AB_AskYesNo = 1
    End Enum

    ''' <summary>
    ''' Sentinel value for FilterAndSortDataView meaning "leave this setting as it is". It is
    ''' compared case-insensitively, so a filter or sort string that equals this text can never be
    ''' applied.
    ''' </summary>
    Private Const conKeepCurrent As String = "$keepCurrent$"

    ''' <summary>
    ''' Backing field that is written only through the MyDataTable setter, which moves the row-event
    ''' handlers to the new table.
    ''' </summary>
    Private _MyDataTable As DataTable = Nothing
    ''' <summary>
    ''' Re-entrancy guard. It is True while SaveChanges runs, so row events raised by the table
    ''' during a save do not start a second save.
    ''' </summary>
    Private _blnSavingRow As Boolean = False

    Protected WithEvents _MyDataGridView As DataGridView = Nothing

#Region "Properties"

    ''' <summary>
    ''' Set by Init. SetData reads keys and column properties from the database only when this is
    ''' set, and SaveChanges throws without it.
    ''' </summary>
    Public Property MyCnn As DbConnection = Nothing
    Public Property MyForm As Form = Nothing
    Public Property MyDataBndObjType As DataBndObjTypeEnum = DataBndObjTypeEnum.DataGridViewControl
    Public Property MyBndNav As BindingNavigator = Nothing
    Public Property MyBndSrc As BindingSource = Nothing
    Public Property MyDataView As DataView = Nothing
    ''' <summary>Tabellenname in der Datenbank, in den gespeichert wird</summary>
    Public Property MyTblName As String = ""
    ''' <summary>
    ''' Overwritten by every SetData call, whose parameter also defaults to read-only. It is passed
    ''' unchanged to SaveDataTableToDB.
    ''' </summary>
    Public Property MyPermVal As clsEnums.PermValEnum = clsEnums.PermValEnum.permVal_ReadOnly
    ''' <summary>
    ''' SetData fills this from the first PrimaryKey column. SaveChanges builds its single-row
    ''' filter from this one column only.
    ''' </summary>
    Public Property MyPrimKeyFldName As String = ""
    Public Property MyPrimKeyColumnIsVisible As Boolean = True
    Public Property MyPrimKeyColumnIsReadOnly As Boolean = True
    ''' <summary>Spaltennamen, durch ; oder , getrennt, die schreibgeschützt angezeigt werden</summary>
    Public Property MyReadOnlyColumnNameList As String = ""
    Public Property MyInsertRecPrimKeyMode As clsDataSQLTools.PrimKeyFldValueGenModeEnum = clsDataSQLTools.PrimKeyFldValueGenModeEnum.NotDefined
    ''' <summary>True: beim sofortigen Speichern (MySaveToDBOnRow...) nur die betroffene Zeile speichern, sonst alle Änderungen der Tabelle</summary>
    Public Property MySaveCurrentRecordOnly As Boolean = False
    ''' <summary>
    ''' The three immediate-save options are all off by default, so edits stay pending until
    ''' SaveToDB is called.
    ''' </summary>
    Public Property MySaveToDBOnRowAdded As Boolean = False
    Public Property MySaveToDBOnRowChanged As Boolean = False
    Public Property MySaveToDBOnRowDeleted As Boolean = False
    ''' <summary>
    ''' Only additions and changes can ask for confirmation. Deletions saved by
    ''' MyDataTable_RowDeleted never ask.
    ''' </summary>
    Public Property MyAskBeforeAddRowModeID As AskBeforeAddChangeDeleteEnum = AskBeforeAddChangeDeleteEnum.clsDataMgr_AB_AskYesNo
    Public Property MyAskBeforeChangeRowModeID As AskBeforeAddChangeDeleteEnum = AskBeforeAddChangeDeleteEnum.clsDataMgr_AB_AskYesNo

    Public Property MyDataGridView As DataGridView
        Get
            Return _MyDataGridView
        End Get
        Set(value As DataGridView)
            _MyDataGridView = value
        End Set
    End Property

    ''' <summary>
    ''' The setter moves the RowChanged/RowDeleted handlers from the old table to the new one, so
    ''' only the current table triggers immediate saves.
    ''' </summary>
    Public Property MyDataTable As DataTable
        Get
            Return _MyDataTable
        End Get
        Set(value As DataTable)
            ' Without this detach, edits to the old table would still call SaveChanges, which
            ' always saves the current MyDataTable.
            If _MyDataTable IsNot Nothing Then
                RemoveHandler _MyDataTable.RowChanged, AddressOf MyDataTable_RowChanged
                RemoveHandler _MyDataTable.RowDeleted, AddressOf MyDataTable_RowDeleted
            End If
            _MyDataTable = value
            If _MyDataTable IsNot Nothing Then
                AddHandler _MyDataTable.RowChanged, AddressOf MyDataTable_RowChanged
                AddHandler _MyDataTable.RowDeleted, AddressOf MyDataTable_RowDeleted
                ' A fresh view is created on every assignment, so any RowFilter, RowStateFilter or
                ' Sort set before is lost and must be set again after SetData.
                MyDataView = New DataView(_MyDataTable)
                ' Only a BindingSource assigned before this point is rebound. One assigned later
                ' is not bound here. Setting the table to Nothing leaves MyDataView on the old
                ' view.
                If MyBndSrc IsNot Nothing Then MyBndSrc.DataSource = MyDataView
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Instanz mit der Datenbank-Verbindung initialisieren.
    ''' </summary>
    Public Sub Init(ByVal cnn As DbConnection)
        ' Only stores the connection. It is not opened here.
        Me.MyCnn = cnn
    End Sub

    ''' <summary>
    ''' Daten laden und den Manager darauf einstellen.
    ''' </summary>
    ''' <param name="strSelectOrTblName">SELECT-Anweisung oder Tabellenname, aus dem geladen wird (wenn dt nicht übergeben)</param>
    ''' <param name="strCrit">WHERE-Kriterium (ohne WHERE) zum Tabellennamen</param>
    ''' <param name="dt">bereits geladene Tabelle, die übernommen wird</param>
    ''' <param name="strTblName">Tabelle in der DB, in die gespeichert wird; leer: strSelectOrTblName, falls kein SELECT</param>
    ''' <param name="strPrimKeyFldName">Primary-Key-Feld; leer: aus der Tabelle bzw. der DB</param>
    ''' <param name="intSetDataTableColumnDftValMode">Übernahme der Default-Werte der DB-Spalten</param>
    ''' <param name="intInsertRecPrimKeyMode">Wertvergabe des Primary-Keys beim Einfügen</param>
    ''' <param name="intPermVal">Berechtigung für Einfügen, Ändern, Löschen</param>
    ''' <param name="blnBuildUpdInsDelCmd">gespeichert wird immer über clsDataSQLTools.SaveDataTableToDB; ohne Wirkung</param>
    ''' <returns>True, wenn die Daten geladen sind</returns>
    Public Function SetData(ByVal strSelectOrTblName As String,
                            Optional ByVal strCrit As String = "",
                            Optional ByVal dt As DataTable = Nothing,
                            Optional ByVal strTblName As String = "",
                            Optional ByVal strPrimKeyFldName As String = "",
                            Optional ByVal intSetDataTableColumnDftValMode As clsDataSQLTools.SetDataTableColumDftValModeEnum = clsDataSQLTools.SetDataTableColumDftValModeEnum.SetDBColulumnExprToExtendedProp,
                            Optional ByVal intInsertRecPrimKeyMode As clsDataSQLTools.PrimKeyFldValueGenModeEnum = clsDataSQLTools.PrimKeyFldValueGenModeEnum.NotDefined,
                            Optional ByVal intPermVal As clsEnums.PermValEnum = clsEnums.PermValEnum.permVal_ReadOnly,
                            Optional ByVal blnBuildUpdInsDelCmd As Boolean = False) As Boolean
        ' Every manager property is assigned only at the end. If any step throws, the error is
        ' shown, False is returned and the manager keeps its previous table and settings.
        Try
            ' Given "T1" with strCrit "X=1", strTblName becomes "T1" and the criterion is used.
            ' Given a text that IsSelectStatement accepts, strCrit is passed as "" and no save
            ' table is derived from it.
            Dim blnIsSelect As Boolean = clsDataSQLTools.IsSelectStatement(strSelectOrTblName)
            If String.IsNullOrEmpty(strTblName) AndAlso Not blnIsSelect Then strTblName = strSelectOrTblName
            If dt Is Nothing Then
                ' A connection is required only for loading. A table passed in as dt works without
                ' Init, but then no key lookup or column properties are taken from the database.
                If Me.MyCnn Is Nothing Then Throw New Exception("Keine Connection: zuerst Init aufrufen!")
                dt = clsDataSQLTools.GetDataTable(Me.MyCnn, strSelectOrTblName, If(blnIsSelect, "", strCrit), "", strTblName, Nothing, Nothing, Nothing, True)
                If dt Is Nothing Then Throw New Exception("Die Daten konnten nicht geladen werden: " & strSelectOrTblName)
            End If
            ' For a SELECT without strTblName, the loaded table's name is used. If that is empty
            ' too, MyTblName stays empty.
            If String.IsNullOrEmpty(strTblName) Then strTblName = dt.TableName
            If Not String.IsNullOrEmpty(strTblName) Then dt.TableName = strTblName

            If Not String.IsNullOrEmpty(strPrimKeyFldName) Then
                ' An explicit key name replaces the existing key unless that key is already
                ' exactly this one column, compared case-insensitively.
                If dt.PrimaryKey.Length <> 1 OrElse Not dt.PrimaryKey(0).ColumnName.Equals(strPrimKeyFldName, StringComparison.OrdinalIgnoreCase) Then
                    dt.PrimaryKey = New DataColumn() {dt.Columns(strPrimKeyFldName)}
                End If
            ElseIf dt.PrimaryKey.Length = 0 AndAlso Me.MyCnn IsNot Nothing Then
                clsDataSQLTools.SetDataTablePrimKey(Me.MyCnn, dt, strTblName)
            End If
            If dt.PrimaryKey.Length > 0 Then strPrimKeyFldName = dt.PrimaryKey(0).ColumnName

            ' With DontSet, the column defaults and extended properties are left as loaded.
            If Me.MyCnn IsNot Nothing AndAlso intSetDataTableColumnDftValMode <> clsDataSQLTools.SetDataTableColumDftValModeEnum.DontSet Then
                clsDataSQLTools.SetDataTableColumPropertiesOnDB(Me.MyCnn, dt, strTblName, intSetDataTableColumnDftValMode)
            End If

            Me.MyTblName = strTblName
            Me.MyPrimKeyFldName = strPrimKeyFldName
            Me.MyInsertRecPrimKeyMode = intInsertRecPrimKeyMode
            Me.MyPermVal = intPermVal
            ' Assigned last, so the setter attaches the handlers and builds the view on the
            ' finished table.
            Me.MyDataTable = dt
            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "SetData: " & strSelectOrTblName)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Filter, Zeilenstatus-Filter und Sortierung der DataView setzen; "$keepCurrent$" bzw. -1 lassen den aktuellen Wert.
    ''' </summary>
    Public Sub FilterAndSortDataView(Optional ByVal strFilter As String = conKeepCurrent,
                                     Optional ByVal intRowStateFilter As DataViewRowState = CType(-1, DataViewRowState),
                                     Optional ByVal strSort As String = conKeepCurrent)
        ' Builds a view lazily when MyDataView was cleared but a table exists.
        If Me.MyDataView Is Nothing Then
            If Me.MyDataTable Is Nothing Then Throw New Exception("Keine Daten: zuerst SetData aufrufen!")
            Me.MyDataView = New DataView(Me.MyDataTable)
        End If
        ' Nothing means "clear": an empty RowFilter shows every row, and an empty Sort removes the
        ' ordering.
        If strFilter Is Nothing Then strFilter = ""
        If strSort Is Nothing Then strSort = ""
        If Not strFilter.Equals(conKeepCurrent, StringComparison.OrdinalIgnoreCase) Then Me.MyDataView.RowFilter = strFilter
        ' -1 is used as "keep current". For example, FilterAndSortDataView(strSort:="Name")
        ' changes only the sort and leaves the filter and row-state filter as they are.
        If CInt(intRowStateFilter) <> -1 Then Me.MyDataView.RowStateFilter = intRowStateFilter
        If Not strSort.Equals(conKeepCurrent, StringComparison.OrdinalIgnoreCase) Then Me.MyDataView.Sort = strSort
    End Sub

    ''' <summary>
    ''' Kind-Tabelle in das DataSet der eigenen Tabelle laden, per Relation verbinden und einen Data-Manager dafür zurückgeben.
    ''' </summary>
    Public Function AddChildDataMgr(ByVal strChildTblName As String,
                                    ByVal strParentFldName As String,
                                    ByVal strChildFldName As String,
                                    Optional ByRef strDataMgrName As String = "",
                                    Optional ByRef strRelName As String = "$AutoName$",
                                    Optional ByVal blnCreateConstraints As Boolean = True,
                                    Optional ByVal intUpdRule As Rule = Rule.None,
                                    Optional ByVal intDelRule As Rule = Rule.None,
                                    Optional ByVal intAcceptRejectRule As AcceptRejectRule = AcceptRejectRule.None,
                                    Optional ByVal strPrimKeyFldName As String = "",
                                    Optional ByVal intSetDataTableColumnDftValMode As clsDataSQLTools.SetDataTableColumDftValModeEnum = clsDataSQLTools.SetDataTableColumDftValModeEnum.SetDBColulumnExprToExtendedProp,
                                    Optional ByVal intInsertRecPrimKeyMode As clsDataSQLTools.PrimKeyFldValueGenModeEnum = clsDataSQLTools.PrimKeyFldValueGenModeEnum.NotDefined,
                                    Optional ByVal intPermVal As clsEnums.PermValEnum = clsEnums.PermValEnum.permVal_ReadOnly,
                                    Optional ByVal blnBuildUpdInsDelCmd As Boolean = False) As clsDataMgr
        Try
            If Me.MyDataTable Is Nothing Then Throw New Exception("Keine Daten im Eltern-Data-Manager: zuerst SetData aufrufen!")
            ' The child is created with the caller's runtime type through Activator. A derived
            ' manager therefore needs a public parameterless constructor.
            Dim objChild As clsDataMgr = CType(Activator.CreateInstance(Me.GetType), clsDataMgr)
            objChild.Init(Me.MyCnn)
            ' The child loads its whole table, without a criterion, and saves to that same table
            ' name. SetData has already shown its own error when this returns Nothing.
            If Not objChild.SetData(strChildTblName, "", Nothing, strChildTblName, strPrimKeyFldName, intSetDataTableColumnDftValMode, intInsertRecPrimKeyMode, intPermVal, blnBuildUpdInsDelCmd) Then Return Nothing

            ' A DataRelation needs both tables in one DataSet. A parent table that has none gets a
            ' new DataSet here.
            Dim ds As DataSet = Me.MyDataTable.DataSet
            If ds Is Nothing Then
                ds = New DataSet
                ds.Tables.Add(Me.MyDataTable)
            End If
            ' Table names must be unique in a DataSet, so a table of the same name, for example
            ' from an earlier call, is removed first.
            If ds.Tables.Contains(objChild.MyDataTable.TableName) Then ds.Tables.Remove(objChild.MyDataTable.TableName)
            ds.Tables.Add(objChild.MyDataTable)

            ' For parent "Orders" and child "Items" the name is "Orders_Items". Because strRelName
            ' is ByRef, the caller receives the generated name.
            If String.IsNullOrEmpty(strRelName) OrElse strRelName = "$AutoName$" Then strRelName = Me.MyDataTable.TableName & "_" & strChildTblName
            ' With blnCreateConstraints, the relation adds a unique constraint on the parent
            ' column and a foreign key on the child column, so parent values must be unique.
            Dim rel As New DataRelation(strRelName, Me.MyDataTable.Columns(strParentFldName), objChild.MyDataTable.Columns(strChildFldName), blnCreateConstraints)
            ds.Relations.Add(rel)
            ' The rules are set after Add because the child key constraint exists only once the
            ' relation has been added. The Rule.None defaults mean parent updates and deletes are
            ' not cascaded to child rows.
            If blnCreateConstraints AndAlso rel.ChildKeyConstraint IsNot Nothing Then
                rel.ChildKeyConstraint.UpdateRule = intUpdRule
                rel.ChildKeyConstraint.DeleteRule = intDelRule
                rel.ChildKeyConstraint.AcceptRejectRule = intAcceptRejectRule
            End If
            ' The name is only handed back through the ByRef parameter. The child manager is not
            ' stored anywhere under it.
            If String.IsNullOrEmpty(strDataMgrName) Then strDataMgrName = strChildTblName
            Return objChild
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "AddChildDataMgr: " & strChildTblName)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Alle Änderungen der Tabelle in die Datenbank speichern (Löschen, Einfügen, Ändern), gemäß MyPermVal.
    ''' </summary>
    ''' <param name="blnEndEdit">True: laufende Bearbeitung in den Controls zuerst abschließen</param>
    ''' <returns>True, wenn alles gespeichert wurde</returns>
    Public Function SaveToDB(Optional ByVal blnEndEdit As Boolean = True) As Boolean
        Try
            If blnEndEdit Then
                ' Ending the edit first commits the current cell or row into the DataTable,
                ' otherwise it would be missing from the save. Committing can raise RowChanged, so
                ' with MySaveToDBOnRowChanged an immediate save may run before this one.
                If Me.MyDataGridView IsNot Nothing Then Me.MyDataGridView.EndEdit()
                If Me.MyBndSrc IsNot Nothing Then Me.MyBndSrc.EndEdit()
            End If
            ' Nothing means the whole table, with every action type.
            Return SaveChanges(Nothing)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Alle Änderungen seit dem Laden bzw. letzten Speichern verwerfen.
    ''' </summary>
    Public Sub RejectAllChanges()
        ' CancelEdit first drops the bound row's pending edit. RejectChanges then removes added
        ' rows, restores deleted ones and resets modified values.
        If Me.MyBndSrc IsNot Nothing Then Me.MyBndSrc.CancelEdit()
        If Me.MyDataTable IsNot Nothing Then Me.MyDataTable.RejectChanges()
    End Sub

    ''' <summary>
    ''' Speichert entweder nur die Zeile dr (ihre Aktion allein) oder alle Änderungen der Tabelle.
    ''' </summary>
    Private Function SaveChanges(ByVal dr As DataRow) As Boolean
        Dim blnError As Boolean = False
        Dim blnPermMissing As Boolean = False
        Dim strFilter As String = Nothing
        Dim actions() As clsDataSQLTools.DataActionEnum = Nothing
        ' This throws instead of returning False. SaveToDB catches and displays it, but from the
        ' row-event handlers it propagates to the code that changed the row.
        If Me.MyCnn Is Nothing OrElse Me.MyDataTable Is Nothing Then Throw New Exception("Keine Connection oder keine Daten!")
        If dr IsNot Nothing Then
            ' In single-row mode, only the action that matches the row state is run. Unchanged or
            ' detached rows have nothing to save, and the function returns True.
            Select Case dr.RowState
                Case DataRowState.Added : actions = {clsDataSQLTools.DataActionEnum.Insert}
                Case DataRowState.Modified : actions = {clsDataSQLTools.DataActionEnum.Update}
                Case DataRowState.Deleted : actions = {clsDataSQLTools.DataActionEnum.Delete}
                Case Else : Return True
            End Select
            ' The Current version of a deleted row cannot be read, so its key comes from the
            ' Original version.
            Dim objKey As Object = If(dr.RowState = DataRowState.Deleted, dr(Me.MyPrimKeyFldName, DataRowVersion.Original), dr(Me.MyPrimKeyFldName))
            ' For a modified row with key 7 in column ID, the filter is "[ID] = 7" and the action
            ' is {Update}, so only that row is written.
            strFilter = "[" & Me.MyPrimKeyFldName & "] = " & DataViewFilterValue(objKey)
        End If
        ' The guard is cleared in Finally, so a failed save does not leave immediate saving
        ' switched off.
        _blnSavingRow = True
        Try
            clsDataSQLTools.SaveDataTableToDB(Me.MyCnn, Me.MyDataTable, Me.MyPermVal, Me.MyTblName, Me.MyPrimKeyFldName, Me.MyInsertRecPrimKeyMode,
                                              blnError:=blnError, blnPermMissing:=blnPermMissing, intDataActionExecOrder:=actions,
                                              strInsertFilter:=strFilter, strUpdateFilter:=strFilter, strDeleteFilter:=strFilter)
        Finally
            _blnSavingRow = False
        End Try
        ' True only when SaveDataTableToDB reported neither an error nor a missing permission.
        Return Not blnError AndAlso Not blnPermMissing
    End Function

    ''' <summary>
    ''' Wert als Literal für einen DataView-/Select-Filter.
    ''' </summary>
    Private Shared Function DataViewFilterValue(ByVal objVal As Object) As String
        ' Text is quoted with apostrophes doubled, so O'Neil becomes 'O''Neil'. Dates use the
        ' #MM/dd/yyyy HH:mm:ss# form in invariant culture. Numbers use the invariant decimal
        ' point, so 1,5 becomes 1.5. Other types such as Guid are wrapped in CONVERT with their
        ' full type name.
        Select Case Type.GetTypeCode(objVal.GetType)
            Case TypeCode.String, TypeCode.Char
                Return "'" & objVal.ToString.Replace("'", "''") & "'"
            Case TypeCode.DateTime
                Return "#" & CDate(objVal).ToString("MM/dd/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "#"
            Case TypeCode.Object
                Return "CONVERT('" & objVal.ToString & "', '" & objVal.GetType.FullName & "')"
            Case Else
                Return Convert.ToString(objVal, Globalization.CultureInfo.InvariantCulture)
        End Select
    End Function

    Private Function AskBeforeSave(ByVal intMode As AskBeforeAddChangeDeleteEnum, ByVal strAction As String) As Boolean
        If intMode = AskBeforeAddChangeDeleteEnum.clsDataMgr_AB_NoQuestion Then Return True
        Return MsgBox("Datensatz " & strAction & " speichern?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Speichern") = MsgBoxResult.Yes
    End Function

    ''' <summary>
    ''' Only Add and Change actions can trigger a save. Commit, which AcceptChanges raises, and the
    ''' other actions return here.
    ''' </summary>
    Private Sub MyDataTable_RowChanged(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
        If _blnSavingRow Then Return
        Select Case e.Action
            Case DataRowAction.Add
                ' The option is checked before asking, so no question appears while immediate
                ' saving is off.
                If Not Me.MySaveToDBOnRowAdded OrElse Not AskBeforeSave(Me.MyAskBeforeAddRowModeID, "(neu)") Then Return
            Case DataRowAction.Change
                If Not Me.MySaveToDBOnRowChanged OrElse Not AskBeforeSave(Me.MyAskBeforeChangeRowModeID, "(geändert)") Then Return
            Case Else
                Return
        End Select
        ' With MySaveCurrentRecordOnly False, every pending change in the table is saved, not just
        ' this row.
        SaveChanges(If(Me.MySaveCurrentRecordOnly, e.Row, Nothing))
    End Sub

    ''' <summary>
    ''' RowDeleted is raised after the row is marked Deleted, so SaveChanges sees that state and
    ''' uses the original key. A row deleted before it was ever saved is detached, and single-row
    ''' mode then saves nothing.
    ''' </summary>
    Private Sub MyDataTable_RowDeleted(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
        If _blnSavingRow OrElse Not Me.MySaveToDBOnRowDeleted Then Return
        SaveChanges(If(Me.MySaveCurrentRecordOnly, e.Row, Nothing))
    End Sub

End Class
