' Builds the XML send files that carry prescriptions for upload. LoadSendeRezeptData reads
' prescription headers, with joined patient, prescriber, station and summed detail prices, into
' one table. BuildSendePRezeptBlockFiles then cuts that table into blocks, turns each block into a
' send document and saves it under a date-and-hash file name. Each document gets a fixed header
' skeleton, a send id and login data, and each row is converted from its stored eRezXML into its
' own rzLeistungInhalt element; rows that fail are reported in a message box and left out. The
' load must run before the build, because the build reads the table the load leaves in m_dt.
Imports System.IO
Imports System.Xml
Imports System.Globalization

Public Class clsFiveRxSendDocBuilder

#Region "Class Vars and Properties"

    ''' <summary>
    ''' Reused across loads: ConnectToSBDat keeps it while it is open and replaces it otherwise.
    ''' </summary>
    Private m_cnn As New OleDb.OleDbConnection
    ''' <summary>
    ''' Holds only the "RpData" table; each load drops and refills it.
    ''' </summary>
    Private m_ds As New DataSet
    ''' <summary>
    ''' Stays Nothing until LoadSendeRezeptData succeeds, and BuildSendePRezeptBlockFiles reads its
    ''' rows directly, so the load must come first.
    ''' </summary>
    Private m_dt As DataTable

    ''' <summary>
    ''' One row per RezHead. The two correlated subqueries add up price times factor and co-payment
    ''' times factor over the RezDet rows of that RezID. Every join is INNER, so a header that lacks
    ''' its patient, prescriber, station, station master or type row is not returned. A header with
    ''' no RezDet rows gets Null totals.
    ''' </summary>
    Private Const conSELECTRezForSend As String = "SELECT RezHead.*, (SELECT SUM(RezDet.EinzelPreis * RezDet.Faktor) " & _
                                                    "FROM RezDet WHERE RezDet.RezID=RezHead.RezID) AS GesamtBrutto, " & _
                                                    "(SELECT SUM(RezDet.Zuzahl * RezDet.FaktorZuzahl) " & _
                                                    "FROM RezDet WHERE RezDet.RezID=RezHead.RezID) AS GesamtZuzahl, " & _
                                                    "RezTyp.RezTypBez, " & _
                                                    "GP_P.GPName AS P_Name, GP_P.GPVorname AS P_Vorname, " & _
                                                    "GP_P.GPTitel AS P_Titel, GP_P.Sex AS P_Sex, " & _
                                                    "GP_P.Strasse AS P_Strasse, GP_P.PLZ AS P_PLZ, " & _
                                                    "GP_P.Ort AS P_Ort, GP_V.GPName AS V_Name, " & _
                                                    "GP_V.GPVorname AS V_Vorname, GP_V.GPTitel AS V_Titel, " & _
                                                    "GP_V.Strasse AS V_Strasse, GP_V.PLZ AS V_PLZ, " & _
                                                    "GP_V.Ort AS V_Ort, Stationen.StatBez AS St_Bez, " & _
                                                    "GP_StM.GPID AS StM_GPID, GP_StM.GPFaName AS StM_FaName, " & _
                                                    "GP_StM.Ort AS StM_Ort " & _
                                                    "FROM ((((RezHead INNER JOIN GP AS GP_V ON RezHead.VerordGPID = GP_V.GPID) " & _
                                                    "INNER JOIN GP AS GP_P ON RezHead.PatGPID = GP_P.GPID) " & _
                                                    "INNER JOIN Stationen ON RezHead.StatID = Stationen.StatID) " & _
                                                    "INNER JOIN GP AS GP_StM ON Stationen.StatMaster = GP_StM.GPID) " & _
                                                    "INNER JOIN RezTyp ON RezHead.RezTypID = RezTyp.RezTypID"
    ''' <summary>
    ''' Sorting by RezAbrIK and then RezID keeps rows of the same IK next to each other, so
    ''' consecutive blocks follow that order.
    ''' </summary>
    Private Const conOrderByRezForSend As String = "RezHead.RezAbrIK, RezHead.RezID"

    Friend ReadOnly Property RpDataTable As DataTable
        Get
            Return m_dt
        End Get
    End Property

#End Region

#Region "Public Class Methods"

    ''' <summary>
    ''' strCrit goes into the statement as the whole WHERE clause, so it must be a valid condition
    ''' over the joined tables. Returns False after showing the error when connecting or filling
    ''' fails.
    ''' </summary>
    Public Function LoadSendeRezeptData(ByVal strCrit As String) As Boolean
        Dim strSQL As String = String.Empty

        Try
            ConnectToSBDat()
            If m_cnn Is Nothing Then
                MsgBox("the connection is nothing")
            End If

            ' The criterion goes between the fixed SELECT and the fixed ORDER BY, so it may not
            ' carry its own ORDER BY.
            strSQL = conSELECTRezForSend & " WHERE " & strCrit & " ORDER BY " & conOrderByRezForSend

            Dim oda As New OleDb.OleDbDataAdapter(strSQL, m_cnn)

            ' Fill into a table that already exists would add to its old rows, so the previous
            ' result is removed first.
            If m_ds.Tables.IndexOf("RpData") >= 0 Then
                m_ds.Tables.Remove("RpData")
            End If
            oda.Fill(m_ds, "RpData")
            ' Only this reference is updated; callers of RpDataTable see the new table after the
            ' next read.
            m_dt = m_ds.Tables("RpData")

            LoadSendeRezeptData = True
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.Source)
            LoadSendeRezeptData = False
        End Try
    End Function

    ''' <summary>
    ''' Returns how many new files were written. A block whose name already exists on disk does not
    ''' count, and the count reached so far is returned when an error stops the loop.
    ''' </summary>
    Public Function BuildSendePRezeptBlockFiles(Optional intMaxRezBlockSize As Integer = 100, Optional strOutputFolderFullPath As String = "", Optional blnMarkAsTEST As Boolean = False) As Integer
        Dim xmlDoc As XmlDocument
        Dim intRowCount As Integer
        Dim intSplitCount As Integer
        Dim ix As Integer
        Dim jx As Integer
        Dim dtCurRows As DataTable
        Dim intCount As Integer
        Dim strFullPath As String
        Dim strFileName As String
        Dim intActFilesCreated As Integer = 0

        Try

            ' An empty folder argument falls back to the configured folder, and the folder is
            ' created when it is missing.
            If strOutputFolderFullPath.Length = 0 Then
                strOutputFolderFullPath = My.Settings.FiveRxToSendFolderFullPath
            End If
            If Not Directory.Exists(strOutputFolderFullPath) Then
                Directory.CreateDirectory(strOutputFolderFullPath)
            End If

            intRowCount = m_dt.Rows.Count
            ' With 250 rows and a block size of 100, 250 / 100 = 2.5 becomes 2 on conversion to
            ' Integer, and the remainder of 50 adds a third block.
            intSplitCount = intRowCount / intMaxRezBlockSize
            If intRowCount Mod intMaxRezBlockSize > 0 Then
                intSplitCount = intSplitCount + 1
            End If

            ' Clone copies only the columns, so ImportRow can copy rows of the same shape into
            ' this working table.
            dtCurRows = m_dt.Clone

            For ix = 1 To intSplitCount
                dtCurRows.Rows.Clear()
                ' For block 3 of 250 rows this runs jx from 200 to Min(299, 249) = 249, so the
                ' last block holds only the rest.
                For jx = ((ix - 1) * intMaxRezBlockSize) To Math.Min(((ix - 1) * intMaxRezBlockSize) + (intMaxRezBlockSize - 1), intRowCount - 1)
                    dtCurRows.ImportRow(m_dt.Rows(jx))
                Next
                ' Must be reset here because BuildSendePRezeptBlockDoc adds to it ByRef instead of
                ' setting it.
                intCount = 0
                xmlDoc = BuildSendePRezeptBlockDoc(dtCurRows, blnMarkAsTEST, intCount)
                If intCount > 0 Then        'only save the doc, if at least one Rezept was added to the doc
                    ' The GUID name keeps this first save apart from names already in the folder
                    ' until the hash is known.
                    strFileName = Guid.NewGuid.ToString & ".xml"
                    strFullPath = Path.Combine(strOutputFolderFullPath, strFileName)
                    xmlDoc.Save(strFullPath)

                    ' The MD5 hash can only be taken once the file is on disk, so the block is
                    ' first saved under a GUID name and then renamed to "date.HASH.xml". Two
                    ' blocks with identical content on the same day get the same name. The GUID
                    ' file is then removed and the existing file is kept.
                    Dim fleSourceF As New FileInfo(strFullPath)
                    Dim strSourceFHash As String = clsToolsDiv.GetFileMD5Hash(strFullPath)
                    ' The uppercase hash goes between the current date and ".xml", so the name
                    ' comes from the content and the day.
                    strFileName = Date.Now.ToString("yyyy-MM-dd") & "." & UCase(strSourceFHash) & ".xml"
                    strFullPath = Path.Combine(strOutputFolderFullPath, strFileName)
                    If File.Exists(strFullPath) Then
                        fleSourceF.Delete()
                        ' The existing file is shown again in the list only if it is not in it
                        ' yet, and it is not counted as created.
                        If Not Form1.lbxToSendFilesList.Items.Contains(strFullPath) Then
                            Form1.lbxToSendFilesList.Items.Add(strFullPath, True)
                        End If
                    Else
                        fleSourceF.MoveTo(strFullPath)

                        intActFilesCreated += 1
                        'add the newly created file to the list of "toSend" files
                        Form1.lbxToSendFilesList.Items.Add(strFullPath, True)
                    End If
                Else
                    'no xmlDoc has to be created
                End If
            Next ix

            Return intActFilesCreated

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return intActFilesCreated
        End Try

    End Function

    ''' <summary>
    ''' Adds one rzLeistungInhalt child under the root for each row that converts, and raises
    ''' intRet_CountRezToDoc once per added row. Returns Nothing when the table is missing or an
    ''' error occurs.
    ''' </summary>
    Private Function BuildSendePRezeptBlockDoc(ByRef dt As DataTable, Optional blnMarkAsTEST As Boolean = False, Optional ByRef intRet_CountRezToDoc As Integer = 0) As XmlDocument
        Dim xmlDocSendeDoc As New XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim dr As DataRow
        Dim newNode As XmlNode
        Dim strSndID As String = String.Empty
        Dim strSndIDMode As String = String.Empty

        Try
            If dt Is Nothing Then
                MsgBox("Es sind noch keine Daten geladen!")
                Return Nothing
            End If

            CreateSendeRezeptDocBasicStructure(xmlDocSendeDoc, blnMarkAsTEST)

            ' A setting that starts with "fix" takes its id from the fifth character on, so
            ' "fix:ABC" gives "ABC". Any other value gets a new random id for each document.
            strSndIDMode = My.Settings.sndIDMode
            If Left(strSndIDMode, 3) = "fix" Then
                strSndID = Mid(strSndIDMode, 5).Trim
            Else    'strSndIDMode = "changing"
                strSndID = clsFiveRxDiv.CreateSndIDByRandom()
            End If
            ' The skeleton from CreateSendeRezeptDocBasicStructure holds this node with "0", which
            ' is replaced here.
            newNode = xmlDocSendeDoc.DocumentElement.SelectSingleNode("rzLeistungHeader/sndId")
            newNode.InnerText = strSndID
            newNode = Nothing

            'add the login-data: 
            SetLoginDataInDoc(xmlDocSendeDoc)

            For Each dr In dt.Rows
                ' Each row is built as a document of its own. A Nothing result means the row was
                ' refused, and it has already shown its own message.
                xmlDoc = CreatePRezeptForCurDataRow(dr)
                If Not xmlDoc Is Nothing Then
                    ' A node that belongs to another XmlDocument cannot be appended here, so a new
                    ' element of the same name is made in this document and filled with the inner
                    ' XML. Attributes of the source root are not copied.
                    newNode = xmlDocSendeDoc.CreateElement(xmlDoc.DocumentElement.Name)
                    newNode.InnerXml = xmlDoc.DocumentElement.InnerXml
                    xmlDocSendeDoc.DocumentElement.AppendChild(newNode)
                    intRet_CountRezToDoc += 1
                Else
                    MsgBox("Das Rezept mit der RezID: " & dr("RezID") & " wurde wegen eines Fehlers nicht in das Sendedokument eingebaut!" & vbCrLf & "Bitte diese RezID notieren!", MsgBoxStyle.Exclamation)
                End If
            Next

            'add the XMLNS reference:
            clsFiveRxDiv.AddXMLNSAttributeToDoc(xmlDocSendeDoc)

            Return xmlDocSendeDoc
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try
    End Function

#End Region

#Region "Private Class Methods"

    ''' <summary>
    ''' Header fields start empty, and sndId starts as "0" until the caller fills it. With
    ''' blnMarkAsTEST the test flag becomes 1. The processing instruction comes before the root.
    ''' </summary>
    Private Sub CreateSendeRezeptDocBasicStructure(ByRef xmlDoc As XmlDocument, Optional blnMarkAsTEST As Boolean = False)
        Dim strXMLBasicStructure As String = "<rzeLeistung><rzLeistungHeader><sendHeader><rzKdNr></rzKdNr><avsSw><hrst></hrst><nm></nm><vs></vs></avsSw><apoIk></apoIk><test>0</test><pw></pw></sendHeader><sndId>0</sndId></rzLeistungHeader></rzeLeistung>"

        If blnMarkAsTEST = True Then
            strXMLBasicStructure = Replace(strXMLBasicStructure, "<test>0</test>", "<test>1</test>", 1, -1, CompareMethod.Text)
        End If

        xmlDoc.LoadXml(clsFiveRxDiv.GetFiveRxXMLProcessingInstruction() & vbCrLf & strXMLBasicStructure)
    End Sub

    ''' <summary>
    ''' Per-prescription skeleton. avsId gets the RezID later, and CreatePRezeptForCurDataRow
    ''' appends every pRezept child in the order it is written in the output.
    ''' </summary>
    Private Sub CreatePRezeptBasicStructure(ByRef xmlDoc As XmlDocument)
        Dim strXMLBasicStructure As String = "<rzLeistungInhalt>" & vbCrLf & _
                                                    "<eLeistungHeader>" & vbCrLf & _
                                                    "<avsId>0</avsId>" & vbCrLf & _
                                                    "</eLeistungHeader>" & vbCrLf & _
                                                    "<eLeistungBody>" & vbCrLf & _
                                                    "<pRezept>" & vbCrLf & _
                                                    "</pRezept>" & vbCrLf & _
                                                    "</eLeistungBody>" & vbCrLf & _
                                                    "</rzLeistungInhalt>"

        xmlDoc.LoadXml(clsFiveRxDiv.GetFiveRxXMLProcessingInstruction() & vbCrLf & strXMLBasicStructure)
    End Sub

    ''' <summary>
    ''' Builds one prescription from a row of the loaded table and the first position of its stored
    ''' eRezXML. It returns Nothing, after a message, when the transaction number or eRez data is
    ''' missing, the creation time is before the cut-off, a charge date cannot be converted, or any
    ''' lookup or conversion throws, so one bad row only drops that row.
    ''' </summary>
    Private Function CreatePRezeptForCurDataRow(ByRef dr As DataRow) As XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim pRezeptNode As XmlNode, avsIdNode As XmlNode
        Dim pPositionParentNode As XmlNode
        Dim intRezID As Integer, strTemp As String
        Dim intTransactionNo As Integer, strERezDoc As String
        Dim xmlERezDoc As New XmlDocument
        Dim pPositionNode As XmlNode, pWirkstoffNode As XmlNode, pWirkstoffParentNode As XmlNode, chargeNode As XmlNode
        Dim pPosCount As Integer = 0

        Try
            intRezID = dr("RezID")

            'check the transactionsnummer: 
            If dr("eRezTransNo") Is DBNull.Value Then
                MsgBox("Das Rezept mit der RezID:" & intRezID & " hat keine Transaktionsnummer!" & vbCrLf & "Es kann daher nicht versendet werden!")
                Return Nothing
            End If

            'check the eRezXML: 
            If dr("eRezXML") Is DBNull.Value Then
                MsgBox("Das Rezept mit der RezID:" & intRezID & " hat keine ensprechenden Rezeptur Doku-Daten!" & vbCrLf & "Es kann daher nicht versendet werden!")
                Return Nothing
            End If

            intTransactionNo = dr("eRezTransNo")
            strERezDoc = dr("eRezXML").ToString
            If strERezDoc.Length > 0 Then
                xmlERezDoc.LoadXml(clsFiveRxDiv.GetFiveRxXMLProcessingInstruction() & vbCrLf & strERezDoc)
                ' Only the position with PosNo 1 is read. If it is absent, the next line throws
                ' and the row is dropped.
                pPositionNode = xmlERezDoc.SelectSingleNode("eRez/PosList/Pos[PosNo=1]")
            Else
                MsgBox("Bei Rezept-ID: " & intRezID & " Fehlen die eRezept-Daten!")
                Return Nothing
            End If

            strTemp = pPositionNode.SelectSingleNode("RpExt/Headline/CreaTimestamp").InnerText
            ' Turns the stored colon-separated stamp into an ISO-style string. If conversion fails
            ' it is Nothing, and the Parse below throws, which drops the row.
            strTemp = FormatFiveRxTimeStampToUniversalDate(strTemp)
            ' Prescriptions created before the cut-off date below are rejected as a whole.
            Dim dtmCreaTimeStamp As DateTime = DateTime.Parse(strTemp)
            'Catch any eRezept with erstell-TimeStamp prior to the cut-off date. THESE must NOT be sent with this program !!!
            If dtmCreaTimeStamp < conFiveRxStartDate_1_07 Then
                MsgBox("Bei Rezept-TransNr: " & intTransactionNo.ToString & " liegt der TimeStamp vor dem " & conFiveRxStartDate_1_07.ToShortDateString & " - diese Rezepte können nicht mit dieser Version des Programms nicht mehr versendet werden!")
                Return Nothing
            End If

            CreatePRezeptBasicStructure(xmlDoc)

            pRezeptNode = xmlDoc.DocumentElement.SelectSingleNode("eLeistungBody/pRezept")
            avsIdNode = xmlDoc.DocumentElement.SelectSingleNode("eLeistungHeader/avsId")
            avsIdNode.InnerText = intRezID.ToString

            'pRezeptTyp = STANDARDREZEPT allays (so far we have no special rez-types in 5Rx)
            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "pRezeptTyp", "STANDARDREZEPT")

            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "transaktionsNummer", dr("eRezTransNo"))
            'pPosition = 1 only (single position rezepts allays)
            Dim strKartVers As String = ""
            ' Print dates before the fixed date in this comparison get the two-character kArt
            ' "00", and later ones get "000".
            If Convert.ToDateTime(dr("RezPrintDat")) < Date.Parse("2014-01-01") Then
                strKartVers = "00"
            Else
                strKartVers = "000"
            End If

            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "kArt", strKartVers)

            ' The IK is brought to nine characters with the prefix "30", so "12345" becomes
            ' "300012345". A nine-character IK stays as it is.
            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "apoIk", FormatIKNrToLen9(dr("RezAbrIK").ToString, "30"))

            ' rTyp is written even when the lookup returns an empty string for a type other than
            ' GKV or PKV.
            strTemp = GetGKV_PKV_FromRezTypID(CType(dr("RezTypID"), RezTypEnum))
            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "rTyp", strTemp)


            ' Invariant culture with two decimals gives a point separator whatever the machine
            ' locale is, so 12.5 becomes "12.50". A Null total from a head without detail rows
            ' cannot be converted, and the row is dropped.
            strTemp = Convert.ToDouble(dr("GesamtBrutto")).ToString("0.00", CultureInfo.InvariantCulture)
            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "gesBrutto", strTemp)


            strTemp = Convert.ToDouble(dr("GesamtZuzahl")).ToString("0.00", CultureInfo.InvariantCulture)
            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "zuzahlung", strTemp)


            ' Written with an empty value only to act as a parent. The returned node receives pzn,
            ' faktor and taxe.
            pPositionParentNode = AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "pPosition1", "")
            strTemp = pPositionNode.SelectSingleNode("PZN").InnerText
            ' The PZN width depends on the eRez version derived from the creation time.
            strTemp = FormatPZN(strTemp, GetFiveRxVersion(dtmCreaTimeStamp))
            AppendXMLNodeWithValue(xmlDoc, pPositionParentNode, "pzn", strTemp)

            ' Always "1"; the position's own Faktor is already part of taxe.
            AppendXMLNodeWithValue(xmlDoc, pPositionParentNode, "faktor", "1")

            ' Both values are parsed with invariant culture, so a point is the decimal separator:
            ' EinzelPreis 10.5 times Faktor 2 gives "21.00".
            strTemp = (Double.Parse(pPositionNode.SelectSingleNode("EinzelPreis").InnerText, CultureInfo.InvariantCulture) * Double.Parse(pPositionNode.SelectSingleNode("Faktor").InnerText, CultureInfo.InvariantCulture)).ToString("0.00", CultureInfo.InvariantCulture)
            AppendXMLNodeWithValue(xmlDoc, pPositionParentNode, "taxe", strTemp)

            ' Each FiveRxCharge becomes a pCharge element directly under pRezept, next to
            ' pPosition1. The variable is reused as the parent for the charge fields.
            For Each chargeNode In pPositionNode.SelectNodes("RpExt/DokuArtList/FiveRxCharge")
                pPositionParentNode = AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "pCharge", "")

                AppendXMLNodeWithValue(xmlDoc, pPositionParentNode, "herstellerSchluessel", chargeNode.SelectSingleNode("HerstSchl").InnerText)

                AppendXMLNodeWithValue(xmlDoc, pPositionParentNode, "herstellerNr", chargeNode.SelectSingleNode("HerstNr").InnerText)

                ' A Nothing result means the date could not be converted, and it ends the whole
                ' prescription with Nothing.
                strTemp = FormatFiveRxHerstDatToUniversalDate(chargeNode.SelectSingleNode("HerstDat").InnerText)
                If strTemp Is Nothing Then
                    Return Nothing
                End If
                AppendXMLNodeWithValue(xmlDoc, pPositionParentNode, "herstellungsDatum", strTemp)

                AppendXMLNodeWithValue(xmlDoc, pPositionParentNode, "chargenNr", chargeNode.SelectSingleNode("PosNr").InnerText)

                AppendXMLNodeWithValue(xmlDoc, pPositionParentNode, "anzahlApplikationen", chargeNode.SelectSingleNode("ApplEinh").InnerText)

                ' Reset for each charge, so pPosNr counts 1, 2, 3... within one charge only.
                pPosCount = 0
                For Each pWirkstoffNode In chargeNode.SelectNodes("DokuArt")
                    pPosCount += 1
                    pWirkstoffParentNode = AppendXMLNodeWithValue(xmlDoc, pPositionParentNode, "pWirkstoff", "")
                    strTemp = FormatPZN(pWirkstoffNode.SelectSingleNode("ArtPZN").InnerText, GetFiveRxVersion(dtmCreaTimeStamp))
                    AppendXMLNodeWithValue(xmlDoc, pWirkstoffParentNode, "pzn", strTemp)

                    AppendXMLNodeWithValue(xmlDoc, pWirkstoffParentNode, "pPosNr", pPosCount.ToString)

                    strTemp = pWirkstoffNode.SelectSingleNode("MengePromille").InnerText
                    ' Commas become points so that invariant parsing accepts both separators.
                    strTemp = strTemp.Replace(",", ".")
                    Dim dblMengePromille As Double = 0
                    ' A value with a fractional part gets six decimals and a whole number none:
                    ' "12,5" gives "12.500000" and "1000" gives "1000".
                    Dim strFormat As String = If(strTemp.Contains("."), "0.000000", "0")
                    Dim strFaktor As String = ""
                    dblMengePromille = Double.Parse(strTemp, CultureInfo.InvariantCulture)
                    strFaktor = dblMengePromille.ToString(strFormat, CultureInfo.InvariantCulture)
                    AppendXMLNodeWithValue(xmlDoc, pWirkstoffParentNode, "faktor", strFaktor)


                    AppendXMLNodeWithValue(xmlDoc, pWirkstoffParentNode, "faktorKennzeichen", pWirkstoffNode.SelectSingleNode("FaktKz").InnerText)

                    ' EKPreis is used when it exists, otherwise EKPreisCt. If neither exists the
                    ' next line throws and the row is dropped.
                    Dim xmlNodeEKPreis As XmlNode = pWirkstoffNode.SelectSingleNode("EKPreis")
                    If xmlNodeEKPreis Is Nothing Then
                        xmlNodeEKPreis = pWirkstoffNode.SelectSingleNode("EKPreisCt")
                    End If
                    strTemp = xmlNodeEKPreis.InnerText
                    strTemp = strTemp.Replace(",", ".")
                    Dim dblEKPreis As Double = 0
                    ' The unit is taken from the text and not from which node was found: with a
                    ' decimal point the value is used as is, and without one it is read as cents,
                    ' so "1234" gives 12.34 and "12,34" gives 12.34.
                    Dim dblFaktor As Double = If(strTemp.Contains("."), 1, 1 / 100)
                    Dim strTaxe As String = ""
                    dblEKPreis = Double.Parse(strTemp, CultureInfo.InvariantCulture) * dblFaktor
                    strTaxe = dblEKPreis.ToString("0.00", CultureInfo.InvariantCulture)
                    AppendXMLNodeWithValue(xmlDoc, pWirkstoffParentNode, "taxe", strTaxe)


                    AppendXMLNodeWithValue(xmlDoc, pWirkstoffParentNode, "preisKennzeichen", pWirkstoffNode.SelectSingleNode("PreisKz").InnerText)

                Next

            Next

            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "abDatum", Convert.ToDateTime(dr("RezPrintDat")).ToString("yyyy-MM-dd"))

            ' Same conversion as the cut-off check above, written here as the creation time.
            strTemp = pPositionNode.SelectSingleNode("RpExt/Headline/CreaTimestamp").InnerText
            strTemp = FormatFiveRxTimeStampToUniversalDate(strTemp)
            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "erstellungsZeitpunkt", strTemp)

            ' Pads the hash on the left with zeros to 40 characters, so "ABC" becomes 37 zeros
            ' followed by "ABC". A longer hash keeps only its rightmost 40 characters.
            strTemp = Right(StrDup(40, "0") & pPositionNode.SelectSingleNode("RpExt/Headline/HashCode").InnerText, 40)
            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "hashCode", strTemp)

            ' CBool on a Null flag throws, so the Noctu, BVG, SprStBed, GebFrei and Sonst columns
            ' must hold values for the row to be sent.
            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "noctu", BoolToFiveRxRezKz(CBool(dr("Noctu"))))

            If Not dr("KVBetrStNr") Is DBNull.Value Then
                ' Only numbers of 5 to 9 characters are written, and the element is left out
                ' otherwise.
                If dr("KVBetrStNr").ToString.Length >= 5 And dr("KVBetrStNr").ToString.Length <= 9 Then
                    AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "vrtrgsArztNr", dr("KVBetrStNr").ToString)
                Else
                    'Do nothing (no *vrtrgsArztNr* eLement will be created)
                End If
            End If

            If Not dr("KVArztNr") Is DBNull.Value Then
                ' Must be numeric. It is padded to nine digits, so "1234567" gives "001234567".
                ' Text that is not a number throws and drops the row.
                AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "laNr", Int32.Parse(dr("KVArztNr").ToString).ToString("000000000"))
            Else
                'Do nothing (no *laNr* eLement will be created)
            End If

            If Not dr("RezDat") Is DBNull.Value Then
                AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "verDat", Convert.ToDateTime(dr("RezDat")).ToString("yyyy-MM-dd"))
            Else
                'Do nothing (no *verDat* eLement will be created)
            End If

            If Not dr("KrKaID") Is DBNull.Value Then
                ' "0" or any value ending in seven zeros counts as no health-insurance IK. Others
                ' are brought to nine characters with prefix "10", so "1234567" gives "101234567".
                If dr("KrKaID").ToString <> "0" AndAlso Not dr("KrKaID").ToString Like "*0000000" Then
                    AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "kkIk", FormatIKNrToLen9(dr("KrKaID").ToString, "10"))
                Else
                    'Do nothing (no Kasse-IK-Nr. eLement will be created)
                End If
            Else
                'Do nothing (no Kasse-IK-Nr. eLement will be created)
            End If

            If Not dr("PatVersNr") Is DBNull.Value Then
                strTemp = dr("PatVersNr").ToString
                ' Returns the number without separators, or empty when the result is not 5 to 12
                ' word characters, in which case no element is written.
                strTemp = TrimPatVersNr(strTemp)
                If strTemp.Length > 0 Then
                    AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "vrsNr", strTemp)
                Else
                    'Do nothing (no Versicherten-Nr. eLement will be created)
                End If
            Else
                'Do nothing (no Versicherten-Nr. eLement will be created)
            End If

            If Not dr("KrKaName") Is DBNull.Value Then
                ' Trimmed and then cut to its first 47 characters.
                AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "kName", Left(dr("KrKaName").ToString.Trim, 47))
            Else
                'Do nothing (no *kName* eLement will be created)
            End If


            If Not dr("PatVersStatus") Is DBNull.Value Then
                Dim strVersichertenstatus As String = dr("PatVersStatus").ToString
                ' Read even when the extension column is Null; DBNull.ToString gives an empty
                ' string, so only the main status decides here.
                Dim strVersichertenstatusErw As String = dr("PatVersStatusErw").ToString
                ' A Null marker becomes 0 through DBNull2Cero before it is formatted.
                strTemp = FormatPatVersStatus(strVersichertenstatus, strVersichertenstatusErw, DBNull2Cero(dr("AsvTssEntlMgmtKz")))
                AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "vStat", strTemp)
            Else
                'Do nothing (no *vStat* eLement will be created)
            End If

            If Not dr("PatGebDat") Is DBNull.Value Then
                strTemp = Convert.ToDateTime(dr("PatGebDat")).ToString("yyyy-MM-dd")
                AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "vGeb", strTemp)
            Else
                'Do nothing (no *vGeb* element will be created)
            End If


            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "bvg", BoolToFiveRxRezKz(CBool(dr("BVG"))))

            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "sprStBedarf", BoolToFiveRxRezKz(CBool(dr("SprStBed"))))

            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "gebFrei", BoolToFiveRxRezKz(CBool(dr("GebFrei"))))

            AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "sonstige", BoolToFiveRxRezKz(CBool(dr("Sonst"))))

            If Not dr("VKgueltBis") Is DBNull.Value Then
                ' Only year and month are written.
                AppendXMLNodeWithValue(xmlDoc, pRezeptNode, "vkGueltigBis", Convert.ToDateTime(dr("VKgueltBis")).ToString("yyyy-MM"))
            Else
                'Do nothing (no *vkGueltigBis* Element will be created)
            End If


            Return xmlDoc

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Creates the element in xmlDoc, sets its text (InnerText escapes markup characters), appends
    ''' it to parentNode and returns it so callers can nest children under it. Returns Nothing on
    ''' error.
    ''' </summary>
    Private Function AppendXMLNodeWithValue(ByRef xmlDoc As XmlDocument, ByRef parentNode As XmlNode, ByVal strNodeName As String, ByVal strValue As String) As XmlNode
        Dim newNode As XmlNode

        Try
            newNode = xmlDoc.CreateElement(strNodeName)
            newNode.InnerText = strValue
            parentNode.AppendChild(newNode)

            Return newNode
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits on ":" into at least three parts. The first part is formatted with dashes after its
    ''' 4th and 6th digits. The second part is padded to six digits with colons between pairs, so
    ''' 61502 becomes "06:15:02". The third part follows a point unchanged. Fewer than three parts
    ''' or a non-numeric part gives Nothing after a message.
    ''' </summary>
    Private Function FormatFiveRxTimeStampToUniversalDate(ByVal strFiveRxTimeStamp As String) As String
        Dim strDateParts(2) As String

        Try
            strDateParts = Split(strFiveRxTimeStamp, ":")     '"20120:17:2012-10-12T06:15:02.695" => "20120" & "17" & "2012-10-12T06:15:02.695"
            Return Integer.Parse(strDateParts(0)).ToString("0000-00-00") & "T" & Integer.Parse(strDateParts(1)).ToString("00:00:00") & "." & strDateParts(2)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The date part is converted as for the time stamp. The second part is padded to four digits
    ''' with a colon in the middle, so 930 becomes "09:30", and seconds and milliseconds are always
    ''' ":00.000".
    ''' </summary>
    Private Function FormatFiveRxHerstDatToUniversalDate(ByVal strFiveRxHerstDat As String) As String
        Dim strDateParts(1) As String
        Try
            strDateParts = Split(strFiveRxHerstDat, ":")     '"20120:17:" => "20120" & "17" & ""
            Return Integer.Parse(strDateParts(0)).ToString("0000-00-00") & "T" & Integer.Parse(strDateParts(1)).ToString("00:00") & ":00.000"
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes non-word characters and underscores from both parts. Zeros go between status and
    ''' extension until the combined length is 5, the result is cut to 5, and the marker follows as
    ''' two digits. "1" with "1" and marker 0 gives "1000100".
    ''' </summary>
    Private Function FormatPatVersStatus(ByVal strVersStatus As String, ByVal strVersStatusErw As String, ByVal vASVKz As Integer) As String
        Try
            'remove any symbols/special chars (like "-" and " ")
            strVersStatus = System.Text.RegularExpressions.Regex.Replace(strVersStatus, "[^\w]", "", System.Text.RegularExpressions.RegexOptions.Multiline)
            strVersStatus = strVersStatus.Replace("_", "")
            strVersStatusErw = System.Text.RegularExpressions.Regex.Replace(strVersStatusErw, "[^\w]", "", System.Text.RegularExpressions.RegexOptions.Multiline)
            strVersStatusErw = strVersStatusErw.Replace("_", "")
            'add leading ZEROes if necessary and yet remaining length < 5 (or concat<5, respectively)
            Dim strVStatFiveRx As String = strVersStatus & Strings.StrDup(5 - Math.Min((strVersStatus & strVersStatusErw).Length, 5), "0") & strVersStatusErw
            'cut down the VStatFiveRx if len > 5
            strVStatFiveRx = strVStatFiveRx.Substring(0, 5)
            'concat vStat
            strVStatFiveRx = strVStatFiveRx & vASVKz.ToString("00")
            Return strVStatFiveRx
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Drops every non-word character, so "A 123-456 789" becomes "A123456789". Accepts 5 to 12
    ''' word characters and returns an empty string for any other length or on error.
    ''' </summary>
    Private Function TrimPatVersNr(ByVal strPatVersNr As String) As String
        Dim strRet As String = ""
        Try
            strRet = strPatVersNr
            strRet = System.Text.RegularExpressions.Regex.Replace(strRet, "\W", "", System.Text.RegularExpressions.RegexOptions.Multiline)
            If System.Text.RegularExpressions.Regex.IsMatch(strRet, "^\w{5,12}$", System.Text.RegularExpressions.RegexOptions.Multiline) = True Then
                Return strRet
            Else
                Return String.Empty
            End If
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Nine characters are returned unchanged and longer values also unchanged. Shorter ones get
    ''' strLeading2 followed by the value left-padded to seven digits with zeros.
    ''' </summary>
    Friend Shared Function FormatIKNrToLen9(ByVal strIKNr As String, ByVal strLeading2 As String) As String
        Try
            If strIKNr.Length = 9 Then
                Return strIKNr
            ElseIf strIKNr.Length < 9 Then
                strIKNr = strLeading2 & Right("0000000" & strIKNr, 7)
            End If
            Return strIKNr
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' GKV and GKV_SprechBed both map to "GKV". Any other type gives an empty string, and rTyp is still
    ''' written.
    ''' </summary>
    Friend Shared Function GetGKV_PKV_FromRezTypID(ByVal intRezTypID As RezTypEnum) As String
        Try
            Select Case intRezTypID
                Case RezTypEnum.rezTypID_GKV, RezTypEnum.rezTypID_GKV_SprechBed
                    Return "GKV"
                Case RezTypEnum.rezTypID_PKV
                    Return "PKV"
                Case Else
                    Return String.Empty
            End Select
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Versions 1.06 and 1.07 use the 1.07 format, and anything comparing at or above 1.08 uses the
    ''' 1.08 format. Right keeps only as many rightmost characters as the format has, and other
    ''' versions or non-numeric input return "$ERROR$".
    ''' </summary>
    Friend Shared Function FormatPZN(ByVal strPZN As String, ByVal strFiveRxVersion As String) As String
        Try
            Select Case strFiveRxVersion
                Case conFiveRxVersion_1_06, conFiveRxVersion_1_07
                    Return Microsoft.VisualBasic.Right(Integer.Parse(strPZN).ToString(conFormatPZN_1_07), conFormatPZN_1_07.Length)
                Case Is >= conFiveRxVersion_1_08
                    Return Microsoft.VisualBasic.Right(Integer.Parse(strPZN).ToString(conFormatPZN_1_08), conFormatPZN_1_08.Length)
                Case Else
                    Return "$ERROR$"
            End Select
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' Same version rules as the string overload, without the parse step.
    ''' </summary>
    Friend Shared Function FormatPZN(ByVal intPZN As Integer, ByVal strFiveRxVersion As String) As String
        Try
            Select Case strFiveRxVersion
                Case conFiveRxVersion_1_06, conFiveRxVersion_1_07
                    Return Microsoft.VisualBasic.Right(intPZN.ToString(conFormatPZN_1_07), conFormatPZN_1_07.Length)
                Case Is >= conFiveRxVersion_1_08
                    Return Microsoft.VisualBasic.Right(intPZN.ToString(conFormatPZN_1_08), conFormatPZN_1_08.Length)
                Case Else
                    Return "$ERROR$"
            End Select
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' The target's flag coding: True is "2", False is "1".
    ''' </summary>
    Private Function BoolToFiveRxRezKz(ByVal blnKz As Boolean) As String
        Try
            If blnKz Then
                Return "2"
            Else
                Return "1"
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try
    End Function

#End Region

#Region "Private Utilities" 'only copied

    ''' <summary>
    ''' Keeps an already open connection. Otherwise it opens the given path, or the configured
    ''' database path when none is given, and replaces m_cnn with the new connection. Returns False
    ''' after a message on failure.
    ''' </summary>
    Friend Function ConnectToSBDat(Optional strDBFullPath As String = "") As Boolean
        Try
            If m_cnn.State = ConnectionState.Open Then
                Return True
            End If

            If strDBFullPath = String.Empty Then
                strDBFullPath = My.Settings.SBDatFullPath
            End If

            m_cnn = clsOleDB.OpenAccessDBAsConnection(strDBFullPath, g_conSBPwd)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lets a Null marker column be formatted as 0. Any other value is returned unchanged.
    ''' </summary>
    Private Function DBNull2Cero(ByRef objVal As Object) As Object
        If DBNull.Value.Equals(objVal) Then
            Return 0
        Else
            Return objVal
        End If
    End Function
#End Region

End Class
