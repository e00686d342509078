' Lets the user choose a SQL Server connection and an Access database file, then builds a
' SqlConnection from those choices. OnLoad fills the server, port, database and bulk-copy controls
' from My.Settings. The Access file picker remembers its last folder in a text file beside the
' executable. CreateSqlCnn reads the controls into the _SqlSrv fields and stores the resulting
' connection, unopened, in _cnnSql, which is exposed through cnnSql.
Imports WeldaTec.clsMDBVBA
Imports System.Data.SqlClient
Imports IXLAROSqlSrvMgmt
Imports TeldaRix
Imports System.IO
Imports System.Data.OleDb
Imports WeldaTec.clsMDBVBA.DAO
Imports TeldaRix.clsToolsDiv.enuIXLAROAppendixIxlaroFlag
Imports System.Exception

Imports WeldaTec.clsPrepareWAESB
Imports WeldaTec.clsPrepareWAESB.enuPreStep

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frm_MM
    Inherits System.Windows.Forms.Form

    Private Const conWAESBSysUsrName As String = "WAESBSys"
    Public Const conIXLAROUpdShareFolderName As String = "IXLAROUpdateShare"

    Private WithEvents _cAccessPrepare As clsAccessPrepare

    ''' <summary>
    ''' Replaced on every CreateSqlCnn call. Stays Nothing when the server name is empty or the port
    ''' is invalid.
    ''' </summary>
    Private _cnnSql As SqlConnection

    Friend Property cnnSql As SqlConnection
        Get
            Return _cnnSql
        End Get
        Set(value As SqlConnection)
            _cnnSql = value
        End Set
    End Property



    Private _SqlSrvName As String
    Private _SqlSrvPort As Integer
    Private _SqlSrvDatabase As String
    Private _SqlSrvUser As String
    Private _SqlSrvPassword As String
    Private _SqlSrvTrustedConnection As Boolean
    Private _LastOpenFileInitDir As String = ""

    Private Const conRecoverIDColName As String = "Hist_RecoverID"
    Private Const conApplDBsFileName As String = "ApplDBs.xml"

    Private components As System.ComponentModel.IContainer

#Region "Inits on Form-Load, Close, usw."

    Protected Overrides Sub OnLoad(e As EventArgs)
        Me.Text = My.Application.Info.Title + " " + My.Application.Info.Version.ToString

        Dim strSqlSrvNames As String = ""

        strSqlSrvNames = My.Settings.SqlSrvName
        ' The setting holds several servers separated by semicolons, so "a; b" gives the items "a"
        ' and "b". An empty segment still adds an empty item.
        Dim arrSqlSrvNames() As String = strSqlSrvNames.Split(";"c)
        For Each strSqlSrvName As String In arrSqlSrvNames
            cboSqlSrvName.Items.Add(strSqlSrvName.Trim)
        Next

        txtAccDBFullPath.Text = My.Settings.AccessDBFullPath
        txtSqlSrvPort.Text = My.Settings.SqlSrvPort
        cbxSqlSrvTrustedConnection.Checked = My.Settings.SqlSrvTrustedConnection

        cboBlkCpyBatchSize.Text = My.Settings.BlkCpyBatchSize
        cboBlkCpyTimeout.Text = My.Settings.BlkCpyTimeout

        ' Lists every member name of the enum that WAESB belongs to as a selectable database.
        For Each DBName As WAEDBNameEnum In [Enum].GetValues(WAEDBNameEnum.WAESB.GetType)
            cboSqlSrvDatabase.Items.Add(DBName.ToString)
        Next

        ToolTip1.SetToolTip(btnCreateSBUsrLogInList, "Es wird eine CSV-Datei erzeugt, die dann dazu verwendet werden kann, um in einer Aktion eine Liste von SQL-Server-Logins (SQL-Server-Auth.) zu erzeugen. Es wird ein init. Passwort generiert.")

        ' Called last so that Load handlers see the controls already filled.
        MyBase.OnLoad(e)
    End Sub

    Private Sub btnSelectAccDBPath_Click(sender As Object, e As EventArgs) Handles btnSelectAccDBPath.Click
        Dim xFileDialog As New System.Windows.Forms.OpenFileDialog

        ' The stored folder is read at most once per form instance. A missing or unreadable file
        ' is ignored and leaves the field empty.
        If _LastOpenFileInitDir = "" Then
            Try
                _LastOpenFileInitDir = My.Computer.FileSystem.ReadAllText(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "_LastOpenFileInitDir.txt"))
            Catch ex As System.Exception

            End Try
        End If

        Dim strInitDirectory As String = _LastOpenFileInitDir
        ' With no usable path, the dialog starts in the remembered folder, or in the executable's
        ' folder if none is remembered. Otherwise it opens in the folder of the current path.
        If clsToolsDiv.IsAnyValueFromList((txtAccDBFullPath.Text), {"", "$ERROR$"}) Then
            If Not String.IsNullOrEmpty(_LastOpenFileInitDir) Then
                strInitDirectory = _LastOpenFileInitDir
            Else
                strInitDirectory = Path.GetDirectoryName(Application.ExecutablePath)
            End If
        Else
            strInitDirectory = Path.GetDirectoryName(txtAccDBFullPath.Text)
        End If

        xFileDialog.InitialDirectory = strInitDirectory
        xFileDialog.Multiselect = False
        xFileDialog.Filter = "Access-Datenbank (*.mdb)|*.mdb|Access-Datenbank (*.accdb)|*.accdb"

        xFileDialog.ShowDialog()
        ' A cancelled dialog leaves FileName empty, so nothing changes.
        If String.IsNullOrEmpty(xFileDialog.FileName) Then Exit Sub

        txtAccDBFullPath.Text = xFileDialog.FileName
        ' Runs the Validated handler directly, so a picked path goes through the same handler as a
        ' typed one.
        txtAccDBFullPath_Validated(Nothing, Nothing)

        _LastOpenFileInitDir = Path.GetDirectoryName(xFileDialog.FileName)
        ' Overwrites the file, so only the latest folder is kept.
        My.Computer.FileSystem.WriteAllText(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "_LastOpenFileInitDir.txt"), _LastOpenFileInitDir, False)

    End Sub

    Private Sub cbxSqlSrvTrustedConnection_CheckedChanged(sender As Object, e As EventArgs) Handles cbxSqlSrvTrustedConnection.CheckedChanged
        ' Windows authentication needs no credentials, so the user and password fields are locked
        ' while the box is checked.
        txtSqlSrvUser.Enabled = Not cbxSqlSrvTrustedConnection.Checked
        txtSqlSrvPassword.Enabled = Not cbxSqlSrvTrustedConnection.Checked
    End Sub

    Private Sub WarnLongServerName(strSrvName As String)
        strSrvName = strSrvName.Trim
        If String.IsNullOrEmpty(strSrvName) Then Exit Sub

        ' Only the host part before an instance name counts. For "ABCDEFGHIJKLMNOPQ\SQL", the
        ' 17-character host triggers the warning.
        If strSrvName.Contains("\") Then
            strSrvName = strSrvName.Split("\"c)(0)
        End If

        If strSrvName.Length > 16 Then
            MsgBox("Der Servername (" + strSrvName + ") hat eine Länge von mehr als 16 Zeichen! (" + strSrvName.Length.ToString + ")" + vbNewLine + vbNewLine + "Dies kann zur Folge haben, dass ggf. die Applikation später ERHEBLICH LANGSAMER läuft!", MsgBoxStyle.Exclamation)
        End If


    End Sub

#End Region

#Region "MSSQL Server Connection aufbauen"
    Friend Sub CreateSqlCnn(blnIgnoreDatabase As Boolean)
        ' Any earlier connection is closed and dropped before a new one is built.
        If _cnnSql IsNot Nothing Then
            _cnnSql.Close()
            _cnnSql = Nothing
        End If

        If cboSqlSrvName.Text.Trim = "" Then
            MsgBox("Bitte zuerste einen SQL-Server auswählen!")
            Exit Sub
        End If

        _cnnSql = New SqlConnection

        Dim strSrvName As String = ""
        strSrvName = cboSqlSrvName.Text.Trim
        _SqlSrvName = strSrvName

        ' Prefixing "0" makes an empty field parse as 0, which means no port. "1433" becomes
        ' "01433", which parses to 1433. A value like "-5" becomes "0-5" and fails.
        If Not Integer.TryParse("0" + txtSqlSrvPort.Text.Trim, _SqlSrvPort) Then
            MsgBox("Bitte einen gültigen Port angeben!")
            _cnnSql = Nothing
            Exit Sub
        End If
        _SqlSrvDatabase = cboSqlSrvDatabase.Text

        _SqlSrvUser = txtSqlSrvUser.Text
        _SqlSrvPassword = txtSqlSrvPassword.Text

        _SqlSrvTrustedConnection = (cbxSqlSrvTrustedConnection.CheckState = CheckState.Checked)

        Dim strCnnString As String = ""
        strCnnString = "Server=" + _SqlSrvName

        ' With port 1433 and server "srv", this gives "Server=srv,1433;".
        If _SqlSrvPort > 0 Then strCnnString += "," + _SqlSrvPort.ToString

        strCnnString += ";"

        If _SqlSrvTrustedConnection Then
            strCnnString += "Trusted_Connection=True;"
        Else
            ' The builder emits the User ID and Password pair with any quoting the values need.
            Dim cnnBld As New SqlConnectionStringBuilder
            cnnBld.UserID = _SqlSrvUser
            cnnBld.Password = _SqlSrvPassword
            strCnnString += cnnBld.ConnectionString + ";"
        End If

        If Not blnIgnoreDatabase Then
            If Not String.IsNullOrEmpty(_SqlSrvDatabase) Then
                strCnnString += "Database = " + _SqlSrvDatabase + ";"
            Else
                MsgBox("Achtung, es ist für die SQL-Server-Connection keine SQL-Server-Datenbank angegeben!!", MsgBoxStyle.Exclamation)
            End If
        Else
            ' Connecting to master allows server-level work without choosing a database.
            strCnnString += "Database = master;"
        End If

        ' Only the connection string is set here. Opening the connection is left to the callers.
        _cnnSql.ConnectionString = strCnnString
    End Sub


#End Region


End Class
