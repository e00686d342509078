''' <summary>
''' Queries the FiveRx web service for prescription status in one of three modes: by delivery ID, by
''' status, or by a prescription ID. LadeStatusRezept first has
''' CreateLadeStatusRezeptDocBasicStructure build an empty rzeParamStatus skeleton, then fills the
''' mode-specific elements and login data by path. It calls ladeStatusRezept, appends the
''' namespace-stripped answer as a ServiceResponse element, saves the combined document to a temp
''' file and shows it in the form's browser. The mode and ID field name passed to both methods must
''' agree, because the filling step only finds elements the skeleton created.
''' </summary>
Public Class clsFiveRxStatus
    ''' <summary>
    ''' Returns the request with the appended answer as XML text, or an empty string after a message
    ''' on any exception. A SOAP fault and any other error both give the same empty result.
    ''' </summary>
    Public Function LadeStatusRezept(Optional ByVal strPer As String = "perLieferID",
                                     Optional ByVal strPerLieferID_LieferId As String = "",
                                     Optional ByVal strPerLieferID_RezeptStatusFilter As String = "ALLE",
                                     Optional ByVal strPerStatus_RezeptStatusStatusFilter As String = "ALLE",
                                     Optional ByVal strPerRezeptID_FieldName As String = "transaktionsNummer",
                                     Optional ByVal strPerRezeptID_IDValue As String = "",
                                     Optional ByVal strErstellungsJahr As String = "") As String

        Dim strStatusXML As String = String.Empty
        Dim FiverxService As New FiveRx.FiverxLinkService
        Dim strRzeQueryInfo As String = ""
        Dim strParamStatusXml As String = ""
        Dim strStatusReturn As String = ""
        Dim xmlDoc As New Xml.XmlDocument
        Dim xmlStatusReturnDoc As New Xml.XmlDocument

        Try
            '-----------------------------------------------------------------------------
            mod_Main.SetWebServiceProperties(FiverxService, 40000)

            '-----------------------------------------------------------------------------
            ' Den Basis-Aufbau des XML-Doc für das lade-Status-Doc mit den benötigten Leer-Elementen erzeugen:
            CreateLadeStatusRezeptDocBasicStructure(xmlDoc, strPer, strPerRezeptID_FieldName)

            Dim xmlNode As Xml.XmlNode
            With xmlDoc
                ' A strPer outside the three cases fills nothing here, and the request is sent
                ' with an empty element of that name.
                Select Case strPer
                    Case "perLieferID"
                        'Identifikationstyp <perLieferID>: das Kind-Element <rzLieferId> mit der LieferId belegen
                        xmlNode = .DocumentElement.SelectSingleNode("perLieferID/rzLieferId")
                        xmlNode.InnerText = strPerLieferID_LieferId

                        'und im Kind-Element <rezeptStatus> festlegen, welcher Status erfragt werden soll
                        xmlNode = .DocumentElement.SelectSingleNode("perLieferID/rezeptStatus")
                        xmlNode.InnerText = strPerLieferID_RezeptStatusFilter
                    Case "perStatus"
                        'Identifikationstyp <perStatus>: im Kind-Element <rezeptStatus> festlegen,
                        'welcher Status erfragt werden soll
                        xmlNode = .DocumentElement.SelectSingleNode("perStatus/rezeptStatus")
                        xmlNode.InnerText = strPerStatus_RezeptStatusStatusFilter
                    Case "perRezeptID"
                        'Identifikationstyp <perRezeptID>: das gewählte ID-Element füllen, bei <transaktionsNummer>
                        'zusätzlich das <erstellungsJahr>
                        xmlNode = .DocumentElement.SelectSingleNode("perRezeptID/" & strPerRezeptID_FieldName)
                        ' A field name the skeleton doesn't create makes SelectSingleNode return
                        ' Nothing. This assignment then throws, and the call returns an empty
                        ' string.
                        xmlNode.InnerText = strPerRezeptID_IDValue
                        ' erstellungsJahr exists in the skeleton only for transaktionsNummer, so
                        ' the same condition guards the lookup.
                        If strPerRezeptID_FieldName = "transaktionsNummer" Then
                            xmlNode = .DocumentElement.SelectSingleNode("perRezeptID/erstellungsJahr")
                            xmlNode.InnerText = strErstellungsJahr
                        End If
                End Select
                mod_Main.SetLoginDataInDoc(xmlDoc)

                'Abschließend wird je ein <anfrageVersion>-XML-Doc mit Soll- und Ist-Version erstellt
                strRzeQueryInfo = clsFiveRxDiv.CreateParamVersionDoc("").OuterXml
                'wird das eigentliche <rzeParamStatus>-Doc benötigt
                strParamStatusXml = xmlDoc.OuterXml

                'die Webmethode anstoßen

                strStatusReturn = FiverxService.ladeStatusRezept(strParamStatusXml, strRzeQueryInfo)
                strStatusXML = strStatusReturn

                '-----------------------------------------------------------------------------
                ' Die Antwort des Webservice in ein XMLDoc laden und das dazugehörige ServiceResponse Doc weiter integrieren

                xmlStatusReturnDoc.LoadXml(clsFiveRxDiv.RemoveXMLNamspaceInfoFromXMLString(strStatusXML))

                ' Einen ServiceResponse XML-Element anlegen und die Rückgabe als Inhalt übergeben:
                xmlNode = xmlDoc.CreateElement("ServiceResponse")
                xmlNode.InnerXml = xmlStatusReturnDoc.DocumentElement.OuterXml
                'und dann an das Request-XMlDoc anfügen:
                xmlDoc.DocumentElement.AppendChild(xmlNode)
                ' Overwrites the raw answer, so the caller gets request and answer in one
                ' document.
                strStatusXML = xmlDoc.OuterXml

                ' File in Temp ablegen und im Browser anzeigen
                Dim strTmpFullPath As String = clsToolsDiv.GetTmpFileFullName("xml")
                ' A new temp file name per call, so earlier results aren't overwritten.
                xmlDoc.Save(strTmpFullPath)
                Form1.WebBrowser1.Navigate(strTmpFullPath)

                LadeStatusRezept = strStatusXML
            End With
        Catch SoapEx As Web.Services.Protocols.SoapException
            MsgBox(SoapEx.Message & vbNewLine & vbNewLine & SoapEx.ToString)
            LadeStatusRezept = String.Empty
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            LadeStatusRezept = String.Empty
        End Try

    End Function


    ''' <summary>
    ''' Replaces the whole content of the passed document with the skeleton for the given mode.
    ''' Example: "perRezeptID" with "eRezeptId" gives rzeParamStatus with a sendHeader followed by
    ''' perRezeptID holding one empty eRezeptId.
    ''' </summary>
    Private Sub CreateLadeStatusRezeptDocBasicStructure(ByRef xmlDoc As System.Xml.XmlDocument, _
                                                        Optional ByVal strPer As String = "perLieferID", _
                                                        Optional ByVal strPerRezeptID_FieldName As String = "transaktionsNummer")
        ' Die Basis-XML-Struktur erzeugen und dieselbe als Node in das entsprechende neue XML-Doc laden.

        xmlDoc.LoadXml(clsFiveRxDiv.GetFiveRxXMLProcessingInstruction() & vbNewLine & _
                       "<rzeParamStatus>" & _
                       "<sendHeader>" & _
                       "<rzKdNr></rzKdNr>" & _
                       "<avsSw>" & _
                       "<hrst></hrst>" & _
                       "<nm></nm>" & _
                       "<vs></vs>" & _
                       "</avsSw>" & _
                       "<apoIk></apoIk>" & _
                       "<pw></pw>" & _
                       "</sendHeader>" & _
                       "</rzeParamStatus>")

        Dim xmlNode As Xml.XmlNode
        ' The element is named directly from strPer, so an unknown mode still yields an element,
        ' just an empty one.
        xmlNode = xmlDoc.CreateElement(strPer)

        Select Case strPer
            Case "perLieferID"
                xmlNode.InnerXml = "<rzLieferId></rzLieferId>" & _
                                    "<rezeptStatus></rezeptStatus>"
            Case "perStatus"
                xmlNode.InnerXml = "<rezeptStatus></rezeptStatus>"
            Case "perRezeptID"
                ' An unknown field name leaves perRezeptID without children.
                Select Case strPerRezeptID_FieldName
                    Case "transaktionsNummer"
                        xmlNode.InnerXml = "<transaktionsNummer></transaktionsNummer>" & _
                                            "<erstellungsJahr></erstellungsJahr>"
                    Case "eRezeptId"
                        xmlNode.InnerXml = "<eRezeptId></eRezeptId>"
                    Case "muster16Id"
                        xmlNode.InnerXml = "<muster16Id></muster16Id>"
                End Select
        End Select

        ' Appended after sendHeader, so sendHeader always comes before the mode element.
        xmlDoc.DocumentElement.AppendChild(xmlNode)

        ' dem XML-Doc die entsprechenden NameSpaces anfügen
        clsFiveRxDiv.AddXMLNSAttributeToDoc(xmlDoc)
    End Sub

End Class
