Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Smo
Imports TeldaRix

Namespace Global.IXLAROSqlSrvMgmt

    ''' <summary>
    ''' Management of a SQL Server instance and its databases, logins and users. Each member does
    ''' its work with T-SQL over the SqlConnection it is given; a connection that was closed is
    ''' opened for the call and closed again.
    ''' </summary>
    Public Class clsSqlSrvMgmt

        ''' <summary>
        ''' The values of sys.databases.recovery_model; 0 stands for "not read".
        ''' </summary>
        Public Enum DataBaseRecoveryModelEnum As Integer
            Full = 1
            BulkLogged = 2
            Simple = 3
        End Enum

        Public Enum SqlSrvAuthMethod As Integer
            SqlSrvLoginOnly = 1
            WindowsLoginOnly = 2
        End Enum

        Public Const Collatation_Latin1_General_CI_AS As String = "Latin1_General_CI_AS"

        ''' <summary>
        ''' Emptying or dropping a database only runs with this key.
        ''' </summary>
        Private Const conSecurityKey As String = "IknowWhatIdo"

#Region "Helpers"

        ''' <summary>
        ''' Brackets a name for T-SQL and doubles each closing bracket inside it, so the name cannot
        ''' end the brackets early: "a]b" becomes "[a]]b]". Used wherever a name has to be built
        ''' into the SQL text because T-SQL takes no parameter there.
        ''' </summary>
        Private Shared Function QuoteName(strName As String) As String
            Return "[" & strName.Replace("]", "]]") & "]"
        End Function

        ''' <summary>
        ''' Builds a Unicode string literal and doubles each single quote: "O'Neil" becomes
        ''' "N'O''Neil'". Used for passwords and file names that must be literals in the statement.
        ''' </summary>
        Private Shared Function QuoteText(strText As String) As String
            Return "N'" & strText.Replace("'", "''") & "'"
        End Function

        ''' <summary>
        ''' A name the caller already gives in brackets (e.g. "[master]") is taken as it is.
        ''' </summary>
        Private Shared Function QuoteNameIfNeeded(strName As String) As String
            ' Only the first character is checked, so "master" becomes "[master]" while "[master]"
            ' stays as it is.
            If strName.StartsWith("[") Then Return strName
            Return QuoteName(strName)
        End Function

        Private Shared Function CreateCommand(cnn As SqlConnection, strSql As String, ParamArray arrNameValue() As Object) As SqlCommand
            Dim cmd As SqlCommand = cnn.CreateCommand
            cmd.CommandText = strSql
            ' A CommandTimeout of 0 lets ADO.NET wait without limit, which long statements such as
            ' RESTORE or CREATE DATABASE may need; ClearDatabase sets its own timeout on the
            ' DELETE commands.
            cmd.CommandTimeout = 0
            For i As Integer = 0 To arrNameValue.Length - 2 Step 2
                ' AddWithValue takes the .NET type of the value for the parameter's SQL type, so a
                ' String goes as nvarchar.
                cmd.Parameters.AddWithValue(CStr(arrNameValue(i)), arrNameValue(i + 1))
            Next
            Return cmd
        End Function

        Private Shared Function ExecuteNonQuery(cnn As SqlConnection, strSql As String, ParamArray arrNameValue() As Object) As Integer
            ' The return value of OpenCnn tells CloseCnnIfOpenedBefore in the Finally block
            ' whether the connection was opened here. A connection the caller passed open stays
            ' open, which is what lets the public methods open once, switch the database and then
            ' call these helpers several times in the same session.
            Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum = clsDataSQLTools.OpenCnn(cnn)
            Try
                Using cmd As SqlCommand = CreateCommand(cnn, strSql, arrNameValue)
                    ' The Return inside Using and Try still disposes the command first and then
                    ' runs the Finally block, so the connection is closed again after the result
                    ' is taken.
                    Return cmd.ExecuteNonQuery
                End Using
            Finally
                clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
        End Function

        ''' <summary>
        ''' Same opening and closing as ExecuteNonQuery. Returns the first column of the first row,
        ''' Nothing when there is no row, and DBNull.Value when that cell is NULL; callers test for
        ''' both.
        ''' </summary>
        Private Shared Function ExecuteScalar(cnn As SqlConnection, strSql As String, ParamArray arrNameValue() As Object) As Object
            Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum = clsDataSQLTools.OpenCnn(cnn)
            Try
                Using cmd As SqlCommand = CreateCommand(cnn, strSql, arrNameValue)
                    Return cmd.ExecuteScalar
                End Using
            Finally
                clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
        End Function

        ''' <summary>
        ''' Same opening and closing as ExecuteNonQuery. DataTable.Load reads all rows before the
        ''' reader and the connection are closed, so the table stays usable afterwards.
        ''' </summary>
        Private Shared Function GetDataTable(cnn As SqlConnection, strSql As String, ParamArray arrNameValue() As Object) As DataTable
            Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum = clsDataSQLTools.OpenCnn(cnn)
            Try
                Dim dt As New DataTable
                Using cmd As SqlCommand = CreateCommand(cnn, strSql, arrNameValue)
                    Using rdr As SqlDataReader = cmd.ExecuteReader
                        dt.Load(rdr)
                    End Using
                End Using
                Return dt
            Finally
                clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
        End Function

        ''' <summary>
        ''' Switches an open connection to the database, when one is named and it is not the current
        ''' one.
        ''' </summary>
        Private Shared Sub UseDatabase(cnn As SqlConnection, strDBName As String)
            ' The name is compared without regard to case, so "Master" against "master" does not
            ' switch. ChangeDatabase needs an open connection, which is why each caller opens the
            ' connection before calling this. A connection the caller passed open stays in that
            ' database after the public method returns.
            If Not String.IsNullOrEmpty(strDBName) AndAlso Not String.Equals(cnn.Database, strDBName, StringComparison.OrdinalIgnoreCase) Then
                ' ChangeDatabase is the same as a USE on this session. Later commands on cnn run
                ' in that database only while this session stays open.
                cnn.ChangeDatabase(strDBName)
            End If
        End Sub

        Private Shared Function GetUserTables(cnn As SqlConnection, strSchemaName As String) As DataTable
            ' Only base tables of the current database are listed, so views are left out. Rows
            ' come sorted by table name.
            Dim strSql As String = "SELECT TABLE_SCHEMA, TABLE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_TYPE='BASE TABLE'"
            If Not String.IsNullOrEmpty(strSchemaName) Then
                ' The schema filter is passed as a parameter. Without a schema, tables of all
                ' schemas are returned.
                Return GetDataTable(cnn, strSql & " AND TABLE_SCHEMA=@Schema ORDER BY TABLE_NAME", "@Schema", strSchemaName)
            End If
            Return GetDataTable(cnn, strSql & " ORDER BY TABLE_NAME")
        End Function

        Private Shared Sub ShowTable(dt As DataTable, strInfoText As String)
            ' frmDataViewer gets the table as its data source and the info text as caption and
            ' label.
            Dim frm As New frmDataViewer
            frm.Text = strInfoText
            frm.lblInfoText.Text = strInfoText
            frm.SetDataGridDataSource(dt, clsEnums.ShowFormMode.show)
        End Sub

        ''' <summary>
        ''' Example: server "SRV1" with a trusted login and "master" gives
        ''' "Server=SRV1;Trusted_Connection=True;Database=master;".
        ''' </summary>
        Private Shared Function BuildConnectionString(strSrvName As String, objLogIn As clsLogIn, strDBName As String) As String
            Dim strCnn As String = "Server=" & strSrvName & ";"
            If objLogIn.TrustedConnection Then
                strCnn &= "Trusted_Connection=True;"
            Else
                ' SqlConnectionStringBuilder quotes user name and password when needed, so a ";"
                ' or "=" in the password does not split the connection string. Its text holds User
                ' ID and Password only, and the ";" after it separates Database.
                strCnn &= (New SqlConnectionStringBuilder With {.UserID = objLogIn.UsrName, .Password = objLogIn.PWD}).ConnectionString & ";"
            End If
            Return strCnn & "Database=" & strDBName & ";"
        End Function

        Private Shared Function LoginExists(cnn As SqlConnection, strLoginName As String) As Boolean
            ' sys.server_principals holds every server principal, so a name is found whatever its
            ' type.
            Return CInt(ExecuteScalar(cnn, "SELECT COUNT(*) FROM sys.server_principals WHERE name=@Login", "@Login", strLoginName)) > 0
        End Function

        ''' <summary>
        ''' Makes the login the owner of the database, when the login exists.
        ''' </summary>
        Private Shared Sub SetDatabaseOwner(cnn As SqlConnection, strDBName As String, strDBOwner As String)
            ' Without an owner name, or when no login of that name exists, nothing is changed and
            ' no error is raised. The database then keeps the owner the server gave it.
            If String.IsNullOrEmpty(strDBOwner) OrElse Not LoginExists(cnn, strDBOwner) Then Return
            ExecuteNonQuery(cnn, "ALTER AUTHORIZATION ON DATABASE::" & QuoteName(strDBName) & " TO " & QuoteName(strDBOwner))
        End Sub

#End Region

#Region "Server"

        ''' <summary>
        ''' Compares the server's machine name with this computer's (or the given) name. When they
        ''' differ, strErrMsg tells both.
        ''' </summary>
        Public Function IsThisMaschineTheSqlSrvHost(cnn As SqlConnection, Optional strLocalMachineName As String = "",
                                                    Optional blnShowMsg As Boolean = False, Optional ByRef strErrMsg As String = "") As Boolean
            ' An empty name means the name of the computer running this code.
            If String.IsNullOrEmpty(strLocalMachineName) Then strLocalMachineName = Environment.MachineName
            ' SERVERPROPERTY('MachineName') gives the name of the computer the instance runs on.
            ' Convert.ToString turns a NULL result into "", which then never equals a computer
            ' name.
            Dim strSrvMachineName As String = Convert.ToString(ExecuteScalar(cnn, "SELECT SERVERPROPERTY('MachineName')"))
            ' The names are compared without regard to case. On a match strErrMsg is left as it
            ' was.
            If String.Equals(strSrvMachineName, strLocalMachineName, StringComparison.OrdinalIgnoreCase) Then Return True
            strErrMsg = "SQL-Server-Computer: " & strSrvMachineName & vbCrLf & "Dieser Computer: " & strLocalMachineName
            If blnShowMsg Then MsgBox(strErrMsg)
            Return False
        End Function

        ''' <summary>
        ''' Starts the newest SQL Server Configuration Manager snap-in of this computer.
        ''' </summary>
        Public Function OpenSqlSrvConfigMgr() As Boolean
            ' Both system folders are searched because the snap-in files can lie in either one. A
            ' folder that does not exist is skipped.
            Dim lstMsc As New List(Of String)
            For Each strDir As String In {Environment.GetFolderPath(Environment.SpecialFolder.SystemX86), Environment.GetFolderPath(Environment.SpecialFolder.System)}
                If Not String.IsNullOrEmpty(strDir) AndAlso Directory.Exists(strDir) Then lstMsc.AddRange(Directory.GetFiles(strDir, "SQLServerManager*.msc"))
            Next
            If lstMsc.Count = 0 Then
                MsgBox("Der SQL-Server Configuration Manager (SQLServerManager*.msc) wurde auf diesem Computer nicht gefunden.")
                Return False
            End If
            ' The list is sorted by full path, and the last entry is the one started.
            lstMsc.Sort()
            ' The path is put in quotes so that mmc.exe reads a path with spaces as a single
            ' argument.
            Process.Start("mmc.exe", """" & lstMsc(lstMsc.Count - 1) & """")
            Return True
        End Function

        ''' <summary>
        ''' Creates an SMO server object on a new connection to the server with the login's
        ''' credentials, and connects it when asked.
        ''' </summary>
        Public Function CreateSmoServerObj(ByRef smoServer As Server, strSrvName As String, objLogIn As clsLogIn, Optional blnConnect As Boolean = True) As Boolean
            ' The SMO server gets its own new connection, always to master, built from the login.
            ' Nothing is shared with a SqlConnection the caller already holds.
            Try
                smoServer = New Server(New ServerConnection(New SqlConnection(BuildConnectionString(strSrvName, objLogIn, "master"))))
                ' When Connect fails, smoServer is already assigned but has no connection. The
                ' error is shown and False is returned.
                If blnConnect Then smoServer.ConnectionContext.Connect()
                Return True
            Catch ex As Exception
                clsErrHandler.DisplayError(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The login (or, without one, the connection's login) is a member of the server role.
        ''' </summary>
        Public Function LoginIsServerRoleMember(cnn As SqlConnection, strRoleName As String, Optional strLoginName As String = "") As Boolean
            ' Without a login name, the one-argument IS_SRVROLEMEMBER checks the login of cnn's
            ' own session.
            Dim objRet As Object
            If String.IsNullOrEmpty(strLoginName) Then
                objRet = ExecuteScalar(cnn, "SELECT IS_SRVROLEMEMBER(@Role)", "@Role", strRoleName)
            Else
                objRet = ExecuteScalar(cnn, "SELECT IS_SRVROLEMEMBER(@Role, @Login)", "@Role", strRoleName, "@Login", strLoginName)
            End If
            ' IS_SRVROLEMEMBER returns 1, 0, or NULL for an unknown role or login. NULL comes back
            ' as DBNull and counts as False, like 0.
            Return Not IsDBNull(objRet) AndAlso objRet IsNot Nothing AndAlso CInt(objRet) = 1
        End Function

        Public Function AddLoginToServerRole(cnn As SqlConnection, strLoginName As String, strRoleName As String, Optional blnShowErrMsg As Boolean = True) As Boolean
            Try
                ' Role and login names cannot be parameters in ALTER SERVER ROLE, so both are
                ' bracketed into the text.
                ExecuteNonQuery(cnn, "ALTER SERVER ROLE " & QuoteName(strRoleName) & " ADD MEMBER " & QuoteName(strLoginName))
                Return True
            Catch ex As Exception
                If blnShowErrMsg Then clsErrHandler.DisplayError(ex)
                Return False
            End Try
        End Function

#End Region

#Region "Logins and users"

        ''' <summary>
        ''' Creates a login with SQL Server authentication (with password) or for a Windows user or
        ''' group. A login that exists already is left as it is.
        ''' </summary>
        Public Function CreateLogin(cnn As SqlConnection, AuthMethod As SqlSrvAuthMethod, strLoginName As String, strPwd As String,
                                    Optional strDefaultDB As String = "[master]", Optional strDefaultLanguage As String = "",
                                    Optional blnCheckExpiration As Boolean = False, Optional blnCheckPolicy As Boolean = False,
                                    Optional blnMustChange As Boolean = False) As ThreeStateReturnEnum
            ' Checking first keeps an existing login untouched. That case returns
            ' FailurButPermissionExists, a failure to create is NoActionOrFailure, and a new login
            ' is YES.
            Try
                If LoginExists(cnn, strLoginName) Then Return ThreeStateReturnEnum.FailurButPermissionExists

                ' Example: strDefaultDB "" gives "DEFAULT_DATABASE=[master]", and "Sales" gives
                ' "DEFAULT_DATABASE=[Sales]".
                Dim strOptions As String = "DEFAULT_DATABASE=" & QuoteNameIfNeeded(If(String.IsNullOrEmpty(strDefaultDB), "master", strDefaultDB))
                If Not String.IsNullOrEmpty(strDefaultLanguage) Then strOptions &= ", DEFAULT_LANGUAGE=" & QuoteNameIfNeeded(strDefaultLanguage)

                Dim strSql As String
                If AuthMethod = SqlSrvAuthMethod.WindowsLoginOnly Then
                    strSql = "CREATE LOGIN " & QuoteName(strLoginName) & " FROM WINDOWS WITH " & strOptions
                Else
                    ' MUST_CHANGE has to follow the password directly in T-SQL. The server only
                    ' accepts it when CHECK_EXPIRATION and CHECK_POLICY are both ON; otherwise the
                    ' CREATE fails and NoActionOrFailure is returned.
                    strSql = "CREATE LOGIN " & QuoteName(strLoginName) & " WITH PASSWORD=" & QuoteText(strPwd) & If(blnMustChange, " MUST_CHANGE", "") & ", " & strOptions &
                             ", CHECK_EXPIRATION=" & If(blnCheckExpiration, "ON", "OFF") & ", CHECK_POLICY=" & If(blnCheckPolicy, "ON", "OFF")
                End If
                ExecuteNonQuery(cnn, strSql)
                Return ThreeStateReturnEnum.YES
            Catch ex As Exception
                clsErrHandler.DisplayError(ex)
                Return ThreeStateReturnEnum.NoActionOrFailure
            End Try
        End Function

        ''' <summary>
        ''' Creates the database user for a login in the database.
        ''' </summary>
        Public Function CreateDataBaseUser(cnn As SqlConnection, strDBName As String, strUserName As String, strLoginName As String,
                                           Optional strDefaultSchema As String = "dbo") As Boolean
            ' The connection is opened here so that the database switch and the CREATE USER run in
            ' one session. ExecuteNonQuery then finds it open and does not close it.
            Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum = clsDataSQLTools.OpenCnn(cnn)
            Try
                UseDatabase(cnn, strDBName)
                ExecuteNonQuery(cnn, "CREATE USER " & QuoteName(strUserName) & " FOR LOGIN " & QuoteName(strLoginName) & " WITH DEFAULT_SCHEMA=" & QuoteName(strDefaultSchema))
                Return True
            Catch ex As Exception
                ' A failure, e.g. a user that exists already, is only written to the debug output.
                ' The caller sees False.
                Debug.Print(ex.Message)
                Return False
            Finally
                clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
        End Function

        ''' <summary>
        ''' Grants the chosen permissions on the schema to the database user.
        ''' </summary>
        Public Function GrantDataBaseSchemaPermission(cnn As SqlConnection, strDBName As String, strSchemaName As String, strUserName As String,
                                                      blnSelect As Boolean, blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean,
                                                      blnExecute As Boolean, blnReferences As Boolean) As Boolean
            ' The flags become a list. Example: blnSelect and blnExecute give "GRANT SELECT,
            ' EXECUTE ON SCHEMA::[dbo] TO [user]".
            Dim lstPerm As New List(Of String)
            If blnSelect Then lstPerm.Add("SELECT")
            If blnInsert Then lstPerm.Add("INSERT")
            If blnUpdate Then lstPerm.Add("UPDATE")
            If blnDelete Then lstPerm.Add("DELETE")
            If blnExecute Then lstPerm.Add("EXECUTE")
            If blnReferences Then lstPerm.Add("REFERENCES")
            ' With no flag set nothing is sent to the server and True is returned.
            If lstPerm.Count = 0 Then Return True

            ' Opened before UseDatabase for the same reason as in CreateDataBaseUser.
            Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum = clsDataSQLTools.OpenCnn(cnn)
            Try
                UseDatabase(cnn, strDBName)
                ExecuteNonQuery(cnn, "GRANT " & String.Join(", ", lstPerm) & " ON SCHEMA::" & QuoteName(strSchemaName) & " TO " & QuoteName(strUserName))
                Return True
            Catch ex As Exception
                Debug.Print(ex.Message)
                Return False
            Finally
                clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
        End Function

        ''' <summary>
        ''' The server's logins (SQL Server logins, Windows users and groups).
        ''' </summary>
        Public Function GetLoginList(cnn As SqlConnection) As DataTable
            ' Type S is a SQL Server login, U a Windows user and G a Windows group. Server roles
            ' and certificate logins are left out.
            Return GetDataTable(cnn, "SELECT name, type_desc, is_disabled, create_date, default_database_name FROM sys.server_principals WHERE type IN ('S','U','G') ORDER BY name")
        End Function

#End Region

#Region "Databases"

        Public Function DatabaseExists(cnn As SqlConnection, strDBName As String) As Boolean
            ' The name goes as a parameter. Whether case matters follows the server's collation.
            Return CInt(ExecuteScalar(cnn, "SELECT COUNT(*) FROM sys.databases WHERE name=@DBName", "@DBName", strDBName)) > 0
        End Function

        ''' <summary>
        ''' Creates the database, in the server's default folder or with its files in
        ''' strDBFileLocation (a folder on the server computer), with the collation given. An
        ''' existing database is dropped first when blnDropIfExists is set, else nothing is created
        ''' and False returned. The owner login, when it exists, becomes the database owner.
        ''' </summary>
        Public Function CreateDataBase(cnn As SqlConnection, strDBName As String, blnDropIfExists As Boolean, strDBOwner As String,
                                       Optional strDBFileLocation As String = "", Optional strLogFileLocation As String = "",
                                       Optional strCollation As String = "") As Boolean
            Try
                ' An existing database is dropped through DropDataBase with the class's own key.
                ' When the drop fails, e.g. because the database is in use, that method shows the
                ' error and nothing is created.
                If DatabaseExists(cnn, strDBName) Then
                    If Not blnDropIfExists Then Return False
                    If Not DropDataBase(cnn, strDBName, conSecurityKey) Then Return False
                End If

                Dim strSql As String = "CREATE DATABASE " & QuoteName(strDBName)
                If Not String.IsNullOrEmpty(strDBFileLocation) Then
                    ' Without a log folder the log file goes into the data folder.
                    If String.IsNullOrEmpty(strLogFileLocation) Then strLogFileLocation = strDBFileLocation
                    ' Both files are named after the database. Example: "Sales" in "D:\Data\"
                    ' gives "D:\Data\Sales.mdf" and "D:\Data\Sales_log.ldf"; TrimEnd keeps a
                    ' trailing backslash from doubling. The folders are paths on the server
                    ' computer.
                    strSql &= " ON (NAME=" & QuoteName(strDBName) & ", FILENAME=" & QuoteText(strDBFileLocation.TrimEnd("\"c) & "\" & strDBName & ".mdf") & ")" &
                              " LOG ON (NAME=" & QuoteName(strDBName & "_log") & ", FILENAME=" & QuoteText(strLogFileLocation.TrimEnd("\"c) & "\" & strDBName & "_log.ldf") & ")"
                End If
                ' The collation name is added as given, e.g. Collatation_Latin1_General_CI_AS.
                ' Without one the server's default collation applies.
                If Not String.IsNullOrEmpty(strCollation) Then strSql &= " COLLATE " & strCollation
                ExecuteNonQuery(cnn, strSql)

                ' The owner is set only after the CREATE has worked, and on the same connection.
                SetDatabaseOwner(cnn, strDBName, strDBOwner)
                Return True
            Catch ex As Exception
                clsErrHandler.DisplayError(ex)
                Return False
            End Try
        End Function

        Public Function DropDataBase(cnn As SqlConnection, strDBName As String, strSecurityKey As String) As Boolean
            ' Any other key gives False at once, without contacting the server and without a
            ' message.
            If strSecurityKey <> conSecurityKey Then Return False
            Try
                ' DROP DATABASE fails while other sessions use the database. The error is then
                ' shown and False returned.
                ExecuteNonQuery(cnn, "DROP DATABASE " & QuoteName(strDBName))
                Return True
            Catch ex As Exception
                clsErrHandler.DisplayError(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Restores the database from a backup file that lies on the server computer, replacing an
        ''' existing one when asked; the files are moved when their logical and new names are given.
        ''' The owner login, when it exists, becomes the database owner.
        ''' </summary>
        Public Function RestoreDatabase(strSrvName As String, objLogIn As clsLogIn, strDBName As String, strBakFileFullPath As String,
                                        Optional strDBFileLocation As String = "", Optional blnReplace As Boolean = True, Optional blnRecovery As Boolean = True,
                                        Optional strDataLogicalName As String = "", Optional strLogLogicalName As String = "",
                                        Optional strDataFileFullPath As String = "", Optional strLogFileFullPath As String = "",
                                        Optional strDBOwner As String = "") As Boolean
            Try
                ' The restore runs on a new connection to master, never on one already in the
                ' target database, so this session does not hold the database that is being
                ' replaced. Using closes the connection at the end.
                Using cnn As New SqlConnection(BuildConnectionString(strSrvName, objLogIn, "master"))
                    ' The backup path goes as a parameter; RESTORE takes variables for DISK and
                    ' for the MOVE names.
                    Dim lstParam As New List(Of Object) From {"@BakFile", strBakFileFullPath}
                    ' Example: with replacing and recovery the statement is "RESTORE DATABASE
                    ' [Sales] FROM DISK=@BakFile WITH REPLACE, RECOVERY". NORECOVERY leaves the
                    ' database restoring, ready for further log restores.
                    Dim strSql As String = "RESTORE DATABASE " & QuoteName(strDBName) & " FROM DISK=@BakFile WITH " & If(blnReplace, "REPLACE, ", "") & If(blnRecovery, "RECOVERY", "NORECOVERY")
                    ' A MOVE is added only when both the logical name and the new path are given.
                    ' Otherwise the files go back to the paths stored in the backup.
                    If Not String.IsNullOrEmpty(strDataLogicalName) AndAlso Not String.IsNullOrEmpty(strDataFileFullPath) Then
                        strSql &= ", MOVE @DataLogicalName TO @DataFile"
                        lstParam.AddRange({"@DataLogicalName", strDataLogicalName, "@DataFile", strDataFileFullPath})
                    End If
                    If Not String.IsNullOrEmpty(strLogLogicalName) AndAlso Not String.IsNullOrEmpty(strLogFileFullPath) Then
                        strSql &= ", MOVE @LogLogicalName TO @LogFile"
                        lstParam.AddRange({"@LogLogicalName", strLogLogicalName, "@LogFile", strLogFileFullPath})
                    End If
                    ExecuteNonQuery(cnn, strSql, lstParam.ToArray)
                    ' Runs on the same connection after the restore.
                    SetDatabaseOwner(cnn, strDBName, strDBOwner)
                End Using
                Return True
            Catch ex As Exception
                clsErrHandler.DisplayError(ex)
                Return False
            End Try
        End Function

        Public Function GetDatabaseRecoveryModel(cnn As SqlConnection, strDBName As String) As DataBaseRecoveryModelEnum
            ' A database that does not exist gives no row, so ExecuteScalar returns Nothing.
            Dim objRet As Object = ExecuteScalar(cnn, "SELECT recovery_model FROM sys.databases WHERE name=@DBName", "@DBName", strDBName)
            ' Nothing or NULL becomes 0, which no enum member has. Callers read 0 as "not read".
            If objRet Is Nothing OrElse IsDBNull(objRet) Then Return CType(0, DataBaseRecoveryModelEnum)
            Return CType(CInt(objRet), DataBaseRecoveryModelEnum)
        End Function

        Public Function SetDataBaseRecoveryModel(cnn As SqlConnection, strDBName As String, RecoveryModel As DataBaseRecoveryModelEnum) As Boolean
            Dim strModel As String
            ' Only the three enum members map to T-SQL. Any other value, 0 included, returns False
            ' without calling the server.
            Select Case RecoveryModel
                Case DataBaseRecoveryModelEnum.Full : strModel = "FULL"
                Case DataBaseRecoveryModelEnum.BulkLogged : strModel = "BULK_LOGGED"
                Case DataBaseRecoveryModelEnum.Simple : strModel = "SIMPLE"
                Case Else : Return False
            End Select
            Try
                ExecuteNonQuery(cnn, "ALTER DATABASE " & QuoteName(strDBName) & " SET RECOVERY " & strModel)
                Return True
            Catch ex As Exception
                clsErrHandler.DisplayError(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Runs a T-SQL script whose batches are separated by GO lines. On an error the message is
        ''' shown and False returned, or, with blnShowErrMsg False, the error goes to the caller.
        ''' </summary>
        Public Function ExecuteSQLScript(cnn As SqlConnection, strScript As String, Optional blnShowErrMsg As Boolean = True) As Boolean
            Try
                ' A batch ends at a line that holds only GO, in any case, with optional spaces or
                ' tabs and an optional ";". The optional \r handles CRLF text, because $ in
                ' Multiline mode matches before the \n only. Example: "CREATE TABLE t(a
                ' int)\r\nGO\r\nINSERT t VALUES(1)" gives two batches. "GO 5" or "GOTO" do not
                ' split.
                For Each strBatch As String In Regex.Split(strScript, "^[ \t]*GO[ \t]*;?[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    ' Empty batches, e.g. text after a final GO, are skipped. All batches run one
                    ' after another on cnn, and the first error stops the rest.
                    If strBatch.Trim.Length > 0 Then ExecuteNonQuery(cnn, strBatch.Trim)
                Next
                Return True
            Catch ex As Exception
                ' A bare Throw passes the exception on with its stack trace unchanged.
                If Not blnShowErrMsg Then Throw
                clsErrHandler.DisplayError(ex)
                Return False
            End Try
        End Function

#End Region

#Region "Tables, keys, identities"

        ''' <summary>
        ''' The primary key's column names of the table, in key order, joined by ";" ("" when the
        ''' table has none).
        ''' </summary>
        Public Function GetTablePrimKeyColName(cnn As SqlConnection, strTableName As String, Optional strSchemaName As String = "dbo") As String
            ' sp_pkeys looks in the database cnn is in at that moment. This method does not switch
            ' databases.
            Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum = clsDataSQLTools.OpenCnn(cnn)
            Try
                Dim dt As New DataTable
                Using cmd As SqlCommand = cnn.CreateCommand
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandText = "sp_pkeys"
                    cmd.Parameters.AddWithValue("@table_name", strTableName)
                    ' An empty schema name is taken as dbo.
                    cmd.Parameters.AddWithValue("@table_owner", If(String.IsNullOrEmpty(strSchemaName), "dbo", strSchemaName))
                    Using rdr As SqlDataReader = cmd.ExecuteReader
                        dt.Load(rdr)
                    End Using
                End Using
                Dim lstCols As New List(Of String)
                ' Sorting by KEY_SEQ gives the key's column order. Example: a key on (OrderID,
                ' LineNo) returns "OrderID;LineNo".
                For Each dr As DataRow In dt.Select("", "KEY_SEQ")
                    lstCols.Add(CStr(dr("COLUMN_NAME")))
                Next
                Return String.Join(";", lstCols)
            Finally
                clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
        End Function

        Public Function EnableIdentityInsert(cnn As SqlConnection, strTableName As String, blnOn As Boolean) As Boolean
            Try
                ' The table name is put into the statement as given, so the caller brackets it if
                ' needed. IDENTITY_INSERT belongs to the session, so it only affects inserts sent
                ' later on the same open connection.
                ExecuteNonQuery(cnn, "SET IDENTITY_INSERT " & strTableName & If(blnOn, " ON", " OFF"))
                Return True
            Catch ex As Exception
                Debug.Print(ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Deletes the rows of every table of the database but the foreign-key info table, with
        ''' the foreign keys switched off first and the identities of the emptied tables reseeded.
        ''' Each table that fails or still holds rows counts in intErrCnt and is told in strRetInfo.
        ''' </summary>
        Public Function ClearDatabase(cnn As SqlConnection, strDBName As String, strSecurityKey As String, strFKInfoTblName As String,
                                      Optional ByRef intErrCnt As Integer = 0, Optional ByRef strRetInfo As String = "",
                                      Optional intCommandTimeout As Integer = 0, Optional blnDisableForeignKeys As Boolean = True,
                                      Optional blnReseedIdentity As Boolean = True, Optional strSchemaName As String = "") As Boolean
            ' A wrong key is counted as one error and told in strRetInfo; nothing on the server is
            ' touched.
            If strSecurityKey <> conSecurityKey Then
                intErrCnt += 1
                strRetInfo &= "Die Datenbank " & strDBName & " wurde nicht geleert (Sicherheitsschlüssel fehlt)." & vbNewLine
                Return False
            End If

            ' The connection stays open through the whole method, so the database switch, the
            ' disabled keys and the deletes all run in one session.
            Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum = clsDataSQLTools.OpenCnn(cnn)
            Try
                UseDatabase(cnn, strDBName)
                Dim lstTables As New List(Of String)
                For Each dr As DataRow In GetUserTables(cnn, strSchemaName).Rows
                    ' The foreign-key info table is skipped by name in any schema. It keeps its
                    ' rows, so EnableAllForeignKeysOnDBInfoFKTable can switch the keys on again
                    ' from it afterwards.
                    If String.Equals(CStr(dr("TABLE_NAME")), strFKInfoTblName, StringComparison.OrdinalIgnoreCase) Then Continue For
                    lstTables.Add(QuoteName(CStr(dr("TABLE_SCHEMA"))) & "." & QuoteName(CStr(dr("TABLE_NAME"))))
                Next

                ' With the foreign keys switched off, the DELETEs can run in any table order.
                ' NOCHECK CONSTRAINT ALL switches off the table's CHECK constraints too, and this
                ' method does not switch anything back on. A failure in this loop is not caught
                ' per table; it ends the method through the outer Catch.
                If blnDisableForeignKeys Then
                    For Each strTbl As String In lstTables
                        ExecuteNonQuery(cnn, "ALTER TABLE " & strTbl & " NOCHECK CONSTRAINT ALL")
                    Next
                End If

                ' Each table has its own Try, so one failing table is counted and the next tables
                ' are still emptied.
                For Each strTbl As String In lstTables
                    Try
                        Using cmd As SqlCommand = CreateCommand(cnn, "DELETE FROM " & strTbl)
                            ' Replaces the unlimited timeout set by CreateCommand with the
                            ' caller's value; the default 0 means no limit here too.
                            cmd.CommandTimeout = intCommandTimeout
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Counting after the DELETE catches a table that is not empty even without
                        ' an error.
                        Dim intLeft As Integer = CInt(ExecuteScalar(cnn, "SELECT COUNT(*) FROM " & strTbl))
                        If intLeft > 0 Then
                            intErrCnt += 1
                            strRetInfo &= strTbl & ": " & intLeft.ToString & " Datensätze verblieben." & vbNewLine
                        End If
                    Catch ex As Exception
                        intErrCnt += 1
                        strRetInfo &= strTbl & ": " & ex.Message & vbNewLine
                    End Try
                Next

                ' The reseed adds its errors to the same intErrCnt and strRetInfo.
                If blnReseedIdentity Then ReseedDatabaseEmptyTables(cnn, strDBName, 0, intErrCnt, strRetInfo)

                ' intErrCnt is ByRef and only added to. A caller that passes a count above 0
                ' therefore gets False even when every table was emptied.
                Return intErrCnt = 0
            Catch ex As Exception
                intErrCnt += 1
                strRetInfo &= ex.Message & vbNewLine
                Return False
            Finally
                clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
        End Function

        ''' <summary>
        ''' Switches on every foreign key listed in the info table (DBInfoFK: FKName, FKTblName,
        ''' FKColName, PKTblName, PKColName). With blnWithCheck the rows are checked: a key whose
        ''' table holds values without their referenced row stays off and counts as an error, with
        ''' the number of such rows in strErrInfo.
        ''' </summary>
        Public Function EnableAllForeignKeysOnDBInfoFKTable(cnn As SqlConnection, strDBName As String, blnWithCheck As Boolean,
                                                            Optional ByRef intErrCnt As Integer = 0, Optional ByRef strErrInfo As String = "",
                                                            Optional strFKInfoTblName As String = "DBInfoFK", Optional strSchemaName As String = "") As Boolean
            ' Empty arguments fall back to the table DBInfoFK and the schema dbo. All tables named
            ' in the info table are looked for in that one schema.
            If String.IsNullOrEmpty(strFKInfoTblName) Then strFKInfoTblName = "DBInfoFK"
            If String.IsNullOrEmpty(strSchemaName) Then strSchemaName = "dbo"
            Dim strSchema As String = QuoteName(strSchemaName) & "."
            Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum = clsDataSQLTools.OpenCnn(cnn)
            Try
                UseDatabase(cnn, strDBName)
                ' Each row describes one foreign key on a single column: its name, its table and
                ' column, and the table and column it refers to.
                Dim dtFK As DataTable = GetDataTable(cnn, "SELECT FKName, FKTblName, FKColName, PKTblName, PKColName FROM " & strSchema & QuoteName(strFKInfoTblName))
                For Each dr As DataRow In dtFK.Rows
                    Dim strFKName As String = CStr(dr("FKName"))
                    Dim strFKTbl As String = strSchema & QuoteName(CStr(dr("FKTblName")))
                    Dim strFKCol As String = QuoteName(CStr(dr("FKColName")))
                    Dim strPKTbl As String = strSchema & QuoteName(CStr(dr("PKTblName")))
                    Dim strPKCol As String = QuoteName(CStr(dr("PKColName")))
                    Try
                        If blnWithCheck Then
                            ' Counts rows whose key column is filled but finds no matching row in
                            ' the referenced table. Example: two orders with CustomerID 7 and no
                            ' customer 7 give 2; NULL values are not counted.
                            Dim intOrphans As Integer = CInt(ExecuteScalar(cnn, "SELECT COUNT(*) FROM " & strFKTbl & " AS f WHERE f." & strFKCol & " IS NOT NULL AND NOT EXISTS (SELECT * FROM " & strPKTbl & " AS p WHERE p." & strPKCol & "=f." & strFKCol & ")"))
                            If intOrphans > 0 Then
                                intErrCnt += 1
                                strErrInfo &= strFKName & ": " & dr("FKTblName").ToString & "." & dr("FKColName").ToString & " -> " & dr("PKTblName").ToString & "." & dr("PKColName").ToString & ": " & intOrphans.ToString & " Datensätze ohne Bezug" & vbNewLine
                                ' Such a key stays off, so WITH CHECK cannot fail on those rows
                                ' and the other keys are still handled.
                                Continue For
                            End If
                        End If
                        ' WITH CHECK tests all existing rows and makes the key trusted. WITH
                        ' NOCHECK switches it on without the test, so the server marks it not
                        ' trusted (see ShowNotTrustedForeignKeyRecords).
                        ExecuteNonQuery(cnn, "ALTER TABLE " & strFKTbl & If(blnWithCheck, " WITH CHECK", " WITH NOCHECK") & " CHECK CONSTRAINT " & QuoteName(strFKName))
                    Catch ex As Exception
                        intErrCnt += 1
                        strErrInfo &= strFKName & ": " & ex.Message & vbNewLine
                    End Try
                Next
                ' As in ClearDatabase, a count passed in above 0 makes the result False.
                Return intErrCnt = 0
            Catch ex As Exception
                intErrCnt += 1
                strErrInfo &= ex.Message & vbNewLine
                Return False
            Finally
                clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
        End Function

        ''' <summary>
        ''' Lists (and shows) the foreign keys of the database that the server does not trust,
        ''' i.e. that were switched on without checking the rows.
        ''' </summary>
        Public Function ShowNotTrustedForeignKeyRecords(cnn As SqlConnection, strDBName As String, Optional blnShow As Boolean = True) As DataTable
            Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum = clsDataSQLTools.OpenCnn(cnn)
            Try
                UseDatabase(cnn, strDBName)
                ' A switched-off key is also not trusted and is listed too; is_disabled tells
                ' these rows apart from keys switched on WITH NOCHECK.
                Dim dt As DataTable = GetDataTable(cnn, "SELECT t.name AS TableName, f.name AS FKName, f.is_disabled FROM sys.foreign_keys f INNER JOIN sys.tables t ON f.parent_object_id=t.object_id WHERE f.is_not_trusted=1 ORDER BY t.name")
                If blnShow Then ShowTable(dt, "Not Trusted Foreign Keys: " & strDBName)
                Return dt
            Finally
                clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
        End Function

        Private Shared Function GetIdentityColumnValues(cnn As SqlConnection) As DataTable
            ' Runs in the current database of cnn, so callers switch first. last_value is NULL for
            ' a table that has never had a row inserted.
            Return GetDataTable(cnn, "SELECT t.name AS TableName, ic.name AS ColumnName, ic.seed_value, ic.increment_value, ic.last_value FROM sys.identity_columns ic INNER JOIN sys.tables t ON ic.object_id=t.object_id ORDER BY t.name")
        End Function

        ''' <summary>
        ''' Lists (and shows) the identity columns of the database with seed, increment and last
        ''' value.
        ''' </summary>
        Public Function ShowIdentityColumnValues(cnn As SqlConnection, strDBName As String, Optional blnShow As Boolean = True) As DataTable
            Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum = clsDataSQLTools.OpenCnn(cnn)
            Try
                ' Opened before UseDatabase so the list is read from strDBName.
                UseDatabase(cnn, strDBName)
                Dim dt As DataTable = GetIdentityColumnValues(cnn)
                If blnShow Then ShowTable(dt, "Identity-Werte: " & strDBName)
                Return dt
            Finally
                clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
        End Function

        ''' <summary>
        ''' Reseeds the identity of every empty table (DBCC CHECKIDENT ... RESEED), so that the
        ''' numbering starts again. Returns the number of tables reseeded; failures count in
        ''' intErrCnt and are told in strRetInfo.
        ''' </summary>
        Public Function ReseedDatabaseEmptyTables(cnn As SqlConnection, strDBName As String, Optional intNewSeed As Integer = 0,
                                                  Optional ByRef intErrCnt As Integer = 0, Optional ByRef strRetInfo As String = "") As Integer
            Dim intReseeded As Integer = 0
            Dim CnnOpenRet As clsDataSQLTools.CnnOpenRetEnum = clsDataSQLTools.OpenCnn(cnn)
            Try
                UseDatabase(cnn, strDBName)
                For Each dr As DataRow In GetIdentityColumnValues(cnn).Rows
                    ' Each table is addressed in the dbo schema.
                    Dim strTbl As String = "[dbo]." & QuoteName(CStr(dr("TableName")))
                    Try
                        ' Tables with rows are skipped, because reseeding them could give values
                        ' that exist already.
                        If CInt(ExecuteScalar(cnn, "SELECT COUNT(*) FROM " & strTbl)) > 0 Then Continue For
                        ' DBCC CHECKIDENT takes the table name as a string literal. With
                        ' intNewSeed 0 and increment 1, a table that once had rows gets 1 as its
                        ' next value; a table never filled starts at its own seed.
                        ExecuteNonQuery(cnn, "DBCC CHECKIDENT (" & QuoteText(strTbl) & ", RESEED, " & intNewSeed.ToString & ")")
                        intReseeded += 1
                    Catch ex As Exception
                        intErrCnt += 1
                        strRetInfo &= strTbl & ": " & ex.Message & vbNewLine
                    End Try
                Next
            Catch ex As Exception
                intErrCnt += 1
                strRetInfo &= ex.Message & vbNewLine
            Finally
                clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
            Return intReseeded
        End Function

#End Region

    End Class

End Namespace
