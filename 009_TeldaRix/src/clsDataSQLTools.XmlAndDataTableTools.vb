Imports System.ComponentModel
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Partial Public Class clsDataSQLTools


    Public Function DataTableToXmlDoc(ByVal dt As System.Data.DataTable,
 Optional ByVal intXmlWriteMode As clsXML.XmlWriteModeEnum = clsXML.XmlWriteModeEnum.IgnoreSchema,
 Optional ByVal blnAddXmlDeclaration As Boolean = True,
 Optional ByVal blnAutoNameTableIfMissing As Boolean = True) As System.Xml.XmlDocument

        Dim xtw As System.Xml.XmlWriter = Nothing
        Dim xtr As System.Xml.XmlReader = Nothing
        Dim ms As New System.IO.MemoryStream
        Dim xd As System.Xml.XmlDocument
        Dim xds As System.Xml.XmlWriterSettings
        Dim xwm As System.Data.XmlWriteMode
        Dim xdl As System.Xml.XmlDeclaration

        Try
            xwm = CType(intXmlWriteMode, System.Data.XmlWriteMode)
            ' DataTable muss in XML-Serialisierung einen StammknotenNamen haben.
            ' Wird er im Stammknoten nicht angegehen, wird automatisch *TableName*1 oder *TableName** vergeben.
            ' Wenn aber *TableName* "" ist, entsteht kein gültiges XML.
            If dt.TableName = "" Then
                If blnAutoNameTableIfMissing Then
                    ' The "N" format has 32 hex digits. This takes 8 of them, giving a name like
                    ' "Tbl_" followed by 8 hex digits. The name stays on the caller's table after
                    ' the call.
                    dt.TableName = "Tbl_" & Guid.NewGuid.ToString("N").Substring(23, 8)
                Else
                    Throw New Exception("Die DataTable muss für den XML-Export einen TableName haben.")
                End If
            End If

            xds = New System.Xml.XmlWriterSettings
            With xds
                .Encoding = System.Text.Encoding.UTF8
                .Indent = True
            End With

            xtw = XmlWriter.Create(ms, xds)
            dt.WriteXml(ms, xwm)
            xtw.WriteStartDocument(True)

            ' The stream is rewound so that the reader starts at the first byte written.
            ms.Position = 0

            xtr = XmlReader.Create(ms)
            ' MoveToContent skips any declaration and leading white space, so the document is
            ' loaded starting at the root element.
            xtr.MoveToContent()


            xd = New XmlDocument
            xd.Load(xtr)

            If blnAddXmlDeclaration Then
                ' The declaration is built from the writer encoding, which gives "utf-8", with
                ' standalone set to "yes". It goes before the root so that it is the first node.
                xdl = xd.CreateXmlDeclaration("1.0", xds.Encoding.WebName, "yes")
                xd.InsertBefore(xdl, xd.DocumentElement)
            End If

            Return xd
        Catch ex As Exception
            ' Errors are shown to the user and Nothing is returned, so callers must check for
            ' Nothing.
            clsErrHandler.DisplayError(ex, "")
            Return Nothing
        Finally
            If xtw IsNot Nothing Then xtw.Close()
            If xtr IsNot Nothing Then xtr.Close()
            ms.Close()
        End Try
    End Function


    Public Function DataTableToXmlString(ByVal dt As System.Data.DataTable,
 Optional ByVal intXmlWriteMode As clsXML.XmlWriteModeEnum = clsXML.XmlWriteModeEnum.IgnoreSchema,
 Optional ByVal blnIndent As Boolean = True,
 Optional ByVal blnAddXmlDeclaration As Boolean = True,
 Optional ByVal blnAutoNameTableIfMissing As Boolean = True) As String


        Dim xtw As System.Xml.XmlWriter = Nothing
        Dim xtr As System.Xml.XmlReader = Nothing
        Dim ms As New System.IO.MemoryStream
        Dim xds As System.Xml.XmlWriterSettings

        Dim xwm As System.Data.XmlWriteMode

        Try
            xwm = CType(intXmlWriteMode, System.Data.XmlWriteMode)
            ' DataTable muss in XML-Serialisierung einen StammknotenNamen haben.
            ' Wird er im Stammknoten nicht angegehen, wird automatisch *TableName*1 oder *TableName** vergeben.
            ' Wenn aber *TableName* "" ist, entsteht kein gültiges XML.
            If dt.TableName = "" Then
                If blnAutoNameTableIfMissing Then
                    dt.TableName = "Tbl_" & Guid.NewGuid.ToString("N").Substring(23, 8)
                Else
                    Throw New Exception("Die DataTable muss für den XML-Export einen TableName haben.")
                End If
            End If

            xds = New System.Xml.XmlWriterSettings
            With xds
                .Encoding = System.Text.Encoding.UTF8
                .Indent = blnIndent
            End With

            xtw = System.Xml.XmlWriter.Create(ms, xds)


            dt.WriteXml(xtw, xwm)


            ms.Position = 0
            xtr = System.Xml.XmlReader.Create(ms)
            xtr.MoveToContent()

            If blnAddXmlDeclaration Then

                Dim xd As New System.Xml.XmlDocument
                Dim xdl As System.Xml.XmlDeclaration

                xdl = xd.CreateXmlDeclaration("1.0", xds.Encoding.WebName, "yes")

                ' ReadOuterXml returns the root element with all its content. The declaration is
                ' prefixed as plain text.
                Return xdl.OuterXml & vbNewLine & xtr.ReadOuterXml
            Else
                Return xtr.ReadOuterXml
            End If

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            ' On error the fixed text "$ERROR$" is returned, not Nothing. Callers compare against
            ' that text.
            Return "$ERROR$"
        Finally
            If xtw IsNot Nothing Then xtw.Close()
            If xtr IsNot Nothing Then xtr.Close()
            ms.Close()
        End Try

    End Function


    ''' <summary>Kopiert die Datenfelder einer DataRow in ein XmlElement-Objekt.</summary>
    ''' <param name="dr">Die DataRow, deren Inhalt exportiert werden soll.</param>
    ''' <param name="strNodeName">Der Name des Knotens des erzeugten XmlElement-Objekts.
    ''' Falls "$AutoFromTblName$" (=Default-Wert der Funktion) verwendet wird, wird der TableName der DataRow als Knotenname verwendet.
    ''' Ist die DataRow abgelöst (Detached), wird "Rec" als Knotenname verwendet.</param>
    ''' <param name="strDBNullKeyStr">Dieser String wird für DBNull-Werte geschrieben (Default = "").
    ''' Für XML-Zeilenserialisierung kann so z.B. ein 'Is.Nothing.Key' vorgegeben werden,
    ''' der beim Deserialisieren direkt erkennbar ist.</param>
    ''' <param name="blnNullStrToDBNull">Flag für das Verhalten bei String-Spalten mit Null-Länge (nur bei Typ: System.String).
    ''' blnNullStrToDBNull=True (Default): leerer String eines String-Feldes wird wie DBNull.Value als strDBNullKeyStr geschrieben.
    ''' blnNullStrToDBNull=False: leere Strings von String-Feldern bleiben leere Strings.</param>
    ''' <param name="ci">Die Kultur für die Konvertierung der Werte in Strings (Default: InvariantCulture).</param>
    ''' <remarks>Der Datentyp und die MaxLength der DataColumns werden als zusätzliche Attribute (DataType, MaxLength)
    ''' der Spaltenknoten mit serialisiert.
    ''' Dadurch kann ein solches Element wieder zur korrekten Belegung einer passenden DataRow verwendet werden.
    ''' Die Formatierung/Serialisierung der DataType-Werte für den Attributwert DataType ist kompatibel 
    ''' zu dem rekonstruierenden Deserialisierungscode in XmlElementToDataRow().<br></br>
    ''' Parameter ci, blnNullStrToDBNull, strDBNullKeyStr sollen bei XmlElementToDataRow() 
    ''' mit denselben Werten besetzt werden, wie bei der Serialisierung.</remarks>
    <ComVisible(False)>
    Public Shared Function DataRowToXmlElement(ByRef dr As DataRow,
 Optional ByVal strNodeName As String = "$AutoFromTblName$",
 Optional ByVal strDBNullKeyStr As String = "",
 Optional ByVal blnNullStrToDBNull As Boolean = True,
 Optional ByVal ci As CultureInfo = Nothing) As XmlElement

        Dim xEleValThisCol As XmlElement = Nothing
        Dim xEleColDef As XmlElement = Nothing
        Dim xAttr As XmlAttribute = Nothing

        Dim xd As New XmlDocument

        Dim strCurrColName As String = ""
        Dim strCurrColTypeFullName As String = ""
        Dim strCurrColValStr As String = ""

        Try

            ' Wenn die cultureinfo leer ist, wird sie auf InvariantCulture gesetzt
            If ci Is Nothing Then ci = CultureInfo.InvariantCulture


            ' Bei strNodeName = "$AutoFromTblName$" wird der Knotenname aus dem Tabellennamen abgeleitet.
            If strNodeName.Equals("$AutoFromTblName$", StringComparison.OrdinalIgnoreCase) Then
                If dr.RowState <> DataRowState.Detached Then
                    ' DataRow hat einen Tabellenverweis
                    strNodeName = dr.Table.TableName
                Else
                    ' DataRow ist abgelöst ("detached").
                    strNodeName = "Rec"
                End If
            Else
                ' strNodeName ist vorgegeben.
            End If


            ' The element belongs to the local XmlDocument. To place it in another document, it
            ' must be passed through ImportNode first.
            xEleValThisCol = xd.CreateElement(strNodeName)

            ' Serialisierung aller Felder
            For li_col = 0 To dr.ItemArray.Length - 1

                Dim dc_dest As DataColumn = dr.Table.Columns(li_col)
                Dim dt_dest As Type = dc_dest.DataType

                strCurrColName = dc_dest.ColumnName
                strCurrColTypeFullName = dt_dest.FullName


                xEleColDef = xd.CreateElement(strCurrColName)


                ' The full type name, e.g. "System.Int32", is written for a reader that rebuilds
                ' the value. XmlElementToDataRow converts by the destination column's own type.
                xAttr = xd.CreateAttribute("DataType")
                xAttr.InnerText = strCurrColTypeFullName
                xEleColDef.Attributes.Append(xAttr)


                xAttr = xd.CreateAttribute("MaxLength")
                ' An unlimited column has MaxLength -1, which is written as "-1".
                xAttr.InnerText = CStr(dc_dest.MaxLength)
                xEleColDef.Attributes.Append(xAttr)


                ' Konvertierung des Datenwerts der DataRow in einen String.
                If dr.IsNull(li_col) Then
                    strCurrColValStr = strDBNullKeyStr
                Else
                    ' The culture decides the text. Example: the Double 1.5 gives "1.5" with
                    ' InvariantCulture and "1,5" with de-DE. Reading must use the same culture.
                    If TypeOf dr(li_col) Is Byte() Then
                        strCurrColValStr = Convert.ToBase64String(DirectCast(dr(li_col), Byte()))
                    Else
                        strCurrColValStr = Convert.ToString(dr(li_col), ci)
                    End If
                    If blnNullStrToDBNull Then
                        ' With the default strDBNullKeyStr of "", an empty string and DBNull
                        ' produce the same text. On reading back, both become DBNull.
                        If dt_dest Is GetType(String) Then ' <-- WICHTIG: Reference equality (nicht value equality)!
                            If strCurrColValStr.Length = 0 Then
                                strCurrColValStr = strDBNullKeyStr
                            End If
                        End If
                    End If
                End If


                xEleColDef.InnerText = strCurrColValStr

                xEleValThisCol.AppendChild(xEleColDef)

            Next


            Return xEleValThisCol

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            Return Nothing
        End Try

    End Function


    ''' <summary>Überträgt die Werte eines mit DataRowToXmlElement() erzeugten XmlElement-Objekts in eine DataRow.</summary>
    ''' <param name="nRecElementNode_src">Mit der XmlElement-DatenQuelle für die dr_dest-Werte der Zieldatenzeile.</param>
    ''' <param name="dr_dest">Mit dem Zieldatensatz.</param>
    ''' <param name="strDBNullKeyStr">Dieser String entspricht dem 'Is.Nothing.Key'</param>
    ''' <param name="blnMissingFldToDBNull">True: Fehlt ein Feld im XmlElement, wird DBNull.Value für den Feldwert in der Ziel-DataRow gesetzt.
    ''' False (Default): der Feldwert bleibt unverändert.</param>
    ''' <param name="blnNullStrToDBNull">Flag für das Verhalten bei Quellwerten mit Null-Länge.
    ''' Kompatibilität in der Behandlung von leeren Strings und DBNull.Value.
    ''' blnNullStrToDBNull=True (Default): ein leerer Quellwert wird als DBNull.Value übernommen.
    ''' blnNullStrToDBNull=False: ein leerer Quellwert wird in den Spaltentyp konvertiert.</param>
    ''' <param name="blnRejectChangesOnException">True: im Fehlerfall werden die Änderungen der DataRow verworfen.</param>
    ''' <param name="ci">Die Kultur für die Konvertierung der Werte (Default: InvariantCulture).</param>
    ''' <remarks>Die Typkonvertierung erfolgt nach dem Datentyp der Spalten der Ziel-DataRow.
    ''' Für Felder, deren Quellwert des XmlElement-Strings strDBNullKeyStr ist, wird in das Datenfeld DBNull.Value 
    ''' geschrieben (klassische Nothing-Key-Methode).</remarks>
    <ComVisible(False)>
    Public Shared Function XmlElementToDataRow(ByRef nRecElementNode_src As System.Xml.XmlElement,
 ByRef dr_dest As DataRow,
 Optional ByVal strDBNullKeyStr As String = "",
 Optional ByVal blnMissingFldToDBNull As Boolean = False,
 Optional ByVal blnNullStrToDBNull As Boolean = True,
 Optional ByVal blnRejectChangesOnException As Boolean = False,
 Optional ByVal ci As CultureInfo = Nothing) As Boolean

        Dim xEleValThisCol As XmlElement = Nothing

        Dim strCurrColName As String = ""
        Dim strCurrColTypeFullName As String = ""
        Dim strCurrColValStr As String = Nothing
        Dim o As Object = Nothing


        Try

            ' Wenn die cultureinfo leer ist, wird sie auf InvariantCulture gesetzt
            If ci Is Nothing Then ci = CultureInfo.InvariantCulture


            ' Lookup nach Spaltenname der Spalte des Zielfeldes.

            For ic = 0 To dr_dest.ItemArray.Length - 1
                strCurrColName = dr_dest.Table.Columns(ic).ColumnName
                strCurrColTypeFullName = dr_dest.Table.Columns(ic).DataType.FullName
                ' The column name is used as an XPath child name, so it must be a valid XML name.
                ' Only the first child element with that name is read.
                xEleValThisCol = DirectCast(nRecElementNode_src.SelectSingleNode(strCurrColName), System.Xml.XmlElement)

                If Not xEleValThisCol Is Nothing Then
                    ' Feld gefunden, Wert deserialisieren.

                    strCurrColValStr = xEleValThisCol.InnerText


                    ' The key is compared ignoring case and is checked before blnNullStrToDBNull.
                    ' With the default key "", empty text always becomes DBNull, regardless of
                    ' that flag.
                    If strCurrColValStr.Equals(strDBNullKeyStr, StringComparison.OrdinalIgnoreCase) Then
                        ' Das Feld enthält strDBNullKeyStr => DBNull.Value belegen
                        o = DBNull.Value
                    Else
                        ' Das Feld enthält einen "normalen" Import-Wert.
                        If blnNullStrToDBNull Then
                            ' Für Werte mit Null-Länge (leerer String) => DBNull.Value
                            If strCurrColValStr.Length = 0 Then
                                o = DBNull.Value
                            Else
                                ' The type comes from the destination column, not from the
                                ' DataType attribute in the XML. A value that does not convert
                                ' throws. Columns processed before that point keep their new
                                ' values unless blnRejectChangesOnException is True.
                                o = Convert.ChangeType(strCurrColValStr, Type.GetType(strCurrColTypeFullName), ci)
                            End If
                        Else
                            ' Feldwert aus xml laden.
                            o = Convert.ChangeType(strCurrColValStr, Type.GetType(strCurrColTypeFullName), ci)
                        End If
                    End If

                    ' Feldwert in die DataRow kopieren
                    dr_dest.Item(ic) = o
                Else
                    ' Quellfeld fehlt im xml, abh. v. blnMissingFldToDBNull, Zielfeld belegen oder ignorieren.
                    If blnMissingFldToDBNull Then
                        ' Feld mit DBNull.Value überschreiben
                        o = DBNull.Value
                        dr_dest.Item(ic) = o
                    Else
                        ' Feldwert unverändert lassen.
                    End If

                End If

            Next

            Return True
        Catch ex As Exception
            If blnRejectChangesOnException Then
                ' RejectChanges restores the values last accepted on the row. This undoes every
                ' column written in this call, and also any earlier unaccepted edits.
                dr_dest.RejectChanges()
            End If
            clsErrHandler.DisplayError(ex, "")
            Return False
        End Try

    End Function


    ''' <summary>Kopiert eine übergebene DataRow mittels dst_dr = drSrc.Table.NewRow(); dst_dr.ItemArray = drSrc.ItemArray.Clone()</summary>
    ''' <param name="drSrc">Die Quelldatenzeile</param>
    ''' <returns>Eine kompatible neue Datenzeile in der selben Datentabellenstruktur</returns>
    ''' <remarks>Empfohlene Funktion zum Kopieren einer DataRow.</remarks>
    <ComVisible(False)>
    Public Shared Function CopyDataRow(ByVal drSrc As DataRow) As DataRow
        ' Returns Nothing for a missing row or a row without a table. The new row is detached and
        ' must be added to Rows by the caller.
        If Not drSrc Is Nothing Then
            If Not drSrc.Table Is Nothing Then
                Dim dr As DataRow = drSrc.Table.NewRow()
                ' ItemArray values are copied by reference, so mutable objects in fields are
                ' shared between both rows.
                dr.ItemArray = DirectCast(drSrc.ItemArray.Clone, Object())
                Return dr
            End If
        End If
        Return Nothing
    End Function

    Public Shared Function CloneDataRow(ByVal drSrc As DataRow) As DataRow
        If Not drSrc Is Nothing Then
            If Not drSrc.Table Is Nothing Then
                Dim dr As DataRow = drSrc.Table.NewRow()
                dr.ItemArray = DirectCast(drSrc.ItemArray.Clone, Object())
                Return dr
            End If
        End If
        Return Nothing
    End Function

    Public Shared Function TryGetColumnValue(ByVal dr As DataRow, ByVal strColName As String, Optional ByRef objRetColValue As Object = Nothing, Optional ByVal blnDBNullIsValid As Boolean = True) As Boolean
        Try
            ' An unknown column throws and returns False, leaving objRetColValue unchanged. A
            ' DBNull rejected by blnDBNullIsValid is still assigned before False is returned.
            objRetColValue = dr(strColName)
            If blnDBNullIsValid = False AndAlso DBNull.Value.Equals(objRetColValue) Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    <ComVisible(False)>
    Public Shared Function DataColumnArrToColumnNamesList(ByVal colArr() As DataColumn) As List(Of String)

        Dim strColName As String = ""
        Dim lstColNames As New List(Of String)

        Try


            ' A Nothing array throws and yields an empty list.
            For Each col As DataColumn In colArr
                lstColNames.Add(col.ColumnName)
            Next

            Return lstColNames
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            Return New List(Of String)
        End Try
    End Function

    <DebuggerStepThrough()>
    Public Shared Function GetDataTableColumnNamesList(ByRef dt As DataTable) As List(Of String)

        Dim col As DataColumn

        Dim lstColNames As List(Of String)

        Try
            lstColNames = New List(Of String)

            If Not dt Is Nothing Then
                For Each col In dt.Columns
                    lstColNames.Add(col.ColumnName)
                Next
            Else
                ' A missing table yields Nothing rather than an empty list.
                lstColNames = Nothing
            End If
            Return lstColNames

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            Return Nothing
        End Try

    End Function


    <DebuggerStepThrough()>
    <ComVisible(False)>
    Public Shared Function GetDataTableDistinctRows(ByVal dt_src As DataTable, ByVal strColNameArr() As String, Optional ByVal strTblName As String = "", Optional ByVal strSort As String = "") As DataTable

        Dim dt_result As New DataTable
        Dim dv As DataView

        Try
            If String.IsNullOrEmpty(strTblName) Then strTblName = dt_src.TableName

            If String.IsNullOrEmpty(strSort) Then
                ' DefaultView carries whatever RowFilter and Sort are already set on the source
                ' table. The sorted branch below uses a fresh DataView, so that existing filter is
                ' not applied there.
                dt_result = dt_src.DefaultView.ToTable(strTblName, True, strColNameArr)
            Else
                dv = New DataView(dt_src)
                dv.Sort = strSort
                dt_result = dv.ToTable(strTblName, True, strColNameArr)
            End If

            Return dt_result
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            Return Nothing
        End Try

    End Function

    ''' <summary>Gibt einen {nach Kriterien der Parameter strCrit und optional strSort gefilterten} abgelösten DataTable zurück.</summary>
    ''' <param name="dtUnfiltered">Der zu kopierende, ungefilterte Quell-DataTable</param>
    ''' <param name="strCrit">Der dtUnfiltered-Filterstring (Initial="").</param>
    ''' <param name="strSort">Optionaler Sortierstring oder Initial="".</param>
    ''' <param name="strTblName">Optionaler/zu setzender Name des Ergebnis(Ziel-)DT, 
    ''' Initial="" (ändert den Namen des Ziel-dt nicht).</param>
    ''' <returns>Der gefilterte abgelöste Ziel-DT.</returns>
    <DebuggerStepThrough()>
    <ComVisible(False)>
    Public Shared Function GetFilteredSortedDataTblCopy(ByVal dtUnfiltered As DataTable, ByVal strCrit As String, Optional ByVal strSort As String = "", Optional ByVal strTblName As String = "") As DataTable

        Dim dt_result As New DataTable
        Dim dv As DataView

        Try

            If dtUnfiltered Is Nothing Then
                Return Nothing
            End If

            If String.IsNullOrEmpty(strCrit) AndAlso
            String.IsNullOrEmpty(strSort) Then
                ' Filterstring und Sortierstring leer, nur eine abgelöste Kopie des DTs.
                dt_result = dtUnfiltered.Copy()
                If Not String.IsNullOrEmpty(strTblName) Then dt_result.TableName = strTblName
                Return dt_result
            End If

            dv = New DataView(dtUnfiltered)

            If Not String.IsNullOrEmpty(strCrit) Then
                dv.RowFilter = strCrit
            End If

            If Not String.IsNullOrEmpty(strSort) Then
                dv.Sort = strSort
            End If

            dt_result = dv.ToTable()

            ' Wenn gefordert, Setzen des übergebenen Zieltabellennamens
            If Not String.IsNullOrEmpty(strTblName) Then dt_result.TableName = strTblName

            Return dt_result
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            Return Nothing
        End Try

    End Function


    Public Shared Function IsSelectStatement(ByVal strSELECT As String) As Boolean
        Try
            If String.IsNullOrEmpty(strSELECT) Then Return False
            strSELECT = strSELECT.Trim()
            ' "SELECT *" is the shortest accepted text at 8 characters. Anything shorter returns
            ' False before any Substring can run past the end.
            If strSELECT.Length < 8 Then Return False
            ' Substring(0, 7) takes the keyword plus the next character, and TrimEnd with an empty
            ' array strips only white space. So "SELECT a" and "SELECT\tx" match, but "SELECTED"
            ' and "SELECT*" do not. Text starting with a comment, a parenthesis or WITH returns
            ' False.
            If strSELECT.Substring(0, 7).TrimEnd({}).Equals("SELECT", StringComparison.OrdinalIgnoreCase) Then Return True
            ' This checks the 9-letter TRANSFORM keyword plus one following character, the same
            ' way as above. It needs at least 10 characters.
            If strSELECT.Length >= 10 AndAlso strSELECT.Substring(0, 10).TrimEnd({}).Equals("TRANSFORM", StringComparison.OrdinalIgnoreCase) Then Return True
            Return False
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            Return False
        End Try
    End Function


    <ComVisible(True)>
    <DebuggerStepThrough()> _
    Public Function IsSelectStatementCOM(ByVal strSELECT As String) As Boolean
        Try
            ' COM sees only instance members, so this wraps the Shared function.
            Return IsSelectStatement(strSELECT)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            Return False
        End Try
    End Function


    ''' <summary>Für alle DataTable-Spalten, deren DataType System.Boolean (vb=Boolean) ist und deren Default-Wert 
    ''' DBNull.Value ist, wird der Default-Wert auf DftValIfIsDBNull gesetzt.</summary>
    ''' <param name="dt">Der Ziel-DataTable, dessen Boolean-Spalten geprüft werden sollen.</param>
    ''' <param name="DftValIfIsDBNull">(Default = False). Dieser Wert wird als Default-Wert (=Datenfeld-Initialwert) 
    ''' für alle Boolean-Spalten gesetzt, deren Default-Wert DBNull.Value ist.</param>
    ''' <returns>Gibt die Anzahl der geänderten (Boolean) Default-Spalten-Werte zurück. (=0 => keine Boolean-Spalte geändert).
    ''' Im Fehlerfall wird -1 zurückgegeben.</returns>
    ''' <remarks>So können Boolean-Datenspalten in einer DataTable-Def mit einem festen Wert statt DBNull.Value vorbelegt werden.</remarks>
    <DebuggerStepThrough()>
    <ComVisible(False)>
    Public Shared Function SetDataTableBooleanColumnsDftVal(ByRef dt As DataTable, Optional ByVal DftValIfIsDBNull As Boolean = False) As Integer

        Dim intModCnt As Integer

        Try


            ' A missing table returns 0, not the -1 used for errors.
            If dt Is Nothing Then Return 0
            For Each dc As DataColumn In dt.Columns
                If Type.GetTypeCode(dc.DataType) = System.TypeCode.[Boolean] Then
                    ' DBNull.Value is a single instance, so reference comparison finds every
                    ' DBNull default. Only rows created after this change receive the new default.
                    If dc.DefaultValue Is DBNull.Value Then
                        ' DBNull-Default durch DftValIfIsDBNull ersetzen
                        dc.DefaultValue = DftValIfIsDBNull
                        intModCnt += 1
                    End If
                End If
            Next

            Return intModCnt

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            Return -1
        End Try

    End Function

    <ComVisible(False)>
    Public Shared Function CreateDataTableDfn(ByVal objColNameColTypeOrNameArr() As Object,
Optional ByVal strPrimKeyColNames As String = "",
Optional ByVal strTblName As String = "",
Optional ByVal strAutoIncrementColName As String = "") As DataTable

        Dim col As DataColumn
        Dim dt As New DataTable

        Try

            If Not String.IsNullOrEmpty(strTblName) Then dt.TableName = strTblName

            ' Erzeugung der DataTable-Datenfeldstruktur.
            For i = 0 To objColNameColTypeOrNameArr.Length - 2 Step 2

                Dim strColName As String = CStr(objColNameColTypeOrNameArr(i))
                Dim SysTyp As System.Type = Nothing
                Dim o As Object = objColNameColTypeOrNameArr(i + 1)

                If o.GetType() Is GetType(String) Then
                    ' A type name string must be a full name that Type.GetType can resolve, e.g.
                    ' "System.Int32".
                    SysTyp = Type.GetType(o.ToString)
                Else
                    ' Any element that is neither a String nor a Type makes DirectCast throw, and
                    ' the whole call returns Nothing.
                    SysTyp = DirectCast(o, Type)
                End If


                col = New DataColumn(strColName, SysTyp)

                dt.Columns.Add(col)
            Next

            ' Nur ein direktes Feld kann AutoIncrement sein.
            If Not String.IsNullOrEmpty(strAutoIncrementColName) Then
                ' An unknown column name gives Nothing here, so the next line throws and the call
                ' returns Nothing.
                Dim dc As DataColumn = dt.Columns(strAutoIncrementColName)
                dc.AutoIncrement = True
                ' New rows are numbered 1, 2, 3 and so on.
                dc.AutoIncrementSeed = 1
                dc.AutoIncrementStep = 1
            End If


            ' Primärschlüsselfelder festlegen

            If Not String.IsNullOrEmpty(strPrimKeyColNames) Then
                ' Die Primärschlüssel-Feldnamen sind durch Komma oder Semikolon getrennt
                Dim colPrimKeyColsNameAr() As DataColumn
                Dim lstPrimKeyCols As New List(Of DataColumn)
                ' Commas are turned into semicolons so that either separator works. Example: "ID,
                ' Nr;Pos" gives "ID", "Nr" and "Pos" after Trim.
                Dim ar() As String = Replace(strPrimKeyColNames, ",", ";").Split(";"c)

                For Each fld As String In ar
                    lstPrimKeyCols.Add(dt.Columns(fld.Trim))
                Next

                colPrimKeyColsNameAr = lstPrimKeyCols.ToArray
                ' Setting PrimaryKey adds a unique constraint and makes these columns
                ' non-nullable.
                dt.PrimaryKey = colPrimKeyColsNameAr
            End If

            Return dt
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            Return Nothing
        End Try

    End Function


    Public Function CreateDataTableDfnCOM(<MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef strColNameColTypeNameArr() As String,
Optional ByVal strPrimKeyColNames As String = "",
Optional ByVal strTblName As String = "",
Optional ByVal strAutoIncrementColName As String = "") As DataTable

        ' A String array is passed where an Object array is expected, so every type element must
        ' be a type name string.
        Return CreateDataTableDfn(strColNameColTypeNameArr, strPrimKeyColNames, strTblName, strAutoIncrementColName)

    End Function


    ''' <summary>Erzeugt eine 1-dimensionale Liste von Text-Blöcken, die als Kriterienlisten der Form 'Fld IN (1,3,5...)' 
    ''' zur Anwendung für DB-Updates für eine DataTable mittels eines DataAdapters eingesetzt werden können.</summary>
    ''' <param name="dt">(mit dem zu bearbeitenden DataTable)</param>
    ''' <param name="strPrimKeyFldName">Der Name der typbeliebigen PrimKey-Quellfelds der konkreten dt-Instanz.</param>
    ''' <param name="intDBSysID">Das DBMS-System, IdNr.</param>
    ''' <param name="strTblCrit">Ein DataTable-Kriterienstring.</param>
    ''' <param name="intKeyValueSqlCritInListMaxLen">Die Maximale Länge eines Listenblocks in der Ergebnisliste.</param>
    ''' <returns>Liste der KriterienBlocks, die jeweils als *Kriteriumsteil fürs DB-Löschen* eingesetzt werden können.</returns>
    ''' <remarks>Die generierten Blöcke enthalten die kommagetrennten Werte (wert1,'wert2'...) pro Block, ohne FeldName IN (...).
    ''' Die Liste kann in einer Schleife zur Realisierung eines Ersetzungs-DB-'UPDATEs' benutzt werden, 
    ''' indem jeder Block in einem DELETE FROM tblName WHERE FeldName IN (Block) angewendet wird.</remarks>
    Public Shared Function CreateDataTblPrimKeyCritBlockList(ByVal dt As DataTable, ByVal strPrimKeyFldName As String, ByVal intDBSysID As DBSysEnum, Optional ByVal strTblCrit As String = "", Optional ByVal intKeyValueSqlCritInListMaxLen As Integer = 500) As List(Of String)

        Dim arr_dr As System.Data.DataRow() = Nothing
        Dim li_recCntBlock As Integer
        Dim lngPrimKeyColOrd As Integer
        Dim lngPrimKeyColValCnt As Integer
        Dim strPrimKeyBlock As New StringBuilder
        Dim strPrimKeyVal As String = ""
        Dim typpcd_PrimKey As TypeCode

        Dim lstPrimKeyBlocks As New List(Of String)


        Try
            ' Ordinal und Typ der Primärschlüsselspalte ermitteln
            With dt.Columns(strPrimKeyFldName)
                lngPrimKeyColOrd = .Ordinal
                typpcd_PrimKey = Type.GetTypeCode(.DataType)
            End With

            ' Selektiere Records nach akt. Filter.
            arr_dr = dt.Select(strTblCrit)

            lngPrimKeyColValCnt = arr_dr.Length

            For li_recCntBlock = 0 To lngPrimKeyColValCnt - 1

                strPrimKeyVal = ""

                ' Ganzzahlige PrimKeys ohne, alle anderen in SQL-Form mit Begrenzungszeichen.
                Select Case typpcd_PrimKey
                    ' Integer keys are written bare. All other types go through CreateSQLWhereForm
                    ' with the DBMS id, so they get the delimiters for that system.
                    Case TypeCode.Int32
                        ' Eigentliche PrimaryKey-Werte tokenisieren, hier Int32
                        strPrimKeyVal = arr_dr(li_recCntBlock)(lngPrimKeyColOrd).ToString
                    Case TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.UInt32,
                TypeCode.Int64, TypeCode.UInt64
                        ' Eigentliche PrimaryKey-Werte tokenisieren, hier alle anderen Ganzzahltypen inkl. Byte
                        strPrimKeyVal = arr_dr(li_recCntBlock)(lngPrimKeyColOrd).ToString
                    Case Else
                        strPrimKeyVal = CreateSQLWhereForm(arr_dr(li_recCntBlock)(lngPrimKeyColOrd), intDBSysID, typpcd_PrimKey)
                End Select


                ' Erzeuge Teilschlüssel => intKeyValueSqlCritInListMaxLen
                strPrimKeyBlock.Append(strPrimKeyVal).Append(",")

                ' A block is closed only after the value that reaches the limit has been appended,
                ' so the limit is a threshold rather than a hard cap. Example: with a limit of 500
                ' and 4-digit keys (5 characters with comma), the block closes after 100 keys at
                ' length 500 and is stored as 499 characters without the last comma. Longer keys
                ' can push a block past 500.
                If li_recCntBlock = lngPrimKeyColValCnt - 1 OrElse strPrimKeyBlock.Length >= intKeyValueSqlCritInListMaxLen Then

                    ' Entferne das letzte Trennzeichen und mache Blockeintrag dieser Gruppe
                    strPrimKeyBlock.Remove(strPrimKeyBlock.Length - ",".Length, ",".Length)
                    lstPrimKeyBlocks.Add(strPrimKeyBlock.ToString)
                    strPrimKeyBlock.Clear()
                End If
            Next

            Return lstPrimKeyBlocks

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            Return Nothing
        End Try

    End Function


    ''' <summary>Erzeugt eine 2-dimensionale Liste von Werte-Blöcken, die jeweils als Wertebereichslisten 
    ''' zur Anwendung für DB-Updates einer DataTableSpalte bzgl. eines Fremdschlüsselfeldes mittels DataAdapter oder
    ''' eines Pseudo-Fremdschlüsselfeldes (PK-Feld) eingesetzt werden können.</summary>
    ''' <param name="dt">(mit dem zu bearbeitenden DataTable)</param>
    ''' <param name="strFldName">Der Name eines typbeliebigen Fremdschlüsselfeldes.</param>
    ''' <param name="blnGetDistinctValues">(Default=True) Die PK- oder FK-Werte werden als eindeutige Werte
    ''' in die Blöcke übernommen. False: Mehrfachwerte werden zugelassen.</param>
    ''' <param name="strTblCrit">Ein DataTable-Kriterienstring, Default = "", d.h. alle Records.</param>
    ''' <param name="intMaxValesPerBlock">Die maximale Anzahl von Werten pro Block.</param>
    ''' <param name="intMaxLenStringPerBlock">Die maximale Länge des Strings der zusammengefügten Werte eines Blocks.</param>
    ''' <param name="strStringValSepChar">Das Trennzeichen, das bei der Längenberechnung zwischen den Werten gezählt wird.</param>
    ''' <returns>Liste der Werteblöcke (Object-Arrays mit den typbeliebigen Werten).</returns>
    Public Shared Function CreateDataTblFldValuesBlockList(ByVal dt As DataTable,
 ByVal strFldName As String,
 Optional ByVal blnGetDistinctValues As Boolean = True,
 Optional ByVal strTblCrit As String = "",
 Optional ByVal intMaxValesPerBlock As Integer = 100,
 Optional ByVal intMaxLenStringPerBlock As Integer = 500,
 Optional ByVal strStringValSepChar As String = ",") As List(Of Object())

        Dim arr_dr As System.Data.DataRow() = Nothing
        Dim li_totalRecCnt As Integer
        Dim li_recCntBlock As Integer
        Dim lngTblColOrd As Integer
        Dim strValue As String = ""

        Dim lstCritParts As New List(Of Object)
        Dim strCritPartStr As New StringBuilder()
        Dim lstCritPartsBlocks As New List(Of Object())

        Try

            ' Datenbasis nach strTblCrit ermitteln
            Dim dtFldValsFilt As DataTable = Nothing

            If String.IsNullOrEmpty(strTblCrit) Then
                dtFldValsFilt = dt
            Else
                ' Nur die Datensätze nach strTblCrit übernehmen.
                dtFldValsFilt = dt.Clone()
                Dim arr_drFilt As DataRow() = dt.Select(strTblCrit)
                If arr_drFilt.Length > 0 Then dtFldValsFilt = arr_drFilt.CopyToDataTable()
            End If

            ' Ist die Spalte der einzige Primärschlüssel, sind ihre Werte bereits eindeutig.
            If ((dtFldValsFilt.PrimaryKey.Length = 1) AndAlso
            (dtFldValsFilt.PrimaryKey.Contains(dtFldValsFilt.Columns(strFldName)))) OrElse
            Not blnGetDistinctValues Then

            Else
                ' Sonst werden die eindeutigen Werte der Spalte über eine DataView ermittelt.
                dtFldValsFilt = GetDataTableDistinctRows(dtFldValsFilt, New String() {strFldName})
            End If


            With dtFldValsFilt.Columns(strFldName)
                lngTblColOrd = .Ordinal
            End With

            ' Selektiere Records nach akt. Filter.
            arr_dr = dtFldValsFilt.Select()

            li_totalRecCnt = arr_dr.Length

            Dim ctr_RecLoop = 0

            For li_recCntBlock = 0 To li_totalRecCnt - 1

                strValue = ""

                ctr_RecLoop += 1

                ' Zwischenspeicherung des Wertes
                lstCritParts.Add(arr_dr(li_recCntBlock)(lngTblColOrd))
                strValue = arr_dr(li_recCntBlock)(lngTblColOrd).ToString
                strCritPartStr.Append(strValue).Append(strStringValSepChar)

                ' Erzeuge den Critpart-Array = Block
                If li_recCntBlock = li_totalRecCnt - 1 OrElse
                strCritPartStr.Length >= intMaxLenStringPerBlock OrElse
                ctr_RecLoop >= intMaxValesPerBlock Then

                    Dim arrObj As Object() = Nothing
                    ' The list always holds at least the value just added, so the array has at
                    ' least one element.
                    ReDim arrObj(lstCritParts.Count - 1)
                    lstCritParts.CopyTo(arrObj)
                    lstCritPartsBlocks.Add(arrObj)

                    lstCritParts.Clear()
                    strCritPartStr.Clear()

                    ctr_RecLoop = 0
                End If

            Next

            Return lstCritPartsBlocks

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            Return Nothing
        End Try

    End Function


    ''' <summary>Erzeugt einen Parameter mit der übergebenen Parameterdefinition für das DbCommand-Objekt.</summary>
    ''' <param name="cmd">Das DbCommand-Objekt.</param>
    ''' <param name="strName">Name des erzeugten Parameters.</param>
    ''' <param name="strSrcColumn">Optionaler 'SourceColumn'-Name, sonst in der Regel ""=>Default.</param>
    ''' <param name="objValue">Der Parameterinhalt</param>
    ''' <param name="paramType">Optionaler Parametertyp, sonst in der Regel Nothing=>Default.</param>
    ''' <param name="blnAddToCmd">True (Default): der erzeugte Parameter wird der Parameterliste des DbCommand-Objekts angefügt.
    ''' False: der Parameter wird nur erzeugt und zurückgegeben.</param>
    ''' <returns>Das neue erzeugte Parameterobjekt.</returns>
    ''' <remarks>Empfohlene Funktion für Parametererzeugung.</remarks>
    Public Shared Function CreateParameter(ByVal cmd As DbCommand, ByVal strName As String, ByVal strSrcColumn As String, ByVal objValue As Object, Optional paramType As Nullable(Of DbType) = Nothing, Optional ByVal blnAddToCmd As Boolean = True) As DbParameter

        Try
            ' Bei MS Access werden Datums-/Zeitwerte auf Sekunden begrenzt.
            If objValue IsNot Nothing AndAlso (paramType.Equals(System.Data.DbType.DateTime) OrElse objValue.GetType.Equals(GetType(System.DateTime))) AndAlso GetDBSystemIDFromConnectionType(cmd.Connection).Equals(clsDataSQLTools.DBSysEnum.MSAccess) AndAlso
            Not DBNull.Value.Equals(objValue) Then
                objValue = clsDateTime.LimitDateTimeOnSeconds(DirectCast(objValue, DateTime?), True, Nothing)
            End If

            Dim p As DbParameter = cmd.CreateParameter
            p.ParameterName = strName
            If Not String.IsNullOrEmpty(strSrcColumn) Then p.SourceColumn = strSrcColumn
            ' Without paramType the provider derives the DbType from the value.
            If paramType IsNot Nothing Then p.DbType = CType(paramType, DbType)
            p.Value = objValue
            ' With blnAddToCmd False, the parameter is created but belongs to no parameter
            ' collection yet.
            If blnAddToCmd Then
                cmd.Parameters.Add(p)
            End If

            Return p
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "")
            Return Nothing
        End Try
    End Function

End Class
