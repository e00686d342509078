' A Windows Forms tool that compacts a Jet database file into a temporary copy and then swaps the
' copy in for the original. OnLoad binds the text boxes and format combo to the form's own
' properties, fills in defaults and then lets command-line values override them; Shown starts the
' job on its own when the command line asked for a run. StartCompactDataBase fills the shared
' _DbCompArgs field and starts BGWorker, whose CompactDatabase writes the temp path and Success
' flag back into that same field. The UI thread meanwhile polls the temp file's size for progress,
' and RunWorkerCompleted reports the outcome.
Imports System
Imports System.Collections.Specialized
Imports System.Diagnostics
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports JRO
Imports System.Windows.Forms
Imports System.IO

Public Class Form1
    Implements System.ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' Job state shared between the UI thread and the worker: the UI fills the inputs, and the
    ''' worker writes TmpFileFullPath_Ret, which the progress watcher polls, and Success, which the
    ''' completion handler reads.
    ''' </summary>
    Public Structure DBCompactArgs
        Dim DBFullPath As String
        Dim Pwd As String
        Dim EngineTypeDest As Integer
        Dim TmpFileFullPath_Ret As String
        Dim Success As Boolean
    End Structure

    Private _DbCompArgs As DBCompactArgs
    Private _DBFullPath As String = ""
    Private _Pwd As String = ""
    Private _JetFormat As JetFormatEnum
    Private _CmdLineDict As StringDictionary
    ''' <summary>
    ''' File size of the database before compaction; it is the divisor for the progress percentage.
    ''' </summary>
    Private _lngInitSize As Long
    Private _lngCurSize As Long
    Private _dtJetVersion As Data.DataTable
    ''' <summary>
    ''' Set only from the command line; when True the job starts once the form is shown and
    ''' exception message boxes are suppressed.
    ''' </summary>
    Private _Run As Boolean = False

    ''' <summary>
    ''' These values are the IDs in the combo's data table, so the combo's SelectedValue maps
    ''' straight onto the JetFormat property.
    ''' </summary>
    Enum JetFormatEnum
        Jet10 = 1
        Jet11 = 2
        Jet2x = 3
        Jet3x = 4
        Jet4x = 5
    End Enum

    ''' <summary>
    ''' Character pool and digit-pair position list that GetP combines into the default password.
    ''' </summary>
    Dim strDummy As String = "<KEY_CHARACTERS>"
    Dim strPwd As String = "<KEY_POSITIONS>"

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Each setter raises PropertyChanged so the controls bound in OnLoad refresh when code assigns
    ''' the value.
    ''' </summary>
    Public Property DBFullPath As String
        Set(value As String)
            _DBFullPath = value
            RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs("DBFullPath"))
        End Set
        Get
            Return _DBFullPath
        End Get
    End Property

    Public Property Pwd As String
        Set(value As String)
            _Pwd = value
            RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs("Pwd"))
        End Set
        Get
            Return _Pwd
        End Get
    End Property

    Public Property JetFormat As Integer
        Set(value As Integer)
            _JetFormat = value
            RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs("JetFormat"))
        End Set
        Get
            Return _JetFormat
        End Get
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        Me.Text = "IXLARO Access-Database compact / repair" & "  (" & My.Application.Info.Version.ToString & ")"
        _dtJetVersion = CreateJetVersionTbl()
        ' The binding is added before DataSource is set, and JetFormat is assigned afterwards, so
        ' the combo starts on the JET-4x row.
        cboJetFormat.DataBindings.Add("SelectedValue", Me, "JetFormat")
        cboJetFormat.ValueMember = _dtJetVersion.Columns(0).ColumnName
        cboJetFormat.DisplayMember = _dtJetVersion.Columns(1).ColumnName
        cboJetFormat.DataSource = _dtJetVersion
        JetFormat = JetFormatEnum.Jet4x

        txtDBFullPath.DataBindings.Add("Text", Me, "DBFullPath")
        txtPwd.DataBindings.Add("Text", Me, "Pwd")
        ' Placeholder default password; StartCompactDataBase swaps it for the value built by GetP,
        ' and SetPwdPasswordChar leaves it unmasked.
        Me.Pwd = "$SteriBase$"

        ' Runs last, so command-line values override the defaults set above.
        Me.SetValuesFromCmdLine()

        MyBase.OnLoad(e)
    End Sub

    Public Sub SetValuesFromCmdLine()
        Dim strValue As String = ""
        ' Command() returns the raw argument text after the executable name.
        Dim s As String = Command()
        If s.Length > 0 Then
            _CmdLineDict = clsCmdLineParser2.ParseCmdLine(s, True, True)
            If _CmdLineDict.Count = 0 Then
                Exit Sub
            Else
                ' A lone entry with an empty key is treated as a bare database path with no switch
                ' name.
                If _CmdLineDict.Count = 1 And _CmdLineDict.ContainsKey("") Then
                    strValue = _CmdLineDict("".ToUpper)
                    ' Surrounding double quotes are stripped so quoted paths with spaces still
                    ' resolve.
                    Me.DBFullPath = strValue.Trim("""")
                Else
                    If _CmdLineDict.ContainsKey("DBFullPath".ToUpper) Then
                        strValue = _CmdLineDict("DBFullPath".ToUpper)
                        Me.DBFullPath = strValue.Trim("""")
                    End If
                    If _CmdLineDict.ContainsKey("Pwd".ToUpper) Then
                        strValue = _CmdLineDict("Pwd".ToUpper)
                        Me.Pwd = strValue.Trim("""")
                    End If
                    If _CmdLineDict.ContainsKey("JetFormat".ToUpper) Then
                        strValue = _CmdLineDict("JetFormat".ToUpper)
                        ' Integer.Parse and Boolean.Parse below throw on malformed values, for
                        ' example Run=yes.
                        Me.JetFormat = Integer.Parse(strValue)
                    End If
                    If _CmdLineDict.ContainsKey("Run".ToUpper) Then
                        strValue = _CmdLineDict("Run".ToUpper)
                        _Run = Boolean.Parse(strValue)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Call Me.StartCompactDataBase()
    End Sub
    Public Sub StartCompactDataBase()

        If String.IsNullOrEmpty(_DBFullPath) Then
            MsgBox("Please select the DB-File first!")
            Exit Sub
        End If
        ' The password the user sees stays untouched; only this local copy is replaced by the
        ' built one.
        Dim strPwd As String = _Pwd
        If strPwd.Equals("$SteriBase$", StringComparison.OrdinalIgnoreCase) Then
            strPwd = GetP()
        End If
        Me.Cursor = Cursors.WaitCursor
        Me.lblStatusInfo.BackColor = Color.Transparent
        Me.lblStatusInfo.Text = "DB-Compact is running..."
        Me.Refresh()

        ' Measured before the worker starts, while the original file is still complete.
        _lngInitSize = GetFileSize(_DBFullPath)
        Me.ProgressBar1.Value = 0
        _DbCompArgs.DBFullPath = _DBFullPath
        _DbCompArgs.Pwd = strPwd
        _DbCompArgs.EngineTypeDest = CInt(Me.cboJetFormat.SelectedValue)
        _DbCompArgs.TmpFileFullPath_Ret = ""
        ' RunWorkerAsync returns at once, so WatchProgressByFileSize below keeps the UI thread
        ' busy while the worker compacts.
        Me.BGWorker.RunWorkerAsync(_DbCompArgs)

        Call WatchProgressByFileSize()

    End Sub

    ''' <summary>
    ''' Builds a password from strDummy by reading strPwd as two-digit positions. Odd-numbered pairs
    ''' subtract 2 and even-numbered pairs subtract 1 before indexing, so a first pair 05 picks
    ''' index 3 and a second pair 05 picks index 4.
    ''' </summary>
    Private Function GetP()
        Dim strPwdNew As String = ""
        Dim strPwd As String = Me.strPwd.Replace(" ", "")
        Dim lngPos As Integer
        Dim intZ As Integer = 0
        For i = 0 To strPwd.Length - 1 Step 2
            intZ += 1
            lngPos = Integer.Parse(strPwd.Substring(i, 2))
            Dim intOffset As Integer
            intOffset = 2
            If intZ Mod 2 = 0 Then intOffset = 1
            strPwdNew &= Me.strDummy.Substring(lngPos - intOffset, 1)
        Next
        Return strPwdNew
    End Function
    ''' <summary>
    ''' Lookup table for the format combo: column 0 is the numeric ID (ValueMember) and column 1 is
    ''' the display text.
    ''' </summary>
    Private Function CreateJetVersionTbl() As Data.DataTable
        Dim dt As New Data.DataTable("JetVersion")
        dt.Columns.Add(New Data.DataColumn("ID", GetType(System.Int32)))
        dt.Columns.Add(New Data.DataColumn("JetVersion", GetType(System.String)))
        dt.Rows.Add(JetFormatEnum.Jet10, "JET-10")
        dt.Rows.Add(JetFormatEnum.Jet11, "JET-11")
        dt.Rows.Add(JetFormatEnum.Jet2x, "JET-2x")
        dt.Rows.Add(JetFormatEnum.Jet3x, "JET-3x")
        dt.Rows.Add(JetFormatEnum.Jet4x, "JET-4x")
        Return dt
    End Function
    ''' <summary>
    ''' Runs on the worker thread and reads its inputs from _DbCompArgs rather than from the DoWork
    ''' argument.
    ''' </summary>
    Public Sub CompactDatabase()
        Dim DraneVan As JetEngine
        Dim strPwd As String = ""
        Dim strTempDBName As String = ""
        Try

            If _DbCompArgs.Pwd.Length = 0 Then
                strPwd = ""
            Else
                Dim blnPwdOK As Boolean = False
                Try
                    ' Probe open without a password: if it succeeds the file is unprotected, and
                    ' no password key is appended even though one was supplied.
                    Dim strCn As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _DbCompArgs.DBFullPath
                    Dim cn As New OleDbConnection(strCn)
                    cn.Open()
                    cn.Close()
                    blnPwdOK = True
                Catch ex As Exception
                    blnPwdOK = False
                    System.Diagnostics.Debug.Print(ex.ToString)
                End Try
                If blnPwdOK Then
                    strPwd = ""
                Else
                    Dim sbPwd As New System.Text.StringBuilder(";")
                    ' AppendKeyValuePair quotes or escapes the value as needed, so passwords
                    ' containing ; or = still form a valid connection string.
                    System.Data.Common.DbConnectionStringBuilder.AppendKeyValuePair(sbPwd, "Jet OLEDB:Database Password", _DbCompArgs.Pwd)
                    strPwd = sbPwd.ToString
                End If
            End If
            ' The temp file sits in the same folder, for example C:\data\x.mdb gives
            ' C:\data\x-1a2b3c4d-5e6.tmp, from the first 12 GUID characters. The shared folder
            ' lets the rename below replace the original directly.
            strTempDBName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_DbCompArgs.DBFullPath), System.IO.Path.GetFileNameWithoutExtension(_DBFullPath) & "-" & System.Guid.NewGuid.ToString.Substring(0, 12) & ".tmp")
            ' Publishing the path here ends the watcher's first wait loop.
            _DbCompArgs.TmpFileFullPath_Ret = strTempDBName
            _DbCompArgs.Success = False

            DraneVan = New JetEngine
            ' The same password suffix goes on source and destination, so the compacted copy keeps
            ' the original's password.
            DraneVan.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _DbCompArgs.DBFullPath & strPwd, _
                                               "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strTempDBName & strPwd)
            ' The original is deleted only after a successful compaction; if CompactDatabase
            ' throws, the original stays in place.
            My.Computer.FileSystem.DeleteFile(_DbCompArgs.DBFullPath)
            My.Computer.FileSystem.RenameFile(strTempDBName, System.IO.Path.GetFileName(_DbCompArgs.DBFullPath))
            _DbCompArgs.Success = True
        Catch ex As Exception
            If Not _Run Then MsgBox(ex.ToString)
            _DbCompArgs.Success = False
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the UI thread in three phases: it waits for the worker to publish the temp path,
    ''' waits for that file to appear, and then samples its size until the file vanishes after the
    ''' rename. The first two phases stop once the elapsed Seconds component exceeds 30.
    ''' </summary>
    Public Sub WatchProgressByFileSize()
        Dim startTime As Date = Now
        Dim span As TimeSpan
        Dim fileFullPath As String = ""
        Do
            Application.DoEvents()
            span = Now - startTime
            If span.Seconds > 30 Then
                Exit Do
            End If
            fileFullPath = _DbCompArgs.TmpFileFullPath_Ret
        Loop While fileFullPath.Length = 0
        Do
            If File.Exists(fileFullPath) Then
                Exit Do
            End If
            Application.DoEvents()
            span = Now - startTime
            If span.Seconds > 30 Then
                Exit Do
            End If
        Loop
        Do
            If File.Exists(fileFullPath) Then
                _lngCurSize = Me.GetFileSize(fileFullPath)
                If _lngCurSize >= 0 Then
                    ' Growth of the temp file relative to the original; for example 4,000,000 of
                    ' 10,000,000 bytes shows 40.
                    Dim dblPercent As Double = _lngCurSize / _lngInitSize * 100.0
                    Debug.Print(dblPercent.ToString)
                    ' Set here on the UI thread: the worker may already be done, and ReportProgress then throws.
                    Me.ProgressBar1.Value = CInt(dblPercent)
                End If
            Else
                Exit Do
            End If

            For i As Integer = 1 To 10
                Application.DoEvents()
            Next
            ' Sleeping here blocks the UI for a second per cycle; the DoEvents burst above keeps
            ' the window responsive in between.
            Threading.Thread.Sleep(1000)
        Loop
    End Sub

    Private Sub BGWorker_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles BGWorker.DoWork
        Call Me.CompactDatabase()
    End Sub

    Private Sub BGWorker_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BGWorker.ProgressChanged
        Me.ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub BGWorker_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BGWorker.RunWorkerCompleted
        ' Runs on the UI thread after the worker ends, whether or not the compaction succeeded, so
        ' the bar is forced to full and the status shows Success.
        Me.ProgressBar1.Value = 100
        Me.Cursor = Cursors.Default
        If _DbCompArgs.Success Then
            Me.lblStatusInfo.Text = "DB-Compact finished!"
            Me.lblStatusInfo.BackColor = Color.YellowGreen
        Else
            Me.lblStatusInfo.Text = "ERROR on DB-Compact!"
            Me.lblStatusInfo.BackColor = Color.OrangeRed
        End If
        Me.Refresh()
    End Sub

    Private Sub txtPwd_Enter(sender As System.Object, e As System.EventArgs) Handles txtPwd.Enter
        Call Me.SetPwdPasswordChar()
    End Sub

    Private Sub txtPwd_Leave(sender As System.Object, e As System.EventArgs) Handles txtPwd.Leave
        Call Me.SetPwdPasswordChar()
    End Sub
    Private Sub txtPwd_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtPwd.KeyPress
        Call Me.SetPwdPasswordChar()
    End Sub
    ''' <summary>
    ''' Called on focus changes and on each keypress, so masking follows the current text: the
    ''' placeholder shows in clear and anything else is masked.
    ''' </summary>
    Private Sub SetPwdPasswordChar()
        Dim s As String = "$SteriBase$"
        If txtPwd.Text.Equals(s, StringComparison.OrdinalIgnoreCase) Then
            txtPwd.PasswordChar = ""
        Else
            txtPwd.PasswordChar = "*"
        End If
    End Sub

    Private Sub btnSelectFile_Click(sender As System.Object, e As System.EventArgs) Handles btnSelectFile.Click
        Dim oFD As New OpenFileDialog
        oFD.ShowDialog()
        ' A cancelled dialog leaves FileName empty, so the current path is kept.
        If oFD.FileName.Length = 0 Then Exit Sub
        Me.DBFullPath = oFD.FileName
    End Sub

    Private Sub txtDBFullPath_DragEnter(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles txtDBFullPath.DragEnter
        ' Only file drops are accepted; DragDrop checks for the Copy effect set here.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub txtDBFullPath_DragDrop(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles txtDBFullPath.DragDrop
        Dim strPath As String = ""
        If e.Data.GetDataPresent(DataFormats.FileDrop) = True AndAlso e.Effect = DragDropEffects.Copy Then
            Dim s() As String = CType(e.Data.GetData(DataFormats.FileDrop), System.String())
            ' When several files are dropped, only the first is used.
            strPath = s(0).Trim
            Me.DBFullPath = strPath
        End If
    End Sub

    ''' <summary>
    ''' Returns -1 when the file is missing or its length cannot be read; the watcher skips the
    ''' progress update in that case.
    ''' </summary>
    Public Function GetFileSize(ByVal strFileFullPath As String) As Long
        Dim myinfo As IO.FileInfo
        If File.Exists(strFileFullPath) Then
            myinfo = My.Computer.FileSystem.GetFileInfo(strFileFullPath)
            Try
                Return myinfo.Length
            Catch ex As Exception
                Return -1
            End Try
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Shown fires after OnLoad has read the command line, so an unattended run starts only once
    ''' the form is visible.
    ''' </summary>
    Private Sub Form1_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown
        If _Run Then
            Application.DoEvents()
            Me.StartCompactDataBase()
        End If
    End Sub
End Class
