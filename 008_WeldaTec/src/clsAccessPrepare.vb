' Prepares an OLE DB database through schema-driven scans and fixed cleanup statements. A private
' helper reads the COLUMNS schema, optionally narrows it with a DataTable.Select criterion, and
' keeps only columns whose table is listed in the TABLES schema with type TABLE. The two public
' scans walk that list and run one COUNT query per column, raising a progress event for each
' column. One scan only reports columns that hold NULL although declared not nullable; the other
' also sets blank text values to NULL. Each public method opens the connection through
' clsDataSQLTools, hands the open result back to it at the end, shows errors via clsErrHandler and
' then returns Nothing.
Option Explicit On
Option Strict On

Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports TeldaRix
Imports SBBaseLib

Public Class clsAccessPrepare

    REM //*****************************************************************************************************
    REM // Prüft auf NULL-Werte in als Not Null festgelegten Spalten (IS_NULLABLE=FALSE)
    REM //*****************************************************************************************************

    Public Sub New()

    End Sub

    Private Function GetDBTableColumnsSchema(cnn As OleDbConnection, strCrit As String) As DataTable

        Dim cnnOpenRet As clsDataSQLTools.CnnOpenRetEnum = clsDataSQLTools.OpenCnn(cnn)

        Try
            Dim dtSchemaA As DataTable = cnn.GetSchema("COLUMNS")

            '// only specific columns
            If Not String.IsNullOrEmpty(strCrit) Then
                ' CopyToDataTable throws when Select finds no rows, so a criterion matching
                ' nothing ends in the Catch branch and the function returns Nothing instead of an
                ' empty table.
                dtSchemaA = dtSchemaA.Select(strCrit).CopyToDataTable
            End If

            '// get existing tables
            Dim dtTableSchema As DataTable = cnn.GetSchema("TABLES")

            '// delete rows without user tables !
            For Each drA As DataRow In dtSchemaA.Rows
                Dim drTS() As DataRow
                ' Only entries of type 'TABLE' count, so columns of views and other non-table
                ' objects are removed; the name goes through CreateSQLText before it is embedded
                ' in the Select expression.
                drTS = dtTableSchema.Select("TABLE_NAME=" & clsDataSQLTools.CreateSQLText(drA("TABLE_NAME")) & " AND TABLE_TYPE='TABLE'")
                If drTS.Length = 0 Then
                    drA.Delete()
                End If
            Next

            ' AcceptChanges physically drops the rows marked by Delete, so callers enumerate only
            ' user-table columns and Rows.Count matches them.
            dtSchemaA.AcceptChanges()

            GetDBTableColumnsSchema = dtSchemaA

        Catch ex As Exception

            clsErrHandler.DisplayError(ex)
            GetDBTableColumnsSchema = Nothing

        Finally
            ' The value returned by OpenCnn is passed back so the helper can decide whether to
            ' close the connection.
            clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, cnnOpenRet)
        End Try

    End Function

    ''' <summary>
    ''' Raised once per column before its query, with a caption and the fraction done; the third of
    ''' twelve columns reports 0.25.
    ''' </summary>
    Public Event CheckNotNullColumnsStarted(strColNameInfo As String, dblPercent As Double)

    REM // TABLE_SCHEMA:
    REM // ------------------------------------------------------
    REM // MSysAccessStorage		                    System.Object
    REM // MSysAccessXML		                        System.Object
    REM // MSysACEs                                         System.Int32
    REM // MSysComplexColumns                               System.String
    REM // MSysNameMap                                      System.String
    REM // MSysNavPaneGroupCategories                       System.Object
    REM // MSysNavPaneGroups                                System.Object
    REM // MSysNavPaneGroupToObjects                        System.Object
    REM // MSysNavPaneObjectIDs                             System.Object
    REM // MSysObjects                                      System.Int32
    REM // MSysQueries                                      System.String
    REM // MSysRelationships                                System.String
    REM // KOV  Type 3
    REM // NOTNULL 0,-1
    REM // CONSTNAME
    REM // COLUMN_HASDEFAULT 0,-1 

    Public Function CheckNotNullColumns(cnn As DbConnection) As List(Of String)

        Dim cnnOpenRet As clsDataSQLTools.CnnOpenRetEnum
        ' One command is created and reused for every query; the cast, like the one passed to the
        ' schema helper, needs an OLE DB connection.
        Dim cmd As OleDbCommand = CType(cnn.CreateCommand, OleDbCommand)
        Dim lstAff As New List(Of String)

        Try
            cnnOpenRet = clsDataSQLTools.OpenCnn(cnn)

            '// get non-boolean columns ,,not null''..
            '// DataType-Enum: '129=VARCHAR, 3=INTEGER, 11=BOOLEAN, 135=SMALLDATETIME
            Dim dtSchmaA As DataTable = GetDBTableColumnsSchema(CType(cnn, OleDbConnection), "IS_NULLABLE=FALSE AND DATA_TYPE<>11 AND NOT TABLE_NAME LIKE 'MSys%'")

            ' If the schema helper returned Nothing, reading Rows raises an exception that lands
            ' in the Catch branch.
            Dim maxRowIdx As Integer = dtSchmaA.Rows.Count
            Dim rowIdx As Integer = 0

            For Each dr As DataRow In dtSchmaA.Rows
                rowIdx += 1

                Dim strTblName As String = CStr(dr("TABLE_NAME"))
                Dim strColName As String = CStr(dr("COLUMN_NAME"))
                Dim strFld As String = "[" & strColName & "] IS NULL"
                Dim strCheckNotNullColumnsSQL As String = ""

                ' Lets the form process pending messages, such as repainting a progress display
                ' fed by the event, between database queries.
                Application.DoEvents()

                ' The / operator yields a Double, so the last column reports exactly 1.0; with no
                ' rows the loop body never runs and no division happens.
                RaiseEvent CheckNotNullColumnsStarted("Check NOT NULL Columns ....  " & strTblName & "." & strColName, rowIdx / maxRowIdx)

                Dim intMatchRecords As Integer = 0

                ' For table Orders and column Note this gives SELECT COUNT(*) AS X FROM [Orders]
                ' WHERE [Note] IS NULL; the brackets allow names containing spaces.
                strCheckNotNullColumnsSQL = "SELECT COUNT(*) AS X FROM [" & strTblName & "] WHERE " & strFld

                Debug.Print(strCheckNotNullColumnsSQL)

                cmd.CommandText = strCheckNotNullColumnsSQL
                intMatchRecords = CInt(cmd.ExecuteScalar())

                If intMatchRecords > 0 Then
                    Dim str As String = strTblName & ": " & strColName
                    ' Entries read "Table: Column"; the Contains check keeps a column that appears
                    ' twice in the schema from being listed twice.
                    If Not lstAff.Contains(str) Then lstAff.Add(str)
                End If

            Next

            CheckNotNullColumns = lstAff

        Catch ex As Exception

            clsErrHandler.DisplayError(ex)
            ' Nothing signals failure, while an empty list means no not-null column holds NULL.
            CheckNotNullColumns = Nothing

        Finally
            clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, cnnOpenRet)
        End Try

    End Function

    REM//***********************************************************
    REM // Set empty text values to NULL on all nullable text columns
    REM //***********************************************************

    Public Event ClearTextColumnNullStringsStarted(strColNameInfo As String, dblPercent As Double)

    REM// TABLE_SCHEMA:
    REM//  MSysObjects
    REM//  MSysQueries
    REM//  MSysRelationships
    REM//  MSysAccessStorage
    REM//  MSysACEs
    REM//  MSysNameMap
    REM// 
    REM// KOV  Type 3 Num

    Public Function CleanTextColumnsWhiteSpaceToDBNull(cnn As DbConnection) As List(Of String)

        Dim cnnOpenRet As clsDataSQLTools.CnnOpenRetEnum
        Dim intRecs As Integer
        Dim cmd As OleDbCommand = CType(cnn.CreateCommand, OleDbCommand)
        Dim lstAff As New List(Of String)

        Try
            cnnOpenRet = clsDataSQLTools.OpenCnn(cnn)

            '// get nullable text columns
            Dim dtSchmaA As DataTable = GetDBTableColumnsSchema(CType(cnn, OleDbConnection), "DATA_TYPE=130 AND IS_NULLABLE=TRUE AND NOT TABLE_NAME LIKE 'MSys%'")

            Dim maxRowIdx As Integer = dtSchmaA.Rows.Count
            Dim rowIdx As Integer = 0

            For Each dr As DataRow In dtSchmaA.Rows
                rowIdx += 1

                Dim strTblName As String = CStr(dr("TABLE_NAME"))
                Dim strColName As String = CStr(dr("COLUMN_NAME"))
                ' Matches only an empty string or exactly one space; values of two or more spaces
                ' are left untouched.
                Dim strFld As String = "[" & strColName & "]='' OR [" & strColName & "]=' '"
                Dim strCleanTextColumnsWhiteSpaceToDBNullSQL As String = ""

                Application.DoEvents()

                RaiseEvent ClearTextColumnNullStringsStarted("Clear NULL-Strings ....  " & strTblName & "." & strColName, rowIdx / maxRowIdx)

                Dim intMatchRecords As Integer = 0

                strCleanTextColumnsWhiteSpaceToDBNullSQL = "SELECT COUNT(*) AS X FROM [" & strTblName & "] WHERE " & strFld

                Debug.Print(strCleanTextColumnsWhiteSpaceToDBNullSQL)

                cmd.CommandText = strCleanTextColumnsWhiteSpaceToDBNullSQL
                intMatchRecords = CInt(cmd.ExecuteScalar())

                ' Counting first means the UPDATE runs, and the column is reported, only when at
                ' least one row would change.
                If intMatchRecords > 0 Then
                    strCleanTextColumnsWhiteSpaceToDBNullSQL = "UPDATE [" & strTblName & "] SET [" & strColName _
                        & "]=NULL WHERE " & strFld
                    cmd.CommandText = strCleanTextColumnsWhiteSpaceToDBNullSQL
                    intMatchRecords = cmd.ExecuteNonQuery
                    intRecs += intMatchRecords
                    ' An entry such as "Orders: Note  (4)" carries the row count reported by
                    ' ExecuteNonQuery for the UPDATE.
                    lstAff.Add(strTblName & ": " & strColName & "  (" & intMatchRecords.ToString & ")")
                End If

            Next

            CleanTextColumnsWhiteSpaceToDBNull = lstAff

        Catch ex As Exception

            clsErrHandler.DisplayError(ex)
            ' As in the not-null check, Nothing reports failure; updates already executed before
            ' the error remain in the database.
            CleanTextColumnsWhiteSpaceToDBNull = Nothing

        Finally
            clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, cnnOpenRet)
        End Try

    End Function

    ''' <summary>
    ''' Empties several temporary and print tables, deletes ApplSet rows of levels 1 and 100, and
    ''' ends every active SnLog entry by setting Stop to Start and clearing IsActive.
    ''' </summary>
    Public Sub CleanSBMainDBTempData(cnn As DbConnection)

        Dim cnnOpenRet As clsDataSQLTools.CnnOpenRetEnum
        Dim cmd As OleDbCommand = CType(cnn.CreateCommand, OleDbCommand)
        Dim strSQL As String = ""

        Try

            cnnOpenRet = clsDataSQLTools.OpenCnn(cnn)

            '// delete entries in tables
            strSQL = "DELETE FROM ApplReports;
                DELETE FROM ZubSSSnap;
                DELETE FROM InventurPos_TMP;
                DELETE FROM ZubArtDoku_TaxDia;
                DELETE FROM RezPrintHead;
                DELETE FROM RezPrintDet;
                DELETE FROM ApplSet wHERE SetLvlID IN(1, 100);
                UPDATE SnLog SET Stop=Start, IsActive=FALSE WHERE IsActive=TRUE"

            ' The batch is split on semicolons so each ExecuteNonQuery receives a single
            ' statement; RemoveEmptyEntries drops empty pieces, while line breaks and indentation
            ' stay inside each statement text.
            Dim strCmd As String() = strSQL.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)

            '// execute command
            For Each strOneCmd As String In strCmd
                cmd.CommandText = strOneCmd
                ' An exception stops the loop, so later statements are skipped while earlier ones
                ' stay applied, since no transaction wraps them.
                cmd.ExecuteNonQuery()
            Next

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        Finally
            clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, cnnOpenRet)
        End Try

    End Sub

    Public Sub OpenTableEditor(cnn As DbConnection, strTblName As String, strCrit As String, strOrderBy As String)

    End Sub

End Class
