Option Explicit On
Option Infer Off
Imports System.Runtime.InteropServices
Imports TeldaRix.clsDataSQLTools
Imports TeldaRix.clsErrHandler
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Shared helpers that read foreign-key, table, primary-key and index information from SQL Server
''' or Access connections. Relation tables use the columns PK_TABLE_NAME, PK_COLUMN_NAME,
''' FK_TABLE_NAME, FK_COLUMN_NAME, UPDATE_RULE and DELETE_RULE. Most methods catch errors, show them
''' and return Nothing or -1.
''' </summary>
Public Class clsDBStructureInfo


#Region "Relations Properties and Methods"


    ''' <summary>
    ''' Returns one row per foreign-key column, with the parent in PK_* and the child in FK_*. Only
    ''' SqlConnection and OleDbConnection are supported; other types end in the handler and give
    ''' Nothing.
    ''' </summary>
    <ComVisible(False)>
    Public Shared Function GetDBRelationsTbl(ByRef cnn As DbConnection,
                                             Optional strPK_TABLE_NAME As String = "",
                                             Optional strFK_TABLE_NAME As String = "",
                                             Optional strPK_COLUMN_NAME As String = "",
                                             Optional strFK_COLUMN_NAME As String = "",
                                             Optional strMoreCrit As String = ""
                                             ) As DataTable

        Try
            Dim tmpRelationsTbl As New DataTable
            Dim ResultTbl As DataTable  'Find the related tbls
            Dim sbResultDataReader As SqlClient.SqlDataReader
            Dim cmd As SqlClient.SqlCommand
            Dim SQL As String = ""
            Dim cnnOleDb As OleDb.OleDbConnection
            Dim sqlCnn As SqlClient.SqlConnection
            Dim strSQLCrit As String = ""
            Dim objCnnOpenRet As CnnOpenRetEnum
            Dim enuDBSys As DBSysEnum = DBSysEnum.NotDefined

            Select Case cnn.GetType
                Case GetType(SqlConnection)
                    enuDBSys = DBSysEnum.MSSQLServer
                Case GetType(OleDb.OleDbConnection)
                    enuDBSys = DBSysEnum.MSAccess
                Case Else
                    Throw New NotImplementedException("Der verwendete Conntection-Typ (" &
                                                       cnn.GetType().FullName &
                                                       ") ist nicht implementiert.")
            End Select

            '****** The filter criterias, applied to the fetched relations below (for Access, because OleDb don't support paramters for OleDbSchemaTable-FilterOperator = '=')
            If Not String.IsNullOrEmpty(strFK_TABLE_NAME) Then strSQLCrit = AppendSQLCrit(strSQLCrit, "FK_TABLE_NAME='" & strFK_TABLE_NAME & "'", sqlANDorOREnum.sqlAND, False, True)
            If Not String.IsNullOrEmpty(strPK_COLUMN_NAME) Then strSQLCrit = AppendSQLCrit(strSQLCrit, "PK_COLUMN_NAME='" & strPK_COLUMN_NAME & "'", sqlANDorOREnum.sqlAND, False, True)
            If Not String.IsNullOrEmpty(strFK_COLUMN_NAME) Then strSQLCrit = AppendSQLCrit(strSQLCrit, "FK_COLUMN_NAME='" & strFK_COLUMN_NAME & "'", sqlANDorOREnum.sqlAND, False, True)
            ' strMoreCrit is inserted as it stands and must be a DataColumn expression
            ' over the relation table's columns.
            If Not String.IsNullOrEmpty(strMoreCrit) Then strSQLCrit = AppendSQLCrit(strSQLCrit, strMoreCrit, sqlANDorOREnum.sqlAND, True, True)

            Select Case enuDBSys
                Case DBSysEnum.MSAccess
                    ' Only slot 2 of the Foreign_Keys restrictions, the primary-key table name, is
                    ' given to the provider. The other filters are applied below with
                    ' DataTable.Select on the returned rows.
                    Dim restrictions As Object = New String(3) {}
                    ' restrictions array for GetOleDbSchemaTable parameters
                    If Not String.IsNullOrEmpty(strPK_TABLE_NAME) Then restrictions(2) = strPK_TABLE_NAME

                    cnnOleDb = DirectCast(cnn, OleDb.OleDbConnection)
                    objCnnOpenRet = OpenCnn(cnn)
                    tmpRelationsTbl = cnnOleDb.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Foreign_Keys, restrictions)
                    CloseCnnIfOpenedBefore(cnn, objCnnOpenRet, False)
                    ' Access reports the rules as text. The text columns are renamed to _desc, and
                    ' numeric UPDATE_RULE and DELETE_RULE columns take their old positions. The
                    ' text columns then move to the end, so the names match the SQL Server branch
                    ' and callers can read the rules with CInt.
                    tmpRelationsTbl.Columns("UPDATE_RULE").ColumnName = "UPDATE_RULE_desc"
                    tmpRelationsTbl.Columns("DELETE_RULE").ColumnName = "DELETE_RULE_desc"
                    tmpRelationsTbl.Columns.Add("UPDATE_RULE", GetType(Short)).SetOrdinal(tmpRelationsTbl.Columns("UPDATE_RULE_desc").Ordinal)
                    tmpRelationsTbl.Columns.Add("DELETE_RULE", GetType(Short)).SetOrdinal(tmpRelationsTbl.Columns("DELETE_RULE_desc").Ordinal)
                    tmpRelationsTbl.Columns("UPDATE_RULE_desc").SetOrdinal(tmpRelationsTbl.Columns.Count - 1)
                    tmpRelationsTbl.Columns("DELETE_RULE_desc").SetOrdinal(tmpRelationsTbl.Columns.Count - 1)

                    '****** Exclude all System-tbls
                    strSQLCrit = AppendSQLCrit(strSQLCrit, "PK_TABLE_NAME NOT LIKE 'MSys*'", sqlANDorOREnum.sqlAND, True, True)


                    If Not String.IsNullOrEmpty(strSQLCrit) Then
                        ResultTbl = tmpRelationsTbl.Clone
                        For Each dtr As DataRow In tmpRelationsTbl.Select(strSQLCrit)
                            ResultTbl.ImportRow(dtr)
                        Next
                    Else
                        ResultTbl = tmpRelationsTbl
                    End If



                    ' Rule names that are not recognised become -1.
                    For Each dtr As DataRow In ResultTbl.Rows
                        dtr("UPDATE_RULE") = GetRelationRuleEnumIDFromRelationRuleName(CStr(dtr("UPDATE_RULE_desc")))
                        dtr("DELETE_RULE") = GetRelationRuleEnumIDFromRelationRuleName(CStr(dtr("DELETE_RULE_desc")))
                    Next

                    Return ResultTbl
                Case DBSysEnum.MSSQLServer
                    ' Gives one row per foreign-key column pair, so a two-column key yields two
                    ' rows with the same FK_NAME. OBJECT_NAME yields names without schema. The
                    ' referential action codes 0 to 3 match the values of System.Data.Rule.
                    SQL = "SELECT        OBJECT_NAME(f.referenced_object_id) AS PK_TABLE_NAME, COL_NAME(fc.referenced_object_id, fc.referenced_column_id) AS PK_COLUMN_NAME, OBJECT_NAME(f.parent_object_id) " &
                          "AS FK_TABLE_NAME, COL_NAME(fc.parent_object_id, fc.parent_column_id) AS FK_COLUMN_NAME, f.update_referential_action AS UPDATE_RULE, " &
                          "f.delete_referential_action AS DELETE_RULE, f.name AS FK_NAME, f.update_referential_action_desc AS UPDATE_RULE_desc, f.delete_referential_action_desc AS DELETE_RULE_desc " &
                          "FROM            sys.foreign_keys AS f INNER JOIN " &
                          "sys.foreign_key_columns AS fc ON f.object_id = fc.constraint_object_id"

                    sqlCnn = DirectCast(cnn, SqlClient.SqlConnection)
                    cmd = sqlCnn.CreateCommand
                    cmd.CommandText = SQL
                    objCnnOpenRet = OpenCnn(sqlCnn)
                    sbResultDataReader = cmd.ExecuteReader
                    tmpRelationsTbl.Load(sbResultDataReader)
                    CloseCnnIfOpenedBefore(sqlCnn, objCnnOpenRet, False)
                    ' The criteria filter the loaded rows, as for Access; the PK table name is one of them here.
                    If Not String.IsNullOrEmpty(strPK_TABLE_NAME) Then strSQLCrit = AppendSQLCrit(strSQLCrit, "PK_TABLE_NAME='" & strPK_TABLE_NAME & "'", sqlANDorOREnum.sqlAND, False, True)
                    tmpRelationsTbl.DefaultView.RowFilter = strSQLCrit
                    Return tmpRelationsTbl.DefaultView.ToTable
                Case Else
                    Throw New NotImplementedException("Das übergebenen DB-System (" &
                             enuDBSys.ToString & ") ist nich nicht implementiert!")
            End Select
        Catch ex As Exception
            ' Errors are displayed, not rethrown, and callers get Nothing and must check for it.
            DisplayError(ex, "", ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Looks up the relation in which the given child column is the foreign key.
    ''' </summary>
    <ComVisible(False)>
    Public Shared Function GetTblFldParentRelation(strChildTblName As String,
                                                   strChildFldName As String,
                                                   dtRelations As DataTable,
                                          Optional ByRef strRet_ParentTblName As String = Nothing,
                                          Optional ByRef strRet_ParentFldName As String = Nothing,
                                          Optional ByRef intRet_RelUpdRule As Rule = Nothing,
                                          Optional ByRef intRet_RelDelRule As Rule = Nothing
                                          ) As Integer

        Try
            Dim dRows() As DataRow

            dRows = dtRelations.Select("FK_TABLE_NAME='" & strChildTblName & "' AND FK_COLUMN_NAME='" & strChildFldName & "'")
            ' Returns 1 only for exactly one matching relation; none or several give 0, and any
            ' error gives -1. A name containing a single quote breaks the filter expression and
            ' also ends in -1.
            If dRows.Length = 1 Then
                strRet_ParentTblName = dRows(0).Item("PK_TABLE_NAME").ToString
                strRet_ParentFldName = dRows(0).Item("PK_COLUMN_NAME").ToString
                intRet_RelUpdRule = CInt(dRows(0).Item("UPDATE_RULE"))
                intRet_RelDelRule = CInt(dRows(0).Item("DELETE_RULE"))
                Return 1
            Else
                strRet_ParentTblName = Nothing
                strRet_ParentFldName = Nothing
                ' Nothing sets the Rule outputs to 0, which is Rule.None. Use the return value to
                ' tell "no relation" apart from "no action".
                intRet_RelUpdRule = Nothing
                intRet_RelDelRule = Nothing
                Return 0
            End If
        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Returns the relation rows where strTblName is the parent, optionally limited to one child,
    ''' in the layout of dtRelations.
    ''' </summary>
    <ComVisible(False)>
    Public Shared Function GetTblChildTblRelationsTbl(strTblName As String,
                                                       dtRelations As DataTable,
                                                       Optional strChildTblName As String = ""
                                                       ) As DataTable

        Dim dr As DataRow
        Dim RelationRows() As DataRow
        Dim tmpRelationList As New DataTable("ChildRelationList")
        Dim strFilter As String = ""

        Try
            tmpRelationList = dtRelations.Clone()
            ' Self-references, where a table is its own parent, are included.
            strFilter = "PK_TABLE_NAME='" & strTblName & "'"
            If Not String.IsNullOrEmpty(strChildTblName) Then
                strFilter = strFilter & " AND FK_TABLE_NAME='" & strChildTblName & "'"
            End If
            RelationRows = dtRelations.Select(strFilter)

            For Each dr In RelationRows
                tmpRelationList.ImportRow(dr)
            Next

            Return tmpRelationList
        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return Nothing
        End Try


    End Function


    <ComVisible(False)>
    Public Shared Function GetTblParentTblRelationsTbl(strTblName As String,
                                                       dtDBRelations As DataTable,
                                                       Optional ParentTblNameListFilter As List(Of String) = Nothing
                                                       ) As DataTable

        Dim dr As DataRow
        Dim RelationRows() As DataRow
        Dim tmpRelationList As New DataTable("ParentRelationList")
        Dim strTmpTblName As String

        Try

            tmpRelationList = dtDBRelations.Clone()
            RelationRows = dtDBRelations.Select("FK_TABLE_NAME='" & strTblName & "'")

            For Each dr In RelationRows
                tmpRelationList.ImportRow(dr)
            Next

            ' A missing or empty filter list returns all parent relations.
            If Not ParentTblNameListFilter Is Nothing AndAlso ParentTblNameListFilter.Count > 0 Then

                '*** Remove all tables from tmpRelationList, that are not included in intended FilterList 
                Dim FilteredRelationList As New DataTable("ParentRelationList")
                FilteredRelationList = tmpRelationList.Clone

                ' Rows come out grouped in the filter list's order, and a name listed twice
                ' imports its rows twice.
                For Each strTmpTblName In ParentTblNameListFilter
                    RelationRows = tmpRelationList.Select("PK_TABLE_NAME='" & strTmpTblName & "'")

                    For Each dr In RelationRows
                        FilteredRelationList.ImportRow(dr)
                    Next
                Next

                Return FilteredRelationList
            Else
                Return tmpRelationList
            End If

        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Builds one row per related table with parent and child counts, parent and child name lists,
    ''' and an insert order in which parents come before their children.
    ''' </summary>
    <ComVisible(False)>
    Public Shared Function CreateDBRelationsInfoTable(Optional ByRef dtRelations As DataTable = Nothing,
                                                       Optional cnn As DbConnection = Nothing,
                                                       Optional blnAddPrimKeyColumnInfo As Boolean = False
                                                       ) As DataTable

        '***** Prepare Result dataTable 
        Dim DBRelationsInfoTable As New DataTable("RelationInfo")
        Dim objCnnOpenRet As CnnOpenRetEnum
        Dim AllTblNameList As New List(Of String) '***** Full list of all tables
        Dim CurrTblName As String
        Dim Lvl_0_TblNameList As New List(Of String) '***** Tbls on lvl0 - not a foreign key in any other table
        Dim Lvl_Leaf_TblNameList As New List(Of String) '***** - tbls with parents, but without childs
        Dim LvlNext_0_TblNameList As List(Of String) '***** - a foreign key in a table of lvl 0, but not self pointing (allow not more than one level)
        Dim Lvl_nn_TblNameList As New List(Of String) '***** - a foreign key in a table of lvl 0, but not self pointing (allow not more than one level)
        Dim AllLvlTblNameList As New List(Of String)  '***** all levels 
        Dim intCountParents As Integer
        Dim intCountChilds As Integer
        Dim intDataInsertOrderCount As Integer = 0
        Dim tmpView As DataView
        Dim dtr As DataRow
        Dim ChildTblNames As String
        '***** Vars to check parentlevels that does not reference to other levels (means that all parents are already listet)
        Dim ParentTblNames As String
        Dim OneParentNotInParentLevel As Boolean = False
        Dim currLvlTblNameList As List(Of String)
        Dim intLvl As Integer
        Dim lvlDataTblNameList0 As List(Of String) '***** Level 0 tbls

        Try
            Dim drc As DataColumnCollection = DBRelationsInfoTable.Columns
            drc.Add("TblName", GetType(String))
            drc.Add("CountParents", GetType(Integer))
            drc.Add("CountChilds", GetType(Integer))
            drc.Add("DataInsertOrder", GetType(Integer))
            drc.Add("ParentTblNameList", GetType(String))
            drc.Add("ChildTblNameList", GetType(String))
            drc = Nothing
            ' The key on TblName lets Rows.Find look up tables when PrimKeyCol is filled.
            ' AllTblNameList holds no duplicates, so Rows.Add never violates the key.
            DBRelationsInfoTable.PrimaryKey = New DataColumn() {DBRelationsInfoTable.Columns("TblName")}

            ' When no relation table is passed, cnn is required. The loaded table is handed back
            ' through the ByRef parameter for reuse.
            If dtRelations Is Nothing Then
                objCnnOpenRet = OpenCnn(cnn)
                dtRelations = GetDBRelationsTbl(cnn, "", "", "", "", "")
                CloseCnnIfOpenedBefore(cnn, objCnnOpenRet, False)
            End If

            '************************************************************************************************
            '*****  Fill the List 
            '************************************************************************************************
            For Each dtr In dtRelations.Rows
                ' Only tables that take part in at least one relation get a row; tables with no
                ' foreign key on either side are not listed. Contains compares case-sensitively.
                If Not AllTblNameList.Contains(CStr(dtr("PK_TABLE_NAME"))) Then AllTblNameList.Add(CStr(dtr("PK_TABLE_NAME")))
                If Not AllTblNameList.Contains(CStr(dtr("FK_TABLE_NAME"))) Then AllTblNameList.Add(CStr(dtr("FK_TABLE_NAME")))
            Next

            '***** Sort the List
            AllTblNameList.Sort()

            '************************************************************************************************
            '*****  Retrieve the counters for Parent and childs
            '************************************************************************************************
            For Each CurrTblName In AllTblNameList
                ' Counts are per relation row, not per distinct table, and skip self-references.
                ' Example: a child with a two-column key to one parent gets CountParents 2, while
                ' its ParentTblNameList holds that parent once. The name lists below match
                ' case-insensitively and include the table itself when it references itself.
                intCountParents = 0
                intCountChilds = 0
                For Each dtr In dtRelations.Rows
                    If dtr("PK_TABLE_NAME").ToString.Equals(CurrTblName, StringComparison.Ordinal) Then
                        '***** Pk is the current tbl. Count it as childs, if it is not selfpointing
                        If Not dtr("FK_TABLE_NAME").ToString.Equals(CurrTblName, StringComparison.OrdinalIgnoreCase) Then
                            intCountChilds += 1
                        End If

                    End If
                    If dtr("FK_TABLE_NAME").ToString.Equals(CurrTblName, StringComparison.Ordinal) Then
                        '***** Fk is the current tbl. Count it as parent, if it is not selfpointing
                        If Not dtr("PK_TABLE_NAME").ToString.Equals(CurrTblName, StringComparison.OrdinalIgnoreCase) Then
                            intCountParents += 1
                        End If
                    End If
                Next dtr
                ChildTblNames = clsString.ListToValueListString(GetTblChildTblNameList(CurrTblName, dtRelations),
                                                                    ";", "", "")
                ParentTblNames = clsString.ListToValueListString(GetTblParentTblNameList(CurrTblName, dtRelations,
                                                                                         Nothing, Nothing, True), ";", "", "")

                DBRelationsInfoTable.Rows.Add(CurrTblName, intCountParents, intCountChilds, DBNull.Value,
                                               ParentTblNames, ChildTblNames)
            Next

            '************************************************************************************************
            '*****  Retrieve all permitted tbl names (in to lists) for data insert and sort it by parent/child-relationship
            '************************************************************************************************
            tmpView = New DataView(DBRelationsInfoTable)
            ' Sorted on TblName so that Find below works. Every name in the order list has a row,
            ' so Find does not return -1.
            tmpView.Sort = "TblName"

            '***** Create LvlData-(table and view) for the parent/child-sort and add it to the FinalDataInsertOrderTblNameList
            For Each dtr In DBRelationsInfoTable.Rows
                Select Case True
                    ' Level 0 means no parent other than the table itself, so a table that only
                    ' references itself lands here too. Leaves have parents but no children;
                    ' nothing waits for them, so they can be inserted last. All others need the
                    ' passes below.
                    Case dtr("CountParents") = 0 OrElse dtr("CountChilds") = 0
                        '***** Set the Tbls with no perent, as LvlData0
                        If dtr("CountParents") = 0 Then
                            Lvl_0_TblNameList.Add(CStr(dtr("TblName")))
                            dtr("DataInsertOrder") = intDataInsertOrderCount
                        Else
                            '***** Tbls with parents but no childs are added at the end
                            Lvl_Leaf_TblNameList.Add(CStr(dtr("TblName")))
                        End If
                    Case Else
                        '***** All rest add to LvlDataN-Table for further evaluation
                        Lvl_nn_TblNameList.Add(CStr(dtr("TblName")))
                End Select
            Next

            currLvlTblNameList = New List(Of String)
            intLvl = 0
            LvlNext_0_TblNameList = New List(Of String)
            '***** Parents of Lvl_nn - Tbls that references onyl to Lvl0 or to a level, that references to this
            Do
                intLvl += 1
                LvlNext_0_TblNameList.Clear() '***** Remove all from prev. lvl check
                For Each CurrTblName In Lvl_nn_TblNameList

                    currLvlTblNameList.Clear()
                    currLvlTblNameList = GetTblParentTblNameList(CurrTblName, dtRelations, Nothing, Nothing, True)
                    OneParentNotInParentLevel = True
                    For Each strParentTblname As String In currLvlTblNameList
                        If strParentTblname.Equals(CurrTblName, StringComparison.OrdinalIgnoreCase) Then
                            '*** The parent is the Tbl itself. so there only is a refernce to one level up
                        Else
                            If Lvl_nn_TblNameList.Contains(strParentTblname) Then
                                OneParentNotInParentLevel = False
                                Exit For
                            End If
                        End If
                    Next
                    If OneParentNotInParentLevel Then LvlNext_0_TblNameList.Add(CurrTblName)
                Next

                If LvlNext_0_TblNameList.Count > 0 Then
                    '***** Add these tbl names to the final list for bulk data insertion
                    AllLvlTblNameList.AddRange(LvlNext_0_TblNameList)
                    '*****  now remove these tbl name from LvlDataN, to check the remainder
                    For Each strTmpTblName As String In LvlNext_0_TblNameList
                        Lvl_nn_TblNameList.Remove(strTmpTblName)
                    Next
                End If

            Loop Until LvlNext_0_TblNameList.Count = 0 Or intLvl > DBRelationsInfoTable.Rows.Count
            ' Tables that reference each other are never freed by the passes; they follow the
            ' placed ones, so they too get an insert order after their other parents.
            AllLvlTblNameList.AddRange(Lvl_nn_TblNameList)

            ' Final order: level-0 tables, then the tables placed pass by pass and any left in a
            ' cycle, then the leaves.
            ' Level 0 and the leaves stay in name order, because rows were added from the sorted
            ' list.
            lvlDataTblNameList0 = New List(Of String)
            lvlDataTblNameList0.AddRange(Lvl_0_TblNameList)
            lvlDataTblNameList0.AddRange(AllLvlTblNameList)
            '***** Tbls with parents but no childs come last
            lvlDataTblNameList0.AddRange(Lvl_Leaf_TblNameList)


            '***** Set final Datainsert order
            For Each CurrTblName In lvlDataTblNameList0
                dtr = tmpView.Item(tmpView.Find(CurrTblName)).Row
                dtr("DataInsertOrder") = intDataInsertOrderCount
                intDataInsertOrderCount += 1
            Next

            '***** Add the primary key columns from the cnn-database
            If blnAddPrimKeyColumnInfo And Not cnn Is Nothing Then
                '*** Prep table
                Dim dcPKC As New DataColumn("PrimKeyCol", GetType(String))
                DBRelationsInfoTable.Columns.Add(dcPKC)
                For Each CurrTblName In lvlDataTblNameList0
                    Dim dtrPkc As DataRow = DBRelationsInfoTable.Rows.Find(CurrTblName)
                    ' Primary keys are looked up in schema dbo; the OLE DB branch ignores the
                    ' schema.
                    Dim tmpPrimKeyFldNames As List(Of String) = GetDBTablePrimKeyColumnNames(cnn, CurrTblName, "dbo", "")
                    Dim tmpPrimKeyFldList As String = clsString.ListToValueListString(tmpPrimKeyFldNames, ";", "", "")
                    dtrPkc.Item("PrimKeyCol") = tmpPrimKeyFldList
                Next

            Else
                If blnAddPrimKeyColumnInfo Then
                    ' Thrown inside the Try, so it ends like any other error: displayed, with
                    ' Nothing returned.
                    Throw New Exception("PrimKeyColumnInfo can only be added, if the connection-parameter is set!")
                End If

            End If

            Return DBRelationsInfoTable
        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns table names in insert order, optionally limited to TblNameFilterList.
    ''' </summary>
    Public Shared Function GetDataInsertOrderTblNameList(Optional ByRef RelationsInfoTable As DataTable = Nothing,
                                                          Optional cnn As DbConnection = Nothing,
                                                          Optional TblNameFilterList As List(Of String) = Nothing
                                                           ) As List(Of String)

        Dim tmpList As New List(Of String)
        Dim CurrTblName As String = ""
        Dim blnTblNameFilterListIsDefined As Boolean
        Dim tmpView As DataView

        Try

            ' A missing or column-less table is built from cnn, which must then be set. The new
            ' table is returned through the ByRef parameter.
            If RelationsInfoTable Is Nothing OrElse RelationsInfoTable.Columns.Count = 0 Then
                RelationsInfoTable = CreateDBRelationsInfoTable(Nothing, cnn)
            End If

            tmpView = New DataView(RelationsInfoTable)
            ' The result follows DataInsertOrder. The filter only removes names and does not
            ' change the order; its matching is case-sensitive.
            tmpView.Sort = "DataInsertOrder"

            blnTblNameFilterListIsDefined = (Not TblNameFilterList Is Nothing AndAlso TblNameFilterList.Count > 0)
            For Each dtrv As DataRowView In tmpView
                CurrTblName = CStr(dtrv.Item("TblName"))
                '***** Check if tbl is within TblFilterList (just if any list is given)
                If blnTblNameFilterListIsDefined AndAlso Not TblNameFilterList.Contains(CurrTblName) Then Continue For
                tmpList.Add(CurrTblName)
            Next


            Return tmpList


        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return Nothing
        End Try

    End Function

    Public Shared Function GetTblParentTblNameList(strTblName As String,
                                                   ByRef dtRelations As DataTable,
                                                   Optional TblNameFilterList As List(Of String) = Nothing,
                                                   Optional DataInsertOrderTblNameList As List(Of String) = Nothing,
                                                   Optional blnListParentsOnlyOnce As Boolean = True
                                                   ) As List(Of String)

        Dim tmpList As New List(Of String)
        Dim tmpFinalList As New List(Of String)
        Dim strParentTblName As String
        Dim blnTblNameFilterListIsDefined As Boolean

        Try
            blnTblNameFilterListIsDefined = (Not TblNameFilterList Is Nothing AndAlso TblNameFilterList.Count > 0)
            For Each dtr As DataRow In dtRelations.Rows
                ' Table names match case-insensitively here, but the filter list uses
                ' List.Contains, which is case-sensitive.
                If dtr("FK_TABLE_NAME").ToString.Equals(strTblName, StringComparison.OrdinalIgnoreCase) Then
                    strParentTblName = dtr("PK_TABLE_NAME").ToString
                    '***** Check if tbl is within TblFilterList (just if any list is given)
                    If blnTblNameFilterListIsDefined AndAlso Not TblNameFilterList.Contains(strParentTblName) Then Continue For

                    ' Without this flag, a parent appears once per relation row, e.g. twice for a
                    ' two-column key.
                    If blnListParentsOnlyOnce Then
                        If Not tmpList.Contains(strParentTblName) Then tmpList.Add(strParentTblName)
                    Else
                        tmpList.Add(strParentTblName)
                    End If
                End If
            Next dtr

            ' When a DataInsertOrderTblNameList is given, the result is not the parents. It is the
            ' entries of that list that are not parents of strTblName, in that list's order.
            If Not DataInsertOrderTblNameList Is Nothing AndAlso DataInsertOrderTblNameList.Count > 0 Then

                For Each strTblName In DataInsertOrderTblNameList
                    If Not tmpList.Contains(strTblName) Then tmpFinalList.Add(strTblName)
                Next

                Return tmpFinalList
            End If

            Return tmpList

        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Distinct names of the tables that reference strTblName, including the table itself for a
    ''' self-reference.
    ''' </summary>
    Public Shared Function GetTblChildTblNameList(strTblName As String,
                                                   ByRef dtRelations As DataTable,
                                                   Optional TblNameFilterList As List(Of String) = Nothing
                                                   ) As List(Of String)

        Dim tmpList As New List(Of String)
        Dim strChildTblName As String
        Dim blnTblNameFilterListIsDefined As Boolean

        Try

            blnTblNameFilterListIsDefined = (Not TblNameFilterList Is Nothing AndAlso TblNameFilterList.Count > 0)

            For Each dtr As DataRow In dtRelations.Rows
                If dtr("PK_TABLE_NAME").ToString.Equals(strTblName, StringComparison.OrdinalIgnoreCase) Then
                    strChildTblName = dtr("FK_TABLE_NAME").ToString

                    '***** Check if tbl is within TblFilterList (just if any list is given)
                    If blnTblNameFilterListIsDefined AndAlso Not TblNameFilterList.Contains(strChildTblName) Then Continue For

                    If Not tmpList.Contains(strChildTblName) Then tmpList.Add(strChildTblName)
                End If
            Next dtr

            Return tmpList
        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return Nothing
        End Try

    End Function

    <ComVisible(False)>
    Public Shared Function GetRelationRuleEnumIDFromRelationRuleName(strRuleName As String) As Rule
        ' From the referential actions at: http://technet.microsoft.com/en-us/library/ms174569.aspx:
        '   No Action	
        '   Only relevant for DELETE statements.
        '   The Database Engine raises an error and the delete action on the row in the parent table is rolled back.
        '   Cascade	
        '   Only relevant for DELETE statements.
        '   Corresponding rows in the referencing table are deleted when the row in the parent table is deleted.
        '   Set NULL	
        '   Only relevant for DELETE statements.
        '   All the values that make up the foreign key are set to NULL when the corresponding row in the parent table is deleted. For this constraint to be executed, the foreign key columns must be 
        '                   nullable.
        '   Set Default	
        '   Only relevant for DELETE statements.
        '   All the values that make up the foreign key are set to their default values when the corresponding row in the parent table is deleted. For this constraint to be executed, the foreign 
        '                   key columns must have default definitions. If a column is nullable, and there is no explicit default value set, NULL becomes the implicit default value of the column.

        Try
            ' Accepts the Access text names (with a space), the SQL Server _desc names (with an
            ' underscore) and the numeric codes as text. An unknown name gives -1, which is no
            ' defined Rule member. So does Nothing, whose ToString call fails into the handler.
            Select Case strRuleName.ToString.ToUpper

                Case "CASCADE", "1"         '***** Delete relation and also all child tbl items 
                    Return Rule.Cascade

                Case "NO ACTION", "NO_ACTION", "0"     '***** Delete of primary keys is not permitted
                    Return Rule.None

                Case "SET NULL", "SET_NULL", "2"      '***** If Pk is deleted, set Fk to NULL (Fk must be ness!)
                    Return Rule.SetNull

                Case "SET DEFAULT", "SET_DEFAULT", "3" '***** If Pk is deletet, set Fk to its default value (Fk must have a default value set!)
                    Return Rule.SetDefault

                Case Else

            End Select

            Return CType(-1, Rule)

        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return CType(-1, Rule)
        End Try

    End Function

    Public Shared Function GetDBTblNameList(ByRef cnn As DbConnection) As List(Of String)
        Try
            Dim DBTblList As New List(Of String)
            Dim TblSchemTbl As DataTable = Nothing
            Dim i As Integer
            Dim objCnnOpenRet As CnnOpenRetEnum
            objCnnOpenRet = OpenCnn(cnn)

            ' The restriction slots are catalog, schema, table name and table type; only the type
            ' is set, and SQL Server names its tables "BASE TABLE". Column 2 of the result is the
            ' table name. The connection can close before the loop, because the schema table is
            ' already in memory.
            TblSchemTbl = cnn.GetSchema("Tables", New String() {Nothing, Nothing, Nothing, If(TypeOf cnn Is SqlConnection, "BASE TABLE", "Table")})

            CloseCnnIfOpenedBefore(cnn, objCnnOpenRet, False)
            For i = 0 To TblSchemTbl.Rows.Count - 1
                DBTblList.Add(TblSchemTbl.Rows(i).Item(2).ToString)
            Next

            Return DBTblList

        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the primary-key column names, in ORDINAL order for Access. The list is empty when
    ''' none are found.
    ''' </summary>
    <ComVisible(False)>
    Public Shared Function GetDBTablePrimKeyColumnNames(cnn As DbConnection,
                                             strTblName As String,
                                             Optional strDBSchemaName As String = "dbo",
                                             Optional strDBName As String = ""
                                                         ) As List(Of String)

        Dim objCnnOpenRet As CnnOpenRetEnum
        Dim lstRet As New List(Of String)
        Dim tblPrimKeyCols As DataTable
        Dim sdClient As SqlClient.SqlDataReader = Nothing
        Dim cnnType As Type

        Try
            objCnnOpenRet = OpenCnn(cnn)
            cnnType = cnn.GetType()
            ' Any other connection type yields an empty list.
            If cnnType = GetType(OleDb.OleDbConnection) Then

                Dim oleCnn As OleDb.OleDbConnection = DirectCast(cnn, OleDb.OleDbConnection)
                tblPrimKeyCols = oleCnn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys,
                                                        New Object() {Nothing, Nothing, strTblName})

                ' Several rows mean a composite key, and ORDINAL puts them in key column order. No
                ' rows give an empty list.
                If tblPrimKeyCols.Rows.Count = 1 Then
                    lstRet.Add(tblPrimKeyCols.Rows(0)("COLUMN_NAME").ToString)
                Else
                    If tblPrimKeyCols.Rows.Count > 1 Then
                        tblPrimKeyCols.DefaultView.Sort = "ORDINAL"
                        For Each drv As DataRowView In tblPrimKeyCols.DefaultView
                            lstRet.Add(drv("COLUMN_NAME").ToString)
                        Next
                    Else

                    End If
                End If

            ElseIf cnnType = GetType(SqlClient.SqlConnection) Then
                Dim cmd As SqlClient.SqlCommand
                cmd = cnn.CreateCommand
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_pkeys"
                cmd.Parameters.Add(New SqlClient.SqlParameter("@table_name", strTblName))
                If String.IsNullOrEmpty(strDBSchemaName) Then strDBSchemaName = "dbo"
                cmd.Parameters.Add(New SqlParameter("@table_owner", strDBSchemaName))
                If Not String.IsNullOrEmpty(strDBName) Then cmd.Parameters.Add(New SqlParameter("@table_qualifier", strDBName))
                sdClient = cmd.ExecuteReader()

                If sdClient.HasRows = False Then
                    ' Returning inside the Try still runs Finally, which closes the reader and the
                    ' connection.
                    Return New List(Of String)
                End If

                While sdClient.Read()
                    lstRet.Add(sdClient.GetString(sdClient.GetOrdinal("COLUMN_NAME")))
                End While
                sdClient.Close()

            End If


            Return lstRet
        Catch ex As Exception
            ' Errors here go to a message box, and the result is Nothing, so callers must check
            ' before using the list.
            MsgBox(ex.Message & vbNewLine & ex.Source)
            Return Nothing
        Finally
            If Not sdClient Is Nothing AndAlso Not sdClient.IsClosed Then sdClient.Close()
            CloseCnnIfOpenedBefore(cnn, objCnnOpenRet, False)
        End Try
    End Function

    ''' <summary>
    ''' True when the table's primary-key column is also a foreign key, which makes the table the
    ''' child of a one-to-one relation. The parent comes back through the ByRef parameters.
    ''' </summary>
    Public Shared Function IsTblOne2OneChildTbl(strTblName As String,
                       Optional strPrimKeyFldName As String = "",
                       Optional ByVal dtRel As DataTable = Nothing,
                       Optional ByRef strRet_ParentTblName As String = Nothing,
                       Optional ByRef strRet_ParentColName As String = Nothing,
                       Optional ByVal cnn As DbConnection = Nothing
                                                                                ) As Boolean

        ' Auf X-Tabelle bezogen, um Tabelle zu finden, die auf PrimKey zeigt.
        Try
            Dim DataRows() As DataRow
            Dim lstPkFlds As List(Of String)

            ' The key column is looked up only when none is given. A key of zero or several
            ' columns raises the exception below.
            If String.IsNullOrEmpty(strPrimKeyFldName) Then
                If Not cnn Is Nothing Then
                    '***** Get Pkf-name
                    lstPkFlds = GetDBTablePrimKeyColumnNames(cnn, strTblName)
                    If lstPkFlds.Count = 1 Then
                        strPrimKeyFldName = lstPkFlds(0)
                    Else
                        Throw New Exception("Der PrimKey der Tabelle besteht aus mehr als einem Feld. Dies wird derzeit von dieser Methode nicht unterstützt.")
                    End If
                Else
                    Throw New Exception("Entweder der PrimKeyFldName oder die Connection muss mit einer gültigen Instanz übergeben werden (beide sind Nothing bzw. leer)")
                End If
            End If
            If dtRel Is Nothing Then
                If Not cnn Is Nothing Then
                    dtRel = GetDBRelationsTbl(cnn, "", strTblName, "", strPrimKeyFldName, "")
                Else
                    Throw New Exception("Entweder die Relation-Table oder die Connection muss mit einer gültigen Instanz übergeben werden (beide sind Nothing)")
                End If
            End If


            'We must check that the other table is linked in a 1-1 relationship on its primary key.

            DataRows = dtRel.Select("FK_TABLE_NAME='" & strTblName & "' AND FK_COLUMN_NAME='" & strPrimKeyFldName & "'")

            ' When the key column references several tables, only the first matching relation is
            ' reported.
            If DataRows.Length > 0 Then
                strRet_ParentTblName = CStr(DataRows(0)("PK_TABLE_NAME"))
                strRet_ParentColName = CStr(DataRows(0)("PK_COLUMN_NAME"))
                Return True  'Found the other table that may be linked in a 1-1 rel on its primary key!
            Else
                ' No rel found with primary key
                strRet_ParentTblName = Nothing
                strRet_ParentColName = Nothing
                Return False
            End If

        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            ' Nothing converts to False, so an error looks the same as "no relation found".
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the index columns of a table with their primary-key and unique flags.
    ''' </summary>
    Public Shared Function GetTblColumsIndexUniqueInfo(cnn As DbConnection,
                                                  strTblName As String,
                                                  Optional strOnlyForColName As String = "",
                                                  Optional strSchemaName As String = "dbo"
                                                  ) As DataTable
        Dim SQL As String = ""
        Dim ResultTbl As DataTable
        ' Works with SQL Server only: the cast fails for other connection types. This cast and
        ' OpenCnn stand before the Try, so their exceptions reach the caller.
        Dim sqlcmd As SqlCommand = DirectCast(cnn.CreateCommand(), SqlCommand)
        Dim retOpenCnn As CnnOpenRetEnum = OpenCnn(cnn)

        Try
            SQL = "SELECT
                 ix.name as IdxName,
                 --SCHEMA_NAME(tab.schema_id) AS SchemaName2,
                 sch.name as SchemaName,
                 tab.name as TblName,
                 col.name as ColName,
                 ix.is_primary_key,
                 ix.is_unique,
                 ix.is_unique_constraint,
                 ix.type AS IdxType,
                 ix.type_desc AS IdxTypeDescr,
                 ix.is_disabled
            FROM
                 sys.indexes ix 
            INNER JOIN
                 sys.index_columns ixc 
                    ON  ix.object_id = ixc.object_id 
                    and ix.index_id = ixc.index_id
            INNER JOIN
                 sys.tables tab 
                    ON ix.object_id = tab.object_id 
            INNER JOIN 
                sys.all_columns col
                ON  ixc.object_id = col.object_id 
                and ixc.column_id=col.column_id
            INNER JOIN
                sys.schemas sch
                ON sch.schema_id=tab.schema_id
            WHERE
                sch.name = @SchemaName
                AND tab.name = @TblName
                AND (col.name = @ColName OR @ColName IS NULL)
            ORDER BY
            col.name"

            sqlcmd.CommandText = SQL
            sqlcmd.Parameters.AddWithValue("@SchemaName", strSchemaName)
            sqlcmd.Parameters.AddWithValue("@TblName", strTblName)
            ' DBNull for @ColName makes "@ColName IS NULL" true, so every indexed column of the
            ' table is returned. The result has one row per index and column.
            sqlcmd.Parameters.AddWithValue("@ColName", If(Not String.IsNullOrEmpty(strOnlyForColName), strOnlyForColName, DBNull.Value))

            ResultTbl = New DataTable(strTblName & "_UniqueInfo")
            ResultTbl.Load(sqlcmd.ExecuteReader)

            Return ResultTbl
        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return Nothing
        Finally
            CloseCnnIfOpenedBefore(cnn, retOpenCnn, False)
        End Try
    End Function

    Public Shared Function IsTableColumnUnique(cnn As DbConnection,
                                               strTblName As String,
                                               strColName As String,
                                               Optional strSchemaName As String = "dbo",
                                               Optional ByRef blnRet_IsPrimKey As Boolean = False
                                               ) As Boolean
        Dim tblIndexInfo As DataTable = GetTblColumsIndexUniqueInfo(cnn, strTblName, strColName, strSchemaName)
        Dim blnIsUnique As Boolean = False
        blnRet_IsPrimKey = False ' Default value

        ' This method has no handler. If the lookup above fails and returns Nothing, Rows throws
        ' to the caller.
        If tblIndexInfo.Rows.Count = 0 Then Return False
        ' All index rows are checked with no early exit, so blnRet_IsPrimKey is set when any index
        ' on the column is the primary key.
        For Each dtr As DataRow In tblIndexInfo.Rows
            If clsToolsDiv.IsAnyValueTrue(CBool(dtr("is_primary_key")),
                                                CBool(dtr("is_unique")),
                                                CBool(dtr("is_unique_constraint"))) Then
                blnIsUnique = True
                If dtr("is_primary_key") = True Then blnRet_IsPrimKey = True
            End If
        Next
        Return blnIsUnique

    End Function

#End Region

End Class
