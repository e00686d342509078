' Stand-in for the FiveRx web service of a pharmacy billing centre (010_eRezTrans sends to it;
' no such service can be reached here). A console program that listens on 127.0.0.1 with
' HttpListener and answers SOAP 1.1 POSTs: the operation is the body element <OP> in the
' namespace http://fiverx.de/spec/abrechnungsservice/types, its parameters carry the request
' documents as escaped XML text, and the reply is <OPResponse><result>escaped XML</result>, or a
' SOAP fault. Operations: sendeRezepte, ladeStatusRezept, storniereRezept, ladeRzVersion.
' Every reply is computed from the request and from what earlier requests stored; the state is
' kept in FiveRx.state.xml in the data folder. The sendHeader's rzKdNr/apoIk/pw must match the
' values given on the command line, else the reply is a fault.
'
' Start: mono FiveRx.exe --port N --data DIR --rzKdNr NR --apoIk IK --pw PWD
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Public Module Program

    Private Const conNsTypes As String = "http://fiverx.de/spec/abrechnungsservice/types"
    Private Const conNsFiveRx As String = "http://fiverx.de/spec/abrechnungsservice"
    Private Const conNsSoap As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly m_Versions As String() = {"01.06", "01.07", "01.08", "01.10"}

    Private m_RzKdNr As String = ""
    Private m_ApoIk As String = ""
    Private m_Pw As String = ""
    Private m_StateFile As String = ""
    Private m_State As New XmlDocument

    Public Function Main(args As String()) As Integer
        Dim port As Integer = 0
        Dim dataDir As String = ""
        Dim i As Integer = 0
        While i < args.Length - 1
            Select Case args(i).ToLowerInvariant()
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--data" : dataDir = args(i + 1)
                Case "--rzkdnr" : m_RzKdNr = args(i + 1)
                Case "--apoik" : m_ApoIk = args(i + 1)
                Case "--pw" : m_Pw = args(i + 1)
            End Select
            i += 2
        End While
        If port <= 0 OrElse dataDir = "" Then
            Console.Error.WriteLine("usage: FiveRx.exe --port N --data DIR --rzKdNr NR --apoIk IK --pw PWD")
            Return 2
        End If

        Directory.CreateDirectory(dataDir)
        m_StateFile = Path.Combine(dataDir, "FiveRx.state.xml")
        If File.Exists(m_StateFile) Then
            m_State.Load(m_StateFile)
        Else
            m_State.LoadXml("<state nextLieferId=""1""/>")
        End If

        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("FiveRx stand-in listening on http://127.0.0.1:" & port & "/")
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                HandleRequest(ctx)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString)
            End Try
        Loop
    End Function

    Private Sub HandleRequest(ctx As HttpListenerContext)
        Dim strBody As String
        Using rd As New StreamReader(ctx.Request.InputStream, If(ctx.Request.ContentEncoding, Encoding.UTF8))
            strBody = rd.ReadToEnd()
        End Using
        Dim strOp As String = ""
        Dim strReply As String
        Dim intStatus As Integer = 200
        Try
            If ctx.Request.HttpMethod <> "POST" Then Throw New FiveRxFault("Nur SOAP-POST wird beantwortet.")
            Dim env As New XmlDocument
            env.LoadXml(strBody)
            Dim opNode As XmlElement = Nothing
            For Each n As XmlNode In env.DocumentElement.ChildNodes
                If n.LocalName = "Body" Then
                    For Each c As XmlNode In n.ChildNodes
                        If TypeOf c Is XmlElement Then opNode = DirectCast(c, XmlElement) : Exit For
                    Next
                End If
            Next
            If opNode Is Nothing OrElse opNode.NamespaceURI <> conNsTypes Then Throw New FiveRxFault("Keine FiveRx-Operation im SOAP-Body.")
            strOp = opNode.LocalName
            Dim strResult As String
            Select Case strOp
                Case "sendeRezepte"
                    CheckVersion(ParamDoc(opNode, "rzeParamVersion"))
                    strResult = SendeRezepte(ParamDoc(opNode, "rzeLeistung"))
                Case "ladeStatusRezept"
                    CheckVersion(ParamDoc(opNode, "rzeParamVersion"))
                    strResult = LadeStatusRezept(ParamDoc(opNode, "rzeParamStatus"))
                Case "storniereRezept"
                    CheckVersion(ParamDoc(opNode, "rzeParamVersion"))
                    strResult = StorniereRezept(ParamDoc(opNode, "rzeParamStorno"))
                Case "ladeRzVersion"
                    strResult = LadeRzVersion(ParamDoc(opNode, "rzeParamLadeVersion"))
                Case Else
                    Throw New FiveRxFault("Operation " & strOp & " wird nicht angeboten.")
            End Select
            strReply = "<ns1:" & strOp & "Response xmlns:ns1=""" & conNsTypes & """><result>" &
                       Esc(strResult) & "</result></ns1:" & strOp & "Response>"
        Catch ex As Exception
            intStatus = 500
            strReply = "<soap:Fault><faultcode>soap:" & If(TypeOf ex Is FiveRxFault, "Client", "Server") &
                       "</faultcode><faultstring>" & Esc(ex.Message) & "</faultstring></soap:Fault>"
        End Try
        Console.WriteLine(Now.ToString("HH:mm:ss") & " " & If(strOp = "", "?", strOp) & " -> " & intStatus)

        Dim bytes As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" &
                                                      conNsSoap & """><soap:Body>" & strReply & "</soap:Body></soap:Envelope>")
        ctx.Response.StatusCode = intStatus
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.OutputStream.Close()
    End Sub

    Private Function Esc(strText As String) As String
        Return System.Security.SecurityElement.Escape(strText)
    End Function

    ''' <summary>The request document carried as text in the parameter element strName.</summary>
    Private Function ParamDoc(opNode As XmlElement, strName As String) As XmlDocument
        For Each n As XmlNode In opNode.ChildNodes
            If n.LocalName = strName AndAlso n.InnerText.Trim.Length > 0 Then
                Dim doc As New XmlDocument
                Try
                    doc.LoadXml(n.InnerText)
                Catch ex As XmlException
                    Throw New FiveRxFault("Parameter " & strName & " ist kein gültiges XML: " & ex.Message)
                End Try
                Return doc
            End If
        Next
        Throw New FiveRxFault("Parameter " & strName & " fehlt.")
    End Function

    ''' <summary>Walks a path of local names ("a/b/c") below node, ignoring namespaces.</summary>
    Private Function Child(node As XmlNode, strPath As String) As XmlNode
        For Each strName As String In strPath.Split("/"c)
            Dim found As XmlNode = Nothing
            If node IsNot Nothing Then
                For Each c As XmlNode In node.ChildNodes
                    If c.NodeType = XmlNodeType.Element AndAlso c.LocalName = strName Then found = c : Exit For
                Next
            End If
            node = found
        Next
        Return node
    End Function

    Private Function Text(node As XmlNode, strPath As String) As String
        Dim n As XmlNode = Child(node, strPath)
        Return If(n Is Nothing, "", n.InnerText.Trim)
    End Function

    Private Function Children(node As XmlNode, strName As String) As List(Of XmlNode)
        Dim lst As New List(Of XmlNode)
        If node IsNot Nothing Then
            For Each c As XmlNode In node.ChildNodes
                If c.NodeType = XmlNodeType.Element AndAlso c.LocalName = strName Then lst.Add(c)
            Next
        End If
        Return lst
    End Function

    Private Sub CheckVersion(docVersion As XmlDocument)
        Dim strVersion As String = Text(docVersion.DocumentElement, "versionNr")
        If Array.IndexOf(m_Versions, strVersion) < 0 Then Throw New FiveRxFault("FiveRx-Version " & strVersion & " wird nicht unterstützt.")
    End Sub

    ''' <summary>The sendHeader must carry this service's customer number, IK and password.</summary>
    Private Sub CheckLogin(doc As XmlDocument)
        Dim header As XmlNode = doc.SelectSingleNode("//*[local-name()='sendHeader']")
        If header Is Nothing Then Throw New FiveRxFault("Der sendHeader fehlt.")
        If Text(header, "rzKdNr") <> m_RzKdNr OrElse Text(header, "apoIk") <> m_ApoIk OrElse Text(header, "pw") <> m_Pw Then
            Throw New FiveRxFault("Anmeldung abgelehnt: Kundennummer, IK oder Kennwort ist falsch.")
        End If
    End Sub

    Private Function SendeRezepte(doc As XmlDocument) As String
        CheckLogin(doc)
        Dim root As XmlElement = m_State.DocumentElement
        Dim strLieferId As String = root.GetAttribute("nextLieferId")
        root.SetAttribute("nextLieferId", (Integer.Parse(strLieferId) + 1).ToString)
        Dim blnTest As Boolean = Text(doc.DocumentElement, "rzLeistungHeader/sendHeader/test") = "1"
        Dim sbOk As New StringBuilder, sbErr As New StringBuilder

        For Each inhalt As XmlNode In Children(doc.DocumentElement, "rzLeistungInhalt")
            Dim rez As XmlNode = Child(inhalt, "eLeistungBody/pRezept")
            Dim strTransNo As String = Text(rez, "transaktionsNummer")
            Dim strZeitpunkt As String = Text(rez, "erstellungsZeitpunkt")
            Dim strJahr As String = If(strZeitpunkt.Length >= 4, strZeitpunkt.Substring(0, 4), "")
            Dim strFehler As String = ""
            If Not System.Text.RegularExpressions.Regex.IsMatch(strTransNo, "^\d{9}$") Then
                strFehler = "transaktionsNummer muss 9 Ziffern haben"
            ElseIf Text(rez, "rTyp") <> "GKV" AndAlso Text(rez, "rTyp") <> "PKV" Then
                strFehler = "rTyp muss GKV oder PKV sein"
            ElseIf Text(rez, "hashCode").Length <> 40 Then
                strFehler = "hashCode muss 40 Zeichen haben"
            ElseIf strJahr.Length <> 4 Then
                strFehler = "erstellungsZeitpunkt fehlt"
            ElseIf FindRezept(strTransNo, strJahr, "VERARBEITET") IsNot Nothing Then
                strFehler = "Rezept wurde bereits geliefert"
            End If

            Dim entry As XmlElement = m_State.CreateElement("rezept")
            entry.SetAttribute("rzLieferId", strLieferId)
            entry.SetAttribute("apoIk", m_ApoIk)
            entry.SetAttribute("transaktionsNummer", strTransNo)
            entry.SetAttribute("erstellungsJahr", strJahr)
            entry.SetAttribute("status", If(strFehler = "", "VERARBEITET", "FEHLER"))
            entry.SetAttribute("text", strFehler)
            If Not blnTest Then root.AppendChild(entry)

            If strFehler = "" Then
                sbOk.Append("<id><transaktionsNummer>" & Esc(strTransNo) & "</transaktionsNummer><erstellungsJahr>" & strJahr & "</erstellungsJahr></id>")
            Else
                sbErr.Append(StatusXml(entry))
            End If
        Next
        m_State.Save(m_StateFile)

        Return "<rzeQuittung xmlns=""" & conNsFiveRx & """><bodyQuittung><rzLieferId>" & strLieferId & "</rzLieferId>" &
               "<test>" & If(blnTest, "1", "0") & "</test><rezeptIds>" & sbOk.ToString & "</rezeptIds>" &
               "<fehlerRezepte>" & sbErr.ToString & "</fehlerRezepte></bodyQuittung></rzeQuittung>"
    End Function

    ''' <summary>The stored entry of this pharmacy with the number and year (and status, if given).</summary>
    Private Function FindRezept(strTransNo As String, strJahr As String, Optional strStatus As String = "") As XmlElement
        For Each e As XmlElement In m_State.DocumentElement.SelectNodes("rezept")
            If e.GetAttribute("apoIk") = m_ApoIk AndAlso e.GetAttribute("transaktionsNummer") = strTransNo AndAlso
               e.GetAttribute("erstellungsJahr") = strJahr AndAlso (strStatus = "" OrElse e.GetAttribute("status") = strStatus) Then
                Return e
            End If
        Next
        Return Nothing
    End Function

    Private Function StatusXml(e As XmlElement) As String
        Return "<rezept><rzLieferId>" & e.GetAttribute("rzLieferId") & "</rzLieferId><transaktionsNummer>" &
               Esc(e.GetAttribute("transaktionsNummer")) & "</transaktionsNummer><erstellungsJahr>" &
               e.GetAttribute("erstellungsJahr") & "</erstellungsJahr><status>" & e.GetAttribute("status") &
               "</status><text>" & Esc(e.GetAttribute("text")) & "</text></rezept>"
    End Function

    Private Function LadeStatusRezept(doc As XmlDocument) As String
        CheckLogin(doc)
        Dim strLieferId As String = Nothing, strStatus As String = "ALLE"
        Dim strTransNo As String = Nothing, strJahr As String = Nothing
        Dim perNode As XmlNode
        perNode = Child(doc.DocumentElement, "perLieferID")
        If perNode IsNot Nothing Then
            strLieferId = Text(perNode, "rzLieferId")
            strStatus = Text(perNode, "rezeptStatus")
        ElseIf Child(doc.DocumentElement, "perStatus") IsNot Nothing Then
            strStatus = Text(doc.DocumentElement, "perStatus/rezeptStatus")
        ElseIf Child(doc.DocumentElement, "perRezeptID") IsNot Nothing Then
            perNode = Child(doc.DocumentElement, "perRezeptID")
            If Child(perNode, "transaktionsNummer") Is Nothing Then Throw New FiveRxFault("Abfrage per Rezept-ID nur mit transaktionsNummer möglich.")
            strTransNo = Text(perNode, "transaktionsNummer")
            strJahr = Text(perNode, "erstellungsJahr")
        Else
            Throw New FiveRxFault("Keine Abfrageart (perLieferID, perStatus, perRezeptID) angegeben.")
        End If
        If strStatus = "" Then strStatus = "ALLE"

        Dim sb As New StringBuilder
        Dim intCnt As Integer = 0
        For Each e As XmlElement In m_State.DocumentElement.SelectNodes("rezept")
            If e.GetAttribute("apoIk") <> m_ApoIk Then Continue For
            If strLieferId IsNot Nothing AndAlso e.GetAttribute("rzLieferId") <> strLieferId Then Continue For
            If strTransNo IsNot Nothing AndAlso (e.GetAttribute("transaktionsNummer") <> strTransNo OrElse e.GetAttribute("erstellungsJahr") <> strJahr) Then Continue For
            If strStatus <> "ALLE" AndAlso Not strStatus.StartsWith(e.GetAttribute("status")) Then Continue For
            sb.Append(StatusXml(e))
            intCnt += 1
        Next
        Return "<rzeStatus xmlns=""" & conNsFiveRx & """><anzahl>" & intCnt & "</anzahl>" & sb.ToString & "</rzeStatus>"
    End Function

    Private Function StorniereRezept(doc As XmlDocument) As String
        CheckLogin(doc)
        Dim strTransNo As String = Text(doc.DocumentElement, "transaktionsNummer")
        Dim strJahr As String = Text(doc.DocumentElement, "erstellungsJahr")
        Dim strResult As String, strText As String = ""
        Dim e As XmlElement = FindRezept(strTransNo, strJahr, "VERARBEITET")
        If e IsNot Nothing Then
            e.SetAttribute("status", "STORNIERT")
            m_State.Save(m_StateFile)
            strResult = "STORNIERT"
        Else
            strResult = "NICHT_STORNIERT"
            strText = If(FindRezept(strTransNo, strJahr, "STORNIERT") IsNot Nothing, "Rezept ist bereits storniert",
                         "Kein angenommenes Rezept mit dieser Transaktionsnummer im Jahr " & strJahr)
        End If
        Return "<rzeStorno xmlns=""" & conNsFiveRx & """><transaktionsNummer>" & Esc(strTransNo) &
               "</transaktionsNummer><erstellungsJahr>" & Esc(strJahr) & "</erstellungsJahr><eStorno>" &
               strResult & "</eStorno><text>" & Esc(strText) & "</text></rzeStorno>"
    End Function

    Private Function LadeRzVersion(doc As XmlDocument) As String
        Dim strAsked As String = Text(doc.DocumentElement, "versionNr")
        Dim sb As New StringBuilder
        For Each v As String In m_Versions
            sb.Append("<versionNr>" & v & "</versionNr>")
        Next
        Return "<rzeVersion xmlns=""" & conNsFiveRx & """><angefragt>" & Esc(strAsked) & "</angefragt><unterstuetzt>" &
               If(Array.IndexOf(m_Versions, strAsked) >= 0, "true", "false") & "</unterstuetzt><aktuell>" &
               m_Versions(m_Versions.Length - 1) & "</aktuell><versionen>" & sb.ToString & "</versionen></rzeVersion>"
    End Function

End Module

''' <summary>A refusal that goes back to the caller as a SOAP fault (faultcode Client).</summary>
Public Class FiveRxFault
    Inherits Exception
    Public Sub New(strMessage As String)
        MyBase.New(strMessage)
    End Sub
End Class
