<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lblStatusInfo = New System.Windows.Forms.Label()
        Me.txtPwd = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BGWorker = New System.ComponentModel.BackgroundWorker()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.txtDBFullPath = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnSelectFile = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboJetFormat = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(421, 88)
        Me.Button1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(224, 109)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Start Compact / Repair"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'lblStatusInfo
        '
        Me.lblStatusInfo.Location = New System.Drawing.Point(38, 285)
        Me.lblStatusInfo.Name = "lblStatusInfo"
        Me.lblStatusInfo.Size = New System.Drawing.Size(607, 28)
        Me.lblStatusInfo.TabIndex = 1
        Me.lblStatusInfo.Text = "---"
        Me.lblStatusInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPwd
        '
        Me.txtPwd.Location = New System.Drawing.Point(173, 138)
        Me.txtPwd.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtPwd.Name = "txtPwd"
        Me.txtPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPwd.Size = New System.Drawing.Size(241, 26)
        Me.txtPwd.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(34, 142)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(131, 22)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "DB-Password:"
        '
        'BGWorker
        '
        Me.BGWorker.WorkerReportsProgress = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(38, 245)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(607, 28)
        Me.ProgressBar1.TabIndex = 4
        '
        'txtDBFullPath
        '
        Me.txtDBFullPath.AllowDrop = True
        Me.txtDBFullPath.Location = New System.Drawing.Point(38, 54)
        Me.txtDBFullPath.Name = "txtDBFullPath"
        Me.txtDBFullPath.Size = New System.Drawing.Size(606, 26)
        Me.txtDBFullPath.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.Gray
        Me.Label7.Location = New System.Drawing.Point(34, 83)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(227, 18)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "(drag and drop file from explorer)"
        '
        'btnSelectFile
        '
        Me.btnSelectFile.Location = New System.Drawing.Point(653, 53)
        Me.btnSelectFile.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnSelectFile.Name = "btnSelectFile"
        Me.btnSelectFile.Size = New System.Drawing.Size(65, 29)
        Me.btnSelectFile.TabIndex = 11
        Me.btnSelectFile.Text = "..."
        Me.btnSelectFile.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSelectFile.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(34, 33)
        Me.Label2.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(256, 18)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Access-DB to be compacted/repaired:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(34, 175)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(131, 22)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "DB-Format: "
        '
        'cboJetFormat
        '
        Me.cboJetFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboJetFormat.FormattingEnabled = True
        Me.cboJetFormat.Location = New System.Drawing.Point(173, 171)
        Me.cboJetFormat.Name = "cboJetFormat"
        Me.cboJetFormat.Size = New System.Drawing.Size(241, 26)
        Me.cboJetFormat.TabIndex = 15
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(733, 362)
        Me.Controls.Add(Me.cboJetFormat)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.btnSelectFile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDBFullPath)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtPwd)
        Me.Controls.Add(Me.lblStatusInfo)
        Me.Controls.Add(Me.Button1)
        Me.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblStatusInfo As System.Windows.Forms.Label
    Friend WithEvents txtPwd As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BGWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents txtDBFullPath As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btnSelectFile As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboJetFormat As System.Windows.Forms.ComboBox

End Class
