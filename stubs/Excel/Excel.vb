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
    Public Property ScreenUpdating As Boolean = True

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

    Public ReadOnly Property Count As Integer
        Get
            Return _List.Count
        End Get
    End Property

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
    Private _FullName As String = ""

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

    Public ReadOnly Property Sheets As Sheets
        Get
            Return _Sheets
        End Get
    End Property

    Public ReadOnly Property ActiveSheet As Worksheet
        Get
            Return New Worksheet(_Wb.Worksheet(1))
        End Get
    End Property

    Public ReadOnly Property FullName As String
        Get
            Return _FullName
        End Get
    End Property

    ' FileFormat and the further arguments of Excel's SaveAs are taken and not used: the file is
    ' always written in the Open XML format.
    Public Sub SaveAs(Filename As String, Optional FileFormat As Object = Nothing)
        _Wb.SaveAs(Filename)
        _FullName = Filename
    End Sub

    Public Sub Save()
        _Wb.Save()
    End Sub

    Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing)
        If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then
            If Filename IsNot Nothing Then SaveAs(CStr(Filename)) Else Save()
        End If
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

    ' Excel counts sheets from 1; a string picks the sheet by its name.
    Default Public ReadOnly Property Item(Index As Object) As Worksheet
        Get
            If TypeOf Index Is String Then Return New Worksheet(_Wb.Worksheet(CStr(Index)))
            Return New Worksheet(_Wb.Worksheet(CInt(Index)))
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _Wb.Worksheets.Count
        End Get
    End Property
End Class

<ComVisible(True)>
Public Class Worksheet
    Private ReadOnly _Ws As IXLWorksheet

    Friend Sub New(ws As IXLWorksheet)
        _Ws = ws
    End Sub

    Public Property Name As String
        Get
            Return _Ws.Name
        End Get
        Set(value As String)
            _Ws.Name = value
        End Set
    End Property

    ' Cells(row, column) as Excel's late-bound callers write it.
    Public ReadOnly Property Cells(Row As Object, Column As Object) As Range
        Get
            Return New Range(_Ws.Cell(CInt(Row), CInt(Column)).AsRange)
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

    ' A single cell takes and gives its value; DBNull and Nothing leave the cell empty.
    Public Property Value As Object
        Get
            Return _Rng.FirstCell.Value
        End Get
        Set(v As Object)
            Dim c = _Rng.FirstCell
            If v Is Nothing OrElse TypeOf v Is DBNull Then
                c.Clear(XLClearOptions.Contents)
            Else
                c.Value = v
            End If
        End Set
    End Property

    Public Sub AutoFit()
        If _Rng IsNot Nothing Then _Rng.Worksheet.Columns().AdjustToContents()
    End Sub
End Class
