' Wraps a System.Timers.Timer that counts its Elapsed events, raises TimerElapsed with the running
' count, and stops itself after a set count or once a deadline passes; it also wraps a Stopwatch
' whose stops are logged as "name;milliseconds" lap entries. The timer properties all read and
' write the shared _T directly. After TimerClose sets _T to Nothing, StartTimer must be called to
' build a new timer before TimerEnabled, TimerAutoReset, ElapsOnlyOnce or StopTimer are used
' again.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Timers
Imports System.Diagnostics
<ComClass()>
<ComVisible(True)>
Public Class clsTimer

#Region "Timer"

    Private WithEvents _T As Timers.Timer = Nothing
    Private _dblInterval As Double
    Private _intStopAfterElapsedCount As Integer = 0
    Private _intElapsedCount As Integer = 0
    Private _dtmRunUntil As DateTime = DateTime.MaxValue
    Private _SW As New Stopwatch
    Private _StopwatchLapList As New List(Of String)

    <ComVisible(True)>
    Public Property TimerIntervall As Double
        Get
            Return _dblInterval
        End Get
        Set(value As Double)
            _dblInterval = value
        End Set
    End Property

    <ComVisible(True)>
    Public Property StopAfterElapsedCount As Integer
        Get
            Return _intStopAfterElapsedCount
        End Get
        Set(value As Integer)
            _intStopAfterElapsedCount = value
        End Set
    End Property

    <ComVisible(True)>
    Public Property RunUntil As DateTime
        Get
            Return _dtmRunUntil
        End Get
        Set(value As DateTime)
            _dtmRunUntil = value
        End Set
    End Property

    <ComVisible(True)>
    Public Property TimerEnabled() As Boolean
        Get
            Return _T.Enabled
        End Get
        Set(ByVal value As Boolean)
            _T.Enabled = value
        End Set
    End Property

    <ComVisible(True)>
    Public ReadOnly Property ElapsedCount As Integer
        Get
            Return _intElapsedCount
        End Get
    End Property

    <ComVisible(True)>
    Public Property TimerAutoReset() As Boolean
        Get
            Return _T.AutoReset
        End Get
        Set(ByVal value As Boolean)
            _T.AutoReset = value
        End Set
    End Property

    <ComVisible(True)>
    Public Property ElapsOnlyOnce() As Boolean
        Get
            Return Not _T.AutoReset
        End Get
        Set(ByVal value As Boolean)
            _T.AutoReset = Not value
        End Set
    End Property

    <ComVisible(False)>
    Private Sub _T_Elapsed(sender As Object,
                           e As ElapsedEventArgs) Handles _T.Elapsed
        ' The count goes up before the event is raised, so handlers see 1 on the first tick. With
        ' StopAfterElapsedCount = 3, the event fires with 3 and the timer is stopped right after
        ' that handler returns.
        _intElapsedCount += 1
        RaiseEvent TimerElapsed(_intElapsedCount)

        ' A limit of zero or less means no count limit; the wrap back to 1 at Integer.MaxValue
        ' happens only inside this branch.
        If _intStopAfterElapsedCount > 0 Then
            If _intElapsedCount >= _intStopAfterElapsedCount Then _T.Stop()
            If _intElapsedCount = Integer.MaxValue Then _intElapsedCount = 1
        End If
        ' RunUntil defaults to DateTime.MaxValue, so this never triggers unless set; the tick that
        ' reaches the deadline has already been raised.
        If Now >= _dtmRunUntil Then _T.Stop()

    End Sub

    Public Sub New()
        MyBase.New()

        '-Instanzieren 
        _T = New Timers.Timer

    End Sub


    <ComVisible(True)>
    Public Sub StartTimer(Optional ByVal dblTimerInterval As Double = 0.0)

        ' Recreates the timer after TimerClose, so StartTimer is the way to reuse this object.
        If _T Is Nothing Then _T = New Timers.Timer
        ' With no positive argument the stored interval is used; while none is stored the
        ' timer keeps its own interval.
        If dblTimerInterval > 0 Then _dblInterval = dblTimerInterval

        ' Timer-Intervall einstellen
        If _dblInterval > 0 Then _T.Interval = _dblInterval
        _T.Start()
    End Sub

    <ComVisible(True)>
    Public Sub StopTimer(Optional ByVal blnResetElapsedCount As Boolean = True)

        _T.Stop()
        ' Pass False to keep counting across a stop and later start.
        If blnResetElapsedCount Then _intElapsedCount = 0

    End Sub

    <ComVisible(True)>
    Public Sub TimerClose()
        _T.Close()
        _T = Nothing
    End Sub

    Public ReadOnly Property Elapsed_ms As Integer
        Get
            ' Integer.MaxValue milliseconds is about 24.8 days; beyond that -1 is returned.
            If System.Convert.ToInt64(Integer.MaxValue) >= _SW.ElapsedMilliseconds Then
                Return Convert.ToInt32(_SW.ElapsedMilliseconds)
            Else
                ' kan not be long when Maxxvalue
                Return -1
            End If
        End Get
    End Property

    Public ReadOnly Property LapListText As String
        Get
            Return clsString.ListToValueListString(_StopwatchLapList, vbNewLine, "", "")
        End Get
    End Property


    Public Event TimerElapsed(ByVal intElapsedCount As Integer)

    ''' <summary>
    ''' Start or Resume
    ''' </summary>
    Public Sub StartOrResumeStopwatch()
        _SW.Start()
    End Sub

    Public Sub RestartStopwatch()
        _SW.Restart()
    End Sub

    ''' <summary>
    ''' Reset MilliSeconds to 0
    ''' </summary>
    Public Sub ResetStopwatch()
        _SW.Reset()
        ' Only ResetStopwatch clears the laps; RestartStopwatch zeroes the time but keeps the
        ' list.
        _StopwatchLapList = New List(Of String)            ' Reset the list
    End Sub

    Public Function StopStopwatch(Optional ByRef dblElapsedSeconds As Double = -1.0,
                                  Optional ByRef intElapsedTicks As Integer = -1,
                                  Optional ByVal strLapName As String = "") As Integer
        _SW.Stop()

        ' The stopwatch is stopped, not reset, so lap times are cumulative. For example, 1500 ms
        ' gives "Lap-001;1500", and resuming for 500 ms more gives "Lap-002;2000".
        _StopwatchLapList.Add(If(Not String.IsNullOrEmpty(strLapName), strLapName, "Lap-" & (_StopwatchLapList.Count + 1).ToString("000")) & ";" & _SW.ElapsedMilliseconds.ToString)

        ' 1500 ms becomes 1.5 seconds, and this is set even when the return value is -1.
        dblElapsedSeconds = _SW.ElapsedMilliseconds / 1000.0
        If System.Convert.ToInt64(Integer.MaxValue) >= _SW.ElapsedMilliseconds Then
            ' Ticks are Stopwatch ticks and overflow Int32 far sooner than milliseconds, giving
            ' -1. When the milliseconds branch fails, intElapsedTicks keeps the caller's value.
            intElapsedTicks = If(System.Convert.ToInt64(Integer.MaxValue) >= _SW.ElapsedTicks, Convert.ToInt32(_SW.ElapsedTicks), -1)
            Return Convert.ToInt32(_SW.ElapsedMilliseconds)
        Else
            ' kan not be long when Maxxvalue
            Return -1
        End If

    End Function

#End Region

End Class
