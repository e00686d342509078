' Builds the SQL Server databases the application needs and checks the data moved into them, all
' from handlers on the main form. Creating a database runs in a fixed order: CreateDataBaseDlg
' asks whether to drop an existing database and where to put its files, then creates it. Next,
' CreateDataBaseObjects runs the creation script picked by GetCreateDataBaseSQL, and
' DropAllColumnsAndTablesExtendedProperty removes leftover extended properties. The handlers share
' the form-level connection _cnnSql, which CreateSqlCnn sets up before each step. Name lookups map
' each known database name to an embedded script, a table-name list, an Access password or an
' Access file path, with "$ERROR$" or an empty string for unknown names.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Smo
Imports TeldaRix
Imports TeldaRix.clsDataGrid
Imports TeldaRix.clsDateTimeDivData
Imports TeldaRix.clsEnums
Imports TeldaRix.clsErrHandler
Imports TeldaRix.clsFileBase
Imports TeldaRix.clsFileDialogs
Imports TeldaRix.clsToolsDiv
Imports TeldaRix.frmProgressBar
Imports TeldaRix.frmDisplayText
Imports TeldaRix.clsDataSQLTools
Imports IXLAROSqlSrvMgmt.clsSqlSrvMgmt

Partial Public Class frm_MM
    Inherits System.Windows.Forms.Form

#Region "Create IXLARO-SQL-Database on SQL-Server"

    ''' <summary>
    ''' Opens a dialog to ask for Drop-and-Recreate-questions for a db to be created in
    ''' a SQL-Server database.
    ''' If some steps have been made, like drop the existing database, drop the existing 
    ''' database-Login and database-Owner, create a new empty database, then this is return
    ''' *true*, othwerwise false.
    ''' </summary>
    ''' <param name="cnn">Open and working SqlConnection to the SQL-Server (Instance)</param>
    ''' <param name="strDBName">Name of the new database-Catalog ID</param>
    ''' <returns>A boolean value, indicating success or failure</returns>
    Public Function CreateDataBaseDlg(cnn As SqlClient.SqlConnection, strDBName As String) As Boolean
        ' Login name handed to CreateDataBase, which uses it when it recreates the database
        ' together with its login and owner.
        Const cnsWAESBSysUsrName = "WAESBSys"
        Dim sqlSrvMgmt As New IXLAROSqlSrvMgmt.clsSqlSrvMgmt

        Dim blnDoDrop = False
        Dim strDBFileLocation As String = "", rst As Integer

        Try
            ' An existing database is only replaced if the user confirms; answering No returns
            ' False before anything on the server changes.
            If sqlSrvMgmt.DatabaseExists(cnn, strDBName) Then
                If MsgBox("Die Datenbank " & strDBName & vbCrLf &
                          "existiert bereits." & vbCrLf & vbCrLf &
                          "Soll diese neu erstellt werden, um sicher die aktuelle Struktur zu gewährleisten?" _
                          , vbYesNo + vbDefaultButton2 + vbQuestion) = vbYes Then
                    ' The drop is not done here; the flag is passed to CreateDataBase, which drops
                    ' the database before recreating it.
                    blnDoDrop = True
                Else
                    Return False
                End If
            End If

            ' The choice comes back as the number paired with each caption: 0 cancels, 1 uses the
            ' server's default directory, 2 opens a folder picker, and 3 takes a path typed in by
            ' hand.
            rst = GetValueFromDialog({0, "Abbrechen", 1, "Im SQL-Server-Standard-Verzeichnis",
                                       2, "Verzeichnis über Verzeichnis-Dialog aktiv auswählen (SQL-Server-Dienst muss auf DIESEM Computer installiert sein)",
                                       3, "Verzeichnis auf dem SQL-Server-Computer eingeben (SQL-Server-Dienst ist NICHT auf diesem Computer installiert)"},
                                        "Wo sollen die Daten-Dateien der Datenbank physisch abgelegt werden?",
                                        strDBName, 1, False, 0, , , , , 2)
            Select Case rst
                Case 0 'Cancel:
                    Return False
                Case 1 'Im SQL-Server-Standard-Verzeichnis
                    ' An empty location is passed for the server's default data directory,
                    ' matching the caption of option 1.
                    strDBFileLocation = ""
                Case 2 'Via Folder-Dialog:
                    Dim fd = New clsFileDialogs
                    strDBFileLocation = fd.OpenFolderFromDialog("", "Verzeichnis zur Ablage der SQL-Server-Datenbank " & strDBName)
                    ' Closing the folder dialog without a choice gives an empty path and aborts
                    ' without creating anything.
                    If String.IsNullOrEmpty(strDBFileLocation) Then Return False
                Case 3 'Durch manuelle Eingabe:
                    strDBFileLocation = InputBox(Prompt:="Verzeichnis zur Ablage der SQL-Server-Datenbank " & strDBName,
                                                     Title:="Pfad auf dem SQL-Server-Computer")
                    ' An empty or cancelled InputBox aborts the same way; the typed path is not
                    ' checked here and is used as a path on the server machine.
                    If String.IsNullOrEmpty(strDBFileLocation) Then Return False
            End Select

            'if Exists, and we want to Drop it before re-create it:
            If Not sqlSrvMgmt.CreateDataBase(cnn,
                                             strDBName,
                                             blnDoDrop,
                                             cnsWAESBSysUsrName,
                                             strDBFileLocation,
                                             ,
                                             sqlSrvMgmt.Collatation_Latin1_General_CI_AS) Then
                ' CreateDataBase was called with the drop flag, the login name, the chosen
                ' location and Latin1_General_CI_AS collation; a False result is reported and ends
                ' the dialog.
                MsgBox("Fehler beim Anlegen der Datenbank " & strDBName)
                Return False
            End If

            ' Success is judged by checking again whether the database exists on the server, not
            ' only by the result of CreateDataBase.
            If sqlSrvMgmt.DatabaseExists(cnn, strDBName) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Any exception is shown to the user and turned into False, so callers only have to
            ' check the Boolean result.
            DisplayError(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs the stored creation script for the named database through SMO and returns the value
    ''' ExecuteNonQuery reports, or 0 after an exception has been shown.
    ''' </summary>
    Public Function CreateDataBaseObjects(cnn As SqlClient.SqlConnection, strDBName As String) As Integer
        Dim cnnToCreateObjs As Server
        Dim cnnOpenRet As clsDataSQLTools.CnnOpenRetEnum
        Dim rst As Integer

        Try
            ' OpenCnn's return value records whether the connection was already open, so the
            ' Finally block only closes a connection this method opened.
            cnnOpenRet = OpenCnn(cnn)

            ' SMO's ServerConnection is used instead of a plain SqlCommand because it can run a
            ' script made of several batches separated by GO.
            cnnToCreateObjs = New Server(New ServerConnection(cnn))
            ' ExecuteSql mode sends the statements straight to the server instead of only
            ' capturing them.
            cnnToCreateObjs.ConnectionContext.SqlExecutionModes = SqlExecutionModes.ExecuteSql
            Me.Cursor = Cursors.WaitCursor
            Dim strSql As String = ""
            ' Gives "$ERROR$" for a name with no creation script.
            strSql = GetCreateDataBaseSQL(strDBName)

            rst = cnnToCreateObjs.ConnectionContext.ExecuteNonQuery(strSql)

            Return rst

        Catch ex As Exception
            DisplayError(ex)
            Return 0
        Finally
            ' Runs on both success and failure, so a connection this method opened does not stay
            ' open.
            CloseCnnIfOpenedBefore(cnn, cnnOpenRet)
        End Try

    End Function

    ''' <summary>
    ''' Only WAESB has a post-transfer script; every other name gives an empty string, which means
    ''' there is nothing to run. "$ERROR$" is returned only when reading the resource throws.
    ''' </summary>
    Public Function GetPostTransferScriptOnSqlSrvDatabaseName(strDBName As String) As String
        Try
            Dim strPostTransferSql As String = ""
            Select Case strDBName
                Case WAEDBNameEnum.WAESB.ToString
                    strPostTransferSql = My.Resources.PostImp_WAESB.ToString
                Case Else
                    strPostTransferSql = ""
            End Select
            Return strPostTransferSql

        Catch ex As Exception
            DisplayError(ex)
            Return "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' Maps a database name to its embedded creation script by comparing it with the WAEDBNameEnum
    ''' member names; callers must treat "$ERROR$" as an unknown name.
    ''' </summary>
    Public Function GetCreateDataBaseSQL(strDBName As String) As String

        Dim strCreateDbSql As String = ""
        Select Case strDBName
            Case WAEDBNameEnum.WAESB.ToString
                strCreateDbSql = My.Resources.Create_WAESB.ToString
            Case WAEDBNameEnum.WAESBUsrLog.ToString
                strCreateDbSql = My.Resources.Create_WAESBUsrLog.ToString
            Case WAEDBNameEnum.IXLAROSecPha.ToString
                strCreateDbSql = My.Resources.Create_IXLAROSecPha.ToString
            Case WAEDBNameEnum.WAEHL7.ToString
                strCreateDbSql = My.Resources.Create_WAEHL7.ToString
            Case WAEDBNameEnum.WAEABDA.ToString
                strCreateDbSql = My.Resources.Create_WAEABDA.ToString
            Case WAEDBNameEnum.IXLAROToolTbl.ToString
                strCreateDbSql = My.Resources.Create_IXLAROToolTbl.ToString
            Case Else
                strCreateDbSql = "$ERROR$"
        End Select

        Return strCreateDbSql

    End Function

    ''' <summary>
    ''' Same name mapping as GetCreateDataBaseSQL, but it returns the embedded table-name XML for
    ''' the database, with "$ERROR$" for unknown names.
    ''' </summary>
    Public Function GetTableNamesXml(strDBName As String) As String

        Dim strTblNames As String = ""
        Select Case strDBName
            Case WAEDBNameEnum.WAESB.ToString
                strTblNames = My.Resources.TblNames_WAESB.ToString
            Case WAEDBNameEnum.WAESBUsrLog.ToString
                strTblNames = My.Resources.TblNames_WAESBUsrLog.ToString
            Case WAEDBNameEnum.IXLAROSecPha.ToString
                strTblNames = My.Resources.TblNames_IXLAROSecPha.ToString
            Case WAEDBNameEnum.WAEHL7.ToString
                strTblNames = My.Resources.TblNames_WAEHL7.ToString
            Case WAEDBNameEnum.WAEABDA.ToString
                strTblNames = My.Resources.TblNames_WAEABDA.ToString
            Case WAEDBNameEnum.IXLAROToolTbl.ToString
                strTblNames = My.Resources.TblNames_IXLAROToolTbl.ToString
            Case Else
                strTblNames = "$ERROR$"
        End Select

        Return strTblNames

    End Function

    ''' <summary>
    ''' Compares record counts after a transfer. The table must have the columns Name, RecCntAcc,
    ''' RecCntSqlInit and RecCntSql.
    ''' </summary>
    Private Shared Sub DoRecCntDiffCheck(dtAccTblNames As DataTable)
        Dim dvwDifferent As DataRow()
        Dim strDiffMsgText = ""
        Dim frm As New frmDisplayText
        ' A table passes when the SQL count equals the rows already there before the transfer plus
        ' the rows read from Access. For example, RecCntSqlInit 5 and RecCntAcc 120 pass with
        ' RecCntSql 125 but are listed with 124.
        dvwDifferent = dtAccTblNames.Select("[RecCntAcc] + [RecCntSqlInit]<>RecCntSql")

        If dvwDifferent.Length > 0 Then
            ' The differences are written as semicolon-separated lines with a header row, so the
            ' shown text can be copied as CSV.
            strDiffMsgText = "Table;RecCntSqlInit;RecCntAcc;RecCntSql" & vbCrLf
            For Each rowDiffer In dvwDifferent
                strDiffMsgText &= rowDiffer.Item("Name") & ";" & rowDiffer.Item("RecCntSqlInit") & ";" & rowDiffer.Item("RecCntAcc") & ";" & rowDiffer.Item("RecCntSql") & vbCrLf
            Next
        Else
            strDiffMsgText = ""
        End If

        If String.IsNullOrEmpty(strDiffMsgText) Then
            strDiffMsgText = "(keine Abweichungen gefunden.)"
            frm.SetHeadline("Prüfung der Anzahl der Datensätze in den transferierten Tabellen.")
        Else
            frm.SetHeadline("Prüfung der Anzahl der Datensätze in den transferierten Tabellen." & vbCrLf &
                              "ABWEICHUNGEN gefunden für diese Tabelle(n):")
            frm.Text = "WARNUNG !!!"
            frm.BackColor = Color.OrangeRed
        End If

        frm.SetDisplayText(strDiffMsgText)
        ' The result window is shown without blocking, so it stays open next to the form whether
        ' or not differences were found.
        frm.Show()

        ' When there are differences, a modal error box follows as well, so the warning cannot be
        ' missed while the non-modal window sits behind other windows.
        If dvwDifferent.Length > 0 Then MsgBox("Abweichung bei den migrierten Datensätzen für die angegebene(n) Tabelle(n)!!",
                                                 vbCritical + vbOKOnly, "ACHTUNG - FEHLER beim Transfer!")

    End Sub

    ''' <summary>
    ''' Drops every extended property with the given name, first from columns and then from tables.
    ''' It returns the number of drop calls made, or -1 after an exception, and statements already
    ''' run before the error stay in effect.
    ''' </summary>
    Public Function DropAllColumnsAndTablesExtendedProperty(cnn As SqlClient.SqlConnection, strExtPrpName As String) As Integer
        Dim cmd As SqlCommand, sql As String, rst As Integer, cnnOpenRet As clsDataSQLTools.CnnOpenRetEnum
        Dim rstCnt As Integer = 0

        Try

            ' The connection is left in the state it was in before, through CloseCnnIfOpenedBefore
            ' in Finally.
            cnnOpenRet = OpenCnn(cnn)
            cmd = cnn.CreateCommand

            'it seems to be a SSMS-Bug; but if you enter in the table-properties a New extended properties, Then a "MS_SSMA_SOURCE" extended property 
            'will be inserted with the column-name = *NULL*. You cann not remove this manually, BUT this code here can remove these columns:

            sql = "
                    SELECT 
                        e.name AS [Name],
                        s.name AS [Schema],
                        o.name AS [Table],
                        c.name AS [Column],
                        e.value
                    FROM sys.extended_properties e
                        INNER JOIN sys.objects o
                        ON e.major_id = o.object_id
                        INNER JOIN sys.schemas s
                        ON o.schema_id = s.schema_id
                        INNER JOIN sys.columns c
                        ON o.object_id = c.object_id
                        AND e.minor_id = c.column_id
                    WHERE e.[name] = '" & Replace(strExtPrpName, "'", "''") & "';"

            ' Matching e.minor_id to column_id limits this result to properties attached to
            ' columns.
            Dim dtColumnsWithExtendetProperties = GetDataTableByReader(cnn, sql)

            For Each row As DataRow In dtColumnsWithExtendetProperties.Rows
                sql = "exec sp_dropextendedproperty @name=@ExtPrpName,@level0type='schema',@level0name=@Schema,@level1type='table',@level1name=@Table,@level2type='column',@level2name=@Column;"
                cmd.CommandText = sql
                ' A single command object is reused for every row, so the parameters from the
                ' previous row must be cleared before adding new ones.
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@ExtPrpName", strExtPrpName)
                cmd.Parameters.AddWithValue("@Schema", row.Item("Schema"))
                cmd.Parameters.AddWithValue("@Table", row.Item("Table"))
                cmd.Parameters.AddWithValue("@Column", row.Item("Column"))
                rst = cmd.ExecuteNonQuery
                ' Counts each drop call, not rows affected, so the total equals the number of
                ' properties processed.
                rstCnt += 1
            Next

            sql = "SELECT 
                    e.name AS [Name],
                    s.name AS [Schema],
                    o.name AS [Table],
                    e.value 
                 FROM 
                    sys.extended_properties e
                    INNER JOIN sys.all_objects o ON e.major_id = o.object_id 
                    INNER JOIN sys.schemas s on o.schema_id = s.schema_id     
                 WHERE e.name = '" & Replace(strExtPrpName, "'", "''") & "';"

            ' This query has no minor_id filter. Because the column-level properties are already
            ' gone, the rows left with this name are the ones on the tables themselves.
            Dim dtAccTables As DataTable = GetDataTableByReader(cnn, sql)

            For Each row As DataRow In dtAccTables.Rows
                ' The table-level drop has no level2 arguments and only names the schema and
                ' table.
                sql = "exec sp_dropextendedproperty @name=@ExtPrpName,@level0type='schema',@level0name=@Schema,@level1type='table',@level1name=@Table;"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@ExtPrpName", strExtPrpName)
                cmd.Parameters.AddWithValue("@Schema", row.Item("Schema"))
                cmd.Parameters.AddWithValue("@Table", row.Item("Table"))
                rst = cmd.ExecuteNonQuery
                rstCnt += 1
            Next row

            Return rstCnt

        Catch ex As Exception
            DisplayError(ex)
            Return -1
        Finally
            CloseCnnIfOpenedBefore(cnn, cnnOpenRet)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Looks up the Access password by database name after converting it to upper case, so the
    ''' match ignores case. WAEHL7 has no password, and unknown names fall back to the password
    ''' typed on the form.
    ''' </summary>
    Public Overloads Function GetAccDbPwdOnSqlSrvDatabaseName(strSqlSrvDatabaseName As String) As String

        strSqlSrvDatabaseName = strSqlSrvDatabaseName.ToUpper

        Select Case strSqlSrvDatabaseName
            Case "WAESB", "WAESBUSRLOG", "IXLAROSECPHA"
                Return "<ACCESS_DB_PASSWORD_MAIN>"
            Case "WAEABDA"
                Return "<ACCESS_DB_PASSWORD_ABDA>"
            Case "WAEHL7"
                Return "" 'standard leer
            Case "IXLAROTOOLTBL"
                Return "<ACCESS_DB_PASSWORD_TOOLTBL>"
            Case Else
                Return txtAccDBPassword.Text

        End Select

    End Function

    ''' <summary>
    ''' Resolves the Access source file for a SQL database name. It returns an empty string when the
    ''' application's database list file is missing.
    ''' </summary>
    Public Overloads Function GetAccDbFullPathOnSqlSrvDatabaseName(strSqlSrvDatabaseName As String) As String

        strSqlSrvDatabaseName = strSqlSrvDatabaseName.ToUpper

        Dim strApplDBsFullPath As String = GetApplDBsFileFullPath()

        If Not File.Exists(strApplDBsFullPath) Then Return ""

        '----------
        Dim strMDBDBID As String = ""
        Dim strMDBFullPath As String
        ' Each SQL database name maps to its database ID in the application's database list; an
        ' unknown name is looked up with an empty ID.
        Select Case strSqlSrvDatabaseName
            Case "WAESB"
                strMDBDBID = "MAINDB"
            Case "WAESBUSRLOG"
                strMDBDBID = "USRLOG"
            Case "IXLAROSECPHA"
                strMDBDBID = "WAESECPHA"
            Case "WAEABDA"
                strMDBDBID = "ARTSTA"
            Case "WAEHL7"
                strMDBDBID = "HL7"
            Case "IXLAROTOOLTBL"
                strMDBDBID = "WAETOOLTBL"
            Case Else
                strMDBDBID = ""
        End Select

        strMDBFullPath = GetDBFileFullPathFromApplDBs(strMDBDBID)

        Return strMDBFullPath

    End Function

    ''' <summary>
    ''' Handles bulk-copy progress. The cumulative number of copied rows goes straight into the
    ''' progress bar, so the bar's Maximum must be set to at least the row count beforehand, because
    ''' ProgressBar.Value throws outside its range.
    ''' </summary>
    Private Sub OnSqlRowsCopied(sender As Object, args As System.Data.SqlClient.SqlRowsCopiedEventArgs)
        Debug.Print("Copied {0} so far...", args.RowsCopied)
        pgbRecords.Value = CInt(args.RowsCopied)
        pgbRecords.Update()
        Me.Refresh()
        ' DoEvents lets the form repaint during the copy, which otherwise blocks the UI thread.
        Application.DoEvents()
    End Sub

    Private Sub btnStartTransfer_Click(sender As Object, e As EventArgs) Handles btnStartTransfer.Click

        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()

        ' The Recover-mode checkbox decides between HistoryRecover and InitTransfer; the second
        ' argument tells DoTransfer whether to skip preparing the history database.
        DoTransfer(IIf(cbxRecoverMode.Checked, TransferModeEnum.HistoryRecover, TransferModeEnum.InitTransfer),
                   cbxSkipPrepareHistroyDB.Checked)

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Fills the server combo box with the instances found. The existing items are not cleared, so
    ''' each click appends the list again.
    ''' </summary>
    Private Sub btnListSQLSrvInstanzes_Click(sender As Object, e As EventArgs) Handles btnListSQLSrvInstanzes.Click

        Dim dtblInstance As DataTable = Nothing

        Me.Cursor = Cursors.WaitCursor
        dtblInstance = New clsDataSQLTools().GetSQLSrvInstancesTbl()
        Me.Cursor = Cursors.Default

        'Enumerate
        If dtblInstance.Rows.Count > 0 Then
            'list the instances
            For Each row As DataRow In dtblInstance.Rows
                ' Each entry is built as first column, backslash, second column of the instance
                ' table, giving "Server\Instance".
                cboSqlSrvName.Items.Add(row(0).ToString & "\" & row(1).ToString)
            Next
            ' The local WAESQL instance is always offered when at least one instance was found,
            ' even if it was not among them.
            cboSqlSrvName.Items.Add("localhost\WAESQL")
            ' Preselects the first entry only when exactly one instance was found; the added local
            ' entry is not counted.
            If dtblInstance.Rows.Count = 1 Then
                cboSqlSrvName.SelectedIndex = 0
            End If
            cboSqlSrvName.DroppedDown = True
        Else
            'no instances to list:
            MsgBox("Die Automatische Suche konnte zunächst keine SQL-Server-Instanzen detektieren." & vbCrLf &
                   "Bitte führen Sie die Suche ggf. erneut aus bzw. geben Sie den SQL-Server manuell an (z.B. MyServerName\SQLEXPRESS)" & vbCrLf & vbCrLf &
                   "(SQL-Server im Netzwerk werden ggf. nicht zuverlässig detektiert, wenn diese nicht auf dem Standard-Port erreichbar sind. Der Dienst 'SQL Server Browser' muss aktiviert sein, damit die Instanzen gefunden werden können.)")
            ' When nothing is found, the server name saved in the settings is put back into the
            ' combo box.
            cboSqlSrvName.Text = My.Settings.SqlSrvName 'set to default name
        End If

    End Sub

    ''' <summary>
    ''' Returns the table of visible SQL Server instances from SqlDataSourceEnumerator. On an
    ''' exception it shows the message and returns Nothing, so callers must check for Nothing.
    ''' </summary>
    Public Function GetSQLSrvInstancesTbl() As DataTable

        Dim dtblSources As DataTable = Nothing

        Try
            Dim sqlServers As System.Data.Sql.SqlDataSourceEnumerator = System.Data.Sql.SqlDataSourceEnumerator.Instance
            dtblSources = sqlServers.GetDataSources
            Return dtblSources
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try

    End Function

    Private Sub txtAccDBFullPath_Validated(sender As Object, e As EventArgs) Handles txtAccDBFullPath.Validated
        Dim strDBFullPath As String = txtAccDBFullPath.Text

        If Not String.IsNullOrEmpty(strDBFullPath) Then
            ' File details are refreshed only after a non-empty path passes validation, not on
            ' every keystroke.
            ShowAccessDBFileInfo(strDBFullPath)
        End If

    End Sub

    ''' <summary>
    ''' Creates a single database named by _SqlSrvDatabase by running the dialog, the object script
    ''' and the clean-up of extended properties in that order, then enables the transfer button.
    ''' </summary>
    Private Sub btnStartCreateDataBase_Click(sender As Object, e As EventArgs) Handles btnStartCreateDataBase.Click
        Dim strSqlDBName As String = _SqlSrvDatabase
        Dim frmPb As New frmProgressBar
        Try
            Dim strMsgTitel = "SteriBase SQL-Server-Setup"
            Dim strHeadline = "Datenbank " & strSqlDBName & " anlegen..."

            If MsgBox("Diese Methode sollte nur in Ausnahmefällen verwendet werden, wenn die Methode 'alle Datenbanken anlegen' nicht funktioniert.",
                                      vbOKCancel) = vbCancel Then Exit Sub

            ' The connection has to be created before CreateDataBaseDlg, which works on _cnnSql.
            CreateSqlCnn(True)

            ' A False result covers both a user cancel and a real failure, and both show the same
            ' error message.
            If Not CreateDataBaseDlg(_cnnSql, strSqlDBName) Then
                MsgBox("Fehler beim Erstellen der Datenbank " & strSqlDBName)
                Exit Sub
            End If

            '-------------------------------

            Me.Cursor = Cursors.WaitCursor
            frmPb.Init1(0, 100, 1, strMsgTitel, strHeadline, intShowFormMode:=1)
            frmPb.Refresh()

            frmPb.AnimateBar1(100)
            ' The result is not checked; errors inside CreateDataBaseObjects are shown there and
            ' return 0.
            CreateDataBaseObjects(_cnnSql, strSqlDBName)

            ' The connection is built again with False before the clean-up, so the following calls
            ' run on a fresh _cnnSql.
            CreateSqlCnn(False)

            'it seems to be a SSMS-Bug; but if you enter in the table-properties a New extended properties, Then a "MS_SSMA_SOURCE" extended property 
            'will be inserted with the column-name = *NULL*. You cann not remove this manually, BUT this code here can remove these columns:
            DropAllColumnsAndTablesExtendedProperty(_cnnSql, "MS_SSMA_SOURCE")

            Me.Cursor = Cursors.Default
            Application.DoEvents()
            frmPb.CloseForm()

            ' Transfer is enabled only once creation has reached this point without an exception.
            btnStartTransfer.Enabled = True

            ShowExistingDBList(_cnnSql)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Closing the progress form in Finally also covers the exit paths that leave early or
            ' go through Catch.
            frmPb.CloseForm()
            frmPb = Nothing
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Shows the server's properties and the existing databases for the chosen server, and checks
    ''' that the login holds the sysadmin role.
    ''' </summary>
    Private Sub btnTestSqlSrvCnn_Click(sender As Object, e As EventArgs) Handles btnTestSqlSrvCnn.Click
        Dim strSqlSrvCnnInfos = ""

        Me.txtSqlSrvInfosShow.Clear()
        CreateSqlCnn(True)

        ' CreateSqlCnn leaves _cnnSql as Nothing when no connection could be built, so the server
        ' list is opened for the user to pick a server.
        If _cnnSql Is Nothing Then
            cboSqlSrvName.Select()
            cboSqlSrvName.DroppedDown = True
            Exit Sub
        End If

        Try
            Dim strSqlSrvName = cboSqlSrvName.Text.Trim
            WarnLongServerName(strSqlSrvName)
            _cnnSql.Open()

            Dim svr As Server = New Server(New ServerConnection(_cnnSql))

            Dim strSqlConProps = ""
            Dim blnSysAdminRolMember As Boolean

            ' A login without the sysadmin role only triggers a warning; the properties are still
            ' shown and the login button is still enabled.
            blnSysAdminRolMember = (New IXLAROSqlSrvMgmt.clsSqlSrvMgmt).LoginIsServerRoleMember(_cnnSql, "sysadmin")
            If Not blnSysAdminRolMember Then
                MsgBox("Das aktuell verwendete SQL-Server-Login hat KEINE SYSADMIN-Role!")
            End If

            strSqlSrvCnnInfos = "Version:" & svr.Information.VersionString &
                               vbCrLf & "Edition: " & svr.Edition &
                               vbCrLf & "NetName: " & svr.NetName &
                               vbCrLf & "Service-Account: " & svr.ServiceAccount &
                               vbCrLf & "DB-Verzeichnis: " & svr.DefaultFile &
                               vbCrLf & "Log-Verzeichnis: " & svr.DefaultLog &
                               vbCrLf & "Backup-Verzeichnis: " & svr.BackupDirectory &
                               vbCrLf & "Language: " & svr.Language &
                               vbCrLf & "Colatition: " & svr.Collation &
                               vbCrLf & "Sql-Sort-Order: " & svr.SqlSortOrderName &
                               vbCrLf & "TCP enabled: " & svr.TcpEnabled.ToString &
                               vbCrLf & "ServerType: " & svr.ServerType.ToString &
                               vbCrLf & "DatabaseEngineType: " & svr.DatabaseEngineType.ToString &
                               vbCrLf & "Login ist SysAdmin: " & IIf(blnSysAdminRolMember, "JA", "NEIN")
            Me.txtSqlSrvInfosShow.Text = strSqlSrvCnnInfos

            ShowExistingDBList(_cnnSql)

            ' The test connection is closed and released, so later actions must create it again
            ' through CreateSqlCnn.
            _cnnSql.Close()
            _cnnSql = Nothing

            ' Creating the system admin login is allowed only after one test connection has
            ' succeeded.
            btnCreateSBSysAdminLogin.Enabled = True

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

End Class
