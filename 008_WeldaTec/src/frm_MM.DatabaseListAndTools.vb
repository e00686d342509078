' Lists the user databases on the SQL Server, resolves the path of the application's database XML
' file and of a folder under the server's default data path, creates a sysadmin login, and offers
' two menu-driven tool sets: one for the selected SQL Server database and one for an Access file
' over OleDb. The server methods open their connection with OpenCnn, remember whether it was
' already open, and restore that state in Finally with CloseCnnIfOpenedBefore. Choosing an entry
' in cboSqlSrvDatabase stores it in _SqlSrvDatabase, which both tool menus then use as their
' target. Progress events raised by _cAccessPrepare update lblWorkIndic while an Access cleanup
' runs.
Imports System.Data.SqlClient
Imports IXLAROSqlSrvMgmt
Imports TeldaRix
Imports TeldaRix.clsDataSQLTools
Imports TeldaRix.frmInputBox

Partial Public Class frm_MM
    Inherits System.Windows.Forms.Form

#Region "Members and Declarations"


#End Region 'Members and Declarations

#Region "sqlSB full Transfer Subs"

    ''' <summary>
    ''' Fills lbxExistDBList with one line per database, formatted as "name   (crea: date)" with the
    ''' creation date in the current culture's short date format. The query runs on the cnn passed
    ''' in, not on the connection prepared by CreateSqlCnn. An exception is shown in a message box,
    ''' and the list keeps whatever was added before the error.
    ''' </summary>
    Public Sub ShowExistingDBList(cnn As SqlConnection)
        CreateSqlCnn(True)
        Dim strSQL As String = ""
        Dim CnnOpendBefore As CnnOpenRetEnum = OpenCnn(cnn)

        Try
            lbxExistDBList.Items.Clear()
            ' The four system databases are excluded by name, and the rows come back sorted by
            ' name, so the list order is alphabetical.
            strSQL = "SELECT name, create_date FROM master.sys.Databases WHERE name NOT IN ('master','model','msdb','tempdb') ORDER BY name"
            Dim dt As DataTable = clsDataSQLTools.GetDataTableByReader(cnn, strSQL)
            For Each dr As DataRow In dt.Rows
                lbxExistDBList.Items.Add(dr("name") & "   (crea: " & Convert.ToDateTime(dr("create_date")).ToShortDateString & ")")
            Next

        Catch ex As Exception
            MsgBox(ex.ToString())
        Finally
            CloseCnnIfOpenedBefore(cnn, CnnOpendBefore)
        End Try

    End Sub
    ''' <summary>
    ''' On any exception this shows the message and returns the marker "$ERROR$" instead of
    ''' throwing, so callers must check for that string before using the result as a path.
    ''' </summary>
    Public Function GetApplDBsFileFullPath() As String
        Try
            Dim ApplDBsFileFullPath As String = GetApplLocalCommonDir()
            ApplDBsFileFullPath = IO.Path.Combine(ApplDBsFileFullPath, conApplDBsFileName)
            Return ApplDBsFileFullPath
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' Returns the inner text of a child element of the XML root as a database file path. An empty
    ''' name defaults to MAINDB, and square brackets are stripped, so "[WAESB]" and "WAESB" select
    ''' the same element. A missing element gives "$ERROR$". When no document is passed, the file at
    ''' GetApplDBsFileFullPath is loaded, and load errors are not caught here.
    ''' </summary>
    Public Function GetDBFileFullPathFromApplDBs(Optional strDBParamName As String = "", Optional ByVal xmlDocApplDBs As Xml.XmlDocument = Nothing) As String
        Dim DBFileFullPath As String = ""

        If xmlDocApplDBs Is Nothing Then
            xmlDocApplDBs = New Xml.XmlDocument
            xmlDocApplDBs.Load(GetApplDBsFileFullPath)
        End If
        If String.IsNullOrEmpty(strDBParamName) Then
            strDBParamName = "MAINDB"
        End If
        strDBParamName = strDBParamName.Replace("[", "").Replace("]", "")
        ' SelectSingleNode treats the name as an XPath relative to the root element, so only a
        ' direct child with exactly that element name matches.
        Dim xmlElement As Xml.XmlElement = xmlDocApplDBs.DocumentElement.SelectSingleNode(strDBParamName)

        If xmlElement IsNot Nothing Then
            DBFileFullPath = xmlElement.InnerText
        Else
            DBFileFullPath = "$ERROR$"
        End If

        Return DBFileFullPath
    End Function

    Public Function GetApplLocalCommonDir() As String
        Dim strApplLocalCommonDir As String = ""
        ' The result is based on the all-users Public Documents folder, not a per-user folder, so
        ' every Windows account on the machine resolves the same directory.
        strApplLocalCommonDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
        ' ExpandEnvironmentVariables resolves any %NAME% tokens in the folder path; a path without
        ' such tokens is returned unchanged.
        strApplLocalCommonDir = Environment.ExpandEnvironmentVariables(strApplLocalCommonDir)
        ' The combined result ends with a backslash, so callers can append a file name with
        ' Path.Combine or by simple concatenation.
        strApplLocalCommonDir = IO.Path.Combine(strApplLocalCommonDir, "IXLARO\SteriBase\")
        Return strApplLocalCommonDir
    End Function

    ''' <summary>
    ''' Returns the Path of the IXLAROUpdateShare folder
    ''' in the default data path of the SQL-Server instance.
    ''' </summary>
    Public Function GetIXLAROUpdateSharePath() As String
        Dim IXLAROUpdShareFullPath As String
        Dim strInstanceDefaultDataPath As String
        ' Uses the form-level cnnSql rather than a parameter. Whether that connection was already
        ' open is restored in Finally.
        Dim CnnOpendBefore As CnnOpenRetEnum = OpenCnn(cnnSql)
        Try
            Dim cmd As SqlCommand = cnnSql.CreateCommand
            cmd.CommandText = "SELECT SERVERPROPERTY('InstanceDefaultDataPath') AS DataFiles"
            ' If the property comes back as DBNull, CStr throws; the Catch then makes the function
            ' return Nothing, as it does for any other failure.
            strInstanceDefaultDataPath = CStr(cmd.ExecuteScalar)
            IXLAROUpdShareFullPath = IO.Path.Combine(strInstanceDefaultDataPath, conIXLAROUpdShareFolderName)
        Catch ex As Exception
            IXLAROUpdShareFullPath = Nothing
        Finally
            CloseCnnIfOpenedBefore(cnnSql, CnnOpendBefore)
        End Try
        Return IXLAROUpdShareFullPath
    End Function

    ''' <summary>
    ''' Makes the chosen name the target of the tool handlers and enables the transfer, create and
    ''' tools buttons. When a mapped Access path is found, it is put into txtAccDBFullPath and the
    ''' Validated handler is called directly with Nothing arguments, so the same follow-up runs as
    ''' after manual input.
    ''' </summary>
    Private Sub cboSqlSrvDatabase_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSqlSrvDatabase.SelectedIndexChanged
        Dim SqlSrvDatabase As String = cboSqlSrvDatabase.Text
        _SqlSrvDatabase = SqlSrvDatabase
        Debug.Print(_SqlSrvDatabase)
        btnStartTransfer.Enabled = True
        btnStartCreateDataBase.Enabled = True
        btnSqlDBTools.Enabled = True
        Dim AccDBFullPath As String = GetAccDbFullPathOnSqlSrvDatabaseName(SqlSrvDatabase)
        If AccDBFullPath <> "" Then
            txtAccDBFullPath.Text = AccDBFullPath
            txtAccDBFullPath_Validated(Nothing, Nothing)
        End If

        ' The recovery-mode checkbox is usable only for WAESB, compared case-insensitively. For
        ' any other database it is also unchecked, so a check set earlier does not carry over to a
        ' different database.
        If SqlSrvDatabase.Equals(WAEDBNameEnum.WAESB.ToString, StringComparison.OrdinalIgnoreCase) Then
            cbxRecoverMode.Enabled = True
        Else
            cbxRecoverMode.Enabled = False
            cbxRecoverMode.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Opens frmLogins without blocking, with this form as its owner. It receives the same cnnSql
    ''' object this form uses, so both forms work on one connection.
    ''' </summary>
    Private Sub btnTools_Click(sender As Object, e As EventArgs) Handles btnTools.Click
        Dim MgmtFrm As New frmLogins
        MgmtFrm.Owner = Me
        CreateSqlCnn(True)
        MgmtFrm.cnn = cnnSql
        MgmtFrm.Show()
    End Sub

    Private Sub btnCreateSBSysAdminLogin_Click(sender As Object, e As EventArgs) Handles btnCreateSBSysAdminLogin.Click
        CreateSqlCnn(True)
        ' The ThreeStateReturnEnum result is tested directly as the If condition; the create
        ' button is enabled and the success message shown only when that condition holds.
        If CreateWAESBSysAdminLogin(_cnnSql) Then
            btnStartCreateDataBase.Enabled = True
            MsgBox("OK - Login angelegt oder breits vorhanden.")
        Else
            MsgBox("ERROR - Login konnte nicht angelegt werden!", vbCritical)
        End If
    End Sub
    ''' <summary>
    ''' SQL-LoginName: WAESBSys wird als sysadmin angelegt.
    ''' </summary>
    ''' <param name="cnn"></param>
    Private Function CreateWAESBSysAdminLogin(cnn As SqlConnection) As ThreeStateReturnEnum
        ' If the login is already a member of sysadmin, this returns YES without changing
        ' anything. Otherwise it creates and enables the login, then adds it to sysadmin, and
        ' returns YES only when both steps succeed. Every other path returns NO, and exceptions
        ' are shown through clsErrHandler before NO is returned. A login that exists but is not a
        ' sysadmin makes CREATE LOGIN raise an error, which ends in the Catch.
        Dim CnnOpenedBefore As CnnOpenRetEnum
        Dim strSQL As String = ""
        Dim cmd As SqlCommand = cnn.CreateCommand
        Try

            CnnOpenedBefore = OpenCnn(cnn)

            Dim SqlSrvMgmt_cls As clsSqlSrvMgmt = New clsSqlSrvMgmt

            ' The role check and AddLoginToServerRole use conWAESBSysUsrName, while the SQL below
            ' writes the login name literally, so both must name the same login.
            If SqlSrvMgmt_cls.LoginIsServerRoleMember(cnn, "sysadmin", conWAESBSysUsrName) Then
                'Login existiert bereits - nicht weiter tun. 
                Return ThreeStateReturnEnum.YES
            End If

            ' The login is created with password policy and expiration checks off and master as
            ' its default database, and it is enabled in the same batch.
            strSQL = "CREATE LOGIN [WAESBSys] WITH PASSWORD= <PASSWORD_HASH> HASHED, 
                        DEFAULT_DATABASE=[master], DEFAULT_LANGUAGE=[Deutsch], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF;
ALTER LOGIN [WAESBSys] ENABLE;"
            cmd.CommandText = strSQL
            ' ExecuteNonQuery returns -1 for statements that affect no rows, such as CREATE and
            ' ALTER LOGIN, so -1 is taken as success here.
            If cmd.ExecuteNonQuery = -1 Then
                If SqlSrvMgmt_cls.AddLoginToServerRole(cnn, conWAESBSysUsrName, "sysadmin") Then
                    Return ThreeStateReturnEnum.YES
                End If
            End If


            Return ThreeStateReturnEnum.NO

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "Der User " & conWAESBSysUsrName & " kann nicht angelegt werden, bzw. überprüft werden, ob dieser existiert.", clsErrHandler.ExHandlingModeEnum.MSGBOXEX)
            Return ThreeStateReturnEnum.NO
        Finally
            CloseCnnIfOpenedBefore(cnn, CnnOpenedBefore)
        End Try
    End Function

    ''' <summary>
    ''' Updates the label only when the file exists; otherwise the label keeps its previous text.
    ''' The size is shown with one decimal, so 12.34 appears as "12.3 MB", followed by the last
    ''' write time on a second line.
    ''' </summary>
    Private Sub ShowAccessDBFileInfo(strAccDBFullPath As String)
        If IO.File.Exists(strAccDBFullPath) Then
            Dim FileInfo As IO.FileInfo
            Dim FileSizeInMB As Double
            FileInfo = My.Computer.FileSystem.GetFileInfo(strAccDBFullPath)
            FileSizeInMB = New clsIO().GetFileSizeInUnit(strAccDBFullPath, clsIO.FileSizeUnitEnum.Megabytes)
            lblAccDBInfoShow.Text = FileSizeInMB.ToString("0.0 MB") & vbCrLf & FileInfo.LastWriteTime.ToString("dd.MM.yy (HH:mm)")
        End If
    End Sub

    ''' <summary>
    ''' The dialog returns a numeric code, where 0 means cancel. Every action works on _cnnSql and
    ''' the database stored in _SqlSrvDatabase by the combo-box handler. The drop option calls
    ''' CreateSqlCnn(True), like the list and login code, while the others call CreateSqlCnn(False).
    ''' </summary>
    Private Sub btnSqlSBTools_Click(sender As Object, e As EventArgs) Handles btnSqlDBTools.Click

        Dim WorkParam As Integer
        WorkParam = CInt(clsToolsDiv.GetValueFromDialog({0, "Abbrechen", _
                                             1, "Foreign Keys aktivieren (gem. DBInfoFK-Tabelle)", _
                                             2, "Not Trusted Foreign Keys anzeigen/bearbeiten", _
                                             3, "Datenbank leeren", _
                                             4, "Datenbank löschen", _
                                             5, "Entfernen der MS_SSMA_SOURCE Extended Properties", _
                                             6, "RESEED der leeren Tabellen (Identity-Werte von vorne Starten nach DELETE)", _
                                             7, "Identity-Werte der Tabellen anzeigen"},
                                                   "Was möchten Sie tun?", "Eintrag auswählen...", 0, False, 0, "", clsEnums.ShowFormMode.DialogForm))
        Dim SqlSrvMgmt As New clsSqlSrvMgmt
        Select Case WorkParam
            Case 0
                Return
            Case 1
                CreateSqlCnn(False)
                Dim strExc As String = ""
                Me.Cursor = Cursors.WaitCursor
                ' DoEvents lets the wait cursor appear before the long foreign-key call blocks the
                ' UI thread.
                Application.DoEvents()
                ' Error text is collected in strExc by reference. If it is not empty it is shown
                ' in a text window; otherwise a plain OK is shown.
                SqlSrvMgmt.EnableAllForeignKeysOnDBInfoFKTable(_cnnSql, _SqlSrvDatabase, True, 0, strExc)
                Me.Cursor = Cursors.Default
                If Not String.IsNullOrEmpty(strExc) Then
                    Dim frmDisplayText As New TeldaRix.frmDisplayText
                    frmDisplayText.SetDisplayText(strExc)
                    frmDisplayText.Show()
                Else
                    MsgBox("OK")
                End If

            Case 2
                CreateSqlCnn(False)
                SqlSrvMgmt.ShowNotTrustedForeignKeyRecords(_cnnSql, _SqlSrvDatabase)
            Case 3
                ' DefaultButton2 makes Cancel the default, so pressing Enter does not confirm
                ' clearing all data.
                If MsgBox("Sind Sie sicher, dass Sie alle Daten aus der Datenbank LÖSCHEN möchten?", MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "Leeren der Datenbank: " & _SqlSrvDatabase) = MsgBoxResult.Cancel Then
                    Return
                End If
                CreateSqlCnn(False)
                Dim ErrCount As Integer = 0
                Dim strReturn As String = ""
                ' The fixed confirmation string and the DBInfoFK table name are passed along to
                ' ClearDatabase. The error count and log come back by reference, and nothing is
                ' shown when the count is zero.
                SqlSrvMgmt.ClearDatabase(_cnnSql, _SqlSrvDatabase, "IknowWhatIdo", "DBInfoFK",
                                         ErrCount, strReturn)
                If ErrCount > 0 Then
                    MsgBox("Es gab " & ErrCount.ToString & " Fehler!")
                    Dim frmDisplayText As New TeldaRix.frmDisplayText
                    frmDisplayText.SetDisplayText(strReturn)
                    frmDisplayText.Show()
                End If
            Case 4
                If MsgBox("Sind Sie sicher, dass Sie die Datenbank LÖSCHEN möchten?", MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "Leeren der Datenbank: " & _SqlSrvDatabase) = MsgBoxResult.Cancel Then
                    Return
                End If
                CreateSqlCnn(True)
                Dim blnOK As Boolean
                ' After a successful drop, the success message appears only if DatabaseExists
                ' confirms the database is gone. The database list is refreshed in either case.
                blnOK = SqlSrvMgmt.DropDataBase(_cnnSql, _SqlSrvDatabase, "IknowWhatIdo")
                If Not blnOK Then
                    MsgBox("Die Datenbank konnte nicht gelöscht werden. Vermutlich bestehen Zugriffe darauf oder es fehlt die Berechtigung.")
                Else
                    If Not SqlSrvMgmt.DatabaseExists(_cnnSql, _SqlSrvDatabase) Then
                        MsgBox("Datenbank gelöscht / nicht mehr vorhanden.")
                    End If
                End If
                ShowExistingDBList(_cnnSql)

            Case 5
                CreateSqlCnn(False)
                DropAllColumnsAndTablesExtendedProperty(_cnnSql, "MS_SSMA_SOURCE")
            Case 6
                CreateSqlCnn(False)
                Dim ErrCount As Integer = 0
                Dim strReturn As String = ""
                ' The omitted optional argument takes its default value. Unlike the clear option,
                ' this shows OK when no errors occur.
                SqlSrvMgmt.ReseedDatabaseEmptyTables(_cnnSql, _SqlSrvDatabase, , ErrCount, strReturn)
                If ErrCount > 0 Then
                    MsgBox("Es gab " & ErrCount.ToString & " Fehler!")
                    Dim frmDisplayText As New TeldaRix.frmDisplayText
                    frmDisplayText.SetDisplayText(strReturn)
                    frmDisplayText.Show()
                Else
                    MsgBox("OK")
                End If
            Case 7
                CreateSqlCnn(False)
                SqlSrvMgmt.ShowIdentityColumnValues(_cnnSql, _SqlSrvDatabase)
        End Select
    End Sub

    ''' <summary>
    ''' Requires a target database to be selected and the Access file to exist; otherwise it prompts
    ''' and returns, opening the combo-box dropdown in the first case. The OleDb connection is only
    ''' built here; each tool opens it when it needs it. Finally resets both the wait cursor and
    ''' Cursor, so an exception inside a tool does not leave the form busy.
    ''' </summary>
    Private Sub btnAccDBTools_Click(sender As Object, e As EventArgs) Handles btnAccDBTools.Click
        Try
            _cAccessPrepare = New clsAccessPrepare
            Dim accDatabaseFullPath As String = txtAccDBFullPath.Text
            Dim accDBPassword As String = txtAccDBPassword.Text
            If String.IsNullOrEmpty(_SqlSrvDatabase) Then
                MsgBox("Bitte geben Sie zunächst auch an, um welche Datenbank es sich handelt. (WAESB; WAEABDA; etc.)")
                Me.ActiveControl = cboSqlSrvDatabase
                cboSqlSrvDatabase.DroppedDown = True
                Return
            End If

            If Not IO.File.Exists(accDatabaseFullPath) Then
                MsgBox("Die Access-Datenbank" & vbCrLf & clsNullAndNothing.NullStrOrNothing2Value(accDatabaseFullPath, "--keine Angabe--") & vbCrLf & "ist nicht verfügbar!")
                Return
            End If

            ' This replaces the password read from txtAccDBPassword with the one mapped to the
            ' selected database name, so the typed value is never used for the connection.
            accDBPassword = GetAccDbPwdOnSqlSrvDatabaseName(_SqlSrvDatabase)

            Dim accDBFileConnect As New OleDb.OleDbConnection(BuildConnetionString(clsDataSQLTools.DBSysEnum.OleDB_NonSecure, "", accDatabaseFullPath, "", accDBPassword))
            Dim WorkParam As Integer
            ' The menu letters do not follow the codes: entry A returns 3, B returns 1 and C
            ' returns 2. The Select Case below works on these codes.
            WorkParam = CInt(clsToolsDiv.GetValueFromDialog({3, "A) Temp. Daten aus SB-Hauptdatenbank bereinigen", _
                                                 1, "B) Clean WhiteSpace ('' and ' ' -> DBNull)", _
                                                 2, "C) Felder mit Not NULL-Regel, die aber Null-Werte enthalten auflisten", _
                                                 4, "Tabelle öffnen / bearbeiten", _
                                                 5, "SQL-SELECT ausführen (Daten anzeigen)", _
                                                 6, "SQL-Action ausführen"},
                                                       "Tools für die Access-Datenbank", "Eintrag auswählen...", , False, 0, "", clsEnums.ShowFormMode.DialogForm))


            Select Case WorkParam
                Case 0
                    Return
                Case 1
                    Me.Cursor = Cursors.WaitCursor
                    Dim listWorkResult As Generic.List(Of String)
                    ' A result of Nothing means failure and writes "$ERROR$" to lblAccDBInfoShow,
                    ' not to lblWorkIndic. Otherwise the number of entries is shown, and the
                    ' entries are listed one per line.
                    listWorkResult = _cAccessPrepare.CleanTextColumnsWhiteSpaceToDBNull(accDBFileConnect)
                    If listWorkResult IsNot Nothing Then
                        lblWorkIndic.Text = listWorkResult.Count.ToString & " Spalten mit NULL-String-Werten (gefunden/korrigiert)"
                        Dim frmDisplayText As New TeldaRix.frmDisplayText
                        frmDisplayText.SetHeadline("NULL-String-Bereinigung Protokoll")
                        frmDisplayText.SetDisplayText(Join(listWorkResult.ToArray, vbCrLf))
                        frmDisplayText.Show()
                    Else
                        lblAccDBInfoShow.Text = "$ERROR$"
                    End If
                    Me.Cursor = Cursors.Default
                Case 2
                    Me.Cursor = Cursors.WaitCursor
                    Dim listWorkResult As Generic.List(Of String)
                    listWorkResult = _cAccessPrepare.CheckNotNullColumns(accDBFileConnect)
                    If listWorkResult IsNot Nothing Then
                        lblWorkIndic.Text = listWorkResult.Count.ToString & " Felder mit NULL zum Prüfen vorhanden"
                        Dim frmDisplayText As New TeldaRix.frmDisplayText
                        frmDisplayText.SetHeadline("Felder mit NULL zum Prüfen")
                        frmDisplayText.SetDisplayText(Join(listWorkResult.ToArray, vbCrLf))
                        frmDisplayText.Show()
                    Else
                        lblAccDBInfoShow.Text = "$ERROR$"
                    End If
                    Me.Cursor = Cursors.Default

                Case 3
                    ' This comparison is case-sensitive, unlike the OrdinalIgnoreCase check in the
                    ' combo-box handler, so the name must be exactly "WAESB".
                    If _SqlSrvDatabase = "WAESB" Then
                        Me.Cursor = Cursors.WaitCursor
                        _cAccessPrepare.CleanSBMainDBTempData(accDBFileConnect)
                        Me.Cursor = Cursors.Default
                        MsgBox("Temp. Daten bereinigt.")
                    Else
                        MsgBox("Diese Methode ist nur für die SteriBase-MAIN-DB (WAESB) vorgesehen.")
                    End If

                Case 4
                    Dim clsDataTools As New clsDataSQLTools
                    ' InputBox returns an empty string on cancel, which aborts the tool. The
                    ' filter and the sort may stay empty. The summed permission flags open the
                    ' editor with adding, changing, deleting and viewing allowed.
                    Dim TableName As String = InputBox("Table-Name")
                    If String.IsNullOrEmpty(TableName) Then
                        Return
                    End If
                    Dim StrFltr As String = InputBox("SQL-WHERE-Ausdruck für den Filter")
                    StrFltr = StrFltr.Trim
                    Dim StrSortCriteria As String = InputBox("ORDER BY Ausdruck für die Sortierung")
                    StrSortCriteria = StrSortCriteria.Trim
                    Me.UseWaitCursor = True
                    clsDataTools.OpenTableEditorBasicAccessDB(accDBFileConnect, TableName, StrFltr, StrSortCriteria, clsEnums.PermValEnum.DataAdding + clsEnums.PermValEnum.DataChanging + clsEnums.PermValEnum.DataDeleting + clsEnums.PermValEnum.DataView, "Tabelle " & TableName & " bearbeiten")
                    Me.UseWaitCursor = False

                Case 5
                    Dim frmDV As New frmDataViewer
                    Dim strSQLSel As String = ""
                    Dim frmInput As New frmInputBox
                    frmInput.lblPromt.Text = "SQL-SELECT eingeben" & vbCrLf & "(z.B. SELECT * FROM TabelleABC)"
                    frmInput.txtInput.Text = "SELECT * FROM " & vbCrLf & "WHERE "
                    Dim DlgResult As DialogResult = CType(frmInput.ShowDialog, DialogResult)
                    If DlgResult <> Windows.Forms.DialogResult.OK Then Return
                    strSQLSel = frmInput.txtInput.Text.Trim
                    If String.IsNullOrEmpty(strSQLSel) Then Return
                    ' Input shorter than 7 characters after trimming is ignored, so "SELECT" alone
                    ' (6 characters) does nothing.
                    If strSQLSel.Length < 7 Then Return
                    Me.UseWaitCursor = True
                    frmDV.Cnn = accDBFileConnect
                    frmDV.SQLSelect = strSQLSel
                    frmDV.ShowDataGrid(clsEnums.ShowFormMode.NormalForm)
                    Me.UseWaitCursor = False

                Case 6
                    'SQL-Action
                    Dim strSQLSelInput As String = ""
                    Dim frmInput As New frmInputBox
                    frmInput.lblPromt.Text = "SQL-Action eingeben" & vbCrLf & "(z.B. UPDATE TabelleA SET FeldA=0 WHERE FeldA IS NULL)"
                    frmInput.txtInput.Text = "UPDATE / DELETE / INSERT  " & vbCrLf & "WHERE "
                    Dim DlgResult As DialogResult = CType(frmInput.ShowDialog, DialogResult)
                    If DlgResult <> Windows.Forms.DialogResult.OK Then Return
                    strSQLSelInput = frmInput.txtInput.Text.Trim
                    If String.IsNullOrEmpty(strSQLSelInput) Then Return
                    ' The same 7-character minimum applies here, and a second confirmation, with
                    ' Cancel as the default button, is required before the statement runs.
                    If strSQLSelInput.Length < 7 Then Return
                    If MsgBox("Bitte zur Sicherheit nochmals bestätigen, dass Sie die SQL-Action ausführen möchten.", MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Cancel Then
                        Return
                    End If
                    Me.UseWaitCursor = True
                    Dim cmd As OleDb.OleDbCommand = accDBFileConnect.CreateCommand
                    cmd.CommandText = strSQLSelInput
                    Application.DoEvents()
                    Dim RecordsAffected As Integer
                    Dim CnnOpenedBefore As CnnOpenRetEnum = OpenCnn(accDBFileConnect)
                    Try
                        ' ExecuteNonQuery returns the affected row count, which is shown as
                        ' "Return: n". The connection is closed in Finally even when the statement
                        ' fails; the exception then reaches the outer Catch.
                        RecordsAffected = cmd.ExecuteNonQuery
                    Finally
                        accDBFileConnect.Close()
                        CloseCnnIfOpenedBefore(accDBFileConnect, CnnOpenedBefore)
                    End Try

                    Me.UseWaitCursor = False
                    MsgBox("Return: " & RecordsAffected.ToString)

                Case Else
                    Return
            End Select


        Catch ex As Exception
            clsErrHandler.DisplayError(ex, , clsErrHandler.ExHandlingModeEnum.MSGBOXEX)
        Finally
            Me.UseWaitCursor = False
            Me.Cursor = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' Handles ClearTextColumnNullStringsStarted. The "P" format shows a fraction as a percentage,
    ''' so 0.25 appears as about "25.00 %" depending on the culture. Refresh repaints the label at
    ''' once, because the UI thread is busy inside the cleanup call.
    ''' </summary>
    Private Sub _cAccessPrepare_EditColumnStarted(strColNameInfo As String, dblPercent As Double) Handles _cAccessPrepare.ClearTextColumnNullStringsStarted
        lblWorkIndic.Text = strColNameInfo & " " & dblPercent.ToString("P")
        lblWorkIndic.Refresh()
    End Sub

    ''' <summary>
    ''' Same display as the whitespace-cleanup progress, driven by the Not-NULL check so the label
    ''' tracks which column is being examined.
    ''' </summary>
    Private Sub _cAccessPrepare_CheckNotNullColumnsStarted(strColNameInfo As String, dblPercent As Double) Handles _cAccessPrepare.CheckNotNullColumnsStarted
        lblWorkIndic.Text = strColNameInfo & " " & dblPercent.ToString("P")
        lblWorkIndic.Refresh()
    End Sub

#End Region 'sqlSB full Transfer Subs

End Class
