Imports System.IO
Imports System.Data
Imports System.Data.Common

''' <summary>
''' Wrapper class for Class System.Data.DataTable and some important functions for a data table respectively.
'''  Is suited for late binding from other components via COM.
''' </summary>
<ComClass()>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class clsCOMDataTable

    ''' <summary>
    ''' dft. table name if new table is created
    ''' </summary>
    Public Const conTableNameDft As String = "MyTable"

    ''' <summary>
    ''' Setting _dt directly bypasses the first-row selection done by the dt setter.
    ''' </summary>
    Private _dt As DataTable = Nothing

    ''' <summary>
    ''' Assigning a table moves curRow to its first row only when it has columns and rows; otherwise
    ''' curRow keeps its previous value.
    ''' </summary>
    Public Property dt As DataTable
        Get
            Return _dt
        End Get
        Set(value As DataTable)
            _dt = value
            If _dt IsNot Nothing Then
                If _dt.Columns.Count > 0 AndAlso _dt.Rows.Count > 0 Then
                    ' _curRow is the backing field of the auto-implemented curRow property, so
                    ' this sets curRow without going through its setter.
                    _curRow = _dt.Rows(0)
                End If
            End If
        End Set
    End Property
    Public Property curRow As DataRow = Nothing
    Public Property Row1 As DataRow = Nothing
    Public Property Row2 As DataRow = Nothing
    Public Property TableName As String
        Get
            Return _dt.TableName
        End Get
        Set(value As String)
            _dt.TableName = value
        End Set
    End Property
    Public Property RowsArr As DataRow()

    ''' <summary>
    ''' returns count of rows in data table
    ''' </summary>
    ''' <returns></returns>
    Public Function RowCount() As Integer
        If _dt Is Nothing Then
            Return -1
        End If
        Return _dt.Rows.Count
    End Function

    ''' <summary>
    ''' access on col value of any data row
    ''' </summary>
    ''' <param name="dr"></param>
    ''' <param name="strColNameOrIdx">col name or string repres. a num. (in this case it is used as col idx)</param>
    ''' <returns></returns>
    Public Function GetDataRowColValue(dr As DataRow, strColNameOrIdx As String) As Object
        If _dt IsNot Nothing Then
            If dr Is Nothing Then
                dr = curRow
            End If
            If IsNumeric(strColNameOrIdx) Then
                Return dr(Integer.Parse(strColNameOrIdx))
            Else
                Return dr(strColNameOrIdx)
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' access on: Col value of current data row
    ''' </summary>
    ''' <param name="strColNameOrIdx"></param>
    ''' <returns></returns>
    Public Function CurRowColValue(strColNameOrIdx As String) As Object
        If _dt IsNot Nothing Then
            If IsNumeric(strColNameOrIdx) Then
                Return curRow(Integer.Parse(strColNameOrIdx))
            Else
                Return curRow(strColNameOrIdx)
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' access on: Col value of any data row
    ''' </summary>
    ''' <param name="dr"></param>
    ''' <param name="strColNameOrIdx"></param>
    ''' <param name="objVal"></param>
    ''' <returns></returns>
    Public Function SetDataRowColValue(dr As DataRow, strColNameOrIdx As String, objVal As Object) As Boolean
        If _dt IsNot Nothing Then
            If dr Is Nothing Then
                dr = curRow
            End If
            If IsNumeric(strColNameOrIdx) Then
                dr(Integer.Parse(strColNameOrIdx)) = objVal
            Else
                dr(strColNameOrIdx) = objVal
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' access on: Col value of current data row
    ''' </summary>
    ''' <param name="strColNameOrIdx"></param>
    ''' <param name="objVal"></param>
    ''' <returns></returns>
    Public Function SetCurRowColValue(strColNameOrIdx As String, objVal As Object) As Boolean
        If _dt IsNot Nothing Then
            If IsNumeric(strColNameOrIdx) Then
                curRow(Integer.Parse(strColNameOrIdx)) = objVal
            Else
                curRow(strColNameOrIdx) = objVal
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Access on: Zeilenindex hart implementiert 
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <returns></returns>
    Public Function GetDataRowByRowIndex(rowIndex As Integer) As DataRow
        ' Zero-based position in Rows; removing a row shifts the index of every later row.
        If _dt IsNot Nothing Then
            Return _dt.Rows(rowIndex)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' finds first data row among the key of the data table 
    ''' </summary>
    ''' <param name="objPKVal"></param>
    ''' <param name="blnFound">output: flag indicates if data row could be found</param>
    ''' <returns></returns>
    Public Function FindDataRowByPrimKeyVal(objPKVal As Object, Optional ByRef blnFound As Boolean = False) As DataRow
        blnFound = False
        If _dt IsNot Nothing Then
            If _dt.PrimaryKey.Length = 0 Then
                ' no key / primary key available:
                Return Nothing
            Else
                ' Suchen
                Dim row = _dt.Rows.Find(objPKVal)
                If row IsNot Nothing Then
                    blnFound = True
                    Return row
                Else
                    ' Not found
                    Return Nothing
                End If
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Finds data rows  by using a criteria (not using primary key)
    ''' </summary>
    ''' <param name="strCrit"></param>
    ''' <param name="strSort">default empty : sort the result rowset using DEFAULT sort order</param>
    ''' <param name="intFoundCnt">output: count of found data rows</param>
    ''' <returns></returns>
    Public Function FindDataRowByCrit(strCrit As String, Optional strSort As String = "", Optional ByRef intFoundCnt As Integer = 0) As DataRow
        ' strCrit is a DataTable.Select filter such as "Qty > 5 AND Name LIKE 'A%'", strSort an
        ' expression such as "Name DESC". Only the first match is returned; intFoundCnt tells how
        ' many matched and stays 0 when no table exists.
        intFoundCnt = 0
        If _dt IsNot Nothing Then
            Dim rowArr() As DataRow
            rowArr = _dt.Select(strCrit, strSort)
            If rowArr.Length > 0 Then
                intFoundCnt = rowArr.Length
                Return rowArr(0)
            Else
                ' Not found
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Finds data rows and returns the result rowset as DataTable object 
    ''' </summary>
    ''' <param name="strCrit"></param>
    ''' <param name="strSort">default empty : sort the result rowset using DEFAULT sort order</param>
    ''' <param name="intFoundCnt">output: count of found data rows</param>
    ''' <returns></returns>
    Public Function GetDataRowsByCritAsDataTable(strCrit As String, Optional strSort As String = "", Optional ByRef intFoundCnt As Integer = 0) As DataTable
        ' An empty match returns Clone (same columns, no rows) because CopyToDataTable throws on a
        ' sequence with no rows. A non-empty result is a new table, so edits to it do not reach
        ' _dt.
        intFoundCnt = 0
        If _dt IsNot Nothing Then
            Dim rowArr() As DataRow
            rowArr = _dt.Select(strCrit, strSort)
            intFoundCnt = rowArr.Length
            If intFoundCnt > 0 Then
                ' Result set as new DataTable
                Return rowArr.CopyToDataTable()
            Else
                Return _dt.Clone()
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' returns index of data row 
    ''' </summary>
    ''' <param name="dr"></param>
    ''' <returns></returns>
    Public Function GetDataRowIndex(dr As DataRow) As Integer
        If _dt IsNot Nothing Then
            ' -1 both when no table exists and when dr is not in Rows, such as a row from NewRow
            ' that was never added.
            Return _dt.Rows.IndexOf(dr)
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' initializes class object ~
    '''  (data table is empty and has no columns and data rows)
    ''' </summary>
    ''' <param name="strTblname"></param>
    ''' <returns></returns>
    Public Function SetDataTableToNew(Optional strTblname As String = conTableNameDft) As Boolean
        dt = New DataTable(strTblname)
        Return True
    End Function
    ''' <summary>
    ''' deep copy of data table : clone incl. columns (but without rowvalues)
    ''' </summary>
    ''' <returns></returns>
    Public Function CloneDataTable() As DataTable
        Return _dt.Clone()
    End Function
    ''' <summary>
    ''' deep copy of data table : clones incl. columns and values of all rows
    ''' </summary>
    ''' <returns></returns>
    Public Function CopyDataTable() As DataTable
        Return _dt.Copy()
    End Function

    ''' <summary>
    ''' creates a new data table (query result) using an existing db connection 
    ''' </summary>
    ''' <param name="cnn"></param>
    ''' <param name="SQL">Select stm. (not checked !)</param>
    ''' <param name="strTblName">table name</param>
    ''' <returns></returns>
    Public Function CreateDataTableBySqlSelectCnn(cnn As DbConnection, SQL As String, Optional strTblName As String = conTableNameDft) As Boolean
        ' Clearing dt first means a query that throws leaves no table behind, not the previous
        ' one.
        dt = Nothing
        dt = clsDataSQLTools.GetDataTableByReader(cnn, SQL, "", "", strTblName, Nothing, CType(-1, LoadOption), False, "")
        Return (_dt IsNot Nothing)
    End Function

    ''' <summary>
    ''' The type name goes to Type.GetType, so it must be a full .NET name such as "System.Int32";
    ''' VB keywords like "Integer" are not resolved. Returns the zero-based position of the new
    ''' column.
    ''' </summary>
    Public Function AddColumn(strColName As String, strDataTypeName As String) As Integer
        Dim dc As New DataColumn(strColName, Type.GetType(strDataTypeName))
        _dt.Columns.Add(dc)
        Return dc.Ordinal
    End Function

    ''' <summary>
    ''' An unknown name gives Nothing from Columns, so it is skipped and True is still returned.
    ''' </summary>
    Public Function RemoveColumn(strColName As String) As Boolean
        Dim dc As DataColumn
        dc = _dt.Columns(strColName)
        If dc IsNot Nothing Then
            _dt.Columns.Remove(dc)
        End If
        Return True
    End Function

    Public Function RenameColumn(strColNameExist As String, strColNameNew As String) As Boolean
        Dim dc As DataColumn
        dc = _dt.Columns(strColNameExist)
        If dc IsNot Nothing Then
            dc.ColumnName = strColNameNew
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' ADO.NET lets DataType change only while the column holds no data; once rows have values, the
    ''' assignment throws.
    ''' </summary>
    Public Function ChangeColumnDataType(strColName As String, strDataTypeName As String) As Boolean
        Dim dcOld As DataColumn
        dcOld = _dt.Columns(strColName)
        dcOld.DataType = Type.GetType(strDataTypeName)

        Return True
    End Function

    ''' <summary>
    ''' Listet alle Spalten mit Namen mit den Spaltennamen auf
    ''' </summary>
    ''' <param name="strSepChar"></param>
    ''' <returns></returns>
    Public Function GetColumnNamesList(Optional strSepChar As String = ";") As String
        Dim tmpList As String = ""
        For Each dc As DataColumn In _dt.Columns
            tmpList = tmpList & dc.ColumnName & strSepChar
        Next
        If _dt.Columns.Count = 0 Then Return tmpList
        Return tmpList.Substring(0, tmpList.Length - strSepChar.Length)
    End Function

    ''' <param name="strColNameList">List of col names with leading sep.char is list sep.char is a char other than semicolon or a white space/comma</param>
    ''' <returns></returns>
    Public Function SetDataTablePrimKey(strColNameList As String) As Boolean
        Try
            Dim ColNamesList As List(Of String)
            ColNamesList = clsString.ValueListStringToList(strColNameList.Replace(",", ";"), ";", True, True, True)
            Dim dca(ColNamesList.Count - 1) As DataColumn
            For i As Integer = 0 To ColNamesList.Count - 1
                dca(i) = _dt.Columns(ColNamesList(i))
            Next
            _dt.PrimaryKey = dca
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' setzt die Spalte intern als AutoIncrementSpalte (AutoWert)
    ''' </summary>
    ''' <param name="strColName"></param>
    ''' <param name="intSeed"></param>
    ''' <param name="intStep"></param>
    ''' <returns></returns>
    Public Function SetAutoIncrementCol(strColName As String, Optional intSeed As Integer = 1, Optional intStep As Integer = 1) As Boolean
        Dim dc As DataColumn
        dc = _dt.Columns(strColName)
        dc.AutoIncrement = True
        dc.AutoIncrementSeed = intSeed
        dc.AutoIncrementStep = intStep
        Return True
    End Function

    ''' <summary>
    ''' Setzt Spalten-Default-Wert
    ''' </summary>
    ''' <param name="strColName"></param>
    ''' <param name="objDftVal"></param>
    ''' <returns></returns>
    Public Function SetColumDefaultVal(strColName As String, objDftVal As Object) As Boolean
        Dim dc As DataColumn
        dc = _dt.Columns(strColName)
        dc.DefaultValue = objDftVal
        Return True
    End Function

    ''' <summary>
    ''' setzt eine einzelne Spalte auf READONLY
    ''' </summary>
    ''' <param name="strColName"></param>
    ''' <param name="blnReadOnly"></param>
    ''' <returns></returns>
    Public Function SetColumReadOnly(strColName As String, blnReadOnly As Boolean) As Boolean
        Dim dc As DataColumn
        dc = _dt.Columns(strColName)
        dc.ReadOnly = blnReadOnly
        Return True
    End Function

    ''' <summary>
    ''' setzt mehrere Spalten READONLY
    ''' </summary>
    ''' <param name="ColNames">semikolongetrennte Liste von Spaltennamen</param>
    ''' <param name="blnReadOnly"></param>
    ''' <returns></returns>
    Public Function SetColumsReadOnly(ByRef ColNames As String, blnReadOnly As Boolean) As Boolean
        ' für jede Spalte in Spaltennamenliste
        For Each ColName As String In ColNames.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim dc As DataColumn
            dc = _dt.Columns(Trim(ColName))
            dc.ReadOnly = blnReadOnly
        Next
        Return True
    End Function

    ''' <summary>
    ''' Delete only marks the row Deleted, and it stays in Rows until AcceptChanges; a row still in
    ''' Added state is removed at once. RemoveRow detaches immediately.
    ''' </summary>
    Public Function DeleteRow(dr As DataRow) As Boolean
        dr.Delete()
        Return True
    End Function

    Public Function RemoveRow(dr As DataRow) As Boolean
        dt.Rows.Remove(dr)
        Return True
    End Function

    ''' <summary>
    ''' creates a new data row without adding it
    ''' </summary>
    ''' <returns></returns>
    Public Function NewRow() As DataRow
        ' The row carries defaults and auto-increment values but is not part of Rows until AddRow
        ' adds it.
        Return _dt.NewRow()
    End Function

    Public Function AddRow(dr As DataRow) As Boolean
        _dt.Rows.Add(dr)
        Return True
    End Function

    ''' <summary>
    ''' Values map to columns in order. Fewer values than columns leave the rest at their defaults,
    ''' Nothing entries take the column default, and more values than columns throw.
    ''' </summary>
    Public Function AddRowWithValues(ByRef ValArr As Object()) As DataRow
        ' Nur mit ganzer Werte-Reihe Adden
        ' direkte Werte Übergabe mit Values-Array
        Dim dr As DataRow = _dt.Rows.Add(ValArr)
        Return dr
    End Function

    ''' <summary>
    ''' clones a data row with all its values ~
    '''  and can add it to the data table
    ''' </summary>
    ''' <param name="drTemplate">template row to clone</param>
    ''' <param name="blnAdd">flag indicates if clone row should be added to data table rows </param>
    ''' <param name="blnSetAsCurRow">if true : cloned row is new current data row</param>
    ''' <returns></returns>
    Public Function CloneRow(drTemplate As DataRow, Optional blnAdd As Boolean = False, Optional blnSetAsCurRow As Boolean = False) As DataRow
        Dim dr As DataRow
        dr = dt.NewRow()
        dr.ItemArray = drTemplate.ItemArray
        If blnAdd Then
            dt.Rows.Add(dr)
            If blnSetAsCurRow Then
                _curRow = dr
            End If
        End If
        Return dr
    End Function

    ''' <summary>
    ''' Gibt Wert-Array des Data-Rows zurück
    ''' </summary>
    ''' <returns></returns>
    Public Function GetRowValues(dr As DataRow) As Object()
        Return dr.ItemArray
    End Function

    ''' <summary>
    ''' Gibt DBNull.Value zurück
    ''' </summary>
    ''' <returns></returns>
    Public Function GetDBNullValue() As Object
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Prüft ob Spalte eines Datenrows DBNull ist
    ''' </summary>
    ''' <param name="dr"></param>
    ''' <param name="strColNameOrIdx"></param>
    ''' <returns></returns>
    Public Function IsDBNull(dr As DataRow, strColNameOrIdx As String) As Boolean
        If IsNumeric(strColNameOrIdx) Then
            Return dr.IsNull(Integer.Parse(strColNameOrIdx))
        Else
            Return dr.IsNull(strColNameOrIdx)
        End If
    End Function

    ''' <summary>
    ''' initializes data table ~
    ''' by processing data from an existing xml file
    ''' </summary>
    ''' <param name="strXmlFileFullPath"></param>
    ''' <param name="strTblNameOrIndex"></param>
    Public Sub LoadDataTableFromXmlFile(strXmlFileFullPath As String, Optional strTblNameOrIndex As String = "0")
        Dim ds As New DataSet
        ds.ReadXml(strXmlFileFullPath)
        curRow = Nothing
        If IsNumeric(strTblNameOrIndex) Then
            dt = ds.Tables(Integer.Parse(strTblNameOrIndex))
        Else
            dt = ds.Tables(strTblNameOrIndex)
        End If
    End Sub

    ''' <summary>
    ''' Gibt aktuelle Datentabelle als XML-String zurück 
    ''' </summary>
    ''' <param name="blnIncludeSchema">if True then include schema</param>
    ''' <returns></returns>
    Public Function DataTableAsXmlString(Optional blnIncludeSchema As Boolean = False) As String
        If _dt IsNot Nothing Then
            Dim sw As New StringWriter()
            Dim xwMode As XmlWriteMode
            ' IIf evaluates both branches and returns Object, so the result is converted back
            ' through Integer to XmlWriteMode.
            xwMode = CType(CInt(IIf(blnIncludeSchema, XmlWriteMode.WriteSchema, XmlWriteMode.IgnoreSchema)), XmlWriteMode)
            _dt.WriteXml(sw, xwMode)
            Return sw.ToString()
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' saves the current data table to a xml file
    ''' </summary>
    ''' <param name="strXmlFileFullPath"></param>
    ''' <param name="blnIncludeSchema">if True then include schema</param>
    ''' <returns></returns>
    Public Function DataTableAsXmlFile(strXmlFileFullPath As String, Optional blnIncludeSchema As Boolean = False) As Boolean
        If _dt IsNot Nothing Then
            Dim xwMode As XmlWriteMode
            xwMode = CType(CInt(IIf(blnIncludeSchema, XmlWriteMode.WriteSchema, XmlWriteMode.IgnoreSchema)), XmlWriteMode)
            _dt.WriteXml(strXmlFileFullPath, xwMode)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' returns current data table as csv-formatted string.  
    ''' Dep. on fld sep chr 2 Standard-Format in negl. Letzter Spalten-Inhalt ß.
    ''' 2 column descriptions!
    ''' </summary>
    ''' <param name="strFldSepChr">Fld sep chr</param>
    ''' <param name="blnWithFldNames">if True, then add column names</param>
    ''' <param name="strUseThisCultureInfoNameForFormat">if not empty then use this Culture info name for formatting and parsing </param>
    ''' <returns></returns>
    Public Function DataTableAsCSVString(Optional strFldSepChr As String = ";", Optional blnWithFldNames As Boolean = True,
                                         Optional strUseThisCultureInfoNameForFormat As String = "") As String
        If _dt IsNot Nothing Then
            Dim tmpCSVString As String
            tmpCSVString = ""
            ' Both CSV methods pass the same fixed decimal point, date pattern and encoding, so
            ' string and file output differ only in destination.
            clsCSV.DataTableToCSVFile(_dt, "", strFldSepChr, ".", "", "yyyy-MM-dd HH:mm:ss", blnWithFldNames,
                               True, "utf-8", False,
                               strUseThisCultureInfoNameForFormat, True, tmpCSVString)  ' Option: with fld. names
            Return tmpCSVString
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' saves current data table as csv file into 1 Standard-Format in negl. Letzter Spalten-Inhalt ß.
    ''' 2 column descriptions!
    ''' </summary>
    ''' <param name="strCSVFileFullPath">Datei</param>
    ''' <param name="strFldSepChr">Fld sep chr</param>
    ''' <param name="blnWithFldNames">if True, then add column names</param>
    ''' <param name="strUseThisCultureInfoNameForFormat">if not empty then use this Culture info name for formatting and parsing </param>
    ''' <returns></returns>
    Public Function DataTableAsCSVFile(strCSVFileFullPath As String, Optional strFldSepChr As String = ";", Optional blnWithFldNames As Boolean = True,
                                       Optional strUseThisCultureInfoNameForFormat As String = "") As Boolean
        If _dt IsNot Nothing Then
            Dim tmpCSVString As String
            tmpCSVString = ""
            clsCSV.DataTableToCSVFile(_dt, strCSVFileFullPath, strFldSepChr, ".", "", "yyyy-MM-dd HH:mm:ss", blnWithFldNames,
                               True, "utf-8", False,
                               strUseThisCultureInfoNameForFormat, False, "")  ' Option: with fld. names
            ' True only means a table existed.
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' returns column names into a string array
    ''' </summary>
    ''' <returns></returns>
    Public Function GetColumnNames() As String()
        ' A table with no columns gives an empty array; no table gives Nothing.
        If _dt IsNot Nothing Then
            Dim strArr(dt.Columns.Count - 1) As String
            For ix As Integer = 0 To dt.Columns.Count - 1
                strArr(ix) = dt.Columns.Item(ix).ColumnName
            Next
            Return strArr
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' creates a database connection object using a MS Access db (mdb or accdb extension)
    ''' </summary>
    ''' <param name="strAccDBFullPath">full path</param>
    ''' <param name="strPWD">db pwd</param>
    ''' <returns></returns>
    Public Function CreateCnnAccDB(strAccDBFullPath As String, Optional strPWD As String = "") As DbConnection
        ' The caller owns the returned connection; nothing in this class closes or disposes it.
        Dim cnn As DbConnection
        cnn = clsDataSQLTools.CreateCnn(clsDataSQLTools.DBSysEnum.MSAccess, "", strAccDBFullPath, "", strPWD, False, "$UseDft$", 0)
        Return cnn
    End Function
    ''' <summary>
    ''' creates a database connection object for a MS SQL Server db
    ''' </summary>
    ''' <param name="strServerAdr">server address (INCL. ALIAS if such alias is defined !)</param>
    ''' <param name="blnTrustedConnection">flag indicates if domain user name is used for the authentication (shared db) else explicit UserName and password are required</param>
    ''' <param name="strUsrName">if no windows authentication : db (plain) user name </param>
    ''' <param name="strUsrPwd">if no windows authentication : db (plain) user name pwd</param>
    ''' <param name="strDBName">db name</param>
    ''' <returns></returns>
    Public Function CreateCnnSqlSrv(strServerAdr As String, Optional blnTrustedConnection As Boolean = True, Optional strUsrName As String = "", Optional strUsrPwd As String = "", Optional strDBName As String = "") As DbConnection
        Dim cnn As DbConnection
        cnn = clsDataSQLTools.CreateCnn(clsDataSQLTools.DBSysEnum.MSSQLServer, strServerAdr, strDBName, strUsrName, strUsrPwd, blnTrustedConnection, "$UseDft$", 0)
        Return cnn
    End Function

    ''' <summary>
    ''' Starts with an empty table named conTableNameDft, so members using _dt work right after
    ''' creation.
    ''' </summary>
    Public Sub New()
        dt = New DataTable(conTableNameDft)
    End Sub

End Class
