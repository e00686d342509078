' Shows a small borderless, always-on-top popup with a headline and message, positioned at a
' chosen screen corner or the center, and exposed to COM. ShowNotification records the currently
' active window, shows and configures the form, places it, then reactivates the recorded window.
' It returns the form handle, or 0 on failure. If a positive duration is given, a
' System.Timers.Timer closes the form when it elapses. Clicking the form or either label stops
' that timer and gives the form a sizable border so it stays open. A menu item copies the headline
' and message to the clipboard.
Imports System.Media
Imports System.Runtime.InteropServices
Imports System.Timers

<ComClass(), ComVisible(True)>
Public Class frmNotification

    <ComVisible(True)>
    Public Enum NotificationWindowPositionEnum
        right_bottom = 1
        right_top = 2
        left_bottom = 3
        left_top = 4
        center = 5
    End Enum

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a worker thread, which is why closing goes through
    ''' Invoke below.
    ''' </summary>
    Private WithEvents _CloseTimer As New Timer
    ''' <summary>
    ''' Holds the delegate pointing at Close so Invoke can run it on the form's thread.
    ''' </summary>
    Private CloseFormVar As CloseFormDlg
    Private Delegate Sub CloseFormDlg() 'So knallt nun der Delegat zu, dass er die Form schließt! HU-RA!!!

    Public Sub SayHello()
        MsgBox("hello")
    End Sub

    Public Function ShowNotification(strNotificationMessage As String, Optional strNotificationHeadline As String = "Info...", Optional intDisplayDuration_s As Integer = 10,
                                     Optional dblOpacity As Double = 0.95, Optional strFormBackColorName As String = "",
                                     Optional intWindowPosition As NotificationWindowPositionEnum = NotificationWindowPositionEnum.right_bottom,
                                     Optional blnPlaySound As Boolean = False, Optional blnShowInTaskbar As Boolean = False) As Integer
        Dim intTmp As Integer
        Dim x As Integer
        Dim y As Integer
        Dim intScreenWidth As Integer
        Dim intScreenHeight As Integer
        Dim tmpPoint As Point

        Try
            ' The handle is kept so the earlier window can be reactivated at the end and the popup
            ' does not keep the focus.
            intTmp = clsWINAPI.GetActiveWindow 'Aktuelles Fenster in API Variablen sichern
            Show()
            ShowInTaskbar = blnShowInTaskbar
            Text = "Info: " & Now.ToString("HH:mm:ss - dd.MM.yyyy")
            SetNotificationHeadline(strNotificationHeadline)
            SetNotificationMessage(strNotificationMessage)
            Opacity = dblOpacity
            ' Positioning below reads Width and Height after this change, so the placement uses
            ' the borderless size.
            FormBorderStyle = Windows.Forms.FormBorderStyle.None
            ' An empty name keeps the designer's back color; otherwise Color.FromName resolves a
            ' known color name such as "Yellow".
            If strFormBackColorName.Length > 0 Then
                BackColor = Color.FromName(strFormBackColorName)
            End If
            SetDisplayDuration_s(intDisplayDuration_s)
            TopMost = True

            intScreenWidth = clsEnvironmet.GetScreenResolution("X")
            intScreenHeight = clsEnvironmet.GetScreenResolution("Y")

            ' A value outside the enum matches no case, so x and y stay 0 and the form lands at
            ' the top-left corner.
            Select Case intWindowPosition
                Case NotificationWindowPositionEnum.right_bottom
                    x = intScreenWidth - Width
                    y = intScreenHeight - Height

                Case NotificationWindowPositionEnum.right_top
                    x = intScreenWidth - Width
                    y = 0

                Case NotificationWindowPositionEnum.left_top
                    x = 0
                    y = 0

                Case NotificationWindowPositionEnum.left_bottom
                    x = 0
                    y = intScreenHeight - Height

                Case NotificationWindowPositionEnum.center
                    ' Example: a 1920 by 1080 screen and a 300 by 100 form give x = 960 - 150 =
                    ' 810 and y = 540 - 50 = 490.
                    x = CInt(intScreenWidth / 2 - Width / 2)
                    y = CInt(intScreenHeight / 2 - Height / 2)

            End Select

            tmpPoint = New Point(x, y)
            Location = tmpPoint

            If blnPlaySound Then
                My.Computer.Audio.PlaySystemSound(SystemSounds.Asterisk)
            End If

            clsWINAPI.SetActiveWindow(intTmp)

            ' A failure returns 0, so a caller can treat 0 as no notification shown.
            Return CInt(Handle)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return 0
        End Try

    End Function

    <ComVisible(True)>
    Public Sub SetDisplayDuration_s(intDisplayDuration_s As Integer)
        'Timer initialisieren

        If intDisplayDuration_s > 0 Then
            ' Seconds become milliseconds, so 10 gives an Interval of 10000.
            _CloseTimer.Interval = intDisplayDuration_s * 1000
            _CloseTimer.Start()
        Else
            'Exp. kein auto-close time
        End If
    End Sub

    <ComVisible(True)>
    Public Sub SetNotificationMessage(strMsg As String)
        lblNotificationMessage.Text = strMsg
    End Sub

    <ComVisible(True)>
    Public Sub SetNotificationHeadline(strNotificationHeadline As String)
        lblNotificationHeadline.Text = strNotificationHeadline
    End Sub

    <ComVisible(True)>
    Public Sub StopTimerAndShowWithFormBorder()
        Try
            ' Stopping the timer cancels the pending auto-close, and the sizable border lets the
            ' user move, resize and close the popup by hand.
            _CloseTimer.Stop()
            FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub

    Private Sub frmNotification_Click(sender As Object, e As EventArgs) Handles Me.Click
        StopTimerAndShowWithFormBorder()
    End Sub

    Private Sub lblNotificationHeadline_Click(sender As Object, e As EventArgs) Handles lblNotificationHeadline.Click
        StopTimerAndShowWithFormBorder()
    End Sub

    Private Sub lblNotificationMessage_Click(sender As Object, e As EventArgs) Handles lblNotificationMessage.Click
        StopTimerAndShowWithFormBorder()
    End Sub

    Private Sub _CloseTimer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _CloseTimer.Elapsed

        Try
            ' Stopped first because the timer repeats by default and would otherwise fire again
            ' while the form is closing.
            _CloseTimer.Stop()

            CloseFormVar = AddressOf Close
            ' Invoke runs Close on the thread that owns the form, since a form must not be closed
            ' from the timer's worker thread.
            Invoke(CloseFormVar)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try

    End Sub

    Private Sub InZwischenablageKopierenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InZwischenablageKopierenToolStripMenuItem.Click
        ' Headline and message are joined with a CR LF line break.
        My.Computer.Clipboard.SetText(lblNotificationHeadline.Text & vbCrLf & lblNotificationMessage.Text)
    End Sub

End Class
