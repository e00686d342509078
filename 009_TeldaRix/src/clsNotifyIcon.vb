' Shows a tray balloon notification through one NotifyIcon that each instance keeps and reuses on
' later calls. Each call takes the tray icon from an existing icon file, or else the system
' information icon, and swaps it in. It then releases the replaced icon where allowed and shows
' the balloon. Failures go to clsErrHandler.DisplayError instead of being thrown.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
<ComVisible(True)>
<ClassInterface(ClassInterfaceType.None)>
Public Class clsNotifyIcon
    Implements _clsNotifyIcon

    Private _ni As NotifyIcon = Nothing
    <ComVisible(True)>
    Public Enum ToolTipIconEnum As Integer
        infoIco = 1
        noneIco = 0
        errorIco = 3
        warningIco = 2
    End Enum
    <ComVisible(True)>
    Public Sub ShowBaloonTipInfo(strText As String, strTitle As String, Optional intShowTimeout_s As Integer = 10, Optional intBalloonTipIcon As ToolTipIconEnum = ToolTipIconEnum.infoIco, Optional strIconFullPath As String = "") Implements _clsNotifyIcon.ShowBaloonTipInfo
        Try
            If _ni Is Nothing Then _ni = New NotifyIcon
            Dim icn As Drawing.Icon
            ' The empty default path is not an existing file, so it falls back to the information
            ' icon.
            If IO.File.Exists(strIconFullPath) Then
                Try
                    icn = New Drawing.Icon(strIconFullPath)
                Catch ex As Exception
                    clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMsgBox, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
                    icn = System.Drawing.SystemIcons.Information
                End Try
            Else
                icn = System.Drawing.SystemIcons.Information
            End If
            Dim oldIcn As Drawing.Icon = _ni.Icon
            _ni.Icon = icn
            ' A replaced icon is disposed only if it is neither the system information icon nor
            ' the icon just set.
            If oldIcn IsNot Nothing AndAlso oldIcn IsNot System.Drawing.SystemIcons.Information AndAlso oldIcn IsNot icn Then oldIcn.Dispose()
            _ni.BalloonTipTitle = strTitle
            _ni.BalloonTipText = strText
            _ni.BalloonTipIcon = CType(intBalloonTipIcon, ToolTipIcon)
            _ni.Visible = True
            ' Seconds become milliseconds, so the default of 10 passes 10000.
            _ni.ShowBalloonTip(intShowTimeout_s * 1000)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMsgBox, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
        Finally

        End Try
    End Sub

    <ComVisible(True)>
    Public Interface _clsNotifyIcon
        <DispId(1)>
        <ComVisible(True)>
        Sub ShowBaloonTipInfo(strText As String, strTitle As String, Optional intShowTimeout_s As Integer = 10, Optional intBalloonTipIcon As ToolTipIconEnum = ToolTipIconEnum.infoIco, Optional strIconFullPath As String = "")
    End Interface
End Class
