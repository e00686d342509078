<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPRIVABEX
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.WB = New System.Windows.Forms.WebBrowser()
        Me.btnRezToWebForm = New System.Windows.Forms.Button()
        Me.btnInit = New System.Windows.Forms.Button()
        Me.dgvRezList = New System.Windows.Forms.DataGridView()
        Me.btnWebFormAnalyze = New System.Windows.Forms.Button()
        Me.lblRezInfoShow = New System.Windows.Forms.Label()
        Me.btnRunEmailCmd = New System.Windows.Forms.Button()
        Me.lblLicOnName = New System.Windows.Forms.Label()
        Me.btnNavigate = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnNavigateFileUpload = New System.Windows.Forms.Button()
        Me.btnPatToWebForm = New System.Windows.Forms.Button()
        CType(Me.dgvRezList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WB
        '
        Me.WB.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WB.Location = New System.Drawing.Point(349, 81)
        Me.WB.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WB.Name = "WB"
        Me.WB.Size = New System.Drawing.Size(894, 725)
        Me.WB.TabIndex = 0
        '
        'btnRezToWebForm
        '
        Me.btnRezToWebForm.BackColor = System.Drawing.Color.Bisque
        Me.btnRezToWebForm.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRezToWebForm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRezToWebForm.ForeColor = System.Drawing.Color.Navy
        Me.btnRezToWebForm.Location = New System.Drawing.Point(203, 81)
        Me.btnRezToWebForm.Name = "btnRezToWebForm"
        Me.btnRezToWebForm.Size = New System.Drawing.Size(140, 44)
        Me.btnRezToWebForm.TabIndex = 2
        Me.btnRezToWebForm.Text = "Formular ausfüllen (Rezept)"
        Me.btnRezToWebForm.UseVisualStyleBackColor = False
        '
        'btnInit
        '
        Me.btnInit.BackColor = System.Drawing.Color.Bisque
        Me.btnInit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInit.ForeColor = System.Drawing.Color.Navy
        Me.btnInit.Location = New System.Drawing.Point(4, 45)
        Me.btnInit.Name = "btnInit"
        Me.btnInit.Size = New System.Drawing.Size(140, 30)
        Me.btnInit.TabIndex = 3
        Me.btnInit.Text = "start"
        Me.btnInit.UseVisualStyleBackColor = False
        '
        'dgvRezList
        '
        Me.dgvRezList.AllowUserToAddRows = False
        Me.dgvRezList.AllowUserToOrderColumns = True
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.dgvRezList.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvRezList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dgvRezList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvRezList.Location = New System.Drawing.Point(4, 181)
        Me.dgvRezList.Name = "dgvRezList"
        Me.dgvRezList.RowHeadersWidth = 20
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.Navy
        Me.dgvRezList.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvRezList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvRezList.Size = New System.Drawing.Size(339, 625)
        Me.dgvRezList.TabIndex = 4
        '
        'btnWebFormAnalyze
        '
        Me.btnWebFormAnalyze.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnWebFormAnalyze.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnWebFormAnalyze.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnWebFormAnalyze.ForeColor = System.Drawing.Color.Navy
        Me.btnWebFormAnalyze.Location = New System.Drawing.Point(1130, 7)
        Me.btnWebFormAnalyze.Name = "btnWebFormAnalyze"
        Me.btnWebFormAnalyze.Size = New System.Drawing.Size(103, 23)
        Me.btnWebFormAnalyze.TabIndex = 5
        Me.btnWebFormAnalyze.Text = "web-form-analyse"
        Me.btnWebFormAnalyze.UseVisualStyleBackColor = True
        '
        'lblRezInfoShow
        '
        Me.lblRezInfoShow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRezInfoShow.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRezInfoShow.ForeColor = System.Drawing.Color.Navy
        Me.lblRezInfoShow.Location = New System.Drawing.Point(349, 9)
        Me.lblRezInfoShow.Name = "lblRezInfoShow"
        Me.lblRezInfoShow.Size = New System.Drawing.Size(775, 66)
        Me.lblRezInfoShow.TabIndex = 7
        Me.lblRezInfoShow.Text = "---"
        '
        'btnRunEmailCmd
        '
        Me.btnRunEmailCmd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRunEmailCmd.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRunEmailCmd.ForeColor = System.Drawing.Color.Navy
        Me.btnRunEmailCmd.Location = New System.Drawing.Point(4, 7)
        Me.btnRunEmailCmd.Name = "btnRunEmailCmd"
        Me.btnRunEmailCmd.Size = New System.Drawing.Size(112, 23)
        Me.btnRunEmailCmd.TabIndex = 8
        Me.btnRunEmailCmd.Text = "email-Command"
        Me.btnRunEmailCmd.UseVisualStyleBackColor = True
        '
        'lblLicOnName
        '
        Me.lblLicOnName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicOnName.ForeColor = System.Drawing.Color.Navy
        Me.lblLicOnName.Location = New System.Drawing.Point(122, 7)
        Me.lblLicOnName.Name = "lblLicOnName"
        Me.lblLicOnName.Size = New System.Drawing.Size(221, 35)
        Me.lblLicOnName.TabIndex = 7
        Me.lblLicOnName.Text = "---"
        '
        'btnNavigate
        '
        Me.btnNavigate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNavigate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNavigate.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNavigate.ForeColor = System.Drawing.Color.Navy
        Me.btnNavigate.Location = New System.Drawing.Point(1130, 36)
        Me.btnNavigate.Name = "btnNavigate"
        Me.btnNavigate.Size = New System.Drawing.Size(103, 23)
        Me.btnNavigate.TabIndex = 5
        Me.btnNavigate.Text = "navigate..."
        Me.btnNavigate.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Bisque
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.Navy
        Me.Button1.Location = New System.Drawing.Point(4, 81)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(140, 44)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "xml-Datei erzeugen"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Navy
        Me.Label1.Location = New System.Drawing.Point(158, 99)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "oder"
        '
        'btnNavigateFileUpload
        '
        Me.btnNavigateFileUpload.BackColor = System.Drawing.Color.Bisque
        Me.btnNavigateFileUpload.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNavigateFileUpload.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNavigateFileUpload.ForeColor = System.Drawing.Color.Navy
        Me.btnNavigateFileUpload.Location = New System.Drawing.Point(4, 131)
        Me.btnNavigateFileUpload.Name = "btnNavigateFileUpload"
        Me.btnNavigateFileUpload.Size = New System.Drawing.Size(140, 44)
        Me.btnNavigateFileUpload.TabIndex = 10
        Me.btnNavigateFileUpload.Text = "Datei Upload"
        Me.btnNavigateFileUpload.UseVisualStyleBackColor = False
        '
        'btnPatToWebForm
        '
        Me.btnPatToWebForm.BackColor = System.Drawing.Color.Bisque
        Me.btnPatToWebForm.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPatToWebForm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPatToWebForm.ForeColor = System.Drawing.Color.Navy
        Me.btnPatToWebForm.Location = New System.Drawing.Point(203, 131)
        Me.btnPatToWebForm.Name = "btnPatToWebForm"
        Me.btnPatToWebForm.Size = New System.Drawing.Size(140, 44)
        Me.btnPatToWebForm.TabIndex = 11
        Me.btnPatToWebForm.Text = "Formular ausfüllen (Patient)"
        Me.btnPatToWebForm.UseVisualStyleBackColor = False
        '
        'frmPRIVABEX
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1245, 808)
        Me.Controls.Add(Me.btnPatToWebForm)
        Me.Controls.Add(Me.btnNavigateFileUpload)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnRunEmailCmd)
        Me.Controls.Add(Me.lblLicOnName)
        Me.Controls.Add(Me.lblRezInfoShow)
        Me.Controls.Add(Me.btnNavigate)
        Me.Controls.Add(Me.btnWebFormAnalyze)
        Me.Controls.Add(Me.dgvRezList)
        Me.Controls.Add(Me.btnInit)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.btnRezToWebForm)
        Me.Controls.Add(Me.WB)
        Me.Name = "frmPRIVABEX"
        Me.Text = "PRIVABEX-Register"
        CType(Me.dgvRezList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents WB As WebBrowser
    Friend WithEvents btnRezToWebForm As Button
    Friend WithEvents btnInit As Button
    Friend WithEvents dgvRezList As DataGridView
    Friend WithEvents btnWebFormAnalyze As Button
    Friend WithEvents lblRezInfoShow As Label
    Friend WithEvents btnRunEmailCmd As Button
    Friend WithEvents lblLicOnName As Label
    Friend WithEvents btnNavigate As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents btnNavigateFileUpload As Button
    Friend WithEvents btnPatToWebForm As Button
End Class
