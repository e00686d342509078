Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.Schema

''' <summary>
''' Contains some demands related to Xml-Processing. Wrapper for frequently used System.Xml-Code in one common place.
''' Hint: Is an Early Bound COM-Class. New objects could therefore be created using the keyword "New" 
''' </summary>
<ComClass()>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class clsXML

    ''' <summary>
    ''' returns a new xmlDoc Object that contains the Xml-Declaration and the Root-Node
    ''' </summary>
    ''' <param name="strEncodingName">e.g. "utf-8", "utf-16", "iso-8859-1" etc.</param>
    ''' <param name="strStandAlone">can be "yes" (or "true") and "no" (or "false")</param>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function CreateXmlDocWithRootNode(Optional ByVal strXMLVersion As String = "1.0", _
                                                    Optional ByVal strEncodingName As String = "utf-8", _
                                                    Optional ByVal strRootName As String = "root", _
                                                    Optional ByVal strStandAlone As String = Nothing) As XmlDocument

        Dim xmlDoc As New XmlDocument

        Try
            ' "encoding" wird automatisch bei "xmlDoc.Save(...)" gesetzt, sofern vorher nicht explizit ein anderes Encoding übergeben wurde
            Dim xmlDecl As XmlDeclaration = xmlDoc.CreateXmlDeclaration(strXMLVersion, Nothing, Nothing)
            If strEncodingName.Length > 0 Then xmlDecl.Encoding = strEncodingName
            If Not String.IsNullOrEmpty(strStandAlone) Then
                ' "true" and "false" are accepted in any case and mapped to "yes" and "no".
                ' Any other value is dropped without error, and the declaration then has no
                ' standalone attribute.
                If strStandAlone.ToLower.Equals("true") Then strStandAlone = "yes"
                If strStandAlone.ToLower.Equals("false") Then strStandAlone = "no"
                If strStandAlone.ToLower = "yes" Or strStandAlone.ToLower = "no" Then
                    xmlDecl.Standalone = strStandAlone.ToLower
                End If
            End If

            ' The declaration is appended before the root because it must be the first child
            ' of the document.
            xmlDoc.AppendChild(xmlDecl)
            ' CreateElement throws for an invalid root name. The handler then shows the error
            ' and returns Nothing instead of a document, so callers must test for it.
            Dim root As XmlElement = xmlDoc.CreateElement(strRootName)
            xmlDoc.AppendChild(root)

            Return xmlDoc
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Creates a new XmlElement and sets its InnerText-Property, if strValue is supplied. If nAppendToNode is supplied the new element is appended to its ChildNodes.
    ''' Attention: Expects the Namespace URI as last parameter
    ''' </summary>
    ''' <param name="nAppendToNode">Optional. A valid (not null) reference to an XmlElement. The created element will be added at the End of this Element's ChildNodes.</param>
    ''' <param name="nInsertBeforeNode">Optional. A valid (not null) reference to an XmlElement. The created element will be inserted before the referenced element. Both elements will share the same Parent</param>
    ''' <param name="nInsertAfterNode">Optional. A valid (not null) reference to an XmlElement. The created element will be inserted after the referenced element. Both elements will share the same Parent</param>
    <DebuggerStepThrough()> _
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function CreateXmlElementWithValue(ByRef xmlDoc As XmlDocument, _
                                                     ByVal strElementName As String, _
                                                     Optional ByVal strValue As String = "", _
                                                     Optional ByRef nAppendToNode As XmlElement = Nothing, _
                                                     Optional ByRef nInsertBeforeNode As XmlElement = Nothing, _
                                                     Optional ByRef nInsertAfterNode As XmlElement = Nothing, _
                                                     Optional ByVal strNamespaceURI As String = "") As XmlElement

        Try
            Dim xmlElement As XmlElement
            ' An empty URI creates the element without a namespace. With a URI, a prefix may
            ' be given in strElementName as "p:name".
            If strNamespaceURI.Length = 0 Then
                xmlElement = xmlDoc.CreateElement(strElementName)
            Else
                xmlElement = xmlDoc.CreateElement(strElementName, strNamespaceURI)
            End If
            ' An empty or Nothing strValue leaves the element without a text node, so it
            ' serializes as an empty element.
            If Not String.IsNullOrEmpty(strValue) Then xmlElement.InnerText = strValue
            ' The three targets are applied in turn, and a node can have only one parent. If
            ' more than one is given, each later insert moves the element, so nInsertAfterNode
            ' wins over the others. With none given, the element is created but left detached.
            If nAppendToNode IsNot Nothing Then nAppendToNode.AppendChild(xmlElement)
            If nInsertBeforeNode IsNot Nothing Then
                ' The reference node must have a parent and belong to xmlDoc, otherwise the
                ' call throws and Nothing is returned. An append already done by the line
                ' above stays in place.
                nInsertBeforeNode.ParentNode.InsertBefore(xmlElement, nInsertBeforeNode)
            End If
            If nInsertAfterNode IsNot Nothing Then
                nInsertAfterNode.ParentNode.InsertAfter(xmlElement, nInsertAfterNode)
            End If
            Return xmlElement
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a new XmlComment. You can optionally supply a reference to a XmlElement. In this case the comment will be
    ''' appended to the end of the referenced XmlElement's ChildNodes.
    ''' </summary>
    ''' <param name="xmlDoc">A ref to the XmlDocument, to which we are going to append this XmlComment</param>
    ''' <param name="nAppendToNode">Optional. A valid (not null) reference to an XmlElement. The created comment will be added at the End of this Element's ChildNodes.</param>
    ''' <param name="nInsertBeforeNode">Optional. A valid (not null) reference to an XmlElement. The created comment will be inserted before the referenced element. Both nodes will share the same Parent</param>
    ''' <param name="nInsertAfterNode">Optional. A valid (not null) reference to an XmlElement. The created comment will be inserted after the referenced element. Both nodes will share the same Parent</param>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function CreateXmlCommentWithValue(ByRef xmlDoc As XmlDocument, _
                                                     Optional ByVal strValue As String = "", _
                                                     Optional ByRef nAppendToNode As XmlElement = Nothing, _
                                                     Optional ByRef nInsertBeforeNode As XmlElement = Nothing, _
                                                     Optional ByRef nInsertAfterNode As XmlElement = Nothing) As XmlComment
        Try
            ' The same placement rules apply as for elements: later targets move the comment,
            ' and a reference node without a parent makes the method return Nothing.
            Dim xmlComment As XmlComment = xmlDoc.CreateComment(strValue)
            If nAppendToNode IsNot Nothing Then nAppendToNode.AppendChild(xmlComment)
            If nInsertBeforeNode IsNot Nothing Then nInsertBeforeNode.ParentNode.InsertBefore(xmlComment, nInsertBeforeNode)
            If nInsertAfterNode IsNot Nothing Then nInsertAfterNode.ParentNode.InsertAfter(xmlComment, nInsertAfterNode)
            Return xmlComment
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a new XmlAttribute. You can optionally supply a reference to an XmlElement. In this case the attribute will be appended to the Attributes-Collection
    ''' of that Element.
    ''' </summary>
    ''' <param name="xmlDoc">A ref to the XmlDocument that creates this XmlAttribute</param>
    ''' <param name="nAppendToNode">Optional. A valid (not null) reference to an XmlElement. The created attribute will be added to this Element's Attributes.</param>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function CreateXmlAttributeWithValue(ByRef xmlDoc As XmlDocument, _
                                                       ByVal strAttributeName As String, _
                                                       Optional ByVal strValue As String = "", _
                                                       Optional ByRef nAppendToNode As XmlElement = Nothing, _
                                                       Optional ByVal strNamespaceURI As String = "") As XmlAttribute

        Try
            Dim xmlAttrib As XmlAttribute
            If strNamespaceURI.Length = 0 Then
                xmlAttrib = xmlDoc.CreateAttribute(strAttributeName)
            Else
                xmlAttrib = xmlDoc.CreateAttribute(strAttributeName, strNamespaceURI)
            End If
            ' For an attribute, InnerText sets its value.
            If Not String.IsNullOrEmpty(strValue) Then xmlAttrib.InnerText = strValue
            ' Appending an attribute whose name already exists on the element replaces the old
            ' one rather than adding a duplicate.
            If nAppendToNode IsNot Nothing Then nAppendToNode.Attributes.Append(xmlAttrib)
            Return xmlAttrib
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Loads an XML-string into an XmlDoc. Adds the Xml-Declaration if not present. The last (ref) parameter returns the DocumentElement (Root-Node) when present. Functional opposite to the Save- or ToString-Method of the XmlDoc.
    ''' </summary>
    ''' <param name="strXml">XML-String containing a Root-Node (a DocumentElement)</param>
    ''' <param name="strDeclVersion">Sets the Version to be used in the Xml-Declaration.</param>
    ''' <param name="strDeclEncoding">Sets the Encoding to be used in the Xml-Declaration.</param>
    ''' <param name="strStandAlone">Sets the StandAlone-Information to be used in the Xml-Declaration.</param>
    ''' <returns>XmlDoc</returns>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function LoadXmlStrAsXmlDocWithXmlDecl(ByVal strXml As String, _
                                                         Optional ByVal strDeclVersion As String = "1.0", _
                                                         Optional ByVal strDeclEncoding As String = "utf-8", _
                                                         Optional ByVal strStandAlone As String = Nothing, _
                                                         Optional ByRef Ret_RootNode As XmlElement = Nothing) As XmlDocument

        Dim xmlDoc As New XmlDocument
        Try
            ' LoadXml rejects an empty string. This case therefore returns a document holding
            ' only the declaration, with Ret_RootNode set to Nothing.
            If strXml.Length = 0 Then
                Dim xmlDecl As XmlDeclaration = xmlDoc.CreateXmlDeclaration(strDeclVersion, strDeclEncoding, strStandAlone)
                xmlDoc.AppendChild(xmlDecl)
                Ret_RootNode = Nothing
                Return xmlDoc
            End If
            ' For a valid XML declaration, the first node must be a node that represents the XML declaration.
            xmlDoc.PreserveWhitespace = True
            ' PreserveWhitespace is set before loading so that indentation and whitespace text
            ' nodes survive into the returned document.
            xmlDoc.LoadXml(strXml)

            Dim blnAddDeclaration As Boolean = False
            If (xmlDoc.HasChildNodes) Then
                ' An existing declaration is kept as written; the version, encoding and
                ' standalone arguments only apply when one has to be created.
                If (xmlDoc.FirstChild.NodeType = XmlNodeType.XmlDeclaration) Then
                    blnAddDeclaration = False
                Else
                    blnAddDeclaration = True
                End If
            Else
                ' (xmlDoc.HasChildNodes = False), it must be an information message for the developer that strXml-String is not valid Xml
                blnAddDeclaration = True
            End If

            If blnAddDeclaration Then
                ' create a declaration and add it to the document.
                Dim xmlDecl As XmlDeclaration = xmlDoc.CreateXmlDeclaration(strDeclVersion, strDeclEncoding, strStandAlone)
                ' The declaration is placed before the first node of the document, since it
                ' has to be the first child.
                xmlDoc.PrependChild(xmlDecl)
            End If
            Ret_RootNode = xmlDoc.DocumentElement
            Return xmlDoc
        Catch ex As Exception
            ' On failure Nothing is returned, and Ret_RootNode keeps the value the caller
            ' passed in.
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try
    End Function


    Public Enum XmlWriteModeEnum
        WriteSchema
        IgnoreSchema
        DiffGram
    End Enum

#Region "Get/Set-Value from XmlElement.InnerText, Wrapper for rare code"

    ''' <summary>
    ''' Gets the value of the .InnerText-Property of a given XmlElement (or one of its children as specified by strXPathToChildElement).
    ''' Returns it as the specified standard datatype. Everything else will fail during exception-handler!
    ''' </summary>
    ''' <param name="nParentElement">The ParentElement. e.g. the rootnode</param>
    ''' <param name="strXPathToChildElement">XPath to the Element beyond the parent that contains the value.</param>
    ''' <param name="intRetAsDataTypeCode">Optional. TypeCode value. Default: TypeCode.String. If set, the retun value is converted to the datatype specified by the TypeCode.</param>
    ''' <param name="objFormatProvider">Optional. Passed to Convert.ChangeType. Only specific Interface-implementing objects can be passed: CultureInfo, NumberFormatInfo, DateTimeFormatInfo. Default-value: CultureInfo.InvariantCulture. It's only used when intRetAsDataTypeCode is set to anything else than String.</param>
    ''' <param name="objRetIfChildElementMissing">Optional. Default-value: Nothing. Value to be returned if XmlElement is missing.</param>
    ''' <param name="objRetIfInnerTextNullStr">Optional. Default-value is an empty string. Value to be returned if the XmlElement's value is an empty string</param>
    ''' <param name="strDBNullKeyString">Optional. Default-value is "$NULL$". Value to be considered as NULL. Will be converted to DBNull.Value.</param>
    ''' <param name="blnRet_ElementWasMissing">Optional. If supplied and set to True, the requested XmlElement was missing</param>
    ''' <param name="NameSpaceMgr">Optional. If supplied, then it will be used during XPath selection of the child element.</param>
    ''' <param name="objRetOnError">Optional. Default-Value is the String "$ERROR$". Value to be returned when an Exception is thrown by this Method.</param>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function GetChildElementInnerTextValue(ByRef nParentElement As XmlElement, _
                                                         ByVal strXPathToChildElement As String, _
                                                         Optional ByVal intRetAsDataTypeCode As TypeCode = TypeCode.String, _
                                                         Optional ByVal objFormatProvider As IFormatProvider = Nothing, _
                                                         Optional ByVal objRetIfChildElementMissing As Object = Nothing, _
                                                         Optional ByVal objRetIfInnerTextNullStr As Object = "", _
                                                         Optional ByVal strDBNullKeyString As String = "$NULL$", _
                                                         Optional ByRef blnRet_ElementWasMissing As Boolean = False, _
                                                         Optional ByRef NameSpaceMgr As XmlNamespaceManager = Nothing, _
                                                         Optional ByVal objRetOnError As Object = "$ERROR$") As Object

        Dim Value As Object = Nothing
        Dim nChildElement As XmlElement
        Dim strInnerText As String = ""

        Try
            If NameSpaceMgr Is Nothing Then
                ' The CType throws when the XPath hits a node that is not an element, such as
                ' an attribute or text(). That lands in the handler and returns objRetOnError
                ' rather than objRetIfChildElementMissing. A Nothing parent ends the same way.
                nChildElement = CType(nParentElement.SelectSingleNode(strXPathToChildElement), XmlElement)
            Else
                nChildElement = CType(nParentElement.SelectSingleNode(strXPathToChildElement, NameSpaceMgr), XmlElement)
            End If
            If nChildElement Is Nothing Then
                ' found no XmlElement at strXPathToChildElement
                blnRet_ElementWasMissing = True
                Return objRetIfChildElementMissing
            Else
                blnRet_ElementWasMissing = False
                ' InnerText joins the text of all descendants, so an element that has child
                ' elements yields their text run together.
                strInnerText = nChildElement.InnerText
                ' The null key is compared before the length check and case-sensitively. It
                ' therefore wins over objRetIfInnerTextNullStr, and "$null$" is read as
                ' ordinary text.
                If Not strInnerText.Equals(strDBNullKeyString) Then
                    If strInnerText.Length = 0 Then
                        ' This value is returned as given and never converted, so with
                        ' TypeCode.Int32 an empty element still yields the String default, not
                        ' a number.
                        Value = objRetIfInnerTextNullStr
                    Else
                        ' set return value
                        If intRetAsDataTypeCode <> TypeCode.String Then
                            ' on default we assume InvariantCulture (similar to "en-US")
                            If objFormatProvider Is Nothing Then objFormatProvider = System.Globalization.CultureInfo.InvariantCulture
                            ' convert text to new DataType (e.g. Int)
                            Value = Convert.ChangeType(strInnerText, intRetAsDataTypeCode, objFormatProvider)
                        Else
                            ' do not use ChangeType, if we only want to convert to String
                            ' otherwise we may end up with a new CultureInfo
                            Value = strInnerText
                        End If
                    End If
                Else
                    ' value told us that it represents a textified "NULL"-value
                    Value = System.DBNull.Value
                End If
            End If

            ' Value is objRetIfInnerTextNullStr, DBNull.Value, the raw string, or the result
            ' of Convert.ChangeType. For the last one, with InvariantCulture, "3.5" as Double
            ' gives 3.5 and "1,5" gives 15, because the comma is read as a group separator.
            ' "1" as Boolean throws, so only "True" and "False" (in any case) convert.
            Return Value
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            ' objRetOnError defaults to the String "$ERROR$" whatever type was requested, so
            ' callers asking for numbers must check for it before casting. If the failure
            ' happens during the lookup, blnRet_ElementWasMissing keeps the value it had
            ' before the call.
            Return objRetOnError
        End Try

    End Function

    ''' <summary>
    ''' Sets the InnerText-Value of a child element that is identified by its XPath in the value of strXPathToChildElement
    ''' </summary>
    ''' <param name="nParentElement">The parent element whose sub element receives the value.</param>
    ''' <param name="strXPathToChildElement">The XPath to the intended child of <paramref name="nParentElement"/></param>
    ''' <param name="objValue">Anything that can be converted to a String by Convert.ToString()</param>
    ''' <param name="intDataTypeCode">The TypeCode value of the given datatype, e.g. Type.GetTypeCode(GetType(Boolean))</param>
    ''' <param name="objFormatProvider">Optional. Default: CultureInfo.InvariantCulture</param>
    ''' <param name="strDBNullKeyString">Optional. Default-value is "$NULL$". Written to Element.InnerText as is, if objValue is DBNull.</param>
    ''' <param name="NameSpaceMgr">Optional</param>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function SetChildElementInnerTextValue(ByRef nParentElement As XmlElement, _
                                                         ByVal strXPathToChildElement As String, _
                                                         ByVal objValue As Object, _
                                                         Optional ByVal intDataTypeCode As TypeCode = TypeCode.Empty, _
                                                         Optional ByVal objFormatProvider As IFormatProvider = Nothing, _
                                                         Optional ByVal strDBNullKeyString As String = "$NULL$", _
                                                         Optional ByRef blnRet_ElementWasMissing As Boolean = False, _
                                                         Optional ByRef NameSpaceMgr As XmlNamespaceManager = Nothing) As Boolean

        Dim strValue As String = ""
        Dim nChildElement As XmlElement

        Try
            If NameSpaceMgr Is Nothing Then
                nChildElement = CType(nParentElement.SelectSingleNode(strXPathToChildElement), XmlElement)
            Else
                nChildElement = CType(nParentElement.SelectSingleNode(strXPathToChildElement, NameSpaceMgr), XmlElement)
            End If
            If nChildElement Is Nothing Then
                ' found no XmlElement at strXPathToChildElement
                blnRet_ElementWasMissing = True
                ' A missing element is not created; the caller learns of it from the False
                ' result and blnRet_ElementWasMissing.
                Return False
            Else
                ' Setting InnerText below replaces all children of the element with a single
                ' text node, so any nested elements are lost.
                blnRet_ElementWasMissing = False
                ' set new text value

                If objValue IsNot System.DBNull.Value Then
                    ' on default we assume InvariantCulture (similar to "en-US")
                    If objFormatProvider Is Nothing Then objFormatProvider = System.Globalization.CultureInfo.InvariantCulture

                    ' Enums are stored as their Int32 value, not their name, so
                    ' DayOfWeek.Monday is written as "1" and reads back with TypeCode.Int32.
                    ' An enum value that does not fit in Int32 throws OverflowException, and
                    ' the call returns False. Nothing as objValue fails on GetType the same
                    ' way and leaves the text unchanged.
                    If Not objValue.GetType.IsEnum Then
                        ' With InvariantCulture, 1234.5 is written as "1234.5" and True as
                        ' "True". These are the forms GetChildElementInnerTextValue reads back
                        ' under the same culture.
                        strValue = Convert.ToString(objValue, objFormatProvider)
                    Else
                        strValue = Convert.ToString(Convert.ToInt32(objValue), objFormatProvider)
                    End If
                Else
                    ' use KeyString to tell that the value is NULL
                    strValue = strDBNullKeyString
                End If

                ' write whole string to XMLDoc
                nChildElement.InnerText = strValue
            End If

            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return False
        End Try

    End Function

#End Region

#Region "Helper functions to unformat/prettyprint Xml"

    ''' <summary>
    ''' Trims Fieldnames containing (any) non alphanumeric characters. The Backgroundinformation here is that we sometimes
    ''' get a Fieldname from a Db that we would like to use as an Xml-ElementName. Since the Db-field may contain all chars allowed
    ''' by the Db dialect we have to find and replace all invalid chars by a configurable character.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function TrimFldNameToValidXMLElementName(ByVal strNameIn As String, Optional ByVal strPattern As String = "[\W]", Optional ByVal strReplacementChar As String = "_") As String
        ' Modifies an Fieldname by removing space and invalid characters for Xml-Node-Names
        ' Doesn't care if the first char of the name if a number.
        ' Will produce names like Select-Expressions that have to be quoted depending on the Xml-Dialect used.
        Dim strNameOut As String = strNameIn
        ' \W is Unicode-aware in .NET, so letters such as ä stay, and every other character is
        ' replaced one by one: "Order No." becomes "Order_No_". The pattern may be any regex.
        ' An invalid pattern or a Nothing name throws to the caller, since this method has no
        ' handler.
        Dim rex As New Regex(strPattern)
        strNameOut = rex.Replace(strNameIn, strReplacementChar)

        Return strNameOut

    End Function

    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function TrimFldNameToValidXMLElementNameCOM(ByVal strNameIn As String, Optional ByVal strPattern As String = "[\W]", Optional ByVal strReplacementChar As String = "_") As String
        ' COM cannot call Shared members, so this instance method exposes the Shared one; the
        ' other ...COM methods follow the same pattern.
        Return TrimFldNameToValidXMLElementName(strNameIn, strPattern, strReplacementChar)
    End Function

    ''' <summary>
    ''' Returns an XML-String without newline and indent characters. (opposite to XmlDoc.ToString, XmlDoc.InnerText and XmlDoc.InnerXml)
    ''' Please note that newline characters within the text content of an element are preserved. <para/>
    ''' <paramref name="strXml"></paramref> must contain a valid XML String that has a proper "root"-Element (DocumentElement in XmlDoc.LoadXml()-jargon). <para/>
    ''' Even without an leading and ending XML-Declaration it must be an Element like "&lt;root>&lt;/root>". <para/>
    ''' If <paramref name="strXml"></paramref> contains an XmlDeclaration the resulting output string will also contain one (no configuraton option available). <para/>
    ''' </summary>
    ''' <param name="strXml">Xml-String that contains a "root" Element</param>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function UnformatXml(ByVal strXml As String) As String

        Dim xmlDoc As New System.Xml.XmlDocument
        ' Without PreserveWhitespace, whitespace-only text between elements is not kept, so
        ' OuterXml comes out without indentation. Text that contains other characters keeps
        ' its line breaks.
        Try
            ' prettyprinting seems to not work correctly with C14N-Canonicalization
            ' so we need to get an unformatted XML-string without indentations and linebreaks
            xmlDoc.LoadXml(strXml)
            ' the OuterXml-Property is returning the XML-string without the whitespace between the elements
            Return xmlDoc.OuterXml
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            ' Returns Nothing on failure, unlike PrettyPrintXmlString, which returns its
            ' input.
            Return Nothing
        End Try

    End Function

    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function UnformatXmlCOM(ByVal strXml As String) As String
        Return UnformatXml(strXml)
    End Function

    ''' <summary>
    ''' Takes an XmlString, removes all newlines/indents and overwrites the source file.
    ''' </summary>
    ''' <param name="strFileFullPath">Source file.</param>
    ''' <param name="strSaveAsFullPath">Overwrites source file if empty or nothing.</param>
    ''' <param name="strEncodingNameIfNotDeclared">If the file has no Xml-Declaration this value will be used as the encoding</param>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function UnformatXmlFile(ByVal strFileFullPath As String, Optional strSaveAsFullPath As String = "", Optional strEncodingNameIfNotDeclared As String = "utf-8") As Boolean
        Dim xmlDoc As New XmlDocument
        Dim strEncodingNameDeclared As String = ""

        Try
            ' A missing source file returns False without any message.
            If Not File.Exists(strFileFullPath) Then
                Return False
            End If
            If String.IsNullOrEmpty(strSaveAsFullPath) Then
                strSaveAsFullPath = strFileFullPath
            End If
            xmlDoc.Load(strFileFullPath)

            ' encoding is reset to utf-8 after unformating by saving the doc
            ' therefore we need to parse out the original encoding from the xmlDeclaration ( the first node in our xmlDoc )
            If xmlDoc.FirstChild.NodeType = XmlNodeType.XmlDeclaration Then
                Dim xmlDeclaration As XmlDeclaration = xmlDoc.FirstChild
                strEncodingNameDeclared = xmlDeclaration.Encoding
            Else
                strEncodingNameDeclared = strEncodingNameIfNotDeclared
            End If

            If String.IsNullOrEmpty(strEncodingNameDeclared) Then
                strEncodingNameDeclared = strEncodingNameIfNotDeclared
            End If
            Dim txf As New clsTextFiles
            txf.WriteAllTextToFile(strSaveAsFullPath, xmlDoc.OuterXml, False, strEncodingNameDeclared)
            Return True

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return False
        End Try
    End Function

    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function UnformatXmlFileCOM(ByVal strFileFullPath As String, Optional strSaveAsFullPath As String = "") As Boolean
        ' COM callers get utf-8 as the fixed fallback encoding.
        Return clsXML.UnformatXmlFile(strFileFullPath, strSaveAsFullPath, "utf-8")
    End Function

    ''' <summary>
    ''' Returns an XML-String with newline and indents. (opposite to XmlDoc.ToString, XmlDoc.InnerText and XmlDoc.InnerXml)
    ''' </summary>
    ''' <param name="strXmlIn">Xml-String that contains a "root"-Element</param>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function PrettyPrintXmlString(ByVal strXmlIn As String) As String
        Dim xmlDoc As New System.Xml.XmlDocument
        Dim strRet As String = ""
        Try

            ' Loading without PreserveWhitespace drops the old indentation, so the writer
            ' re-indents from scratch, by default two spaces per level.
            xmlDoc.LoadXml(strXmlIn)
            Using sw As New StringWriter
                Using xw As New XmlTextWriter(sw)
                    xw.Formatting = Formatting.Indented
                    xmlDoc.WriteTo(xw)
                    ' Flushed before reading the StringWriter so that buffered output is
                    ' included.
                    xw.Flush()
                    strRet = sw.ToString
                End Using
            End Using

            Return strRet
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            ' On failure the input comes back unchanged, so the return value alone does not
            ' show whether formatting happened.
            Return strXmlIn
        End Try

    End Function

    Public Function PrettyPrintXmlStringCOM(ByVal strXmlIn As String) As String
        Return PrettyPrintXmlString(strXmlIn)
    End Function

#End Region

#Region "Testing XmlElement.Name for Validity"

    ''' <summary>
    ''' Errors get eaten. Tests whether the value of strElementName is considered to be a valid XmlElement name according to the parser used in the current .Net-Version
    ''' </summary>
    ''' <param name="strElementName">The Name to be tested</param>
    ''' <param name="blnShowInvalidMsg">If set to true a custom message is displayed.</param>
    ''' <returns>True, if Value of strElementName is considered to be a valid XmlElementName</returns>
    Public Shared Function ElementNameIsValid(ByVal strElementName As String, Optional ByVal blnShowInvalidMsg As Boolean = False) As Boolean
        Try
            Dim xmlDoc As New XmlDocument
            ' CreateElement applies the XML name rules: "Order_No_" passes, while "1st" and
            ' "Order No" throw and yield False. Any exception, including one for an empty
            ' name, counts as invalid.
            Dim xmlElement As XmlElement = xmlDoc.CreateElement(strElementName)
            xmlDoc.AppendChild(xmlElement)
            Return True
        Catch ex As Exception
            If blnShowInvalidMsg Then
                ' The message box blocks until it is dismissed, so set blnShowInvalidMsg only
                ' from interactive code.
                MsgBox("""" & strElementName & """" & vbCrLf & _
                       "is not a valid Xml-Element-Name!")
            End If
            Return False
        End Try
    End Function

    Public Function ElementNameIsValidCOM(ByVal strElementName As String, Optional ByVal blnShowInvalidMsg As Boolean = False) As Boolean
        Return ElementNameIsValid(strElementName, blnShowInvalidMsg)
    End Function

#End Region

    ''' <summary>
    ''' Saves the XmlDoc as a file at the given path.
    ''' </summary>
    ''' <remarks>Directory will be created if missing</remarks>
    Public Shared Function SaveXmlDocAsFile(ByVal xmlDoc As XmlDocument, ByVal strFullPath As String) As Boolean
        Try
            If Path.GetDirectoryName(strFullPath) <> "" AndAlso Directory.Exists(Path.GetDirectoryName(strFullPath)) = False Then
                Directory.CreateDirectory(Path.GetDirectoryName(strFullPath))
            End If
            ' Save overwrites an existing file and writes with the encoding named in the
            ' declaration, or UTF-8 when there is none.
            xmlDoc.Save(strFullPath) 'Save it.
            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "Pfad: " & strFullPath, clsErrHandler.ExHandlingModeEnum.ShowMessageBoxNonOkDetailed)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Loads an XML-string and saves it as a file. The directory will be created if missing.
    ''' </summary>
    ''' <param name="strXml">An XML-string representing a DocumentElement. Whitespace is allowed before and after the DocumentElement (but not within or beyond)</param>
    Public Function SaveXmlString2XmlFile(ByVal strXml As String, ByVal strSaveFullPath As String) As Boolean
        Try
            Dim nDoc As New XmlDocument
            ' Loading comes first, so malformed XML never creates the directory or the file.
            nDoc.LoadXml(strXml)
            Dim strDirectory As String = Path.GetDirectoryName(strSaveFullPath)
            If strDirectory <> "" AndAlso Directory.Exists(strDirectory) = False Then
                Directory.CreateDirectory(strDirectory)
            End If
            nDoc.Save(strSaveFullPath)
            nDoc = Nothing
            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return False
        End Try
    End Function

    Public Function XmlDocHasDeclaration(ByVal xmlDoc As XmlDocument, Optional ByRef xmlDeclRet As XmlDeclaration = Nothing) As Boolean
        Try
            ' ChildNodes(0) returns Nothing for an empty document instead of throwing. Only
            ' the first child is examined, since a declaration can only stand there. The type
            ' test against a detached declaration is equivalent to checking NodeType.
            Dim xmlNodeFirstChild As XmlNode = xmlDoc.ChildNodes(0)
            ' if an xmlNode represents the xmlDeclaration its type will be the same
            ' as that of a randomly created declaration. 
            If xmlNodeFirstChild Is Nothing Then
                ' On this path xmlDeclRet keeps the caller's value.
                Return False
            ElseIf xmlNodeFirstChild.GetType Is xmlDoc.CreateXmlDeclaration("1.0", "utf-8", "yes").GetType Then
                ' found "<?xml version="1.0" encoding="UTF-16"?>"
                xmlDeclRet = xmlNodeFirstChild
                Return True
            Else
                ' e.g. found "<dataRoot"
                xmlDeclRet = Nothing
                Return False
            End If
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return False
        End Try

    End Function

    Public Function AddDeclaration(ByVal xmlDoc As XmlDocument, Optional ByVal strVersion As String = "1.0", Optional ByVal strEncoding As String = "utf-8", Optional ByVal strStandAlone As String = Nothing, Optional ByVal blnRemoveExistingDecl As Boolean = True) As XmlDeclaration
        Try
            Dim xmlNewDecl As XmlDeclaration = Nothing
            ' xmlNewDecl receives the existing declaration here so that it can be removed or
            ' returned.
            If XmlDocHasDeclaration(xmlDoc, xmlNewDecl) Then
                If blnRemoveExistingDecl Then
                    xmlDoc.RemoveChild(xmlNewDecl)
                Else
                    ' The existing declaration is returned unchanged, and the version,
                    ' encoding and standalone arguments are ignored.
                    Return xmlNewDecl
                End If
            End If

            xmlNewDecl = xmlDoc.CreateXmlDeclaration(strVersion, Nothing, Nothing)
            If Not String.IsNullOrEmpty(strEncoding) Then xmlNewDecl.Encoding = strEncoding
            If Not String.IsNullOrEmpty(strStandAlone) Then
                ' Unlike CreateXmlDocWithRootNode, only "yes" and "no" are accepted here;
                ' "true" and "false" are dropped.
                If strStandAlone.Equals("yes", StringComparison.OrdinalIgnoreCase) OrElse strStandAlone.Equals("no", StringComparison.OrdinalIgnoreCase) Then
                    xmlNewDecl.Standalone = strStandAlone.ToLower
                End If
            End If
            ' With a root present, the declaration goes before the first node; an empty document
            ' gets it as its only child.
            If xmlDoc.DocumentElement IsNot Nothing Then
                xmlDoc.PrependChild(xmlNewDecl)
            Else
                xmlDoc.AppendChild(xmlNewDecl)
            End If
            Return xmlNewDecl
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Tests whether the intended xml file (<paramref name="strXmlDocFilePath"/>) is compliant to the schema (given in the <paramref name="strXsdDocFilePath"/>). 
    ''' </summary>
    ''' <param name="strXmlDocFilePath">Path to a XmlDoc that shall be tested to the validation schema</param>
    ''' <param name="strXsdDocFilePath">Path to a valid XML-Schema-Definition Doc</param>
    ''' <param name="strXsdTargetNameSpace">The NameSpace that is the target of the schema. (normally the NS most schema elements are scoped to)</param>
    ''' <param name="strRet_ErrInfo">Optional parameter. Receives the message of the first validation error.</param>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Function ValidateXmlDoc(ByVal strXmlDocFilePath As String, ByVal strXsdDocFilePath As String, ByVal strXsdTargetNameSpace As String, Optional ByRef strRet_ErrInfo As String = "") As Boolean

        Dim validatingReader As System.Xml.XmlReader = Nothing
        Dim settings As New System.Xml.XmlReaderSettings


        Try
            ' An explicit target namespace must match the targetNamespace declared in the
            ' schema file, otherwise Add throws and the method returns False with that
            ' message. Nothing lets the schema's own target namespace be used.
            settings.Schemas.Add(strXsdTargetNameSpace, strXsdDocFilePath)
            ' No ValidationEventHandler is attached to these settings, so the first schema
            ' error is thrown from doc.Load and validation stops there. strRet_ErrInfo
            ' therefore holds one message, never a list. Warnings are not raised at all with
            ' these default flags.
            settings.ValidationType = ValidationType.Schema
            ' Create the validating reader.
            validatingReader = System.Xml.XmlReader.Create(strXmlDocFilePath, settings)

            ' Create the XmlDocument.
            Dim doc As New XmlDocument

            ' Exception on Load of File that is not valid
            ' to the schema definition.
            doc.Load(validatingReader)
            strRet_ErrInfo = ""
            Return True
        Catch xExcp As Exception
            ' A missing file, an unreadable schema and malformed XML also land here, so False
            ' alone does not mean the document broke the schema. Nothing is shown to the user;
            ' only strRet_ErrInfo carries the reason.
            strRet_ErrInfo = xExcp.Message
            Return False
        Finally
            ' Closing the reader releases the XML file on every path, including failures.
            If (validatingReader IsNot Nothing) Then validatingReader.Close()
        End Try
    End Function

    ' Validation Event Handler to write the error info to the console.
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Sub ValidationEventHandler(ByVal sender As Object, ByVal e As ValidationEventArgs)
        Select Case (e.Severity)
            Case XmlSeverityType.[Error]
                Console.WriteLine("Error: {0}", e.Message)
                Exit Select


            Case XmlSeverityType.Warning
                Console.WriteLine("Warning {0}", e.Message)
                Exit Select
        End Select
    End Sub

End Class
