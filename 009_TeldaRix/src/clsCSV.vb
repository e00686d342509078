' Converts CSV data to and from other forms. CSVFileToXML reads a delimited or fixed-width file
' with TextFieldParser and saves one XML record element per line. DataTableToCSVFile formats each
' DataTable row as separator-joined text, returns it and can also write it to a file.
' GetCsvFileAsDataTable loads a CSV file through the Jet OLE DB text driver. For XML output, field
' names come either from the first line, made XML-safe by TrimFldNamesForXML, or are generated by
' BuildFieldNameArr. Failures are shown to the user and signalled by a False, -1 or Nothing return
' rather than by an exception.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.OleDb

<ComClass(), ComVisible(True)> _
Public Class clsCSV

    <ComVisible(True)>
    Public Function CSVFileToXML(strCSVFileFullPath As String,
                                 strXMLFileFullPath As String,
                                 Optional ByVal intFldType As FldTypeEnum = FldTypeEnum.Delimited,
                                 Optional ByVal strSepCharOrFldWidthList As String = ";",
                                 Optional ByVal blnHasFldsEnclosedInQuotes As Boolean = True,
                                 Optional ByVal blnFldNamesInFirstLine As Boolean = True,
                                 Optional ByVal strCSVEncodingNoOrNameDft As String = "",
                                 Optional ByVal blnCSVDetectEncoding As Boolean = True,
                                 Optional ByVal strXMLRootNodeName As String = "RootNode",
                                 Optional ByVal strXMLRecNodeName As String = "Rec",
                                 Optional ByVal strXMLEncodingName As String = "utf-8",
                                 Optional ByVal blnTrimWhiteSpace As Boolean = False,
                                 Optional ByVal strLimitToThisFldIdxAndFldNameList As String = "" _
                                 ) As Boolean

        ' Declared outside the Try so that the Finally block can close it; it stays Nothing if the
        ' method returns before the parser is created.
        Dim CsvParser As Microsoft.VisualBasic.FileIO.TextFieldParser = Nothing
        Dim encText As System.Text.Encoding

        Dim DataFieldArr() As String
        Dim FldValueTxt As String
        Dim FldWidthArr() As Integer
        Dim FldWidthListStrArr() As String
        Dim i As Integer

        Dim intFldCnt As Integer
        Dim FieldNameArr() As String = Nothing
        Dim FieldNamesOK As Boolean = False

        'XML specifics
        Dim XmlDoc As System.Xml.XmlDocument
        Dim xRoot As System.Xml.XmlElement
        Dim xNode As System.Xml.XmlElement
        Dim xFld As System.Xml.XmlElement
        Dim LimitToThisFldIdxAndFldNameArr() As String = Nothing
        Dim blnLimitToThisFldIdxAndFldNameActive As Boolean = False

        Try
            'Exit early if file does not exist
            If System.IO.File.Exists(strCSVFileFullPath) = False Then
                Return False
            End If

            'Create the Xml Document
            XmlDoc = clsXML.CreateXmlDocWithRootNode("1.0", strXMLEncodingName, strXMLRootNodeName, Nothing)
            xRoot = XmlDoc.DocumentElement

            encText = clsEncoding.GetEncodingFromEncodingNoOrName(strCSVEncodingNoOrNameDft)
            ' The last argument lets the parser replace the given encoding with one it detects
            ' from a byte order mark.
            CsvParser = New Microsoft.VisualBasic.FileIO.TextFieldParser(strCSVFileFullPath, encText, blnCSVDetectEncoding)

            CsvParser.HasFieldsEnclosedInQuotes = blnHasFldsEnclosedInQuotes
            ' FldTypeEnum uses the same numeric values as FieldType (Delimited 0, FixedWidth 1),
            ' so the cast maps one to the other directly.
            CsvParser.TextFieldType = CType(intFldType, FieldType)

            CsvParser.TrimWhiteSpace = blnTrimWhiteSpace

            Select Case CsvParser.TextFieldType
                Case FieldType.Delimited
                    ' The whole string is used as one delimiter, so a multi-character value such
                    ' as "||" acts as a single separator.
                    CsvParser.Delimiters = New String() {strSepCharOrFldWidthList}
                Case FieldType.FixedWidth
                    ' Leading and trailing spaces, semicolons and commas are removed, and commas
                    ' are then turned into semicolons, so both separators are accepted. For
                    ' example "5,10;3;" becomes "5;10;3", which gives the widths {5, 10, 3}.
                    strSepCharOrFldWidthList = strSepCharOrFldWidthList.Trim(New Char() {CChar(" "), CChar(";"), CChar(",")})
                    strSepCharOrFldWidthList = Replace(strSepCharOrFldWidthList, ",", ";")
                    FldWidthListStrArr = Split(strSepCharOrFldWidthList, ";")
                    ReDim FldWidthArr(FldWidthListStrArr.GetUpperBound(0))
                    For i = 0 To FldWidthListStrArr.GetUpperBound(0)
                        ' A width that is not a number makes CInt throw; the outer Catch then
                        ' reports the error and the method returns False.
                        FldWidthArr(i) = CInt(FldWidthListStrArr(i))
                    Next
                    '!!! the responsible User has to take care, that the Total of all FldWidths is <= the total recordwidth
                    CsvParser.FieldWidths = FldWidthArr
            End Select

            '--- Determine which fields to include
            strLimitToThisFldIdxAndFldNameList = strLimitToThisFldIdxAndFldNameList.Trim(New Char() {CChar(" "), CChar(";"), CChar(",")})
            ' The list holds pairs of source field index and output element name. For example
            ' "0;Id;3;Name" gives each record an <Id> element from field 0 and a <Name> element
            ' from field 3, and all other fields are left out.
            If strLimitToThisFldIdxAndFldNameList.Length > 0 Then
                strLimitToThisFldIdxAndFldNameList = Replace(strLimitToThisFldIdxAndFldNameList, ",", ";")
                LimitToThisFldIdxAndFldNameArr = Split(strLimitToThisFldIdxAndFldNameList, ";")
                blnLimitToThisFldIdxAndFldNameActive = True
            End If

            'CSV-Import
            Do While Not CsvParser.EndOfData

                Try

                    ' LineNumber is the number of the next line to be read, so it is 1 only before
                    ' the first read. This branch therefore runs once, to set up the field names
                    ' and the field count.
                    If CsvParser.LineNumber = 1 Then 'means we are at the 1st real ImportLine
                        If blnFldNamesInFirstLine Then
                            FieldNamesOK = True
                            FieldNameArr = CsvParser.ReadFields 'this is a String-array
                            Call TrimFldNamesForXML(FieldNameArr)
                            DataFieldArr = CsvParser.ReadFields 'DatenArray Holen
                            ' A file that holds only a header line has no data row, so the loop
                            ' ends and the saved XML contains just the root element.
                            If DataFieldArr Is Nothing Then Exit Do
                        Else
                            DataFieldArr = CsvParser.ReadFields 'DatenArray Holen
                            ' Without a header, the number of fields in the first data row decides
                            ' how many names are built, for example Fld1..Fld4 for four fields.
                            FieldNameArr = BuildFieldNameArr(DataFieldArr.GetUpperBound(0) + 1, "Fld")
                        End If
                        ' The field count is taken once, from the first line, and is reused for
                        ' every later row.
                        intFldCnt = FieldNameArr.GetUpperBound(0) + 1
                    Else
                        DataFieldArr = CsvParser.ReadFields 'DatenArray Holen
                    End If


                    'Create and append record node
                    xNode = XmlDoc.CreateElement(strXMLRecNodeName)

                    ' In unrestricted mode each field becomes a child element named after its
                    ' column, in column order.
                    If blnLimitToThisFldIdxAndFldNameActive = False Then
                        For i = 0 To intFldCnt - 1
                            FldValueTxt = DataFieldArr(i)
                            xFld = clsXML.CreateXmlElementWithValue(XmlDoc, FieldNameArr(i), FldValueTxt, Nothing, Nothing, Nothing, "")
                            xNode.AppendChild(xFld)
                        Next
                    Else
                        'pairs of fldIdx and NewFldName are given
                        For i = 0 To LimitToThisFldIdxAndFldNameArr.GetUpperBound(0) Step 2
                            ' The index part of each pair is converted with CInt, and the element
                            ' name after it is used as written.
                            FldValueTxt = DataFieldArr(CInt(LimitToThisFldIdxAndFldNameArr(i)))
                            xFld = clsXML.CreateXmlElementWithValue(XmlDoc, LimitToThisFldIdxAndFldNameArr(i + 1), FldValueTxt, Nothing, Nothing, Nothing, "")
                            xNode.AppendChild(xFld)
                        Next
                    End If

                    ' The record is attached only after all of its fields are built, so a row that
                    ' throws MalformedLineException adds nothing.
                    xRoot.AppendChild(xNode)

                Catch MalformedLine As MalformedLineException
                    ' Catching the exception here skips only the bad line and the loop continues.
                    ' Any other exception leaves the loop through the outer Catch, and then no XML
                    ' is saved.
                    MsgBox("Line " & MalformedLine.Message & " is invalid.  Skipping")
                End Try

            Loop

            ' The XML is written only after every line has been read, so the file is created in
            ' one step at the end.
            XmlDoc.Save(strXMLFileFullPath)

            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        Finally
            ' Runs on every exit path, including the error path, so the input file is always
            ' released.
            If CsvParser IsNot Nothing Then CsvParser.Close()
        End Try
    End Function


    ''' <summary> Build an artificial FieldNameArr(0 to intFldCnt - 1)  </summary>  
    <ComVisible(False)>
    Private Function BuildFieldNameArr(intFldCnt As Integer, _
                                       Optional ByVal strFldNamePrefix As String = "Fld") As String()
        ' Produces names of the form prefix plus a one-based position. For example intFldCnt 3
        ' with "Fld" gives {"Fld1", "Fld2", "Fld3"}. A count of 0 gives an empty array.
        Try

            Dim fldNameArr(intFldCnt - 1) As String 'from the 1. ImportLine defined
            Dim c As Long

            'Fill artificial ColumnNames
            For c = 0 To intFldCnt - 1
                fldNameArr(CInt(c)) = strFldNamePrefix & (c + 1).ToString
            Next c

            BuildFieldNameArr = fldNameArr
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try

    End Function


    <ComVisible(False)>
    Private Sub TrimFldNamesForXML(ByRef FieldNameArr() As String)
        Dim i As Integer

        For i = FieldNameArr.GetLowerBound(0) To FieldNameArr.GetUpperBound(0)
            ' Each name is passed through clsXML.TrimFldNameToValidXMLElementName with the regex
            ' pattern [\W] and the replacement "_". The array is updated in place, and
            ' CSVFileToXML uses the results as element names.
            FieldNameArr(i) = clsXML.TrimFldNameToValidXMLElementName(FieldNameArr(i), "[\W]", "_")
        Next

    End Sub

    ''' <summary> Writes the content of 'dt' CSV formatted with a FirstLine of fieldnames into the given file. </summary> 
    ''' <remarks> to keep the fieldnameline consistent to the values you MUST set eg. strFldSepChr = ";", strDecSepChar=".", strDecNumFormat = "", strDateTimeFormat = "dd.MM.yyyy" !!!</remarks>
    ''' <remarks> if you transfer decimal number values as strings into the CSV file or DateTime values with an unwished Text-Delimiter then -depending on how the CSV is used- setting decimal seperators or date type definitions will lead to errors</remarks>
    ''' <param name="blnGetCSVTextOnly"> determines whether the CSV-information shall be returned through the function return value ONLY or in addition into the file '</param>
    ''' <returns> -1 in case of an error, otherwise the number of written CSV records </returns> 
    <ComVisible(False)>
    Public Shared Function DataTableToCSVFile(ByRef dt As DataTable,
                                              strCSVFileFullPath As String,
                                              Optional ByVal strFldSepChr As String = ";",
                                              Optional ByVal strDecSepChar As String = ".",
                                              Optional ByVal strDecNumFormat As String = "",
                                              Optional ByVal strDateTimeFormat As String = "yyyy-MM-dd HH:mm:ss",
                                              Optional ByVal blnWithFldNames As Boolean = True,
                                              Optional ByVal blnEncloseTextInQuotes As Boolean = True,
                                              Optional ByVal strEncodingNoOrName As String = "utf-8",
                                              Optional ByVal blnAppend As Boolean = False,
                                              Optional ByVal strUseThisCulterInfoNameForFormat As String = "",
                                              Optional ByVal blnGetCSVTextOnly As Boolean = False,
                                              Optional ByRef strRet_CSVText As String = ""
                                              ) As Integer
        ' The text is built in memory first: sb holds the current line and sbTemp collects all
        ' finished lines. The file is written only once the whole table has been formatted.
        Try

            Dim fldIdx As Integer
            Dim row As DataRow
            Dim strFldValue As String = ""
            Dim col As DataColumn
            Dim strdtt As String
            Dim sb As Text.StringBuilder
            Dim sbTemp As Text.StringBuilder
            Dim lngRow As Integer = 0
            Dim cInfo As Globalization.CultureInfo = Nothing
            Dim cInfoInvariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Dim blnUseFormatterCultureInfo As Boolean = False
            Dim TextDelimiter As String = ""
            Dim TextDelimiterDbl As String = ""


            'Enclose all fields that contain text in quotes?
            If blnEncloseTextInQuotes Then
                ' Chr(34) is the double quote. It is doubled inside text so that the value He said
                ' "hi" is written as "He said ""hi""".
                TextDelimiter = Chr(34).ToString
                TextDelimiterDbl = TextDelimiter & TextDelimiter
            Else
                TextDelimiter = ""
            End If

            ' Empty format or separator arguments fall back to the defaults, so an empty string
            ' never reaches the formatting code.
            If strDateTimeFormat.Length = 0 Then strDateTimeFormat = "yyyy-MM-dd HH:mm:ss"

            If strDecSepChar.Length = 0 Then strDecSepChar = "."

            ' "$invariant$", in any letter case, selects the invariant culture, and any other name
            ' is built as a culture. An unknown culture name throws, which leads to the -1 return.
            If strUseThisCulterInfoNameForFormat.Length > 0 Then
                If strUseThisCulterInfoNameForFormat.ToLower.CompareTo("$invariant$") = 0 Then
                    cInfo = Globalization.CultureInfo.InvariantCulture
                Else
                    cInfo = New Globalization.CultureInfo(strUseThisCulterInfoNameForFormat)
                End If
                blnUseFormatterCultureInfo = True
            Else
                ' Without a named culture, numbers are formatted with the invariant culture, which
                ' always uses "." as the decimal point. That is what lets the later Replace calls
                ' swap it for strDecSepChar.
                cInfo = cInfoInvariant
                blnUseFormatterCultureInfo = False
            End If


            sb = New Text.StringBuilder
            sbTemp = New Text.StringBuilder

            If dt.Columns.Count > 0 Then
                ' The header row is written only when the table has columns and blnWithFldNames is
                ' set; column names are never quoted.
                If blnWithFldNames Then
                    For Each col In dt.Columns
                        sb.Append(col.ColumnName).Append(strFldSepChr)
                    Next col
                    ' Removes the separator added after the last column name.
                    sb.Remove(sb.Length - strFldSepChr.Length, strFldSepChr.Length)
                    sbTemp.AppendLine(sb.ToString)
                End If
            End If

            For Each row In dt.Rows
                sb = New Text.StringBuilder
                For fldIdx = 0 To dt.Columns.Count - 1
                    col = dt.Columns(fldIdx)
                    ' The formatting branch is chosen by the column's declared type, not by the
                    ' type of the individual value.
                    strdtt = col.DataType.FullName

                    ' Null values become empty fields and are never quoted, even in text columns.
                    If row(fldIdx) Is DBNull.Value Then
                        strFldValue = String.Empty
                    Else


                        Select Case strdtt
                            Case "System.String" 'System.String

                                strFldValue = CStr(row(fldIdx))
                                'If the Text has the mark for a Datefield or for a numeric Value that are really meant as a text 
                                'then this mark must NOT be handled(e.g. replaced by a doubled mark)
                                If blnEncloseTextInQuotes Then
                                    strFldValue = strFldValue.Replace(TextDelimiter, TextDelimiterDbl)

                                    strFldValue = TextDelimiter & strFldValue & TextDelimiter
                                End If

                            Case "System.Double" 'Double
                                strFldValue = Convert.ToDouble(row(fldIdx)).ToString(strDecNumFormat, cInfo)
                                ' For example 1234.5 formatted invariantly is "1234.5", and with
                                ' strDecSepChar "," it becomes "1234,5". With a named culture, the
                                ' culture's own separator is kept.
                                If blnUseFormatterCultureInfo = False Then strFldValue = Replace(strFldValue, ".", strDecSepChar)

                            Case "System.Single" 'Single
                                strFldValue = Convert.ToSingle(row(fldIdx)).ToString(strDecNumFormat, cInfo)
                                If blnUseFormatterCultureInfo = False Then strFldValue = Replace(strFldValue, ".", strDecSepChar)

                            Case "System.Decimal"
                                strFldValue = Convert.ToDecimal(row(fldIdx)).ToString(strDecNumFormat, cInfo)
                                If blnUseFormatterCultureInfo = False Then strFldValue = Replace(strFldValue, ".", strDecSepChar)

                            Case "System.DateTime" 'DateTime
                                ' Without a named culture, strDateTimeFormat decides the layout.
                                ' With one, the culture's default date and time pattern is used
                                ' and strDateTimeFormat is ignored.
                                If blnUseFormatterCultureInfo = False Then
                                    strFldValue = Convert.ToDateTime(row(fldIdx)).ToString(strDateTimeFormat)
                                Else
                                    strFldValue = Convert.ToDateTime(row(fldIdx)).ToString(cInfo)
                                End If

                            Case Else

                                ' Other types, such as integers and booleans, use their plain
                                ' ToString text, without quotes or separator replacement.
                                strFldValue = row(fldIdx).ToString()

                        End Select

                    End If
                    sb.Append(strFldValue).Append(strFldSepChr)

                Next fldIdx

                ' Removes the separator added after the last field of the row.
                sb.Remove(sb.Length - strFldSepChr.Length, strFldSepChr.Length)
                sbTemp.AppendLine(sb.ToString)
                ' Only data rows are counted, so the header line is not part of the returned
                ' number.
                lngRow = lngRow + 1
            Next row

            ' The ByRef text is always filled, whether or not a file is written.
            strRet_CSVText = sbTemp.ToString

            If blnGetCSVTextOnly = False Then
                Dim textFile As New clsTextFiles

                ' With blnAppend the text is added to the end of an existing file. The encoding
                ' name or number is passed on to clsTextFiles.
                textFile.WriteAllTextToFile(strCSVFileFullPath, strRet_CSVText, blnAppend, strEncodingNoOrName)
            End If

            Return lngRow

        Catch ex As Exception
            ' Errors are shown together with their stack trace, and the caller receives -1 instead
            ' of a row count.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return -1

        End Try

    End Function

    ''' <summary>
    ''' Only shows a message pointing to clsString and returns Nothing.
    ''' </summary>
    Public Function GetDataLineFieldValues() As String()
        'Schon verlegt nach clsString
        MsgBox("Use Methode in clsString !")
        Return Nothing
    End Function

    '20161231 aus clsString verlegt nach hier
    Public Function GetCsvFileAsDataTable(strCSVFileFullPath As String,
                                          Optional ByVal FMT As String = "Delimited",
                                          Optional ByVal HDR As String = "Yes",
                                          Optional ByVal CharacterSet As Integer = 65001,
                                          Optional ByVal strSELECT_ColNames As String = "*"
                                          ) As DataTable

        ' The Jet text driver treats the folder as the database and each file in it as a table. So
        ' the connection gets the directory, and the query gets the file name.
        Dim csvPath As String = System.IO.Path.GetDirectoryName(strCSVFileFullPath)
        Dim csvFileName As String = System.IO.Path.GetFileName(strCSVFileFullPath)

        ' FMT, HDR and CharacterSet go into the Extended Properties unchanged. HDR=Yes takes
        ' column names from the first line, and 65001 is the UTF-8 code page.
        Dim conStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & csvPath & ";" & _
                               "Extended Properties=""Text;FMT=" & FMT & ";HDR=" & HDR & ";CharacterSet=" & CharacterSet.ToString & """"

        '20170122: CONNECTION ERROR-1-Infiormation: http://stackoverflow.com/questions/1876841/the-microsoft-ace-oledb-12-0-provider-is-not-registered-on-the-local-machine-fo
        'Überlegung: auch x64-Bit-Machines bei dem das aufrufende Programm als x86 kompiliert wurde können damit arbeiten

        Dim conn As New OleDbConnection(conStr)
        Dim ds As New DataSet

        Try
            conn.Open()
            ' strSELECT_ColNames is inserted into the SELECT text exactly as given, so it can be
            ' "*" or a comma-separated list of column names.
            Dim cmd As New OleDbCommand("SELECT " & strSELECT_ColNames & " FROM [" & csvFileName & "]", conn)
            Dim da As New OleDbDataAdapter(cmd)
            da.Fill(ds)
            da.Dispose()
            ' Returns the first table filled by the adapter, which holds the rows of the CSV file.
            Return ds.Tables(0)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        Finally
            ' Runs on success and on error, so the connection is closed in both cases.
            conn.Close()
        End Try

    End Function


#Region " Enumerated types (ComVisible) "
    ''' <summary>
    ''' Exposed to COM so that COM callers can pass the field type to CSVFileToXML as a number.
    ''' </summary>
    <ComVisible(True)>
    Public Enum FldTypeEnum As Integer
        Delimited = 0
        FixedWidth = 1
    End Enum
#End Region



End Class
