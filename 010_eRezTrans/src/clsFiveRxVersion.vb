Public Class clsFiveRxVersion

    Private m_frmMain As Form1

    Public Sub New(frmMain As Form1)
        m_frmMain = frmMain
    End Sub

    ''' <summary>
    ''' Asks the service for its version. strVersion gets the reply text, or $ERROR$ after an error,
    ''' which is already shown in a message box. Returns True only when a reply came back.
    ''' </summary>
    Public Function LadeRzVersion(ByRef strVersion As String) As Boolean
        Dim FiverxService As New FiveRx.FiverxLinkService
        Dim strRzeQueryInfo As String = ""

        Try
            mod_Main.SetWebServiceProperties(FiverxService, 40000)

            'das <rzeParamVersion>-XML-Doc mit der aktuell gültigen Version erstellen
            strRzeQueryInfo = clsFiveRxDiv.CreateParamVersionDoc("").OuterXml

            'die Webmethode anstoßen
            strVersion = FiverxService.ladeRzVersion(strRzeQueryInfo)
            Return True
        Catch SoapEx As Web.Services.Protocols.SoapException
            MsgBox(SoapEx.Message & vbNewLine & vbNewLine & SoapEx.ToString)
            strVersion = "$ERROR$"
            Return False
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            strVersion = "$ERROR$"
            Return False
        End Try
    End Function

End Class
