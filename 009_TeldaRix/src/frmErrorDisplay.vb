''' <summary>
''' A dialog that shows error text and lets the user copy the detailed text or the exception's data
''' to the clipboard. It can optionally require a protection code before it closes. When
''' OkProtectionLevel is above zero, every text change in txtOkProtectionCodeInp runs
''' CheckOkProtection to enable OK. FormClosing runs the same check, so the form cannot close by any
''' route until the code matches. The detailed text box changes position and size when it gains or
''' loses focus.
''' </summary>
<ComClass()>
<Runtime.InteropServices.ComVisible(True)>
Public Class frmErrorDisplay

    Public Property OkProtectionLevel As clsEnums.OkProtectionLevelEnum = clsEnums.OkProtectionLevelEnum.NoProtection
    ''' <summary>
    ''' The user's input is compared with this case-insensitively, and OnLoad binds it to
    ''' lblOkProtectionCode so the label shows it.
    ''' </summary>
    Public Property OkProtectionCode As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The caller sets this before showing the form; only btnCopyExDataAsString reads it.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)>
    Public Property ExceptionObj As Exception

    Public Sub COMDummy()
        '** nur als Dummy Hinzugefügt für <ComVisible(true)> !
    End Sub


    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            '** OK, Form beenden.
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub btnCopy2Clipboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopy2Clipboard.Click
        Try
            My.Computer.Clipboard.SetText(Me.txtErrorStringDetailed.Text)
            CType(sender, Button).Text = "kopiert"
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub txtOkProtectionCodeInp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOkProtectionCodeInp.TextChanged
        Try
            ' For example, with code "AB7", typing "ab7" enables OK and moves focus to it, while
            ' any other text disables it.
            Dim ok As Boolean = CheckOkProtection()
            btnOK.Enabled = ok
            If ok AndAlso OkProtectionLevel > 0 Then
                btnOK.Select()
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Function CheckOkProtection() As Boolean
        Try
            If OkProtectionLevel > 0 Then
                ' The comparison is ordinal and ignores case, with no trimming, so a trailing
                ' space fails.
                Return txtOkProtectionCodeInp.Text.Equals(OkProtectionCode, StringComparison.OrdinalIgnoreCase)
            End If
            ' Without protection, the check always passes, so OK stays enabled.
            Return True
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            ' An error during the check counts as a mismatch, which keeps the form open.
            Return False
        End Try
    End Function

    Private Sub frmErrorDisplay_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' This also runs for the window's close box, not just btnOK.
            If CheckOkProtection() = False Then
                MsgBox("Bitte zunächst den OK-Protection-Code eingeben!")
                e.Cancel = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Try
            ' The binding is added before the base OnLoad, so the label is already filled when
            ' Load handlers run.
            Me.lblOkProtectionCode.DataBindings.Add("Text", Me, "OkProtectionCode")
            MyBase.OnLoad(e)
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub btnCopyExDataAsString_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCopyExDataAsString.Click

        ' Without an exception object there is no Data collection to format.
        If Me.ExceptionObj Is Nothing = False Then
            Dim ExDataString As String = clsErrHandler.GetExDataAsString(Me.ExceptionObj)

            My.Computer.Clipboard.SetText(ExDataString)
            MsgBox("Daten in die Zwischenablage kopiert.")

        Else
            MsgBox("Dem Form wurde kein Exception-Object übergeben. -> keine Data-Details verfügbar.")
        End If

    End Sub

    Private Sub txtErrorStringDetailed_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtErrorStringDetailed.Enter
        ' Focusing moves the box up over txtErrorString and gives it the same height.
        Me.txtErrorStringDetailed.Top = Me.txtErrorString.Top + 50
        Me.txtErrorStringDetailed.Height = Me.txtErrorString.Height

        '* "Screenshot"-Problem: Blendet das txtErrorStringDetaildis aus dem Bild aus,
        '*   wenn der Mauszeiger in dieses Textfeld geht, und erst beim Verlassen bei den Bildern aufscheint.
        '*   -> durch Markierung (Select) des Feldes beim Verlassen wird das Abdunkeln verhindert ...
        Me.txtErrorStringDetailed.Select(0, 0)
    End Sub

    Private Sub txtErrorStringDetailed_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles txtErrorStringDetailed.Leave
        ' This restores the box below txtErrorString. For example, with Top 10, Height 100 and
        ' btnOK.Top 400, the box gets Top 115 and Height 275.
        Me.txtErrorStringDetailed.Height = Me.btnOK.Top - (Me.txtErrorString.Top + Me.txtErrorString.Height) - 15
        Me.txtErrorStringDetailed.Top = Me.txtErrorString.Top + Me.txtErrorString.Height + 5
    End Sub

End Class
