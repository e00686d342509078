' Edits an XML document as a WinForms tree: the input document, loaded from a file path or a
' string, is turned into TreeView nodes by ShowXmlInTreeView and the recursive
' AddXmlNodeToTreeView, and each tree node carries its XmlNodeType in Tag. The value, add, clone,
' remove, move and cut/copy/paste edits act on the tree nodes alone and leave the input document
' unchanged. CreateXmlDocOut then rebuilds a fresh output document from the tree through
' AddTreeNodeToXmlNode, and SaveTreeViewAsXml writes it to the out path. _Dirty is raised by those
' edits and cleared by the save, and the closing handler asks before discarding edits. The methods
' read node kinds back with DirectCast on Tag, so every tree node needs such a tag.
Imports System.Xml
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<ComClass()>
<ComVisible(True)>
Public Class frmXmlTreeViewEditor
  Implements INotifyPropertyChanged

  ''' <summary>
  ''' Chooses what PasteNode does with _CuttedCopiedNode: Cut inserts the held node itself, Copy
  ''' inserts a clone of it; NoAction only holds until the first cut or copy.
  ''' </summary>
  Private Enum CopyCutAction
    NoAction
    Copy
    Cut
  End Enum
#Region "declarations"
  Private _XmlFileFullPathIn As String = ""
  Private _XmlFileFullPathOut As String = ""
  Private _XmlDocIn As XmlDocument
  Private _XmlDocOut As XmlDocument
  ''' <summary>
  ''' Holds the text last given to XmlStrIn as it was, even after the tree is edited; XmlStrOut
  ''' comes from _XmlDocOut instead.
  ''' </summary>
  Private _XmlStrIn As String
  Private _XmlStrOut As String
  Private _AllowEdits As Boolean = True
  ''' <summary>
  ''' Tree node whose text is shown in txtValueEdit and which SetCurrentTreeNodeValue changes; it
  ''' follows the selection through TV1_AfterSelect.
  ''' </summary>
  Private _CurTreeNodeInEdit As TreeNode = Nothing
  ''' <summary>
  ''' Nodes changed through SetCurrentTreeNodeValue; SetCurrentTreeNodeInEdit leaves their changed
  ''' back colour in place when the selection moves on.
  ''' </summary>
  Private _ChangedNodesList As New List(Of TreeNode)
  Private _LastCopyCutAction As CopyCutAction = CopyCutAction.NoAction
  Private _Dirty As Boolean = False
  ''' <summary>
  ''' Node held between cut or copy and paste; after a cut it is out of the tree, after a copy it is
  ''' the node still in the tree, not a snapshot of it.
  ''' </summary>
  Private _CuttedCopiedNode As TreeNode = Nothing
#Region "Node-Styling"
  ''' <summary>
  ''' Colours by node kind, shared by all instances; AddXmlNodeToTreeView and AddNewElementNodeDlg
  ''' pick the fore colour from the node's type.
  ''' </summary>
  Private Shared _ForeColorBasic As Color = Color.Black
  Private Shared _ForeColorDocument As Color = Color.Black
  Private Shared _ForeColorDeclaration As Color = Color.DarkViolet
  Private Shared _ForeColorElement As Color = Color.Maroon
  Private Shared _ForeColorText As Color = Color.Navy
  Private Shared _ForeColorComment As Color = Color.DarkGreen
  Private Shared _ForeColorAttribute As Color = Color.OrangeRed
  Private Shared _ForeColorCDATA As Color = Color.DarkSlateGray
  Private Shared _ForeColorUnknown As Color = Color.Red
  Private Shared _BackColorBasic As Color = Color.Transparent
  ''' <summary>
  ''' Yellow marks the node in edit and PeachPuff a node whose text has been changed;
  ''' SetCurrentTreeNodeInEdit resets to Color.Transparent, the same value as _BackColorBasic.
  ''' </summary>
  Private Shared _BackColorNodeInEdit As Color = Color.Yellow
  Private Shared _BackColorNodeChanged As Color = Color.PeachPuff
#End Region
#End Region
#Region "properties"
  ''' <summary>
  ''' Raised only by the two path setters; the constructor binds the path labels to those
  ''' properties, so the labels follow every path change.
  ''' </summary>
  Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

  ''' <summary>
  ''' Order matters: the file is loaded, then the path is stored and announced, and only then does
  ''' the out path default to it. A load failure throws with the path and document unchanged. The
  ''' tree is not refreshed here.
  ''' </summary>
  Public Property XmlFileFullPathIn() As String
    Get
      Return _XmlFileFullPathIn
    End Get
    Set(value As String)
      LoadXmlFromXmlFile(value)
      _XmlFileFullPathIn = value
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("XmlFileFullPathIn"))
      If String.IsNullOrEmpty(_XmlFileFullPathOut) Then
        XmlFileFullPathOut = _XmlFileFullPathIn
      End If
    End Set
  End Property
  ''' <summary>
  ''' An empty value makes SaveTreeViewAsXml skip the file write; setting it also updates the bound
  ''' label.
  ''' </summary>
  Public Property XmlFileFullPathOut() As String
    Get
      Return _XmlFileFullPathOut
    End Get
    Set(value As String)
      _XmlFileFullPathOut = value
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("XmlFileFullPathOut"))
    End Set
  End Property
  ''' <summary>
  ''' Setting the document directly neither rebuilds the tree nor changes _XmlStrIn or the paths;
  ''' ShowXmlInTreeView must be called afterwards to edit it.
  ''' </summary>
  Public Property XmlDocIn() As XmlDocument
    Get
      Return _XmlDocIn
    End Get
    Set(value As XmlDocument)
      _XmlDocIn = value
    End Set
  End Property
  ''' <summary>
  ''' Nothing until CreateXmlDocOut has run; each call of it replaces the document with a new one,
  ''' so a reference held by a caller does not follow later edits.
  ''' </summary>
  Public ReadOnly Property XmlDocOut() As XmlDocument
    Get
      Return _XmlDocOut
    End Get
  End Property
  ''' <summary>
  ''' Loading from text leaves both file paths and the tree as they are; the caller, or LoadXmlDlg,
  ''' has to call ShowXmlInTreeView.
  ''' </summary>
  Public Property XmlStrIn() As String
    Get
      Return _XmlStrIn
    End Get
    Set(value As String)
      ' The text is parsed first, so invalid XML throws an XmlException with the previous
      ' document still in place.
      Dim xmlDocIn As New XmlDocument
      xmlDocIn.LoadXml(value)
      _XmlStrIn = value
      _XmlDocIn = xmlDocIn
    End Set
  End Property
  ''' <summary>
  ''' Gives the unindented OuterXml of the last built output document, so it reflects tree edits
  ''' only after CreateXmlDocOut or SaveTreeViewAsXml; before either has run _XmlDocOut is Nothing
  ''' and reading this throws.
  ''' </summary>
  Public ReadOnly Property XmlStrOut() As String
    Get
      Return _XmlDocOut.OuterXml
    End Get
  End Property
  ''' <summary>
  ''' Checked by the value edit and by the add, clone, remove, move, cut and paste methods; copying
  ''' and loading do not check it.
  ''' </summary>
  Public Property AllowEdits() As Boolean
    Get
      Return _AllowEdits
    End Get
    Set(value As Boolean)
      _AllowEdits = value
    End Set
  End Property
  ''' <summary>
  ''' The Object argument is converted to text on assignment to the label.
  ''' </summary>
  Public Sub SetTitle(strTitle As Object)
    lblTitle.Text = strTitle
  End Sub
  Public Sub SetDescription(strDescription As String)
    lblDescription.Text = strDescription
  End Sub
  ''' <summary>
  ''' True after a value or structure edit made in this form and False again after
  ''' SaveTreeViewAsXml; loading a document does not change it. FormClosing asks before closing
  ''' while it is True.
  ''' </summary>
  Public ReadOnly Property Dirty() As Boolean
    Get 'Dirty = verschmutzt
      Return _Dirty
    End Get
  End Property
#End Region
#Region "methods"
#Region "form handling"
  ''' <summary>
  ''' The bindings need the controls created by InitializeComponent, so they follow it; the labels
  ''' then refresh through PropertyChanged whenever a path property is set.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    Me.InitializeComponent()
    lblXmlFileFullPathIn.DataBindings.Add("Text", Me, "XmlFileFullPathIn")
    lblXmlFileFullPathOut.DataBindings.Add("Text", Me, "XmlFileFullPathOut")
    btnSetValue.DataBindings.Add("Enabled", Me, "AllowEdits")
  End Sub
  ''' <summary>
  ''' These only forward to the Form members; declaring them here makes Show, ShowDialog and Close
  ''' public members of this ComClass class itself. ShowDialog hands the DialogResult back as
  ''' Object.
  ''' </summary>
  Public Shadows Sub Show()
    MyBase.Show()
  End Sub
  Public Shadows Function ShowDialog() As Object
    Return MyBase.ShowDialog()
  End Function
  Public Shadows Sub Close()
    MyBase.Close()
  End Sub
  ''' <summary>
  ''' Writes the field directly, without PropertyChanged; the XmlFileFullPathIn setter calls this
  ''' first and raises the event itself. A missing or unreadable file throws as well.
  ''' </summary>
  Private Sub LoadXmlFromXmlFile(strXmlFileFullPath As String)
    ' A file that is not valid XML throws before the path or the document is replaced.
    Dim xmlDocIn As New XmlDocument
    xmlDocIn.Load(strXmlFileFullPath)
    _XmlFileFullPathIn = strXmlFileFullPath
    _XmlDocIn = xmlDocIn
  End Sub
#End Region
#Region "basic print (show) in treeview"
  ''' <summary>
  ''' Rebuilds the tree from _XmlDocIn and returns False, leaving the tree as it is, when no input
  ''' document exists; otherwise it returns True.
  ''' </summary>
  Public Function ShowXmlInTreeView() As Boolean
    Dim TV As TreeView = TV1
    If _XmlDocIn Is Nothing Then Return False
    TV.Nodes.Clear()
    ' The Document node gets no tree node of its own, so its children (declaration, comments, root
    ' element) become top-level nodes and the call returns Nothing.
    Dim nTree As TreeNode = AddXmlNodeToTreeView(_XmlDocIn, Nothing, 0, True, True)
    If nTree IsNot Nothing Then
      If nTree.Nodes.Count < 100 Then
        nTree.Expand()
      End If
    End If
    Dim nTreeselected As TreeNode = Nothing
    ' Selects the first top-level Element, which is the root, skipping the declaration and leading
    ' comments; the new selection fires TV1_AfterSelect, which loads the root into the edit box.
    ' With no element the selection is cleared.
    For Each node As TreeNode In TV.Nodes
      If DirectCast(node.Tag, XmlNodeType) = XmlNodeType.Element Then
        nTreeselected = node
        Exit For
      End If
    Next
    TV.SelectedNode = nTreeselected
    Return True
  End Function
#End Region
#Region "save to _XmlDocOut applied values from treeview"
  ''' <summary>
  ''' Builds the output document, writes it only when an out path is set, and then clears _Dirty; it
  ''' returns True whenever it does not throw, and a failing write throws before _Dirty is cleared.
  ''' </summary>
  Public Function SaveTreeViewAsXml(Optional blnSaveXmlFileIfPathOutSet As Boolean = True) As Boolean
    CreateXmlDocOut()
    If Not String.IsNullOrEmpty(_XmlFileFullPathOut) Then
      _XmlDocOut.Save(_XmlFileFullPathOut)
    End If
    _Dirty = False
    Return True
  End Function
  ''' <summary>
  ''' Only the first top-level Element becomes the document element, preceded by any declaration
  ''' node before it; top-level comments and nodes after that element are not written. For top-level
  ''' nodes [declaration, comment, root] the result holds the declaration and root. With no tree
  ''' nodes or no top-level Element the method returns Nothing, though _XmlDocOut has already been
  ''' replaced by a new document.
  ''' </summary>
  Public Function CreateXmlDocOut() As XmlDocument
    Dim TV As TreeView = TV1
    _XmlDocOut = New XmlDocument
    If TV.Nodes.Count = 0 Then Return Nothing
    Dim nXmlRoot As XmlElement = Nothing
    Dim nTreeDocRoot As TreeNode = Nothing
    For Each nTree As TreeNode In TV.Nodes
      If DirectCast(nTree.Tag, XmlNodeType) = XmlNodeType.XmlDeclaration Then
        Dim _XmlDeclarationVersion As String = ""
        Dim _XmlDeclarationEncoding As String = ""
        Dim _XmlDeclarationStandalone As String = ""
        ' The declaration node's text is the declaration's Value, such as version="1.0"
        ' encoding="utf-8", as AddXmlNodeToTreeView shows it; the three attributes are read back
        ' from that text.
        ExtractDeclarationValuesFromDeclString(nTree.Text, _XmlDeclarationVersion, _XmlDeclarationEncoding, _XmlDeclarationStandalone)
        ' CreateXmlDeclaration accepts only version 1.0 and a standalone of Nothing, empty, yes or
        ' no, and throws on anything else, so an edited declaration text can make the rebuild
        ' fail.
        Dim xmlDecl As XmlDeclaration = _XmlDocOut.CreateXmlDeclaration(_XmlDeclarationVersion, _XmlDeclarationEncoding, _XmlDeclarationStandalone)
        _XmlDocOut.AppendChild(xmlDecl)
      End If
      If DirectCast(nTree.Tag, XmlNodeType) = XmlNodeType.Element Then
        nTreeDocRoot = nTree
        Exit For
      End If
    Next
    If nTreeDocRoot Is Nothing Then
      Return Nothing
    End If
    ' Passing the document as parent appends the root element to _XmlDocOut; the recursion builds
    ' everything beneath it.
    nXmlRoot = AddTreeNodeToXmlNode(_XmlDocOut, nTreeDocRoot, _XmlDocOut)
    Return _XmlDocOut
  End Function
  ''' <summary>
  ''' Each output is Nothing when its attribute is not found in the text.
  ''' </summary>
  Public Sub ExtractDeclarationValuesFromDeclString(strDecl As String, ByRef strVersion As String, ByRef strEncoding As String, ByRef strStandAlone As String)
    Dim intPosStartAtt As Integer = -1
    Dim intPosEndAtt As Integer = -1
    strVersion = GetDeclStringAttributeValue(strDecl, "version")
    strEncoding = GetDeclStringAttributeValue(strDecl, "encoding")
    strStandAlone = GetDeclStringAttributeValue(strDecl, "standalone")
  End Sub
  ''' <summary>
  ''' Finds the name case-insensitively, then takes the text between the next double quote and the
  ''' one after it; single-quoted values are not read, and a name that does not occur gives Nothing.
  ''' Example: for version="1.0" encoding="utf-8" and the name encoding, the name starts at 14, the
  ''' quotes are found at 23 and 29, and Substring(24, 5) gives utf-8.
  ''' </summary>
  Public Function GetDeclStringAttributeValue(strDecl As String, strAttrName As String) As String
    Dim intPosStartAtt As Integer = -1
    Dim intPosEndAtt As Integer = -1
    Dim strAttrValueSet As String = Nothing
    intPosStartAtt = strDecl.IndexOf(strAttrName, StringComparison.OrdinalIgnoreCase)
    If intPosStartAtt >= 0 Then
      intPosStartAtt = strDecl.IndexOf(""""c, intPosStartAtt)
      intPosEndAtt = strDecl.IndexOf(""""c, intPosStartAtt + 1)
      If intPosEndAtt > intPosStartAtt Then
        strAttrValueSet = strDecl.Substring(intPosStartAtt + 1, intPosEndAtt - intPosStartAtt - 1)
      End If
    End If
    Return strAttrValueSet
  End Function
  ''' <summary>
  ''' Rebuilds the output document from the current tree, passes its markup through
  ''' clsXML.PrettyPrintXmlString and puts the result on the clipboard; the file and _Dirty are left
  ''' untouched.
  ''' </summary>
  Public Sub SetXmlOutString2ClipBoard()
    CreateXmlDocOut()
    Dim strXmlPrettyPrinted As String = _XmlDocOut.OuterXml
    strXmlPrettyPrinted = clsXML.PrettyPrintXmlString(strXmlPrettyPrinted)
    My.Computer.Clipboard.SetText(strXmlPrettyPrinted)
  End Sub
  ''' <summary>
  ''' Recursive inverse of AddXmlNodeToTreeView: it creates one XML node for the tree node's tag,
  ''' appends it to nXmlParent, and then calls itself for every tree child with the new node as
  ''' parent. Attribute tree nodes are children of their element, so they reach the Attribute case
  ''' through this recursion. Text tags and tags not listed, such as a declaration, create nothing
  ''' and return Nothing, and the children of such a node are skipped.
  ''' </summary>
  Public Function AddTreeNodeToXmlNode(xmlDoc As XmlDocument, nTree As TreeNode, nXmlParent As XmlNode, Optional intRecursCallLevel As Integer = 0, Optional blnIncludeChildNodes As Boolean = True, Optional blnIncludeAttributes As Boolean = True) As XmlNode
    If xmlDoc Is Nothing Then
      xmlDoc = New XmlDocument
    End If
    Dim _NodeType As XmlNodeType = DirectCast(nTree.Tag, XmlNodeType)
    Dim nXmlCur As XmlNode = Nothing
    Select Case _NodeType

      ' The first Text tree node, also after attribute nodes, becomes the element's value. Text
      ' tree nodes fall into the empty Text case below and create nothing.
      Case XmlNodeType.Element
        ' The element takes the namespace that its own xmlns attribute node declares for its
        ' prefix, else the one in scope at the parent, so the copied declaration agrees with it.
        Dim strPrefix As String = If(nTree.Text.Contains(":"), nTree.Text.Split(":"c)(0), "")
        Dim nTreeNs As TreeNode = nTree.Nodes.Cast(Of TreeNode).FirstOrDefault(Function(n) DirectCast(n.Tag, XmlNodeType) = XmlNodeType.Attribute AndAlso n.Text = If(strPrefix = "", "xmlns", "xmlns:" & strPrefix) AndAlso n.FirstNode IsNot Nothing)
        ' Example: for a tree element x:item with an attribute child xmlns:x whose first child
        ' reads urn:a, the element is created as x:item in urn:a; without that child the prefix is
        ' looked up from nXmlParent.
        nXmlCur = xmlDoc.CreateElement(nTree.Text, If(nTreeNs IsNot Nothing, nTreeNs.FirstNode.Text, nXmlParent.GetNamespaceOfPrefix(strPrefix)))
        Dim nTreeData As TreeNode = Nothing
        If ElementHasTextNode(nTree, nTreeData) Then
          If Not String.IsNullOrEmpty(nTreeData.Text) Then
            ' Set while the element is still empty, since InnerText replaces all child nodes;
            ' child elements appended by the recursion afterwards follow the text, so an element
            ' with both is written as its text and then its children.
            nXmlCur.InnerText = nTreeData.Text
          End If
        End If
      Case XmlNodeType.Attribute
        nXmlCur = xmlDoc.CreateAttribute(nTree.Text)
        ' Only a Text first child gives the value; an attribute tree node without one is written
        ' with an empty value.
        Dim nTreeData As TreeNode = nTree.FirstNode
        If nTreeData IsNot Nothing Then
          If DirectCast(nTreeData.Tag, XmlNodeType) = XmlNodeType.Text Then
            nXmlCur.Value = nTreeData.Text
          End If
        End If
      ' Nothing is created here, so nXmlCur stays Nothing and the value is taken by the element or
      ' attribute case of the parent.
      Case XmlNodeType.Text 'node
      Case XmlNodeType.Comment
        nXmlCur = xmlDoc.CreateComment(nTree.Text)
      Case XmlNodeType.CDATA
        nXmlCur = xmlDoc.CreateCDataSection(nTree.Text)
    End Select
    If nXmlCur IsNot Nothing Then
      Select Case nXmlCur.NodeType
        Case XmlNodeType.Element, XmlNodeType.CDATA, XmlNodeType.Comment
          nXmlCur = nXmlParent.AppendChild(nXmlCur)
        Case XmlNodeType.Attribute
          ' XmlAttributeCollection.Append replaces an attribute of the same name, so two attribute
          ' tree nodes with one name, as cloning an attribute produces, leave only the later one
          ' in the output.
          nXmlCur = nXmlParent.Attributes.Append(CType(nXmlCur, XmlAttribute))
        Case XmlNodeType.Text
          'done above
      End Select
      'Attribute
      If blnIncludeAttributes Then
      End If
      'Children
      If blnIncludeChildNodes Then
        ' Tree children are processed in tree order, so the order of element, comment and CDATA
        ' children in the tree is their order in the output; attributes go to the attribute
        ' collection and the value was set above, so their position among siblings does not
        ' matter.
        For Each nTreeCur As TreeNode In nTree.Nodes 'Child-Elements (+Texts, CDATA etc.)
          AddTreeNodeToXmlNode(xmlDoc, nTreeCur, nXmlCur, 1, blnIncludeChildNodes, blnIncludeAttributes)
        Next
      End If
    End If
    Return nXmlCur
  End Function
#End Region
#Region "basic add (remove) nodes (addXmlNode) / manipulate in treeview / set value from Edit-field"
  ''' <summary>
  ''' Builds the tree node for nXml, colours it, stores its XmlNodeType in Tag, then adds attribute
  ''' nodes and child nodes recursively beneath it. Only the outermost call (level 0) wraps the
  ''' build in BeginUpdate and EndUpdate, so the tree is redrawn once. Example: &lt;a
  ''' x="1"&gt;hi&lt;b/&gt;&lt;/a&gt; yields a with children x (holding a Text node 1), hi, and b,
  ''' which gets an empty Text node because it has no children.
  ''' </summary>
  Public Function AddXmlNodeToTreeView(nXml As XmlNode, Optional nTreeNodeParent As TreeNode = Nothing, Optional intRecursCallLevel As Integer = 0, Optional blnIncludeChildNodes As Boolean = True, Optional blnIncludeAttributes As Boolean = True) As TreeNode
    Dim TV As TreeView = TV1
    Dim nTextOut As String = ""
    Dim nColorFore As Color = _ForeColorBasic
    Dim nColorBack As Color = _BackColorBasic
    Dim nodeType As XmlNodeType = nXml.NodeType
    If intRecursCallLevel = 0 Then
      TV.BeginUpdate()
    End If
    Dim nTree As TreeNode = Nothing
    Dim blnIsVirtualNode As Boolean = False
    Dim nElement As XmlElement = Nothing
    Dim blnHasAttributes As Boolean = False
    Dim blnHasChildNodes As Boolean = False
    If nXml Is Nothing Then
      Return Nothing
    End If
    Select Case nXml.NodeType
      Case XmlNodeType.Document
        blnIsVirtualNode = True
      Case XmlNodeType.Element
        nElement = CType(nXml, XmlElement)
        ' The flag is set when the element has no child nodes at all; it adds the empty Text tree
        ' node below, so even an empty element has a value node to edit.
        If Not nXml.HasChildNodes Then
          blnHasChildNodes = True
        End If
        If nElement.HasAttributes Then
          blnHasAttributes = True
        End If
        nTextOut = nXml.Name
        nColorFore = _ForeColorElement
      Case XmlNodeType.Text
        nTextOut = nXml.Value.ToString
        nColorFore = _ForeColorText
      Case XmlNodeType.Comment
        nTextOut = nXml.Value.ToString
        nColorFore = _ForeColorComment
      Case XmlNodeType.Attribute
        nTextOut = nXml.Name
        nColorFore = _ForeColorAttribute
      Case XmlNodeType.XmlDeclaration
        ' XmlDeclaration.Value is the declaration's content without its delimiters, which
        ' CreateXmlDocOut parses back.
        nTextOut = nXml.Value
        nColorFore = _ForeColorDeclaration
      Case XmlNodeType.CDATA
        nTextOut = nXml.Value.ToString
        nColorFore = _ForeColorCDATA
      Case Else
        ' Other kinds, such as a processing instruction or document type, are reported and still
        ' shown in red with their own type in Tag; AddTreeNodeToXmlNode creates nothing for such a
        ' node, so it is dropped on save.
        MsgBox("unhandled node-type: " & nXml.NodeType.ToString)
        nTextOut = nXml.Value
        nColorFore = Color.Red
    End Select
    If Not blnIsVirtualNode Then
      If nTreeNodeParent Is Nothing Then
        nTree = TV.Nodes.Add(nTextOut)
      Else
        nTree = nTreeNodeParent.Nodes.Add(nTextOut)
      End If
      nTree.ForeColor = nColorFore
      nTree.BackColor = nColorBack
      ' The tag is stored as the enum's numeric Integer; DirectCast back to XmlNodeType works
      ' because the enum's underlying type is Integer, the same as for the enum values tagged by
      ' AddNewElementNodeDlg.
      nTree.Tag = Int32.Parse(nodeType.ToString("D"))
    End If
    'Attributes
    If blnIncludeAttributes Then
      If blnHasAttributes Then
        ' An attribute's value is its Text child, so the child recursion below gives each
        ' attribute tree node a Text child that AddTreeNodeToXmlNode reads back as the value.
        For Each att As XmlAttribute In nElement.Attributes
          AddXmlNodeToTreeView(att, nTree, 1, blnIncludeAttributes, blnIncludeChildNodes)
        Next
      End If
    End If
    'Text or CDATA if element has no subnodes, a text/cdata-node is added with empty text value to provide possibility of editing value of Element
    If blnHasChildNodes Then
      Dim nXmlTextNode As XmlNode 'add an empty text-node TvNode to enable value-edit for node (text is stored in node as aufzählbarer Knoten!)
      ' The node is created from _XmlDocIn but never attached to it; it exists only so that a Text
      ' tree node with empty text can be built.
      nXmlTextNode = _XmlDocIn.CreateNode(XmlNodeType.Text, "", "")
      AddXmlNodeToTreeView(nXmlTextNode, nTree, 1, False, False)
    End If
    'Childnodes
    If blnIncludeChildNodes Then
      If nXml.HasChildNodes Then
        ' Child nodes follow the attribute nodes, in document order.
        For Each ch As XmlNode In nXml.ChildNodes
          AddXmlNodeToTreeView(ch, nTree, 1, blnIncludeAttributes, blnIncludeChildNodes)
        Next
      End If
    End If
    If intRecursCallLevel = 0 Then
      TV.EndUpdate()
    End If
    Return nTree
  End Function

  ''' <summary>
  ''' Restores the previous node's background unless it is in _ChangedNodesList, whose nodes keep
  ''' the changed colour, then highlights the new node and copies its text and colour into
  ''' txtValueEdit. The argument must not be Nothing.
  ''' </summary>
  Public Sub SetCurrentTreeNodeInEdit(nTreeCurrent As TreeNode)
    If _CurTreeNodeInEdit IsNot Nothing Then
      If Not _ChangedNodesList.Contains(_CurTreeNodeInEdit) Then
        _CurTreeNodeInEdit.BackColor = Color.Transparent
      End If
    End If
    _CurTreeNodeInEdit = nTreeCurrent
    _CurTreeNodeInEdit.BackColor = _BackColorNodeInEdit
    txtValueEdit.Text = _CurTreeNodeInEdit.Text
    txtValueEdit.ForeColor = _CurTreeNodeInEdit.ForeColor
  End Sub
  ''' <summary>
  ''' Text and CDATA nodes are set straight away; Element names must pass clsXML.ElementNameIsValid
  ''' and then a confirmation; attributes, comments and other kinds reach the same confirmation
  ''' without a name check. Returns True only when the text was changed, which also marks the node
  ''' and sets _Dirty.
  ''' </summary>
  Public Function SetCurrentTreeNodeValue(strValue As String) As Boolean
    Dim blnDidSomething As Boolean = False
    If Not _AllowEdits Then Return False
    If _CurTreeNodeInEdit Is Nothing Then
      Return False
    End If
    Select Case DirectCast(_CurTreeNodeInEdit.Tag, XmlNodeType)
      Case XmlNodeType.Attribute
      Case XmlNodeType.Text, XmlNodeType.CDATA
        _CurTreeNodeInEdit.Text = strValue
        blnDidSomething = True
        ' The jump skips the rename confirmation, which values do not need.
        GoTo MarkNodeChanged
      Case XmlNodeType.Element
        If Not clsXML.ElementNameIsValid(strValue, True) Then
          Return False
        End If
    End Select
    If MsgBox("Sind Sie sicher, dass Sie die Bezeichnung des Elements ändern möchten?" & vbCrLf &
           "Üblicherweise werden nur die Werte geändert.", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
      _CurTreeNodeInEdit.Text = strValue
      blnDidSomething = True
    End If
MarkNodeChanged:
    If blnDidSomething Then
      ' _Dirty is set here and by every change of the tree's structure, and cleared by
      ' SaveTreeViewAsXml, so the close prompt tracks all edits.
      _Dirty = True
      _CurTreeNodeInEdit.BackColor = _BackColorNodeChanged
      ' A node changed twice is listed twice; the list only decides which nodes keep their changed
      ' colour.
      _ChangedNodesList.Add(_CurTreeNodeInEdit)
    End If
    Return blnDidSomething
  End Function
#End Region
#Region "other user-tools"
  ''' <summary>
  ''' Asks which kind of path is wanted (key 1 existing file, 2 file to create, 3 folder, 0 cancel)
  ''' and opens the matching dialog. The chosen path only goes into txtValueEdit; it reaches the
  ''' node when btnSetValue applies it.
  ''' </summary>
  Public Sub SetValueByPathDlg(Optional strInitDir As String = "", Optional strFilter As String = "All files (*.*)|*.*")
    Dim intAuswahl As Integer = clsToolsDiv.GetValueFromDialog(New Object() {1, "Pfad zu einer existierenden Datei", 2, "Pfad zu einer zu erstellenden Datei", 3, "Pfad für ein Verzeichnis", 0, "-abbrechen-"},
                                                               "Welche Art von Pfad?", "Eintrag auswählen...", -1, False, Nothing, "", clsEnums.ShowFormMode.ShowDialog, False,
                                                               clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow, 2, "0", False, 0, clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None)
    If intAuswahl = 0 Then Exit Sub
    Dim MyFileDialogs As New clsFileDialogs
    Select Case intAuswahl
      Case 1
        MyFileDialogs.OpenFileFromDialog(strInitDir, "Datei auswählen...", "", strFilter, False, "")
      Case 2
        MyFileDialogs.SaveFileFromDialog(strInitDir, "Datei speichern unter...", "", strFilter, "", True, "")
      Case 3
        MyFileDialogs.OpenFolderFromDialog(strInitDir, "Verzeichnis auswählen...", Environment.SpecialFolder.MyComputer, True, "")
    End Select
    If Not String.IsNullOrEmpty(MyFileDialogs.DialogReturn) Then
      txtValueEdit.Text = MyFileDialogs.DialogReturn
    End If
  End Sub
  ''' <summary>
  ''' Key 1 loads a file and makes it the save target as well, key 2 parses entered XML text; the
  ''' tree is rebuilt only when one of them succeeded, so a failed load leaves the current tree and
  ''' its edits as they are.
  ''' </summary>
  Public Sub LoadXmlDlg()
    Dim intAuswahl As Integer = clsToolsDiv.GetValueFromDialog(New Object() {1, "XML-Datei auswählen", 2, "XML-String eingeben"},
                                                               "XML-Quell-Typ auswählen...", "Eintrag auswählen...", 0, False, Nothing, "", clsEnums.ShowFormMode.ShowDialog, False,
                                                               clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow, 2, "0", False, 0, clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None)
    If intAuswahl = 0 Then Exit Sub
    Dim blnLoaded As Boolean = False
    Select Case intAuswahl
      Case 1
        Dim MyFileDialogs As New clsFileDialogs
        MyFileDialogs.OpenFileFromDialog("", "XML-Datei auswählen...", "", "All files (*.*)|*.*", False, "")
        If Not String.IsNullOrEmpty(MyFileDialogs.DialogReturn) Then
          ' A file that is not valid XML is reported and changes nothing; a loaded one becomes the
          ' save target too.
          Try
            XmlFileFullPathIn = MyFileDialogs.DialogReturn
            ' The in setter only defaults the out path when it is empty, so this assignment also
            ' replaces an out path set earlier.
            XmlFileFullPathOut = XmlFileFullPathIn
            blnLoaded = True
          Catch ex As Exception
            clsErrHandler.DisplayError(ex)
          End Try
        End If
      Case 2
        Dim frmIb As New frmInputBox
        frmIb.lblPromt.Text = "XML-Code eingeben"
        Dim res As System.Windows.Forms.DialogResult = CType(frmIb.ShowDialog(), System.Windows.Forms.DialogResult)
        If res = Windows.Forms.DialogResult.OK Then
          If Not String.IsNullOrEmpty(frmIb.txtInput.Text) Then
            ' Loading from text leaves both paths unchanged, so a save still targets the
            ' previously set out path. Invalid XML is reported and changes nothing.
            Try
              XmlStrIn = frmIb.txtInput.Text
              blnLoaded = True
            Catch ex As Exception
              clsErrHandler.DisplayError(ex)
            End Try
          End If
        End If
    End Select
    If blnLoaded Then
      ShowXmlInTreeView()
    End If
  End Sub
  ''' <summary>
  ''' Starts the save dialog at the current out path when one is set; a cancelled dialog leaves the
  ''' out path unchanged.
  ''' </summary>
  Public Sub SetXmlFileFullPathOutDlg()
    Dim strInitDir As String = ""
    Dim strInitFile As String = ""
    Dim strDefaultFileExt As String = "xml"
    If Not String.IsNullOrEmpty(_XmlFileFullPathOut) Then
      strInitDir = IO.Path.GetDirectoryName(_XmlFileFullPathOut)
      strInitFile = IO.Path.GetFileName(_XmlFileFullPathOut)
      strDefaultFileExt = IO.Path.GetExtension(_XmlFileFullPathOut)
    End If
    Dim MyFileDialogs As New clsFileDialogs
    MyFileDialogs.SaveFileFromDialog(strInitDir, "Pfad zum Speichern als XML-Datei auswählen/setzen...", strInitFile, "All files (*.*)|*.*", strDefaultFileExt, True, "")
    If Not String.IsNullOrEmpty(MyFileDialogs.DialogReturn) Then
      XmlFileFullPathOut = MyFileDialogs.DialogReturn
    End If
  End Sub
  ''' <summary>
  ''' Replaces the input document with one from clsXML.CreateXmlDocWithRootNode and shows it fully
  ''' expanded; the paths stay as they were, so a save still goes to the current out path.
  ''' </summary>
  Public Sub LoadNewEmptyXmlDocIn()
    _XmlDocIn = clsXML.CreateXmlDocWithRootNode("1.0", "utf-8", "root", Nothing)
    ShowXmlInTreeView()
    TV1.ExpandAll()
  End Sub
#End Region
#End Region
#Region "handles"
#Region "Controls"
  ''' <summary>
  ''' Applies the edit box text to the node in edit; refusals return False and are not reported
  ''' here.
  ''' </summary>
  Private Sub btnSetValue_Click(sender As System.Object, e As System.EventArgs) Handles btnSetValue.Click
    Dim strValue As String = txtValueEdit.Text
    SetCurrentTreeNodeValue(strValue)
  End Sub
  ''' <summary>
  ''' Each selection change moves the edit highlight and loads the node's text into the edit box.
  ''' </summary>
  Private Sub TV1_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles TV1.AfterSelect
    SetCurrentTreeNodeInEdit(e.Node)
  End Sub
  ''' <summary>
  ''' Saves first; in a modal dialog, setting DialogResult closes the form, and FormClosing then
  ''' finds _Dirty cleared and does not ask again. A form not shown modally stays open.
  ''' </summary>
  Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
    SaveTreeViewAsXml()
    If Me.Modal Then
      DialogResult = System.Windows.Forms.DialogResult.OK
    End If
  End Sub
  Private Sub btnValueTools_Click(sender As System.Object, e As System.EventArgs) Handles btnValueTools.Click
    ' Fixed at 1, so the button always opens the path dialog.
    Dim intAuswahl As Integer = 1 '0 = -abbrechen-
    Select Case intAuswahl
      Case 1
        SetValueByPathDlg("", "All files (*.*)|*.*")
    End Select
  End Sub
  ''' <summary>
  ''' Looks only at direct children and returns the first Text node through nTreeText, which is
  ''' reset to Nothing on entry; Nothing for the element gives False.
  ''' </summary>
  Public Function ElementHasTextNode(nElementToCheck As TreeNode, Optional ByRef nTreeText As TreeNode = Nothing) As Boolean
    nTreeText = Nothing
    If nElementToCheck Is Nothing Then
      Return False
    End If
    Dim nTreeCur As TreeNode = Nothing
    For Each nTreeCur In nElementToCheck.Nodes
      If DirectCast(nTreeCur.Tag, XmlNodeType) = XmlNodeType.Text Then
        nTreeText = nTreeCur
        Exit For
      End If
    Next
    Return nTreeText IsNot Nothing
  End Function
  ''' <summary>
  ''' Only direct children count; attributes, text, comments and CDATA do not.
  ''' </summary>
  Public Function ElementHasChildElements(nElementToCheck As TreeNode) As Boolean
    If nElementToCheck Is Nothing Then
      Return False
    End If
    Dim blnHasChildElmts = False
    Dim nTreeCur As TreeNode = Nothing
    For Each nTreeCur In nElementToCheck.Nodes
      If DirectCast(nTreeCur.Tag, XmlNodeType) = XmlNodeType.Element Then
        blnHasChildElmts = True
        Exit For
      End If
    Next
    Return blnHasChildElmts
  End Function
  Private Sub tsbAddNewElement_Click(sender As System.Object, e As System.EventArgs) Handles tsbAddNewElement.Click
    AddNewElementNodeDlg()
  End Sub
  ''' <summary>
  ''' Adds a node under the selected element or the nearest element above it: key 1 an element, 3 an
  ''' element with a value, 2 a value for an empty element, 10 an attribute, 16 a comment, 4 a CDATA
  ''' section. The new node is selected, so its text lands in the edit box, and it is returned; a
  ''' cancel or refusal returns Nothing.
  ''' </summary>
  Private Function AddNewElementNodeDlg() As TreeNode
    Dim nTreeNewNoDetail As TreeNode = Nothing
    Dim nTreeNewDetail As TreeNode = Nothing
    Dim nTreeNewValue As TreeNode = Nothing
    If Not _AllowEdits Then Return Nothing
    Dim intAuswahl As Integer = clsToolsDiv.GetValueFromDialog(New Object() {1, "Element (leer - als Überordnung zu weiteren Elementen)",
                                       3, "Element mit Wert",
                                       2, "Wert zu leerem Element",
                                       10, "Attribut",
                                       16, "Kommentar",
                                       4, "CDATA-Element"}, "Welche Art von Element möchten Sie einfügen?", "Eintrag auswählen...", 0, False, Nothing, "",
                                       clsEnums.ShowFormMode.ShowDialog, False, clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow, 2, "0", False, 0,
                                       clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None)
    ' Leaving here returns Nothing, the function's default.
    If intAuswahl = 0 Then Exit Function
    'get top parent element
    Dim nTreeSel As TreeNode = TV1.SelectedNode
    ' From the selected node the search walks up to the nearest Element, the selection itself
    ' included. With no selection the loop is skipped and the message below is shown.
    Dim _nodeType As XmlNodeType = If(nTreeSel Is Nothing, XmlNodeType.Element, DirectCast(nTreeSel.Tag, XmlNodeType))
    Do Until _nodeType = XmlNodeType.Element
      nTreeSel = nTreeSel.Parent
      If nTreeSel Is Nothing Then
        Exit Do
      End If
      _nodeType = DirectCast(nTreeSel.Tag, XmlNodeType)
    Loop
    If nTreeSel Is Nothing Then 'konnte kein Element als parent-Element gefunden wwerden
      MsgBox("Es konnte kein Element als übergeordnetes (parent-) Element für das einzufügende neue Element gefunden werden.")
      Return Nothing
    End If
    'wurde nur Value-Node gewählt und das aktuelle selelctedNode-Element hat bereits ein ValueNode, so abbrechen!
    If intAuswahl = 2 Then
      Dim nTreeParent As TreeNode = nTreeSel
      Dim nTreeText As TreeNode = Nothing
      If ElementHasTextNode(nTreeParent, nTreeText) Then
        MsgBox("Das ausgewählte Element hat bereits einen Wert!" & vbCrLf &
             "Es ist nur 1 Wert-Knoten für ein Element erlaubt!")
        Return Nothing
      End If
      ' A value may still be added to an element with child elements after confirmation; Cancel is
      ' the default button and stops.
      If ElementHasChildElements(nTreeSel) Then
        If MsgBox("Das ausgewählte Element hat bereits Kind-Elemente!" & vbCrLf &
               "Es ist zwar möglich, aber unüblich derartigen Elementen zusätzlich einen Wert zuzuweisen!", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Cancel Then
          Return Nothing
        End If
      End If
    End If
    Dim strElementNodeName As String = ""
    Select Case intAuswahl
      Case 1, 3, 10 'element or element with value or attribute
        ' Attribute names go through the same element-name check; an empty name or a cancelled
        ' input box adds nothing.
        strElementNodeName = InputBox("Name des Elements", "")
        If String.IsNullOrEmpty(strElementNodeName) Then
          Return Nothing
        End If
        If Not clsXML.ElementNameIsValid(strElementNodeName, True) Then
          Return Nothing
        End If
        nTreeNewNoDetail = nTreeSel.Nodes.Add(strElementNodeName)
        If intAuswahl = 1 OrElse intAuswahl = 3 Then
          nTreeNewNoDetail.Tag = XmlNodeType.Element
          nTreeNewNoDetail.ForeColor = _ForeColorElement
        ElseIf intAuswahl = 10 Then
          nTreeNewNoDetail.Tag = XmlNodeType.Attribute
          nTreeNewNoDetail.ForeColor = _ForeColorAttribute
        End If
      Case 4 'cdata
        ' Placeholder texts, replaced later through the edit box.
        nTreeNewNoDetail = nTreeSel.Nodes.Add("?CDATA?")
        nTreeNewNoDetail.Tag = XmlNodeType.CDATA
        nTreeNewNoDetail.ForeColor = _ForeColorCDATA
      Case 16
        nTreeNewNoDetail = nTreeSel.Nodes.Add("My Comment")
        nTreeNewNoDetail.Tag = XmlNodeType.Comment
        nTreeNewNoDetail.ForeColor = _ForeColorComment
      Case Else
        ' Key 2 creates no new node; the value node goes directly under the found element.
        nTreeNewNoDetail = nTreeSel
    End Select
    'add text/value if demanded
    nTreeNewDetail = nTreeNewNoDetail
    ' Bit 2 of the key decides whether a value node is added: 3 (binary 11) and 10 (binary 1010)
    ' have it, so elements with value and attributes get a ?Value? Text child, while 1, 4 and 16
    ' do not; for key 2 it goes under the found element.
    If (intAuswahl And 2) = 2 Then
      nTreeNewValue = nTreeNewNoDetail.Nodes.Add("?Value?")
      nTreeNewValue.Tag = XmlNodeType.Text
      nTreeNewValue.ForeColor = _ForeColorText
      nTreeNewDetail = nTreeNewValue
    End If
    nTreeNewNoDetail.Expand()
    TV1.SelectedNode = nTreeNewDetail
    _Dirty = True
    Return nTreeNewDetail
  End Function
  Public Sub ExpandAllNodes()
    Dim nSelected As TreeNode = TV1.SelectedNode
    If nSelected Is Nothing Then
      Exit Sub
    End If
    nSelected.ExpandAll()
  End Sub
  Public Sub CollapseAllNodes()
    Dim nSelected As TreeNode = TV1.SelectedNode
    If nSelected Is Nothing Then
      Exit Sub
    End If
    nSelected.Collapse()
  End Sub
  Private Sub tsbCloneElement_Click(sender As System.Object, e As System.EventArgs) Handles tsbCloneElement.Click
    CloneElementNodeDlg()
  End Sub
  ''' <summary>
  ''' A selected Text node stands for its element. The clone, made by TreeNode.Clone with its whole
  ''' subtree and tags, goes directly after the original among its siblings; top-level nodes, which
  ''' have no parent, are refused.
  ''' </summary>
  Private Function CloneElementNodeDlg() As TreeNode
    If Not _AllowEdits Then Return Nothing
    Dim nTreeSel As TreeNode = TV1.SelectedNode
    If nTreeSel Is Nothing Then Return Nothing
    If DirectCast(nTreeSel.Tag, XmlNodeType) = XmlNodeType.Text Then
      nTreeSel = nTreeSel.Parent
    End If
    Dim nClone As TreeNode = Nothing
    Dim nTreeParent As TreeNode = nTreeSel.Parent
    If nTreeParent IsNot Nothing Then
      nClone = CType(nTreeSel.Clone, TreeNode)
      nTreeParent.Nodes.Insert(nTreeSel.Index + 1, nClone)
      TV1.SelectedNode = nClone
      _Dirty = True
    Else
      MsgBox("The root-Node can not be cloned!")
    End If
    Return nClone
  End Function
  Private Sub tsbRemoveNode_Click(sender As System.Object, e As System.EventArgs) Handles tsbRemoveNode.Click
    RemoveSelectedNode()
  End Sub
  ''' <summary>
  ''' Removes the selected node with its subtree; removing the root element leaves no top-level
  ''' element, so CreateXmlDocOut then returns Nothing.
  ''' </summary>
  Private Function RemoveSelectedNode() As TreeNode
    If Not _AllowEdits Then Return Nothing
    Dim nTreeSel As TreeNode = TV1.SelectedNode
    If nTreeSel IsNot Nothing Then
      ' The node detaches itself from its own parent; TV1.Nodes.Remove finds only top-level
      ' nodes under Mono.
      nTreeSel.Remove()
      _Dirty = True
    End If
    Return nTreeSel
  End Function
  ''' <summary>
  ''' A selected Text node moves its parent instead, and declarations are refused. Example: siblings
  ''' [x, y, z] with y selected at index 1; y is removed and reinserted at 0, giving [y, x, z].
  ''' </summary>
  Public Function MoveNodeUp() As Boolean
    If Not _AllowEdits Then Return False
    Dim nTreeSel As TreeNode = TV1.SelectedNode
    If nTreeSel Is Nothing Then Return False
    Select Case DirectCast(nTreeSel.Tag, XmlNodeType)
      Case XmlNodeType.Text
        nTreeSel = nTreeSel.Parent
      Case XmlNodeType.XmlDeclaration
        Return False
    End Select
    ' Declared as Object, so Nodes.Remove and Nodes.Insert below are resolved at run time; the
    ' parent is a TreeNode here.
    Dim nParent As Object = nTreeSel.Parent
    ' Top-level nodes keep their place: only the declaration and the root element before any
    ' other are written, in that order.
    If nParent Is Nothing Then
      MsgBox("top-level nodes can not be moved!")
      Return False
    End If
    ' The index is read before the removal, since removing shifts the later siblings down.
    Dim minPosIdx As Integer = nTreeSel.Index
    If minPosIdx > 0 Then
      nParent.Nodes.Remove(nTreeSel)
      nParent.Nodes.Insert(minPosIdx - 1, nTreeSel)
      TV1.SelectedNode = nTreeSel
      _Dirty = True
      Return True
    Else
      MsgBox("this node is on top position yet!")
      Return False
    End If
  End Function

  Private Sub tsbMoveNodeUp_Click(sender As System.Object, e As System.EventArgs) Handles tsbMoveNodeUp.Click
    MoveNodeUp()
  End Sub

  Private Sub tsbMoveNodeDown_Click(sender As System.Object, e As System.EventArgs) Handles tsbMoveNodeDown.Click
    MoveNodeDown()
  End Sub
  ''' <summary>
  ''' Mirror of MoveNodeUp: the node is reinserted one place further down, and the last child, at
  ''' index Count - 1, cannot move.
  ''' </summary>
  Public Function MoveNodeDown() As Boolean
    If Not _AllowEdits Then Return False
    Dim nTreeSel As TreeNode = TV1.SelectedNode
    If nTreeSel Is Nothing Then Return False
    Select Case DirectCast(nTreeSel.Tag, XmlNodeType)
      Case XmlNodeType.Text
        nTreeSel = nTreeSel.Parent
      Case XmlNodeType.XmlDeclaration
        Return False
    End Select
    Dim nParent As Object = nTreeSel.Parent
    If nParent Is Nothing Then
      MsgBox("top-level nodes can not be moved!")
      Return False
    End If
    Dim minPosIdx As Integer = nTreeSel.Index
    If minPosIdx < nParent.Nodes.Count - 1 Then
      nParent.Nodes.Remove(nTreeSel)
      nParent.Nodes.Insert(minPosIdx + 1, nTreeSel)
      TV1.SelectedNode = nTreeSel
      _Dirty = True
      Return True
    Else
      MsgBox("this node is on bottom position yet!")
      Return False
    End If
  End Function
  Private Sub tsbMoveNodeParentLevelUp_Click(sender As System.Object, e As System.EventArgs) Handles tsbMoveNodeParentLevelUp.Click
    MoveNodeParentLevelUp()
  End Sub
  ''' <summary>
  ''' Moves the node out of its parent and appends it as the last child of its grandparent. Example:
  ''' with root &gt; a &gt; b, selecting b makes b the last child of root. Children of a top-level
  ''' node have no grandparent and are refused.
  ''' </summary>
  Public Function MoveNodeParentLevelUp() As Boolean
    If Not _AllowEdits Then Return False
    Dim nTreeSel As TreeNode = TV1.SelectedNode
    If nTreeSel Is Nothing Then Return False
    Select Case DirectCast(nTreeSel.Tag, XmlNodeType)
      Case XmlNodeType.Text
        nTreeSel = nTreeSel.Parent
      Case XmlNodeType.XmlDeclaration
        Return False
    End Select
    Dim nLevelUp As TreeNode = nTreeSel.Parent
    If nLevelUp Is Nothing Then
      MsgBox("this node is on highest level position yet!")
      Return False
    End If
    nLevelUp = nLevelUp.Parent
    If nLevelUp Is Nothing Then
      MsgBox("this node is on highest level position yet!")
      Return False
    End If
    nTreeSel.Remove()
    nLevelUp.Nodes.Add(nTreeSel)
    TV1.SelectedNode = nTreeSel
    _Dirty = True
    Return True
  End Function
  ''' <summary>
  ''' Detaches the node with its subtree and holds it for PasteNode; it stays out of the tree until
  ''' pasted, and a later cut or copy replaces the held node.
  ''' </summary>
  Public Function CutNode() As Boolean
    If Not _AllowEdits Then Return False
    Dim nTreeSel As TreeNode = TV1.SelectedNode
    If nTreeSel Is Nothing Then Return False
    Select Case DirectCast(nTreeSel.Tag, XmlNodeType)
      Case XmlNodeType.Text, XmlNodeType.XmlDeclaration
        MsgBox("declarations and text-nodes can not be cutted!")
        Return False
    End Select
    nTreeSel.Remove()
    _CuttedCopiedNode = nTreeSel
    _LastCopyCutAction = CopyCutAction.Cut
    _Dirty = True
    Return True
  End Function
  ''' <summary>
  ''' Holds a reference to the node still in the tree; the clone is made only at paste time, so
  ''' changes made after copying show up in the pasted copy. Copying neither checks AllowEdits nor
  ''' sets _Dirty.
  ''' </summary>
  Public Function CopyNode() As Boolean
    Dim nTreeSel As TreeNode = TV1.SelectedNode
    If nTreeSel Is Nothing Then Return False
    Select Case DirectCast(nTreeSel.Tag, XmlNodeType)
      Case XmlNodeType.Text, XmlNodeType.XmlDeclaration
        MsgBox("declarations and text-nodes can not be copied!")
        Return False
    End Select
    _CuttedCopiedNode = nTreeSel
    _LastCopyCutAction = CopyCutAction.Copy
    Return True
  End Function
  ''' <summary>
  ''' Pastes only under an Element, as its last child. After a cut the held node itself is inserted
  ''' and the action turns to Copy, so later pastes insert clones instead of re-adding a node
  ''' already in the tree.
  ''' </summary>
  Public Function PasteNode() As Boolean
    If Not _AllowEdits Then Return False
    If _CuttedCopiedNode Is Nothing Then
      MsgBox("not cutted node is present! cut/copy a node first")
      Return False
    End If
    Dim nTreeSel As TreeNode = TV1.SelectedNode
    If nTreeSel Is Nothing Then Return False
    Dim nodeType As XmlNodeType = DirectCast(nTreeSel.Tag, XmlNodeType)
    If nodeType <> XmlNodeType.Element Then '<-- node zwischen Elementen (auch texte in neue Elemente oder nicht einfügen!)
      MsgBox("nodes can only be pasted to/under an Element-Node")
      Return False
    End If
    Dim nPasted As Integer
    Select Case _LastCopyCutAction
      Case CopyCutAction.Cut
        ' Nodes.Add with a TreeNode returns the index of the added node, which the lookup below
        ' uses.
        nPasted = nTreeSel.Nodes.Add(_CuttedCopiedNode)
        _LastCopyCutAction = CopyCutAction.Copy
      Case CopyCutAction.Copy
        ' Clone returns Object; the late-bound Add resolves to the TreeNode overload at run time
        ' and also returns the index.
        nPasted = nTreeSel.Nodes.Add(_CuttedCopiedNode.Clone)
    End Select
    Dim nTreePasted As TreeNode = nTreeSel.Nodes(nPasted)
    TV1.SelectedNode = nTreePasted
    _Dirty = True
    Return True
  End Function
#End Region
  Private Sub tsbCutNode_Click(sender As System.Object, e As System.EventArgs) Handles tsbCutNode.Click
    CutNode()
  End Sub
  Private Sub tsbPastNode_Click(sender As System.Object, e As System.EventArgs) Handles tsbPastNode.Click
    PasteNode()
  End Sub
  Private Sub tsbLoadXml_Click(sender As Object, e As EventArgs) Handles tsbLoadXml.Click
    LoadXmlDlg()
  End Sub
  Private Sub tsbSetXmlFileFullPathOutDlg_Click(sender As Object, e As EventArgs) Handles tsbSetXmlFileFullPathOutDlg.Click
    SetXmlFileFullPathOutDlg()
  End Sub
  Private Sub tsbCopyNode_Click(sender As Object, e As EventArgs) Handles tsbCopyNode.Click
    CopyNode()
  End Sub
  Private Sub tsbGetXmlOutString2ClipBoard_Click(sender As Object, e As EventArgs) Handles tsbGetXmlOutString2ClipBoard.Click
    SetXmlOutString2ClipBoard()
  End Sub
  Private Sub tsbExpandCurNode_Click(sender As Object, e As EventArgs) Handles tsbExpandCurNode.Click
    ExpandAllNodes()
  End Sub
  Private Sub tsbCollapseCurNode_Click(sender As Object, e As EventArgs) Handles tsbCollapseCurNode.Click
    CollapseAllNodes()
  End Sub
  ''' <summary>
  ''' Expands the whole tree, unlike tsbExpandCurNode, which expands only the selected node's
  ''' subtree.
  ''' </summary>
  Private Sub tsbExpandAllNodes_Click(sender As Object, e As EventArgs) Handles tsbExpandAllNodes.Click
    TV1.ExpandAll()
  End Sub
  Private Sub tsbCollapseAllNodes_Click(sender As Object, e As EventArgs) Handles tsbCollapseAllNodes.Click
    TV1.CollapseAll()
  End Sub
  Private Sub tsbAddNewEmptyXmlDoc_Click(sender As Object, e As EventArgs) Handles tsbAddNewEmptyXmlDoc.Click
    LoadNewEmptyXmlDocIn()
  End Sub
  ''' <summary>
  ''' Only Text nodes react; the input box starts with the current value, and an empty answer, from
  ''' Cancel or a cleared box, changes nothing, so a value cannot be cleared this way.
  ''' SetCurrentTreeNodeValue acts on the node in edit, which the selection set to this node.
  ''' </summary>
  Private Sub TV1_DoubleClick(sender As Object, e As EventArgs) Handles TV1.DoubleClick
    Dim sndr As TreeView = CType(sender, TreeView)
    Dim nTreeNode As TreeNode = sndr.SelectedNode
    If nTreeNode Is Nothing Then Exit Sub
    Dim nodeType As XmlNodeType = DirectCast(nTreeNode.Tag, XmlNodeType)

    Select Case nodeType
      Case XmlNodeType.Text
        Dim strNewValue As String = InputBox("Value for " & nTreeNode.Parent.Text & ":", "Set Value", nTreeNode.Text)
        If Not String.IsNullOrEmpty(strNewValue) Then
          SetCurrentTreeNodeValue(strNewValue)
        End If
    End Select

  End Sub
  ''' <summary>
  ''' Asks only while _Dirty is set: key 0 cancels the close, 1 saves and closes with DialogResult
  ''' OK, 2 closes without saving.
  ''' </summary>
  Private Sub frmXmlTreeViewEditor_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
    If _Dirty Then
      Select Case CInt(clsToolsDiv.GetValueFromDialog(New Object() {1, "Speichern", 2, "Beenden OHNE Speichern", 0, "Abbrechen"},
                                                 "Es liegen nicht gespeicherte Änderungen vor!", "Eintrag auswählen...", Nothing, False, Nothing, "",
                                                 clsEnums.ShowFormMode.ShowDialog, False, clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow, 2, "0", False, 0,
                                                 clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None))
        Case 0
          e.Cancel = True
        Case 1
          SaveTreeViewAsXml()
          DialogResult = System.Windows.Forms.DialogResult.OK
        Case 2
      End Select
    End If
  End Sub
#End Region
End Class
