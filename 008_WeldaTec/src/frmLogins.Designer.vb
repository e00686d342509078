<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogins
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogins))
        Me.btnCreateLoginsForActiveSBUser = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.btnShowActiveSBUsrList = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtWinAuthUserName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtCurWinUser = New System.Windows.Forms.TextBox()
        Me.btnCreateLoginForWindowsAuth = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnShowSqlSrvLogins = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtSqlSrvLoginPwd = New System.Windows.Forms.TextBox()
        Me.btnCreateLoginForSqlSrvAuth = New System.Windows.Forms.Button()
        Me.btnShowPwdClear = New System.Windows.Forms.Button()
        Me.cboSqlSrvLoginName = New System.Windows.Forms.ComboBox()
        Me.txtLoginCreaLog = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.btnSqlSrvMgmtLogins = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnCreateLoginsForActiveSBUser
        '
        Me.btnCreateLoginsForActiveSBUser.Location = New System.Drawing.Point(220, 71)
        Me.btnCreateLoginsForActiveSBUser.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnCreateLoginsForActiveSBUser.Name = "btnCreateLoginsForActiveSBUser"
        Me.btnCreateLoginsForActiveSBUser.Size = New System.Drawing.Size(162, 60)
        Me.btnCreateLoginsForActiveSBUser.TabIndex = 1
        Me.btnCreateLoginsForActiveSBUser.Text = "SQL-Server-Logins für SB-User anlegen"
        Me.btnCreateLoginsForActiveSBUser.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.Maroon
        Me.Label12.Location = New System.Drawing.Point(24, 36)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(726, 23)
        Me.Label12.TabIndex = 34
        Me.Label12.Text = "A-1: SQL-Server Logins für alle aktiven SteriBase-User anlegen (SQL-Server-Authen" &
    "t.)"
        '
        'btnShowActiveSBUsrList
        '
        Me.btnShowActiveSBUsrList.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btnShowActiveSBUsrList.Location = New System.Drawing.Point(28, 71)
        Me.btnShowActiveSBUsrList.Name = "btnShowActiveSBUsrList"
        Me.btnShowActiveSBUsrList.Size = New System.Drawing.Size(162, 60)
        Me.btnShowActiveSBUsrList.TabIndex = 0
        Me.btnShowActiveSBUsrList.Text = "SB-User anzeigen"
        Me.btnShowActiveSBUsrList.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label1.Location = New System.Drawing.Point(410, 75)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(490, 73)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "Als Login-Name wird das  SB-User-Kürzel verwendet" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Das Passwort für den SQL-Se" &
    "rver-Login wird automatisch generiert." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Am Ende wird eine Liste der Logins und der Passwörter angezeigt."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Maroon
        Me.Label2.Location = New System.Drawing.Point(24, 300)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(710, 23)
        Me.Label2.TabIndex = 37
        Me.Label2.Text = "B: Login für Windows-Benutzer oder -Benutzergruppe anlegen (Windows-Authent.)"
        '
        'txtWinAuthUserName
        '
        Me.txtWinAuthUserName.Location = New System.Drawing.Point(28, 360)
        Me.txtWinAuthUserName.Name = "txtWinAuthUserName"
        Me.txtWinAuthUserName.Size = New System.Drawing.Size(283, 24)
        Me.txtWinAuthUserName.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(25, 334)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(286, 24)
        Me.Label3.TabIndex = 39
        Me.Label3.Text = "Win-Benutzer oder -Gruppe:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(410, 334)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(137, 24)
        Me.Label4.TabIndex = 40
        Me.Label4.Text = "Aktueller Benutzer:"
        '
        'txtCurWinUser
        '
        Me.txtCurWinUser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCurWinUser.Location = New System.Drawing.Point(413, 361)
        Me.txtCurWinUser.Name = "txtCurWinUser"
        Me.txtCurWinUser.ReadOnly = True
        Me.txtCurWinUser.Size = New System.Drawing.Size(283, 24)
        Me.txtCurWinUser.TabIndex = 6
        '
        'btnCreateLoginForWindowsAuth
        '
        Me.btnCreateLoginForWindowsAuth.Location = New System.Drawing.Point(738, 325)
        Me.btnCreateLoginForWindowsAuth.Name = "btnCreateLoginForWindowsAuth"
        Me.btnCreateLoginForWindowsAuth.Size = New System.Drawing.Size(162, 60)
        Me.btnCreateLoginForWindowsAuth.TabIndex = 7
        Me.btnCreateLoginForWindowsAuth.Text = "Windows-Login anlegen"
        Me.btnCreateLoginForWindowsAuth.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label5.Location = New System.Drawing.Point(25, 479)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(671, 75)
        Me.Label5.TabIndex = 43
        Me.Label5.Text = resources.GetString("Label5.Text")
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label6.Location = New System.Drawing.Point(25, 415)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(671, 52)
        Me.Label6.TabIndex = 44
        Me.Label6.Text = resources.GetString("Label6.Text")
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(25, 387)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(231, 17)
        Me.Label7.TabIndex = 45
        Me.Label7.Text = "Format:  Domäne\Benutzer(Gruppe)"
        '
        'btnShowSqlSrvLogins
        '
        Me.btnShowSqlSrvLogins.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btnShowSqlSrvLogins.Location = New System.Drawing.Point(28, 557)
        Me.btnShowSqlSrvLogins.Name = "btnShowSqlSrvLogins"
        Me.btnShowSqlSrvLogins.Size = New System.Drawing.Size(162, 60)
        Me.btnShowSqlSrvLogins.TabIndex = 8
        Me.btnShowSqlSrvLogins.Text = "SQL-Server-Logins anzeigen"
        Me.btnShowSqlSrvLogins.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Maroon
        Me.Label8.Location = New System.Drawing.Point(24, 159)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(462, 23)
        Me.Label8.TabIndex = 47
        Me.Label8.Text = "A-2: SQL-Server Login anlegen (SQL-Server-Authent.)"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(25, 194)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(286, 24)
        Me.Label9.TabIndex = 49
        Me.Label9.Text = "Login-Name:"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(410, 194)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(107, 24)
        Me.Label10.TabIndex = 51
        Me.Label10.Text = "Kennwort:"
        '
        'txtSqlSrvLoginPwd
        '
        Me.txtSqlSrvLoginPwd.Location = New System.Drawing.Point(413, 220)
        Me.txtSqlSrvLoginPwd.Name = "txtSqlSrvLoginPwd"
        Me.txtSqlSrvLoginPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSqlSrvLoginPwd.Size = New System.Drawing.Size(283, 24)
        Me.txtSqlSrvLoginPwd.TabIndex = 3
        '
        'btnCreateLoginForSqlSrvAuth
        '
        Me.btnCreateLoginForSqlSrvAuth.Location = New System.Drawing.Point(738, 184)
        Me.btnCreateLoginForSqlSrvAuth.Name = "btnCreateLoginForSqlSrvAuth"
        Me.btnCreateLoginForSqlSrvAuth.Size = New System.Drawing.Size(162, 60)
        Me.btnCreateLoginForSqlSrvAuth.TabIndex = 4
        Me.btnCreateLoginForSqlSrvAuth.Text = "SQL-Server-Login anlegen"
        Me.btnCreateLoginForSqlSrvAuth.UseVisualStyleBackColor = True
        '
        'btnShowPwdClear
        '
        Me.btnShowPwdClear.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnShowPwdClear.Location = New System.Drawing.Point(551, 184)
        Me.btnShowPwdClear.Name = "btnShowPwdClear"
        Me.btnShowPwdClear.Size = New System.Drawing.Size(145, 29)
        Me.btnShowPwdClear.TabIndex = 53
        Me.btnShowPwdClear.Text = "anzeigen / *****"
        Me.btnShowPwdClear.UseVisualStyleBackColor = True
        '
        'cboSqlSrvLoginName
        '
        Me.cboSqlSrvLoginName.FormattingEnabled = True
        Me.cboSqlSrvLoginName.Location = New System.Drawing.Point(28, 220)
        Me.cboSqlSrvLoginName.Name = "cboSqlSrvLoginName"
        Me.cboSqlSrvLoginName.Size = New System.Drawing.Size(283, 24)
        Me.cboSqlSrvLoginName.TabIndex = 2
        '
        'txtLoginCreaLog
        '
        Me.txtLoginCreaLog.Location = New System.Drawing.Point(738, 429)
        Me.txtLoginCreaLog.Multiline = True
        Me.txtLoginCreaLog.Name = "txtLoginCreaLog"
        Me.txtLoginCreaLog.ReadOnly = True
        Me.txtLoginCreaLog.Size = New System.Drawing.Size(162, 188)
        Me.txtLoginCreaLog.TabIndex = 55
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(735, 402)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(137, 24)
        Me.Label11.TabIndex = 56
        Me.Label11.Text = "Angelegte Logins:"
        '
        'btnSqlSrvMgmtLogins
        '
        Me.btnSqlSrvMgmtLogins.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnSqlSrvMgmtLogins.Location = New System.Drawing.Point(551, 136)
        Me.btnSqlSrvMgmtLogins.Name = "btnSqlSrvMgmtLogins"
        Me.btnSqlSrvMgmtLogins.Size = New System.Drawing.Size(171, 28)
        Me.btnSqlSrvMgmtLogins.TabIndex = 57
        Me.btnSqlSrvMgmtLogins.Text = "XXX -SQL-Mgmt - XXX"
        Me.btnSqlSrvMgmtLogins.UseVisualStyleBackColor = True
        '
        'frmLogins
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(913, 630)
        Me.Controls.Add(Me.btnSqlSrvMgmtLogins)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtLoginCreaLog)
        Me.Controls.Add(Me.cboSqlSrvLoginName)
        Me.Controls.Add(Me.btnShowPwdClear)
        Me.Controls.Add(Me.btnCreateLoginForSqlSrvAuth)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtSqlSrvLoginPwd)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.btnShowSqlSrvLogins)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnCreateLoginForWindowsAuth)
        Me.Controls.Add(Me.txtCurWinUser)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtWinAuthUserName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnShowActiveSBUsrList)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.btnCreateLoginsForActiveSBUser)
        Me.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmLogins"
        Me.Text = "Logins anlegen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCreateLoginsForActiveSBUser As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents btnShowActiveSBUsrList As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtWinAuthUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtCurWinUser As System.Windows.Forms.TextBox
    Friend WithEvents btnCreateLoginForWindowsAuth As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btnShowSqlSrvLogins As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtSqlSrvLoginPwd As System.Windows.Forms.TextBox
    Friend WithEvents btnCreateLoginForSqlSrvAuth As System.Windows.Forms.Button
    Friend WithEvents btnShowPwdClear As Button
    Friend WithEvents cboSqlSrvLoginName As ComboBox
    Friend WithEvents txtLoginCreaLog As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents btnSqlSrvMgmtLogins As Button
End Class
