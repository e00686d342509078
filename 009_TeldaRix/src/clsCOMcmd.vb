Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Data.Common
Imports TeldaRix.clsCOMcnn
Imports TeldaRix.clsDataSQLTools

<ComClass()>
<ComVisible(True)>
Public Class clsCOMcmd

#Region "CONNECTION & COMMAND"
    Private _Cnn As DbConnection = Nothing
    Public Property Cnn As DbConnection
        Get
            Return _Cnn
        End Get
        Set(value As DbConnection)
            _Cnn = value
            If _Cnn IsNot Nothing Then
                _Cmd = _Cnn.CreateCommand
                _Cmd.CommandTimeout = _CmdTimeOut
            Else
                _Cmd = Nothing
            End If
        End Set
    End Property

    Private _Cmd As DbCommand = Nothing
    <ComVisible(True)>
    Public Property Cmd As DbCommand
        Get
            If _Cmd Is Nothing Then
                _Cmd = _Cnn.CreateCommand
                _Cmd.CommandTimeout = _CmdTimeOut
            End If
            Return _Cmd
        End Get
        Set(value As DbCommand)
            _Cmd = value
        End Set
    End Property

    <ComVisible(False)>
    Private ReadOnly Property CmdSqlClient As SqlCommand
        Get
            Return _Cmd
        End Get
    End Property

    Private _CmdTimeOut As Integer = 600
    Public Property CmdTimeOut As Integer
        Get
            Return _CmdTimeOut
        End Get
        Set(value As Integer)
            _CmdTimeOut = value
            Cmd.CommandTimeout = _CmdTimeOut
        End Set
    End Property
#End Region

#Region "Connection tools"
    ''' <summary>
    ''' Open Connection (if not opened before)
    ''' </summary>
    ''' <returns>Open Connection's status according to existing connection before calling</returns>
    Public Function OpenCnn() As CnnOpenRetEnum
        Return clsDataSQLTools.OpenCnn(_Cnn)
    End Function

    ''' <summary>
    ''' Close Connection if Opened by previous call to OpenCnn()
    ''' </summary>
    ''' <returns>True if closed otherwise (if isn't already opened) False</returns>
    Public Function CloseCnn() As Boolean
        Return clsDataSQLTools.CloseCnnIfOpenedBefore(_Cnn, CnnOpenRetEnum.Opened, True)
    End Function

    ''' <summary>
    ''' Return State property Value for the connection
    ''' </summary>
    ''' <returns>State of current connection, if not exists return Unknow</returns>
    Public Function CnnState() As CnnStateEnum
        If _Cnn IsNot Nothing Then
            Return CType(_Cnn.State, CnnStateEnum)
        Else
            Return CnnStateEnum.Unknown
        End If
    End Function
#End Region

#Region "Transactions"
    ''' <summary>
    ''' Return Referent TransAction from _Cnn
    ''' </summary>
    ReadOnly Property TransAction As DbTransaction
        Get
            Return _TAsqlSrv
        End Get
    End Property

    ''' <summary>
    ''' Isolation level that this class works with SqlClient.SqlTransaction class 
    ''' </summary>
    ''' <remarks>
    ''' It's identical to IsolationLevel, but with SqlClient.SqlTransaction class needed </remarks>
    Enum TransactionIsolationLevelEnum
        Chaos = 16
        ReadCommitted = 4096
        ReadUncommitted = 256
        RepeatableRead = 65536
        Serializable = 1048576
        Snapshot = 16777216
        Unspecified = -1
    End Enum


    Private _TAsqlSrv As SqlTransaction = Nothing

    ''' <summary>
    ''' Start Transaction on Connection _Cnn
    ''' </summary>
    ''' <param name="intIsolationaLevel">Specifies the locking behavior for the connection.</param>
    ''' <returns>The transaction object.</returns>
    ''' <remarks>
    ''' Also, when Transaction is started, the _Cmd connection put in its Tranasction
    ''' </remarks>
    Function BeginTransaction(Optional intIsolationaLevel As TransactionIsolationLevelEnum =
                              TransactionIsolationLevelEnum.Unspecified) As DbTransaction
        If intIsolationaLevel = TransactionIsolationLevelEnum.Unspecified Then
            _TAsqlSrv = _Cnn.BeginTransaction
        Else
            _TAsqlSrv = _Cnn.BeginTransaction(intIsolationaLevel)
        End If
        _Cmd.Transaction = _TAsqlSrv

        Return _TAsqlSrv
    End Function

    ''' <summary>
    ''' Write the changes that occurred during the transaction to the database.
    ''' </summary>
    ''' <remarks>Must be call just after BeginTransaction().</remarks>
    Sub CommitTransaction()
        _TAsqlSrv.Commit()
    End Sub

    ''' <summary>
    ''' Roll back a transaction from a pending state.
    ''' </summary>
    Sub RollbackTransaction()
        _TAsqlSrv.Rollback()
    End Sub

    ''' <summary>
    ''' Creates a save point in the transaction that can be used to roll back a portion of the transaction, and specifies the save point name.
    ''' </summary>
    ''' <param name="strSavePointName">The name of the save point.</param>
    ''' <remarks>Ref. to RollBackTransaction(savePointName) in SqlClient.SqlTransaction class</remarks>
    Sub SaveTransaction(strSavePointName As String)
        _TAsqlSrv.Save(strSavePointName)
    End Sub

    ''' <summary>
    ''' Delete Linking Command with Transaction
    ''' </summary>
    Sub RemoveCommandTransaction()
        _Cmd.Transaction = Nothing
    End Sub

    ''' <summary>
    ''' Return Transaction Nested Count
    ''' </summary>
    ''' <returns>Transaction Nested Count</returns>
    Function GetTransactionCount() As Integer
        Dim Opened As CnnOpenRetEnum = clsDataSQLTools.OpenCnn(_Cnn)
        Dim Tcount As Integer

        _Cmd.CommandText = "SELECT @@TRANCOUNT"
        Tcount = ExecuteScalar()

        clsDataSQLTools.CloseCnnIfOpenedBefore(_Cnn, Opened, False)
        Return Tcount
    End Function

#End Region

#Region "Command tools"

    ''' <summary>
    ''' Set or Get CommandText of _Cmd SqlClient.SqlCommand Class Object
    ''' </summary>
    ''' <remarks>This is typical for set procedure name in Stored Procedures</remarks>
    <ComVisible(True)>
    Public Property CommandText As String
        Get
            Return _Cmd.CommandText
        End Get
        Set(value As String)
            Cmd.CommandText = value
        End Set
    End Property

    ''' <summary>
    ''' Clear _Cmd Parameters, then set CommandText of _Cmd SqlClient.SqlCommand Class Object
    ''' </summary>
    ''' <remarks>This is typical for set procedure name in Stored Procedures</remarks>
    <ComVisible(True)>
    Sub CommandTextAndClearParameters(strCommandText As String)
        ClearParameters()
        CommandText = strCommandText
    End Sub

    ''' <summary>
    ''' Create SQL Parameter in _Cmd Object
    ''' </summary>
    ''' <param name="strParameterName">The name of the parameter to be created</param>
    ''' <param name="objValue">Value expression for the parameter </param>
    ''' <param name="strSourceColumn">Name of source column mapped to a DataSet and  used for loading or returning the Datasource's value</param>
    ''' <param name="paramType">Type of parameter into database</param>
    ''' <param name="blnAddToCmd">Add this parameter to _Cmd object</param>
    ''' <returns>Created SqlParameter object</returns>
    <ComVisible(True)>
    Function CreateParameter(strParameterName As String, objValue As Object, strSourceColumn As String, paramType As clsDataSQLTools.DBTypeEnumCOM, Optional blnAddToCmd As Boolean = True) _
        As DbParameter
        Dim retPar As DbParameter
        Try
            retPar = Cmd.Parameters(strParameterName)
        Catch
            retPar = Nothing
        End Try
        If retPar Is Nothing Then
            retPar = clsDataSQLTools.CreateParameter(Cmd, strParameterName, strSourceColumn, objValue, CType(paramType, DbType),
                                                     blnAddToCmd)
        Else
            If Not String.IsNullOrEmpty(strSourceColumn) Then
                retPar.SourceColumn = strSourceColumn
            End If
            retPar.Value = objValue
        End If
        Return retPar
    End Function

    ''' <summary>
    ''' This Function is needed again to manage DateTime param values: when you set a Command's DateTime Paramater 
    ''' and you use a previously created parameter, VB.NET ignore the Date & Time part when only Date is set and vice versa
    ''' </summary>
    ''' <param name="strParameterName">Name of command parameter</param>
    ''' <param name="objValue">Value of parameter</param>
    <ComVisible(True)>
    Sub SetParameterValue(strParameterName As String, objValue As Object)
        Dim prm As SqlClient.SqlParameter = Nothing
        Try
            prm = Cmd.Parameters(strParameterName)
        Catch
            prm = Nothing
        End Try

        If prm IsNot Nothing Then
            prm.Value = objValue
        Else
            CmdSqlClient.Parameters.AddWithValue(strParameterName, objValue)
        End If
    End Sub

#Region "WINDOWS/EXCEL BASIC START LIBRARIES"
    ''' <summary>
    ''' Excel compatibility: simply call SetParameterValue(objParamNamesAndValuesArr) with an enumeration,as an array of variants
    ''' </summary>
    ''' <param name="objParamNamesAndValuesArr">param name as string and param value as object in sequence</param>
    ''' <returns>Always true... no error control</returns>
    ''' <remarks>Needed because, if you call SetParameterValue() in a sub/function, it recognizes only the first arg as string, but not that one as oblect and raises error</remarks>
    <ComVisible(True)>
    Function SetParameterValues(ByRef objParamNamesAndValuesArr() As Object) As Boolean
        Dim intParNCount As Integer
        For intParNCount = 0 To objParamNamesAndValuesArr.GetUpperBound(0) Step 2
            SetParameterValue(objParamNamesAndValuesArr(intParNCount).ToString, objParamNamesAndValuesArr(intParNCount + 1))
        Next intParNCount
        Return True
    End Function
#End Region


    ''' <summary>
    ''' Remove parameter from _Cmd parameters
    ''' </summary>
    ''' <param name="strParameterName">Name of the parameter</param>
    <ComVisible(True)>
    Sub RemoveParameter(strParameterName As String)
        Dim prm As DbParameter = Nothing
        Try
            prm = Cmd.Parameters(strParameterName)
        Catch
            prm = Nothing
        End Try

        If prm IsNot Nothing Then
            Cmd.Parameters.Remove(prm)
        End If
    End Sub

    ''' <summary>
    ''' Clear _Cmd Parameters
    ''' </summary>
    <ComVisible(True)>
    Sub ClearParameters()
        Cmd.Parameters.Clear()
    End Sub

    ''' <summary>
    ''' Execute a SQL command on _Cmd Object and don't return any result set
    ''' </summary>
    ''' <param name="blnReturnROWCOUNT">Result Set rowcount will be returned</param>
    ''' <returns>Result Set rowcount if blnReturnROWCOUNT is True</returns>
    ''' <remarks>Cmd object can be execute UPDATE, INSERT, DELETE, SET, and BULK INSERT statements</remarks>
    <ComVisible(True)>
    Function ExecuteNonQuery(Optional blnReturnROWCOUNT As Boolean = False) As Integer
        Dim Opened As CnnOpenRetEnum = clsDataSQLTools.OpenCnn(_Cnn)
        Dim intRowCount As Integer = _Cmd.ExecuteNonQuery
        If blnReturnROWCOUNT AndAlso intRowCount.Equals(-1) Then
            ' The caller's command text is put back, so the command can be run again.
            Dim strCmdText As String = Cmd.CommandText
            Cmd.CommandText = "SELECT @@ROWCOUNT"
            intRowCount = Cmd.ExecuteScalar
            Cmd.CommandText = strCmdText
        End If
        clsDataSQLTools.CloseCnnIfOpenedBefore(_Cnn, Opened, False)
        Return intRowCount
    End Function

    ''' <summary>
    ''' Executes a SQL command on _Cmd object and return the first column of the first row in the result set returned by the query
    ''' </summary>
    ''' <returns>The first column of the first row in the result set.</returns>
    <ComVisible(True)>
    Function ExecuteScalar() As Object
        Dim Opened As CnnOpenRetEnum = clsDataSQLTools.OpenCnn(_Cnn)
        Dim ExecuteScalarObj As Object = _Cmd.ExecuteScalar
        clsDataSQLTools.CloseCnnIfOpenedBefore(_Cnn, Opened, False)
        Return ExecuteScalarObj
    End Function

    ''' <summary>
    ''' Send the SqlCommand to the _Cmd Connection and builds a SqlDataReader object.
    ''' </summary>
    ''' <returns>A SqlDataReader.</returns>
    <ComVisible(True)>
    Function ExecuteReader() As DbDataReader
        Dim Opened As CnnOpenRetEnum = clsDataSQLTools.OpenCnn(_Cnn)
        ' A connection opened here is closed with the reader.
        Dim RetDataReader As DbDataReader = If(Opened = CnnOpenRetEnum.Opened, _Cmd.ExecuteReader(CommandBehavior.CloseConnection), _Cmd.ExecuteReader)
        Return RetDataReader
    End Function
#End Region

#Region "Lookup tools"


    ''' <summary>
    ''' Call DLookup() sub in a new SqlClient.SqlCommand Object based of the Connection of SqlCmmand _Cmd
    ''' </summary>
    ''' <param name="strFldNameOrExpr">Field or Expression name to verify existance</param>
    ''' <param name="strTblNameOrExpr">Table name or Expression to evaluate for verification</param>
    ''' <param name="strCrit">WHERE clause or String, without the WHERE keyword, used toc heck the existence</param>
    ''' <param name="strOrderBy">Field or expression to sort by, then return the first row value if exixts</param>
    ''' <returns>The first Field(strFldNameOrExpr) value  whose row where condition is not missing if exists, if not exists or strCrit is missing return nothing</returns>
    ''' <remarks>This sub don't "Catch" any Exception, all pdasse to calling procedure</remarks>
    <ComVisible(True)>
    Function DLookup(strFldNameOrExpr As String, strTblNameOrExpr As String, strCrit As String,
                     Optional strOrderBy As String = "", Optional objRetIfNotExists As Object = Nothing) As Object
        Dim strSQL As String = ""
        Dim DLookupRetObj As Object = Nothing
        Dim LKupCmd As SqlCommand = _Cnn.CreateCommand

        strSQL = "SELECT " & strFldNameOrExpr & " FROM " & strTblNameOrExpr
        If Not String.IsNullOrEmpty(strCrit) Then strSQL &= vbCrLf & "WHERE " & strCrit
        If Not String.IsNullOrEmpty(strOrderBy) Then strSQL &= vbCrLf & "ORDER BY " & strOrderBy

        LKupCmd.CommandText = strSQL
        LKupCmd.CommandType = CommandType.Text
        If TransAction IsNot Nothing Then LKupCmd.Transaction = TransAction
        Dim Opened As CnnOpenRetEnum = clsDataSQLTools.OpenCnn(_Cnn)
        DLookupRetObj = LKupCmd.ExecuteScalar
        clsDataSQLTools.CloseCnnIfOpenedBefore(_Cnn, Opened, False)
        If DLookupRetObj Is Nothing Then DLookupRetObj = objRetIfNotExists
        Return DLookupRetObj
    End Function

    Function DLookupOnColVal(strFldNameOrExpr As String, strTblNameOrExpr As String, strCritColName As String, objCritColVal As Object,
                             Optional strOrderBy As String = "", Optional objRetIfNotExists As Object = Nothing) As Object
        Dim strSQL As String = ""
        Dim DLookupRetObj As Object = Nothing
        Dim LKupCmd As SqlCommand = _Cnn.CreateCommand
        strSQL = "SELECT " & strFldNameOrExpr & " FROM " & strTblNameOrExpr & vbCrLf & "WHERE " & strCritColName & "=@CritColValue"
        If Not String.IsNullOrEmpty(strOrderBy) Then strSQL &= vbCrLf & "ORDER BY " & strOrderBy

        LKupCmd.CommandText = strSQL
        LKupCmd.CommandType = CommandType.Text
        LKupCmd.Parameters.AddWithValue("@CritColValue", objCritColVal)

        If TransAction IsNot Nothing Then LKupCmd.Transaction = TransAction
        Dim Opened As CnnOpenRetEnum = clsDataSQLTools.OpenCnn(_Cnn)
        DLookupRetObj = LKupCmd.ExecuteScalar
        clsDataSQLTools.CloseCnnIfOpenedBefore(_Cnn, Opened, False)
        If DLookupRetObj Is Nothing Then DLookupRetObj = objRetIfNotExists
        Return DLookupRetObj
    End Function
#End Region

    ''' <summary>
    ''' Call ExecuteReader() retuning results in a new DataTable
    ''' </summary>
    ''' <returns>Return DataTable</returns>
    <ComVisible(True)>
    Function GetDataTable(Optional strTblName As String = "$AutoGuid$") As DataTable
        If String.IsNullOrEmpty(strTblName) OrElse strTblName.Equals("$AutoGuid$", StringComparison.OrdinalIgnoreCase) Then strTblName = Guid.NewGuid.ToString("D")
        Dim RetValue As New DataTable(strTblName)

        Dim Opened As CnnOpenRetEnum = clsDataSQLTools.OpenCnn(_Cnn)
        RetValue.Load(_Cmd.ExecuteReader)
        clsDataSQLTools.CloseCnnIfOpenedBefore(_Cnn, Opened, False)

        Return RetValue
    End Function

End Class
