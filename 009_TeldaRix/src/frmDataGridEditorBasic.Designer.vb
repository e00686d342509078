<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataGridEditorBasic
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataGridEditorBasic))
        Me.dgvMyGrid = New System.Windows.Forms.DataGridView()
        Me.dgvContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.dgvContextMenu_SortAsc = New System.Windows.Forms.ToolStripMenuItem()
        Me.dgvContextMenu_SortDesc = New System.Windows.Forms.ToolStripMenuItem()
        Me.dgvContextMenu_FilterCurCellValue = New System.Windows.Forms.ToolStripMenuItem()
        Me.dgvContextMenu_FilterRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblTopLeft = New System.Windows.Forms.Label()
        Me.lblBottomRight = New System.Windows.Forms.Label()
        Me.lblTopRight = New System.Windows.Forms.Label()
        Me.pnlNewSaveDeleteCancelButtons = New System.Windows.Forms.Panel()
        Me.btnRejectAllChanges = New System.Windows.Forms.Button()
        Me.btnSaveToDatabase = New System.Windows.Forms.Button()
        Me.btnDeleteRecord = New System.Windows.Forms.Button()
        Me.btnNewRecord = New System.Windows.Forms.Button()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStrip1_Close = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStrip1_SortAsc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStrip1_SortDesc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStrip1_FilerCurCellValue = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStrip1_FilterRemove = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.dgvMyGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.dgvContextMenu.SuspendLayout()
        Me.pnlNewSaveDeleteCancelButtons.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvMyGrid
        '
        Me.dgvMyGrid.AllowUserToOrderColumns = True
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.dgvMyGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvMyGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvMyGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvMyGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMyGrid.ContextMenuStrip = Me.dgvContextMenu
        Me.dgvMyGrid.Location = New System.Drawing.Point(3, 77)
        Me.dgvMyGrid.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.dgvMyGrid.Name = "dgvMyGrid"
        Me.dgvMyGrid.RowHeadersWidth = 25
        Me.dgvMyGrid.Size = New System.Drawing.Size(978, 563)
        Me.dgvMyGrid.TabIndex = 6
        '
        'dgvContextMenu
        '
        Me.dgvContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator1, Me.dgvContextMenu_SortAsc, Me.dgvContextMenu_SortDesc, Me.dgvContextMenu_FilterCurCellValue, Me.dgvContextMenu_FilterRemove})
        Me.dgvContextMenu.Name = "dgvContextMenu"
        Me.dgvContextMenu.Size = New System.Drawing.Size(200, 98)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(196, 6)
        '
        'dgvContextMenu_SortAsc
        '
        Me.dgvContextMenu_SortAsc.Name = "dgvContextMenu_SortAsc"
        Me.dgvContextMenu_SortAsc.Size = New System.Drawing.Size(199, 22)
        Me.dgvContextMenu_SortAsc.Text = "Sortieren (↓)"
        '
        'dgvContextMenu_SortDesc
        '
        Me.dgvContextMenu_SortDesc.Name = "dgvContextMenu_SortDesc"
        Me.dgvContextMenu_SortDesc.Size = New System.Drawing.Size(199, 22)
        Me.dgvContextMenu_SortDesc.Text = "Sortieren (↑)"
        '
        'dgvContextMenu_FilterCurCellValue
        '
        Me.dgvContextMenu_FilterCurCellValue.Name = "dgvContextMenu_FilterCurCellValue"
        Me.dgvContextMenu_FilterCurCellValue.Size = New System.Drawing.Size(199, 22)
        Me.dgvContextMenu_FilterCurCellValue.Text = "Filter auf aktuellen Wert"
        '
        'dgvContextMenu_FilterRemove
        '
        Me.dgvContextMenu_FilterRemove.Name = "dgvContextMenu_FilterRemove"
        Me.dgvContextMenu_FilterRemove.Size = New System.Drawing.Size(199, 22)
        Me.dgvContextMenu_FilterRemove.Text = "Filter Reset"
        '
        'lblTopLeft
        '
        Me.lblTopLeft.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTopLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblTopLeft.Location = New System.Drawing.Point(3, 31)
        Me.lblTopLeft.Name = "lblTopLeft"
        Me.lblTopLeft.Size = New System.Drawing.Size(620, 42)
        Me.lblTopLeft.TabIndex = 11
        '
        'lblBottomRight
        '
        Me.lblBottomRight.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBottomRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblBottomRight.Location = New System.Drawing.Point(389, 647)
        Me.lblBottomRight.Name = "lblBottomRight"
        Me.lblBottomRight.Size = New System.Drawing.Size(592, 28)
        Me.lblBottomRight.TabIndex = 12
        '
        'lblTopRight
        '
        Me.lblTopRight.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTopRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblTopRight.Location = New System.Drawing.Point(629, 31)
        Me.lblTopRight.Name = "lblTopRight"
        Me.lblTopRight.Size = New System.Drawing.Size(352, 42)
        Me.lblTopRight.TabIndex = 13
        '
        'pnlNewSaveDeleteCancelButtons
        '
        Me.pnlNewSaveDeleteCancelButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlNewSaveDeleteCancelButtons.Controls.Add(Me.btnRejectAllChanges)
        Me.pnlNewSaveDeleteCancelButtons.Controls.Add(Me.btnSaveToDatabase)
        Me.pnlNewSaveDeleteCancelButtons.Controls.Add(Me.btnDeleteRecord)
        Me.pnlNewSaveDeleteCancelButtons.Controls.Add(Me.btnNewRecord)
        Me.pnlNewSaveDeleteCancelButtons.Location = New System.Drawing.Point(3, 643)
        Me.pnlNewSaveDeleteCancelButtons.Name = "pnlNewSaveDeleteCancelButtons"
        Me.pnlNewSaveDeleteCancelButtons.Size = New System.Drawing.Size(380, 34)
        Me.pnlNewSaveDeleteCancelButtons.TabIndex = 14
        '
        'btnRejectAllChanges
        '
        Me.btnRejectAllChanges.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnRejectAllChanges.Location = New System.Drawing.Point(282, 0)
        Me.btnRejectAllChanges.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnRejectAllChanges.Name = "btnRejectAllChanges"
        Me.btnRejectAllChanges.Size = New System.Drawing.Size(95, 34)
        Me.btnRejectAllChanges.TabIndex = 13
        Me.btnRejectAllChanges.Text = "Abbrechen"
        Me.btnRejectAllChanges.UseVisualStyleBackColor = True
        '
        'btnSaveToDatabase
        '
        Me.btnSaveToDatabase.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnSaveToDatabase.Location = New System.Drawing.Point(188, 0)
        Me.btnSaveToDatabase.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnSaveToDatabase.Name = "btnSaveToDatabase"
        Me.btnSaveToDatabase.Size = New System.Drawing.Size(95, 34)
        Me.btnSaveToDatabase.TabIndex = 14
        Me.btnSaveToDatabase.Text = "Speichern"
        Me.btnSaveToDatabase.UseVisualStyleBackColor = True
        '
        'btnDeleteRecord
        '
        Me.btnDeleteRecord.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnDeleteRecord.Location = New System.Drawing.Point(94, 0)
        Me.btnDeleteRecord.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnDeleteRecord.Name = "btnDeleteRecord"
        Me.btnDeleteRecord.Size = New System.Drawing.Size(95, 34)
        Me.btnDeleteRecord.TabIndex = 12
        Me.btnDeleteRecord.Text = "Löschen"
        Me.btnDeleteRecord.UseVisualStyleBackColor = True
        '
        'btnNewRecord
        '
        Me.btnNewRecord.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnNewRecord.Location = New System.Drawing.Point(0, 0)
        Me.btnNewRecord.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnNewRecord.Name = "btnNewRecord"
        Me.btnNewRecord.Size = New System.Drawing.Size(95, 34)
        Me.btnNewRecord.TabIndex = 11
        Me.btnNewRecord.Text = "Neu"
        Me.btnNewRecord.UseVisualStyleBackColor = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStrip1_Close, Me.ToolStripSeparator5, Me.ToolStrip1_SortAsc, Me.ToolStripSeparator2, Me.ToolStrip1_SortDesc, Me.ToolStripSeparator3, Me.ToolStrip1_FilerCurCellValue, Me.ToolStripSeparator4, Me.ToolStrip1_FilterRemove})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(984, 25)
        Me.ToolStrip1.TabIndex = 16
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStrip1_Close
        '
        Me.ToolStrip1_Close.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStrip1_Close.Image = CType(resources.GetObject("ToolStrip1_Close.Image"), System.Drawing.Image)
        Me.ToolStrip1_Close.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStrip1_Close.Name = "ToolStrip1_Close"
        Me.ToolStrip1_Close.Size = New System.Drawing.Size(57, 22)
        Me.ToolStrip1_Close.Text = "Beenden"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStrip1_SortAsc
        '
        Me.ToolStrip1_SortAsc.Name = "ToolStrip1_SortAsc"
        Me.ToolStrip1_SortAsc.Size = New System.Drawing.Size(83, 25)
        Me.ToolStrip1_SortAsc.Text = "Sortieren (↓)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStrip1_SortDesc
        '
        Me.ToolStrip1_SortDesc.Name = "ToolStrip1_SortDesc"
        Me.ToolStrip1_SortDesc.Size = New System.Drawing.Size(83, 25)
        Me.ToolStrip1_SortDesc.Text = "Sortieren (↑)"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStrip1_FilerCurCellValue
        '
        Me.ToolStrip1_FilerCurCellValue.Name = "ToolStrip1_FilerCurCellValue"
        Me.ToolStrip1_FilerCurCellValue.Size = New System.Drawing.Size(144, 25)
        Me.ToolStrip1_FilerCurCellValue.Text = "Filter auf aktuellen Wert"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStrip1_FilterRemove
        '
        Me.ToolStrip1_FilterRemove.Name = "ToolStrip1_FilterRemove"
        Me.ToolStrip1_FilterRemove.Size = New System.Drawing.Size(76, 25)
        Me.ToolStrip1_FilterRemove.Text = "Filter Reset"
        '
        'frmDataGridEditorBasic
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 679)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.pnlNewSaveDeleteCancelButtons)
        Me.Controls.Add(Me.lblTopRight)
        Me.Controls.Add(Me.lblBottomRight)
        Me.Controls.Add(Me.lblTopLeft)
        Me.Controls.Add(Me.dgvMyGrid)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmDataGridEditorBasic"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IXLARO-DataGrid-Editor"
        CType(Me.dgvMyGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.dgvContextMenu.ResumeLayout(False)
        Me.pnlNewSaveDeleteCancelButtons.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents dgvMyGrid As System.Windows.Forms.DataGridView
    Public WithEvents lblTopLeft As System.Windows.Forms.Label
    Public WithEvents lblBottomRight As System.Windows.Forms.Label
    Public WithEvents lblTopRight As System.Windows.Forms.Label
    Public WithEvents pnlNewSaveDeleteCancelButtons As System.Windows.Forms.Panel
    Public WithEvents btnRejectAllChanges As System.Windows.Forms.Button
    Public WithEvents btnSaveToDatabase As System.Windows.Forms.Button
    Public WithEvents btnDeleteRecord As System.Windows.Forms.Button
    Public WithEvents btnNewRecord As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents dgvContextMenu_SortAsc As ToolStripMenuItem
    Friend WithEvents dgvContextMenu_SortDesc As ToolStripMenuItem
    Friend WithEvents dgvContextMenu_FilterCurCellValue As ToolStripMenuItem
    Friend WithEvents dgvContextMenu_FilterRemove As ToolStripMenuItem
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStrip1_SortAsc As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStrip1_SortDesc As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStrip1_FilerCurCellValue As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents ToolStrip1_FilterRemove As ToolStripMenuItem
    Friend WithEvents ToolStrip1_Close As ToolStripButton
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Public WithEvents dgvContextMenu As ContextMenuStrip
End Class
