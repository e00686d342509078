<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGetValueFromDialogButtons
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
        Me.btnChoose0 = New System.Windows.Forms.Button()
        Me.btnChoose1 = New System.Windows.Forms.Button()
        Me.btnChoose2 = New System.Windows.Forms.Button()
        Me.btnChoose3 = New System.Windows.Forms.Button()
        Me.btnChoose4 = New System.Windows.Forms.Button()
        Me.txtInfoText = New System.Windows.Forms.TextBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnChoose0
        '
        Me.btnChoose0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChoose0.Location = New System.Drawing.Point(17, 86)
        Me.btnChoose0.Margin = New System.Windows.Forms.Padding(4)
        Me.btnChoose0.Name = "btnChoose0"
        Me.btnChoose0.Size = New System.Drawing.Size(809, 84)
        Me.btnChoose0.TabIndex = 0
        Me.btnChoose0.Text = "Auswahl-0" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "--" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "--" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "--"
        Me.btnChoose0.UseVisualStyleBackColor = True
        '
        'btnChoose1
        '
        Me.btnChoose1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChoose1.Location = New System.Drawing.Point(17, 177)
        Me.btnChoose1.Margin = New System.Windows.Forms.Padding(4)
        Me.btnChoose1.Name = "btnChoose1"
        Me.btnChoose1.Size = New System.Drawing.Size(809, 84)
        Me.btnChoose1.TabIndex = 1
        Me.btnChoose1.Text = "Auswahl-1"
        Me.btnChoose1.UseVisualStyleBackColor = True
        '
        'btnChoose2
        '
        Me.btnChoose2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChoose2.Location = New System.Drawing.Point(17, 268)
        Me.btnChoose2.Margin = New System.Windows.Forms.Padding(4)
        Me.btnChoose2.Name = "btnChoose2"
        Me.btnChoose2.Size = New System.Drawing.Size(809, 84)
        Me.btnChoose2.TabIndex = 2
        Me.btnChoose2.Text = "Auswahl-2"
        Me.btnChoose2.UseVisualStyleBackColor = True
        '
        'btnChoose3
        '
        Me.btnChoose3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChoose3.Location = New System.Drawing.Point(17, 359)
        Me.btnChoose3.Margin = New System.Windows.Forms.Padding(4)
        Me.btnChoose3.Name = "btnChoose3"
        Me.btnChoose3.Size = New System.Drawing.Size(809, 84)
        Me.btnChoose3.TabIndex = 3
        Me.btnChoose3.Text = "Auswahl-3"
        Me.btnChoose3.UseVisualStyleBackColor = True
        '
        'btnChoose4
        '
        Me.btnChoose4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChoose4.Location = New System.Drawing.Point(17, 450)
        Me.btnChoose4.Margin = New System.Windows.Forms.Padding(4)
        Me.btnChoose4.Name = "btnChoose4"
        Me.btnChoose4.Size = New System.Drawing.Size(809, 84)
        Me.btnChoose4.TabIndex = 4
        Me.btnChoose4.Text = "Auswahl-4"
        Me.btnChoose4.UseVisualStyleBackColor = True
        '
        'txtInfoText
        '
        Me.txtInfoText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInfoText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtInfoText.Location = New System.Drawing.Point(17, 12)
        Me.txtInfoText.Multiline = True
        Me.txtInfoText.Name = "txtInfoText"
        Me.txtInfoText.ReadOnly = True
        Me.txtInfoText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtInfoText.Size = New System.Drawing.Size(807, 67)
        Me.txtInfoText.TabIndex = 6
        Me.txtInfoText.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.btnCancel.Location = New System.Drawing.Point(16, 558)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(809, 84)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "- ABBRECHEN -"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmGetValueFromDialogButtons
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(842, 646)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtInfoText)
        Me.Controls.Add(Me.btnChoose4)
        Me.Controls.Add(Me.btnChoose3)
        Me.Controls.Add(Me.btnChoose2)
        Me.Controls.Add(Me.btnChoose1)
        Me.Controls.Add(Me.btnChoose0)
        Me.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "frmGetValueFromDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Auswahl..."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnChoose0 As Button
    Friend WithEvents btnChoose1 As Button
    Friend WithEvents btnChoose2 As Button
    Friend WithEvents btnChoose3 As Button
    Friend WithEvents btnChoose4 As Button
    Friend WithEvents txtInfoText As TextBox
    Friend WithEvents btnCancel As Button
End Class
