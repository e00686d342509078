Imports System.Data.Common
Imports System.IO
Imports System.Globalization
Imports System.ComponentModel
Imports PelneRexEnums

Imports TeldaRix
Imports TeldaRix.clsDataSQLTools
Imports TeldaRix.clsEnums
Imports TeldaRix.clsString
Imports TeldaRix.clsToolsDiv
Imports TeldaRix.clsNullAndNothing
Imports TeldaRix.clsErrHandler

Imports PelneRexEnums.clsDTrans
Imports PelneRexEnums.clsEnums


Partial Public Class clsDataImport

    ' Standard-Datenprovider-Variablen



#Region "- - EvalSenderDataSet and TransferSenderDataSet2ReceiverDataTrans - -"
    ''' <summary>
    ''' "Übersetzt" den Sender-DataSet vom "physischen" Schema des Senders in das von
    ''' "ds_sndr_txt" vorgegebene "Zielschema".
    ''' Dabei werden alle Daten als Text(String-)-Daten gespeichert und es wird hinsichtlich
    ''' Spaltennamen etc. das (gleiche) Schema wie im DataSet "ds_sndr_txt" verwendet
    ''' </summary>
    ''' <param name="ci">CultureInfo für Datenkonvertierungen </param>
    ''' <param name="blnClearTextDataSetInitially">Wenn False, wird der Inhalt des ds_sndr_txt nicht zu Beginn der Methode bereinigt. True ist hingegen Default.</param>
    ''' <returns>Nothing</returns>
    ''' <remarks>bei der Konvertierung von String nach Datum ist es sinnvoll, CultureInfo.InvariantCulture bzw. CultureInfo.GetCultureInfo("de-DE") als Culture Info zu verwenden!?</remarks>
    Public Function TransferSndrRawData2SndrTextData(Optional ByVal ci As CultureInfo = Nothing, Optional ByVal blnClearTextDataSetInitially As Boolean = True)

        Dim rv
        Dim dt_snd_raw As DataTable = Nothing
        Dim dt_snd_txt As DataTable = Nothing
        Dim dr_snd_raw As DataRow = Nothing
        Dim dr_snd_txt As DataRow = Nothing
        Dim col_snd_raw As DataColumn = Nothing
        Dim col_snd_txt As DataColumn = Nothing
        Dim txt As String = ""
        Dim TblName As String = ""

        Dim cnstr As Constraint
        Dim listAllRemovedConstraints As List(Of Constraint)

        Dim checkColName As String

        Dim dbType_Str As Type = GetType(String)

        Dim listConstraintsThatCouldNotBeAdded As List(Of Constraint)
        Dim okMsgStr As String

        Try
            If (ci Is Nothing) Then ci = CultureInfo.InvariantCulture

            ''  - löschen des Sender-Text-DataSet
            If (blnClearTextDataSetInitially = True) Then ds_sndr_txt.Clear()

            '  alle IDDispDatTyp.User_Named_ID-Relationen auf der obersten Ebene im Textdatenset löschen, da wir diese sowieso später neu aufbauen; 
            '  dies muss vor dem Import/der Übersetzung der Daten geschehen, damit die Daten auch ohne Beachtung der Reihenfolge "eingespielt" bzw. übersetzt
            '  werden können!
            listAllRemovedConstraints = TeldaRix.clsDataSQLTools.RemoveConstraintsFromDataSet(_ds_sndr_txt, True, False)

            ' Only the constraints that remain, such as unique and primary keys, are checked,
            ' and each row is checked as it is added.
            ds_sndr_txt.EnforceConstraints = True


            '  Sender-DataTables-Schleife
            For Each dt_snd_txt In _ds_sndr_txt.Tables

                TblName = dt_snd_txt.TableName
                Debug.Print(TblName)

                '  Zugehörige Datatable der Sender-Raw-Daten suchen
                dt_snd_raw = ds_sndr_raw.Tables(TblName)
                If (dt_snd_raw Is Nothing) Then
                    ' Text tables with no raw counterpart are skipped, and no missing columns
                    ' are recorded for them.
                    Continue For
                End If


                '  im Raw-DataTable fehlende Columns vermerken
                For Each col_snd_txt In dt_snd_txt.Columns
                    If (dt_snd_raw.Columns(col_snd_txt.ColumnName) Is Nothing) Then
                        ' Rows hold Nothing, the table name and the column name; the filter
                        ' below reads TblName and ColName. The list is not cleared in this
                        ' method, so entries from earlier runs remain.
                        _dtMissingColNameList.Rows.Add({Nothing, TblName, col_snd_txt.ColumnName})
                    End If
                Next


                '  Schleife durch alle Sender-Datensätze der Sender-Raw-Tabelle ---------------------------------
                For Each dr_snd_raw In dt_snd_raw.Rows
                    ' Columns skipped below, such as read-only ones, keep the defaults given
                    ' by NewRow.
                    dr_snd_txt = dt_snd_txt.NewRow

                    '  Schleife durch alle Columns des _Sender-Raw_-DataTables
                    For Each col_snd_raw In dt_snd_raw.Columns

                        '  Sender-Text-File-Column
                        col_snd_txt = dt_snd_txt.Columns(col_snd_raw.ColumnName)
                        If (col_snd_txt Is Nothing) Then
                            ' Raw columns with no counterpart in the text table are dropped.
                            Continue For
                        End If

                        '  es dürfen hier nur nicht read_only Columns bearbeitet werden, da sonst eine ReadOnly Daten-Übertragungs-Exception auftritt
                        '  (z.B. ist die Column ID_DatDefEXP_AppID_GP immer ReadOnly)
                        If (col_snd_txt.ReadOnly = False) Then
                            ' DBNull converts to an empty string here, and formatting of dates
                            ' and numbers follows ci.
                            txt = CStr(Convert.ChangeType(dr_snd_raw(col_snd_raw.ColumnName), dbType_Str, ci))
                            '  On conversion via CDate(DataRowObj) DB-NULL would be translated into "{}"!
                            If (txt.Length = 0) Then txt = DBNullKeyString
                            ' A raw DB null, an empty string and a value equal to
                            ' DBNullKeyString in any casing all end up as the same empty input
                            ' to NullStrOrNothing2DBNull.
                            dr_snd_txt(col_snd_txt.ColumnName) = NullStrOrNothing2DBNull(IIf(txt.Equals(DBNullKeyString, StringComparison.OrdinalIgnoreCase), String.Empty, txt), TranslateNullStr2DBNull)
                        End If
                    Next  ' *** Ende Schleife durch alle Columns des _Sender-Raw_-DataTables


                    '  *** Start Schleife durch alle Columns des _Sender-Text_-DataTables
                    '  damit wir auch jene Werte aufnehmen, die z.B. als "Missing in Raw-Sender-Data" markiert werden
                    For Each col_snd_txt In dt_snd_txt.Columns

                        '  jeweilige Column in dt_snd_raw suchen
                        col_snd_raw = dt_snd_raw.Columns(col_snd_txt.ColumnName)

                        '  wenn die Column nicht im Raw-Sender-DataTable vorkommt --> den "Missing"-Indikator eintragen
                        If (col_snd_raw Is Nothing) Then
                            '  besondere Behandlung von Unique-ID's
                            txt = FldMissingInRawDataIndicatorKeyValue
                            If (col_snd_txt.Unique = True) Then
                                ' Each row gets a new Guid because several rows carrying the
                                ' same marker in a unique column would break the unique
                                ' constraint on Rows.Add.
                                txt = txt & "~" & System.Guid.NewGuid.ToString
                            Else
                                '  Columns, die nicht im Raw-Sender-File vorhanden sind -> Indikator mit "X" abspeichern
                                txt = txt & "~" & "X"
                            End If
                            dr_snd_txt(col_snd_txt.ColumnName) = txt
                        End If
                    Next
                    '  *** Ende Schleife durch alle Columns des _Sender-Text_-DataTables

                    '  jetzt die DataRow in den Text-DataTable übertragen -> wenn alle CheckContraints eingeschalten sind (.EnforceConstraints = True)
                    '  können nur konsistente Daten in die TextTabellen geschrieben werden 
                    dt_snd_txt.Rows.Add(dr_snd_txt)

                Next  ' *** Ende Schleife durch alle Sender-Datensätze der Sender-Raw-Tabelle ------------------

                ' Rows are marked Unchanged once the table is loaded.
                dt_snd_txt.AcceptChanges()

            Next  '  *** Ende der Sender-DataTables-Schleife

            '  aus "listAllRemovedConstraints" alle ForeignKeyConstraints entfernen, die auf fehlende Columns Bezug nehmen
            Dim listForeignKeyConstraintsToRemove As New List(Of Constraint)
            If (_dtMissingColNameList.Rows.Count > 0) Then
                For Each dt_snd_txt In _ds_sndr_txt.Tables
                    TblName = dt_snd_txt.TableName

                    Dim drTmpList As DataRow() = _dtMissingColNameList.Select("TblName=" & CreateSQLText(TblName, "NULL"))
                    If (drTmpList.Length > 0) Then
                        For Each cnstr In listAllRemovedConstraints
                            If (cnstr.Table.TableName.Equals(TblName, StringComparison.OrdinalIgnoreCase) = True) Then

                                If (cnstr.GetType() Is GetType(ForeignKeyConstraint)) Then
                                    Dim col = CType(cnstr, ForeignKeyConstraint)

                                    '  *** nachsehen, ob die Col fehlt
                                    For Each dr_String As DataRow In drTmpList
                                        checkColName = CStr(dr_String("ColName"))
                                        ' Only the first column of a foreign key is compared
                                        ' with the missing names.
                                        If (checkColName.Equals(col.Columns(0).ColumnName, StringComparison.OrdinalIgnoreCase) = True) Then
                                            listForeignKeyConstraintsToRemove.Add(cnstr)
                                        End If
                                    Next
                                End If

                            End If
                        Next
                    End If
                Next
            End If

            '  jene Constraints aus der "listAllRemovedConstraints" entfernen, die auf fehlende Columns Bezug nehmen -> diese
            '  können nach der "Übersetzung" des Sender-Textdatensatzes nicht wieder hinzugefügt werden
            If (listForeignKeyConstraintsToRemove.Count > 0) Then
                For Each cnstr In listForeignKeyConstraintsToRemove
                    listAllRemovedConstraints.Remove(cnstr)
                Next
            End If


            okMsgStr = ""
            ' okMsgStr is filled with details of the constraints that fail. Those failures are
            ' shown, but the method carries on.
            listConstraintsThatCouldNotBeAdded = AddContraintsToDataSet(_ds_sndr_txt, listAllRemovedConstraints, False, True, okMsgStr)
            If (listConstraintsThatCouldNotBeAdded.Count > 0) Then
                okMsgStr = CreateConstraintInfoMsg(listConstraintsThatCouldNotBeAdded, 3) & vbCrLf & New String("-"c, 25) & vbCrLf & "Details:" & vbCrLf & okMsgStr
                Call New TeldaRix.clsToolsDiv().DisplayText(okMsgStr,
                                                   "Relationen / ForeignKey-Constraints, die nicht hergestellt werden können / Die Daten des Senders müssen entsprechend vervollständigt werden!",
                                                   "", TeldaRix.clsEnums.ShowFormMode.Modal, "", 0.0F)
            End If


            ' The function always returns Nothing, both on success and after an error, so
            ' errors are only visible through the message boxes.
            rv = Nothing

        Catch ex As System.Exception
            DisplayError(ex, "", ExHandlingModeEnum.ErrMsgBox, TeldaRix.clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            rv = Nothing
        End Try

        Return rv
    End Function

    ''' <summary>
    ''' Übersetzt alle DataTables befindlichen Sender-Textdaten in den _ds_sndr_text vorangeordneten Schema-Definitionen (von xmlDocImpDfn eingelesen).
    ''' 
    ''' Hier werden nur die PrimKey-Spalten übersetzt.
    ''' Bei der Empfänger-DB ist es evtl. mit extremem Aufwand verbunden, autonome PrimKeys zu "manipulieren" (d.h. sie gleich mit dem Wert und Typ zu
    ''' setzen, wie sie vom "Sender" gewünscht sind)
    ''' In diesem Fall wird folglich immer nur von der Empfänger-DB PrimKey-Spalten auf die Sender-Daten gemappt (zurück).
    ''' </summary>
    Private Function TranslateSndrDataSetTxt() As Boolean

        Dim r_TblName As String
        Dim dtSndr As DataTable
        Dim nTblSchema As Xml.XmlNode
        Dim intDTransContextID As DTransContextEnum

        Try

            ' Translate the PrimKey Column seperately before the ForeignKey Columns to avoid NullConstraint Errors!
            For Each r_TblName In DataTablesProcOrderList

                ' Fire Event
                RaiseEvent PrepareImportTableStart(r_TblName)

                intDTransContextID = GetDTransContextIDByTblName(r_TblName)
                ' Tables without a positive DTransContextID are not translated.
                If (CInt(intDTransContextID) <= 0) Then
                    Continue For
                End If

                nTblSchema = GetTblNode(xmlDocImpDfn, r_TblName)
                dtSndr = ds_sndr_txt.Tables(r_TblName)
                Debug.Print("Translate: " & r_TblName)
                Dim transColMode As TranslateColumnModeEnum = TranslateColumnModeEnum.PrimKeyColOnly
                ' A result below zero is a failure, while zero (for example, no sender table)
                ' counts as success. Tables translated before a failing one stay translated.
                If (TranslateSndrTblTxt(dtSndr, nTblSchema, transColMode) < 0) Then
                    MsgBox("Tabelle " & r_TblName & " kann nicht korrekt übersetzt werden! Bitte Import NICHT durchführen!")
                    Return False
                Else
                    ' The mode is fixed to PrimKeyColOnly above, so every table that
                    ' translates gets its context recorded.
                    If (transColMode And TranslateColumnModeEnum.PrimKeyColOnly) = TranslateColumnModeEnum.PrimKeyColOnly Then
                        ' Save the DTransContextID already translated to avoid a rewrite of their raw values in the second loop
                        _TranslatedDTransContextIDList.Add(intDTransContextID)
                    End If
                End If
            Next

            Return True

        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.ErrMsgBox, TeldaRix.clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the count of Rows with no DTransValError or -Irritation
    ''' </summary>
    Public Function TranslateSndrTblTxt(ByVal dtSndr As DataTable,
                                           ByVal nTblParam As Xml.XmlNode,
                                           ByVal intTranslateColumnModeID As TranslateColumnModeEnum) As Integer

        Dim dr As DataRow
        Dim dt_snd_txt_rowcount As Integer = 0
        ' intRet_DataAction is overwritten by every row, while intRet_DTransValMissingCnt adds
        ' up across all rows and both passes.
        Dim intRet_DataAction As clsDataSQLTools.DataActionEnum = 0
        Dim intRet_DTransValMissingCnt As Integer = 0

        Try
            ' A missing table counts as zero rows, which callers treat as success.
            If (dtSndr Is Nothing) Then Return 0

            '  alle DTrans Check-Spalten des Senders auf der Ebene des DataTables ermitteln
            Dim DTransColList As List(Of DataColumn) = CreateTableDTransColList(nTblParam, intTranslateColumnModeID)


            '  alle Daten-Rows auf Basis der originären Translate-Methode entsprechend übersetzen
            '  aufteilen auf primKeyCol und RestCols, da die PrimKeyCol_Trans noch "negative" IDs haben kann, die in der Datenbank noch anders lauten!
            If (intTranslateColumnModeID And TranslateColumnModeEnum.PrimKeyColOnly) = TranslateColumnModeEnum.PrimKeyColOnly Then

                ' Each successful row is counted once per pass, so with both mode flags a
                ' table of 10 rows returns 20.
                For Each dr In dtSndr.Rows
                    If (CBool(TranslateSndrDataRowTxt(dr, nTblParam, DTransColList, TranslateColumnModeEnum.PrimKeyColOnly, intRet_DataAction, intRet_DTransValMissingCnt)) = True) Then
                        dt_snd_txt_rowcount += 1
                    Else
                        ' The first failing row stops the table. Rows already processed are
                        ' not undone.
                        Return -1
                    End If
                Next

            End If

            If (intTranslateColumnModeID And TranslateColumnModeEnum.AllButPrimKeyCol) = TranslateColumnModeEnum.AllButPrimKeyCol Then

                For Each dr In dtSndr.Rows
                    If (CBool(TranslateSndrDataRowTxt(dr, nTblParam, DTransColList, TranslateColumnModeEnum.AllButPrimKeyCol, intRet_DataAction, intRet_DTransValMissingCnt)) = True) Then
                        dt_snd_txt_rowcount += 1
                    Else
                        Return -1
                    End If
                Next

            End If

            Return dt_snd_txt_rowcount

        Catch ex As System.Exception
            DisplayError(ex, "", ExHandlingModeEnum.ErrMsgBox, TeldaRix.clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Translate the Datarow's Snd Values in its PK Columns into Rec Values corresponding to DTransLogic
    ''' </summary>
    ''' <param name="dr_sndr_txt">Row of the Sender Text Data Table</param>
    ''' <param name="DTransColList">List of Columns where DTransOnRecLvlEnabled should be translated into Receiver Values</param>
    ''' <param name="intTranslateColumnModeID"> Trans only PrimKeyCol</param>
    Public Function TranslateSndrDataRowTxt(ByVal dr_sndr_txt As DataRow,
                                               ByVal nTblParam As Xml.XmlNode,
                                               ByVal DTransColList As List(Of DataColumn),
                                               ByVal intTranslateColumnModeID As TranslateColumnModeEnum,
                                               ByRef intRet_DataAction As clsDataSQLTools.DataActionEnum,
                                               Optional ByRef intRet_DTransValMissingCnt As Integer = 0)

        Dim TblName As String = ""

        Dim DTransCol As DataColumn = Nothing

        Dim txtFldNCol As String = ""

        Dim PrimKeyCol As DataColumn = Nothing


        Dim PrimKeyCrit As String = ""

        Dim PrimKeyFieldName As String = ""
        Dim PrimKeyFieldDType As String
        Dim PrimKeyDtransContextID As Integer

        Dim txt As String = ""
        Dim txtRcvrVal As String = ""

        Dim PrimKeyTranslatedColAsString As String = ""

        Dim DTransContextID As DTransContextEnum

        Dim xmlNode_SchemaDefOfTblOrColumn As Xml.XmlNode = Nothing

        Dim NullStr2DBNull As Boolean
        Dim DBNullKeyStr As String = ""
        Dim blnRecordExists As Boolean


        Dim currentSenderPrimKey_Raw As String = ""
        Dim blnRecLevelPrimKeyExists As Boolean


        Try

            TblName = GetTblTblName(nTblParam)
            PrimKeyFieldName = GetTblPrimKeyFldName(nTblParam)
            ' The primary-key column comes from the receiver schema, not from the sender text
            ' table; the comparison in the column loop depends on this.
            PrimKeyCol = ds_rcvr_trans.Tables(TblName).Columns(PrimKeyFieldName)

            PrimKeyFieldDType = GetTblPrimKeyFldDataType(nTblParam)

            PrimKeyDtransContextID = GetTblPrimKeyFldDTransContextID(nTblParam)
            xmlNode_SchemaDefOfTblOrColumn = GetTblFldNode(nTblParam, PrimKeyFieldName)

            '  values necessary for the translation of snd to rec and on dt-check
            NullStr2DBNull = Boolean.Parse(GetTblFldNodeValue(xmlNode_SchemaDefOfTblOrColumn, "NullStr2DBNull", TranslateNullStr2DBNull.ToString, TranslateNullStr2DBNull.ToString, False))
            DBNullKeyStr = GetTblFldNodeValue(xmlNode_SchemaDefOfTblOrColumn, "DBNullKeyString", DBNullKeyString, DBNullKeyString, False)

            '  first of all translate the PrimKeyCol value into the Rec Value as follows
            '  - search for Rec value of PrimKey Value first
            '  - if not found, then try to find an existing record in the receiver database by the fields specified under "[TblName]/@FindDbExistRecBy"


            currentSenderPrimKey_Raw = GetSndrFldValOnDBNullSettingsAsString(dr_sndr_txt.Item(PrimKeyFieldName), NullStr2DBNull, DBNullKeyStr, True)

            ' if current value is of format "~VALUE" or "$ExtSysID~VALUE~" hand the value over to the event handler which also cares about the Dtrans auto insertion
            RaiseEvent TranslateSenderDataRowStarted(TblName, currentSenderPrimKey_Raw)

            ' The event handlers receive the value before the temp-ID prefix is removed.
            If (currentSenderPrimKey_Raw IsNot Nothing AndAlso currentSenderPrimKey_Raw.StartsWith(CreateTmpIDValueStr(CType(PrimKeyDtransContextID, DTransContextEnum), "", True))) Then
                ' With a count of 3, index 2 is everything after the second "~", including any
                ' later tildes, e.g. "a~b~c~d" gives "c~d". A value that matches the prefix
                ' but has fewer than two tildes raises here, and the row fails.
                currentSenderPrimKey_Raw = currentSenderPrimKey_Raw.Split({"~"c}, 3)(2)
            End If

            ' A DB null primary key aborts the row; the outer handler reports it and returns
            ' False.
            If (currentSenderPrimKey_Raw Is Nothing) Then
                Throw New System.Exception("PrimKey may not be DBNull! Table: " & TblName)
            End If

            ' The function returns _DTransValMissingRetKeyStr when no mapping exists, and that
            ' is what the checks below compare against.
            PrimKeyTranslatedColAsString = clsDTrans.GetDTransValIntID(cnn_rcvr, _ExtSysID, CType(PrimKeyDtransContextID, DTransContextEnum), currentSenderPrimKey_Raw, _GetValOnExtApplIDLevelIfNoEntryOnExtSysID, _DTransValMissingRetKeyStr, DBNullKeyStr, Nothing, 0)


            ' if translated PrimKey to Receiver Value is missing, try to find a similar Record to associate the new raw PrimKey Value with an existing on rec level
            ' loop through PrimKeyColFindDBExistRecBy in Def File
            If (intTranslateColumnModeID = TranslateColumnModeEnum.PrimKeyColOnly) AndAlso (PrimKeyTranslatedColAsString.Equals(_DTransValMissingRetKeyStr, StringComparison.Ordinal) AndAlso currentSenderPrimKey_Raw.StartsWith(_FldMissingInRawDataIndicatorKeyValue, StringComparison.Ordinal) = False) Then

                Dim FindDbExistRecBy As String = GetTblFindDbExistRecBy(nTblParam)

                If (Not String.IsNullOrEmpty(FindDbExistRecBy)) Then

                    ' Alternatives are separated by "|" and tried in order; the first one that
                    ' finds exactly one record ends the search.
                    Dim LineList() As String = FindDbExistRecBy.Split("|"c)

                    For Each li As String In LineList
                        li = li.Trim
                        Dim line As String = ""
                        Dim FindDbExistRecByFieldList As String = ""
                        Dim FindDbExistRecByFilterFunction As String = ""
                        ' An entry ending in "++" must read "fields ++ filter ++", e.g.
                        ' "Name;City:NotDbNull ++ F ++" gives the field list
                        ' "Name;City:NotDbNull" and the filter "F". With fewer than two
                        ' non-empty parts, parts(1) raises.
                        If (li.EndsWith("++")) Then
                            Dim parts() As String = li.Split(New String() {"++"}, StringSplitOptions.RemoveEmptyEntries)
                            FindDbExistRecByFieldList = parts(0).Trim
                            FindDbExistRecByFilterFunction = parts(1).Trim
                        Else
                            FindDbExistRecByFieldList = li
                            FindDbExistRecByFilterFunction = ""
                        End If

                        ' get Data Types (Type)
                        Dim ColValTypes As New List(Of Type)
                        Dim QueryColNotFound As Boolean = False
                        For Each col As String In clsString.ValueListStringToList(FindDbExistRecByFieldList, ";", True, True, True)
                            line = col
                            col = line.Split(":"c)(0).Trim
                            ' Fields are separated by ";" and can carry a case-sensitive
                            ' ":NotDbNull" suffix. Such a field that resolves to DB null skips
                            ' the alternative.
                            Dim ColMandatory As Boolean = line.Contains(":NotDbNull")
                            ' A field that holds the missing-in-raw marker or the
                            ' missing-translation init value cannot identify a record, so the
                            ' whole alternative is skipped.
                            If (dr_sndr_txt.Item(col).ToString.StartsWith(_FldMissingInRawDataIndicatorKeyValue) OrElse dr_sndr_txt.Item(col).ToString.StartsWith(_DTransValMissingFldValInitKeyStr)) Then
                                QueryColNotFound = True
                                Exit For
                            ElseIf (ColMandatory) Then
                                xmlNode_SchemaDefOfTblOrColumn = GetTblFldNode(nTblParam, col)
                                Dim MaybeDbNullKeyString As String = GetTblFldNodeValue(xmlNode_SchemaDefOfTblOrColumn, "DBNullKeyString", DBNullKeyString, DBNullKeyString, False)
                                Dim MaybeNullStr2DBNull As Boolean = Boolean.Parse(GetTblFldNodeValue(xmlNode_SchemaDefOfTblOrColumn, "NullStr2DBNull", TranslateNullStr2DBNull.ToString, TranslateNullStr2DBNull.ToString, False))
                                Dim tmpVal As String = GetSndrFldValOnDBNullSettingsAsString(dr_sndr_txt.Item(col), MaybeNullStr2DBNull, MaybeDbNullKeyString, False)
                                If (tmpVal Is Nothing) Then
                                    QueryColNotFound = True
                                    Exit For
                                End If
                            End If
                            ' Types are added in field-list order, and the list is only used
                            ' when every field passed, so positions line up with the field
                            ' list.
                            ColValTypes.Add(Type.GetType(GetTblFldDataType(GetTblFldNode(nTblParam, col))))
                        Next
                        Dim result As DataTable = Nothing

                        If (Not QueryColNotFound) Then
                            ' bisher wird nur das erste supplied (verwendete) Value angezeigt!!!!!!!!
                            ' der Filter bleibt aber aufrecht
                            Dim rawFindDbExistRecByFieldList As String = FindDbExistRecByFieldList.Replace(":NotDbNull", "")


                            result = GetRecOnDataRowFldListValues(_cnn_rcvr, TblName, PrimKeyFieldName, dr_sndr_txt, rawFindDbExistRecByFieldList, TeldaRix.clsDataSQLTools.GetRecOnDataRowFldListValuesRetModeEnum.AllRows,
                                                                          "", Nothing, ColValTypes.ToArray, FindDbExistRecByFilterFunction, _ci)


                            If (result Is Nothing = False) Then
                                ' If No DT Row found - do nothing
                                ' If Only one DT Row is found -> auto insert it
                                '  If More than one DT Row is found -> do nothing
                                If (result.Rows.Count > 0) Then
                                    Dim PrimKeyColAsObject As Object = Nothing

                                    ' Only a unique match is mapped automatically, since
                                    ' several matches cannot be told apart.
                                    If (result.Rows.Count = 1) Then
                                        PrimKeyColAsObject = result.Rows(0)(PrimKeyFieldName)
                                        PrimKeyTranslatedColAsString = Convert.ToString(PrimKeyColAsObject, _ci)
                                        ' Get ExtID to check if it is part of DTransVal
                                        Dim existingExtID As String = clsDTrans.GetDTransValExtID(_cnn_rcvr, _ExtSysID, CType(PrimKeyDtransContextID, DTransContextEnum), PrimKeyTranslatedColAsString, _GetValOnExtApplIDLevelIfNoEntryOnExtSysID, _DTransValMissingRetKeyStr, DBNullKeyStr, Nothing, 0)
                                        ' A new mapping is written only if the receiver ID has
                                        ' no sender key yet. In either case this row is
                                        ' matched to the found record for this run.
                                        If (existingExtID.Equals(_DTransValMissingRetKeyStr)) Then
                                            Dim senderHumanDisplayLabel As String = GetExtHumanDisplayName(TblName, currentSenderPrimKey_Raw, "$notFound$")
                                            Dim rcvrHumanDisplayLabel As String = GetIntHumanDisplayName(CType(PrimKeyDtransContextID, DTransContextEnum), PrimKeyColAsObject)
                                            ' The note is cut to 255 characters. A failed insert
                                            ' only shows a message, and the match is still used.
                                            If (clsDTrans.SetDTransVal(_cnn_rcvr, _ExtSysID, CType(PrimKeyDtransContextID, DTransContextEnum), currentSenderPrimKey_Raw, PrimKeyTranslatedColAsString, senderHumanDisplayLabel, rcvrHumanDisplayLabel, clsString.LeftSubstring("AutIns:by~" & li, 255), True) < 0) Then
                                                MsgBox("Error beim AutoInsert in DTransVal!" & vbCrLf & "AutIns:by~" & li)
                                            End If
                                        End If
                                        ' Later alternatives are not tried once a record has
                                        ' been matched.
                                        Exit For
                                    Else
                                        ' do not "auto-translate"
                                    End If
                                Else
                                    ' No Row in result is found
                                End If
                            Else
                                ' A missing result only shows a message, and the loop goes on
                                ' with the next alternative.
                                MsgBox("GetRecOnDataRowFldListValues() liefert keine DataTable (evtl. Problem bzgl. Datentypen in Cmd-Parametern!)")
                            End If
                        Else
                            ' a prequisite column is not available
                            result = Nothing
                        End If

                    Next

                End If


            End If

            '  if the translated PrimKey is missing, the record will be inserted;
            '  otherwise it will be updated, if it still exists in the receiver table

            If (PrimKeyTranslatedColAsString.Equals(_DTransValMissingRetKeyStr, StringComparison.Ordinal)) Then

                intRet_DataAction = clsDataSQLTools.DataActionEnum.Insert
                blnRecordExists = False

            Else

                intRet_DataAction = clsDataSQLTools.DataActionEnum.Update

                '  create the where crit. for the table
                PrimKeyCrit = CreateTblPrimKeyCritStr(PrimKeyFieldName, PrimKeyTranslatedColAsString, PrimKeyFieldDType, "")

                blnRecordExists = clsDataSQLTools.RecordExistsByCount(_cnn_rcvr, TblName, PrimKeyCrit)
                If (Not blnRecordExists) Then

                    intRet_DataAction = clsDataSQLTools.DataActionEnum.Insert

                    ' remove any entry in DTransVal
                    clsDTrans.DeleteDTransValOnIntID(_cnn_rcvr, CType(PrimKeyDtransContextID, DTransContextEnum), PrimKeyTranslatedColAsString, _ExtSysID, Integer.MinValue)

                End If

            End If

            For Each DTransCol In DTransColList

                txtFldNCol = DTransCol.ColumnName

                ' DataColumn.Equals is reference equality, so this is True only for the very
                ' column object taken from ds_rcvr_trans above.
                blnRecLevelPrimKeyExists = DTransCol.Equals(PrimKeyCol)
                ' get DTransContextID
                xmlNode_SchemaDefOfTblOrColumn = GetTblFldNode(nTblParam, txtFldNCol)
                DTransContextID = CType(Integer.Parse(GetTblFldNodeValue(xmlNode_SchemaDefOfTblOrColumn, "DTransContextID", "0", "0", False)), DTransContextEnum)

                ' do not translate colValue of a DTransContext already translated in pre-mapping translation of all PrimKeys
                If (_TranslatedDTransContextIDList.Contains(DTransContextID)) Then
                    Continue For
                Else
                    DBNullKeyStr = GetTblFldNodeValue(xmlNode_SchemaDefOfTblOrColumn, "DBNullKeyString", DBNullKeyString, DBNullKeyString, False)
                    NullStr2DBNull = Boolean.Parse(GetTblFldNodeValue(xmlNode_SchemaDefOfTblOrColumn, "NullStr2DBNull", TranslateNullStr2DBNull.ToString, TranslateNullStr2DBNull.ToString, False))

                    ' Columns with no positive context ID, other than the primary key, are
                    ' left unchanged.
                    If (CInt(DTransContextID) > 0 OrElse txtFldNCol.Equals(PrimKeyFieldName, StringComparison.OrdinalIgnoreCase)) Then

                        'Translate the Snd Val into the Rcv Val
                        txt = GetSndrFldValOnDBNullSettingsAsString(dr_sndr_txt.Item(txtFldNCol), NullStr2DBNull, DBNullKeyStr, True)


                        ' if the Value is a user-defined temp ID in the format ("~VALUE" or "$ExtSysID~VALUE") then use also the VALUE part as SourceKeyValue for the process of translations
                        If (DTransCol.Unique = True) Then
                            ' The temp-ID prefix is only stripped on unique columns, which are
                            ' the only ones that can receive it.
                            If (txt IsNot Nothing AndAlso txt.StartsWith(CreateTmpIDValueStr(DTransContextID, "", True))) Then
                                txt = txt.Split({"~"c}, 3)(2)
                            End If
                        End If

                        If (DTransCol.ReadOnly = True) Then
                            Continue For
                        Else

                            ' A value that already has the missing-value prefix was logged in
                            ' an earlier pass, so wrapping it again is avoided.
                            If (txt IsNot Nothing AndAlso txt.StartsWith(CreateDTransValMissingValueStr(DTransContextEnum.None, String.Empty, True), StringComparison.Ordinal)) Then
                                ' do nothing, because txt is already present in DTransValMissing (at least in theorie)
                                Continue For
                            Else


                                If (blnRecLevelPrimKeyExists = True) Then
                                    Select Case intRet_DataAction

                                        Case clsDataSQLTools.DataActionEnum.Insert
                                            ' A new record has no receiver ID yet, so a
                                            ' placeholder is stored and logged in
                                            ' DTransValMissing.
                                            intRet_DTransValMissingCnt += 1

                                            ' Save the cases of missing Values in DTransValMissing to help the user resolve them in the next Run
                                            txtRcvrVal = CreateDTransValMissingValueStr(DTransContextID, txt, False)
                                            InsertDTransValMissing(DTransContextID, txt, txtRcvrVal, Nothing, Nothing, Nothing, True)

                                        Case clsDataSQLTools.DataActionEnum.Update
                                            txtRcvrVal = PrimKeyTranslatedColAsString

                                    End Select

                                Else

                                    ' if value is not a PrimKey value then call the dedicated function to translate it
                                    txtRcvrVal = clsDTrans.GetDTransValIntID(cnn_rcvr, ExtSysID, DTransContextID, txt, _GetValOnExtApplIDLevelIfNoEntryOnExtSysID, _DTransValMissingRetKeyStr, DBNullKeyStr, Nothing, 0)

                                    If (txtRcvrVal.Equals(_DTransValMissingRetKeyStr, StringComparison.Ordinal)) Then
                                        ' A missing mapping for a DB null sender value leaves
                                        ' the field DB null instead of logging it.
                                        If (txt IsNot Nothing) Then
                                            intRet_DTransValMissingCnt += 1
                                            txtRcvrVal = CreateDTransValMissingValueStr(DTransContextID, txt, False)
                                            InsertDTransValMissing(DTransContextID, txt, txtRcvrVal, Nothing, Nothing, Nothing, True)
                                        Else
                                            txtRcvrVal = Nothing
                                        End If
                                    End If
                                End If

                            End If

                        End If

                        '  if the UserTranslatedValue already exists -> this may only happen if UniqueID's will be translated (e.g. into an Int)

                        Try

                            Dim foundRow As DataRow = Nothing

                            ' leave value as is when Unique and equal

                            If (DTransCol.Unique = True) AndAlso String.Equals(txtRcvrVal, txt, StringComparison.OrdinalIgnoreCase) Then
                                ' nothing to do!
                            ElseIf (DTransCol.Unique = True) Then
                                If (blnRecLevelPrimKeyExists = True) Then
                                    ' Rows.Find searches the text table's primary key, so this
                                    ' branch relies on the primary-key column being that key.
                                    foundRow = dr_sndr_txt.Table.Rows.Find(txtRcvrVal)
                                Else
                                    Dim drArray As DataRow() = dr_sndr_txt.Table.Select(txtFldNCol & "=" & CreateSQLText(txtRcvrVal, "NULL"))
                                    If (drArray Is Nothing = False AndAlso drArray.Length > 0) Then
                                        foundRow = drArray(0)
                                    Else
                                        foundRow = Nothing
                                    End If
                                End If

                            Else
                                foundRow = Nothing
                            End If

                            If (Not foundRow Is Nothing) Then

                                '  if the equal value is found in a row that has not been translated yet, mark it as a temp ID
                                '  otherwise a Constraint Exception is thrown
                                If (foundRow.Table.Rows.IndexOf(foundRow) > dr_sndr_txt.Table.Rows.IndexOf(dr_sndr_txt)) Then
                                    foundRow.Item(txtFldNCol) = CreateTmpIDValueStr(DTransContextID, txtRcvrVal, False)
                                Else
                                    Throw New ConstraintException()
                                End If

                            End If

                            ' A Nothing value is written as DBNull.
                            dr_sndr_txt.Item(txtFldNCol) = Nothing2DBNullOnString(txtRcvrVal)


                        Catch ex As System.Exception
                            If (ex.GetType() Is GetType(ConstraintException)) Then
                                MsgBox("Mehrfach-Mapping nicht möglich" & vbCrLf & "Es ist nicht möglich, dass zwei unterschiedliche ID-Werte des Senders im gleichen Importvorgang auf den gleichen ID-Wert des Receivers übersetzt werden. (möglich wäre dies in voneinander getrennten Import-Vorgängen)" & vbCrLf &
                                       TblName & "." & txtFldNCol & vbCrLf &
                                       txt & "->" & txtRcvrVal & " (ExtID->IntID)" & vbCrLf & ex.ToString)
                            Else
                                DisplayError(ex, TblName + "." + txtFldNCol + vbCrLf + txt + "->" + txtRcvrVal, ExHandlingModeEnum.ErrMsgBox, TeldaRix.clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
                            End If
                            ' Any failure ends the row with False. Columns written before the
                            ' failure keep their new values.
                            Return False
                        End Try

                    End If

                End If

            Next

            Return True

        Catch ex As System.Exception
            DisplayError(ex, "TblName: " & TblName & "; ColumnName: " & txtFldNCol, ExHandlingModeEnum.ErrMsgBox, TeldaRix.clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try

    End Function

#End Region


End Class
