Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Runtime.InteropServices

<ComClass(), ComVisible(True)>
Partial Public Class clsDataSQLTools

    ''' <summary>
    ''' The default provider factory is OleDb. A constant may refer to one declared below it.
    ''' </summary>
    Public Const conPvdrFactName_Dft As String = conPvdrFactName_OleDB
    Public Const conPvdrFactName_OleDB As String = "System.Data.OleDb"
    Public Const conPvdrFactName_SqlClient As String = "System.Data.SqlClient"
    Public Const conPvdrFactName_ODBC As String = "System.Data.Odbc"
    Public Const conPvdrFacName_Oracle As String = "System.Data.OracleClient"
    Public Const conDBColumnDftValExprDataColumnExtendedPropName As String = "DBColumnDftValExpr"
    Public Const conPrimKeyValParamName As String = "@PrimKeyFldCritVal"

    ''' <summary>
    ''' A public parameterless constructor is required for COM clients to create the class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#Region "spezielle Cnn-Funktionen (COM-Support)"

    <ComVisible(False)>
    Public Shared Function CreateCnn(intDBSysID As DBSysEnum, strServerName As String, strDBNameOrPath As String, strUsrName As String, strUsrPwd As String, Optional blnTrustedConnection As Boolean = False, Optional strProviderName As String = "$UseDft$", Optional intPort As Integer = 0) As DbConnection
        Dim ret As DbConnection
        Dim cnnStr As String

        ' An instance is needed because GetCnnObjOnDBSysID is not Shared. An unsupported DB system
        ' throws NotImplementedException here, before any connection string is built.
        ret = New clsDataSQLTools().GetCnnObjOnDBSysID(intDBSysID)
        cnnStr = ""
        ' BuildConnetionString returns "$ERROR$" on failure, and whatever it returns is assigned
        ' here as it is.
        cnnStr = BuildConnetionString(intDBSysID, strServerName, strDBNameOrPath, strUsrName, strUsrPwd, blnTrustedConnection, strProviderName, intPort)
        ret.ConnectionString = cnnStr
        Return ret
    End Function

    <ComVisible(False)>
    Public Shared Function CreateCnn(intDBSysID As DBSysEnum, cnnStr As String) As DbConnection
        Dim ret As DbConnection = New clsDataSQLTools().GetCnnObjOnDBSysID(intDBSysID)
        ret.ConnectionString = cnnStr
        Return ret
    End Function

    <ComVisible(True)>
    Public Function CreateCnnCOM(intDBSysID As DBSysEnum, strServerName As String, strDBNameOrPath As String, strUsrName As String, strUsrPwd As String, Optional blnTrustedConnection As Boolean = False, Optional strProviderName As String = "$UseDft$", Optional intPort As Integer = 0) As clsCOMcnn
        Dim ret As New clsCOMcnn
        ret.Cnn = CreateCnn(intDBSysID, strServerName, strDBNameOrPath, strUsrName, strUsrPwd, blnTrustedConnection, strProviderName, intPort)
        Return ret
    End Function

    <ComVisible(True)>
    Public Function CreateCnnCOM2(intDBSysID As DBSysEnum, cnnStr As String) As clsCOMcnn
        Dim ret As New clsCOMcnn
        ret.Cnn = CreateCnn(intDBSysID, cnnStr)
        Return ret
    End Function

    ''' <param name="Ret_PvdrFact">wird in GetCnnObjOnDBSysID gesetzt.</param>
    <ComVisible(True)>
    Public Function GetCnnObjOnDBSysID(intDBSysID As DBSysEnum, Optional ByRef Ret_PvdrFact As DbProviderFactory = Nothing) As DbConnection
        Dim ProvFactName As String = GetPvdrFactNameOnDBSysID(intDBSysID)
        ' The factory is returned ByRef so the caller can create commands and parameters from the
        ' same provider as the connection.
        ' Access takes the OleDb factory by its type: under Mono the one registered under the
        ' name cannot be loaded.
        Ret_PvdrFact = If(intDBSysID = DBSysEnum.MSAccess, OleDb.OleDbFactory.Instance, DbProviderFactories.GetFactory(ProvFactName))
        Return Ret_PvdrFact.CreateConnection
    End Function

    <ComVisible(False)>
    Public Shared Function GetPvdrFactOnDBSysID(intDBSysID As DBSysEnum) As DbProviderFactory
        Return DbProviderFactories.GetFactory(GetPvdrFactNameOnDBSysID(intDBSysID))
    End Function

    <ComVisible(False)>
    Public Shared Function GetPvdrFactOnCnn(cnn As DbConnection) As DbProviderFactory
        ' An OleDb Access connection maps to the OleDb factory by name; every other connection type is
        ' resolved from the connection object itself.
        If GetDBSystemIDFromConnectionType(cnn) = DBSysEnum.MSAccess AndAlso TypeOf cnn Is OleDbConnection Then Return DbProviderFactories.GetFactory(GetPvdrFactNameOnDBSysID(DBSysEnum.MSAccess)) Else Return DbProviderFactories.GetFactory(cnn)
    End Function

    <ComVisible(False)>
    Public Shared Function GetPvdrFactNameOnDBSysID(intDBSysID As DBSysEnum) As String
        Select Case intDBSysID
            Case DBSysEnum.MSSQLServer : Return conPvdrFactName_SqlClient
            Case DBSysEnum.MSAccess : Return conPvdrFactName_OleDB
            Case Else : Throw New NotImplementedException("das übergebene DBSystem ist nicht implementiert.")
        End Select
    End Function

    ''' <summary>
    ''' Öffnet eine Connection und gibt zurück, ob die Connection im Aufruf geöffnet werden mußte. Die Rückgabe übernimmt er Consumer, um später die Connection im selben Status zurückzusetzen wie sie davor war, siehe auch CloseCnnIfOpenedBefore-Function.
    ''' </summary>
    ''' <param name="cnn">Objekt der OleDBConnection, die geöffnet wird.</param>
    ''' <returns>gibt 1 bei Erfolg, 0 für Fehler zurück.</returns>
    <ComVisible(False)>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function OpenCnn(cnn As DbConnection) As CnnOpenRetEnum
        Try
            ' A missing connection counts as an error, so a following CloseCnnIfOpenedBefore
            ' leaves everything as it is.
            If cnn Is Nothing Then Return CnnOpenRetEnum.ErrorOccured
            ' Any state other than Open, including Broken, leads to an Open call.
            If cnn.State = ConnectionState.Open Then
                Return CnnOpenRetEnum.WasOpenYet
            Else
                cnn.Open()
                Return CnnOpenRetEnum.Opened
            End If
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return CnnOpenRetEnum.ErrorOccured
        End Try
    End Function

    ''' <summary>
    ''' schliesst eine Connection, falls sie vor dem Aufruf nicht geöffnet war.
    ''' </summary>
    ''' <param name="cnn">Connection</param>
    ''' <param name="CnnOpenRet">Ergebnis des vorigen Aufruf der OpenCnn-Methode.</param>
    ''' <param name="blnAlwaysClose">bei True wird die Connection immer geschlossen.</param>
    ''' <returns>Fehlerstatus: bei Erfolg 'true'</returns>
    <ComVisible(False)>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function CloseCnnIfOpenedBefore(cnn As DbConnection, CnnOpenRet As CnnOpenRetEnum, Optional blnAlwaysClose As Boolean = False) As Boolean
        Try
            If cnn Is Nothing Then Return True
            ' Only a connection that OpenCnn itself opened is closed. WasOpenYet and ErrorOccured
            ' leave it untouched unless blnAlwaysClose is set.
            If CnnOpenRet = CnnOpenRetEnum.Opened OrElse blnAlwaysClose Then
                cnn.Close()
            End If
            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' merkt den aktuellen Status einer Connection
    ''' </summary>
    ''' <param name="cnn">Connection</param>
    ''' <returns>aktueller Status</returns>
    <ComVisible(False)>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function GetCnnStateMem(cnn As DbConnection) As CnnStateMemEnum
        If cnn Is Nothing Then Return CnnStateMemEnum.NotOpen
        ' Every state except Closed, including Connecting and Broken, is remembered as Open.
        If cnn.State = ConnectionState.Closed Then Return CnnStateMemEnum.NotOpen Else Return CnnStateMemEnum.Open
    End Function

    ''' <summary>
    ''' setzt eine Connection auf den Zustand zurück, den sie vorher hatte, siehe auch CloseCnnIfOpenedBefore-Funktion
    ''' </summary>
    ''' <param name="cnn">Connection-Objekt.</param>
    ''' <param name="CnnStateMem">zuvor gemerkter Status</param>
    ''' <returns>Fehlerstatus: bei Erfolg 'true'</returns>
    <ComVisible(False)>
    Public Shared Function ReOpenCnnIfOpenBefore(cnn As DbConnection, CnnStateMem As CnnStateMemEnum) As Boolean
        Try
            If cnn Is Nothing Then Return True
            If CnnStateMem = CnnStateMemEnum.Open Then
                ' Only a Closed connection is reopened; any other state is left as it is.
                If cnn.State = ConnectionState.Closed Then cnn.Open()
            End If
            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Bestimmt den Typ des DB-Servers zum übergebenen Connection-Objekt on Basis seines Typs.
    ''' </summary>
    ''' <param name="cnn">Connection-Objekt.</param>
    ''' <returns>erkanntes DB-System oder NotDefined bei Fehler</returns>
    <ComVisible(False)>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function GetDBSystemIDFromConnectionType(cnn As DbConnection) As DBSysEnum
        Try
            If cnn Is Nothing Then Return DBSysEnum.NotDefined
            Dim CnnTyp As Type = cnn.GetType
            Select Case True
                ' The type is matched exactly with Is, so classes derived from these connection
                ' types fall to NotImplemented. NotDefined means Nothing or an error;
                ' NotImplemented means an unrecognised type or provider.
                Case CnnTyp Is GetType(SqlClient.SqlConnection) : Return DBSysEnum.MSSQLServer
                Case CnnTyp Is GetType(System.Data.OleDb.OleDbConnection)
                    Dim OleDbCnn As OleDb.OleDbConnection = CType(cnn, OleDb.OleDbConnection)
                    Dim pvdr As String = OleDbCnn.Provider.ToString.ToUpper
                    ' Provider names are compared in upper case, so both Jet and ACE providers, in
                    ' any casing, count as Access.
                    If pvdr.ToUpper.Contains("MICROSOFT.JET.") OrElse pvdr.ToUpper.Contains("MICROSOFT.ACE.") Then Return DBSysEnum.MSAccess
                    If pvdr.Contains("SQLNCLI") OrElse pvdr.Contains("SQLOLEDB") Then Return DBSysEnum.MSSQLServer
                    Return DBSysEnum.NotImplemented
                Case CnnTyp Is GetType(System.Data.Odbc.OdbcConnection)
                    Dim OdbcCnn As Odbc.OdbcConnection = CType(cnn, Odbc.OdbcConnection)
                    Dim DriverNameUp As String = OdbcCnn.Driver.ToUpper
                    If DriverNameUp.Contains("SQL SERVER") Then Return DBSysEnum.MSSQLServer
                    If DriverNameUp.Contains("MICROSOFT ACCESS") Then Return DBSysEnum.MSAccess
                    Return DBSysEnum.NotImplemented
                Case Else : Return DBSysEnum.NotImplemented
            End Select
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return DBSysEnum.NotDefined
        End Try
    End Function

    <ComVisible(False)>
    Public Shared Function GetCnnProviderNameDft(dbSystem As DBSysEnum, Optional blnSqlServerAsOleDBCnn As Boolean = False) As String
        Select Case dbSystem
            Case DBSysEnum.MSAccess : Return "Microsoft.Jet.OLEDB.4.0"
            ' For SqlClient an empty provider is returned, so no Provider key goes into the
            ' connection string.
            Case DBSysEnum.MSSQLServer : If Not blnSqlServerAsOleDBCnn Then Return "" Else Return "SQLNCLI11"
            Case DBSysEnum.MySQL : Return "missing"
            Case DBSysEnum.NotDefined : Return "missing"
            Case Else : Return "missing"
        End Select
    End Function

    ''' <summary>
    ''' erstellt einen ConnectionString zur angegebenen Access-Datei bzw. zum SQL-Server mit der entspr. Login-Info.
    ''' </summary>
    ''' <param name="dbSystem">gibt die Art des DBServers an.</param>
    ''' <param name="strServerName">bei MS-Access kann der Servernamen angegeben werden, um die Netzpfadbildung zu verbessern, er wird dabei bei Bedarf entsprechend eingefügt, falls leer, wird "localhost" verwendet.</param>
    ''' <param name="strDBNameOrPath">bei MS-Access kann die Datenbank-Datei per RelativPfad, vollständigen Netzpfad angegeben werden. Es kann jedoch auch ein Laufwerksbuchstabe vorkommen, in welchem Fall keine weitere Netzwerkverweise in der Pfadangabe erfolgen (Pfad wird also nicht verändert).</param>
    ''' <param name="strUsrName">optionaler Username (wird bei trusted-connection ignoriert).</param>
    ''' <param name="strUsrPwd">optionales Passwort.</param>
    ''' <param name="blnTrustedConnection">bei MS-SQL-Server wird dadurch die Trusted-Connection aktiviert, das heißt Username und PWD werden nicht angegeben.</param>
    ''' <param name="strProviderName">optionaler Provider, wird bei Bedarf ergänzt. wird für OleDB und Odbc benötigt, nicht aber für SqlClient.</param>
    ''' <returns>gibt den Cnn-String zurück.</returns>
    <ComVisible(False)>
    Public Shared Function BuildConnetionString(dbSystem As DBSysEnum, strServerName As String, strDBNameOrPath As String, strUsrName As String, strUsrPwd As String, Optional blnTrustedConnection As Boolean = False, Optional strProviderName As String = "", Optional intPort As Integer = 0, Optional blnReadOnlyMode As Boolean = False) As String
        Dim strRet As String
        Dim cnnStr As String = ""
        Try
            ' An empty server name becomes "localhost" before the switch. So for Access the check
            ' below always finds a name.
            If String.IsNullOrEmpty(strServerName) Then strServerName = "localhost" 'für Kompatiblität.
            Select Case dbSystem
                Case DBSysEnum.MSAccess
                    If clsIO.PathIsFullQualifiedPath(strDBNameOrPath) = False Then
                        If Not String.IsNullOrEmpty(strServerName) AndAlso Not strServerName.StartsWith("\\") Then strServerName = "\\" & strServerName
                        ' A path that is not fully qualified is placed under the server's share.
                        ' For example, "data\x.mdb" with an empty server name becomes
                        ' "\\localhost\data\x.mdb". A fully qualified path, such as one with a
                        ' drive letter, is left unchanged.
                        strDBNameOrPath = IO.Path.Combine(strServerName, strDBNameOrPath)
                    End If

                    ' CreateCnn passes "$UseDft$" and this method defaults to "". Both resolve to
                    ' the default provider for the DB system.
                    If String.IsNullOrEmpty(strProviderName) OrElse strProviderName.Equals("$UseDft$", StringComparison.OrdinalIgnoreCase) Then strProviderName = GetCnnProviderNameDft(dbSystem)
                    cnnStr = "Provider=" & strProviderName & ";Data Source=" & strDBNameOrPath & ";"
                    If Not String.IsNullOrEmpty(strUsrPwd) Then
                        Dim sbPwd As New System.Text.StringBuilder(cnnStr)
                        DbConnectionStringBuilder.AppendKeyValuePair(sbPwd, "Jet OLEDB:Database Password", strUsrPwd)
                        cnnStr = sbPwd.ToString() & ";"
                    End If
                    If blnReadOnlyMode Then
                        ' The read-only mode is written only for Access.
                        cnnStr &= "Mode=Read;"
                    End If

                    strRet = cnnStr
                Case DBSysEnum.MSSQLServer
                    If String.IsNullOrEmpty(strProviderName) OrElse strProviderName.Equals("$UseDft$", StringComparison.OrdinalIgnoreCase) Then strProviderName = GetCnnProviderNameDft(dbSystem)
                    ' For SqlClient the default provider is "", so no Provider key is written. A
                    ' Provider key is written only when SQL Server is reached through OleDb with
                    ' an explicit provider name.
                    If Not String.IsNullOrEmpty(strProviderName) Then cnnStr = "Provider=" & strProviderName & ";"
                    ' For an Integer, Nothing is 0, so the port is appended only when it is
                    ' non-zero. For example, localhost with port 1433 gives
                    ' "Server=localhost,1433;" and port 0 gives "Server=localhost;".
                    cnnStr = cnnStr & "Server=" & strServerName & IIf(intPort <> Nothing, "," & intPort.ToString, "") & ";"
                    If Not String.IsNullOrEmpty(strDBNameOrPath) Then cnnStr = cnnStr & ";Database=" & strDBNameOrPath & ";"
                    If blnTrustedConnection = False Then
                        Dim sbLogin As New System.Text.StringBuilder()
                        DbConnectionStringBuilder.AppendKeyValuePair(sbLogin, "Uid", strUsrName)
                        sbLogin.Append(";")
                        DbConnectionStringBuilder.AppendKeyValuePair(sbLogin, "Pwd", strUsrPwd)
                        cnnStr = cnnStr & ";" & sbLogin.ToString() & ";"
                    Else
                        cnnStr &= ";Trusted_Connection=Yes;"
                    End If
                    strRet = cnnStr
                ' The message box appears first. The thrown exception is then caught below and
                ' reported again through DisplayError, and the caller receives "$ERROR$" instead
                ' of an exception.
                Case DBSysEnum.MySQL : MsgBox("mysql-server connection noch nicht implementiert") : Throw New Exception("Connection-String für MySQL noch nicht implementiert!")
                Case Else : MsgBox("unbekanntes DB-System") : Throw New Exception("Connection-String für unbekanntes DB-System noch nicht implementiert!")
            End Select
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            ' "$ERROR$" is the only failure signal this method gives. Callers have to compare
            ' against it.
            strRet = "$ERROR$"
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' erstellt einen ConnectionString zur angegebenen Access-Datei bzw. zum SQL-Server mit der entspr. Login-Info.
    ''' </summary>
    ''' <param name="dbSystem">gibt die Art des DBServers an.</param>
    ''' <param name="strServerName">bei MS-Access kann der Servernamen angegeben werden, um die Netzpfadbildung zu verbessern, er wird dabei bei Bedarf entsprechend eingefügt, falls leer, wird "localhost" verwendet.</param>
    ''' <param name="strDBNameOrPath">bei MS-Access kann die Datenbank-Datei per RelativPfad, vollständigen Netzpfad angegeben werden. Es kann jedoch auch ein Laufwerksbuchstabe vorkommen, in welchem Fall keine weitere Netzwerkverweise in der Pfadangabe erfolgen (Pfad wird also nicht verändert).</param>
    ''' <param name="strUsrName">optionaler Username (wird bei trusted-connection ignoriert).</param>
    ''' <param name="strUsrPwd">optionales Passwort.</param>
    ''' <param name="blnTrustedConnection">bei MS-SQL-Server wird dadurch die Trusted-Connection aktiviert, das heißt Username und PWD werden nicht angegeben.</param>
    ''' <param name="strProviderName">optionaler Provider, wird bei Bedarf ergänzt. wird für OleDB und Odbc benötigt, nicht aber für SqlClient.</param>
    ''' <returns>gibt den Cnn-String zurück.</returns>
    <ComVisible(True)>
    Public Function BuildConnetionStringCOM(dbSystem As DBSysEnum, strServerName As String, strDBNameOrPath As String, strUsrName As String, strUsrPwd As String, Optional blnTrustedConnection As Boolean = False, Optional strProviderName As String = "", Optional intPort As Integer = 0) As String
        ' The COM variant does not expose the read-only mode; it always passes False.
        Return BuildConnetionString(dbSystem, strServerName, strDBNameOrPath, strUsrName, strUsrPwd, blnTrustedConnection, strProviderName, intPort, False)
    End Function

    ''' <summary>
    ''' liest den vollständigen ConnectionString aus dem übergebenen Connection-Objekt aus.
    ''' </summary>
    ''' <param name="cnn">Cnn-Objekt, das einen Cnn-String enthält.</param>
    ''' <returns>gibt den Cnn-String zurück.</returns>
    Public Function GetConnectionStringFromConnection(cnn As DbConnection) As String
        Try
            ' The connection string is read through non-public members of the connection class,
            ' not through ConnectionString. Once a connection has been opened without Persist
            ' Security Info, the public ConnectionString no longer holds the password, and a clone
            ' needs it. If the member is absent, prop or method is Nothing, and the resulting
            ' exception returns "$ERROR$".
            Dim prop As PropertyInfo = cnn.GetType().GetProperty("ConnectionOptions", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim connectionOptions As Object = prop.GetValue(cnn, Nothing)
            Dim method As MethodInfo = connectionOptions.GetType().GetMethod("UsersConnectionString", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim connectionString As String = TryCast(method.Invoke(connectionOptions, New Object() {False}), String)
            Return connectionString
        Catch ex As Exception
            Return "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' The clone gets the same connection class as the template; only Access and SQL Server
    ''' are supported. Any error is reported and Nothing is returned.
    ''' </summary>
    Public Function CloneConnection(cnn As DbConnection, CloneConnectionOpenMode As CloneConnectionOpenModeEnum) As DbConnection
        Dim RetCnn As DbConnection = Nothing
        Dim cnnStr As String = ""

        Try
            Dim DBSys As DBSysEnum = GetDBSystemIDFromConnectionType(cnn)
            cnnStr = GetConnectionStringFromConnection(cnn)
            Select Case DBSys
                ' A "$ERROR$" string from the read above fails in the constructor and ends in the
                ' Catch.
                Case DBSysEnum.MSAccess, DBSysEnum.MSSQLServer : RetCnn = CType(Activator.CreateInstance(cnn.GetType(), cnnStr), DbConnection)
                Case Else : Throw New Exception("Der Connection-Type ist nicht implementiert.")
            End Select
            ' Any other mode value returns the clone closed.
            Select Case CloneConnectionOpenMode
                Case CloneConnectionOpenModeEnum.OpenIfTemplateIsOpen
                    If cnn.State = ConnectionState.Open Then
                        RetCnn.Open()
                        ' The template may have switched database after opening, so the clone
                        ' follows the template's current database rather than the one in the
                        ' connection string. This only works on an open clone, which is why it
                        ' comes after Open.
                        RetCnn.ChangeDatabase(cnn.Database)
                    End If
                Case CloneConnectionOpenModeEnum.AlwaysOpen
                    RetCnn.Open()
                    If cnn.State = ConnectionState.Open Then RetCnn.ChangeDatabase(cnn.Database)
            End Select
            Return RetCnn
        Catch ex As Exception
            If RetCnn IsNot Nothing Then RetCnn.Close()
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.Show, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

#End Region 'spezielle Cnn-Funktionen (COM-Support)

#Region "DLookup Funktionen"

    ''' <summary>
    ''' führt das übergebene Select-Command aus und liefert den ersten Wert des Ergebnisses zurück. Wenn kein Wert gefunden wurde, wird objRetIfRecNotExists zurückgegeben.
    ''' </summary>
    ''' <param name="SelectCmd">Select-Command, das ausgeführt wird.</param>
    ''' <param name="objRetIfRecNotExists">Rückgabe Default-Wert, wenn kein Record gefunden wurde. Der Wert 'Nothing' ist für Compiler schwierig und muß daher als Parameter übergeben werden.</param>
    ''' <returns>gibt den Wert als Object zurück.</returns>
    <ComVisible(False)>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Overloads Shared Function DLookup(SelectCmd As DbCommand, Optional objRetIfRecNotExists As Object = Nothing) As Object
        Dim CnnOpenRet As CnnOpenRetEnum = OpenCnn(SelectCmd.Connection)
        ' ExecuteScalar returns Nothing only when there is no row. A NULL in the first column
        ' comes back as DBNull, which is not Nothing, so the default is not used for it. There is
        ' no Catch here; exceptions reach the caller.
        Dim Ret As Object
        Try
            Ret = SelectCmd.ExecuteScalar
        Finally
            CloseCnnIfOpenedBefore(SelectCmd.Connection, CnnOpenRet)
        End Try
        If Ret Is Nothing Then Ret = objRetIfRecNotExists
        Return Ret
    End Function

    ''' <summary>
    ''' liefert einen Wert als Ergebnis einer Query zurück (vergl. DLookup-Funktion von OleDB).
    ''' </summary>
    ''' <param name="cnn">Connection-Objekt, auf das sich die Funktion bezieht.</param>
    ''' <param name="strSQL">SQL für eine Query</param>
    ''' <param name="objRetIfRecNotExists">Rückgabe Default-Wert, wenn kein Record gefunden wurde. Der Wert 'Nothing' ist für Compiler schwierig und muß daher als Parameter übergeben werden.</param>
    ''' <param name="objRetIfNullOrNotExists">wenn nicht Nothing: Rückgabe, wenn kein Record gefunden wurde oder der Wert NULL ist.</param>
    ''' <returns>gibt einen Rückgabewert als Object zurück odeer Nothing im Fehlerfall. Der Wert objRetIfRecNotExists wird in diesem Fall zurückgegeben, wenn keine Datensatz gefunden wurde.</returns>
    <ComVisible(False)>
    Public Overloads Shared Function DLookup(cnn As DbConnection, strSQL As String, Optional ByRef objRetIfRecNotExists As Object = Nothing, Optional ByVal objRetIfNullOrNotExists As Object = Nothing) As Object
        Try
            Dim cmd As DbCommand = cnn.CreateCommand
            cmd.CommandText = strSQL
            Dim ret As Object = Nothing
            Dim CnnOpenRet As CnnOpenRetEnum = OpenCnn(cnn)
            Try
                ret = cmd.ExecuteScalar()
            Finally
                CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
            ' The default replaces only Nothing, which means no row. The ByRef default is never
            ' written back. On an error Nothing is returned after the message box, which cannot be
            ' told apart from "not found" without a default.
            If ret Is Nothing AndAlso Not objRetIfRecNotExists Is Nothing Then
                ret = objRetIfRecNotExists
            End If
            If (ret Is Nothing OrElse ret Is DBNull.Value) AndAlso objRetIfNullOrNotExists IsNot Nothing Then ret = objRetIfNullOrNotExists
            Return ret
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.Source)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' liefert einen Wert als Ergebnis einer Query zurück (vergl. DLookup-Funktion von OleDB).
    ''' </summary>
    ''' <param name="strFldNameOrExpr">angeforderter Wert, kann eine Aggregat-Funktion sein.</param>
    ''' <param name="strTblNameDomain">Tabellen/View/Join-Quer.</param>
    ''' <param name="strCrit">kann ein Criterium für die Auswahl enthalten.</param>
    ''' <param name="cnn">Connection-Objekt, auf das sich die Funktion bezieht.</param>
    ''' <param name="strOrderBy">Sortierfolge (optional)</param>
    ''' <param name="objRetIfRecNotExists">Rückgabe Default-Wert, wenn kein Record gefunden wurde. Der Wert 'Nothing' ist für Compiler schwierig und muß daher als Parameter übergeben werden.</param>
    ''' <returns>gibt einen Rückgabewert als Object zurück odeer Nothing im Fehlerfall. Der Wert objRetIfRecNotExists wird in diesem Fall zurückgegeben, wenn keine Datensatz gefunden wurde.</returns>
    <ComVisible(False)>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Overloads Shared Function DLookup(strFldNameOrExpr As String, strTblNameDomain As String, strCrit As String, cnn As DbConnection, Optional strOrderBy As String = "", Optional ByRef objRetIfRecNotExists As Object = Nothing) As Object
        ' Only the first row's first column is returned, so strOrderBy decides which row wins. For
        ' example, ("Name","T","ID=5",cnn,"Name") gives "SELECT Name FROM T WHERE ID=5 ORDER BY
        ' Name".
        Dim strSQL As String = "SELECT " & strFldNameOrExpr & " FROM " & strTblNameDomain
        If Not String.IsNullOrEmpty(strCrit) Then strSQL &= " WHERE " & strCrit
        If Not String.IsNullOrEmpty(strOrderBy) Then strSQL &= " ORDER BY " & strOrderBy
        Return DLookup(cnn, strSQL, objRetIfRecNotExists)
    End Function

    ''' <summary>
    ''' liefert einen Wert eines bestimmten Datensatzes aus einer Tabelle zurück, dessen Primary-Key denselben Wert wie der Übergabeparameter aufweist.
    ''' </summary>
    ''' <param name="cnn">Connection-Objekt, das sich die Funktion bezieht.</param>
    ''' <param name="strTblName">Name der Quell-Tabelle</param>
    ''' <param name="strFldName">Spaltenname des angeforderten Wertes.</param>
    ''' <param name="strKeyFldName">Spaltenname des Primary-Key-Feldes.</param>
    ''' <param name="objKeyFldValue">Wert des Primary-Keys als Object übergeben.</param>
    ''' <param name="objRetIfRecNotExists">Rückgabe Default-Wert, wenn kein Record gefunden wurde. Der Wert 'Nothing' ist für Compiler schwierig und muß daher als Parameter übergeben werden.</param>
    ''' <returns>gibt einen Rückgabewert als Object zurück odeer Nothing im Fehlerfall. Der Wert objRetIfRecNotExists wird in diesem Fall zurückgegeben, wenn keine Datensatz gefunden wurde.</returns>
    <ComVisible(False)>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Overloads Shared Function DLookup(cnn As DbConnection, strTblName As String, strFldName As String, strKeyFldName As String, objKeyFldValue As Object, Optional ByRef objRetIfRecNotExists As Object = Nothing, Optional ByRef strSortIfKeyFldNotUnique As String = "") As Object
        Try
            Dim cmd As DbCommand = cnn.CreateCommand
            ' The literal "@PrimKeyFldCritVal" in the text must stay equal to
            ' conPrimKeyValParamName. SqlClient binds parameters by name; OleDb binds them by
            ' position, and this works there only because there is exactly one parameter.
            cmd.CommandText = "SELECT " & strFldName & " FROM " & strTblName & " WHERE " & strKeyFldName & "=@PrimKeyFldCritVal" & If(String.IsNullOrEmpty(strSortIfKeyFldNotUnique), "", " ORDER BY " & strSortIfKeyFldNotUnique)
            Dim prm As DbParameter = cmd.CreateParameter()
            prm.ParameterName = conPrimKeyValParamName
            prm.Value = objKeyFldValue
            cmd.Parameters.Add(prm)

            Dim ret As Object = Nothing
            ' When the key is not unique, only the first row is returned; strSortIfKeyFldNotUnique
            ' fixes which row that is.
            Dim CnnOpenRet As CnnOpenRetEnum = OpenCnn(cnn)
            Try
                ret = cmd.ExecuteScalar()
            Finally
                CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
            If ret Is Nothing AndAlso Not objRetIfRecNotExists Is Nothing Then
                ret = objRetIfRecNotExists
            End If
            Return ret
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.Source)
            Return Nothing
        End Try
    End Function

#End Region 'DLookup Funktionen

#Region "Record-Funktionen"

    ''' <summary>
    ''' zählt die Records und gibt das Ergebnis als Integer retour, mit optionalem Kriterium.
    ''' Bei Fehler wird '-1'
    '''  retour geliefert, um es vom echten Null-Ergebnis unterscheiden zu können.
    ''' </summary>
    ''' <param name="cnn">gibt das Connection-Objekt an, auf das sich dieser Aufruf bezieht.</param>
    ''' <param name="strTblNameOrSELECT">gibt den Namen einer Tabelle oder View oder auch eine SQL-Query an, deren Resultat verwendet werden soll.</param>
    ''' <param name="strCrit">kann einen WHERE-Kriterium enthalten, um die Anzahl der gezählten Datensätze zu beschränken.</param>
    ''' <param name="strDistinctExpression">kann einen Spaltennamen (oder auch Ausdruck) enthalten, der zur Query-Verfeinerung für DISTINCT in der zugrundeliegenden SELECT-Query dient, um die Anzahl der Datensätze vorab einzugrenzen, z.B. 'NachNameFld & VorNameFld'.</param>
    ''' <returns>gibt die Anzahl der Datensätze zurück.</returns>
    <ComVisible(False)>
    Public Shared Function CountRec(cnn As DbConnection, strTblNameOrSELECT As String, strCrit As String, Optional strDistinctExpression As String = "") As Integer
        Try
            Dim strSQL As String = ""
            ' With a distinct expression the count covers distinct values only. For example,
            ' "Name" gives "SELECT COUNT(DISTINCT Name) FROM ...".
            strSQL = "SELECT COUNT(" & If(String.IsNullOrEmpty(strDistinctExpression), "*", "DISTINCT " & strDistinctExpression) & ") FROM "
            If IsSelectStatement(strTblNameOrSELECT) = False Then
                strSQL &= strTblNameOrSELECT
                ' strCrit must not be Nothing; pass "" for no criterion. Nothing makes .Length
                ' throw, and the caller gets -1.
                If strCrit.Length > 0 Then
                    strSQL &= " WHERE " & strCrit
                End If
            Else
                ' A SELECT is wrapped as a derived table, and strCrit is appended inside it. The
                ' passed SELECT must therefore accept a trailing WHERE. For example, "SELECT *
                ' FROM T" with "A=1" gives "SELECT COUNT(*) FROM  (SELECT * FROM T WHERE A=1) AS
                ' DummyTblNameABCXYZ". SQL Server requires the alias on a derived table.
                strSQL &= " (" & strTblNameOrSELECT
                If strCrit.Length > 0 Then
                    strSQL &= " WHERE " & strCrit
                End If
                strSQL &= ") AS DummyTblNameABCXYZ"
            End If
            Dim cmd As DbCommand = cnn.CreateCommand()
            cmd.CommandText = strSQL
            Dim CnnOpenRet As CnnOpenRetEnum = OpenCnn(cnn)
            Dim ret As Integer
            Try
                ret = CInt(cmd.ExecuteScalar())
            Finally
                CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
            End Try
            Return ret
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.Source)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' prüft per Select-Command in Bezug auf den SQL-Server effizient, ob mindestens ein Record für den Aufruf besteht und gibt folglich true oder false zurück.
    ''' </summary>
    ''' <param name="cnn">übergibt die Connection.</param>
    ''' <param name="strTblNameOrSELECT">gibt den Tabellen- oder View-Name oder einen SELECT-Befehl an, der überprüft werden soll.</param>
    ''' <param name="strCrit">übergibt optional den Kriterium-String.</param>
    ''' <returns>true, wenn der Datensatz oder ein Datensatz aus der Query bzw. Tabelle existiert, sonst false.</returns>
    <ComVisible(False)>
    Public Shared Function RecordExistsSqlSrv(cnn As DbConnection, strTblNameOrSELECT As String, strCrit As String) As Boolean
        Dim strSQL As String = ""
        ' A plain table or view name becomes "SELECT * FROM name", so a criterion can be appended
        ' in both cases. The result is, for example, "IF EXISTS(SELECT * FROM T WHERE A=1) SELECT
        ' 1 ELSE SELECT 0".
        If IsSelectStatement(strTblNameOrSELECT) = False Then strTblNameOrSELECT = "SELECT * FROM " & strTblNameOrSELECT
        strSQL = "IF EXISTS(" & strTblNameOrSELECT
        If Not String.IsNullOrEmpty(strCrit) Then strSQL &= " WHERE " & strCrit
        strSQL &= ")" & vbNewLine
        strSQL &= "SELECT 1" & vbNewLine &
                    "                ELSE" & vbNewLine &
                    "                SELECT 0"
        ' The IF EXISTS ... ELSE batch is T-SQL, and the command is assigned to an SqlCommand.
        ' Only SqlConnection objects work here; any other connection type throws on the
        ' assignment. There is no Catch, so errors propagate.
        Dim cmd As SqlCommand = cnn.CreateCommand()
        cmd.CommandText = strSQL
        Dim CnnOpenRet As CnnOpenRetEnum = OpenCnn(cnn)
        Dim ret As Boolean
        Try
            ret = (cmd.ExecuteScalar() = 1)
        Finally
            CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' prüft per Count-Funktion, ob mindestens ein Record für den Aufruf besteht und gibt folglich true oder false zurück. u.U. nicht effizient genug.
    ''' </summary>
    ''' <param name="cnn">übergibt die Connection.</param>
    ''' <param name="strTblNameOrSELECT">gibt den Tabellen- oder View-Name oder einen SELECT-Befehl an, der überprüft werden soll.</param>
    ''' <param name="strCrit">übergibt optional den Kriterium-String.</param>
    ''' <returns>true, wenn der Datensatz oder ein Datensatz aus der Query bzw. Tabelle existiert, sonst false.</returns>
    <ComVisible(False)>
    Public Shared Function RecordExistsByCount(cnn As DbConnection, strTblNameOrSELECT As String, strCrit As String) As Boolean
        ' A CountRec error returns -1, which gives False here.
        Return (CountRec(cnn, strTblNameOrSELECT, strCrit) > 0)
    End Function

    ''' <summary>
    ''' prüft, ob ein Record mit dem übergebenen Primary-Key aus Tabelle existiert und liefert in diesem Fall true.
    ''' </summary>
    ''' <param name="cnn">Connection-Objekt, das sich die Funktion bezieht.</param>
    ''' <param name="strTblName">Name der Quell-Tabelle</param>
    ''' <param name="strKeyFldName">Spaltenname des Primary-Key-Feldes.</param>
    ''' <param name="objKeyFldVal">Wert des Primary-Keys als Object übergeben.</param>
    ''' <returns>true bei Datensatz vorhanden, false bei Datensatz nicht vorhanden.</returns>
    <ComVisible(False)>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function RecordExists(cnn As DbConnection, strTblName As String, strKeyFldName As String, ByRef objKeyFldVal As Object) As Boolean
        ' The key field itself is looked up, so a matched row never yields Nothing. Errors also
        ' give False, because DLookup then returns Nothing.
        Return (DLookup(cnn, strTblName, strKeyFldName, strKeyFldName, objKeyFldVal) IsNot Nothing)
    End Function

#End Region 'Record-Funktionen

#Region "Liste Funktionen"

    ''' <summary>
    ''' liefert eine Liste der Werte des ersten übergebenen Feldes aus den übergebenen Tabellen zurück.
    ''' </summary>
    ''' <param name="cnn">gibt das Connection-Objekt an, auf das sich dieser Aufruf bezieht.</param>
    ''' <param name="strFldName">Liste der Feld-Namen, deren Werte gelistet werden, separiert mit Komma ','.</param>
    ''' <param name="strTblName">Liste der Tabellen-Namen, in denen die Felder angesucht werden, separiert mit Komma ','.</param>
    ''' <param name="strCrit">WHERE-Kriterium für den Abruf von Datensätzen.</param>
    ''' <returns>gibt ein List(Of Object)-Object mit den Werten als konkrete Datentypen als Object zurück.</returns>
    <ComVisible(False)>
    Public Shared Function GetListOfValuesObject(cnn As DbConnection, strFldName As String, strTblName As String, Optional strCrit As String = "") As List(Of Object)
        Dim ret As New List(Of Object)
        Dim cmd As DbCommand = cnn.CreateCommand()
        Dim tmpStr As String = "SELECT " & strFldName & " FROM " & strTblName
        If Not String.IsNullOrEmpty(strCrit) Then tmpStr &= " WHERE " + strCrit
        cmd.CommandText = tmpStr
        Dim CnnOpenRet As CnnOpenRetEnum = OpenCnn(cnn)
        Dim reader As DbDataReader = Nothing
        Try
            reader = cmd.ExecuteReader()
            If reader.HasRows Then
                While reader.Read()
                    ' Only the first column of each row is collected, even when strFldName lists
                    ' several fields. No rows give an empty list. There is no Catch, so errors reach the
                    ' caller.
                    ret.Add(reader.Item(0))
                End While
            End If
        Finally
            If reader IsNot Nothing Then reader.Close()
            CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' liefert eine Liste der Werte des ersten übergebenen Feldes aus den übergebenen Tabellen zurück.
    ''' </summary>
    ''' <param name="cnn">gibt das Connection-Objekt an, auf das sich dieser Aufruf bezieht.</param>
    ''' <param name="strFldName">Liste der Feld-Namen, deren Werte gelistet werden, separiert mit Komma ','.</param>
    ''' <param name="strTblName">Liste der Tabellen-Namen, in denen die Felder angesucht werden, separiert mit Komma ','.</param>
    ''' <param name="strCrit">WHERE-Kriterium für den Abruf von Datensätzen.</param>
    ''' <returns>gibt ein List(Of Integer)-Object mit den Werten als konkrete Datentypen als Integer zurück.</returns>
    <ComVisible(False)>
    Public Shared Function GetListOfValuesInteger(cnn As DbConnection, strFldName As String, strTblName As String, Optional strCrit As String = "") As List(Of Integer)
        Dim ret As New List(Of Integer)
        Dim cmd As DbCommand = cnn.CreateCommand()
        Dim tmpStr As String = "SELECT " & strFldName & " FROM " & strTblName
        If Not String.IsNullOrEmpty(strCrit) Then tmpStr &= " WHERE " + strCrit
        cmd.CommandText = tmpStr
        Dim CnnOpenRet As CnnOpenRetEnum = OpenCnn(cnn)
        Dim reader As DbDataReader = Nothing
        Try
            reader = cmd.ExecuteReader()
            If reader.HasRows Then
                While reader.Read()
                    ' A NULL value in the column raises an InvalidCastException in CInt.
                    ret.Add(CInt(reader.Item(0)))
                End While
            End If
        Finally
            If reader IsNot Nothing Then reader.Close()
            CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' liefert eine Liste der Werte des ersten übergebenen Feldes aus den übergebenen Tabellen zurück.
    ''' </summary>
    ''' <param name="cnn">gibt das Connection-Objekt an, auf das sich dieser Aufruf bezieht.</param>
    ''' <param name="strFldName">Liste der Feld-Namen, deren Werte gelistet werden, separiert mit Komma ','.</param>
    ''' <param name="strTblName">Liste der Tabellen-Namen, in denen die Felder angesucht werden, separiert mit Komma ','.</param>
    ''' <param name="strCrit">WHERE-Kriterium für den Abruf von Datensätzen.</param>
    ''' <returns>gibt ein List(Of String)-Object mit den Werten als konkrete Datentypen als String zurück.</returns>
    <ComVisible(False)>
    Public Shared Function GetListOfValuesString(cnn As DbConnection, strFldName As String, strTblName As String, Optional strCrit As String = "") As List(Of String)
        Dim ret As New List(Of String)
        Dim cmd As DbCommand = cnn.CreateCommand()
        Dim tmpStr As String = "SELECT " & strFldName & " FROM " & strTblName
        If Not String.IsNullOrEmpty(strCrit) Then tmpStr &= " WHERE " + strCrit
        cmd.CommandText = tmpStr
        Dim CnnOpenRet As CnnOpenRetEnum = OpenCnn(cnn)
        Dim reader As DbDataReader = Nothing
        Try
            reader = cmd.ExecuteReader()
            If reader.HasRows Then
                While reader.Read()
                    ' A NULL value in the column raises an InvalidCastException in CStr.
                    ret.Add(CStr(reader.Item(0)))
                End While
            End If
        Finally
            If reader IsNot Nothing Then reader.Close()
            CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
        End Try
        Return ret
    End Function

#End Region 'Liste Funktionen

End Class
