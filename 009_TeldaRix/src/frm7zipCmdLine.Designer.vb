<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm7zipCmdLine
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
        Me.gbxCompress = New System.Windows.Forms.GroupBox()
        Me.btnTodayFolderToZipFile = New System.Windows.Forms.Button()
        Me.btnSubFolderToZipFile = New System.Windows.Forms.Button()
        Me.btnShowZipFileInWinExplorer = New System.Windows.Forms.Button()
        Me.btnDateTimeToZipFile = New System.Windows.Forms.Button()
        Me.btnSelectSrcFile = New System.Windows.Forms.Button()
        Me.btnStartZIP = New System.Windows.Forms.Button()
        Me.btnSaveAsZipFile = New System.Windows.Forms.Button()
        Me.cboCompressionLevel = New System.Windows.Forms.ComboBox()
        Me.lblCompressionLevel = New System.Windows.Forms.Label()
        Me.txtZipFileFullPathDest = New System.Windows.Forms.TextBox()
        Me.lblZipFileFullPathDest = New System.Windows.Forms.Label()
        Me.cboZipFormat = New System.Windows.Forms.ComboBox()
        Me.lblDragAndDropInfo = New System.Windows.Forms.Label()
        Me.lblZipFormat = New System.Windows.Forms.Label()
        Me.lblSrcFileFullPath = New System.Windows.Forms.Label()
        Me.txtSrcFileFullPath = New System.Windows.Forms.TextBox()
        Me.txtSevenZipExeFullPath = New System.Windows.Forms.TextBox()
        Me.lblSevenZipExeFullPath = New System.Windows.Forms.Label()
        Me.btnSelectSevenZipExeFullPath = New System.Windows.Forms.Button()
        Me.gbxExtrakt = New System.Windows.Forms.GroupBox()
        Me.btnSetExtractFolderFullPathToZipFileFolder = New System.Windows.Forms.Button()
        Me.btnShowExtractFolderInWinExplorer = New System.Windows.Forms.Button()
        Me.btnStartUnzip = New System.Windows.Forms.Button()
        Me.btnSelectZipFile = New System.Windows.Forms.Button()
        Me.btnSelectExtractFolderFullPath = New System.Windows.Forms.Button()
        Me.lblExtractFolderFullPath = New System.Windows.Forms.Label()
        Me.txtExtractFolderFullPath = New System.Windows.Forms.TextBox()
        Me.txtZipFileFullPathSrc = New System.Windows.Forms.TextBox()
        Me.lblZipFileFullPathSrc = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lbl7zipOrgInfo = New System.Windows.Forms.Label()
        Me.gbxCompress.SuspendLayout()
        Me.gbxExtrakt.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbxCompress
        '
        Me.gbxCompress.BackColor = System.Drawing.Color.Transparent
        Me.gbxCompress.Controls.Add(Me.btnTodayFolderToZipFile)
        Me.gbxCompress.Controls.Add(Me.btnSubFolderToZipFile)
        Me.gbxCompress.Controls.Add(Me.btnShowZipFileInWinExplorer)
        Me.gbxCompress.Controls.Add(Me.btnDateTimeToZipFile)
        Me.gbxCompress.Controls.Add(Me.btnSelectSrcFile)
        Me.gbxCompress.Controls.Add(Me.btnStartZIP)
        Me.gbxCompress.Controls.Add(Me.btnSaveAsZipFile)
        Me.gbxCompress.Controls.Add(Me.cboCompressionLevel)
        Me.gbxCompress.Controls.Add(Me.lblCompressionLevel)
        Me.gbxCompress.Controls.Add(Me.txtZipFileFullPathDest)
        Me.gbxCompress.Controls.Add(Me.lblZipFileFullPathDest)
        Me.gbxCompress.Controls.Add(Me.cboZipFormat)
        Me.gbxCompress.Controls.Add(Me.lblDragAndDropInfo)
        Me.gbxCompress.Controls.Add(Me.lblZipFormat)
        Me.gbxCompress.Controls.Add(Me.lblSrcFileFullPath)
        Me.gbxCompress.Controls.Add(Me.txtSrcFileFullPath)
        Me.gbxCompress.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gbxCompress.Location = New System.Drawing.Point(25, 95)
        Me.gbxCompress.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxCompress.Name = "gbxCompress"
        Me.gbxCompress.Padding = New System.Windows.Forms.Padding(4)
        Me.gbxCompress.Size = New System.Drawing.Size(796, 257)
        Me.gbxCompress.TabIndex = 0
        Me.gbxCompress.TabStop = False
        Me.gbxCompress.Text = "Compress (zip)"
        '
        'btnTodayFolderToZipFile
        '
        Me.btnTodayFolderToZipFile.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnTodayFolderToZipFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTodayFolderToZipFile.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.btnTodayFolderToZipFile.Location = New System.Drawing.Point(338, 192)
        Me.btnTodayFolderToZipFile.Name = "btnTodayFolderToZipFile"
        Me.btnTodayFolderToZipFile.Size = New System.Drawing.Size(177, 26)
        Me.btnTodayFolderToZipFile.TabIndex = 14
        Me.btnTodayFolderToZipFile.Text = "add today-folder to path..."
        Me.btnTodayFolderToZipFile.UseVisualStyleBackColor = True
        '
        'btnSubFolderToZipFile
        '
        Me.btnSubFolderToZipFile.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnSubFolderToZipFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSubFolderToZipFile.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.btnSubFolderToZipFile.Location = New System.Drawing.Point(338, 221)
        Me.btnSubFolderToZipFile.Name = "btnSubFolderToZipFile"
        Me.btnSubFolderToZipFile.Size = New System.Drawing.Size(177, 26)
        Me.btnSubFolderToZipFile.TabIndex = 14
        Me.btnSubFolderToZipFile.Text = "add sub-folder to path..."
        Me.btnSubFolderToZipFile.UseVisualStyleBackColor = True
        '
        'btnShowZipFileInWinExplorer
        '
        Me.btnShowZipFileInWinExplorer.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnShowZipFileInWinExplorer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnShowZipFileInWinExplorer.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.btnShowZipFileInWinExplorer.Location = New System.Drawing.Point(122, 192)
        Me.btnShowZipFileInWinExplorer.Name = "btnShowZipFileInWinExplorer"
        Me.btnShowZipFileInWinExplorer.Size = New System.Drawing.Size(177, 26)
        Me.btnShowZipFileInWinExplorer.TabIndex = 15
        Me.btnShowZipFileInWinExplorer.Text = "show file in explorer"
        Me.btnShowZipFileInWinExplorer.UseVisualStyleBackColor = True
        '
        'btnDateTimeToZipFile
        '
        Me.btnDateTimeToZipFile.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnDateTimeToZipFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDateTimeToZipFile.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDateTimeToZipFile.Location = New System.Drawing.Point(554, 192)
        Me.btnDateTimeToZipFile.Name = "btnDateTimeToZipFile"
        Me.btnDateTimeToZipFile.Size = New System.Drawing.Size(177, 26)
        Me.btnDateTimeToZipFile.TabIndex = 14
        Me.btnDateTimeToZipFile.Text = "add date-time to filename"
        Me.btnDateTimeToZipFile.UseVisualStyleBackColor = True
        '
        'btnSelectSrcFile
        '
        Me.btnSelectSrcFile.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnSelectSrcFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelectSrcFile.Location = New System.Drawing.Point(737, 46)
        Me.btnSelectSrcFile.Name = "btnSelectSrcFile"
        Me.btnSelectSrcFile.Size = New System.Drawing.Size(40, 26)
        Me.btnSelectSrcFile.TabIndex = 5
        Me.btnSelectSrcFile.Text = "···"
        Me.btnSelectSrcFile.UseVisualStyleBackColor = True
        '
        'btnStartZIP
        '
        Me.btnStartZIP.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnStartZIP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStartZIP.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStartZIP.Location = New System.Drawing.Point(554, 87)
        Me.btnStartZIP.Name = "btnStartZIP"
        Me.btnStartZIP.Size = New System.Drawing.Size(223, 66)
        Me.btnStartZIP.TabIndex = 1
        Me.btnStartZIP.Text = "Start ZIP" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(compress)"
        Me.btnStartZIP.UseVisualStyleBackColor = True
        '
        'btnSaveAsZipFile
        '
        Me.btnSaveAsZipFile.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnSaveAsZipFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveAsZipFile.Location = New System.Drawing.Point(737, 164)
        Me.btnSaveAsZipFile.Name = "btnSaveAsZipFile"
        Me.btnSaveAsZipFile.Size = New System.Drawing.Size(40, 26)
        Me.btnSaveAsZipFile.TabIndex = 6
        Me.btnSaveAsZipFile.Text = "···"
        Me.btnSaveAsZipFile.UseVisualStyleBackColor = True
        '
        'cboCompressionLevel
        '
        Me.cboCompressionLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCompressionLevel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboCompressionLevel.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.cboCompressionLevel.FormattingEnabled = True
        Me.cboCompressionLevel.Location = New System.Drawing.Point(122, 119)
        Me.cboCompressionLevel.Name = "cboCompressionLevel"
        Me.cboCompressionLevel.Size = New System.Drawing.Size(177, 22)
        Me.cboCompressionLevel.TabIndex = 4
        '
        'lblCompressionLevel
        '
        Me.lblCompressionLevel.AutoSize = True
        Me.lblCompressionLevel.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lblCompressionLevel.Location = New System.Drawing.Point(8, 122)
        Me.lblCompressionLevel.Name = "lblCompressionLevel"
        Me.lblCompressionLevel.Size = New System.Drawing.Size(82, 14)
        Me.lblCompressionLevel.TabIndex = 1
        Me.lblCompressionLevel.Text = "Compr. Level:"
        '
        'txtZipFileFullPathDest
        '
        Me.txtZipFileFullPathDest.AllowDrop = True
        Me.txtZipFileFullPathDest.BackColor = System.Drawing.Color.Cornsilk
        Me.txtZipFileFullPathDest.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZipFileFullPathDest.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZipFileFullPathDest.ForeColor = System.Drawing.Color.Navy
        Me.txtZipFileFullPathDest.Location = New System.Drawing.Point(122, 164)
        Me.txtZipFileFullPathDest.Name = "txtZipFileFullPathDest"
        Me.txtZipFileFullPathDest.Size = New System.Drawing.Size(609, 22)
        Me.txtZipFileFullPathDest.TabIndex = 2
        '
        'lblZipFileFullPathDest
        '
        Me.lblZipFileFullPathDest.AutoSize = True
        Me.lblZipFileFullPathDest.Location = New System.Drawing.Point(9, 163)
        Me.lblZipFileFullPathDest.Name = "lblZipFileFullPathDest"
        Me.lblZipFileFullPathDest.Size = New System.Drawing.Size(81, 18)
        Me.lblZipFileFullPathDest.TabIndex = 1
        Me.lblZipFileFullPathDest.Text = "(7-)Zip-File:"
        '
        'cboZipFormat
        '
        Me.cboZipFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboZipFormat.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboZipFormat.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.cboZipFormat.FormattingEnabled = True
        Me.cboZipFormat.Location = New System.Drawing.Point(122, 87)
        Me.cboZipFormat.Name = "cboZipFormat"
        Me.cboZipFormat.Size = New System.Drawing.Size(177, 22)
        Me.cboZipFormat.TabIndex = 3
        '
        'lblDragAndDropInfo
        '
        Me.lblDragAndDropInfo.AutoSize = True
        Me.lblDragAndDropInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDragAndDropInfo.ForeColor = System.Drawing.Color.Gray
        Me.lblDragAndDropInfo.Location = New System.Drawing.Point(119, 22)
        Me.lblDragAndDropInfo.Name = "lblDragAndDropInfo"
        Me.lblDragAndDropInfo.Size = New System.Drawing.Size(196, 14)
        Me.lblDragAndDropInfo.TabIndex = 1
        Me.lblDragAndDropInfo.Text = "(use drag and drop to enter path)"
        '
        'lblZipFormat
        '
        Me.lblZipFormat.AutoSize = True
        Me.lblZipFormat.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lblZipFormat.Location = New System.Drawing.Point(8, 90)
        Me.lblZipFormat.Name = "lblZipFormat"
        Me.lblZipFormat.Size = New System.Drawing.Size(49, 14)
        Me.lblZipFormat.TabIndex = 1
        Me.lblZipFormat.Text = "Format:"
        '
        'lblSrcFileFullPath
        '
        Me.lblSrcFileFullPath.Location = New System.Drawing.Point(9, 45)
        Me.lblSrcFileFullPath.Name = "lblSrcFileFullPath"
        Me.lblSrcFileFullPath.Size = New System.Drawing.Size(99, 41)
        Me.lblSrcFileFullPath.TabIndex = 1
        Me.lblSrcFileFullPath.Text = "Source-File:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Folder)"
        '
        'txtSrcFileFullPath
        '
        Me.txtSrcFileFullPath.AllowDrop = True
        Me.txtSrcFileFullPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSrcFileFullPath.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSrcFileFullPath.ForeColor = System.Drawing.Color.Navy
        Me.txtSrcFileFullPath.Location = New System.Drawing.Point(122, 46)
        Me.txtSrcFileFullPath.Name = "txtSrcFileFullPath"
        Me.txtSrcFileFullPath.Size = New System.Drawing.Size(609, 22)
        Me.txtSrcFileFullPath.TabIndex = 0
        '
        'txtSevenZipExeFullPath
        '
        Me.txtSevenZipExeFullPath.AllowDrop = True
        Me.txtSevenZipExeFullPath.BackColor = System.Drawing.Color.Gainsboro
        Me.txtSevenZipExeFullPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSevenZipExeFullPath.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSevenZipExeFullPath.ForeColor = System.Drawing.Color.Gray
        Me.txtSevenZipExeFullPath.Location = New System.Drawing.Point(147, 586)
        Me.txtSevenZipExeFullPath.Name = "txtSevenZipExeFullPath"
        Me.txtSevenZipExeFullPath.Size = New System.Drawing.Size(609, 22)
        Me.txtSevenZipExeFullPath.TabIndex = 0
        '
        'lblSevenZipExeFullPath
        '
        Me.lblSevenZipExeFullPath.AutoSize = True
        Me.lblSevenZipExeFullPath.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lblSevenZipExeFullPath.ForeColor = System.Drawing.Color.Gray
        Me.lblSevenZipExeFullPath.Location = New System.Drawing.Point(34, 588)
        Me.lblSevenZipExeFullPath.Name = "lblSevenZipExeFullPath"
        Me.lblSevenZipExeFullPath.Size = New System.Drawing.Size(93, 14)
        Me.lblSevenZipExeFullPath.TabIndex = 1
        Me.lblSevenZipExeFullPath.Text = "7-ZIP-Cmd-EXE:"
        '
        'btnSelectSevenZipExeFullPath
        '
        Me.btnSelectSevenZipExeFullPath.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnSelectSevenZipExeFullPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelectSevenZipExeFullPath.Location = New System.Drawing.Point(763, 586)
        Me.btnSelectSevenZipExeFullPath.Name = "btnSelectSevenZipExeFullPath"
        Me.btnSelectSevenZipExeFullPath.Size = New System.Drawing.Size(40, 26)
        Me.btnSelectSevenZipExeFullPath.TabIndex = 1
        Me.btnSelectSevenZipExeFullPath.Text = "···"
        Me.btnSelectSevenZipExeFullPath.UseVisualStyleBackColor = True
        '
        'gbxExtrakt
        '
        Me.gbxExtrakt.BackColor = System.Drawing.Color.Transparent
        Me.gbxExtrakt.Controls.Add(Me.btnSetExtractFolderFullPathToZipFileFolder)
        Me.gbxExtrakt.Controls.Add(Me.btnShowExtractFolderInWinExplorer)
        Me.gbxExtrakt.Controls.Add(Me.btnStartUnzip)
        Me.gbxExtrakt.Controls.Add(Me.btnSelectZipFile)
        Me.gbxExtrakt.Controls.Add(Me.btnSelectExtractFolderFullPath)
        Me.gbxExtrakt.Controls.Add(Me.lblExtractFolderFullPath)
        Me.gbxExtrakt.Controls.Add(Me.txtExtractFolderFullPath)
        Me.gbxExtrakt.Controls.Add(Me.txtZipFileFullPathSrc)
        Me.gbxExtrakt.Controls.Add(Me.lblZipFileFullPathSrc)
        Me.gbxExtrakt.Location = New System.Drawing.Point(25, 373)
        Me.gbxExtrakt.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxExtrakt.Name = "gbxExtrakt"
        Me.gbxExtrakt.Padding = New System.Windows.Forms.Padding(4)
        Me.gbxExtrakt.Size = New System.Drawing.Size(796, 184)
        Me.gbxExtrakt.TabIndex = 13
        Me.gbxExtrakt.TabStop = False
        Me.gbxExtrakt.Text = "Extract (unzip)"
        '
        'btnSetExtractFolderFullPathToZipFileFolder
        '
        Me.btnSetExtractFolderFullPathToZipFileFolder.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnSetExtractFolderFullPathToZipFileFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSetExtractFolderFullPathToZipFileFolder.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.btnSetExtractFolderFullPathToZipFileFolder.Location = New System.Drawing.Point(339, 110)
        Me.btnSetExtractFolderFullPathToZipFileFolder.Name = "btnSetExtractFolderFullPathToZipFileFolder"
        Me.btnSetExtractFolderFullPathToZipFileFolder.Size = New System.Drawing.Size(177, 26)
        Me.btnSetExtractFolderFullPathToZipFileFolder.TabIndex = 6
        Me.btnSetExtractFolderFullPathToZipFileFolder.Text = "same folder as zip-file"
        Me.btnSetExtractFolderFullPathToZipFileFolder.UseVisualStyleBackColor = True
        '
        'btnShowExtractFolderInWinExplorer
        '
        Me.btnShowExtractFolderInWinExplorer.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnShowExtractFolderInWinExplorer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnShowExtractFolderInWinExplorer.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnShowExtractFolderInWinExplorer.Location = New System.Drawing.Point(123, 110)
        Me.btnShowExtractFolderInWinExplorer.Name = "btnShowExtractFolderInWinExplorer"
        Me.btnShowExtractFolderInWinExplorer.Size = New System.Drawing.Size(177, 26)
        Me.btnShowExtractFolderInWinExplorer.TabIndex = 5
        Me.btnShowExtractFolderInWinExplorer.Text = "show folder in explorer"
        Me.btnShowExtractFolderInWinExplorer.UseVisualStyleBackColor = True
        '
        'btnStartUnzip
        '
        Me.btnStartUnzip.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnStartUnzip.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStartUnzip.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStartUnzip.Location = New System.Drawing.Point(555, 110)
        Me.btnStartUnzip.Name = "btnStartUnzip"
        Me.btnStartUnzip.Size = New System.Drawing.Size(223, 66)
        Me.btnStartUnzip.TabIndex = 2
        Me.btnStartUnzip.Text = "Start UnZIP" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(extract)"
        Me.btnStartUnzip.UseVisualStyleBackColor = True
        '
        'btnSelectZipFile
        '
        Me.btnSelectZipFile.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnSelectZipFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelectZipFile.Location = New System.Drawing.Point(738, 30)
        Me.btnSelectZipFile.Name = "btnSelectZipFile"
        Me.btnSelectZipFile.Size = New System.Drawing.Size(40, 26)
        Me.btnSelectZipFile.TabIndex = 3
        Me.btnSelectZipFile.Text = "···"
        Me.btnSelectZipFile.UseVisualStyleBackColor = True
        '
        'btnSelectExtractFolderFullPath
        '
        Me.btnSelectExtractFolderFullPath.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnSelectExtractFolderFullPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelectExtractFolderFullPath.Location = New System.Drawing.Point(738, 68)
        Me.btnSelectExtractFolderFullPath.Name = "btnSelectExtractFolderFullPath"
        Me.btnSelectExtractFolderFullPath.Size = New System.Drawing.Size(40, 26)
        Me.btnSelectExtractFolderFullPath.TabIndex = 4
        Me.btnSelectExtractFolderFullPath.Text = "···"
        Me.btnSelectExtractFolderFullPath.UseVisualStyleBackColor = True
        '
        'lblExtractFolderFullPath
        '
        Me.lblExtractFolderFullPath.AutoSize = True
        Me.lblExtractFolderFullPath.Location = New System.Drawing.Point(9, 67)
        Me.lblExtractFolderFullPath.Name = "lblExtractFolderFullPath"
        Me.lblExtractFolderFullPath.Size = New System.Drawing.Size(103, 18)
        Me.lblExtractFolderFullPath.TabIndex = 1
        Me.lblExtractFolderFullPath.Text = "Extrakt Folder:"
        '
        'txtExtractFolderFullPath
        '
        Me.txtExtractFolderFullPath.AllowDrop = True
        Me.txtExtractFolderFullPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtExtractFolderFullPath.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExtractFolderFullPath.ForeColor = System.Drawing.Color.Navy
        Me.txtExtractFolderFullPath.Location = New System.Drawing.Point(123, 68)
        Me.txtExtractFolderFullPath.Name = "txtExtractFolderFullPath"
        Me.txtExtractFolderFullPath.Size = New System.Drawing.Size(609, 22)
        Me.txtExtractFolderFullPath.TabIndex = 1
        '
        'txtZipFileFullPathSrc
        '
        Me.txtZipFileFullPathSrc.AllowDrop = True
        Me.txtZipFileFullPathSrc.BackColor = System.Drawing.Color.Cornsilk
        Me.txtZipFileFullPathSrc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZipFileFullPathSrc.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZipFileFullPathSrc.ForeColor = System.Drawing.Color.Navy
        Me.txtZipFileFullPathSrc.Location = New System.Drawing.Point(123, 30)
        Me.txtZipFileFullPathSrc.Name = "txtZipFileFullPathSrc"
        Me.txtZipFileFullPathSrc.Size = New System.Drawing.Size(609, 22)
        Me.txtZipFileFullPathSrc.TabIndex = 0
        '
        'lblZipFileFullPathSrc
        '
        Me.lblZipFileFullPathSrc.AutoSize = True
        Me.lblZipFileFullPathSrc.Location = New System.Drawing.Point(9, 29)
        Me.lblZipFileFullPathSrc.Name = "lblZipFileFullPathSrc"
        Me.lblZipFileFullPathSrc.Size = New System.Drawing.Size(81, 18)
        Me.lblZipFileFullPathSrc.TabIndex = 1
        Me.lblZipFileFullPathSrc.Text = "(7-)Zip-File:"
        '
        'lblTitle
        '
        Me.lblTitle.Location = New System.Drawing.Point(25, 27)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(781, 61)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "---"
        '
        'lbl7zipOrgInfo
        '
        Me.lbl7zipOrgInfo.AutoSize = True
        Me.lbl7zipOrgInfo.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lbl7zipOrgInfo.Location = New System.Drawing.Point(34, 614)
        Me.lbl7zipOrgInfo.Name = "lbl7zipOrgInfo"
        Me.lbl7zipOrgInfo.Size = New System.Drawing.Size(120, 14)
        Me.lbl7zipOrgInfo.TabIndex = 14
        Me.lbl7zipOrgInfo.Text = "using www.7-zip.org"
        '
        'frm7zipCmdLine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(852, 638)
        Me.Controls.Add(Me.lbl7zipOrgInfo)
        Me.Controls.Add(Me.gbxExtrakt)
        Me.Controls.Add(Me.btnSelectSevenZipExeFullPath)
        Me.Controls.Add(Me.gbxCompress)
        Me.Controls.Add(Me.txtSevenZipExeFullPath)
        Me.Controls.Add(Me.lblSevenZipExeFullPath)
        Me.Controls.Add(Me.lblTitle)
        Me.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frm7zipCmdLine"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IXLARO ZIP / UNZIP (with 7-zip)"
        Me.gbxCompress.ResumeLayout(False)
        Me.gbxCompress.PerformLayout()
        Me.gbxExtrakt.ResumeLayout(False)
        Me.gbxExtrakt.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents gbxCompress As GroupBox
    Friend WithEvents btnSaveAsZipFile As Button
    Friend WithEvents btnSelectSrcFile As Button
    Friend WithEvents cboCompressionLevel As ComboBox
    Public WithEvents lblCompressionLevel As Label
    Friend WithEvents cboZipFormat As ComboBox
    Public WithEvents lblZipFormat As Label
    Public WithEvents lblZipFileFullPathDest As Label
    Public WithEvents lblSrcFileFullPath As Label
    Friend WithEvents txtZipFileFullPathDest As TextBox
    Friend WithEvents txtSrcFileFullPath As TextBox
    Friend WithEvents txtSevenZipExeFullPath As TextBox
    Public WithEvents lblSevenZipExeFullPath As Label
    Friend WithEvents btnSelectSevenZipExeFullPath As Button
    Friend WithEvents gbxExtrakt As GroupBox
    Friend WithEvents btnSelectExtractFolderFullPath As Button
    Public WithEvents lblExtractFolderFullPath As Label
    Friend WithEvents txtExtractFolderFullPath As TextBox
    Friend WithEvents btnSelectZipFile As Button
    Friend WithEvents txtZipFileFullPathSrc As TextBox
    Public WithEvents lblZipFileFullPathSrc As Label
    Friend WithEvents lblDragAndDropInfo As Label
    Friend WithEvents lblTitle As Label
    Friend WithEvents lbl7zipOrgInfo As Label
    Public WithEvents btnDateTimeToZipFile As Button
    Public WithEvents btnShowExtractFolderInWinExplorer As Button
    Public WithEvents btnSetExtractFolderFullPathToZipFileFolder As Button
    Public WithEvents btnShowZipFileInWinExplorer As Button
    Public WithEvents btnSubFolderToZipFile As Button
    Public WithEvents btnTodayFolderToZipFile As Button
    Public WithEvents btnStartZIP As Button
    Public WithEvents btnStartUnzip As Button
End Class
