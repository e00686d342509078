Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class clsDataSQLTools

    ''' <summary>
    '''   Bereitet einen OrderBy-Ausdruck in SQL für die SQLSvr auf, indem gleichzeitig Feldnamen mit
    '''   absteigender und aufsteigender Reihung nicht beide enthalten sein können. Wenn die Parameter
    '''   fehlen wird ...[strFldNameLastOne] ASC angefügt.
    ''' </summary>
    ''' <param name="strOrderByToTrim">- "ORDER BY xxx ASC, xxx DESC etc"</param>
    ''' <param name="blnReturnWithOrderBy">- kann mitgegeben werden, wenn "ORDER BY" schon enthalten ist (CaseInsensitive) </param>
    ''' <returns>"[strFldA] ASC, [strFldB] DESC etc", "ORDER..." wenn blnReturnWithOrderBy</returns>
    Public Shared Function CreateSQLOrderByTrimmed(ByVal strOrderByToTrim As String, Optional ByVal blnReturnWithOrderBy As Boolean = False) As String

        Dim strBuild As String = "", asOrderBy() As String
        Dim lngCnt As Integer
        Dim FldName As String = ""
        Dim k As Integer, i As Integer
        Dim colOrderByRegex As Collections.Generic.List(Of String)
        Dim ReturnVal As String = ""
        Dim objRegEx As clsRegEx
        Dim colTwoActions As List(Of String)

        Try
            'Nur ?? nachsehen:

            If strOrderByToTrim.Length >= 9 Then
                ' A leading "ORDER BY" plus whitespace is stripped and forces
                ' blnReturnWithOrderBy, so the result keeps the same form as the input.
                If strOrderByToTrim.Substring(0, 8).Equals("ORDER BY", StringComparison.OrdinalIgnoreCase) Then
                    If Char.IsWhiteSpace(strOrderByToTrim, 8) Then
                        strOrderByToTrim = strOrderByToTrim.Substring(9).Trim
                        blnReturnWithOrderBy = True
                    End If
                End If
            End If


            objRegEx = New clsRegEx

            ' Commas inside parentheses do not split, so "ISNULL(a,b) DESC" stays one entry.
            colOrderByRegex = objRegEx.SplitOnCharNotBetweenChars(strOrderByToTrim, ",", "(", ")").ToList

            'normale For-Schleife da List Remove-Methode müglich.
            For i = colOrderByRegex.Count - 1 To 0 Step -1

                strBuild = colOrderByRegex(i).Trim()

                If String.IsNullOrEmpty(strBuild) Then
                    colOrderByRegex.RemoveAt(i)
                    Continue For
                End If

                asOrderBy = strBuild.Split()
                lngCnt = asOrderBy.Count()

                If lngCnt >= 2 Then

                    'evtl Fld-Name dabei:
                    If strBuild.EndsWith(" ASC", StringComparison.OrdinalIgnoreCase) Then
                        'jetzt nur den Fld-Name als strFldName übergeben
                        strBuild = ""
                        ' The tokens before the direction word are joined by a blank, and the
                        ' keyword is written in upper case. Example: "[Kunden Name] desc" becomes
                        ' "[Kunden Name] DESC".
                        For k = 0 To lngCnt - 2
                            strBuild = strBuild & " " & asOrderBy(k)
                        Next
                        strBuild = strBuild.Trim & " ASC"
                    Else
                        If strBuild.EndsWith(" DESC", StringComparison.OrdinalIgnoreCase) Then
                            'jetzt nur den Fld-Name als strFldName übergeben
                            strBuild = ""
                            For k = 0 To lngCnt - 2
                                strBuild = strBuild & " " & asOrderBy(k)
                            Next
                            strBuild = strBuild.Trim & " DESC"
                        Else
                            'nur Feldname ohne sort-order-Angabe:

                            strBuild = strBuild & " ASC"
                        End If
                    End If
                Else
                    strBuild = strBuild & " ASC"
                End If

                colOrderByRegex.Item(i) = strBuild
            Next

            ' Removes exact repeats regardless of case, keeping the first one. Example: "[A] ASC,
            ' [a] asc" leaves "[A] ASC".
            colOrderByRegex = colOrderByRegex.Distinct(StringComparer.OrdinalIgnoreCase).ToList

            'jetzt darf es keine 3fachen strDisplayFldName's mehr geben und max 2fache nach
            ' übrigen + - und.oder <=  ...
            'wenn mehrere Action's da sind für einen strDisplayFldName müssen sie
            'bis auf ein Richtungs-Keyword etc identisch sein

            'alle doppelten Sort-Keywords herausfiltern:
            colTwoActions = New List(Of String)

            For i = 0 To colOrderByRegex.Count - 1

                strBuild = colOrderByRegex(i)

                'Sort-Keyword ASC: (evtl Fld-Name eh nichtmehr mit drinn)
                For Each SortOp As String In {"ASC", "DESC"}

                    ' This check is case-sensitive, which works because every entry ends in
                    ' upper-case " ASC" or " DESC" after the first loop.
                    If strBuild.EndsWith(SortOp) Then
                        'Das andere rauskriegen, das nun zu prüfen wäre:

                        Dim strOtherOrder As String = strBuild.Replace(SortOp, If(SortOp.Equals("ASC"), "DESC", "ASC"))

                        ' An entry counts as conflicting only if the same text with the other
                        ' direction is also in the list. Each field name is recorded once in
                        ' colTwoActions.
                        If colOrderByRegex.Contains(strOtherOrder, StringComparer.OrdinalIgnoreCase) Then

                            'Hat beide da:

                            FldName = strBuild.Split()(0).Trim

                            If Not colTwoActions.Contains(FldName, StringComparer.OrdinalIgnoreCase) Then
                                'Da wie gesagt auch falschrum:
                                colTwoActions.Add(FldName)
                            End If

                        End If

                    End If

                Next

            Next

            For Each FldName In colTwoActions

                'For: beginnend mit zweitem Eintrag sind nun nur einfache zulässig

                Dim iCnt As Integer = 0

                ' The second entry that begins with the field name and a space is removed. Exit
                ' For right after RemoveAt is required: the For bound was fixed when the loop
                ' began, and going on would index past the shortened list.
                For i = 0 To colOrderByRegex.Count - 1

                    If colOrderByRegex.Item(i).StartsWith(FldName & " ", StringComparison.OrdinalIgnoreCase) Then

                        iCnt += 1

                        If iCnt = 2 Then
                            colOrderByRegex.RemoveAt(i)

                            Exit For

                        End If

                    End If

                Next

            Next

            ReturnVal = String.Join(", ", colOrderByRegex.ToArray())

            If blnReturnWithOrderBy Then
                'soll "ORDER BY" mit zurückgegeben werden:
                If Not String.IsNullOrEmpty(ReturnVal) Then
                    ' An empty result stays "" so that no bare "ORDER BY " is returned.
                    ReturnVal = "ORDER BY " & ReturnVal
                End If
            End If

            Return ReturnVal


        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            ' On error, including a Nothing input failing at .Length, this sentinel is returned,
            ' not "". Callers must check for it before putting the result into SQL.
            Return "$ERROR$"
        End Try

    End Function

    ''' <summary>
    ''' This is an instance wrapper because COM clients cannot call Shared members.
    ''' </summary>
    Public Function CreateSQLOrderByTrimmedCOM(ByVal strOrderByToTrim As String, Optional ByVal blnReturnWithOrderBy As Boolean = False) As String

        Return CType(clsDataSQLTools.CreateSQLOrderByTrimmed(strOrderByToTrim, blnReturnWithOrderBy), String)

    End Function

    Public Shared Sub CloseDataReader(ByVal rdr As SqlDataReader)
        ' Nothing or an already closed reader is ignored, so this can be called more than once.
        If rdr IsNot Nothing Then If Not rdr.IsClosed Then rdr.Close()
    End Sub


    ''' <summary>
    '''   Holt Datensätze, deren Felder den Werten der angegebenen Felder von drWithValues entsprechen,
    '''   als DataTable oder den Feldwert des ersten gefundenen Datensatzes.
    ''' </summary>
    ''' <param name="cnn"></param>
    ''' <param name="strTblNameOrSelect"></param>
    ''' <param name="strPrimKeyFldName"></param>
    ''' <param name="drWithValues"></param>
    ''' <param name="strFldNameListForValues"></param>
    ''' <param name="intRetModeID"></param>
    ''' <param name="strFldNameForRet"></param>
    ''' <param name="objRetIfRecNotExists"></param>
    ''' <param name="ConvertValuesToFldDataTypesArr"></param>
    ''' <param name="strMoreCrit"></param>
    ''' <param name="ci"></param>
    ''' <returns>Nothing wenn Fehler gewesen</returns>
    Public Shared Function GetRecOnDataRowFldListValues(ByVal cnn As DbConnection, _
                                                                  ByVal strTblNameOrSelect As String, ByVal strPrimKeyFldName As String, _
                                                                  ByVal drWithValues As DataRow, _
                                                                  ByVal strFldNameListForValues As String, Optional ByVal intRetModeID As GetRecOnDataRowFldListValuesRetModeEnum = GetRecOnDataRowFldListValuesRetModeEnum.DataTable, Optional ByVal strFldNameForRet As String = "", Optional ByVal objRetIfRecNotExists As Object = Nothing, _
                                                                Optional ByVal ConvertValuesToFldDataTypesArr() As Type = Nothing, _
                                                                  Optional ByVal strMoreCrit As String = "", _
                                                                  Optional ByVal ci As System.Globalization.CultureInfo = Nothing) As Object

        'ReturnMode:
        '0- DataTable
        '1- FirstRowColumnFldValue

        Dim arr As List(Of Object) = New List(Of Object)
        Dim colFldNamesWithValues As List(Of String) = Nothing
        Dim asFldNameListForValues() As String = Nothing
        Dim objRet As Object = Nothing
        Dim blnHasconvertFldList As Boolean = False
        Dim i As Integer
        Dim cmd As System.Data.Common.DbCommand


        Try

            Select Case intRetModeID
                Case GetRecOnDataRowFldListValuesRetModeEnum.DataTable

                    ' A bare table name is wrapped as "Select * FROM name"; a SELECT is used as
                    ' given.
                    If Not clsDataSQLTools.IsSelectStatement(strTblNameOrSelect) Then
                        strTblNameOrSelect = "Select * FROM " & strTblNameOrSelect
                    Else
                        'Stimmt vdll schon..
                    End If

                Case GetRecOnDataRowFldListValuesRetModeEnum.FldValOfFirstFoundRec

                    If clsDataSQLTools.IsSelectStatement(strTblNameOrSelect) Then
                        Throw New Exception("If ReturnMode Is " & GetRecOnDataRowFldListValuesRetModeEnum.DataTable.ToString & " a table-name only must be given - Not a Select-statement; And a the column-name For the Return-value!")
                    End If

                    If String.IsNullOrEmpty(strFldNameForRet) Then
                        ' When no return column is given, the primary key field is returned.
                        strFldNameForRet = strPrimKeyFldName
                    End If
                    strTblNameOrSelect = "Select " & strFldNameForRet & " FROM " & strTblNameOrSelect

            End Select

            blnHasconvertFldList = (Not ConvertValuesToFldDataTypesArr Is Nothing) AndAlso ConvertValuesToFldDataTypesArr.Length > 0

            If blnHasconvertFldList Then
                ' Culture defaults to invariant only when values are converted.
                If ci Is Nothing Then
                    ci = System.Globalization.CultureInfo.InvariantCulture
                End If
            End If

            'die erlaubten Datenfelder holen aus ValueListString:
            colFldNamesWithValues = clsString.ValueListStringToList(strFldNameListForValues.Replace(",", ";"), ";", True, True, True)

            'alle Value des drWithValues mitnehmen :

            i = 0
            ' arr becomes a flat list of name and value pairs, for example {"ID", 5, "Pos", 2}, in
            ' the order of strFldNameListForValues.
            For Each FldName As String In colFldNamesWithValues

                '1. Name, dann seine Value:
                arr.Add(FldName)

                If blnHasconvertFldList = False Then
                    arr.Add(drWithValues(FldName))

                Else
                    ' DBNull is passed on unchanged because Convert.ChangeType cannot convert
                    ' DBNull to a value type.
                    Dim objVal As Object = drWithValues(FldName)
                    If objVal Is System.DBNull.Value Then
                        arr.Add(objVal)

                    Else

                        ' ConvertValuesToFldDataTypesArr(i) belongs to the i-th name in the field
                        ' list. The array needs at least one type per field, or the call fails and
                        ' Nothing is returned.
                        arr.Add(Convert.ChangeType(objVal, ConvertValuesToFldDataTypesArr(i), ci))


                    End If
                End If

                ' i advances for DBNull fields too, so types stay aligned with field positions.
                i = i + 1  'nur für ConvertValuesToFldDataTypesArr

            Next

            cmd = BuildSelectCommand(cnn, strTblNameOrSelect, strPrimKeyFldName, _
                                                             arr.ToArray(), strMoreCrit)

            Select Case intRetModeID
                Case GetRecOnDataRowFldListValuesRetModeEnum.DataTable

                    objRet = clsDataSQLTools.GetDataTable(cmd, DataTableGetByEnum.DataReaderLoad, "")

                Case GetRecOnDataRowFldListValuesRetModeEnum.FldValOfFirstFoundRec

                    objRet = clsDataSQLTools.DLookup(cmd, objRetIfRecNotExists)

            End Select

            Return objRet


        Catch ex As Exception
            ' Any failure, such as a missing column in drWithValues, ends here and returns
            ' Nothing.
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    '''   Füllt ein DataTable über den übergebenen Command.
    '''   Öffnet die Verbindung wenn noch nicht geöffnet und schliesst sie danach wieder.
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="strTblName">Für DataTableGetByEnum.DataAdapterFill: einen Tabellenname mitgeben,
    '''   Für DataTableGetByEnum.DataReaderLoad: den Namen im physischen DataReader - ist oft irrelevant</param>
    ''' <returns>Null wenn Fehler gewesen</returns>
    Public Shared Function GetDataTable(ByVal cmd As DbCommand, _
                                            Optional ByVal intGetBy As DataTableGetByEnum = DataTableGetByEnum.DataReaderLoad, _
                                            Optional ByVal strTblName As String = "") As DataTable

        Dim dt As DataTable

        dt = New DataTable
        If Not String.IsNullOrEmpty(strTblName) Then dt.TableName = strTblName

        Try
            ' The returned state is handed to CloseCnnIfOpenedBefore so the connection is left as
            ' it was found.
            Dim retVal As clsDataSQLTools.CnnOpenRetEnum = OpenCnn(cmd.Connection)
            Try

            Select Case intGetBy

                Case DataTableGetByEnum.DataReaderLoad

                    Dim rdr As DbDataReader = cmd.ExecuteReader

                    Try
                        dt.Load(rdr)
                    Finally
                        rdr.Close()
                    End Try


                Case DataTableGetByEnum.DataAdapterFill

                    Dim da As DbDataAdapter = clsDataSQLTools.CreateDataAdapterOnCommand(cmd)

                    da.Fill(dt)

            End Select

            'Umgebung wieder so herstellen:
            Finally
            CloseCnnIfOpenedBefore(cmd.Connection, retVal, False)
            End Try

            Return dt

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            ' Callers get Nothing on failure and must check for it.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    '''   Es werden alle Schreibvorgänge an die übergebene
    '''   Tabelle übergeben (auch mehrere Updates eines Records)
    ''' 
    '''   - If strDataSource an Daten rangehängt, in der Data-
    '''     source dt je nach Art gehend von in Daten verwendete Verf.-
    '''     Dann und strDataMember die dt tables (nicht copies von Dataset dt ) 
    '''   - If not => single statemnets
    '''   - nur Select sattment übergeben, falls es alle felder aufnehmen soll.
    '''     Dann muss eigentlicher Tabellenname als strTableName mitgegeben werden
    '''     mitgegeben, sonst ergibt sind anschliessende Metaabfragen nicht ...
    ''' </summary>
    ''' <param name="cnn">- bereits definierte Connection</param>
    ''' <param name="strTblNameOrSELECT"></param>
    ''' <param name="strWHERE"></param>
    ''' <param name="strOrderBy"></param>
    ''' <param name="strTableName"></param>
    ''' <param name="ToDataSet"></param>
    ''' <param name="cmdSelect_ret"></param>
    ''' <param name="da_ret"></param>
    ''' <param name="blnFillShema"></param>
    ''' <param name="blnSetColumnProperties"></param>
    ''' <param name="blnGetShemaOnly"></param>
    ''' <param name="dt"></param>
    ''' <param name="blnMergeToExistDataSetTbl">>- (optional) Wenn ein strDataMember mitgegebn wird
    '''   kann man diese Tabelle mit der vorhandenen der gleichnamigen Tabelle des
    '''   zu füllenden Dataset-Objekts mergen.</param>
    ''' <param name="blnSetColumnDescriptionIfSetProperties">If setColumnProp, also needed </param>
    ''' <returns>datatable With renewed content stored In it And 
    '''   the datatable object, from the DataAdapter As mentioned in the description.</returns>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function GetDataTable(ByVal cnn As DbConnection, _
                                                ByVal strTblNameOrSELECT As String, _
                                                Optional ByVal strWHERE As String = "", _
                                                Optional ByVal strOrderBy As String = "", _
                                                Optional ByVal strTableName As String = "", _
                                                Optional ByVal ToDataSet As DataSet = Nothing, _
                                                Optional ByRef cmdSelect_ret As DbCommand = Nothing, _
                                                Optional ByRef da_ret As DbDataAdapter = Nothing, _
                                                Optional ByVal blnFillShema As Boolean = False, _
                                                Optional ByVal blnSetColumnProperties As Boolean = False, _
                                                Optional ByVal blnGetShemaOnly As Boolean = False, _
                                                Optional ByRef dt As DataTable = Nothing, _
                                               Optional ByVal blnMergeToExistDataSetTbl As Boolean = False, _
                                                Optional ByVal blnSetColumnDescriptionIfSetProperties As Boolean = False) As DataTable

        'SetColumnDescriptionIfSetProperties too, kind of complex function, parameters needed: strTableName and SetColumnPropertiesByQuery() before calling this Function

        Dim retVal As CnnOpenRetEnum
        Dim blnHasDataSource As Boolean = False
        Dim blnIsSelectStmt As Boolean = False
        Dim dtExisting As DataTable = Nothing
        Dim dtNew As DataTable = Nothing

        Try

            If String.IsNullOrEmpty(strTableName) Then strTableName = ""

            blnIsSelectStmt = clsDataSQLTools.IsSelectStatement(strTblNameOrSELECT)

            'Wenn keine SELECT dann strTblNameOrSELECT als strTableName übergeben:
            If Not blnIsSelectStmt AndAlso strTableName.Length = 0 _
                Then strTableName = strTblNameOrSELECT


            If Not ToDataSet Is Nothing Then

                If Not dt Is Nothing Then
                    If ToDataSet.Equals(dt.DataSet) Then
                        ' A dt that was passed in is reused only if it belongs to ToDataSet.
                        ' Otherwise the table is looked up by name in ToDataSet.
                        dtExisting = dt
                    Else
                        dtExisting = Nothing
                    End If
                End If


                If dtExisting Is Nothing Then
                    'datatable max zuvor auch übergeben?
                    If strTableName.Length > 0 Then
                        dtExisting = ToDataSet.Tables(strTableName)
                    Else
                        dtExisting = Nothing
                    End If
                End If

            Else
                dtExisting = Nothing
            End If

            If Not dtExisting Is Nothing Then
                ' Without the merge flag, an existing table is removed from the DataSet, and a
                ' fresh one is built and added in its place.
                If Not blnMergeToExistDataSetTbl Then
                    'schon vorhanden machen wir nicht neu
                    'wenn nicht gemerged werden soll:
                    ToDataSet.Tables.Remove(dtExisting)
                    dtExisting = Nothing
                End If
            End If

            If Not blnIsSelectStmt Then
                'Ersten Eintrag selectieren wenn kein Befehl übergeben
                strTblNameOrSELECT = "Select " & strTblNameOrSELECT & ".* FROM " & strTblNameOrSELECT
            End If

            'WhereClause anfügen
            If Not String.IsNullOrEmpty(strWHERE) _
                Then strTblNameOrSELECT = strTblNameOrSELECT & " WHERE " & strWHERE
            'OrderBy triple-X-clause anfügen
            If Not String.IsNullOrEmpty(strOrderBy) _
                Then strTblNameOrSELECT = strTblNameOrSELECT & " ORDER BY " & strOrderBy

            'verwendeten command:
            If cmdSelect_ret Is Nothing Then
                ' At this point CommandText is complete. Example: table "Kunden" with strWHERE
                ' "Nr=1" gives "Select Kunden.* FROM Kunden WHERE Nr=1". strWHERE and strOrderBy
                ' must not carry their own WHERE or ORDER BY keyword.
                cmdSelect_ret = cnn.CreateCommand
                cmdSelect_ret.CommandText = strTblNameOrSELECT
            Else
                ' A command passed back in is rebound to cnn, so a command from an earlier call
                ' can be reused.
                If Not cmdSelect_ret.Connection.Equals(cnn) Then cmdSelect_ret.Connection = cnn

                cmdSelect_ret.CommandText = strTblNameOrSELECT
            End If

            'aufrufende Instanz übergibt da oder ein command:
            If da_ret Is Nothing Then
                da_ret = clsDataSQLTools.CreateDataAdapterOnCommand(cmdSelect_ret)
            Else
                ' A reused adapter is pointed at the current select command before FillSchema and
                ' Fill use it.
                da_ret.SelectCommand = cmdSelect_ret
            End If

            'Füllvorgang: wenn fehler dann auffangen, wenn in use durch transaktion ö.ä.
            'dann kann man :
            ' cmdSpecialize.Transaction = Transaction
            ' setzen, aber auf verbindung achten

            retVal = clsDataSQLTools.OpenCnn(cnn)

            Dim blnIsAccess As Boolean

            If dtExisting Is Nothing Then

                dtNew = New DataTable

                If (blnFillShema Or blnGetShemaOnly) Then
                    ' Loading the schema first brings keys and constraints into dtNew, so the
                    ' later Fill matches rows by key.
                    da_ret.FillSchema(dtNew, SchemaType.Source)

                    ' For OleDb connections some column properties are set even when
                    ' blnSetColumnProperties is False. When it is True, blnIsAccess passes that
                    ' step on to the call below. Without FillSchema, blnIsAccess stays False.
                    If cnn.GetType Is GetType(System.Data.OleDb.OleDbConnection) Then
                        If Not blnSetColumnProperties Then
                            SetDataTableColumPropertiesOnDB(cnn, dtNew, strTableName, SetDataTableColumDftValModeEnum.DontSet, False, True, False, True)
                        Else
                            'wird in '.SetDataTableColumOnDB gleich gemacht
                            blnIsAccess = True
                        End If
                    Else
                        blnIsAccess = False
                    End If

                End If

                If blnSetColumnProperties Then
                    SetDataTableColumPropertiesOnDB(cnn, dtNew, strTableName, _
                                                        SetDataTableColumDftValModeEnum.TryEvalDBColumnExprAndSetExpToExtendedProp, _
                                                        Not blnFillShema, blnIsAccess, _
                                                        blnSetColumnDescriptionIfSetProperties, True)
                End If
            Else

                ' In merge mode rows are filled into a schema-only copy and merged into the
                ' existing table afterwards. The existing table object, and any bindings on it,
                ' stay the same.
                dtNew = dtExisting.Clone
            End If

            ' The name is set after the schema step and before the table is added to ToDataSet, so
            ' the DataSet lookup by name finds it on the next call.
            If strTableName.Length > 0 Then dtNew.TableName = strTableName

            ' In schema-only mode no rows are loaded, but the table is still added to ToDataSet.
            If Not blnGetShemaOnly Then
                da_ret.Fill(dtNew)
            End If


            'damit man, falls nur eine Shema geholt werden soll, beide Infos in dtEx strukturiert wird:
            If Not dtExisting Is Nothing AndAlso blnMergeToExistDataSetTbl Then
                dtExisting.Merge(dtNew)
            End If

            ' A new table is added to ToDataSet only when no existing table was kept. A kept table
            ' is already in the DataSet.
            If ToDataSet IsNot Nothing And dtExisting Is Nothing Then
                'Für den Fall, daß nur der Shema geholt wurde im dataset
                ToDataSet.Tables.Add(dtNew)
                strTableName = dtNew.TableName
            End If


            'DataMember setzen:
            ' wenn nun strDataMember  zur vorgegebenen tabelle nicht existierte:
            If dtExisting Is Nothing Then
                ' dt always ends up as the table that holds the result. In merge mode that is the
                ' existing table, not dtNew.
                dt = dtNew
                GetDataTable = dtNew
            Else
                dt = dtExisting
                GetDataTable = dtExisting
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.Source)
            ' When Nothing is returned, cmdSelect_ret and da_ret may already have been created or
            ' replaced.
            Return Nothing
        Finally
            clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, retVal, False)
        End Try


    End Function

    Public Shared Function GetDataTableByReader(ByVal cnn As DbConnection, _
                                                ByVal strTblNameOrSELECT As String, _
                                                Optional ByVal strWHERE As String = "", _
                                                Optional ByVal strOrderBy As String = "", _
                                                Optional ByVal strTableName As String = "", _
                                               Optional ByRef dt As DataTable = Nothing, _
                                                Optional ByVal intLoadOption As LoadOption = -1, _
                                                Optional ByVal blnApplySchema_NotReallyWorks As Boolean = False, Optional ByVal strPrimKeyColNames As String = "") As DataTable


        Dim rdr As DbDataReader = Nothing
        Dim retVal As CnnOpenRetEnum
        Dim blnExistDataTableProvided As Boolean = False
        Dim dtReader As DataTable = Nothing


        Try

            ' blnExistDataTableProvided is True exactly when dt came in as Nothing and a new table
            ' is made here. It is False when the caller passed a table.
            If dt Is Nothing Then
                blnExistDataTableProvided = True
                dt = New DataTable
            Else
                blnExistDataTableProvided = False
            End If


            If String.IsNullOrEmpty(strTableName) Then
                ' A table name is taken from strTblNameOrSELECT only when that is a bare name and
                ' not a SELECT.
                If Not clsDataSQLTools.IsSelectStatement(strTblNameOrSELECT) Then strTableName = strTblNameOrSELECT
            Else
                'tabllenname bleibt bestehen
            End If

            If Not String.IsNullOrEmpty(strTableName) Then dt.TableName = strTableName

            If Not clsDataSQLTools.IsSelectStatement(strTblNameOrSELECT) Then
                'Ersten Eintrag selektieren wenn kein Befehl übergeben
                strTblNameOrSELECT = "SELECT * FROM " & strTblNameOrSELECT
            End If

            'WhereClause anfügen
            If Not String.IsNullOrEmpty(strWHERE) Then strTblNameOrSELECT = strTblNameOrSELECT & " WHERE " & strWHERE
            'OrderBy triple-X-clause anfügen
            If Not String.IsNullOrEmpty(strOrderBy) Then strTblNameOrSELECT = strTblNameOrSELECT & " ORDER BY " & strOrderBy


            'Füllvorgang: wenn fehler dann auffangen, wenn in use durch transaktion ö.ä.
            'dann kann man :
            ' cmdSpecialize.Transaction = Transaction
            ' setzen, aber auf verbindung achten

            Dim cmd As DbCommand

            retVal = clsDataSQLTools.OpenCnn(cnn)
            cmd = cnn.CreateCommand
            cmd.CommandText = strTblNameOrSELECT

            rdr = cmd.ExecuteReader

            ' The schema table is read only for a table created here, and it must be taken from
            ' the open reader before Load consumes it.
            If blnExistDataTableProvided AndAlso blnApplySchema_NotReallyWorks Then
                dtReader = rdr.GetSchemaTable()
            End If


            ' A LoadOption is used only when the caller passed dt and intLoadOption is 0 or more.
            ' The default -1, or a table created here, gives a plain Load.
            If CInt(intLoadOption) < 0 OrElse blnExistDataTableProvided Then
                dt.Load(rdr)
            Else
                'mit angegebenem Last-Row-Reader
                dt.Load(rdr, intLoadOption)
            End If

            ' The reader is closed before the connection is restored in the Finally block, which
            ' also closes it when an error occurs first.
            rdr.Close()


            If Not dtReader Is Nothing Then
                Dim colPK As New List(Of DataColumn)

                For Each row As DataRow In dtReader.Rows

                    Dim strColName As String = CType(row("ColumnName"), String)
                    Dim clmDt As DataColumn = dt.Columns(strColName)
                    If CType(row("IsKey"), Boolean) Then
                        colPK.Add(clmDt)
                    End If

                    With clmDt
                        .AllowDBNull = CType(row("AllowDBNull"), Boolean)
                        ' ColumnSize is applied as MaxLength only to string columns.
                        If Type.GetTypeCode(.DataType) = TypeCode.String Then
                            .MaxLength = CType(row("ColumnSize"), Integer)
                        End If
                        .ReadOnly = CType(row("IsReadOnly"), Boolean)
                        .Unique = CType(row("IsUnique"), Boolean)

                        ' AutoIncrement is only switched on here, never off.
                        If CType(row("IsAutoIncrement"), Boolean) Then
                            .AutoIncrement = True
                        End If

                    End With

                Next

                ' A primary key is set only when the provider flags at least one key column.
                If colPK.Count > 0 Then dt.PrimaryKey = colPK.ToArray

            ElseIf Not String.IsNullOrEmpty(strPrimKeyColNames) Then
                Dim colPK As New List(Of System.Data.DataColumn)
                Dim arrPK() As String = strPrimKeyColNames.Replace(",", ";").Split(";"c)

                For Each strColName In arrPK
                    colPK.Add(dt.Columns(strColName.Trim))
                Next


                If colPK.Count > 0 Then
                    dt.PrimaryKey = colPK.ToArray()
                End If

            End If


            Return dt

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            ' dt may already hold the new table even though Nothing is returned.
            Return Nothing

        Finally
            If Not rdr Is Nothing Then
                If Not rdr.IsClosed Then rdr.Close()
            End If
            clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, retVal, False)
        End Try

    End Function

    Public Function GetDataTableByReaderCOM(ByVal cnn As DbConnection, _
                                                ByVal strTblNameOrSELECT As String, _
                                                Optional ByVal strWHERE As String = "", _
                                                Optional ByVal strOrderBy As String = "", _
                                                Optional ByVal strTableName As String = "", _
                                               Optional ByRef dt As DataTable = Nothing, _
                                                Optional ByVal intLoadOption As Integer = -1, _
                                                Optional ByVal blnApplySchema_NotReallyWorks As Boolean = False, _
                                                Optional ByVal strPrimKeyColNames As String = "") As DataTable

        ' The Integer is cast to LoadOption, and the default -1 keeps the plain Load.
        Return GetDataTableByReader(cnn, strTblNameOrSELECT, strWHERE, strOrderBy, strTableName, dt, CType(intLoadOption, LoadOption), blnApplySchema_NotReallyWorks, strPrimKeyColNames)

    End Function

    ''' <summary>
    '''   Wandelt eine (meist aus Ncls... kommende)
    '''   Reihe von Id's (Objekten) und deren Captions in ein
    '''   Datatable in eine reihe Zeile um ... Optional mit Namen
    '''   eines .ColumnNamesRow( = 0)- und Namen, wenn eine Tabelle nur einen Eintrag wieder,
    '''   frei wählbar als 1. Eintrag des strValuesseilenBasiertenArrays
    ''' </summary>
    ''' <param name="objIdsAndCaptionsArr">- Ein Werte-Trupel que 2dim Array und 'ne Spalte Lengthwise</param>
    ''' <param name="intColCnt">- Anzahl Spalte die in der Tabelle für die Niveaus da sein soll</param>
    ''' <param name="blnFirstRowAsColNames">- ob in der ersten Zeile des Arrays schon
    '''   die Namen stehen, um die Column-Captions oder Namen zu machen, dann enstehen keine Namen, sondern 
    '''   Captions</param>
    ''' <param name="strTblName">- (optional) Wird als .TableName des Retval-Daten-
    '''   tables verwendet (nicht: Dataset)</param> 
    ''' <returns>Bei Fehler Nothing</returns>
    Public Shared Function GetDataTableFromValuesArr(ByVal objIdsAndCaptionsArr() As Object, ByVal intColCnt As Integer, _
                                           Optional ByVal blnFirstRowAsColNames As Boolean = False, _
                                           Optional ByVal strTblName As String = "") As DataTable

        Dim i As Integer, j As Integer
        Dim objTb As DataTable
        Dim Clm As DataColumn
        Dim objRow As Object()
        Dim strClmName As String
        Dim intClmIdx As Integer

        objTb = New DataTable
        If Not String.IsNullOrEmpty(strTblName) Then
            objTb.TableName = strTblName
        Else
            objTb.TableName = "ValueList"
        End If

        ' With column names in the first row, data starts at index intColCnt. Otherwise it starts
        ' at 0.
        intClmIdx = CInt(IIf(blnFirstRowAsColNames, intColCnt, 0))

        'Die Spaltensteuerkopfzeile
        For i = 0 To intColCnt - 1   '0 bis Niveau-cnt-1 

            If i = 0 Then
                ' Without a name row the columns are called "ID", "Bezeichnung", then "info-2",
                ' "info-3" and so on.
                If blnFirstRowAsColNames Then strClmName = CType(objIdsAndCaptionsArr(i), String) _
                    Else strClmName = "ID"
            ElseIf i = 1 Then
                If blnFirstRowAsColNames Then strClmName = CType(objIdsAndCaptionsArr(i), String) _
                    Else strClmName = "Bezeichnung"
            Else
                If blnFirstRowAsColNames Then strClmName = CType(objIdsAndCaptionsArr(i), String) _
                    Else strClmName = "info-" & i.ToString
            End If

            ' Each column's type is taken from the value at the same position in the first data
            ' row. Example: {"ID","Name",1,"A",2,"B"} with intColCnt 2 and names in the first row
            ' gives ID as Integer and Name as String, with rows (1,"A") and (2,"B").
            Clm = New DataColumn(strClmName, objIdsAndCaptionsArr(i + intClmIdx).GetType)
            objTb.Columns.Add(Clm)
        Next

        ' The array length after the name row must be a whole multiple of intColCnt. A partial
        ' last row reads past the end of the array.
        For j = 0 + intClmIdx To objIdsAndCaptionsArr.Length - 1 _
            Step intColCnt
            ReDim objRow(intColCnt - 1)
            For i = 0 To intColCnt - 1
                objRow(i) = objIdsAndCaptionsArr(j + i)
            Next

            objTb.Rows.Add(objRow)
        Next


        Return objTb

    End Function

    Public Function GetDataTableFromValuesArrCOM(ByRef objIdsAndCaptionsArr() As Object, ByVal intColCnt As Integer, _
                                          Optional ByVal blnFirstRowAsColNames As Boolean = False, _
                                          Optional ByVal strTblName As String = "") As DataTable

        Return clsDataSQLTools.GetDataTableFromValuesArr(objIdsAndCaptionsArr, intColCnt, blnFirstRowAsColNames, strTblName)

    End Function


    ''' <summary>
    '''   Returns backfilled datatable with xmlDoc imported Elements
    ''' </summary>
    ''' <param name="xmlDoc"></param>
    ''' <param name="strTblName"></param>
    ''' <returns></returns>
    Public Shared Function GetDataTableFromXmlDoc(ByVal xmlDoc As Xml.XmlDocument, Optional ByVal strTblName As String = "") As DataTable

        Try

            Dim ds As DataSet
            Dim txtRdr As StringReader

            ds = New DataSet

            ' ReadXml infers tables from the element structure, so table names come from element
            ' names in the document.
            txtRdr = New StringReader(xmlDoc.OuterXml)

            'Das Gesamte angehängte Dokument 
            ' .. rüberkippen in ds
            ds.ReadXml(txtRdr)

            'reader wieder zu
            txtRdr.Close()

            ' With no name given the first inferred table is returned. A document with no tables
            ' fails and gives Nothing. An unknown name gives Nothing from the Tables lookup.
            If String.IsNullOrEmpty(strTblName) Then
                Return ds.Tables(0)
            Else
                Return ds.Tables(strTblName)
            End If

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try


    End Function

    Public Shared Function CreateDataAdapterOnCommand(ByRef cmd As DbCommand) As DbDataAdapter
        'cmdSelect_ret: ein command, der aber eine existing connection kriegt:

        Select Case cmd.GetType()
            ' Select Case on GetType matches exact types only, so a subclass of these commands
            ' falls through to the exception.
            Case GetType(System.Data.SqlClient.SqlCommand)
                ' The adapter uses cmd itself as its SelectCommand, so the command's connection
                ' and transaction carry over.
                Return New System.Data.SqlClient.SqlDataAdapter(CType(cmd, System.Data.SqlClient.SqlCommand))
            Case GetType(System.Data.OleDb.OleDbCommand)
                Return New System.Data.OleDb.OleDbDataAdapter(CType(cmd, System.Data.OleDb.OleDbCommand))
            Case GetType(System.Data.Odbc.OdbcCommand)
                Return New System.Data.Odbc.OdbcDataAdapter(CType(cmd, System.Data.Odbc.OdbcCommand))
            Case Else
                Throw New System.Exception("Command-Typ " & cmd.GetType.FullName & " noch nicht implementiert")
        End Select

    End Function
End Class
