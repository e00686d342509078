''' <summary>
''' Modal date-and-time picker dialog that hands the chosen value back to the caller through RetVal.
''' The caller sets the format, default and bounds before showing it; each setter stores the value
''' and pushes it straight to the picker control. OK copies the picker value into RetVal, while
''' Cancel leaves RetVal unchanged. The quick-pick buttons go through SetValue, so values outside
''' MinVal/MaxVal are refused with a message. The label under the picker shows the value with or
''' without its time part.
''' </summary>
<ComClass()>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class frmGetDateDlg

#Region "Properties : Composition"

    ''' <summary>
    ''' The default is kept only in the field and reaches the picker in OnLoad.
    ''' </summary>
    Private _DateTimeFormat As String = clsDateTime.GetDateFormatString(clsDateTime.DateTimeFormatEnum.DateWithTimeOnMinuteGerman, False)
    Public Property DateTimeFormat As String
        Get
            Return _DateTimeFormat
        End Get
        Set(value As String)
            _DateTimeFormat = value
            ' Changing the format at runtime takes effect immediately, not only on the next load.
            Me.dtmPicker1.CustomFormat = Me._DateTimeFormat
        End Set
    End Property

    Private _RetVal As Date
    Public Property RetVal As Date
        Get
            Return _RetVal
        End Get
        Set(value As Date)
            _RetVal = value
        End Set
    End Property

    Private _DftVal As Date = Today
    Public Property DftVal As Date
        Get
            Return _DftVal
        End Get
        Set(value As Date)
            _DftVal = value
            ' The picker rejects a value outside its current MinDate/MaxDate, so set the bounds
            ' before the default.
            dtmPicker1.Value = _DftVal
        End Set
    End Property

    Private _MinVal As Date = Date.MinValue
    Public Property MinVal As Date
        Get
            Return _MinVal
        End Get
        Set(value As Date)
            _MinVal = value
            dtmPicker1.MinDate = _MinVal
        End Set
    End Property

    Private _MaxVal As Date = Date.MaxValue
    Public Property MaxVal As Date
        Get
            Return _MaxVal
        End Get
        Set(value As Date)
            _MaxVal = value
            dtmPicker1.MaxDate = _MaxVal
        End Set
    End Property


#End Region

#Region "Event handlers : OK / Cancel"

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' RetVal is written only here, so after Cancel it still holds whatever value it had
        ' before.
        Me.RetVal = Me.dtmPicker1.Value
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
#End Region

#Region "Form : Overloads Public Function / Sub"

    Public Overloads Function SetValue(dtmValue As DateTime, Optional blnShowMinMaxRuleMsg As Boolean = True) As Boolean

        ' Both bounds are inclusive and compare the full time. With MaxVal 31 Jan 00:00, a value
        ' of 31 Jan 12:00 is refused.
        If dtmValue >= Me.MinVal AndAlso dtmValue <= Me.MaxVal Then
            dtmPicker1.Value = dtmValue
            Return True
        Else
            If blnShowMinMaxRuleMsg Then
                MsgBox("Das Datum muss innerhalb der Min/Max-Werte liegen." + vbCrLf + vbCrLf +
                       Me.MinVal.ToString() + " / " + Me.MaxVal.ToString())
            End If
            Return False
        End If

    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        ' This runs before MyBase.OnLoad, so the picker has its format before the Load event
        ' handlers run.
        dtmPicker1.CustomFormat = Me._DateTimeFormat
        MyBase.OnLoad(e)
    End Sub

#End Region

#Region "String format"

    Private Sub btnNow_Click(sender As Object, e As EventArgs) Handles btnNow.Click
        ' Each quick button ignores the result of SetValue, so the picker keeps its old value when
        ' the new one is out of range.
        SetValue(clsDateTime.GetDateTimeOnMinute(True))
    End Sub

    Private Sub btnTomorrow_Click(sender As Object, e As EventArgs) Handles btnTomorrow.Click
        SetValue(Today.AddDays(1))
    End Sub

    Private Sub btnDayAfterTomorrow_Click(sender As Object, e As EventArgs) Handles btnDayAfterTomorrow.Click
        SetValue(Today.AddDays(2))
    End Sub

    Private Sub btnNextWeek_Click(sender As Object, e As EventArgs) Handles btnNextWeek.Click
        SetValue(Today.AddDays(7))
    End Sub

    Private Sub btnToday_Click(sender As Object, e As EventArgs) Handles btnToday.Click
        SetValue(Today)
    End Sub

    Private Sub dtmPicker1_ValueChanged(sender As Object, e As EventArgs) Handles dtmPicker1.ValueChanged
        ' Today always has a midnight time of day, so this test checks for midnight. 14:30 shows
        ' as "(14:30:00)".
        If Me.dtmPicker1.Value.TimeOfDay = Today.TimeOfDay Then
            Me.lblShowDateFormatted.Text = dtmPicker1.Value.ToString("ddd. dd.MM.yyyy")
        Else
            Me.lblShowDateFormatted.Text = dtmPicker1.Value.ToString("ddd. dd.MM.yyyy (HH:mm:ss)")
        End If
    End Sub

#End Region

End Class
