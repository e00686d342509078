Imports System.Xml

Public Class clsFiveRxDiv

    Public Const conLenTransNo As Integer = 9

    Public Shared Function CreateParamVersionDoc(Optional strVersionNr As String = "") As XmlDocument

        Try
            ' An empty version number falls back to the value GetFiveRxVersion returns for the
            ' current time.
            If strVersionNr.Length = 0 Then
                strVersionNr = GetFiveRxVersion(Now)
            End If
            Dim strCommand As String = GetFiveRxXMLProcessingInstruction() & vbCrLf &
                "<rzeParamVersion><versionNr>" & strVersionNr & "</versionNr></rzeParamVersion>"

            Dim xmlParamVersion As New XmlDocument
            xmlParamVersion.LoadXml(strCommand)

            ' The default namespace is attached after parsing, so the caller gets a root element
            ' that declares the FiveRx namespace.
            AddXMLNSAttributeToDoc(xmlParamVersion)

            Return xmlParamVersion
        Catch Excpt As Exception
            ' On any failure a message box is shown and Nothing is returned, so callers must check
            ' for Nothing.
            MsgBox(Excpt.Message & vbCrLf & Excpt.StackTrace)
            Return Nothing
        End Try

    End Function

    Public Shared Function GetFiveRxXMLProcessingInstruction() As String

        Return ("<?xml version=""1.0"" encoding=""ISO-8859-15"" ?>")
    End Function

    Public Shared Function GetFiveRxXMLNamespace() As String

        Return "http://fiverx.de/spec/abrechnungsservice"
    End Function

    Public Shared Function RemoveXMLNamspaceInfoFromXMLString(strXML As String) As String

        ' Only removes the exact form with a leading space and double quotes.
        Return strXML.Replace(" xmlns=""" & GetFiveRxXMLNamespace() & """", String.Empty)
    End Function

    Public Shared Function AddXMLNSAttributeToDoc(ByRef xmlDoc As XmlDocument) As Boolean

        Try
            ' An attribute named xmlns in the xmlns namespace is the default namespace
            ' declaration; a document without a root element throws here and yields False.
            Dim nameSpaceAttr As XmlAttribute = xmlDoc.CreateAttribute("xmlns", "http://www.w3.org/2000/xmlns/")
            nameSpaceAttr.Value = GetFiveRxXMLNamespace()
            xmlDoc.DocumentElement.SetAttributeNode(nameSpaceAttr)
            Return True
        Catch Excpt As Exception
            MsgBox(Excpt.Message & vbCrLf & Excpt.StackTrace)
            Return False
        End Try
    End Function

    Public Shared Function CreateSndIDByRandom() As String

        Randomize()

        ' Gives ten digits, the year's last digit plus nine random digits, e.g. 2024 and Rnd
        ' 0.0123 give "4012300000".
        Return Right(Now.ToString("yyyy"), 1) &
            Right("000000000" & Right(Convert.ToInt32(10 ^ 9 * Rnd).ToString(), 9), 9)
    End Function

    Public Shared Function FormatTransaktionsNummer(strTransNo As String) As String

        Dim strRes As String

        Try
            ' Pads with zeros on the left or keeps the rightmost nine characters, e.g. "123" gives
            ' "000000123".
            strRes = Right(StrDup(conLenTransNo, "0") & strTransNo, conLenTransNo)
        Catch Excpt As Exception
            MsgBox(Excpt.Message & vbCrLf & Excpt.StackTrace)
            strRes = String.Empty
        End Try

        Return strRes
    End Function

End Class
