<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGetDateDlg
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dtmPicker1 = New System.Windows.Forms.DateTimePicker()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblHeadline = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.btnNow = New System.Windows.Forms.Button()
        Me.btnTomorrow = New System.Windows.Forms.Button()
        Me.btnNextWeek = New System.Windows.Forms.Button()
        Me.btnDayAfterTomorrow = New System.Windows.Forms.Button()
        Me.btnToday = New System.Windows.Forms.Button()
        Me.lblShowDateFormatted = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'dtmPicker1
        '
        Me.dtmPicker1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtmPicker1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtmPicker1.Location = New System.Drawing.Point(32, 206)
        Me.dtmPicker1.Margin = New System.Windows.Forms.Padding(4)
        Me.dtmPicker1.Name = "dtmPicker1"
        Me.dtmPicker1.Size = New System.Drawing.Size(320, 29)
        Me.dtmPicker1.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(378, 432)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(179, 82)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(173, 432)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(179, 82)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "&Abbrechen"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblHeadline
        '
        Me.lblHeadline.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblHeadline.Location = New System.Drawing.Point(29, 39)
        Me.lblHeadline.Name = "lblHeadline"
        Me.lblHeadline.Size = New System.Drawing.Size(470, 30)
        Me.lblHeadline.TabIndex = 4
        Me.lblHeadline.Text = "---"
        Me.lblHeadline.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblInfo
        '
        Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 11.0!)
        Me.lblInfo.Location = New System.Drawing.Point(29, 81)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(470, 121)
        Me.lblInfo.TabIndex = 5
        Me.lblInfo.Text = "---"
        '
        'btnNow
        '
        Me.btnNow.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btnNow.Location = New System.Drawing.Point(378, 206)
        Me.btnNow.Name = "btnNow"
        Me.btnNow.Size = New System.Drawing.Size(179, 29)
        Me.btnNow.TabIndex = 6
        Me.btnNow.Text = "Jetzt"
        Me.btnNow.UseVisualStyleBackColor = True
        '
        'btnTomorrow
        '
        Me.btnTomorrow.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btnTomorrow.Location = New System.Drawing.Point(378, 277)
        Me.btnTomorrow.Name = "btnTomorrow"
        Me.btnTomorrow.Size = New System.Drawing.Size(179, 29)
        Me.btnTomorrow.TabIndex = 7
        Me.btnTomorrow.Text = "Morgen"
        Me.btnTomorrow.UseVisualStyleBackColor = True
        '
        'btnNextWeek
        '
        Me.btnNextWeek.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btnNextWeek.Location = New System.Drawing.Point(379, 347)
        Me.btnNextWeek.Name = "btnNextWeek"
        Me.btnNextWeek.Size = New System.Drawing.Size(179, 29)
        Me.btnNextWeek.TabIndex = 8
        Me.btnNextWeek.Text = "Nächste Woche"
        Me.btnNextWeek.UseVisualStyleBackColor = True
        '
        'btnDayAfterTomorrow
        '
        Me.btnDayAfterTomorrow.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btnDayAfterTomorrow.Location = New System.Drawing.Point(379, 312)
        Me.btnDayAfterTomorrow.Name = "btnDayAfterTomorrow"
        Me.btnDayAfterTomorrow.Size = New System.Drawing.Size(179, 29)
        Me.btnDayAfterTomorrow.TabIndex = 9
        Me.btnDayAfterTomorrow.Text = "Übermorgen"
        Me.btnDayAfterTomorrow.UseVisualStyleBackColor = True
        '
        'btnToday
        '
        Me.btnToday.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btnToday.Location = New System.Drawing.Point(378, 241)
        Me.btnToday.Name = "btnToday"
        Me.btnToday.Size = New System.Drawing.Size(179, 29)
        Me.btnToday.TabIndex = 10
        Me.btnToday.Text = "Heute"
        Me.btnToday.UseVisualStyleBackColor = True
        '
        'lblShowDateFormatted
        '
        Me.lblShowDateFormatted.Location = New System.Drawing.Point(329, 401)
        Me.lblShowDateFormatted.Name = "lblShowDateFormatted"
        Me.lblShowDateFormatted.Size = New System.Drawing.Size(228, 27)
        Me.lblShowDateFormatted.TabIndex = 11
        Me.lblShowDateFormatted.Text = "---"
        Me.lblShowDateFormatted.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmGetDateDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(570, 521)
        Me.Controls.Add(Me.lblShowDateFormatted)
        Me.Controls.Add(Me.btnToday)
        Me.Controls.Add(Me.btnDayAfterTomorrow)
        Me.Controls.Add(Me.btnNextWeek)
        Me.Controls.Add(Me.btnTomorrow)
        Me.Controls.Add(Me.btnNow)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblHeadline)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.dtmPicker1)
        Me.Font = New System.Drawing.Font("Tahoma", 11.0!)
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmGetDateDlg"
        Me.Text = "Datum / Zeit-Dialog"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents dtmPicker1 As Windows.Forms.DateTimePicker
    Friend WithEvents btnOK As Windows.Forms.Button
    Friend WithEvents btnCancel As Windows.Forms.Button
    Friend WithEvents lblHeadline As Windows.Forms.Label
    Friend WithEvents lblInfo As Windows.Forms.Label
    Friend WithEvents btnNow As Windows.Forms.Button
    Friend WithEvents btnTomorrow As Windows.Forms.Button
    Friend WithEvents btnNextWeek As Windows.Forms.Button
    Friend WithEvents btnDayAfterTomorrow As Windows.Forms.Button
    Friend WithEvents btnToday As Windows.Forms.Button
    Friend WithEvents lblShowDateFormatted As Windows.Forms.Label
End Class
