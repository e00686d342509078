<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSqlSrvSetup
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

    'Hinweis: Folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSqlSrvSetup))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSetupPackageExeFullPath = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtWAEBaseDirFullPath = New System.Windows.Forms.TextBox()
        Me.btnStartSetup = New System.Windows.Forms.Button()
        Me.txtSQLSYSADMINACCOUNTS = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSAPwd = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbxADDCURRENTUSERASSQLADMIN = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnSetSqlSrvSetupExeFullPathDlg = New System.Windows.Forms.Button()
        Me.btnOpenDownloadPage = New System.Windows.Forms.Button()
        Me.btnShowSystemInfo = New System.Windows.Forms.Button()
        Me.btnSetWAEBaseDirFullPathDlg = New System.Windows.Forms.Button()
        Me.btnExtractSetupPackage = New System.Windows.Forms.Button()
        Me.lblInfoMsg = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnCheckFirewallState = New System.Windows.Forms.Button()
        Me.btnOpenWF = New System.Windows.Forms.Button()
        Me.btnAddSysAdminUserAccount = New System.Windows.Forms.Button()
        Me.btnOpenSqlSrvConfigMgr = New System.Windows.Forms.Button()
        Me.btnSAPwdVerify = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnPwdRuleShow = New System.Windows.Forms.Button()
        Me.btnOpenConfigurationIniDir = New System.Windows.Forms.Button()
        Me.cbxShowInstallDialog = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 113)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(489, 18)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "SQL-Server Setup-Package (Download-File: z.B.: SQLEXPR_x64_DEU.exe)"
        '
        'txtSetupPackageExeFullPath
        '
        Me.txtSetupPackageExeFullPath.Location = New System.Drawing.Point(35, 134)
        Me.txtSetupPackageExeFullPath.Name = "txtSetupPackageExeFullPath"
        Me.txtSetupPackageExeFullPath.Size = New System.Drawing.Size(669, 25)
        Me.txtSetupPackageExeFullPath.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(32, 171)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(672, 36)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Basis-Verzeichnis für Daten (soll auf SSD-Platte liegen!)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "SQL-Server-DB + File-Server-Ver" & _
    "zeichnis z.B. D:\WAE\:"
        '
        'txtWAEBaseDirFullPath
        '
        Me.txtWAEBaseDirFullPath.Location = New System.Drawing.Point(35, 210)
        Me.txtWAEBaseDirFullPath.Name = "txtWAEBaseDirFullPath"
        Me.txtWAEBaseDirFullPath.Size = New System.Drawing.Size(669, 25)
        Me.txtWAEBaseDirFullPath.TabIndex = 3
        '
        'btnStartSetup
        '
        Me.btnStartSetup.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStartSetup.Location = New System.Drawing.Point(35, 480)
        Me.btnStartSetup.Name = "btnStartSetup"
        Me.btnStartSetup.Size = New System.Drawing.Size(197, 81)
        Me.btnStartSetup.TabIndex = 4
        Me.btnStartSetup.Text = "SQL-Server Installation starten"
        Me.btnStartSetup.UseVisualStyleBackColor = True
        '
        'txtSQLSYSADMINACCOUNTS
        '
        Me.txtSQLSYSADMINACCOUNTS.Location = New System.Drawing.Point(35, 341)
        Me.txtSQLSYSADMINACCOUNTS.Name = "txtSQLSYSADMINACCOUNTS"
        Me.txtSQLSYSADMINACCOUNTS.Size = New System.Drawing.Size(669, 25)
        Me.txtSQLSYSADMINACCOUNTS.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(32, 320)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(570, 18)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Windows-Benutzer, die SysAdmin sein sollen (domain\username;domain\username-2):"
        '
        'txtSAPwd
        '
        Me.txtSAPwd.Enabled = False
        Me.txtSAPwd.Location = New System.Drawing.Point(35, 420)
        Me.txtSAPwd.Name = "txtSAPwd"
        Me.txtSAPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSAPwd.Size = New System.Drawing.Size(197, 25)
        Me.txtSAPwd.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(33, 383)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(368, 36)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Password für den ""sa"" System-Admin" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(fixes SQL-Server-Login mit Sys-Admin-Berechtigung)" & _
    ":  "
        '
        'cbxADDCURRENTUSERASSQLADMIN
        '
        Me.cbxADDCURRENTUSERASSQLADMIN.AutoSize = True
        Me.cbxADDCURRENTUSERASSQLADMIN.Checked = True
        Me.cbxADDCURRENTUSERASSQLADMIN.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxADDCURRENTUSERASSQLADMIN.Location = New System.Drawing.Point(35, 265)
        Me.cbxADDCURRENTUSERASSQLADMIN.Name = "cbxADDCURRENTUSERASSQLADMIN"
        Me.cbxADDCURRENTUSERASSQLADMIN.Size = New System.Drawing.Size(307, 22)
        Me.cbxADDCURRENTUSERASSQLADMIN.TabIndex = 10
        Me.cbxADDCURRENTUSERASSQLADMIN.Text = "Aktuellen Benutzer als SysAdmin eintragen:"
        Me.cbxADDCURRENTUSERASSQLADMIN.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(52, 295)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 18)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "oder"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(32, 10)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(234, 23)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "SQL-Server Installation"
        '
        'btnSetSqlSrvSetupExeFullPathDlg
        '
        Me.btnSetSqlSrvSetupExeFullPathDlg.Location = New System.Drawing.Point(710, 134)
        Me.btnSetSqlSrvSetupExeFullPathDlg.Name = "btnSetSqlSrvSetupExeFullPathDlg"
        Me.btnSetSqlSrvSetupExeFullPathDlg.Size = New System.Drawing.Size(47, 23)
        Me.btnSetSqlSrvSetupExeFullPathDlg.TabIndex = 13
        Me.btnSetSqlSrvSetupExeFullPathDlg.Text = "···"
        Me.btnSetSqlSrvSetupExeFullPathDlg.UseVisualStyleBackColor = True
        '
        'btnOpenDownloadPage
        '
        Me.btnOpenDownloadPage.Location = New System.Drawing.Point(35, 49)
        Me.btnOpenDownloadPage.Name = "btnOpenDownloadPage"
        Me.btnOpenDownloadPage.Size = New System.Drawing.Size(197, 43)
        Me.btnOpenDownloadPage.TabIndex = 14
        Me.btnOpenDownloadPage.Text = "Download-Seite aufrufen"
        Me.btnOpenDownloadPage.UseVisualStyleBackColor = True
        '
        'btnShowSystemInfo
        '
        Me.btnShowSystemInfo.Location = New System.Drawing.Point(827, 49)
        Me.btnShowSystemInfo.Name = "btnShowSystemInfo"
        Me.btnShowSystemInfo.Size = New System.Drawing.Size(207, 43)
        Me.btnShowSystemInfo.TabIndex = 15
        Me.btnShowSystemInfo.Text = "System-Infos anzeigen"
        Me.btnShowSystemInfo.UseVisualStyleBackColor = True
        '
        'btnSetWAEBaseDirFullPathDlg
        '
        Me.btnSetWAEBaseDirFullPathDlg.Location = New System.Drawing.Point(710, 211)
        Me.btnSetWAEBaseDirFullPathDlg.Name = "btnSetWAEBaseDirFullPathDlg"
        Me.btnSetWAEBaseDirFullPathDlg.Size = New System.Drawing.Size(47, 23)
        Me.btnSetWAEBaseDirFullPathDlg.TabIndex = 16
        Me.btnSetWAEBaseDirFullPathDlg.Text = "···"
        Me.btnSetWAEBaseDirFullPathDlg.UseVisualStyleBackColor = True
        '
        'btnExtractSetupPackage
        '
        Me.btnExtractSetupPackage.ForeColor = System.Drawing.Color.DimGray
        Me.btnExtractSetupPackage.Location = New System.Drawing.Point(827, 125)
        Me.btnExtractSetupPackage.Name = "btnExtractSetupPackage"
        Me.btnExtractSetupPackage.Size = New System.Drawing.Size(207, 43)
        Me.btnExtractSetupPackage.TabIndex = 17
        Me.btnExtractSetupPackage.Text = "Extract-Package"
        Me.btnExtractSetupPackage.UseVisualStyleBackColor = True
        '
        'lblInfoMsg
        '
        Me.lblInfoMsg.Location = New System.Drawing.Point(32, 573)
        Me.lblInfoMsg.Name = "lblInfoMsg"
        Me.lblInfoMsg.Size = New System.Drawing.Size(672, 40)
        Me.lblInfoMsg.TabIndex = 18
        Me.lblInfoMsg.Text = "---"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(250, 480)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(454, 42)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "Vor Installation ggf. Win-Firewall vorübergehend deaktivieren"
        '
        'btnCheckFirewallState
        '
        Me.btnCheckFirewallState.Location = New System.Drawing.Point(497, 525)
        Me.btnCheckFirewallState.Name = "btnCheckFirewallState"
        Me.btnCheckFirewallState.Size = New System.Drawing.Size(207, 36)
        Me.btnCheckFirewallState.TabIndex = 20
        Me.btnCheckFirewallState.Text = "Firewall-State anzeigen"
        Me.btnCheckFirewallState.UseVisualStyleBackColor = True
        '
        'btnOpenWF
        '
        Me.btnOpenWF.Location = New System.Drawing.Point(253, 525)
        Me.btnOpenWF.Name = "btnOpenWF"
        Me.btnOpenWF.Size = New System.Drawing.Size(207, 36)
        Me.btnOpenWF.TabIndex = 21
        Me.btnOpenWF.Text = "Firewall konfigurieren"
        Me.btnOpenWF.UseVisualStyleBackColor = True
        '
        'btnAddSysAdminUserAccount
        '
        Me.btnAddSysAdminUserAccount.Location = New System.Drawing.Point(710, 335)
        Me.btnAddSysAdminUserAccount.Name = "btnAddSysAdminUserAccount"
        Me.btnAddSysAdminUserAccount.Size = New System.Drawing.Size(207, 36)
        Me.btnAddSysAdminUserAccount.TabIndex = 22
        Me.btnAddSysAdminUserAccount.Text = "Benutzer hinzufügen"
        Me.btnAddSysAdminUserAccount.UseVisualStyleBackColor = True
        '
        'btnOpenSqlSrvConfigMgr
        '
        Me.btnOpenSqlSrvConfigMgr.Location = New System.Drawing.Point(710, 525)
        Me.btnOpenSqlSrvConfigMgr.Name = "btnOpenSqlSrvConfigMgr"
        Me.btnOpenSqlSrvConfigMgr.Size = New System.Drawing.Size(324, 36)
        Me.btnOpenSqlSrvConfigMgr.TabIndex = 23
        Me.btnOpenSqlSrvConfigMgr.Text = "SQL-Server Configuration Manager"
        Me.btnOpenSqlSrvConfigMgr.UseVisualStyleBackColor = True
        '
        'btnSAPwdVerify
        '
        Me.btnSAPwdVerify.Location = New System.Drawing.Point(253, 420)
        Me.btnSAPwdVerify.Name = "btnSAPwdVerify"
        Me.btnSAPwdVerify.Size = New System.Drawing.Size(207, 36)
        Me.btnSAPwdVerify.TabIndex = 24
        Me.btnSAPwdVerify.Text = """sa""-Password setzen"
        Me.btnSAPwdVerify.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(710, 573)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(324, 36)
        Me.btnHelp.TabIndex = 25
        Me.btnHelp.Text = "Hilfe"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(466, 404)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(568, 63)
        Me.Label8.TabIndex = 26
        Me.Label8.Text = resources.GetString("Label8.Text")
        '
        'btnPwdRuleShow
        '
        Me.btnPwdRuleShow.Location = New System.Drawing.Point(497, 573)
        Me.btnPwdRuleShow.Name = "btnPwdRuleShow"
        Me.btnPwdRuleShow.Size = New System.Drawing.Size(207, 36)
        Me.btnPwdRuleShow.TabIndex = 27
        Me.btnPwdRuleShow.Text = "Password Richtline anzeigen"
        Me.btnPwdRuleShow.UseVisualStyleBackColor = True
        '
        'btnOpenConfigurationIniDir
        '
        Me.btnOpenConfigurationIniDir.Location = New System.Drawing.Point(827, 203)
        Me.btnOpenConfigurationIniDir.Name = "btnOpenConfigurationIniDir"
        Me.btnOpenConfigurationIniDir.Size = New System.Drawing.Size(207, 38)
        Me.btnOpenConfigurationIniDir.TabIndex = 28
        Me.btnOpenConfigurationIniDir.Text = "configuration.ini ..."
        Me.btnOpenConfigurationIniDir.UseVisualStyleBackColor = True
        '
        'cbxShowInstallDialog
        '
        Me.cbxShowInstallDialog.AutoSize = True
        Me.cbxShowInstallDialog.Checked = True
        Me.cbxShowInstallDialog.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxShowInstallDialog.Location = New System.Drawing.Point(35, 452)
        Me.cbxShowInstallDialog.Name = "cbxShowInstallDialog"
        Me.cbxShowInstallDialog.Size = New System.Drawing.Size(178, 22)
        Me.cbxShowInstallDialog.TabIndex = 29
        Me.cbxShowInstallDialog.Text = "Install-Dialoge anzeigen"
        Me.cbxShowInstallDialog.UseVisualStyleBackColor = True
        '
        'frmSqlSrvSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(1046, 622)
        Me.Controls.Add(Me.cbxShowInstallDialog)
        Me.Controls.Add(Me.btnOpenConfigurationIniDir)
        Me.Controls.Add(Me.btnPwdRuleShow)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnSAPwdVerify)
        Me.Controls.Add(Me.btnOpenSqlSrvConfigMgr)
        Me.Controls.Add(Me.btnAddSysAdminUserAccount)
        Me.Controls.Add(Me.btnOpenWF)
        Me.Controls.Add(Me.btnCheckFirewallState)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.lblInfoMsg)
        Me.Controls.Add(Me.btnExtractSetupPackage)
        Me.Controls.Add(Me.btnSetWAEBaseDirFullPathDlg)
        Me.Controls.Add(Me.btnShowSystemInfo)
        Me.Controls.Add(Me.btnOpenDownloadPage)
        Me.Controls.Add(Me.btnSetSqlSrvSetupExeFullPathDlg)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cbxADDCURRENTUSERASSQLADMIN)
        Me.Controls.Add(Me.txtSAPwd)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtSQLSYSADMINACCOUNTS)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnStartSetup)
        Me.Controls.Add(Me.txtWAEBaseDirFullPath)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtSetupPackageExeFullPath)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmSqlSrvSetup"
        Me.Text = "SQL-Server Installation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents txtSetupPackageExeFullPath As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txtWAEBaseDirFullPath As TextBox
    Friend WithEvents btnStartSetup As Button
    Friend WithEvents txtSQLSYSADMINACCOUNTS As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtSAPwd As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents cbxADDCURRENTUSERASSQLADMIN As CheckBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents btnSetSqlSrvSetupExeFullPathDlg As Button
    Friend WithEvents btnOpenDownloadPage As Button
    Friend WithEvents btnShowSystemInfo As Button
    Friend WithEvents btnSetWAEBaseDirFullPathDlg As Button
    Friend WithEvents btnExtractSetupPackage As Button
    Friend WithEvents lblInfoMsg As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents btnCheckFirewallState As Button
    Friend WithEvents btnOpenWF As Button
    Friend WithEvents btnAddSysAdminUserAccount As Button
    Friend WithEvents btnOpenSqlSrvConfigMgr As Button
    Friend WithEvents btnSAPwdVerify As Button
    Friend WithEvents btnHelp As Button
    Friend WithEvents Label8 As Label
    Friend WithEvents btnPwdRuleShow As Button
    Friend WithEvents btnOpenConfigurationIniDir As Button
    Friend WithEvents cbxShowInstallDialog As CheckBox
End Class
