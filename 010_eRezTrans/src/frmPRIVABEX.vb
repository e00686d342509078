Imports System.Data.OleDb
Imports System.Xml 'oder: ADD PROJECT REFERENCE --> .NET --> System.Xml
Imports ValdeLin


''' <summary>
''' Keeps the settings document, the shared connection and both data tables for the lifetime of the
''' form; each public routine below reads one of them or rebuilds it.
''' </summary>
Public Class frmPRIVABEX
    ''' <summary>
    ''' Selects which web form DataToWebForm fills, and which settings node, DocFormIdx or
    ''' DocFormIdxPat, GetWebFormIdx reads for the form's index on the page.
    ''' </summary>
    Friend Enum DataContentEnum
        DataContent_Rezept = 1
        DataContent_PatStammDaten = 2
    End Enum


    ''' <summary>
    ''' Loaded in OnLoad. Every map lookup, form index, start address and e-mail command is read
    ''' from this document, so none of the routines below can work before OnLoad has run.
    ''' </summary>
    Private _setPRIVABEX As XmlDocument
    ''' <summary>
    ''' InitPRIVABEX, ShowRezDetails, RezDataToPRIVABEXTable and DataToWebForm each replace this
    ''' with a freshly opened connection and close it again in their Finally blocks.
    ''' </summary>
    Private _cnn As New OleDbConnection
    ''' <summary>
    ''' Inserted word for word after WHERE in the RezHead query of InitPRIVABEX, so it decides which
    ''' prescriptions the grid and the export see.
    ''' </summary>
    Friend Property CritForRez As String = ""
    ''' <summary>
    ''' Set by InitPRIVABEX only after the grid is bound; until then ShowRezDetails returns at once,
    ''' so grid clicks never read a RezID cell that does not exist yet.
    ''' </summary>
    Private _InitDone As Boolean = False
    ''' <summary>
    ''' Holds every prescription fetched by InitPRIVABEX, ticked or not.
    ''' </summary>
    Private _dtRez As DataTable
    ''' <summary>
    ''' Rebuilt on every export by RezDataToPRIVABEXTable with one row per complete prescription;
    ''' PRIVABEXTableToXmlFile writes these rows and Button1_Click compares their count with _dtRez.
    ''' </summary>
    Private _dtPRIVABEX As DataTable = Nothing
    Private _FileUploadURL As String = ""


    ''' <summary>
    ''' Template of one delivery record. It has the same eleven element names, in the same order, as
    ''' the columns of CreatePRIVABEXTblStructure, and each element carries a description and a type
    ''' attribute.
    ''' </summary>
    Private Const conXmlRecBase = "<delivery>" &
        "<medicine description=""hergestelltes Medikament"" type=""string""></medicine>" &
        "<manufacture_date description=""Herstellungsdatum"" type=""datetime""></manufacture_date>" &
        "<ship_date description=""Abgabedatum"" type=""date""></ship_date>" &
        "<manufacturer></manufacturer>" &
        "<batchnumber description=""patientenindividuelle Chargennumer"" type=""string""></batchnumber>" &
        "<originalbatchnumber description=""Originalcharge"" type=""string""></originalbatchnumber>" &
        "<subcontractor description=""Lohnhersteller ja/nein"" type=""boolean""></subcontractor>" &
        "<first_name description=""Nachname Patient"" type=""string""></first_name>" &
        "<last_name description=""Vorname Patient"" type=""string""></last_name>" &
        "<birthday description=""Geburtsdatum Patient"" type=""date""></birthday>" &
        "<insurance_policy_number description=""KV-Nummer Patient"" type=""string""></insurance_policy_number>" &
    "</delivery>"

    ''' <summary>
    ''' Rebuilds _dtPRIVABEX from every row of _dtRez. A prescription enters only when all eleven fields
    ''' are filled, and it is then ticked "ok". Returns False only for an empty grid or an
    ''' exception, so True can come with zero exported rows.
    ''' </summary>
    Public Function RezDataToPRIVABEXTable(strCritForRez As String) As Boolean
        Dim row As DataRow = Nothing
        Dim dr As OleDbDataReader = Nothing, cmd As OleDbCommand
        Dim intRezID As Integer = 0
        Dim strRezeptXml As String = ""
        Dim docR As XmlDocument = Nothing
        Dim strHashCode As String = ""
        Dim intRezPosID As Integer = 0
        Dim strSBRefNO As String = ""
        Dim intCharge As Integer
        ' Collects the gaps found for the current prescription; every lookup stage adds to it, and
        ' a set flag skips the prescription at the next Continue For.
        Dim blnMissingDataHappened As Boolean = False
        Dim strCell As String = ""
        Dim dtHerstellSB As Date
        ' Declared as Object rather than Date so it can hold DBNull.Value from TermDat and be
        ' tested with IsDBNull before falling back to the manufacture date.
        Dim dtVerfallSB As Object = DBNull.Value
        Dim intArtID As Integer = 0
        Dim intArtLagerID As Integer = 0
        Dim strPatNachName As String = "", strPatVorName As String = ""
        Dim dtPatGebDat As Object = DBNull.Value, strPatKvNr As String = ""
        Dim strSBChB As String = ""
        Dim intGPID As Integer

        ' Any exception from here on ends the whole export in the Catch with False, not just the
        ' current prescription, for example a RezID without a RezHead row or an XPath below that
        ' finds no node.
        Try
            'Init the target Rec-Table:
            _dtPRIVABEX = CreatePRIVABEXTblStructure()

            'wenn noch nicht geöffnet, Conn öffnen:
            _cnn = clsOleDB.OpenAccessDBAsConnection(My.Settings.SBDatFullPath, g_conSBPwd)

            'Command-Objekt erzeugen und mit der Command-Line und Connection versehen:
            cmd = New OleDbCommand
            ' A single command object serves every query of every prescription; only its text and
            ' its parameters change between queries.
            cmd.Connection = _cnn

            ' Counts the rows of the grid's filtered view, so the export stops here when every row
            ' is already ticked "ok", even though _dtRez still holds those rows.
            If dgvRezList.RowCount = 0 Then
                MsgBox("Die Liste der Rezepte ist leer!" & vbCrLf &
                       "Es sind ggf. bereits alle als ""OK"" gekennzeichnet worden." & vbCrLf &
                       "(Bitte das ""OK-Häkchen"" erst NACH erfolgreichem Versenden setzen.)")
                Return False
            End If
            ' Walks _dtRez itself, not the grid's view, so rows that were ticked "ok" and hidden
            ' earlier are looked up again in this run.
            For Each row In _dtRez.Rows
                ' Reset for each prescription, so a gap in one row never skips the next one.
                blnMissingDataHappened = False

                intRezID = CType(row.Item("RezID"), Integer)
                cmd.CommandText = "SELECT * FROM RezHead WHERE RezID=" & intRezID.ToString
                dr = cmd.ExecuteReader
                dr.Read()

                ' Appending "" turns a DBNull column into an empty string, so a prescription with
                ' no stored XML is flagged here instead of throwing.
                strRezeptXml = dr.Item("eRezXML") & ""
                If Not String.IsNullOrEmpty(strRezeptXml) Then
                    docR = New XmlDocument
                    docR.LoadXml(strRezeptXml)

                    ' SelectSingleNode returns the first match, so only the first Pos in PosList
                    ' supplies these values; SBRef then becomes the ZubMixID key of the ZubDet and
                    ' ZubArtDoku queries below.
                    intRezPosID = Integer.Parse(docR.DocumentElement.SelectSingleNode("PosList/Pos/RezPosID").InnerText)
                    strSBRefNO = docR.DocumentElement.SelectSingleNode("PosList/Pos/RpExt/DokuArtList/FiveRxCharge/SBRef").InnerText
                    intCharge = Integer.Parse(docR.DocumentElement.SelectSingleNode("PosList/Pos/RpExt/DokuArtList/FiveRxCharge/HerstSchl").InnerText)
                    strHashCode = docR.DocumentElement.SelectSingleNode("PosList/Pos/RpExt/Headline/HashCode").InnerText
                Else
                    ' An empty XML leaves the values of the previous prescription in these
                    ' variables, but the flag keeps them from reaching any export row.
                    blnMissingDataHappened = True
                End If

                'PatID
                ' Patientenname aufteilen und zerlegen
                strCell = dr.Item("PatName")
                ' PatName holds last and first name separated by CR LF. For example "A" CR LF "B"
                ' gives last name A and first name B. With no separator, or one at index 0, the
                ' first name stays empty and the row is flagged; any line after the second is
                ' ignored.
                If strCell.IndexOf(vbCrLf) > 0 Then
                    strPatNachName = Split(strCell, vbCrLf)(0)
                    strPatVorName = Split(strCell, vbCrLf)(1)
                Else
                    blnMissingDataHappened = True
                    strPatNachName = strCell
                    strPatVorName = ""
                End If

                'PatStammdaten holen:
                dtPatGebDat = dr.Item("PatGebDat")
                strPatKvNr = dr.Item("PatVersNr") & ""
                ' Birthday and insurance number are mandatory export fields, so a missing one
                ' flags the row here, before any further query is run for it.
                If IsDBNull(dtPatGebDat) OrElse String.IsNullOrEmpty(strPatKvNr) Then
                    blnMissingDataHappened = True
                End If

                ' The reader is closed before the first Continue For, so a skipped prescription
                ' never leaves a reader open on the connection when the next RezHead query runs.
                dr.Close()


                If blnMissingDataHappened Then Continue For

                ' OleDb binds ? placeholders by position, not by the name "ZubMixID", so exactly
                ' one parameter must be in the collection when this query runs.
                cmd.CommandText = "SELECT STID, HerstDat, TermDat FROM ZubDet WHERE ZubMixID=?"
                cmd.Parameters.AddWithValue("ZubMixID", strSBRefNO)
                dr = cmd.ExecuteReader
                If dr.HasRows Then
                    dr.Read()
                    dtHerstellSB = dr.Item("HerstDat")  ' Datum der Herstellung
                    dtVerfallSB = dr.Item("TermDat")    ' Verfallsdatum des hergestellten Medikaments
                Else
                    ' A batch with no ZubDet row has no manufacture date, so the prescription is
                    ' dropped at the next flag check.
                    blnMissingDataHappened = True
                    dtHerstellSB = Nothing
                    dtVerfallSB = Nothing
                End If
                dr.Close()
                ' Cleared after every parameterised query because the command is reused; a
                ' leftover parameter would still be in the collection when the next query is
                ' executed.
                cmd.Parameters.Clear()
                ' A missing TermDat falls back to the manufacture date, so ship_date below holds
                ' TermDat when it is set and HerstDat otherwise.
                If IsDBNull(dtVerfallSB) Then
                    dtVerfallSB = dtHerstellSB
                End If
                If IsDBNull(dtHerstellSB) OrElse IsDBNull(dtVerfallSB) Then
                    blnMissingDataHappened = True
                End If

                If blnMissingDataHappened Then Continue For

                ' Only ZubArtDoku rows with STID above zero qualify, and when several match, only
                ' the first row read supplies ArtID, ArtLagID and ArtChB.
                cmd.CommandText = "SELECT ArtID, ArtLagID, ArtChB FROM ZubArtDoku WHERE ZubMixID=? AND STID>0"
                cmd.Parameters.AddWithValue("ZubMixID", strSBRefNO)
                dr = cmd.ExecuteReader
                If dr.HasRows Then
                    dr.Read()
                    intArtID = dr.Item("ArtID")
                    intArtLagerID = dr.Item("ArtLagID")
                    strSBChB = dr.Item("ArtChB")
                Else
                    blnMissingDataHappened = True
                    intArtID = 0
                    intArtLagerID = 0
                    strSBChB = Nothing
                End If
                dr.Close()
                cmd.Parameters.Clear()
                If blnMissingDataHappened Then Continue For

                'Lieferant der Lager-Position feststellen bzw. über lager-Position den Lieferanten feststellen:
                cmd.CommandText = "SELECT ArtLager.BestDetID, Best.Lieferant FROM (ArtLager INNER JOIN BestDet ON ArtLager.BestDetID = BestDet.BestDetID) INNER JOIN Best ON BestDet.BestID = Best.BestID WHERE ArtLager.ArtLagID=" & intArtLagerID.ToString
                ' Finds the supplier as the Lieferant of the order (Best) behind the order line
                ' (BestDet) from which the stock position ArtLagID came. When no row matches,
                ' intGPID is 0.
                dr = cmd.ExecuteReader
                If dr.HasRows Then
                    dr.Read()
                    intGPID = dr.Item("Lieferant")
                Else
                    intGPID = 0
                End If
                dr.Close()

                ' Without a supplier from the orders, the article's ArtAnbiet field is the
                ' fallback; when the article row is missing as well, the prescription is skipped.
                If intGPID = 0 Then
                    'Lieferant über ArtID aus dem vom Lieferanten im 5rx angebotenen Artikel-Katalog ermitteln: 
                    cmd.CommandText = "SELECT ArtAnbiet FROM Art WHERE ArtID=" & intArtID.ToString
                    dr = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        intGPID = dr.Item("ArtAnbiet")
                    Else
                        blnMissingDataHappened = True

                        intGPID = 0
                    End If
                    dr.Close()

                    If blnMissingDataHappened Then Continue For
                End If


                'Daten in die Rec-Row eintragen:
                Dim recNew As DataRow = _dtPRIVABEX.NewRow

                ' The empty default makes an unmapped article count as missing data here, whereas
                ' DataToWebForm passes "0" and fills the form anyway. The lookup also shows a
                ' message box for each article it cannot map.
                strCell = GetPRIVABEXMedicineIDFromMedikamentMap(_setPRIVABEX, intArtID.ToString, "")
                If Not String.IsNullOrEmpty(strCell) Then
                    recNew.Item("medicine") = strCell
                Else
                    blnMissingDataHappened = True
                End If

                ' Keeps date and time to the second in 24-hour form; for example 2:05:09 pm ends
                ' in "14:05:09" after the yyyy-MM-dd part.
                strCell = dtHerstellSB.ToString("yyyy-MM-dd HH:mm:ss")
                If Not String.IsNullOrEmpty(strCell) Then
                    recNew.Item("manufacture_date") = strCell
                Else
                    blnMissingDataHappened = True
                End If

                ' ship_date keeps only the date part of TermDat, or of HerstDat when the fallback
                ' above was used.
                strCell = Convert.ToDateTime(dtVerfallSB).ToString("yyyy-MM-dd")
                If Not String.IsNullOrEmpty(strCell) Then
                    recNew.Item("ship_date") = strCell
                Else
                    blnMissingDataHappened = True
                End If

                ' The supplier ID found above is translated through BezugsquelleMap; an unmapped
                ' supplier returns "" and flags the row.
                strCell = GetPRIVABEXManufacturerIdFromBezugsquelleMap(_setPRIVABEX, intGPID.ToString, "")
                If Not String.IsNullOrEmpty(strCell) Then
                    recNew.Item("manufacturer") = strCell
                Else
                    blnMissingDataHappened = True
                End If

                strCell = strSBRefNO
                If Not String.IsNullOrEmpty(strCell) Then
                    recNew.Item("batchnumber") = strCell
                Else
                    blnMissingDataHappened = True
                End If

                strCell = strSBChB
                If Not String.IsNullOrEmpty(strCell) Then
                    recNew.Item("originalbatchnumber") = strCell
                Else
                    blnMissingDataHappened = True
                End If

                ' intCharge comes from HerstSchl. The value 2 writes subcontractor "1" and any
                ' other number writes "0", so for example HerstSchl 1 gives "0".
                strCell = intCharge.ToString
                If Not String.IsNullOrEmpty(strCell) Then
                    recNew.Item("subcontractor") = IIf(strCell = "2", "1", "0")
                Else
                    blnMissingDataHappened = True
                End If

                ' first_name takes the second line of PatName and last_name the first line, as
                ' split above.
                strCell = strPatVorName
                If Not String.IsNullOrEmpty(strCell) Then
                    recNew.Item("first_name") = strCell
                Else
                    blnMissingDataHappened = True
                End If

                strCell = strPatNachName
                If Not String.IsNullOrEmpty(strCell) Then
                    recNew.Item("last_name") = strCell
                Else
                    blnMissingDataHappened = True
                End If

                ' DBNull birthdays were already flagged and skipped before this point, so the
                ' conversion always gets a real date value here.
                strCell = Convert.ToDateTime(dtPatGebDat).ToString("yyyy-MM-dd")
                If Not String.IsNullOrEmpty(strCell) Then
                    recNew.Item("birthday") = strCell
                Else
                    blnMissingDataHappened = True
                End If

                strCell = strPatKvNr
                If Not String.IsNullOrEmpty(strCell) Then
                    recNew.Item("insurance_policy_number") = strCell
                Else
                    blnMissingDataHappened = True
                End If

                ' Only a fully filled record is added; an incomplete recNew stays detached and is
                ' simply dropped when the next prescription creates a new row.
                If Not blnMissingDataHappened Then
                    _dtPRIVABEX.Rows.Add(recNew)
                    ' Ticking "ok" hides the row from the grid through the view filter set in
                    ' InitPRIVABEX.
                    row.Item("ok") = True
                End If
            Next

            Dim strErrMsg1a As String = ""
            ' Without a valid license the table is still built, but it is cut down to the first
            ' two records before it is written.
            If Not CheckLic(strErrMsg1a) Then
                MsgBox("Es ist noch keine gültige Lizenz in der PRIVABEX-Config-Datei eingetragen." & vbCrLf &
                       "Das Erstellen der Datei ist daher nicht final möglich." & vbCrLf &
                       "Es werden zur Demo nur die 2 ersten Datenzeilen exportiert." & vbCrLf &
                       "(" & strErrMsg1a & ")")

                'delete all but first two rows:
                Dim intNumOfRows As Integer = _dtPRIVABEX.Rows.Count
                ' Deleting from the highest index down to 2 keeps the lower indexes stable while
                ' rows are removed. With 5 rows it deletes indexes 4, 3 and 2 and keeps 0 and 1;
                ' with 2 rows or fewer the loop does not run.
                For intIdx As Integer = intNumOfRows - 1 To 2 Step -1
                    _dtPRIVABEX.Rows(intIdx).Delete()
                Next
            End If
            ' The loop above has already ticked "ok" for every row it added to _dtPRIVABEX, so by
            ' this point the grid hides them all.
            Return True
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return False
        Finally
            ' Closing in Finally also covers the early Return False for an empty grid and every
            ' exception path.
            _cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Writes records/delivery/&lt;column&gt; elements. Element names and their order follow the
    ''' columns of CreatePRIVABEXTblStructure. Null cells become empty elements.
    ''' </summary>
    Public Function PRIVABEXTableToXmlFile(strFileFullPath As String) As Boolean
        Dim xmlDoc As XmlDocument = Nothing
        Dim xmlRoot As XmlElement = Nothing
        Dim xmlRec As XmlElement = Nothing
        Dim xmlFld As XmlElement = Nothing

        Try
            xmlDoc = New XmlDocument
            ' The declaration is appended before the root element so it is written first, and Save
            ' encodes the file as UTF-8, as the declaration states.
            xmlDoc.AppendChild(xmlDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing))

            'Root-Element hinzufügen:
            xmlRoot = xmlDoc.CreateElement("records")
            xmlDoc.AppendChild(xmlRoot)
            ' Rows removed by Delete in RezDataToPRIVABEXTable are gone from Rows. If changes were
            ' accepted before the trim, deleted rows would stay here and reading them would throw.
            For Each dRow As DataRow In _dtPRIVABEX.Rows
                xmlRec = xmlDoc.CreateElement("delivery")
                xmlRoot.AppendChild(xmlRec)
                For Each colDat As DataColumn In _dtPRIVABEX.Columns
                    xmlFld = xmlDoc.CreateElement(colDat.ColumnName)
                    ' InnerText escapes markup characters such as & and <, so names and batch
                    ' numbers need no escaping of their own.
                    xmlFld.InnerText = dRow(colDat.ColumnName).ToString
                    xmlRec.AppendChild(xmlFld)
                Next

            Next

            ' Save overwrites any existing file of the same name; a missing folder or a locked
            ' file lands in the Catch, and the method returns False.
            xmlDoc.Save(strFileFullPath)
            Return True

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' All eleven columns are strings because RezDataToPRIVABEXTable stores dates already formatted
    ''' and the flag as "0" or "1"; the column order is also the element order in the written file.
    ''' </summary>
    Public Function CreatePRIVABEXTblStructure(Optional strTblName As String = "PRIVABEXRez") As DataTable
        Dim dt As DataTable = Nothing
        Dim dtCols As DataColumnCollection
        Try
            'Instanziieren:
            dt = New DataTable(strTblName)

            'Spaltenauflistung besorgen:
            dtCols = dt.Columns

            'Spalten hinzufügen:
            dtCols.Add("medicine", GetType(String))
            dtCols.Add("manufacture_date", GetType(String))
            dtCols.Add("ship_date", GetType(String))
            dtCols.Add("manufacturer", GetType(String))
            dtCols.Add("batchnumber", GetType(String))
            dtCols.Add("originalbatchnumber", GetType(String))
            dtCols.Add("subcontractor", GetType(String))
            dtCols.Add("first_name", GetType(String))
            dtCols.Add("last_name", GetType(String))
            dtCols.Add("birthday", GetType(String))
            dtCols.Add("insurance_policy_number", GetType(String))

            dtCols = Nothing

            Return dt
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills one form for the grid's current row from the same sources as RezDataToPRIVABEXTable,
    ''' but without its completeness checks: failed lookups leave default values in place, and those
    ''' values are written to the page anyway.
    ''' </summary>
    Friend Function DataToWebForm(intDataContentID As DataContentEnum) As Boolean
        Dim strCell As String = ""
        Dim row As DataGridViewRow = Nothing, hDoc As HtmlDocument, hFrm As HtmlElement
        Dim cmd As OleDbCommand
        Dim dr As OleDbDataReader = Nothing
        Dim intRezID As Integer = 0
        Dim strRezeptXml As String = ""
        Dim docR As XmlDocument = Nothing
        Dim strHashCodeAusSB As String = ""
        Dim intRezPosId As Integer = 0
        Dim strSBRefNO As String = ""
        Dim intCharge As Integer
        ' Starts at 0, the Integer default, which is what triggers the ArtAnbiet fallback when the
        ' order join below finds no row.
        Dim intGPIDLieferant As Integer
        ' Keeps the Date default when ZubDet has no row for the batch, and that default is what
        ' the manufacture fields then receive.
        Dim dtHerstellSB As Date
        Dim dtVerfallSB As Object = DBNull.Value
        Dim intArtID As Integer = 0, intArtLagerID As Integer = 0
        Dim strPatNachName As String = "", strPatVorName As String = ""
        Dim dtPatGebDat As Object = DBNull.Value, strPatKvNr As String = ""
        Dim strSBChB As String = ""

        Try
            'Tackerei: Browser sichtbar machen:
            WB.Visible = True

            'wenn noch nicht geöffnet, Conn öffnen:
            _cnn = clsOleDB.OpenAccessDBAsConnection(My.Settings.SBDatFullPath, g_conSBPwd)

            'Command-Objekt erzeugen und mit der Command-Line und Connection versehen:
            cmd = New OleDbCommand
            cmd.Connection = _cnn

            ' The same guard on the filtered view as in the export; it also keeps CurrentRow below
            ' from being Nothing.
            If dgvRezList.RowCount = 0 Then
                MsgBox("Die Liste der Rezepte ist leer!" & vbCrLf &
                       "Es sind ggf. bereits alle als ""OK"" gekennzeichnet worden." & vbCrLf &
                       "(Bitte das ""OK-Häkchen"" erst NACH erfolgreichem Versenden setzen.)")
                Return False
            End If

            'aktuelle Datenzeile aus dem DgV feststellen:
            row = dgvRezList.CurrentRow
            ' CurrentRow is the highlighted row of the filtered and sorted view; its RezID cell
            ' selects the RezHead record.
            intRezID = CType(row.Cells("RezID").Value, Integer)
            cmd.CommandText = "SELECT * FROM RezHead WHERE RezID=" & intRezID.ToString
            dr = cmd.ExecuteReader
            dr.Read()

            strRezeptXml = dr.Item("eRezXML")

            'PatID
            ' Patientenname aufteilen und zerlegen
            strCell = dr.Item("PatName")
            ' The same CR LF split as in the export, but a name without a separator becomes the
            ' last name with an empty first name, and nothing is flagged.
            If strCell.IndexOf(vbCrLf) > 0 Then
                strPatNachName = Split(strCell, vbCrLf)(0)
                strPatVorName = Split(strCell, vbCrLf)(1)
            Else
                strPatNachName = strCell
            End If

            'PatStammdaten holen:
            dtPatGebDat = dr.Item("PatGebDat")
            strPatKvNr = dr.Item("PatVersNr") & ""

            dr.Close()

            docR = New XmlDocument
            docR.LoadXml(strRezeptXml)

            ' As in the export, only the first Pos in PosList is read.
            intRezPosId = Integer.Parse(docR.DocumentElement.SelectSingleNode("PosList/Pos/RezPosID").InnerText)
            strSBRefNO = docR.DocumentElement.SelectSingleNode("PosList/Pos/RpExt/DokuArtList/FiveRxCharge/SBRef").InnerText
            intCharge = Integer.Parse(docR.DocumentElement.SelectSingleNode("PosList/Pos/RpExt/DokuArtList/FiveRxCharge/HerstSchl").InnerText)
            strHashCodeAusSB = docR.DocumentElement.SelectSingleNode("PosList/Pos/RpExt/Headline/HashCode").InnerText

            '1.) ZubDet-Tab. mit ZubMixID=(RezPos.Sbref) lesen und dort STID, Herstelldatum und Verfallsdatum auslesen...
            '2.) ZubArtDoku-Tab. mit ZubMixID=(RezPos.Sbref) lesen und dort ArtID, ArtLagID, ArtChB, Liefer-GPID...
            'die ArtIDs in die PRIVABEX-Art-ID übersetzen
            '--> durch die Verwendung der SBRef, also der ZubMixID der Zubereitung, ergibt sich die absolut selbe Menge an Datensätzen...

            'Infos aus Tab ZubDet beziehen:
            cmd.CommandText = "SELECT STID, HerstDat, TermDat FROM ZubDet WHERE ZubMixID=?"
            ' A positional parameter again, cleared afterwards because the same command runs the
            ' next parameterised query.
            cmd.Parameters.AddWithValue("ZubMixID", strSBRefNO)
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                dr.Read()
                dtHerstellSB = dr.Item("HerstDat")  ' Datum der Herstellung
                dtVerfallSB = dr.Item("TermDat") 'Verfallsdatum
            End If
            dr.Close()
            cmd.Parameters.Clear()

            '2.) ZubArtDoku-Tab. mit ZubMixID=(RezPos.Sbref) lesen und dort ArtID, ArtLagID, ArtChB, Liefer-GPID...
            '--> durch die Verwendung der SBRef, also der ZubMixID der Zubereitung, ergibt sich die absolut selbe Menge an Datensätzen...
            cmd.CommandText = "SELECT ArtID, ArtLagID, ArtChB FROM ZubArtDoku WHERE ZubMixID=? AND STID>0"
            cmd.Parameters.AddWithValue("ZubMixID", strSBRefNO)
            dr = cmd.ExecuteReader
            ' With no ZubArtDoku row, ArtID and ArtLagID stay 0 and the batch stays empty, so the
            ' stock join below looks up ArtLagID 0.
            If dr.HasRows Then
                dr.Read()
                intArtID = dr.Item("ArtID")
                intArtLagerID = dr.Item("ArtLagID")
                strSBChB = dr.Item("ArtChB")
            End If
            dr.Close()
            cmd.Parameters.Clear()

            'Lieferant der Lager-Position feststellen bzw. über lager-Position den Lieferanten feststellen:
            cmd.CommandText = "SELECT ArtLager.BestDetID, Best.Lieferant FROM (ArtLager INNER JOIN BestDet ON ArtLager.BestDetID = BestDet.BestDetID) INNER JOIN Best ON BestDet.BestID = Best.BestID WHERE ArtLager.ArtLagID=" & intArtLagerID.ToString
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                dr.Read()
                intGPIDLieferant = dr.Item("Lieferant")
            End If
            dr.Close()

            ' The same ArtAnbiet fallback as in the export, but a missing article row here simply
            ' leaves the supplier at 0.
            If intGPIDLieferant = 0 Then
                'Lieferant über ArtID aus dem vom Lieferanten im 5rx angebotenen Artikel-Katalog ermitteln: 
                cmd.CommandText = "SELECT ArtAnbiet FROM Art WHERE ArtID=" & intArtID.ToString
                dr = cmd.ExecuteReader
                If dr.HasRows Then
                    dr.Read()
                    intGPIDLieferant = dr.Item("ArtAnbiet")
                End If
                dr.Close()
            End If

            'warten, bis Browser fertig ist:
            While WB.ReadyState <> WebBrowserReadyState.Complete
                ' Pumps window messages while waiting for WB.ReadyState to reach Complete. The
                ' loop runs on the UI thread, so other UI events, such as further button clicks,
                ' can run during the wait.
                Application.DoEvents()
            End While
            hDoc = WB.Document
            ' The form is chosen by its index on the page, taken from the settings; a missing or
            ' unreadable index gives 0, the first form.
            hFrm = hDoc.Forms(GetWebFormIdx(intDataContentID))

            If intDataContentID = DataContentEnum.DataContent_Rezept Then
                ' "0" is the fallback for an unmapped article, so the STID field is always
                ' written.
                strCell = GetPRIVABEXMedicineIDFromMedikamentMap(_setPRIVABEX, intArtID.ToString, "0")
                SetWebFormFieldValue(hFrm, "STID", strCell, "value")

                'die Herstelldaten aus den Daten von SteriBase füllen:
                SetWebFormFieldValue(hFrm, "HerstDat_Tag", dtHerstellSB.Day.ToString("00"), "value")
                SetWebFormFieldValue(hFrm, "HerstDat_Monat", dtHerstellSB.Month.ToString("0"), "value")
                SetWebFormFieldValue(hFrm, "HerstDat_Jahr", dtHerstellSB.Year.ToString("0000"), "value")
                SetWebFormFieldValue(hFrm, "HerstDat_Stunde", dtHerstellSB.Hour.ToString("00"), "value")
                SetWebFormFieldValue(hFrm, "HerstDat_Minute", dtHerstellSB.Minute.ToString("00"), "value")

                ' A DBNull expiry date falls back to the manufacture date, as it does in the
                ' export.
                If dtVerfallSB Is DBNull.Value Then dtVerfallSB = dtHerstellSB
                If Not (dtVerfallSB Is DBNull.Value) Then
                    SetWebFormFieldValue(hFrm, "LiefDat_Tag", Convert.ToDateTime(dtVerfallSB).Day.ToString("00"), "value")
                    SetWebFormFieldValue(hFrm, "LiefDat_Monat", Convert.ToDateTime(dtVerfallSB).Month.ToString("0"), "value")
                    SetWebFormFieldValue(hFrm, "LiefDat_Jahr", Convert.ToDateTime(dtVerfallSB).Year.ToString("0000"), "value")
                End If

                ' An unmapped supplier is written as "0", not left empty.
                strCell = GetPRIVABEXManufacturerIdFromBezugsquelleMap(_setPRIVABEX, intGPIDLieferant.ToString, "0")
                SetWebFormFieldValue(hFrm, "LieferantGPID", strCell, "value")

                ' Only the hash field is allowed to be absent from the page; True tells
                ' SetWebFormFieldValue to skip it without any error.
                SetWebFormFieldValue(hFrm, "eRezHash", strHashCodeAusSB, "value", True)
                SetWebFormFieldValue(hFrm, "ZubMixID", strSBRefNO, "value")
                SetWebFormFieldValue(hFrm, "ArtChB", strSBChB, "value")
                ' HerstSchl 2 sets "checked" on the field mapped for LohnherstellungJa; any other
                ' value sets it on the field mapped for LohnherstellungNein.
                If intCharge = 2 Then
                    SetWebFormFieldValue(hFrm, "LohnherstellungJa", "true", "checked")
                Else
                    SetWebFormFieldValue(hFrm, "LohnherstellungNein", "false", "checked")

                End If

            End If

            ' The patient form gets only name, birthday and insurance number; none of the
            ' prescription queries above affect it.
            If intDataContentID = DataContentEnum.DataContent_PatStammDaten Then
                'die Pat.-Daten aus den Daten von SteriBase füllen:
                SetWebFormFieldValue(hFrm, "PatName", strPatNachName, "value")
                SetWebFormFieldValue(hFrm, "PatVorname", strPatVorName, "value")
                ' The birthday fields are left untouched when PatGebDat is DBNull.
                If Not (dtPatGebDat Is DBNull.Value) Then
                    SetWebFormFieldValue(hFrm, "PatGebDat_Tag", Convert.ToDateTime(dtPatGebDat).Day.ToString("00"), "value")
                    SetWebFormFieldValue(hFrm, "PatGebDat_Monat", Convert.ToDateTime(dtPatGebDat).Month.ToString("0"), "value")
                    SetWebFormFieldValue(hFrm, "PatGebDat_Jahr", Convert.ToDateTime(dtPatGebDat).Year.ToString("0000"), "value")
                End If
                SetWebFormFieldValue(hFrm, "PatVersNr", strPatKvNr, "value")

            End If

            Dim strErrMsg1a As String = ""
            ' An unlicensed run still fills the form, but the result stays visible only until this
            ' message is closed.
            If Not CheckLic(strErrMsg1a) Then
                MsgBox("Es ist noch keine gültige Lizenz in der PRIVABEX-Config-Datei eingetragen." & vbCrLf &
                       "Sie können das ausgefüllte Formular im Hintergrund sehen." & vbCrLf &
                       "Nach Klick auf OK wird dies verschwinden." & vbCrLf &
                       "(" & strErrMsg1a & ")")
                WB.Visible = False
            End If


            Return True

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return False
        Finally
            _cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns False when the field name has no entry in FldMap; otherwise True. The element is
    ''' looked up through frm.All using the mapped PRIVABEXFldID.
    ''' </summary>
    Public Function SetWebFormFieldValue(frm As HtmlElement,
                                         strSBFldName As String, strValue As String,
                                         Optional strAttrName As String = "value",
                                         Optional blnNoErrorIfElementMissing As Boolean = False) As Boolean
        Dim hElem As HtmlElement
        Dim strPRIVABEXFldID As String = ""
        Try
            ' FldMap translates the internal field name into the page's element ID; an unmapped
            ' name returns "" after a message box, and this method then returns False without
            ' touching the page.
            strPRIVABEXFldID = GetPRIVABEXFldIDFromFldMap(_setPRIVABEX, strSBFldName)

            If strPRIVABEXFldID.Length > 0 Then
                'check if DOM element exists in the WebDoc Page or not...
                'if not exists: abort:
                hElem = frm.All(strPRIVABEXFldID)
                If Not hElem Is Nothing Or Not blnNoErrorIfElementMissing Then
                    hElem.SetAttribute(strAttrName, strValue)
                Else
                    Return True 'since we don't care...
                End If
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace & vbCrLf &
                   "SBFldName: " & strSBFldName & "; AttrName: " & strAttrName & "; Value: " & strValue)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the PRIVABEXFldID text of the Fld entry whose SBName child equals strSBName; the
    ''' name is placed inside the XPath as a literal between single quotes.
    ''' </summary>
    Friend Function GetPRIVABEXFldIDFromFldMap(setDoc As XmlDocument, strSBName As String) As String
        Dim xmlFldID As XmlNode = Nothing

        Try
            xmlFldID = setDoc.DocumentElement.SelectSingleNode("FldMap/Fld[SBName='" & strSBName & "']/PRIVABEXFldID")
            If Not xmlFldID Is Nothing Then
                Return xmlFldID.InnerText
            Else
                MsgBox("Das Feld " & strSBName & " kann in der Field-Map nicht gefunden werden." & vbCrLf &
                       "Bitte in der PRIVABEX-Settings-Datei definieren!")
                Return ""
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            ' "$ERROR$" marks an exception, which keeps it apart from the "" returned for a
            ' missing entry.
            Return "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' Translates an article ID through MedikamentMap/Art[SBArtID]. The caller chooses the
    ''' not-found value, so the export can treat a miss as missing data while the web form writes
    ''' "0".
    ''' </summary>
    Friend Function GetPRIVABEXMedicineIDFromMedikamentMap(setDoc As XmlDocument, strSBArtID As String, Optional strRetIfNotFound As String = "0") As String
        Dim xmlArtID As XmlNode = Nothing

        Try
            xmlArtID = setDoc.DocumentElement.SelectSingleNode("MedikamentMap/Art[SBArtID='" & strSBArtID & "']/PRIVABEXMedicineId")
            If Not xmlArtID Is Nothing Then
                Return xmlArtID.InnerText
            Else
                ' The message box appears on every miss, so an export in which several
                ' prescriptions use one unmapped article shows one box per such prescription.
                MsgBox("Der Artikel " & strSBArtID & " kann in der Medikamenten-Map nicht gefunden werden." & vbCrLf &
                       "Bitte in der PRIVABEX-Settings-Datei definieren!")
                Return strRetIfNotFound
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' Translates a supplier ID through BezugsquelleMap/Lief[SBLiefGPID], following the same
    ''' not-found and error rules as the article lookup.
    ''' </summary>
    Friend Function GetPRIVABEXManufacturerIdFromBezugsquelleMap(setDoc As XmlDocument, strSBLiefGPID As String, Optional strRetIfNotFound As String = "0") As String
        Dim xmlLiefID As XmlNode = Nothing

        Try
            xmlLiefID = setDoc.DocumentElement.SelectSingleNode("BezugsquelleMap/Lief[SBLiefGPID='" & strSBLiefGPID & "']/PRIVABEXManufacturerId")
            If Not xmlLiefID Is Nothing Then
                Return xmlLiefID.InnerText
            Else
                MsgBox("Der Lieferant " & strSBLiefGPID & " kann in der Bezugsquellen-Map nicht gefunden werden." & vbCrLf &
                       "Bitte in der PRIVABEX-Settings-Datei definieren!")
                Return strRetIfNotFound
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' Reads the FileUploadURL node and uses a built-in default address when it is absent.
    ''' Button1_Click appends a path segment to the result, while btnNavigateFileUpload_Click
    ''' navigates to it unchanged.
    ''' </summary>
    Friend Function GetFileUploadURL(setDoc As XmlDocument) As String
        Dim strLink As String = ""
        Dim xmlLinkItem As Xml.XmlNode = Nothing
        Try
            'Aus Settings einlesen:
            xmlLinkItem = setDoc.DocumentElement.SelectSingleNode("FileUploadURL")
            If Not xmlLinkItem Is Nothing Then
                strLink = xmlLinkItem.InnerText
            Else
                strLink = "https://ivomregister.de/uploads/add"
            End If

            'Antwort liefern:
            Return strLink

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return "$ERROR$"
        End Try
    End Function

    Friend Function GetWebFormIdx(intDataContentID As DataContentEnum) As Integer
        Dim intWebFormIdx As Integer = 0
        Dim xmlWebFormIdx As XmlNode = Nothing

        Try
            ' Any value outside the two enum members leaves the index at 0.
            Select Case intDataContentID
                Case DataContentEnum.DataContent_Rezept
                    xmlWebFormIdx = _setPRIVABEX.DocumentElement.SelectSingleNode("DocFormIdx")
                    If xmlWebFormIdx IsNot Nothing Then
                        ' Integer.Parse throws on text that is not a number, and the Catch turns
                        ' that into index 0 after a message box.
                        intWebFormIdx = Integer.Parse(xmlWebFormIdx.InnerText)
                    Else
                        intWebFormIdx = 0
                    End If
                Case DataContentEnum.DataContent_PatStammDaten
                    xmlWebFormIdx = _setPRIVABEX.DocumentElement.SelectSingleNode("DocFormIdxPat")
                    If xmlWebFormIdx IsNot Nothing Then
                        intWebFormIdx = Integer.Parse(xmlWebFormIdx.InnerText)
                    Else
                        intWebFormIdx = 0
                    End If
            End Select

            Return intWebFormIdx

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Must run before exporting or filling a web form: it builds _dtRez, binds the grid and sets
    ''' _InitDone.
    ''' </summary>
    Public Sub InitPRIVABEX()
        Dim strUrl As String = ""
        Dim dv As DataView
        Dim dc As DataColumn
        Dim cmd As OleDbCommand
        Dim da As OleDbDataAdapter

        Try
            ' The IVOMURL node is required; if it is missing, the exception aborts the whole
            ' initialisation before the grid is filled.
            strUrl = _setPRIVABEX.DocumentElement.SelectSingleNode("IVOMURL").InnerText
            Me.Text = "PRIVABEX-Register: " & strUrl
            ' The start page is requested before the database work starts; DataToWebForm later
            ' waits on WB.ReadyState before it touches the page.
            WB.Navigate(strUrl)

            'Rezept- und Patienten-Daten aus SteriBase Tabellen über das SQL-Datenbrett holen und aufbereiten:
            _dtRez = New DataTable
            'boolean OK checkbox col hinzufügen:
            dc = New DataColumn
            ' The "ok" column is created first, as Boolean with default False, so Fill maps the
            ' query's "FALSE AS ok" into this typed column and the grid shows it as a check box.
            dc.ColumnName = "ok"
            dc.DataType = Type.GetType("System.Boolean")
            dc.DefaultValue = False
            _dtRez.Columns.Add(dc)

            _cnn = clsOleDB.OpenAccessDBAsConnection(My.Settings.SBDatFullPath, g_conSBPwd)

            cmd = New OleDbCommand
            cmd.Connection = _cnn
            ' CritForRez must be a complete condition in the database's SQL dialect, because it is
            ' appended after WHERE as it stands.
            cmd.CommandText = "SELECT FALSE AS ok, eRezTransNo, PatName, RezPrintDat, RezDat, RezAbrAbgDat, KVBetrStNr, KVArztNr, RezAbrIK, PatVersNr, PatGPID, PatGebDat, VerordGPID, RezID FROM RezHead WHERE " & CritForRez
            da = New OleDbDataAdapter(cmd)
            da.Fill(_dtRez)

            For Each row As DataRow In _dtRez.Rows
                ' Only the grid's copy is rewritten to "Last, First"; the export and the web-form
                ' code read PatName again from RezHead, so their CR LF split still works.
                row.Item("PatName") = row.Item("PatName").ToString.Replace(vbCrLf, ", ")
            Next

            dv = New DataView(_dtRez)
            ' Rows ticked "ok", whether by hand or by the export, drop out of the grid; the
            ' remaining rows are sorted by print date, patient name and patient ID.
            dv.RowFilter = "ok=false"
            dv.Sort = "RezPrintDat, PatName, PatGPID"
            dgvRezList.DataSource = dv
            dgvRezList.AutoResizeColumns()

            'disable edit for all combo boxes except for the "ok"-checkbox col:
            For Each dgvCol As DataGridViewColumn In dgvRezList.Columns
                ' Every column is made read-only and then only "ok" is opened again, so the user
                ' can tick rows but cannot edit any data.
                dgvCol.ReadOnly = True
            Next
            dgvRezList.Columns("ok").ReadOnly = False

            _InitDone = True

            ' Shows the details of the row that is current right after binding.
            ShowRezDetails()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        Finally
            _cnn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the info label for the current grid row: the patient name, every ArtBez line from
    ''' RezDet, a blank line, and one line with the prescription, print and billing-submission
    ''' dates.
    ''' </summary>
    Public Sub ShowRezDetails()
        Dim intRezID As Integer = 0
        Dim strRezAnzeige As String = ""
        Dim strInfo1 As String = ""
        Dim cmd As New OleDbCommand

        Try
            If Not _InitDone Then Exit Sub

            ' With an empty grid only the hint text is shown, and no connection is opened in this
            ' call.
            If dgvRezList.RowCount = 0 Then
                strInfo1 = "keine Rezepte vorhanden - bitte ggf. die Kriterien zur Rezeptauswahl ändern (evtl. Filter für bereits bzgl. FiveRx versendete Rezepte entfernen)"
            Else
                intRezID = CType(dgvRezList.CurrentRow.Cells("RezID").Value, Integer)
                ' The grid value was already joined with ", " in InitPRIVABEX, so this Replace changes
                ' nothing there.
                strRezAnzeige = dgvRezList.CurrentRow.Cells("PatName").Value.ToString.Replace(vbCrLf, ", ") & vbCrLf

                _cnn = clsOleDB.OpenAccessDBAsConnection(My.Settings.SBDatFullPath, g_conSBPwd)

                cmd.Connection = _cnn

                ' Each RezDet row adds one ArtBez line; when there are none, a placeholder text is
                ' shown instead.
                cmd.CommandText = "SELECT ArtBez FROM RezDet WHERE RezID=" & intRezID
                Dim dr As OleDbDataReader = cmd.ExecuteReader
                If dr.HasRows Then
                    While dr.Read
                        strInfo1 &= dr("ArtBez") & vbCrLf
                    End While
                Else
                    strInfo1 = "KEIN REZEPT-VERORDNUNGS-TEXT VORHANDEN!"
                End If
                dr.Close()

                strRezAnzeige &= strInfo1 & vbCrLf

                'RezSumD.-Daten holen:
                cmd.CommandText = "SELECT RezDat, RezPrintDat, RezAbrAbgDat FROM RezHead WHERE RezID=" & intRezID
                dr = cmd.ExecuteReader
                strInfo1 = ""
                If dr.HasRows Then
                    dr.Read()
                    ' IsDate covers DBNull as well as non-dates; a missing date prints as dashes,
                    ' as in "Druck: ------ | ", and a present one as dd.MM.yy with a two-digit
                    ' year.
                    If IsDate(dr("RezDat")) Then
                        strInfo1 &= "Rezept: " & Convert.ToDateTime(dr("RezDat")).ToString("dd.MM.yy") & " | "
                    Else
                        strInfo1 &= "Rezept: ------ | "
                    End If

                    If IsDate(dr("RezPrintDat")) Then
                        strInfo1 &= "Druck: " & Convert.ToDateTime(dr("RezPrintDat")).ToString("dd.MM.yy") & " | "
                    Else
                        strInfo1 &= "Druck: ------ | "
                    End If

                    If IsDate(dr("RezAbrAbgDat")) Then
                        strInfo1 &= "Abrechn.-Abgabe: " & Convert.ToDateTime(dr("RezAbrAbgDat")).ToString("dd.MM.yy")
                    Else
                        strInfo1 &= "Abrechn.-Abgabe: ------"
                    End If
                Else
                    strInfo1 = "KEIN REZEPT VORHANDEN!"
                End If
                dr.Close()
            End If

            strRezAnzeige &= strInfo1
            lblRezInfoShow.Text = strRezAnzeige

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' Also runs on the empty-grid path, where the connection from an earlier call is
            ' closed again; closing a connection that is already closed does nothing.
            _cnn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Asks the ValdeLin license component whether the interface module is licensed, and shows any
    ''' message it hands back in an information box before returning the result.
    ''' </summary>
    Public Function CheckLic(Optional ByRef strRetMessage As String = "", Optional intShowExiryDateMessageDaysBefore As Integer = 21) As Boolean
        Dim strModuleNameCommon As String = ""
        Dim strModuleNameAddOn As String = ""
        Dim strModuleFeatureName As String = ""
        Dim strModuleFeatureAddOn As String = ""
        Dim blnLicOK As Boolean = False

        Try
            'check for a valid license of the PRIVABEX interface:
            blnLicOK = ValdeLin.clsLic.ValidLicExists("SteriBase-PRIVABEX-Schnittstelle", "", "$AutoDetect$",
                                                    strRetMessage, 21, Nothing, "")

            If Not String.IsNullOrEmpty(strRetMessage) Then
                MsgBox(strRetMessage, MsgBoxStyle.Information, "Lizenz-Info")
            End If

            Return blnLicOK

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            ' An exception counts as unlicensed, so callers then apply the demo limits.
            Return False
        End Try

    End Function

    Private Sub btnRezToWebForm_Click(sender As Object, e As EventArgs) Handles btnRezToWebForm.Click
        'Daten aus dem Rezept in dessen Formular direkt übertragen und mit VIO-Daten ergänzen:
        DataToWebForm(DataContentEnum.DataContent_Rezept)
    End Sub

    Private Sub btnPatToWebForm_Click(sender As Object, e As EventArgs) Handles btnPatToWebForm.Click
        'Daten aus SB Pat-Stammdaten direkt übertragen und mit eigenen Daten ergänzen:
        DataToWebForm(DataContentEnum.DataContent_PatStammDaten)
    End Sub

    Private Sub btnInit_Click(sender As Object, e As EventArgs) Handles btnInit.Click
        'Alle möglichen Rezept zu einem gewissen PatName bzw. allgemeiner Patienten-Stamm PK (wo immer im 5rx-Kriterienfeld verfügbar) holen und per Hash aus dem eRezXML direkt befüllen:
        InitPRIVABEX()
    End Sub

    ''' <summary>
    ''' Loads PRIVABEX.settings.xml from the executable's folder before calling MyBase.OnLoad, so
    ''' Load event handlers already see _setPRIVABEX.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        Try
            _setPRIVABEX = New XmlDocument

            Dim strSettingsFullPath As String = ""
            strSettingsFullPath = IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), "PRIVABEX.settings.xml")
            _setPRIVABEX.Load(strSettingsFullPath)

            ' Lic/LicOnName is required; if the file or this node is missing, the exception skips
            ' MyBase.OnLoad and the Load event does not fire.
            lblLicOnName.Text = _setPRIVABEX.DocumentElement.SelectSingleNode("Lic/LicOnName").InnerText

            MyBase.OnLoad(e)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the name, id and value of every input and select element of the given form to
    ''' webform_analyze.txt in My Documents, which helps build FldMap entries.
    ''' </summary>
    Public Sub AnalyzeWebForm(frm As HtmlElement)
        Dim hElementList As HtmlElementCollection, hElement As HtmlElement
        Dim strTxt As String = "", intCnt As Integer
        Dim colAllElements As New Collection
        Dim strWebformAnalyzeFile As String = ""

        Try
            colAllElements = New Collection

            '1. fields:
            hElementList = frm.GetElementsByTagName("input")
            intCnt = 0

            For Each hElement In hElementList
                ' The key joins the element type, a running counter and the name, such as
                ' "input_0_" plus the name, so elements with equal or empty names still get unique
                ' Collection keys.
                colAllElements.Add(hElement, "input_" & intCnt.ToString & "_" & hElement.GetAttribute("name"))
                intCnt += 1
            Next

            intCnt = 0
            hElementList = frm.GetElementsByTagName("select")
            For Each hElement In hElementList
                colAllElements.Add(hElement, "select_" & intCnt.ToString & "_" & hElement.GetAttribute("name"))
                intCnt += 1
            Next

            strTxt = ""
            ' Collection keeps insertion order, so all input elements are listed before all select
            ' elements, each group in page order.
            For Each hElement In colAllElements
                strTxt &= "n: " & hElement.GetAttribute("name") & "/ id: " & hElement.GetAttribute("id") & " / v:" & hElement.GetAttribute("Value") & vbCrLf
            Next

            'save to text-file:
            strWebformAnalyzeFile = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\webform_analyze.txt"
            ' False replaces the file's contents instead of appending to them.
            My.Computer.FileSystem.WriteAllText(strWebformAnalyzeFile, strTxt, False)

            MsgBox("Datei unter " & strWebformAnalyzeFile & " gespeichert.")
            Debug.Print("ende")
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the program named in EmailCmd/CmdLine with the EmailCmd/CmdLineArguments text passed
    ''' as it stands. Without an EmailCmd node nothing happens and no message is shown.
    ''' </summary>
    Friend Sub RunEmailCmd()
        Dim strEmailCmdLine As String = "", strEmailCmdLineArguments As String = ""
        Try
            Dim xmlEmailCmd As XmlNode = _setPRIVABEX.DocumentElement.SelectSingleNode("EmailCmd")
            If Not xmlEmailCmd Is Nothing Then
                strEmailCmdLine = xmlEmailCmd.SelectSingleNode("CmdLine").InnerText

                If strEmailCmdLine.Length > 0 Then

                    ' CmdLineArguments is read only when CmdLine is set; if that node is missing,
                    ' the exception ends in the Catch message.
                    strEmailCmdLineArguments = xmlEmailCmd.SelectSingleNode("CmdLineArguments").InnerText

                    Dim p As New Process
                    p.StartInfo.FileName = strEmailCmdLine 'do not encode!
                    p.StartInfo.Arguments = strEmailCmdLineArguments 'do not encode!
                    p.Start()

                Else
                    MsgBox("Es ist in den PRIVABEX-Settings keine Command-Line definiert")
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub


    '----------------------------------------------------------
    ' Buttons, ListViewer, etc.:
    Private Sub btnWebFormAnalyze_Click(sender As Object, e As EventArgs) Handles btnWebFormAnalyze.Click
        ' Always analyses the form at DocFormIdx, the prescription form, and never the patient
        ' form at DocFormIdxPat.
        AnalyzeWebForm(WB.Document.Forms(Integer.Parse(_setPRIVABEX.DocumentElement.SelectSingleNode("DocFormIdx").InnerText)))
    End Sub

    Private Sub dgvRezList_Click(sender As Object, e As EventArgs) Handles dgvRezList.Click
        'details des jeweiligen Rezepts abrufen und anzeigen:
        ShowRezDetails()
    End Sub

    Private Sub dgvRezList_DoubleClick(sender As Object, e As EventArgs) Handles dgvRezList.DoubleClick
        ' A double click fills the patient form, not the prescription form.
        DataToWebForm(DataContentEnum.DataContent_PatStammDaten)
    End Sub

    Private Sub btnRunEmailCmd_Click(sender As Object, e As EventArgs) Handles btnRunEmailCmd.Click
        RunEmailCmd()
    End Sub

    Private Sub btnNavigate_Click(sender As Object, e As EventArgs) Handles btnNavigate.Click
        Dim strWebSiteUri As String = ""

        Try
            strWebSiteUri = InputBox("Bitte Website-URL eingeben...")
            ' A cancelled input box returns "", so cancelling leaves the current page in place.
            If String.IsNullOrEmpty(strWebSiteUri) Then Exit Sub
            WB.Navigate(strWebSiteUri)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Flow: ask for the IK, build a unique file name under the PRIVABEX subfolder, fill _dtPRIVABEX, write
    ''' the XML, then optionally show the file and open the upload page.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim strPRIVABEXXmlFullPath As String = "", strXmlFileName As String = "",
            strFileUploadURL As String = ""


        Try
            Dim strInputIK As String = ""
            ' The IK from the settings is only the default shown in the input box; the entered
            ' value is not stored back.
            strInputIK = My.Settings.apoIk
            ' Cancelling the InputBox returns "". The export then still runs, and the file name
            ' gets an empty IK, as in "PRIVABEX--<timestamp>.xml".
            strInputIK = InputBox("Bitte die IK-Nummer eingeben, unter der Sie diese Rezepte übermitteln möchten!", "IK-Nummer", strInputIK)

            ' The timestamp runs to the second; for example IK 123 at 14:05:09 gives
            ' "PRIVABEX-123-" followed by the date and "-140509.xml".
            strXmlFileName = "PRIVABEX-" & strInputIK & "-" & Now.ToString("yyyyMMdd-HHmmss") & ".xml"
            ' Files go to a PRIVABEX subfolder of the configured send folder, which is created on
            ' demand so that Save does not fail on a missing path.
            strPRIVABEXXmlFullPath = IO.Path.Combine(My.Settings.FiveRxToSendFolderFullPath, "PRIVABEX")

            'create dir, if necessary:
            If Not IO.Directory.Exists(strPRIVABEXXmlFullPath) Then IO.Directory.CreateDirectory(strPRIVABEXXmlFullPath)


            'General Notes:
            '------------------
            'gemeinsam bedeutet: beinhaltet eine Auswahl an allgemeinen Kriterien (zB. Rezepte DIESER Apo, geht mit PatGPID z. B. einher): MUSS angegeben werden
            'variabel bdeutet: auch ohne diese Kriterien aussagekräftig, zb. RezID (Rezept-Datensatz) oder RezPosID (Rezept-Position) o.ä.: KANN angegeben werden


            strPRIVABEXXmlFullPath = IO.Path.Combine(strPRIVABEXXmlFullPath, strXmlFileName)

            'Alle möglichen Rezepte/Rezept-Positionen, die den Kriterien entsprechen, in die _dtPRIVABEX-Tabelle funken:
            If RezDataToPRIVABEXTable(CritForRez) Then
                'Und diese Daten dann in das XML-File schreiben:
                If PRIVABEXTableToXmlFile(strPRIVABEXXmlFullPath) Then

                    'wenn das erfolgreich klappt, fragen, ob die Datei im Win-Explorer angezeigt und der Browser auf die Upload-Seite navigiert werden soll:
                    If MsgBox("Schnittstellen-Datei unter" & vbCrLf &
                                  strPRIVABEXXmlFullPath & vbCrLf &
                                  "gespeichert." & vbCrLf &
                                  "Datei im Win-Explorer anzeigen und Browser auf Upload-Seite navigieren?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then

                        'File im Win-Explorer öffnen:
                        clsToolsDiv.ShowWinExplorer(strPRIVABEXXmlFullPath, ProcessWindowStyle.Normal)

                        'Browser auf URL: https://ivomregister.de/uploads/add senden
                        strFileUploadURL = GetFileUploadURL(_setPRIVABEX)
                        ' The trailing slash is stripped so the appended segment does not produce
                        ' a double slash.
                        If strFileUploadURL.EndsWith("/") Then strFileUploadURL = strFileUploadURL.Substring(0, strFileUploadURL.Length - 1)
                        ' EscapeDataString packs the whole local path into one URL segment; for
                        ' example C:\a\b.xml becomes C%3A%5Ca%5Cb.xml.
                        strFileUploadURL &= "/path:" & System.Uri.EscapeDataString(strPRIVABEXXmlFullPath)
                        WB.Navigate(strFileUploadURL)
                    End If

                    ' _dtRez holds every fetched prescription, including rows ticked earlier, so
                    ' skipped incomplete rows, the two-row demo limit and earlier ticks all make
                    ' the counts differ and bring up this hint.
                    If Not _dtRez.Rows.Count = _dtPRIVABEX.Rows.Count Then
                        MsgBox("Es konnten nicht alle Rezepte in die Exportdatei geschrieben werden, da manche Rezepte nicht in allen Feldern vollständige Daten haben." & vbCrLf &
                               "Diese Rezepte bleiben in der Liste übrig und können über das Webform + manuelle Ergänzung gesendet werden.",
                               MsgBoxStyle.Information)

                    End If

                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the configured upload page without the path segment that Button1_Click appends.
    ''' </summary>
    Private Sub btnNavigateFileUpload_Click(sender As Object, e As EventArgs) Handles btnNavigateFileUpload.Click
        Dim strFileUploadURL As String = ""

        Try
            'Browser auf URL: https://ivomregister.de/uploads/add senden
            strFileUploadURL = GetFileUploadURL(_setPRIVABEX)
            WB.Navigate(strFileUploadURL)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
End Class
