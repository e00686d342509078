' Builds HTML text from parts and writes it to disk: whole documents with head, title and an
' optional CSS block, tables from DataTable rows, and single tagged paragraphs. The instance
' methods put each element on its own line and style the page with the stylesheet from
' GetHtmlDocDefaultStyle. The Shared "OldStyle" methods put everything on one line and use a font
' tag and table attributes in place of CSS. A body is typically built from
' CreateHtmlTableFromDataTable, CreateTextAsTag and CreateEmptyParagraph, wrapped by CreateHtmlDoc
' and passed to SaveAsFile. The class is exposed to COM callers.
Imports System.Runtime.InteropServices

<ComClass(),
 ComVisible(True)>
Public Class clsHTML


    ''' <summary>
    ''' strStyle selects the head's style. The sentinel "$UseDft$" picks the built-in stylesheet, an
    ''' empty string leaves out the style block, and a drive or UNC path loads the style from that
    ''' file. Any other text is used as CSS. The title and body are inserted without HTML encoding,
    ''' so callers pass ready HTML.
    ''' </summary>
    Public Function CreateHtmlDoc(ByVal strBodyContent As String,
                         Optional ByVal strTitle As String = "",
                         Optional ByVal strStyle As String = "$UseDft$") As String

        Dim sb As New Text.StringBuilder
        sb.AppendLine("<!DOCTYPE html>") _
        .AppendLine("<html>") _
        .AppendLine("<head><meta content = ""text/html; charset=utf-8"" http-equiv=""Content-Type"" />") _
        .AppendLine("<title>" & strTitle & "</title>") _
        .AppendLine()

        If Not String.IsNullOrEmpty(strStyle) Then

            ' The sentinel match uses String.Equals, which compares ordinally, so a differently
            ' cased "$usedft$" is not recognised and is emitted as CSS text.
            If strStyle.Equals("$UseDft$") Then strStyle = GetHtmlDocDefaultStyle()
            ' The first pattern matches a drive path such as "C:\styles\a.css" and the second a
            ' UNC path such as "\\server\share\a.css". If the file does not exist, the path text
            ' stays in strStyle and is wrapped as CSS below.
            If strStyle Like "[A-Z][:][\]*" OrElse strStyle Like "[\][\]*[\]*" Then
                If System.IO.File.Exists(strStyle) Then strStyle = My.Computer.FileSystem.ReadAllText(strStyle)
            End If

            ' Checked again because the style file read above may be empty.
            If Not String.IsNullOrEmpty(strStyle) Then

                ' Whitespace before "<style" is ignored, so a complete style block, like the
                ' default one, is kept as it is and only bare CSS rules get wrapped.
                If Not strStyle.TrimStart.StartsWith("<style", StringComparison.OrdinalIgnoreCase) Then
                    strStyle = "<style>" & vbCrLf & strStyle & vbCrLf & "</style>"
                End If

                sb.AppendLine(strStyle)

            End If

        End If

        sb.AppendLine("</head>") _
        .AppendLine()

        'Falls body Tag nicht in BodyContent enthalten ist, dann ergaenzen:
        If Not strBodyContent.TrimStart.StartsWith("<body", StringComparison.OrdinalIgnoreCase) Then
            strBodyContent = "<body>" & vbCrLf & strBodyContent & vbCrLf & "</body>"
        End If
        ' Body content ends without a line break, so one is added before the closing html tag.
        sb.Append(strBodyContent) _
        .AppendLine() _
        .AppendLine("</html>")

        Return sb.ToString

    End Function


    ''' <summary>
    ''' Produces the whole document as one line with no line breaks. The body is wrapped in a font
    ''' tag of size 2 with strFontName as the face. The font name and title are inserted unencoded.
    ''' </summary>
    Public Shared Function CreateHtmlDocOldStyle(ByVal strBodyContent As String,
                                 Optional ByVal strTitle As String = "",
                                 Optional ByVal strFontName As String = "Tahoma") As String

        Dim strHtml As New Text.StringBuilder

        strHtml _
                .Append("<!DOCTYPE html>") _
                .Append("<html>") _
                .Append("<head>") _
                .Append("<meta content = ""text/html; charset=utf-8"" http-equiv=""Content-Type"" />") _
                .Append("<title>" & strTitle & "</title>") _
                .Append("</head>") _
                .Append("<body>")

        strHtml.Append("<font face=""" & strFontName & """ size=""2"">")

        strHtml.Append(strBodyContent)

        strHtml.Append("</font>")

        strHtml.Append("</body>") _
              .Append("</html>")

        Return strHtml.ToString

    End Function


    ''' <summary>
    ''' Renders every column not named in strColNameList2Exclude as a header cell and every row as a
    ''' table row. Cell text is HTML-encoded. A Nothing table gives an empty string.
    ''' </summary>
    Public Function CreateHtmlTableFromDataTable(ByVal dt As DataTable,
                                        Optional ByVal strColNameList2Exclude As String = "",
                                        Optional ByVal strFirstColStyle As String = "",
                                        Optional ByVal blnLf2htmlBR As Boolean = False) _
                                        As String

        ' blnLf2htmlBR: LF wird dann vorher Codiert und nachher HTML-Linebreak <br> eingefuegt

        If dt Is Nothing Then Return ""

        Dim sb As New Text.StringBuilder, strVal As String = ""
        ' Commas become semicolons, so "ID,Name" and "ID;Name" give the same exclusion list.
        strColNameList2Exclude = strColNameList2Exclude.Replace(",", ";")
        Dim arColNames2Exclude As List(Of String) = clsString.ValueListStringToList(strColNameList2Exclude, ";", True, False, False)

        '1. Spalten feststellen
        Dim lstColIDs As New List(Of Integer)
        For Each dc As DataColumn In dt.Columns
            ' The names are matched with List.Contains, so a column is skipped only when its name
            ' equals a list entry exactly.
            If Not arColNames2Exclude.Contains(dc.ColumnName) Then lstColIDs.Add(dc.Ordinal)
        Next

        ' lstColIDs keeps the remaining ordinals in column order. The header loop and the cell
        ' loop both walk it, so headers and cells stay aligned.
        sb.AppendLine("<table>") _
          .AppendLine("<tr>")

        '2. Spalten hinzufuegen
        For Each ColID As Integer In lstColIDs
            sb.Append("<th>")
            sb.Append(Net.WebUtility.HtmlEncode(dt.Columns(ColID).ColumnName))
            sb.Append("</th>")
        Next

        sb.AppendLine.AppendLine("</tr>")

        '3. Zeilen hinzufuegen
        For Each dr As DataRow In dt.Rows
            sb.AppendLine("<tr>")
            For Each ColID As Integer In lstColIDs

                ' The first-column style applies only to ordinal 0. If that column is excluded, no
                ' cell gets it. strFirstColStyle is inserted raw as attribute text, e.g.
                ' style="font-weight:bold".
                If ColID = 0 AndAlso
                    Not String.IsNullOrEmpty(strFirstColStyle) Then
                    sb.Append("<td ").Append(strFirstColStyle).Append(">")
                Else
                    sb.Append("<td>")
                End If

                ' Encoding happens before the line-break replacement so that the inserted <br>
                ' tags are not escaped. For example, "x<y" LF "z" becomes "x&lt;y<br>" CRLF "z".
                ' Only LF is searched, so in CRLF text the CR stays just before the tag. A DBNull
                ' value renders as an empty cell.
                strVal = Net.WebUtility.HtmlEncode(dr(ColID).ToString)
                If blnLf2htmlBR Then strVal = strVal.Replace(vbLf, "<br>" & vbCrLf)
                sb.Append(strVal)
                sb.Append("</td>")

            Next
            sb.AppendLine.AppendLine("</tr>")
        Next

        sb.AppendLine("</table>")

        Return sb.ToString

    End Function


    ''' <summary>
    ''' Same column and row logic as CreateHtmlTableFromDataTable. strTblDecl is placed inside the
    ''' opening table tag, and its default gives a grey collapsed border. A CRLF follows only each
    ''' row's closing tag.
    ''' </summary>
    Public Shared Function CreateHtmlTableFromDataTableOldStyle(ByVal dt As DataTable,
                                        Optional ByVal strTblDecl As String = "border=""2"" cellpadding=""2"" cellspacing=""0"" style=""border-collapse: collapse; border-color: #C0C0C0;""",
                                        Optional ByVal strColNameList2Exclude As String = "",
                                        Optional ByVal strFirstColStyle As String = "",
                                        Optional ByVal blnLf2htmlBR As Boolean = False) _
                                        As String

        ' blnLf2htmlBR: LF wird dann vorher Codiert und nachher HTML-Linebreak <br> eingefuegt

        If dt Is Nothing Then Return ""

        Dim sb As New Text.StringBuilder, strVal As String = ""
        strColNameList2Exclude = strColNameList2Exclude.Replace(",", ";")
        Dim arColNames2Exclude As List(Of String) = clsString.ValueListStringToList(strColNameList2Exclude, ";", True, False, False)

        '1. Spalten feststellen
        Dim lstColIDs As New List(Of Integer)
        For Each dc As DataColumn In dt.Columns
            If Not arColNames2Exclude.Contains(dc.ColumnName) Then lstColIDs.Add(dc.Ordinal)
        Next


        '2. Spalten hinzufuegen
        sb.Append("<table")
        ' With an empty strTblDecl the tag becomes a plain "<table>".
        If Not String.IsNullOrEmpty(strTblDecl) Then sb.Append(" " & strTblDecl)
        sb.Append(">")

        sb.Append("<tr>")

        For Each ColID As Integer In lstColIDs
            sb.Append("<th>")
            sb.Append(Net.WebUtility.HtmlEncode(dt.Columns(ColID).ColumnName))
            sb.Append("</th>")
        Next
        sb.Append("</tr>").Append(vbCrLf)

        '3. Zeilen hinzufuegen
        For Each dr As DataRow In dt.Rows
            sb.Append("<tr>")
            For Each ColID As Integer In lstColIDs

                If ColID = 0 AndAlso
                    Not String.IsNullOrEmpty(strFirstColStyle) Then
                    sb.Append("<td ").Append(strFirstColStyle).Append(">")
                Else
                    sb.Append("<td>")
                End If

                strVal = Net.WebUtility.HtmlEncode(dr(ColID).ToString)
                If blnLf2htmlBR Then strVal = strVal.Replace(vbLf, "<br>" & vbCrLf)
                sb.Append(strVal)
                sb.Append("</td>")

            Next
            sb.Append("</tr>").Append(vbCrLf)
        Next

        sb.Append("</table>")

        Return sb.ToString

    End Function


    ''' <summary>
    ''' Returns a complete style block. The $FontSize$ placeholder is replaced with
    ''' CStr(strFontSize), so a number like 12 yields "font-size : 12;" with no unit, while "90%" or
    ''' "10pt" pass through as written.
    ''' </summary>
    Public Function GetHtmlDocDefaultStyle(Optional ByVal strFontSize As Object = "100%") _
        As String

        ' CSS (Cascading Style Sheets or cascading style definitions)

        Return "<style type=""text/css"">
                body 
                {                                                        
                    color : #333333;                                             
                    font-family : Verdana, Geneva, Arial, Helvetica, sans-serif; 
                    font-size : $FontSize$;                                          
                    text-align : left;                                           
                    text-decoration : none;                                      
                    background: White; 	
                    margin-left: 5%;                                             
                    margin-right:5%;                                             
                    line-height:125%    
                } 
                table
                {
                    table-layout: inherit;
                    border-collapse: collapse;
                }     
                th
                {
                    border: thin #C0C0C0 solid;
                    padding: 0.2em;
                }     
                td
                {
                    border: thin #C0C0C0 solid;
                    padding: 0.2em;
                }        

                P {              
                    margin-top: 0.0em;                                             
                    margin-bottom: 0.66em;                                           
                                              
                    line-height:133%                                             
                }

                H1 {                                                          
                    color: #990000;                                              
                    font-family : Verdana, Geneva, Arial, Helvetica, sans-serif; 
                    font-size: 1.33em;                                           
                    font-weight : bold;                                          
                    margin-top: 1em;                                            
                    margin-bottom: 0.3em;                                         
                }                                                             
                                                              
                H2 {                                                          
                    color: #000080;                                              
                    font-family : Verdana, Geneva, Arial, Helvetica, sans-serif; 
                    font-size : 1.25em;                                           
                    font-weight: bold;                                                                                    
                    margin-top: 1em;                                            
                    margin-bottom: 0.3em;                                            
                }                                                             
                                                              
                H3, H4, H5, H6 {                                              
                    color : #000080;                                             
                    font-family : Verdana, Geneva, Arial, Helvetica, sans-serif; 
                    font-size: 1.1em;                                            
                    font-weight: bold;                                           
                    margin-top: 1em;                                            
                    margin-bottom: 0.3em;                                             
                }

</style>".Replace("$FontSize$", CStr(strFontSize))

    End Function

    ''' <summary>
    ''' strText is encoded with HttpUtility.HtmlEncode. Afterwards each CRLF gets a &lt;br&gt;
    ''' before it. For example, "A &amp; B" CRLF "C" becomes "&lt;p&gt;A &amp;amp; B&lt;br&gt;" CRLF
    ''' "C&lt;/p&gt;" CRLF. A lone LF is not converted, and the attributes are inserted unencoded.
    ''' </summary>
    Public Function CreateTextAsTag(ByVal strText As String,
                                    Optional ByVal strTagName As String = "p",
                                    Optional ByVal strTagAttributes As String = "",
                                    Optional ByVal CrLFToBR As Boolean = True) _
                                    As String
        Dim strHtml As String = "<" & strTagName _
                                & If(strTagAttributes.Length > 0, " " & strTagAttributes, "") _
                                & ">" & Web.HttpUtility.HtmlEncode(strText) & "</" & strTagName & ">"
        If CrLFToBR Then strHtml = strHtml.Replace(vbCrLf, "<br>" & vbCrLf)
        Return strHtml & vbCrLf
    End Function


    Public Function CreateEmptyParagraph() As String
        ' The &nbsp; keeps the paragraph from collapsing, so it shows as a visible blank line.
        Return "<p>" & "&nbsp;" & "</p>" & vbCrLf
    End Function

    ''' <summary>
    ''' strFileFullPath is ByRef because temp-directory mode replaces it with a random ".html" file
    ''' name in clsIO's temp path, and the caller needs that path. Any existing file is overwritten.
    ''' </summary>
    Public Function SaveAsFile(ByRef strFileFullPath As String,
                               ByVal strHtml As String,
                               Optional ByVal blnSaveToUsrTmpDir As Boolean = False,
                               Optional ByVal blnShowInBrowser As Boolean = False) As Boolean

        Try

            If blnSaveToUsrTmpDir Then
                Dim objIO As New clsIO
                strFileFullPath = IO.Path.Combine(objIO.GetTempPath,
                                                  objIO.GetRandomFileName("html", False))
            End If

            My.Computer.FileSystem.WriteAllText(strFileFullPath,
                                                strHtml,
                                                False,
                                                clsEncoding.GetEncodingUTF8(False) _
                                                )
            ' This call is inside the Try, so a failure to open the browser also returns False,
            ' even though the file has already been written.
            If blnShowInBrowser Then ShowInBrowser(strFileFullPath)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Process.Start is given the file path itself, so the program registered for the file type
    ''' opens it.
    ''' </summary>
    Public Sub ShowInBrowser(ByVal strHtmlFileFullPath As String)
        System.Diagnostics.Process.Start(strHtmlFileFullPath)
    End Sub

End Class
