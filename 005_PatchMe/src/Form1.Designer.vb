<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.txtProxyUser = New System.Windows.Forms.TextBox()
        Me.txtProxyPWD = New System.Windows.Forms.TextBox()
        Me.cboProxyMode = New System.Windows.Forms.ComboBox()
        Me.btnStartPatch = New System.Windows.Forms.Button()
        Me.txtDestVersion = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtProxyHost = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtProxyPort = New System.Windows.Forms.TextBox()
        Me.pgbFiles = New System.Windows.Forms.ProgressBar()
        Me.lblProgressInfo = New System.Windows.Forms.Label()
        Me.pbxOK = New System.Windows.Forms.PictureBox()
        Me.btnQuit = New System.Windows.Forms.Button()
        Me.txtPatchWebBaseDir = New System.Windows.Forms.TextBox()
        Me.btnShowMore = New System.Windows.Forms.Button()
        Me.lblPatchWebBaseDir = New System.Windows.Forms.Label()
        CType(Me.pbxOK, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtProxyUser
        '
        Me.txtProxyUser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyUser.Location = New System.Drawing.Point(14, 241)
        Me.txtProxyUser.Name = "txtProxyUser"
        Me.txtProxyUser.Size = New System.Drawing.Size(116, 22)
        Me.txtProxyUser.TabIndex = 3
        '
        'txtProxyPWD
        '
        Me.txtProxyPWD.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyPWD.Location = New System.Drawing.Point(138, 241)
        Me.txtProxyPWD.Name = "txtProxyPWD"
        Me.txtProxyPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtProxyPWD.Size = New System.Drawing.Size(116, 22)
        Me.txtProxyPWD.TabIndex = 4
        '
        'cboProxyMode
        '
        Me.cboProxyMode.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboProxyMode.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboProxyMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProxyMode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboProxyMode.FormattingEnabled = True
        Me.cboProxyMode.Items.AddRange(New Object() {"0-kein Proxy", "1-Automatisch aus IE", "2-Manuelle Konfiguration"})
        Me.cboProxyMode.Location = New System.Drawing.Point(14, 197)
        Me.cboProxyMode.Name = "cboProxyMode"
        Me.cboProxyMode.Size = New System.Drawing.Size(240, 22)
        Me.cboProxyMode.TabIndex = 2
        '
        'btnStartPatch
        '
        Me.btnStartPatch.Location = New System.Drawing.Point(183, 28)
        Me.btnStartPatch.Name = "btnStartPatch"
        Me.btnStartPatch.Size = New System.Drawing.Size(141, 25)
        Me.btnStartPatch.TabIndex = 0
        Me.btnStartPatch.Text = "&Patch starten"
        Me.btnStartPatch.UseVisualStyleBackColor = True
        '
        'txtDestVersion
        '
        Me.txtDestVersion.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDestVersion.Location = New System.Drawing.Point(14, 31)
        Me.txtDestVersion.Name = "txtDestVersion"
        Me.txtDestVersion.Size = New System.Drawing.Size(135, 22)
        Me.txtDestVersion.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Lavender
        Me.Label1.Location = New System.Drawing.Point(10, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(126, 14)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Ziel-Version (optional)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Lavender
        Me.Label2.Location = New System.Drawing.Point(10, 180)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 14)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Proxy-Modus"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Lavender
        Me.Label3.Location = New System.Drawing.Point(10, 266)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(32, 14)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Host"
        '
        'txtProxyHost
        '
        Me.txtProxyHost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyHost.Location = New System.Drawing.Point(14, 284)
        Me.txtProxyHost.Name = "txtProxyHost"
        Me.txtProxyHost.Size = New System.Drawing.Size(116, 22)
        Me.txtProxyHost.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.Lavender
        Me.Label4.Location = New System.Drawing.Point(10, 223)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(31, 14)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "User"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.Color.Lavender
        Me.Label5.Location = New System.Drawing.Point(134, 223)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(61, 14)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Kennwort"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.Lavender
        Me.Label6.Location = New System.Drawing.Point(134, 266)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(30, 14)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Port"
        '
        'txtProxyPort
        '
        Me.txtProxyPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyPort.Location = New System.Drawing.Point(138, 284)
        Me.txtProxyPort.Name = "txtProxyPort"
        Me.txtProxyPort.Size = New System.Drawing.Size(56, 22)
        Me.txtProxyPort.TabIndex = 6
        '
        'pgbFiles
        '
        Me.pgbFiles.Location = New System.Drawing.Point(14, 57)
        Me.pgbFiles.Name = "pgbFiles"
        Me.pgbFiles.Size = New System.Drawing.Size(310, 25)
        Me.pgbFiles.Step = 1
        Me.pgbFiles.TabIndex = 14
        Me.pgbFiles.Visible = False
        '
        'lblProgressInfo
        '
        Me.lblProgressInfo.AutoSize = True
        Me.lblProgressInfo.ForeColor = System.Drawing.Color.Lavender
        Me.lblProgressInfo.Location = New System.Drawing.Point(12, 85)
        Me.lblProgressInfo.Name = "lblProgressInfo"
        Me.lblProgressInfo.Size = New System.Drawing.Size(11, 14)
        Me.lblProgressInfo.TabIndex = 15
        Me.lblProgressInfo.Text = "-"
        '
        'pbxOK
        '
        Me.pbxOK.Image = Global.PatchMe.My.Resources.Resources._32
        Me.pbxOK.InitialImage = Nothing
        Me.pbxOK.Location = New System.Drawing.Point(292, 85)
        Me.pbxOK.Name = "pbxOK"
        Me.pbxOK.Size = New System.Drawing.Size(32, 30)
        Me.pbxOK.TabIndex = 16
        Me.pbxOK.TabStop = False
        Me.pbxOK.Visible = False
        '
        'btnQuit
        '
        Me.btnQuit.Location = New System.Drawing.Point(183, 120)
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.Size = New System.Drawing.Size(141, 25)
        Me.btnQuit.TabIndex = 17
        Me.btnQuit.Text = "&Beenden"
        Me.btnQuit.UseVisualStyleBackColor = True
        Me.btnQuit.Visible = False
        '
        'txtPatchWebBaseDir
        '
        Me.txtPatchWebBaseDir.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPatchWebBaseDir.Location = New System.Drawing.Point(12, 357)
        Me.txtPatchWebBaseDir.Name = "txtPatchWebBaseDir"
        Me.txtPatchWebBaseDir.Size = New System.Drawing.Size(312, 22)
        Me.txtPatchWebBaseDir.TabIndex = 8
        Me.txtPatchWebBaseDir.Visible = False
        '
        'btnShowMore
        '
        Me.btnShowMore.Location = New System.Drawing.Point(12, 328)
        Me.btnShowMore.Name = "btnShowMore"
        Me.btnShowMore.Size = New System.Drawing.Size(85, 25)
        Me.btnShowMore.TabIndex = 7
        Me.btnShowMore.Text = "Erweitert..."
        Me.btnShowMore.UseVisualStyleBackColor = True
        '
        'lblPatchWebBaseDir
        '
        Me.lblPatchWebBaseDir.AutoSize = True
        Me.lblPatchWebBaseDir.ForeColor = System.Drawing.Color.Lavender
        Me.lblPatchWebBaseDir.Location = New System.Drawing.Point(109, 339)
        Me.lblPatchWebBaseDir.Name = "lblPatchWebBaseDir"
        Me.lblPatchWebBaseDir.Size = New System.Drawing.Size(144, 14)
        Me.lblPatchWebBaseDir.TabIndex = 7
        Me.lblPatchWebBaseDir.Text = "Patch Web-Basis-Adresse"
        Me.lblPatchWebBaseDir.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.SteelBlue
        Me.ClientSize = New System.Drawing.Size(337, 389)
        Me.Controls.Add(Me.btnShowMore)
        Me.Controls.Add(Me.btnQuit)
        Me.Controls.Add(Me.pbxOK)
        Me.Controls.Add(Me.lblProgressInfo)
        Me.Controls.Add(Me.pgbFiles)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtProxyPort)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtPatchWebBaseDir)
        Me.Controls.Add(Me.txtProxyHost)
        Me.Controls.Add(Me.lblPatchWebBaseDir)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtDestVersion)
        Me.Controls.Add(Me.btnStartPatch)
        Me.Controls.Add(Me.cboProxyMode)
        Me.Controls.Add(Me.txtProxyPWD)
        Me.Controls.Add(Me.txtProxyUser)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Patch Update"
        CType(Me.pbxOK, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtProxyUser As System.Windows.Forms.TextBox
    Friend WithEvents txtProxyPWD As System.Windows.Forms.TextBox
    Friend WithEvents cboProxyMode As System.Windows.Forms.ComboBox
    Friend WithEvents btnStartPatch As System.Windows.Forms.Button
    Friend WithEvents txtDestVersion As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtProxyHost As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents pgbFiles As System.Windows.Forms.ProgressBar
    Friend WithEvents lblProgressInfo As System.Windows.Forms.Label
    Friend WithEvents pbxOK As System.Windows.Forms.PictureBox
    Friend WithEvents btnQuit As System.Windows.Forms.Button
    Friend WithEvents txtPatchWebBaseDir As System.Windows.Forms.TextBox
    Friend WithEvents btnShowMore As System.Windows.Forms.Button
    Friend WithEvents lblPatchWebBaseDir As System.Windows.Forms.Label

End Class
