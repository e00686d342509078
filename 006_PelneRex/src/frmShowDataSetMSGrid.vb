Imports System.Data.SqlClient

Public Class frmShowDataSetMSGrid
    ''' <summary>Erzeugt ein privates Dataset um manipulierter Daten im nachhinein anzeigen zu können.
    ''' Verwendungszweck z.b. wenn Filter gesetzt fehlerhafte Import-Daten vorhanden sind, oä.</summary>
    Private _ds As DataSet = Nothing
    Private _strCurMasterTblName As String = ""
    Private _strCurMasterPKColName As String = ""
    Private _strCurChildTblName As String = ""
    Private _strCurChildFKColName As String = ""
    ''' <summary>
    ''' Fills the main-table list before selecting the given table, so the selection can find its
    ''' entry. Pass blnShow = False to load without showing the form.
    ''' </summary>
    Public Sub LoadDataSet(ds As DataSet, strMainViewDataTableName As String, Optional blnShow As Boolean = True)
        _ds = ds
        LoadTablesToMainTablesCbo()
        cboSelectMainTable.SelectedItem = strMainViewDataTableName
        If blnShow Then Me.Show()
    End Sub
    Sub SetGridDataMember(dgv As DataGridView, strTblName As String)
        If String.IsNullOrEmpty(strTblName) Then
            dgv.DataSource = Nothing
            dgv.DataMember = Nothing
        Else
            dgv.DataSource = _ds
            'Antmark. "" nicht entfernen, wird benötigt noch wenn DataMember = strTblName !
            dgv.DataMember = ""
            dgv.DataMember = strTblName
            dgv.AutoResizeColumns()
        End If
    End Sub
    Private Sub cboSelectMainTable_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSelectMainTable.SelectedIndexChanged
        _strCurMasterTblName = CStr(cboSelectMainTable.SelectedItem)
        ' The empty entry leaves the master grid bound to the table shown before.
        If _strCurMasterTblName = "" Then Exit Sub
        ' Only the first key column is highlighted and used for matching; a table without a
        ' primary key is shown with no highlight.
        _strCurMasterPKColName = If(_ds.Tables(_strCurMasterTblName).PrimaryKey.Length > 0, _ds.Tables(_strCurMasterTblName).PrimaryKey(0).ColumnName, "")
        SetGridDataMember(dgvMaster, _strCurMasterTblName)
        dgvMaster.EnableHeadersVisualStyles = False
        If _strCurMasterPKColName <> "" Then dgvMaster.Columns(_strCurMasterPKColName).HeaderCell.Style.BackColor = Color.Orange
        LoadTablesToChildTablesCbo(_strCurMasterTblName)
        ' Resets the child selection to the empty entry after the list has been rebuilt.
        cboSelectChildTable.SelectedItem = ""
    End Sub

    Private Sub cboSelectChildTable_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSelectChildTable.SelectedIndexChanged
        If cboSelectChildTable.SelectedItem.ToString.Contains(".") Then
            ' Part 0 is the child table and part 1 is its FK column, as built in
            ' LoadTablesToChildTablesCbo.
            _strCurChildTblName = Split(CStr(cboSelectChildTable.SelectedItem), ".")(0)
            _strCurChildFKColName = Split(CStr(cboSelectChildTable.SelectedItem), ".")(1)
        Else
            _strCurChildTblName = ""
            _strCurChildFKColName = ""
        End If
        SetGridDataMember(dgvChild, _strCurChildTblName)
        'FKReferenz-SpaltenHeader der ChildTable farblich abheben in orange
        If _strCurChildTblName.Length > 0 Then
            dgvChild.EnableHeadersVisualStyles = False
            dgvChild.Columns(_strCurChildFKColName).HeaderCell.Style.BackColor = Color.Orange
        End If
    End Sub

    Public Sub LoadTablesToChildTablesCbo(strMasterTblName As String)
        Dim rl As DataRelation
        Dim collStrChildTables As New List(Of String)
        '<none> hinzufügen um alle Daten zu sehen.
        collStrChildTables.Add("")
        For Each rl In _ds.Relations
            If rl.ParentTable.TableName.Equals(strMasterTblName, StringComparison.OrdinalIgnoreCase) Then
                ' Entries have the form "ChildTable.FKColumn". Only the first child column of each
                ' relation is kept.
                collStrChildTables.Add(rl.ChildTable.TableName & "." & rl.ChildColumns(0).ColumnName)
            End If
        Next
        ' An empty string sorts before every other name, so the "" entry stays first after
        ' sorting.
        collStrChildTables.Sort()
        cboSelectChildTable.DataSource = collStrChildTables
    End Sub
    Public Sub LoadTablesToMainTablesCbo()
        Dim collStrMainTables As New List(Of String)
        '<none> hinzufügen (muss leider an byte 0 stehen)
        collStrMainTables.Add("")
        For Each dt As DataTable In _ds.Tables
            'Erst die Master-Tables aus dem PK_Table
            collStrMainTables.Add(dt.TableName)
        Next
        ' As with the child list, "" sorts to the front and remains the first entry.
        collStrMainTables.Sort()
        cboSelectMainTable.DataSource = collStrMainTables
        'Muss hier so gelöst werden um auf den init-zustand "" zu setzen.
        cboSelectMainTable.SelectedItem = ""
    End Sub
    Private Sub dgvMaster_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvMaster.RowEnter
        'Wenn kein Grid-Member oder leeres Grid: Abbruch
        If dgvChild.Rows.Count = 0 Then Exit Sub
        If cboSelectChildTable.SelectedItem = "" Then
            MsgBox("Bitte zuerst eine ChildTable auswählen.")
            Exit Sub
        End If
        Dim dt As DataTable
        Dim tmpPKColName As String
        Dim tmpPK_Value As Object
        dt = _ds.Tables(dgvMaster.DataMember)
        'Nur einen PK - Fall implementieren, also 1-Master <-> n Child
        If dt.PrimaryKey.Length = 0 Then Exit Sub
        tmpPKColName = dt.PrimaryKey(0).ColumnName
        tmpPK_Value = dgvMaster.Rows(e.RowIndex).Cells(tmpPKColName).Value
        For Each dgvr As DataGridViewRow In dgvChild.Rows
            If Not dgvr.IsNewRow Then
                ' Object.Equals on boxed values matches only when both type and value agree, so
                ' the FK and PK columns need the same data type.
                If dgvr.Cells(_strCurChildFKColName).Value.Equals(tmpPK_Value) Then
                    dgvr.Cells(_strCurChildFKColName).Style.BackColor = Color.Orange
                Else
                    ' Clears the cell's own colour so it inherits the row's, which removes the
                    ' orange set by an earlier master row.
                    dgvr.Cells(_strCurChildFKColName).Style.BackColor = Color.Empty
                End If
            End If
        Next
    End Sub
End Class
