Partial Class frm_MM
    Inherits System.Windows.Forms.Form

    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnStartTransfer = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtAccDBFullPath = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSqlSrvUser = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtSqlSrvPassword = New System.Windows.Forms.TextBox()
        Me.cbxSqlSrvTrustedConnection = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtAccDBPassword = New System.Windows.Forms.TextBox()
        Me.btnSelectAccDBPath = New System.Windows.Forms.Button()
        Me.pgbRecords = New System.Windows.Forms.ProgressBar()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblCurTblName = New System.Windows.Forms.Label()
        Me.txtSqlSrvPort = New System.Windows.Forms.TextBox()
        Me.pgbTables = New System.Windows.Forms.ProgressBar()
        Me.lblWorkIndic = New System.Windows.Forms.Label()
        Me.cboBlkCpyBatchSize = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.btnListSQLSrvInstanzes = New System.Windows.Forms.Button()
        Me.cboSqlSrvName = New System.Windows.Forms.ComboBox()
        Me.gbxSQLServerLogin = New System.Windows.Forms.GroupBox()
        Me.btnTestSqlSrvCnn = New System.Windows.Forms.Button()
        Me.cboSqlSrvDatabase = New System.Windows.Forms.ComboBox()
        Me.btnStartCreateDataBase = New System.Windows.Forms.Button()
        Me.lblSQLServerVerbindung = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtSqlSrvInfosShow = New System.Windows.Forms.TextBox()
        Me.btnTools = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.btnCreateSBSysAdminLogin = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblAccDBInfoShow = New System.Windows.Forms.Label()
        Me.cbxOpenAccessDBExclusive = New System.Windows.Forms.CheckBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cboBlkCpyTimeout = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.btnSqlDBTools = New System.Windows.Forms.Button()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.btnAccDBTools = New System.Windows.Forms.Button()
        Me.lbxExistDBList = New System.Windows.Forms.ListBox()
        Me.btnCreateIXLAROUpdShareFolder = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnSQLSrvConfigMgr = New System.Windows.Forms.Button()
        Me.btnStartCreateDataBases = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.btnSqlSrvInstall = New System.Windows.Forms.Button()
        Me.btnFileServerCopy = New System.Windows.Forms.Button()
        Me.btnCreateSBUsrLogInList = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbxRecoverMode = New System.Windows.Forms.CheckBox()
        Me.cbxSkipPrepareHistroyDB = New System.Windows.Forms.CheckBox()
        Me.cbxUse500DBsMigr = New System.Windows.Forms.CheckBox()
        Me.gbxSQLServerLogin.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnStartTransfer
        '
        Me.btnStartTransfer.Enabled = False
        Me.btnStartTransfer.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
        Me.btnStartTransfer.ForeColor = System.Drawing.Color.Navy
        Me.btnStartTransfer.Location = New System.Drawing.Point(1014, 431)
        Me.btnStartTransfer.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnStartTransfer.Name = "btnStartTransfer"
        Me.btnStartTransfer.Size = New System.Drawing.Size(189, 55)
        Me.btnStartTransfer.TabIndex = 27
        Me.btnStartTransfer.Text = "Start Transfer"
        Me.btnStartTransfer.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(638, 275)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(167, 17)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Access-Datenbank (Pfad):"
        '
        'txtAccDBFullPath
        '
        Me.txtAccDBFullPath.Location = New System.Drawing.Point(638, 296)
        Me.txtAccDBFullPath.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtAccDBFullPath.Name = "txtAccDBFullPath"
        Me.txtAccDBFullPath.Size = New System.Drawing.Size(511, 24)
        Me.txtAccDBFullPath.TabIndex = 16
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(23, 115)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(220, 17)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "SQL-Server (Server\Instanzname):"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(637, 193)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(217, 17)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "SQL-Server Datenbank-Name:"
        '
        'txtSqlSrvUser
        '
        Me.txtSqlSrvUser.Location = New System.Drawing.Point(81, 65)
        Me.txtSqlSrvUser.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtSqlSrvUser.Name = "txtSqlSrvUser"
        Me.txtSqlSrvUser.Size = New System.Drawing.Size(158, 24)
        Me.txtSqlSrvUser.TabIndex = 1
        Me.txtSqlSrvUser.Text = "sa"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(35, 68)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(40, 17)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "User:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(272, 68)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 17)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Kennwort:"
        '
        'txtSqlSrvPassword
        '
        Me.txtSqlSrvPassword.Location = New System.Drawing.Point(359, 65)
        Me.txtSqlSrvPassword.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtSqlSrvPassword.Name = "txtSqlSrvPassword"
        Me.txtSqlSrvPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSqlSrvPassword.Size = New System.Drawing.Size(149, 24)
        Me.txtSqlSrvPassword.TabIndex = 3
        '
        'cbxSqlSrvTrustedConnection
        '
        Me.cbxSqlSrvTrustedConnection.AutoSize = True
        Me.cbxSqlSrvTrustedConnection.Location = New System.Drawing.Point(38, 37)
        Me.cbxSqlSrvTrustedConnection.Name = "cbxSqlSrvTrustedConnection"
        Me.cbxSqlSrvTrustedConnection.Size = New System.Drawing.Size(501, 21)
        Me.cbxSqlSrvTrustedConnection.TabIndex = 4
        Me.cbxSqlSrvTrustedConnection.Text = "Trusted Connection (ohne Kennwort über aktuellen Windows Domänen-User)"
        Me.cbxSqlSrvTrustedConnection.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.DimGray
        Me.Label7.Location = New System.Drawing.Point(638, 331)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(150, 17)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Kennwort (Access-DB):"
        '
        'txtAccDBPassword
        '
        Me.txtAccDBPassword.BackColor = System.Drawing.Color.Gainsboro
        Me.txtAccDBPassword.Location = New System.Drawing.Point(795, 328)
        Me.txtAccDBPassword.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtAccDBPassword.Name = "txtAccDBPassword"
        Me.txtAccDBPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtAccDBPassword.Size = New System.Drawing.Size(196, 24)
        Me.txtAccDBPassword.TabIndex = 19
        Me.txtAccDBPassword.Text = "$OnDbName$"
        '
        'btnSelectAccDBPath
        '
        Me.btnSelectAccDBPath.Location = New System.Drawing.Point(1157, 296)
        Me.btnSelectAccDBPath.Name = "btnSelectAccDBPath"
        Me.btnSelectAccDBPath.Size = New System.Drawing.Size(45, 24)
        Me.btnSelectAccDBPath.TabIndex = 17
        Me.btnSelectAccDBPath.Text = "···"
        Me.btnSelectAccDBPath.UseVisualStyleBackColor = True
        '
        'pgbRecords
        '
        Me.pgbRecords.Location = New System.Drawing.Point(638, 463)
        Me.pgbRecords.Name = "pgbRecords"
        Me.pgbRecords.Size = New System.Drawing.Size(353, 23)
        Me.pgbRecords.TabIndex = 26
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(382, 115)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(58, 17)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Port-Nr:"
        '
        'lblCurTblName
        '
        Me.lblCurTblName.Location = New System.Drawing.Point(638, 361)
        Me.lblCurTblName.Name = "lblCurTblName"
        Me.lblCurTblName.Size = New System.Drawing.Size(565, 29)
        Me.lblCurTblName.TabIndex = 23
        Me.lblCurTblName.Text = "---"
        '
        'txtSqlSrvPort
        '
        Me.txtSqlSrvPort.Location = New System.Drawing.Point(385, 136)
        Me.txtSqlSrvPort.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtSqlSrvPort.Name = "txtSqlSrvPort"
        Me.txtSqlSrvPort.Size = New System.Drawing.Size(150, 24)
        Me.txtSqlSrvPort.TabIndex = 7
        '
        'pgbTables
        '
        Me.pgbTables.Location = New System.Drawing.Point(638, 431)
        Me.pgbTables.Name = "pgbTables"
        Me.pgbTables.Size = New System.Drawing.Size(353, 23)
        Me.pgbTables.TabIndex = 25
        '
        'lblWorkIndic
        '
        Me.lblWorkIndic.Location = New System.Drawing.Point(638, 399)
        Me.lblWorkIndic.Name = "lblWorkIndic"
        Me.lblWorkIndic.Size = New System.Drawing.Size(564, 29)
        Me.lblWorkIndic.TabIndex = 24
        Me.lblWorkIndic.Text = "---"
        '
        'cboBlkCpyBatchSize
        '
        Me.cboBlkCpyBatchSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBlkCpyBatchSize.FormattingEnabled = True
        Me.cboBlkCpyBatchSize.Items.AddRange(New Object() {"100", "500", "1000", "2000", "5000", "10000"})
        Me.cboBlkCpyBatchSize.Location = New System.Drawing.Point(922, 492)
        Me.cboBlkCpyBatchSize.Name = "cboBlkCpyBatchSize"
        Me.cboBlkCpyBatchSize.Size = New System.Drawing.Size(69, 24)
        Me.cboBlkCpyBatchSize.TabIndex = 29
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(840, 490)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(76, 17)
        Me.Label9.TabIndex = 28
        Me.Label9.Text = "Batch-Size:"
        '
        'btnListSQLSrvInstanzes
        '
        Me.btnListSQLSrvInstanzes.Location = New System.Drawing.Point(271, 134)
        Me.btnListSQLSrvInstanzes.Name = "btnListSQLSrvInstanzes"
        Me.btnListSQLSrvInstanzes.Size = New System.Drawing.Size(45, 26)
        Me.btnListSQLSrvInstanzes.TabIndex = 6
        Me.btnListSQLSrvInstanzes.Text = "···"
        Me.btnListSQLSrvInstanzes.UseVisualStyleBackColor = True
        '
        'cboSqlSrvName
        '
        Me.cboSqlSrvName.FormattingEnabled = True
        Me.cboSqlSrvName.Location = New System.Drawing.Point(26, 136)
        Me.cboSqlSrvName.Name = "cboSqlSrvName"
        Me.cboSqlSrvName.Size = New System.Drawing.Size(239, 24)
        Me.cboSqlSrvName.TabIndex = 5
        '
        'gbxSQLServerLogin
        '
        Me.gbxSQLServerLogin.Controls.Add(Me.btnTestSqlSrvCnn)
        Me.gbxSQLServerLogin.Controls.Add(Me.cbxSqlSrvTrustedConnection)
        Me.gbxSQLServerLogin.Controls.Add(Me.txtSqlSrvUser)
        Me.gbxSQLServerLogin.Controls.Add(Me.Label5)
        Me.gbxSQLServerLogin.Controls.Add(Me.txtSqlSrvPassword)
        Me.gbxSQLServerLogin.Controls.Add(Me.Label6)
        Me.gbxSQLServerLogin.Location = New System.Drawing.Point(27, 181)
        Me.gbxSQLServerLogin.Name = "gbxSQLServerLogin"
        Me.gbxSQLServerLogin.Size = New System.Drawing.Size(559, 166)
        Me.gbxSQLServerLogin.TabIndex = 11
        Me.gbxSQLServerLogin.TabStop = False
        Me.gbxSQLServerLogin.Text = "SQL-Server Login (mit sysadmin-Berechtigung):"
        '
        'btnTestSqlSrvCnn
        '
        Me.btnTestSqlSrvCnn.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnTestSqlSrvCnn.ForeColor = System.Drawing.Color.Navy
        Me.btnTestSqlSrvCnn.Location = New System.Drawing.Point(275, 100)
        Me.btnTestSqlSrvCnn.Name = "btnTestSqlSrvCnn"
        Me.btnTestSqlSrvCnn.Size = New System.Drawing.Size(233, 55)
        Me.btnTestSqlSrvCnn.TabIndex = 31
        Me.btnTestSqlSrvCnn.Text = "Login" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(connection herstellen)"
        Me.btnTestSqlSrvCnn.UseVisualStyleBackColor = True
        '
        'cboSqlSrvDatabase
        '
        Me.cboSqlSrvDatabase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSqlSrvDatabase.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cboSqlSrvDatabase.FormattingEnabled = True
        Me.cboSqlSrvDatabase.Location = New System.Drawing.Point(637, 213)
        Me.cboSqlSrvDatabase.Name = "cboSqlSrvDatabase"
        Me.cboSqlSrvDatabase.Size = New System.Drawing.Size(239, 24)
        Me.cboSqlSrvDatabase.TabIndex = 14
        '
        'btnStartCreateDataBase
        '
        Me.btnStartCreateDataBase.Enabled = False
        Me.btnStartCreateDataBase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.btnStartCreateDataBase.ForeColor = System.Drawing.Color.Navy
        Me.btnStartCreateDataBase.Location = New System.Drawing.Point(637, 127)
        Me.btnStartCreateDataBase.Name = "btnStartCreateDataBase"
        Me.btnStartCreateDataBase.Size = New System.Drawing.Size(329, 24)
        Me.btnStartCreateDataBase.TabIndex = 10
        Me.btnStartCreateDataBase.Text = "XXX (b) Datenbank anlegen (einzelne DB) XXX"
        Me.btnStartCreateDataBase.UseVisualStyleBackColor = True
        Me.btnStartCreateDataBase.Visible = False
        '
        'lblSQLServerVerbindung
        '
        Me.lblSQLServerVerbindung.AutoSize = True
        Me.lblSQLServerVerbindung.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSQLServerVerbindung.ForeColor = System.Drawing.Color.Maroon
        Me.lblSQLServerVerbindung.Location = New System.Drawing.Point(23, 74)
        Me.lblSQLServerVerbindung.Name = "lblSQLServerVerbindung"
        Me.lblSQLServerVerbindung.Size = New System.Drawing.Size(231, 23)
        Me.lblSQLServerVerbindung.TabIndex = 0
        Me.lblSQLServerVerbindung.Text = "1: SQL-Server Verbindung"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Maroon
        Me.Label10.Location = New System.Drawing.Point(637, 156)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(350, 23)
        Me.Label10.TabIndex = 12
        Me.Label10.Text = "4: Datentransfer (Access -> SQL-Server)"
        '
        'txtSqlSrvInfosShow
        '
        Me.txtSqlSrvInfosShow.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSqlSrvInfosShow.Location = New System.Drawing.Point(26, 383)
        Me.txtSqlSrvInfosShow.Multiline = True
        Me.txtSqlSrvInfosShow.Name = "txtSqlSrvInfosShow"
        Me.txtSqlSrvInfosShow.ReadOnly = True
        Me.txtSqlSrvInfosShow.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtSqlSrvInfosShow.Size = New System.Drawing.Size(560, 193)
        Me.txtSqlSrvInfosShow.TabIndex = 31
        Me.txtSqlSrvInfosShow.Text = "---"
        '
        'btnTools
        '
        Me.btnTools.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnTools.ForeColor = System.Drawing.Color.Navy
        Me.btnTools.Location = New System.Drawing.Point(1014, 597)
        Me.btnTools.Name = "btnTools"
        Me.btnTools.Size = New System.Drawing.Size(187, 55)
        Me.btnTools.TabIndex = 32
        Me.btnTools.Text = "LogIns anlegen..."
        Me.btnTools.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.Maroon
        Me.Label12.Location = New System.Drawing.Point(634, 20)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(302, 23)
        Me.Label12.TabIndex = 33
        Me.Label12.Text = "2: SteriBase-System-Login anlegen"
        '
        'btnCreateSBSysAdminLogin
        '
        Me.btnCreateSBSysAdminLogin.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnCreateSBSysAdminLogin.ForeColor = System.Drawing.Color.Navy
        Me.btnCreateSBSysAdminLogin.Location = New System.Drawing.Point(1013, 7)
        Me.btnCreateSBSysAdminLogin.Name = "btnCreateSBSysAdminLogin"
        Me.btnCreateSBSysAdminLogin.Size = New System.Drawing.Size(188, 55)
        Me.btnCreateSBSysAdminLogin.TabIndex = 34
        Me.btnCreateSBSysAdminLogin.Text = "Login anlegen"
        Me.btnCreateSBSysAdminLogin.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.Maroon
        Me.Label13.Location = New System.Drawing.Point(637, 566)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(414, 23)
        Me.Label13.TabIndex = 35
        Me.Label13.Text = "5: SQL-Server LogIns / Berechtigungen anlegen"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(26, 360)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(117, 17)
        Me.Label14.TabIndex = 36
        Me.Label14.Text = "SQL-Server Infos:"
        '
        'lblAccDBInfoShow
        '
        Me.lblAccDBInfoShow.Location = New System.Drawing.Point(994, 216)
        Me.lblAccDBInfoShow.Name = "lblAccDBInfoShow"
        Me.lblAccDBInfoShow.Size = New System.Drawing.Size(228, 73)
        Me.lblAccDBInfoShow.TabIndex = 37
        Me.lblAccDBInfoShow.Text = "---"
        Me.lblAccDBInfoShow.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'cbxOpenAccessDBExclusive
        '
        Me.cbxOpenAccessDBExclusive.AutoSize = True
        Me.cbxOpenAccessDBExclusive.Checked = True
        Me.cbxOpenAccessDBExclusive.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxOpenAccessDBExclusive.Location = New System.Drawing.Point(819, 275)
        Me.cbxOpenAccessDBExclusive.Name = "cbxOpenAccessDBExclusive"
        Me.cbxOpenAccessDBExclusive.Size = New System.Drawing.Size(121, 21)
        Me.cbxOpenAccessDBExclusive.TabIndex = 38
        Me.cbxOpenAccessDBExclusive.Text = "Exklusiv Öffnen"
        Me.cbxOpenAccessDBExclusive.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.ForeColor = System.Drawing.Color.Maroon
        Me.Label15.Location = New System.Drawing.Point(1011, 490)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(218, 39)
        Me.Label15.TabIndex = 39
        Me.Label15.Text = "Bestehende Daten werden vor dem Transfer GELÖSCHT!"
        '
        'cboBlkCpyTimeout
        '
        Me.cboBlkCpyTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBlkCpyTimeout.FormattingEnabled = True
        Me.cboBlkCpyTimeout.Items.AddRange(New Object() {"30", "100", "300", "600", "1200", "2400", "4800", "0"})
        Me.cboBlkCpyTimeout.Location = New System.Drawing.Point(728, 492)
        Me.cboBlkCpyTimeout.Name = "cboBlkCpyTimeout"
        Me.cboBlkCpyTimeout.Size = New System.Drawing.Size(73, 24)
        Me.cboBlkCpyTimeout.TabIndex = 40
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(638, 490)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(83, 17)
        Me.Label16.TabIndex = 41
        Me.Label16.Text = "Timeout (s):"
        '
        'btnSqlDBTools
        '
        Me.btnSqlDBTools.Enabled = False
        Me.btnSqlDBTools.Location = New System.Drawing.Point(899, 213)
        Me.btnSqlDBTools.Name = "btnSqlDBTools"
        Me.btnSqlDBTools.Size = New System.Drawing.Size(91, 25)
        Me.btnSqlDBTools.TabIndex = 42
        Me.btnSqlDBTools.Text = "Tools..."
        Me.btnSqlDBTools.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.Color.Maroon
        Me.Label17.Location = New System.Drawing.Point(637, 95)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(318, 23)
        Me.Label17.TabIndex = 43
        Me.Label17.Text = "3: SQL-Server Datenbanken anlegen"
        '
        'btnAccDBTools
        '
        Me.btnAccDBTools.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnAccDBTools.Location = New System.Drawing.Point(1014, 326)
        Me.btnAccDBTools.Name = "btnAccDBTools"
        Me.btnAccDBTools.Size = New System.Drawing.Size(189, 55)
        Me.btnAccDBTools.TabIndex = 44
        Me.btnAccDBTools.Text = "Vorbereitung / Tools..."
        Me.btnAccDBTools.UseVisualStyleBackColor = True
        '
        'lbxExistDBList
        '
        Me.lbxExistDBList.BackColor = System.Drawing.SystemColors.Control
        Me.lbxExistDBList.FormattingEnabled = True
        Me.lbxExistDBList.ItemHeight = 16
        Me.lbxExistDBList.Location = New System.Drawing.Point(26, 598)
        Me.lbxExistDBList.Name = "lbxExistDBList"
        Me.lbxExistDBList.Size = New System.Drawing.Size(345, 116)
        Me.lbxExistDBList.TabIndex = 32
        '
        'btnCreateIXLAROUpdShareFolder
        '
        Me.btnCreateIXLAROUpdShareFolder.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnCreateIXLAROUpdShareFolder.Location = New System.Drawing.Point(386, 582)
        Me.btnCreateIXLAROUpdShareFolder.Name = "btnCreateIXLAROUpdShareFolder"
        Me.btnCreateIXLAROUpdShareFolder.Size = New System.Drawing.Size(201, 55)
        Me.btnCreateIXLAROUpdShareFolder.TabIndex = 45
        Me.btnCreateIXLAROUpdShareFolder.Text = "'IXLAROUpdateShare'" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Verzeichnis erstellen"
        Me.btnCreateIXLAROUpdShareFolder.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(26, 578)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(173, 17)
        Me.Label4.TabIndex = 46
        Me.Label4.Text = "Vorhandene Datenbanken:"
        '
        'btnSQLSrvConfigMgr
        '
        Me.btnSQLSrvConfigMgr.Location = New System.Drawing.Point(271, 62)
        Me.btnSQLSrvConfigMgr.Name = "btnSQLSrvConfigMgr"
        Me.btnSQLSrvConfigMgr.Size = New System.Drawing.Size(264, 35)
        Me.btnSQLSrvConfigMgr.TabIndex = 47
        Me.btnSQLSrvConfigMgr.Text = "SQL-Server Configuration-Mgr."
        Me.btnSQLSrvConfigMgr.UseVisualStyleBackColor = True
        '
        'btnStartCreateDataBases
        '
        Me.btnStartCreateDataBases.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnStartCreateDataBases.Location = New System.Drawing.Point(1014, 82)
        Me.btnStartCreateDataBases.Name = "btnStartCreateDataBases"
        Me.btnStartCreateDataBases.Size = New System.Drawing.Size(188, 55)
        Me.btnStartCreateDataBases.TabIndex = 48
        Me.btnStartCreateDataBases.Text = "Datenbank(en) anlegen..."
        Me.btnStartCreateDataBases.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.Maroon
        Me.Label11.Location = New System.Drawing.Point(25, 20)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(224, 23)
        Me.Label11.TabIndex = 49
        Me.Label11.Text = "0: SQL-Server Installation"
        '
        'btnSqlSrvInstall
        '
        Me.btnSqlSrvInstall.Location = New System.Drawing.Point(271, 12)
        Me.btnSqlSrvInstall.Name = "btnSqlSrvInstall"
        Me.btnSqlSrvInstall.Size = New System.Drawing.Size(264, 35)
        Me.btnSqlSrvInstall.TabIndex = 50
        Me.btnSqlSrvInstall.Text = "SQL-Server Installation"
        Me.btnSqlSrvInstall.UseVisualStyleBackColor = True
        '
        'btnFileServerCopy
        '
        Me.btnFileServerCopy.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnFileServerCopy.Location = New System.Drawing.Point(386, 643)
        Me.btnFileServerCopy.Name = "btnFileServerCopy"
        Me.btnFileServerCopy.Size = New System.Drawing.Size(201, 71)
        Me.btnFileServerCopy.TabIndex = 51
        Me.btnFileServerCopy.Text = "File-Server" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Data-Verzeichnis(se))" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "umziehen"
        Me.btnFileServerCopy.UseVisualStyleBackColor = True
        '
        'btnCreateSBUsrLogInList
        '
        Me.btnCreateSBUsrLogInList.Location = New System.Drawing.Point(637, 597)
        Me.btnCreateSBUsrLogInList.Name = "btnCreateSBUsrLogInList"
        Me.btnCreateSBUsrLogInList.Size = New System.Drawing.Size(239, 55)
        Me.btnCreateSBUsrLogInList.TabIndex = 52
        Me.btnCreateSBUsrLogInList.Text = "Liste der aktiven SB-User mit" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "initial Password erzeugen"
        Me.btnCreateSBUsrLogInList.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 10000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'cbxRecoverMode
        '
        Me.cbxRecoverMode.AutoSize = True
        Me.cbxRecoverMode.Enabled = False
        Me.cbxRecoverMode.Location = New System.Drawing.Point(637, 251)
        Me.cbxRecoverMode.Name = "cbxRecoverMode"
        Me.cbxRecoverMode.Size = New System.Drawing.Size(148, 21)
        Me.cbxRecoverMode.TabIndex = 53
        Me.cbxRecoverMode.Text = "Recover History-DB"
        Me.cbxRecoverMode.UseVisualStyleBackColor = True
        '
        'cbxSkipPrepareHistroyDB
        '
        Me.cbxSkipPrepareHistroyDB.AutoSize = True
        Me.cbxSkipPrepareHistroyDB.Location = New System.Drawing.Point(795, 251)
        Me.cbxSkipPrepareHistroyDB.Name = "cbxSkipPrepareHistroyDB"
        Me.cbxSkipPrepareHistroyDB.Size = New System.Drawing.Size(103, 21)
        Me.cbxSkipPrepareHistroyDB.TabIndex = 54
        Me.cbxSkipPrepareHistroyDB.Text = "Skip Prepare"
        Me.cbxSkipPrepareHistroyDB.UseVisualStyleBackColor = True
        Me.cbxSkipPrepareHistroyDB.Visible = False
        '
        'cbxUse500DBsMigr
        '
        Me.cbxUse500DBsMigr.AutoSize = True
        Me.cbxUse500DBsMigr.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbxUse500DBsMigr.Location = New System.Drawing.Point(1054, 140)
        Me.cbxUse500DBsMigr.Name = "cbxUse500DBsMigr"
        Me.cbxUse500DBsMigr.Size = New System.Drawing.Size(147, 55)
        Me.cbxUse500DBsMigr.TabIndex = 55
        Me.cbxUse500DBsMigr.Text = "Verwende 5.00 DBs" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(für nachfolgende " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Access-Migration)"
        Me.ToolTip1.SetToolTip(Me.cbxUse500DBsMigr, "Wenn nachfolgend die Access-DBs migriert werden sollen, dann muss zunächst die 5.0" &
        "0 Version  der SQL.Server.DBs angelegt werden, dann migriert weerden und am Ende " &
        "die normalen Updates laufen")
        Me.cbxUse500DBsMigr.UseVisualStyleBackColor = True
        '
        'frm_MM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(1238, 738)
        Me.Controls.Add(Me.cbxUse500DBsMigr)
        Me.Controls.Add(Me.cbxSkipPrepareHistroyDB)
        Me.Controls.Add(Me.cbxRecoverMode)
        Me.Controls.Add(Me.btnCreateSBUsrLogInList)
        Me.Controls.Add(Me.btnFileServerCopy)
        Me.Controls.Add(Me.btnSqlSrvInstall)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.btnStartCreateDataBases)
        Me.Controls.Add(Me.btnSQLSrvConfigMgr)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnCreateIXLAROUpdShareFolder)
        Me.Controls.Add(Me.lbxExistDBList)
        Me.Controls.Add(Me.btnAccDBTools)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.btnSqlDBTools)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.cboBlkCpyTimeout)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.cbxOpenAccessDBExclusive)
        Me.Controls.Add(Me.lblAccDBInfoShow)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.btnCreateSBSysAdminLogin)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.btnTools)
        Me.Controls.Add(Me.txtSqlSrvInfosShow)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.lblSQLServerVerbindung)
        Me.Controls.Add(Me.btnStartCreateDataBase)
        Me.Controls.Add(Me.cboSqlSrvDatabase)
        Me.Controls.Add(Me.gbxSQLServerLogin)
        Me.Controls.Add(Me.cboSqlSrvName)
        Me.Controls.Add(Me.btnListSQLSrvInstanzes)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.cboBlkCpyBatchSize)
        Me.Controls.Add(Me.lblWorkIndic)
        Me.Controls.Add(Me.pgbTables)
        Me.Controls.Add(Me.txtSqlSrvPort)
        Me.Controls.Add(Me.lblCurTblName)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.pgbRecords)
        Me.Controls.Add(Me.btnSelectAccDBPath)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtAccDBPassword)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtAccDBFullPath)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnStartTransfer)
        Me.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frm_MM"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Datenmigration: MS Access -> MS SQL-Server"
        Me.gbxSQLServerLogin.ResumeLayout(False)
        Me.gbxSQLServerLogin.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
