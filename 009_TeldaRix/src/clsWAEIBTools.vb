' Builds an HTML summary of one customer's newest answers from one or more CSV exports of web
' forms and opens it in the default viewer. ShowGoogleWebFormContent reads each listed file twice:
' first for its heading row, which fills the list of column names shown at the end of the page,
' then with named columns to find the customer's rows by timestamp. DataRowAsKeyValueTable turns
' the newest matching row into Key/Value rows. These per-file tables go into one array slot per
' file name, are merged with a separator row before each, and are rendered through an HTML
' template into a temporary file.
Imports TeldaRix.clsErrHandler
Imports TeldaRix.clsDataSQLTools
Imports TeldaRix.clsString
Imports TeldaRix.clsHTML

''' <summary>
''' VB.NET Klasse zum Anzeigen von Inhalten aus CSV-Exporten von Google-Formularen
''' </summary>
''' <remarks></remarks>
<ComClass()>
Public Class clsWAEIBTools

    ''' <summary>
    ''' Zeigt für eine Kundennummer die jeweils neueste Zeile aus einer oder mehreren CSV-Dateien (Google-Formular-Export) als HTML-Seite an.
    ''' </summary>
    ''' <param name="intGPID">die Kundennummer</param>
    ''' <param name="strCSVFolderFullPath">der Folder in dem die CSV-Files liegen</param>
    ''' <param name="strFileNameList">eine Semikolon-getrennte Auflistung der einzigen oder mehreren Filenamen</param>
    ''' <remarks></remarks>
    Public Sub ShowGoogleWebFormContent(ByVal intGPID As Integer, ByVal strCSVFolderFullPath As String, ByVal strFileNameList As String)
        Try
            Dim dtGoogleContent As DataTable = Nothing
            Dim objClsCSV As New clsCSV
            Dim strFullName As String
            Dim objLstFileNames As New List(Of String)
            Dim strFileName As String
            Dim objLstFileInfo As New List(Of String)
            objLstFileNames = ValueListStringToList(strFileNameList, ";", True, False, False)
            ' If the list is empty, the upper bound is -1 and VB creates a zero-length array, so
            ' both loops are skipped and the page shows "no data".
            Dim objLstDataTable(objLstFileNames.Count - 1) As DataTable 'legt ein Array von DataTables mit einem Element je Datei an.
            Dim idx As Integer = -1 '-1 aufgrund von inkrement und erster Datensatz mit idx = 0.                
            For Each strFileName In objLstFileNames
                idx += 1
                strFullName = System.IO.Path.Combine(strCSVFolderFullPath, strFileName)
                If Not System.IO.File.Exists(strFullName) Then
                    MsgBox("Datei" & vbCrLf & strFullName & vbCrLf & "nicht verfügbar.")
                    ' The slot for a missing file stays Nothing, and the merge loop skips it.
                    Continue For
                End If
                'hier wird genau eine Datei in eine DataTable gelesen
                dtGoogleContent = objClsCSV.GetCsvFileAsDataTable(strFullName, , , , )
                objLstFileInfo.Add("Spalten von: " & System.Net.WebUtility.HtmlEncode(strFileName))
                objLstFileInfo.Add("++++++++++++++++++++++++++++++++++++++++++++++++++++")                
                For Each dc As DataColumn In dtGoogleContent.Columns
                    ' In this first read, row 0 holds the file's heading line. The headings are
                    ' HTML-encoded because they are inserted into the page unescaped. An empty
                    ' file has no row 0, so the lookup throws and the exception handler at the end
                    ' takes over.
                    objLstFileInfo.Add(System.Net.WebUtility.HtmlEncode(CStr(dtGoogleContent.Rows(0)(dc.Ordinal))))
                Next
                objLstFileInfo.Add("&nbsp;")

                ' In the second read the columns can be found by name, for example "Zeitstempel"
                ' and "[(#1) Kunden-Nr]".
                dtGoogleContent = objClsCSV.GetCsvFileAsDataTable(strFullName, , "Yes")
                dtGoogleContent.Columns.Add(New System.Data.DataColumn("ZeitstempelDate", GetType(DateTime)))
                For Each dr As DataRow In dtGoogleContent.Rows
                    Dim strIsoDate As String = dr("Zeitstempel").ToString
                    ' Everything from the last space onward is cut off before parsing with en-US
                    ' rules. A value with no space makes LastIndexOf return -1, so Substring
                    ' throws and the whole display ends in DisplayError.
                    strIsoDate = strIsoDate.Substring(0, strIsoDate.LastIndexOf(" "c))
                    dr.Item("ZeitstempelDate") = Convert.ToDateTime(strIsoDate, Globalization.CultureInfo.GetCultureInfo("en-US"))
                Next
                'innerhalb einer Datei gibt es bereits nach Zeitstempel sortierte Zeilen für die Kundennummer intGPID
                Dim rwsGoogle As DataRow() = dtGoogleContent.Select("[(#1) Kunden-Nr]=" & CreateSQLText(intGPID.ToString, "NULL"), "ZeitstempelDate DESC")
                ' Case 1 and Case > 1 do the same thing: only the newest row (index 0) is shown,
                ' and older answers from the same customer are dropped.
                Select Case rwsGoogle.Length
                    Case Is = 0
                        'wenn der Wert nicht in der CSV-Datei ist, wird er verworfen.
                        objLstDataTable(idx) = Nothing
                    Case Is = 1
                        objLstDataTable(idx) = DataRowAsKeyValueTable(rwsGoogle(0))
                    Case Is > 1
                        objLstDataTable(idx) = DataRowAsKeyValueTable(rwsGoogle(0))
                End Select
                If (Not objLstDataTable(idx) Is Nothing) Then
                    ' The file name stored as TableName is later used as the heading of the
                    ' separator row.
                    objLstDataTable(idx).TableName = strFileName
                End If
            Next
            Dim dtSumAll As DataTable = Nothing
            For Each dtItm In objLstDataTable
                If (dtItm Is Nothing) Then
                    Continue For
                End If
                If (dtSumAll Is Nothing) Then
                    ' Clone copies only the Key/Value schema of the first non-empty table, so its
                    ' rows are not added twice.
                    dtSumAll = dtItm.Clone
                End If
                ' The separator row puts the file name, framed by tilde lines, into the Key column
                ' and a tilde line into the Value column.
                dtSumAll.Rows.Add({"~~~~~~~~~~~~~~~~" & vbCrLf & dtItm.TableName & vbCrLf & "~~~~~~~~~~~~~~~~", "~~~~~~~~~~~~~~~~~~~~~~~~~~~~ ~~~~~~~~~~~~~~~~~~~~~~~~~~~~"}) 'Formatierungshelper
                For Each dr As DataRow In dtItm.Rows
                    ' ImportRow is required because a DataRow that already belongs to another
                    ' table cannot be added with Rows.Add.
                    dtSumAll.ImportRow(dr)
                Next
            Next
            Dim strHTMLKeyValueTab As String
            If (Not dtSumAll Is Nothing) Then
                strHTMLKeyValueTab = CreateHtmlTableFromDataTableOldStyle(dtSumAll, "border=""2"" cellpadding=""2"" cellspacing=""0"" style=""border-collapse: collapse; border-color: #C0C0C0;""", "", "Style=""Width:30%;color:navy""", True)
            Else
                strHTMLKeyValueTab = "<table><tr><td>no data</td></tr></table>"
            End If
            Dim strHTML As String
            ' The template's placeholders are filled by chained Replace calls. The column-name
            ' list is joined with "<br>", so each heading and each divider gets its own line.
            strHTML = ("<!doctype html>" & vbCrLf &
"<html lang=""de"">" & vbCrLf &
"<head>" & vbCrLf &
"  <meta charset=""utf-8"">" & vbCrLf &
"  <meta name=""viewport"" content=""width=device-width, initial-scale=1"">" & vbCrLf &
"  <title>#PAGETITLE#</title>" & vbCrLf &
"  <!-- <link rel=""stylesheet"" href=""css/styles.css?v=1.0""> -->" & vbCrLf &
"</head>" & vbCrLf &
"<style type=""text/css"">" & vbCrLf &
"body{" & vbCrLf &
"    padding-left:5%;padding-right:5%;" & vbCrLf &
"    font-family: Verdana, Geneva, Tahoma, sans-serif;font-size: medium;" & vbCrLf &
"    background-color:#F5F5F5;" & vbCrLf &
"    color:#333333;" & vbCrLf &
"}" & vbCrLf &
"" & vbCrLf &
"</style>" & vbCrLf &
"<body>" & vbCrLf &
"  <!-- your content here... -->" & vbCrLf &
"  <!-- <script src=""js/scripts.js""></script> -->" & vbCrLf &
"  <p style=""color:navy""><strong>SB-5 Vorbereitungs-Infos</strong></p>" & vbCrLf &
"  #KeyValueTable#" & vbCrLf &
"  <p>Vollst&auml;ndige Spaltennamen (in Tabelle auf 64 Zeichen abgeschnitten):</p>  " & vbCrLf &
"  <p>#ColumnFullNameList#</p>" & vbCrLf &
"</body>" & vbCrLf &
"</html>").Replace("#PAGETITLE#", "SB-5 Vorbereitung KdNr: " & intGPID.ToString()).Replace("#KeyValueTable#", strHTMLKeyValueTab).Replace("#ColumnFullNameList#", ListToValueListString(objLstFileInfo, "<br>"))
            Dim strTempFil = New clsIO().GetTempFileName("html")
            My.Computer.FileSystem.WriteAllText(strTempFil, strHTML, False, System.Text.Encoding.UTF8)
            ' The file has an .html extension, so Process.Start opens it with whatever program the
            ' system associates with HTML.
            Process.Start(strTempFil)
        Catch ex As Exception
            DisplayError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Hidden from COM, because the class is COM-exposed while this helper takes and returns
    ''' .NET-only types.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Private Function DataRowAsKeyValueTable(ByVal dr As DataRow, Optional ByVal ExcludeColNameList As List(Of String) = Nothing) As DataTable
        Try
            Dim dtRet As DataTable
            dtRet = CreateDataTableDfn(New Object() {"Key", GetType(String),
                        "Value", GetType(String)})

            Dim drOut As DataRow

            ' A missing exclusion list becomes an empty one, so Contains can be called without a
            ' null check.
            If (ExcludeColNameList Is Nothing) Then
                ExcludeColNameList = New List(Of String)
            End If
            For Each clnItm As System.Data.DataColumn In dr.Table.Columns
                If ExcludeColNameList.Contains(clnItm.ColumnName) Then Continue For
                drOut = dtRet.NewRow
                drOut(0) = clnItm.ColumnName
                ' ToString turns DBNull into an empty string, which keeps the Value column a plain
                ' string.
                drOut(1) = dr(clnItm.ColumnName).ToString
                dtRet.Rows.Add(drOut)
            Next

            Return dtRet
        Catch ex As Exception
            DisplayError(ex)
            ' On error the caller receives Nothing. In ShowGoogleWebFormContent that slot is then
            ' skipped during the merge.
            Return Nothing
        End Try
    End Function
End Class
