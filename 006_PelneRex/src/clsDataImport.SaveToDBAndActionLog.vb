Option Strict Off

Imports System.Xml
Imports System.Data.Common
Imports System.Globalization
Imports System.Xml.Linq

Imports TeldaRix
Imports TeldaRix.clsDataSQLTools
Imports TeldaRix.clsString
Imports TeldaRix.clsErrHandler
Imports TeldaRix.clsToolsDiv
Imports TeldaRix.clsEnums
Imports PelneRexEnums.clsDTrans

Partial Public Class clsDataImport

    Public Function SaveToDB() As Boolean
        'Import data from a deserialized and dataset-converted xml-Source file
        Dim strTblOrder As String = GetDataTablesProcOrder()
        Dim dt As DataTable
        Dim xmlTblNode As XmlNode
        Dim strPrimKeyFldNam As String

        Dim intDataAction As DataActionEnum
        Dim dataTypePrimKey As Type = GetType(String)
        Dim objPrimKeyVal As Object
        Dim enumPrimKeyValGenMode As PrimKeyFldValueGenModeEnum
        Dim objInsertRecFldNamesValues() As Object

        Dim strIDValueSndr As String = ""
        Dim enumDTransContextID As PelneRexEnums.clsDTrans.DTransContextEnum = Nothing

        Dim enumImportResultStat As DataRuleCheckResultEnum
        Dim blnSaveToDBResult As Boolean = False   'wird auf True gesetzt, wenn der Import ohne Fehler abgeschlossen wurde

        Dim enumDbConnState As clsDataSQLTools.CnnOpenRetEnum

        Try
            ' If untranslated values remain, the run stops before the file status or the receiving
            ' database is touched.
            If Not CheckAllDTransValMissingDone(Nothing, True, "", True) Then
                Return False
            End If

            'Status der Import-Datei in XmlMgmInfo auf 'Import gestartet' setzen
            SetSrcDataXmlFileImportStatID(ImportStatEnum.InProgress)

            'Action Log Datatable erstellen für Logging der Insert-Update-Actions:
            _dtActionLog = CreateActionLogTbl()

            ' The returned state is passed to CloseCnnIfOpenedBefore in Finally.
            enumDbConnState = OpenCnn(_cnn_rcvr)

            ' Tables are processed strictly in this list order, and the rows of one table are
            ' finished before the next table starts.
            Dim lstProcOrder As List(Of String) = clsString.ValueListStringToList(strTblOrder, ";", True, True, True)
            For Each strTblName As String In lstProcOrder

                Debug.Print(strTblName)
                RaiseEvent SaveTable2DBStart(strTblName)

                ' Tables that are in the order but absent from the data set, or that have no rows,
                ' produce no log entries.
                dt = _ds_sndr_txt.Tables(strTblName)
                If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                    Continue For
                End If

                'Entspr. xml-Node von dem gerade zu verarbeitenden Table ermitteln...
                xmlTblNode = GetTblNode(_xmlDocImpDfn, strTblName)
                Dim blnInsertAllowed As Boolean = GetInsUpdAllowed(xmlTblNode, DataActionEnum.Insert, "")
                Dim blnUpdateAllowed As Boolean = GetInsUpdAllowed(xmlTblNode, DataActionEnum.Update, "")
                strPrimKeyFldNam = GetTblPrimKeyFldName(xmlTblNode)

                enumPrimKeyValGenMode = GetTblPrimKeyFldValueGenMode(xmlTblNode)
                ' Only one-to-one child tables look up the receiver database to decide between
                ' insert and update.
                Dim blnIsOne2OneChildTbl As Boolean = (enumPrimKeyValGenMode = PrimKeyFldValueGenModeEnum.IsChldTblOfOne2OneRelType)

                'Check if any insert/update is allowed at all within the current xml-table-node
                If AreAllValuesFalse(blnInsertAllowed, blnUpdateAllowed) Then
                    'If xml-table-node does not allow any insert or update action -> log it and skip processing it
                    For Each dr As DataRow In dt.Rows
                        ' Every row of a table that allows neither action gets a log entry with
                        ' data action 0 and success info 0.
                        strIDValueSndr = dr(strPrimKeyFldNam, DataRowVersion.Original).ToString()
                        AddInsUpdLogRec(strTblName, strIDValueSndr, Nothing, 0, 0)
                    Next
                    'Skip processing the current table
                    Continue For
                End If

                'Get the insert- and update-data-rule settings for table
                Dim strDataRuleInsert As String = GetDataRule(xmlTblNode, DataActionEnum.Insert, DataRuleEnum.NewDataRule, "")
                Dim strDataRuleInsertExists As String = GetDataRule(xmlTblNode, DataActionEnum.Insert, DataRuleEnum.ExistDataRule, "")
                Dim strDataRuleUpdate As String = GetDataRule(xmlTblNode, DataActionEnum.Update, DataRuleEnum.NewDataRule, "")
                Dim strDataRuleUpdateExists As String = GetDataRule(xmlTblNode, DataActionEnum.Update, DataRuleEnum.ExistDataRule, "")

                For Each dr As DataRow In dt.Rows

                    ' Values are reset for each row so that a skipped row cannot leave data behind
                    ' for the next row's log or mapping.
                    intDataAction = 0
                    objPrimKeyVal = Nothing
                    strIDValueSndr = ""
                    enumDTransContextID = DTransContextEnum.None

                    ' Rows removed earlier in this run, as children of denied or failed inserts,
                    ' end up here. Reading their Current key further down would throw.
                    If dr.RowState = DataRowState.Deleted Then
                        Continue For
                    End If

                    ' The sender ID is read from the Original version because the Current key may
                    ' hold a placeholder key, or be overwritten with the receiver ID after an
                    ' insert. The log and the ID mapping must keep the sender's own key.
                    strIDValueSndr = dr(strPrimKeyFldNam, DataRowVersion.Original).ToString()

                    RaiseEvent SaveSenderDataRow2DBStarted(strTblName, strIDValueSndr)

                    objPrimKeyVal = dr(strPrimKeyFldNam, DataRowVersion.Current).ToString()
                    ' A key beginning with the missing-value marker means the record is new to the
                    ' receiver, so only an insert is possible.
                    If objPrimKeyVal.ToString().StartsWith(DTransValMissingFldValInitKeyStr) Then

                        If Not blnInsertAllowed Then
                            AddInsUpdLogRec(strTblName, strIDValueSndr, objPrimKeyVal, DataActionEnum.Insert, 0)
                            Continue For
                        ElseIf objPrimKeyVal.ToString().Contains(FldMissingInRawDataIndicatorKeyValue) Then
                            'Skip, if missing value of secondary record fields occure for new datasets to be imported    
                            Continue For
                        ElseIf blnIsOne2OneChildTbl Then
                            'For One2OneChildTbl an insert may only be executed if an entry to table.primkey exists from a previous import process, that inserted a new entry to the parent table!  
                            MsgBox("It is an One2OneChildTbl!  insert is only allowed if parent-table-record was inserted before!")
                            ' One-to-one child rows with a placeholder key are never inserted.
                            ' Each one shows a modal message and is skipped.
                            Continue For
                        End If

                        intDataAction = DataActionEnum.Insert
                        ' The context ID is the second "~"-separated part of the placeholder key,
                        ' so "<prefix>~12~..." gives context 12. A key without "~" throws here,
                        ' and the outer Catch then marks the whole import as failed.
                        enumDTransContextID = CInt(objPrimKeyVal.ToString().Split("~"c)(1))
                        ' The key is cleared so that the insert produces the receiver key
                        ' according to the table's key generation mode.
                        objPrimKeyVal = Nothing

                    Else
                        'convert primary key value (as it was read as string from the xml file) to the primary-key-fld-value datatype
                        objPrimKeyVal = Convert.ChangeType(objPrimKeyVal, System.Type.GetType(GetTblPrimKeyFldDataType(xmlTblNode)), _ci)

                        ''lookup, if record with spec. prim.key value exists in receiver db-table
                        If blnIsOne2OneChildTbl Then

                            Dim objDbLookupResId As Object = Nothing
                            ' A Nothing result means no receiver row has this key, so the row
                            ' becomes an insert.
                            If DLookup(_cnn_rcvr, strTblName, strPrimKeyFldNam, strPrimKeyFldNam, objPrimKeyVal, objDbLookupResId, "") Is Nothing Then
                                intDataAction = DataActionEnum.Insert
                                If Not blnInsertAllowed Then
                                    AddInsUpdLogRec(strTblName, strIDValueSndr, objPrimKeyVal, DataActionEnum.Insert, 0)
                                    'Continue with next record
                                    Continue For
                                End If
                                ' The key is real, so the mapping context comes from the table
                                ' definition instead of a placeholder.
                                enumDTransContextID = GetTblPrimKeyFldDTransContextID(xmlTblNode)
                            Else
                                intDataAction = DataActionEnum.Update
                                If Not blnUpdateAllowed Then
                                    AddInsUpdLogRec(strTblName, strIDValueSndr, objPrimKeyVal, DataActionEnum.Update, 0)
                                    Continue For
                                End If
                            End If

                        Else
                            ' Other tables with a real key are always updates. Rows whose update
                            ' is not allowed are skipped here.
                            intDataAction = DataActionEnum.Update
                            If Not blnUpdateAllowed Then
                                'Continue with next record
                                Continue For
                            End If
                        End If

                    End If

                    'Create insert-record array with field-names followed by corresponding values:
                    objInsertRecFldNamesValues = CreateFieldNamesAndValuesArrayOnDataRow(dr, intDataAction, xmlTblNode, enumPrimKeyValGenMode)

                    'Determine data action (insert or update) for current data-record
                    ''In case of an insert action:
                    If intDataAction = DataActionEnum.Insert Then

                        Dim exc As Exception = Nothing
                        Dim objInsertedId As Object = Nothing

                        'Check compliance of importable dataset with defined primary insert-data-rule:
                        enumImportResultStat = CheckDataRule(dr, intDataAction, strDataRuleInsert, DataRuleEnum.NewDataRule, Nothing, strPrimKeyFldNam)
                        ' Non-compliance includes ErrorOnCheck.
                        If enumImportResultStat <> DataRuleCheckResultEnum.Compliant Then
                            'Insert not allowed regarding insert condition -> note that data row was skipped and log
                            AddInsUpdLogRec(strTblName, strIDValueSndr, Nothing, DataActionEnum.Insert, ActionLogSuccessInfoEnum.DeniedByImpDfnNewDataRule, objInsertRecFldNamesValues)

                            'In case of RelType 3 (One2OneChildTbl) additionally also all child rows have to be removed so that these will not be imported as dependant data later in the import process, even if they potentially are read from file
                            Dim lstChldRows As New List(Of DataRow)
                            ' Removing the child rows only affects tables later in the processing
                            ' order. Those rows are then skipped by the Deleted check when their
                            ' own table is processed.
                            DeletChildRowsOnDataSetRelation(dr, lstChldRows, False)

                            'Process next data-row, since the current row should not be imported
                            Continue For

                        End If
                        'end of check datarule-compliance

                        Try
                            'Execute the insert-action for current row
                            objInsertedId = InsertRecordToDB(_cnn_rcvr, objInsertRecFldNamesValues, strTblName, enumPrimKeyValGenMode, strPrimKeyFldNam, ExHandlingModeEnum.ThrowExc, exc, Nothing)
                            'Check insert-result:
                            If objInsertedId IsNot Nothing Then
                                'If insert-result is NOT equal to Nothing=> insert was successful 
                                If Not blnIsOne2OneChildTbl Then
                                    'For all table-relations other than One2OneChildTbl
                                    'update column corresponding to the primary table key in current source datarow with the value of the just inserted autoincrement numeric ID
                                    'wird leider auch für Autonr - Fld benötigt
                                    dr(strPrimKeyFldNam) = Convert.ChangeType(objInsertedId, dataTypePrimKey, _ci)

                                    'set value-mapping or record in b4-value translation Db
                                    If clsDTrans.SetDTransVal(_cnn_rcvr, _ExtSysID, enumDTransContextID, strIDValueSndr, CStr(Convert.ChangeType(dr(strPrimKeyFldNam), TypeCode.String)), Nothing, Nothing, Nothing, True) <= 0 Then
                                        ' This exception is caught by the inner Catch below. The
                                        ' row then stays unaccepted and gets no success log entry,
                                        ' but the import goes on.
                                        Throw New Exception("Error beim Einfügen eines neuen Datensatzes in die Value-Mapping-Tabelle")
                                    End If
                                End If
                                'update raw data record state from new to existing (the database-record was just inserted!)
                                'write back raw data changes
                                dr.AcceptChanges()
                                'Add a success log entry for current insert action:
                                AddInsUpdLogRec(strTblName, strIDValueSndr, objInsertedId, DataActionEnum.Insert, ActionLogSuccessInfoEnum.Succeeded, objInsertRecFldNamesValues)
                            Else
                                'Add missing success log entry for current insert action:
                                AddInsUpdLogRec(strTblName, strIDValueSndr, objInsertedId, DataActionEnum.Insert, ActionLogSuccessInfoEnum.FailedByException, objInsertRecFldNamesValues)

                                'In case of RelType 3 (One2OneChildTbl) additionally also all child rows have to be removed so that these will not be imported as dependant data later, even if they potentially are read from file
                                Dim lstChldRows As New List(Of DataRow)
                                DeletChildRowsOnDataSetRelation(dr, lstChldRows, False)

                                'Process next data-row, since the current row should not be imported and was actually not inserted due to an error!
                                Continue For
                            End If
                        Catch excInsert As Exception
                            ' Insert errors are displayed and logged, and the child rows are removed.
                            ' The loop continues, and SaveToDB can still finish with status ImportSuccess.
                            DisplayError(excInsert)
                            AddInsUpdLogRec(strTblName, strIDValueSndr, objInsertedId, DataActionEnum.Insert, ActionLogSuccessInfoEnum.FailedByException, objInsertRecFldNamesValues)
                            Dim lstChldRowsExc As New List(Of DataRow)
                            DeletChildRowsOnDataSetRelation(dr, lstChldRowsExc, False)
                        End Try
                        'end of insert branch

                        ''In case of an update action
                    ElseIf intDataAction = DataActionEnum.Update Then
                        If objInsertRecFldNamesValues.Length = 0 Then
                            'if no field values changed, no update is needed  
                            AddInsUpdLogRec(strTblName, strIDValueSndr, objPrimKeyVal, DataActionEnum.Update, ActionLogSuccessInfoEnum.Succeeded, objInsertRecFldNamesValues)
                            'continue with next row
                            Continue For
                        End If

                        'Check compliance of db-dataset, which corresponds to importable dataset (with equal primary key), with defined primary update-data-rule:
                        enumImportResultStat = CheckDataRule(dr, intDataAction, strDataRuleUpdate, DataRuleEnum.NewDataRule, Nothing, strPrimKeyFldNam)
                        ' The update new-data rule is tested against the in-memory sender row. The
                        ' exist rule below is tested against the receiving database.
                        If enumImportResultStat <> DataRuleCheckResultEnum.Compliant Then
                            'Update data set not allowed regarding update condition -> log and skip processing this dataset!
                            AddInsUpdLogRec(strTblName, strIDValueSndr, objPrimKeyVal, DataActionEnum.Update, ActionLogSuccessInfoEnum.DeniedByImpDfnNewDataRule, objInsertRecFldNamesValues)
                            Continue For
                        End If
                        'else: Check compliance of db-dataset, which corresponds to importable dataset (with equal primary key) with current field values, with defined primary exists-data-rule:
                        enumImportResultStat = CheckDataRule(dr, intDataAction, strDataRuleUpdateExists, DataRuleEnum.ExistDataRule, objPrimKeyVal, "")
                        If enumImportResultStat <> DataRuleCheckResultEnum.Compliant Then
                            'Update data set not allowed regarding update condition -> log and skip processing this dataset!
                            AddInsUpdLogRec(strTblName, strIDValueSndr, objPrimKeyVal, DataActionEnum.Update, ActionLogSuccessInfoEnum.DeniedByImpDfnExistDataRule, objInsertRecFldNamesValues)
                            Continue For
                        End If
                        'end of datarule compliance checks

                        Dim rowsAffected As Integer
                        Try
                            rowsAffected = UpdateRecordToDB(_cnn_rcvr, objInsertRecFldNamesValues, strTblName, strPrimKeyFldNam, objPrimKeyVal, Nothing, "", Nothing, False, Nothing)

                            ' Zero affected rows still counts as success. Only a negative result
                            ' raises the error below.
                            If rowsAffected >= 0 Then
                                'update successful executed
                                'write back raw data changes
                                dr.AcceptChanges()
                                'add a success log entry for current update action:
                                AddInsUpdLogRec(strTblName, strIDValueSndr, objPrimKeyVal, DataActionEnum.Update, ActionLogSuccessInfoEnum.Succeeded, objInsertRecFldNamesValues)
                            Else
                                Throw New Exception("Error beim UPDATE to Table" & strTblName & "ID:" & dr(strPrimKeyFldNam).ToString())
                            End If
                        Catch exc As Exception
                            ' Update errors are displayed and logged, the same as insert errors.
                            ' Processing goes on with the next row.
                            DisplayError(exc)
                            AddInsUpdLogRec(strTblName, strIDValueSndr, objPrimKeyVal, DataActionEnum.Update, ActionLogSuccessInfoEnum.FailedByException, objInsertRecFldNamesValues)
                        End Try

                    End If

                Next

            Next

            ' The log is written and the status is set to success only after every table has been
            ' processed. An exception before this point sets ImportError instead.
            RaiseEvent ImportStepStarted("Write Insert-/Update-Log to Xml-SrcFile")
            'Write Insert-/Update-Log to Xml-File:
            WriteInsUpdLogToXmlSrcFile()

            RaiseEvent ImportStepStarted("Set source-data xml-file import-status")
            'Status der Import-Datei in XmlMgmInfo auf 'Import erfolgreich' setzen
            SetSrcDataXmlFileImportStatID(ImportStatEnum.ImportSuccess)
            'Debug-Ausgabe (Nur aktiv, wenn Public Property ShowDebugForms = True (in Produktion immer auf False setzen!!)
            If ShowDebugForms Then clsTools.ShowDataTableInGrid(_dtActionLog, "Log", True)

            'Signal success of import process:
            blnSaveToDBResult = True
            Return blnSaveToDBResult

        Catch ex As Exception
            'Status der Import-Datei in XmlMgmInfo auf 'Import-Fehler' setzen
            SetSrcDataXmlFileImportStatID(ImportStatEnum.ImportError)
            DisplayError(ex)
            blnSaveToDBResult = False
            Return blnSaveToDBResult

        Finally
            'datenbank connection close
            CloseCnnIfOpenedBefore(_cnn_rcvr, enumDbConnState, False)

            ' Raised on every exit from this function, including the early return above, where the
            ' result is False.
            RaiseEvent SaveToDBFinished(blnSaveToDBResult)
        End Try

    End Function

    ''' <summary>
    ''' Returns Compliant when the rule is empty or the action is neither insert nor update.
    ''' </summary>
    Public Function CheckDataRule(ByVal dr_sndr As DataRow, ByVal intDataAction As DataActionEnum, ByVal strRule As String, ByVal intDataRule As DataRuleEnum, Optional ByVal objPrimKeyVal As Object = Nothing, Optional ByVal strPrimKeyFldName As String = "") As DataRuleCheckResultEnum
        'Checks if defined datarule for data action "insert" or "update" was met.
        'Returns: Compliant, if current import dataset complies with defined constraints for the associated insert or update datarule, that should be verified
        'Returns: NotCompliant, if current import dataset complies NOT with defined constraints for the associated insert or update datarule, that should be verified

        Dim strSQL As String = ""
        Dim rowsCount As Integer
        Dim strKritPrimKey As String

        Dim sqlCmd As DbCommand = Nothing
        Dim dbParm As DbParameter
        Dim strSQLConditionClause As String
        Dim refRows_sndr() As DataRow

        Try
            If String.IsNullOrEmpty(strRule) Then
                Return DataRuleCheckResultEnum.Compliant
            End If

            Select Case intDataAction
                Case DataActionEnum.Update
                    Select Case intDataRule
                        Case DataRuleEnum.NewDataRule
                            ' Builds a DataTable.Select filter, not SQL, from key equality and the
                            ' rule. For example, key field ID = 42 and the rule "Status=1" give
                            ' "ID=42 AND (Status=1)". Exactly one matching row is required, so
                            ' duplicate sender keys make the row NotCompliant.
                            strKritPrimKey = strPrimKeyFldName & "=" & CreateSQLText(dr_sndr(strPrimKeyFldName, DataRowVersion.Current), "NULL")
                            strSQLConditionClause = strKritPrimKey & " AND " & "(" & strRule & ")"
                            refRows_sndr = dr_sndr.Table.Select(strSQLConditionClause)
                            rowsCount = refRows_sndr.Length
                            If rowsCount = 1 Then
                                Return DataRuleCheckResultEnum.Compliant
                            Else
                                Return DataRuleCheckResultEnum.NotCompliant
                            End If
                        Case DataRuleEnum.ExistDataRule
                            sqlCmd = _cnn_rcvr.CreateCommand
                            ' The exist rule is SQL run against the receiving database. A non-null
                            ' first value means compliant. The key parameter is added only when
                            ' the rule text names @PrimKeyFldCritVal.
                            sqlCmd.CommandText = strRule
                            If strRule.Contains("@PrimKeyFldCritVal") Then
                                dbParm = sqlCmd.CreateParameter()
                                dbParm.ParameterName = "@PrimKeyFldCritVal"
                                dbParm.Value = objPrimKeyVal
                                sqlCmd.Parameters.Add(dbParm)
                            End If
                            If DLookup(sqlCmd, Nothing) IsNot Nothing Then Return DataRuleCheckResultEnum.Compliant Else Return DataRuleCheckResultEnum.NotCompliant
                        Case Else
                            Throw New Exception("Ungültiger Wert für DataRuleType übergeben!" & intDataRule.ToString)
                    End Select
                Case DataActionEnum.Insert
                    ' For inserts the Current key is usually the placeholder key set before the
                    ' insert.
                    strKritPrimKey = strPrimKeyFldName & "=" & CreateSQLText(dr_sndr(strPrimKeyFldName, DataRowVersion.Current), "NULL")
                    strSQLConditionClause = strKritPrimKey & " AND " & "(" & strRule & ")"
                    refRows_sndr = dr_sndr.Table.Select(strSQLConditionClause)
                    If refRows_sndr.Length = 1 Then
                        Return DataRuleCheckResultEnum.Compliant
                    Else
                        Return DataRuleCheckResultEnum.NotCompliant
                    End If
                Case Else
                    Return DataRuleCheckResultEnum.Compliant
            End Select

        Catch ex As Exception
            DisplayError(ex)
            ' Any error in a check returns ErrorOnCheck. The callers compare against Compliant
            ' only, so a failing check denies the action.
            Return DataRuleCheckResultEnum.ErrorOnCheck
        End Try

    End Function

    ''' <summary>
    ''' The whole file is loaded and saved on each call. The root must contain a MgmtInfo element,
    ''' otherwise this call throws.
    ''' </summary>
    Private Sub SetSrcDataXmlFileImportStatID(ByVal intImpStatID As ImportStatEnum)
        'Warning!!! If an error occures while reading the xml-file or an error occures due to an error 
        'in the generic xml-file creation or if the file is a corrupt file, this subcall possibly leads to an exception because the 
        'xml-load or -save method cannot not create an Xml-List within the xml-file in XmlRoot or cannot set e.g. the import-state-id!
        Dim xmlDoc As XDocument = XDocument.Load(ScrDataXmlFileFullPath)
        Dim xmlDocRootElement As XElement = xmlDoc.Root.Element(_MgmtInfoTblName)

        ' The status is stored as an integer in the ImportStatID child, which is created if it is
        ' missing.
        xmlDocRootElement.SetElementValue("ImportStatID", ValToInt(intImpStatID))

        'write settings to file:
        xmlDoc.Save(ScrDataXmlFileFullPath)

    End Sub

    ''' <summary>
    ''' The definition lists column names and their types in pairs, with ID as the key column.
    ''' </summary>
    Public Shared Function CreateActionLogTbl(Optional ByVal strTblName As String = "ActionLog") As DataTable
        'Erstellt die Datentabelle das Action-Log, welches alle eingefügten und aktualisierten Datensätze enthält
        Return CreateDataTableDfn(New Object() {"ID", GetType(Integer), "TblName", GetType(String), "IDValueSndr", GetType(String),
            "IDValueRcvr", GetType(String), "DataAction", GetType(Integer), "SuccessInfo", GetType(Integer), "UpdChangedColList", GetType(String), "ActionDate", GetType(DateTime)},
            "ID", strTblName, "ID")
    End Function

    ''' <summary>
    ''' Returns the new log ID, or -1 on any failure. The callers ignore the result.
    ''' </summary>
    Private Function AddInsUpdLogRec(ByVal strTblName As String, ByVal strIDValueSndr As String, ByVal objIDValueRcvr As Object, ByVal intDataAction As DataActionEnum,
    ByVal intSuccessInfo As ActionLogSuccessInfoEnum, Optional ByRef objFldNamesAndValues() As Object = Nothing) As Integer
        'fügt der Action-Log-Tabelle einen Eintrag hinzu
        Dim dr As DataRow
        Dim strIDValueRcvr As String = Nothing
        Dim strUpdFldWithValsList As String = Nothing

        Try
            'extract change information (field-names, for which the value were changed) from table:
            If intDataAction = DataActionEnum.Update AndAlso objFldNamesAndValues IsNot Nothing Then
                ' Field names sit at even indexes and values at odd ones. Only the names are
                ' collected, joined with ";".
                For i As Integer = 0 To objFldNamesAndValues.Length - 2 Step 2
                    strUpdFldWithValsList &= ";" & objFldNamesAndValues(i)
                Next
                strUpdFldWithValsList = CutString(strUpdFldWithValsList, ";")
            Else
                strUpdFldWithValsList = Nothing
            End If

            strIDValueRcvr = Convert.ChangeType(objIDValueRcvr, TypeCode.String, _ci)

            dr = _dtActionLog.Rows.Add(New Object() {Nothing, strTblName, strIDValueSndr, objIDValueRcvr, intDataAction, intSuccessInfo, strUpdFldWithValsList, Now()})

            Return dr("ID")

        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Each call appends further log elements to the source file root. Earlier log elements are not
    ''' removed.
    ''' </summary>
    Private Sub WriteInsUpdLogToXmlSrcFile()

        'Write the already imported data to xml-file for logging 
        'create new logging-dataset and copy datatable
        Dim ds_log As New DataSet("Log")
        ds_log.Tables.Add(_dtActionLog.Copy())

        'create xml-docs
        Dim xmlDocImpDataToLog As New XmlDocument, xmlDocSrcFile As New XmlDocument

        Dim dtTmp As DataTable
        'add datatable DataActionEnum
        dtTmp = EnumToDataTable(GetType(DataActionEnum), "ID", " ", "", "", False, "(n/a)")
        dtTmp.TableName = "DataActionEnum"
        ds_log.Tables.Add(dtTmp)
        'add datatable ActionLogSuccessInfoEnum
        dtTmp = EnumToDataTable(GetType(ActionLogSuccessInfoEnum), "ID", " ", "", "", False, "(n/a)")
        dtTmp.TableName = "ActionLogSuccessInfoEnum"
        ds_log.Tables.Add(dtTmp)

        'dataset to xmldoc:
        Dim sw As New System.IO.StringWriter()
        ' IgnoreSchema writes only the data, so no inline schema is added to the source file.
        ds_log.WriteXml(sw, XmlWriteMode.IgnoreSchema)
        xmlDocImpDataToLog.LoadXml(sw.ToString())
        ' The file is reloaded from disk so that the status already saved through XDocument is
        ' kept when the log is appended.
        xmlDocSrcFile.Load(_ScrDataXmlFileFullPath)

        'Append the newly created data to the given source data file
        For Each n As XmlElement In xmlDocImpDataToLog.DocumentElement.ChildNodes
            ' A node must be imported into the target document before it can be appended there.
            Dim elem As XmlElement = CType(xmlDocSrcFile.ImportNode(n, True), XmlElement)
            xmlDocSrcFile.DocumentElement.AppendChild(elem)
        Next

        xmlDocSrcFile.Save(_ScrDataXmlFileFullPath)

    End Sub


End Class
