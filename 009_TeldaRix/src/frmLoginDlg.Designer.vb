<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoginDlg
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
        Me.ctlOK = New System.Windows.Forms.Button()
        Me.ctlCancel = New System.Windows.Forms.Button()
        Me.lblDlgInfoText = New System.Windows.Forms.Label()
        Me.btnLogOff = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ctlServerAddress = New System.Windows.Forms.ComboBox()
        Me.PanelUsrPwd = New System.Windows.Forms.Panel()
        Me.PanelUsrAndPwd = New System.Windows.Forms.Panel()
        Me.ctlUsrName = New System.Windows.Forms.TextBox()
        Me.ctlPWD = New System.Windows.Forms.TextBox()
        Me.ctlTrustedConnection = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnListSQLSrvInstances = New System.Windows.Forms.Button()
        Me.lblCapsLockIndicator = New System.Windows.Forms.Label()
        Me.PanelUsrPwd.SuspendLayout()
        Me.PanelUsrAndPwd.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctlOK
        '
        Me.ctlOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ctlOK.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlOK.Location = New System.Drawing.Point(326, 262)
        Me.ctlOK.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlOK.Name = "ctlOK"
        Me.ctlOK.Size = New System.Drawing.Size(148, 62)
        Me.ctlOK.TabIndex = 1
        Me.ctlOK.Text = "&OK"
        Me.ctlOK.UseVisualStyleBackColor = True
        '
        'ctlCancel
        '
        Me.ctlCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ctlCancel.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlCancel.Location = New System.Drawing.Point(172, 262)
        Me.ctlCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlCancel.Name = "ctlCancel"
        Me.ctlCancel.Size = New System.Drawing.Size(148, 62)
        Me.ctlCancel.TabIndex = 2
        Me.ctlCancel.Text = "&Abbrechen"
        Me.ctlCancel.UseVisualStyleBackColor = True
        '
        'lblDlgInfoText
        '
        Me.lblDlgInfoText.Location = New System.Drawing.Point(18, 24)
        Me.lblDlgInfoText.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDlgInfoText.Name = "lblDlgInfoText"
        Me.lblDlgInfoText.Size = New System.Drawing.Size(456, 88)
        Me.lblDlgInfoText.TabIndex = 7
        Me.lblDlgInfoText.Text = "Login-Daten eingeben..."
        '
        'btnLogOff
        '
        Me.btnLogOff.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnLogOff.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLogOff.Location = New System.Drawing.Point(16, 262)
        Me.btnLogOff.Margin = New System.Windows.Forms.Padding(4)
        Me.btnLogOff.Name = "btnLogOff"
        Me.btnLogOff.Size = New System.Drawing.Size(148, 62)
        Me.btnLogOff.TabIndex = 3
        Me.btnLogOff.Text = "A&bmelden"
        Me.btnLogOff.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(52, 120)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 17)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "&Server:"
        '
        'ctlServerAddress
        '
        Me.ctlServerAddress.ForeColor = System.Drawing.Color.Navy
        Me.ctlServerAddress.FormattingEnabled = True
        Me.ctlServerAddress.Location = New System.Drawing.Point(172, 117)
        Me.ctlServerAddress.Name = "ctlServerAddress"
        Me.ctlServerAddress.Size = New System.Drawing.Size(259, 24)
        Me.ctlServerAddress.TabIndex = 4
        '
        'PanelUsrPwd
        '
        Me.PanelUsrPwd.BackColor = System.Drawing.Color.Gainsboro
        Me.PanelUsrPwd.Controls.Add(Me.lblCapsLockIndicator)
        Me.PanelUsrPwd.Controls.Add(Me.PanelUsrAndPwd)
        Me.PanelUsrPwd.Controls.Add(Me.ctlTrustedConnection)
        Me.PanelUsrPwd.Controls.Add(Me.Label2)
        Me.PanelUsrPwd.Controls.Add(Me.Label1)
        Me.PanelUsrPwd.Location = New System.Drawing.Point(18, 149)
        Me.PanelUsrPwd.Name = "PanelUsrPwd"
        Me.PanelUsrPwd.Size = New System.Drawing.Size(456, 106)
        Me.PanelUsrPwd.TabIndex = 0
        '
        'PanelUsrAndPwd
        '
        Me.PanelUsrAndPwd.BackColor = System.Drawing.Color.Transparent
        Me.PanelUsrAndPwd.Controls.Add(Me.ctlUsrName)
        Me.PanelUsrAndPwd.Controls.Add(Me.ctlPWD)
        Me.PanelUsrAndPwd.Location = New System.Drawing.Point(136, 8)
        Me.PanelUsrAndPwd.Name = "PanelUsrAndPwd"
        Me.PanelUsrAndPwd.Size = New System.Drawing.Size(311, 68)
        Me.PanelUsrAndPwd.TabIndex = 8
        '
        'ctlUsrName
        '
        Me.ctlUsrName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ctlUsrName.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlUsrName.ForeColor = System.Drawing.Color.Navy
        Me.ctlUsrName.Location = New System.Drawing.Point(16, 7)
        Me.ctlUsrName.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlUsrName.Name = "ctlUsrName"
        Me.ctlUsrName.Size = New System.Drawing.Size(278, 24)
        Me.ctlUsrName.TabIndex = 2
        Me.ctlUsrName.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ctlPWD
        '
        Me.ctlPWD.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ctlPWD.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlPWD.ForeColor = System.Drawing.Color.Navy
        Me.ctlPWD.Location = New System.Drawing.Point(16, 37)
        Me.ctlPWD.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlPWD.Name = "ctlPWD"
        Me.ctlPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ctlPWD.Size = New System.Drawing.Size(278, 24)
        Me.ctlPWD.TabIndex = 3
        Me.ctlPWD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ctlTrustedConnection
        '
        Me.ctlTrustedConnection.AutoSize = True
        Me.ctlTrustedConnection.Location = New System.Drawing.Point(154, 75)
        Me.ctlTrustedConnection.Name = "ctlTrustedConnection"
        Me.ctlTrustedConnection.Size = New System.Drawing.Size(288, 21)
        Me.ctlTrustedConnection.TabIndex = 2
        Me.ctlTrustedConnection.Text = "Trusted Connection (ohne User/Kennwort)"
        Me.ctlTrustedConnection.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(34, 47)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 17)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "&Kennwort:"
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(34, 17)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 17)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "&User-Name:"
        '
        'btnListSQLSrvInstances
        '
        Me.btnListSQLSrvInstances.Location = New System.Drawing.Point(437, 115)
        Me.btnListSQLSrvInstances.Name = "btnListSQLSrvInstances"
        Me.btnListSQLSrvInstances.Size = New System.Drawing.Size(37, 26)
        Me.btnListSQLSrvInstances.TabIndex = 5
        Me.btnListSQLSrvInstances.Text = "···"
        Me.btnListSQLSrvInstances.UseVisualStyleBackColor = True
        '
        'lblCapsLockIndicator
        '
        Me.lblCapsLockIndicator.AutoSize = True
        Me.lblCapsLockIndicator.BackColor = System.Drawing.Color.PeachPuff
        Me.lblCapsLockIndicator.Location = New System.Drawing.Point(3, 81)
        Me.lblCapsLockIndicator.Name = "lblCapsLockIndicator"
        Me.lblCapsLockIndicator.Size = New System.Drawing.Size(139, 17)
        Me.lblCapsLockIndicator.TabIndex = 8
        Me.lblCapsLockIndicator.Text = "SHIFT-LOCK aktiviert!"
        Me.lblCapsLockIndicator.Visible = False
        '
        'frmLoginDlg
        '
        Me.AcceptButton = Me.ctlOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.ctlCancel
        Me.ClientSize = New System.Drawing.Size(485, 331)
        Me.Controls.Add(Me.btnListSQLSrvInstances)
        Me.Controls.Add(Me.PanelUsrPwd)
        Me.Controls.Add(Me.ctlServerAddress)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnLogOff)
        Me.Controls.Add(Me.lblDlgInfoText)
        Me.Controls.Add(Me.ctlCancel)
        Me.Controls.Add(Me.ctlOK)
        Me.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmLoginDlg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Login..."
        Me.PanelUsrPwd.ResumeLayout(False)
        Me.PanelUsrPwd.PerformLayout()
        Me.PanelUsrAndPwd.ResumeLayout(False)
        Me.PanelUsrAndPwd.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ctlOK As System.Windows.Forms.Button
    Friend WithEvents ctlCancel As System.Windows.Forms.Button
    Public WithEvents lblDlgInfoText As System.Windows.Forms.Label
    Friend WithEvents btnLogOff As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents ctlServerAddress As ComboBox
    Friend WithEvents PanelUsrPwd As Panel
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents btnListSQLSrvInstances As Button
    Friend WithEvents ctlTrustedConnection As CheckBox
    Friend WithEvents PanelUsrAndPwd As Panel
    Friend WithEvents ctlUsrName As TextBox
    Friend WithEvents ctlPWD As TextBox
    Friend WithEvents lblCapsLockIndicator As Label
End Class
