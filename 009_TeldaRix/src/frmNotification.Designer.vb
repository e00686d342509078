<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNotification
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me.lblNotificationHeadline = New System.Windows.Forms.Label()
        Me.lblNotificationMessage = New System.Windows.Forms.Label()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.InZwischenablageKopierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblNotificationHeadline
        '
        Me.lblNotificationHeadline.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNotificationHeadline.BackColor = System.Drawing.Color.Cornsilk
        Me.lblNotificationHeadline.Font = New System.Drawing.Font("Comic Sans MS", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotificationHeadline.ForeColor = System.Drawing.Color.Navy
        Me.lblNotificationHeadline.Location = New System.Drawing.Point(12, 12)
        Me.lblNotificationHeadline.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblNotificationHeadline.Name = "lblNotificationHeadline"
        Me.lblNotificationHeadline.Size = New System.Drawing.Size(343, 22)
        Me.lblNotificationHeadline.TabIndex = 3
        Me.lblNotificationHeadline.Text = "---"
        '
        'lblNotificationMessage
        '
        Me.lblNotificationMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNotificationMessage.BackColor = System.Drawing.Color.Cornsilk
        Me.lblNotificationMessage.Font = New System.Drawing.Font("Comic Sans MS", 9.0!)
        Me.lblNotificationMessage.ForeColor = System.Drawing.Color.Navy
        Me.lblNotificationMessage.Location = New System.Drawing.Point(12, 44)
        Me.lblNotificationMessage.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblNotificationMessage.Name = "lblNotificationMessage"
        Me.lblNotificationMessage.Size = New System.Drawing.Size(343, 53)
        Me.lblNotificationMessage.TabIndex = 2
        Me.lblNotificationMessage.Text = "---"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InZwischenablageKopierenToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(222, 26)
        '
        'InZwischenablageKopierenToolStripMenuItem
        '
        Me.InZwischenablageKopierenToolStripMenuItem.Name = "InZwischenablageKopierenToolStripMenuItem"
        Me.InZwischenablageKopierenToolStripMenuItem.Size = New System.Drawing.Size(221, 22)
        Me.InZwischenablageKopierenToolStripMenuItem.Text = "In Zwischenablage kopieren"
        '
        'frmNotification
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(367, 106)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.lblNotificationHeadline)
        Me.Controls.Add(Me.lblNotificationMessage)
        Me.Font = New System.Drawing.Font("Comic Sans MS", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ForeColor = System.Drawing.Color.DimGray
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmNotification"
        Me.ShowInTaskbar = False
        Me.Text = "Info..."
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblNotificationHeadline As Label
    Friend WithEvents lblNotificationMessage As Label
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents InZwischenablageKopierenToolStripMenuItem As ToolStripMenuItem
End Class
