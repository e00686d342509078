<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.btnBuildPRezDoc = New System.Windows.Forms.Button()
        Me.btnSendFilesToServer = New System.Windows.Forms.Button()
        Me.btnStorniereRezept = New System.Windows.Forms.Button()
        Me.txtStornoTransaktionsNr = New System.Windows.Forms.TextBox()
        Me.lblTransaktionsNummer = New System.Windows.Forms.Label()
        Me.lblSQL_Crit = New System.Windows.Forms.Label()
        Me.txtSQL_Crit = New System.Windows.Forms.TextBox()
        Me.btnLadeStatusRezept = New System.Windows.Forms.Button()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.optStatusPer = New System.Windows.Forms.GroupBox()
        Me.cbxStatusPerTransaktionsNr = New System.Windows.Forms.RadioButton()
        Me.cbxStatusPerStatus = New System.Windows.Forms.RadioButton()
        Me.cbxStatusPerLieferID = New System.Windows.Forms.RadioButton()
        Me.txtTransaktionsNr = New System.Windows.Forms.TextBox()
        Me.cboLieferIDStatusFilter = New System.Windows.Forms.ComboBox()
        Me.txtLieferId = New System.Windows.Forms.TextBox()
        Me.cboStatusFilter = New System.Windows.Forms.ComboBox()
        Me.cbxMarkAsTEST = New System.Windows.Forms.CheckBox()
        Me.txtBrowserURL = New System.Windows.Forms.TextBox()
        Me.lblCurSendBlockFileName = New System.Windows.Forms.Label()
        Me.lblCurSendBlockFileCnt = New System.Windows.Forms.Label()
        Me.lblLieferIdReturn = New System.Windows.Forms.Label()
        Me.tab1 = New System.Windows.Forms.TabControl()
        Me.tpgDocBuild = New System.Windows.Forms.TabPage()
        Me.dtmeRezTimeStampOp_Crit = New System.Windows.Forms.ComboBox()
        Me.cboRezAbrIK_Crit = New System.Windows.Forms.ComboBox()
        Me.cbxPKV = New System.Windows.Forms.CheckBox()
        Me.cbxGKV = New System.Windows.Forms.CheckBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cbxRezAbrAbgDatExcludeNotNULL = New System.Windows.Forms.CheckBox()
        Me.txtSendBlockSize = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbxSQL_AND_Crit = New System.Windows.Forms.CheckBox()
        Me.lblInfoIK_Crit = New System.Windows.Forms.Label()
        Me.dtmeRezTimeStamp_Crit = New System.Windows.Forms.DateTimePicker()
        Me.dtmRezPrintDatBis_Crit = New System.Windows.Forms.DateTimePicker()
        Me.dtmRezPrintDatVon_Crit = New System.Windows.Forms.DateTimePicker()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txteRezTransNo_Crit = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lbleRezTransNo_Crit = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnRezListShow = New System.Windows.Forms.Button()
        Me.btnDeleteToSendFiles = New System.Windows.Forms.Button()
        Me.tpgSendFiles = New System.Windows.Forms.TabPage()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnRefreshToSendFilesList = New System.Windows.Forms.Button()
        Me.btnSetAllToSendFilesUnChecked = New System.Windows.Forms.Button()
        Me.btnSetAllToSendFilesChecked = New System.Windows.Forms.Button()
        Me.lbxToSendFilesList = New System.Windows.Forms.CheckedListBox()
        Me.tpgStatus = New System.Windows.Forms.TabPage()
        Me.txtStatusErstellungsJahr = New System.Windows.Forms.TextBox()
        Me.lblStatusErstellungsJahr = New System.Windows.Forms.Label()
        Me.tpgStorno = New System.Windows.Forms.TabPage()
        Me.txtStornoErstellungsJahr = New System.Windows.Forms.TextBox()
        Me.lblStornoErstellungsJahr = New System.Windows.Forms.Label()
        Me.tpgSettings = New System.Windows.Forms.TabPage()
        Me.txtSetpw = New System.Windows.Forms.MaskedTextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.btnTestWebServiceInIE = New System.Windows.Forms.Button()
        Me.btnSaveConfigAsDialog = New System.Windows.Forms.Button()
        Me.btnLoadConfigDialog = New System.Windows.Forms.Button()
        Me.btnDoAutoConfig = New System.Windows.Forms.Button()
        Me.btnOpenFolderDlgFiveRxToSendFolderFullPath = New System.Windows.Forms.Button()
        Me.btnOpenFileDlgSBMainDB = New System.Windows.Forms.Button()
        Me.btnSaveApplConfig = New System.Windows.Forms.Button()
        Me.btnOpenConfigInNotepad = New System.Windows.Forms.Button()
        Me.btnOpenConfigInIE = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtSetapoIk = New System.Windows.Forms.TextBox()
        Me.txtSetrzKdNr = New System.Windows.Forms.TextBox()
        Me.txtSetWebServiceAdress = New System.Windows.Forms.TextBox()
        Me.txtSetFiveRxToSendFolderFullPath = New System.Windows.Forms.TextBox()
        Me.txtSetSBDatFullPath = New System.Windows.Forms.TextBox()
        Me.tpgSpecial = New System.Windows.Forms.TabPage()
        Me.btnStartPRIVABEX = New System.Windows.Forms.Button()
        Me.txtSpecAct = New System.Windows.Forms.TextBox()
        Me.btnRunSpecAct = New System.Windows.Forms.Button()
        Me.btnLadeVersionFiveRxService = New System.Windows.Forms.Button()
        Me.optStatusPer.SuspendLayout()
        Me.tab1.SuspendLayout()
        Me.tpgDocBuild.SuspendLayout()
        Me.tpgSendFiles.SuspendLayout()
        Me.tpgStatus.SuspendLayout()
        Me.tpgStorno.SuspendLayout()
        Me.tpgSettings.SuspendLayout()
        Me.tpgSpecial.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnBuildPRezDoc
        '
        Me.btnBuildPRezDoc.BackColor = System.Drawing.Color.Bisque
        Me.btnBuildPRezDoc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBuildPRezDoc.Location = New System.Drawing.Point(16, 134)
        Me.btnBuildPRezDoc.Name = "btnBuildPRezDoc"
        Me.btnBuildPRezDoc.Size = New System.Drawing.Size(197, 30)
        Me.btnBuildPRezDoc.TabIndex = 0
        Me.btnBuildPRezDoc.Text = "Sende-Daten generieren"
        Me.btnBuildPRezDoc.UseVisualStyleBackColor = False
        '
        'btnSendFilesToServer
        '
        Me.btnSendFilesToServer.BackColor = System.Drawing.Color.Bisque
        Me.btnSendFilesToServer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSendFilesToServer.Location = New System.Drawing.Point(6, 6)
        Me.btnSendFilesToServer.Name = "btnSendFilesToServer"
        Me.btnSendFilesToServer.Size = New System.Drawing.Size(142, 30)
        Me.btnSendFilesToServer.TabIndex = 2
        Me.btnSendFilesToServer.Text = "Versenden"
        Me.btnSendFilesToServer.UseVisualStyleBackColor = False
        '
        'btnStorniereRezept
        '
        Me.btnStorniereRezept.BackColor = System.Drawing.Color.Bisque
        Me.btnStorniereRezept.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStorniereRezept.Location = New System.Drawing.Point(182, 85)
        Me.btnStorniereRezept.Name = "btnStorniereRezept"
        Me.btnStorniereRezept.Size = New System.Drawing.Size(142, 30)
        Me.btnStorniereRezept.TabIndex = 3
        Me.btnStorniereRezept.Text = "Stornieren"
        Me.btnStorniereRezept.UseVisualStyleBackColor = False
        '
        'txtStornoTransaktionsNr
        '
        Me.txtStornoTransaktionsNr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStornoTransaktionsNr.Location = New System.Drawing.Point(21, 42)
        Me.txtStornoTransaktionsNr.Name = "txtStornoTransaktionsNr"
        Me.txtStornoTransaktionsNr.Size = New System.Drawing.Size(146, 22)
        Me.txtStornoTransaktionsNr.TabIndex = 4
        '
        'lblTransaktionsNummer
        '
        Me.lblTransaktionsNummer.AutoSize = True
        Me.lblTransaktionsNummer.Location = New System.Drawing.Point(18, 23)
        Me.lblTransaktionsNummer.Name = "lblTransaktionsNummer"
        Me.lblTransaktionsNummer.Size = New System.Drawing.Size(140, 14)
        Me.lblTransaktionsNummer.TabIndex = 5
        Me.lblTransaktionsNummer.Text = "Transaktions-Nummer"
        '
        'lblSQL_Crit
        '
        Me.lblSQL_Crit.AutoSize = True
        Me.lblSQL_Crit.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSQL_Crit.Location = New System.Drawing.Point(528, 201)
        Me.lblSQL_Crit.Name = "lblSQL_Crit"
        Me.lblSQL_Crit.Size = New System.Drawing.Size(219, 14)
        Me.lblSQL_Crit.TabIndex = 7
        Me.lblSQL_Crit.Text = "Spezial Rezept-Kriterien-Auswahl (SQL)"
        '
        'txtSQL_Crit
        '
        Me.txtSQL_Crit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSQL_Crit.Location = New System.Drawing.Point(531, 218)
        Me.txtSQL_Crit.Name = "txtSQL_Crit"
        Me.txtSQL_Crit.Size = New System.Drawing.Size(366, 22)
        Me.txtSQL_Crit.TabIndex = 6
        '
        'btnLadeStatusRezept
        '
        Me.btnLadeStatusRezept.BackColor = System.Drawing.Color.Bisque
        Me.btnLadeStatusRezept.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLadeStatusRezept.Location = New System.Drawing.Point(475, 51)
        Me.btnLadeStatusRezept.Name = "btnLadeStatusRezept"
        Me.btnLadeStatusRezept.Size = New System.Drawing.Size(142, 30)
        Me.btnLadeStatusRezept.TabIndex = 3
        Me.btnLadeStatusRezept.Text = "Status abfragen"
        Me.btnLadeStatusRezept.UseVisualStyleBackColor = False
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowser1.Location = New System.Drawing.Point(10, 297)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(913, 369)
        Me.WebBrowser1.TabIndex = 11
        '
        'optStatusPer
        '
        Me.optStatusPer.Controls.Add(Me.cbxStatusPerTransaktionsNr)
        Me.optStatusPer.Controls.Add(Me.cbxStatusPerStatus)
        Me.optStatusPer.Controls.Add(Me.cbxStatusPerLieferID)
        Me.optStatusPer.Location = New System.Drawing.Point(13, 16)
        Me.optStatusPer.Name = "optStatusPer"
        Me.optStatusPer.Size = New System.Drawing.Size(178, 100)
        Me.optStatusPer.TabIndex = 0
        Me.optStatusPer.TabStop = False
        Me.optStatusPer.Text = "Modus per ..."
        '
        'cbxStatusPerTransaktionsNr
        '
        Me.cbxStatusPerTransaktionsNr.Checked = True
        Me.cbxStatusPerTransaktionsNr.Location = New System.Drawing.Point(26, 67)
        Me.cbxStatusPerTransaktionsNr.Name = "cbxStatusPerTransaktionsNr"
        Me.cbxStatusPerTransaktionsNr.Size = New System.Drawing.Size(146, 18)
        Me.cbxStatusPerTransaktionsNr.TabIndex = 2
        Me.cbxStatusPerTransaktionsNr.TabStop = True
        Me.cbxStatusPerTransaktionsNr.Tag = "perRezeptID"
        Me.cbxStatusPerTransaktionsNr.Text = "Transaktions-Nr"
        Me.cbxStatusPerTransaktionsNr.UseVisualStyleBackColor = True
        '
        'cbxStatusPerStatus
        '
        Me.cbxStatusPerStatus.Location = New System.Drawing.Point(26, 41)
        Me.cbxStatusPerStatus.Name = "cbxStatusPerStatus"
        Me.cbxStatusPerStatus.Size = New System.Drawing.Size(133, 21)
        Me.cbxStatusPerStatus.TabIndex = 1
        Me.cbxStatusPerStatus.TabStop = True
        Me.cbxStatusPerStatus.Tag = "perStatus"
        Me.cbxStatusPerStatus.Text = "Status"
        Me.cbxStatusPerStatus.UseVisualStyleBackColor = True
        '
        'cbxStatusPerLieferID
        '
        Me.cbxStatusPerLieferID.Location = New System.Drawing.Point(26, 20)
        Me.cbxStatusPerLieferID.Name = "cbxStatusPerLieferID"
        Me.cbxStatusPerLieferID.Size = New System.Drawing.Size(133, 18)
        Me.cbxStatusPerLieferID.TabIndex = 0
        Me.cbxStatusPerLieferID.TabStop = True
        Me.cbxStatusPerLieferID.Tag = "perLieferID"
        Me.cbxStatusPerLieferID.Text = "Liefer-ID"
        Me.cbxStatusPerLieferID.UseVisualStyleBackColor = True
        '
        'txtTransaktionsNr
        '
        Me.txtTransaktionsNr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTransaktionsNr.Location = New System.Drawing.Point(197, 79)
        Me.txtTransaktionsNr.Name = "txtTransaktionsNr"
        Me.txtTransaktionsNr.Size = New System.Drawing.Size(123, 22)
        Me.txtTransaktionsNr.TabIndex = 1
        '
        'cboLieferIDStatusFilter
        '
        Me.cboLieferIDStatusFilter.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cboLieferIDStatusFilter.FormattingEnabled = True
        Me.cboLieferIDStatusFilter.Items.AddRange(New Object() {"ALLE", "BEANSTANDETE", "FEHLER", "VERBESSERBAR"})
        Me.cboLieferIDStatusFilter.Location = New System.Drawing.Point(326, 32)
        Me.cboLieferIDStatusFilter.Name = "cboLieferIDStatusFilter"
        Me.cboLieferIDStatusFilter.Size = New System.Drawing.Size(121, 22)
        Me.cboLieferIDStatusFilter.TabIndex = 5
        '
        'txtLieferId
        '
        Me.txtLieferId.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLieferId.Location = New System.Drawing.Point(197, 32)
        Me.txtLieferId.Name = "txtLieferId"
        Me.txtLieferId.Size = New System.Drawing.Size(123, 22)
        Me.txtLieferId.TabIndex = 4
        '
        'cboStatusFilter
        '
        Me.cboStatusFilter.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cboStatusFilter.FormattingEnabled = True
        Me.cboStatusFilter.Items.AddRange(New Object() {"ALLE", "BEANSTANDETE", "FEHLER", "VERBESSERBAR"})
        Me.cboStatusFilter.Location = New System.Drawing.Point(197, 56)
        Me.cboStatusFilter.Name = "cboStatusFilter"
        Me.cboStatusFilter.Size = New System.Drawing.Size(123, 22)
        Me.cboStatusFilter.TabIndex = 6
        '
        'cbxMarkAsTEST
        '
        Me.cbxMarkAsTEST.AutoSize = True
        Me.cbxMarkAsTEST.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxMarkAsTEST.Location = New System.Drawing.Point(750, 127)
        Me.cbxMarkAsTEST.Name = "cbxMarkAsTEST"
        Me.cbxMarkAsTEST.Size = New System.Drawing.Size(147, 18)
        Me.cbxMarkAsTEST.TabIndex = 18
        Me.cbxMarkAsTEST.Text = "Als TEST kennzeichen"
        Me.cbxMarkAsTEST.UseVisualStyleBackColor = True
        '
        'txtBrowserURL
        '
        Me.txtBrowserURL.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBrowserURL.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtBrowserURL.Location = New System.Drawing.Point(10, 672)
        Me.txtBrowserURL.Name = "txtBrowserURL"
        Me.txtBrowserURL.Size = New System.Drawing.Size(911, 14)
        Me.txtBrowserURL.TabIndex = 21
        '
        'lblCurSendBlockFileName
        '
        Me.lblCurSendBlockFileName.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblCurSendBlockFileName.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblCurSendBlockFileName.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblCurSendBlockFileName.Location = New System.Drawing.Point(417, 18)
        Me.lblCurSendBlockFileName.Name = "lblCurSendBlockFileName"
        Me.lblCurSendBlockFileName.Size = New System.Drawing.Size(319, 18)
        Me.lblCurSendBlockFileName.TabIndex = 22
        Me.lblCurSendBlockFileName.Text = "-"
        '
        'lblCurSendBlockFileCnt
        '
        Me.lblCurSendBlockFileCnt.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblCurSendBlockFileCnt.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblCurSendBlockFileCnt.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblCurSendBlockFileCnt.Location = New System.Drawing.Point(367, 18)
        Me.lblCurSendBlockFileCnt.Name = "lblCurSendBlockFileCnt"
        Me.lblCurSendBlockFileCnt.Size = New System.Drawing.Size(44, 18)
        Me.lblCurSendBlockFileCnt.TabIndex = 23
        Me.lblCurSendBlockFileCnt.Text = "-"
        '
        'lblLieferIdReturn
        '
        Me.lblLieferIdReturn.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblLieferIdReturn.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblLieferIdReturn.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblLieferIdReturn.Location = New System.Drawing.Point(742, 18)
        Me.lblLieferIdReturn.Name = "lblLieferIdReturn"
        Me.lblLieferIdReturn.Size = New System.Drawing.Size(140, 18)
        Me.lblLieferIdReturn.TabIndex = 23
        Me.lblLieferIdReturn.Text = "-"
        '
        'tab1
        '
        Me.tab1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tab1.Controls.Add(Me.tpgDocBuild)
        Me.tab1.Controls.Add(Me.tpgSendFiles)
        Me.tab1.Controls.Add(Me.tpgStatus)
        Me.tab1.Controls.Add(Me.tpgStorno)
        Me.tab1.Controls.Add(Me.tpgSettings)
        Me.tab1.Controls.Add(Me.tpgSpecial)
        Me.tab1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tab1.Location = New System.Drawing.Point(10, 12)
        Me.tab1.Name = "tab1"
        Me.tab1.SelectedIndex = 0
        Me.tab1.Size = New System.Drawing.Size(915, 279)
        Me.tab1.TabIndex = 25
        '
        'tpgDocBuild
        '
        Me.tpgDocBuild.Controls.Add(Me.dtmeRezTimeStampOp_Crit)
        Me.tpgDocBuild.Controls.Add(Me.cboRezAbrIK_Crit)
        Me.tpgDocBuild.Controls.Add(Me.cbxPKV)
        Me.tpgDocBuild.Controls.Add(Me.cbxGKV)
        Me.tpgDocBuild.Controls.Add(Me.Label18)
        Me.tpgDocBuild.Controls.Add(Me.cbxRezAbrAbgDatExcludeNotNULL)
        Me.tpgDocBuild.Controls.Add(Me.txtSendBlockSize)
        Me.tpgDocBuild.Controls.Add(Me.Label9)
        Me.tpgDocBuild.Controls.Add(Me.Label5)
        Me.tpgDocBuild.Controls.Add(Me.cbxSQL_AND_Crit)
        Me.tpgDocBuild.Controls.Add(Me.lblInfoIK_Crit)
        Me.tpgDocBuild.Controls.Add(Me.dtmeRezTimeStamp_Crit)
        Me.tpgDocBuild.Controls.Add(Me.dtmRezPrintDatBis_Crit)
        Me.tpgDocBuild.Controls.Add(Me.dtmRezPrintDatVon_Crit)
        Me.tpgDocBuild.Controls.Add(Me.Label17)
        Me.tpgDocBuild.Controls.Add(Me.txteRezTransNo_Crit)
        Me.tpgDocBuild.Controls.Add(Me.Label1)
        Me.tpgDocBuild.Controls.Add(Me.Label3)
        Me.tpgDocBuild.Controls.Add(Me.Label4)
        Me.tpgDocBuild.Controls.Add(Me.txtSQL_Crit)
        Me.tpgDocBuild.Controls.Add(Me.lbleRezTransNo_Crit)
        Me.tpgDocBuild.Controls.Add(Me.lblSQL_Crit)
        Me.tpgDocBuild.Controls.Add(Me.Button1)
        Me.tpgDocBuild.Controls.Add(Me.btnRezListShow)
        Me.tpgDocBuild.Controls.Add(Me.btnDeleteToSendFiles)
        Me.tpgDocBuild.Controls.Add(Me.btnBuildPRezDoc)
        Me.tpgDocBuild.Controls.Add(Me.cbxMarkAsTEST)
        Me.tpgDocBuild.Location = New System.Drawing.Point(4, 23)
        Me.tpgDocBuild.Name = "tpgDocBuild"
        Me.tpgDocBuild.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgDocBuild.Size = New System.Drawing.Size(907, 252)
        Me.tpgDocBuild.TabIndex = 0
        Me.tpgDocBuild.Text = "Sende-Daten generieren / löschen"
        Me.tpgDocBuild.UseVisualStyleBackColor = True
        '
        'dtmeRezTimeStampOp_Crit
        '
        Me.dtmeRezTimeStampOp_Crit.FormattingEnabled = True
        Me.dtmeRezTimeStampOp_Crit.Items.AddRange(New Object() {">=", "<"})
        Me.dtmeRezTimeStampOp_Crit.Location = New System.Drawing.Point(243, 70)
        Me.dtmeRezTimeStampOp_Crit.Name = "dtmeRezTimeStampOp_Crit"
        Me.dtmeRezTimeStampOp_Crit.Size = New System.Drawing.Size(46, 22)
        Me.dtmeRezTimeStampOp_Crit.TabIndex = 31
        Me.dtmeRezTimeStampOp_Crit.Text = ">="
        '
        'cboRezAbrIK_Crit
        '
        Me.cboRezAbrIK_Crit.FormattingEnabled = True
        Me.cboRezAbrIK_Crit.Location = New System.Drawing.Point(473, 30)
        Me.cboRezAbrIK_Crit.MaxDropDownItems = 32
        Me.cboRezAbrIK_Crit.Name = "cboRezAbrIK_Crit"
        Me.cboRezAbrIK_Crit.Size = New System.Drawing.Size(424, 22)
        Me.cboRezAbrIK_Crit.TabIndex = 30
        '
        'cbxPKV
        '
        Me.cbxPKV.AutoSize = True
        Me.cbxPKV.BackColor = System.Drawing.Color.LightBlue
        Me.cbxPKV.Location = New System.Drawing.Point(473, 127)
        Me.cbxPKV.Name = "cbxPKV"
        Me.cbxPKV.Size = New System.Drawing.Size(105, 18)
        Me.cbxPKV.TabIndex = 29
        Me.cbxPKV.Text = "PKV-Rezepte"
        Me.cbxPKV.UseVisualStyleBackColor = False
        '
        'cbxGKV
        '
        Me.cbxGKV.AutoSize = True
        Me.cbxGKV.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cbxGKV.Location = New System.Drawing.Point(473, 103)
        Me.cbxGKV.Name = "cbxGKV"
        Me.cbxGKV.Size = New System.Drawing.Size(105, 18)
        Me.cbxGKV.TabIndex = 28
        Me.cbxGKV.Text = "GKV-Rezepte"
        Me.cbxGKV.UseVisualStyleBackColor = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(13, 95)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(165, 14)
        Me.Label18.TabIndex = 27
        Me.Label18.Text = "(Liste mit bel. Trennzeichen)"
        '
        'cbxRezAbrAbgDatExcludeNotNULL
        '
        Me.cbxRezAbrAbgDatExcludeNotNULL.AutoSize = True
        Me.cbxRezAbrAbgDatExcludeNotNULL.Checked = True
        Me.cbxRezAbrAbgDatExcludeNotNULL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxRezAbrAbgDatExcludeNotNULL.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxRezAbrAbgDatExcludeNotNULL.Location = New System.Drawing.Point(473, 70)
        Me.cbxRezAbrAbgDatExcludeNotNULL.Name = "cbxRezAbrAbgDatExcludeNotNULL"
        Me.cbxRezAbrAbgDatExcludeNotNULL.Size = New System.Drawing.Size(431, 18)
        Me.cbxRezAbrAbgDatExcludeNotNULL.TabIndex = 26
        Me.cbxRezAbrAbgDatExcludeNotNULL.Text = "Rezepte mit bereits in SB gesetztem Abrech.-Abgabe-Datum ausschließen"
        Me.cbxRezAbrAbgDatExcludeNotNULL.UseVisualStyleBackColor = True
        '
        'txtSendBlockSize
        '
        Me.txtSendBlockSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSendBlockSize.Location = New System.Drawing.Point(591, 123)
        Me.txtSendBlockSize.Name = "txtSendBlockSize"
        Me.txtSendBlockSize.Size = New System.Drawing.Size(100, 22)
        Me.txtSendBlockSize.TabIndex = 25
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(588, 91)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(150, 29)
        Me.Label9.TabIndex = 24
        Me.Label9.Text = "max. Anzahl Rezepte / Sende-Block"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Silver
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(13, 176)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(885, 14)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "spezielles"
        '
        'cbxSQL_AND_Crit
        '
        Me.cbxSQL_AND_Crit.AutoSize = True
        Me.cbxSQL_AND_Crit.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxSQL_AND_Crit.Location = New System.Drawing.Point(473, 218)
        Me.cbxSQL_AND_Crit.Name = "cbxSQL_AND_Crit"
        Me.cbxSQL_AND_Crit.Size = New System.Drawing.Size(50, 18)
        Me.cbxSQL_AND_Crit.TabIndex = 22
        Me.cbxSQL_AND_Crit.Text = "AND"
        Me.cbxSQL_AND_Crit.UseVisualStyleBackColor = True
        '
        'lblInfoIK_Crit
        '
        Me.lblInfoIK_Crit.AutoSize = True
        Me.lblInfoIK_Crit.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfoIK_Crit.Location = New System.Drawing.Point(531, 14)
        Me.lblInfoIK_Crit.Name = "lblInfoIK_Crit"
        Me.lblInfoIK_Crit.Size = New System.Drawing.Size(251, 13)
        Me.lblInfoIK_Crit.TabIndex = 21
        Me.lblInfoIK_Crit.Text = "(falls Rezepte mit unterschiedlichen IK´s vorliegen)"
        '
        'dtmeRezTimeStamp_Crit
        '
        Me.dtmeRezTimeStamp_Crit.Checked = False
        Me.dtmeRezTimeStamp_Crit.CustomFormat = "dd.MM.yyyy"
        Me.dtmeRezTimeStamp_Crit.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtmeRezTimeStamp_Crit.Location = New System.Drawing.Point(295, 70)
        Me.dtmeRezTimeStamp_Crit.MaxDate = New Date(2099, 12, 31, 0, 0, 0, 0)
        Me.dtmeRezTimeStamp_Crit.MinDate = New Date(2010, 1, 1, 0, 0, 0, 0)
        Me.dtmeRezTimeStamp_Crit.Name = "dtmeRezTimeStamp_Crit"
        Me.dtmeRezTimeStamp_Crit.Size = New System.Drawing.Size(160, 22)
        Me.dtmeRezTimeStamp_Crit.TabIndex = 21
        '
        'dtmRezPrintDatBis_Crit
        '
        Me.dtmRezPrintDatBis_Crit.Checked = False
        Me.dtmRezPrintDatBis_Crit.CustomFormat = "dd.MM.yyyy"
        Me.dtmRezPrintDatBis_Crit.Location = New System.Drawing.Point(295, 29)
        Me.dtmRezPrintDatBis_Crit.MaxDate = New Date(2099, 12, 31, 0, 0, 0, 0)
        Me.dtmRezPrintDatBis_Crit.MinDate = New Date(2010, 1, 1, 0, 0, 0, 0)
        Me.dtmRezPrintDatBis_Crit.Name = "dtmRezPrintDatBis_Crit"
        Me.dtmRezPrintDatBis_Crit.Size = New System.Drawing.Size(160, 22)
        Me.dtmRezPrintDatBis_Crit.TabIndex = 21
        '
        'dtmRezPrintDatVon_Crit
        '
        Me.dtmRezPrintDatVon_Crit.Checked = False
        Me.dtmRezPrintDatVon_Crit.CustomFormat = "dd.MM.yyyy"
        Me.dtmRezPrintDatVon_Crit.Location = New System.Drawing.Point(129, 29)
        Me.dtmRezPrintDatVon_Crit.MaxDate = New Date(2099, 12, 31, 0, 0, 0, 0)
        Me.dtmRezPrintDatVon_Crit.MinDate = New Date(2010, 1, 1, 0, 0, 0, 0)
        Me.dtmRezPrintDatVon_Crit.Name = "dtmRezPrintDatVon_Crit"
        Me.dtmRezPrintDatVon_Crit.Size = New System.Drawing.Size(160, 22)
        Me.dtmRezPrintDatVon_Crit.TabIndex = 20
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(297, 12)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(28, 14)
        Me.Label17.TabIndex = 7
        Me.Label17.Text = "BIS"
        '
        'txteRezTransNo_Crit
        '
        Me.txteRezTransNo_Crit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txteRezTransNo_Crit.Location = New System.Drawing.Point(16, 29)
        Me.txteRezTransNo_Crit.Multiline = True
        Me.txteRezTransNo_Crit.Name = "txteRezTransNo_Crit"
        Me.txteRezTransNo_Crit.Size = New System.Drawing.Size(100, 63)
        Me.txteRezTransNo_Crit.TabIndex = 19
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(126, 76)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(111, 14)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Rezept TimeStamp"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(126, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(165, 14)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Rezept-Druck-Datum VON"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(470, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(55, 14)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "IK-Filter"
        '
        'lbleRezTransNo_Crit
        '
        Me.lbleRezTransNo_Crit.AutoSize = True
        Me.lbleRezTransNo_Crit.Location = New System.Drawing.Point(13, 12)
        Me.lbleRezTransNo_Crit.Name = "lbleRezTransNo_Crit"
        Me.lbleRezTransNo_Crit.Size = New System.Drawing.Size(107, 14)
        Me.lbleRezTransNo_Crit.TabIndex = 7
        Me.lbleRezTransNo_Crit.Text = "Transaktions-Nr."
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(16, 206)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(197, 30)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "ToSend-Ordner öffnen"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnRezListShow
        '
        Me.btnRezListShow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRezListShow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRezListShow.Location = New System.Drawing.Point(219, 134)
        Me.btnRezListShow.Name = "btnRezListShow"
        Me.btnRezListShow.Size = New System.Drawing.Size(197, 30)
        Me.btnRezListShow.TabIndex = 0
        Me.btnRezListShow.Text = "Rezept-Liste anzeigen"
        Me.btnRezListShow.UseVisualStyleBackColor = True
        '
        'btnDeleteToSendFiles
        '
        Me.btnDeleteToSendFiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDeleteToSendFiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeleteToSendFiles.Location = New System.Drawing.Point(219, 206)
        Me.btnDeleteToSendFiles.Name = "btnDeleteToSendFiles"
        Me.btnDeleteToSendFiles.Size = New System.Drawing.Size(197, 30)
        Me.btnDeleteToSendFiles.TabIndex = 0
        Me.btnDeleteToSendFiles.Text = "ToSend-Dateien löschen"
        Me.btnDeleteToSendFiles.UseVisualStyleBackColor = True
        '
        'tpgSendFiles
        '
        Me.tpgSendFiles.Controls.Add(Me.Label6)
        Me.tpgSendFiles.Controls.Add(Me.btnRefreshToSendFilesList)
        Me.tpgSendFiles.Controls.Add(Me.btnSetAllToSendFilesUnChecked)
        Me.tpgSendFiles.Controls.Add(Me.btnSetAllToSendFilesChecked)
        Me.tpgSendFiles.Controls.Add(Me.lbxToSendFilesList)
        Me.tpgSendFiles.Controls.Add(Me.btnSendFilesToServer)
        Me.tpgSendFiles.Controls.Add(Me.lblLieferIdReturn)
        Me.tpgSendFiles.Controls.Add(Me.lblCurSendBlockFileCnt)
        Me.tpgSendFiles.Controls.Add(Me.lblCurSendBlockFileName)
        Me.tpgSendFiles.Location = New System.Drawing.Point(4, 23)
        Me.tpgSendFiles.Name = "tpgSendFiles"
        Me.tpgSendFiles.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgSendFiles.Size = New System.Drawing.Size(907, 252)
        Me.tpgSendFiles.TabIndex = 1
        Me.tpgSendFiles.Text = "Daten versenden"
        Me.tpgSendFiles.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(3, 234)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(254, 13)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "Aktivieren / Deaktivieren durch Doppelklick"
        '
        'btnRefreshToSendFilesList
        '
        Me.btnRefreshToSendFilesList.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRefreshToSendFilesList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRefreshToSendFilesList.Location = New System.Drawing.Point(283, 13)
        Me.btnRefreshToSendFilesList.Name = "btnRefreshToSendFilesList"
        Me.btnRefreshToSendFilesList.Size = New System.Drawing.Size(53, 23)
        Me.btnRefreshToSendFilesList.TabIndex = 25
        Me.btnRefreshToSendFilesList.Text = "reload"
        Me.btnRefreshToSendFilesList.UseVisualStyleBackColor = True
        '
        'btnSetAllToSendFilesUnChecked
        '
        Me.btnSetAllToSendFilesUnChecked.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSetAllToSendFilesUnChecked.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSetAllToSendFilesUnChecked.Location = New System.Drawing.Point(224, 13)
        Me.btnSetAllToSendFilesUnChecked.Name = "btnSetAllToSendFilesUnChecked"
        Me.btnSetAllToSendFilesUnChecked.Size = New System.Drawing.Size(53, 23)
        Me.btnSetAllToSendFilesUnChecked.TabIndex = 25
        Me.btnSetAllToSendFilesUnChecked.Text = "keine"
        Me.btnSetAllToSendFilesUnChecked.UseVisualStyleBackColor = True
        '
        'btnSetAllToSendFilesChecked
        '
        Me.btnSetAllToSendFilesChecked.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSetAllToSendFilesChecked.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSetAllToSendFilesChecked.Location = New System.Drawing.Point(165, 13)
        Me.btnSetAllToSendFilesChecked.Name = "btnSetAllToSendFilesChecked"
        Me.btnSetAllToSendFilesChecked.Size = New System.Drawing.Size(53, 23)
        Me.btnSetAllToSendFilesChecked.TabIndex = 25
        Me.btnSetAllToSendFilesChecked.Text = "alle"
        Me.btnSetAllToSendFilesChecked.UseVisualStyleBackColor = True
        '
        'lbxToSendFilesList
        '
        Me.lbxToSendFilesList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbxToSendFilesList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbxToSendFilesList.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbxToSendFilesList.FormattingEnabled = True
        Me.lbxToSendFilesList.Location = New System.Drawing.Point(6, 42)
        Me.lbxToSendFilesList.Name = "lbxToSendFilesList"
        Me.lbxToSendFilesList.Size = New System.Drawing.Size(876, 189)
        Me.lbxToSendFilesList.TabIndex = 24
        '
        'tpgStatus
        '
        Me.tpgStatus.Controls.Add(Me.txtStatusErstellungsJahr)
        Me.tpgStatus.Controls.Add(Me.lblStatusErstellungsJahr)
        Me.tpgStatus.Controls.Add(Me.txtLieferId)
        Me.tpgStatus.Controls.Add(Me.btnLadeStatusRezept)
        Me.tpgStatus.Controls.Add(Me.cboStatusFilter)
        Me.tpgStatus.Controls.Add(Me.optStatusPer)
        Me.tpgStatus.Controls.Add(Me.txtTransaktionsNr)
        Me.tpgStatus.Controls.Add(Me.cboLieferIDStatusFilter)
        Me.tpgStatus.Location = New System.Drawing.Point(4, 23)
        Me.tpgStatus.Name = "tpgStatus"
        Me.tpgStatus.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgStatus.Size = New System.Drawing.Size(907, 252)
        Me.tpgStatus.TabIndex = 3
        Me.tpgStatus.Text = "Status abfragen"
        Me.tpgStatus.UseVisualStyleBackColor = True
        '
        'txtStatusErstellungsJahr
        '
        Me.txtStatusErstellungsJahr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStatusErstellungsJahr.Location = New System.Drawing.Point(326, 79)
        Me.txtStatusErstellungsJahr.Name = "txtStatusErstellungsJahr"
        Me.txtStatusErstellungsJahr.Size = New System.Drawing.Size(121, 22)
        Me.txtStatusErstellungsJahr.TabIndex = 2
        '
        'lblStatusErstellungsJahr
        '
        Me.lblStatusErstellungsJahr.AutoSize = True
        Me.lblStatusErstellungsJahr.Location = New System.Drawing.Point(326, 64)
        Me.lblStatusErstellungsJahr.Name = "lblStatusErstellungsJahr"
        Me.lblStatusErstellungsJahr.Size = New System.Drawing.Size(105, 14)
        Me.lblStatusErstellungsJahr.TabIndex = 19
        Me.lblStatusErstellungsJahr.Text = "Erstellungs-Jahr"
        '
        'tpgStorno
        '
        Me.tpgStorno.Controls.Add(Me.btnStorniereRezept)
        Me.tpgStorno.Controls.Add(Me.txtStornoErstellungsJahr)
        Me.tpgStorno.Controls.Add(Me.lblStornoErstellungsJahr)
        Me.tpgStorno.Controls.Add(Me.txtStornoTransaktionsNr)
        Me.tpgStorno.Controls.Add(Me.lblTransaktionsNummer)
        Me.tpgStorno.Location = New System.Drawing.Point(4, 23)
        Me.tpgStorno.Name = "tpgStorno"
        Me.tpgStorno.Size = New System.Drawing.Size(907, 252)
        Me.tpgStorno.TabIndex = 2
        Me.tpgStorno.Text = "Stornieren"
        Me.tpgStorno.UseVisualStyleBackColor = True
        '
        'txtStornoErstellungsJahr
        '
        Me.txtStornoErstellungsJahr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStornoErstellungsJahr.Location = New System.Drawing.Point(21, 93)
        Me.txtStornoErstellungsJahr.Name = "txtStornoErstellungsJahr"
        Me.txtStornoErstellungsJahr.Size = New System.Drawing.Size(146, 22)
        Me.txtStornoErstellungsJahr.TabIndex = 4
        '
        'lblStornoErstellungsJahr
        '
        Me.lblStornoErstellungsJahr.AutoSize = True
        Me.lblStornoErstellungsJahr.Location = New System.Drawing.Point(18, 74)
        Me.lblStornoErstellungsJahr.Name = "lblStornoErstellungsJahr"
        Me.lblStornoErstellungsJahr.Size = New System.Drawing.Size(105, 14)
        Me.lblStornoErstellungsJahr.TabIndex = 5
        Me.lblStornoErstellungsJahr.Text = "Erstellungs-Jahr"
        '
        'tpgSettings
        '
        Me.tpgSettings.Controls.Add(Me.btnLadeVersionFiveRxService)
        Me.tpgSettings.Controls.Add(Me.txtSetpw)
        Me.tpgSettings.Controls.Add(Me.Label16)
        Me.tpgSettings.Controls.Add(Me.btnTestWebServiceInIE)
        Me.tpgSettings.Controls.Add(Me.btnSaveConfigAsDialog)
        Me.tpgSettings.Controls.Add(Me.btnLoadConfigDialog)
        Me.tpgSettings.Controls.Add(Me.btnDoAutoConfig)
        Me.tpgSettings.Controls.Add(Me.btnOpenFolderDlgFiveRxToSendFolderFullPath)
        Me.tpgSettings.Controls.Add(Me.btnOpenFileDlgSBMainDB)
        Me.tpgSettings.Controls.Add(Me.btnSaveApplConfig)
        Me.tpgSettings.Controls.Add(Me.btnOpenConfigInNotepad)
        Me.tpgSettings.Controls.Add(Me.btnOpenConfigInIE)
        Me.tpgSettings.Controls.Add(Me.Label13)
        Me.tpgSettings.Controls.Add(Me.Label14)
        Me.tpgSettings.Controls.Add(Me.Label12)
        Me.tpgSettings.Controls.Add(Me.Label11)
        Me.tpgSettings.Controls.Add(Me.Label15)
        Me.tpgSettings.Controls.Add(Me.Label10)
        Me.tpgSettings.Controls.Add(Me.txtSetapoIk)
        Me.tpgSettings.Controls.Add(Me.txtSetrzKdNr)
        Me.tpgSettings.Controls.Add(Me.txtSetWebServiceAdress)
        Me.tpgSettings.Controls.Add(Me.txtSetFiveRxToSendFolderFullPath)
        Me.tpgSettings.Controls.Add(Me.txtSetSBDatFullPath)
        Me.tpgSettings.Location = New System.Drawing.Point(4, 23)
        Me.tpgSettings.Name = "tpgSettings"
        Me.tpgSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgSettings.Size = New System.Drawing.Size(907, 252)
        Me.tpgSettings.TabIndex = 5
        Me.tpgSettings.Text = "Einstellungen"
        Me.tpgSettings.UseVisualStyleBackColor = True
        '
        'txtSetpw
        '
        Me.txtSetpw.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSetpw.Location = New System.Drawing.Point(419, 179)
        Me.txtSetpw.Name = "txtSetpw"
        Me.txtSetpw.Size = New System.Drawing.Size(128, 22)
        Me.txtSetpw.TabIndex = 10
        Me.txtSetpw.UseSystemPasswordChar = True
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.DarkGray
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.Color.White
        Me.Label16.Location = New System.Drawing.Point(21, 100)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(797, 17)
        Me.Label16.TabIndex = 9
        Me.Label16.Text = "FiveRx-Login-Daten"
        '
        'btnTestWebServiceInIE
        '
        Me.btnTestWebServiceInIE.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTestWebServiceInIE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTestWebServiceInIE.Location = New System.Drawing.Point(774, 123)
        Me.btnTestWebServiceInIE.Name = "btnTestWebServiceInIE"
        Me.btnTestWebServiceInIE.Size = New System.Drawing.Size(75, 22)
        Me.btnTestWebServiceInIE.TabIndex = 8
        Me.btnTestWebServiceInIE.Text = "Test im IE"
        Me.btnTestWebServiceInIE.UseVisualStyleBackColor = True
        '
        'btnSaveConfigAsDialog
        '
        Me.btnSaveConfigAsDialog.BackColor = System.Drawing.Color.Bisque
        Me.btnSaveConfigAsDialog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveConfigAsDialog.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSaveConfigAsDialog.Location = New System.Drawing.Point(618, 174)
        Me.btnSaveConfigAsDialog.Name = "btnSaveConfigAsDialog"
        Me.btnSaveConfigAsDialog.Size = New System.Drawing.Size(197, 30)
        Me.btnSaveConfigAsDialog.TabIndex = 7
        Me.btnSaveConfigAsDialog.Text = "Konfiguration speichern unter ..."
        Me.btnSaveConfigAsDialog.UseVisualStyleBackColor = False
        '
        'btnLoadConfigDialog
        '
        Me.btnLoadConfigDialog.BackColor = System.Drawing.Color.Bisque
        Me.btnLoadConfigDialog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLoadConfigDialog.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLoadConfigDialog.Location = New System.Drawing.Point(618, 207)
        Me.btnLoadConfigDialog.Name = "btnLoadConfigDialog"
        Me.btnLoadConfigDialog.Size = New System.Drawing.Size(197, 30)
        Me.btnLoadConfigDialog.TabIndex = 7
        Me.btnLoadConfigDialog.Text = "Lade Konfiguration aus Datei ..."
        Me.btnLoadConfigDialog.UseVisualStyleBackColor = False
        '
        'btnDoAutoConfig
        '
        Me.btnDoAutoConfig.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDoAutoConfig.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDoAutoConfig.Location = New System.Drawing.Point(618, 8)
        Me.btnDoAutoConfig.Name = "btnDoAutoConfig"
        Me.btnDoAutoConfig.Size = New System.Drawing.Size(197, 30)
        Me.btnDoAutoConfig.TabIndex = 6
        Me.btnDoAutoConfig.Text = "Versuche Auto-Konfiguration"
        Me.btnDoAutoConfig.UseVisualStyleBackColor = True
        '
        'btnOpenFolderDlgFiveRxToSendFolderFullPath
        '
        Me.btnOpenFolderDlgFiveRxToSendFolderFullPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenFolderDlgFiveRxToSendFolderFullPath.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenFolderDlgFiveRxToSendFolderFullPath.Location = New System.Drawing.Point(774, 72)
        Me.btnOpenFolderDlgFiveRxToSendFolderFullPath.Name = "btnOpenFolderDlgFiveRxToSendFolderFullPath"
        Me.btnOpenFolderDlgFiveRxToSendFolderFullPath.Size = New System.Drawing.Size(41, 22)
        Me.btnOpenFolderDlgFiveRxToSendFolderFullPath.TabIndex = 5
        Me.btnOpenFolderDlgFiveRxToSendFolderFullPath.Text = "..."
        Me.btnOpenFolderDlgFiveRxToSendFolderFullPath.UseVisualStyleBackColor = True
        '
        'btnOpenFileDlgSBMainDB
        '
        Me.btnOpenFileDlgSBMainDB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenFileDlgSBMainDB.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenFileDlgSBMainDB.Location = New System.Drawing.Point(774, 44)
        Me.btnOpenFileDlgSBMainDB.Name = "btnOpenFileDlgSBMainDB"
        Me.btnOpenFileDlgSBMainDB.Size = New System.Drawing.Size(41, 22)
        Me.btnOpenFileDlgSBMainDB.TabIndex = 5
        Me.btnOpenFileDlgSBMainDB.Text = "..."
        Me.btnOpenFileDlgSBMainDB.UseVisualStyleBackColor = True
        '
        'btnSaveApplConfig
        '
        Me.btnSaveApplConfig.BackColor = System.Drawing.Color.Bisque
        Me.btnSaveApplConfig.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveApplConfig.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSaveApplConfig.Location = New System.Drawing.Point(24, 207)
        Me.btnSaveApplConfig.Name = "btnSaveApplConfig"
        Me.btnSaveApplConfig.Size = New System.Drawing.Size(197, 30)
        Me.btnSaveApplConfig.TabIndex = 4
        Me.btnSaveApplConfig.Text = "Einstellungen speichern"
        Me.btnSaveApplConfig.UseVisualStyleBackColor = False
        '
        'btnOpenConfigInNotepad
        '
        Me.btnOpenConfigInNotepad.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenConfigInNotepad.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenConfigInNotepad.Location = New System.Drawing.Point(246, 207)
        Me.btnOpenConfigInNotepad.Name = "btnOpenConfigInNotepad"
        Me.btnOpenConfigInNotepad.Size = New System.Drawing.Size(167, 30)
        Me.btnOpenConfigInNotepad.TabIndex = 3
        Me.btnOpenConfigInNotepad.Text = "Einstellungen im Notepad"
        Me.btnOpenConfigInNotepad.UseVisualStyleBackColor = True
        '
        'btnOpenConfigInIE
        '
        Me.btnOpenConfigInIE.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenConfigInIE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenConfigInIE.Location = New System.Drawing.Point(419, 207)
        Me.btnOpenConfigInIE.Name = "btnOpenConfigInIE"
        Me.btnOpenConfigInIE.Size = New System.Drawing.Size(167, 30)
        Me.btnOpenConfigInIE.TabIndex = 2
        Me.btnOpenConfigInIE.Text = "Einstellungen im IE anzeigen"
        Me.btnOpenConfigInIE.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(21, 182)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(139, 14)
        Me.Label13.TabIndex = 1
        Me.Label13.Text = "Apotheken-IK für Login:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(416, 154)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(117, 14)
        Me.Label14.TabIndex = 1
        Me.Label14.Text = "Kennwort für Login:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(21, 154)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(193, 14)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "Kunden-Nr. beim Rechenzentrum:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(21, 126)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(223, 14)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "Adresse des FiveRx-Web-Service (URL):"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(21, 75)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(205, 14)
        Me.Label15.TabIndex = 1
        Me.Label15.Text = "Ordner für die Sende-Block-Dateien:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(21, 47)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(204, 14)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "Pfad zur SteriBase-Hauptdatenbank:"
        '
        'txtSetapoIk
        '
        Me.txtSetapoIk.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSetapoIk.Location = New System.Drawing.Point(246, 179)
        Me.txtSetapoIk.Name = "txtSetapoIk"
        Me.txtSetapoIk.Size = New System.Drawing.Size(128, 22)
        Me.txtSetapoIk.TabIndex = 0
        '
        'txtSetrzKdNr
        '
        Me.txtSetrzKdNr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSetrzKdNr.Location = New System.Drawing.Point(246, 151)
        Me.txtSetrzKdNr.Name = "txtSetrzKdNr"
        Me.txtSetrzKdNr.Size = New System.Drawing.Size(128, 22)
        Me.txtSetrzKdNr.TabIndex = 0
        '
        'txtSetWebServiceAdress
        '
        Me.txtSetWebServiceAdress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSetWebServiceAdress.Location = New System.Drawing.Point(246, 123)
        Me.txtSetWebServiceAdress.Name = "txtSetWebServiceAdress"
        Me.txtSetWebServiceAdress.Size = New System.Drawing.Size(522, 22)
        Me.txtSetWebServiceAdress.TabIndex = 0
        '
        'txtSetFiveRxToSendFolderFullPath
        '
        Me.txtSetFiveRxToSendFolderFullPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSetFiveRxToSendFolderFullPath.Location = New System.Drawing.Point(246, 72)
        Me.txtSetFiveRxToSendFolderFullPath.Name = "txtSetFiveRxToSendFolderFullPath"
        Me.txtSetFiveRxToSendFolderFullPath.Size = New System.Drawing.Size(522, 22)
        Me.txtSetFiveRxToSendFolderFullPath.TabIndex = 0
        '
        'txtSetSBDatFullPath
        '
        Me.txtSetSBDatFullPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSetSBDatFullPath.Location = New System.Drawing.Point(246, 44)
        Me.txtSetSBDatFullPath.Name = "txtSetSBDatFullPath"
        Me.txtSetSBDatFullPath.Size = New System.Drawing.Size(522, 22)
        Me.txtSetSBDatFullPath.TabIndex = 0
        '
        'tpgSpecial
        '
        Me.tpgSpecial.Controls.Add(Me.btnStartPRIVABEX)
        Me.tpgSpecial.Controls.Add(Me.txtSpecAct)
        Me.tpgSpecial.Controls.Add(Me.btnRunSpecAct)
        Me.tpgSpecial.Location = New System.Drawing.Point(4, 23)
        Me.tpgSpecial.Name = "tpgSpecial"
        Me.tpgSpecial.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgSpecial.Size = New System.Drawing.Size(907, 252)
        Me.tpgSpecial.TabIndex = 4
        Me.tpgSpecial.Text = "Spezial"
        Me.tpgSpecial.UseVisualStyleBackColor = True
        '
        'btnStartPRIVABEX
        '
        Me.btnStartPRIVABEX.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStartPRIVABEX.BackColor = System.Drawing.Color.Bisque
        Me.btnStartPRIVABEX.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStartPRIVABEX.Location = New System.Drawing.Point(681, 21)
        Me.btnStartPRIVABEX.Name = "btnStartPRIVABEX"
        Me.btnStartPRIVABEX.Size = New System.Drawing.Size(206, 50)
        Me.btnStartPRIVABEX.TabIndex = 21
        Me.btnStartPRIVABEX.Text = "PRIVABEX-Register..."
        Me.btnStartPRIVABEX.UseVisualStyleBackColor = False
        '
        'txtSpecAct
        '
        Me.txtSpecAct.Location = New System.Drawing.Point(18, 21)
        Me.txtSpecAct.Name = "txtSpecAct"
        Me.txtSpecAct.Size = New System.Drawing.Size(100, 22)
        Me.txtSpecAct.TabIndex = 20
        '
        'btnRunSpecAct
        '
        Me.btnRunSpecAct.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRunSpecAct.Location = New System.Drawing.Point(124, 21)
        Me.btnRunSpecAct.Name = "btnRunSpecAct"
        Me.btnRunSpecAct.Size = New System.Drawing.Size(100, 23)
        Me.btnRunSpecAct.TabIndex = 19
        Me.btnRunSpecAct.Text = "Spec.-Action"
        Me.btnRunSpecAct.UseVisualStyleBackColor = True
        '
        'btnLadeVersionFiveRxService
        '
        Me.btnLadeVersionFiveRxService.BackColor = System.Drawing.Color.Bisque
        Me.btnLadeVersionFiveRxService.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLadeVersionFiveRxService.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLadeVersionFiveRxService.Location = New System.Drawing.Point(24, 10)
        Me.btnLadeVersionFiveRxService.Name = "btnLadeVersionFiveRxService"
        Me.btnLadeVersionFiveRxService.Size = New System.Drawing.Size(202, 28)
        Me.btnLadeVersionFiveRxService.TabIndex = 24
        Me.btnLadeVersionFiveRxService.Text = "Webservice Version abfragen..."
        Me.btnLadeVersionFiveRxService.UseVisualStyleBackColor = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(937, 698)
        Me.Controls.Add(Me.tab1)
        Me.Controls.Add(Me.txtBrowserURL)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IXLARO eRezept-Connector"
        Me.optStatusPer.ResumeLayout(False)
        Me.tab1.ResumeLayout(False)
        Me.tpgDocBuild.ResumeLayout(False)
        Me.tpgDocBuild.PerformLayout()
        Me.tpgSendFiles.ResumeLayout(False)
        Me.tpgSendFiles.PerformLayout()
        Me.tpgStatus.ResumeLayout(False)
        Me.tpgStatus.PerformLayout()
        Me.tpgStorno.ResumeLayout(False)
        Me.tpgStorno.PerformLayout()
        Me.tpgSettings.ResumeLayout(False)
        Me.tpgSettings.PerformLayout()
        Me.tpgSpecial.ResumeLayout(False)
        Me.tpgSpecial.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnBuildPRezDoc As Button
    Friend WithEvents btnSendFilesToServer As Button
    Friend WithEvents btnStorniereRezept As Button
    Friend WithEvents txtStornoTransaktionsNr As TextBox
    Friend WithEvents lblTransaktionsNummer As Label
    Friend WithEvents lblSQL_Crit As Label
    Friend WithEvents txtSQL_Crit As TextBox
    Friend WithEvents btnLadeStatusRezept As Button
    Friend WithEvents WebBrowser1 As WebBrowser
    Friend WithEvents cbxStatusPerTransaktionsNr As RadioButton
    Friend WithEvents cbxStatusPerStatus As RadioButton
    Friend WithEvents cbxStatusPerLieferID As RadioButton
    Friend WithEvents optStatusPer As GroupBox
    Friend WithEvents txtTransaktionsNr As TextBox
    Friend WithEvents cboLieferIDStatusFilter As ComboBox
    Friend WithEvents txtLieferId As TextBox
    Friend WithEvents cboStatusFilter As ComboBox
    Friend WithEvents cbxMarkAsTEST As CheckBox
    Friend WithEvents txtBrowserURL As TextBox
    Friend WithEvents lblCurSendBlockFileName As Label
    Friend WithEvents lblCurSendBlockFileCnt As Label
    Friend WithEvents lblLieferIdReturn As Label
    Friend WithEvents tab1 As TabControl
    Friend WithEvents tpgDocBuild As TabPage
    Friend WithEvents tpgSendFiles As TabPage
    Friend WithEvents tpgStorno As TabPage
    Friend WithEvents txtSpecAct As TextBox
    Friend WithEvents btnRunSpecAct As Button
    Friend WithEvents tpgStatus As TabPage
    Friend WithEvents tpgSpecial As TabPage
    Friend WithEvents txteRezTransNo_Crit As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents lbleRezTransNo_Crit As Label
    Friend WithEvents tpgSettings As TabPage
    Friend WithEvents dtmRezPrintDatVon_Crit As DateTimePicker
    Friend WithEvents Label4 As Label
    Friend WithEvents lblInfoIK_Crit As Label
    Friend WithEvents cbxSQL_AND_Crit As CheckBox
    Friend WithEvents lbxToSendFilesList As CheckedListBox
    Friend WithEvents btnSetAllToSendFilesChecked As Button
    Friend WithEvents btnSetAllToSendFilesUnChecked As Button
    Friend WithEvents btnDeleteToSendFiles As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents btnRefreshToSendFilesList As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents txtSendBlockSize As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents txtSetWebServiceAdress As TextBox
    Friend WithEvents txtSetSBDatFullPath As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents txtSetapoIk As TextBox
    Friend WithEvents txtSetrzKdNr As TextBox
    Friend WithEvents btnOpenConfigInIE As Button
    Friend WithEvents btnOpenConfigInNotepad As Button
    Friend WithEvents btnSaveApplConfig As Button
    Friend WithEvents btnOpenFileDlgSBMainDB As Button
    Friend WithEvents btnOpenFolderDlgFiveRxToSendFolderFullPath As Button
    Friend WithEvents Label15 As Label
    Friend WithEvents txtSetFiveRxToSendFolderFullPath As TextBox
    Friend WithEvents btnDoAutoConfig As Button
    Friend WithEvents btnLoadConfigDialog As Button
    Friend WithEvents btnTestWebServiceInIE As Button
    Friend WithEvents Label16 As Label
    Friend WithEvents cbxRezAbrAbgDatExcludeNotNULL As CheckBox
    Friend WithEvents txtSetpw As MaskedTextBox
    Friend WithEvents dtmRezPrintDatBis_Crit As DateTimePicker
    Friend WithEvents Label17 As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents cbxPKV As CheckBox
    Friend WithEvents cbxGKV As CheckBox
    Friend WithEvents btnRezListShow As Button
    Friend WithEvents cboRezAbrIK_Crit As ComboBox
    Friend WithEvents txtStornoErstellungsJahr As TextBox
    Friend WithEvents lblStornoErstellungsJahr As Label
    Friend WithEvents txtStatusErstellungsJahr As TextBox
    Friend WithEvents lblStatusErstellungsJahr As Label
    Friend WithEvents dtmeRezTimeStampOp_Crit As ComboBox
    Friend WithEvents dtmeRezTimeStamp_Crit As DateTimePicker
    Friend WithEvents Label1 As Label
    Friend WithEvents btnStartPRIVABEX As Button
    Friend WithEvents btnSaveConfigAsDialog As Button
    Friend WithEvents btnLadeVersionFiveRxService As Button
End Class
