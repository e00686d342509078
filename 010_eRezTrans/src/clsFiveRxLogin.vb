''' <summary>
''' These are plain public fields with no checks, so each one stays Nothing until a caller sets it.
''' </summary>
Public Class clsFiveRxLogin
    ' Login-Daten für den Zugang zum FiveRx-Webservice

    Public mWebServiceAdress As String  ' [URL des WebServices]

    Public mRzKdNr As String  ' [Kundennummer]: Identifikation Ihres Unternehmens (Absenders)

    Public mApoIk As String  ' [IK] der Betriebsstätte, für die gesendet werden soll

    Public mPw As String  ' [PIN]: PIN zum Zugang der Software

    Public mAvsSw_hrst As String  ' Hersteller der Software
    Public mAvsSw_nm As String  ' Name der Software

    Public mAvsSw_vs As String  ' Versions-Nummer der Software


End Class
