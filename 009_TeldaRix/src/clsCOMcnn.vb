' Wraps one ADO.NET DbConnection for COM clients and offers SQL Server helpers that run statements
' on it. The connection comes from CreateCnnByParameters, CreateCnnByCnnString or the Cnn setter,
' and must exist before most members are used, since they dereference _Cnn without a null check.
' Every helper creates a command on that shared connection, applies _CmdTimeOut, calls OpenCnn and
' keeps its result, and in Finally passes that result to CloseCnnIfOpenedBefore, so a connection
' the caller already opened stays open. The SqlSrv helpers cast the command to SqlCommand, so they
' need a SqlClient connection. State changes of the connection are raised as CnnStateChange and
' recorded in a bounded text log.
Option Explicit On

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Data.Common
Imports TeldaRix.clsDataSQLTools
Imports TeldaRix.clsErrHandler
Imports TeldaRix.clsEnums
Imports System.Text

<ComClass()> _
<ComVisible(True)> _
Public Class clsCOMcnn

#Region "Declarations and Properties"
    ''' <summary>
    ''' Declared WithEvents so _Cnn_StateChange handles StateChange; assigning a new connection
    ''' through Cnn or either Create method moves the handler to the new object.
    ''' </summary>
    Private WithEvents _Cnn As DbConnection = Nothing
    Public Event CnnStateChange(ByVal originalState As CnnStateEnum, ByVal currentState As CnnStateEnum)
    ''' <summary>
    ''' Text log of state changes, one line per change, trimmed in _Cnn_StateChange so it cannot
    ''' grow without limit.
    ''' </summary>
    Private _CnnStateChangeLog As New System.Text.StringBuilder
    ''' <summary>
    ''' Created on first access of COMcmd and bound to the connection held at that moment; it is not
    ''' re-bound when _Cnn is replaced later.
    ''' </summary>
    Private _COMcmd As clsCOMcmd = Nothing

    ''' <summary>
    ''' Seconds, as ADO.NET CommandTimeout expects; used by every helper in the Execute and Status
    ''' regions, but not by the SET NOCOUNT command.
    ''' </summary>
    Private _CmdTimeOut As Integer = 600 ' 10 min.
#End Region

#Region "Cnn-Handling"
    <ComVisible(True)> _
    Property Cnn() As DbConnection
        Set(ByVal value As DbConnection)
            _Cnn = value
        End Set
        Get
            Return _Cnn
        End Get
    End Property
    ReadOnly Property Database() As String
        Get
            Return _Cnn.Database
        End Get
    End Property
    ReadOnly Property DataSource() As String
        Get
            Return _Cnn.DataSource
        End Get
    End Property
    <ComVisible(True)> _
    Sub CreateCnnByParameters(ByVal intDBSysID As DBSysEnum, _
                                ByVal strServerName As String, _
                                ByVal strDBNameOrPath As String, _
                                ByVal strUsrName As String, _
                                ByVal strUsrPwd As String, _
                                Optional ByVal blnTrustedConnection As Boolean = False, _
                                Optional ByVal strProviderName As String = "$UseDft$", _
                                Optional ByVal intPort As Integer = 0)
        ' Building the connection is delegated to clsDataSQLTools.CreateCnn; all arguments,
        ' including the provider default, are passed through unchanged and the connection is not
        ' opened here.
        _Cnn = clsDataSQLTools.CreateCnn(intDBSysID, strServerName, strDBNameOrPath, strUsrName, strUsrPwd, blnTrustedConnection, strProviderName, intPort)
    End Sub
    <ComVisible(True)> _
    Sub CreateCnnByCnnString(ByVal intDBSysID As DBSysEnum, ByVal strCnnStr As String)
        Dim dbProviderFactory As DbProviderFactory = Nothing
        ' GetCnnObjOnDBSysID chooses the connection class for the DB system; the factory variable
        ' is not read again in this method.
        _Cnn = New clsDataSQLTools().GetCnnObjOnDBSysID(intDBSysID, dbProviderFactory)
        ' Only the string is set; the connection stays closed until OpenCnn or a helper opens it.
        _Cnn.ConnectionString = strCnnStr
    End Sub
    <ComVisible(True)> _
    Property ConnectionString() As String
        Set(ByVal value As String)
            _Cnn.ConnectionString = value
        End Set
        Get
            Return _Cnn.ConnectionString
        End Get
    End Property
    <ComVisible(True)> _
    Function OpenCnn() As CnnOpenRetEnum
        ' The returned value must be kept and handed to CloseCnnIfOpenedBefore, which is how every
        ' helper here restores the connection's previous open or closed state.
        Return clsDataSQLTools.OpenCnn(_Cnn)
    End Function
    <ComVisible(True)> _
    Function CloseCnnIfOpenedBefore(ByVal CnnOpenRet As CnnOpenRetEnum) As Boolean
        Return clsDataSQLTools.CloseCnnIfOpenedBefore(_Cnn, CnnOpenRet, False)
    End Function
    <ComVisible(True)> _
    Sub CloseCnn()
        ' Closes regardless of who opened the connection, unlike CloseCnnIfOpenedBefore.
        _Cnn.Close()
    End Sub
    Function IsOpen() As Boolean
        If _Cnn IsNot Nothing Then
            ' Only Open counts; Connecting, Executing, Fetching and Broken all give False.
            Return (_Cnn.State = ConnectionState.Open)
        Else
            Return False
        End If
    End Function
#End Region

#Region "     COM-Stuff"
    ' =============================================================================================================
    ' COM-Stuff:
    ' -----------------------------------------------------------------------------------------------------------
#Region "         Disposable"
#Region "             CnnStateChange-Event and Log"
    Private Sub _Cnn_StateChange(ByVal sender As Object, _
                                 ByVal e As System.Data.StateChangeEventArgs) _
            Handles _Cnn.StateChange
        ' The cast works because CnnStateEnum uses the same numbers as
        ' System.Data.ConnectionState; listeners are notified before the log line is written.
        RaiseEvent CnnStateChange(CType(e.OriginalState, CnnStateEnum), CType(e.CurrentState, CnnStateEnum))
        ' Once the log passes 66000 characters its first 32999 are dropped; at length 66050 this
        ' leaves 33051 before the new line is appended, and the first remaining line may be cut
        ' mid-line because trimming counts characters, not lines.
        If _CnnStateChangeLog.Length > 66000 Then
            _CnnStateChangeLog.Remove(0, 32999)
        End If
        ' Each line is timestamp, original state and current state separated by pipes, with states
        ' as numbers via format "D", so Closed to Open is logged as ...|0|1.
        _CnnStateChangeLog.AppendLine(Now.ToString("yyyy-MM-dd HH:mm:ss.fffff") & "|" & _
                                            e.OriginalState.ToString("D") & "|" & e.CurrentState.ToString("D"))
    End Sub
    ReadOnly Property CnnStateChangeLog() As String
        Get
            Return _CnnStateChangeLog.ToString
        End Get
    End Property
#End Region

#End Region

#Region "         Not Disposable"
    Sub ChangeDatabase(ByVal strDBName As String)
        ' Opening first lets the switch run on a closed connection; the previous open or closed
        ' state is then restored.
        Dim CnnOpenRet As CnnOpenRetEnum = clsDataSQLTools.OpenCnn(_Cnn)
        _Cnn.ChangeDatabase(strDBName)
        Call clsDataSQLTools.CloseCnnIfOpenedBefore(_Cnn, CnnOpenRet, False)
    End Sub
    Function State() As CnnStateEnum
        If _Cnn IsNot Nothing Then
            ' Same numeric cast as in the state-change handler; Unknown (-1) means no connection
            ' is set.
            Return CType(_Cnn.State, CnnStateEnum)
        Else
            Return CnnStateEnum.Unknown
        End If
    End Function

    ReadOnly Property COMcmd() As clsCOMcmd
        Get
            ' Lazy creation, so repeated access returns the same command wrapper.
            If _COMcmd Is Nothing Then
                _COMcmd = New clsCOMcmd
                _COMcmd.Cnn = _Cnn
            End If
            Return _COMcmd
        End Get
    End Property

#End Region

#End Region

#Region "Convenience Sub/Functions for working with DB (Multiple DBs)"
    ' ======================================================================================================================
    ' -----------------------------------------------------------------------------------------------------------
    ' -----------------------------------------------------------------------------------------------------------
    ' Convenience Sub/Functions for working with DB (Multiple DBs):
    ' -----------------------------------------------------------------------------------------------------------
    ' ======================================================================================================================
#Region "Sql Srv: SQL-Setting: SET NOCOUNT"
    Public Sub SqlSrv_SET_NOCOUNT_ON()
        SqlSrv_SET_NOCOUNT(True)
    End Sub

    Public Sub SqlSrv_SET_NOCOUNT_OFF()
        SqlSrv_SET_NOCOUNT(False)
    End Sub

    Private Sub SqlSrv_SET_NOCOUNT(ByVal blnON As Boolean)
        Try
            ' Any failure, including this one, ends in DisplayError below and is not rethrown, so
            ' callers get no signal that the setting failed.
            If _Cnn Is Nothing Then Throw New Exception("Die Connection ist NOTHING - Befehl kann nicht ausgeführt werden")
            Using Cmd As DbCommand = _Cnn.CreateCommand
                If blnON Then
                    Cmd.CommandText = "SET NOCOUNT ON;"
                Else
                    Cmd.CommandText = "SET NOCOUNT OFF;"
                End If
                ' SET NOCOUNT lasts for the session, so it only outlives this call when the caller
                ' opened the connection beforehand; otherwise the connection is closed again right
                ' after.
                Dim CnnOpenRet As CnnOpenRetEnum = OpenCnn()
                Try
                    Cmd.ExecuteNonQuery()
                Finally
                    CloseCnnIfOpenedBefore(CnnOpenRet)
                End Try
            End Using
        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Display, OkProtectionLevelEnum.None, "", "Error-Display", True)
        End Try
    End Sub
#End Region

#Region "Sql Srv: Execute Sub/Function"

    Public Property CmdTimeOut() As Integer
        Set(ByVal value As Integer)
            _CmdTimeOut = value
        End Set
        Get
            Return _CmdTimeOut
        End Get
    End Property

    Public Function ExecuteNonQuerySqlSrv(ByVal strSQL As String, _
                            Optional ByVal blnReturnROWCOUNT As Boolean = False, _
                            Optional ByVal intRetOnError As Integer = Integer.MinValue, _
                            Optional ByRef strRet_ExceptionString As String = "", _
                            Optional ByVal blnShowSqlInExceptionString As Boolean = False, _
                            Optional ByVal blnReThrowEx As Boolean = False) As Integer
        ' Declared outside Try so Finally can use it; if an error occurs before OpenCnn it still
        ' holds the enum's default value.
        Dim CnnOpenRet As CnnOpenRetEnum
        Try
            Dim cmd As System.Data.SqlClient.SqlCommand
            Dim intRowCount As Integer

            ' A non-SqlClient connection makes this cast throw, which the Catch turns into
            ' intRetOnError or a rethrow.
            cmd = CType(_Cnn.CreateCommand, System.Data.SqlClient.SqlCommand)
            With cmd
                .CommandTimeout = _CmdTimeOut
                .CommandType = CommandType.Text
                .CommandText = strSQL
                CnnOpenRet = OpenCnn()
                ' ExecuteNonQuery returns -1 when SET NOCOUNT is ON or the statement is not an
                ' INSERT, UPDATE or DELETE.
                intRowCount = .ExecuteNonQuery()
                If blnReturnROWCOUNT Then
                    ' same as intRowCount = .ExecuteNonQuery() but we get real @@ROWCOUNT !
                    ' (don't make sense to find out if rowcount > 2 billion !)
                    If intRowCount.Equals(-1) Then
                        ' Runs on the same still-open connection, so @@ROWCOUNT reports the
                        ' statement just executed; with NOCOUNT ON, an UPDATE touching 5 rows
                        ' first yields -1 and then 5 here.
                        .CommandText = "SELECT @@ROWCOUNT"
                        intRowCount = CInt(.ExecuteScalar)
                    End If
                End If
                Return intRowCount
            End With
        Catch ex As Exception
            strRet_ExceptionString = ex.ToString
            If blnShowSqlInExceptionString Then strRet_ExceptionString &= vbCrLf & strSQL
            If blnReThrowEx Then Throw
            ' The Integer.MinValue default keeps an error distinct from the real results 0 and -1.
            Return intRetOnError
        Finally
            CloseCnnIfOpenedBefore(CnnOpenRet)
        End Try
    End Function
    Public Function DeleteRecordOnPrimKeySqlSrv(ByVal strTblName As String, ByVal strPKColName As String, _
                                          ByVal objPKValue As Object, Optional ByRef strRet_ExceptionString As String = "") As Boolean
        Dim CnnOpenRet As CnnOpenRetEnum
        Try
            Dim strSQL As String

            ' Table and column names are concatenated into the text and only the key value is a
            ' parameter; True is returned even when no row matched, because the affected count is
            ' ignored.
            strSQL = "DELETE FROM " & strTblName & vbCrLf & _
                     "WHERE " & strPKColName & "=@PKValue"
            Dim cmd As System.Data.SqlClient.SqlCommand

            cmd = CType(_Cnn.CreateCommand, System.Data.SqlClient.SqlCommand)
            With cmd
                .CommandTimeout = _CmdTimeOut
                .CommandText = strSQL
                ' AddWithValue infers the SQL type from the runtime type of objPKValue.
                .Parameters.AddWithValue("@PKValue", objPKValue)
                CnnOpenRet = OpenCnn()
                .ExecuteNonQuery()
                Return True
            End With
        Catch ex As Exception
            strRet_ExceptionString = ex.ToString
            Return False
        Finally
            CloseCnnIfOpenedBefore(CnnOpenRet)
        End Try
    End Function
    Public Function LookupValueSqlSrv(ByVal strFldNameOrExprOrSqlSelect As String, _
                            Optional ByVal strTblQryName As String = "", _
                            Optional ByVal strCrit As String = "", _
                            Optional ByVal strOrderBy As String = "", _
                            Optional ByVal objRetIfRecNotExists As Object = Nothing, _
                            Optional ByRef strRet_ExceptionString As String = "", _
                            Optional ByVal blnShowSqlInExceptionString As Boolean = False, _
                            Optional ByVal blnReThrowEx As Boolean = False) As Object
        Dim CnnOpenRet As CnnOpenRetEnum
        Dim obj As Object = DBNull.Value
        Dim strSQL As String = ""
        Try
            ' With a table name the query is assembled, so ("Name","Customers","ID=5") gives
            ' SELECT Name FROM Customers WHERE ID=5; without one the first argument is run as the
            ' complete statement and strCrit and strOrderBy are ignored.
            If Not String.IsNullOrEmpty(strTblQryName) Then
                strSQL = "SELECT " & strFldNameOrExprOrSqlSelect & " FROM " & strTblQryName
                If Not String.IsNullOrEmpty(strCrit) Then strSQL &= " WHERE " & strCrit
                If Not String.IsNullOrEmpty(strOrderBy) Then strSQL &= " ORDER BY " & strOrderBy
            Else
                strSQL = strFldNameOrExprOrSqlSelect
            End If
            Dim cmd As System.Data.SqlClient.SqlCommand

            cmd = CType(_Cnn.CreateCommand, System.Data.SqlClient.SqlCommand)
            With cmd
                .CommandTimeout = _CmdTimeOut
                .CommandType = CommandType.Text
                .CommandText = strSQL
                CnnOpenRet = OpenCnn()
                ' ExecuteScalar returns the first column of the first row, Nothing when there is
                ' no row and DBNull.Value for a NULL value, so the fallback below applies only to
                ' a missing row.
                obj = .ExecuteScalar
                If obj Is Nothing AndAlso (objRetIfRecNotExists IsNot Nothing) Then
                    obj = objRetIfRecNotExists
                End If
                Return obj
            End With
        Catch ex As Exception
            strRet_ExceptionString = ex.ToString
            If blnShowSqlInExceptionString Then strRet_ExceptionString &= vbCrLf & strSQL
            If blnReThrowEx Then Throw
            ' Nothing is also the result for a missing row without a fallback, so
            ' strRet_ExceptionString is what tells an error apart.
            Return Nothing
        Finally
            CloseCnnIfOpenedBefore(CnnOpenRet)
        End Try
    End Function
    Public Function LookupValueSqlSrvOnColVal(ByVal strFldNameOrExpr As String, _
                            ByVal strTblQryName As String, _
                            ByVal strCritColName As String, _
                            ByVal objCritColValue As Object, _
                            Optional ByVal strOrderBy As String = "", _
                            Optional ByVal objRetIfRecNotExists As Object = Nothing, _
                            Optional ByRef strRet_ExceptionString As String = "", _
                            Optional ByVal blnShowSqlInExceptionString As Boolean = False, _
                            Optional ByVal blnReThrowEx As Boolean = False) As Object
        Dim CnnOpenRet As CnnOpenRetEnum
        Dim obj As Object = DBNull.Value
        Dim strSQL As String = ""
        Try
            ' Same flow as LookupValueSqlSrv, but the condition is always equality on one column
            ' with the value passed as a parameter.
            strSQL = "SELECT " & strFldNameOrExpr & _
                " FROM " & strTblQryName & _
                " WHERE " & strCritColName & "=@CritColValue"
            If Not String.IsNullOrEmpty(strOrderBy) Then strSQL &= " ORDER BY " & strOrderBy
            Dim cmd As System.Data.SqlClient.SqlCommand

            cmd = CType(_Cnn.CreateCommand, System.Data.SqlClient.SqlCommand)
            With cmd
                .CommandTimeout = _CmdTimeOut
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Parameters.AddWithValue("@CritColValue", objCritColValue)
                CnnOpenRet = OpenCnn()
                obj = .ExecuteScalar
                If obj Is Nothing AndAlso (objRetIfRecNotExists IsNot Nothing) Then
                    obj = objRetIfRecNotExists
                End If
                Return obj
            End With
        Catch ex As Exception
            strRet_ExceptionString = ex.ToString
            If blnShowSqlInExceptionString Then strRet_ExceptionString &= vbCrLf & strSQL
            If blnReThrowEx Then Throw
            Return Nothing
        Finally
            CloseCnnIfOpenedBefore(CnnOpenRet)
        End Try
    End Function

    Public Function GetRecAsCOMDict(ByVal SQL As String, _
        Optional ByRef strRet_ExceptionString As String = "", _
        Optional ByVal blnShowSqlInExceptionString As Boolean = False, _
        Optional ByVal blnReThrowEx As Boolean = False) As clsCOMDictionary
        Dim CnnOpenRet As CnnOpenRetEnum
        Dim dictRet As New clsCOMDictionary
        Try

            Dim cmd As System.Data.SqlClient.SqlCommand

            cmd = CType(_Cnn.CreateCommand, System.Data.SqlClient.SqlCommand)
            With cmd
                .CommandTimeout = _CmdTimeOut
                .CommandType = CommandType.Text
                .CommandText = SQL
                CnnOpenRet = OpenCnn()
                Dim dt As New DataTable
                ' The whole result set is loaded, yet only its first row is read.
                dt.Load(cmd.ExecuteReader)
                ' No rows gives an empty dictionary, while an error gives Nothing, so callers can
                ' tell the two apart.
                If dt.Rows.Count > 0 Then
                    Dim row As DataRow = dt.Rows(0)
                    For Each col As DataColumn In dt.Columns
                        ' Every column of the first row becomes an entry keyed by column name;
                        ' database NULLs are stored as DBNull.Value.
                        dictRet.AddStringObjEntry(col.ColumnName, row.Item(col.ColumnName), False)
                    Next
                End If
                Return dictRet
            End With
        Catch ex As Exception
            strRet_ExceptionString = ex.ToString
            If blnShowSqlInExceptionString Then strRet_ExceptionString &= vbCrLf & SQL
            If blnReThrowEx Then Throw
            Return Nothing
        Finally
            CloseCnnIfOpenedBefore(CnnOpenRet)
        End Try
    End Function

#End Region

#Region "Sql Srv: Status-Query-Functions"
    Public Function CountRecSqlSrv(ByVal strTblName As String, _
                            Optional ByVal strCrit As String = "", _
                            Optional ByVal strDistinctExpression As String = "") As Integer
        Dim strSQL As String = ""
        Try
            If String.IsNullOrEmpty(strDistinctExpression) Then
                strSQL = "SELECT COUNT(*) FROM " & strTblName
            Else
                ' With a distinct expression, ("Orders","Status=1","CustomerID") builds SELECT
                ' COUNT(DISTINCT CustomerID) FROM Orders WHERE Status=1.
                strSQL = "SELECT COUNT(DISTINCT " & strDistinctExpression & ") FROM " & strTblName
            End If
            If Not String.IsNullOrEmpty(strCrit) Then strSQL &= " WHERE " & strCrit
            Dim cmd As System.Data.SqlClient.SqlCommand

            cmd = CType(_Cnn.CreateCommand, System.Data.SqlClient.SqlCommand)
            With cmd
                .CommandTimeout = _CmdTimeOut
                .CommandText = strSQL
                ' The inner Try/Finally restores the connection state; the outer Catch displays
                ' the error and returns -1, which a count can never be.
                Dim CnnOpenRet As CnnOpenRetEnum = OpenCnn()
                Dim intRet As Integer
                Try
                    intRet = CInt(.ExecuteScalar)
                Finally
                    CloseCnnIfOpenedBefore(CnnOpenRet)
                End Try
                Return intRet
            End With
        Catch ex As Exception
            DisplayError(ex, "", ExHandlingModeEnum.Display, OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return (-1)
        End Try
    End Function
    Public Function RecordExistsSqlSrv(ByVal strTblNameOrSelect As String, _
                            Optional ByVal strCrit As String = "") As Boolean
        Dim strSQL As String = ""

        ' Input that IsSelectStatement does not accept as a select statement is taken as a table
        ' or view name and wrapped in SELECT * FROM.
        If Not IsSelectStatement(strTblNameOrSelect) Then
            strTblNameOrSelect = "SELECT * FROM " & strTblNameOrSelect
        End If

        ' ("Customers","ID=5") yields IF EXISTS(SELECT * FROM Customers WHERE ID=5) SELECT 1 ELSE
        ' SELECT 0, so the server returns a single 0 or 1.
        strSQL = "IF EXISTS(" & strTblNameOrSelect
        If Not String.IsNullOrEmpty(strCrit) Then strSQL &= " WHERE " & strCrit
        strSQL &= ")" & vbCrLf
        strSQL &= "SELECT 1" & vbCrLf & _
                "                ELSE" & vbCrLf & _
                "                SELECT 0"
        Dim cmd As System.Data.SqlClient.SqlCommand

        cmd = CType(_Cnn.CreateCommand, System.Data.SqlClient.SqlCommand)
        With cmd
            .CommandTimeout = _CmdTimeOut
            .CommandText = strSQL
            Dim CnnOpenRet As CnnOpenRetEnum = OpenCnn()
            ' There is no Catch in this function, so errors go straight to the caller.
            Try
                ' True only when the scalar equals 1; the returned Object is compared with late
                ' binding.
                RecordExistsSqlSrv = (.ExecuteScalar = 1)
            Finally
                CloseCnnIfOpenedBefore(CnnOpenRet)
            End Try
        End With
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Values mirror System.Data.ConnectionState so a direct cast maps them; Unknown is added for
    ''' the case where no connection exists.
    ''' </summary>
    Public Enum CnnStateEnum As Integer
        Closed = 0
        Open = 1
        Connecting = 2
        Executing = 4
        Fetching = 8
        Broken = 16
        Unknown = -1
    End Enum

End Class
