' Builds and sends e-mail in three ways: directly over SMTP through System.Net.Mail, through a
' running or newly started Outlook instance via COM interop, or by handing all parameters to a
' send form. SendEmail normalizes recipient lists, resolves a missing password and sender, builds
' a MailMessage and sends it with a client from GetSMTPClient. SendEmailByOutlook first calls
' GetOutlookApplicationObject, which stores the Outlook handle in the shared _OutlookAppl field,
' and then fills a MailItem from the same kind of parameters. Errors are reported through
' clsErrHandler.DisplayError and turned into a False or Nothing result rather than thrown to the
' caller.
Option Strict On
Option Explicit On 


Imports System.Net.Mail
Imports System.IO


'******************************************************************************************************************
'* clsEmail: Methoden und Dialfunktionen für Emailversand
'******************************************************************************************************************

<Microsoft.VisualBasic.ComClass()>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class clsEmail


    '*********************************************************************************************
    '* ENUMs 
    '*********************************************************************************************

    <Runtime.InteropServices.ComVisible(True)>
    Public Enum EmailSendMode
        ''' <summary>
        ''' SendEmail and SendEmailByOutlook branch on these two values; a value outside them
        ''' reaches the Case Else of SendEmail.
        ''' </summary>
        SendImmediate = 1         'sofort senden
        ShowSendEmailForm = 2     'Oberfläche zeigen
    End Enum

    ''' <summary>
    ''' The members copy the numeric values of System.Net.Mail.MailPriority (Normal 0, Low 1, High
    ''' 2), so SendEmail and SendSimpleTextMail can cast them directly, while SendEmailByOutlook has
    ''' to remap them first.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(True)>
    Public Enum EmailPriority
        normal = MailPriority.Normal
        low = MailPriority.Low
        high = MailPriority.High
    End Enum



    '*********************************************************************************************
    '* Properties
    '*********************************************************************************************
    Private _OutlookAppl As Microsoft.Office.Interop.Outlook.Application = Nothing
    ''' <summary>
    ''' Holds the Outlook instance used by SendEmailByOutlook; a value set from outside is replaced,
    ''' because SendEmailByOutlook always calls GetOutlookApplicationObject, which overwrites the
    ''' backing field.
    ''' </summary>
    Public Property OutlookAppl() As Microsoft.Office.Interop.Outlook.Application
        Get
            OutlookAppl = _OutlookAppl
        End Get
        Set(Value As Microsoft.Office.Interop.Outlook.Application)
            _OutlookAppl = Value
        End Set
    End Property



    '*********************************************************************************************
    '* SendEmail
    '* Parameter: - [strAdrTo] = Empfangsadresse(n); mehrere Empfänger durch , ; oder Leerzeichen 
    '*                           getrennt
    '*            - [strSubject] = Nachrichtenbetreff
    '*            - [strBody] = Nachrichtentext
    '*            - [strUsrName] = Emailadresse des SMTP-Accounts = Absenderadresse der E-Mail
    '*            - [strPWD] = Passwort des SMTP-Accounts
    '*            - [intPort] = Porteinstellung (Standard = 25)
    '*            - [blnSSL] = SSL-Einstellung (Standard = False)
    '*            - [strAdrCC] = Empfangsadresse(n); mehrere Empfänger durch , ; oder Leerzeichen getrennt
    '*            - [strAdrBCC] = 
    '*            - [strFromAdress] = Absenderadresse (wird [strUsrName] verwendet, wenn nicht angegeben)
    '*                                !! Falls eine Adresse angegeben wurde, muss diese auf [strUsrName] enden
    '*            - [strFromName] = optinaler Absendername
    '*            - [strReplyTo] = 
    '*            - [blnIsBodyHTML] = 
    '*            - [intPriority] = 
    '*            - [strAttachmentFileFullPath] = Dateien, die an die Email angehängt werden sollen (Voller Pfad); bei mehreren Anhängen Trennung durch "|"
    '*            - [intSendMode] = Email-Versand Modus:
    '*                                - [SendImmediate]:
    '*                                - [ShowSendEmailForm]:
    '*            - [blnSendCopyToMe] =
    '*            - [intEmailFormShowFormMode] = Anzeigemodus von Oberfläche
    '*            - [strSearchEmail_CnnStr] = 
    '*            - [strSearchEmail_SQLSelect] = 
    '*            - [blnShowSendExceptions] = Zeigt im Fehlerfall des Email-Sendens evtl. Fehlermeldung
    '*            - [intDBSysID] =
    '* Rückgabe:  - Email gesendet...True/False
    '*********************************************************************************************
    <Runtime.InteropServices.ComVisible(True)>
    Public Function SendEmail(ByVal strAdrTo As String,
                              ByVal strSubject As String,
                              ByVal strBody As String,
                              ByVal strSMTPHost As String,
                              ByVal strUsrName As String,
                              ByVal strPWD As String,
                              Optional ByVal intPort As Integer = 25,
                              Optional ByVal blnSSL As Boolean = False,
                              Optional ByVal strAdrCC As String = "",
                              Optional ByVal strAdrBCC As String = "",
                              Optional ByVal strFromAdress As String = "",
                              Optional ByVal strFromName As String = "",
                              Optional ByVal strReplyTo As String = "",
                              Optional ByVal blnIsBodyHTML As Boolean = False,
                              Optional ByVal intPriority As EmailPriority = EmailPriority.normal,
                              Optional ByVal strAttachmentFileFullPath As String = "",
                              Optional ByVal intSendMode As EmailSendMode = EmailSendMode.SendImmediate,
                              Optional ByVal blnSendCopyToMe As Boolean = False,
                              Optional ByVal intEmailFormShowFormMode As clsEnums.ShowFormMode = clsEnums.ShowFormMode.show,
                              Optional ByVal strSearchEmail_CnnStr As String = "",
                              Optional ByVal strSearchEmail_SQLSelect As String = "",
                              Optional ByVal blnShowSendExceptions As Boolean = True,
                              Optional ByVal intDBSysID As clsDataSQLTools.DBSysEnum = clsDataSQLTools.DBSysEnum.MSAccess) As Boolean

        ' Recipient summary built before the Try so that both error handlers can pass it to
        ' DisplayError as context for the failed message.
        Dim strTo As String = "To: " + strAdrTo + vbNewLine +
                              "CC:" + strAdrCC + vbNewLine +
                              "BCC:" + strAdrBCC


        ' The Using block disposes the MailMessage, and with it any opened attachment files, on
        ' every Return inside the Select, including the failure paths.
        Try

            '* Neues Mailobjekt erstellen
            Using objMsgMail As New MailMessage()

            '* Modus abhängig starten
            Select Case intSendMode


                '* Sofort senden --------------------------------------------------------------------------------
                Case EmailSendMode.SendImmediate

                    '* Arbeitsvariablen
                    Dim i As Integer


                    '*  falls kein SMTP Passwort wurde angegeben - nach abfragen
                    If strPWD.Length = 0 Then
                        ' The password dialog is only shown when there is an account name to show
                        ' in its prompt; otherwise the send continues with empty credentials.
                        If strUsrName.Length > 0 Then
                            Dim objToolsDiv As New clsToolsDiv
                            Dim intDlgRes As clsEnums.DialogResultEnum = clsEnums.DialogResultEnum.None
                            ' The text returned by the dialog becomes the SMTP password passed to
                            ' GetSMTPClient just below.
                            strPWD = objToolsDiv.GetPwdFromDialog("Bitte das Passwort für den email-Account-User: " + strUsrName, intDlgRes)
                        Else
                            strPWD = ""
                        End If
                    End If


                    '* Email-Verbindung (SMTP-Objekt) Initialisieren
                    Dim objSMTPClient = GetSMTPClient(strSMTPHost, strUsrName, strPWD, intPort, blnSSL)


                    '*  falls kein Absender -> falls möglich username = Absenderadr., sonst leer lassen, auch immer senden
                    If Not strFromAdress.Contains("@") Then
                        ' A sender without "@" counts as not given; the SMTP account name is used
                        ' instead when it looks like an address.
                        If strUsrName.Contains("@") Then
                            strFromAdress = strUsrName
                        Else
                            strFromAdress = ""
                        End If
                    End If

                    ' An empty sender address makes the MailAddress constructor throw, so the
                    ' outer Catch reports the error and the function returns False before anything
                    ' is sent.
                    objMsgMail.From = New MailAddress(strFromAdress.Trim, strFromName)


                    '* To-Adressen hinzufügen
                    '*  Trennzeichen für die E-Mail-Adressen müssen Kommas oder Semikolons sein
                    strAdrTo = strAdrTo.Replace(";", ",").Replace(" ", ",")
                    Dim intUB As Integer = strAdrTo.Split(CChar(",")).GetUpperBound(0)
                    For i = 0 To intUB
                        Dim strOneAdrTo As String = strAdrTo.Split(CChar(","))(i).Trim
                        ' Each non-empty part must be a valid address; one malformed entry throws
                        ' and aborts the whole send through the outer Catch.
                        If strOneAdrTo.Length > 0 Then objMsgMail.To.Add(New MailAddress(strOneAdrTo))
                    Next i

                    '* CC-Adressen hinzufügen
                    '*  Trennzeichen für die E-Mail-Adressen müssen Kommas oder Semikolons sein
                    If Not String.IsNullOrEmpty(strAdrCC) Then
                        ' Same normalization as for To; an empty or Nothing CC string skips the
                        ' block, so no CC recipients are added.
                        strAdrCC = strAdrCC.Replace(";", ",").Replace(" ", ",")  'Trennzeichen für die E-Mail-Adressen müssen Kommas oder Semikolons sein
                        intUB = strAdrCC.Split(CChar(",")).GetUpperBound(0)
                        For i = 0 To intUB
                            Dim strOneAdrCC As String = strAdrCC.Split(CChar(","))(i).Trim
                            If strOneAdrCC.Length > 0 Then objMsgMail.CC.Add(New MailAddress(strOneAdrCC))
                        Next i
                    End If

                    '* BCC-Adressen hinzufügen
                    '*  Trennzeichen für die E-Mail-Adressen müssen Kommas oder Semikolons sein
                    If Not String.IsNullOrEmpty(strAdrBCC) Then
                        strAdrBCC = strAdrBCC.Replace(";", ",").Replace(" ", ",")
                        intUB = strAdrBCC.Split(CChar(",")).GetUpperBound(0)
                        For i = 0 To intUB
                            Dim strOneAdrBCC As String = strAdrBCC.Split(CChar(","))(i).Trim
                            If strOneAdrBCC.Length > 0 Then objMsgMail.Bcc.Add(New MailAddress(strOneAdrBCC))
                        Next i
                    End If


                    '* ReplyTo.. Adressen hinzufügen
                    '*  Trennzeichen für die E-Mail-Adressen müssen Kommas oder Semikolons sein
                    If Not String.IsNullOrEmpty(strReplyTo) Then
                        ' Reply-to addresses are split like the other lists and added to
                        ' ReplyToList, so several reply addresses are allowed.
                        strReplyTo = strReplyTo.Replace(";", ",").Replace(" ", ",")  'Trennzeichen für die E-Mail-Adressen müssen Kommas oder Semikolons sein
                        intUB = strReplyTo.Split(CChar(",")).GetUpperBound(0)
                        For i = 0 To intUB
                            Dim strOneReplyTo As String = strReplyTo.Split(CChar(","))(i).Trim
                            If strOneReplyTo.Length > 0 Then objMsgMail.ReplyToList.Add(New MailAddress(strOneReplyTo))
                        Next i
                    End If


                    '*  Betreff
                    objMsgMail.Subject = strSubject


                    '*  Body
                    objMsgMail.IsBodyHtml = blnIsBodyHTML
                    ' The body text is taken as is; IsBodyHtml, set just above, decides whether
                    ' clients render it as HTML or plain text.
                    objMsgMail.Body = strBody


                    '*  Prio
                    objMsgMail.Priority = CType(intPriority, MailPriority)

                    '* Attachment(s)
                    If Not String.IsNullOrEmpty(strAttachmentFileFullPath) Then
                        ' Attachment paths are separated by "|"; for example "C:\a.pdf | C:\b.txt"
                        ' yields two trimmed paths.
                        intUB = strAttachmentFileFullPath.Split(CChar("|")).GetUpperBound(0)
                        For i = 0 To intUB
                            Dim strOneAttFName As String = strAttachmentFileFullPath.Split(CChar("|"))(i).Trim
                            If Not String.IsNullOrEmpty(strOneAttFName) Then
                                ' A path that does not exist is skipped without any message, so
                                ' the mail is still sent with the remaining attachments.
                                If File.Exists(strOneAttFName) Then
                                    ' The Attachment opens the file; it is owned by the message
                                    ' and released when the Using block disposes objMsgMail.
                                    Dim objAttachment As New Attachment(strOneAttFName)
                                    objMsgMail.Attachments.Add(objAttachment)
                                End If
                            End If

                        Next i
                    End If


                    '* Mail senden
                    Dim intCurrentSecurityProtocol As System.Net.SecurityProtocolType = System.Net.ServicePointManager.SecurityProtocol
                    ' The inner Try catches only send failures, so that the saved protocol setting
                    ' is restored and DisplayError is shown only if blnShowSendExceptions allows
                    ' it.
                    Try
                        '***
                        ' Forces TLS 1.2 for this send; the setting belongs to
                        ' ServicePointManager and applies to the whole process, which is why
                        ' the previous value is saved and written back.
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        '***
                        objSMTPClient.Send(objMsgMail)
                        '***
                        System.Net.ServicePointManager.SecurityProtocol = intCurrentSecurityProtocol
                        '***
                        Return True

                    Catch ex As Exception
                        ' Restored on failure as well, so later connections elsewhere in the
                        ' process keep the protocol they had before this call.
                        System.Net.ServicePointManager.SecurityProtocol = intCurrentSecurityProtocol
                        If blnShowSendExceptions Then Call clsErrHandler.DisplayError(ex, strTo)
                        ' A send failure returns False here and never reaches the outer Catch,
                        ' which would show its error regardless of blnShowSendExceptions.
                        Return False
                    End Try


                    '* per Emailformular ------------------------------------------------------------------------------
                Case EmailSendMode.ShowSendEmailForm

                    '* Maildialog starten
                    Dim objMailSend As New frmMailSend
                    ' In form mode the raw parameters are passed on unparsed; separator
                    ' normalization, the password prompt and the sender fallback of the immediate
                    ' branch do not run here.
                    With objMailSend.FormData
                        .AdrTo = strAdrTo
                        .Subject = strSubject
                        .Body = strBody
                        .SMTPHost = strSMTPHost
                        .UsrName = strUsrName
                        .PWD = strPWD
                        .Port = intPort
                        .SSL = blnSSL
                        .AdrCC = strAdrCC
                        .AdrBCC = strAdrBCC
                        .FromAdress = strFromAdress
                        .FromName = strFromName
                        .ReplyTo = strReplyTo
                        .IsBodyHTML = blnIsBodyHTML
                        .Priority = intPriority
                        .AttachmentFileFullPath = strAttachmentFileFullPath
                        .SendCopyToMe = blnSendCopyToMe
                        .SearchEmail_CnnStr = strSearchEmail_CnnStr
                        .SearchEmail_SQLSelect = strSearchEmail_SQLSelect
                        ' The database parameters are only used by the form, to look up addresses;
                        ' the immediate branch ignores them, as it does blnSendCopyToMe.
                        .SearchEmail_DBDysID = intDBSysID
                    End With
                    ' The form is shown modal or modeless depending on intEmailFormShowFormMode,
                    ' so the caller may regain control before the user sends anything.
                    objMailSend.ShowForm(intEmailFormShowFormMode)
                    ' True here only means the form was shown, not that a mail was sent.
                    Return True


                Case Else
                    ' Any value other than the two enum members reports the mode number and
                    ' returns False without sending.
                    MsgBox("Ungültiger SendMode " + CStr(intSendMode))
                    Return False

            End Select
            End Using


        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, strTo)
            Return False
        End Try

    End Function


    '*********************************************************************************************
    '* Email senden
    '* Parameter: - [strAdrTo] = Empfangsadresse(n); mehrere Empfänger durch , oder ; getrennt
    '*                           Anzeigename formatieren: "Anzeigename" <adresse@example.com>
    '*            - [strSubject] = Nachrichtenbetreff
    '*            - [strBody] = Nachrichtentext
    '*            - [strSMTPHost] = SMTP-Host
    '*            - [strUsrName] = SMTP-User = Absenderadresse der E-Mail
    '*            - [strPWD] = SMTP-Passwort
    '* Rückgabe:  - Email gesendet...True/False
    '*********************************************************************************************
    Public Function SendSimpleTextMail(ByVal strAdrTo As String,
                                       ByVal strSubject As String,
                                       ByVal strBody As String,
                                       ByVal strSMTPHost As String,
                                       ByVal strUsrName As String,
                                       ByVal strPWD As String,
                                       Optional ByVal intPriority As EmailPriority = EmailPriority.normal) As Boolean

        ' Minimal SMTP path: default port and no SSL, sender fixed to the account name, plain text
        ' only and no CC, BCC or attachments.
        Try

            '* Arbeitsvariablen
            Dim objSMTPClient As New SmtpClient()
            ' Not wrapped in Using, unlike in SendEmail, so the message is left for the garbage
            ' collector.
            Dim objMsgMail As New MailMessage()
            Dim i As Integer


            '* SMTP Host, Credentials fürs Senden
            objSMTPClient.Host = strSMTPHost
            ' Credentials are always set, even when the name and password are empty strings.
            objSMTPClient.Credentials = New System.Net.NetworkCredential(strUsrName, strPWD)

            '* Absender (= SMTP-User)
            objMsgMail.From = New MailAddress(strUsrName)

            '* Empfangsadresse(n)
            '*  Trennzeichen für die E-Mail-Adressen müssen Kommas oder Semikolons sein
            strAdrTo = strAdrTo.Replace(";", ",")
            ' Only commas and semicolons separate addresses here, not spaces; an empty part, e.g.
            ' from a trailing ";", makes MailAddress throw and the call returns False.
            For i = 0 To strAdrTo.Split(CChar(",")).GetUpperBound(0)
                objMsgMail.To.Add(New MailAddress(strAdrTo.Split(CChar(","))(i)))
            Next i

            '*  Betreff
            objMsgMail.Subject = strSubject

            '*  Body (Text)
            objMsgMail.IsBodyHtml = False
            ' IsBodyHtml was set to False just above, so HTML markup in strBody is sent as literal
            ' text.
            objMsgMail.Body = strBody

            '*  Prio
            objMsgMail.Priority = CType(intPriority, MailPriority)

            '* Mail senden
            objSMTPClient.Send(objMsgMail)

            '* Erfolgreich gesendet...
            Return True


        Catch ex As Exception
            ' Unlike the other methods, failures are not shown to the user; the caller only sees
            ' False.
            Return False
        End Try

    End Function


    '*********************************************************************************************
    '* SendEmail
    '* Parameter: - [strAdrTo] = Empfangsadresse(n); mehrere Empfänger durch , ; oder Leerzeichen getrennt
    '*            - [strSubject] = Nachrichtenbetreff
    '*            - [strBody] = Nachrichtentext
    '*            - [strAdrCC] = 
    '*            - [strAdrBCC] = 
    '*            - [strReplyTo] = 
    '*            - [blnIsBodyHTML] = 
    '*            - [intPriority] = 
    '*            - [intSendMode] = 
    '*            - [intEmailFormShowFormMode] = Anzeigemodus von Oberfläche
    '*            - [strUseThisOutlookAccountDisplayName] = Name eines andern Accounts als des Standard-Mail-Accounts
    '*              Format: DisplayName des Accounts
    '* Rückgabe:  - Email gesendet...True/False
    '*********************************************************************************************
    Public Function SendEmailByOutlook(ByVal strAdrTo As String,
                                       ByVal strSubject As String,
                                       ByVal strBody As String,
                                       Optional ByVal strAdrCC As String = "",
                                       Optional ByVal strAdrBCC As String = "",
                                       Optional ByVal strReplyTo As String = "",
                                       Optional ByVal blnIsBodyHTML As Boolean = False,
                                       Optional ByVal intPriority As EmailPriority = EmailPriority.normal,
                                       Optional ByVal strAttachmentFileFullPath As String = "",
                                       Optional ByVal intSendMode As EmailSendMode = EmailSendMode.ShowSendEmailForm,
                                       Optional ByVal intEmailFormShowFormMode As clsEnums.ShowFormMode = clsEnums.ShowFormMode.show,
                                       Optional ByVal strUseThisOutlookAccountDisplayName As String = "") As Boolean

        ' The Finally block is empty; error handling is done entirely by the Catch below.
        Try

            '* Existierende Outlook-Applikation holen oder neu starten
            GetOutlookApplicationObject()
            ' GetOutlookApplicationObject sets _OutlookAppl as a side effect; Nothing means it
            ' failed and has already shown the error.
            If _OutlookAppl Is Nothing Then
                Return False
            End If


            ' The item is created through Items.Add on the default Sent Mail folder of the MAPI
            ' namespace rather than with CreateItem.
            Dim objNameSpace As Microsoft.Office.Interop.Outlook.NameSpace = _OutlookAppl.GetNamespace("MAPI")
            Dim objSentMailbox As Microsoft.Office.Interop.Outlook.Folder = CType(objNameSpace.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail), Microsoft.Office.Interop.Outlook.Folder)
            ' The item is built step by step in the statements that follow and is sent or
            ' displayed only at the end of the method.
            Dim objOutlMsg As Microsoft.Office.Interop.Outlook.MailItem = CType(objSentMailbox.Items.Add(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem), Microsoft.Office.Interop.Outlook.MailItem)


            '* falls Outlookaccount nicht als Standard gewählt, einen andern Account nehmen
            If Not String.IsNullOrEmpty(strUseThisOutlookAccountDisplayName) Then
                ' With no matching display name the loop ends without a change, and the mail goes
                ' out through Outlook's default account.
                Dim objAccount As Microsoft.Office.Interop.Outlook.Account
                ' The comparison ignores case, so "Office" and "office" select the same account;
                ' the first match wins.
                For Each objAccount In _OutlookAppl.Session.Accounts
                    '* falls Account gefunden: Umleiten über den gefundenen Account
                    If objAccount.DisplayName.Equals(strUseThisOutlookAccountDisplayName, StringComparison.OrdinalIgnoreCase) Then
                        objOutlMsg.SendUsingAccount = objAccount
                        Exit For
                    End If
                Next
            End If


            '* Empfangsadresse:
            '* Weiterleitungsparameter vorbereiten
            '*  Trennzeichen für die Email-Adressen: Kommas oder Semikolons 
            strAdrTo = strAdrTo.Replace(";", ",").Replace(" ", ",")
            ' Outlook receives the list as a single string; unlike the SMTP path, no address is
            ' checked here.
            objOutlMsg.To = strAdrTo


            '* CC-Adressen 
            '*  Trennzeichen für die E-Mail-Adressen müssen Kommas oder Semikolons sein
            If Not String.IsNullOrWhiteSpace(strAdrCC) Then
                ' CC is assigned only when it has non-whitespace content, so an empty value leaves
                ' the item's CC field untouched.
                strAdrCC = strAdrCC.Replace(";", ",").Replace(" ", ",")
                objOutlMsg.CC = strAdrCC
            End If


            '* BCC-Adressen
            '*  Trennzeichen für die E-Mail-Adressen müssen Kommas oder Semikolons sein
            If strAdrBCC.Trim.Length > 0 Then
                ' Unlike the CC check, Trim is called on strAdrBCC directly, so a Nothing argument
                ' would throw and be reported by the Catch.
                strAdrBCC = strAdrBCC.Replace(";", ",").Replace(" ", ",")
                objOutlMsg.BCC = strAdrBCC
            End If


            '* Antwort-Adressen
            '*  Trennzeichen für die E-Mail-Adressen müssen Kommas oder Semikolons sein
            If strReplyTo.Trim.Length > 0 Then
                ' Reply-to entries are added one by one to ReplyRecipients, because that
                ' collection takes a single recipient per Add call.
                strReplyTo = strReplyTo.Replace(";", ",").Replace(" ", ",")
                For Each strSingleReplyTo As String In strReplyTo.Split(CChar(","))
                    If strSingleReplyTo.Trim.Length > 0 Then objOutlMsg.ReplyRecipients.Add(strSingleReplyTo)
                Next
            End If


            '* Betreffzeile und Text
            objOutlMsg.Subject = strSubject
            ' BodyFormat is set before the text so that the matching property, Body or HTMLBody,
            ' receives the content.
            If Not blnIsBodyHTML Then
                objOutlMsg.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatPlain
                objOutlMsg.Body = strBody
            Else
                objOutlMsg.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatHTML
                objOutlMsg.HTMLBody = strBody
            End If


            '* Priorität
            '* umwandeln so, dass High und Low richtig rüberkommt
            Select Case intPriority
                Case EmailPriority.normal
                    intPriority = EmailPriority.low
                Case EmailPriority.high
                    intPriority = EmailPriority.high
                Case EmailPriority.low
                    intPriority = EmailPriority.normal
            End Select
            ' Casting relies on the remapped number above; without the swap a normal mail would be
            ' marked low importance.
            objOutlMsg.Importance = CType(intPriority, Microsoft.Office.Interop.Outlook.OlImportance)


            '* Attachment(s)
            '*  ohne Leerzeichen und Trennzeichen "|"
            If strAttachmentFileFullPath.Length > 0 Then
                Dim i As Integer
                ' Same "|" separated path list as in SendEmail; each existing file is copied into
                ' the item (olByValue), and missing ones are skipped without a message.
                For i = 0 To strAttachmentFileFullPath.Split(CChar("|")).GetUpperBound(0)
                    Dim strSingleFileFullPath As String = strAttachmentFileFullPath.Split(CChar("|"))(i).Trim
                    If strSingleFileFullPath.Length > 0 AndAlso File.Exists(strSingleFileFullPath) Then
                        objOutlMsg.Attachments.Add(strSingleFileFullPath,
                                                  Microsoft.Office.Interop.Outlook.OlAttachmentType.olByValue,
                                                  System.Reflection.Missing.Value,
                                                  System.Reflection.Missing.Value)
                    End If
                Next i
            End If


            '* versenden
            Select Case intSendMode
                ' A SendImmediate value moves the item straight to the outbox without showing it.
                Case EmailSendMode.SendImmediate
                    objOutlMsg.Send()
                Case EmailSendMode.ShowSendEmailForm
                    Select Case intEmailFormShowFormMode
                        Case clsEnums.ShowFormMode.showDialog
                            ' Display(True) opens the mail window modally, so this call returns
                            ' only after the user closes it.
                            objOutlMsg.Display(True)
                        Case Else
                            ' A modeless display returns at once; True is returned while the user
                            ' may still edit or discard the mail.
                            objOutlMsg.Display()
                    End Select
            End Select

            '* Erfolg
            Return True


        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex)
            Return False

        Finally


        End Try

    End Function


    '**************************************************************************
    '* SMTP-Verbindung initialisieren
    '**************************************************************************
    Public Function GetSMTPClient(ByVal strSMTPHost As String, ByVal strUsrName As String, ByVal strPWD As String, Optional ByVal intPort As Integer = 25, Optional ByVal blnSSL As Boolean = False) As SmtpClient
        ' On any failure the error is shown and Nothing is returned; SendEmail then fails when it
        ' tries to send with that result.
        Try
            '* Arbeitsvariablen
            Dim objSMTPClient As New SmtpClient()


            '* SMTP Host, SMTP Port, SSL-Einstellung
            objSMTPClient.Host = strSMTPHost
            ' The default port is 25 when the caller gives none; SSL has to be switched on
            ' explicitly through blnSSL.
            objSMTPClient.Port = intPort
            objSMTPClient.EnableSsl = blnSSL


            '* Credentials fürs Senden
            objSMTPClient.Credentials = New System.Net.NetworkCredential(strUsrName, strPWD)

            '* fertig 
            Return objSMTPClient


        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try
    End Function


    '**************************************************************************
    '* Outlook Application starten
    '**************************************************************************
    Public Function GetOutlookApplicationObject(Optional ByRef blnRet_WasRunnig As Boolean = False) As Microsoft.Office.Interop.Outlook.Application
        ' Sets the shared _OutlookAppl field and also returns it; SendEmailByOutlook relies on the
        ' field, not on the return value.
        Try
            '* Prüfen, ob Outlook offen ist
            '*  und aktive Application abfragen
            If System.Diagnostics.Process.GetProcessesByName("OUTLOOK").Count > 0 Then
                blnRet_WasRunnig = True
                ' GetActiveObject fetches the instance registered for "Outlook.Application"; if
                ' that fails, the Catch shows the error and returns Nothing.
                _OutlookAppl = CType(System.Runtime.InteropServices.Marshal.GetActiveObject("Outlook.Application"), Microsoft.Office.Interop.Outlook.Application)
            Else
                blnRet_WasRunnig = False
                ' No process was found, so a new Outlook instance is created through COM and
                ' blnRet_WasRunnig tells the caller it was started here.
                _OutlookAppl = New Microsoft.Office.Interop.Outlook.Application
                Dim objNameSpace As Microsoft.Office.Interop.Outlook.NameSpace = _OutlookAppl.GetNamespace("MAPI")
                Dim objSentMailbox As Microsoft.Office.Interop.Outlook.Folder = CType(objNameSpace.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail), Microsoft.Office.Interop.Outlook.Folder)
            End If

            Return _OutlookAppl

        Catch ex As Exception
            ' On failure the previous value of _OutlookAppl is left as it was, while the caller
            ' receives Nothing.
            Call clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function


End Class
