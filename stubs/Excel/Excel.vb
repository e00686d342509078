' Stand-in for Microsoft Excel (a host program that cannot be had here), automated late-bound by
' TeldaRix.clsExcel through CreateObject("Excel.Application"). Mono's CreateObject finds this
' class by its ProgId when ExcelStandIn.dll sits beside the program. It shows no window; each
' workbook is kept in memory and written as a real .xlsx file with ClosedXML.
' Only the members that clsExcel calls are here.
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

<ComVisible(True), ProgId("Excel.Application")>
Public Class Application
    Private ReadOnly _Workbooks As New Workbooks

    Public Property Visible As Boolean
    Public Property DisplayAlerts As Boolean = True

    Public ReadOnly Property Workbooks As Workbooks
        Get
            Return _Workbooks
        End Get
    End Property

    Public Sub Quit()
        _Workbooks.CloseAll()
    End Sub
End Class

<ComVisible(True)>
Public Class Workbooks
    Private ReadOnly _List As New List(Of Workbook)

    Public Function Add() As Workbook
        Dim wb As New Workbook(Me)
        _List.Add(wb)
        Return wb
    End Function

    Friend Sub Remove(wb As Workbook)
        _List.Remove(wb)
    End Sub

    Friend Sub CloseAll()
        For Each wb In _List.ToArray
            wb.Close(False)
        Next
    End Sub
End Class

<ComVisible(True)>
Public Class Workbook
    Private ReadOnly _Parent As Workbooks
    Private ReadOnly _Wb As New XLWorkbook
    Private ReadOnly _Sheets As Sheets

    Friend Sub New(parent As Workbooks)
        _Parent = parent
        _Sheets = New Sheets(_Wb)
        _Wb.Worksheets.Add("Sheet1")
    End Sub

    Public ReadOnly Property Worksheets As Sheets
        Get
            Return _Sheets
        End Get
    End Property

    ' The file is always written in the Open XML format.
    Public Sub SaveAs(Filename As String)
        _Wb.SaveAs(Filename)
    End Sub

    ' Changes since the last SaveAs are kept only with SaveChanges = True.
    Public Sub Close(Optional SaveChanges As Boolean = False)
        If SaveChanges Then _Wb.Save()
        _Wb.Dispose()
        _Parent.Remove(Me)
    End Sub
End Class

<ComVisible(True)>
Public Class Sheets
    Private ReadOnly _Wb As XLWorkbook

    Friend Sub New(wb As XLWorkbook)
        _Wb = wb
    End Sub

    ' Excel counts sheets from 1.
    Default Public ReadOnly Property Item(Index As Integer) As Worksheet
        Get
            Return New Worksheet(_Wb.Worksheet(Index))
        End Get
    End Property
End Class

<ComVisible(True)>
Public Class Worksheet
    Private ReadOnly _Ws As IXLWorksheet

    Friend Sub New(ws As IXLWorksheet)
        _Ws = ws
    End Sub

    Public WriteOnly Property Name As String
        Set(value As String)
            _Ws.Name = value
        End Set
    End Property

    ' Cells(row, column) as Excel's late-bound callers write it.
    Public ReadOnly Property Cells(Row As Integer, Column As Integer) As Range
        Get
            Return New Range(_Ws.Cell(Row, Column).AsRange)
        End Get
    End Property

    Public ReadOnly Property Columns As Range
        Get
            Return New Range(_Ws.RangeUsed)
        End Get
    End Property
End Class

<ComVisible(True)>
Public Class Range
    Private ReadOnly _Rng As IXLRange

    Friend Sub New(rng As IXLRange)
        _Rng = rng
    End Sub

    ' A single cell takes its value; DBNull and Nothing leave the cell empty.
    Public WriteOnly Property Value As Object
        Set(v As Object)
            Dim c = _Rng.FirstCell
            If v Is Nothing OrElse TypeOf v Is DBNull Then
                c.Clear(XLClearOptions.Contents)
            Else
                c.Value = v
            End If
        End Set
    End Property

    ' Columns.AutoFit: every used column is fitted to its contents.
    Public Sub AutoFit()
        If _Rng IsNot Nothing Then _Rng.Worksheet.Columns().AdjustToContents()
    End Sub
End Class
