' Builds an XML import-definition template (root element ImpDfn) from a live database schema. It
' writes one Tbl element for each configured primary table and for each lookup table those tables
' reference through a foreign key. Each Tbl carries a key-generation mode, table-level insert and
' update flags, and per-field default data modes. CreateImportDfnTemplate drives the whole run on
' an opened connection. It loads the DTransContextDfn rows and the relation table into class
' fields, calls CreateTableImpDfnTemplate for each table, then adds child-relation entries, the
' DTransContext settings and the computed processing order. The private helpers read those fields,
' so they depend on CreateImportDfnTemplate having filled them first.
' SetDTransContextID_SBAuftrExport is a separate shared pass that patches fields marked "???" in a
' document loaded from a file.
Imports System.Data.SqlClient
Imports System.Xml
Imports TeldaRix
Imports TeldaRix.clsDataSQLTools
Imports TeldaRix.clsDBStructureInfo
Imports TeldaRix.clsErrHandler
Imports TeldaRix.clsXML
Imports TeldaRix.clsNullAndNothing

''' <summary>
''' Typical use is to set Cnn, PrimaryDataTableList and LookupTableExclusionList, then call
''' CreateImportDfnTemplate and read XmlDocImpDfn, AllTableNamesList and DataTablesProcOrder
''' afterwards.
''' </summary>
Public Class clsImpDfnCreator
    Private _DBSysID As TeldaRix.clsDataSQLTools.DBSysEnum
    ''' <summary>
    ''' The connection is opened and closed by CreateImportDfnTemplate. The helpers it calls
    ''' (GetDataTable calls, CreateDTransContextElement) read through this same field rather than a
    ''' parameter.
    ''' </summary>
    Private _cnn As System.Data.Common.DbConnection = Nothing
    Private _xmlDocImpDfn As XmlDocument = Nothing
    ''' <summary>
    ''' Raw semicolon-separated source text. It is parsed into _PrimaryTableList only at the start
    ''' of CreateImportDfnTemplate, so changing it later has no effect until the next call.
    ''' </summary>
    Private _strPrimaryDataTableList As String = ""
    ''' <summary>
    ''' Membership in this list decides TblType 1, Allowed=true for Ins/Upd, and
    ''' ShowInMissingDTransValDlg=False. If the public CreateTableImpDfnTemplate is called before
    ''' CreateImportDfnTemplate, the list is empty and every table is written as a lookup table
    ''' (TblType 0).
    ''' </summary>
    Private _PrimaryTableList As New List(Of String)
    Private _strLookupTableExclusionList As String = ""
    ''' <summary>
    ''' Compared with List.Contains, an exact string match, against the PK_TABLE_NAME values of the
    ''' relation rows.
    ''' </summary>
    Private _LookupTableExclusionList As New List(Of String)
    ''' <summary>
    ''' Stays Nothing until CreateAllTableNamesList runs. It then holds the TblName of every Tbl
    ''' element in document order, which is primary tables in list order, followed by the lookup
    ''' tables.
    ''' </summary>
    Private _AllTableNamesList As List(Of String)
    'save table names in order of data processing
    Private _strDataTablesProcOrder As String
    ''' <summary>
    ''' One row per distinct IntTblName/IntFldName pair, carrying the lowest ContextID for that pair
    ''' and sorted by it.
    ''' </summary>
    Private _dt_DTransContextDfn As DataTable
    ''' <summary>
    ''' Foreign-key relation rows. This class reads the columns FK_TABLE_NAME, FK_COLUMN_NAME,
    ''' PK_TABLE_NAME, UPDATE_RULE and DELETE_RULE from them.
    ''' </summary>
    Private _dt_rel As DataTable
    Private _dt_relInfo As DataTable

    ''' <summary>
    ''' Legend text built once per instance from FldDataModeEnum. It is inserted as an XML comment
    ''' above every field-level Ins and Upd DataMode element, so the person editing the template can
    ''' see the numeric codes.
    ''' </summary>
    Private _strFldDataModeEnumInfo As String = clsEnums.EnumToValueListString(GetType(clsDataImport.FldDataModeEnum), "ID", "=", "; ", "_", "", "ID<>0")

    Public Property DBSysID() As DBSysEnum
        Get
            Return _DBSysID
        End Get
        Set(ByVal Value As DBSysEnum)
            _DBSysID = Value
        End Set
    End Property

    Public Property Cnn() As System.Data.Common.DbConnection
        Get
            Return _cnn
        End Get
        Set(ByVal Value As System.Data.Common.DbConnection)
            _cnn = Value
        End Set
    End Property

    ''' <summary>
    ''' Replaced by a new document on every CreateImportDfnTemplate call. It holds Nothing before
    ''' the first call, and it still refers to the discarded document if a call fails.
    ''' </summary>
    Public ReadOnly Property XmlDocImpDfn() As XmlDocument
        Get
            Return _xmlDocImpDfn
        End Get
    End Property

    Public Property PrimaryDataTableList() As String
        Get
            Return _strPrimaryDataTableList
        End Get
        Set(ByVal Value As String)
            _strPrimaryDataTableList = Value
        End Set
    End Property

    Public Property LookupTableExclusionList() As String
        Get
            Return _strLookupTableExclusionList
        End Get
        Set(ByVal Value As String)
            _strLookupTableExclusionList = Value
        End Set
    End Property

    Public ReadOnly Property AllTableNamesList() As List(Of String)
        Get
            Return _AllTableNamesList
        End Get
    End Property

    Public ReadOnly Property DataTablesProcOrder() As String
        Get
            Return _strDataTablesProcOrder
        End Get
    End Property

    ''' <summary>
    ''' Returns the finished document, or Nothing after DisplayError has shown the exception. Cnn is
    ''' opened here, so it must be assigned and passed in closed; the Finally block closes it again
    ''' on both paths. The order of steps matters: table elements first, then relations, context
    ''' settings, table list and processing order.
    ''' </summary>
    Public Function CreateImportDfnTemplate(Optional ByVal strSaveAsFileFullPath As String = "") As XmlDocument
        Try

            Cnn.Open()

            ' Grouping by table and field with MIN(ContextID) means each pair appears once.
            ' GetTblFldDTransContextIDFromDTrans therefore normally finds at most one row. Sorting
            ' by that minimum makes the later Context elements appear in ascending ID order.
            Dim strSQL As String = _
          "SELECT MIN(ContextID) AS ContextID, IntTblName, IntFldName " + _
          "  FROM(DTransContextDfn) GROUP BY IntTblName, IntFldName ORDER BY MIN(ContextID)"
            _dt_DTransContextDfn = clsDataSQLTools.GetDataTable(_cnn, strSQL, "", "", "", Nothing, Nothing, Nothing, True, True, False, Nothing, False, False)
            _dt_rel = clsDBStructureInfo.GetDBRelationsTbl(_cnn, "", "", "", "", "")

            _dt_relInfo = clsDBStructureInfo.CreateDBRelationsInfoTable(_dt_rel, _cnn, True)
            ' Both lists must be parsed before any Tbl element is built, because
            ' CreateTableImpDfnTemplate and CreateAllLookupTablesForPrimaryTablesList read them.
            _PrimaryTableList = TeldaRix.clsString.ValueListStringToList(_strPrimaryDataTableList, ";", True, True, True)
            _LookupTableExclusionList = TeldaRix.clsString.ValueListStringToList(_strLookupTableExclusionList, ";", True, True, True)

            _xmlDocImpDfn = clsXML.CreateXmlDocWithRootNode("1.0", "utf-8", "ImpDfn", Nothing)
            Dim xmlNodeRoot As XmlElement = _xmlDocImpDfn.DocumentElement
            CreateXmlAttributeWithValue(_xmlDocImpDfn, "version", "2.0.0.0", xmlNodeRoot, "")

            'ReverseMapping: wie beim Export (zu ImpPrepTime Mapping) impPrepTimeMapToExpTimeMap
            Dim xmlNodeX As XmlNode
            ' The ReverseMapping block is created inactive (Active=false) and names DTransVal as
            ' its value table.
            xmlNodeX = CreateXmlElementWithValue(_xmlDocImpDfn, "ReverseMapping", "", xmlNodeRoot, Nothing, Nothing, "")
            CreateXmlElementWithValue(_xmlDocImpDfn, "Active", "false", xmlNodeX, Nothing, Nothing, "")
            'DTransValTblName
            CreateXmlElementWithValue(_xmlDocImpDfn, "DTransValTblName", "DTransVal", xmlNodeX, Nothing, Nothing, "")

            Dim xmlNodeInsUpdHandling As XmlElement
            ' InsUpdHandling must exist before the tables are built. CreateTableImpDfnTemplate
            ' looks it up by name and appends each Tbl to it.
            xmlNodeInsUpdHandling = CreateXmlElementWithValue(_xmlDocImpDfn, "InsUpdHandling", "", xmlNodeRoot, Nothing, Nothing, "")

            ' The German texts are XML comments documenting the NewDataRule, ExistDataRule,
            ' RedundancyFldExpression, DataActMethod and DataTablesProcOrder options for whoever
            ' edits the generated template.
            CreateXmlCommentWithValue(_xmlDocImpDfn, _
          "NewDataRule: Prüfung auf die neuen Daten aus der Datenquelle (Sender), die in die Ziel-DB eingefügt / aktualisiert werden sollen (z.B. Limitierung auf bestimmte Werte für ein Feld ggf. auch in Kombi. mit anderen Feldern des Datensatzes" + vbCrLf + _
          "(z.B. bestimmte Felder nicht NULL etc.: (z.B.:  STID IS NOT NULL AND DosTypID IS NOT NULL AND DosRel IS NOT NULL AND DosAbs IS NOT NULL AND ZubStatID IN(10,15,20) AND ...)", _
           xmlNodeInsUpdHandling, Nothing, Nothing)

            CreateXmlCommentWithValue(_xmlDocImpDfn, _
          "Operator BETWEEN bei NewDataRule vermeiden und durch >= And <= ersetzen", xmlNodeInsUpdHandling, Nothing, Nothing)

            CreateXmlCommentWithValue(_xmlDocImpDfn, _
          "ExistDataRule: Prüfung auf die bereits bestehenden Daten in der Ziel-DB (Receiver). Der ggf. im Ausdruck enthaltene Parameter @PrimKeyFldCritVal wird durch den Wert des PrimKeyFldName der jeweiligen Tabelle ersetzt (nach Übersetzung aus DTransContext)" + vbCrLf + _
          "z.B. SELECT ZubDet.ZubDetID FROM ZubDet WHERE ZubDet.ZubDetID=@PrimKeyFldCritVal" + vbCrLf + _
          "                                                                      AND ZubDet.ZubStatID In (-10,10,15) AND ZubDet.PrdRID Is Null AND ZubDet.PrdNo Is Null AND ZubDet.DosPrd Is Null AND ZubDet.VolGesHerst=0" + vbCrLf + _
          "                                                                      AND NOT Exists (SELECT ZubArtDoku.ZubDetID FROM ZubArtDoku WHERE ZubArtDoku.ZubDetID=ZubDet.ZubDetID)" + vbCrLf + _
          "                                                                      AND NOT Exists (SELECT ZubArtDoku_TMP.ZubDetID FROM ZubArtDoku_TMP WHERE ZubArtDoku_TMP.ZubDetID=ZubDet.ZubDetID)", _
           xmlNodeInsUpdHandling, Nothing, Nothing)

            CreateXmlCommentWithValue(_xmlDocImpDfn, _
          "RedundancyFldExpression: damit werden redundante Felder gekennzeichnet, deren Inhalt sich konsequnt aus den Werten anderer Felder der Tbl ableitet. Bsp.: ZubID + '-' + MixNr", xmlNodeInsUpdHandling, Nothing, Nothing)

            CreateXmlCommentWithValue(_xmlDocImpDfn, _
          "DataActMethod: Methode zum Einfügen neuer Datensätze / via CallMethodByNameFromCmdStr  'AssName';'TypeName';'MethodName';'Parameter' (Inaktiv in Version 2.0.0.0)", xmlNodeInsUpdHandling, Nothing, Nothing)

            CreateXmlCommentWithValue(_xmlDocImpDfn, _
          "DataTablesProcOrder: Liste der Tabellennamen, die die für den Import relevanten Daten beinhalten. Die Reihenfolge ist wichtig für die Import-Logik (z.B. Zub;ZubDiag;ZubMemo;ZubDet;ZubDetArtB;ArtAbvDet;ZubArtDoku)", xmlNodeInsUpdHandling, Nothing, Nothing)

            Dim xmlNodeDataTablesProcOrder As XmlElement
            ' Created empty here so it sits ahead of the Tbl elements. Its text is set at the end,
            ' once all table names are known.
            xmlNodeDataTablesProcOrder = CreateXmlElementWithValue(_xmlDocImpDfn, "DataTablesProcOrder", "", xmlNodeInsUpdHandling, Nothing, Nothing, "")

            ' The returned node is not needed, because CreateTableImpDfnTemplate appends each Tbl
            ' to the document itself.
            For Each strPrimaryTableName As String In _PrimaryTableList
                Dim xmlNodeInsUpdTbl As XmlElement
                System.Diagnostics.Debug.Print("DataTable: " + strPrimaryTableName)
                Dim dt_prim As DataTable = clsDataSQLTools.GetDataTable(_cnn, strPrimaryTableName, "", "", "", Nothing, Nothing, Nothing, True, True, True, Nothing, False, False)
                xmlNodeInsUpdTbl = CreateTableImpDfnTemplate(dt_prim, _dt_DTransContextDfn, _dt_rel, _xmlDocImpDfn)
            Next
            ' Lookup tables are built after all primary tables. A primary table that another
            ' primary table references already has its Tbl node, so it is returned unchanged and
            ' keeps TblType 1 instead of being rebuilt as a lookup.
            CreateAllLookupTablesForPrimaryTablesList()

            ' Must run after every Tbl exists, because a relation is only written when its child
            ' table has a Tbl node. The update rule is forced to Cascade (System.Data.Rule value
            ' 1). The delete rule keeps its default of -1, so each relation's own DELETE_RULE is
            ' written.
            CreateAllRelationInfos(_xmlDocImpDfn, _dt_rel, Rule.Cascade)

            CreateXmlCommentWithValue(Me.XmlDocImpDfn, "DTransContext-Definitionen", xmlNodeInsUpdHandling, Nothing, Nothing)
            ' The settings element is built detached and then appended after the Tbl elements, at
            ' the end of InsUpdHandling.
            Dim xmlNodeDTransContext As XmlElement = CreateDTransContextElement(_dt_DTransContextDfn, _xmlDocImpDfn)
            xmlNodeInsUpdHandling.AppendChild(xmlNodeDTransContext)

            ' Must precede the next line, which passes _AllTableNamesList in to compute the insert
            ' order.
            CreateAllTableNamesList(_xmlDocImpDfn)
            ' The ordered table names come back as a list and are joined with ";". For example, an
            ' order of Zub then ZubDet becomes "Zub;ZubDet".
            _strDataTablesProcOrder = clsString.ListToValueListString(clsDBStructureInfo.GetDataInsertOrderTblNameList(clsDBStructureInfo.CreateDBRelationsInfoTable(_dt_rel, Nothing, False), _cnn, _AllTableNamesList), ";", "", "")
            xmlNodeDataTablesProcOrder.InnerText = _strDataTablesProcOrder

            ' With the default empty path, the document is only returned in memory.
            If strSaveAsFileFullPath <> "" Then
                XmlDocImpDfn.Save(strSaveAsFileFullPath)
            End If

            Return _xmlDocImpDfn
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        Finally
            Cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds _AllTableNamesList from the TblName child of each InsUpdHandling/Tbl. An exception
    ''' is shown, and any names already added stay in the list.
    ''' </summary>
    Private Sub CreateAllTableNamesList(ByVal xmlDocImpDfn As XmlDocument)
        Dim strTblName As String = ""
        Try
            _AllTableNamesList = New List(Of String)
            For Each xmlNodeTbl In xmlDocImpDfn.DocumentElement.SelectNodes("InsUpdHandling/Tbl")
                strTblName = xmlNodeTbl.SelectSingleNode("TblName").InnerText
                System.Diagnostics.Debug.Print("Table: " + strTblName)
                _AllTableNamesList.Add(strTblName)
            Next
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' For each primary table, takes the relation rows where that table is the foreign-key side.
    ''' The referenced PK_TABLE_NAME is treated as a lookup table and gets its own Tbl unless it is
    ''' excluded. A lookup referenced several times is built once, because repeat calls return the
    ''' existing node. One Try covers both loops, so an exception skips all remaining lookups.
    ''' </summary>
    Private Sub CreateAllLookupTablesForPrimaryTablesList()
        Dim rowsRel() As DataRow = Nothing
        Dim strLookupTableName As String = ""
        Dim dt_Lookup As DataTable = Nothing
        Dim xmlNodeLookupTbl As XmlElement = Nothing

        Try
            For Each strParentTableName As String In _PrimaryTableList
                System.Diagnostics.Debug.Print("Lookup-Tables for: " + strParentTableName)
                ' FK_TABLE_NAME equal to the primary table means the primary table holds the
                ' foreign key, and PK_TABLE_NAME is the table it points to.
                rowsRel = _dt_rel.Select("FK_TABLE_NAME='" + strParentTableName + "'")
                For Each rowY As DataRow In rowsRel
                    strLookupTableName = rowY("PK_TABLE_NAME")
                    If _LookupTableExclusionList.Contains(strLookupTableName) Then
                        Continue For
                    End If
                    System.Diagnostics.Debug.Print("Lookup-Table: " + strLookupTableName)
                    dt_Lookup = clsDataSQLTools.GetDataTable(_cnn, strLookupTableName, "", "", "", Nothing, Nothing, Nothing, True, False, True, Nothing, False, False)
                    xmlNodeLookupTbl = CreateTableImpDfnTemplate(dt_Lookup, _dt_DTransContextDfn, _dt_rel, _xmlDocImpDfn)
                Next
            Next
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a detached Tbl element for the schema of dt and appends it to InsUpdHandling only
    ''' when fully built. If a Tbl with the same TblName exists, it is returned untouched unless
    ''' blnRebuildTblNodeIfExistsYet is True; in that case the old one is removed first. Returns
    ''' Nothing after showing any exception.
    ''' </summary>
    Public Function CreateTableImpDfnTemplate(ByVal dt As DataTable, _
                                    ByVal dtDTransContextDfn As DataTable, _
                                    ByVal dtRelations As DataTable, _
                                    ByRef xmlDocImpDfn As XmlDocument, _
                                    Optional blnNullStr2DBNullDft As Boolean = True, _
                                    Optional strDBNullKeyStringDft As String = "$NULL$", _
                                    Optional blnRebuildTblNodeIfExistsYet As Boolean = False, _
                                    Optional blnCreateFldList As Boolean = True) As XmlNode
        Dim clm, clmPrimKey As DataColumn
        clmPrimKey = Nothing
        Dim strTblName As String = ""
        Dim strValHelp As String = ""
        Dim strFldName As String = ""
        Try
            strTblName = dt.TableName
            Dim xmlNodeDoc As XmlElement
            xmlNodeDoc = xmlDocImpDfn.DocumentElement
            Dim xmlNodeInsUpdHandling As XmlNode
            xmlNodeInsUpdHandling = xmlNodeDoc.SelectSingleNode("InsUpdHandling")
            ' Creating InsUpdHandling on demand lets this public method also work on a document
            ' that CreateImportDfnTemplate did not build.
            If xmlNodeInsUpdHandling Is Nothing Then
                xmlNodeInsUpdHandling = CreateXmlElementWithValue(xmlDocImpDfn, "InsUpdHandling", "", xmlNodeDoc, Nothing, Nothing, "")
            End If

            Dim xmlNodeTbl As XmlNode
            ' The XPath finds an existing table by the text of its TblName child, which is what
            ' makes repeat calls for the same table return early.
            xmlNodeTbl = xmlNodeInsUpdHandling.SelectSingleNode("Tbl[TblName='" + strTblName + "']")

            If xmlNodeTbl IsNot Nothing Then
                If blnRebuildTblNodeIfExistsYet = False Then
                    Return xmlNodeTbl
                Else
                    'lösche den existierenden 
                    xmlNodeInsUpdHandling.RemoveChild(xmlNodeTbl)
                End If
            End If

            ' Created without a parent, so nothing is attached to the document until the append
            ' near the end of the method.
            xmlNodeTbl = CreateXmlElementWithValue(xmlDocImpDfn, "Tbl", "", Nothing, Nothing, Nothing, "")
            CreateXmlElementWithValue(xmlDocImpDfn, "TblName", strTblName, xmlNodeTbl, Nothing, Nothing, "")
            strValHelp = CStr(IIf(_PrimaryTableList.Contains(strTblName), "1", "0"))
            Dim xmlNodeX As XmlElement = CreateXmlElementWithValue(xmlDocImpDfn, "TblType", strValHelp, xmlNodeTbl, Nothing, Nothing, "")
            CreateXmlCommentWithValue(xmlDocImpDfn, "TblType: 1=DataTable | 0=LookupTable", Nothing, xmlNodeX, Nothing)
            'PrimKeyFldName
            If dt.PrimaryKey.Length = 1 Then
                clmPrimKey = dt.PrimaryKey(0)
            Else
                clmPrimKey = dt.Columns(0)
            End If
            strFldName = clmPrimKey.ColumnName
            CreateXmlElementWithValue(xmlDocImpDfn, "PrimKeyFldName", strFldName, xmlNodeTbl, Nothing, Nothing, "")
            CreateXmlElementWithValue(xmlDocImpDfn, "PrimKeyFldDataType", clmPrimKey.DataType.FullName, xmlNodeTbl, Nothing, Nothing, "")

            ' The result can be a context ID, "0" for no context, a "??? ..." list, or "$ERROR$".
            strValHelp = GetTblFldDTransContextIDFromDTrans(dtDTransContextDfn, dtRelations, strTblName, clmPrimKey.ColumnName).ToString()
            CreateXmlElementWithValue(xmlDocImpDfn, "PrimKeyFldDTransContextID", strValHelp, xmlNodeTbl, Nothing, Nothing, "")

            Dim ModeDft As clsDataSQLTools.PrimKeyFldValueGenModeEnum = clsDataSQLTools.PrimKeyFldValueGenModeEnum.Undef

            Dim strParentTblName As String = ""
            Dim strParentFldName As String = Nothing

            ' Only the Boolean result is used here. It selects ParentFldNextMaxInt for
            ' non-identity keys of one-to-one child tables.
            Dim blnTblIsOne2OneChildTbl As Boolean = IsTblOne2OneChildTbl(strTblName, strFldName, _dt_rel, strParentTblName, strParentFldName, Nothing)

            ' Decision order: identity key → IdentitySBAutoInc; one-to-one child →
            ' ParentFldNextMaxInt; integer types → IntSBFindNextNumber; String → StrGuid whatever
            ' MaxLength is; TypeCode.Object (for example a System.Guid column) → Guid. Anything
            ' else, such as Decimal, gets Undef. Example: a non-identity Int32 key on an ordinary
            ' table gives IntSBFindNextNumber.
            If dt.PrimaryKey.Length = 1 Then
                If clmPrimKey.AutoIncrement = True Then
                    ModeDft = clsDataSQLTools.PrimKeyFldValueGenModeEnum.IdentitySBAutoInc
                Else
                    If blnTblIsOne2OneChildTbl = True Then
                        ModeDft = PrimKeyFldValueGenModeEnum.ParentFldNextMaxInt
                    Else
                        Select Case Type.GetTypeCode(clmPrimKey.DataType())
                            Case TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                                ModeDft = PrimKeyFldValueGenModeEnum.IntSBFindNextNumber
                            Case TypeCode.String
                                If clmPrimKey.MaxLength < Guid.NewGuid.ToString.Length Then
                                    ModeDft = PrimKeyFldValueGenModeEnum.StrGuid
                                Else
                                    ModeDft = PrimKeyFldValueGenModeEnum.StrGuid
                                End If
                            Case TypeCode.Object
                                ModeDft = PrimKeyFldValueGenModeEnum.Guid
                            Case Else
                                ModeDft = PrimKeyFldValueGenModeEnum.Undef
                        End Select
                    End If
                End If
            Else
                ModeDft = PrimKeyFldValueGenModeEnum.Undef
            End If

            CreateXmlElementWithValue(xmlDocImpDfn, "PrimKeyFldValueGenMode", clsEnums.EnumValToNumString(ModeDft), xmlNodeTbl, Nothing, Nothing, "")
            ' Left empty here; CreateAllRelationInfos fills it with Rel entries later.
            xmlNodeX = CreateXmlElementWithValue(xmlDocImpDfn, "ChildTblRelations", "", xmlNodeTbl, Nothing, Nothing, "")
            CreateXmlCommentWithValue(xmlDocImpDfn, "Relationen zu Child-Tables der aktuellen Table, die beachtet werden sollen / Update-/Delete-Regeln über: System.Data.Rule: 0=None | 1=Cascade (| 2=SetNull | 3=SetDefault)", xmlNodeX, Nothing, Nothing)

            ' Table-level Ins and Upd: Allowed is "true" only for primary tables. FindDbExistRecBy
            ' exists only under Ins, and the rule elements start empty for manual editing.
            Dim xmlNodeInsUpdHandlingOptions As XmlElement = CreateXmlElementWithValue(xmlDocImpDfn, "Ins", "", xmlNodeTbl, Nothing, Nothing, "")
            strValHelp = CStr(IIf(_PrimaryTableList.Contains(strTblName), "true", "false"))
            CreateXmlElementWithValue(xmlDocImpDfn, "Allowed", strValHelp, xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")
            CreateXmlElementWithValue(xmlDocImpDfn, "FindDbExistRecBy", "", xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")
            CreateXmlElementWithValue(xmlDocImpDfn, "NewDataRule", "", xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")
            CreateXmlElementWithValue(xmlDocImpDfn, "ExistDataRule", "", xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")
            CreateXmlElementWithValue(xmlDocImpDfn, "DataActMethod", "", xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")

            xmlNodeInsUpdHandlingOptions = CreateXmlElementWithValue(xmlDocImpDfn, "Upd", "", xmlNodeTbl, Nothing, Nothing, "")
            strValHelp = CStr(IIf(_PrimaryTableList.Contains(strTblName), "true", "false"))
            CreateXmlElementWithValue(xmlDocImpDfn, "Allowed", strValHelp, xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")
            CreateXmlElementWithValue(xmlDocImpDfn, "NewDataRule", "", xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")
            CreateXmlElementWithValue(xmlDocImpDfn, "ExistDataRule", "", xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")
            CreateXmlElementWithValue(xmlDocImpDfn, "DataActMethod", "", xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")
            Dim xmlNodeFldList As XmlElement = CreateXmlElementWithValue(xmlDocImpDfn, "FldList", "", xmlNodeTbl, Nothing, Nothing, "")
            Dim xmlNodeFld As XmlElement

            ' With blnCreateFldList False, the Tbl still gets an empty FldList element.
            If blnCreateFldList = True Then
                For Each clm In dt.Columns
                    ' Reference comparison with the chosen key column. After the fallback, column
                    ' 0 counts as the key field.
                    Dim blnFldIsPrimKeyFld = clm.Equals(clmPrimKey)
                    xmlNodeFld = CreateXmlElementWithValue(xmlDocImpDfn, "Fld", "", xmlNodeFldList, Nothing, Nothing, "")
                    xmlNodeInsUpdHandlingOptions = CreateXmlElementWithValue(xmlDocImpDfn, "FldName", clm.ColumnName, xmlNodeFld, Nothing, Nothing, "")
                    CreateXmlElementWithValue(xmlDocImpDfn, "DataType", clm.DataType.FullName, xmlNodeFld, Nothing, Nothing, "")
                    ' MaxLength is written only for String columns.
                    If Type.GetTypeCode(clm.DataType) = TypeCode.String Then
                        CreateXmlElementWithValue(xmlDocImpDfn, "MaxLength", clm.MaxLength.ToString(), xmlNodeFld, Nothing, Nothing, "")
                    End If

                    strValHelp = GetTblFldDTransContextIDFromDTrans(dtDTransContextDfn, dtRelations, strTblName, clm.ColumnName).ToString()
                    ' Integer.Parse needs a plain number here. A "??? ..." or "$ERROR$" result
                    ' throws and ends the method through the outer Catch, so that table gets no
                    ' Tbl element.
                    Dim blnFldIsDTransFld As Boolean = Integer.Parse(strValHelp) <> 0
                    CreateXmlElementWithValue(xmlDocImpDfn, "DTransContextID", strValHelp, xmlNodeFld, Nothing, Nothing, "")
                    CreateXmlElementWithValue(xmlDocImpDfn, "NullStr2DBNull", blnNullStr2DBNullDft.ToString.ToLower, xmlNodeFld, Nothing, Nothing, "")
                    CreateXmlElementWithValue(xmlDocImpDfn, "DBNullKeyString", strDBNullKeyStringDft, xmlNodeFld, Nothing, Nothing, "")

                    ' HasDefault starts from the presence of the extended property. It is cleared
                    ' below when the default expression comes back as DBNull, and
                    ' DefaultExpression then holds the DBNull key string ("$NULL$" by default).
                    Dim blnFldHasDefaultValue As Boolean = clm.ExtendedProperties.Contains("HasDefault")
                    Dim DefaultExpression As Object = Nothing
                    DefaultExpression = Nothing2NullStr(clm.ExtendedProperties("DBColumnDftValExpr"))
                    If DefaultExpression Is DBNull.Value Then
                        blnFldHasDefaultValue = False
                        DefaultExpression = strDBNullKeyStringDft
                    End If
                    CreateXmlElementWithValue(xmlDocImpDfn, "HasDefault", blnFldHasDefaultValue.ToString.ToLower, xmlNodeFld, Nothing, Nothing, "")
                    CreateXmlElementWithValue(xmlDocImpDfn, "DefaultExpression", DefaultExpression.ToString(), xmlNodeFld, Nothing, Nothing, "")

                    ' RedundancyFldExpression
                    CreateXmlElementWithValue(xmlDocImpDfn, "RedundancyFldExpression", "", xmlNodeFld, Nothing, Nothing, "")

                    'Insert
                    xmlNodeInsUpdHandlingOptions = CreateXmlElementWithValue(xmlDocImpDfn, "Ins", "", xmlNodeFld, Nothing, Nothing, "")
                    CreateXmlCommentWithValue(xmlDocImpDfn, "DataMode: " + _strFldDataModeEnumInfo, xmlNodeInsUpdHandlingOptions, Nothing, Nothing)
                    ' SelectSingleNode("Ins") returns the first Ins child of this Fld, which is
                    ' the one just created, so DataMode and the following elements land inside it.
                    xmlNodeInsUpdHandlingOptions = CreateXmlElementWithValue(xmlDocImpDfn, "DataMode", "", xmlNodeFld.SelectSingleNode("Ins"), Nothing, Nothing, "")
                    ' Insert mode: an identity key is left to the database (DBDefaultValOnIns).
                    ' Any other key is generated by a function (Funct). Non-key fields with a
                    ' context take the translated value (DTransVal); all others keep the original
                    ' value (OrigVal).
                    Dim intDataModeIns As clsDataImport.FldDataModeEnum = clsDataImport.FldDataModeEnum.NotDefined
                    If blnFldIsPrimKeyFld = True Then
                        If ModeDft = PrimKeyFldValueGenModeEnum.IdentitySBAutoInc Then
                            intDataModeIns = clsDataImport.FldDataModeEnum.DBDefaultValOnIns
                        Else
                            intDataModeIns = clsDataImport.FldDataModeEnum.Funct
                        End If
                    Else
                        If blnFldIsDTransFld = True Then
                            intDataModeIns = clsDataImport.FldDataModeEnum.DTransVal
                        Else
                            intDataModeIns = clsDataImport.FldDataModeEnum.OrigVal
                        End If
                    End If
                    xmlNodeInsUpdHandlingOptions.InnerText = clsEnums.EnumValToNumString(intDataModeIns)

                    CreateXmlCommentWithValue(xmlDocImpDfn, "DataModeVal: FixerWertXY123 | NextInt(+/-X) | System.DateTime.Now() | System.DateTime.Today() | System.Guid.NewGuid() | System.DBNull.Value() | $EVAL:", xmlNodeFld.SelectSingleNode("Ins"), Nothing, Nothing)
                    Dim strDataModeValIns As String = ""
                    ' Key generator text for Funct mode. For example, IntSBFindNextNumber gives
                    ' "NextInt(+1)" and Guid gives "System.Guid.NewGuid()". Identity and
                    ' ParentFldNextMaxInt keys get "", while StrGuid and Undef fall through to the
                    ' "???" marker for manual completion.
                    If blnFldIsPrimKeyFld = True Then
                        Select Case ModeDft
                            Case PrimKeyFldValueGenModeEnum.IdentitySBAutoInc, PrimKeyFldValueGenModeEnum.ParentFldNextMaxInt
                                strDataModeValIns = ""
                            Case PrimKeyFldValueGenModeEnum.IntSBFindNextNumber
                                strDataModeValIns = "NextInt(+1)"
                            Case PrimKeyFldValueGenModeEnum.IntSBFindNextNumberDesc
                                strDataModeValIns = "NextInt(-1)"
                            Case PrimKeyFldValueGenModeEnum.Guid
                                strDataModeValIns = "System.Guid.NewGuid()"
                            Case Else
                                strDataModeValIns = "???"
                        End Select
                    Else
                        strDataModeValIns = ""
                    End If
                    CreateXmlElementWithValue(xmlDocImpDfn, "DataModeVal", strDataModeValIns, xmlNodeFld.SelectSingleNode("Ins"), Nothing, Nothing, "")

                    ' A field may be DBNull when the column allows nulls or has the HasDefault
                    ' property.
                    CreateXmlElementWithValue(xmlDocImpDfn, "MayBeDBNull", (clm.AllowDBNull = True OrElse clm.ExtendedProperties.Contains("HasDefault")).ToString.ToLower, xmlNodeFld.SelectSingleNode("Ins"), Nothing, Nothing, "")

                    xmlNodeInsUpdHandlingOptions = CreateXmlElementWithValue(xmlDocImpDfn, "IfDBNull", "", xmlNodeFld.SelectSingleNode("Ins"), Nothing, Nothing, "")
                    ' The IfDBNull fallback mode is Funct only for columns with the HasDefault
                    ' property; otherwise it is left empty.
                    CreateXmlElementWithValue(xmlDocImpDfn, "DataMode", IIf(clm.ExtendedProperties.Contains("HasDefault"), clsEnums.EnumValToNumString(clsDataImport.FldDataModeEnum.Funct), ""), xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")
                    CreateXmlElementWithValue(xmlDocImpDfn, "DataModeVal", "", xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")

                    CreateXmlElementWithValue(xmlDocImpDfn, "NewDataRule", "", xmlNodeFld.SelectSingleNode("Ins"), Nothing, Nothing, "")
                    CreateXmlElementWithValue(xmlDocImpDfn, "ExistDataRule", "", xmlNodeFld.SelectSingleNode("Ins"), Nothing, Nothing, "")


                    'Update
                    xmlNodeInsUpdHandlingOptions = CreateXmlElementWithValue(xmlDocImpDfn, "Upd", "", xmlNodeFld, Nothing, Nothing, "")
                    CreateXmlCommentWithValue(xmlDocImpDfn, "DataMode: " + _strFldDataModeEnumInfo, xmlNodeInsUpdHandlingOptions, Nothing, Nothing)
                    xmlNodeInsUpdHandlingOptions = CreateXmlElementWithValue(xmlDocImpDfn, "DataMode", "", xmlNodeFld.SelectSingleNode("Upd"), Nothing, Nothing, "")

                    ' Reads back the DTransContextID just written. A key field with a context gets
                    ' DTransValOrOriginal, a non-key field with a context gets DTransVal, and
                    ' fields without a context keep OrigVal.
                    If xmlNodeFld.SelectSingleNode("DTransContextID").InnerText <> "0" Then
                        If blnFldIsPrimKeyFld = True Then
                            xmlNodeInsUpdHandlingOptions.InnerText = clsEnums.EnumValToNumString(clsDataImport.FldDataModeEnum.DTransValOrOriginal)
                        Else
                            xmlNodeInsUpdHandlingOptions.InnerText = clsEnums.EnumValToNumString(clsDataImport.FldDataModeEnum.DTransVal)
                        End If
                    Else
                        xmlNodeInsUpdHandlingOptions.InnerText = clsEnums.EnumValToNumString(clsDataImport.FldDataModeEnum.OrigVal)
                    End If
                    CreateXmlCommentWithValue(xmlDocImpDfn, "DataModeVal: FixerWertXY123 | NextInt(+/-X) | System.DateTime.Now() | System.DateTime.Today() | System.Guid.NewGuid() | System.DBNull.Value() | $EVAL:", xmlNodeFld.SelectSingleNode("Upd"), Nothing, Nothing)
                    CreateXmlElementWithValue(xmlDocImpDfn, "DataModeVal", "", xmlNodeFld.SelectSingleNode("Upd"), Nothing, Nothing, "")

                    CreateXmlElementWithValue(xmlDocImpDfn, "MayBeDBNull", (clm.AllowDBNull = True OrElse clm.ExtendedProperties.Contains("HasDefault")).ToString.ToLower, xmlNodeFld.SelectSingleNode("Upd"), Nothing, Nothing, "")

                    xmlNodeInsUpdHandlingOptions = CreateXmlElementWithValue(xmlDocImpDfn, "IfDBNull", "", xmlNodeFld.SelectSingleNode("Upd"), Nothing, Nothing, "")
                    ' On update, the IfDBNull fallback is DTransValOrOriginal for every field,
                    ' unlike the insert branch.
                    CreateXmlElementWithValue(xmlDocImpDfn, "DataMode", clsEnums.EnumValToNumString(clsDataImport.FldDataModeEnum.DTransValOrOriginal), xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")
                    CreateXmlElementWithValue(xmlDocImpDfn, "DataModeVal", "", xmlNodeInsUpdHandlingOptions, Nothing, Nothing, "")

                    CreateXmlElementWithValue(xmlDocImpDfn, "NewDataRule", "", xmlNodeFld.SelectSingleNode("Upd"), Nothing, Nothing, "")
                    CreateXmlElementWithValue(xmlDocImpDfn, "ExistDataRule", "", xmlNodeFld.SelectSingleNode("Upd"), Nothing, Nothing, "")


                Next
            End If

            ' Appending at the end means the Tbl order follows the call order.
            ' CreateAllTableNamesList and the processing-order computation rely on that order.
            xmlNodeInsUpdHandling.AppendChild(xmlNodeTbl)

            ' Separator comment for readability, for example "~~~~~~~~~~Zub~~~~~~~~~~" for table
            ' Zub.
            strValHelp = "~~~~~~~~~~" + strTblName + "~~~~~~~~~~"
            CreateXmlCommentWithValue(xmlDocImpDfn, strValHelp, Nothing, xmlNodeTbl, Nothing)
            Return xmlNodeTbl
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' For each Tbl, adds a Rel entry for every child relation whose child table also has a Tbl
    ''' node; relations to tables outside the template are skipped. A forced rule ≥ 0 replaces the
    ''' database rule. The default -1 keeps UPDATE_RULE or DELETE_RULE from the relation row.
    ''' </summary>
    Private Sub CreateAllRelationInfos(ByVal xmlDoc As XmlDocument, ByVal dtRelations As DataTable, Optional ByVal intForceThisUpdateRule As Rule = -1, Optional ByVal intForceThisDeleteRule As Rule = -1)
        Dim strTblName, strFKTableName As String

        Try
            Dim xmlNodeTbl, xmlNodeChildTbl, xmlNodeChildTblRelations, xmlNodeRelationNode As XmlElement
            For Each xmlNodeTbl In xmlDoc.DocumentElement.SelectNodes("InsUpdHandling/Tbl")
                strTblName = xmlNodeTbl.SelectSingleNode("TblName").InnerText
                System.Diagnostics.Debug.Print("Table: " + strTblName)

                xmlNodeChildTblRelations = xmlNodeTbl.SelectSingleNode("ChildTblRelations")
                ' Returns the relations in which strTblName is the referenced (parent) table, so
                ' FK_TABLE_NAME names the child.
                Dim dtChildTblRelations As DataTable = clsDBStructureInfo.GetTblChildTblRelationsTbl(strTblName, dtRelations, "")

                For Each rowRelation In dtChildTblRelations.Rows
                    strFKTableName = rowRelation("FK_TABLE_NAME").ToString
                    System.Diagnostics.Debug.Print("ChildTable: " + rowRelation("FK_TABLE_NAME").ToString + "." + rowRelation("FK_COLUMN_NAME").ToString)
                    xmlNodeChildTbl = GetTblNode(xmlDoc, strFKTableName)
                    If xmlNodeChildTbl IsNot Nothing Then
                        xmlNodeRelationNode = CreateXmlElementWithValue(XmlDocImpDfn, "Rel", "", xmlNodeChildTblRelations, Nothing, Nothing, "")
                        CreateXmlElementWithValue(XmlDocImpDfn, "ChildTblName", strFKTableName, xmlNodeRelationNode, Nothing, Nothing, "")
                        CreateXmlElementWithValue(XmlDocImpDfn, "ChildFldName", rowRelation("FK_COLUMN_NAME").ToString, xmlNodeRelationNode, Nothing, Nothing, "")
                        Dim intForceThisRuleHelp As Integer
                        ' Example: CreateImportDfnTemplate passes Rule.Cascade, so every
                        ' RelRuleOnUpd is 1, while RelRuleOnDel comes from the row's DELETE_RULE.
                        If intForceThisUpdateRule >= 0 Then
                            intForceThisRuleHelp = intForceThisUpdateRule
                        Else
                            intForceThisRuleHelp = rowRelation("UPDATE_RULE")
                        End If
                        CreateXmlElementWithValue(XmlDocImpDfn, "RelRuleOnUpd", intForceThisRuleHelp, xmlNodeRelationNode, Nothing, Nothing, "")

                        If intForceThisDeleteRule >= 0 Then
                            intForceThisRuleHelp = intForceThisDeleteRule
                        Else
                            intForceThisRuleHelp = rowRelation("DELETE_RULE")
                        End If
                        CreateXmlElementWithValue(XmlDocImpDfn, "RelRuleOnDel", intForceThisRuleHelp, xmlNodeRelationNode, Nothing, Nothing, "")
                    End If
                Next
            Next
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Tbl whose TblName matches exactly, or Nothing when there is none or when an
    ''' exception was shown.
    ''' </summary>
    Public Function GetTblNode(ByVal xmlDoc As XmlDocument, ByVal strTblName As String) As XmlElement
        Try
            Dim xmlNodeTbl As XmlElement
            xmlNodeTbl = xmlDoc.DocumentElement.SelectSingleNode("InsUpdHandling/Tbl[TblName='" + strTblName + "']")
            Return xmlNodeTbl
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a string, not a number. It gives the ContextID when exactly one row matches the
    ''' table and field, and "0" when none matches and the field is not a usable foreign key.
    ''' Several matches give "???" plus the IDs, and an exception gives "$ERROR$". A foreign-key
    ''' field with no own row inherits its parent field's context.
    ''' </summary>
    Public Shared Function GetTblFldDTransContextIDFromDTrans(ByVal dtDTransContextDfn As DataTable, _
                                                              ByVal dtRelations As DataTable, _
                                                              ByVal strTblName As String, _
                                                              ByVal strFldName As String, _
                                    Optional ByVal intRecursLevel As Integer = 0) As String
        Try
            Dim rowsDTrans As DataRow() = dtDTransContextDfn.Select("IntTblName=" + clsDataSQLTools.CreateSQLText(strTblName, "NULL") + " AND IntFldName=" + clsDataSQLTools.CreateSQLText(strFldName, "NULL"))
            If rowsDTrans.Length = 1 Then
                Dim intContextIDHelp As Integer = rowsDTrans(0).Item("ContextID")
                If intContextIDHelp < -100000 Then
                    intContextIDHelp = rowsDTrans(0).Item("ContextID")
                End If
                Return intContextIDHelp.ToString
            ElseIf rowsDTrans.Length = 0 Then
                'evtl. ist es ja ein Lookup-Text Feld / ParentTable / Fremdschlüssel?
                Dim strParentTblName, strParentFldName As String
                strParentTblName = Nothing
                strParentFldName = Nothing
                ' A result of 1 means the field is a foreign key and its parent table and field
                ' were found, so the parent can be checked for its own context row.
                If clsDBStructureInfo.GetTblFldParentRelation(strTblName, strFldName, dtRelations, strParentTblName, strParentFldName, Rule.None, Rule.None) = 1 Then
                    'it is a FK-field and the parent table and parent FK-field is found
                    'check if there exists an dtransContext for the parent table / FK-field
                    'only recurs 1 level
                    If intRecursLevel = 0 Then
                        ' Example: Child.ParentID with no row of its own, referencing Parent.ID
                        ' whose row has ContextID 2, returns "2".
                        Return GetTblFldDTransContextIDFromDTrans(dtDTransContextDfn, dtRelations, strParentTblName, strParentFldName, intRecursLevel + 1)
                    Else
                        Return "0"
                    End If
                Else
                    'it's no FK field with an appropriate ParentTable/Field-Relation
                    Return "0"
                End If
            Else
                'any Problem?
                Dim str As String = ""
                ' The IDs are collected with " | " separators and the trailing separator is cut.
                ' The "???" prefix is what SetDTransContextID_SBAuftrExport searches for with
                ' starts-with.
                For Each row As DataRow In rowsDTrans
                    str += row("ContextID").ToString + " | "
                Next
                str = clsString.CutString(str, " | ", TeldaRix.clsEnums.CutStringLeftRightEnum.RightOhneCutString, True, False, -1, 0)
                Return "??? " + str
            End If
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' Builds a detached DTransContextSettings element with one Context per DTransContextDfn row;
    ''' the caller appends it. Each lookup table is read through the class field _cnn, so Cnn must
    ''' be set. A failure for one table shows a message box and skips only that context's display
    ''' expressions; the loop continues.
    ''' </summary>
    Public Function CreateDTransContextElement(ByVal dtDTransContextDfn As DataTable, ByRef xmlDocImpDfn As XmlDocument) As XmlElement
        Dim xmlNodeParent As XmlElement = Nothing
        Dim xmlNodeContext As XmlElement = Nothing
        Dim xmlNode As XmlElement = Nothing
        Dim strValHelp As String = ""
        Try
            xmlNodeParent = CreateXmlElementWithValue(xmlDocImpDfn, "DTransContextSettings", "", Nothing, Nothing, Nothing, "")

            For Each row As DataRow In dtDTransContextDfn.Rows
                xmlNodeContext = CreateXmlElementWithValue(xmlDocImpDfn, "Context", "", xmlNodeParent, Nothing, Nothing, "")
                xmlNode = CreateXmlElementWithValue(xmlDocImpDfn, "ContextID", CStr(row("ContextID")), xmlNodeContext, Nothing, Nothing, "")
                xmlNode = CreateXmlElementWithValue(xmlDocImpDfn, "ContextName", CStr(row("IntTblName") & "." & row("IntFldName")), xmlNodeContext, Nothing, Nothing, "")
                xmlNode = CreateXmlElementWithValue(xmlDocImpDfn, "LookupTblName", CStr(row("IntTblName")), xmlNodeContext, Nothing, Nothing, "")
                xmlNode = CreateXmlElementWithValue(xmlDocImpDfn, "LookupTblPrimKeyFldName", CStr(row("IntFldName")), xmlNodeContext, Nothing, Nothing, "")

                ' Created empty and filled inside the inner Try. If reading the lookup table
                ' fails, it stays empty.
                xmlNode = CreateXmlElementWithValue(xmlDocImpDfn, "LookupTblHumanDisplaySelect", "", xmlNodeContext, Nothing, Nothing, "")

                Try
                    Dim strDisplayFldName As String = ""
                    Dim SelStr As String = ""
                    Dim dt_Lookup As DataTable = GetDataTable(_cnn, CStr(row("IntTblName")), "", "", "", Nothing, Nothing, Nothing, False, False, True, Nothing, False, False)
                    ' The display column is chosen in three passes. First, the first column whose
                    ' name contains "Name" or "Bez". Then, the first String column. Finally,
                    ' column 1. Example: columns (ID Int32, Code String, FullName String) pick
                    ' FullName in the first pass.
                    If dt_Lookup.Columns.Count >= 2 Then
                        'search for column name with name like 'Name' (company etc.
                        For Each col As DataColumn In dt_Lookup.Columns
                            strDisplayFldName = col.ColumnName
                            If strDisplayFldName Like "*Name*" Or strDisplayFldName Like "*Bez*" Then
                                Exit For
                            Else
                                strDisplayFldName = ""
                            End If
                        Next
                        If String.IsNullOrEmpty(strDisplayFldName) = True Then
                            'second try: any string field will be classed
                            For Each col As DataColumn In dt_Lookup.Columns
                                If Type.GetTypeCode(col.DataType) = TypeCode.String Then
                                    strDisplayFldName = col.ColumnName
                                    Exit For
                                Else
                                    strDisplayFldName = ""
                                End If
                            Next
                        End If
                        If String.IsNullOrEmpty(strDisplayFldName) = True Then
                            'last try: the table may have only the primkey and the displayval field > take the 2nd fld
                            strDisplayFldName = dt_Lookup.Columns(1).ColumnName
                        End If
                        ' Example: display field FullName with key ID gives ([FullName] + '  (ID:'
                        ' + Format([ID],'0') + ')'). The query below then becomes "SELECT ID,
                        ' (...) AS Bezeichnung FROM <table>".
                        SelStr = "([" + strDisplayFldName + "] + '  (ID:' + Format([" & row("IntFldName") & "],'0') + ')')"
                    Else
                        'OK, only the field - take it completly
                        strDisplayFldName = dt_Lookup.Columns(0).ColumnName
                        SelStr = "(" + "[" + strDisplayFldName + "])"
                    End If

                    xmlNode.InnerText = "SELECT " & row("IntFldName") & ", " & SelStr & _
                        " AS Bezeichnung" & " FROM " & row("IntTblName")

                    ' The external and internal display expressions are both set to the same
                    ' bracketed column name.
                    xmlNode = CreateXmlElementWithValue(xmlDocImpDfn, "ExtValHumanDisplayFldExpression", "[" + strDisplayFldName + "]", xmlNodeContext, Nothing, Nothing, "")
                    xmlNode = CreateXmlElementWithValue(xmlDocImpDfn, "IntValHumanDisplayFldExpression", "[" + strDisplayFldName + "]", xmlNodeContext, Nothing, Nothing, "")
                Catch
                    MsgBox("Problem mit Tabelle " & row("IntTblName"))
                End Try

                CreateXmlCommentWithValue(xmlDocImpDfn, _
                                     "Sollen fehlende Mapping-Einträge im DTransVal-Dialog angezeigt werden (z.B. neuer Patient-GP)? (true/false)", _
                                                                  xmlNodeContext, Nothing, Nothing)

                ' Boolean.ToString writes "True" or "False" with capitals, unlike the lowercased
                ' booleans elsewhere in the template. Contexts on primary tables get False; all
                ' others get True.
                strValHelp = IIf(_PrimaryTableList.Contains(CStr(row("IntTblName"))) = True, False.ToString(), True.ToString())
                xmlNode = CreateXmlElementWithValue(xmlDocImpDfn, "ShowInMissingDTransValDlg", strValHelp, xmlNodeContext, Nothing, Nothing, "")
            Next
            Return xmlNodeParent
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds Fld elements whose DTransContextID starts with "???", the marker for several matching
    ''' context rows. For a fixed set of table and field names it overwrites that value with 2 or 3;
    ''' any other match is left as it is. The document is then saved back to the file it was loaded
    ''' from.
    ''' </summary>
    Public Shared Sub SetDTransContextID_SBAuftrExport(ByVal xmlDocImpDfn As XmlDocument)
        Dim strTblName As String = ""
        Dim strFldName As String = ""
        Dim xmlNodeFld As XmlElement
        Dim xmlNodeList As XmlNodeList
        xmlNodeList = xmlDocImpDfn.DocumentElement.SelectNodes("InsUpdHandling/Tbl/FldList/Fld[starts-with(DTransContextID,'???')]")
        For Each xmlNodeFld In xmlNodeList
            strFldName = xmlNodeFld.SelectSingleNode("FldName").InnerText
            ' The Fld sits inside FldList, which sits inside Tbl, so two ParentNode steps reach
            ' the Tbl holding TblName.
            strTblName = CType(xmlNodeFld.ParentNode.ParentNode, XmlElement).SelectSingleNode("TblName").InnerText
            Select Case strTblName
                Case "Lab"
                    Select Case strFldName
                        Case "Patient"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case Else
                    End Select
                Case "Zub"
                    Select Case strFldName
                        Case "Patient"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case "Verordner"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case "AuftrGeb"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case "LohnAuftrGeb"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case "LohnHerst"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case "PDID"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case "PKID"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case "AuftrVerm"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case Else
                    End Select
                Case "ZubDet"
                    Select Case strFldName
                        Case "STHerstPref"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case "ApplB"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(3)
                        Case "HerstApo"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case "HerstAssi"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case Else
                    End Select
                Case "ZubDetArtB"
                    Select Case strFldName
                        Case "ArtBID"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(3)
                        Case Else
                    End Select
                Case "ArtAbvDet"
                    Select Case strFldName
                        Case "ArtAnbietGPID"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case Else
                    End Select
                Case "ZubArtDoku"
                    Select Case strFldName
                        Case "GPEig"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case Else
                    End Select
                Case "GPPat"
                    Select Case strFldName
                        Case "GPID"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case "KrKaID"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case "HausArzt"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case Else
                    End Select
                Case "PatDiag"
                    Select Case strFldName
                        Case "PatGPID"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case "DiagVon"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case Else
                    End Select
                Case "GPKrKa"
                    Select Case strFldName
                        Case "GPID"
                            xmlNodeFld.SelectSingleNode("DTransContextID").InnerText = clsEnums.EnumValToNumString(2)
                        Case Else
                    End Select
                Case Else
            End Select
        Next

        ' BaseURI is empty for a document built in memory, such as one from
        ' CreateImportDfnTemplate, so only a document loaded from a file is written back, to its
        ' local path.
        If Not String.IsNullOrEmpty(xmlDocImpDfn.BaseURI) Then
            xmlDocImpDfn.Save(New Uri(xmlDocImpDfn.BaseURI).LocalPath)
        End If
    End Sub

End Class
