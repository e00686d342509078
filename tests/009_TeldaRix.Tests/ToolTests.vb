Imports System.Data.Common
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit
Imports SQLTools = TeldaRix.clsDataSQLTools

' Short tests of 009's tools (no windows).
Public Class ToolTests

    ' Text utilities.
    <Fact>
    Public Sub StringRegExEncodingAndFormat()
        ' With these flags each item comes back trimmed, and the empty item between ";;" is
        ' dropped.
        Assert.Equal({"a", "b", "c"}, Global.TeldaRix.clsString.ValueListStringToList(" a; b;;c ", ";", True, False, True).ToArray)
        ' Each umlaut becomes two letters, and ß becomes "ss".
        Assert.Equal("Mueller Strasse", Global.TeldaRix.clsString.ReplaceUmlaut("Müller Straße"))
        Assert.Equal("x", Global.TeldaRix.clsString.GetStringBetween("<a>x</a>", "<a>", "</a>"))
        Dim rx As New Global.TeldaRix.clsRegEx
        ' The comma inside the parentheses does not split. Pieces may keep their surrounding
        ' spaces, so they are trimmed before comparing.
        Assert.Equal({"a", "ISNULL(b,c) DESC", "d"}, rx.SplitOnCharNotBetweenChars("a,ISNULL(b,c) DESC,d", ",", "(", ")").Select(Function(s) s.Trim).ToArray)
        ' Every digit is replaced, so "a1b2" becomes "a#b#".
        Assert.Equal("a#b#", rx.Replace("a1b2", "\d", "#"))
        Dim enc As New Global.TeldaRix.clsEncoding
        Assert.Equal("Grüße", enc.Base64String2UTF8Text(enc.UTF8String2Base64("Grüße")))
        ' The second argument is the decimal separator, and 3.14159 rounded to 2 places gives
        ' "3,14".
        Assert.Equal("3,14", Global.TeldaRix.clsFormat.FormatNumberXDigits(3.14159, ",", 2))
        ' A field given in both directions keeps its first one, also when it stands first.
        Assert.Equal("ORDER BY Name ASC, Ort DESC", SQLTools.CreateSQLOrderByTrimmed("ORDER BY Name, Ort desc, Name DESC"))
        ' Without a leading ORDER BY none is added, names in brackets keep their spaces, and each
        ' direction is upper-cased.
        Assert.Equal("[Kunden Name] DESC, [Ort] ASC", SQLTools.CreateSQLOrderByTrimmed("[Kunden Name] desc, [Ort] asc"))
    End Sub

    ' Checks and codes.
    <Fact>
    Public Sub PznMd5RandomAndPasswords()
        Dim intPZN As Integer
        ' The "PZN-" prefix is accepted, and the number comes back through the ByRef argument
        ' without its leading zero.
        Assert.True(Global.TeldaRix.clsPZN.IsPZN("PZN-01234562", intPZN))
        Assert.Equal(1234562, intPZN)
        ' This number differs from the valid one only in its last digit, so that digit is checked
        ' against the others.
        Assert.False(Global.TeldaRix.clsPZN.IsPZN("01234563"))
        ' Twelve digits are too many, so this is rejected.
        Assert.False(Global.TeldaRix.clsPZN.IsPZN("123456789012"))
        ' The digest is expected as lowercase hexadecimal.
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", Global.TeldaRix.clsMD5.GetStringMD5Hash("abc"))
        ' Three groups of 4 characters, each taken from the comma list "a,b", joined by "-".
        Assert.Matches("^[ab]{4}-[ab]{4}-[ab]{4}$", Global.TeldaRix.clsRandom.CreateRandomCode(4, 3, "-", "a,b"))
        Dim pwd As New Global.TeldaRix.clsPWD
        Assert.Matches("^[xy]{12}$", pwd.CreateRandomPassword(12, "x,y", 0))
        Dim intViolations As Integer
        ' "abc" breaks both rules, being shorter than 8 characters and having no digit, which
        ' gives the 2 violations below.
        Assert.False(Global.TeldaRix.clsPWD.CheckPasswordCompexityRule("abc", "L:8;N:1", "", intViolations))
        Assert.Equal(2, intViolations)
        ' "abcdefg1" has exactly 8 characters and one digit, so it meets both rules.
        Assert.True(Global.TeldaRix.clsPWD.CheckPasswordCompexityRule("abcdefg1", "L:8;N:1"))
    End Sub

    ' clsMath.
    <Fact>
    Public Sub MathBigNumbersRangesAndRounding()
        ' The sum exceeds the Int64 range, so operands and result are digit strings.
        Assert.Equal("100000000000000000000", Global.TeldaRix.clsMath.BigPlus("99999999999999999999", "1"))
        Assert.Equal("121932631112635269", Global.TeldaRix.clsMath.Bigmultyply("123456789", "987654321"))
        ' The bounds come high first, and 5 lies between them.
        Assert.True(Global.TeldaRix.clsMath.NumValIsBetween(5, 10, 1))
        ' False excludes the bounds, so the value 10, which equals one bound, is not between.
        Assert.False(Global.TeldaRix.clsMath.NumValIsBetween(10, 1, 10, False))
        Assert.Equal(2.35, Global.TeldaRix.clsMath.RoundVal(2.346, 2))
        Assert.Equal({2, 3}, New Global.TeldaRix.clsMath().GetIntersection_Int32({1, 2, 3}, {2, 3, 4}))
    End Sub

    <Fact>
    Public Sub RoundValRel_MoreWholeDigitsThanSignificantOnesRoundsToTens()
        ' Any message box raised by the call is collected instead of shown.
        Using New MsgBoxCatcher
            ' 1234.5678 keeps three significant digits, so it becomes 1230.
            Assert.Equal(1230.0, Global.TeldaRix.clsMath.RoundValRel(1234.5678))
        End Using
    End Sub

    ' Date formats (the dialog: ScreenTests).
    <Fact>
    Public Sub DateTimeFormatStrings()
        Dim f = Global.TeldaRix.clsDateTime.DateTimeFormatEnum.DateWithTimeOnHourInternat
        Assert.Equal("yyyy-MM-dd HH:00", Global.TeldaRix.clsDateTime.GetDateFormatString(f))
        Assert.Equal("yyyy-MM-dd (HH:mm)", Global.TeldaRix.clsDateTime.GetDateFormatString(Global.TeldaRix.clsDateTime.DateTimeFormatEnum.DateWithTimeOnMinuteInternat, True))
        Assert.Equal("dd.MM.yyyy (HH:mm)", Global.TeldaRix.clsDateTime.GetDateFormatString(Global.TeldaRix.clsDateTime.DateTimeFormatEnum.DateWithTimeOnMinuteGerman, True))
        ' The literal "00" in the format replaces the minutes, so 14:17 prints as "14:00".
        Assert.Equal("2024-03-05 14:00", Global.TeldaRix.clsDateTime.FormatDateTimeIXLARO(#3/5/2024 2:17:00 PM#, Global.TeldaRix.clsDateTime.GetDateFormatString(f)))
    End Sub

    ' XML helpers and object (de)serialisation (the editor: ScreenTests).
    <Fact>
    Public Sub XmlDocumentsAndInterop()
        Dim xml As Xml.XmlDocument = Global.TeldaRix.clsXML.CreateXmlDocWithRootNode("1.0", "utf-8", "Kunden")
        Dim n As Xml.XmlElement = Global.TeldaRix.clsXML.CreateXmlElementWithValue(xml, "Name", "Stern-Apotheke", xml.DocumentElement)
        Assert.Equal("Stern-Apotheke", Global.TeldaRix.clsXML.GetChildElementInnerTextValue(xml.DocumentElement, "Name"))
        ' The space and the dot are each replaced by "_".
        Assert.Equal("Kunde_Nr_", Global.TeldaRix.clsXML.TrimFldNameToValidXMLElementName("Kunde Nr."))

        Using cnn As DbConnection = ExampleDb.Create()
            Dim dt As DataTable = SQLTools.GetDataTable(cnn, "SELECT PZN, Preis FROM Artikel ORDER BY PZN", "", "", "Artikel")
            ' The leading zero must still be there in the XML output.
            Assert.Contains("<PZN>02345678</PZN>", Global.TeldaRix.clsInteropTools.DataTable2XmlStr(dt))
        End Using
        Dim strXml As String = ""
        Assert.True(Global.TeldaRix.clsInteropTools.SaveObjToXmlStr(New List(Of String) From {"a", "b"}, strXml))
        ' obj already holds a List(Of String), and the cast below expects the loaded value to come
        ' back as that type.
        Dim obj As Object = New List(Of String)
        Assert.True(Global.TeldaRix.clsInteropTools.LoadObjFromXmlStr(obj, strXml))
        Assert.Equal({"a", "b"}, CType(obj, List(Of String)).ToArray)
    End Sub

    ' HTML pages (clsWAEIBTools reads its CSV through the Jet text driver: README).
    <Fact>
    Public Sub HtmlTableAndPageFile()
        Using cnn As DbConnection = ExampleDb.Create()
            Dim dt As DataTable = SQLTools.GetDataTable(cnn, "SELECT Name, Ort FROM Kunden ORDER BY KundenID")
            Dim html As New Global.TeldaRix.ClsHTML
            Dim strTable As String = html.CreateHtmlTableFromDataTable(dt)
            Assert.Contains("Stern-Apotheke", strTable)
            Assert.Contains("<td>Hamburg</td>", strTable)
            Dim strFile As String = ""
            ' strFile starts empty and is read afterwards, so SaveAsFile returns the path it chose
            ' through this argument.
            Assert.True(html.SaveAsFile(strFile, html.CreateHtmlDoc(strTable), True))
            Assert.Contains("Linden-Apotheke", File.ReadAllText(strFile))
        End Using
    End Sub

    ' Text files, ZIP and images.
    <Fact>
    Public Sub TextFilesZipAndImages()
        Dim tf As New Global.TeldaRix.clsTextFiles
        Dim strFile As String = ExampleDb.NewTempPath(".txt")
        Assert.True(tf.WriteAllTextToFile(strFile, "Grüße", False, "iso-8859-1"))
        ' ISO-8859-1 uses one byte per character, so "Grüße" is 5 bytes. UTF-8 would need 7,
        ' because ü and ß take two bytes each.
        Assert.Equal(5, New FileInfo(strFile).Length)
        Assert.Equal("Grüße", tf.ReadTextFileAllText(strFile, "iso-8859-1"))

        Dim zip As New Global.TeldaRix.clsZIP
        Dim strZip As String = ExampleDb.NewTempPath(".zip")
        Assert.True(zip.ZIPFile(strFile, strZip))
        Dim strDir As String = ExampleDb.NewTempPath("")
        Assert.True(zip.Unzip(strZip, strDir))
        ' The unzipped file keeps its original name and its ISO-8859-1 bytes.
        Assert.Equal("Grüße", File.ReadAllText(Path.Combine(strDir, Path.GetFileName(strFile)), Encoding.GetEncoding("iso-8859-1")))

        Dim img As New Global.TeldaRix.clsImageTools
        Using bmp As New Bitmap(3, 2)
            bmp.SetPixel(1, 1, Color.Red)
            Dim strB64 As String = img.ImageToBase64(bmp, Imaging.ImageFormat.Png)
            Using back As Image = img.Base64ToImage(strB64)
                Assert.Equal(New Size(3, 2), back.Size)
                ' PNG is lossless, so the red pixel at (1,1) must come back with exactly the same
                ' ARGB value.
                Assert.Equal(Color.Red.ToArgb, CType(back, Bitmap).GetPixel(1, 1).ToArgb)
            End Using
        End Using
    End Sub

    ' E-mail over SMTP to a sink on this machine, and through the Outlook stand-in.
    <Fact>
    Public Sub EmailBySmtpAndOutlook()
        Using sink As New SmtpSink
            Dim mail As New Global.TeldaRix.clsEmail
            ' The message goes to the sink's own port on 127.0.0.1.
            Assert.True(mail.SendEmail("kunde@example.org", "Bestellungen", "3 Bestellungen.", "127.0.0.1", "", "", sink.Port, strFromAdress:="beispiel@example.org"))
            Dim strMsg As String = sink.WaitForMessage()
            ' The transcript holds the SMTP commands as well as the headers and body, so the
            ' envelope recipient can be checked.
            Assert.Contains("RCPT TO:<kunde@example.org>", strMsg)
            Assert.Contains("Subject: Bestellungen", strMsg)
            Assert.Contains("3 Bestellungen.", strMsg)
        End Using

        Dim strStore As String = ExampleDb.NewTempPath("")
        ' The variable names the folder where the sent message is written as an .eml file. It is
        ' reset in Finally so later tests do not see it.
        Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_DIR", strStore)
        Try
            Assert.True(New Global.TeldaRix.clsEmail().SendEmailByOutlook("kunde@example.org", "Per Outlook", "Text", intSendMode:=Global.TeldaRix.clsEmail.EmailSendMode.SendImmediate))
            ' Single requires exactly one .eml file in the folder or any of its subfolders.
            Dim strEml As String = File.ReadAllText(Directory.GetFiles(strStore, "*.eml", SearchOption.AllDirectories).Single)
            Assert.Contains("kunde@example.org", strEml)
            Assert.Contains("Per Outlook", strEml)
        Finally
            Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_DIR", Nothing)
        End Try
    End Sub

    ' Downloads from an HTTP server on this machine.
    <Fact>
    Public Sub WebClientDownloads()
        Using srv As New HttpFileServer("Lieferliste 3 Positionen")
            Dim wc As New Global.TeldaRix.clsWebClient
            Assert.Equal("Lieferliste 3 Positionen", wc.DownloadString(srv.Url, "utf-8"))
            Dim strFile As String = ExampleDb.NewTempPath(".txt")
            wc.DownloadFile(srv.Url, strFile)
            Assert.Equal("Lieferliste 3 Positionen", File.ReadAllText(strFile))

            ' The download runs in the background. The loop below polls every 50 ms for up to 20 s
            ' before the result is checked.
            wc.DownloadStringAsync(srv.Url, "utf-8")
            Dim until As Date = Date.Now.AddSeconds(20)
            While Not wc.DownloadCompleted AndAlso Date.Now < until
                Threading.Thread.Sleep(50)
            End While
            Assert.Equal("Lieferliste 3 Positionen", wc.DownloadedString)
        End Using
    End Sub

    ' Helpers for environment, processes, reflection and enums.
    <Fact>
    Public Sub EnvironmentDiagnosticsReflectionAndEnums()
        Assert.Equal(Environment.UserName, Global.TeldaRix.clsEnvironmet.GetUserName)
        ' The %NAME% form is expanded with the HOME variable.
        Assert.Equal(Environment.GetEnvironmentVariable("HOME") & "/x", New Global.TeldaRix.clsEnvironmet().ExpandEnvironmentString("%HOME%/x"))
        ' "$EXECUTING$" looks up the type by name, and "$AutoDetect$" converts the string
        ' arguments, so "2" and "3" give "5".
        Assert.Equal("5", Global.TeldaRix.clsReflection.CallMethodByName("$EXECUTING$", "TeldaRix.clsMath", "BigPlus", "$AutoDetect$", "2", "3"))
        ' The element name matches although its case differs from the enum member.
        Assert.Equal(CInt(Global.TeldaRix.frmFileCopyJob.FileOrDirEnum.Directory),
                     Global.TeldaRix.clsEnums.ElementNameToEnumVal(GetType(Global.TeldaRix.frmFileCopyJob.FileOrDirEnum), "directory"))
        ' The filter "ID<>0" removes the zero member, which leaves 2 rows.
        Dim dtEnum As DataTable = Global.TeldaRix.clsEnums.EnumToDataTable(GetType(Global.TeldaRix.frmFileCopyJob.FileOrDirEnum), "ID", " ", "", "ID<>0", False, "")
        Assert.Equal(2, dtEnum.Rows.Count)
        ' The value 2 is looked up in the pairs (1, "A") and (2, "B").
        Assert.Equal("B", Global.TeldaRix.clsToolsDiv.TranslateValue(2, 1, "A", 2, "B"))
        Assert.True(Global.TeldaRix.clsToolsDiv.IsAnyValueFromList("Kiel", "Ulm", "Kiel"))
        Dim strOut As String = ExampleDb.NewTempPath(".txt")
        ' sh writes 4711 into the file, and the expected 0 is its exit code.
        Assert.Equal(0, Global.TeldaRix.clsDiagnostics.StartProcess("/bin/sh", "-c ""echo 4711 > '" & strOut & "'""", , 0))
        Assert.Equal("4711", File.ReadAllText(strOut).Trim)
    End Sub

    ''' <summary>A class of the caller's own assembly for CallMethodByName.</summary>
    Public Class Doubler
        ''' <summary>
        ''' Called by name from the test below, with the argument given as the string "21".
        ''' </summary>
        Public Function Twice(intVal As Integer) As Integer
            Return 2 * intVal
        End Function
    End Class

    <Fact>
    Public Sub CallMethodByName_OnAClassOfTheCallersAssembly()
        Using New MsgBoxCatcher
            ' "$CALLING$" finds Doubler in the test assembly, which makes the call.
            Assert.Equal(42, Global.TeldaRix.clsReflection.CallMethodByName("$CALLING$", GetType(Doubler).FullName, "Twice", "$AutoDetect$", "21"))
        End Using
    End Sub

    ' The error handler's modes.
    <Fact>
    Public Sub ErrHandlerRethrowsOrStores()
        Dim ex As New InvalidOperationException("kaputt")
        ' ThrowEx rethrows the very same exception instance, not a wrapper.
        Assert.Same(ex, Assert.Throws(Of InvalidOperationException)(Sub() Global.TeldaRix.clsErrHandler.DisplayError(ex, "beim Laden", Global.TeldaRix.clsErrHandler.ExHandlingModeEnum.ThrowEx)))
        Dim strRet As String = ""
        Dim ex2 As New Exception("weg")
        Global.TeldaRix.clsErrHandler.DisplayError(ex2, "Kunde 3", Global.TeldaRix.clsErrHandler.ExHandlingModeEnum.StoreMsgAndException, 0, strRet)
        ' The stored message is the context text, a newline and the exception message.
        Assert.Equal("Kunde 3" & vbNewLine & "weg", strRet)
        Assert.Same(ex2, Global.TeldaRix.clsErrHandler.LastException)
        ' The context text can be read back from the exception itself.
        Assert.Contains("Kunde 3", Global.TeldaRix.clsErrHandler.GetExDataAsString(ex2))
    End Sub

    ''' <summary>A one-message SMTP server on 127.0.0.1 that keeps what the client sends.</summary>
    Friend NotInheritable Class SmtpSink
        Implements IDisposable
        ''' <summary>
        ''' Port 0 lets the system pick a free port, which Port reports once the listener has
        ''' started.
        ''' </summary>
        Private ReadOnly _Listener As New TcpListener(IPAddress.Loopback, 0)
        Private ReadOnly _Task As Threading.Tasks.Task(Of String)

        Public Sub New()
            _Listener.Start()
            ' Serve runs on its own task, so the test can send mail while the sink waits for the
            ' one client.
            _Task = Threading.Tasks.Task.Run(Function() Serve())
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return CType(_Listener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Private Function Serve() As String
            Dim sb As New StringBuilder
            ' Exactly one client is accepted. ASCII with CRLF line ends matches SMTP, and
            ' AutoFlush sends each reply at once.
            Using c As TcpClient = _Listener.AcceptTcpClient(), s As NetworkStream = c.GetStream,
                  r As New StreamReader(s, Encoding.ASCII), w As New StreamWriter(s, Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
                w.WriteLine("220 sink")
                Dim blnData As Boolean = False
                Do
                    Dim strLine As String = r.ReadLine()
                    If strLine Is Nothing Then Exit Do
                    ' Each line is kept before it is handled, so the result holds commands,
                    ' headers and body.
                    sb.AppendLine(strLine)
                    If blnData Then
                        ' In DATA mode only a line with a lone "." ends the message and gets its
                        ' 250 reply.
                        If strLine = "." Then blnData = False : w.WriteLine("250 ok")
                    ElseIf strLine.StartsWith("DATA") Then
                        blnData = True : w.WriteLine("354 go on")
                    ElseIf strLine.StartsWith("QUIT") Then
                        ' QUIT ends the session, and a closed stream (Nothing) also ends it.
                        w.WriteLine("221 bye") : Exit Do
                    ElseIf strLine.StartsWith("EHLO") Then
                        w.WriteLine("250 sink")
                    Else
                        w.WriteLine("250 ok")
                    End If
                Loop
            End Using
            Return sb.ToString
        End Function

        Public Function WaitForMessage() As String
            ' Waits up to 20 s for the session to finish and fails with the given text otherwise.
            Assert.True(_Task.Wait(20000), "no SMTP session")
            Return _Task.Result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Stopping the listener also ends an accept that is still waiting.
            _Listener.Stop()
        End Sub
    End Class

    ''' <summary>An HTTP server on 127.0.0.1 that answers every GET with one text.</summary>
    Private NotInheritable Class HttpFileServer
        Implements IDisposable
        Private ReadOnly _Listener As New HttpListener
        Public ReadOnly Url As String

        Public Sub New(strText As String)
            ' A TcpListener on port 0 finds a free port and is released at once, so HttpListener
            ' can take that port.
            Dim l As New TcpListener(IPAddress.Loopback, 0)
            l.Start()
            Url = "http://127.0.0.1:" & CType(l.LocalEndpoint, IPEndPoint).Port & "/liste.txt"
            l.Stop()
            ' The HttpListener prefix must end with "/", so it is the URL cut after its last
            ' slash.
            _Listener.Prefixes.Add(Url.Substring(0, Url.LastIndexOf("/"c) + 1))
            _Listener.Start()
            Threading.Tasks.Task.Run(Sub()
                                         ' Every request gets the same bytes, whatever path it
                                         ' asks for. ContentLength64 is set before writing.
                                         While _Listener.IsListening
                                             Try
                                                 Dim ctx As HttpListenerContext = _Listener.GetContext()
                                                 Dim b() As Byte = Encoding.UTF8.GetBytes(strText)
                                                 ctx.Response.ContentLength64 = b.Length
                                                 ctx.Response.OutputStream.Write(b, 0, b.Length)
                                                 ctx.Response.Close()
                                             Catch ex As Exception
                                                 ' GetContext throws once Dispose stops the listener,
                                                 ' which ends the loop.
                                                 Exit While
                                             End Try
                                         End While
                                     End Sub)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _Listener.Stop()
        End Sub
    End Class

    ' clsTimer starts without a set interval.
    <Fact>
    Public Sub TimerStartsWithoutInterval()
        Dim t As New Global.TeldaRix.clsTimer
        ' No interval is set before starting, and the timer must still report itself enabled.
        t.StartTimer()
        Assert.True(t.TimerEnabled)
        t.TimerClose()
    End Sub

    ' A data line ending in a lone quote char sets the error flag.
    <Fact>
    Public Sub DataLineWithLoneQuoteSetsErrorFlag()
        Dim blnErr As Boolean
        ' The second field is a lone quote. It comes back as the literal character, and the ByRef
        ' flag is set.
        Assert.Equal({"a", """"}, New Global.TeldaRix.clsString().GetDataLineFieldValues("a;""", ";", """", blnErr))
        Assert.True(blnErr)
    End Sub

End Class
