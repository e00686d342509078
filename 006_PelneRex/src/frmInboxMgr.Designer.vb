<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInboxMgr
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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tpInboxDir = New System.Windows.Forms.TabPage()
        Me.btnInboxCollectTimer = New System.Windows.Forms.Button()
        Me.lblImportPrepareInfo = New System.Windows.Forms.Label()
        Me.lblEventInfoShow = New System.Windows.Forms.Label()
        Me.btnRefreshInboxFiles = New System.Windows.Forms.Button()
        Me.btnShowInboxFileInIE = New System.Windows.Forms.Button()
        Me.btnShowSettings = New System.Windows.Forms.Button()
        Me.btnSave2DBSelectedFile = New System.Windows.Forms.Button()
        Me.pnlSettings = New System.Windows.Forms.Panel()
        Me.cbxShowDebugForms = New System.Windows.Forms.CheckBox()
        Me.cboDBSysID = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnSelectInboxDir = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtInboxDir = New System.Windows.Forms.TextBox()
        Me.cboSenderExtSysID = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnImportPrepareSelectedFile = New System.Windows.Forms.Button()
        Me.dgvInboxFiles = New System.Windows.Forms.DataGridView()
        Me.tpTools = New System.Windows.Forms.TabPage()
        Me.btnOpenInboxDir = New System.Windows.Forms.Button()
        Me.btnDeleteDTransValOnNotExistRecords = New System.Windows.Forms.Button()
        Me.btnEditDTransVal = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.tpInboxDir.SuspendLayout()
        Me.pnlSettings.SuspendLayout()
        CType(Me.dgvInboxFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpTools.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tpInboxDir)
        Me.TabControl1.Controls.Add(Me.tpTools)
        Me.TabControl1.Location = New System.Drawing.Point(3, 3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(927, 646)
        Me.TabControl1.TabIndex = 0
        '
        'tpInboxDir
        '
        Me.tpInboxDir.Controls.Add(Me.btnInboxCollectTimer)
        Me.tpInboxDir.Controls.Add(Me.lblImportPrepareInfo)
        Me.tpInboxDir.Controls.Add(Me.lblEventInfoShow)
        Me.tpInboxDir.Controls.Add(Me.btnRefreshInboxFiles)
        Me.tpInboxDir.Controls.Add(Me.btnShowInboxFileInIE)
        Me.tpInboxDir.Controls.Add(Me.btnShowSettings)
        Me.tpInboxDir.Controls.Add(Me.btnSave2DBSelectedFile)
        Me.tpInboxDir.Controls.Add(Me.pnlSettings)
        Me.tpInboxDir.Controls.Add(Me.cboSenderExtSysID)
        Me.tpInboxDir.Controls.Add(Me.Label3)
        Me.tpInboxDir.Controls.Add(Me.btnImportPrepareSelectedFile)
        Me.tpInboxDir.Controls.Add(Me.dgvInboxFiles)
        Me.tpInboxDir.Location = New System.Drawing.Point(4, 23)
        Me.tpInboxDir.Name = "tpInboxDir"
        Me.tpInboxDir.Padding = New System.Windows.Forms.Padding(3)
        Me.tpInboxDir.Size = New System.Drawing.Size(919, 619)
        Me.tpInboxDir.TabIndex = 0
        Me.tpInboxDir.Text = "Inbox-Verzeichnis"
        Me.tpInboxDir.UseVisualStyleBackColor = True
        '
        'btnInboxCollectTimer
        '
        Me.btnInboxCollectTimer.BackColor = System.Drawing.Color.Transparent
        Me.btnInboxCollectTimer.Location = New System.Drawing.Point(769, 507)
        Me.btnInboxCollectTimer.Name = "btnInboxCollectTimer"
        Me.btnInboxCollectTimer.Size = New System.Drawing.Size(132, 61)
        Me.btnInboxCollectTimer.TabIndex = 11
        Me.btnInboxCollectTimer.Text = "Inbox-Collect-Timer"
        Me.btnInboxCollectTimer.UseVisualStyleBackColor = False
        '
        'lblImportPrepareInfo
        '
        Me.lblImportPrepareInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblImportPrepareInfo.Location = New System.Drawing.Point(770, 103)
        Me.lblImportPrepareInfo.Name = "lblImportPrepareInfo"
        Me.lblImportPrepareInfo.Size = New System.Drawing.Size(131, 43)
        Me.lblImportPrepareInfo.TabIndex = 4
        Me.lblImportPrepareInfo.Text = "---"
        '
        'lblEventInfoShow
        '
        Me.lblEventInfoShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEventInfoShow.Location = New System.Drawing.Point(766, 225)
        Me.lblEventInfoShow.Name = "lblEventInfoShow"
        Me.lblEventInfoShow.Size = New System.Drawing.Size(144, 76)
        Me.lblEventInfoShow.TabIndex = 6
        Me.lblEventInfoShow.Text = "---"
        '
        'btnRefreshInboxFiles
        '
        Me.btnRefreshInboxFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRefreshInboxFiles.Location = New System.Drawing.Point(768, 419)
        Me.btnRefreshInboxFiles.Name = "btnRefreshInboxFiles"
        Me.btnRefreshInboxFiles.Size = New System.Drawing.Size(134, 36)
        Me.btnRefreshInboxFiles.TabIndex = 7
        Me.btnRefreshInboxFiles.Text = "Liste aktualisieren"
        Me.btnRefreshInboxFiles.UseVisualStyleBackColor = True
        '
        'btnShowInboxFileInIE
        '
        Me.btnShowInboxFileInIE.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnShowInboxFileInIE.Location = New System.Drawing.Point(768, 461)
        Me.btnShowInboxFileInIE.Name = "btnShowInboxFileInIE"
        Me.btnShowInboxFileInIE.Size = New System.Drawing.Size(134, 36)
        Me.btnShowInboxFileInIE.TabIndex = 8
        Me.btnShowInboxFileInIE.Text = "Im Browser anzeigen..."
        Me.btnShowInboxFileInIE.UseVisualStyleBackColor = True
        '
        'btnShowSettings
        '
        Me.btnShowSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnShowSettings.Location = New System.Drawing.Point(769, 574)
        Me.btnShowSettings.Name = "btnShowSettings"
        Me.btnShowSettings.Size = New System.Drawing.Size(132, 36)
        Me.btnShowSettings.TabIndex = 9
        Me.btnShowSettings.Text = "Einstellungen..."
        Me.btnShowSettings.UseVisualStyleBackColor = True
        '
        'btnSave2DBSelectedFile
        '
        Me.btnSave2DBSelectedFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave2DBSelectedFile.Enabled = False
        Me.btnSave2DBSelectedFile.Location = New System.Drawing.Point(768, 150)
        Me.btnSave2DBSelectedFile.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnSave2DBSelectedFile.Name = "btnSave2DBSelectedFile"
        Me.btnSave2DBSelectedFile.Size = New System.Drawing.Size(134, 62)
        Me.btnSave2DBSelectedFile.TabIndex = 5
        Me.btnSave2DBSelectedFile.Text = "2. Einlesen durchführen"
        Me.btnSave2DBSelectedFile.UseVisualStyleBackColor = True
        '
        'pnlSettings
        '
        Me.pnlSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlSettings.Controls.Add(Me.cbxShowDebugForms)
        Me.pnlSettings.Controls.Add(Me.cboDBSysID)
        Me.pnlSettings.Controls.Add(Me.Label5)
        Me.pnlSettings.Controls.Add(Me.btnSelectInboxDir)
        Me.pnlSettings.Controls.Add(Me.Label1)
        Me.pnlSettings.Controls.Add(Me.txtInboxDir)
        Me.pnlSettings.Location = New System.Drawing.Point(3, 546)
        Me.pnlSettings.Name = "pnlSettings"
        Me.pnlSettings.Size = New System.Drawing.Size(758, 66)
        Me.pnlSettings.TabIndex = 10
        Me.pnlSettings.Visible = False
        '
        'cbxShowDebugForms
        '
        Me.cbxShowDebugForms.AutoSize = True
        Me.cbxShowDebugForms.Location = New System.Drawing.Point(624, 38)
        Me.cbxShowDebugForms.Name = "cbxShowDebugForms"
        Me.cbxShowDebugForms.Size = New System.Drawing.Size(133, 18)
        Me.cbxShowDebugForms.TabIndex = 7
        Me.cbxShowDebugForms.Text = "Show Debug-Forms"
        Me.cbxShowDebugForms.UseVisualStyleBackColor = True
        '
        'cboDBSysID
        '
        Me.cboDBSysID.FormattingEnabled = True
        Me.cboDBSysID.Location = New System.Drawing.Point(124, 36)
        Me.cboDBSysID.Name = "cboDBSysID"
        Me.cboDBSysID.Size = New System.Drawing.Size(107, 22)
        Me.cboDBSysID.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 39)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(70, 14)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "DB-System:"
        '
        'btnSelectInboxDir
        '
        Me.btnSelectInboxDir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectInboxDir.Location = New System.Drawing.Point(717, 6)
        Me.btnSelectInboxDir.Name = "btnSelectInboxDir"
        Me.btnSelectInboxDir.Size = New System.Drawing.Size(30, 22)
        Me.btnSelectInboxDir.TabIndex = 2
        Me.btnSelectInboxDir.Text = "..."
        Me.btnSelectInboxDir.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Inbox-Verzeichnis:"
        '
        'txtInboxDir
        '
        Me.txtInboxDir.Location = New System.Drawing.Point(124, 6)
        Me.txtInboxDir.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtInboxDir.Name = "txtInboxDir"
        Me.txtInboxDir.Size = New System.Drawing.Size(587, 22)
        Me.txtInboxDir.TabIndex = 1
        '
        'cboSenderExtSysID
        '
        Me.cboSenderExtSysID.DropDownWidth = 250
        Me.cboSenderExtSysID.FormattingEnabled = True
        Me.cboSenderExtSysID.Location = New System.Drawing.Point(127, 8)
        Me.cboSenderExtSysID.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cboSenderExtSysID.Name = "cboSenderExtSysID"
        Me.cboSenderExtSysID.Size = New System.Drawing.Size(266, 22)
        Me.cboSenderExtSysID.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 14)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Absender:"
        '
        'btnImportPrepareSelectedFile
        '
        Me.btnImportPrepareSelectedFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportPrepareSelectedFile.Location = New System.Drawing.Point(768, 38)
        Me.btnImportPrepareSelectedFile.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnImportPrepareSelectedFile.Name = "btnImportPrepareSelectedFile"
        Me.btnImportPrepareSelectedFile.Size = New System.Drawing.Size(134, 62)
        Me.btnImportPrepareSelectedFile.TabIndex = 3
        Me.btnImportPrepareSelectedFile.Text = "1. Einlesen vorbereiten"
        Me.btnImportPrepareSelectedFile.UseVisualStyleBackColor = True
        '
        'dgvInboxFiles
        '
        Me.dgvInboxFiles.AllowUserToAddRows = False
        Me.dgvInboxFiles.AllowUserToDeleteRows = False
        Me.dgvInboxFiles.AllowUserToOrderColumns = True
        Me.dgvInboxFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvInboxFiles.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvInboxFiles.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvInboxFiles.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvInboxFiles.EnableHeadersVisualStyles = False
        Me.dgvInboxFiles.Location = New System.Drawing.Point(15, 38)
        Me.dgvInboxFiles.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.dgvInboxFiles.MultiSelect = False
        Me.dgvInboxFiles.Name = "dgvInboxFiles"
        Me.dgvInboxFiles.ReadOnly = True
        Me.dgvInboxFiles.RowHeadersVisible = False
        Me.dgvInboxFiles.RowHeadersWidth = 10
        Me.dgvInboxFiles.RowTemplate.Height = 20
        Me.dgvInboxFiles.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvInboxFiles.Size = New System.Drawing.Size(746, 506)
        Me.dgvInboxFiles.TabIndex = 2
        '
        'tpTools
        '
        Me.tpTools.Controls.Add(Me.btnOpenInboxDir)
        Me.tpTools.Controls.Add(Me.btnDeleteDTransValOnNotExistRecords)
        Me.tpTools.Controls.Add(Me.btnEditDTransVal)
        Me.tpTools.Location = New System.Drawing.Point(4, 23)
        Me.tpTools.Name = "tpTools"
        Me.tpTools.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTools.Size = New System.Drawing.Size(919, 619)
        Me.tpTools.TabIndex = 1
        Me.tpTools.Text = "Tools"
        Me.tpTools.UseVisualStyleBackColor = True
        '
        'btnOpenInboxDir
        '
        Me.btnOpenInboxDir.Location = New System.Drawing.Point(19, 211)
        Me.btnOpenInboxDir.Name = "btnOpenInboxDir"
        Me.btnOpenInboxDir.Size = New System.Drawing.Size(174, 85)
        Me.btnOpenInboxDir.TabIndex = 2
        Me.btnOpenInboxDir.Text = "Inbox-Verzeichnis öffnen"
        Me.btnOpenInboxDir.UseVisualStyleBackColor = True
        '
        'btnDeleteDTransValOnNotExistRecords
        '
        Me.btnDeleteDTransValOnNotExistRecords.Location = New System.Drawing.Point(19, 120)
        Me.btnDeleteDTransValOnNotExistRecords.Name = "btnDeleteDTransValOnNotExistRecords"
        Me.btnDeleteDTransValOnNotExistRecords.Size = New System.Drawing.Size(174, 85)
        Me.btnDeleteDTransValOnNotExistRecords.TabIndex = 1
        Me.btnDeleteDTransValOnNotExistRecords.Text = "Verwaiste Übersetzungs-Datensätze löschen"
        Me.btnDeleteDTransValOnNotExistRecords.UseVisualStyleBackColor = True
        '
        'btnEditDTransVal
        '
        Me.btnEditDTransVal.Location = New System.Drawing.Point(19, 21)
        Me.btnEditDTransVal.Name = "btnEditDTransVal"
        Me.btnEditDTransVal.Size = New System.Drawing.Size(174, 93)
        Me.btnEditDTransVal.TabIndex = 0
        Me.btnEditDTransVal.Text = "Übersetzungstabelle bearbeiten..." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(für Admin und Support!)"
        Me.btnEditDTransVal.UseVisualStyleBackColor = True
        '
        'frmInboxMgr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(934, 650)
        Me.Controls.Add(Me.TabControl1)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmInboxMgr"
        Me.Text = "Inbox-Manager"
        Me.TabControl1.ResumeLayout(False)
        Me.tpInboxDir.ResumeLayout(False)
        Me.tpInboxDir.PerformLayout()
        Me.pnlSettings.ResumeLayout(False)
        Me.pnlSettings.PerformLayout()
        CType(Me.dgvInboxFiles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpTools.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tpInboxDir As System.Windows.Forms.TabPage
    Friend WithEvents btnShowSettings As System.Windows.Forms.Button
    Friend WithEvents btnSave2DBSelectedFile As System.Windows.Forms.Button
    Friend WithEvents pnlSettings As System.Windows.Forms.Panel
    Friend WithEvents cbxShowDebugForms As System.Windows.Forms.CheckBox
    Friend WithEvents cboDBSysID As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnSelectInboxDir As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtInboxDir As System.Windows.Forms.TextBox
    Friend WithEvents cboSenderExtSysID As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnImportPrepareSelectedFile As System.Windows.Forms.Button
    Friend WithEvents dgvInboxFiles As System.Windows.Forms.DataGridView
    Friend WithEvents tpTools As System.Windows.Forms.TabPage
    Friend WithEvents btnShowInboxFileInIE As System.Windows.Forms.Button
    Friend WithEvents btnEditDTransVal As System.Windows.Forms.Button
    Friend WithEvents btnDeleteDTransValOnNotExistRecords As System.Windows.Forms.Button
    Friend WithEvents btnOpenInboxDir As System.Windows.Forms.Button
    Friend WithEvents btnRefreshInboxFiles As System.Windows.Forms.Button
    Friend WithEvents lblEventInfoShow As System.Windows.Forms.Label
    Friend WithEvents lblImportPrepareInfo As System.Windows.Forms.Label
    Friend WithEvents btnInboxCollectTimer As System.Windows.Forms.Button
End Class
