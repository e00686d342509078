<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGetNumValueFromDialog
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPromt = New System.Windows.Forms.Label()
        Me.ctlNumValue = New System.Windows.Forms.NumericUpDown()
        Me.lblMinMaxValInfo = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.ctlNumValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPromt
        '
        Me.lblPromt.Location = New System.Drawing.Point(12, 12)
        Me.lblPromt.Name = "lblPromt"
        Me.lblPromt.Size = New System.Drawing.Size(360, 40)
        Me.lblPromt.TabIndex = 0
        Me.lblPromt.Text = "Bitte numerischen Wert eingeben."
        '
        'ctlNumValue
        '
        Me.ctlNumValue.Location = New System.Drawing.Point(12, 58)
        Me.ctlNumValue.Name = "ctlNumValue"
        Me.ctlNumValue.Size = New System.Drawing.Size(180, 20)
        Me.ctlNumValue.TabIndex = 1
        '
        'lblMinMaxValInfo
        '
        Me.lblMinMaxValInfo.Location = New System.Drawing.Point(12, 86)
        Me.lblMinMaxValInfo.Name = "lblMinMaxValInfo"
        Me.lblMinMaxValInfo.Size = New System.Drawing.Size(360, 20)
        Me.lblMinMaxValInfo.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(216, 116)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 25)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(297, 116)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Abbrechen"
        '
        'frmGetNumValueFromDialog
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(384, 153)
        Me.Controls.Add(Me.lblPromt)
        Me.Controls.Add(Me.ctlNumValue)
        Me.Controls.Add(Me.lblMinMaxValInfo)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGetNumValueFromDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Numerischen Wert erfassen"
        CType(Me.ctlNumValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblPromt As System.Windows.Forms.Label
    Friend WithEvents ctlNumValue As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMinMaxValInfo As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
