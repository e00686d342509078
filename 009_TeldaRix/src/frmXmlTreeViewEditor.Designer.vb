<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmXmlTreeViewEditor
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmXmlTreeViewEditor))
    Me.TV1 = New System.Windows.Forms.TreeView()
    Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
    Me.txtValueEdit = New System.Windows.Forms.TextBox()
    Me.btnValueTools = New System.Windows.Forms.Button()
    Me.btnSetValue = New System.Windows.Forms.Button()
    Me.btnOK = New System.Windows.Forms.Button()
    Me.lblTitle = New System.Windows.Forms.Label()
    Me.lblDescription = New System.Windows.Forms.Label()
    Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
    Me.tddDatei = New System.Windows.Forms.ToolStripDropDownButton()
    Me.tsbLoadXml = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsbSetXmlFileFullPathOutDlg = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsbGetXmlOutString2ClipBoard = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsbAddNewEmptyXmlDoc = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
    Me.tddView = New System.Windows.Forms.ToolStripDropDownButton()
    Me.tsbExpandCurNode = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsbCollapseCurNode = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsbExpandAllNodes = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsbCollapseAllNodes = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbAddNewElement = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbCloneElement = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbRemoveNode = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbMoveNodeUp = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbMoveNodeDown = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbMoveNodeParentLevelUp = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbCutNode = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbCopyNode = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbPastNode = New System.Windows.Forms.ToolStripButton()
    Me.lblXmlFileFullPathIn = New System.Windows.Forms.Label()
    Me.lblXmlFileFullPathOut = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SplitContainer1.Panel1.SuspendLayout()
    Me.SplitContainer1.Panel2.SuspendLayout()
    Me.SplitContainer1.SuspendLayout()
    Me.ToolStrip1.SuspendLayout()
    Me.SuspendLayout()
    '
    'TV1
    '
    Me.TV1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TV1.Location = New System.Drawing.Point(0, 0)
    Me.TV1.Margin = New System.Windows.Forms.Padding(4)
    Me.TV1.Name = "TV1"
    Me.TV1.Size = New System.Drawing.Size(531, 513)
    Me.TV1.TabIndex = 0
    '
    'SplitContainer1
    '
    Me.SplitContainer1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.SplitContainer1.Location = New System.Drawing.Point(5, 166)
    Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(4)
    Me.SplitContainer1.Name = "SplitContainer1"
    '
    'SplitContainer1.Panel1
    '
    Me.SplitContainer1.Panel1.Controls.Add(Me.TV1)
    Me.SplitContainer1.Panel1MinSize = 150
    '
    'SplitContainer1.Panel2
    '
    Me.SplitContainer1.Panel2.Controls.Add(Me.txtValueEdit)
    Me.SplitContainer1.Panel2.Controls.Add(Me.btnValueTools)
    Me.SplitContainer1.Panel2.Controls.Add(Me.btnSetValue)
    Me.SplitContainer1.Panel2MinSize = 300
    Me.SplitContainer1.Size = New System.Drawing.Size(990, 513)
    Me.SplitContainer1.SplitterDistance = 531
    Me.SplitContainer1.SplitterWidth = 6
    Me.SplitContainer1.TabIndex = 2
    '
    'txtValueEdit
    '
    Me.txtValueEdit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.txtValueEdit.Location = New System.Drawing.Point(0, 44)
    Me.txtValueEdit.Margin = New System.Windows.Forms.Padding(4)
    Me.txtValueEdit.Multiline = True
    Me.txtValueEdit.Name = "txtValueEdit"
    Me.txtValueEdit.Size = New System.Drawing.Size(445, 469)
    Me.txtValueEdit.TabIndex = 0
    '
    'btnValueTools
    '
    Me.btnValueTools.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnValueTools.FlatAppearance.BorderColor = System.Drawing.Color.Gray
    Me.btnValueTools.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.btnValueTools.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnValueTools.Location = New System.Drawing.Point(298, 0)
    Me.btnValueTools.Name = "btnValueTools"
    Me.btnValueTools.Size = New System.Drawing.Size(147, 34)
    Me.btnValueTools.TabIndex = 12
    Me.btnValueTools.Text = "Value-Tools..."
    Me.btnValueTools.UseVisualStyleBackColor = True
    '
    'btnSetValue
    '
    Me.btnSetValue.FlatAppearance.BorderColor = System.Drawing.Color.Gray
    Me.btnSetValue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.btnSetValue.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnSetValue.Location = New System.Drawing.Point(0, 0)
    Me.btnSetValue.Margin = New System.Windows.Forms.Padding(4)
    Me.btnSetValue.Name = "btnSetValue"
    Me.btnSetValue.Size = New System.Drawing.Size(147, 34)
    Me.btnSetValue.TabIndex = 10
    Me.btnSetValue.Text = "<<- Set Value"
    Me.btnSetValue.UseVisualStyleBackColor = True
    '
    'btnOK
    '
    Me.btnOK.FlatAppearance.BorderColor = System.Drawing.Color.Gray
    Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.btnOK.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnOK.Location = New System.Drawing.Point(5, 112)
    Me.btnOK.Name = "btnOK"
    Me.btnOK.Size = New System.Drawing.Size(145, 50)
    Me.btnOK.TabIndex = 11
    Me.btnOK.Text = "OK"
    Me.btnOK.UseVisualStyleBackColor = True
    '
    'lblTitle
    '
    Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblTitle.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblTitle.Location = New System.Drawing.Point(5, 35)
    Me.lblTitle.Name = "lblTitle"
    Me.lblTitle.Size = New System.Drawing.Size(988, 23)
    Me.lblTitle.TabIndex = 13
    Me.lblTitle.Text = "---"
    '
    'lblDescription
    '
    Me.lblDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblDescription.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblDescription.Location = New System.Drawing.Point(5, 65)
    Me.lblDescription.Name = "lblDescription"
    Me.lblDescription.Size = New System.Drawing.Size(988, 43)
    Me.lblDescription.TabIndex = 13
    Me.lblDescription.Text = "---"
    '
    'ToolStrip1
    '
    Me.ToolStrip1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tddDatei, Me.ToolStripSeparator2, Me.tddView, Me.ToolStripSeparator10, Me.tsbAddNewElement, Me.ToolStripSeparator3, Me.tsbCloneElement, Me.ToolStripSeparator4, Me.tsbRemoveNode, Me.ToolStripSeparator5, Me.tsbMoveNodeUp, Me.ToolStripSeparator6, Me.tsbMoveNodeDown, Me.ToolStripSeparator7, Me.tsbMoveNodeParentLevelUp, Me.ToolStripSeparator8, Me.tsbCutNode, Me.ToolStripSeparator9, Me.tsbCopyNode, Me.ToolStripSeparator1, Me.tsbPastNode})
    Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
    Me.ToolStrip1.Name = "ToolStrip1"
    Me.ToolStrip1.Size = New System.Drawing.Size(1000, 25)
    Me.ToolStrip1.TabIndex = 14
    Me.ToolStrip1.Text = "ToolStrip1"
    '
    'tddDatei
    '
    Me.tddDatei.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.tddDatei.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbLoadXml, Me.tsbSetXmlFileFullPathOutDlg, Me.tsbGetXmlOutString2ClipBoard, Me.tsbAddNewEmptyXmlDoc})
    Me.tddDatei.Image = CType(resources.GetObject("tddDatei.Image"), System.Drawing.Image)
    Me.tddDatei.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tddDatei.Name = "tddDatei"
    Me.tddDatei.Size = New System.Drawing.Size(50, 22)
    Me.tddDatei.Text = "Datei"
    '
    'tsbLoadXml
    '
    Me.tsbLoadXml.Name = "tsbLoadXml"
    Me.tsbLoadXml.Size = New System.Drawing.Size(355, 22)
    Me.tsbLoadXml.Text = "XML öffnen/laden"
    '
    'tsbSetXmlFileFullPathOutDlg
    '
    Me.tsbSetXmlFileFullPathOutDlg.Name = "tsbSetXmlFileFullPathOutDlg"
    Me.tsbSetXmlFileFullPathOutDlg.Size = New System.Drawing.Size(355, 22)
    Me.tsbSetXmlFileFullPathOutDlg.Text = "Speichern unter Pfad setzen"
    '
    'tsbGetXmlOutString2ClipBoard
    '
    Me.tsbGetXmlOutString2ClipBoard.Name = "tsbGetXmlOutString2ClipBoard"
    Me.tsbGetXmlOutString2ClipBoard.Size = New System.Drawing.Size(355, 22)
    Me.tsbGetXmlOutString2ClipBoard.Text = "Aktuellen Tree als XML-String in Zwischenablage"
    '
    'tsbAddNewEmptyXmlDoc
    '
    Me.tsbAddNewEmptyXmlDoc.Name = "tsbAddNewEmptyXmlDoc"
    Me.tsbAddNewEmptyXmlDoc.Size = New System.Drawing.Size(355, 22)
    Me.tsbAddNewEmptyXmlDoc.Text = "Neues, leeres Xml"
    '
    'ToolStripSeparator2
    '
    Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
    Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
    '
    'tddView
    '
    Me.tddView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.tddView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbExpandCurNode, Me.tsbCollapseCurNode, Me.tsbExpandAllNodes, Me.tsbCollapseAllNodes})
    Me.tddView.Image = CType(resources.GetObject("tddView.Image"), System.Drawing.Image)
    Me.tddView.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tddView.Name = "tddView"
    Me.tddView.Size = New System.Drawing.Size(62, 22)
    Me.tddView.Text = "Ansicht"
    '
    'tsbExpandCurNode
    '
    Me.tsbExpandCurNode.Name = "tsbExpandCurNode"
    Me.tsbExpandCurNode.Size = New System.Drawing.Size(245, 22)
    Me.tsbExpandCurNode.Text = "Aktuellen Knoten expandieren"
    '
    'tsbCollapseCurNode
    '
    Me.tsbCollapseCurNode.Name = "tsbCollapseCurNode"
    Me.tsbCollapseCurNode.Size = New System.Drawing.Size(245, 22)
    Me.tsbCollapseCurNode.Text = "Aktuellen Knoten kollabieren"
    '
    'tsbExpandAllNodes
    '
    Me.tsbExpandAllNodes.Name = "tsbExpandAllNodes"
    Me.tsbExpandAllNodes.Size = New System.Drawing.Size(245, 22)
    Me.tsbExpandAllNodes.Text = "Alle Knoten expandieren"
    '
    'tsbCollapseAllNodes
    '
    Me.tsbCollapseAllNodes.Name = "tsbCollapseAllNodes"
    Me.tsbCollapseAllNodes.Size = New System.Drawing.Size(245, 22)
    Me.tsbCollapseAllNodes.Text = "Alle Knoten kollabieren"
    '
    'ToolStripSeparator10
    '
    Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
    Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 25)
    '
    'tsbAddNewElement
    '
    Me.tsbAddNewElement.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.tsbAddNewElement.Image = CType(resources.GetObject("tsbAddNewElement.Image"), System.Drawing.Image)
    Me.tsbAddNewElement.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbAddNewElement.Name = "tsbAddNewElement"
    Me.tsbAddNewElement.Size = New System.Drawing.Size(125, 22)
    Me.tsbAddNewElement.Text = "+Knoten hinzufügen"
    '
    'ToolStripSeparator3
    '
    Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
    Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
    '
    'tsbCloneElement
    '
    Me.tsbCloneElement.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.tsbCloneElement.Image = CType(resources.GetObject("tsbCloneElement.Image"), System.Drawing.Image)
    Me.tsbCloneElement.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbCloneElement.Name = "tsbCloneElement"
    Me.tsbCloneElement.Size = New System.Drawing.Size(108, 22)
    Me.tsbCloneElement.Text = "++Knoten clonen"
    '
    'ToolStripSeparator4
    '
    Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
    Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
    '
    'tsbRemoveNode
    '
    Me.tsbRemoveNode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.tsbRemoveNode.Image = CType(resources.GetObject("tsbRemoveNode.Image"), System.Drawing.Image)
    Me.tsbRemoveNode.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbRemoveNode.Name = "tsbRemoveNode"
    Me.tsbRemoveNode.Size = New System.Drawing.Size(110, 22)
    Me.tsbRemoveNode.Text = "Knoten entfernen"
    '
    'ToolStripSeparator5
    '
    Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
    Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
    '
    'tsbMoveNodeUp
    '
    Me.tsbMoveNodeUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.tsbMoveNodeUp.Image = CType(resources.GetObject("tsbMoveNodeUp.Image"), System.Drawing.Image)
    Me.tsbMoveNodeUp.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbMoveNodeUp.Name = "tsbMoveNodeUp"
    Me.tsbMoveNodeUp.Size = New System.Drawing.Size(62, 22)
    Me.tsbMoveNodeUp.Text = "Knoten ↑"
    '
    'ToolStripSeparator6
    '
    Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
    Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
    '
    'tsbMoveNodeDown
    '
    Me.tsbMoveNodeDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.tsbMoveNodeDown.Image = CType(resources.GetObject("tsbMoveNodeDown.Image"), System.Drawing.Image)
    Me.tsbMoveNodeDown.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbMoveNodeDown.Name = "tsbMoveNodeDown"
    Me.tsbMoveNodeDown.Size = New System.Drawing.Size(62, 22)
    Me.tsbMoveNodeDown.Text = "Knoten ↓"
    '
    'ToolStripSeparator7
    '
    Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
    Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
    '
    'tsbMoveNodeParentLevelUp
    '
    Me.tsbMoveNodeParentLevelUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.tsbMoveNodeParentLevelUp.Image = CType(resources.GetObject("tsbMoveNodeParentLevelUp.Image"), System.Drawing.Image)
    Me.tsbMoveNodeParentLevelUp.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbMoveNodeParentLevelUp.Name = "tsbMoveNodeParentLevelUp"
    Me.tsbMoveNodeParentLevelUp.Size = New System.Drawing.Size(75, 22)
    Me.tsbMoveNodeParentLevelUp.Text = "Knoten ←↑"
    '
    'ToolStripSeparator8
    '
    Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
    Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
    '
    'tsbCutNode
    '
    Me.tsbCutNode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.tsbCutNode.Image = CType(resources.GetObject("tsbCutNode.Image"), System.Drawing.Image)
    Me.tsbCutNode.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbCutNode.Name = "tsbCutNode"
    Me.tsbCutNode.Size = New System.Drawing.Size(90, 22)
    Me.tsbCutNode.Text = "Ausschneiden"
    '
    'ToolStripSeparator9
    '
    Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
    Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 25)
    '
    'tsbCopyNode
    '
    Me.tsbCopyNode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.tsbCopyNode.Image = CType(resources.GetObject("tsbCopyNode.Image"), System.Drawing.Image)
    Me.tsbCopyNode.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbCopyNode.Name = "tsbCopyNode"
    Me.tsbCopyNode.Size = New System.Drawing.Size(62, 22)
    Me.tsbCopyNode.Text = "Kopieren"
    '
    'ToolStripSeparator1
    '
    Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
    Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
    '
    'tsbPastNode
    '
    Me.tsbPastNode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.tsbPastNode.Image = CType(resources.GetObject("tsbPastNode.Image"), System.Drawing.Image)
    Me.tsbPastNode.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbPastNode.Name = "tsbPastNode"
    Me.tsbPastNode.Size = New System.Drawing.Size(61, 22)
    Me.tsbPastNode.Text = "Einfügen"
    '
    'lblXmlFileFullPathIn
    '
    Me.lblXmlFileFullPathIn.AutoSize = True
    Me.lblXmlFileFullPathIn.ForeColor = System.Drawing.Color.DimGray
    Me.lblXmlFileFullPathIn.Location = New System.Drawing.Point(222, 112)
    Me.lblXmlFileFullPathIn.Name = "lblXmlFileFullPathIn"
    Me.lblXmlFileFullPathIn.Size = New System.Drawing.Size(35, 17)
    Me.lblXmlFileFullPathIn.TabIndex = 15
    Me.lblXmlFileFullPathIn.Text = "---"
    '
    'lblXmlFileFullPathOut
    '
    Me.lblXmlFileFullPathOut.AutoSize = True
    Me.lblXmlFileFullPathOut.ForeColor = System.Drawing.Color.DimGray
    Me.lblXmlFileFullPathOut.Location = New System.Drawing.Point(222, 142)
    Me.lblXmlFileFullPathOut.Name = "lblXmlFileFullPathOut"
    Me.lblXmlFileFullPathOut.Size = New System.Drawing.Size(35, 17)
    Me.lblXmlFileFullPathOut.TabIndex = 15
    Me.lblXmlFileFullPathOut.Text = "---"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.ForeColor = System.Drawing.Color.DimGray
    Me.Label2.Location = New System.Drawing.Point(168, 112)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(35, 17)
    Me.Label2.TabIndex = 15
    Me.Label2.Text = "in:"
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.ForeColor = System.Drawing.Color.DimGray
    Me.Label3.Location = New System.Drawing.Point(168, 142)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(44, 17)
    Me.Label3.TabIndex = 15
    Me.Label3.Text = "out:"
    '
    'frmXmlTreeViewEditor
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 17.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(1000, 684)
    Me.Controls.Add(Me.lblXmlFileFullPathOut)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.lblXmlFileFullPathIn)
    Me.Controls.Add(Me.ToolStrip1)
    Me.Controls.Add(Me.lblDescription)
    Me.Controls.Add(Me.lblTitle)
    Me.Controls.Add(Me.btnOK)
    Me.Controls.Add(Me.SplitContainer1)
    Me.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ForeColor = System.Drawing.Color.Navy
    Me.Margin = New System.Windows.Forms.Padding(4)
    Me.MinimumSize = New System.Drawing.Size(1016, 400)
    Me.Name = "frmXmlTreeViewEditor"
    Me.Text = "IXLARO XML-Editor"
    Me.SplitContainer1.Panel1.ResumeLayout(False)
    Me.SplitContainer1.Panel2.ResumeLayout(False)
    Me.SplitContainer1.Panel2.PerformLayout()
    CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SplitContainer1.ResumeLayout(False)
    Me.ToolStrip1.ResumeLayout(False)
    Me.ToolStrip1.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Public WithEvents TV1 As System.Windows.Forms.TreeView
  Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
  Friend WithEvents txtValueEdit As System.Windows.Forms.TextBox
  Friend WithEvents btnSetValue As System.Windows.Forms.Button
  Friend WithEvents btnOK As System.Windows.Forms.Button
  Friend WithEvents btnValueTools As System.Windows.Forms.Button
  Public WithEvents lblTitle As System.Windows.Forms.Label
  Public WithEvents lblDescription As System.Windows.Forms.Label
  Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
  Friend WithEvents lblXmlFileFullPathIn As Label
  Friend WithEvents lblXmlFileFullPathOut As Label
  Friend WithEvents Label2 As Label
  Friend WithEvents Label3 As Label
  Friend WithEvents tsbAddNewElement As ToolStripButton
  Friend WithEvents tsbCloneElement As ToolStripButton
  Friend WithEvents tsbRemoveNode As ToolStripButton
  Friend WithEvents tsbMoveNodeUp As ToolStripButton
  Friend WithEvents tsbMoveNodeDown As ToolStripButton
  Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
  Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
  Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
  Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
  Friend WithEvents tsbMoveNodeParentLevelUp As ToolStripButton
  Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
  Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
  Friend WithEvents tsbCutNode As ToolStripButton
  Friend WithEvents ToolStripSeparator9 As ToolStripSeparator
  Friend WithEvents tsbPastNode As ToolStripButton
  Friend WithEvents tddDatei As ToolStripDropDownButton
  Friend WithEvents tsbLoadXml As ToolStripMenuItem
  Friend WithEvents tsbSetXmlFileFullPathOutDlg As ToolStripMenuItem
  Friend WithEvents ToolStripSeparator10 As ToolStripSeparator
  Friend WithEvents tsbCopyNode As ToolStripButton
  Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
  Friend WithEvents tsbGetXmlOutString2ClipBoard As ToolStripMenuItem
  Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
  Friend WithEvents tddView As ToolStripDropDownButton
  Friend WithEvents tsbExpandCurNode As ToolStripMenuItem
  Friend WithEvents tsbCollapseCurNode As ToolStripMenuItem
  Friend WithEvents tsbExpandAllNodes As ToolStripMenuItem
  Friend WithEvents tsbCollapseAllNodes As ToolStripMenuItem
  Friend WithEvents tsbAddNewEmptyXmlDoc As ToolStripMenuItem
End Class
