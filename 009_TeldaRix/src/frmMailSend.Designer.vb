<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMailSend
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
        Me.lblTo = New System.Windows.Forms.Label()
        Me.lblSubject = New System.Windows.Forms.Label()
        Me.txtAdrTo = New System.Windows.Forms.TextBox()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.txtBody = New System.Windows.Forms.TextBox()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.txtAdrCC = New System.Windows.Forms.TextBox()
        Me.lblCC = New System.Windows.Forms.Label()
        Me.lblBCC = New System.Windows.Forms.Label()
        Me.txtAdrBCC = New System.Windows.Forms.TextBox()
        Me.cbxSendCopyToMe = New System.Windows.Forms.CheckBox()
        Me.txtAttachmentFileFullPath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnAddAttachmentFromDialog = New System.Windows.Forms.Button()
        Me.cboEmailPriority = New System.Windows.Forms.ComboBox()
        Me.btnAddAdrToFromDialog = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnAddAdrBCCFromDialog = New System.Windows.Forms.Button()
        Me.btnAddAdrCCFromDialog = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTo.ForeColor = System.Drawing.Color.AliceBlue
        Me.lblTo.Location = New System.Drawing.Point(12, 16)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(31, 16)
        Me.lblTo.TabIndex = 10
        Me.lblTo.Text = "An:"
        '
        'lblSubject
        '
        Me.lblSubject.AutoSize = True
        Me.lblSubject.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSubject.ForeColor = System.Drawing.Color.AliceBlue
        Me.lblSubject.Location = New System.Drawing.Point(12, 68)
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Size = New System.Drawing.Size(59, 16)
        Me.lblSubject.TabIndex = 10
        Me.lblSubject.Text = "Betreff:"
        '
        'txtAdrTo
        '
        Me.txtAdrTo.BackColor = System.Drawing.Color.AliceBlue
        Me.txtAdrTo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAdrTo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAdrTo.Location = New System.Drawing.Point(82, 14)
        Me.txtAdrTo.Name = "txtAdrTo"
        Me.txtAdrTo.Size = New System.Drawing.Size(275, 16)
        Me.txtAdrTo.TabIndex = 11
        '
        'txtSubject
        '
        Me.txtSubject.BackColor = System.Drawing.Color.AliceBlue
        Me.txtSubject.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSubject.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSubject.Location = New System.Drawing.Point(82, 68)
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(612, 16)
        Me.txtSubject.TabIndex = 12
        '
        'txtBody
        '
        Me.txtBody.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBody.BackColor = System.Drawing.Color.AliceBlue
        Me.txtBody.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtBody.Location = New System.Drawing.Point(15, 115)
        Me.txtBody.Multiline = True
        Me.txtBody.Name = "txtBody"
        Me.txtBody.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtBody.Size = New System.Drawing.Size(781, 571)
        Me.txtBody.TabIndex = 13
        '
        'btnSend
        '
        Me.btnSend.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSend.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSend.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSend.ForeColor = System.Drawing.Color.AliceBlue
        Me.btnSend.Location = New System.Drawing.Point(699, 33)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(97, 51)
        Me.btnSend.TabIndex = 14
        Me.btnSend.Text = "Senden"
        Me.btnSend.UseVisualStyleBackColor = True
        '
        'txtAdrCC
        '
        Me.txtAdrCC.BackColor = System.Drawing.Color.AliceBlue
        Me.txtAdrCC.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAdrCC.Location = New System.Drawing.Point(82, 36)
        Me.txtAdrCC.Name = "txtAdrCC"
        Me.txtAdrCC.Size = New System.Drawing.Size(275, 16)
        Me.txtAdrCC.TabIndex = 15
        '
        'lblCC
        '
        Me.lblCC.AutoSize = True
        Me.lblCC.ForeColor = System.Drawing.Color.AliceBlue
        Me.lblCC.Location = New System.Drawing.Point(12, 36)
        Me.lblCC.Name = "lblCC"
        Me.lblCC.Size = New System.Drawing.Size(29, 16)
        Me.lblCC.TabIndex = 16
        Me.lblCC.Text = "CC:"
        '
        'lblBCC
        '
        Me.lblBCC.AutoSize = True
        Me.lblBCC.ForeColor = System.Drawing.Color.AliceBlue
        Me.lblBCC.Location = New System.Drawing.Point(402, 36)
        Me.lblBCC.Name = "lblBCC"
        Me.lblBCC.Size = New System.Drawing.Size(36, 16)
        Me.lblBCC.TabIndex = 16
        Me.lblBCC.Text = "BCC:"
        '
        'txtAdrBCC
        '
        Me.txtAdrBCC.BackColor = System.Drawing.Color.AliceBlue
        Me.txtAdrBCC.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAdrBCC.Location = New System.Drawing.Point(444, 36)
        Me.txtAdrBCC.Name = "txtAdrBCC"
        Me.txtAdrBCC.Size = New System.Drawing.Size(213, 16)
        Me.txtAdrBCC.TabIndex = 15
        '
        'cbxSendCopyToMe
        '
        Me.cbxSendCopyToMe.AutoSize = True
        Me.cbxSendCopyToMe.Location = New System.Drawing.Point(444, 13)
        Me.cbxSendCopyToMe.Name = "cbxSendCopyToMe"
        Me.cbxSendCopyToMe.Size = New System.Drawing.Size(107, 20)
        Me.cbxSendCopyToMe.TabIndex = 17
        Me.cbxSendCopyToMe.Text = "Kopie an mich"
        Me.cbxSendCopyToMe.UseVisualStyleBackColor = True
        '
        'txtAttachmentFileFullPath
        '
        Me.txtAttachmentFileFullPath.BackColor = System.Drawing.Color.AliceBlue
        Me.txtAttachmentFileFullPath.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAttachmentFileFullPath.Location = New System.Drawing.Point(82, 93)
        Me.txtAttachmentFileFullPath.Name = "txtAttachmentFileFullPath"
        Me.txtAttachmentFileFullPath.Size = New System.Drawing.Size(612, 16)
        Me.txtAttachmentFileFullPath.TabIndex = 18
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.AliceBlue
        Me.Label1.Location = New System.Drawing.Point(12, 93)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 16)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Anlage(n):"
        '
        'btnAddAttachmentFromDialog
        '
        Me.btnAddAttachmentFromDialog.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddAttachmentFromDialog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddAttachmentFromDialog.ForeColor = System.Drawing.Color.AliceBlue
        Me.btnAddAttachmentFromDialog.Location = New System.Drawing.Point(699, 92)
        Me.btnAddAttachmentFromDialog.Name = "btnAddAttachmentFromDialog"
        Me.btnAddAttachmentFromDialog.Size = New System.Drawing.Size(35, 19)
        Me.btnAddAttachmentFromDialog.TabIndex = 20
        Me.btnAddAttachmentFromDialog.Text = "···"
        Me.btnAddAttachmentFromDialog.UseVisualStyleBackColor = True
        '
        'cboEmailPriority
        '
        Me.cboEmailPriority.BackColor = System.Drawing.Color.AliceBlue
        Me.cboEmailPriority.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboEmailPriority.FormattingEnabled = True
        Me.cboEmailPriority.ItemHeight = 16
        Me.cboEmailPriority.Location = New System.Drawing.Point(699, 6)
        Me.cboEmailPriority.Margin = New System.Windows.Forms.Padding(0)
        Me.cboEmailPriority.Name = "cboEmailPriority"
        Me.cboEmailPriority.Size = New System.Drawing.Size(97, 24)
        Me.cboEmailPriority.TabIndex = 21
        '
        'btnAddAdrToFromDialog
        '
        Me.btnAddAdrToFromDialog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddAdrToFromDialog.Location = New System.Drawing.Point(361, 13)
        Me.btnAddAdrToFromDialog.Name = "btnAddAdrToFromDialog"
        Me.btnAddAdrToFromDialog.Size = New System.Drawing.Size(35, 19)
        Me.btnAddAdrToFromDialog.TabIndex = 22
        Me.btnAddAdrToFromDialog.Text = "···"
        Me.btnAddAdrToFromDialog.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.AliceBlue
        Me.Label2.Location = New System.Drawing.Point(636, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 16)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Priorität:"
        '
        'btnAddAdrBCCFromDialog
        '
        Me.btnAddAdrBCCFromDialog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddAdrBCCFromDialog.Location = New System.Drawing.Point(659, 33)
        Me.btnAddAdrBCCFromDialog.Name = "btnAddAdrBCCFromDialog"
        Me.btnAddAdrBCCFromDialog.Size = New System.Drawing.Size(35, 19)
        Me.btnAddAdrBCCFromDialog.TabIndex = 24
        Me.btnAddAdrBCCFromDialog.Text = "···"
        Me.btnAddAdrBCCFromDialog.UseVisualStyleBackColor = True
        '
        'btnAddAdrCCFromDialog
        '
        Me.btnAddAdrCCFromDialog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddAdrCCFromDialog.Location = New System.Drawing.Point(361, 35)
        Me.btnAddAdrCCFromDialog.Name = "btnAddAdrCCFromDialog"
        Me.btnAddAdrCCFromDialog.Size = New System.Drawing.Size(35, 19)
        Me.btnAddAdrCCFromDialog.TabIndex = 25
        Me.btnAddAdrCCFromDialog.Text = "···"
        Me.btnAddAdrCCFromDialog.UseVisualStyleBackColor = True
        '
        'frmMailSend
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSlateGray
        Me.ClientSize = New System.Drawing.Size(801, 693)
        Me.Controls.Add(Me.btnAddAdrCCFromDialog)
        Me.Controls.Add(Me.btnAddAdrBCCFromDialog)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnAddAdrToFromDialog)
        Me.Controls.Add(Me.cboEmailPriority)
        Me.Controls.Add(Me.btnAddAttachmentFromDialog)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtAttachmentFileFullPath)
        Me.Controls.Add(Me.cbxSendCopyToMe)
        Me.Controls.Add(Me.lblBCC)
        Me.Controls.Add(Me.lblCC)
        Me.Controls.Add(Me.txtAdrBCC)
        Me.Controls.Add(Me.txtAdrCC)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.txtBody)
        Me.Controls.Add(Me.txtSubject)
        Me.Controls.Add(Me.txtAdrTo)
        Me.Controls.Add(Me.lblSubject)
        Me.Controls.Add(Me.lblTo)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.AliceBlue
        Me.Name = "frmMailSend"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "email versenden"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents lblSubject As System.Windows.Forms.Label
    Friend WithEvents txtAdrTo As System.Windows.Forms.TextBox
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents txtBody As System.Windows.Forms.TextBox
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents txtAdrCC As System.Windows.Forms.TextBox
    Friend WithEvents lblCC As System.Windows.Forms.Label
    Friend WithEvents lblBCC As System.Windows.Forms.Label
    Friend WithEvents txtAdrBCC As System.Windows.Forms.TextBox
    Friend WithEvents cbxSendCopyToMe As System.Windows.Forms.CheckBox
    Friend WithEvents txtAttachmentFileFullPath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnAddAttachmentFromDialog As System.Windows.Forms.Button
    Friend WithEvents cboEmailPriority As System.Windows.Forms.ComboBox
    Friend WithEvents btnAddAdrToFromDialog As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnAddAdrBCCFromDialog As System.Windows.Forms.Button
    Friend WithEvents btnAddAdrCCFromDialog As System.Windows.Forms.Button
End Class
