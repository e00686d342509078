' A Windows Forms grid editor that works through a data manager object held in DataMgr. Sorting
' and filtering here only set the Sort and Filter strings of that manager's BindingSource, while
' the New, Delete, Save and Reject buttons pass straight to the manager. The toolbar and
' context-menu handlers read the column of the grid's current cell and call the public sort and
' filter methods. Handler errors are shown through clsErrHandler instead of being raised to the
' caller.
Imports System.Data
Imports System.ComponentModel
Imports System.Windows.Forms
Imports TeldaRix.clsDataGrid
''' <summary>Simple Froza for grid vieweing ands sorting. Also provides filter and sort-expression functionality as well as reject all changes what was done to the grig</summary>
<ComClass(), _
 System.Runtime.InteropServices.ComVisible(True)> _
Public Class frmDataGridEditorBasic
    ''' <summary>
    ''' Created at construction, so DataMgr, MyDataTable and MyBndSrc have a manager to read from
    ''' until the setter replaces it.
    ''' </summary>
    Private _DataMgr As New clsDataMgrUI

    ''' <summary>
    ''' MyDataTable, MyBndSrc and every button handler read this field on each call, so assigning a
    ''' new manager redirects them all.
    ''' </summary>
    Public Property DataMgr As TeldaRix.clsDataMgrUI
        Get
            Return _DataMgr
        End Get
        Set(value As TeldaRix.clsDataMgrUI)
            _DataMgr = value
        End Set
    End Property
    Public ReadOnly Property MyDataTable As DataTable
        Get
            Return _DataMgr.MyDataTable
        End Get
    End Property
    Public ReadOnly Property MyBndSrc As BindingSource
        Get
            Return _DataMgr.MyBndSrc
        End Get
    End Property

    ''' <summary>
    ''' The default style goes on before the base OnLoad raises the Load event, so Load handlers
    ''' already see the styled grid.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        ApplyDefaultCellStyle(Me.dgvMyGrid, DataGridViewCellStyleEnum.Standard, "", -1.0F)
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' The column name and direction are joined as given. For example, SortOnColumn("Price",
    ''' "DESC") sets Sort to "Price DESC".
    ''' </summary>
    Public Sub SortOnColumn(strColName As String, Optional strDirection As String = "ASC")
        _DataMgr.MyBndSrc.Sort = strColName & " " & strDirection
        Me.dgvMyGrid.Refresh()
    End Sub
    Public Sub SortOnExpression(strSortExpression As String)
        _DataMgr.MyBndSrc.Sort = strSortExpression
        Me.dgvMyGrid.Refresh()
    End Sub

    Public Sub FilterOnExpression(strFilterExpression As String)
        ' This replaces any earlier filter instead of adding to it. FilterRemove clears it by
        ' assigning an empty string.
        _DataMgr.MyBndSrc.Filter = strFilterExpression
    End Sub
    Public Sub FilterRemove()
        _DataMgr.MyBndSrc.Filter = ""
    End Sub
    ''' <summary>
    ''' A bad column name makes Columns(strColName) return Nothing. The assignment then throws, and
    ''' the error is shown instead of raised.
    ''' </summary>
    Public Sub SetColumnDefaultValue(strColName As String, objDftValue As Object)
        Try
            Me.MyDataTable.Columns(strColName).DefaultValue = objDftValue
        Catch ex As Exception
            Dim E = ex
            clsErrHandler.DisplayError(E)
        End Try
    End Sub
    ''' <summary>
    ''' Hidden from COM because its Nullable parameters cannot pass through COM.
    ''' EnableDataActionButtonsCOM is the COM form.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)> _
    Public Sub EnableDataActionButtons(Optional ByVal blnNew As Boolean? = Nothing, Optional ByVal blnSave As Boolean? = Nothing, Optional ByVal blnDelete As Boolean? = Nothing, Optional ByVal blnCancel As Boolean? = Nothing)
        ' Only buttons given a value change. For example, EnableDataActionButtons(blnSave:=False)
        ' disables Save and leaves the other three as they were.
        If (blnNew.HasValue) Then btnNewRecord.Enabled = blnNew
        If (blnSave.HasValue) Then btnSaveToDatabase.Enabled = blnSave
        If (blnDelete.HasValue) Then btnDeleteRecord.Enabled = blnDelete
        If (blnCancel.HasValue) Then btnRejectAllChanges.Enabled = blnCancel
    End Sub
    ''' <summary>
    ''' Every button is set, so any argument left out disables its button.
    ''' </summary>
    Public Sub EnableDataActionButtonsCOM(Optional ByVal blnNew As Boolean = False, Optional ByVal blnSave As Boolean = False, Optional ByVal blnDelete As Boolean = False, Optional ByVal blnCancel As Boolean = False)
        btnNewRecord.Enabled = blnNew
        btnSaveToDatabase.Enabled = blnSave
        btnDeleteRecord.Enabled = blnDelete
        btnRejectAllChanges.Enabled = blnCancel
    End Sub
    Private Sub btnNewRecord_Click(sender As System.Object, e As System.EventArgs) Handles btnNewRecord.Click
        Me.DataMgr.NewRecord()
    End Sub

    Private Sub btnDeleteRecord_Click(sender As System.Object, e As System.EventArgs) Handles btnDeleteRecord.Click
        Me.DataMgr.DeleteRecord(Nothing, -1)
    End Sub

    Private Sub btnSaveToDatabase_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveToDatabase.Click
        Me.DataMgr.SaveToDB(True)
    End Sub

    Private Sub btnRejectAllChanges_Click(sender As System.Object, e As System.EventArgs) Handles btnRejectAllChanges.Click
        Me.DataMgr.RejectAllChanges()
    End Sub

    ''' <summary>
    ''' One handler serves both the toolbar item and the context-menu item. An error, such as having
    ''' no current cell, is shown instead of raised.
    ''' </summary>
    Private Sub dgvContextMenu_SortAsc_Click(sender As Object, e As EventArgs) Handles ToolStrip1_SortAsc.Click, dgvContextMenu_SortAsc.Click
        Try
            Dim col As DataGridViewColumn = clsDataGrid.GetCurrentColumnByCurrentCell(dgvMyGrid)
            Me.SortOnColumn(col.Name, "ASC")
        Catch ex As Exception
            Dim exErr = ex
            clsErrHandler.DisplayError(exErr)
        End Try
    End Sub
    Private Sub dgvContextMenu_SortDesc_Click(sender As Object, e As EventArgs) Handles ToolStrip1_SortDesc.Click, dgvContextMenu_SortDesc.Click
        Try
            Dim col As DataGridViewColumn = clsDataGrid.GetCurrentColumnByCurrentCell(dgvMyGrid)
            Me.SortOnColumn(col.Name, "DESC")
        Catch ex As Exception
            Dim exErr = ex
            clsErrHandler.DisplayError(exErr)
        End Try
    End Sub
    Private Sub dgvContextMenu_FilterRemove_Click(sender As Object, e As EventArgs) Handles ToolStrip1_FilterRemove.Click, dgvContextMenu_FilterRemove.Click
        Me.FilterRemove()
    End Sub

    Private Sub dgvContextMenu_FilterCurCellValue_Click(sender As Object, e As EventArgs) Handles ToolStrip1_FilerCurCellValue.Click, dgvContextMenu_FilterCurCellValue.Click
        Try
            Dim curCell As DataGridViewCell
            Dim strOperator As String
            curCell = dgvMyGrid.CurrentCell
            ' A DBNull cell value takes the IS operator instead of =, because = does not match
            ' nulls in a filter expression.
            strOperator = IIf(DBNull.Value.Equals(curCell.Value), " IS ", " = ")
            ' The new condition is ANDed onto the current filter, so each click narrows the rows
            ' further until FilterRemove clears it.
            Me.FilterOnExpression(clsDataSQLTools.AppendSQLCrit(_DataMgr.MyBndSrc.Filter, clsDataGrid.GetCurrentColumnByCurrentCell(dgvMyGrid).Name & strOperator & clsDataSQLTools.CreateSQLWhereForm(curCell.Value, clsDataSQLTools.DBSysEnum.MSDotNetDataSet, Type.GetTypeCode(curCell.ValueType)), clsDataSQLTools.sqlANDorOREnum.sqlAND, True, True))
        Catch ex As Exception
            Dim exErr = ex
            clsErrHandler.DisplayError(exErr)
        End Try
    End Sub

    Private Sub ToolStrip1_Close_Click(sender As Object, e As EventArgs) Handles ToolStrip1_Close.Click
        Me.Close()
    End Sub

End Class
