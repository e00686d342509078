' Lets an operator create SQL Server logins and give them database users with dbo schema
' permissions across every database named in the main form's WAEDBNameEnum. Logins can be made one
' at a time, for a Windows account or with SQL Server authentication, or in bulk for recently
' active rows of the WAESB Usr table. Every database step runs on the owner form's cnnSql, which
' is rebuilt through CreateSqlCnn before each use. The owner must be a frm_MM and must be set
' before the form loads, because OnLoad reads it and every later method relies on it.
Imports System.Data.SqlClient
Imports System.IO
Imports TeldaRix
Imports IXLAROSqlSrvMgmt

Public Class frmLogins
    Private _MainForm As frm_MM

    ''' <summary>
    ''' Negative day offset passed to AddDays, so a user counts as active only with a SnLog.Start
    ''' later than today minus 180 days; the info label negates it back to 180.
    ''' </summary>
    Private conUsrLogHistDays As Integer = -180
    ''' <summary>
    ''' Schema used both as the default schema of each new database user and as the target of the
    ''' granted permissions.
    ''' </summary>
    Private Const conSchemaName As String = "dbo"

    ''' <summary>
    ''' The connection the opener hands in: the main form's cnnSql.
    ''' </summary>
    Friend Property cnn As SqlConnection

    ''' <summary>
    ''' Refreshes the main form's list of the databases on the server.
    ''' </summary>
    Public Sub LoadDatabaseList()
        ' Needs _MainForm, which OnLoad sets, so this must be called after the form has been
        ' shown.
        _MainForm.ShowExistingDBList(cnn)
    End Sub

    ''' <summary>
    ''' Shows the server's logins.
    ''' </summary>
    Public Sub LoadLoginList()
        ' Reuses the click handler directly, passing this form and empty event args.
        btnShowSqlSrvLogins_Click(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        ' Throws on an owner that is not a frm_MM; with no owner, _MainForm stays Nothing and the
        ' next line fails.
        _MainForm = CType(Me.Owner, frm_MM)
        txtCurWinUser.Text = clsEnvironmet.GetUserDomainName() & "\" & clsEnvironmet.GetUserName()
        ' Prefilled with the domain and a backslash because Windows logins are rejected later
        ' unless the name contains one.
        txtWinAuthUserName.Text = clsEnvironmet.GetUserDomainName() & "\"

        _MainForm.CreateSqlCnn(True)
        Dim cnnSql As SqlConnection = _MainForm.cnnSql
        Dim CnnEnum = clsDataSQLTools.OpenCnn(cnnSql)
        cnnSql.ChangeDatabase("WAESB")
        ' Same activity filter as the other user queries, but only short names, ordered by UsrID,
        ' to offer as SQL login names in the combo box.
        Dim strSQL = "SELECT  Usr.UsrShort FROM Usr WHERE UsrActive=1 AND UsrID>0 AND EXISTS(SELECT * FROM SnLog WHERE SnLog.UsrID=Usr.UsrID AND SnLog.Start>" & clsDataSQLTools.CreateSQLDate(Date.Today.AddDays(conUsrLogHistDays), clsDataSQLTools.DBSysEnum.MSSQLServer, False) & ") ORDER BY UsrID;"
        Dim tblActUsrList = clsDataSQLTools.GetDataTableByReader(cnnSql, strSQL, "", "", "Usr", Nothing, CType(-1, LoadOption), False, "")
        ' Hands back the state OpenCnn returned, instead of closing outright.
        clsDataSQLTools.CloseCnnIfOpenedBefore(cnnSql, CnnEnum, False)
        clsListControl.SetDataSource(cboSqlSrvLoginName, tblActUsrList, "0", "0", Nothing, -1)

        MyBase.OnLoad(e)
    End Sub

    Public Sub CreateLoginsForActiveSBUsr()
        Dim strSQL As String = ""
        Dim strPwd As String = ""
        _MainForm.CreateSqlCnn(True)
        Dim cnnSql As SqlConnection = _MainForm.cnnSql
        ' Opened directly, not through OpenCnn, and the Finally block closes it, including on the
        ' early return when the count is zero.
        cnnSql.Open()
        Try
        cnnSql.ChangeDatabase("WAESB")
        Dim cmd As SqlCommand = cnnSql.CreateCommand

        Dim IXLAROSqlSvrMgmt = New clsSqlSrvMgmt
        Dim DBNameList As List(Of String) = GetDatabaseNameList()

        ' The constant Password column is a placeholder; rows whose login gets created have it
        ' overwritten with the generated password for the exported list.
        strSQL = "SELECT Usr.UsrID, Usr.UsrShort, '00-00-00' AS Password, UsrName, SqlSrvUserName FROM Usr 
                WHERE UsrActive=1 AND UsrID>0 AND EXISTS(SELECT * FROM SnLog WHERE SnLog.UsrID=Usr.UsrID AND SnLog.Start>" & clsDataSQLTools.CreateSQLDate(Date.Today.AddDays(conUsrLogHistDays), clsDataSQLTools.DBSysEnum.MSSQLServer, False) & ") ORDER BY UsrID;"
        Dim tblActUsrList = clsDataSQLTools.GetDataTableByReader(cnnSql, strSQL, "", "", "Usr", Nothing, CType(-1, LoadOption), False, "")
        ' Made writable so the generated password and login name can be stored back into the
        ' loaded rows.
        tblActUsrList.Columns("Password").ReadOnly = False
        ' The default is the number of users found. Cancel or a non-numeric entry counts as
        ' zero.
        Dim intParsedCnt As Integer
        ' Example: with 12 active users the box defaults to 12; entering 3 creates at most three
        ' logins, while Cancel or text like "abc" yields "0" and the method returns at once.
        Dim strCnt As String = If(Integer.TryParse(InputBox("Max Anzahl Logins anlegen...", "Optional", tblActUsrList.Rows.Count), intParsedCnt), CStr(intParsedCnt), "0")
        Dim intCntMax As Integer = clsNullAndNothing.NullStrOrNothing2Value(strCnt, 0)
        Dim intCount As Integer
        If Not intCntMax > 0 Then Return

        For Each rowUsr As DataRow In tblActUsrList.Rows
            Dim strUsrShort As String = rowUsr.Item("UsrShort")

            ' Compared case-insensitively, so "sa" and "Sa" are skipped too, with a message for
            ' each.
            If strUsrShort.Equals("SA", StringComparison.OrdinalIgnoreCase) Then
                MsgBox("Ein User mit dem Kürzel 'SA' kann nicht angelegt werden!. Dieser Login ist für das SQL-Server-System reserveriert.")
                Continue For
            End If

            strPwd = CreatePwd()
            Dim SqlSrvAuthEnum = clsSqlSrvMgmt.SqlSrvAuthMethod.SqlSrvLoginOnly
            Dim blnLoginChk As ThreeStateReturnEnum = IXLAROSqlSvrMgmt.CreateLogin(cnnSql, SqlSrvAuthEnum, strUsrShort,
                                             strPwd, "[master]", "[Deutsch]", False, False, False)
            ' A login that already exists with permissions, or that could not be made, is skipped
            ' entirely, so it is not counted toward the maximum and its row keeps the placeholder
            ' password.
            If clsToolsDiv.IsAnyValueFromList(blnLoginChk, ThreeStateReturnEnum.NoActionOrFailure, ThreeStateReturnEnum.FailurButPermissionExists) Then Continue For
            Dim blnAddLoginDBCreator As Boolean = IXLAROSqlSvrMgmt.AddLoginToServerRole(cnnSql, strUsrShort, "dbcreator", False)
            If Not blnAddLoginDBCreator Then Continue For
            ' The per-database loop of the previous user leaves the connection on another
            ' database, so it is switched back before updating Usr.
            cmd.Connection.ChangeDatabase("WAESB")
            rowUsr.Item("Password") = strPwd
            rowUsr.Item("SqlSrvUserName") = strUsrShort

            ' Records the new login name in the user's Usr row, so a later run can see which users
            ' already have one.
            strSQL = "UPDATE Usr SET SqlSrvUserName=" & clsDataSQLTools.CreateSQLText(strUsrShort, "NULL") & "WHERE UsrID=" & rowUsr.Item("UsrID")
            cmd.CommandText = strSQL
            cmd.ExecuteNonQuery()

            ' Connection is switched into each database before its user is created; a failed user
            ' only skips that database's permission grant.
            For Each DBName As String In DBNameList
                cnnSql.ChangeDatabase(DBName)
                blnLoginChk = IXLAROSqlSvrMgmt.CreateDataBaseUser(cnnSql, DBName, strUsrShort, strUsrShort, conSchemaName)
                If blnLoginChk Then
                    Dim blnDBSchemaChk As Boolean = IXLAROSqlSvrMgmt.GrantDataBaseSchemaPermission(cnnSql, DBName, conSchemaName, strUsrShort,
                                                                                True, True, True, True,
                                                                                True, True)
                End If
            Next

            ' Only users that got both a login and the dbcreator role count toward the entered
            ' maximum.
            intCount += 1
            If intCount >= intCntMax Then Exit For
        Next

        ' Tab-separated export of the whole list, including rows without a login, written to the
        ' current user's Documents folder.
        Dim strFullFilePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "SB-SQL-Server-Setup-Login-List.txt")
        clsCSV.DataTableToCSVFile(tblActUsrList, strFullFilePath, vbTab, ".", "", "yyyy-MM-dd HH:mm:ss", True, True, "utf-8", False, "", False, "")

        Dim frmDataViewer As New frmDataViewer
        frmDataViewer.Text = "Liste der angelegten SQL-Server-Logins"
        frmDataViewer.lblInfoText.Text = "gespeichert: " & strFullFilePath
        frmDataViewer.dgv1.DataSource = tblActUsrList
        frmDataViewer.dgv1.DefaultCellStyle.Font = New Drawing.Font("Courier New", 12)
        frmDataViewer.Show()
        ' Opens the exported file in Notepad next to the grid viewer.
        System.Diagnostics.Process.Start("notepad.exe", strFullFilePath)

        Finally
        cnnSql.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Errors never throw to the caller: each failure adds one to intErrCnt and a line to
    ''' strErrInfo, which the button handlers show as a count and text. Example: with two databases
    ''' where only the second user creation fails, the caller gets 1 and one "Fehler beim Anlegen
    ''' des Database-Users" line. Login and role failures return early, database failures let the
    ''' loop continue.
    ''' </summary>
    Public Sub CreateLoginDbUserPermissions(ByVal cnn As SqlConnection, ByVal AuthMode As clsSqlSrvMgmt.SqlSrvAuthMethod,
                                        ByVal strLoginName As String, ByVal strPwd As String, ByVal DBNameList As List(Of String),
                                        Optional ByRef intErrCnt As Integer = 0, Optional ByRef strErrInfo As String = "")
        Dim strSQL As String = ""
        Dim CnnEnum = clsDataSQLTools.OpenCnn(cnn)
        Try
            Dim cmd As SqlCommand = cnn.CreateCommand
            Dim IXLAROSqlSvrMgmt = New clsSqlSrvMgmt
            If AuthMode = clsSqlSrvMgmt.SqlSrvAuthMethod.WindowsLoginOnly Then
                ' Windows logins must look like domain\name; otherwise one error is recorded and
                ' nothing is created.
                If Not strLoginName.Contains("\") Then intErrCnt += 1 : strErrInfo &= "Bitte Windows-Benutzer- oder Gruppen-Namen im Format 'Domäne\Benuter(Gruppen)Name' eingeben!" & vbNewLine : Return
            End If
            Dim blnCreateLogin As ThreeStateReturnEnum
            blnCreateLogin = IXLAROSqlSvrMgmt.CreateLogin(cnn, AuthMode, strLoginName, strPwd, "[master]", "[Deutsch]", False, False, False)
            ' Compares the enum's numeric zero member; any other result lets the method go on to
            ' the role and database steps.
            If blnCreateLogin = 0 Then intErrCnt += 1 : strErrInfo &= "Fehler beim Anlegen des Logins " & strLoginName & "." & vbNewLine : Return

            Dim blnAddLoginDBCreator As Boolean = IXLAROSqlSvrMgmt.AddLoginToServerRole(cnn, strLoginName, "dbcreator", False)
            If Not blnAddLoginDBCreator Then intErrCnt += 1 : strErrInfo &= "Fehler beim Zuweisen der Rolle 'dbcreator' zum SQL-Server-Logins." & vbNewLine : Return

            For Each DBName As String In DBNameList
                cnn.ChangeDatabase(DBName)
                Dim blnCreateDbUser = IXLAROSqlSvrMgmt.CreateDataBaseUser(cnn, DBName, strLoginName, strLoginName, conSchemaName)
                If blnCreateDbUser Then
                    Dim blnDBSchemaChk = IXLAROSqlSvrMgmt.GrantDataBaseSchemaPermission(cnn, DBName, conSchemaName, strLoginName,
                                                                                    True, True, True, True,
                                                                                    True, True)
                    If Not blnDBSchemaChk Then intErrCnt += 1 : strErrInfo &= "Fehler beim Setzen der Berechtigungen auf das Schema dbo des Database-Users " & strLoginName & " für DB = " & DBName & "." & vbNewLine
                Else
                    intErrCnt += 1
                    strErrInfo &= "Fehler beim Anlegen des Database-Users " & strLoginName & " für DB = " & DBName & "." & vbNewLine
                End If
            Next
        Catch ex As Exception
            intErrCnt += 1
            strErrInfo &= ex.Message & vbNewLine
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
        Finally
            ' Passes the state from OpenCnn so the connection is handled according to how it was
            ' found.
            clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, CnnEnum, False)
        End Try
    End Sub

    Public Function CreatePwd() As String
        ' Draws from a character set without 0, 1, l and o.
        Dim strPwd As String = clsRandom.CreateRandomCode(2, 3, "-", "2,3,4,5,6,7,8,9,a,b,c,d,e,f,g,h,i,j,k,m,n,p,q,r,s,t,u,v,w,x,y,z", True, 0)
        ' Upper-cases the first and last character and keeps the middle; if either end is a digit,
        ' ToUpper leaves it unchanged.
        strPwd = strPwd.Substring(0, 1).ToUpper & strPwd.Substring(1, strPwd.Length - 2) & strPwd.Substring(strPwd.Length - 1, 1).ToUpper
        ' Like "#" matches a single digit, so this asks whether the password starts or ends with
        ' one; if not, the last character is replaced by a random digit from 2 to 9.
        If Not (strPwd Like "#*" Or strPwd Like "*#") Then
            strPwd = strPwd.Substring(0, strPwd.Length - 1) & clsRandom.CreateRandomCode(1, 1, "-", "2,3,4,5,6,7,8,9", False, 0)
        End If
        Return strPwd
    End Function

    ''' <summary>
    ''' Names are taken from the enum members, so adding a member adds a database to every login
    ''' run; GetValues yields them sorted by value.
    ''' </summary>
    Public Function GetDatabaseNameList() As List(Of String)
        Dim DBNameList As New List(Of String)
        For Each DBName As frm_MM.WAEDBNameEnum In [Enum].GetValues(GetType(frm_MM.WAEDBNameEnum))
            DBNameList.Add(DBName.ToString)
        Next
        Return DBNameList
    End Function

    Private Sub btnShowActiveSBUsrList_Click(sender As Object, e As EventArgs) Handles btnShowActiveSBUsrList.Click
        Dim strSQL As String = ""
        _MainForm.CreateSqlCnn(True)
        Dim cnnSql As SqlConnection = _MainForm.cnnSql
        cnnSql.Open()
        cnnSql.ChangeDatabase("WAESB")
        ' Same activity filter as OnLoad, but ordered by short name and with the full user name
        ' for display.
        strSQL = "SELECT UsrID, UsrShort, UsrName FROM Usr 
                    WHERE UsrActive=1 AND UsrID>0 AND EXISTS(SELECT * FROM SnLog WHERE SnLog.UsrID=Usr.UsrID AND SnLog.Start>" & clsDataSQLTools.CreateSQLDate(Date.Today.AddDays(conUsrLogHistDays), clsDataSQLTools.DBSysEnum.MSSQLServer, False) & ") ORDER BY UsrShort"
        Dim tblActUsrList = clsDataSQLTools.GetDataTableByReader(cnnSql, strSQL, "", "", "", Nothing, CType(-1, LoadOption), False, "")
        cnnSql.Close()
        Dim dvActUsrList As New frmDataViewer
        dvActUsrList.lblInfoText.Text = "Aktive SteriBase-User (mit Login in den letzen " & (conUsrLogHistDays * -1) & " Tagen)"
        dvActUsrList.SetDataGridDataSource(tblActUsrList, clsEnums.ShowFormMode.ResultOnly)
        clsDataGrid.AutoResizeColumsOnMinMaxWidth(dvActUsrList.dgv1, DataGridViewAutoSizeColumnMode.AllCells, 50, 200)
    End Sub

    Private Sub btnCreateLoginsForActiveSBUser_Click(sender As Object, e As EventArgs) Handles btnCreateLoginsForActiveSBUser.Click
        ' Wait cursor covers the whole bulk run; an exception there skips the reset to the default
        ' cursor.
        Cursor = Cursors.WaitCursor
        CreateLoginsForActiveSBUsr()
        Cursor = Cursors.Default
    End Sub

    Private Sub btnCreateLoginForWindowsAuth_Click(sender As Object, e As EventArgs) Handles btnCreateLoginForWindowsAuth.Click
        Dim strWinLoginName As String = txtWinAuthUserName.Text.Trim
        ' Trimmed text is checked against the empty string, so a name of only spaces is rejected
        ' too.
        If clsToolsDiv.IsAnyValueFromList("", strWinLoginName) Then
            MsgBox("Bitte zunächst einen Login-Name eingeben!")
            Exit Sub
        End If


        _MainForm.CreateSqlCnn(True)
        Dim cnnSql As SqlConnection = _MainForm.cnnSql
        Dim DBNameList As List(Of String) = GetDatabaseNameList()
        Dim intErrCnt As Integer
        Dim strErrInfo As String = ""
        CreateLoginDbUserPermissions(cnnSql, clsSqlSrvMgmt.SqlSrvAuthMethod.WindowsLoginOnly, strWinLoginName, "",
                                     DBNameList, intErrCnt, strErrInfo)
        ' Only a fully error-free run is logged in the creation log box; otherwise the count and
        ' collected messages are shown.
        If intErrCnt = 0 Then
            MsgBox("OK: Login und Berechtigung auf IXLARO-Datenbanken angelegt.")
            txtLoginCreaLog.AppendText(strWinLoginName & vbNewLine)
        Else
            MsgBox(intErrCnt.ToString & " Fehler!" & vbNewLine & strErrInfo)
        End If
    End Sub

    Private Sub btnCreateLoginForSqlSrvAuth_Click(sender As Object, e As EventArgs) Handles btnCreateLoginForSqlSrvAuth.Click
        Dim strLoginName As String = cboSqlSrvLoginName.Text.Trim
        Dim strPwd As String = txtSqlSrvLoginPwd.Text.Trim
        ' Both the login name and the password must be non-empty after trimming.
        If clsToolsDiv.IsAnyValueFromList("", strLoginName, strPwd) Then
            MsgBox("Bitte zunächst einen Login-Name und ein Kennwort eingeben!")
            Exit Sub
        End If


        _MainForm.CreateSqlCnn(True)
        Dim cnnSql As SqlConnection = _MainForm.cnnSql
        Dim DBNameList As List(Of String) = GetDatabaseNameList()
        Dim intErrCnt As Integer
        Dim strErrInfo As String = ""
        CreateLoginDbUserPermissions(cnnSql, clsSqlSrvMgmt.SqlSrvAuthMethod.SqlSrvLoginOnly, strLoginName, strPwd,
                                     DBNameList, intErrCnt, strErrInfo)
        If intErrCnt = 0 Then
            MsgBox("OK: Login und Berechtigung auf IXLARO-Datenbanken angelegt.")
            txtLoginCreaLog.AppendText(strLoginName & vbNewLine)
        Else
            MsgBox(intErrCnt.ToString & " Fehler!" & vbNewLine & strErrInfo)
        End If
    End Sub

    Private Sub btnShowSqlSrvLogins_Click(sender As Object, e As EventArgs) Handles btnShowSqlSrvLogins.Click
        Dim strSQL As String = ""
        _MainForm.CreateSqlCnn(True)
        Dim cnnSql As SqlConnection = _MainForm.cnnSql
        Dim IXLAROSqlSvrMgmt = New clsSqlSrvMgmt

        ' Login list is read through clsSqlSrvMgmt on the owner's fresh connection, not on the cnn
        ' property.
        Dim tblLoginList As DataTable = IXLAROSqlSvrMgmt.GetLoginList(cnnSql)
        Dim dvLoginList As New frmDataViewer
        dvLoginList.lblInfoText.Text = "SQL-Server-Logins"
        dvLoginList.SetDataGridDataSource(tblLoginList, clsEnums.ShowFormMode.ResultOnly)
        clsDataGrid.AutoResizeColumsOnMinMaxWidth(dvLoginList.dgv1, DataGridViewAutoSizeColumnMode.AllCells, 50, 200)
    End Sub

    Private Sub btnShowPwdClear_Click(sender As Object, e As EventArgs) Handles btnShowPwdClear.Click
        If txtSqlSrvLoginPwd.PasswordChar = "*" Then
            ' Chr(0) turns masking off, so each click toggles between showing and hiding the typed
            ' password.
            txtSqlSrvLoginPwd.PasswordChar = Chr(0)
        Else
            txtSqlSrvLoginPwd.PasswordChar = "*"c
        End If
    End Sub

    Private Sub btnSqlSrvMgmtLogins_Click(sender As Object, e As EventArgs) Handles btnSqlSrvMgmtLogins.Click
        ' Opens a second instance of this same form.
        Dim frmLogins As New frmLogins
        ' Owner is set before Show because OnLoad reads it; the two list loads follow Show because
        ' they need _MainForm, which OnLoad fills.
        frmLogins.Owner = _MainForm
        frmLogins.cnn = _MainForm.cnnSql
        frmLogins.Show()
        frmLogins.LoadDatabaseList()
        frmLogins.LoadLoginList()
    End Sub
End Class
