<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgressBar
    Inherits System.Windows.Forms.Form


    'frmProgressBar overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pgb1 = New System.Windows.Forms.ProgressBar()
        Me.lblHeadlineText = New System.Windows.Forms.Label()
        Me.lblInfoText = New System.Windows.Forms.Label()
        Me.lblValueInfoText1 = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pgb2 = New System.Windows.Forms.ProgressBar()
        Me.lblValueInfoText2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'pgb1
        '
        Me.pgb1.Location = New System.Drawing.Point(12, 106)
        Me.pgb1.Name = "pgb1"
        Me.pgb1.Size = New System.Drawing.Size(355, 12)
        Me.pgb1.Step = 1
        Me.pgb1.TabIndex = 0
        '
        'lblHeadlineText
        '
        Me.lblHeadlineText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeadlineText.Location = New System.Drawing.Point(12, 9)
        Me.lblHeadlineText.Name = "lblHeadlineText"
        Me.lblHeadlineText.Size = New System.Drawing.Size(355, 19)
        Me.lblHeadlineText.TabIndex = 1
        Me.lblHeadlineText.Text = "---"
        '
        'lblInfoText
        '
        Me.lblInfoText.Location = New System.Drawing.Point(12, 28)
        Me.lblInfoText.Name = "lblInfoText"
        Me.lblInfoText.Size = New System.Drawing.Size(355, 40)
        Me.lblInfoText.TabIndex = 2
        Me.lblInfoText.Text = "---" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "---" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "---"
        '
        'lblValueInfoText1
        '
        Me.lblValueInfoText1.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblValueInfoText1.Location = New System.Drawing.Point(12, 124)
        Me.lblValueInfoText1.Name = "lblValueInfoText1"
        Me.lblValueInfoText1.Size = New System.Drawing.Size(245, 14)
        Me.lblValueInfoText1.TabIndex = 3
        Me.lblValueInfoText1.Text = "---"
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(263, 124)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(104, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Abbrechen"
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.Visible = False
        '
        'pgb2
        '
        Me.pgb2.Location = New System.Drawing.Point(12, 72)
        Me.pgb2.Name = "pgb2"
        Me.pgb2.Size = New System.Drawing.Size(355, 12)
        Me.pgb2.Step = 1
        Me.pgb2.TabIndex = 5
        Me.pgb2.Visible = False
        '
        'lblValueInfoText2
        '
        Me.lblValueInfoText2.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblValueInfoText2.Location = New System.Drawing.Point(12, 87)
        Me.lblValueInfoText2.Name = "lblValueInfoText2"
        Me.lblValueInfoText2.Size = New System.Drawing.Size(245, 14)
        Me.lblValueInfoText2.TabIndex = 6
        Me.lblValueInfoText2.Text = "---"
        '
        'frmProgressBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(381, 152)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblValueInfoText2)
        Me.Controls.Add(Me.pgb2)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblValueInfoText1)
        Me.Controls.Add(Me.lblInfoText)
        Me.Controls.Add(Me.lblHeadlineText)
        Me.Controls.Add(Me.pgb1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Name = "frmProgressBar"
        Me.Text = "Fortschritts-Anzeige"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pgb1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblHeadlineText As System.Windows.Forms.Label
    Friend WithEvents lblInfoText As System.Windows.Forms.Label
    Friend WithEvents lblValueInfoText1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pgb2 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblValueInfoText2 As System.Windows.Forms.Label
End Class
