Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Transactions

Partial Public Class clsDataSQLTools

#Region "DataTable Functions"

    ''' <summary>
    ''' Gets the names of all changed Columns and its Values (Original or Actual row values)
    ''' </summary>
    ''' <param name="dr">The DataRow to be checked for changes</param>
    ''' <param name="intDataRowChangedColumnValuesRetMode">The value combination of the fields to be included in the (List) result.</param>
    ''' <param name="SkipColumnNameList">Fields to be skipped</param>
    ''' <returns>List(Of Object) whith the field/value combination depending on intDataRowChangedColumnValuesRetMode or Nothing in case of an error</returns>
    <ComVisible(False)> ' can not handle generics
    Public Overloads Shared Function GetDataRowChangedColumNamesAndValues(ByRef dr As DataRow,
                                          Optional ByVal intDataRowChangedColumnValuesRetMode As DataRowChangedColumnValuesRetModeEnum = DataRowChangedColumnValuesRetModeEnum.ColNameCurrentValue,
                                          Optional ByVal SkipColumnNameList As List(Of String) = Nothing) As List(Of Object)
        Dim colNamesAndOrValues As New List(Of Object)
        Dim dt As DataTable
        Dim rowColIsChanged As Boolean
        Dim OriginalValue As Object, CurrentValue As Object
        Dim blnUseSkipColumnNameList As Boolean
        Try
            dt = dr.Table

            ' A row made by NewRow but never added is Detached and is rejected here. The exception
            ' ends in the error display and a Nothing result.
            If dr.RowState = DataRowState.Detached OrElse dt Is Nothing Then
                Throw New Exception("Dir übergebene Datarow ist noch keiner DataTable zugeordnet!" & vbNewLine & _
                                    "Dies ist erforderlich um die Spaltennamen der geänderten Spalten auszugeben.")
            End If

            blnUseSkipColumnNameList = Not (SkipColumnNameList Is Nothing) AndAlso SkipColumnNameList.Count > 0

            ' es gibt auch geänderte Zeilen die vorher NICHT als gelöscht markiert werden aber trotzdem "Deleted = True" sind .. herausfinden
            If dr.HasVersion(DataRowVersion.Original) AndAlso dr.HasVersion(DataRowVersion.Current) Then


                For Each dc As DataColumn In dt.Columns
                    ' Contains uses the default string comparer, so skip names must match the
                    ' column names exactly, including case.
                    If blnUseSkipColumnNameList AndAlso SkipColumnNameList.Contains(dc.ColumnName) Then
                        ' skip column!
                    Else
                        ' Both version indexers throw when a version is missing, which the
                        ' HasVersion check above rules out.
                        OriginalValue = dr(dc.Ordinal, DataRowVersion.Original)
                        CurrentValue = dr(dc.Ordinal, DataRowVersion.Current)
                        rowColIsChanged = Not CurrentValue.Equals(OriginalValue)
                        If rowColIsChanged Then
                            colNamesAndOrValues.Add(dc.ColumnName)

                            ' The mode is a flag combination. Each changed column adds its name
                            ' followed by the selected values, so the list is flat with 1, 2 or 3
                            ' entries per column. Example: with both flags set and Qty changed
                            ' from 3 to 5, the list gets "Qty", 3, 5 in that order.
                            If (intDataRowChangedColumnValuesRetMode And DataRowChangedColumnValuesRetModeEnum.ColNameOriginalValue) = DataRowChangedColumnValuesRetModeEnum.ColNameOriginalValue Then
                                colNamesAndOrValues.Add(OriginalValue)
                            End If
                            If (intDataRowChangedColumnValuesRetMode And DataRowChangedColumnValuesRetModeEnum.ColNameCurrentValue) = DataRowChangedColumnValuesRetModeEnum.ColNameCurrentValue Then
                                colNamesAndOrValues.Add(CurrentValue)
                            End If
                        End If
                    End If
                Next dc
            Else

            End If

            Return colNamesAndOrValues
        Catch ex As Exception
            ' Callers must tell Nothing, meaning an error, apart from an empty list, meaning no
            ' changes or no comparable versions.
            clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.DisplayErr)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets a DataRow Value if its different to the new value
    ''' </summary>
    ''' <param name="dr">The DataRow that holds the column/cell</param>
    ''' <param name="strColName">The ColumnName to be checked/set</param>
    ''' <param name="newValue">The new value to be set</param>
    ''' <param name="blnRetValChanged">(Optional) Out Param of True if the DataRow column/cell is set, Out Param of False if nothing is set</param>
    Public Shared Sub SetDataRowColValueIfValDifferent(ByVal dr As DataRow, ByRef strColName As String, ByVal newValue As Object, Optional ByRef blnRetValChanged As Boolean = False)
        ' Object.Equals accepts Nothing on either side. Nothing never equals a DBNull cell, so
        ' passing Nothing writes even when the cell is already empty. Writing only on a difference
        ' avoids raising column change events for equal values.
        If Not Object.Equals(dr(strColName), newValue) Then
            dr(strColName) = newValue
            blnRetValChanged = True
        Else
            blnRetValChanged = False
        End If
    End Sub

    ''' <summary>
    ''' Updates all columns of a DataRow if data is changed in the Datarow "drNewData"
    ''' </summary>
    ''' <param name="drToBeUpd">The DataRow to be updated</param>
    ''' <param name="drNewData">The DataRow that contains the new Data to be used for the update</param>
    ''' <param name="SkipColumnNameList">(Optional) A list of columns that are to be skipped. Default = Nothing</param>
    ''' <param name="UpdColNameList">(Optional) A list of changed columns of the target DataRow to be returned. Default = Nothing</param>
    ''' <returns>Number of changed/updated Datarow columns; 0 = No column updated because no difference found, -1 = any error</returns>
    ''' <remarks>Note: The "changed" state of the target DataRow will NOT be reseted by this function or by the calling function or method</remarks>
    Public Shared Function UpdateDataRow(ByVal drToBeUpd As DataRow, ByVal drNewData As DataRow, Optional ByVal SkipColumnNameList As List(Of String) = Nothing, Optional ByRef UpdColNameList As List(Of String) = Nothing) As Integer
        Dim intChgCount As Integer = 0
        Dim CurDT As DataTable
        Dim CurDC As DataColumn, CurColName As String
        Dim blnUseSkipColumnNameList As Boolean
        Try
            blnUseSkipColumnNameList = Not (SkipColumnNameList Is Nothing) AndAlso SkipColumnNameList.Count > 0
            If UpdColNameList Is Nothing Then UpdColNameList = New List(Of String)
            ' A list passed in is cleared and loses its earlier contents. Passing Nothing gets a
            ' new list, so the ByRef caller always receives one.
            UpdColNameList.Clear()

            CurDT = drToBeUpd.Table

            For Each CurDC In drNewData.Table.Columns
                CurColName = CurDC.ColumnName

                If blnUseSkipColumnNameList AndAlso SkipColumnNameList.Contains(CurColName) Then
                    ' skip
                Else

                    ' Columns that exist only in the source row are ignored, so the two rows may
                    ' come from different schemas. Matching is by column name, not by ordinal.
                    If CurDT.Columns.Contains(CurColName) = False Then
                        Continue For
                    End If

                    ' Boxed Equals compares type as well as value. An Integer 5 in the target and
                    ' a Long 5 in the source count as different, and the value is copied.
                    If drToBeUpd(CurColName).Equals(drNewData(CurColName)) = False Then
                        drToBeUpd(CurColName) = drNewData(CurColName)

                        UpdColNameList.Add(CurColName)

                        intChgCount += 1
                    Else
                        ' unchanged
                    End If

                End If
            Next CurDC

            ' Example: the source has columns A, B and C, the target lacks C, and only B differs.
            ' The result is 1 and UpdColNameList holds "B".
            Return intChgCount
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.DisplayErr)
            ' The -1 result does not roll anything back. Columns copied before the exception keep
            ' their new values and stay listed in UpdColNameList.
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gets a Boolean value indicating if the specified DataTable has the specified Column
    ''' </summary>
    ''' <param name="dt">DataTable to be checked</param>
    ''' <param name="strColName">The ColumnName to be checked</param>
    ''' <returns>True if the specified DataTable has the specified Column; False if not or if any error occours</returns>
    Public Shared Function DataTableHasColumn(ByVal dt As DataTable, ByVal strColName As String) As Boolean
        Try
            ' Any exception, for example when dt is Nothing, is reported as False.
            Return dt.Columns.Contains(strColName)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes a Column from a DataTable
    ''' </summary>
    ''' <param name="dt">DataTable to be checked</param>
    ''' <param name="strColName">The Columname to be removed</param>
    ''' <param name="blnRemoveUniqueProperty">[Optional; if not specified default is True] Indicates if a possible uniqe property should be deleted before a Column is removed</param>
    ''' <returns>True if the specified Column does not exist in the specified DataTable or if it was removed successfully. False if the specified Column could not be removed from the DataTable</returns>
    Public Shared Function RemoveTableColumn(ByVal dt As DataTable, ByVal strColName As String, Optional ByVal blnRemoveUniqueProperty As Boolean = True) As Boolean
        Dim dc As DataColumn = Nothing
        Try
            ' The string indexer returns Nothing for an unknown name. The next line then throws,
            ' and the Catch returns True because dc is still Nothing, so a missing column counts
            ' as a successful removal.
            dc = dt.Columns.Item(strColName)
            If dc.Unique Then
                ' A column with Unique set belongs to a UniqueConstraint and cannot be removed
                ' while it does. Clearing Unique drops that constraint first. If
                ' blnRemoveUniqueProperty is False, such a column makes Remove throw and the
                ' function returns False.
                If blnRemoveUniqueProperty Then dc.Unique = False
            End If
            dt.Columns.Remove(dc)
            Return True
        Catch ex As Exception
            If dc Is Nothing Then
                Return True
            Else
                Return False
            End If
        End Try
    End Function

#End Region

#Region "RecordsetLoad Functions"

    ''' <summary>
    ''' Loads a single record into a HashTable by using a DataReader
    ''' </summary>
    ''' <param name="cnn">The OleDbConnection or SqlConnection to be used</param>
    ''' <param name="strTblNameOrSELECT">TABLENAME or a SELECT SQL query as string</param>
    ''' <param name="strCrit">OPTIONAL: A string that specifies the critera for the SELECT query, e.g. "ArtType = 1"</param>
    ''' <returns>HashTable object is successful, otherwise Nothing (e.g. if no record is found or in case of an error)</returns>
    ''' <remarks>This is the fastes method of loading a record into a HasTable and some other in-memory structures. So be aware enven if it requires maybe more lines of code.</remarks>
    <ComVisible(False)> ' can not handle generics
    Public Overloads Shared Function GetRecAsHashTableByReader(ByVal cnn As DbConnection, ByVal strTblNameOrSELECT As String, Optional strCrit As String = "") As Hashtable
        Dim rdr As DbDataReader = Nothing
        Dim cmd As DbCommand
        Dim intCnnOpenRet As CnnOpenRetEnum

        Try

            ' A plain table name becomes SELECT * FROM name. strCrit is appended as raw SQL after
            ' WHERE, so it must be a complete condition in the database's syntax. It must not be
            ' Nothing, because reading its Length would throw.
            If Not IsSelectStatement(strTblNameOrSELECT) Then
                strTblNameOrSELECT = "SELECT * FROM " & strTblNameOrSELECT
            End If

            If strCrit.Length > 0 Then
                strTblNameOrSELECT = strTblNameOrSELECT & " WHERE " & strCrit
            End If

            cmd = cnn.CreateCommand
            cmd.CommandText = strTblNameOrSELECT

            intCnnOpenRet = OpenCnn(cnn)

            rdr = cmd.ExecuteReader

            ' Only the first row is read and any further rows are ignored. Column names become
            ' keys through Add, so a result with two columns of the same name throws and the call
            ' returns Nothing. Key lookup is case-sensitive.
            Dim hashTbl As New Hashtable(rdr.FieldCount)
            If rdr.HasRows Then
                rdr.Read()
                For i As Integer = 0 To rdr.FieldCount - 1
                    hashTbl.Add(rdr.GetName(i), rdr.GetValue(i))
                Next i
            Else
                ' No matching row yields Nothing, the same result as an error.
                hashTbl = Nothing ' Enthält Nothing, in anderen Sprachen "Nil" oder "Null"
            End If
            rdr.Close()
            Return hashTbl
        Catch ex As Exception
            ' Errors in this method go to a plain message box with the exception's message and
            ' source.
            MsgBox(ex.Message & vbNewLine & ex.Source)
            Return Nothing
        Finally
            ' The reader is closed again here only if the Try did not reach rdr.Close.
            CloseCnnIfOpenedBefore(cnn, intCnnOpenRet, False)
            If Not rdr Is Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
        End Try
    End Function

    ''' <summary>
    ''' Loads a single record into a Dictionary by using a DataReader
    ''' </summary>
    ''' <param name="cnn">The OleDbConnection or SqlConnection to be used</param>
    ''' <param name="strTblNameOrSELECT">TABLENAME or a SELECT SQL query as string</param>
    ''' <param name="strCrit">OPTIONAL: A string that specifies the critera for the SELECT query, e.g. "ArtType = 1"</param>
    ''' <returns>Dictionary(Of String, Object) object is successful, otherwise Nothing (e.g. if no record is found or in case of an error)</returns>
    ''' <remarks>This is the fastest and best sorted method of loading a record into a Dictionary(Of String, Object) and some other in-memory structures. So be aware enven if it requires maybe more lines of code.</remarks>
    Public Overloads Shared Function GetRecAsDictionaryByReader(ByVal cnn As DbConnection, ByVal strTblNameOrSELECT As String, Optional strCrit As String = "") As Dictionary(Of String, Object)
        Dim rdr As DbDataReader = Nothing
        Dim cmd As DbCommand
        Dim intCnnOpenRet As CnnOpenRetEnum

        Try

            If Not IsSelectStatement(strTblNameOrSELECT) Then
                strTblNameOrSELECT = "SELECT * FROM " & strTblNameOrSELECT
            End If

            If strCrit.Length > 0 Then
                strTblNameOrSELECT = strTblNameOrSELECT & " WHERE " & strCrit
            End If

            cmd = cnn.CreateCommand
            cmd.CommandText = strTblNameOrSELECT

            intCnnOpenRet = OpenCnn(cnn)

            rdr = cmd.ExecuteReader

            ' The steps match the Hashtable version. Keys use the default comparer, so column
            ' names are case-sensitive, and duplicate column names make Add throw.
            Dim dicTbl As New Dictionary(Of String, Object)
            If rdr.HasRows Then
                rdr.Read()
                For i As Integer = 0 To rdr.FieldCount - 1
                    dicTbl.Add(rdr.GetName(i), rdr.GetValue(i))
                Next i
            Else
                dicTbl = Nothing ' Enthält Nothing, in anderen Sprachen "Nil" oder "Null"
            End If
            rdr.Close()
            Return dicTbl
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.Source)
            Return Nothing
        Finally
            CloseCnnIfOpenedBefore(cnn, intCnnOpenRet, False)
            If Not rdr Is Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
        End Try
    End Function

    ''' <summary>
    ''' ' Load one Recordset into Datatable by Primary Key ID
    ''' </summary>
    ''' <param name="cnn">The OleDbConnection to be used</param>
    ''' <param name="strTblName">The Table Name</param>
    ''' <param name="strPrimKeyFldName">The name of the Primary Key Column</param>
    ''' <param name="objPrimKeyIDVal">The ID value of the Primary Key Column</param>
    ''' <param name="strFldList">The fields to be used (normally "*" for all fields)</param>
    ''' <returns>New DataTable with the record by Primary Key Column; Nothing in case of an error</returns>
    ''' <remarks>The new DataTable is named like the table name</remarks>
    Public Overloads Shared Function GetRecAsDataTableByReader(ByVal cnn As DbConnection, ByVal strTblName As String, ByVal strPrimKeyFldName As String, ByVal objPrimKeyIDVal As Object, Optional ByVal strFldList As String = "*") As DataTable
        Dim rdr As DbDataReader = Nothing
        Dim cmd As DbCommand
        Dim intCnnOpenRet As CnnOpenRetEnum
        ' Das muss der Name im DataSet sein (Klasse DataTable)
        Dim dtRet As New DataTable(strTblName)
        Dim strSQL As String = ""

        Try
            ' The table name, field list and key column are concatenated into the SQL text. Only
            ' the key value is passed as a parameter. An empty field list falls back to "*".
            strSQL = "SELECT " & IIf(String.IsNullOrEmpty(strFldList), "*", strFldList) & " FROM " & strTblName & " " & _
                        "WHERE " & strPrimKeyFldName & "=" & conPrimKeyValParamName

            cmd = cnn.CreateCommand
            cmd.CommandText = strSQL

            ' The parameter name must equal the placeholder written into strSQL above, which is
            ' why both come from conPrimKeyValParamName.
            Dim primKeyFldVal As DbParameter = cmd.CreateParameter
            primKeyFldVal.ParameterName = conPrimKeyValParamName
            primKeyFldVal.Value = objPrimKeyIDVal

            cmd.Parameters.Add(primKeyFldVal)

            intCnnOpenRet = OpenCnn(cnn)

            rdr = cmd.ExecuteReader
            ' Load builds the columns from the reader, so a missing key value gives an empty table
            ' with columns rather than Nothing. Nothing means an error.
            dtRet.Load(rdr)
            rdr.Close()

            Return dtRet
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.DisplayErr)
            Return Nothing
        Finally
            If Not rdr Is Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
            CloseCnnIfOpenedBefore(cnn, intCnnOpenRet, False)
        End Try
    End Function

#End Region

#Region "SetData Functions"

    ''' <summary>
    ''' Saves a DataTable to the Database by NEW (INSERT), NOT MODIFIED (align with DB) and CHANGED (UPDATE) (Datarows)
    ''' </summary>
    ''' <param name="cnn">The OleDbConnection to be used</param>
    ''' <param name="dt">The DataTable to be imported into DB</param>
    ''' <param name="intDataPerm">The Permission Flags to be used for Add, Update and Delete Records</param>
    ''' <param name="strTblName">(Optional) The DB TableName to be used. If not specified the DataTable.TableName will be used.</param>
    ''' <param name="strPrimKeyFldName">(Optional) The DB PrimaryKey FieldName to be used. If not specified the DataTable.PrimaryKey Field will be used.</param>
    ''' <param name="intPrimKeyInsMode">(Optional) The Value Generation Mode of the PrimaryKey Field to be used. If Not specified the default Value is "DefinedByApplication" such as for GUID. This Parameter defines if an DB defined Value should not be set for the PrimaryKey Field Value. If "CreatedByDB" is definied a DB defined Value will be replaced, This could be usefull for AutoNumber Fields. But this should (normally) keeped empty if GUID or other application defined GUIDs should be used in DB table.</param>
    ''' <param name="blnSkipDBNullValIfColumnHasDefault">Boolean value indicating if value should be skipped (no value is set) or if DBNull value should be set. True = (Default) Skip (not set value), False = set DBNull values to columns with Default values</param>
    ''' <param name="SkipColumnNameList">(Optional) One or more Column Names to be skipped -> not updated to the DB</param>
    ''' <param name="blnSetInsertedIdValues">(Optional|Default=True) Boolean value that Indicates, that the Value from inserted Identity should be reloaded and set to the DataTable Rows. This should be set to true if the Application need the actual values. If it is False the Data from the database will NOT be reloaded after insert. So some value will be empty on the client (e.g. DataTable)! But it will reduce 1 query for each record and so will has slightly better performance on import.</param>
    ''' <param name="blnSyncDataRowToDBValuesAfterIns">(Optional|Default=False) Boolean value to Synchronize all values from the Database to the DataRow after INSERT (e.g. to receive all changed values because of Database Triggers). This includes Identity Values which will be also set if these Values are generated on Server (Database).</param>
    ''' <param name="blnSyncDataRowToDBValuesAfterUpd">(Optional|Default=False) Boolean value to Synchronize all values from the Database to the DataRow after UPDATE (e.g. to receive all changed values because of Database Triggers)</param>
    ''' <param name="blnError">Out Parameter, will set to true if an error occures. If True, Primary Key Values of all Rows which causes an error will be added to the Exception.Data collection!</param>
    ''' <param name="blnPermMissing">Out Parameter. Will be set to True if Permissions Flags are set to disable all possible Actions (Insert, Update, Delete). In this case all Actions will be cancelled</param>
    ''' <param name="blnShowPermMissingMsg">(Optional|Default=True) Boolean value to control the display of a permission missing message box</param>
    ''' <param name="intCntDel">ByRef OUT Parameter! The number of deleted records will be set to this variable. If Permissions Flags are set to disable Action Delete this variable will be -1 anyway!</param>
    ''' <param name="dtDel">ByRef Out Parameter. The DataTable with Deleted Records to be filled (should be either Nothing or allready filled rows will be removed). Each Deleted Record will be marked for DB Delete</param>
    ''' <param name="intCntIns">ByRef OUT Parameter! The number of inserted records will be set to this variable. If Permissions Flags are set to disable ALL changes (Insert/Update/Delete) this variable will be -1 anyway!</param>
    ''' <param name="dtIns">ByRef Out Parameter. The DataTable with Inserted Records to be filled (should be either Nothing or allready filled rows will be removed). Each Inserted Record will be marked for DB Insert</param>
    ''' <param name="intCntUpd">ByRef OUT Parameter! The number of updated records will be set to this variable. If Permissions Flags are set to disable ALL changes (Insert/Update/Delete) this variable will be -1 anyway!</param>
    ''' <param name="dtUpd">ByRef Out Parameter. The DataTable with Updated Records to be filled (should be either Nothing or allready filled rows will be removed). Each Updated Record will be marked for DB Update</param>
    ''' <param name="intDataActionExecOrder">(Optional|Default=ALL in the order Delete->Insert->Update must be specified if changed) Enum of one or more values of DataActionEnum which specifies the DataActions (and order of execution) to be done. Because of performance optimizations it might be good to call this method for each possible DataAction (one DataAction at call)! Because this will work with smaller amount of records and some the NamedCriteria Columns will be loaded into Memory as array.</param>
    ''' <param name="strInsertSort">Optional Parameter used to sort the Insert Rows: Standard Property myDT.Select(Filter, SORT, RowState) e.g. ComponentReservation.CRE_EntryTitle, ComponentReservation.CRE_ProductID</param>
    ''' <param name="strUpdateSort">Optional Parameter used to sort the Update Rows: Standard Property myDT.Select(Filter, SORT, RowState) e.g. ComponentReservation.CRE_EntryTitle, ComponentReservation.CRE_ProductID</param>
    ''' <param name="strDeleteSort">Optional Parameter used to sort the Delete Rows: Standard Property myDT.Select(Filter, SORT, RowState) e.g. ComponentReservation.CRE_EntryTitle, ComponentReservation.CRE_ProductID</param>
    ''' <param name="strInsertFilter">Optional Parameter used to filter the Insert Rows: Standard Property myDT.Select(FILTER, Sort, RowState) e.g. CRE_EntryTitle = 'Beitrag 123' AND CRE_ProductID = '123ABC'</param>
    ''' <param name="strUpdateFilter">Optional Parameter used to filter the Update Rows: Standard Property myDT.Select(FILTER, Sort, RowState) e.g. CRE_EntryTitle = 'Beitrag 123' AND CRE_ProductID = '123ABC'</param>
    ''' <param name="strDeleteFilter">Optional Parameter used to filter the Delete Rows: Standard Property myDT.Select(FILTER, Sort, RowState) e.g. CRE_EntryTitle = 'Beitrag 123' AND CRE_ProductID = '123ABC'</param>
    ''' <remarks>For Performance Reasons the Dataset Table and some other in-memory structures/sources should be sorted the same as on disk, e.g. the same order as the datatable is ordered by Criteria or Primary Key</remarks>
    Public Overloads Shared Sub SaveDataTableToDB(
        ByRef cnn As DbConnection, ByRef dt As DataTable, intDataPerm As clsEnums.PermValEnum,
        Optional ByVal strTblName As String = "", Optional ByVal strPrimKeyFldName As String = "",
        Optional ByVal intPrimKeyInsMode As PrimKeyFldValueGenModeEnum = PrimKeyFldValueGenModeEnum.NotDefined,
        Optional ByVal blnSkipDBNullValIfColumnHasDefault As Boolean = True,
        Optional ByVal SkipColumnNameList As List(Of String) = Nothing,
        Optional ByVal blnSetInsertedIdValues As Boolean = True,
        Optional ByVal blnSyncDataRowToDBValuesAfterIns As Boolean = False,
        Optional ByVal blnSyncDataRowToDBValuesAfterUpd As Boolean = False,
        Optional ByRef blnError As Boolean = False,
        Optional ByRef blnPermMissing As Boolean = False,
        Optional ByVal blnShowPermMissingMsg As Boolean = True,
        Optional ByRef intCntDel As Integer = -1, Optional ByRef dtDel As DataTable = Nothing,
        Optional ByRef intCntIns As Integer = -1, Optional ByRef dtIns As DataTable = Nothing,
        Optional ByRef intCntUpd As Integer = -1, Optional ByRef dtUpd As DataTable = Nothing,
        Optional ByVal intDataActionExecOrder() As DataActionEnum = Nothing,
        Optional ByVal strInsertSort As String = Nothing,
        Optional ByVal strUpdateSort As String = Nothing,
        Optional ByVal strDeleteSort As String = Nothing,
        Optional ByVal strInsertFilter As String = Nothing,
        Optional ByVal strUpdateFilter As String = Nothing,
        Optional ByVal strDeleteFilter As String = Nothing)

        ' Rows are handled per action, in the order given by intDataActionExecOrder. Each row that
        ' succeeds is copied into dtDel, dtIns or dtUpd and then accepted in dt. Each row that
        ' fails gets a RowError. blnError and blnPermMissing are only ever set to True here, so
        ' callers must pass them in as False.
        Dim drAddedRows() As DataRow
        Dim intCnnOpenRet As CnnOpenRetEnum
        Dim intDeletedRows() As DataRow, intModifiedCurrentRows() As DataRow
        Dim lstDelKeyVal As List(Of Object), lstInsKeyVal As List(Of Object), lstUpdKeyVal As List(Of Object)
        Dim intExecIndx As Integer

        Try
            intCnnOpenRet = OpenCnn(cnn)

            ' Set Default Execute Order to Standard
            If intDataActionExecOrder Is Nothing Then
                ' With deletes first, a row that was deleted and then re-added under the same key
                ' value reaches the database as a delete before the insert.
                intDataActionExecOrder = {DataActionEnum.Delete, DataActionEnum.Insert, DataActionEnum.Update}
            End If

            If (dt.PrimaryKey Is Nothing OrElse dt.PrimaryKey.Length = 0) AndAlso String.IsNullOrEmpty(strPrimKeyFldName) Then
                Throw New Exception("Die übergebene DataTable hat keinen PrimaryKey! Ein PrimaryKey ist für diese Funktion zwingende Voraussetzung!")
            ElseIf dt.PrimaryKey.Length > 1 Then
                ' Only a single-column key is accepted, because every row is addressed through one
                ' key field name.
                Throw New Exception("Die übergebene DataTable hat einen PrimaryKey, der aus mehr als einem eindeutigen Feld besteht (Zusammengesetzter PrimaryKey)! Dies ist in dieser Funktion aktuell noch nicht implementiert, der PrimaryKey darf nur aus einer Spalte bestehen!")
            End If

            If String.IsNullOrEmpty(strTblName) Then strTblName = dt.TableName
            ' The key field name is also used to read key values from rows in dt when an action
            ' fails.
            If String.IsNullOrEmpty(strPrimKeyFldName) Then strPrimKeyFldName = dt.PrimaryKey(0).ColumnName

            lstDelKeyVal = New List(Of Object)
            lstInsKeyVal = New List(Of Object)
            lstUpdKeyVal = New List(Of Object)

            ' A counter stays -1 only for an action absent from intDataActionExecOrder. Each
            ' action sets its counter to 0 before the permission check, so a missing permission
            ' leaves 0. An action listed twice runs twice, and its counter reflects only the last
            ' pass.
            intCntDel = -1
            intCntIns = -1
            intCntUpd = -1

            ' Any tables passed in are replaced by empty clones with dt's schema, so their earlier
            ' rows are dropped.
            dtDel = dt.Clone
            dtIns = dt.Clone
            dtUpd = dt.Clone

            For Each intExecIndx In intDataActionExecOrder

                Select Case intExecIndx

                    Case DataActionEnum.Delete
                        ' Get all deleted but not yet updated rows
                        intDeletedRows = dt.Select(strDeleteFilter, strDeleteSort, DataViewRowState.Deleted)
                        intCntDel = 0
                        If intDeletedRows.Length > 0 Then
                            ' Permission is checked only when rows of this kind exist. With
                            ' nothing to do, no message appears and blnPermMissing keeps the
                            ' caller's value.
                            If clsPermission.CheckPerm(intDataPerm, clsEnums.permLvlEnum.permLvl_Delete) Then
                                ' This Try wraps the whole loop. An exception stops the remaining
                                ' deletes, but later actions in the order still run.
                                Try
                                    ' Select returned an array snapshot, so accepting or rejecting
                                    ' rows inside the loop does not disturb the iteration.
                                    For Each drOldDeletedRow As DataRow In intDeletedRows
                                        ' jetzt löschen!!!
                                        Dim intDelCount As Integer = 0
                                        intDelCount = DeleteRecordInDB(cnn, drOldDeletedRow, strTblName, strPrimKeyFldName, Nothing)
                                        ' Any non-negative result counts as success, including 0
                                        ' when no database row matched the key.
                                        If intDelCount >= 0 Then
                                            intCntDel += 1

                                            ' The row must be imported before AcceptChanges,
                                            ' because accepting a deleted row removes it from dt.
                                            ' The copy in dtDel keeps its Deleted state.
                                            dtDel.ImportRow(drOldDeletedRow)
                                            drOldDeletedRow.AcceptChanges()
                                        Else
                                            blnError = True
                                            lstDelKeyVal.Add(drOldDeletedRow(strPrimKeyFldName, DataRowVersion.Original))

                                            drOldDeletedRow.RowError = "Delete to Database failed!"
                                            ' RejectChanges restores the row in dt with its
                                            ' pre-delete values, so a failed delete makes the row
                                            ' visible again.
                                            drOldDeletedRow.RejectChanges()
                                        End If
                                    Next drOldDeletedRow
                                Catch ex As Exception
                                    blnError = True

                                    clsErrHandler.DisplayError(ex)
                                End Try
                            Else
                                blnPermMissing = True

                                If blnShowPermMissingMsg Then
                                    MsgBox("Sie haben leider nicht die Berechtigung Datensätze zu löschen!", vbExclamation, "Löschen von Datensätzen nicht möglich...")
                                End If
                            End If ' ModifyPermitted
                        End If

                    Case DataActionEnum.Insert
                        ' Get all new added but not yet inserted rows
                        drAddedRows = dt.Select(strInsertFilter, strInsertSort, DataViewRowState.Added)

                        intCntIns = 0
                        If drAddedRows.Length > 0 Then
                            If clsPermission.CheckPerm(intDataPerm, clsEnums.permLvlEnum.permLvl_Add) Then
                                For Each drNewAddedRow As DataRow In drAddedRows

                                    ' Unlike delete and update, this Try sits inside the loop, so
                                    ' one failing insert does not stop the remaining rows.
                                    Try
                                        Dim newID As Object
                                        newID = InsertRecordToDB(cnn, drNewAddedRow, strTblName, intPrimKeyInsMode, strPrimKeyFldName, blnSkipDBNullValIfColumnHasDefault, SkipColumnNameList, blnSetInsertedIdValues, blnSyncDataRowToDBValuesAfterIns, False, clsErrHandler.ExHandlingModeEnum.ErrorToExceptDataAndIgnore, Nothing, Nothing)
                                        If Not newID Is Nothing Then
                                            intCntIns += 1

                                            ' ImportRow keeps the Added state in dtIns. The
                                            ' following AcceptChanges makes the row Unchanged in
                                            ' dt only.
                                            dtIns.ImportRow(drNewAddedRow)
                                            drNewAddedRow.AcceptChanges()
                                        Else
                                            blnError = True
                                            lstInsKeyVal.Add(drNewAddedRow(strPrimKeyFldName))

                                            ' The row stays Added in dt, so the next call selects
                                            ' it again and retries the insert.
                                            drNewAddedRow.RowError = "Insert to Database failed!"
                                            ' Don't Accept because if error occurs there should be a way to fix the error. So it should remain reslaved in datatable
                                        End If
                                    Catch ex As Exception
                                        blnError = True

                                        clsErrHandler.DisplayError(ex)
                                    End Try

                                Next drNewAddedRow
                            Else
                                blnPermMissing = True

                                If blnShowPermMissingMsg Then
                                    MsgBox("Sie haben leider nicht die Berechtigung Datensätze einzufügen!", vbExclamation, "Einfügen von Datensätzen nicht möglich...")
                                End If
                            End If
                        End If

                    Case DataActionEnum.Update
                        ' Get all modified but not yet updated rows
                        intModifiedCurrentRows = dt.Select(strUpdateFilter, strUpdateSort, DataViewRowState.ModifiedCurrent)

                        intCntUpd = 0
                        If intModifiedCurrentRows.Length > 0 Then
                            If clsPermission.CheckPerm(intDataPerm, clsEnums.permLvlEnum.permLvl_Edit) Then
                                Try
                                    For Each drChangedRow As DataRow In intModifiedCurrentRows
                                        ' jetzt updaten!!!
                                        Dim intUpdCount As Integer = 0
                                        intUpdCount = UpdateRecordToDB(cnn, drChangedRow, strTblName, strPrimKeyFldName, SkipColumnNameList, blnSyncDataRowToDBValuesAfterUpd, Nothing)
                                        If intUpdCount >= 0 Then
                                            intCntUpd += 1

                                            dtUpd.ImportRow(drChangedRow)
                                            ' The copy in dtUpd keeps its Modified state with both
                                            ' the original and current values.
                                            drChangedRow.AcceptChanges()
                                        Else
                                            blnError = True
                                            lstUpdKeyVal.Add(drChangedRow(strPrimKeyFldName))

                                            drChangedRow.RowError = "Update to Database failed!"
                                            ' A failed update discards the row's local edits.
                                            ' RejectChanges restores its original values and its
                                            ' Unchanged state.
                                            drChangedRow.RejectChanges()
                                        End If
                                    Next drChangedRow
                                Catch ex As Exception
                                    blnError = True

                                    clsErrHandler.DisplayError(ex)
                                End Try
                            Else
                                blnPermMissing = True

                                If blnShowPermMissingMsg Then
                                    MsgBox("Sie haben leider nicht die Berechtigung Datensätze zu ändern!", vbExclamation, "Ändern von Datensätzen nicht möglich...")
                                End If
                            End If
                        End If

                End Select

            Next intExecIndx

        Catch ex As Exception
            blnError = True
            clsErrHandler.DisplayError(ex)
        Finally
            CloseCnnIfOpenedBefore(cnn, intCnnOpenRet, False)
        End Try
    End Sub

#End Region

End Class
