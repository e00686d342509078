Imports eRezTrans.FiveRx

Public Class clsFiveRxStorno
    ''' <summary>
    ''' Returns True only when the reply's eStorno element reads exactly STORNIERT. streStornoReturn
    ''' gets the eStorno text, or $ERROR$ when the element is missing or a general exception occurs.
    ''' After a SoapException it keeps its incoming value.
    ''' </summary>
    Public Function StorniereRezept(ByVal strTransaktionsNr As String, _
                                    ByVal strErstellungsJahr As String, _
                                    Optional ByRef streStornoReturn As String = "") As Boolean
        'Die strErstellungsJahrangabe ist für Krankenkassenrezepte Pflicht, für Muster16-Rezepte optional

        Dim FiveRxService As New FiverxLinkService
        Dim strRzeQueryInfo As String = ""
        Dim strParamStornoXml As String = ""
        Dim strStornoReturn As String = ""
        Dim xmlDoc As New Xml.XmlDocument
        Dim xmlStorno_Resp_ReturnDoc As New Xml.XmlDocument
        Dim xmlNode As Xml.XmlNode
        Dim strStornoFilePath As String
        Dim blnStornoKonnteKorrektAusgeführtWerden As Boolean = False

        Try
            '-----------------------------------------------------------------------------
            mod_Main.SetWebServiceProperties(FiveRxService, 40000)

            '-----------------------------------------------------------------------------
            'Festlegen, in welches File die Request-Anfrage abgelegt werden soll
            strStornoFilePath = IO.Path.Combine(My.Settings.FiveRxToSendFolderFullPath(),
                                                     "storno_" & strTransaktionsNr & ".xml")

            ' Left-pads to nine digits, so 12345 becomes 000012345. Numbers of nine or more
            ' characters are sent unchanged.
            If strTransaktionsNr.Length < clsFiveRxDiv.conLenTransNo Then
                strTransaktionsNr = StrDup(clsFiveRxDiv.conLenTransNo, "0") & strTransaktionsNr
                strTransaktionsNr = Right(strTransaktionsNr, clsFiveRxDiv.conLenTransNo)
            End If

            '------------------------
            ' Den Basis-Aufbau des XML-Doc für das Storno-Doc mit den benötigten Leer-Elementen erzeugen:

            CreateStornoRezeptDocBasicStructure(xmlDoc)

            'und dann das Doc mit den restlichen Daten "auffüllen"

            xmlDoc.DocumentElement.SelectSingleNode("transaktionsNummer").InnerText = strTransaktionsNr
            xmlDoc.DocumentElement.SelectSingleNode("erstellungsJahr").InnerText = strErstellungsJahr

            Call mod_Main.SetLoginDataInDoc(xmlDoc)

            'Abschließend wird je ein <anfrageVersion>-XML-Doc mit Soll- und Ist-Version erstellt
            strRzeQueryInfo = clsFiveRxDiv.CreateParamVersionDoc("").OuterXml
            'wird das eigentliche <rzeParamStorno>-Doc benötigt
            strParamStornoXml = xmlDoc.OuterXml

            '------------------------
            'die Webmethode anstoßen

            strStornoReturn = FiveRxService.storniereRezept(strParamStornoXml, strRzeQueryInfo)

            '------------------------
            ' Den Rückgabe-Text von der Result-Variable checken:

            xmlStorno_Resp_ReturnDoc.LoadXml(strStornoReturn)

            ' The eStorno lookup runs on the raw reply, which still carries the service namespace,
            ' so it needs this prefix mapping. It must happen before the reply is reloaded without
            ' namespaces below.
            Dim xmlMgr As New Xml.XmlNamespaceManager(xmlStorno_Resp_ReturnDoc.NameTable)
            With xmlMgr
                .AddNamespace("FiveRx", clsFiveRxDiv.GetFiveRxXMLNamespace)
            End With

            ' eStorno is only looked for as a direct child of the reply's root element.
            xmlNode = xmlStorno_Resp_ReturnDoc.DocumentElement.SelectSingleNode("FiveRx:eStorno", xmlMgr)
            If xmlNode IsNot Nothing Then
                streStornoReturn = xmlNode.InnerText

                If streStornoReturn = "STORNIERT" Then
                    blnStornoKonnteKorrektAusgeführtWerden = True
                Else
                    blnStornoKonnteKorrektAusgeführtWerden = False
                End If
            Else                ' Keine eStorno gefunden
                streStornoReturn = "$ERROR$"
                blnStornoKonnteKorrektAusgeführtWerden = False
            End If

            '-----------------------------------------------------------------------------
            ' Die Antwort des Webservice in ein XMLDoc laden und das dazugehörige ServiceResponse Doc weiter integrieren
            ' Dabei vorher die verschiedenen Namespace-Infos aus dem Response entfernen, sonst kann das Doc nicht weiter eingefügt werden

            xmlStorno_Resp_ReturnDoc.LoadXml(clsFiveRxDiv.RemoveXMLNamspaceInfoFromXMLString(strStornoReturn))

            ' Einen ServiceResponse XML-Element anlegen und die Rückgabe als Inhalt übergeben:
            xmlNode = xmlDoc.CreateElement("ServiceResponse")

            xmlNode.InnerXml = xmlStorno_Resp_ReturnDoc.DocumentElement.OuterXml
            'und dann an das Request-XMlDoc anfügen:
            xmlDoc.DocumentElement.AppendChild(xmlNode)
            ' The combined document is saved whatever the result. Only a successful cancellation
            ' is moved to the archive; otherwise the file stays in the send folder. Its storno_
            ' name never matches the block file pattern in clsFiveRxSender, so it is not sent as
            ' prescriptions.
            xmlDoc.Save(strStornoFilePath)


            If blnStornoKonnteKorrektAusgeführtWerden = True Then
                'Die Request XML-Datei in das Archive-Verzeichnis verschieben.
                Dim strBrowserFilePath As String
                ' Archive subfolders are grouped by the year and month of the cancellation.
                strBrowserFilePath = clsToolsDiv.MoveFileToSubfolder(strStornoFilePath, "Archiv/" & DateTime.Now.ToString("yyyy-MM"))

                'Im Browser das verschobene File öffnen
                Form1.WebBrowser1.Navigate(strBrowserFilePath)
            End If

            StorniereRezept = blnStornoKonnteKorrektAusgeführtWerden
        Catch SoapEx As Web.Services.Protocols.SoapException
            MsgBox(SoapEx.Message & vbNewLine & vbNewLine & SoapEx.ToString)
            blnStornoKonnteKorrektAusgeführtWerden = False
            StorniereRezept = blnStornoKonnteKorrektAusgeführtWerden
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            streStornoReturn = "$ERROR$"
            blnStornoKonnteKorrektAusgeführtWerden = False
            StorniereRezept = blnStornoKonnteKorrektAusgeführtWerden
        End Try

    End Function

    ''' <summary>
    ''' test is fixed at 0 in every cancellation request.
    ''' </summary>
    Private Sub CreateStornoRezeptDocBasicStructure(ByRef xmlDoc As System.Xml.XmlDocument)
        'Die Basis-XML-Struktur erzeugen und dieselbe als Node in das entsprechende neue XML-Doc laden.

        xmlDoc.LoadXml(clsFiveRxDiv.GetFiveRxXMLProcessingInstruction() & vbNewLine & _
                       "<rzeParamStorno>" & _
                       "<sendHeader>" & _
                       "<rzKdNr></rzKdNr>" & _
                       "<avsSw>" & _
                       "<hrst></hrst>" & _
                       "<nm></nm>" & _
                       "<vs></vs>" & _
                       "</avsSw>" & _
                       "<apoIk></apoIk>" & _
                       "<test>0</test>" & _
                       "<pw></pw>" & _
                       "</sendHeader>" & _
                       "<transaktionsNummer></transaktionsNummer>" & _
                       "<erstellungsJahr></erstellungsJahr>" & _
                       "</rzeParamStorno>")

        ' dem XML-Doc die entsprechenden NameSpaces anfügen
        clsFiveRxDiv.AddXMLNSAttributeToDoc(xmlDoc)

    End Sub

End Class
