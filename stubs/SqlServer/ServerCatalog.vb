' Part of the SQL Server stand-in: the server's catalog in the master database (databases,
' logins, server roles) and the SQLite file behind each database.
Imports System.Security.Cryptography
Imports System.Text
Imports Mono.Data.Sqlite

Namespace SqlServerStandIn

    Friend Class LoginInfo
        Public Name As String
        Public PrincipalId As Long
        Public DefaultDatabase As String
    End Class

    Friend Class ServerCatalog

        Public ReadOnly DataDir As String
        Public Shared ReadOnly ServerRoles As String() = {"sysadmin", "securityadmin", "serveradmin", "setupadmin", "processadmin", "diskadmin", "dbcreator", "bulkadmin"}

        Public Sub New(dataDir As String)
            Me.DataDir = dataDir
        End Sub

        Public Function DatabaseFile(name As String) As String
            Return IO.Path.Combine(DataDir, name.ToLowerInvariant() & ".sqlite")
        End Function

        Public Function OpenMaster() As SqliteConnection
            Return OpenFile(DatabaseFile("master"))
        End Function

        Public Shared Function OpenFile(path As String) As SqliteConnection
            SqlFunctions.RegisterAll()
            Dim c As New SqliteConnection("Data Source=" & path & ";Version=3;Default Timeout=30")
            c.Open()
            Using cmd As SqliteCommand = c.CreateCommand()
                cmd.CommandText = "PRAGMA busy_timeout=30000;"
                cmd.ExecuteNonQuery()
            End Using
            Return c
        End Function

        Public Shared Function Scalar(c As SqliteConnection, sql As String, ParamArray args As Object()) As Object
            Using cmd As SqliteCommand = c.CreateCommand()
                cmd.CommandText = sql
                For i As Integer = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@a" & i, args(i))
                Next
                Dim r As Object = cmd.ExecuteScalar()
                Return If(r Is DBNull.Value, Nothing, r)
            End Using
        End Function

        Public Shared Function Exec(c As SqliteConnection, sql As String, ParamArray args As Object()) As Integer
            Using cmd As SqliteCommand = c.CreateCommand()
                cmd.CommandText = sql
                For i As Integer = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@a" & i, args(i))
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Shared Function Now() As String
            Return Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Shared Function HashPassword(pwd As String) As String
            Using sha As SHA256 = SHA256.Create()
                Return "sha256:" & BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(pwd))).Replace("-", "")
            End Using
        End Function

        ''' <summary>Creates master with its catalog tables on the first start; sets sa's password when given.</summary>
        Public Sub Init(saPassword As String)
            Using c As SqliteConnection = OpenMaster()
                Exec(c, "PRAGMA journal_mode=WAL;")
                Exec(c, "CREATE TABLE IF NOT EXISTS __ss_databases (name TEXT COLLATE NOCASE PRIMARY KEY, database_id INTEGER, create_date datetime, recovery_model INTEGER, collation_name TEXT)")
                Exec(c, "CREATE TABLE IF NOT EXISTS __ss_logins (principal_id INTEGER PRIMARY KEY, name TEXT COLLATE NOCASE UNIQUE, pwd_hash TEXT, type TEXT, default_database TEXT, create_date datetime, is_disabled INTEGER DEFAULT 0)")
                Exec(c, "CREATE TABLE IF NOT EXISTS __ss_role_members (role_id INTEGER, member_id INTEGER)")
                If Scalar(c, "SELECT COUNT(*) FROM __ss_databases") IsNot Nothing AndAlso CLng(Scalar(c, "SELECT COUNT(*) FROM __ss_databases")) = 0 Then
                    ' Only master and tempdb are registered here, unlike SQL Server, which also
                    ' has the model and msdb system databases.
                    Exec(c, "INSERT INTO __ss_databases VALUES ('master', 1, @a0, 3, 'Latin1_General_CI_AS')", Now())
                    Exec(c, "INSERT INTO __ss_databases VALUES ('tempdb', 2, @a0, 3, 'Latin1_General_CI_AS')", Now())
                    Exec(c, "INSERT INTO __ss_logins VALUES (1, 'sa', NULL, 'S', 'master', @a0, 0)", Now())
                    Exec(c, "INSERT INTO __ss_logins VALUES (2, 'public', NULL, 'R', NULL, @a0, 0)", Now())
                    For i As Integer = 0 To ServerRoles.Length - 1
                        Exec(c, "INSERT INTO __ss_logins VALUES (@a0, @a1, NULL, 'R', NULL, @a2, 0)", 3 + i, ServerRoles(i), Now())
                    Next
                    Exec(c, "INSERT INTO __ss_role_members VALUES (3, 1)")
                End If
                If saPassword IsNot Nothing Then Exec(c, "UPDATE __ss_logins SET pwd_hash = @a0 WHERE name = 'sa'", HashPassword(saPassword))
            End Using
            If Not IO.File.Exists(DatabaseFile("tempdb")) Then InitDatabaseFile("tempdb")
            InitDatabaseFile("master")
        End Sub

        ''' <summary>The stand-in's own tables that each database file holds.</summary>
        Public Sub InitDatabaseFile(name As String)
            Using c As SqliteConnection = OpenFile(DatabaseFile(name))
                Exec(c, "PRAGMA journal_mode=WAL;")
                Exec(c, "CREATE TABLE IF NOT EXISTS __ss_identity (tbl TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, seed INTEGER, incr INTEGER, sqltype TEXT)")
                Exec(c, "CREATE TABLE IF NOT EXISTS __ss_fkeys (fk_name TEXT COLLATE NOCASE, ord INTEGER, tbl TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, reftbl TEXT COLLATE NOCASE, refcol TEXT COLLATE NOCASE, on_delete INTEGER, on_update INTEGER, is_disabled INTEGER, is_not_trusted INTEGER)")
                Exec(c, "CREATE TABLE IF NOT EXISTS __ss_users (principal_id INTEGER PRIMARY KEY, name TEXT COLLATE NOCASE UNIQUE, login TEXT COLLATE NOCASE, type TEXT, create_date datetime)")
                Exec(c, "CREATE TABLE IF NOT EXISTS __ss_user_roles (role_id INTEGER, member_id INTEGER)")
                If CLng(Scalar(c, "SELECT COUNT(*) FROM __ss_users")) = 0 Then
                    Exec(c, "INSERT INTO __ss_users VALUES (1, 'dbo', 'sa', 'S', @a0)", Now())
                    Exec(c, "INSERT INTO __ss_users VALUES (2, 'guest', NULL, 'S', @a0)", Now())
                    Dim roles As String() = {"public", "db_owner", "db_accessadmin", "db_securityadmin", "db_ddladmin", "db_backupoperator", "db_datareader", "db_datawriter", "db_denydatareader", "db_denydatawriter"}
                    For i As Integer = 0 To roles.Length - 1
                        Exec(c, "INSERT INTO __ss_users VALUES (@a0, @a1, NULL, 'R', @a2)", If(i = 0, 0, 16383 + i), roles(i), Now())
                    Next
                End If
            End Using
        End Sub

        Public Function CheckLogin(user As String, pwd As String) As LoginInfo
            Using c As SqliteConnection = OpenMaster()
                Using cmd As SqliteCommand = c.CreateCommand()
                    cmd.CommandText = "SELECT principal_id, name, pwd_hash, default_database FROM __ss_logins WHERE name = @n AND type = 'S' AND is_disabled = 0"
                    cmd.Parameters.AddWithValue("@n", user)
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        If Not r.Read() Then Return Nothing
                        If r.IsDBNull(2) OrElse r.GetString(2) <> HashPassword(pwd) Then Return Nothing
                        Return New LoginInfo With {.PrincipalId = r.GetInt64(0), .Name = r.GetString(1), .DefaultDatabase = If(r.IsDBNull(3), "master", r.GetString(3))}
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>The database's name as the catalog spells it, or Nothing.</summary>
        Public Function DatabaseName(name As String) As String
            Using c As SqliteConnection = OpenMaster()
                Return CStr(Scalar(c, "SELECT name FROM __ss_databases WHERE name = @a0", name))
            End Using
        End Function

        Public Function DatabaseExists(name As String) As Boolean
            Return DatabaseName(name) IsNot Nothing
        End Function

        Public Sub CreateDatabase(name As String)
            If DatabaseExists(name) Then Throw New SqlError(1801, "Database '" & name & "' already exists. Choose a different database name.")
            ' A leftover file with this name is deleted and the database is created anyway, unlike
            ' SQL Server, where CREATE DATABASE fails when the data file already exists.
            If IO.File.Exists(DatabaseFile(name)) Then IO.File.Delete(DatabaseFile(name))
            Using c As SqliteConnection = OpenMaster()
                Exec(c, "INSERT INTO __ss_databases VALUES (@a0, (SELECT MAX(database_id) + 1 FROM __ss_databases), @a1, 1, 'Latin1_General_CI_AS')", name, Now())
            End Using
            InitDatabaseFile(name)
        End Sub

        Public Sub DropDatabase(name As String)
            Dim real As String = DatabaseName(name)
            If real Is Nothing Then Throw New SqlError(3701, "Cannot drop the database '" & name & "', because it does not exist or you do not have permission.", 11)
            If real.Equals("master", StringComparison.OrdinalIgnoreCase) OrElse real.Equals("tempdb", StringComparison.OrdinalIgnoreCase) Then Throw New SqlError(3708, "Cannot drop the database '" & real & "' because it is a system database.")
            Using c As SqliteConnection = OpenMaster()
                Exec(c, "DELETE FROM __ss_databases WHERE name = @a0", real)
            End Using
            ' A database that is still in use is dropped anyway: the pools are cleared and the
            ' files deleted. SQL Server instead refuses with error 3702 while any session uses the
            ' database.
            SqliteConnection.ClearAllPools()
            For Each suffix In {"", "-wal", "-shm", "-journal"}
                If IO.File.Exists(DatabaseFile(real) & suffix) Then IO.File.Delete(DatabaseFile(real) & suffix)
            Next
        End Sub

    End Class

End Namespace
