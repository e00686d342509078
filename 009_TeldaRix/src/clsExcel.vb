''' <summary>
''' Excel-Automatisierung, spät gebunden über CreateObject("Excel.Application").
''' </summary>
<Runtime.InteropServices.ComVisible(True)>
Public Class clsExcel

    ''' <summary>
    ''' Neues Excel-Application-Objekt oder Nothing, wenn Excel nicht verfügbar ist.
    ''' </summary>
    Public Function GetExcelAppl() As Object
        Try
            Return CreateObject("Excel.Application")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' wie GetExcelAppl
    ''' </summary>
    Public Function GetExcelApplObj() As Object
        Return GetExcelAppl()
    End Function

    ''' <summary>
    ''' Schreibt die DataTable in eine neue Arbeitsmappe (Zeile 1: Spaltennamen, ab Zeile 2: Werte) und speichert sie unter strFileFullPath.
    ''' Mit blnShow bleibt die Mappe offen und Excel wird sichtbar, sonst wird die Mappe geschlossen.
    ''' </summary>
    ''' <param name="objExcelAppl">Excel-Application-Objekt; Nothing: wird hier erstellt (und ohne blnShow wieder beendet)</param>
    ''' <returns>True bei Erfolg</returns>
    Public Function ExportDataTable2Excel(ByVal dt As DataTable, ByVal strFileFullPath As String, Optional ByVal blnShow As Boolean = False, Optional ByVal objExcelAppl As Object = Nothing) As Boolean
        Dim blnOwnAppl As Boolean = False
        Try
            If objExcelAppl Is Nothing Then
                objExcelAppl = GetExcelAppl()
                If objExcelAppl Is Nothing Then Throw New Exception("Excel ist auf diesem Computer nicht verfügbar.")
                blnOwnAppl = True
            End If
            objExcelAppl.DisplayAlerts = False
            Dim wb As Object = objExcelAppl.Workbooks.Add()
            Dim ws As Object = wb.Worksheets(1)
            If Not String.IsNullOrEmpty(dt.TableName) Then ws.Name = Left(dt.TableName, 31)

            For c As Integer = 0 To dt.Columns.Count - 1
                ws.Cells(1, c + 1).Value = dt.Columns(c).ColumnName
            Next
            Dim r As Integer = 2
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Deleted Then Continue For
                For c As Integer = 0 To dt.Columns.Count - 1
                    Dim objVal As Object = dr(c)
                    If objVal IsNot DBNull.Value AndAlso Not (objVal.GetType.IsPrimitive OrElse TypeOf objVal Is String OrElse TypeOf objVal Is Decimal OrElse TypeOf objVal Is Date) Then
                        objVal = objVal.ToString
                    End If
                    ws.Cells(r, c + 1).Value = objVal
                Next
                r += 1
            Next
            ws.Columns.AutoFit()

            wb.SaveAs(strFileFullPath)
            If blnShow Then
                objExcelAppl.Visible = True
            Else
                wb.Close(False)
                If blnOwnAppl Then objExcelAppl.Quit()
            End If
            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, strFileFullPath)
            Return False
        End Try
    End Function

End Class
