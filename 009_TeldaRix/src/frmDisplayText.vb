' Displays text in a window that callers, including COM clients, fill through setter methods
' before opening it with Show or ShowDialog. The Shadows wrappers expose show, hide and close as
' members of this class, and ShowDialog returns its result as clsEnums.DialogResultEnum. OK and
' Cancel set the dialog result before closing, and the Cancel button is visible only in a modal
' window.
Imports System.Runtime.InteropServices

<ComClass(), ComVisible(True)> _
Public Class frmDisplayText

    ' frmDisplayText hat vielleicht eine *COM*-Implementierung, aber es kann nur der direkte VB-Weg genommen werden; in Dims "As frmDisplayText" eintragen

    Public Sub COMDummy()
        'Damit COM-Registrierung via regasm (regasm.vb.batch) klappt
    End Sub

    Public Sub SetDisplayText(strText As String, Optional blnAppendText As Boolean = False, Optional strSepStringOnAppend As String = " ")
        ' When appending, the separator is placed before the new text even if the box is empty, so
        ' appending "b" to "a" gives "a b" and appending it to an empty box gives " b".
        If blnAppendText = False Then
            txtDisplayText.Text = strText
        Else
            txtDisplayText.AppendText(strSepStringOnAppend & strText)
        End If
    End Sub

    Public Sub SetHeadline(strText As String)
        lblHeadline.Text = strText
    End Sub

    Public Sub SetWindowTitle(strText As String)
        Me.Text = strText
    End Sub

    Public Sub SetDisplayTextFont(Optional strFontName As String = "", Optional sngSize As Single = Nothing)
        ' An empty name or a size of zero (which is what Nothing means for a Single) keeps the
        ' current value, so SetDisplayTextFont("", 12) changes only the size. The style is reset
        ' to regular.
        If String.IsNullOrEmpty(strFontName) Then strFontName = txtDisplayText.Font.Name
        If sngSize = Nothing Then sngSize = txtDisplayText.Font.Size

        Dim font As Font = New Font(strFontName, sngSize, FontStyle.Regular)

        txtDisplayText.Font = font
    End Sub

    Public Sub SetLinkLabelText(strLinkText As String)
        lblLinkLbl.Text = strLinkText
    End Sub

    Public Sub AddLinkLabelLink(intStart As Integer, intLength As Integer, objLinkData As Object)
        Dim linkLink As LinkLabel.Link = New LinkLabel.Link()

        linkLink.Start = intStart
        linkLink.Length = intLength
        linkLink.LinkData = objLinkData

        lblLinkLbl.Links.Add(linkLink)
    End Sub

    ''' <summary>
    ''' A negative value, which is the default, leaves that dimension unchanged, while zero is
    ''' applied.
    ''' </summary>
    Public Sub SetWindowSize(Optional intWidthPx As Integer = -1, Optional intHeightPx As Integer = -1)
        If intWidthPx >= 0 Then Me.Width = intWidthPx
        If intHeightPx >= 0 Then Me.Height = intHeightPx
    End Sub

    Public Sub SetWindowLocation(x As Integer, y As Integer)
        Me.Location = New Point(x, y)
    End Sub

    Public Sub SetWindowTopMost(Optional blnTopMost As Boolean = True)
        Me.TopMost = blnTopMost
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Public Shadows Sub Show()
        MyBase.Show()
    End Sub

    Public Shadows Function ShowDialog() As clsEnums.DialogResultEnum
        ' The cast keeps the numeric value of the form's DialogResult.
        Return CType(MyBase.ShowDialog(), clsEnums.DialogResultEnum)
    End Function

    Public Shadows Sub Close()
        MyBase.Close()
    End Sub

    Public Shadows Sub Hide()
        MyBase.Hide()
    End Sub

    'Umstellung auf IntelliSense-fähigen Typen
    Public Sub SetWindowState(intWindowState As FormWindowState)
        Me.WindowState = intWindowState
    End Sub

    Private Sub btnCopyToClipboard_Click(sender As Object, e As EventArgs) Handles btnCopyToClipboard.Click
        ' Copies the headline, a line of 25 dashes and the body text, joined by CR-LF.
        My.Computer.Clipboard.SetText(lblHeadline.Text & vbCrLf & New String("-"c, 25) & vbCrLf & txtDisplayText.Text)
    End Sub

    Private Sub lblLinkLbl_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblLinkLbl.LinkClicked
        e.Link.Visited = True

        Dim pstrLink As String = ""
        ' Without link data, the link's start and length select the target from the label text, so
        ' they must lie within that text or Substring throws.
        If e.Link.LinkData IsNot Nothing Then
            pstrLink = e.Link.LinkData.ToString()
        Else
            pstrLink = lblLinkLbl.Text.Substring(e.Link.Start, e.Link.Length)
        End If

        System.Diagnostics.Process.Start(pstrLink)
    End Sub

    Private Sub frmDisplayText_Activated(sender As Object, e As EventArgs) Handles Me.Activated
    End Sub

    Private Sub frmDisplayText_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus
    End Sub

    Private Sub frmDisplayText_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Modal is true only under ShowDialog, so after a plain Show the Cancel button stays
        ' hidden.
        btnCancel.Visible = Me.Modal
    End Sub
End Class
