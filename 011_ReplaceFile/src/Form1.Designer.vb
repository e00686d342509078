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
        Me.btnReplace = New System.Windows.Forms.Button
        Me.txtFileToReplaceFullPath = New System.Windows.Forms.TextBox
        Me.txtReplaceByFileFullPath = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cbxSilent = New System.Windows.Forms.CheckBox
        Me.btnGetFileToReplace = New System.Windows.Forms.Button
        Me.btnGetReplaceByFile = New System.Windows.Forms.Button
        Me.txtTimeout = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnReplace
        '
        Me.btnReplace.ForeColor = System.Drawing.Color.Navy
        Me.btnReplace.Location = New System.Drawing.Point(246, 107)
        Me.btnReplace.Name = "btnReplace"
        Me.btnReplace.Size = New System.Drawing.Size(145, 35)
        Me.btnReplace.TabIndex = 0
        Me.btnReplace.Text = "Datei Ersetzen"
        Me.btnReplace.UseVisualStyleBackColor = True
        '
        'txtFileToReplaceFullPath
        '
        Me.txtFileToReplaceFullPath.ForeColor = System.Drawing.Color.Navy
        Me.txtFileToReplaceFullPath.Location = New System.Drawing.Point(14, 26)
        Me.txtFileToReplaceFullPath.Name = "txtFileToReplaceFullPath"
        Me.txtFileToReplaceFullPath.Size = New System.Drawing.Size(340, 22)
        Me.txtFileToReplaceFullPath.TabIndex = 1
        '
        'txtReplaceByFileFullPath
        '
        Me.txtReplaceByFileFullPath.ForeColor = System.Drawing.Color.Navy
        Me.txtReplaceByFileFullPath.Location = New System.Drawing.Point(14, 69)
        Me.txtReplaceByFileFullPath.Name = "txtReplaceByFileFullPath"
        Me.txtReplaceByFileFullPath.Size = New System.Drawing.Size(340, 22)
        Me.txtReplaceByFileFullPath.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Lavender
        Me.Label1.Location = New System.Drawing.Point(10, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 14)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "alte Datei"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Lavender
        Me.Label2.Location = New System.Drawing.Point(10, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(149, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "ersetzen mit (neue Datei)"
        '
        'cbxSilent
        '
        Me.cbxSilent.AutoSize = True
        Me.cbxSilent.ForeColor = System.Drawing.Color.Lavender
        Me.cbxSilent.Location = New System.Drawing.Point(14, 139)
        Me.cbxSilent.Name = "cbxSilent"
        Me.cbxSilent.Size = New System.Drawing.Size(192, 18)
        Me.cbxSilent.TabIndex = 3
        Me.cbxSilent.Text = "keine Fehlermeldungen zeigen"
        Me.cbxSilent.UseVisualStyleBackColor = True
        '
        'btnGetFileToReplace
        '
        Me.btnGetFileToReplace.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGetFileToReplace.ForeColor = System.Drawing.Color.Navy
        Me.btnGetFileToReplace.Location = New System.Drawing.Point(362, 26)
        Me.btnGetFileToReplace.Name = "btnGetFileToReplace"
        Me.btnGetFileToReplace.Size = New System.Drawing.Size(29, 21)
        Me.btnGetFileToReplace.TabIndex = 4
        Me.btnGetFileToReplace.Text = "..."
        Me.btnGetFileToReplace.UseVisualStyleBackColor = True
        '
        'btnGetReplaceByFile
        '
        Me.btnGetReplaceByFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGetReplaceByFile.ForeColor = System.Drawing.Color.Navy
        Me.btnGetReplaceByFile.Location = New System.Drawing.Point(362, 69)
        Me.btnGetReplaceByFile.Name = "btnGetReplaceByFile"
        Me.btnGetReplaceByFile.Size = New System.Drawing.Size(29, 21)
        Me.btnGetReplaceByFile.TabIndex = 4
        Me.btnGetReplaceByFile.Text = "..."
        Me.btnGetReplaceByFile.UseVisualStyleBackColor = True
        '
        'txtTimeout
        '
        Me.txtTimeout.ForeColor = System.Drawing.Color.Navy
        Me.txtTimeout.Location = New System.Drawing.Point(14, 111)
        Me.txtTimeout.Name = "txtTimeout"
        Me.txtTimeout.Size = New System.Drawing.Size(40, 22)
        Me.txtTimeout.TabIndex = 1
        Me.txtTimeout.Text = "60"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Lavender
        Me.Label3.Location = New System.Drawing.Point(58, 114)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(62, 14)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "s Timeout"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.SteelBlue
        Me.ClientSize = New System.Drawing.Size(411, 172)
        Me.Controls.Add(Me.btnGetReplaceByFile)
        Me.Controls.Add(Me.btnGetFileToReplace)
        Me.Controls.Add(Me.cbxSilent)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtTimeout)
        Me.Controls.Add(Me.txtReplaceByFileFullPath)
        Me.Controls.Add(Me.txtFileToReplaceFullPath)
        Me.Controls.Add(Me.btnReplace)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Datei ersetzen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnReplace As System.Windows.Forms.Button
    Friend WithEvents txtFileToReplaceFullPath As System.Windows.Forms.TextBox
    Friend WithEvents txtReplaceByFileFullPath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbxSilent As System.Windows.Forms.CheckBox
    Friend WithEvents btnGetFileToReplace As System.Windows.Forms.Button
    Friend WithEvents btnGetReplaceByFile As System.Windows.Forms.Button
    Friend WithEvents txtTimeout As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label

End Class
