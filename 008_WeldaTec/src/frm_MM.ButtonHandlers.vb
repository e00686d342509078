' Partial class of the main setup form with the button handlers that prepare a SQL Server machine:
' creating the update share folder, restoring databases from bak files, generating login lists
' with random passwords, and opening helper forms. Most database actions first check that the
' program runs on the SQL Server host, then work through the form's connection built by
' CreateSqlCnn and the SMO helpers in clsSqlSrvMgmt. Database restores depend on the share folder
' existing, so the share button must be run before the restore button. The connection fields and
' login settings (_SqlSrvName, _SqlSrvUser, _SqlSrvPassword, _SqlSrvTrustedConnection) are shared
' state that these handlers read.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports TeldaRix
Imports TeldaRix.clsDataSQLTools
Imports SBBaseLib.clsTransAcc2SQLSrv
Imports TeldaRix.clsEnums
Imports IXLAROSqlSrvMgmt

Partial Public Class frm_MM
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block ensures the base form is disposed even if disposing the components
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub


    ''' <summary>
    ''' Creates the update share directory (or reuses it if it already exists), writes a readme into
    ''' it and shows instructions for setting up share and file-system rights by hand.
    ''' </summary>
    Private Sub btnCreateIXLAROUpdShareFolder_Click(sender As Object, e As EventArgs) Handles btnCreateIXLAROUpdShareFolder.Click

        Dim sqlSrvServicName As String = ""
        Dim errMsg As String = ""
        Dim IXLAROUpdateSharePath As String = ""

        Dim sqlCommand As SqlCommand

        ' The connection is rebuilt before opening it, so each click uses the current server
        ' settings.
        CreateSqlCnn(True)

        Try
            Me.cnnSql.Open()
            Dim SqlSrvMgmt As New clsSqlSrvMgmt

            ' Directory creation only makes sense on the server itself, because the SQL Server
            ' service account must reach the folder locally; errMsg is filled by the check and
            ' appended to the message.
            If Not SqlSrvMgmt.IsThisMaschineTheSqlSrvHost(Me.cnnSql, , , errMsg) Then
                errMsg = "Dieses Setup wird vermutlich nicht auf dem Computer ausgeführt, auf dem auch der ausgewählte SQL-Server-Dienst läuft." & vbCrLf & _
                         "Um diese Aktion auszuführen, bitte dieses Setup direkt auf der SQL-Server-Maschine ausführen." & vbCrLf & _
                         vbCrLf & _
                         errMsg

                MsgBox(errMsg)

                ' Exit Sub inside the Try still passes through the Finally block, so the
                ' connection is closed on this path too.
                Exit Sub
            End If

            ' SQL-Server-Instanz-Name ist der Service-Name OHNE "MSSQL$" davor
            sqlCommand = Me.cnnSql.CreateCommand

            IXLAROUpdateSharePath = GetIXLAROUpdateSharePath()

            ' Reads the account of a SQL Server service running under a per-instance virtual
            ' account; it is only shown in the instructions text.
            sqlCommand.CommandText = "SELECT service_account FROM sys.dm_server_services WHERE service_account LIKE 'NT Service\MSSQL$%'"

            ' If no service matches, the scalar is Nothing and the account part of the message
            ' stays empty.
            sqlSrvServicName = CStr(sqlCommand.ExecuteScalar())

            Dim DirInfo As IO.DirectoryInfo = Nothing
            ' An existing directory is not an error: the code still builds DirInfo so the readme
            ' and instructions are written as for a new folder.
            If IO.Directory.Exists(IXLAROUpdateSharePath) Then
                MsgBox("Das Verzeichnis" & vbCrLf & IXLAROUpdateSharePath & vbCrLf & "ist bereits vorhanden.")
                DirInfo = New IO.DirectoryInfo(IXLAROUpdateSharePath)
            Else

                Try
                    DirInfo = IO.Directory.CreateDirectory(IXLAROUpdateSharePath)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                    ' A failed creation ends the handler; the outer Finally still closes the
                    ' connection.
                    Exit Sub
                End Try
            End If

            If Not DirInfo Is Nothing Then
                Dim fDisplay As New TeldaRix.frmDisplayText

                fDisplay.Owner = Me
                Dim MsgRights As String = "Verzeichnis " & vbCrLf & _
                    IXLAROUpdateSharePath & vbCrLf & _
                    "angelegt." & vbCrLf & _
                    "Sie müssen nun noch die Berechtigungen setzen und die Freigabe einrichten." & vbCrLf & _
                    "Volle Rechte auf Dateisystem UND Freigabe benötigen der Service-Account, unter dem der SQL-Server läuft (" & sqlSrvServicName & ")" & vbCrLf & _
                    "und ggf. die 'echten' Windows-Benutzer (SteriBase-User)." & vbCrLf & _
                    "(letztere könnten z.B. einfach über dies Win-System-Gruppe 'Authentifizierte Benutzer' gesetzt werden.)" & vbCrLf & _
                    "Verwenden Sie dafür das Kontextmenü 'Eigenschaften' des Verzeichnisses und darin dann die Registerkarten 'Freigabe' und 'Sicherheit'"

                fDisplay.txtDisplayText.Text = MsgRights
                fDisplay.lblHeadline.Text = "Infos zur Freigabe und Berechtigung"
                fDisplay.Show()

                ' The readme holds the same rights text as the dialog and replaces any earlier
                ' readme, since append is False.
                My.Computer.FileSystem.WriteAllText(IO.Path.Combine(IXLAROUpdateSharePath, "!ReadMe.txt"), "Infos zu Freigabe und Berechtigung" & vbCrLf & vbCrLf & MsgRights, False)

                clsToolsDiv.ShowWinExplorer(IXLAROUpdateSharePath, clsEnums.ProcessWindowStyleEnum.Normal)
            Else

                MsgBox("Das Verzeichnis konnte nicht gefunden bzw. erstellt werden")
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Runs on every exit path, including the early Exit Sub statements above.
            Me.cnnSql.Close()
        End Try

    End Sub

    Private Sub btnSQLSrvConfigMgr_Click(sender As Object, e As EventArgs) Handles btnSQLSrvConfigMgr.Click

        Dim SqlSrvMgmt As New clsSqlSrvMgmt

        SqlSrvMgmt.OpenSqlSrvConfigMgr()

    End Sub


    ''' <summary>
    ''' Restores one or all databases of WAEDBNameEnum from bak files: the user picks the target,
    ''' then for each database a dialog confirms creation, a bak file is found or chosen, copied
    ''' into the share folder and restored from there.
    ''' </summary>
    Private Sub btnStartCreateDataBaseAll_Click(sender As Object, e As EventArgs) Handles btnStartCreateDataBases.Click

        Try
            CreateSqlCnn(True)

            Dim SqlMgmt As New clsSqlSrvMgmt
            Dim smoServer As Server = Nothing
            Dim errMsg As String = ""
            Dim IXLAROUpdateSharePath As String

            ' Restores read the bak from the share folder path, so this must run on the SQL Server
            ' host.
            If Not SqlMgmt.IsThisMaschineTheSqlSrvHost(Me.cnnSql, , , errMsg) Then
                errMsg = "Dieses Setup wird vermutlich nicht auf dem Computer ausgeführt, auf dem auch der ausgewählte SQL-Server-Dienst läuft." & vbCrLf & _
                         "Um diese Aktion auszuführen, bitte dieses Setup direkt auf der SQL-Server-Maschine ausführen." & vbCrLf & _
                         vbCrLf & _
                         errMsg

                MsgBox(errMsg)

                Exit Sub
            End If

            Dim smoLogIn As New TeldaRix.clsLogIn

            ' The SMO login mirrors the form's connection settings: Windows authentication, or SQL
            ' user and password.
            If Me._SqlSrvTrustedConnection Then
                smoLogIn.TrustedConnection = True
            Else
                smoLogIn.TrustedConnection = False
                smoLogIn.UsrName = Me._SqlSrvUser
                smoLogIn.PWD = Me._SqlSrvPassword
            End If


            SqlMgmt.CreateSmoServerObj(smoServer, Me._SqlSrvName, smoLogIn, True)

            ' nur wenn der neue SQL-Server im System ist!
            IXLAROUpdateSharePath = GetIXLAROUpdateSharePath()

            ' The share folder is created by the share button handler; without it there is nowhere
            ' to copy the bak files, so the handler stops.
            If Not IO.Directory.Exists(IXLAROUpdateSharePath) Then
                MsgBox("Das IXLAROUpdateShare-Verzeichnis konnte nicht gefunden werden." & vbCrLf & _
                       "(" & IXLAROUpdateSharePath & ")" & vbCrLf & _
                       "Bitte diese Verzeihnis zunächst anlegen/prüfen!")
                Exit Sub
            End If

            ' Builds a pick list from the enum values keyed by the ID column.
            Dim dtResult As DataTable = clsEnums.EnumToDataTable(GetType(WAEDBNameEnum), "ID", " ", "", "", False, "(n/a)")

            ' ID 0 is an extra entry meaning all databases; sorting the view on the ID column puts
            ' it in numeric order with the enum rows.
            dtResult.Rows.Add(New Object() {0, "ALLE DATENBANKEN anlegen"})
            dtResult.PrimaryKey = New DataColumn() {dtResult.Columns(0)}
            dtResult.DefaultView.Sort = dtResult.Columns(0).ColumnName

            Dim selectedID As Integer = CInt(clsToolsDiv.GetValueFromDialog(dtResult,
                                               "Welche Datenbank(en) möchten Sie anlegen?", "Datenbanken anlegen",
                                               "0", 0, "0", False, -1, dtResult.Columns(0).ColumnName,
                                               clsEnums.ShowFormMode.SelectListWithBtns2))
            ' The check treats -1 as no selection, the same value handed to the dialog call.
            If selectedID = -1 Then Exit Sub


            Dim DBNameCur As String = ""
            Dim DBEnumCur As WAEDBNameEnum
            Dim ArrAllDBs As New List(Of WAEDBNameEnum)

            ' 0 expands to every enum value; any other ID is cast back to the single chosen enum
            ' member.
            If selectedID = 0 Then
                For Each DBEnumCur In [Enum].GetValues(GetType(WAEDBNameEnum))
                    ArrAllDBs.Add(DBEnumCur)
                Next
            Else
                ArrAllDBs.Add(CType(selectedID, WAEDBNameEnum))
            End If

            For Each DBEnumCur In ArrAllDBs


                ' The normal cursor is restored before each creation dialog, and the wait cursor
                ' is set only once the user has confirmed.
                Me.Cursor = Cursors.Default

                DBNameCur = DBEnumCur.ToString


                Dim cresult As Boolean = CreateDataBaseDlg(Me.cnnSql, DBNameCur)

                ' A database the dialog does not confirm is skipped and the loop moves to the next
                ' one.
                If Not cresult Then Continue For


                '------------------------------------------------------
                Me.Cursor = Cursors.WaitCursor

                Dim IMPORT_BAK_FROM_DISK As Boolean = True


                If IMPORT_BAK_FROM_DISK Then
                    ' sehr häufiger Fehler beim Restore*.bak-File (Medium Fehler - Windows-Dateisystemfehler), 
                    ' daher erst MANUELL ohne SQL-Server-Management (unter Probe auf SrvMgrmt-Path bzw. mehrfach testen, ob der Fehler immer wieder auftritt)
                    Dim bakFilepath As String = ""
                    Dim bakFilepathShare As String = ""
                    ' bak files are looked up next to the running program, in "bak" or, when the
                    ' migration checkbox is set, in "bak\5.00-Migr".
                    Dim bakRootDir As String = IO.Path.Combine(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location), If(Me.cbxUse500DBsMigr.Checked, "bak\5.00-Migr", "bak"))
                    Dim bakFileNameNew As String = ""
                    Dim bakRootDirInfo As New IO.DirectoryInfo(bakRootDir)
                    ' For a database named WAESB the pattern is "WAESB~*.bak", so files must start
                    ' with the database name followed by a tilde.
                    Dim bakFileNameFilter As String = DBNameCur & "~*.bak"
                    Dim IOBakFiles() As IO.FileInfo

                    IOBakFiles = bakRootDirInfo.GetFiles(bakFileNameFilter)
                    ' Exactly one match is used without asking; with none the user may browse for
                    ' a file; with several the user picks from a list.
                    If IOBakFiles.Count = 1 Then
                        bakFileNameNew = IOBakFiles(0).Name
                        bakFilepath = IOBakFiles(0).FullName
                    ElseIf IOBakFiles.Count = 0 Then
                        If MsgBox($"Es wurde keine für diese Datenbank ({DBNameCur}) passende bak-Datei im Verzeichnis ({bakRootDir}) gefunden!" & vbCrLf & $"Möchten Sie eine bak-Datei aktiv auswählen?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                            Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog

                            OpenFileDialog1.Title = $"bak-Datei für Datenbank {DBNameCur} auswählen..."

                            OpenFileDialog1.InitialDirectory = bakRootDir

                            OpenFileDialog1.ShowDialog(Me)

                            bakFilepath = OpenFileDialog1.FileName
                        Else
                            bakFilepath = ""
                        End If
                    Else
                        If MsgBox($"Es wurden mehrere bak-Dateien für diese Datenbank ({DBNameCur}) im Verzeichnis ({bakRootDir}) gefunden!" & vbCrLf & $"Möchten Sie eine bak-Datei aktiv auswählen?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                            Dim idx As Integer
                            ' The list holds pairs of value and display text: two files give four
                            ' entries, full path then file name for each.
                            Dim arrListEntries(IOBakFiles.Length * 2 - 1) As Object

                            For idx = 0 To IOBakFiles.Length - 1
                                arrListEntries(idx * 2) = IOBakFiles(idx).FullName
                                arrListEntries(idx * 2 + 1) = IOBakFiles(idx).Name
                            Next

                            bakFilepath = CStr(clsToolsDiv.GetValueFromDialog(arrListEntries, "Welche bak-Datei soll verwndet werden?", "Eintrag auswählen...", Nothing, False, "", "",
                                                   clsEnums.ShowFormMode.SelectListWithBtns2, , , 2, "0", False, 0))
                        Else
                            bakFilepath = ""
                        End If
                    End If

                    ' An empty path, from a declined prompt or an empty selection, skips this
                    ' database with a message showing the search pattern.
                    If String.IsNullOrEmpty(bakFilepath) Then
                        MsgBox("Die *.bak Datei für die Datenbank " & DBNameCur & " konnte nicht gefunden werden (bzw. wurde nicht ausgewählt)!" & vbCrLf & _
                               "Search-Pattern: " & bakFileNameFilter)
                        Continue For
                    End If

                    ' bakFileNameNew is only set when a single file matched; otherwise the name is
                    ' taken from the chosen path.
                    If String.IsNullOrEmpty(bakFileNameNew) Then bakFileNameNew = IO.Path.GetFileName(bakFilepath)

                    bakFilepathShare = IO.Path.Combine(IXLAROUpdateSharePath, bakFileNameNew)
                    Try
                        ' The copy overwrites a file of the same name already in the share folder.
                        IO.File.Copy(bakFilepath, bakFilepathShare, True)
                    Catch eCp As Exception
                        MsgBox("Die bak-Datei " & bakFilepath & " konnte nicht ins IXLAROUpdateShare-Verzeichnis des SQL-Servers kopiert werden!" & vbCrLf & vbCrLf & _
                                eCp.ToString)
                        ' A failed copy can still go ahead if the user confirms the file is
                        ' already in the share folder, for example copied by hand.
                        If MsgBox("Befindet sich die Datei schon im IXLAROUpdateShare-Verzeichnis (z.B. Copy über Win-Explorer)?" & vbCrLf & _
                                       bakFilepathShare, MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
                            Continue For
                        End If
                    End Try

                    ' The restore reads the copy in the share folder, not the original file; a
                    ' failure is reported but the loop goes on.
                    If Not SqlMgmt.RestoreDatabase(Me._SqlSrvName, smoLogIn, DBNameCur, bakFilepathShare, , True, True, "", "", "", "", conWAESBSysUsrName) Then
                        MsgBox("Die Datenbank " & DBNameCur & " konnte nicht aus der bak-Datei erstellt werden." & bakFilepathShare)
                    End If

                End If

                ' The database list is refreshed after each database, whether or not the restore
                ' worked.
                ShowExistingDBList(Me._cnnSql)
            Next

        Catch e1 As Exception
            ' Any exception ends the whole loop, and the remaining databases are not processed.
            clsErrHandler.DisplayError(e1)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub


    Private Sub btnSqlSrvInstall_Click(sender As Object, e As EventArgs) Handles btnSqlSrvInstall.Click

        Dim SqlSrvSetUp As New frmSqlSrvSetup

        SqlSrvSetUp.Show()


    End Sub

    Private Sub btnFileServerCopy_Click(sender As Object, e As EventArgs) Handles btnFileServerCopy.Click
        Dim frm As New TeldaRix.frmFileCopyJob

        frm.InfoShowText = "Wichtig ist die Migration für die Verzeichnisse: PrdLog, Lic; PrintExp, (eRezTrans) jeweils in das SB-File-Server-Basis-Verzeichnis (in SB-4, das Verzeichnis der MAIN-DB). Diese Verzeichnisse werden als Unterverzeichnisse erwartet. Am einfachsten zunächst das gesamte Data-Verzeichnis (MAIN-DB) aus SB-4 migrieren."


        frm.Show()

    End Sub

    Private Sub btnCreateSBUsrLogInList_Click(sender As Object, e As EventArgs) Handles btnCreateSBUsrLogInList.Click

        CreateLoginListForActiveSBUsr()

    End Sub

    ''' <summary>
    ''' Lists active users who started the program recently, gives each a random password, saves the
    ''' list as CSV in My Documents and shows it in a viewer and in Notepad.
    ''' </summary>
    Private Sub CreateLoginListForActiveSBUsr()
        Dim letzterSBStartFilter As Integer = -180
        Dim sqlCmd As String = ""
        Dim pwd As String = ""
        Try
            letzterSBStartFilter = CType(clsToolsDiv.GetNumValueFromDialog(
                                         "Erstelle Liste von SB-Usern, deren letzter SB-Start max. xxx Tage zurück liegt.",
                                         "Numerischen Wert erfassen", 0, 180, 1, 3650, 0), Integer)

            ' 0 from the dialog ends the method without doing anything.
            If letzterSBStartFilter = 0 Then Exit Sub
            ' The day count becomes a negative offset whatever its sign: 180 and -180 both give
            ' -180, so the cutoff is today minus 180 days.
            letzterSBStartFilter = Math.Abs(letzterSBStartFilter) * -1

            Dim resOpen As clsDataSQLTools.CnnOpenRetEnum

            CreateSqlCnn(True)

            resOpen = clsDataSQLTools.OpenCnn(Me.cnnSql)

            ' The user and session tables are read from the WAESB database on the same connection.
            Me.cnnSql.ChangeDatabase(frm_MM.WAEDBNameEnum.WAESB.ToString)
            Dim cmdSql As SqlCommand = Me.cnnSql.CreateCommand


            ' Only active users with a positive ID and at least one SnLog start after the cutoff
            ' are listed; the Password column starts as a fixed placeholder to be overwritten per
            ' row.
            sqlCmd = "SELECT Usr.UsrShort AS LoginName, '00-00-00' AS Password, UsrName, UsrID FROM Usr 
                WHERE UsrActive=1 AND UsrID>0 AND EXISTS(SELECT * FROM SnLog WHERE SnLog.UsrID=Usr.UsrID AND SnLog.Start>" + clsDataSQLTools.CreateSQLDate(Date.Today.AddDays(letzterSBStartFilter)) + ") ORDER BY UsrID;"

            Dim dtLogIns As DataTable = Nothing
            dtLogIns = clsDataSQLTools.GetDataTableByReader(Me.cnnSql, sqlCmd, "", "", "Usr")
            ' Columns filled from the reader may be read-only, so the password column is unlocked
            ' before writing to it.
            dtLogIns.Columns("Password").ReadOnly = False

            Dim rowCur As DataRow
            Dim usrLogIn As String
            For Each rowCur In dtLogIns.Rows
                usrLogIn = CStr(rowCur("LoginName"))
                ' A user whose short name is SA, in any case, keeps the placeholder password and
                ' is only reported.
                If usrLogIn.Equals("SA", StringComparison.OrdinalIgnoreCase) Then
                    MsgBox("Ein User mit dem Kürzel 'SA' kann nicht angelegt werden!. Dieser Login ist für das SQL-Server-System reserveriert.")
                    Continue For
                End If

                pwd = CreatePwd()
                rowCur("Password") = pwd
            Next
            ' Commits the password edits so the table holds them as unchanged rows before export
            ' and display.
            dtLogIns.AcceptChanges()

            Dim logInListFinalName As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "SB-SQL-Server-Setup-Login-List.csv")

            clsCSV.DataTableToCSVFile(dtLogIns, logInListFinalName, ";", ".", "", "yyyy-MM-dd HH:mm:ss", True, True, "utf-8", False, "", False)

            Dim dView As New frmDataViewer

            dView.Text = "Liste der angelegten SQL-Server-Logins"
            dView.lblInfoText.Text = "gespeichert: " + logInListFinalName
            dView.dgv1.DataSource = dtLogIns

            dView.dgv1.DefaultCellStyle.Font = New System.Drawing.Font("Courier New", 12)
            dView.Show()

            ' Opens the saved CSV so the passwords can be copied or printed.
            Process.Start("notepad.exe", logInListFinalName)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)

        End Try


    End Sub


    ''' <summary>
    ''' Builds a random password whose first and last characters are upper case and which begins or
    ''' ends with a digit.
    ''' </summary>
    Public Function CreatePwd() As String

        Dim pwd As String = clsRandom.CreateRandomCode(2, 3, "-", "2,3,4,5,6,7,8,9,a,b,c,d,e,f,g,h,i,j,k,m,n,p,q,r,s,t,u,v,w,x,y,z", True, 2)
        ' Upper-cases the first and last character and keeps the middle; this needs at least two
        ' characters. For example "ab-cd" becomes "Ab-cD".
        pwd = pwd.Substring(0, 1).ToUpper + pwd.Substring(1, pwd.Length - 2) + pwd.Substring(pwd.Length - 1, 1).ToUpper
        ' If neither end is a digit, the last character is replaced by a random digit from 2 to 9:
        ' "Ab-cD" might become "Ab-c7".
        If Not ((pwd Like "#*") Or (pwd Like "*#")) Then pwd = pwd.Substring(0, pwd.Length - 1) + clsRandom.CreateRandomCode(1, 1, "-", "2,3,4,5,6,7,8,9", False, 0)
        Return pwd
    End Function


    Private Sub cbxRecoverMode_CheckedChanged(sender As Object, e As EventArgs) Handles cbxRecoverMode.CheckedChanged
        ' The history-database option is only offered while recover mode is checked.
        Me.cbxSkipPrepareHistroyDB.Visible = Me.cbxRecoverMode.Checked
    End Sub
End Class
