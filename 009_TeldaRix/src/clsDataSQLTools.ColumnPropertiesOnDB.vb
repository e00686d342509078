' Reads the column metadata of a source table from an Access connection (OLE DB schema rowset) or
' a SQL Server connection (INFORMATION_SCHEMA query) and copies it onto the matching DataColumns
' of a DataTable: nullability, text length, parsed default values and several extended properties.
' Both sources are shaped into the same column names (COLUMN_NAME, IS_NULLABLE, COLUMN_DEFAULT,
' COLUMN_HASDEFAULT, CHARACTER_MAXIMUM_LENGTH, DESCRIPTION), so a single loop handles either. For
' each column the loop hands the raw default expression to EvalColumnDefaultVal, which converts it
' into a .NET value by database dialect and column type and reports failure through a ByRef flag.
' SetDataTablePrimKey sets dt.PrimaryKey from the key column names the database reports, and
' GetDataRowPrimKeyVal reads that key back from a row.
Option Explicit On

Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Data.Common
Imports System.Runtime.InteropServices



#Disable Warning BC42105 ' Function-Value wird von keinem Pfad zurückgegeben.

Partial Public Class clsDataSQLTools

  ''' <summary>
  ''' Updates the columns of dt in place and returns 0 when every option is off. It returns -1 after
  ''' displaying the error if anything throws, including an unsupported connection type.
  ''' </summary>
  <ComVisible(False)>
  Public Shared Function SetDataTableColumPropertiesOnDB(cnn As DbConnection, dt As DataTable, Optional strSrcTableName As String = "", Optional intSetDataTableColumDftValModeID As SetDataTableColumDftValModeEnum = SetDataTableColumDftValModeEnum.TryEvalDBColumnExprAndSetExpToExtendedProp,
                                                         Optional blnSetTextMaxLen As Boolean = False, Optional blnSetAllowDBNull As Boolean = False,
                                                         Optional blnSetDescriptionToExtendedProp As Boolean = False, Optional blnSetActiveInputRequiredInfoToExtendedProp As Boolean = True) As Integer

    Dim objColumSchemaDataTable As New DataTable
    Dim objColDefaultVal As Object = Nothing
    Dim lngRetCount As Integer = 0
    Try
      ' The default-value mode counts as requested for any non-zero flag combination, so the early
      ' exit only happens when the mode is zero and every Boolean option is False.
      If clsToolsDiv.AreAllValuesFalse(CInt(intSetDataTableColumDftValModeID) <> 0, blnSetAllowDBNull, blnSetTextMaxLen, blnSetDescriptionToExtendedProp, blnSetActiveInputRequiredInfoToExtendedProp) Then
        Return 0
      End If
      ' An empty source name falls back to the DataTable's own name, so tables loaded under their
      ' database name need no extra argument.
      If strSrcTableName.Length = 0 Then strSrcTableName = dt.TableName
      ' The result of OpenCnn is handed to CloseCnnIfOpenedBefore in the Finally below, so the
      ' connection is dealt with even when the schema query fails.
      Dim enuCnnOpenRet As CnnOpenRetEnum = OpenCnn(cnn)
      Dim dbSystem As DBSysEnum
      Try
      dbSystem = GetDBSystemIDFromConnectionType(cnn)

      Select Case dbSystem
        Case DBSysEnum.MSAccess
          Dim cnn_ As OleDbConnection = CType(cnn, OleDbConnection)
          ' The OLE DB Columns restriction array is ordered catalog, schema, table, column; only
          ' the table slot is filled, so the rowset holds that table's columns.
          objColumSchemaDataTable = cnn_.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, strSrcTableName, Nothing})
        Case DBSysEnum.MSSQLServer
          Dim cnn_ As System.Data.SqlClient.SqlConnection = CType(cnn, System.Data.SqlClient.SqlConnection)
          Dim strSQLCmd = ""
          If blnSetDescriptionToExtendedProp = True Then
            ' The LEFT JOIN keeps columns that have no MS_Description property, leaving
            ' DESCRIPTION as NULL. IS_NULLABLE is turned into 1/0 and COLUMN_HASDEFAULT is derived
            ' from whether COLUMN_DEFAULT is NULL, so CBool works on both in the loop.
            strSQLCmd =
            "SELECT TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, IIF(IS_NULLABLE='YES',1,0) AS IS_NULLABLE, COLUMN_DEFAULT, NUMERIC_PRECISION, NUMERIC_SCALE, CAST(IIF(COLUMN_DEFAULT IS NULL,0,1) AS bit) AS COLUMN_HASDEFAULT " & vbNewLine &
            "                                , ep.value AS DESCRIPTION " & vbNewLine &
            "                                FROM" & vbNewLine &
            "                                INFORMATION_SCHEMA.COLUMNS AS c LEFT OUTER JOIN sys.extended_properties AS ep ON ep.major_id = OBJECT_ID(c.TABLE_SCHEMA + '.' + c.TABLE_NAME) AND ep.minor_id = c.ORDINAL_POSITION AND ep.name = 'MS_Description'" & vbNewLine &
            "                                WHERE c.TABLE_NAME =@SrcTableName " &
            "ORDER BY ORDINAL_POSITION"
          Else
            ' NULL AS DESCRIPTION keeps the result columns identical to the other query, so the
            ' loop never misses the DESCRIPTION field.
            strSQLCmd = "SELECT TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, IIF(IS_NULLABLE='YES',1,0) AS IS_NULLABLE, COLUMN_DEFAULT, NUMERIC_PRECISION, NUMERIC_SCALE, CAST(IIF(COLUMN_DEFAULT IS NULL,0,1) AS bit) AS COLUMN_HASDEFAULT " & vbNewLine &
                       "                        " & vbTab & "    ,NULL AS DESCRIPTION" & vbNewLine &
                       "                                FROM INFORMATION_SCHEMA.COLUMNS AS c " & vbNewLine &
                       "                                WHERE TABLE_NAME=@SrcTableName " &
                       "ORDER BY ORDINAL_POSITION"
          End If
          Debug.Print(strSQLCmd)
          Dim objCmd As New System.Data.SqlClient.SqlCommand(strSQLCmd, cnn_)
          ' The table name is passed as a parameter rather than concatenated into the SQL text.
          objCmd.Parameters.AddWithValue("@SrcTableName", strSrcTableName)
          Dim objSqlDataReader As System.Data.SqlClient.SqlDataReader = objCmd.ExecuteReader
          ' The reader is closed even when Load throws, before the Finally below deals with the
          ' connection.
          Try
            objColumSchemaDataTable.Load(objSqlDataReader)
          Finally
            objSqlDataReader.Close()
          End Try
          objSqlDataReader = Nothing
        Case Else
          Throw New Exception("Connection-Type not implemented: " & cnn.GetType.Name)
      End Select
      Finally
      CloseCnnIfOpenedBefore(cnn, enuCnnOpenRet, False)
      End Try

      Dim objCol As DataColumn = Nothing

      ' Each schema row is matched to a DataTable column by name; database columns that dt does
      ' not contain are skipped silently.
      For Each objColSchema_DataRow As DataRow In objColumSchemaDataTable.Rows
        objCol = Nothing
        Try
          ' A name that is not present yields Nothing or an exception; both lead to Continue For.
          objCol = dt.Columns.Item(objColSchema_DataRow.Item("COLUMN_NAME"))
          If objCol Is Nothing Then Continue For
        Catch ex As Exception
          Continue For
        End Try
        If blnSetAllowDBNull = True Then
          objCol.AllowDBNull = CBool(objColSchema_DataRow.Item("IS_NULLABLE"))
        End If
        ' The mode is a flag set, so the TryEvalDBColumnExpr bit is tested with And. Parsing runs
        ' only when the database reports a default for this column.
        If (intSetDataTableColumDftValModeID And SetDataTableColumDftValModeEnum.TryEvalDBColumnExpr) = SetDataTableColumDftValModeEnum.TryEvalDBColumnExpr AndAlso
           CBool(objColSchema_DataRow.Item("COLUMN_HASDEFAULT")) = True Then
          'write default value to objCol.DefaultValue
          Dim blnRetInfo_ParseFailed As Boolean = False
          objColDefaultVal = objColSchema_DataRow.Item("COLUMN_DEFAULT")
          ' The parse asks for DBNull instead of Nothing and for date functions to be evaluated.
          ' It does not apply the value itself, because the assignment below is guarded by the
          ' failure flag.
          objColDefaultVal = clsDataSQLTools.EvalColumnDefaultVal(dbSystem, objColDefaultVal, objCol, Nothing, True, True, False, Nothing, blnRetInfo_ParseFailed)
          Try
            ' After a failed parse the column keeps whatever DefaultValue it already had.
            If blnRetInfo_ParseFailed = False Then objCol.DefaultValue = objColDefaultVal
          Catch ex As Exception
            Dim ex2 As Exception = ex
            Call clsErrHandler.DisplayError(ex2)
          End Try
        Else
          ' If the default is not being parsed, or the column has none, any earlier DefaultValue
          ' is cleared, so a reused DataTable carries no stale defaults.
          If Not objCol.DefaultValue Is System.DBNull.Value Then
            objCol.DefaultValue = System.DBNull.Value
          End If
        End If
        ' This stores the raw expression text and the HasDefault flag whether or not parsing was
        ' requested or succeeded.
        If intSetDataTableColumDftValModeID.HasFlag(SetDataTableColumDftValModeEnum.SetDBColulumnExprToExtendedProp) Then
          If Not objCol.ExtendedProperties.ContainsKey("HasDefault") Then
            objCol.ExtendedProperties.Add("HasDefault", CBool(objColSchema_DataRow.Item("COLUMN_HASDEFAULT")))
          Else
            objCol.ExtendedProperties.Item("HasDefault") = CBool(objColSchema_DataRow.Item("COLUMN_HASDEFAULT"))
          End If
          If Not objCol.ExtendedProperties.ContainsKey(conDBColumnDftValExprDataColumnExtendedPropName) Then
            objCol.ExtendedProperties.Add(conDBColumnDftValExprDataColumnExtendedPropName, objColSchema_DataRow.Item("COLUMN_DEFAULT"))
          Else
            objCol.ExtendedProperties.Item(conDBColumnDftValExprDataColumnExtendedPropName) = objColSchema_DataRow.Item("COLUMN_DEFAULT")
          End If
        End If
        ' Only string columns get a MaxLength. CHARACTER_MAXIMUM_LENGTH is DBNull for
        ' non-character types and -1 for SQL Server MAX types, and the > 0 test skips both,
        ' leaving MaxLength unchanged.
        If blnSetTextMaxLen = True AndAlso Type.GetTypeCode(objCol.DataType) = TypeCode.String Then
          Dim objTextMaxLen = objColSchema_DataRow.Item("CHARACTER_MAXIMUM_LENGTH")
          If IsNumeric(objTextMaxLen) AndAlso objTextMaxLen > 0 Then
            objCol.MaxLength = CInt(objTextMaxLen)
          End If
        End If
        If blnSetDescriptionToExtendedProp = True Then
          ' A NULL description leaves any DESCRIPTION property already on the column untouched.
          If Not objColSchema_DataRow.Item("DESCRIPTION") Is DBNull.Value Then
            If Not objCol.ExtendedProperties.ContainsKey("DESCRIPTION") Then
              objCol.ExtendedProperties.Add("DESCRIPTION", objColSchema_DataRow.Item("DESCRIPTION"))
            Else
              objCol.ExtendedProperties.Item("DESCRIPTION") = objColSchema_DataRow.Item("DESCRIPTION")
            End If
          End If
        End If
        If blnSetActiveInputRequiredInfoToExtendedProp = True Then
          ' Input is required only when all three hold. For example, an int NOT NULL column with
          ' no default that is not auto-increment gives True, while the same column with DEFAULT 0
          ' gives False. Nullability is read from the database, not from objCol.AllowDBNull.
          Dim blnIsActiveInputRequired As Boolean = (Not objCol.AutoIncrement) AndAlso (Not CBool(objColSchema_DataRow.Item("COLUMN_HASDEFAULT"))) AndAlso (Not CBool(objColSchema_DataRow.Item("IS_NULLABLE")))
          If Not objCol.ExtendedProperties.ContainsKey("ActiveInputRequired") Then
            objCol.ExtendedProperties.Add("ActiveInputRequired", CBool(blnIsActiveInputRequired))
          Else
            objCol.ExtendedProperties.Item("ActiveInputRequired") = CBool(blnIsActiveInputRequired)
          End If
        End If
      Next
      Return lngRetCount
    Catch ex As Exception
      Dim ex2 As Exception = ex
      Call clsErrHandler.DisplayError(ex2, "DataTable (dt.TableName):" & dt.TableName & " | " &
                                          "SrcTableName: " & strSrcTableName)
      Return -1
    End Try
  End Function

  ''' <summary>
  ''' Converts a raw database default expression into a value of the column's type. It returns the
  ''' parsed value on success and objRetOnError on failure, with either turned into DBNull when it
  ''' is Nothing and blnNothing2DBNullValue is True. The ByRef flag is only ever set inside, never
  ''' cleared on entry, so a True passed in stays True and skips the success branch.
  ''' </summary>
  <ComVisible(False)>
  Public Shared Function EvalColumnDefaultVal(intDBSystemID As DBSysEnum, objDftValExpr As Object, col As DataColumn,
                                              Optional ByVal objRetOnError As Object = Nothing,
                                              Optional blnNothing2DBNullValue As Boolean = True,
                                              Optional blnEvalDateFunction2DateVal As Boolean = True,
                                              Optional blnApplyValOnParseSuccess As Boolean = False, Optional ApplyToThisDataRow As DataRow = Nothing,
                                              Optional ByRef blnRetInfo_ParseFailed As Boolean = False) As Object

    ' The result starts as the error value, so a branch that neither parses nor flags failure
    ' returns objRetOnError.
    Dim objFktRetValue As Object = objRetOnError
    Try
      If objDftValExpr Is DBNull.Value Then Return DBNull.Value
      ' IIf returns Object, so the caller gets DBNull.Value or Nothing without any conversion.
      If objDftValExpr Is Nothing Then Return IIf(blnNothing2DBNullValue = True, DBNull.Value, Nothing)

      Dim strStrippedExpr As String
      Dim enuColType As Type = col.DataType
      Dim enuColDataTypeName As TypeCode = Type.GetTypeCode(enuColType)
      Select Case intDBSystemID
        Case DBSysEnum.MSSQLServer
          Select Case enuColDataTypeName
            Case TypeCode.Boolean
              ' SQL Server stores numeric defaults in double parentheses. "((1))" loses every
              ' outer parenthesis through Trim, leaving "1", which gives True; "((0))" gives
              ' False.
              If objDftValExpr.ToString.StartsWith("((") AndAlso objDftValExpr.ToString.EndsWith("))") Then
                objDftValExpr = objDftValExpr.ToString.Trim("("c, ")"c)
                If IsNumeric(objDftValExpr) Then
                  objFktRetValue = IIf(CInt(objDftValExpr) = 0, False, True)
                Else
                  blnRetInfo_ParseFailed = True
                End If
              Else
                blnRetInfo_ParseFailed = True
              End If
            Case TypeCode.DateTime
              If blnEvalDateFunction2DateVal = True Then
                strStrippedExpr = objDftValExpr.ToString.ToUpper
                Select Case strStrippedExpr
                  ' The function names are compared in upper case with one pair of parentheses.
                  ' The value is the time of evaluation, not the time a row is inserted.
                  Case "(GETDATE())", "(SYSDATETIME())", "(SYSUTCDATETIME())", "(GETUTCDATE())", "(SYSDATETIMEOFFSET())", "(CURRENT_TIMESTAMP())"
                    objFktRetValue = Now
                  Case Else
                    blnRetInfo_ParseFailed = True
                End Select
              Else
                ' With date evaluation switched off, no failure is flagged but nothing is assigned
                ' either. The result is objRetOnError, for example DBNull when that is Nothing and
                ' DBNull conversion is on.
                blnRetInfo_ParseFailed = False
                objDftValExpr = Nothing
              End If
            Case TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64,
               TypeCode.Single, TypeCode.Double, TypeCode.Decimal
              ' For example, "((42))" trims to "42", which ChangeType converts to the column type,
              ' such as Int32 42; "((-1))" works the same way.
              If objDftValExpr.ToString.StartsWith("((") AndAlso objDftValExpr.ToString.EndsWith("))") Then
                objDftValExpr = objDftValExpr.ToString.Trim("("c, ")"c)
                If IsNumeric(objDftValExpr) Then
                  objFktRetValue = Convert.ChangeType(objDftValExpr, col.DataType)
                Else
                  blnRetInfo_ParseFailed = True
                End If
              Else
                blnRetInfo_ParseFailed = True
              End If
            Case TypeCode.String
              ' SQL Server string defaults look like "('abc')" or "(N'abc')". "(N'abc')" trims to
              ' "N'abc'", the N prefix is dropped to give "'abc'", and the outer quotes are
              ' removed to give "abc".
              If objDftValExpr.ToString.StartsWith("(") AndAlso objDftValExpr.ToString.EndsWith("')") Then
                objDftValExpr = objDftValExpr.ToString.Trim("("c, ")"c)
                If objDftValExpr.ToString.StartsWith("N'") Then objDftValExpr = objDftValExpr.ToString.Substring(1, objDftValExpr.ToString.Length - 1)
                If objDftValExpr.ToString.StartsWith("'") AndAlso objDftValExpr.ToString.EndsWith("'") Then objDftValExpr = objDftValExpr.ToString.Substring(1, objDftValExpr.ToString.Length - 2)
                objFktRetValue = objDftValExpr.ToString
              Else
                blnRetInfo_ParseFailed = True
              End If
            Case Else
              ' Types with no TypeCode of their own fall through to here and are compared by Type;
              ' only Guid columns with NEWID() are handled, and each call produces a fresh Guid.
              Select Case enuColType
                Case GetType(Guid)
                  strStrippedExpr = objDftValExpr.ToString.ToUpper
                  Select Case strStrippedExpr
                    Case "(NEWID())"
                      objFktRetValue = Guid.NewGuid
                    Case Else
                      blnRetInfo_ParseFailed = True
                  End Select
                Case Else
                  blnRetInfo_ParseFailed = True
              End Select
          End Select
        Case DBSysEnum.MSAccess
          Select Case enuColDataTypeName
            Case TypeCode.Boolean
              ' Access Boolean defaults may be spelled out as words. Any other numeric text counts
              ' as True unless it is zero, so "2" gives True.
              Select Case objDftValExpr.ToString.ToUpper
                Case "0", "FALSE", "NO", "OFF"
                  objFktRetValue = False
                Case "-1", "1", "TRUE", "YES", "ON"
                  objFktRetValue = True
                Case Else
                  If IsNumeric(objDftValExpr) Then
                    objFktRetValue = IIf(CInt(objDftValExpr) = 0, False, True)
                  Else
                    blnRetInfo_ParseFailed = True
                  End If
              End Select
            Case TypeCode.DateTime
              If blnEvalDateFunction2DateVal = True Then
                strStrippedExpr = objDftValExpr.ToString.ToUpper
                Select Case strStrippedExpr
                  ' Access date defaults start with "=" and also accept the German function names.
                  ' DATE gives today at midnight; NOW is delegated to
                  ' clsDateTime.GetDateTimeOnSecond.
                  Case "=DATE()", "=DATUM()"
                    objFktRetValue = DateTime.Today
                  Case "=NOW()", "=JETZT()"
                    objFktRetValue = clsDateTime.GetDateTimeOnSecond(True)
                  Case Else
                    blnRetInfo_ParseFailed = True
                End Select
              Else
                blnRetInfo_ParseFailed = False
                objDftValExpr = Nothing
              End If
            Case TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64,
               TypeCode.Single, TypeCode.Double, TypeCode.Decimal
              ' Access numeric defaults come unwrapped, so IsNumeric and ChangeType are applied to
              ' the text as it is.
              If IsNumeric(objDftValExpr) Then
                objFktRetValue = Convert.ChangeType(objDftValExpr, col.DataType)
              Else
                blnRetInfo_ParseFailed = True
              End If
            Case TypeCode.String
              ' Access string defaults are taken literally, quotes included, unless they have the
              ' "=Function()" form, which cannot be evaluated here.
              If Not (objDftValExpr.ToString.StartsWith("=") AndAlso objDftValExpr.ToString.EndsWith("()")) Then
                objFktRetValue = objDftValExpr.ToString
              Else
                blnRetInfo_ParseFailed = True
              End If
            Case Else
              Select Case enuColType
                Case GetType(Guid)
                  strStrippedExpr = objDftValExpr.ToString.ToUpper
                  Select Case strStrippedExpr
                    Case "GENGUID()"
                      objFktRetValue = Guid.NewGuid
                    Case Else
                      blnRetInfo_ParseFailed = True
                  End Select
                Case Else
                  blnRetInfo_ParseFailed = True
              End Select
          End Select
        Case Else
          ' The exception is caught below, so an unknown system returns the error value with the
          ' failure flag set to True.
          Throw New Exception("Das DB-System " & intDBSystemID.ToString & " ist nicht implementiert!")
      End Select

      'Finally: if parsing a value was not successfull: set DBNull.Value or 'objret:
      If blnRetInfo_ParseFailed = False Then
        ' A failed DefaultValue assignment, such as a type mismatch, is displayed, but the parsed
        ' value is still returned and may still be written to the row.
        If blnApplyValOnParseSuccess = True Then
          Try
            col.DefaultValue = objFktRetValue
          Catch ex As Exception
            Dim ex2 As Exception = ex
            Call clsErrHandler.DisplayError(ex2)
          End Try
        End If
        If Not ApplyToThisDataRow Is Nothing Then
          ' Auto-increment columns are skipped so their generated values are not overwritten; the
          ' row is written by column ordinal.
          If Not col.AutoIncrement Then
            ApplyToThisDataRow.Item(col.Ordinal) = objFktRetValue
          End If
        End If
        Return IIf(objFktRetValue Is Nothing AndAlso blnNothing2DBNullValue = True, DBNull.Value, objFktRetValue)
      End If
      'end of parsing was not successfull:
      Return IIf(objRetOnError Is Nothing AndAlso blnNothing2DBNullValue = True, DBNull.Value, objRetOnError)
    Catch ex As Exception
      ' The flag is set before returning, so callers such as the property loop above do not apply
      ' the fallback value as a default.
      blnRetInfo_ParseFailed = True
      Dim ex2 As Exception = ex
      Call clsErrHandler.DisplayError(ex2)
      Return IIf(objRetOnError Is Nothing AndAlso blnNothing2DBNullValue = True, DBNull.Value, objRetOnError)
    End Try

  End Function

  ''' <summary>
  ''' Looks up the key column names through clsDBStructureInfo with schema "dbo" and sets them, in
  ''' the order returned, as dt.PrimaryKey. Return Nothing in a Boolean function yields False, so
  ''' failure shows a message box and returns False.
  ''' </summary>
  <ComVisible(False)>
  Public Shared Function SetDataTablePrimKey(cnn As DbConnection, dt As DataTable, Optional strSrcTableName As String = "") As Boolean
    Try
      Dim colPrimKey As New List(Of DataColumn)
      If strSrcTableName.Length = 0 Then strSrcTableName = dt.TableName
      Dim PrimKeyCols = clsDBStructureInfo.GetDBTablePrimKeyColumnNames(cnn, strSrcTableName, "dbo", "")
      For Each strColName In PrimKeyCols
        colPrimKey.Add(dt.Columns(strColName))
      Next
      dt.PrimaryKey = colPrimKey.ToArray
      Return True
    Catch ex As Exception
      MsgBox(ex.Message & vbNewLine & ex.Source)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Returns the key value of a row: the single value for a one-column key, Nothing for a table
  ''' without a key, and otherwise an object array in PrimaryKey order, for example {1001, 3} for a
  ''' key (OrderID, LineNo). The row itself is not reassigned despite being passed ByRef.
  ''' </summary>
  <ComVisible(False)>
  Public Shared Function GetDataRowPrimKeyVal(ByRef dr As DataRow) As Object

    Try
      Dim colPrimKey As DataColumn() = dr.Table.PrimaryKey
      If colPrimKey.Length = 1 Then
        Return dr.Item(colPrimKey(0).ColumnName)
      ElseIf colPrimKey.Length = 0 Then
        Return Nothing
      Else
        'create object array for return value
        Dim objRet(colPrimKey.Length - 1) As Object
        For x As Integer = 0 To colPrimKey.Length - 1
          objRet(x) = dr.Item(colPrimKey(x).ColumnName)
        Next
        Return objRet
      End If
    Catch ex As Exception
      Dim ex2 As Exception = ex
      Call clsErrHandler.DisplayError(ex2)
      Return Nothing
    End Try

  End Function

End Class
