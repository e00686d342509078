' Lets the user edit and send one email through a data object, FormData, whose address, subject,
' body, attachment, copy-to-me and priority fields are bound to the dialog's controls. The
' add-address, attachment and copy-to-me handlers change the FormData properties rather than the
' controls. SendMail reads the bound values together with server, credential and sender fields
' that are read from FormData but never set here. It hands them to clsEmail.SendEmail and raises
' MailWasSent when sending succeeds. Ticking copy-to-me adds the user's own address to BCC at send
' time, and unticking removes it again.
Option Explicit On

''' <summary>
''' Dialog email versenden
''' </summary>
<Microsoft.VisualBasic.ComClass()>
Public Class frmMailSend

    'COM Events
    Public Event MailWasSent(ByVal sender As Object)

    '''<summary>
    ''' data transfer object 
    ''' </summary>
    Friend FormData As frmMailSendData

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Any failure during setup, including a binding to a property name FormData lacks, is
        ' shown as a message, and the form is still created.
        Try
            ' Add any initialization after the InitializeComponent() call.

            'DTO
            FormData = New frmMailSendData

            Me.Text = "email senden"

            'data binding
            txtAdrTo.DataBindings.Add("Text", FormData, "AdrTo")
            txtAdrCC.DataBindings.Add("Text", FormData, "AdrCC")
            txtAdrBCC.DataBindings.Add("Text", FormData, "AdrBCC")
            txtSubject.DataBindings.Add("Text", FormData, "Subject")
            txtAttachmentFileFullPath.DataBindings.Add("Text", FormData, "AttachmentFileFullPath")
            txtBody.DataBindings.Add("Text", FormData, "Body")
            cbxSendCopyToMe.DataBindings.Add("Checked", FormData, "SendCopyToMe")

            'binding textual value
            cboEmailPriority.DisplayMember = "Name"
            ' DisplayMember and ValueMember are set before DataSource, so the list shows each
            ' row's Name while SelectedValue carries its ID.
            cboEmailPriority.ValueMember = "ID"
            cboEmailPriority.DataSource = FormData.dtEmailPriority
            ' OnPropertyChanged writes Priority to FormData as soon as the selection changes,
            ' rather than waiting for the combo box to lose focus.
            cboEmailPriority.DataBindings.Add("SelectedValue", FormData, "Priority", False, DataSourceUpdateMode.OnPropertyChanged)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.none, "", "Error-Display", True)
        End Try
    End Sub

    ''' <summary>
    ''' show Form
    ''' </summary>
    ''' <param name="intShowMode"></param>
    ''' <remarks></remarks>
    Public Sub ShowForm(Optional ByVal intShowMode As clsEnums.ShowFormMode = clsEnums.ShowFormMode.show)

        Try

            'show form
            clsToolsDiv.ShowForm(Me, intShowMode)

            'format
            Me.txtBody.Focus()
            ' After focus is given to the body, the caret is put at its start with nothing
            ' selected.
            txtBody.SelectionStart = 0
            txtBody.SelectionLength = 0
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.none, "", "Error-Display", True)
        End Try
    End Sub

    ''' <summary>
    ''' email senden
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click

        ' The notification appears only when SendMail returns True; a False result adds nothing
        ' more here.
        If SendMail() Then
            Dim frm As New frmNotification
            frm.ShowNotification("email wurde versendet.", "Info...", 5, 0.95, "", frmNotification.NotificationWindowPositionEnum.right_top, False, False)
        End If

    End Sub

    ''' <summary>
    ''' email senden
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function SendMail() As Boolean

        Try
            Me.Cursor = Cursors.WaitCursor

            Dim email As New clsEmail

            'get my email Adress
            If FormData.SendCopyToMe Then

                ' GetMyAdr may return an empty string, and in that case BCC is left unchanged.
                Dim strMyAdr As String = GetMyAdr()

                If strMyAdr.Length > 0 Then
                    ' The test is a plain substring check, so an address already in the BCC text
                    ' is not appended twice. For example, an empty BCC plus "a@x" gives "; a@x",
                    ' which is trimmed to "a@x".
                    If Not FormData.AdrBCC.Contains(strMyAdr) Then
                        'eigene email-Adresse per BCC versenden
                        FormData.AdrBCC = (FormData.AdrBCC & "; " & strMyAdr).Trim(";"c, " "c)
                    End If
                End If

            End If


            'send email
            If email.SendEmail(FormData.AdrTo, FormData.Subject, FormData.Body, FormData.SMTPHost, FormData.UsrName, FormData.PWD, FormData.Port, FormData.SSL, FormData.AdrCC, FormData.AdrBCC, FormData.FromAdress, FormData.FromName, FormData.ReplyTo, FormData.IsBodyHTML, FormData.Priority, FormData.AttachmentFileFullPath, clsEmail.EmailSendMode.SendImmediate, False, clsEnums.ShowFormMode.show, "", "", True, clsDataSQLTools.DBSysEnum.MSAccess) Then

                'raise event
                RaiseEvent MailWasSent(Me)

                ' MailWasSent is raised only on this success path, before True is returned.
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.none, "", "Error-Display", True)
            ' An exception counts as not sent, so the caller shows no notification.
            Return False
        Finally
            ' The wait cursor is reset on every path, including the early returns and the
            ' exception path.
            Me.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Function returns my email adress from UsrName
    ''' </summary>
    ''' <returns></returns>
    Private Function GetMyAdr() As String

        ' The from-address is preferred, and the user name is used only if it contains "@". For
        ' example, FromAdress "" and UsrName "user@host" give "user@host", while UsrName "user"
        ' gives "".
        Return CType(IIf(FormData.FromAdress.Length > 0, FormData.FromAdress, IIf(FormData.UsrName.Contains("@"), FormData.UsrName, "")), String)
    End Function

    ''' <summary>
    ''' select attachemnt
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnAddAttachmentFromDialog_Click(sender As Object, e As EventArgs) Handles btnAddAttachmentFromDialog.Click

        Dim objFileDialogs As New clsFileDialogs
        ' The current attachment text serves as the starting point for the dialog's folder.
        Dim strDirectory As String = txtAttachmentFileFullPath.Text

        Try
            Try
                If strDirectory.Length > 0 Then
                    strDirectory = IO.Path.GetDirectoryName(strDirectory)
                End If
            Catch ex As Exception
                ' An unparsable path is reported, and the dialog still opens with no preset
                ' folder.
                strDirectory = ""
                clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.none, "", "Error-Display", True)
            End Try

            objFileDialogs.OpenFileFromDialog(strDirectory, "Anlage auswählen...", "", "All files (*.*)|*.*", False, "")

            If objFileDialogs.DialogReturn.Length > 0 Then
                ' Attachments are joined with " | ", and separators are trimmed from both ends.
                ' For example, "" plus "C:\a.txt" gives " | C:\a.txt", which becomes "C:\a.txt".
                FormData.AttachmentFileFullPath = (FormData.AttachmentFileFullPath & " | " & objFileDialogs.DialogReturn).Trim("|"c, " "c)
            End If

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.none, "", "Error-Display", True)
        End Try

    End Sub

    ''' <summary>
    ''' select email Adress from Search-Dialog
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnAddAdrFromDialog_Click(sender As Object, e As EventArgs) Handles btnAddAdrCCFromDialog.Click, btnAddAdrBCCFromDialog.Click, btnAddAdrToFromDialog.Click

        Dim strNewData As String



        ' An error is shown by the dialog's caller and gives Nothing, so no address is added.
        strNewData = If(clsToolsDiv.GetValueFromDialog(clsDataSQLTools.CreateCnn(FormData.SearchEmail_DBDysID, FormData.SearchEmail_CnnStr), FormData.SearchEmail_SQLSelect, "Bitte email-Adresse auswählen.", "email Auswählen", 0, Nothing, "", False, "", "", clsEnums.ShowFormMode.showDialog, frmGetValueFromDialog.GetValueFromDialogCreateValueListModeEnum.FromSqlOnFormLoad, False, clsErrHandler.ExHandlingModeEnum.ShowMsg, clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None), "").ToString.Trim


        ' A cancelled or empty choice leaves all address fields unchanged.
        If strNewData.Length = 0 Then Exit Sub

        ' One handler serves the To, CC and BCC buttons, and the clicked button chooses which
        ' field receives the address.
        If sender.Equals(btnAddAdrToFromDialog) Then
            ' Addresses are joined with "; ", and leading or trailing separators are trimmed, the
            ' same way as in the BCC copy in SendMail.
            FormData.AdrTo = (FormData.AdrTo & "; " & strNewData).Trim(";"c, " "c)
        ElseIf sender.Equals(btnAddAdrCCFromDialog) Then
            FormData.AdrCC = (FormData.AdrCC & "; " & strNewData).Trim(";"c, " "c)
        ElseIf sender.Equals(btnAddAdrBCCFromDialog) Then
            FormData.AdrBCC = (FormData.AdrBCC & "; " & strNewData).Trim(";"c, " "c)
        End If

    End Sub

    ''' <summary>
    ''' User möchte Kopie von eigene email-Adresse
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cbxSendCopyToMe_CheckedChanged(sender As Object, e As EventArgs) Handles cbxSendCopyToMe.CheckedChanged

        ' Only unticking is handled here, because ticking takes effect only inside SendMail.
        If Not cbxSendCopyToMe.Checked Then

            Dim strMyAdr As String = GetMyAdr()

            ' Replace removes every occurrence of the address, and then separators at both ends
            ' are trimmed. For example, "b@y; a@x" becomes "b@y; ", which becomes "b@y".
            If strMyAdr.Length > 0 AndAlso FormData.AdrBCC.Contains(strMyAdr) Then
                'eigene email-Adresse aus BCC entfernen
                FormData.AdrBCC = FormData.AdrBCC.Replace(strMyAdr, "").Trim(";"c, " "c)
            End If

        End If
    End Sub
End Class
