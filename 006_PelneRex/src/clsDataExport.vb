' Builds export DataSets from a relational source database according to an XML export definition,
' and offers helpers that edit that definition file or save a finished DataSet as XML, CSV or
' Excel files. RunExport walks each active Export node, opens its source connection and calls
' CreateExportDataSet, which runs the active Proc steps in document order: initial table, child
' tables, parent tables, isolated selects. The steps share the current Export node, connection,
' relation table and target DataSet through fields, so every XPath helper depends on RunExport
' having set the node first. After the steps, flagged tables are dropped, relations and
' constraints added, and management, reverse-mapping and pseudo tables appended.
Imports System.Xml
Imports TeldaRix
Imports TeldaRix.clsDBStructureInfo
Imports TeldaRix.clsDataSQLTools
Imports TeldaRix.clsEnums
Imports TeldaRix.clsMisc
Imports PelneRexEnums

''' <summary>
''' One instance keeps the state of the export being built in fields that RunExport overwrites for
''' each Export node, so two exports running at the same time on one instance would overwrite each
''' other's connection, node and DataSet.
''' </summary>
Public Class clsDataExport
#Region "Declarations"
    Private _cnnExpDB As Common.DbConnection                                                        ' Connection zur Exp-DB

    ''' <summary>
    ''' RunExport adds one DataSet per active Export node to this list and returns the list object
    ''' itself; the shown code never removes entries from it.
    ''' </summary>
    Private _ds_ret_List As New List(Of DataSet)                                                    ' die DS beinhalten alle Daten die selektiert werden
    Private _ds_ret As DataSet                                                                      ' der DS beinhaltet alle Daten die selektiert werden
    ''' <summary>
    ''' Relation table read from the source database; the code uses its PK_TABLE_NAME,
    ''' PK_COLUMN_NAME, FK_TABLE_NAME, FK_COLUMN_NAME, UPDATE_RULE and DELETE_RULE columns to find
    ''' parents, children and primary keys, and to build the DataSet relations.
    ''' </summary>
    Private _dt_DBRel As DataTable
    ''' <summary>
    ''' Base query for the value-mapping table; GetDTransValRecordsForExportTable adds ExtSysID,
    ''' ContextID and IntID criteria to it, and its column list also fixes the structure of the
    ''' reverse-mapping table that goes into the export.
    ''' </summary>
    Private Const conDTransValSELECT As String = "SELECT [DTValID], [ExtApplID], [ExtSysID], [ContextID], [ExtID], [ExtName], [IntID], [IntName] FROM DTransVal"

    Private _ExpDfnXml As String = ""                                                               ' XML-Config für den Export
    Private _ExpDfnXmlDoc As New XmlDocument                                                        ' XML-Config für den Export als XmlDocument
    ''' <summary>
    ''' Set for each Export node in RunExport; GetTblInfoNode, GetProcNodeList,
    ''' GetParentTblExpExclusionList and the other XPath helpers query relative to it, so they can
    ''' only run after RunExport has assigned it.
    ''' </summary>
    Private _ExpNode As XmlNode = Nothing                                                           ' XmlNode der die kompletten Sync-Infos enthält
    Private _DBSysID As TeldaRix.clsDataSQLTools.DBSysEnum = 0                                    ' SQL-DB-Typ
    Private _DBNameOrPath As String = ""                                                            ' Name bzw. Pfad der DB
    Private _InitTblName As String = ""                                                             ' Name des Tabelle wo die initialen Datensätze enthalten sind
    Private _InitTblExpSQLCrit As String = ""                                                       ' SQL-Kriterium für die Selektion der Ursprungsdaten in der Exp. Tabelle
    Private _TblNameList As List(Of String)                                                         ' Liste der selektierten Tabellen

    Private _dtRelationsInfo As DataTable = Nothing

    ''' <summary>
    ''' Computed in CreateExportDataSet from the relation info; FillAllParentTablesForRefInt
    ''' reverses this list in place, so its order isn't fixed after that call.
    ''' </summary>
    Private _DataInsertOrderTblNameList As List(Of String)
    ''' <summary>
    ''' Character threshold at which a comma-separated key list for an IN criterion is closed and a
    ''' new block begins; the check runs after a value is appended, so a block can be longer than
    ''' this by one value.
    ''' </summary>
    Private _KeyValueSqlCritInListMaxLen As Integer = 500                                           ' Max. Länge des Strings

    Private _ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture ' Culture.Info (Kommas, Punkte etc)
    ''' <summary>
    ''' Marker text read from Settings/DBNullValueKeyString; an ExpValue that equals it, ignoring
    ''' case, writes DBNull instead of a converted value.
    ''' </summary>
    Private _DBNullValueKeyString As String                                                         ' DBNull-Value-Key
    ''' <summary>
    ''' Column names that ApplyGlobalFldRemoveList strips from every table passing through
    ''' ApplyFldExpValAndRemoveColumns; refilled for each Export node by LoadGlobalFldRemoveList.
    ''' </summary>
    Private _GlobalFldRemoveList As New List(Of String)

    Private _ReverseMappingAddMode As ReverseMappingAddModeEnum = ReverseMappingAddModeEnum.DontAdd ' gibt an wie und ob die DTransVal-Records für den Export erstellt werden sollen
    Private _ReverseMappingTblNameList As List(Of String)                                           ' Liste mit den zu berücksichtigten Exportfeldern für das Reverse Mapping (Records der DTransVal-Tabelle werden für alle in der Liste selektiert)
    Private _ReceiverExtSysID As Integer                                                            ' speichert die eigene ExtSysID aus dem Management-Record (wird beim Export zum Sender-System - hier zum Empfänger im Reverse Mapping Vorgang)
    Private _ReceiverExtApplID As Integer                                                           ' speichert die eigenn ExtApplID aus dem Management-Record (wird beim Export zum Empfängersystem)
    ''' <summary>
    ''' Collects the mapping rows for the reverse mapping; it stays Nothing when the mode is DontAdd
    ''' or the receiver system ID is 0, and then CreateExportDataSet adds no DTransVal table.
    ''' </summary>
    Private _dtDTransValReverseMapping As DataTable = Nothing
    ''' <summary>
    ''' Set by CreateMgmtInfoTbl; CreateExportDataSet reads the receiver IDs from it afterwards, so
    ''' the management table must be created before the reverse mapping runs.
    ''' </summary>
    Private _MgmtInfoNode As XmlNode
#End Region                                                                                        ' Declarations

#Region "Properties"
    Public Property ExpDfnXml() As String
        Get
            Return _ExpDfnXml
        End Get
        Set(ByVal value As String)
            ' Assigning the text reparses it into _ExpDfnXmlDoc right away; a parse failure is
            ' only reported through the error handler and not raised to the caller.
            _ExpDfnXml = value
            InitExpDfnXml()
        End Set
    End Property

    Public Property ExpDfnXmlDoc() As XmlDocument
        Get
            Return _ExpDfnXmlDoc
        End Get
        Set(ByVal value As XmlDocument)
            _ExpDfnXmlDoc = value
            ' Only the text copy is synchronized here; the passed document is used as it is,
            ' without reparsing, and RunExport reads from the document.
            _ExpDfnXml = _ExpDfnXmlDoc.OuterXml
        End Set
    End Property
#End Region                                                                                        ' Properties

#Region "Public Methods"
    ''' <summary>
    ''' Writes strCrit as the DataSourceDfn text of the AddInitTable Proc inside the Export whose
    ''' ExpID equals intExpID, then saves the file in place. With strForTblName the Proc must also
    ''' carry that TblName; without it the first AddInitTable Proc is taken. ProcType must be the
    ''' literal text AddInitTable here, although the export itself would also accept a number. A
    ''' missing file, Export or Proc raises inside the Try, is stored by the error handler and
    ''' yields False.
    ''' </summary>
    Public Shared Function SetExpDfnFileInitTblCrit(ByVal strExpDfnFileFullPath As String, ByVal strCrit As String, Optional ByVal intExpID As Integer = 1, Optional ByVal strForTblName As String = "") As Boolean
        Try
            Dim xnd As New XmlDocument
            xnd.Load(strExpDfnFileFullPath)
            Dim xelExp As XmlElement = xnd.DocumentElement.SelectSingleNode("Export[ExpID='" & intExpID.ToString & "']")
            Dim strXNPath As String = "ProcessList/Proc[ProcType='" & "AddInitTable" & "']/DataSourceDfn"
            If Not String.IsNullOrEmpty(strForTblName) Then
                strXNPath = "ProcessList/Proc[ProcType='" & "AddInitTable" & "' and TblName='" & strForTblName & "']/DataSourceDfn"
            End If
            Dim xel As XmlElement = xelExp.SelectSingleNode(strXNPath)
            xel.InnerText = strCrit
            xnd.Save(strExpDfnFileFullPath)
            Return True
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Read counterpart of SetExpDfnFileInitTblCrit with the same Export and Proc lookup; any
    ''' missing node or file yields Nothing instead of a criterion.
    ''' </summary>
    Public Shared Function GetExpDfnFileInitTblCrit(ByVal strExpDfnFileFullPath As String, Optional ByVal intExpID As Integer = 1, Optional ByVal strForTblName As String = "") As String
        Try
            Dim strCrit As String = ""
            Dim xnd As New XmlDocument
            xnd.Load(strExpDfnFileFullPath)
            Dim xelExp As XmlElement = xnd.DocumentElement.SelectSingleNode("Export[ExpID='" & intExpID.ToString & "']")
            Dim strXNPath As String = "ProcessList/Proc[ProcType='" & "AddInitTable" & "']/DataSourceDfn"
            If Not String.IsNullOrEmpty(strForTblName) Then
                strXNPath = "ProcessList/Proc[ProcType='" & "AddInitTable" & "' and TblName='" & strForTblName & "']/DataSourceDfn"
            End If
            Dim xel As XmlElement = xelExp.SelectSingleNode(strXNPath)
            strCrit = xel.InnerText
            Return strCrit
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads SrcDB/DBSysID of the chosen Export and converts the parsed integer to the enum; a
    ''' missing node or non-numeric text ends in the catch and yields 0.
    ''' </summary>
    Public Shared Function GetExpDfnFileDBSysID(ByVal strExpDfnFileFullPath As String, Optional ByVal intExpID As Integer = 1) As TeldaRix.clsDataSQLTools.DBSysEnum
        Try
            Dim strDBSysID As String = ""
            Dim xnd As New XmlDocument
            xnd.Load(strExpDfnFileFullPath)
            Dim xelExp As XmlElement = xnd.DocumentElement.SelectSingleNode("Export[ExpID='" & intExpID.ToString & "']")
            Dim strXNPath As String = "SrcDB/DBSysID"
            Return Integer.Parse(xelExp.SelectSingleNode(strXNPath).InnerText)
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return 0
        End Try
    End Function

    Public Shared Function SetExpDfnFileSrcDB(ByVal strExpDfnFileFullPath As String, ByVal strDBServerAddress As String, ByVal strDBNameOrPath As String, ByVal strUsrName As String, ByVal strUsrPwd As String, ByVal intDBSysID As TeldaRix.clsDataSQLTools.DBSysEnum, Optional ByVal intExpID As Integer = 1) As Boolean
        Try
            Dim xnd As New XmlDocument
            xnd.Load(strExpDfnFileFullPath)
            Dim xelExp As XmlElement = xnd.DocumentElement.SelectSingleNode("Export[ExpID='" & intExpID.ToString & "']")
            Dim xel As XmlElement = xelExp.SelectSingleNode("SrcDB")
            ' The enum is written with the "D" format, i.e. as its number, which is the form
            ' GetExpDfnFileDBSysID and RunExport parse back with Integer.Parse.
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "DBSysID", intDBSysID.ToString("D"))
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "DBServerAddress", strDBServerAddress)
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "DBNameOrPath", strDBNameOrPath)
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "UsrName", strUsrName)
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "UsrPwd", strUsrPwd)

            xnd.Save(strExpDfnFileFullPath)
            Return True
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return False
        End Try
    End Function

    Public Shared Function SetExpDfnFileMgmtInfoSenderExtSysID(ByVal strExpDfnFileFullPath As String, ByVal intSenderExtSysID As Integer, Optional ByVal intExpID As Integer = 1) As Boolean
        Try
            Dim xnd As New XmlDocument
            xnd.Load(strExpDfnFileFullPath)
            Dim xelExp As XmlElement = xnd.DocumentElement.SelectSingleNode("Export[ExpID='" & intExpID.ToString & "']")
            Dim xel As XmlElement = xelExp.SelectSingleNode("MgmtInfo")
            ' An Export without a MgmtInfo element is left untouched and the file isn't saved.
            If xel Is Nothing Then
                Return False
            End If
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "Values/SenderExtSysID", intSenderExtSysID.ToString)

            xnd.Save(strExpDfnFileFullPath)
            Return True
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills MgmtInfo/Values of the chosen Export and saves the file; returns False without saving
    ''' when MgmtInfo is missing. The defaults for ExportID and ExportDate are $EVAL tokens stored
    ''' as plain text, which CreateMgmtInfoTbl resolves only when an export runs, so every export
    ''' gets a fresh GUID and time stamp instead of the values of the moment this file was written.
    ''' </summary>
    Public Shared Function SetExpDfnFileMgmtInfo(ByVal strExpDfnFileFullPath As String, ByVal intSenderExtApplID As Integer, ByVal intSenderExtSysID As Integer, ByVal intReceiverExtApplID As Integer, ByVal intReceiverExtSysID As Integer, ByVal strVersionNo As String, ByVal strTheme As String, Optional ByVal strExportID As String = "$EVAL:System.Guid.NewGuid()", Optional ByVal strExportDate As String = "$EVAL:System.DateTime.Now()", Optional ByVal intImportStatID As clsDataImport.ImportStatEnum = clsDataImport.ImportStatEnum.ToBeImported, Optional ByVal intExpID As Integer = 1) As Boolean
        Try
            Dim xnd As New XmlDocument
            xnd.Load(strExpDfnFileFullPath)
            Dim xelExp As XmlElement = xnd.DocumentElement.SelectSingleNode("Export[ExpID='" & intExpID.ToString & "']")
            Dim xel As XmlElement = xelExp.SelectSingleNode("MgmtInfo")
            If xel Is Nothing Then
                Return False
            End If
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "Values/VersionNo", strVersionNo)
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "Values/ExportID", strExportID)
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "Values/ExportDate", strExportDate)
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "Values/Theme", strTheme)
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "Values/ImportStatID", intImportStatID.ToString("D"))

            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "Values/SenderExtApplID", intSenderExtApplID.ToString)
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "Values/SenderExtSysID", intSenderExtSysID.ToString)
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "Values/ReceiverExtApplID", intReceiverExtApplID.ToString)
            TeldaRix.clsXML.SetChildElementInnerTextValue(xel, "Values/ReceiverExtSysID", intReceiverExtSysID.ToString)

            xnd.Save(strExpDfnFileFullPath)
            Return True
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the definition file and returns its outer XML; with blnSetExpDfnXml the text also goes
    ''' through the ExpDfnXml property, which parses it into the document RunExport reads. Returns
    ''' Nothing on any load failure.
    ''' </summary>
    Public Function LoadExpDfnXml(ByVal strExpDfnXmlFullPath As String, Optional ByVal blnSetExpDfnXml As Boolean = True) As String
        Dim xml_doc As New XmlDocument
        Dim strXml As String = ""
        Try
            xml_doc.Load(strExpDfnXmlFullPath)
            strXml = xml_doc.OuterXml
            If blnSetExpDfnXml Then
                Me.ExpDfnXml = strXml
            End If
            Return xml_doc.OuterXml
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return Nothing
        End Try
    End Function

    Public Function CheckLic() As Boolean
        'Geprüft wird nur auf die Produktnummer 21 (IXLARO-Universal-DB-Export)
        Dim strLicErrMsg As String = ""
        ' The license check returns its message through strLicErrMsg; the message box below shows
        ' that text whenever it is set, whether the license turned out valid or not.
        Dim blnLicInvalid As Boolean = Not ValdeLin.clsLic.ValidLicExists("IXLARO-Universal-DB-Export", "", "$AutoDetect$", strLicErrMsg, 21, Nothing)
        If Not String.IsNullOrEmpty(strLicErrMsg) Then
            MsgBox(strLicErrMsg, MsgBoxStyle.OkOnly, "IXLARO-Lizenzinformation")
        End If
        Return Not blnLicInvalid
    End Function

    ''' <summary>
    ''' Entry point of an export run. Returns an empty list when the license check fails and Nothing
    ''' when any Export node fails to read or connect; otherwise one DataSet per active Export node,
    ''' named strDataSetName, in document order.
    ''' </summary>
    Public Function RunExport(Optional ByVal strDataSetName As String = "IXLAROExport") As List(Of DataSet)
        Dim strDBHost As String = ""
        Dim strDBUsrName As String = ""
        Dim strDBUsrPwd As String = ""
        Dim blnIntSecurity As Boolean = False
        Try
            ' Ablauffähigkeit prüfen
            If Not CheckLic() Then
                Return New List(Of DataSet)
            End If

            _ci = System.Globalization.CultureInfo.InvariantCulture
            ' Export nodes count as active with Active=1 or IsActive='true'; XPath compares text
            ' case-sensitively, so only the lower-case form of the text flag is matched.
            Dim strActiveXNFilter As String = "Export[Active=1 or IsActive='true']"
            For Each xnExp As XmlNode In _ExpDfnXmlDoc.DocumentElement.SelectNodes(strActiveXNFilter)
                _ExpNode = xnExp
                ' SrcDB must supply DBSysID, DBNameOrPath, DBServerAddress, UsrName and UsrPwd; a
                ' missing element raises here and ends the whole run through the outer catch.
                _DBSysID = Integer.Parse(_ExpNode.SelectSingleNode("SrcDB/DBSysID").InnerText)
                _DBNameOrPath = _ExpNode.SelectSingleNode("SrcDB/DBNameOrPath").InnerText
                strDBHost = _ExpNode.SelectSingleNode("SrcDB/DBServerAddress").InnerText
                strDBUsrName = _ExpNode.SelectSingleNode("SrcDB/UsrName").InnerText
                ' A user name of Trusted_Connection in any letter case switches the connection
                ' string to integrated security; the password is still parsed and passed along.
                blnIntSecurity = strDBUsrName.Equals("Trusted_Connection", StringComparison.OrdinalIgnoreCase)
                ' Placeholder tokens in UsrPwd are swapped for stored passwords by ParseDBUsrPwd;
                ' any other text is used as the password itself.
                strDBUsrPwd = ParseDBUsrPwd(_ExpNode.SelectSingleNode("SrcDB/UsrPwd").InnerText)
                _cnnExpDB = CreateCnn(_DBSysID, BuildConnetionString(_DBSysID, strDBHost, _DBNameOrPath, strDBUsrName, strDBUsrPwd, blnIntSecurity))

                ' The NULL marker and the global remove list are reloaded for each Export node
                ' before any table is read, because ApplyFldExpValAndRemoveColumns uses both while
                ' the steps run.
                _DBNullValueKeyString = GetDBNullValueKeyString()
                LoadGlobalFldRemoveList()

                _ds_ret = New DataSet
                _ds_ret.DataSetName = strDataSetName
                ' An invariant Locale keeps string comparison and sorting inside the DataSet
                ' independent of the machine culture, matching the invariant culture used for
                ' value conversions.
                _ds_ret.Locale = _ci
                CreateExportDataSet()
                _ds_ret_List.Add(_ds_ret)
            Next
            Return _ds_ret_List
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return Nothing
        End Try
    End Function

    Private Sub CreateExportDataSet()
        Dim intCnnOpenRet As TeldaRix.clsDataSQLTools.CnnOpenRetEnum
        Dim dt_tmp As DataTable = Nothing
        Dim nTbl As XmlNode = Nothing
        Dim nChild As XmlNode = Nothing
        Dim nParent As XmlNode = Nothing
        Dim strTblName As String = ""
        Dim strPKFldName As String = ""
        Dim strRelTblName As String = ""
        Dim strRelFKFldName As String = ""
        Try
            ' The return value records whether this call opened the connection, so the Finally
            ' block closes it only in that case.
            intCnnOpenRet = TeldaRix.clsDataSQLTools.OpenCnn(_cnnExpDB)
            ' Relation table, relation info and insert order are loaded once per Export node;
            ' every relation-based step below and AddRelations read them through the fields.
            _dt_DBRel = TeldaRix.clsDBStructureInfo.GetDBRelationsTbl(_cnnExpDB)
            _dtRelationsInfo = TeldaRix.clsDBStructureInfo.CreateDBRelationsInfoTable(_dt_DBRel, Nothing)
            _DataInsertOrderTblNameList = TeldaRix.clsDBStructureInfo.GetDataInsertOrderTblNameList(_dtRelationsInfo, Nothing)

            ' Only Proc nodes with Active=1, in document order; later steps build on tables that
            ' earlier steps put into _ds_ret, and a table not yet there is loaded by the step
            ' itself.
            Dim nlProc As XmlNodeList = GetProcNodeList()
            Dim strActionTypeName As String = ""
            Dim ActionTypeCode As ActionTypeEnum = ActionTypeEnum.Undefined
            Dim strTblName1 As String = ""
            Dim strDataSourceDfn1 As String = ""
            Dim strAddFixCrit1 As String = ""
            For Each nProc As XmlNode In nlProc
                ' Each Proc must contain ProcType, TblName, DataSourceDfn and AddFixCrit; a
                ' missing element raises and ends the remaining steps through the catch, while the
                ' Finally block still closes the connection.
                strActionTypeName = nProc.SelectSingleNode("ProcType").InnerText.Trim
                strTblName1 = nProc.SelectSingleNode("TblName").InnerText.Trim
                strDataSourceDfn1 = nProc.SelectSingleNode("DataSourceDfn").InnerText.Trim
                strAddFixCrit1 = nProc.SelectSingleNode("AddFixCrit").InnerText.Trim
                ActionTypeCode = GetActionTypeCodeIdFromName(strActionTypeName)
                Debug.Print(strActionTypeName & "  " & strTblName1 & "  " & strDataSourceDfn1)
                Select Case ActionTypeCode
                    Case ActionTypeEnum.AddInitTable
                        ' TblName is loaded with DataSourceDfn as the SQL criterion, extended by
                        ' AddFixCrit.
                        dt_tmp = AddInitTblData(strTblName1, strDataSourceDfn1, strAddFixCrit1)
                    Case ActionTypeEnum.AddParentTables
                        ' Loads the parent rows referenced by the TblName table over all its
                        ' relations, skipping parent tables in the general or table-specific
                        ' exclusion list.
                        AddParentTblsDataOnTbl(_cnnExpDB, _ds_ret, _dt_DBRel, strTblName1, GetParentTblExpExclusionList(strTblName1))
                    Case ActionTypeEnum.AddChildTable
                        ' Here TblName is the parent; DataSourceDfn names the child table, or the
                        ' child table and its foreign key as Table.Field when the relation is
                        ' ambiguous.
                        strTblName = strTblName1
                        strPKFldName = GetTblPrimKeyFldName(strTblName)
                        ' Ermitteln von FK und Rel-Tbl für diese Child-Tabelle auf Basis der Parent-Tbl (==TblName-Spalte der Export-Definition)
                        '  DataSourceDfn: ist wenn die Relation nicht eindeutig ist, in der Form von 'RelTblName.FKFldName' anzugeben
                        '                 z.B.: "tblArtikelPreisListe.PreisListenID"
                        strRelTblName = strDataSourceDfn1 ' hier in dieser Reihenfolge
                        strRelFKFldName = ""
                        ' strRelTblName goes in as the ByVal expression and comes back through the
                        ' ByRef output, so afterwards it holds the bare table name:
                        ' "Child.ParentID" becomes table "Child" with field "ParentID". An
                        ' ambiguous or unknown relation skips the step.
                        If Not GetChildTblNameAndFldNameOnParentTblName(strRelTblName, strTblName, strRelTblName, strRelFKFldName) Then
                            Exit Select
                        End If
                        ' Child rows are read for the parent's primary key values already in the
                        ' DataSet; AddFixCrit restricts the child rows in SQL.
                        AddChildTblDataOnParentTblData(_cnnExpDB, _ds_ret, strTblName, strPKFldName, strRelTblName, strRelFKFldName, "", strAddFixCrit1, "")
                    Case ActionTypeEnum.AddSingleParentTable
                        ' The roles are swapped compared with AddChildTable: DataSourceDfn names
                        ' the parent table and TblName the child whose foreign key points to it.
                        strTblName = strDataSourceDfn1
                        strPKFldName = GetTblPrimKeyFldName(strTblName)
                        ' Ermitteln von FK und Rel-Tbl für diese Parent-Tabelle auf Basis der Child-Tbl (==TblName-Spalte der Export-Definition)
                        '  DataSourceDfn: ist wenn die Relation nicht eindeutig ist, in der Form von 'RelTblName.FKFldName' anzugeben
                        '                 z.B.: "tblArtikelPreisListe.PreisListenID"
                        strRelTblName = strTblName1 ' hier in dieser Reihenfolge
                        strRelFKFldName = ""
                        If Not GetChildTblNameAndFldNameOnParentTblName(strRelTblName, strTblName, strRelTblName, strRelFKFldName) Then
                            Exit Select
                        End If
                        ' Uses the exclusion list of the child table, so a parent excluded there
                        ' is not loaded.
                        AddSingleParentTblDataOnTbl(_cnnExpDB, _ds_ret, strRelTblName, strRelFKFldName, strTblName, strPKFldName, "", "", "", GetParentTblExpExclusionList(strRelTblName))
                    Case ActionTypeEnum.IsolatedSqlSelect
                        ' FldNameSelect of the TblName entry holds the complete statement; the
                        ' result takes part in no relation lookup.
                        dt_tmp = AddIsolatedSqlTblData(strTblName1, strDataSourceDfn1, strAddFixCrit1)
                    Case Else
                End Select
            Next
            ' Dropping the flagged tables only after all steps lets them serve as links for child
            ' and parent lookups while keeping them out of the result; it also runs before
            ' AddRelations, so no relation refers to them.
            FinallyRemoveTbls()

            ' True forces the Cascade update rule on every constraint, whatever the database
            ' defines.
            AddRelations(True)
            ' The management table is added only when MgmtInfo exists and its Add flag is true;
            ' its creation also sets _MgmtInfoNode for the reverse mapping below.
            Dim dtMgmtInfo As DataTable = CreateMgmtInfoTbl()
            If dtMgmtInfo IsNot Nothing Then
                _ds_ret.Tables.Add(dtMgmtInfo)
            End If

            ' Dtrans-Reverse Mapping 2.0
            GetReverseMappingMode()
            ' For AddForAllTables the list is taken from the tables present at this point, which
            ' includes the management table unless it is named MgmtInfo, and excludes the pseudo
            ' tables added afterwards.
            GetReverseMappingTblNameList()
            _ReceiverExtSysID = TeldaRix.clsXML.GetChildElementInnerTextValue(_MgmtInfoNode, "Values/ReceiverExtSysID", TypeCode.Int32, Nothing, 0, 0, , , , "$ERROR$")
            _ReceiverExtApplID = TeldaRix.clsXML.GetChildElementInnerTextValue(_MgmtInfoNode, "Values/ReceiverExtApplID", TypeCode.Int32, Nothing, 0, 0, , , , "$ERROR$")
            ' Needs the receiver IDs read just above; a receiver ExtSysID of 0 disables the
            ' reverse mapping.
            CreateReverseMappingDTransValDataTbl()
            If _dtDTransValReverseMapping IsNot Nothing Then
                _ds_ret.Tables.Add(_dtDTransValReverseMapping)
            End If
            ' PseudoTbls
            CreatePseudoTblAddList()
            ' PseudoTbls
        Catch ex As Exception
            ' An error anywhere in the chain stops the remaining work for this Export node;
            ' RunExport still adds the partly filled DataSet to its list.
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
        Finally
            TeldaRix.clsDataSQLTools.CloseCnnIfOpenedBefore(_cnnExpDB, intCnnOpenRet)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of tables removed, or -1 on error; only the three spellings true, TRUE
    ''' and True of FinallyRemoveTbl select a table, and names not in the DataSet are skipped.
    ''' </summary>
    Private Function FinallyRemoveTbls() As Integer
        Dim cnt As Integer = 0
        Try
            Dim nlFinallyRemoveTbls As XmlNodeList = _ExpNode.SelectNodes("TblInfoList/Tbl[FinallyRemoveTbl='true' or FinallyRemoveTbl='TRUE' or FinallyRemoveTbl='True']")
            For Each nTbl As XmlNode In nlFinallyRemoveTbls
                Dim strTblName As String = nTbl.SelectSingleNode("TblName").InnerText
                If _ds_ret.Tables.Contains(strTblName) Then
                    _ds_ret.Tables.Remove(strTblName)
                    cnt += 1
                End If
            Next
            Return cnt
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return -1
        End Try
    End Function

#Region "Reverse Mapping"
    ''' <summary>
    ''' Read as a number from ReverseMapping/AddMode; 0 turns the mapping off, 1 covers every
    ''' exported table, 2 only those listed under ReverseMapping/TblNameList.
    ''' </summary>
    Public Enum ReverseMappingAddModeEnum As Integer
        DontAdd = 0
        AddForAllTables = 1
        AddForTableNameList = 2
    End Enum
    Public ReadOnly Property ReverseMappingMode As ReverseMappingAddModeEnum
        Get
            Return _ReverseMappingAddMode
        End Get
    End Property

    Public ReadOnly Property ReverseMappingTblNameList As List(Of String)
        Get
            Return _ReverseMappingTblNameList
        End Get
    End Property

    ''' <summary>
    ''' Builds the DTransVal table that lets the receiving system map its keys back; it does nothing
    ''' when the mode is DontAdd or no receiver ExtSysID is known.
    ''' </summary>
    Private Sub CreateReverseMappingDTransValDataTbl()
        Try
            If _ReverseMappingAddMode = ReverseMappingAddModeEnum.DontAdd OrElse _ReceiverExtSysID = 0 Then
                _dtDTransValReverseMapping = Nothing
                Exit Sub 'zum Verlassen der Sub
            End If
            ' The loaded table is the collection table for all export tables, and its Clone is the
            ' empty template each table's lookup fills.
            _dtDTransValReverseMapping = GetDataTable(_cnnExpDB, conDTransValSELECT, , , "DTransVal", , , , True, True, True)
            For Each tblname As String In _ReverseMappingTblNameList
                ' A listed table that is not in the DataSet returns Nothing here, raises on the
                ' next line and ends the loop through the catch, leaving the rows collected so
                ' far.
                Dim dtMappingExp As DataTable = _ds_ret.Tables(tblname)
                Dim strPrimKeyFldName As String = ""
                ' The key must be a single column so its values can go into one IN list; a
                ' composite or missing primary key shows a message and skips only this table.
                If dtMappingExp.PrimaryKey.Length = 1 Then
                    strPrimKeyFldName = dtMappingExp.PrimaryKey(0).ColumnName
                Else
                    MsgBox("Für die Tabelle " & tblname & " konnte aus der Definition der DataTable nicht das Feld für den PrimKey abgeleitet werden!" & vbNewLine & "Reverse Mapping nicht möglich!!!")
                    Continue For
                End If
                Dim dtDTransValExpRec As DataTable = GetDTransValRecordsForExportTable(dtMappingExp, strPrimKeyFldName, _ReceiverExtSysID)
                ' Merge gathers the rows of all tables in one DTransVal table.
                _dtDTransValReverseMapping.Merge(dtDTransValExpRec)
            Next
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the DTransVal rows of one export table: the table's context ID is looked up from its
    ''' name, its key values are grouped into blocks, and each block becomes one query with
    ''' ExtSysID, ContextID and IntID criteria whose rows are merged into a clone of the collection
    ''' table. Returns the empty clone when the table has no context, Nothing on error.
    ''' </summary>
    Public Function GetDTransValRecordsForExportTable(ByVal dtExp As DataTable, ByVal strPrimKeyFldName As String, ByVal intReceiverExtSysID As Integer) As DataTable
        Dim sbIDValueNullDependingList As New System.Text.StringBuilder
        Dim strCrit As String = ""
        Dim DTransContextID As PelneRexEnums.clsDTrans.DTransContextEnum
        Dim dtTemp As DataTable = Nothing

        Try
            DTransContextID = clsDTrans.GetDTransContextIDFromTblName(_cnnExpDB, dtExp.TableName)
            ' Clone copies only the structure, so the result holds just the rows found for this
            ' table.
            Dim dtDTransValFill As DataTable = _dtDTransValReverseMapping.Clone
            ' The enum converts to Boolean, so only a nonzero context ID runs the lookup; context
            ' 0 leaves the result empty.
            If DTransContextID Then
                'liste mit PK- bzw. Fremdschlüsselfeld-Inhaltswerten der Exporttabelle
                Dim lst As List(Of Object()) = CreateDataTblFldValuesBlockList(dtExp, strPrimKeyFldName, True, "", 100, 500, ",")
                For Each valList As Object() In lst
                    For Each itm In valList
                        'IntID lst = Record...Keyvalue in der DTransVal-Tabelle
                        'im ExpDfn-File im Crit zusätzlich DBNullValueKeyString berücksichtigen, also bei Vorliegen von DBNull im KeyList-Build noch einen Eintrag dem IntIDListe-SbTxt hinzufügen
                        sbIDValueNullDependingList.Append(CreateSQLText(Convert.ToString(itm, _ci), "NULL")).Append(",")
                    Next
                    ' Removes the trailing comma that the loop leaves after the last value of the
                    ' block.
                    sbIDValueNullDependingList.Remove(sbIDValueNullDependingList.Length - ",".Length, ",".Length)
                    ' For receiver 7, context 3 and a block with keys 10 and 11, the criterion
                    ' joins ExtSysID=7, ContextID=3 and IntID IN (…) with both keys formatted by
                    ' CreateSQLText.
                    strCrit = AppendSQLCrit(strCrit, "ExtSysID=" & intReceiverExtSysID.ToString("D"))
                    strCrit = AppendSQLCrit(strCrit, "ContextID=" & DTransContextID.ToString("D"))
                    strCrit = AppendSQLCrit(strCrit, "IntID IN (" & sbIDValueNullDependingList.ToString & ")")
                    dtTemp = GetDataTableByReader(_cnnExpDB, conDTransValSELECT, strCrit, , "DTransVal")
                    dtDTransValFill.Merge(dtTemp)
                    ' Builder and criterion are reset so the next block starts from an empty IN
                    ' list.
                    sbIDValueNullDependingList.Clear()
                    strCrit = ""
                    dtTemp.Clear() 'verwendete Tabelle zum Merge entleeren (Doppeleinträge in der Tabelle würden sonst vermehrt)
                Next
            End If
            Return dtDTransValFill
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return Nothing
        End Try
    End Function

    Private Sub GetReverseMappingMode()
        ' Falls back to DontAdd when the AddMode element is missing or unreadable; the number is
        ' not checked against the enum values.
        _ReverseMappingAddMode = TeldaRix.clsXML.GetChildElementInnerTextValue(_ExpNode, "ReverseMapping/AddMode", TypeCode.Int32, Nothing, ReverseMappingAddModeEnum.DontAdd, ReverseMappingAddModeEnum.DontAdd, , , , "$ERROR$")
    End Sub

    ''' <summary>
    ''' Rebuilds the list on every call, so it is empty whenever the mode is DontAdd or
    ''' AddForTableNameList has no TblNameList node.
    ''' </summary>
    Private Sub GetReverseMappingTblNameList()
        Dim strExpTblName As String = ""
        _ReverseMappingTblNameList = New List(Of String)
        Select Case _ReverseMappingAddMode
            Case ReverseMappingAddModeEnum.DontAdd
                Exit Sub 'zum Verlassen dieser Sub
            Case ReverseMappingAddModeEnum.AddForTableNameList
                Dim nTblNameList As XmlNode = _ExpNode.SelectSingleNode("ReverseMapping/TblNameList")
                If nTblNameList Is Nothing Then
                    Exit Sub 'zum Verlassen dieser Sub
                End If
                For Each nTblName As XmlNode In nTblNameList.SelectNodes("Tbl")
                    _ReverseMappingTblNameList.Add(nTblName.SelectSingleNode("TblName").InnerText)
                Next
            Case ReverseMappingAddModeEnum.AddForAllTables
                For Each tmpTbl As DataTable In _ds_ret.Tables
                    strExpTblName = tmpTbl.TableName
                    ' The management table is left out by its default name, compared ignoring
                    ' case.
                    If Not String.Equals(strExpTblName, "MgmtInfo", StringComparison.OrdinalIgnoreCase) Then
                        _ReverseMappingTblNameList.Add(strExpTblName)
                    End If
                Next
        End Select
    End Sub

#End Region                                                                                        ' Reverse Mapping

    ''' <summary>
    ''' Builds a one-row table from MgmtInfo/Values; returns Nothing when MgmtInfo is missing or its
    ''' Add flag isn't true. The table name defaults to MgmtInfo and can be overridden by a TblName
    ''' element.
    ''' </summary>
    Friend Function CreateMgmtInfoTbl() As DataTable
        Dim dt As DataTable
        Dim strTblName As String
        Dim dr As DataRow
        Dim obj As Object

        _MgmtInfoNode = _ExpNode.SelectSingleNode("MgmtInfo")


        If _MgmtInfoNode Is Nothing Then
            Return Nothing
        Else
            If Not TeldaRix.clsXML.GetChildElementInnerTextValue(_MgmtInfoNode, "Add", TypeCode.Boolean, Nothing, False, False, False, , , "$ERROR$") Then
                Return Nothing
            End If
            strTblName = "MgmtInfo"
            strTblName = TeldaRix.clsXML.GetChildElementInnerTextValue(_MgmtInfoNode, "TblName", TypeCode.String, Nothing, strTblName, strTblName, , , , "$ERROR$")
            ' Das dt initialisieren
            dt = New DataTable(strTblName)

            ' The columns are fixed, so every element under Values must carry one of these names;
            ' an unknown element raises in the field loop and only shows a message.
            dt = CreateDataTableDfn({"VersionNo", GetType(String), "ExportID", GetType(String), "ExportDate", GetType(DateTime), "Theme", GetType(String), "ImportStatID", GetType(Integer), "SenderExtApplID", GetType(Integer), "SenderExtSysID", GetType(Integer), "ReceiverExtApplID", GetType(Integer), "ReceiverExtSysID", GetType(Integer)}, "", strTblName)
            dr = dt.NewRow
            ' Elements are matched to columns by name, not by position; comments inside Values are
            ' skipped.
            For Each nFld As XmlNode In _MgmtInfoNode.SelectSingleNode("Values").ChildNodes
                If nFld.NodeType = XmlNodeType.Comment Then
                    Continue For
                End If
                Try
                    Debug.Print(nFld.Name)
                    Dim strCode As String = nFld.InnerText
                    ' $EVAL tokens are resolved at export time: the Now token gives text in
                    ' yyyy-MM-ddTHH:mm:ss.fff form that converts into the DateTime column, the
                    ' NewGuid token a fresh GUID string; any other token becomes $ERROR$, which
                    ' then fails conversion.
                    If strCode.StartsWith("$EVAL:", StringComparison.OrdinalIgnoreCase) Then
                        strCode = strCode.Substring(6).Trim
                        Select Case strCode
                            Case "System.DateTime.Now()"
                                strCode = clsDateTime.GetDateTimeNowAsString("yyyy-MM-ddTHH:mm:ss.fff")
                            Case "System.DateTime.Today()"
                                strCode = clsDateTime.GetDateTimeNowAsString("yyyy-MM-dd")
                            Case "System.Guid.NewGuid()"
                                strCode = System.Guid.NewGuid.ToString
                            Case Else
                                MsgBox(strCode & " kann (noch) nicht ausgewertet werden!")
                                strCode = "$ERROR$"
                        End Select
                    End If
                    ' Conversion uses the invariant culture, so decimal points and date text in
                    ' the definition are read the same on every machine; an empty element for an
                    ' Integer column fails here.
                    obj = Convert.ChangeType(strCode, dt.Columns(nFld.Name).DataType, _ci)
                    dr(nFld.Name) = obj
                Catch ex As Exception
                    ' A failed field only shows a message; it stays unset in the row and the
                    ' remaining fields are still filled.
                    obj = Nothing
                    MsgBox("Der Wert: " & nFld.InnerText & vbNewLine &
                           "kann nicht in das Feld " & strTblName & "." & nFld.Name & vbNewLine &
                           "geschrieben werden (Probleme bei der Datentypkonvertierung)")
                End Try
            Next
            dt.Rows.Add(dr)
            Return dt
        End If
    End Function

    ''' <summary>
    ''' Loads the initial table with the field list of its TblInfo entry, or every column when none
    ''' is given; the optional AddFixCrit is appended to strCrit through AppendSQLCrit.
    ''' </summary>
    Friend Function AddInitTblData(ByVal strTblName As String,
                                    Optional ByVal strCrit As String = "",
                                    Optional ByVal strAddFixCrit As String = "") As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim strSelectStatementFldNameList As String = ""
            Dim strSELECT As String = ""
            strSelectStatementFldNameList = GetTblFldNameSelect(GetTblInfoNode(strTblName))
            strSELECT = "SELECT " & strSelectStatementFldNameList & " FROM " & strTblName
            strCrit = AppendSQLCrit(strCrit, strAddFixCrit)
            ' _ds_ret is handed to GetDataTable as the target DataSet, which is where later steps
            ' look the table up by name.
            dt = GetDataTable(_cnnExpDB, strSELECT, strCrit, , strTblName, _ds_ret, , , True, True, False)
            ' Bereinigungen an der DT durchführen (wie "entfernen, Verändern etc...)
            ApplyFldExpValAndRemoveColumns(dt)
            Debug.Print(dt.TableName & ": " & dt.Rows.Count & " Rows")
            Return dt
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike AddInitTblData, the FldNameSelect text is used as the whole statement, not as a field
    ''' list, and the result skips ApplyFldExpValAndRemoveColumns.
    ''' </summary>
    Friend Function AddIsolatedSqlTblData(ByVal strTblName As String,
                                    Optional ByVal strCrit As String = "",
                                    Optional ByVal strAddFixCrit As String = "") As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim strSelectStatementFldNameList As String = ""
            Dim strSELECT As String = ""
            strSelectStatementFldNameList = GetTblFldNameSelect(GetTblInfoNode(strTblName))
            strSELECT = strSelectStatementFldNameList
            strCrit = AppendSQLCrit(strCrit, strAddFixCrit)
            dt = GetDataTable(_cnnExpDB, strSELECT, strCrit, , strTblName, _ds_ret, , , True, True, False)
            Return dt
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Walks the ChildTblList entries of the parent's TblInfo node and loads each child table for
    ''' the parent rows; the parent's TblInfo entry must contain PkFldName, otherwise the catch ends
    ''' the loop. RestrictCrit of each entry becomes the child criterion.
    ''' </summary>
    Private Sub AddChildTblsDataOnParentTblData(ByVal cnn As Common.DbConnection,
                                ByVal ds As DataSet,
                                ByVal strForParentTblName As String,
                                Optional ByVal strParentTblCrit As String = "")
        Dim nTbl As XmlNode = Nothing
        Dim nlChild As List(Of XmlNode) = Nothing
        Dim nChild As XmlNode = Nothing
        Dim strChildTblName As String = ""
        Dim strParentPKFldName As String = ""
        Dim strFKFldName As String = ""
        Dim strChildTblCrit As String = ""
        Dim strParentTblOrderBy As String = ""
        Try
            nTbl = GetTblInfoNode(strForParentTblName)
            nlChild = GetTblChildTblList(strForParentTblName)
            If nlChild Is Nothing OrElse nlChild.Count = 0 Then
                Exit Sub
            End If
            strParentPKFldName = nTbl.SelectSingleNode("PkFldName").InnerText
            For Each nChild In nlChild
                strChildTblName = clsXML.GetChildElementInnerTextValue(nChild, "TblName", TypeCode.String, Nothing, "", "", , , , "$ERROR$")
                strFKFldName = clsXML.GetChildElementInnerTextValue(nChild, "FldName", TypeCode.String, Nothing, "", "", , , , "$ERROR$")
                strChildTblCrit = clsXML.GetChildElementInnerTextValue(nChild, "RestrictCrit", TypeCode.String, Nothing, "", "", , , , "$ERROR$")  ' wird für die Crit-Erstellung verwendet. Dieser muss wie folgt aufgebaut sein: <TabellenName>.<FldName> wobei die Tablle die PK-Tbl ist
                AddChildTblDataOnParentTblData(cnn, ds, strForParentTblName, strParentPKFldName, strChildTblName, strFKFldName, strParentTblCrit, strChildTblCrit, strParentTblOrderBy)
            Next
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the child rows whose foreign key matches a key value of the parent rows already in ds.
    ''' Parent keys are turned into comma-separated IN lists of bounded length, each list is queried
    ''' into a buffer clone of the child table, cleaned and merged into the child table. A missing
    ''' key column on either side ends the method without loading anything.
    ''' </summary>
    Private Sub AddChildTblDataOnParentTblData(ByVal cnn As Common.DbConnection,
                            ByVal ds As DataSet,
                            ByVal strParentTblName As String,
                            ByVal strParentFldName As String,
                            ByVal strChildTblName As String,
                            ByVal strChildFldName As String,
                            Optional ByVal strParentTblCrit As String = "",
                            Optional ByVal strChildTblCrit As String = "",
                            Optional ByVal strChildTblOrderBy As String = "")
        Dim strWhere As String = ""
        Dim dtChild As DataTable = Nothing
        Dim dtParent As DataTable = Nothing
        Dim drParent() As DataRow = Nothing
        Dim intRowCnt As Integer
        Dim sbKeyValueList As New System.Text.StringBuilder
        Dim lstKeyValuesList As New List(Of String)
        Dim intPos As Integer                                                                       ' Pos des Feldes in der Parent-DT
        Dim tc As TypeCode                                                                          ' Datentyp des Fldn
        Dim dtChildTmp As DataTable = Nothing
        Dim strSelect As String = ""
        Dim strFldNameSelect As String = ""
        Dim strSelectBase As String
        Dim intChildPos As Integer                                                                  ' Pos des Feldes in der Child-DT
        Dim intLCNT As Integer

        Try
            '************** ParentTbl *********************************
            dtParent = ds.Tables(strParentTblName)
            ' A parent table not yet in the DataSet is loaded with strParentTblCrit as its SQL
            ' criterion and cleaned.
            If dtParent Is Nothing Then                                                             ' ParentTbl ist noch nicht im DS, deshalb zunächst selektieren
                strFldNameSelect = GetTblFldNameSelect(GetTblInfoNode(strParentTblName))
                strSelect = "SELECT " & strFldNameSelect & " FROM " & strParentTblName
                dtParent = GetDataTable(cnn, strSelect, strParentTblCrit, , strParentTblName, ds, , , True, True, False)
                ' Bereinigungen an der DT durchführen (wie "entfernen, Verändern etc...)
                ApplyFldExpValAndRemoveColumns(dtParent)
            End If
            Try
                ' A parent table without the key column, e.g. after a Remove setting dropped it,
                ' ends the method quietly.
                intPos = dtParent.Columns(strParentFldName).Ordinal ' Pos des Feldes in der DT
            Catch ex As Exception
                Exit Sub
            End Try
            ' The key column's type decides below whether values go into the IN list bare or in
            ' SQL literal form.
            tc = System.Type.GetTypeCode(dtParent.Columns(intPos).DataType)

            '************** ChildTbl *********************************
            dtChild = ds.Tables(strChildTblName)
            If dtChild Is Nothing Then                                                              ' ChildTbl ist noch nicht im DS, deshalb zunächst selektieren
                strFldNameSelect = GetTblFldNameSelect(GetTblInfoNode(strChildTblName))
                strSelect = "SELECT " & strFldNameSelect & " FROM " & strChildTblName
                dtChild = GetDataTable(cnn, strSelect, "", , strChildTblName, ds, , , True, True, True)
                ' Bereinigungen an der DT durchführen (wie "entfernen, Verändern etc...)
                ApplyFldExpValAndRemoveColumns(dtChild)
            End If
            Try
                intChildPos = dtChild.Columns(strChildFldName).Ordinal ' Pos des Feldes in der DT
            Catch ex As Exception
                Exit Sub
            End Try

            ' Schlüsselwerte der Parent-Datensätze als Listen für das IN-Kriterium aufbauen
            drParent = dtParent.Select(strParentTblCrit)
            intRowCnt = drParent.Length
            For intLCNT = 0 To intRowCnt - 1
                Dim strKeyValue As String = ""
                ' Integer types are written bare; every other type goes through CreateSQLWhereForm
                ' for the source database system.
                Select Case tc
                    Case TypeCode.Int32
                        strKeyValue = drParent(intLCNT)(intPos).ToString
                    Case TypeCode.Int16, TypeCode.Int64, TypeCode.Byte, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                        strKeyValue = drParent(intLCNT)(intPos).ToString
                    Case Else
                        strKeyValue = CreateSQLWhereForm(drParent(intLCNT)(intPos), _DBSysID, tc)
                End Select
                sbKeyValueList.Append(strKeyValue).Append(",")
                ' A block closes at the last row or when the text reaches the limit: integer keys
                ' of five digits add six characters each, so the 84th key brings the text to 504
                ' and, with the trailing comma removed, that block holds 84 keys.
                If intLCNT = intRowCnt - 1 OrElse sbKeyValueList.Length >= _KeyValueSqlCritInListMaxLen Then
                    sbKeyValueList.Remove(sbKeyValueList.Length - ",".Length, ",".Length)
                    lstKeyValuesList.Add(sbKeyValueList.ToString)
                    sbKeyValueList.Clear()
                End If
            Next

            ' die Child-Datensätze blockweise lesen und der ChildTbl hinzufügen
            dtChildTmp = dtChild.Clone
            strFldNameSelect = GetTblFldNameSelect(GetTblInfoNode(strChildTblName))
            strSelectBase = "SELECT " & strFldNameSelect & " FROM " & strChildTblName
            For Each strKeyValue As String In lstKeyValuesList
                ' Gives e.g. "ParentID IN (1,2,3)", extended by strChildTblCrit when set.
                strWhere = strChildFldName & " IN (" & strKeyValue & ")"
                If Not String.IsNullOrEmpty(strChildTblCrit) Then
                    strWhere = AppendSQLCrit(strWhere, strChildTblCrit)
                End If
                strSelect = strSelectBase & " WHERE " & strWhere
                GetDataTableByReader(cnn, strSelect, "", "", strChildTblName, dtChildTmp)
                ApplyFldExpValAndRemoveColumns(dtChildTmp)
                dtChild.Merge(dtChildTmp)
                dtChildTmp.Clear()
            Next
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the parents of strChildTblName over each of its relations in the relation table.
    ''' Returns the number of relations handled, not the number of rows, or -1 on error; the
    ''' exclusion list is passed on to each relation.
    ''' </summary>
    Private Function AddParentTblsDataOnTbl(ByVal cnn As Common.DbConnection,
                                ByVal ds As DataSet,
                                ByVal dt_DBRel As DataTable,
                                ByVal strChildTblName As String,
                                Optional ByVal ParentTblExpExlusionNameList As List(Of String) = Nothing,
                              Optional ByVal DataInsertOrderTblNameList As List(Of String) = Nothing) As Integer
        Dim cnt As Integer = 0
        Dim strRelTblName As String = ""
        Try
            If ParentTblExpExlusionNameList Is Nothing Then ParentTblExpExlusionNameList = New List(Of String)
            Dim dtRelInfo As DataTable = TeldaRix.clsDBStructureInfo.GetTblParentTblRelationsTbl(strChildTblName, dt_DBRel, DataInsertOrderTblNameList)
            ' Walks the relation rows from last to first.
            For ridx As Integer = dtRelInfo.Rows.Count - 1 To 0 Step -1
                strRelTblName = dtRelInfo.Rows(ridx).Item("PK_TABLE_NAME").ToString
                Dim strFKFldName As String = dtRelInfo.Rows(ridx).Item("FK_COLUMN_NAME").ToString
                Dim strPKFldName As String = dtRelInfo.Rows(ridx).Item("PK_COLUMN_NAME").ToString
                Dim _ret As Integer = -1
                _ret = AddSingleParentTblDataOnTbl(cnn, ds, strChildTblName, strFKFldName, strRelTblName, strPKFldName, , , , ParentTblExpExlusionNameList)
                cnt += 1
            Next
            Return cnt
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Loads the parent rows for one relation unless the parent table is excluded, and returns the
    ''' number of added rows, or -1 on error.
    ''' </summary>
    Private Function AddSingleParentTblDataOnTbl(ByVal cnn As Common.DbConnection,
                                ByVal ds As DataSet,
                                ByVal strChildTblName As String,
                                ByVal strChildFldName As String,
                                ByVal strParentTblName As String,
                                ByVal strParentFldName As String,
                                Optional ByVal strChildTblCrit As String = "",
                                Optional ByVal strParentTblCrit As String = "",
                                Optional ByVal strParentTblOrderBy As String = "",
                                Optional ByVal ParentTblExpExlusionNameList As List(Of String) = Nothing) As Integer
        Dim cnt As Integer = 0
        Try
            If ParentTblExpExlusionNameList Is Nothing Then ParentTblExpExlusionNameList = New List(Of String)
            If Not ParentTblExpExlusionNameList.Contains(strParentTblName) Then
                Dim cntBefore As Integer = -1
                Dim blnContinue As Boolean
                Do
                    cntBefore = AddParentTblDataOnChildTblData(cnn, ds, strChildTblName, strChildFldName, strParentTblName, strParentFldName)
                    cnt += cntBefore
                    ' For a self-referencing table the step repeats while it adds rows: if the
                    ' loaded rows reference 5 missing parents, the next pass finds the 2 parents
                    ' of those, the third adds none and the loop ends with 7. An error result of
                    ' -1 also ends the loop.
                    blnContinue = strParentTblName.Equals(strChildTblName, StringComparison.OrdinalIgnoreCase) AndAlso cntBefore > 0
                Loop While blnContinue
            Else
                Debug.Print("Exclude: " & strParentTblName)
            End If
            Return cnt
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Loads the parent rows referenced by the distinct non-null foreign key values of the child
    ''' table, in blocks of IN lists, and returns how many rows the parent table gained; returns 0
    ''' when the child lacks the foreign key column and -1 on error.
    ''' </summary>
    Private Function AddParentTblDataOnChildTblData(ByVal cnn As Common.DbConnection,
                            ByVal ds As DataSet,
                            ByVal strChildTblName As String,
                            ByVal strChildFldName As String,
                            ByVal strParentTblName As String,
                            ByVal strParentFldName As String,
                            Optional ByVal strChildTblCrit As String = "",
                            Optional ByVal strParentTblCrit As String = "",
                            Optional ByVal strParentTblOrderBy As String = "") As Integer
        Dim strCrit As String = ""
        Dim strWhere As String = ""
        Dim dtChild As DataTable = Nothing
        Dim dtParent As DataTable = Nothing
        Dim drChild() As DataRow = Nothing
        Dim intLCNT As Integer
        Dim sbKeyValueList As New System.Text.StringBuilder
        Dim lstKeyValuesList As New List(Of String)
        Dim intPos As Integer                                                                       ' Pos des Feldes in der DT
        Dim tc As TypeCode                                                                          ' Datentyp des Fldn
        Dim dt_child_where As DataTable = Nothing
        Dim strSelect As String = ""
        Dim strFldNameSelect As String = ""

        Dim intParentTblRecCntBefore As Integer
        Dim intParentTblRecCntAfter As Integer

        Try
            '************** ChildTbl *********************************
            dtChild = ds.Tables(strChildTblName)
            ' A child table not yet in the DataSet is loaded here, with strChildTblCrit as its SQL
            ' criterion.
            If dtChild Is Nothing Then                                                              ' ChildTbl ist noch nicht im DS, deshalb zunächst selektieren
                strFldNameSelect = GetTblFldNameSelect(GetTblInfoNode(strChildTblName))
                strSelect = "SELECT " & strFldNameSelect & " FROM " & strChildTblName
                dtChild = GetDataTable(cnn, strSelect, strChildTblCrit, , strChildTblName, ds, , , True, True, True)
            End If
            If dtChild.Columns.Contains(strChildFldName) Then
                intPos = dtChild.Columns(strChildFldName).Ordinal ' Pos des Feldes in der DT
            Else
                ' Returning 0 also stops the repeat loop in AddSingleParentTblDataOnTbl.
                Return 0
            End If

            '************** ParentTbl *********************************
            dtParent = ds.Tables(strParentTblName)
            If dtParent Is Nothing Then                                                             ' ParentTbl ist noch nicht im DS, deshalb zunächst selektieren
                strFldNameSelect = GetTblFldNameSelect(GetTblInfoNode(strParentTblName))
                strSelect = "SELECT " & strFldNameSelect & " FROM " & strParentTblName
                dtParent = GetDataTable(cnn, strSelect, "", , strParentTblName, ds, , , True, True, True)            ' Tbl hinzu fügen
                ' Bereinigungen an der DT durchführen (wie "entfernen, Verändern etc...)
                ApplyFldExpValAndRemoveColumns(dtParent)
            End If
            tc = System.Type.GetTypeCode(dtChild.Columns(intPos).DataType)

            ' ChildTbl ggf. auf das Child-Kriterium einschränken
            If Not String.IsNullOrEmpty(strChildTblCrit) Then
                Dim dv As New Data.DataView(dtChild)
                dv.RowFilter = strChildTblCrit
                ' The filter works on a copy, so the child table in the DataSet keeps all its
                ' rows.
                dtChild = dv.ToTable
            End If

            dt_child_where = TeldaRix.clsDataSQLTools.GetDataTableDistinctRows(dtChild, {strChildFldName}, "", "")
            ' Duplicates and nulls are removed before the IN lists are built: foreign keys 5, 5,
            ' NULL and 8 give the keys 5 and 8.
            drChild = dt_child_where.Select(strChildFldName & " IS NOT NULL")

            For intLCNT = 0 To drChild.Length - 1
                Dim strKeyValue As String = ""
                Select Case tc
                    Case TypeCode.Int32
                        ' Index 0 is the key column of the distinct-value table, not the position
                        ' intPos in the child table.
                        strKeyValue = drChild(intLCNT)(0).ToString
                    Case TypeCode.Int16, TypeCode.Int64, TypeCode.Byte, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                        strKeyValue = drChild(intLCNT)(0).ToString
                    Case Else
                        strKeyValue = CreateSQLWhereForm(drChild(intLCNT)(0), _DBSysID, tc)
                End Select
                sbKeyValueList.Append(strKeyValue).Append(",")
                If intLCNT = drChild.Length - 1 Or sbKeyValueList.Length >= _KeyValueSqlCritInListMaxLen Then
                    sbKeyValueList.Remove(sbKeyValueList.Length - ",".Length, ",".Length)
                    lstKeyValuesList.Add(sbKeyValueList.ToString)
                    sbKeyValueList.Clear()
                End If
            Next
            ' die Parent-Datensätze blockweise lesen und der ParentTbl hinzufügen

            dt_child_where = dtParent.Clone
            strFldNameSelect = GetTblFldNameSelect(GetTblInfoNode(strParentTblName))
            strSelect = "SELECT " & strFldNameSelect & " FROM " & strParentTblName

            intParentTblRecCntBefore = dtParent.Rows.Count
            For Each strKeyValue As String In lstKeyValuesList
                strWhere = strParentFldName & " IN (" & strKeyValue & ")"
                If Not String.IsNullOrEmpty(strParentTblCrit) Then
                    strWhere = AppendSQLCrit(strWhere, strParentTblCrit)
                End If
                strCrit = strSelect & " WHERE " & strWhere
                GetDataTableByReader(cnn, strCrit, "", "", strParentTblName, dt_child_where)
                ApplyFldExpValAndRemoveColumns(dt_child_where)
                dtParent.Merge(dt_child_where)
                dt_child_where.Clear()
            Next
            intParentTblRecCntAfter = dtParent.Rows.Count
            ' The difference counts only rows that grew the parent table, e.g. 120 before and 135
            ' after returns 15; AddSingleParentTblDataOnTbl uses it to decide whether another pass
            ' is needed.
            Return intParentTblRecCntAfter - intParentTblRecCntBefore
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Goes through the tables in reversed insert order and tries to add a foreign key constraint
    ''' for every relation to an exported parent table; where adding fails, the parent rows missing
    ''' for the child's keys are loaded from the database.
    ''' </summary>
    Private Sub FillAllParentTablesForRefInt()
        ' Verworfen, da zu Overkill
        Dim dt_DBRel_Info As DataTable
        Dim lstTmp As List(Of String)
        Dim lstTblNames_Exported As New List(Of String)

        Dim strChildTblName As String = ""
        Dim dtChild As DataTable
        Dim lstParentTblNames As New List(Of String)
        Dim dt_rel As DataTable = Nothing
        Dim dtParent As DataTable
        Dim fk As ForeignKeyConstraint

        Try
            dt_DBRel_Info = clsDBStructureInfo.CreateDBRelationsInfoTable(_dt_DBRel)
            lstTblNames_Exported = GetDataSetTableLNameList(_ds_ret)
            ' Datentabellen-Reihenfolge-Liste zur ordnungsmäßen Datenübertragung (ohne Zyklen) erstellen
            lstTmp = GetDataInsertOrderTblNameList(_dtRelationsInfo, , lstTblNames_Exported)

            ' Ordnungsmäßig die Parent-Tables anlegen
            _DataInsertOrderTblNameList.Reverse()
            For Each strChildTblName In _DataInsertOrderTblNameList
                Debug.Print(strChildTblName)
                dtChild = _ds_ret.Tables(strChildTblName)
                ' Alle parent-tables (falls nötig) aufbauen
                lstParentTblNames.Clear()
                lstParentTblNames = clsDBStructureInfo.GetTblParentTblNameList(strChildTblName, _dt_DBRel, lstTblNames_Exported)

                For Each strParentTblName As String In lstParentTblNames
                    Debug.Print(strParentTblName)
                    dtParent = _ds_ret.Tables(strParentTblName)

                    ' Relations bei
                    dt_rel = clsDataSQLTools.GetFilteredSortedDataTblCopy(_dt_DBRel, "PK_TABLE_NAME='" & strParentTblName & "' AND FK_TABLE_NAME='" & strChildTblName & "'")
                    For Each dr As DataRow In dt_rel.Rows
                        Dim strPKFldName As String = dr("PK_COLUMN_NAME").ToString
                        Dim strFKFldName As String = dr("FK_COLUMN_NAME").ToString
                        fk = New ForeignKeyConstraint(dtParent.Columns(dr.Item("PK_COLUMN_NAME").ToString), dtChild.Columns(strFKFldName))

                        If dr("PK_TABLE_NAME").ToString.Equals(dr("PK_TABLE_NAME").ToString, StringComparison.OrdinalIgnoreCase) Then
                            ' Dann wird sowohl mit Update als auch mit Delete Cascade hinzugefügt
                            fk.UpdateRule = Rule.Cascade
                            fk.DeleteRule = Rule.Cascade
                        Else
                            ' Sonst kein Action Rule definieren
                            fk.UpdateRule = Rule.None
                            fk.DeleteRule = Rule.None
                        End If

                        Try
                            ' Adding a constraint raises when child rows reference absent parent
                            ' keys; that failure is what triggers the reload in the catch.
                            dtChild.Constraints.Add(fk)
                        Catch ex As Exception
                            Debug.Print(strParentTblName & "." & strPKFldName & "-" &
                                        strChildTblName & "." & strFKFldName)
                            ' Aufbau der fehlenden Parent-Daten für die child gefilterten Datensätze
                            AddParentTblDataOnChildTblData(_cnnExpDB, _ds_ret, strChildTblName, strFKFldName, strParentTblName, strPKFldName)
                        End Try
                    Next
                Next
            Next
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
        End Try
    End Sub

    ''' <summary>
    ''' Creates one DataRelation and one ForeignKeyConstraint for every database relation whose two
    ''' tables and key columns are present in the export DataSet; pairs with a missing table or
    ''' column are skipped, and relations or constraints that can't be added are only written to the
    ''' debug output.
    ''' </summary>
    Private Sub AddRelations(Optional ByVal blnAllWithUpdateCascade As Boolean = False)
        Dim strParentTblName As String = ""
        Dim strChildTblName As String = ""
        Dim strParentFldName As String = ""
        Dim strChildFldName As String = ""
        Dim dtParent As DataTable = Nothing
        Dim dtChild As DataTable = Nothing
        Dim dcParent As DataColumn = Nothing
        Dim dcChild As DataColumn = Nothing
        Try
            For Each dr As DataRow In _dt_DBRel.Rows
                strParentTblName = dr("PK_TABLE_NAME")
                strChildTblName = dr("FK_TABLE_NAME")
                strParentFldName = dr("PK_COLUMN_NAME")
                strChildFldName = dr("FK_COLUMN_NAME")
                dtParent = _ds_ret.Tables(strParentTblName)
                dtChild = _ds_ret.Tables(strChildTblName)
                If dtParent Is Nothing OrElse dtChild Is Nothing Then
                    Continue For
                End If
                dcParent = dtParent.Columns(strParentFldName)
                dcChild = dtChild.Columns(strChildFldName)
                If dcParent Is Nothing OrElse dcChild Is Nothing Then
                    Continue For
                End If

                ' Relation im DS hinzufügen (ohne Constraints)
                Try
                    ' The relation is created without constraints, so it can be added even when
                    ' child rows point to parents not in the export; the constraint below is added
                    ' separately and may fail on its own.
                    Dim dataelem As New DataRelation(GetRelAutoName(strParentTblName, strParentFldName, strChildTblName, strChildFldName), dcParent, dcChild, False)
                    _ds_ret.Relations.Add(dataelem)
                Catch ex As Exception
                    Debug.Print(strParentTblName & "." & strParentFldName & "-" & strChildTblName & "." & strChildFldName)
                End Try
                ' The rule values of the relation table are converted to the DataSet Rule enum.
                Dim urule As Rule = dr("UPDATE_RULE")
                Dim drule As Rule = dr("DELETE_RULE")
                ' Zusätzlich Constraint mit UpdateRule Cascade hinzufügen (auf der Child-Table) - nicht möglich wenn hierarchische Beziehung zwischen Parent/Child
                If blnAllWithUpdateCascade Then
                    urule = Rule.Cascade
                End If
                Dim fk As New ForeignKeyConstraint(dcParent, dcChild)
                fk.UpdateRule = urule
                fk.DeleteRule = drule
                Try
                    dtChild.Constraints.Add(fk)
                Catch ex As Exception
                    Debug.Print(strParentTblName & "." & strParentFldName & "-" & strChildTblName & "." & strChildFldName)
                End Try
            Next
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the FldPrpList settings of the table's TblInfo entry: first the active
    ''' ReplaceValList rules of every field, then Remove flags and fixed ExpValue values, then the
    ''' global remove list, and finally accepts all changes. Fields named in the settings but not
    ''' present in the table are skipped.
    ''' </summary>
    Private Sub ApplyFldExpValAndRemoveColumns(ByVal dt As DataTable)
        Dim nTbl As XmlNode = Nothing
        Dim nlFld As XmlNodeList = Nothing
        Dim nFld As XmlNode = Nothing
        Dim strFldName As String = ""
        Dim obj As Object = Nothing
        Dim strExpVal As String = ""
        Dim nExpVal As XmlNode = Nothing
        Dim blnRemove As Boolean = False

        Try
            nTbl = GetTblInfoNode(dt.TableName)
            If nTbl IsNot Nothing Then
                ' For each Fld...where ExpVal (remove or ...)is defined
                nlFld = nTbl.SelectNodes("FldPrpList/Fld")
                If nlFld IsNot Nothing Then

                    Dim intPos As Integer
                    ' Bearbeitung der REPLACE-Crits einer Spalte (mit ReplaceValList)
                    For Each nFld In nlFld
                        strFldName = nFld.SelectSingleNode("FldName").InnerText
                        Try
                            intPos = dt.Columns(strFldName).Ordinal
                        Catch ex As Exception
                            intPos = -1
                            Continue For
                        End Try

                        'ReplaceValList
                        Dim nReplValList As XmlNode = nFld.SelectSingleNode("ReplaceValList")
                        If nReplValList IsNot Nothing Then
                            ' Only Replace entries with Active=1 apply; an empty FindCrit skips
                            ' the entry.
                            Dim nlReplVals As XmlNodeList = nReplValList.SelectNodes("Replace[Active=1]")
                            Dim strReplaceFindCrit As String = ""
                            For Each nReplVal As XmlNode In nlReplVals
                                strReplaceFindCrit = nReplVal.SelectSingleNode("FindCrit").InnerText.Trim
                                If String.IsNullOrEmpty(strReplaceFindCrit) Then
                                    Continue For
                                End If
                                strExpVal = nReplVal.SelectSingleNode("ExpValue").InnerText
                                If String.Equals(strExpVal, _DBNullValueKeyString, StringComparison.OrdinalIgnoreCase) Then
                                    obj = DBNull.Value
                                Else
                                    ' The replacement text is converted to the column type with
                                    ' the invariant culture.
                                    obj = clsDataSQLTools.ChangeValueType(strExpVal, dt.Columns(strFldName).DataType, _ci)
                                End If

                                ' FindCrit is a DataTable filter expression such as "Status = 3";
                                ' every matching row gets the replacement value.
                                Dim drAry() As DataRow = dt.Select(strReplaceFindCrit)
                                If drAry.Length > 0 Then
                                    ' Ersetzung durchführen
                                    For Each dr As DataRow In drAry
                                        dr(intPos) = obj
                                    Next
                                End If
                            Next
                        End If
                    Next

                    ' Bearbeitung der REMOVE-Angaben bzw. der festen ExpValue-Werte einer Spalte
                    For Each nFld In nlFld
                        strFldName = nFld.SelectSingleNode("FldName").InnerText
                        Try
                            intPos = dt.Columns(strFldName).Ordinal
                        Catch ex As Exception
                            intPos = -1
                            Continue For
                        End Try

                        ' Remove defaults to False when missing or unreadable; a failing column
                        ' removal is ignored.
                        blnRemove = clsXML.GetChildElementInnerTextValue(nFld, "Remove", TypeCode.Boolean, Nothing, False, False, , , , False)
                        If blnRemove Then
                            ' Feld entfernen
                            Try
                                dt.Columns.Remove(strFldName)
                            Catch exDC As Exception
                            End Try
                            Continue For
                        End If
                        ' Empty tables skip only the value overwrite; their column removals above
                        ' still take effect.
                        If dt.Rows.Count = 0 Then
                            Continue For
                        End If
                        ' Checken ob ein Enry-Expression-Node definiert wurde
                        nExpVal = nFld.SelectSingleNode("ExpValue")
                        If nExpVal IsNot Nothing Then
                            strExpVal = nExpVal.InnerText
                            ' $OrigVal$, in any letter case, keeps the loaded values of that
                            ' column.
                            If String.Equals(strExpVal, "$OrigVal$", StringComparison.OrdinalIgnoreCase) Then
                                Continue For ' Originalwert bleibt erhalten
                            ElseIf String.Equals(strExpVal, _DBNullValueKeyString, StringComparison.OrdinalIgnoreCase) Then
                                obj = DBNull.Value
                            Else
                                ' Unlike the replace pass, this conversion passes no culture.
                                obj = clsDataSQLTools.ChangeValueType(strExpVal, dt.Columns(strFldName).DataType)
                            End If
                            ' dt mit diesem Inhalt füllen
                            For Each dr As DataRow In dt.Rows
                                dr(intPos) = obj
                            Next
                        End If
                    Next
                End If
            End If
            ' globale Spaltenentferung (dzt. mit allen DBs, weil sonst im Falle eines Mapping-Failures Fehlermeldungen kommen
            If Not Me.ApplyGlobalFldRemoveList(dt) Then
                Debug.Print("ApplyGlobalFldRemoveList: ERROR")
            End If
            ' AcceptChanges marks all rows as unchanged, so the replacements and overwritten
            ' values don't appear as modifications in the DataSet.
            dt.AcceptChanges()
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
        End Try
    End Sub

    ''' <summary>
    ''' Removes each globally listed column from dt through RemoveTableColumn; every failed removal
    ''' raises intErrCnt and adds "Table.Field" once to ErrFldNameList. Returns True when no removal
    ''' failed, including when the list is empty.
    ''' </summary>
    Friend Function ApplyGlobalFldRemoveList(ByVal dt As DataTable,
                                             Optional ByRef intErrCnt As Integer = 0,
                                             Optional ByVal ErrFldNameList As List(Of String) = Nothing) As Boolean
        Dim dc As DataColumn = Nothing
        intErrCnt = 0
        If _GlobalFldRemoveList.Count() > 0 Then
            For Each strFldName As String In _GlobalFldRemoveList
                If Not clsDataSQLTools.RemoveTableColumn(dt, strFldName) Then
                    intErrCnt += 1
                    If ErrFldNameList Is Nothing Then
                        ErrFldNameList = New List(Of String)
                    End If
                    Dim strTemp As String = dt.TableName & "." & strFldName
                    If Not ErrFldNameList.Contains(strTemp) Then
                        ErrFldNameList.Add(strTemp)
                    End If
                End If
            Next
        End If
        Return intErrCnt = 0
    End Function

    ''' <summary>
    ''' Appends tables described entirely in PseudoTblAddList, with columns, primary key and rows
    ''' taken from the definition instead of the database. Each Tbl entry needs TblDfn/TblName and
    ''' FldName, FldDataType and FldLength for each field. A failing value only shows a message; a
    ''' missing element ends the remaining tables through the catch.
    ''' </summary>
    Private Sub CreatePseudoTblAddList()
        Dim dtNew As DataTable = Nothing
        Dim dcNew As DataColumn = Nothing
        Dim drNew As DataRow = Nothing

        Dim nPseutoTblAddList As XmlNode = Nothing
        Dim nPseudoTbl As XmlNode = Nothing
        Dim nPrimKey As XmlNode = Nothing
        Dim strTblNameNew As String = ""
        Dim nPKFld As XmlNode = Nothing
        Dim obj As Object = Nothing

        Try
            nPseutoTblAddList = _ExpNode.SelectSingleNode("PseudoTblAddList")
            If nPseutoTblAddList Is Nothing Then
                Exit Sub
            End If
            For Each nPseudoTbl In nPseutoTblAddList.SelectNodes("Tbl")
                strTblNameNew = nPseudoTbl.SelectSingleNode("TblDfn/TblName").InnerText

                ' DT initialisieren (TblName und FldDfn übernehmen
                dtNew = New DataTable
                dtNew.TableName = strTblNameNew
                ' Felder hinzufügen
                For Each nFld As XmlNode In nPseudoTbl.SelectNodes("TblDfn/FldList/Fld")
                    dcNew = New DataColumn
                    dcNew.ColumnName = nFld.SelectSingleNode("FldName").InnerText
                    ' FldDataType must be a type name Type.GetType resolves, such as System.Int32.
                    dcNew.DataType = System.Type.GetType(nFld.SelectSingleNode("FldDataType").InnerText)
                    ' An empty FldLength leaves the column's maximum length unset; the element
                    ' itself must exist.
                    If nFld.SelectSingleNode("FldLength").InnerText.Length > 0 Then
                        dcNew.MaxLength = Integer.Parse(nFld.SelectSingleNode("FldLength").InnerText)
                    End If
                    ' Feld hinzufügen
                    dtNew.Columns.Add(dcNew)
                Next

                ' Den PK definieren
                nPrimKey = nPseudoTbl.SelectSingleNode("TblDfn/PrimaryKey")
                If nPrimKey IsNot Nothing Then
                    ' Feldnamen ermitteln für den PK des dt's
                    Dim cntPKFlds As Integer = nPrimKey.SelectNodes("FldName").Count
                    ' PK-Felder im DT bestimmen (Namen)
                    Dim dc() As DataColumn = New DataColumn(cntPKFlds - 1) {}
                    cntPKFlds = 0
                    For Each n As XmlNode In nPrimKey.SelectNodes("FldName")
                        dc(cntPKFlds) = dtNew.Columns(n.InnerText)
                        cntPKFlds += 1
                    Next
                    ' den PK im dataset definieren
                    dtNew.PrimaryKey = dc
                End If

                ' DataRecords einfügen
                For Each nRec As XmlNode In nPseudoTbl.SelectNodes("TblRecords/Rec")
                    drNew = dtNew.NewRow
                    ' Die einzelnen Felder befüllen
                    For Each nFld As XmlNode In nRec.ChildNodes
                        If Not nFld.NodeType = XmlNodeType.Comment Then
                            Try
                                Debug.Print(nFld.Name)
                                Dim strCode As String = nFld.InnerText
                                If strCode.StartsWith("$EVAL:", StringComparison.OrdinalIgnoreCase) Then
                                    strCode = strCode.Substring(6).Trim
                                    Select Case strCode
                                        Case "System.DateTime.Now()"
                                            strCode = clsDateTime.GetDateTimeNowAsString("yyyy-MM-ddTHH:mm:ss.fff")
                                        Case "System.DateTime.Today()"
                                            strCode = clsDateTime.GetDateTimeNowAsString("yyyy-MM-dd")
                                        Case "System.Guid.NewGuid()"
                                            strCode = System.Guid.NewGuid.ToString
                                        Case Else
                                            MsgBox(strCode & " kann (noch) nicht ausgewertet werden!")
                                            strCode = "$ERROR$"
                                    End Select
                                End If
                                ' The $EVAL handling matches CreateMgmtInfoTbl, and values are
                                ' converted with the invariant culture.
                                obj = Convert.ChangeType(strCode, dtNew.Columns(nFld.Name).DataType, _ci)
                                drNew(nFld.Name) = obj
                            Catch ex As Exception
                                obj = Nothing
                                MsgBox("Der Wert: " & nFld.InnerText & vbNewLine &
                                       "kann nicht in das Feld " & strTblNameNew & "." &
                                       nFld.Name & vbNewLine &
                                       "geschrieben werden (Probleme bei der Datentypkonvertierung)")
                            End Try
                        End If
                    Next
                    ' Dr hinzufügen
                    dtNew.Rows.Add(drNew)
                Next

                ' neue Tabelle dem DS hinzufügen
                _ds_ret.Tables.Add(dtNew)
            Next
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the ChildTblList/Tbl entries of the table's TblInfo node as a list; the list is
    ''' empty, never Nothing, when the table has none or an error occurs.
    ''' </summary>
    Friend Function GetTblChildTblList(ByVal strTblName As String) As List(Of XmlNode)
        Dim nlChild As List(Of XmlNode) = New List(Of XmlNode)
        Try
            For Each n As XmlNode In _ExpNode.SelectNodes("TblInfoList/Tbl[TblName='" & strTblName & "']/ChildTblList/Tbl")
                nlChild.Add(n)
            Next
            Return nlChild
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return nlChild
        End Try
    End Function

    ''' <summary>
    ''' Maps an export format to its file extension and returns a matching file dialog filter
    ''' through the ByRef parameter; an unknown format yields "ERROR" and an ERROR filter.
    ''' </summary>
    Public Shared Function GetExportFormatFileNameExtension(ByVal intExportFormat As ExportFormatEnum, Optional ByRef strRet_FileDialogFilter As String = "") As String
        Dim strFileNameExtension As String = ""
        Select Case intExportFormat
            Case ExportFormatEnum.XML
                strFileNameExtension = "xml"
                strRet_FileDialogFilter = "xml files (*.xml)|*.xml|All files (*.*)|*.*"
            Case ExportFormatEnum.CSV
                strFileNameExtension = "csv"
                strRet_FileDialogFilter = "csv files (*.csv)|*.csv|All files (*.*)|*.*"
            Case ExportFormatEnum.Excel
                strFileNameExtension = "xlsx"
                strRet_FileDialogFilter = "xlsx files (*.xlsx)|*.xlsx|All files (*.*)|*.*"
            Case Else
                strFileNameExtension = "ERROR"
                strRet_FileDialogFilter = "ERROR files (*.ERROR)|*.ERROR|All files (*.*)|*.*"
        End Select
        Return strFileNameExtension
    End Function

#Region "Helper Functions"
    Friend Function GetProcNodeList() As XmlNodeList
        Dim nlProc As XmlNodeList = Nothing
        Try
            ' Only Proc entries with Active=1, in document order, which is the order
            ' CreateExportDataSet runs them.
            nlProc = _ExpNode.SelectNodes("ProcessList/Proc[Active=1]")
            Return nlProc
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the FldNameSelect text of a TblInfo node with leading and trailing commas and spaces
    ''' trimmed, e.g. " ID, Name, " becomes "ID, Name"; returns "*" without a node or element and
    ''' "$ERROR$" on an exception.
    ''' </summary>
    Friend Function GetTblFldNameSelect(ByVal nTblInfo As XmlNode) As String
        Dim strFldNameList As String = ""
        Dim obj_ret As Object = Nothing
        Try
            strFldNameList = "*"
            If nTblInfo IsNot Nothing Then
                obj_ret = clsXML.GetChildElementInnerTextValue(nTblInfo, "FldNameSelect", TypeCode.String, Nothing, "*", "*", , , , "$ERROR$")
                strFldNameList = obj_ret.ToString.Trim(","c, " "c)
            End If
            Return strFldNameList
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' Accepts the step name in any letter case or its number as text: "AddChildTable" and "3" both
    ''' give AddChildTable, "100" gives IsolatedSqlSelect. An unknown name gives Undefined; a number
    ''' is cast without checking, so an unassigned value falls through to Case Else in
    ''' CreateExportDataSet.
    ''' </summary>
    Friend Function GetActionTypeCodeIdFromName(ByVal strActionTypeName As String) As ActionTypeEnum
        Try
            If Not IsNumeric(strActionTypeName) Then
                Select Case strActionTypeName.ToUpper
                    Case "ADDINITTABLE"
                        Return ActionTypeEnum.AddInitTable
                    Case "ADDPARENTTABLES"
                        Return ActionTypeEnum.AddParentTables
                    Case "ADDCHILDTABLE"
                        Return ActionTypeEnum.AddChildTable
                    Case "ADDSINGLEPARENTTABLE"
                        Return ActionTypeEnum.AddSingleParentTable
                    Case "ISOLATEDSQLSELECT"
                        Return ActionTypeEnum.IsolatedSqlSelect
                    Case Else
                        Return ActionTypeEnum.Undefined
                End Select
            Else
                Return CType(Integer.Parse(strActionTypeName), ActionTypeEnum)
            End If
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return ActionTypeEnum.Undefined
        End Try
    End Function

    Friend Function GetTblInfoNode(ByVal strTblName As String) As XmlNode
        Dim nTbl As XmlNode = Nothing
        Try
            ' Returns the first Tbl entry whose TblName matches exactly, as XPath compares
            ' case-sensitively; Nothing when none matches.
            nTbl = _ExpNode.SelectSingleNode("TblInfoList/Tbl[TblName='" & strTblName & "']")
            Return nTbl
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Combines the general exclusion list of the Export node with the ParentTblExpExclusionList of
    ''' the given table; duplicates are kept, and the later Contains check is case-sensitive.
    ''' </summary>
    Friend Function GetParentTblExpExclusionList(ByVal strTblName As String) As List(Of String)
        Dim lstParentTblExclusionNames As New List(Of String)
        Try
            ' zunächst allgemeine Tabellen behandeln "GeneralTblExpExclusionList"
            For Each nTbl As XmlNode In _ExpNode.SelectNodes("GeneralTblExpExclusionList/Tbl")   ' Nur beim Root nach allgemeinen suchen
                lstParentTblExclusionNames.Add(nTbl.SelectSingleNode("TblName").InnerText)
            Next
            ' danach die "ParentTblExpExclusionList"-Liste auf der Ebene der aktuellen strForParTblName behandeln
            For Each nTbl As XmlNode In _ExpNode.SelectNodes("TblInfoList/Tbl[TblName='" & strTblName & "']/ParentTblExpExclusionList/Tbl")
                lstParentTblExclusionNames.Add(nTbl.SelectSingleNode("TblName").InnerText)
            Next
            Return lstParentTblExclusionNames
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return lstParentTblExclusionNames
        End Try
    End Function
    ''' <summary>
    ''' Writes the DataSet to an XML file, creating the directory first. Only when the schema is
    ''' written and the correction is enabled is the file read back and its text changed by a single
    ''' string replacement; errors are raised again through the handler mode used here.
    ''' </summary>
    Public Sub SaveExportDataSetAsXmlFile(ByVal ds As DataSet, ByVal strXmlFileFullPath As String, Optional ByVal mode As XmlWriteMode = XmlWriteMode.WriteSchema, Optional ByVal blnDoSchemaCorrection As Boolean = True)
        Dim strXml As String = ""
        Try
            Dim strDir As String = System.IO.Path.GetDirectoryName(strXmlFileFullPath)
            If Not String.IsNullOrEmpty(strDir) AndAlso Not System.IO.Directory.Exists(strDir) Then
                System.IO.Directory.CreateDirectory(strDir)
            End If
            ds.WriteXml(strXmlFileFullPath, mode)
            If blnDoSchemaCorrection And mode = XmlWriteMode.WriteSchema Then
                strXml = My.Computer.FileSystem.ReadAllText(strXmlFileFullPath)
                strXml = strXml.Replace("&quot;Voll&quot;", "Voll")
                My.Computer.FileSystem.WriteAllText(strXmlFileFullPath, strXml, False)
            End If
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.NotifyThrowAndStoreException)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each table to its own CSV file: the first table to the given path, every further one
    ''' to the base name plus "-TableName", e.g. a second table MgmtInfo for out\exp.csv goes to
    ''' out\exp-MgmtInfo.csv; an unnamed table gets "Table-" and its position.
    ''' </summary>
    Public Sub SaveExportDataSetAsCsvFiles(ByVal ds As DataSet, ByVal strCsvFileFullPath As String)
        Dim strTmpOutput As String
        Try
            Dim strDir As String = System.IO.Path.GetDirectoryName(strCsvFileFullPath)
            If Not String.IsNullOrEmpty(strDir) AndAlso Not System.IO.Directory.Exists(strDir) Then
                System.IO.Directory.CreateDirectory(strDir)
            End If

            Dim dt As DataTable = Nothing
            Dim strCsvDir As String = System.IO.Path.GetDirectoryName(strCsvFileFullPath)
            Dim strCsvBaseFileName As String = System.IO.Path.GetFileNameWithoutExtension(strCsvFileFullPath)
            Dim strCsvExt As String = System.IO.Path.GetExtension(strCsvFileFullPath)
            Dim strTmpCsvFullPath As String = ""
            Dim intAcountToTables As Integer = 0
            For Each dt In ds.Tables
                If intAcountToTables = 0 Then
                    strTmpCsvFullPath = strCsvFileFullPath
                Else
                    Dim strTmpCsvTblName As String = dt.TableName
                    If String.IsNullOrEmpty(strTmpCsvTblName) Then
                        strTmpCsvTblName = "Table-" & intAcountToTables.ToString
                    End If
                    Dim strTmpBaseFileName As String = strCsvBaseFileName & "-" & strTmpCsvTblName & strCsvExt
                    strTmpCsvFullPath = System.IO.Path.Combine(strCsvDir, strTmpBaseFileName)
                End If
                strTmpOutput = ""
                clsCSV.DataTableToCSVFile(dt, strTmpCsvFullPath,,,,,,,,,,, strTmpOutput)
                intAcountToTables += 1
            Next
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.NotifyThrowAndStoreException)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each table to its own Excel file with the same naming as SaveExportDataSetAsCsvFiles.
    ''' </summary>
    Public Sub SaveExportDataSetAsExcelFiles(ByVal ds As DataSet, ByVal strExcelFileFullPath As String)
        Dim objAppl As Object = Nothing
        Try
            Dim strDir As String = System.IO.Path.GetDirectoryName(strExcelFileFullPath)
            If Not String.IsNullOrEmpty(strDir) AndAlso Not System.IO.Directory.Exists(strDir) Then
                System.IO.Directory.CreateDirectory(strDir)
            End If
            Dim dt As DataTable = Nothing
            Dim strExcelDir As String = System.IO.Path.GetDirectoryName(strExcelFileFullPath)
            Dim strExcelBaseFileName As String = System.IO.Path.GetFileNameWithoutExtension(strExcelFileFullPath)
            Dim strExcelExt As String = System.IO.Path.GetExtension(strExcelFileFullPath)
            Dim strTmpExcelFullPath As String = ""
            Dim intAcountToTables As Integer = 0

            Dim xl As New TeldaRix.clsExcel
            ' One application object is obtained once and handed to every table export.
            objAppl = xl.GetExcelApplObj
            For Each dt In ds.Tables
                If intAcountToTables = 0 Then
                    strTmpExcelFullPath = strExcelFileFullPath
                Else
                    Dim strTmpExcelTblName As String = dt.TableName
                    If String.IsNullOrEmpty(strTmpExcelTblName) Then
                        strTmpExcelTblName = "Table-" & intAcountToTables.ToString
                    End If
                    Dim strTmpBaseFileName As String = strExcelBaseFileName & "-" & strTmpExcelTblName & strExcelExt
                    strTmpExcelFullPath = System.IO.Path.Combine(strExcelDir, strTmpBaseFileName)
                End If
                xl.ExportDataTable2Excel(dt, strTmpExcelFullPath, False, objAppl)
                intAcountToTables += 1
            Next
            objAppl = Nothing
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.NotifyThrowAndStoreException)

        End Try
    End Sub

    Friend Function GetDBNullValueKeyString() As String
        Try
            ' Read from the document root, not from the current Export node, so all exports share
            ' one marker; a missing node ends in the catch and gives $NULL$.
            Return _ExpDfnXmlDoc.DocumentElement.SelectSingleNode("Settings/DBNullValueKeyString").InnerText
        Catch ex As Exception
            Return "$NULL$"
        End Try
    End Function

    ''' <summary>
    ''' Adds the trimmed FldName entries of GlobalFldRemoveList to the field list. Without that
    ''' element the list stays empty.
    ''' </summary>
    Friend Sub LoadGlobalFldRemoveList()
        Dim nFldRemoveList As XmlElement = Nothing
        Dim nFld As XmlElement = Nothing

        ' Cleared first so names from a previous Export node don't carry over to the next one.
        _GlobalFldRemoveList.Clear()
        nFldRemoveList = CType(_ExpNode.SelectSingleNode("GlobalFldRemoveList"), XmlElement)
        If nFldRemoveList IsNot Nothing Then
            For Each nFld In nFldRemoveList.SelectNodes("FldName")
                _GlobalFldRemoveList.Add(nFld.InnerText.Trim)
            Next
        End If
    End Sub

    Private Sub InitExpDfnXml()
        Try
            ' Any parse error is only reported; RunExport then works with whatever the document
            ' holds.
            _ExpDfnXmlDoc.LoadXml(_ExpDfnXml)
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
        End Try
    End Sub

    ''' <summary>
    ''' Swaps one of four fixed placeholder tokens in the definition for its stored database
    ''' password, with two of the tokens giving the same value; any other text is returned unchanged
    ''' and used as the password itself.
    ''' </summary>
    Private Function ParseDBUsrPwd(ByVal strPwdIn As String) As String
        ' Platzhalter im Export-Definitionsfile durch das DB-Userpasswort ersetzen
        Select Case strPwdIn
            Case "$SteriBase$"
                Return "<DB-PASSWORD-A>"
            Case "$ABDA$"
                Return "<DB-PASSWORD-B>"
            Case "$LanvoLix$"
                Return "<DB-PASSWORD-C>"
            Case "$QMSMan$"
                Return "<DB-PASSWORD-A>"
            Case Else
        End Select
        Return strPwdIn
    End Function

    ''' <summary>
    ''' Numbers usable in ProcType: Undefined 0, AddInitTable 1, AddParentTables 2, AddChildTable 3,
    ''' AddSingleParentTable 4, IsolatedSqlSelect 100.
    ''' </summary>
    Public Enum ActionTypeEnum As Integer
        Undefined
        AddInitTable
        AddParentTables
        AddChildTable
        AddSingleParentTable
        IsolatedSqlSelect = 100
    End Enum

    ''' <summary>
    ''' Excel is 2, so XML becomes 3 and CSV 4.
    ''' </summary>
    Public Enum ExportFormatEnum As Integer
        Excel = 2
        XML
        CSV
    End Enum

#Region "Funktionen aus Kopie von clsDataImportBL"
    ''' <summary>
    ''' Takes PkFldName from the table's TblInfo entry; without it, uses PK_COLUMN_NAME of the first
    ''' relation row where the table is the parent side. A table that no relation references as
    ''' parent and that has no PkFldName shows a message and gives an empty name.
    ''' </summary>
    Private Function GetTblPrimKeyFldName(ByVal strParentTblName As String) As String
        Dim r() As DataRow = Nothing
        Dim strPKFldName As String = ""
        Dim nTbl As XmlNode = Nothing

        Try
            ' zuerst wird beim XmlNode des Parent-Name gesucht
            ' Der PKFldName muss angegeben werden, wird dort der korrekte Wert dafür hinterlegt
            nTbl = GetTblInfoNode(strParentTblName)
            If nTbl IsNot Nothing Then
                nTbl = nTbl.SelectSingleNode("PkFldName")
                If nTbl IsNot Nothing Then
                    strPKFldName = nTbl.InnerText
                End If
            End If
            If String.IsNullOrEmpty(strPKFldName) Then
                ' in der Relations-Tabelle suchen
                r = _dt_DBRel.Select("PK_TABLE_NAME='" & strParentTblName & "'")
                If r.Length = 0 Then
                    strPKFldName = ""
                    MsgBox("Der PrimKey für die Tabelle " & strParentTblName & " konnte nicht in der Relationen-Tabelle gefunden werden")
                Else
                    strPKFldName = CType(r(0).Item("PK_COLUMN_NAME"), String)
                End If
            End If
            Return strPKFldName
        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.StoreMsgAndException)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Resolves the child table and its foreign key for a parent table. An expression with a dot is
    ''' split directly, taking the first two parts; a plain table name is looked up in the relation
    ''' table: exactly one relation gives its FK_COLUMN_NAME and True, several show a message and
    ''' give False, none gives False.
    ''' </summary>
    Private Function GetChildTblNameAndFldNameOnParentTblName(ByVal strChildTblNameExpression As String,
                                  ByVal strOnParentTblName As String,
                                  ByRef strRet_ChildTblName As String,
                                  ByRef strRet_ChildFldName As String) As Boolean
        Dim relParent As DataTable
        Dim cnt As Integer
        If strChildTblNameExpression.Contains(".") Then
            strRet_ChildTblName = strChildTblNameExpression.Split(".")(0)
            strRet_ChildFldName = strChildTblNameExpression.Split(".")(1)
            Return True
        Else
            strRet_ChildTblName = strChildTblNameExpression
            relParent = clsDBStructureInfo.GetTblChildTblRelationsTbl(strOnParentTblName, _dt_DBRel, strRet_ChildTblName)
            cnt = relParent.Rows.Count
            If cnt = 1 Then
                strRet_ChildFldName = CType(relParent.Rows(0)("FK_COLUMN_NAME"), String)
                Return True
            ElseIf cnt > 1 Then ' Das wird vorläufig übersprungen
                MsgBox("Es gibt mehr als eine Parent-Child-Relation zwischen " & strOnParentTblName & " und " & strChildTblNameExpression & vbNewLine &
                "Es muss die Beziehung in der Export-Dfn spezifiziert werden." & vbNewLine &
                "Bitte die Syntax in der Export-Definition anpassen (DataSourceDfn in Form von '" &
                "TableName.ColumnName' angeben)." & vbNewLine &
                    "Die Child-Tabelle wird nun übersprungen!")
                strRet_ChildTblName = ""
                Return False
            ElseIf cnt = 0 Then
                Return False
            End If
        End If
    End Function

#End Region 'clsDataImportBL


#End Region 'Helper functions
#End Region                                                                                        ' Public Methods

End Class
