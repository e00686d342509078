' Shared helpers that open data in grid forms for viewing and that list a data set's relation
' names. Both grid helpers fall back to the data's own name when the window title is empty, then
' hand the data to the form.
Option Strict On
Option Explicit On 

Imports System
Imports System.Data
Imports System.Windows.Forms
Imports TeldaRix

Public Class clsTools

    Public Shared Sub ShowDataSetInGrid(ByVal ds As DataSet, _
                                        ByVal strMainViewDataTableName As String, _
                                        ByVal strMS_or_DX As String, _
                                        Optional ByVal strWindowTitle As String = "", _
                                        Optional ByVal blnShow As Boolean = True _
                                        )

        ' The selector is compared in upper case, so "ms" and "MS" both pick the first branch; any
        ' value other than MS or DX does nothing.
        Select Case strMS_or_DX.ToUpper
            Case "MS"

                Dim frmToShow As New frmShowDataSetMSGrid
                If strWindowTitle.Length = 0 Then
                    strWindowTitle = ds.DataSetName
                End If
                frmToShow.Text = strWindowTitle
                frmToShow.LoadDataSet(ds, strMainViewDataTableName, blnShow)

            Case "DX"

                ' The DX choice only shows a message and opens no form.
                MsgBox("DX-Grid zunächst aus dem Project wieder ausgeschlossen")

        End Select

    End Sub

    Public Shared Sub ShowDataTableInGrid(ByVal dt As DataTable, _
                                          Optional ByVal strWindowTitle As String = "", _
                                          Optional ByVal blnShow As Boolean = True _
                                         )

        Dim frmToShow As New TeldaRix.frmDataViewer
        If strWindowTitle.Length = 0 Then
            strWindowTitle = dt.TableName
        End If
        frmToShow.Text = strWindowTitle
        ' The table is handed to the viewer in read-only mode.
        frmToShow.SetDataGridDataSource(dt, TeldaRix.clsEnums.ShowFormMode.ReadOnly)

    End Sub

    Public Shared Function ListDataSetRelationNames(ByVal ds As DataSet) As String

        Dim strList As String = ""

        ' Each name is followed by a CR-LF pair, so relations A and B give "A", CR-LF, "B", CR-LF;
        ' a data set without relations yields an empty string.
        For Each dRel As DataRelation In ds.Relations
            strList &= dRel.RelationName & vbCrLf
        Next

        Return strList

    End Function

End Class
