Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' Builds send blocks from a database made from 010's schema script, sends them to the FiveRx
''' stand-in and cancels a sent prescription, through the main form as the program shows it.
''' </summary>
Public Class eRezTransTests
    Implements IDisposable

    ''' <summary>
    ''' Namespace of the block files and of the archived service responses; every XPath query below
    ''' binds it to the prefix f, so a different value would make those queries find nothing.
    ''' </summary>
    Private Const conNs As String = "http://fiverx.de/spec/abrechnungsservice"
    Private ReadOnly m_strDir As String
    Private ReadOnly m_strDB As String
    Private ReadOnly m_strToSend As String
    ''' <summary>
    ''' The current year goes into the eRezXML timestamps, the RezHead dates and the cancel calls,
    ''' so the test data always falls in the year the tests run.
    ''' </summary>
    Private ReadOnly m_strYear As String = Date.Today.Year.ToString
    ''' <summary>
    ''' Stays Nothing in tests that never call StartStandIn; Dispose only kills it when it was
    ''' started and is still running.
    ''' </summary>
    Private m_StandIn As Process

    Public Sub New()
        ' xUnit makes a new instance for each test, so each test gets its own temp folder,
        ' database and send folder under a fresh GUID.
        m_strDir = Path.Combine(Path.GetTempPath(), "eRezTrans.Tests." & Guid.NewGuid.ToString("N"))
        ' Ends with a directory separator, and this is the exact value handed to the
        ' FiveRxToSendFolderFullPath setting.
        m_strToSend = Path.Combine(m_strDir, "ToSend") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(m_strToSend)
        m_strDB = Path.Combine(m_strDir, "SBDat2k.mdb")
        ' The database is created and filled before the settings point at it and before AppInit
        ' runs.
        CreateDatabase()

        ' The sender reads these settings; the first test checks that rzKdNr and pw come back in
        ' each block's sendHeader.
        Dim settings As Global.eRezTrans.My.MySettings = Global.eRezTrans.My.MySettings.Default
        settings("SBDatFullPath") = m_strDB
        settings("FiveRxToSendFolderFullPath") = m_strToSend
        settings("rzKdNr") = "4711"
        settings("apoIk") = "301234567"
        settings("pw") = "geheim"
        ' AppInit runs only after all five settings are written.
        Global.eRezTrans.mod_Main.AppInit()

        ' Form1 is the project's default instance and outlives a single test, so its file list is
        ' cleared. Both boxes are checked so the criterion covers the GKV rows 1, 2 and 6 and the
        ' PKV row 3.
        If Not Form1.Visible Then Form1.Show()
        Form1.lbxToSendFilesList.Items.Clear()
        Form1.cbxGKV.Checked = True
        Form1.cbxPKV.Checked = True
    End Sub

    Private ReadOnly Property Form1 As Global.eRezTrans.Form1
        Get
            Return Global.eRezTrans.My.MyProject.Forms.Form1
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' An IOException while deleting the folder is swallowed so that cleanup never fails the
        ' test.
        If m_StandIn IsNot Nothing AndAlso Not m_StandIn.HasExited Then m_StandIn.Kill()
        Try
            Directory.Delete(m_strDir, True)
        Catch ex As IOException
        End Try
    End Sub

    ' ---- data ----

    Private Function ERezXml(strHash As String) As String
        ' One position whose values the tests trace through: EinzelPreis 100.00 × Faktor 2 gives
        ' gesBrutto 200.00, EKPreisCt 1234 becomes taxe 12.34, and MengePromille "12,5" (decimal
        ' comma) becomes faktor 12.500000.
        Return "<eRez><PosList><Pos><PosNo>1</PosNo><RezPosID>1</RezPosID><PZN>1234567</PZN><EinzelPreis>100.00</EinzelPreis><Faktor>2</Faktor>" &
               "<RpExt><Headline><CreaTimestamp>" & m_strYear & "0105:101500:000</CreaTimestamp><HashCode>" & strHash & "</HashCode></Headline>" &
               "<DokuArtList><FiveRxCharge><SBRef>5001</SBRef><HerstSchl>1</HerstSchl><HerstNr>77</HerstNr><HerstDat>" & m_strYear & "0105:0930</HerstDat>" &
               "<PosNr>1</PosNr><ApplEinh>1</ApplEinh><DokuArt><ArtPZN>7654321</ArtPZN><MengePromille>12,5</MengePromille><FaktKz>11</FaktKz>" &
               "<EKPreisCt>1234</EKPreisCt><PreisKz>14</PreisKz></DokuArt></FiveRxCharge></DokuArtList></RpExt></Pos></PosList></eRez>"
    End Function

    Private Sub Execute(cnn As SqliteConnection, strSQL As String, ParamArray values As Object())
        Using cmd As New SqliteCommand(strSQL, cnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' RezID 1 (GKV), 2 (GKV Sprechstundenbedarf) and 3 (PKV) are due; 4 is already submitted, 5
    ''' has no position 1 and 6 has a transaction number the service refuses.
    ''' </summary>
    Private Sub CreateDatabase()
        Using cnn As New SqliteConnection("Data Source=" & m_strDB)
            cnn.Open()
            Execute(cnn, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "eRezTrans.sql")))
            Execute(cnn, "INSERT INTO Identifikation (IdentID, ApoIK, IdLine1) VALUES (1, 301234567, 'Apotheke am Markt')")
            ' GP 1 is the prescriber, GP 2 the patient and GP 3 a clinic that has only a firm
            ' name; it is the master of station 1.
            Execute(cnn, "INSERT INTO GP (GPID, GPName, GPVorname, GPFaName, Ort) VALUES (1, 'Arzt', 'Anna', NULL, 'Ulm'), (2, 'Muster', 'Max', NULL, 'Ulm'), (3, NULL, NULL, 'Klinik Nord', 'Ulm')")
            Execute(cnn, "INSERT INTO Stationen (StatID, StatBez, StatMaster) VALUES (1, 'Onkologie', 3)")
            ' Columns per row: RezID, RezTypID, eRezTransNo, RezAbrAbgDat (Nothing means not yet
            ' submitted), and the PosNo of the single RezDet row.
            Dim rez As Object()() = {
                New Object() {1, 1, "000000101", Nothing, 1},
                New Object() {2, 2, "000000102", Nothing, 1},
                New Object() {3, 3, "000000103", Nothing, 1},
                New Object() {4, 1, "000000104", m_strYear & "-01-06 00:00:00", 1},
                New Object() {5, 1, "000000105", Nothing, 2},
                New Object() {6, 1, "12345", Nothing, 1}}
            For Each r As Object() In rez
                ' PatName holds CR LF between surname and first name. Every row gets a
                ' 40-character hash and the same print date. If() turns Nothing into DBNull.Value
                ' so the submission date is stored as NULL.
                Execute(cnn, "INSERT INTO RezHead (RezID, RezTypID, RezAbrIK, eRezTransNo, eRezXML, RezPrintDat, RezAbrAbgDat, PatGPID, PatName, VerordGPID, StatID, KrKaID) " &
                             "VALUES (@p0, @p1, 301234567, @p2, @p3, @p4, @p5, 2, 'Muster' || char(13) || char(10) || 'Max', 1, 1, 101234567)",
                        r(0), r(1), r(2), ERezXml(New String("a"c, 40)), m_strYear & "-01-05 00:00:00", If(r(3), DBNull.Value))
                Execute(cnn, "INSERT INTO RezDet (RezID, PosNo, ArtBez, EinzelPreis, Faktor, Zuzahl, FaktorZuzahl) VALUES (@p0, @p1, 'Infusion', 100, 2, 5, 1)", r(0), r(4))
            Next
        End Using
    End Sub

    Private Function RezAbrAbgDat(intRezID As Integer) As Object
        Using cnn As New SqliteConnection("Data Source=" & m_strDB)
            cnn.Open()
            ' ExecuteScalar returns DBNull.Value for a NULL column, which the send test checks for
            ' RezID 6.
            Using cmd As New SqliteCommand("SELECT RezAbrAbgDat FROM RezHead WHERE RezID=" & intRezID, cnn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>The steps of Form1's "Sende-Daten generieren" button.</summary>
    Private Function BuildBlocks(intBlockSize As Integer) As Integer
        ' The criterion comes from the form's GKV/PKV check boxes, just as with the button.
        Dim strCrit As String = Form1.GetCritForSendBlockFilesBuild()
        Dim builder As New Global.eRezTrans.clsFiveRxSendDocBuilder
        ' Loading has to succeed before building. The return value is the block count: 4 due rows
        ' with size 3 give 2 blocks, and with size 10 they give 1.
        Assert.True(builder.LoadSendeRezeptData(strCrit))
        Return builder.BuildSendePRezeptBlockFiles(intBlockSize, "", False)
    End Function

    Private Sub StartStandIn(strPw As String)
        ' Port 0 makes the OS pick a free port. The listener is closed again so FiveRx.exe can
        ' bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim intPort As Integer = DirectCast(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim strExe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FiveRx.exe")
        ' Runs under mono with that port, a data folder inside the test folder, and the
        ' credentials the settings use; strPw is the password it expects.
        m_StandIn = Process.Start(New ProcessStartInfo("mono", """" & strExe & """ --port " & intPort & " --data """ & Path.Combine(m_strDir, "fiverx") &
                                                       """ --rzKdNr 4711 --apoIk 301234567 --pw " & strPw) With {.UseShellExecute = False})
        ' Tries to connect up to 100 times with 100 ms between tries, about 10 s in total. If it
        ' never connects, the loop just ends and the later send calls fail.
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", intPort)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        ' Points the sender at the process only once it accepts connections.
        Global.eRezTrans.My.MySettings.Default("WebServiceAdress") = "http://127.0.0.1:" & intPort & "/fiverx"
    End Sub

    Private Function Archive() As String
        ' Archived files go into a year-month subfolder of the send folder.
        Return Path.Combine(m_strToSend, "Archiv", Date.Now.ToString("yyyy-MM"))
    End Function

    ' ---- tests ----

    <Fact>
    Public Sub BuildBlocks_WritesOneFilePerBlockWithTheDuePrescriptions()
        Assert.Equal(2, BuildBlocks(3))

        Dim files As String() = Directory.GetFiles(m_strToSend)
        Assert.Equal(2, files.Length)
        ' Each built file lands checked in the form's list, which is what SendSelectedBlockFiles
        ' works from.
        Assert.Equal(2, Form1.lbxToSendFilesList.CheckedItems.Count)
        Dim transNos As New List(Of String)
        For Each strFile As String In files
            ' File name: a date, a dot, 32 uppercase hex characters, then .xml.
            Assert.Matches("^\d{4}-\d{2}-\d{2}\.[0-9A-F]{32}\.xml$", Path.GetFileName(strFile))
            Dim doc As New XmlDocument
            doc.Load(strFile)
            Dim ns As New XmlNamespaceManager(doc.NameTable)
            ns.AddNamespace("f", conNs)
            Assert.Equal("4711", doc.SelectSingleNode("/f:rzeLeistung/f:rzLeistungHeader/f:sendHeader/f:rzKdNr", ns).InnerText)
            Assert.Equal("geheim", doc.SelectSingleNode("/f:rzeLeistung/f:rzLeistungHeader/f:sendHeader/f:pw", ns).InnerText)
            For Each rez As XmlNode In doc.SelectNodes("//f:pRezept", ns)
                Dim strTransNo As String = rez.SelectSingleNode("f:transaktionsNummer", ns).InnerText
                transNos.Add(strTransNo)
                Assert.Equal(If(strTransNo = "000000103", "PKV", "GKV"), rez.SelectSingleNode("f:rTyp", ns).InnerText)
                Assert.Equal("200.00", rez.SelectSingleNode("f:gesBrutto", ns).InnerText)
                Assert.Equal("12.34", rez.SelectSingleNode("f:pCharge/f:pWirkstoff/f:taxe", ns).InnerText)
                Assert.Equal("12.500000", rez.SelectSingleNode("f:pCharge/f:pWirkstoff/f:faktor", ns).InnerText)
            Next
        Next
        transNos.Sort()
        ' Transaction number 12345 still goes into a block; it is only refused when sent.
        Assert.Equal(New String() {"000000101", "000000102", "000000103", "12345"}, transNos.ToArray)
    End Sub

    <Fact>
    Public Sub Send_ArchivesTheBlocksAndSetsTheSubmissionDateOfTheAcceptedPrescriptions()
        StartStandIn("geheim")
        Assert.Equal(2, BuildBlocks(3))

        Assert.Equal(2, New Global.eRezTrans.clsFiveRxSender().SendSelectedBlockFiles())

        ' Both sent files were moved out of the send folder into the archive.
        Assert.Empty(Directory.GetFiles(m_strToSend))
        Dim archived As String() = Directory.GetFiles(Archive())
        Assert.Equal(2, archived.Length)
        Dim lieferIds As New List(Of String)
        For Each strFile As String In archived
            Dim doc As New XmlDocument
            doc.Load(strFile)
            Dim ns As New XmlNamespaceManager(doc.NameTable)
            ns.AddNamespace("f", conNs)
            ' The archived file has the service response under ServiceResponse, whose receipt
            ' carries the delivery ID.
            lieferIds.Add(doc.SelectSingleNode("/f:rzeLeistung/f:ServiceResponse/f:rzeQuittung/f:bodyQuittung/f:rzLieferId", ns).InnerText)
        Next
        lieferIds.Sort()
        Assert.Equal(New String() {"1", "2"}, lieferIds.ToArray)
        Assert.Contains(Form1.lblLieferIdReturn.Text, lieferIds)

        ' Rows 1–3 were accepted and get today as the submission date; refused row 6 keeps NULL.
        For Each intRezID As Integer In {1, 2, 3}
            Assert.Equal(Date.Today, Convert.ToDateTime(RezAbrAbgDat(intRezID)))
        Next
        Assert.Equal(DBNull.Value, RezAbrAbgDat(6))
    End Sub

    <Fact>
    Public Sub Cancel_SucceedsOnceForASentPrescription()
        StartStandIn("geheim")
        BuildBlocks(10)
        Assert.Equal(1, New Global.eRezTrans.clsFiveRxSender().SendSelectedBlockFiles())

        Dim strReturn As String = ""
        Dim storno As New Global.eRezTrans.clsFiveRxStorno
        ' The first cancel succeeds, returns STORNIERT and archives storno_101.xml.
        Assert.True(storno.StorniereRezept("101", m_strYear, strReturn))
        Assert.Equal("STORNIERT", strReturn)
        Assert.True(File.Exists(Path.Combine(Archive(), "storno_101.xml")))

        ' A second cancel of the same prescription is refused, and its storno file stays in the
        ' send folder.
        Assert.False(storno.StorniereRezept("101", m_strYear, strReturn))
        Assert.Equal("NICHT_STORNIERT", strReturn)
        Assert.True(File.Exists(Path.Combine(m_strToSend, "storno_101.xml")))
    End Sub

End Class
