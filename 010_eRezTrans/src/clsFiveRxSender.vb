''' <summary>
''' Sends the checked receipt-block XML files to the FiveRx web service one file at a time. Each
''' service answer is written back into its file, the file is archived, and the settlement date is
''' set in the local Access database for every prescription the service acknowledged.
''' SendSelectedBlockFiles drives the loop over the form's checked list and calls SendBlockFile for
''' each file. SendBlockFile posts the document over TLS 1.2, appends a ServiceResponse element,
''' saves and moves the file, and copies the answer into a node supplied by the caller. That node
''' and the request document, loaded before sending, feed GetSuccessfullSentRezIDList, whose result
''' goes to SetRezAbrAbgDatOnRezIDList. Errors are shown in message boxes and turned into return
''' values rather than thrown.
''' </summary>
Public Class clsFiveRxSender

    ''' <summary>
    ''' Returns how many files SendBlockFile reported as successful. Names that don't match the
    ''' pattern are skipped silently and not counted. On an unexpected exception, the count reached
    ''' so far is returned.
    ''' </summary>
    Public Function SendSelectedBlockFiles() As Integer
        ' Die ausgewählten anstehenden Abgabe-Files an den FiveRx-WebService senden und die Rückgabe-Werte
        ' in das jeweilige originale .xml-File eintragen. Nur bei Misserfolg wird der Benutzer gefragt,
        ' ob die Dateiübertragung gestoppt werden soll, sonst wird die nächste ausgewählte Datei ohne Rückfrage verschickt.

        'Erstellt am: 12.05.2015
        'Angepasst am: 30.07.2015  Sub SetRezAbrAbgDatOnRezIDList wird nun nach erfolgreichem Senden aufgerufen.
        Dim lngCnt As Integer = 0
        Dim blnSentSuccessfull As Boolean = False
        Dim strSendFileFullPath As String = String.Empty
        Dim strFileNameOnly As String = String.Empty
        Dim iCnt As Integer = 0
        Dim inCheckedItemsCount As Integer = 0
        Dim strLieferId As String = String.Empty
        Dim xmlDocToSend As New Xml.XmlDocument
        ' A detached element reused for every file. It is emptied before each send, and
        ' SendBlockFile fills it only when the service returned text. After an empty answer that
        ' the user still chose to archive, it therefore stays empty.
        Dim xmlDocServiceResponse As Xml.XmlNode = New Xml.XmlDocument().CreateElement("ServiceResponse")
        Dim listSentRezIDs As List(Of String)

        Try
            'Wie viele Dateien sind ausgewählt zum Senden
            inCheckedItemsCount = Form1.lbxToSendFilesList.CheckedItems.Count()

            ' The index runs over the count taken before the loop, and the list box is refilled
            ' only after the loop ends.
            For iCnt = 0 To inCheckedItemsCount - 1
                strSendFileFullPath = Form1.lbxToSendFilesList.CheckedItems(iCnt).ToString

                strFileNameOnly = IO.Path.GetFileName(strSendFileFullPath)

                ' Block file names are four, two and two digits, a dot, exactly 32 more characters
                ' and .xml. SendBlockFile checks the same pattern.
                If strFileNameOnly Like g_conSendBlockFileNamePattern Then
                    Form1.lblCurSendBlockFileName.Text = strSendFileFullPath

                    'Den Inhalt der zu sendenden Datei laden
                    xmlDocToSend.Load(strSendFileFullPath)

                    ' Reset so that a failed or empty send doesn't show the previous file's
                    ' delivery ID. After an exception, SendBlockFile sets it to "$ERROR$".
                    strLieferId = String.Empty
                    xmlDocServiceResponse.RemoveAll()
                    ' The last argument is True only for the final checked item, so only that file
                    ' is opened in the browser after archiving.
                    blnSentSuccessfull = SendBlockFile(strSendFileFullPath, strLieferId, xmlDocServiceResponse, iCnt = inCheckedItemsCount - 1)
                    Form1.lblLieferIdReturn.Text = strLieferId

                    If blnSentSuccessfull = True Then
                        lngCnt += 1
                        Form1.lblCurSendBlockFileCnt.Text = lngCnt.ToString

                        ' Pairs the acknowledged transaction numbers in the filled response node
                        ' with the avsId values in the request as it was before sending.
                        listSentRezIDs = GetSuccessfullSentRezIDList(xmlDocToSend, xmlDocServiceResponse)
                        SetRezAbrAbgDatOnRezIDList(listSentRezIDs)

                        Form1.Refresh()
                        ' Each successful file adds at least 500 ms to the run; for example, 20
                        ' files add at least 10 s of pauses.
                        Threading.Thread.Sleep(500)
                    Else
                        ' Yes ends the loop, and No continues with the next checked file. A failed
                        ' file stays in the send folder, because SendBlockFile moves a file only
                        ' when it counts as processed.
                        If MsgBox("Das Versenden der Datei" & vbNewLine & strSendFileFullPath & vbNewLine & "war nicht erfolgreich!" & vbNewLine &
                                  "Möchten Sie den Versand weiterer anstehender Dateien unterbrechen?",
                                      MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                            Exit For
                        End If
                    End If
                End If
            Next

            ' Die Listbox mit den zu verschickenden Dateien neu füllen
            Form1.FillToSendFilesListBox(False, True)

            ' Returned after the list box has been refilled, so the form already shows the
            ' remaining files.
            SendSelectedBlockFiles = lngCnt

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            SendSelectedBlockFiles = lngCnt
        End Try
    End Function

    ''' <summary>
    ''' Maps every transaction number in the receipt back to the avsId in the header of the matching
    ''' rzLeistungInhalt block of the sent request. Receipt paths are unprefixed because
    ''' SendBlockFile strips namespaces from the answer, while the request still needs the FiveRx
    ''' prefix. Example: a receipt listing transaction numbers A and B, whose blocks carry avsId
    ''' 4711 and 4712, yields {"4711", "4712"}.
    ''' </summary>
    Public Function GetSuccessfullSentRezIDList(ByVal XMLDocToSend As System.Xml.XmlDocument,
                                                ByVal nServiceResponse As System.Xml.XmlNode) As System.Collections.Generic.List(Of String)
        ' aus dem zurückerhaltenen ServiceResponse alle RezeptIDs für die erfolgreich abgegebenen Rezepte ermitteln,
        ' Liste zurückgeben.


        'Erstellt am: 30.07.2015

        Dim lstRezIDs As Xml.XmlNodeList = Nothing
        Dim RezInhaltNode As Xml.XmlNode = Nothing
        Dim lstReturn As Generic.List(Of String) = New Generic.List(Of String)
        Dim strTransaktionsNummer As String = ""
        Dim strRezeptIDValue = ""
        Dim nsMngr As Xml.XmlNamespaceManager

        Try
            ' The prefix is registered on the request's name table, since only the request is
            ' queried with prefixed paths.
            nsMngr = New Xml.XmlNamespaceManager(XMLDocToSend.NameTable)
            nsMngr.AddNamespace("FiveRx", clsFiveRxDiv.GetFiveRxXMLNamespace())

            ' jeden Rezept-Block abarbeiten
            lstRezIDs = nServiceResponse.SelectNodes("rzeQuittung/bodyQuittung/rezeptIds/id/transaktionsNummer")

            ' An empty response node, such as one left by an archived empty answer, matches
            ' nothing and yields an empty list.
            For Each nLstNode As Xml.XmlNode In lstRezIDs
                ' Die transaktionsNummer lesen
                strTransaktionsNummer = nLstNode.InnerText
                'Die RezeptID für die weitere Bearbeitung ermitteln, diese steht im eLeistungHeader des gesendeten Docs
                RezInhaltNode = XMLDocToSend.DocumentElement.SelectSingleNode("FiveRx:rzLeistungInhalt[FiveRx:eLeistungBody/FiveRx:pRezept/FiveRx:transaktionsNummer='" &
                                                                              strTransaktionsNummer & "']", nsMngr)
                ' If no block carries the transaction number, the preceding SelectSingleNode
                ' returns Nothing and this call throws, which is handled by the catch below.
                RezInhaltNode = RezInhaltNode.SelectSingleNode("FiveRx:eLeistungHeader/FiveRx:avsId", nsMngr)
                strRezeptIDValue = RezInhaltNode.InnerText
                lstReturn.Add(strRezeptIDValue)
            Next

            GetSuccessfullSentRezIDList = lstReturn
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            ' Clears entries already collected, so a single failed lookup means no dates are set
            ' for this file at all.
            lstReturn.Clear()
            GetSuccessfullSentRezIDList = lstReturn
        End Try

    End Function

    ''' <summary>
    ''' Sets RezAbrAbgDat to today for each numeric RezID in the list. Returns how many IDs changed
    ''' at least one row. It returns 0 for an empty list or a missing database file, and -1 when an
    ''' error occurs outside the single updates. Example: {"12", "x", "15"} with both rows present
    ''' returns 2, and "x" is skipped without a message.
    ''' </summary>
    Public Function SetRezAbrAbgDatOnRezIDList(ByVal RezIDList As System.Collections.Generic.List(Of String)) As Integer
        ' Setzt für alle RezeptIDs aus der Liste auf das heutige Datum bei RezAbrAbgDat in der RezHead-Table
        ' bei Fehler wird eine Messagebox mit den aufgetretenen Fehlern angezeigt

        ' Erstellt am: 30.07.2015

        Dim objDBConnection As New OleDb.OleDbConnection
        Dim objdbCommand As OleDb.OleDbCommand
        Dim strDBFullPath As String
        Dim feedBack As Integer
        Dim rowsAffected As Integer

        Try
            ' Exit Try still runs the Finally block, which closes the unopened connection object
            ' created at its declaration.
            If RezIDList.Count = 0 Then
                SetRezAbrAbgDatOnRezIDList = 0
                Exit Try
            End If

            strDBFullPath = My.Settings.SBDatFullPath
            If Not IO.File.Exists(strDBFullPath) Then
                SetRezAbrAbgDatOnRezIDList = 0
                Exit Try
            End If

            ' After its own message, OpenAccessDBAsConnection returns Nothing when opening fails.
            ' CreateCommand then throws, the outer catch returns -1, and Finally skips Close.
            objDBConnection = clsOleDB.OpenAccessDBAsConnection(strDBFullPath, g_conSBPwd)
            ' One command object serves every ID; only CommandText changes per iteration.
            objdbCommand = objDBConnection.CreateCommand

            For Each strRezIDLine As String In RezIDList
                Dim lngRezID As Long
                ' Only the parsed Long is placed into the SQL text, never the raw list entry.
                If Not Long.TryParse(strRezIDLine, lngRezID) Then Continue For
                ' Today() is evaluated per row, so a run that crosses midnight can stamp two
                ' different dates.
                objdbCommand.CommandText = "UPDATE RezHead SET RezAbrAbgDat=" & clsToolsDiv.CreateSQLDate(Today(), clsToolsDiv.sqlLangEnum.sqlLang_MSAccess) & " WHERE RezID=" & lngRezID.ToString
                Try
                    ' feedBack gibt die Anzahl der geänderten Rows zurück
                    feedBack = objdbCommand.ExecuteNonQuery
                    ' This counts IDs, not rows: an ID that updates two rows still adds 1.
                    If feedBack <> 0 Then
                        rowsAffected += 1
                    End If
                Catch ex As Exception
                    ' A failure on one ID shows a message and the loop goes on with the next ID.
                    MsgBox("Für das Rezept RezID=" & strRezIDLine & vbNewLine & _
                           "konnte in der SteriBase-DB das Einreichnungs-Datum beim ARZ nicht gesetzt werden." & vbNewLine & _
                           "(Einreichung beim ARZ erfolgreich bestätigt.)")
                End Try
            Next
            SetRezAbrAbgDatOnRezIDList = rowsAffected

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            SetRezAbrAbgDatOnRezIDList = -1
        Finally
            ' Runs on every path, including the early exits and the -1 case.
            If objDBConnection IsNot Nothing Then
                objDBConnection.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns True once the file counts as processed and has been moved to Archiv/yyyy-MM of the
    ''' current month. That happens either when the service returned non-empty text, or when it
    ''' returned nothing and the user still chose to archive. A missing file, a name outside the
    ''' pattern, declining, and any exception all give False; an exception also sets
    ''' strLieferIdReturn to "$ERROR$". With a usable answer, the file gets a ServiceResponse child
    ''' before the move, and nServiceResponseReturn, when given, receives the same content.
    ''' </summary>
    Public Function SendBlockFile(ByVal strSendFileFullName As String,
                                  Optional ByRef strLieferIdReturn As String = "",
                                  Optional ByVal nServiceResponseReturn As System.Xml.XmlNode = Nothing,
                                  Optional ByVal blnShowResultInBrowser As Boolean = True) As Boolean
        ' Hier wird ein Rezept-Block an den FiveRx-Webservice übermittelt.

        ' Variiert am: 03.08.2015 zusätzl. religTimeStamp
        Dim oFiveRxSvc As New FiveRx.FiverxLinkService
        Dim strRzeQueryInfo As String = ""
        Dim strRzeSendeBlockStr As String = ""
        Dim strSendeBlockReturn As String = ""
        Dim xmlRequestDoc As New Xml.XmlDocument
        Dim xmlDocSendeBlockReturnDoc As New Xml.XmlDocument
        Dim xmlNode As Xml.XmlNode
        Dim fiSendeFile As IO.FileInfo
        Dim blnSendeBlockKonnteKorrektAusgeführtWerden As Boolean
        Dim blnSendeBlockAbschliessendAlsVerarbeitetWerten As Boolean
        Dim strMoveFilePath As String
        Dim dtmReligTimeStampValue As DateTime = DateTime.Now

        Try
            Call mod_Main.SetWebServiceProperties(oFiveRxSvc, 40000)

            If Not IO.File.Exists(strSendFileFullName) Then
                MsgBox("Die Datei " & strSendFileFullName & " ist nicht (mehr) im -ToSend- Ordner verfügbar!" & vbNewLine &
                       "Sie wurde evtl. schon gesendet...")
                strLieferIdReturn = ""
                Return False
            Else
                fiSendeFile = New IO.FileInfo(strSendFileFullName)
                ' Returns False without a message and leaves strLieferIdReturn unchanged.
                If Not fiSendeFile.Name Like g_conSendBlockFileNamePattern Then
                    Return False
                End If
            End If
            xmlRequestDoc.Load(strSendFileFullName)

            ' The timestamp is taken just before the request; the version text built from it
            ' becomes the second argument of sendeRezepte.
            dtmReligTimeStampValue = DateTime.Now
            strRzeQueryInfo = mod_Main.GetFiveRxVersion(dtmReligTimeStampValue)
            strRzeQueryInfo = clsFiveRxDiv.CreateParamVersionDoc(strRzeQueryInfo).OuterXml

            ' Jetzt den eigentlichen strRzeSendeBlockStr erstellen
            strRzeSendeBlockStr = xmlRequestDoc.OuterXml

            'die Webmethode anstoßen
            Dim SecurityProtocol_Orig As System.Net.SecurityProtocolType = System.Net.ServicePointManager.SecurityProtocol
            ' Forced to TLS 1.2 only around this call. The previous process-wide value is restored
            ' in Finally, even when sendeRezepte throws.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            Try
                strSendeBlockReturn = oFiveRxSvc.sendeRezepte(strRzeSendeBlockStr, strRzeQueryInfo)
            Finally
                System.Net.ServicePointManager.SecurityProtocol = SecurityProtocol_Orig
            End Try

            ' Any non-empty text counts as a correct send, whatever it contains; only Nothing or
            ' an empty string leads to the question below.
            blnSendeBlockKonnteKorrektAusgeführtWerden = (Not String.IsNullOrEmpty(strSendeBlockReturn))
            blnSendeBlockAbschliessendAlsVerarbeitetWerten = blnSendeBlockKonnteKorrektAusgeführtWerden
            If Not blnSendeBlockKonnteKorrektAusgeführtWerden Then
                If MsgBox("Die Übetragung der Datei" & vbNewLine &
                          strSendFileFullName & vbNewLine & "an den Webservice ergab zwar keinen Fehler," &
                          " aber vom Webservice wurde keine auswertbare Antwort zurück gegeben." & vbNewLine &
                          "Möchten Sie diese Datei dennoch als -korrekt verarbeitet- archivieren?",
                              MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    ' Yes archives the file without a ServiceResponse element and without a
                    ' delivery ID.
                    blnSendeBlockAbschliessendAlsVerarbeitetWerten = True
                Else
                    blnSendeBlockAbschliessendAlsVerarbeitetWerten = False
                End If
            End If

            If blnSendeBlockKonnteKorrektAusgeführtWerden Then        ' Ab hier kann der SendeBlockReturn bearbeitet werden.
                Dim xmlSendeBlockRawDoc As New Xml.XmlDocument
                ' Text that is not XML throws here; the outer catch then returns False and the
                ' file stays unmodified in place.
                xmlSendeBlockRawDoc.LoadXml(strSendeBlockReturn)

                ' Die ns2-Namespace-Infos aus dem Response entfernen, da nicht auswertbar und nicht weiter benötigt
                ReplaceNamespaceAttributePrefix(xmlSendeBlockRawDoc.DocumentElement, "ns2", "")
                ' The prefixes were already renamed below, and this drops the ns2 declaration on
                ' the root as well.
                xmlSendeBlockRawDoc.DocumentElement.RemoveAttribute("xmlns:ns2")

                ' Die übrigen Namespace-Infos entfernen und die Antwort laden:
                xmlDocSendeBlockReturnDoc.LoadXml(clsFiveRxDiv.RemoveXMLNamspaceInfoFromXMLString(xmlSendeBlockRawDoc.OuterXml))

                ' Einen ServiceResponse XML-Element anlegen und die Rückgabe von "sendeRezepte" als Inhalt übergeben:
                xmlNode = xmlRequestDoc.CreateElement("ServiceResponse")
                xmlNode.InnerXml = xmlDocSendeBlockReturnDoc.DocumentElement.OuterXml
                ' The caller's copy holds the unprefixed answer that GetSuccessfullSentRezIDList
                ' queries with plain paths.
                If nServiceResponseReturn IsNot Nothing Then
                    nServiceResponseReturn.InnerXml = xmlNode.InnerXml
                End If

                'und dann an das Request-XMlDoc anfügen:
                xmlRequestDoc.DocumentElement.AppendChild(xmlNode)

                'das leere xmlns-Attribut des ServiceResponse-Elements entfernen
                xmlRequestDoc.LoadXml(xmlRequestDoc.OuterXml.Replace("<ServiceResponse xmlns="""">", "<ServiceResponse>"))

                'Das Request-XML-Doc zurück in das gleiche Request-File schreiben:
                xmlRequestDoc.Save(strSendFileFullName)

                ' die Liefer-ID auslesen:
                Dim nsMngr As Xml.XmlNamespaceManager
                nsMngr = New System.Xml.XmlNamespaceManager(xmlRequestDoc.NameTable)
                With nsMngr
                    ' Add the namespace for the FiveRx XML-Tags
                    .AddNamespace("FiveRx", clsFiveRxDiv.GetFiveRxXMLNamespace)
                End With
                ' The Replace and reload just before this remove the empty xmlns from
                ' ServiceResponse. Its subtree therefore takes the root's default namespace, which
                ' is why this path needs the prefix. If the node is missing, this throws after the
                ' file was already saved with its response but before it was moved.
                xmlNode = xmlRequestDoc.DocumentElement.SelectSingleNode("FiveRx:ServiceResponse/FiveRx:rzeQuittung/FiveRx:bodyQuittung/FiveRx:rzLieferId",
                                                                          nsMngr)
                strLieferIdReturn = xmlNode.InnerText
            End If

            If blnSendeBlockAbschliessendAlsVerarbeitetWerten = True Then
                'Die Request XML-Datei in das Archive-Verzeichnis verschieben.
                strMoveFilePath = clsToolsDiv.MoveFileToSubfolder(strSendFileFullName, "Archiv/" & DateTime.Now.ToString("yyyy-MM"))

                'Im Browser das verschobene File öffnen
                If blnShowResultInBrowser Then
                    ' The archived path returned by MoveFileToSubfolder is opened, not the
                    ' original path.
                    Form1.WebBrowser1.Navigate(strMoveFilePath)
                End If


                Return True
            Else
                Return False
            End If

        Catch SoapEx As Web.Services.Protocols.SoapException
            ' Nothing was saved before the call, so after a SOAP fault the file is left exactly as
            ' it was.
            MsgBox(SoapEx.Message & vbNewLine & vbNewLine & SoapEx.ToString)
            strLieferIdReturn = "$ERROR$"
            Return False
        Catch ex As Exception
            MsgBox(strSendFileFullName & vbNewLine & ex.ToString)
            strLieferIdReturn = "$ERROR$"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks depth-first through the children, then renames the element's own prefix when it
    ''' matches ordinally; the namespace URI of the element is kept. It descends only when the first
    ''' child is not an XmlText node, and it then treats every child as an XmlElement. Example:
    ''' &lt;ns2:a&gt;&lt;ns2:b&gt;x&lt;/ns2:b&gt;&lt;/ns2:a&gt; becomes
    ''' &lt;a&gt;&lt;b&gt;x&lt;/b&gt;&lt;/a&gt;; b is not descended into because its first child is
    ''' text.
    ''' </summary>
    Private Sub ReplaceNamespaceAttributePrefix(element As Xml.XmlElement, strPrefixToReplace As String, Optional strNewPrefix As String = "")
        ' Namespace-Präfixe aus dem XML entfernen bzw. ersetzen.
        ' Beispiel: "... <ns2:GeneralExternalUserFault xmlns:ns2="...">..."
        ' wird zu: "... <GeneralExternalUserFault >..."

        If element.HasChildNodes AndAlso Not element.ChildNodes(0).GetType = GetType(Xml.XmlText) Then
            For Each node As Xml.XmlElement In element.ChildNodes
                ReplaceNamespaceAttributePrefix(node, strPrefixToReplace, strNewPrefix)
            Next
        End If
        If element.Prefix.Equals(strPrefixToReplace, StringComparison.Ordinal) Then
            element.Prefix = strNewPrefix
        End If
    End Sub

End Class
