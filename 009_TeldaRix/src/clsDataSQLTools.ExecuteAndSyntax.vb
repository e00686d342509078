' Builds and runs SQL against ADO.NET connections. The execute helpers create a command, open the
' connection through OpenCnn, run the command, and pass OpenCnn's result to CloseCnnIfOpenedBefore
' in a Finally block. Most of them report a failure through clsErrHandler and return a sentinel
' value instead of throwing; the Command* helpers let exceptions reach the caller.
' ExecuteSQLScript takes a script from a dialog, a file or the argument itself, cuts it into
' statements at a separator and runs them, by default inside one transaction. The syntax helpers
' turn .NET values into SQL literals, with date and boolean forms chosen by a DBSysEnum value, and
' CreateSQLWhereForm picks the helper by TypeCode.
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class clsDataSQLTools
#Region "SQL Execute"
    ''' <summary>
    ''' Runs one SQL text as a non-query and returns the affected row count. On any exception the
    ''' error is displayed and intRetOnError is returned; its default, Integer.MinValue, cannot be
    ''' confused with a count or with -1.
    ''' </summary>
    <ComVisible(False)>
    Public Shared Function ExecuteSqlText(ByVal cnn As DbConnection,
                                          ByVal strSQL As String,
                                          Optional ByVal blnReturnROWCOUNT As Boolean = False,
                                          Optional ByVal intRetOnError As Integer = Integer.MinValue) As Integer
        Dim CnnOpenedNow As CnnOpenRetEnum
        Dim intRetVal As Integer
        Dim Cmd As DbCommand
        Try
            Cmd = cnn.CreateCommand
            Cmd.CommandType = CommandType.Text
            Cmd.CommandText = strSQL
            ' The connection is opened only after the command is set up. The returned state goes
            ' to CloseCnnIfOpenedBefore in Finally, so that call runs on success and on error
            ' alike.
            CnnOpenedNow = clsDataSQLTools.OpenCnn(cnn)
            intRetVal = Cmd.ExecuteNonQuery()
            ' ADO.NET's ExecuteNonQuery returns -1 for statements where affected rows don't apply.
            ' If the caller asked for a count, the same command is reused for SELECT @@ROWCOUNT,
            ' which is SQL Server syntax, before the connection is closed.
            If blnReturnROWCOUNT AndAlso intRetVal.Equals(-1) Then
                Cmd.CommandText = "SELECT @@ROWCOUNT"
                intRetVal = CInt(Cmd.ExecuteScalar)
            End If
            Return intRetVal
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex,, clsErrHandler.ExHandlingModeEnum.ErrDisplay)
            Return intRetOnError
        Finally
            Call clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenedNow)
        End Try
    End Function

    <ComVisible(False)>
    Public Shared Function ExecuteSqlTextWithParamsSqlClient(ByVal cnn As SqlConnection,
                                          ByVal strSQL As String,
                                          ByRef objParamNameValueArr() As Object,
                                          Optional ByVal blnReturnROWCOUNT As Boolean = False,
                                          Optional ByVal intRetOnError As Integer = Integer.MinValue) As Integer
        Dim CnnOpenedNow As CnnOpenRetEnum
        Dim intRetVal As Integer
        Dim Cmd As SqlCommand
        Dim SqlParam As SqlParameter
        Try
            Cmd = cnn.CreateCommand
            Cmd.CommandType = CommandType.Text
            Cmd.CommandText = strSQL

            ' Steps through the array in pairs. With 4 elements i takes 0 and 2; with 5 elements i
            ' still takes 0 and 2, so a trailing name without a value is ignored. An empty array
            ' adds no parameters.
            For i As Integer = 0 To objParamNameValueArr.Count - 2 Step 2
                ' AddWithValue derives the parameter type from the runtime type of the value.
                SqlParam = Cmd.Parameters.AddWithValue(CStr(objParamNameValueArr(i)), objParamNameValueArr(i + 1))
            Next

            CnnOpenedNow = clsDataSQLTools.OpenCnn(cnn)
            intRetVal = Cmd.ExecuteNonQuery()
            If blnReturnROWCOUNT AndAlso intRetVal.Equals(-1) Then
                Cmd.CommandText = "SELECT @@ROWCOUNT"
                intRetVal = CInt(Cmd.ExecuteScalar)
            End If
            Return intRetVal
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex,, clsErrHandler.ExHandlingModeEnum.ErrDisplay)
            Return intRetOnError
        Finally
            Call clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenedNow)
        End Try
    End Function

    ''' <summary>
    ''' Runs a non-query with unnamed parameters, which are bound in the order given. Their order
    ''' must match the positional placeholders in strSQL. It returns Int32.MaxValue on error, not a
    ''' negative sentinel.
    ''' </summary>
    <ComVisible(False)>
    Public Shared Function ExecuteSqlTextWithParamValuesOleDB(ByVal cnn As DbConnection,
                                          ByVal strSQL As String,
                                          ParamArray objParamValuesArr() As Object) As Integer
        Dim Cmd As DbCommand
        Dim CnnOpenedNow As CnnOpenRetEnum
        Dim DbParam As DbParameter
        Dim intRet As Integer
        Try
            Cmd = cnn.CreateCommand
            Cmd.Connection = cnn
            Cmd.CommandText = strSQL
            ' Each value becomes one parameter. Only Value is set, so the provider infers the
            ' type, and no parameter name is given.
            For Each objVal As Object In objParamValuesArr
                DbParam = Cmd.CreateParameter
                DbParam.Value = objVal
                Cmd.Parameters.Add(DbParam)
            Next
            CnnOpenedNow = clsDataSQLTools.OpenCnn(cnn)
            intRet = Cmd.ExecuteNonQuery()
            Return intRet
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex,, clsErrHandler.ExHandlingModeEnum.ErrDisplay)
            Return Int32.MaxValue
        Finally
            Call clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenedNow)
        End Try
    End Function

    ''' <summary>
    ''' Runs an already prepared command and returns its row count. OpenCnn is called before Try, so
    ''' an exception while opening reaches the caller without the close call. Exceptions from
    ''' execution also reach the caller, after the close call has run.
    ''' </summary>
    Public Shared Function CommandExecuteNonQuery(ByVal cmd As DbCommand) As Integer
        Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum
        Dim intRet As Integer
        CnnOpenRet = clsDataSQLTools.OpenCnn(cmd.Connection)
        Try
            intRet = cmd.ExecuteNonQuery
        Finally
            Call clsDataSQLTools.CloseCnnIfOpenedBefore(cmd.Connection, CnnOpenRet)
        End Try
        Return intRet
    End Function

    ''' <summary>
    ''' Scalar counterpart of CommandExecuteNonQuery, with the same open and close handling and no
    ''' error display. The first column of the first row is returned as Object.
    ''' </summary>
    Public Shared Function CommandExecuteScalar(cmd As DbCommand) As Object
        Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum
        Dim objResult As Object
        CnnOpenRet = clsDataSQLTools.OpenCnn(cmd.Connection)
        Try
            objResult = cmd.ExecuteScalar
        Finally
            Call clsDataSQLTools.CloseCnnIfOpenedBefore(cmd.Connection, CnnOpenRet)
        End Try
        Return objResult
    End Function

    ''' <summary>
    ''' Returns an open reader, and the caller must close or dispose it. If the connection was
    ''' already open it stays open after the reader is closed.
    ''' </summary>
    Public Shared Function CommandExecuteReader(cmd As DbCommand) As DbDataReader
        Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum
        Dim DbReaderResTbl As DbDataReader
        CnnOpenRet = clsDataSQLTools.OpenCnn(cmd.Connection)
        ' A connection opened here is closed with the reader.
        DbReaderResTbl = If(CnnOpenRet = CnnOpenRetEnum.Opened, cmd.ExecuteReader(CommandBehavior.CloseConnection), cmd.ExecuteReader)
        Return DbReaderResTbl
    End Function

    ''' <summary>
    ''' Runs a multi-statement script and returns how many statements were executed, or -1 if the
    ''' dialog was cancelled or any statement failed.
    ''' </summary>
    Public Function ExecuteSQLScript(ByVal cnn As DbConnection,
                                     Optional ByVal strSQLorFullPath As String = "$DIALOG$",
                                     Optional ByVal vCmdSepChar As String = ";",
                                     Optional ByVal vWithTransaction As Boolean = True) As Integer
        Dim strSQLScriptText As String = ""
        Dim vSqlArr() As String
        Dim i As Integer
        Dim strWork As String = ""
        Dim strSQL As String
        Dim DbCmd As DbCommand = Nothing
        Dim SQLScriptFullPath As String = ""
        Dim OpenFileDia As OpenFileDialog
        Dim lngCount As Long
        Dim blnHadError As Boolean
        Dim DbTrans As DbTransaction = Nothing
        Dim blnOpenCnnNow As Boolean = False

        Try

            If cnn Is Nothing Then Throw New Exception("Die Connection zur Datenbank ist nicht definiert (= Nothing)")

            ' An empty argument or the "$DIALOG$" marker asks the user for a file. A cancelled
            ' dialog leaves FileName empty, and the function returns -1 before touching the
            ' connection.
            If String.IsNullOrEmpty(strSQLorFullPath) OrElse strSQLorFullPath = "$DIALOG$" Then
                OpenFileDia = New OpenFileDialog
                OpenFileDia.Title = "SQL-Script-Datei auswählen"
                OpenFileDia.Filter = "SQL-Scripts (*.sql)|*.sql|All files (*.*)|*.*"
                OpenFileDia.Multiselect = False
                OpenFileDia.ShowDialog()
                SQLScriptFullPath = OpenFileDia.FileName
                If String.IsNullOrEmpty(SQLScriptFullPath) Then Return -1
            Else
                ' Anything else counts as a path only if it is at most 1024 characters long and
                ' names an existing file. Otherwise the argument itself is used as the script
                ' text.
                If strSQLorFullPath.Length <= 1024 AndAlso System.IO.File.Exists(strSQLorFullPath) Then
                    SQLScriptFullPath = strSQLorFullPath
                End If
            End If

            If Not String.IsNullOrEmpty(SQLScriptFullPath) Then
                strSQLScriptText = My.Computer.FileSystem.ReadAllText(SQLScriptFullPath)
            Else
                strSQLScriptText = strSQLorFullPath
            End If
            ' All three line-break styles are split on, so scripts with Windows, old Mac or Unix
            ' line endings give the same lines. Statements are then rebuilt line by line in the
            ' loop below.
            vSqlArr = strSQLScriptText.Split(New String() {vbCrLf, vbCr, vbLf}, StringSplitOptions.None)

            ' blnOpenCnnNow records whether this call opened the connection, so Finally closes
            ' only a connection it opened.
            If cnn.State <> ConnectionState.Open Then
                cnn.Open()
                blnOpenCnnNow = True
            End If
            DbCmd = cnn.CreateCommand()
            blnHadError = False
            ' The transaction is started once for the whole script, so either every statement is
            ' committed or, after an error, all of them are rolled back.
            If vWithTransaction Then DbTrans = cnn.BeginTransaction()
            For i = 0 To vSqlArr.Length - 1
                strSQL = vSqlArr(i)
                ' Comment lines before a statement are left out, so that the statement itself runs.
                If strWork.Length = 0 AndAlso strSQL.TrimStart().StartsWith("--") Then Continue For
                ' The text was split into lines, so pieces are rejoined with vbNewLine to keep
                ' the line breaks of multi-line statements and literals.
                strWork &= IIf(strWork.Length > 0, vbNewLine, "") & strSQL
                ' A statement is complete when the accumulated text ends with the separator,
                ' ignoring trailing spaces. The separator stays part of the command text that is
                ' sent.
                If strWork.TrimEnd().EndsWith(vCmdSepChar) Then
                    ' Counts single quotes by comparing the length before and after removing them.
                    ' An even count means no string literal is still open. For example, "VALUES
                    ' ('a;" has one quote and waits; after the next line "b');" the text has two
                    ' quotes and is executed as one two-line statement.
                    If (strWork.Length - strWork.Replace("'", "").Length) Mod 2 = 0 Then
                        'Falls nur einzelnes Zeichen in Zeile, dann Nummerierung überspringen!
                        If strWork.TrimStart(New Char() {}).StartsWith("--") OrElse
                                (strWork.TrimStart(New Char() {}).StartsWith("/*") AndAlso strWork.TrimEnd(vCmdSepChar).TrimEnd(New Char() {}).EndsWith("*/")) OrElse
                                strWork.Trim.Length < 5 Then
                        Else
                            strWork = strWork.Trim
                            Debug.Print(strWork)
                            ' Every statement is tied to the script's transaction, since many
                            ' providers reject commands on a connection that has an open
                            ' transaction unless they are enlisted in it.
                            If Not DbTrans Is Nothing Then
                                DbCmd.Transaction = DbTrans
                            End If
                            DbCmd.CommandText = strWork
                            DbCmd.ExecuteNonQuery()
                            lngCount += 1
                        End If
                        strWork = ""
                        ' Lets the UI process messages whenever the executed count is a multiple
                        ' of 100, which also happens while it is still 0.
                        If lngCount Mod 100 = 0 Then Application.DoEvents()
                    Else
                        'Bei ungerader Anzahl an Hochkommata inkl. dem abschließendem Hochkommata ist noch ein mehrzeiliger Text offen!
                        'Hier wird der nächste Schleifendurchlauf abgewartet!
                    End If

                End If

            Next

            ' Lines left over after the last separator are never executed, but they don't stop the
            ' commit.
            If Not DbTrans Is Nothing Then DbTrans.Commit()

            Return CInt(lngCount)

        Catch ex As Exception
            ' A failure in any statement, or in reading the file, rolls back everything done so
            ' far. The number of statements run before the error is shown in the message.
            blnHadError = True
            If vWithTransaction Then
                If Not DbTrans Is Nothing Then
                    If blnHadError Then DbTrans.Rollback()
                End If
            End If
            Call clsErrHandler.DisplayError(ex, "Anzahl erfolgreicher SQL-Befehle bis zum Fehler: " & lngCount.ToString, clsErrHandler.ExHandlingModeEnum.ErrDisplay)
            Return -1
        Finally
            If blnOpenCnnNow Then cnn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Instance member that returns DBNull.Value. Unlike most shared helpers here, it carries no
    ''' ComVisible(False).
    ''' </summary>
    Public Function GetDBNullValueCOM() As Object
        Return DBNull.Value
    End Function

#End Region

#Region "SQL Syntax"

    ''' <summary>
    ''' Turns a value into a SQL literal for use in a WHERE clause. Passing a negative intTypeCode
    ''' asks for the type to be taken from the value, and because the parameter is ByRef, the
    ''' derived code is written back to the caller's variable.
    ''' </summary>
    <ComVisible(False)>
    <DebuggerStepThrough()>
    Public Shared Function CreateSQLWhereForm(ByRef objVal As Object,
                                              ByRef dbSystem As clsDataSQLTools.DBSysEnum,
                                              ByRef intTypeCode As TypeCode) As String

        Try
            If intTypeCode < 0 Then
                ' A Nothing value makes GetType throw, so it gives "$ERROR$". To get NULL for
                ' Nothing, pass TypeCode.Empty explicitly.
                intTypeCode = Type.GetTypeCode(objVal.GetType)
            End If
            Select Case intTypeCode
                ' Integer types are emitted as plain ToString text. Floating and decimal types go
                ' through CreateSQLNo, so the decimal point is always ".".
                Case TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                    Return objVal.ToString
                Case TypeCode.SByte, TypeCode.Byte, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                    Return objVal.ToString
                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return clsDataSQLTools.CreateSQLNo(objVal)
                Case TypeCode.String
                    Return clsDataSQLTools.CreateSQLText(objVal)
                Case TypeCode.DateTime
                    Return clsDataSQLTools.CreateSQLDate(objVal, dbSystem)
                Case TypeCode.Boolean
                    Return clsDataSQLTools.CreateSQLBoolean(CBool(objVal), dbSystem)
                Case TypeCode.DBNull, TypeCode.Empty
                    Return "NULL"
                Case Else
                    Throw New Exception("Der Datentyp - " & intTypeCode.ToString & " - ist noch nicht in dieser Function definiert!")
            End Select

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex,, clsErrHandler.ExHandlingModeEnum.ErrDisplay)
            ' "$ERROR$" is a marker string, not valid SQL, so callers that build statements from
            ' this result must check for it.
            Return "$ERROR$"
        End Try

    End Function

    ''' <summary>
    ''' Same conversion, but the type comes from a string. A numeric string is cast to TypeCode, for
    ''' example "9" gives Int32. Any other string is resolved as a type name with Type.GetType. An
    ''' empty string uses the value's own type.
    ''' </summary>
    <ComVisible(False)>
    <DebuggerStepThrough()>
    Public Shared Function CreateSQLWhereForm(ByRef objVal As Object,
                                              ByRef dbSystem As clsDataSQLTools.DBSysEnum,
                                              Optional ByRef strDataTypeNameOrTypeCode As String = "") As String

        Try
            Dim intTypeCode As TypeCode
            If String.IsNullOrEmpty(strDataTypeNameOrTypeCode) Then
                intTypeCode = Type.GetTypeCode(objVal.GetType)
            Else
                If IsNumeric(strDataTypeNameOrTypeCode) Then
                    intTypeCode = CType(Integer.Parse(strDataTypeNameOrTypeCode), TypeCode)
                Else
                    ' If the name cannot be resolved, Type.GetType returns Nothing and
                    ' Type.GetTypeCode(Nothing) gives TypeCode.Empty, so the result is "NULL".
                    intTypeCode = Type.GetTypeCode(Type.GetType(strDataTypeNameOrTypeCode))
                End If
            End If
            Return clsDataSQLTools.CreateSQLWhereForm(objVal, dbSystem, intTypeCode)
        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex,, clsErrHandler.ExHandlingModeEnum.ErrDisplay)
            Return "$ERROR$"
        End Try

    End Function

    ''' <summary>
    ''' Access and .NET DataSet expressions receive TRUE or FALSE. SQL Server and every other system
    ''' receive 1 or 0.
    ''' </summary>
    <ComVisible(False)>
    <DebuggerStepThrough()>
    Public Shared Function CreateSQLBoolean(ByVal blnValue As Boolean, ByVal dbSystem As clsDataSQLTools.DBSysEnum) As String

        Select Case dbSystem
            Case clsDataSQLTools.DBSysEnum.MSAccess, clsDataSQLTools.DBSysEnum.MSDotNetDataSet
                Return CStr(IIf(blnValue, "TRUE", "FALSE"))
            Case DBSysEnum.MSSQLServer
                Return CStr(IIf(blnValue, "1", "0"))
            Case Else
                Return CStr(IIf(blnValue, "1", "0"))
        End Select

    End Function

    ''' <summary>
    ''' Formats a date as a quoted literal. Access and DataSet use # delimiters and a space, giving
    ''' #yyyy-MM-dd HH:mm:ss#. SQL Server uses quotes, a T and milliseconds, giving
    ''' 'yyyy-MM-ddTHH:mm:ss.fff'. Other systems give 'yyyy-MM-dd HH:mm:ss'.
    ''' </summary>
    <ComVisible(False)>
    <DebuggerStepThrough()>
    Public Shared Function CreateSQLDate(ByVal dtmDateIn As Date,
                                         ByVal DBSystem As clsDataSQLTools.DBSysEnum,
                                         Optional ByVal blnWithoutTimePart As Boolean = False) As String
        Dim strSQLAnd, strBtwn, strFormat1, strFormat2 As String
        strSQLAnd = "" : strBtwn = "" : strFormat1 = "yyyy-MM-dd" : strFormat2 = "HH:mm:ss"

        Try
            Select Case DBSystem
                Case clsDataSQLTools.DBSysEnum.MSAccess, clsDataSQLTools.DBSysEnum.MSDotNetDataSet
                    strSQLAnd = "#" : strBtwn = " "
                Case clsDataSQLTools.DBSysEnum.MSSQLServer
                    strSQLAnd = "'" : strBtwn = "T"
                    strFormat2 = "HH:mm:ss.fff"
                Case clsDataSQLTools.DBSysEnum.MySQL
                    strSQLAnd = "'" : strBtwn = " "
                Case Else
                    strSQLAnd = "'" : strBtwn = " "
            End Select

            ' Without the time part, both the separator and the time format are cleared, leaving
            ' only the quoted yyyy-MM-dd.
            If blnWithoutTimePart Then strBtwn = "" : strFormat2 = ""

            Return strSQLAnd & dtmDateIn.ToString(strFormat1 & strBtwn & strFormat2) & strSQLAnd

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Object overload: DBNull and Nothing give the unquoted word NULL. Any other value is
    ''' converted with Convert.ToDateTime and formatted with its time part. A value that cannot be
    ''' converted shows a message box and returns strRetOnErr.
    ''' </summary>
    <ComVisible(False)>
    <DebuggerStepThrough()>
    Public Shared Function CreateSQLDate(ByVal objIn As Object,
                                         ByVal DBSystem As clsDataSQLTools.DBSysEnum,
                                         Optional ByVal strRetOnErr As String = "NULL") As String

        Try
            Dim objRet As Object
            If IsDBNull(objIn) = True Or objIn Is Nothing Then
                objRet = "NULL"
            Else
                If IsDate(objIn) Then
                    objRet = clsDataSQLTools.CreateSQLDate(Convert.ToDateTime(objIn), DBSystem)
                Else
                    objRet = clsDataSQLTools.CreateSQLDate(Convert.ToDateTime(objIn), DBSystem)
                End If
            End If
            Return objRet

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            Return strRetOnErr
        End Try

    End Function

    ''' <summary>
    ''' Quotes a string and doubles each embedded single quote, so O'Brien becomes 'O''Brien'. An
    ''' empty string gives '' and Nothing gives strRetIfNothing.
    ''' </summary>
    <ComVisible(False)>
    <DebuggerStepThrough()>
    Public Shared Function CreateSQLText(ByVal strTextIn As String,
                                         Optional ByVal strRetIfNothing As String = "NULL") As String
        Dim strRet As String = ""

        If strTextIn Is Nothing Then Return strRetIfNothing
        strRet = Replace(strTextIn, "'", "''")
        Return "'" & strRet & "'"

    End Function

    ''' <summary>
    ''' Object overload: DBNull and Nothing give NULL. Any other value is turned into text with
    ''' Convert.ToString and then quoted by the String overload.
    ''' </summary>
    <ComVisible(False)>
    Public Shared Function CreateSQLText(ByVal objIn As Object,
                                         Optional ByVal strRetIfNothing As String = "NULL") As String
        Dim strRet As String = ""
        If IsDBNull(objIn) OrElse objIn Is Nothing Then
            strRet = "NULL"
        Else
            strRet = clsDataSQLTools.CreateSQLText(Convert.ToString(objIn), strRetIfNothing)
        End If
        Return strRet
    End Function

    ''' <summary>
    ''' Produces an invariant-culture number literal. DBNull gives NULL, Nothing gives
    ''' strRetIfNothing, and anything that Convert.ToDecimal rejects gives strRetOnErr after a
    ''' message box.
    ''' </summary>
    <ComVisible(False)>
    <DebuggerStepThrough()>
    Public Shared Function CreateSQLNo(ByVal objIn As Object,
                                       Optional ByVal strRetIfNothing As String = "NULL",
                                       Optional ByVal strRetOnErr As String = "$ERROR$") As String

        Dim strRet As String = ""
        Dim intLastDotIdx As Integer
        Dim strValWork As String = ""

        Try
            If IsDBNull(objIn) Then
                strRet = "NULL"
            ElseIf objIn Is Nothing Then
                strRet = strRetIfNothing
            Else
                ' String input is normalised so that the last "." or "," is the decimal point and
                ' every earlier one is dropped as a group separator. For example, "1.234,56"
                ' becomes "1.234.56", then "1234.56". A separator at index 0, as in ".5", is left
                ' in place.
                If objIn.GetType Is GetType(String) Then
                    strValWork = objIn.ToString
                    strValWork = strValWork.Replace(",", ".")
                    intLastDotIdx = strValWork.LastIndexOf(".")
                    If intLastDotIdx > 0 Then
                        strValWork = strValWork.Substring(0, intLastDotIdx).Replace(".", "") & strValWork.Substring(intLastDotIdx)
                    End If
                    objIn = strValWork
                End If
                strRet = Convert.ToDecimal(objIn, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If
            Return strRet

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            Return strRetOnErr
        End Try

    End Function

    ''' <summary>
    ''' Builds " BETWEEN a AND b" with a leading space, ready to follow a column name. Both values
    ''' must have the same runtime type, and they are ordered so that the smaller one comes first.
    ''' </summary>
    Public Shared Function CreateSQLBetween(ByVal objVal1 As Object,
                                            ByVal objVal2 As Object,
                                            ByVal SQLDataType As clsDataSQLTools.SqlDataTypeEnum,
                                            ByVal DBSysID As clsDataSQLTools.DBSysEnum) As String
        Dim strBetween As String = ""

        Try
            If Not objVal1.GetType.Equals(objVal2.GetType) Then
                Throw New Exception("Datentypen von Val-1 und Val-2 stimmen nicht überein!")
            End If

            ' The comparison is late-bound on Object, so the values must be comparable with >. For
            ' example, 10 and 5 are swapped and give " BETWEEN 5 AND 10".
            If objVal1 > objVal2 Then
                Dim tmpVal1 As Object = objVal1
                objVal1 = objVal2
                objVal2 = tmpVal1
            End If

            Select Case SQLDataType
                Case clsDataSQLTools.SqlDataTypeEnum.Numeric
                    objVal1 = clsDataSQLTools.CreateSQLNo(objVal1)
                    objVal2 = clsDataSQLTools.CreateSQLNo(objVal2)
                Case clsDataSQLTools.SqlDataTypeEnum.DateTime
                    objVal1 = clsDataSQLTools.CreateSQLDate(objVal1, DBSysID)
                    objVal2 = clsDataSQLTools.CreateSQLDate(objVal2, DBSysID)
                Case clsDataSQLTools.SqlDataTypeEnum.String
                    objVal1 = clsDataSQLTools.CreateSQLText(objVal1)
                    objVal2 = clsDataSQLTools.CreateSQLText(objVal2)
                ' An unknown SqlDataType is reported and gives "$ERROR$".
                Case Else
                    objVal1 = DBNull.Value
                    objVal2 = DBNull.Value
                    Throw New Exception("Ungültiger SQL-DataType")
            End Select

            strBetween = " BETWEEN " & objVal1 & " AND " & objVal2

            Return strBetween

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex,, clsErrHandler.ExHandlingModeEnum.ErrDisplay)
            Return "$ERROR$"
        End Try

    End Function

    ''' <summary>
    ''' Instance wrapper that forwards unchanged to the shared CreateSQLBetween.
    ''' </summary>
    Public Function CreateSQLBetweenCOM(ByVal objVal1 As Object,
                                        ByVal objVal2 As Object,
                                        ByVal SQLDataType As clsDataSQLTools.SqlDataTypeEnum,
                                        ByVal DBSysID As clsDataSQLTools.DBSysEnum) As String

        Return clsDataSQLTools.CreateSQLBetween(objVal1, objVal2, SQLDataType, DBSysID)

    End Function

    ''' <summary>
    ''' Builds a correlated EXISTS clause. The inner SELECT, with its FROM and WHERE text, becomes a
    ''' derived table aliased XXXSubSelXXX, and its field is matched with
    ''' strSelectTblName.strSelectFldName of the outer query. If the outer table or field is not
    ''' given, the EXISTS table and field names are used.
    ''' </summary>
    Public Function CreateSQLEXISTSCrit(ByVal strExistsSELECT_FROM As String,
                                        ByVal strExistsSELECT_WHERE As String,
                                        ByVal strExistsTblName As String,
                                        ByVal strExistsFldName As String,
                                        Optional ByVal strSelectTblName As String = "",
                                        Optional ByVal strSelectFldName As String = "") As String
        Dim strSQL As String
        If String.IsNullOrEmpty(strSelectTblName) Then
            strSelectTblName = strExistsTblName
        End If
        If String.IsNullOrEmpty(strSelectFldName) Then
            strSelectFldName = strExistsFldName
        End If
        strSQL = "EXISTS" & vbNewLine &
"(" & vbNewLine &
"SELECT * FROM" & vbNewLine &
"(SELECT " & strExistsTblName & "." & strExistsFldName & vbNewLine &
"FROM" & vbNewLine &
strExistsSELECT_FROM & vbNewLine &
"WHERE " & strExistsSELECT_WHERE & ")" & vbNewLine &
"AS XXXSubSelXXX" & vbNewLine &
"WHERE XXXSubSelXXX." & strExistsFldName & "=" & strSelectTblName & "." & strSelectFldName & vbNewLine &
")"
        Return strSQL
    End Function
    ''' <summary>
    ''' Recognises a date literal as made by CreateSQLDate: at least 8 characters after trimming,
    ''' wrapped in matching single quotes or # signs, with inner text that IsDate accepts. IsDate
    ''' parses with the current culture.
    ''' </summary>
    Public Function IsSQLDate(ByVal strToCheck As String) As Boolean

        strToCheck = strToCheck.Trim
        If strToCheck.Length < 8 Then Return False
        If (strToCheck.StartsWith("'") And strToCheck.EndsWith("'")) OrElse (strToCheck.StartsWith("#") And strToCheck.EndsWith("#")) Then
            strToCheck = strToCheck.Substring(1, strToCheck.Length - 2)
            If IsDate(strToCheck) Then Return True
            Return False
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Checks only that the trimmed text starts and ends with a single quote. Even "''", an empty
    ''' literal, counts as text.
    ''' </summary>
    Public Function IsSQLText(ByVal strToCheck As String) As Boolean

        strToCheck = strToCheck.Trim
        If strToCheck.Length < 2 Then Return False
        If strToCheck.StartsWith("'") AndAlso strToCheck.EndsWith("'") Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region

End Class
