''' <summary>
''' Shows a progress window with two independently driven bars, a headline, an info text and an
''' optional cancel button. Callers either push values through SetValue1/SetValue2 and
''' PerformStep1/PerformStep2, or start a back-and-forth animation with AnimateBar1/AnimateBar2. For
''' an animation, a System.Timers.Timer ticks on a worker thread, and each tick marshals a SetValue
''' call onto the form's thread through a stored delegate. Init1 configures the first bar and shows
''' the form, while Init2 only configures the second bar. CloseForm stops both timers before
''' closing, and the cancel button sets a flag and raises CancelButtonPressed without closing
''' anything.
''' </summary>
<ComClass()> _
Public Class frmProgressBar

#Region "Fields"

    ''' <summary>
    ''' Declared WithEvents so that assigning a new timer rewires the Elapsed handler and assigning
    ''' Nothing detaches it; Elapsed runs off the UI thread.
    ''' </summary>
    Private WithEvents _pgb1Timer As System.Timers.Timer = Nothing
    Private WithEvents _pgb2Timer As System.Timers.Timer = Nothing

    ''' <summary>
    ''' Either 1 or -1; the tick handlers flip it at the bar's bounds to make the animation bounce.
    ''' </summary>
    Private _pgb1TimerAnimDirection As Integer = 1
    Private _pgb2TimerAnimDirection As Integer = 1

    ''' <summary>
    ''' Read only in SetValue1/SetValue2, so the form closes only when a value goes through those
    ''' methods and lands exactly on Maximum.
    ''' </summary>
    Private _AutoCloseOnMaximumReached1 As Boolean = False
    Private _AutoCloseOnMaximumReached2 As Boolean = False

    ''' <summary>
    ''' Set only by the cancel click and never reset here, so it remains True for the rest of the
    ''' form's life.
    ''' </summary>
    Private _CancelIndicator As Boolean = False

#End Region

#Region "Events"

    Public Event CancelButtonPressed()

#End Region

#Region "GUI-Properties"

    Public ReadOnly Property CancelIndicator() As Boolean
        Get
            Return _CancelIndicator
        End Get
    End Property

    Public Property InfoText() As String
        Get
            Return lblInfoText.Text
        End Get
        Set(ByVal Value As String)
            lblInfoText.Text = Value
        End Set
    End Property

    Public Property HeadlineText() As String
        Get
            Return lblHeadlineText.Text
        End Get
        Set(ByVal Value As String)
            lblHeadlineText.Text = Value
        End Set
    End Property

    Public Property AutoCloseOnMaximumReached1() As Boolean
        Get
            Return _AutoCloseOnMaximumReached1
        End Get
        Set(ByVal Value As Boolean)
            _AutoCloseOnMaximumReached1 = Value
        End Set
    End Property

    Public Property AutoCloseOnMaximumReached2() As Boolean
        Get
            Return _AutoCloseOnMaximumReached2
        End Get
        Set(ByVal Value As Boolean)
            _AutoCloseOnMaximumReached2 = Value
        End Set
    End Property

#End Region

#Region "Public Init/GUI-Control-Methods (COM-sichtbar)"

    ''' <summary>
    ''' All bar and label settings are applied before ShowForm, so the form appears already
    ''' configured; the intShowFormMode value is passed straight through to clsToolsDiv.ShowForm.
    ''' </summary>
    Public Overloads Sub Init1(Optional ByVal intMin As Integer = 0, _
                Optional ByVal intMax As Integer = 100, _
                Optional ByVal intStep As Integer = 1, _
                Optional ByVal strHeadlineText As String = "", _
                Optional ByVal strInfoText As String = "", _
                Optional ByVal blnShowCancelButton As Boolean = False, _
                Optional ByVal intShowFormMode As clsEnums.ShowFormMode = clsEnums.ShowFormMode.show)

        pgb1.Visible = True

        pgb1.Minimum = intMin
        pgb1.Maximum = intMax
        pgb1.Step = intStep

        lblHeadlineText.Text = strHeadlineText
        lblInfoText.Text = strInfoText

        btnCancel.Visible = blnShowCancelButton

        clsToolsDiv.ShowForm(Me, intShowFormMode)

    End Sub

    ''' <summary>
    ''' Does not show the form; Init1 or another show call is still needed.
    ''' </summary>
    Public Overloads Sub Init2(Optional ByVal intMin As Integer = 0, _
                Optional ByVal intMax As Integer = 100, _
                Optional ByVal intStep As Integer = 1)

        pgb2.Visible = True

        pgb2.Minimum = intMin
        pgb2.Maximum = intMax
        pgb2.Step = intStep

    End Sub

    ''' <summary>
    ''' The timers are stopped and detached before Close, so no further tick tries to Invoke on a
    ''' form that is closing.
    ''' </summary>
    Public Sub CloseForm()
        Try
            If Not _pgb1Timer Is Nothing Then
                _pgb1Timer.Stop()
                _pgb1Timer = Nothing
            End If

            If Not _pgb2Timer Is Nothing Then
                _pgb2Timer.Stop()
                _pgb2Timer = Nothing
            End If

            Me.Close()

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
        End Try
    End Sub

#End Region

#Region "ProgressBar-Methods (COM-sichtbar)"
    ''' <summary>
    ''' Clamping keeps ProgressBar.Value from throwing on out-of-range input: with 0–100, 150
    ''' becomes Min(Max(150,0),100) = 100 and -5 becomes 0. Because an overshoot clamps to Maximum,
    ''' it also triggers auto-close. An empty info text leaves the previous label text in place.
    ''' </summary>
    Public Overloads Sub SetValue1(ByVal intValue As Integer, Optional ByVal strValueInfoText As String = "")

        intValue = Math.Max(intValue, pgb1.Minimum)
        intValue = Math.Min(intValue, pgb1.Maximum)

        pgb1.Value = intValue

        If strValueInfoText.Length > 0 Then
            lblValueInfoText1.Text = strValueInfoText
        End If

        If _AutoCloseOnMaximumReached1 Then
            If pgb1.Value = pgb1.Maximum Then
                Me.CloseForm()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any previous timer is stopped and disposed, and the range is forced to 0–100 whatever Init1
    ''' set. The delegate has to be bound before Start because the tick handler invokes it.
    ''' </summary>
    Public Overloads Sub AnimateBar1(Optional ByVal intStepTimerIntervall As Integer = 100)
        Try
            SetValue1Var = New SetValue1Dlg(AddressOf SetValue1)
            If Not _pgb1Timer Is Nothing Then
                _pgb1Timer.Stop()
                _pgb1Timer.Dispose()
            End If
            _pgb1Timer = New System.Timers.Timer
            pgb1.Minimum = 0
            pgb1.Maximum = 100
            pgb1.Value = 1
            _pgb1Timer.Interval = intStepTimerIntervall
            _pgb1Timer.Start()

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
        End Try
    End Sub

    Public Overloads Sub SetValue2(ByVal intValue As Integer, Optional ByVal strValueInfoText As String = "")

        intValue = Math.Max(intValue, pgb2.Minimum)
        intValue = Math.Min(intValue, pgb2.Maximum)

        pgb2.Value = intValue

        If strValueInfoText.Length > 0 Then
            lblValueInfoText2.Text = strValueInfoText
        End If

        If _AutoCloseOnMaximumReached2 Then
            If pgb2.Value = pgb2.Maximum Then
                Me.CloseForm()
            End If
        End If
    End Sub

    Public Overloads Sub AnimateBar2(Optional ByVal intStepTimerIntervall As Integer = 200)
        Try
            SetValue2Var = New SetValue1Dlg(AddressOf SetValue2)
            If Not _pgb2Timer Is Nothing Then
                _pgb2Timer.Stop()
                _pgb2Timer.Dispose()
            End If
            _pgb2Timer = New System.Timers.Timer
            pgb2.Minimum = 0
            pgb2.Maximum = 100
            pgb2.Value = 1
            _pgb2Timer.Interval = intStepTimerIntervall
            _pgb2Timer.Start()

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
        End Try
    End Sub

    ''' <summary>
    ''' Goes around SetValue1, so it never updates the value label and never triggers auto-close.
    ''' </summary>
    Public Sub PerformStep1()
        pgb1.PerformStep()
    End Sub

    Public Sub PerformStep2()
        pgb2.PerformStep()
    End Sub

#End Region

#Region "General Public"

    ''' <summary>
    ''' An empty caption keeps the button's current text.
    ''' </summary>
    Public Sub ShowCancelButton(ByVal blnShow As Boolean, Optional ByVal strButtonText As String = "")
        btnCancel.Visible = blnShow
        If strButtonText.Length > 0 Then
            btnCancel.Text = strButtonText
        End If
    End Sub

#End Region

#Region "General Private"

    ''' <summary>
    ''' The flag is set before the event is raised, so handlers that read CancelIndicator already
    ''' see True.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        _CancelIndicator = True

        RaiseEvent CancelButtonPressed()

    End Sub
#End Region

#Region "ProgressBar-TimerEvent, Methods used for Animation (COM-sichtbar)"

    ''' <summary>
    ''' The signature matches SetValue1/SetValue2, which lets Control.Invoke call them with two
    ''' arguments.
    ''' </summary>
    Public Delegate Sub SetValue1Dlg(ByVal intValue As Integer, ByVal strValueInfoText As String)
    Dim SetValue1Var As SetValue1Dlg

    Public Delegate Sub SetValue2Dlg(ByVal intValue As Integer, ByVal strValueInfoText As String)
    Dim SetValue2Var As SetValue1Dlg

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub _pgb1timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) _
                Handles _pgb1Timer.Elapsed
        Try
            ' Bounce trace: at 100 the direction becomes -1 and the next value is 99; at 0 it
            ' becomes 1 and the next value is 1. A fresh animation starts at 1 going up, so it
            ' goes 2, 3, …
            If pgb1.Value <= pgb1.Minimum Then
                _pgb1TimerAnimDirection = 1
            ElseIf pgb1.Value >= pgb1.Maximum Then
                _pgb1TimerAnimDirection = -1
            End If

            Dim intValue As Integer = pgb1.Value + (1 * _pgb1TimerAnimDirection)
            ' Invoke blocks this worker thread until SetValue1 has run on the form's thread. If
            ' AutoCloseOnMaximumReached1 is set, the animation closes the form the first time it
            ' reaches 100.
            Me.Invoke(SetValue1Var, intValue, intValue.ToString)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Works like the first bar's tick handler, with its own direction field and a default interval
    ''' of 200 ms. Any exception from a tick is discarded.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub _pgb2Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) _
                Handles _pgb2Timer.Elapsed
        Try
            If pgb2.Value <= pgb2.Minimum Then
                _pgb2TimerAnimDirection = 1
            ElseIf pgb2.Value >= pgb2.Maximum Then
                _pgb2TimerAnimDirection = -1
            End If

            Dim intValue As Integer = pgb2.Value + (1 * _pgb2TimerAnimDirection)
            Me.Invoke(SetValue2Var, intValue, intValue.ToString)

        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
