<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_MM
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_MM))
        Me.btnGetExpDfnDlg = New System.Windows.Forms.Button()
        Me.txtExpDfnFileFullPath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnRunExport = New System.Windows.Forms.Button()
        Me.btnGetSaveAsDlg = New System.Windows.Forms.Button()
        Me.txtExpToFullPath = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblStatusInfo = New System.Windows.Forms.Label()
        Me.btnShowExpDfnFile = New System.Windows.Forms.Button()
        Me.btnShowExpResultFile = New System.Windows.Forms.Button()
        Me.btnEditExpDfnFile = New System.Windows.Forms.Button()
        Me.cbxXMLWriteMode = New System.Windows.Forms.CheckBox()
        Me.btnSetSrcDB = New System.Windows.Forms.Button()
        Me.ctlSetInitTblCrit = New System.Windows.Forms.Button()
        Me.ctlSetMgmtInfo = New System.Windows.Forms.Button()
        Me.cboExportFormat = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnGetExpDfnDlg
        '
        Me.btnGetExpDfnDlg.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGetExpDfnDlg.ForeColor = System.Drawing.Color.Navy
        Me.btnGetExpDfnDlg.Location = New System.Drawing.Point(398, 53)
        Me.btnGetExpDfnDlg.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnGetExpDfnDlg.Name = "btnGetExpDfnDlg"
        Me.btnGetExpDfnDlg.Size = New System.Drawing.Size(50, 28)
        Me.btnGetExpDfnDlg.TabIndex = 0
        Me.btnGetExpDfnDlg.Text = "..."
        Me.btnGetExpDfnDlg.UseVisualStyleBackColor = True
        '
        'txtExpDfnFileFullPath
        '
        Me.txtExpDfnFileFullPath.AllowDrop = True
        Me.txtExpDfnFileFullPath.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtExpDfnFileFullPath.ForeColor = System.Drawing.Color.Navy
        Me.txtExpDfnFileFullPath.Location = New System.Drawing.Point(14, 57)
        Me.txtExpDfnFileFullPath.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtExpDfnFileFullPath.Name = "txtExpDfnFileFullPath"
        Me.txtExpDfnFileFullPath.Size = New System.Drawing.Size(378, 22)
        Me.txtExpDfnFileFullPath.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label1.ForeColor = System.Drawing.Color.Navy
        Me.Label1.Location = New System.Drawing.Point(14, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(214, 14)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Pfad zur Export-Definition (xml-Datei):"
        '
        'btnRunExport
        '
        Me.btnRunExport.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.btnRunExport.ForeColor = System.Drawing.Color.Navy
        Me.btnRunExport.Location = New System.Drawing.Point(303, 234)
        Me.btnRunExport.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnRunExport.Name = "btnRunExport"
        Me.btnRunExport.Size = New System.Drawing.Size(145, 56)
        Me.btnRunExport.TabIndex = 2
        Me.btnRunExport.Text = "Export Starten"
        Me.btnRunExport.UseVisualStyleBackColor = True
        '
        'btnGetSaveAsDlg
        '
        Me.btnGetSaveAsDlg.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGetSaveAsDlg.ForeColor = System.Drawing.Color.Navy
        Me.btnGetSaveAsDlg.Location = New System.Drawing.Point(398, 155)
        Me.btnGetSaveAsDlg.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnGetSaveAsDlg.Name = "btnGetSaveAsDlg"
        Me.btnGetSaveAsDlg.Size = New System.Drawing.Size(50, 28)
        Me.btnGetSaveAsDlg.TabIndex = 1
        Me.btnGetSaveAsDlg.Text = "..."
        Me.btnGetSaveAsDlg.UseVisualStyleBackColor = True
        '
        'txtExpToFullPath
        '
        Me.txtExpToFullPath.AllowDrop = True
        Me.txtExpToFullPath.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtExpToFullPath.ForeColor = System.Drawing.Color.Navy
        Me.txtExpToFullPath.Location = New System.Drawing.Point(14, 159)
        Me.txtExpToFullPath.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtExpToFullPath.Name = "txtExpToFullPath"
        Me.txtExpToFullPath.Size = New System.Drawing.Size(378, 22)
        Me.txtExpToFullPath.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label2.ForeColor = System.Drawing.Color.Navy
        Me.Label2.Location = New System.Drawing.Point(14, 141)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Exportieren nach:"
        '
        'lblStatusInfo
        '
        Me.lblStatusInfo.AutoSize = True
        Me.lblStatusInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatusInfo.Location = New System.Drawing.Point(14, 293)
        Me.lblStatusInfo.Name = "lblStatusInfo"
        Me.lblStatusInfo.Size = New System.Drawing.Size(12, 15)
        Me.lblStatusInfo.TabIndex = 5
        Me.lblStatusInfo.Text = "-"
        '
        'btnShowExpDfnFile
        '
        Me.btnShowExpDfnFile.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnShowExpDfnFile.Location = New System.Drawing.Point(398, 20)
        Me.btnShowExpDfnFile.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnShowExpDfnFile.Name = "btnShowExpDfnFile"
        Me.btnShowExpDfnFile.Size = New System.Drawing.Size(50, 28)
        Me.btnShowExpDfnFile.TabIndex = 6
        Me.btnShowExpDfnFile.Text = "Show"
        Me.btnShowExpDfnFile.UseVisualStyleBackColor = True
        '
        'btnShowExpResultFile
        '
        Me.btnShowExpResultFile.Location = New System.Drawing.Point(398, 191)
        Me.btnShowExpResultFile.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnShowExpResultFile.Name = "btnShowExpResultFile"
        Me.btnShowExpResultFile.Size = New System.Drawing.Size(50, 28)
        Me.btnShowExpResultFile.TabIndex = 7
        Me.btnShowExpResultFile.Text = "Show"
        Me.btnShowExpResultFile.UseVisualStyleBackColor = True
        '
        'btnEditExpDfnFile
        '
        Me.btnEditExpDfnFile.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnEditExpDfnFile.Location = New System.Drawing.Point(398, 87)
        Me.btnEditExpDfnFile.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnEditExpDfnFile.Name = "btnEditExpDfnFile"
        Me.btnEditExpDfnFile.Size = New System.Drawing.Size(50, 28)
        Me.btnEditExpDfnFile.TabIndex = 8
        Me.btnEditExpDfnFile.Text = "Edit"
        Me.btnEditExpDfnFile.UseVisualStyleBackColor = True
        '
        'cbxXMLWriteMode
        '
        Me.cbxXMLWriteMode.AutoSize = True
        Me.cbxXMLWriteMode.Checked = True
        Me.cbxXMLWriteMode.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxXMLWriteMode.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxXMLWriteMode.Location = New System.Drawing.Point(14, 238)
        Me.cbxXMLWriteMode.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cbxXMLWriteMode.Name = "cbxXMLWriteMode"
        Me.cbxXMLWriteMode.Size = New System.Drawing.Size(183, 18)
        Me.cbxXMLWriteMode.TabIndex = 9
        Me.cbxXMLWriteMode.Text = "XML mit Schema-Information"
        Me.cbxXMLWriteMode.UseVisualStyleBackColor = True
        '
        'btnSetSrcDB
        '
        Me.btnSetSrcDB.Location = New System.Drawing.Point(14, 344)
        Me.btnSetSrcDB.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnSetSrcDB.Name = "btnSetSrcDB"
        Me.btnSetSrcDB.Size = New System.Drawing.Size(145, 28)
        Me.btnSetSrcDB.TabIndex = 10
        Me.btnSetSrcDB.Text = "Quell-DB setzen"
        Me.btnSetSrcDB.UseVisualStyleBackColor = True
        '
        'ctlSetInitTblCrit
        '
        Me.ctlSetInitTblCrit.Location = New System.Drawing.Point(159, 344)
        Me.ctlSetInitTblCrit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ctlSetInitTblCrit.Name = "ctlSetInitTblCrit"
        Me.ctlSetInitTblCrit.Size = New System.Drawing.Size(145, 28)
        Me.ctlSetInitTblCrit.TabIndex = 10
        Me.ctlSetInitTblCrit.Text = "Init-Table Crit. setzen"
        Me.ctlSetInitTblCrit.UseVisualStyleBackColor = True
        '
        'ctlSetMgmtInfo
        '
        Me.ctlSetMgmtInfo.Location = New System.Drawing.Point(303, 344)
        Me.ctlSetMgmtInfo.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ctlSetMgmtInfo.Name = "ctlSetMgmtInfo"
        Me.ctlSetMgmtInfo.Size = New System.Drawing.Size(145, 28)
        Me.ctlSetMgmtInfo.TabIndex = 10
        Me.ctlSetMgmtInfo.Text = "Mgmt-Info setzen"
        Me.ctlSetMgmtInfo.UseVisualStyleBackColor = True
        '
        'cboExportFormat
        '
        Me.cboExportFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboExportFormat.FormattingEnabled = True
        Me.cboExportFormat.Location = New System.Drawing.Point(14, 207)
        Me.cboExportFormat.Name = "cboExportFormat"
        Me.cboExportFormat.Size = New System.Drawing.Size(121, 24)
        Me.cboExportFormat.TabIndex = 11
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label3.ForeColor = System.Drawing.Color.Navy
        Me.Label3.Location = New System.Drawing.Point(14, 189)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 14)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Export-Format:"
        '
        'frm_MM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 385)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cboExportFormat)
        Me.Controls.Add(Me.ctlSetMgmtInfo)
        Me.Controls.Add(Me.ctlSetInitTblCrit)
        Me.Controls.Add(Me.btnSetSrcDB)
        Me.Controls.Add(Me.cbxXMLWriteMode)
        Me.Controls.Add(Me.btnEditExpDfnFile)
        Me.Controls.Add(Me.btnShowExpResultFile)
        Me.Controls.Add(Me.btnShowExpDfnFile)
        Me.Controls.Add(Me.lblStatusInfo)
        Me.Controls.Add(Me.btnRunExport)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtExpToFullPath)
        Me.Controls.Add(Me.btnGetSaveAsDlg)
        Me.Controls.Add(Me.txtExpDfnFileFullPath)
        Me.Controls.Add(Me.btnGetExpDfnDlg)
        Me.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frm_MM"
        Me.Text = "IXLARO-Exporter"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnGetExpDfnDlg As System.Windows.Forms.Button
    Friend WithEvents txtExpDfnFileFullPath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnRunExport As System.Windows.Forms.Button
    Friend WithEvents btnGetSaveAsDlg As System.Windows.Forms.Button
    Friend WithEvents txtExpToFullPath As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblStatusInfo As System.Windows.Forms.Label
    Friend WithEvents btnShowExpDfnFile As System.Windows.Forms.Button
    Friend WithEvents btnShowExpResultFile As System.Windows.Forms.Button
    Friend WithEvents btnEditExpDfnFile As System.Windows.Forms.Button
    Friend WithEvents cbxXMLWriteMode As System.Windows.Forms.CheckBox
    Friend WithEvents btnSetSrcDB As System.Windows.Forms.Button
    Friend WithEvents ctlSetInitTblCrit As System.Windows.Forms.Button
    Friend WithEvents ctlSetMgmtInfo As System.Windows.Forms.Button
    Friend WithEvents cboExportFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label

End Class
