Imports System.Xml
Imports TeldaRix
Imports PelneRexEnums
Imports IXLAROSqlSrvMgmt

Partial Public Class clsDataImport

#Region " declarations"

    Private _ImpDfnXMLFileFullPath As String = "" 'full path and filename to import definition XML
    Private _xmlDocImpDfn As XmlDocument = Nothing 'XML-Document used to import database record
    Private _nDTransContextSettings As XmlNode '<InsUpdHandling><DTransContextSettings>
    Private _ScrDataXmlFileFullPath As String = "" 'full path and filename to data to be imported (XML-file)
    Private _DataTablesProcOrder As String = "" 'Export will be run in the given order; Semicolon-separated list of data table names
    Private _DataTablesProcOrderList As List(Of String) 'same as _DataTablesProcOrder but as List<string>
    Private _cnn_rcvr As Data.Common.DbConnection 'DB-connection to receiver
    Private _cnnStr_rcvr As String = "" 'Datenbank Verbindung als ConnectionString
    Private _DBrcvrServerName As String = "" 'name of SQL Server server or name or hostname where database is located
    Private _DBrcvrNameOrPath As String = "" 'file path incl. filename, if DB is file-based, else catalog of DB at server
    Private _UsrNameDBrcvr As String = "" 'Username for DB connection if necessary; else empty
    Private _UsrPwdDBrcvr As String = "" 'User password for DB connection if necessary; else empty
    Private _ds_sndr_raw As DataSet = Nothing 'DataSet with original record read from XML 
    Private _ds_sndr_txt As DataSet = Nothing 'DataSet were all fields taken from sender DataSet are converted to String starting with _ds_sndr_raw...
    Private _ds_rcvr_trans As DataSet = Nothing 'Target-DataSet in receiver's DB-storage format, starting with _ds_sndr_txt...
    Private _ds_sndr_txt_HumanDispl As DataSet = Nothing ' Key values converted into human displayable values
    ''' <summary>
    ''' Overwritten in InitImport from the SenderExtSysID in the management info.
    ''' </summary>
    Private _ExtSysID As Integer = 1 'id of external system where records will be imported from
    ''' <summary>
    ''' Overwritten in InitImport from the receiving database.
    ''' </summary>
    Private _ExtApplID As Integer = 1 'id of external application within sending/receiving system where records will be imported from
    Private _MyExtSysID As Integer 'id of external system to which records will be imported to
    Private _MyExtApplID As Integer 'id of external application within receiving system to which records will be imported to
    ''' <summary>
    ''' Used by the cnnStr_rcvr setter and by InitImport to create and build the connection.
    ''' </summary>
    Private _DBSysID As clsDataSQLTools.DBSysEnum = clsDataSQLTools.DBSysEnum.MSSQLServer 'source DB System
    ''' <summary>
    ''' Placeholder inside the import definition that is replaced by the primary key value of the
    ''' current record.
    ''' </summary>
    Private _PrimKeyFldValParamReplaceStr As String = "[$PrimKeyFldVal$]" 'placeholder within imp-dfn-XML, where primary key value of actual record was stored and hat to be used
    Private _FldMissingInRawDataIndicatorKeyValue As String = "$FldMissingInRawData$" 'indicates within imp-dfn, that field value translation should be looked up or Default value be set, because raw data field was missing at sender (in sender's XML-record)
    Private _DBNullKeyString As String = "" '<$NULL$> would be value of <DBNullKeyValue>-node e.g.: <Field2Transl> --> <IfDBNull> --> <DBNullKeyValue>
    Private _TranslateNullStr2DBNull As Boolean = True 'If Null was not set specifically in definition don't push NULL into DB
    Private _DTransValMissingRetKeyStr As String = "" '<$NotFound$> vor value translation return in DataMode=1 (Lookup) and no hit had been generated
    Private _DTransValMissingFldValInitKeyStr As String = "" '<!DTransValMissing!> for value of field to be translated ("-&O(|fldvalue) in combination with FldMissingInRawDataIndicatorKeyValue "$FldMissingInRawData$") will be entered for fldval
    Private _dtDTransValMissing As DataTable = Nothing '<DTransValMissing>-Tabelle in welcher fehlende Translation vor Value-Translate ausgewiesen wird. Wird zur Laufzeit für each Record gefüllt!
    Private _TranslatedDTransContextIDList As List(Of PelneRexEnums.clsDTrans.DTransContextEnum)  'nach Translation einen einzelnen Context wird seine ID hinzugefügt (nur 1 Eintrag pro Context!)
    Private _RelationList As List(Of DataRelation) '<RelationList>
    Private _dtMgmtInfo As DataTable = Nothing '<MgmtInfo>
    Private Const _MgmtInfoTblName As String = "MgmtInfo"
    Private _ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
    Private _dtExpressionColMemo As DataTable = Nothing 'dataTable holding columns that got an expression out of ImpDfn in the form <tablename>.<columnname> --> <Expression>Convert.ToDateTime(SourceRecord.Rows.Item(0).Item(6))*24*60*60</Expression>, out of all <Translation>-DataModes==7
    Private _dtMissingColNameList As DataTable = Nothing 'DataTable holding names of not found columns for error protocol
    Private _LookupTblNamesList As List(Of String) 'List of lookup tables
    Private _DataTblNamesList As List(Of String) 'List of data tables
    Private _PrepareDone As Boolean = False 'wird True wenn Prepare-Schritt erfolgreich verlassen wurde
    Private _ImportTheme As String 'theme of import to specify definitions within ImportList.xml
    Private _ShowDebugForms As Boolean = False
    Private _GetValOnExtApplIDLevelIfNoEntryOnExtSysID As Boolean = False 'True = it will be looked into DTrans.ExtApplID for ExtSysID too, if DTrans.ExtSysID = -1; False = It is explicitly requested for DTrans-entries for ExtSysID to contain at least one entry
    Private _dtDTransReplValLog As DataTable = Nothing 'Tabelle wird gefüllt auf Basis von clsDTrans.nClassValDTransReplacements von clsDTrans.CollectReplMappingInfo
    Private _AllowDTransEdit As Boolean = True 'Erlaubt oder untersagt das Editieren von DTrans-Daten in der Import-Routine (Value replacements)
    ''' <summary>
    ''' Compared against the version attribute of the import definition. When raising it,
    ''' UpdateImpDfn needs a matching step, or older definitions can never be brought up to date.
    ''' </summary>
    Public Const conImpDfnMinVersion As String = "5.0.35.0" 'this minimal version must be used of define new features or with most important changed beeing made

#End Region

#Region " properties"

    Public ReadOnly Property PrepareDone() As Boolean
        Get
            Return _PrepareDone
        End Get
    End Property

    ''' <summary>
    ''' Setzen der Verbindung basierend auf dem ConnectionString
    ''' </summary>
    ''' <value>Connection String</value>
    ''' <remarks>
    ''' </remarks>
    Public Property cnnStr_rcvr() As String
        Get
            ' A live connection's string takes precedence over the stored one.
            If cnn_rcvr IsNot Nothing Then
                Return cnn_rcvr.ConnectionString
            Else
                Return _cnnStr_rcvr
            End If
        End Get
        Set(ByVal Value As String)
            _cnnStr_rcvr = Value
            ' The setter always replaces the connection object with a new one built for the
            ' current DBSysID. DBSysID must therefore be set before the connection string.
            _cnn_rcvr = clsDataSQLTools.CreateCnn(DBSysID, _cnnStr_rcvr)
        End Set
    End Property

    ''' <summary>
    ''' Initiales Setzen der Verbindung
    ''' </summary>
    ''' <value>Verbindung</value>
    ''' <remarks>
    ''' Verwendet durch PrepareExport</remarks>
    Public Property cnn_rcvr() As System.Data.Common.DbConnection
        Get
            Return _cnn_rcvr
        End Get
        Set(ByVal Value As System.Data.Common.DbConnection)
            _cnn_rcvr = Value
            ' Assigning Nothing throws here. A connection with an empty string keeps the
            ' previously stored _cnnStr_rcvr.
            If _cnn_rcvr.ConnectionString.Length > 0 Then
                _cnnStr_rcvr = _cnn_rcvr.ConnectionString
            End If
        End Set
    End Property

    Public Property ds_sndr_txt() As DataSet
        Get
            Return _ds_sndr_txt
        End Get
        Set(ByVal Value As DataSet)
            _ds_sndr_txt = Value
        End Set
    End Property

    ''' <summary>
    ''' file path incl. filename, if DB is file-based, else catalog of DB at server
    ''' </summary>
    ''' <value></value>
    Public Property DBrcvrNameOrPath() As String
        Get
            Return _DBrcvrNameOrPath
        End Get
        Set(ByVal Value As String)
            _DBrcvrNameOrPath = Value
        End Set
    End Property

    Public Property ImpDfnXMLFileFullPath() As String
        Get
            Return _ImpDfnXMLFileFullPath
        End Get
        Set(ByVal Value As String)
            _ImpDfnXMLFileFullPath = Value
        End Set
    End Property

    Public Property dtDTransValMissing() As DataTable
        Get
            Return _dtDTransValMissing
        End Get
        Set(ByVal Value As DataTable)
            _dtDTransValMissing = Value
        End Set
    End Property

    Public Property DTransValMissingFldValInitKeyStr() As String
        Get
            Return _DTransValMissingFldValInitKeyStr
        End Get
        Set(ByVal Value As String)
            _DTransValMissingFldValInitKeyStr = Value
        End Set
    End Property

    Public Property DTransValMissingRetKeyStr() As String
        Get
            Return _DTransValMissingRetKeyStr
        End Get
        Set(ByVal Value As String)
            _DTransValMissingRetKeyStr = Value
        End Set
    End Property

    ''' <summary>
    ''' If set to TRUE (default) Empty Strings will be translated to DBNull
    ''' If set to FALSE we need a standard value to be set within the IfDBNull-Tag
    ''' which then will be pushed to DB
    ''' </summary>
    ''' <value>Boolean</value>
    Public Property TranslateNullStr2DBNull() As Boolean
        Get
            Return _TranslateNullStr2DBNull
        End Get
        Set(ByVal Value As Boolean)
            _TranslateNullStr2DBNull = Value
        End Set
    End Property

    Public Property DBNullKeyString() As String
        Get
            Return _DBNullKeyString
        End Get
        Set(ByVal Value As String)
            _DBNullKeyString = Value
        End Set
    End Property

    ''' <summary>
    ''' Wird als <Key>-Content erwartet. Im Empfänger-ImpDfn muss das Feld so referenziert werden, um temporär mit diesem Inhalt aufgefüllt zu werden, wenn in den Rohdaten kein Inhalt vorhanden war.
    ''' Im Import-Dfn (Empfänger) wird hier bei der Spalte, die es betrifft 
    ''' <FldMissingInRawDataIndicatorKeyValue> geschrieben, wenn der entsprechende Wert in den Rohdaten vom Versender nicht existiert
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' Wird im PrepareExport-Modul ausgewertet</remarks>
    Public Property FldMissingInRawDataIndicatorKeyValue() As String
        Get
            Return _FldMissingInRawDataIndicatorKeyValue
        End Get
        Set(ByVal Value As String)
            _FldMissingInRawDataIndicatorKeyValue = Value
        End Set
    End Property

    Public Property DBSysID() As clsDataSQLTools.DBSysEnum
        Get
            Return _DBSysID
        End Get
        Set(ByVal Value As clsDataSQLTools.DBSysEnum)
            _DBSysID = Value
        End Set
    End Property

    Public ReadOnly Property ExtApplID() As Integer
        Get
            Return _ExtApplID
        End Get
    End Property

    Public Property ExtSysID() As Integer
        Get
            Return _ExtSysID
        End Get
        Set(ByVal Value As Integer)
            _ExtSysID = Value
        End Set
    End Property

    ''' <summary>
    ''' ExtSysID des Systems, in welches in exportiert werden kann
    ''' </summary>
    ''' <value>Integer id of ext. sender system</value>
    ''' <remarks>
    ''' Used to identify entries in IxlaroDTrans only</remarks>
    Public Property MyExtSysID() As Integer
        Get
            Return _MyExtSysID
        End Get
        Set(ByVal Value As Integer)
            _MyExtSysID = Value
        End Set
    End Property

    ''' <summary>
    ''' ExtApplID des Systems, in welches in exportiert werden kann
    ''' </summary>
    ''' <value>Integer id of ext. sender app</value>
    ''' <remarks>
    ''' Used to identify entries in IxlaroDTrans only</remarks>
    Public Property MyExtApplID() As Integer
        Get
            Return _MyExtApplID
        End Get
        Set(ByVal Value As Integer)
            _MyExtApplID = Value
        End Set
    End Property

    Public ReadOnly Property ImportTheme() As String
        Get
            Return _ImportTheme
        End Get
    End Property

    Public Property ds_rcvr_trans() As DataSet
        Get
            Return _ds_rcvr_trans
        End Get
        Set(ByVal Value As DataSet)
            _ds_rcvr_trans = Value
        End Set
    End Property

    Public Property ds_sndr_raw() As DataSet
        Get
            Return _ds_sndr_raw
        End Get
        Set(ByVal Value As DataSet)
            _ds_sndr_raw = Value
        End Set
    End Property

    ''' <summary>
    ''' name of SQL Server server or name or hostname where database is located
    ''' </summary>
    ''' <value></value>
    Public Property DBrcvrServerName() As String
        Get
            Return _DBrcvrServerName
        End Get
        Set(ByVal Value As String)
            _DBrcvrServerName = Value
        End Set
    End Property

    ''' <summary>
    ''' Replacement string used within definitions to get current primary key of record e.g. for PK of parentkey within XmlRecord (ImportRecord)
    ''' </summary>
    ''' <value></value>
    Public Property PrimKeyFldValParamReplaceStr() As String
        Get
            Return _PrimKeyFldValParamReplaceStr
        End Get
        Set(ByVal Value As String)
            _PrimKeyFldValParamReplaceStr = Value
        End Set
    End Property

    ''' <summary>
    ''' Semicolon-separated list of data table names, defining the order of creating an export as XML for a better import later on
    ''' </summary>
    ''' <value></value>
    Public Property DataTablesProcOrder() As String
        Get
            Return _DataTablesProcOrder
        End Get
        Set(ByVal Value As String)
            _DataTablesProcOrder = Value
        End Set
    End Property
    ''' <summary>
    ''' same as <DataTablesProcOrder> but as List<string>
    ''' </summary>
    ''' <value></value>
    Public Property DataTablesProcOrderList() As List(Of String)
        Get
            Return _DataTablesProcOrderList
        End Get
        Set(ByVal Value As List(Of String))
            _DataTablesProcOrderList = Value
        End Set
    End Property

    Public Property ScrDataXmlFileFullPath() As String
        Get
            Return _ScrDataXmlFileFullPath
        End Get
        Set(ByVal Value As String)
            _ScrDataXmlFileFullPath = Value
        End Set
    End Property

    Public Property UsrNameDBrcvr() As String
        Get
            Return _UsrNameDBrcvr
        End Get
        Set(ByVal Value As String)
            _UsrNameDBrcvr = Value
        End Set
    End Property

    Public Property UsrPwdDBrcvr() As String
        Get
            Return _UsrPwdDBrcvr
        End Get
        Set(ByVal Value As String)
            _UsrPwdDBrcvr = Value
        End Set
    End Property

    ''' <summary>
    ''' XML-Document used to import database record
    ''' </summary>
    ''' <value>XmlDocument</value>
    Public Property xmlDocImpDfn() As XmlDocument
        Get
            Return _xmlDocImpDfn
        End Get
        Set(ByVal Value As XmlDocument)
            _xmlDocImpDfn = Value
        End Set
    End Property

    ''' <summary>
    ''' Node containing settings for DTransContext
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property nDTransContextSettings As XmlNode
        Get
            Return _nDTransContextSettings
        End Get
    End Property

    ''' <summary>
    ''' List of relations
    ''' </summary>
    ''' <value>List (Of DataRelation)</value>
    ''' <remarks></remarks>
    Public ReadOnly Property RelationList As List(Of DataRelation)
        Get
            Return _RelationList
        End Get
    End Property

    ''' <summary>
    ''' Soll das Anzeigen von temporären Debug-Formularen hinter dem Exception-Handler unterstützt werden?
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <remarks>Later this will overlay setings from XML-ImpDfn</remarks>
    Public Property ShowDebugForms() As Boolean
        Get
            Return _ShowDebugForms
        End Get
        Set(ByVal Value As Boolean)
            _ShowDebugForms = Value
        End Set
    End Property

    ''' <summary>
    ''' Info where data came from (ExtSysID, ExtApplID,
    ''' date reference and "Theme" for separating between different import tasks per ExtSysID, ExtApplID
    ''' </summary>
    ''' <value></value>
    Public ReadOnly Property dtMgmtInfo() As DataTable
        Get
            Return _dtMgmtInfo
        End Get
    End Property

    ''' <summary>
    ''' True = it will be looked into DTrans.ExtApplID for ExtSysID too, if DTrans.ExtSysID = -1; False = It is explicitly requested for DTrans-entries for ExtSysID to contain at least one entry
    ''' </summary>
    ''' <value></value>
    Public Property GetValOnExtApplIDLevelIfNoEntryOnExtSysID() As Boolean
        Get
            Return _GetValOnExtApplIDLevelIfNoEntryOnExtSysID
        End Get
        Set(ByVal Value As Boolean)
            _GetValOnExtApplIDLevelIfNoEntryOnExtSysID = Value
        End Set
    End Property

    Public ReadOnly Property DTransReplValLog() As DataTable
        Get
            Return _dtDTransReplValLog
        End Get
    End Property

    ''' <summary>
    ''' Allow editing of DTrans values at DB during import
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <remarks></remarks>
    Public Property AllowDTransEdit() As Boolean
        Get
            Return _AllowDTransEdit
        End Get
        Set(ByVal Value As Boolean)
            _AllowDTransEdit = Value
        End Set
    End Property

#End Region

#Region " functions"

    Public Function CheckLic() As Boolean
        Dim msg As String = ""
        Dim LicValid As Boolean = ValdeLin.clsLic.ValidLicExists("IXLARO-Universal-DB-Import", "", "$AutoDetect$", msg, 21)
        ' Any message is shown, also when the licence is valid.
        If Not String.IsNullOrEmpty(msg) Then MsgBox(msg)
        Return LicValid
    End Function

    ''' <summary>
    ''' Function to initiate import
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function InitImport() As Boolean
        ' If an exception occurs before OpenCnn, cnnOpen keeps its default value when the Finally
        ' block passes it on.
        Dim cnnOpen As clsDataSQLTools.CnnOpenRetEnum

        Try

            ' The licence is checked before any connection is opened or data is loaded.
            If CheckLic() = False Then
                Return False
            End If

            ' Uses the stored string when no connection was handed in. If that string is empty
            ' too, the next step builds one from server, database and credentials.
            If cnn_rcvr Is Nothing Then cnn_rcvr = clsDataSQLTools.CreateCnn(DBSysID, cnnStr_rcvr)
            If String.IsNullOrEmpty(cnn_rcvr.ConnectionString) Then
                ' Assigning through the property also creates a new connection object, so cnn_rcvr
                ' refers to a different instance afterwards.
                cnnStr_rcvr = clsDataSQLTools.BuildConnetionString(DBSysID, DBrcvrServerName, DBrcvrNameOrPath, UsrNameDBrcvr, UsrPwdDBrcvr)
            End If
            cnnOpen = clsDataSQLTools.OpenCnn(cnn_rcvr)

            'create empty datasets
            _ds_sndr_raw = LoadSndrDataSet("sndr_raw")
            ' Tables.Item returns Nothing for an unknown name, so a missing MgmtInfo table ends up
            ' in the check below instead of throwing here.
            _dtMgmtInfo = _ds_sndr_raw.Tables.Item(_MgmtInfoTblName)

            'checking record management info
            If _dtMgmtInfo Is Nothing OrElse _dtMgmtInfo.Rows.Count <> 1 Then
                Throw New Exception("Die Mangagement-Info-Tabelle fehlt in den einzulesenen Daten oder hat nicht wie erwartet genau einen Datensatz")
            End If

            ' CInt throws on a DBNull value. A management row without sender or receiver ids ends
            ' in the Catch and InitImport returns False.
            _ExtSysID = CInt(_dtMgmtInfo.Rows(0).Item("SenderExtSysID")) 'set sender Ext.Sys here to know entries to set as replacements values for import
            If Not clsDTrans.ExtSysIDExists(cnn_rcvr, _ExtSysID) Then
                Throw New Exception("Das übergebene Externe System (ExtSysID = " & _ExtSysID.ToString & ") ist in der Ziel-Datenbank nicht definiert!" & vbCrLf &
                                    "Dies muss zunächst definiert werden, um den Vorgang generell starten zu können.")
            End If
            ' The application id is looked up in the receiving database from the sender's
            ' ExtSysID, not read from the management info.
            _ExtApplID = clsDTrans.GetExtApplID_FromExtSysID(cnn_rcvr, _ExtSysID)

            Dim ReceiverExtSysID As Integer = CInt(_dtMgmtInfo.Rows(0).Item("ReceiverExtSysID"))
            ' MyExtSysID and MyExtApplID must be set before InitImport. They have no initial
            ' value, so otherwise 0 is compared with the receiver ids in the data.
            If ReceiverExtSysID <> _MyExtSysID Then
                Throw New Exception("Die ExtSysID's stimmen nicht überein!" & vbCrLf &
                                    "Dieser Import ist vermutlich nicht für den aktuellen Empfänger!" & vbCrLf &
                                    "Eigene ExtSysID: " & _MyExtSysID.ToString & " / Receiver: " & ReceiverExtSysID.ToString)
            End If

            Dim ReceiverExtApplID As Integer = CInt(_dtMgmtInfo.Rows(0).Item("ReceiverExtApplID"))
            If ReceiverExtApplID <> _MyExtApplID Then
                Throw New Exception("Die ExtApplID's stimmen nicht überein!" & vbCrLf &
                                    "Dieser Import ist vermutlich nicht für den aktuellen Empfänger!")
            End If

            ' CStr throws on DBNull, so a theme is mandatory. Together with the sender's ExtSysID
            ' it selects the import definition file.
            _ImportTheme = CStr(_dtMgmtInfo.Rows(0).Item("Theme"))

            'full path and filename to import definition XML (has to be done after loading datesets, so we already have the _ExtSysID)
            Dim FullPathFileName As String = clsDTrans.GetImpDfnFilePathOnExtSysID(cnn_rcvr, _ExtSysID, _ImportTheme)
            ImpDfnXMLFileFullPath = FullPathFileName
            ' Aborts when the lookup returned no path or the file does not exist. LoadImpDfn is
            ' only reached with an existing file.
            If String.IsNullOrEmpty(_ImpDfnXMLFileFullPath) OrElse IO.File.Exists(_ImpDfnXMLFileFullPath) = False Then
                Throw New Exception("Der Pfad zur Importdefinition ist nicht gesetzt oder der Pfad ist nicht verfügbar!" & vbCrLf & "Imp-Dfn:" & clsNullAndNothing.Nz(_ImpDfnXMLFileFullPath, "---"))
            End If

            'Load Import-definition into XML-Structure not depending on Dataset and so independent from existing columns
            'Check for version of Import Definition, which needs to be matched in order to work, updated to, if possible
            _xmlDocImpDfn = LoadImpDfn()
            If CheckImpDfnVersion(conImpDfnMinVersion) = False Then
                If MsgBox("Die verwendete Import-Definition benötigt zunächst ein Update." & vbCrLf & vbCrLf &
                                    "Dieses nun durchführen?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question) = MsgBoxResult.Ok Then
                    If UpdateImpDfn(_ImpDfnXMLFileFullPath) Then
                        ' Reloading is required because UpdateImpDfn wrote only to the file on
                        ' disk.
                        _xmlDocImpDfn = LoadImpDfn() 'reload updated ImpDfn
                    Else
                        Throw New Exception("Update der Import-Definition fehlgeschlagen." & vbCrLf & _ImpDfnXMLFileFullPath)
                    End If
                Else
                    ' Cancelling the update aborts the import. An outdated definition is never
                    ' used.
                    Throw New Exception("Die verwendete Import-Definition benötigt zunächst ein Update. Update vom User abgebrochen.")
                End If
            End If

            'get order to process data import loop in
            DataTablesProcOrder = CStr(GetDataTablesProcOrder())
            ' The list keeps the order of the semicolon-separated names, for example "A;B" gives A
            ' then B.
            DataTablesProcOrderList = clsString.ValueListStringToList(DataTablesProcOrder, ";")

            ' These assignments override any values a caller set before InitImport. The key
            ' strings and the DBNull handling are fixed per import.
            DBNullKeyString = "$NULL$" 'definition of DB NULL value replacement string within XML definition
            TranslateNullStr2DBNull = True 'If Null was not set specifically in definition don't push NULL into DB
            'set DTransVal lookup result for missing translations which generate an Error message additionally in errLog
            DTransValMissingRetKeyStr = "$NotFound$"
            DTransValMissingFldValInitKeyStr = "!DTransValMissing!"
            ' SelectSingleNode returns Nothing when the node is absent, so _nDTransContextSettings
            ' may be Nothing after this.
            _nDTransContextSettings = xmlDocImpDfn.DocumentElement.SelectSingleNode("InsUpdHandling/DTransContextSettings") 'load DTransContext definitions from XML definition

            'create DTransValMissing table stub
            CreateDTransValMissingTable()
            'create _TranslatedDTransContextIDList to register DTransContext beeing processed before
            _TranslatedDTransContextIDList = New List(Of PelneRexEnums.clsDTrans.DTransContextEnum)

            'create _dtExpressionColMemo DataTable to memorize, which column holds expression for insert update later on
            CreateExpressionColMemoTable()

            'create an XmlDocument to be used to reflect missing source column names
            CreateColumnNameMissingTable()

            Return True

        Catch ex As Exception
            ' All failures are shown to the user here and reported only as False. Callers get no
            ' exception.
            clsErrHandler.DisplayError(ex)
            Return False
        Finally
            ' Runs on success and failure alike, so the connection state after InitImport depends
            ' on how it was passed in.
            clsDataSQLTools.CloseCnnIfOpenedBefore(cnn_rcvr, cnnOpen, False)
        End Try

    End Function

    ''' <summary>
    ''' Enables comparison of current RunGUI's FileVersion and ImpDfn's version,
    ''' to check for compatibility with minimum version of ImpDfn
    ''' </summary>
    ''' <returns>Version as Version type</returns>
    ''' <remarks>It only be checked for the whole number to be at same level, if both have the same first number;
    ''' before that it will be checked if first number is lower, what will result into comparison of file versions no longer match</remarks>
    Public Function GetImpDfnVersion() As Version
        Try
            If _xmlDocImpDfn Is Nothing Then _xmlDocImpDfn = LoadImpDfn()
            ' A missing or empty version attribute makes New Version throw, so this returns
            ' 0.0.0.0. That is below any minimum, so InitImport then asks for an update instead of
            ' failing outright.
            Return New Version(_xmlDocImpDfn.DocumentElement.GetAttribute("version"))
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return New Version("0.0.0.0")
        End Try
    End Function

    ''' <summary>
    ''' Enables comparison of current RunGUI's FileVersion and ImpDfn's version,
    ''' to check for compatibility with minimum version of ImpDfn
    ''' </summary>
    ''' <param name="strMinVersion">[Optional] Minimal version to be available or set as default</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function CheckImpDfnVersion(Optional ByVal strMinVersion As String = conImpDfnMinVersion) As Boolean
        Dim VersImpDfn As Version = GetImpDfnVersion() 'Version used in loaded Import-Definition file
        Dim VersMin As New Version(strMinVersion) 'Minimal version to be available or set as default

        Return VersImpDfn.CompareTo(VersMin) >= 0
    End Function

    ''' <summary>
    ''' Enables comparison of current RunGUI's FileVersion and ImpDfn's version,
    ''' to check for compatibility with minimum version of ImpDfn
    ''' </summary>
    ''' <param name="strImpDfnFullPath">Full path to Import definition</param>
    ''' <returns>Boolean</returns>
    ''' <remarks>It only be checked for the whole number to be at same level, if both have the same first number;
    ''' before that it will be checked if first number is lower, what will result into comparison of file versions no longer match</remarks>
    Public Function UpdateImpDfn(ByVal strImpDfnFullPath As String) As Boolean
        ' The version is read from the already loaded definition, not from strImpDfnFullPath, so
        ' both must refer to the same file.
        Dim VersImpDfn As Version = GetImpDfnVersion() 'Version used in loaded Import-Definition file
        Dim Success As Boolean = False

        Try
            'does definition need an update at 5.0.35.0?
            If VersImpDfn.CompareTo(New Version(conImpDfnMinVersion)) < 0 Then
                Success = UpdateImpDfn_5_0_35_0(strImpDfnFullPath)
            End If

            Return Success

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' add default to existing ImpDfn entries <DataMode>0 "not defined" to
    ''' <IfDBNull>
    ''' <DataMode>0</DataMode><DataModeVal/>
    ''' </IfDBNull>
    ''' as there was none before
    ''' and save
    ''' </summary>
    ''' <param name="strImpDfnFullPath"></param>
    ''' <returns></returns>
    ''' <remarks>No need to do a file-backup, as it's only looking for empty nodes</remarks>
    Private Function UpdateImpDfn_5_0_35_0(ByVal strImpDfnFullPath As String) As Boolean
        Try
            Dim xDataModeVal As String = FldDataModeEnum.NotDefined.ToString("D")
            ' This loads the file into its own document, so _xmlDocImpDfn still holds the old
            ' contents until the caller reloads it.
            Dim xDoc As New XmlDocument 'used to modify DataModel from dataset or _xmlDocImpDfn

            xDoc.Load(strImpDfnFullPath)
            For Each xNode As XmlNode In xDoc.DocumentElement.SelectNodes("InsUpdHandling//IfDBNull")
                ' Every IfDBNull below InsUpdHandling, at any depth, gets DataMode overwritten
                ' with the numeric value of NotDefined ("D" formats the enum as its integer),
                ' whatever it held before.
                xNode.SelectSingleNode("DataMode").InnerText = xDataModeVal
                ' If an IfDBNull lacks a DataMode or DataModeVal child, SelectSingleNode returns
                ' Nothing and the exception ends the update. The file is saved only after the
                ' loop, so it stays unchanged.
                With CType(xNode.SelectSingleNode("DataModeVal"), XmlElement)
                    ' IsEmpty = True removes any content and writes the element as <DataModeVal
                    ' />.
                    .IsEmpty = True
                End With
            Next

            'change version
            xDoc.DocumentElement.SetAttribute("version", conImpDfnMinVersion)
            xDoc.Save(strImpDfnFullPath)

            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return False
        End Try
    End Function

#End Region

#Region " events"

    Public Event ImportStepStarted As ImportStepStartedEventHandler
    Public Event PrepareImportTableStart As PrepareImportTableStartEventHandler
    ''' <summary>
    ''' Start eines einzelnen Sender-Records, jederzeitiger Abbruch im GUI-Level mit Ausgabe wie weit gekommen
    ''' </summary>
    ''' <remarks></remarks>
    Public Event TranslateSenderDataRowStarted As TranslateSenderDataRowStartedEventHandler
    Public Event SaveTable2DBStart As SaveTable2DBStartEventHandler
    Public Event SaveSenderDataRow2DBStarted As SaveSenderDataRow2DBStartedEventHandler

    Public Delegate Sub ImportStepStartedEventHandler(ByVal strStepDescription As String)
    Public Delegate Sub PrepareImportTableStartEventHandler(ByVal strTblName As String)
    Public Delegate Sub TranslateSenderDataRowStartedEventHandler(ByVal strTblName As String, ByVal strPrimKeyExtID As String)
    Public Delegate Sub SaveTable2DBStartEventHandler(ByVal strTblName As String)
    Public Delegate Sub SaveSenderDataRow2DBStartedEventHandler(ByVal strTblName As String, ByVal strPrimKeyExtID As String)
    Public Delegate Sub SaveToDBFinishedEventHandler(ByVal blnSuccess As Boolean)

#End Region

#Region " declarations"

    Private _dtActionLog As DataTable = Nothing 'Im Quellcode-Modus mit einem Mindestmaß an Daten gefüllte Tabelle, welche in ein IXLARO-Fehlerprotokoll übergeführt werden kann. Sie enthalt eine Spalte Keys und ActVal mit Key als Spaltenname uam ihn entsprechend für die Ausgabe gründen zu können

    ''' <summary>
    ''' Marks a field whose text holds only the initial text for a new temporary id.
    ''' </summary>
    Private _TmpIDValInitKeyStr As String = "!TmpIDVal!" 'if value of temp float or DateTime field could not be converted to datatype specified in XML definition, fldText will only contain INITIAL text to be used as new ID
    Private _ReverseMappingDone As Boolean = False 'true if mapping was done

#End Region


End Class
