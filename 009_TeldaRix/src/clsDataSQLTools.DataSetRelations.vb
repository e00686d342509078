Imports System.Data.Common
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class clsDataSQLTools

    ''' <summary> Gets child tbl's records based on a Drent tbl's column value.
    ''' The Child tbls vals can be selected exactly as this routine is communicated with a DataReader.</summary>
    ''' <param name="cnn"></param>
    ''' <param name="dt_Parent"></param>
    ''' <param name="strParentFldName"></param>
    ''' <param name="strChildTblName"></param>
    ''' <param name="strChildFldName"></param>
    ''' <param name="strParentTblCrit"></param><param name="strChildTblCrit">
    ''' Both crit strings should start with "WHERE ..."
    ''' </param>
    ''' <param name="strChildTblOrderBy"></param>
    ''' <param name="strTblFldNameSelect">If string is empty, function will return the same columns as 
    ''' as the ChildTables. Otherwise the given string will be applied.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Public Shared Function GetChildTblDataOnParentTblData(ByVal cnn As DbConnection, ByVal dt_Parent As DataTable, _
       ByVal strParentFldName As String, _
       ByVal strChildTblName As String, _
       ByVal strChildFldName As String, _
       Optional ByVal strParentTblCrit As String = "", _
       Optional ByVal strChildTblCrit As String = "", _
       Optional ByVal strChildTblOrderBy As String = "", _
       Optional ByVal strTblFldNameSelect As String = "*") _
       As DataTable

        Dim sSql_Child As String = ""
        Dim sAppendCrit As String = ""
        Dim dt_Child As DataTable = Nothing
        Dim drA_ParentData As DataRow() = Nothing
        Dim LenOfsRA As Integer
        Dim sbValList As New StringBuilder
        Dim valLst As New List(Of String)
        Dim ParentFldOrdinal As Integer
        Dim ParentFldTypeCode As TypeCode
        Dim dtChildTblTemp As DataTable = Nothing

        Try
            'Get the datatype of the parent column
            Try
                ' A missing column makes the name lookup give Nothing, so Ordinal throws and the
                ' function returns Nothing without showing an error.
                ParentFldOrdinal = dt_Parent.Columns(strParentFldName).Ordinal
            Catch ex As Exception
                Return Nothing
            End Try
            ParentFldTypeCode = Type.GetTypeCode(dt_Parent.Columns(ParentFldOrdinal).DataType)

            'Get the selection of the childTblVals
            sSql_Child = "SELECT " & strTblFldNameSelect & " FROM " & strChildTblName
            ' The returned state lets CloseCnnIfOpenedBefore close the connection only when it was
            ' opened here.
            Dim cnnOpenRetEnum = OpenCnn(cnn)
            Try

            dt_Child = GetDataTable(cnn, sSql_Child, "", "", strChildTblName, Nothing, Nothing, Nothing, True, True, True, Nothing, False, False)

            Dim ChildFldOrdinal As Integer
            Try
                ' The child key column must be among the selected columns, or Nothing is returned.
                ChildFldOrdinal = dt_Child.Columns(strChildFldName).Ordinal
            Catch ex As Exception
                Return Nothing
            End Try


            ' The parent criterion is used as a DataTable filter expression; an empty string
            ' selects all rows.
            drA_ParentData = dt_Parent.Select(strParentTblCrit)
            LenOfsRA = drA_ParentData.Length


            Dim DBSys = GetDBSystemIDFromConnectionType(cnn)


            ' With no matching parent rows valLst stays empty, no batch query runs and dt_Child
            ' comes back as loaded above.
            For lngCount As Integer = 0 To LenOfsRA - 1
                Dim IterationVal As String = ""
                Select Case ParentFldTypeCode
                    ' Integer keys go into the IN list as plain digits; every other type is
                    ' formatted by CreateSQLWhereForm for the detected database system.
                    Case TypeCode.Int32
                        IterationVal = drA_ParentData(lngCount)(ParentFldOrdinal).ToString()
                    Case TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                        IterationVal = drA_ParentData(lngCount)(ParentFldOrdinal).ToString()
                    Case Else
                        IterationVal = CreateSQLWhereForm(drA_ParentData(lngCount)(ParentFldOrdinal), DBSys, ParentFldTypeCode)
                End Select

                sbValList.Append(IterationVal).Append(",")

                ' The limit counts characters of the comma-separated value text, not values. SQL
                ' Server gets 1000 and every other system 500.
                Dim maxLenOfValInterval As Integer = 0
                Select Case DBSys
                    Case DBSysEnum.MSSQLServer
                        maxLenOfValInterval = 1000
                    Case Else
                        maxLenOfValInterval = 500
                End Select

                ' Each flush turns the values gathered so far into one IN list. The check runs
                ' after appending, so a chunk can pass the limit by one value. With five-digit
                ' keys each value plus its comma takes 6 characters, so on SQL Server the chunk
                ' flushes at 167 values, 1001 characters once the trailing comma is cut.
                If lngCount = LenOfsRA - 1 OrElse sbValList.Length >= maxLenOfValInterval Then
                    'String can be appended in QueryWheres
                    sbValList.Remove(sbValList.Length - ",".Length, ",".Length)
                    valLst.Add(sbValList.ToString)
                    sbValList.Clear()
                End If

            Next lngCount


            ' Clone copies only the structure, so each batch is read into an empty table shaped
            ' like dt_Child.
            dtChildTblTemp = dt_Child.Clone
            Dim sBaseSQLChild As String = "SELECT " & strTblFldNameSelect & " FROM " & strChildTblName
            For Each s_val As String In valLst
                sAppendCrit = strChildFldName & " IN (" & s_val & ")"
                If Not String.IsNullOrEmpty(strChildTblCrit) Then
                    ' The extra criterion is ANDed in brackets after the IN list, behind the
                    ' single WHERE added below, so it has to be a bare condition.
                    sAppendCrit = AppendSQLCrit(sAppendCrit, strChildTblCrit)
                End If
                sSql_Child = sBaseSQLChild & " WHERE " & sAppendCrit

                'Fetch the entries of the child table and put them into dataset
                GetDataTableByReader(cnn, sSql_Child, "", "", strChildTblName, dtChildTblTemp, CType(-1, LoadOption), False, "")
                ' Merge runs with preserveChanges True. Where dt_Child has a primary key, rows
                ' already there from the first load or an earlier batch are matched rather than
                ' added twice; without a key they are appended.
                dt_Child.Merge(dtChildTblTemp, True)
                ' The temp table is reused for every batch, so it is emptied here or the next
                ' merge would bring the same rows in again.
                dtChildTblTemp.Clear()
            Next

            Return dt_Child
            Finally
                CloseCnnIfOpenedBefore(cnn, cnnOpenRetEnum, False)
            End Try
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Removes the table from it's dataset if the DataSet and all it's relations from the dataset.
    ''' </summary>
    ''' <param name="dt">The DataTable to be removed from the DataSet.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Public Shared Function RemoveTableFromDataSet(ByVal dt As DataTable) As Boolean
        Dim dts As DataSet = Nothing

        Try
            'Get parent DataSet.
            dts = dt.DataSet
            ' A table that belongs to no DataSet counts as removed.
            If dts Is Nothing Then Return True

            'Remove the table from the DataSet.tables.collection.
            dts.Tables.Remove(dt)
            Return True
        Catch ex As Exception
            Try
                RemoveTableRelationsAndFKConstraintsFromDataSet(dt)
                dts.Tables.Remove(dt)
                Return True
            Catch ex_b As Exception
                clsErrHandler.DisplayError(ex_b)
                Return False
            End Try

        End Try

    End Function


    ''' <summary>
    ''' Removes all relations from the DataTable to be removed.
    ''' </summary>
    ''' <param name="dt"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' If the DataTable is not added to a DataSet then 0 will be returned and no exception is thrown.
    ''' </remarks>
    <ComVisible(False)>
    Public Shared Function RemoveTableRelationsAndFKConstraintsFromDataSet(ByVal dt As DataTable) As Integer
        Dim dts As DataSet = Nothing
        Dim intRemoveCount As Integer = 0

        Try
            'Get parent DataSet.
            dts = dt.DataSet
            If dts Is Nothing Then Return 0

            'Remove all FK-Constraints from the table
            For lngConst As Integer = dt.Constraints.Count - 1 To 0 Step -1
                Dim cnst As Constraint = dt.Constraints(lngConst)
                If TypeOf cnst Is ForeignKeyConstraint Then
                    dt.Constraints.Remove(cnst)
                    intRemoveCount += 1
                End If
            Next


            'Get all relations which are related to this table and remove them from the dataset.
            For lngRel As Integer = dts.Relations.Count - 1 To 0 Step -1
                Dim rel As DataRelation = dts.Relations(lngRel)
                ' A relation with this table on both sides is removed and counted once.
                If rel.ParentTable Is dt Then
                    dts.Relations.Remove(rel)
                    intRemoveCount += 1
                ElseIf rel.ChildTable Is dt Then
                    dts.Relations.Remove(rel)
                    intRemoveCount += 1
                End If
            Next

            ' The count covers foreign-key constraints and relations together; 0 means none were
            ' found.
            Return intRemoveCount

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return -1
        End Try

    End Function


    ''' <summary>
    ''' When, after inserting an entry within the master table, a value of the primary key is generated,
    ''' sometimes a postprocessing is needed to update also the FK-columns in related child tables which
    ''' still contain the temporary default value of the ones which were replaced.
    ''' </summary>
    ''' <param name="ds">DataSet, which contains both master table and child table.</param>
    ''' <param name="strMasterTblName">Name of the master tbl which primary keyset changed.</param>
    ''' <param name="strPrimKeyFldName">Name of the master tbl's prim key field.</param>
    ''' <param name="objValToBeReplaced">The current temp primary key value.</param>
    ''' <param name="objNewVal">The new generated value with which the primary key should be substituted.</param>
    ''' <param name="blnDeleteValToBeReplacedRowFinally">TRUE (Default) in most cases to delete the temp row when postproc. can run.
    ''' Sometimes when the temp row is needed as reference to other rows, when only the deleted rows are fetched.</param>
    ''' <param name="blnDoAcceptChangesOnDataSet">True: Accept the changes inside caller routine,
    ''' False: Accept the changes outside caller routine.</param>
    ''' <returns>Returns 0 if not successful and 1 if successful, any other negative number
    ''' on error.</returns>
    ''' <remarks></remarks>
    Public Shared Function ReplaceMasterTblPrimKeyVal( _
       ByVal ds As DataSet _
       , ByVal strMasterTblName As String _
       , ByVal strPrimKeyFldName As String _
       , ByVal objValToBeReplaced As Object _
       , ByVal objNewVal As Object _
       , Optional ByVal blnDeleteValToBeReplacedRowFinally As Boolean = True _
       , Optional ByVal blnDoAcceptChangesOnDataSet As Boolean = True _
       , Optional ByVal ci As CultureInfo = Nothing) As Integer

        Dim dt_Parent As DataTable
        Dim dr_ToBeReplaced As DataRow
        Dim dr_New As DataRow
        Dim blnNewRowExist As Boolean = False


        Try
            If ci Is Nothing Then ci = CultureInfo.InvariantCulture

            dt_Parent = ds.Tables(strMasterTblName)
            ' 0 means the table or the row to replace is missing, 1 success and -1 any error.
            If dt_Parent Is Nothing Then Return 0

            ' Rows.Find needs a primary key on the table; without one it throws and -1 is
            ' returned.
            dr_ToBeReplaced = dt_Parent.Rows.Find(objValToBeReplaced)
            If dr_ToBeReplaced Is Nothing Then Return 0

            dr_New = dt_Parent.Rows.Find(objNewVal)
            blnNewRowExist = (Not dr_New Is Nothing)

            ' No row holds the new key yet, so the temporary row is simply re-keyed; on this path
            ' this code leaves child rows alone.
            If blnNewRowExist = False Then
                'Before the new value can be set as primary key value,
                'The newly created temp primary key value must first be replaced
                'by the new value. Only then it doesn't raise an dup-value-error
                'when the temp-primary-key would first be updated to the
                'calulated new value.
                dr_ToBeReplaced(strPrimKeyFldName) = objNewVal

                If blnDoAcceptChangesOnDataSet = True Then
                    ds.AcceptChanges()
                End If

                Return 1
            End If


            'SearchEach FK-Tbl and modify FKVal to intMasterTblSearchVal if a relation is found with
            '    dbSearchVal as PK-Val of parent tbl.
            Dim dbParTblCrit As String
            ' This path runs only when a row with the new key already exists: children of the old
            ' row are moved over to it, then the old row is dropped.
            For Each rel As DataRelation In ds.Relations
                If rel.ParentTable Is dt_Parent Then
                    'Search all child rows and change it's fk value to the PKVal of dr_ToBeNeutralized
                    '### Acutally only one col is supported as an FK, but work with index 0 anytime.

                    Debug.Print(rel.ChildTable.TableName & "." & rel.ChildColumns(0).ColumnName)

                    'To identify child rows, those which reference to one PK-val, substitute
                    'The PK-val with the actual Primkey value being replaced.
                    Dim dt_ActChild As DataTable = rel.ChildTable
                    Dim dc_ActCrit As DataColumn = rel.ChildColumns(0)
                    Dim strCritFldOrdinal As Integer = dc_ActCrit.Ordinal
                    Dim al_CritFld_TypeCode As TypeCode = Type.GetTypeCode(dc_ActCrit.DataType)


                    ' The old key is first converted to the child column's type with ci, so the
                    ' filter literal matches that column. A value that cannot be converted ends in
                    ' -1.
                    dbParTblCrit = dc_ActCrit.ColumnName & "=" & CreateSQLWhereForm(Convert.ChangeType(objValToBeReplaced, al_CritFld_TypeCode, ci), DBSysEnum.MSDotNetDataSet, al_CritFld_TypeCode)


                    'Modify the value of each child row.
                    Dim dra_ChildRows_Act() As DataRow = dt_ActChild.Select(dbParTblCrit)
                    For Each dr_ActChildRow As DataRow In dra_ChildRows_Act
                        dr_ActChildRow(strCritFldOrdinal) = objNewVal
                    Next dr_ActChildRow
                Else
                    'Relations withn other tables.
                End If
            Next rel

            ' Deleting before AcceptChanges makes AcceptChanges remove the row for good. Without
            ' AcceptChanges it stays as a Deleted row that GetChanges can still return.
            If blnDeleteValToBeReplacedRowFinally Then
                'The real changes should be logged at the next AcceptChange.
                dr_ToBeReplaced.Delete()
            End If

            If blnDoAcceptChangesOnDataSet Then
                ds.AcceptChanges()
            End If


            Return 1


        Catch ex As Exception
            Dim strMsg As String = "TblName:" & strMasterTblName & ControlChars.NewLine _
               & "ValToBeReplaced:" & objValToBeReplaced.ToString & ControlChars.NewLine _
               & "NewVal:" & objNewVal.ToString
            clsErrHandler.DisplayError(ex, strMsg)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Remove all child rows from a datarow where the appropriate DataSetrelation
    ''' is set. 
    ''' </summary>
    ''' <param name="drParent"></param>
    ''' <param name="drDeletedListReturn">
    ''' If provided the list will be filled with deleted rows. If not the function
    ''' will create and fill this list.</param>
    ''' <param name="blnIsRecursiveCall"></param>
    ''' <returns>Returns 0 if not successful.</returns>
    Public Shared Function DeletChildRowsOnDataSetRelation( _
       ByVal drParent As DataRow, Optional ByVal drDeletedListReturn As List(Of DataRow) = Nothing _
       , Optional ByVal blnIsRecursiveCall As Boolean = False) As Integer

        Dim dra_Mod() As DataRow = Nothing
        Dim dr_Mod As DataRow = Nothing
        Dim ds As DataSet = Nothing
        Dim dt As DataTable = Nothing
        Dim drel As DataRelation = Nothing
        Dim intRowCount As Integer

        Try
            dt = drParent.Table
            If dt Is Nothing Then Return 0

            ds = dt.DataSet
            If ds Is Nothing Then Return 0

            ' One list is shared by all recursion levels. Each row is added before its own
            ' children, so the list ends up parent first, depth first.
            If drDeletedListReturn Is Nothing Then drDeletedListReturn = New List(Of DataRow)


            'Remove all te child rows before removing the parent row
            'Go thru Children collection
            For Each drel In dt.ChildRelations

                dra_Mod = drParent.GetChildRows(drel)
                For Each dr_Mod In drParent.GetChildRows(drel)
                    ' Rows already deleted are neither collected nor followed further.
                    If dr_Mod.RowState = DataRowState.Deleted Then Continue For
                    drDeletedListReturn.Add(dr_Mod)
                    'Recursive call
                    DeletChildRowsOnDataSetRelation(dr_Mod, drDeletedListReturn, True)
                Next dr_Mod
            Next drel


            ' Only the outermost call deletes; recursive calls just collect and return 0. drParent
            ' itself is never deleted, and the result counts only its descendants.
            If Not blnIsRecursiveCall Then
                'Loop the collected Rows in reversed order. First the grandchidls are deleted,
                'then childRows and lastly ParentRows.
                For lngRows As Integer = drDeletedListReturn.Count - 1 To 0 Step -1
                    dr_Mod = drDeletedListReturn(lngRows)

                    dr_Mod.Delete()
                    intRowCount += 1
                Next
            End If

            Return intRowCount
        Catch ex As Exception
            ' Any error gives -1 with no message.
            Return -1
        End Try

    End Function

    ''' <param name="strFldEnclStartStr">"[$"</param><param name="strFldEnclEndStr">"$]"</param>
    <ComVisible(False)>
    Public Shared Function ParseTextOnDataRowFields(ByVal strText As String _
       , ByVal dr As DataRow _
       , Optional ByVal strFldEnclStartStr As String = "[$" _
       , Optional ByVal strFldEnclEndStr As String = "$]" _
       , Optional ByVal intValueToTextConvertModeEnum As ValueToTextConvertModeEnum = ValueToTextConvertModeEnum.ToString _
       , Optional ByVal ci As CultureInfo = Nothing _
       ) As String

        Dim sValBoardedByMarks As String
        Dim sValStr As String

        Try
            If ci Is Nothing Then ci = CultureInfo.InvariantCulture

            Dim dt As DataTable = dr.Table

            ' Each column is looked for as a placeholder such as "[$Id$]", ignoring case: "Order
            ' [$id$]" with Id = 42 becomes "Order 42".
            For Each dc As DataColumn In dt.Columns
                sValBoardedByMarks = strFldEnclStartStr & dc.ColumnName & strFldEnclEndStr
                If strText.IndexOf(sValBoardedByMarks, StringComparison.OrdinalIgnoreCase) >= 0 Then
                    sValStr = ""
                    Select Case intValueToTextConvertModeEnum
                        Case ValueToTextConvertModeEnum.ToString
                            ' A DBNull value becomes an empty string.
                            sValStr = Convert.ToString(dr(dc.Ordinal), ci)
                        Case ValueToTextConvertModeEnum.ToSqlWhereExpr_OleDb, ValueToTextConvertModeEnum.ToSqlWhereExpr_SqlServer
                            ' The mode is mapped onto DBSysEnum by number (2 for the SQL Server
                            ' mode, 1 otherwise), so these numbers must stay in step with that
                            ' enum.
                            sValStr = CreateSQLWhereForm(dr(dc.Ordinal), _
                               CType(If(intValueToTextConvertModeEnum = ValueToTextConvertModeEnum.ToSqlWhereExpr_SqlServer, 2, 1), DBSysEnum), _
                               Type.GetTypeCode(dc.DataType))
                    End Select
                    ' Columns are handled in column order, so a value inserted here that itself
                    ' holds a placeholder of a later column gets replaced again.
                    strText = Replace(strText, sValBoardedByMarks, sValStr, 1, -1, CompareMethod.Text)
                Else
                    'Nothing todo, skip column
                End If

            Next dc

            Return strText

        Catch ex As Exception
            ' Errors are shown in a message box and Nothing is returned.
            MsgBox(ex.Message & ControlChars.NewLine & ex.Source)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Changes the value's type if needed, could eg convert from a numeric value to a string eg "12" for Text-Logging.
    ''' </summary>
    ''' <param name="objValue">Value to be converted.</param>
    ''' <param name="ToType">Generic (System.Typ) type to be converted to</param>
    ''' <param name="ci">Provide a locale specific provider or InvariantCulture-Dummy values</param>
    ''' <param name="blnPreserveNothing">True: If Nothing has been provided, return Nothing, no try to convert</param>
    ''' <param name="blnPreserveDBNull">True: if val is DBNull return DBNul, no try to convert</param>
    ''' <param name="objRetOnError">Value to be returned on any error</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <example>Dim objNewStr As Object = ChangeValueType(12,GetType(String),CultureInfo.InvariantCulture)
    ''' 'Returns "12"</example>
    <ComVisible(False)>
    Public Shared Function ChangeValueType( _
       ByVal objValue As Object _
       , ByVal ToType As Type _
       , Optional ByVal ci As CultureInfo = Nothing _
       , Optional ByVal blnPreserveNothing As Boolean = True _
       , Optional ByVal blnPreserveDBNull As Boolean = True _
       , Optional ByVal objRetOnError As Object = Nothing _
       ) As Object

        Dim objNewVal As Object

        Try
            If ci Is Nothing Then ci = CultureInfo.InvariantCulture

            ' Nothing is checked before DBNull. With blnPreserveNothing False, Nothing converts to
            ' Nothing for reference types and throws for value types, which returns objRetOnError.
            If blnPreserveNothing AndAlso objValue Is Nothing Then
                Return Nothing
            End If

            If blnPreserveDBNull AndAlso objValue Is DBNull.Value Then
                Return DBNull.Value
            End If

            ' A DBNull that is not preserved converts to "" for String and throws for value types.
            objNewVal = Convert.ChangeType(objValue, ToType, ci)

            Return objNewVal

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return objRetOnError
        End Try

    End Function

    ''' <param name="objRetOnError">Value returned on error</param>
    <ComVisible(False)>
    Public Shared Function ChangeValueType( _
       ByVal objValue As Object _
       , ByVal strTypeName As String _
       , Optional ByVal ci As CultureInfo = Nothing _
       , Optional ByVal blnPreserveNothing As Boolean = True _
       , Optional ByVal blnPreserveDBNull As Boolean = True _
       , Optional ByVal objRetOnError As Object = Nothing _
       ) As Object

        ' Type.GetType gives Nothing for a name it cannot resolve, such as a
        ' non-assembly-qualified name from another assembly. The conversion then throws and
        ' objRetOnError is returned, though Nothing and DBNull are still preserved first.
        ' "System.Int32" resolves.
        Return ChangeValueType(objValue, Type.GetType(strTypeName), ci _
                               , blnPreserveNothing, blnPreserveDBNull, objRetOnError)

    End Function

    ''' <summary>This routine is used to concatenate WHERE criteria (ONLY for internal use)</summary>
    ''' <remarks>The routine will add AND or OR if the provided crit. is true 
    ''' and there are already some criteria entries.
    ''' </remarks><example>AppendSQLCrit("FirstName='John' Smith","LastName='Owner'")<br/>
    ''' Will return "FirstName='John' Smith" AND "LastName='Owner'"' </example>
    <System.Diagnostics.DebuggerStepThrough()> _
    <ComVisible(False)>
    Public Shared Function AppendSQLCrit(ByVal strCritExist As String, ByVal strCritToAdd As String, _
                                  Optional ByVal useAND_OR As sqlANDorOREnum = sqlANDorOREnum.sqlAND, _
                                  Optional ByVal blnUseBrackets As Boolean = True, _
                                  Optional ByVal blnOnlyIfThisIsTrue As Boolean = True) As String

        Dim sRet As String = ""
        Dim sNewANDOR As String = ""

        Try
            ' When blnOnlyIfThisIsTrue is False the existing criterion comes back unchanged.
            If Not blnOnlyIfThisIsTrue Then sRet = strCritExist : Exit Try
            ' In VB an empty string and Nothing compare equal, so if either side is Nothing or ""
            ' the other side is returned as it is, with no brackets or trimming.
            If strCritExist = "" Then sRet = strCritToAdd : Exit Try
            If strCritToAdd = "" Then sRet = strCritExist : Exit Try


            If blnUseBrackets Then
                ' Brackets keep each side's own grouping. "A=1 OR B=2" plus "C=3" gives "(A=1 OR
                ' B=2)", a line break, then "AND (C=3)".
                strCritExist = "(" & Trim(strCritExist) & ")"
                strCritToAdd = "(" & Trim(strCritToAdd) & ")"
            End If

            Select Case useAND_OR
                Case sqlANDorOREnum.sqlAND : sNewANDOR = ControlChars.NewLine & "AND "
                Case sqlANDorOREnum.sqlOR : sNewANDOR = ControlChars.NewLine & "OR "
            End Select

            sRet = strCritExist & sNewANDOR & strCritToAdd

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            ' On error the text "$ERROR$" is returned in place of a criterion.
            sRet = "$ERROR$"
        End Try

        Return sRet

    End Function

    ''' <remarks>Only for COM Interop Purposes. Within VB-Environment use 
    ''' AppendSqlCrit Used when Criteria are concatenated within WHERE claues of SQL statements
    ''' </remarks>   
    Public Function AppendSQLCritCOM(ByVal strCritExist As String, ByVal strCritToAdd As String, _
                                  Optional ByVal useAND_OR As sqlANDorOREnum = sqlANDorOREnum.sqlAND, _
                                  Optional ByVal blnUseBrackets As Boolean = True, _
                                  Optional ByVal blnOnlyIfThisIsTrue As Boolean = True) As String

        ' This is an instance wrapper because COM clients cannot call Shared members.
        Return clsDataSQLTools.AppendSQLCrit(strCritExist, strCritToAdd, useAND_OR, blnUseBrackets, blnOnlyIfThisIsTrue)

    End Function


    ''' <summary>Creates a SQL-Statement which searches for parent-Tbl
    ''' records with entries in the child tbl of the same type
    ''' </summary>
    ''' <returns>Returns a sql-Select-Statement with which parent records can be selected
    ''' wich references to childvaluersin a childTbl.
    ''' </returns> 
    ''' <param name="strParentTblName">The name of the parent table</param><param name="strChildTblName">The name of the child table</param><param name="strParentPKColName">The name of the col in the parent table, referenced by the child's FK col</param><param name="strChildFKColName">The name of the col in the child table referencing the juctions table's PK col</param><param name="strChildValColName">The name of the col in the child table which contains the value referenced by ChildColVals() entries</param><param name="ChildColValArr">An array with likely string values matched in the ColName of the childTbl. To create SetQueries, provide 1 Array-entry, for UnionQueries, provide > 1 entries.</param><param name="blnMatchByChildTblEntriesCount">True: Only finds ParentTblrecords if the number of matched entries equals to the number of the childColvals list. 
    ''' </param><param name="strParentTblColSelect">The default returns the primary key of the parent table. Any other ColName or Expr is allowed except *.</param>  <param name="strUseParentTblAlias">Final alias of the parent table</param>  
    <ComVisible(False)>
    Public Shared Function CreateSQLSearchByChildTblEntries(ByVal strParentTblName As String, _
       ByVal strChildTblName As String, ByVal strParentPKColName As String, _
       ByVal strChildFKColName As String, ByVal strChildValColName As String, _
       ByVal ChildColValArr() As String, _
       Optional ByVal blnMatchByChildTblEntriesCount As Boolean = False, _
       Optional ByVal strParentTblColSelect As String = "$PrimKeyColName$", _
       Optional ByVal strUseParentTblAlias As String = "PT") As String

        Dim sSql As New StringBuilder
        Dim sFinalChildValAlias As String = ""

        ' Without an alias the table name serves as its own alias, e.g. "FROM Orders AS Orders".
        If String.IsNullOrEmpty(strUseParentTblAlias) Then
            strUseParentTblAlias = strParentTblName
        End If


        ' The "$PrimKeyColName$" default or an empty value selects the alias-qualified key column.
        If strParentTblColSelect.Equals("$PrimKeyColName$", StringComparison.OrdinalIgnoreCase) _
           OrElse String.IsNullOrEmpty(strParentTblColSelect) Then

            sSql.Append("SELECT ") _
               .Append(strUseParentTblAlias).Append(".").Append(strParentPKColName).AppendLine()
        Else
            sSql.Append("SELECT ") _
               .Append(strParentTblColSelect).AppendLine()
        End If

        sSql.Append("FROM ").Append(strParentTblName).Append(" AS ").Append(strUseParentTblAlias) _
           .AppendLine()

        'Creating Inner Joins 
        Dim intCountJoinedTbls As Integer
        ' One INNER JOIN per value, aliased ct1, ct2 and so on, so a parent is returned only if it
        ' has a child row for every value. ColVal goes in as it is, so string values must arrive
        ' quoted, e.g. "'red'". A parent with several child rows of the same value comes back once
        ' per such row. An empty array adds no joins and returns every parent row, or with the
        ' count option only those without child rows.
        For Each ColVal As String In ChildColValArr
            intCountJoinedTbls += 1

            sFinalChildValAlias = "ct" & intCountJoinedTbls.ToString
            sSql.Append(ControlChars.Tab) _
               .Append("INNER JOIN ").Append(strChildTblName).Append(" AS ").Append(sFinalChildValAlias) _
               .Append(" ON ").Append(sFinalChildValAlias).Append(".").Append(strChildFKColName) _
               .Append("=").Append(strUseParentTblAlias).Append(".").Append(strParentPKColName) _
               .AppendLine()

            sSql.Append(ControlChars.Tab).Append(ControlChars.Tab).Append("AND ") _
               .Append(sFinalChildValAlias).Append(".").Append(strChildValColName) _
               .Append("=").Append(ColVal) _
               .AppendLine()
        Next ColVal

        'Count all entries can be omitted if the primary key is listed in the 
        'union create routine
        If blnMatchByChildTblEntriesCount Then
            ' COUNT(*) counts every child row of the parent, not only the matched ones, so with
            ' this option a parent with any child row beyond the listed values drops out. With two
            ' values the clause ends in ")=2".
            sSql.Append("WHERE ").AppendLine()
            sSql.Append("(SELECT COUNT(*) FROM ").Append(strChildTblName) _
             .Append(" WHERE ").Append(strChildTblName).Append(".").Append(strChildFKColName) _
             .Append("=").Append(strUseParentTblAlias).Append(".").Append(strParentPKColName) _
             .Append(")=").Append(intCountJoinedTbls.ToString)
        End If

        ' TrimEnd drops the line break left by the last AppendLine.
        Return sSql.ToString.TrimEnd()

    End Function

    Public Function ReplaceParamsByValues( _
       ByVal SQLwithParams As String, ByRef ParamNamesAndValuesArr As String()) _
       As String

        Dim sSQL_WithParams As String
        Dim intArrPos As Integer
        Dim strParName As String = ""
        Dim strParValue As String = ""


        Try
            sSQL_WithParams = SQLwithParams

            ' The array alternates name and value, e.g. {"@id", "42"}. An odd length runs past the
            ' end on the last name and "$ERROR$" is returned.
            For intArrPos = 0 To ParamNamesAndValuesArr.Length - 1 Step 2

                'get the current key value pair
                strParName = ParamNamesAndValuesArr(intArrPos)

                strParValue = ParamNamesAndValuesArr(intArrPos + 1)

                ' A name starting with "@" begins with a non-word character, where \b would not
                ' match after a space, so \B is used. "@id" becomes "\B@id\b", which matches in
                ' "x=@id" but not in "x=@idx".
                If strParName.StartsWith("@") Then
                    strParName = "\B" & strParName
                Else
                    strParName = "\b" & strParName
                End If

                If strParName.EndsWith("@") Then strParName &= "\B" Else strParName &= "\b"

                ' The name is read as a regex pattern and the value as a replacement pattern, so a
                ' "$" in a value is taken as a substitution.
                sSQL_WithParams = Regex.Replace(sSQL_WithParams, strParName, strParValue)

            Next

            Return sSQL_WithParams

        Catch ex As Exception
            Return "$ERROR$"
        End Try

    End Function

    ''' <summary>Changes allow DBNull on all fields of a table</summary>
    ''' <remarks>If some fields should be omitted from set to blnAllow 
    ''' add their names to strFldNameExceptionList</remarks>
    <ComVisible(False)>
    Public Sub SetAllowDBNullOnTblFlds(ByVal dt As DataTable, Optional ByVal blnAllow As Boolean = True, Optional ByVal strFldNameExceptionList As List(Of String) = Nothing)

        Try
            If strFldNameExceptionList Is Nothing Then strFldNameExceptionList = New List(Of String)
            For Each dc As DataColumn In dt.Columns
                ' The exception list is matched case-sensitively. Setting False on a column that
                ' already holds nulls throws, and the columns before it keep the new setting.
                If Not strFldNameExceptionList.Contains(dc.ColumnName) Then dc.AllowDBNull = blnAllow
            Next
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        End Try
    End Sub


    ''' <summary>Sets AutoIncrement on one column in a table.</summary>
    ''' <returns>Returns the (autoincrement-Col.) column.</returns>
    <ComVisible(False)>
    Public Function SetAutoIncrementOnTblPrimKeyFld(ByVal dt As DataTable, Optional ByVal intAutoIncrementSeed As Integer = 1, Optional ByVal intAutoIncrementStep As Integer = 1) As DataColumn

        Dim pk_ColNames() As DataColumn
        Dim sPrimKeyColName As String = ""
        Dim dc_UseCol As DataColumn = Nothing
        Dim dcRet As DataColumn

        Try
            'Find the PrimaryKey
            pk_ColNames = dt.PrimaryKey
            ' Only a single-column primary key is handled, and seed and step change only if that
            ' column is already AutoIncrement; otherwise it is returned unchanged. No key or a
            ' composite key returns Nothing.
            If pk_ColNames.Length = 1 Then
                'There is only 1 pk channel
                sPrimKeyColName = dt.PrimaryKey(0).ColumnName
                dc_UseCol = dt.Columns(sPrimKeyColName)
                If dc_UseCol.AutoIncrement Then
                    dc_UseCol.AutoIncrementSeed = intAutoIncrementSeed
                    dc_UseCol.AutoIncrementStep = intAutoIncrementStep
                End If
            End If

            dcRet = dc_UseCol

            Return dcRet

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Predicts by DataType of a column the envolved max string length.
    ''' </summary>
    ''' <param name="c">The column for wich needs to be looked at.</param>
    ''' <param name="intRetIfDataTypeIsObject">If the content tpe can not be determined, 
    ''' this value will be returned. Defaultvalue is -1.</param>
    ''' <returns>The predicted string side of the value of a col. if exist.</returns>
    <System.Diagnostics.DebuggerStepThrough()> _
    <ComVisible(False)>
    Public Shared Function GetDataColumnDataTypeMaxStringLength(ByRef c As DataColumn, _
       Optional ByVal intRetIfDataTypeIsObject As Integer = -1) As Integer

        Dim intRet As Integer

        Try
            Select Case Type.GetTypeCode(c.DataType)
                Case TypeCode.String
                    ' MaxLength is -1 for a string column with no length limit, so -1 can come
                    ' back here too.
                    intRet = c.MaxLength
                Case TypeCode.Int32
                    ' The minimum value has the most characters because of its sign: "-2147483648"
                    ' is 11.
                    intRet = Int32.MinValue.ToString.Length

                Case TypeCode.Int16
                    Dim intVal As Int16 = -32768
                    intRet = intVal.ToString.Length
                Case TypeCode.Int64
                    intRet = Int64.MinValue.ToString.Length
                Case TypeCode.Byte
                    Dim byteVal As Byte = Byte.MaxValue
                    intRet = byteVal.ToString.Length
                Case TypeCode.SByte
                    intRet = SByte.MinValue.ToString.Length

                Case TypeCode.UInt32
                    intRet = UInt32.MaxValue.ToString.Length

                Case TypeCode.UInt16
                    Dim ui16Val As UInt16 = UInt16.MaxValue
                    intRet = ui16Val.ToString.Length

                Case TypeCode.UInt64
                    intRet = UInt64.MaxValue.ToString.Length

                Case TypeCode.Boolean
                    intRet = 4

                Case TypeCode.DateTime
                    intRet = 33

                Case TypeCode.Decimal
                    intRet = 30

                Case TypeCode.Double
                    intRet = 24

                Case TypeCode.Single
                    intRet = 15

                Case TypeCode.Object
                    'Special datatype Guid
                    If c.DataType.FullName = "System.Guid" Then
                        ' 36 is the length of a Guid in its default hyphenated form, 32 hex digits
                        ' and 4 hyphens.
                        intRet = 36
                    Else
                        intRet = intRetIfDataTypeIsObject
                    End If

                Case Else
                    intRet = intRetIfDataTypeIsObject
            End Select

            Return intRet

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return -1
        End Try

    End Function

End Class
