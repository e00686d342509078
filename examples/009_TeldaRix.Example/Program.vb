' Example for 009_TeldaRix: builds a small database from db/Example.sql (a SQLite file opened as an
' Access database through the OleDb stand-in), calls the data layer on it and opens one of each
' kind of the library's screens from a button.
' Usage: 009_TeldaRix.Example.exe [screen]   (screen: a button's form name, opened at start)
Imports System.Data.Common
Imports System.IO

Module Program

    Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        ' The optional first argument names a button, and OnShown clicks that button once the
        ' database exists, so a screen can be opened straight from the command line.
        Application.Run(New frmExample(If(args.Length > 0, args(0), "")))
    End Sub

End Module

''' <summary>
''' Gives one button per library screen in a top-down flow panel, with a status label below. _Cnn is
''' set only in OnShown, so every click handler relies on the form having been shown first.
''' </summary>
Public Class frmExample : Inherits Form

    Private ReadOnly _DataDir As String = Path.Combine(Path.GetTempPath(), "TeldaRix.Example")
    ''' <summary>
    ''' CreateDatabase overwrites this file at every start, so changes made through the screens do
    ''' not survive a restart.
    ''' </summary>
    Private ReadOnly _DbPath As String = Path.Combine(_DataDir, "Example.mdb")
    Private ReadOnly _StartScreen As String
    Private ReadOnly _lblStatus As New Label With {.Dock = DockStyle.Bottom, .Height = 60}
    Private ReadOnly _pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
    Private _Cnn As DbConnection

    Public Sub New(strStartScreen As String)
        _StartScreen = strStartScreen
        Me.Text = "TeldaRix – Beispiel"
        Me.Size = New Size(440, 640)
        ' The Fill panel is added before the Bottom label. WinForms docks from the back of the
        ' z-order, so the label takes its strip first and the panel fills the rest; in the other
        ' order the panel would reach under the label.
        Me.Controls.Add(_pnlButtons)
        Me.Controls.Add(_lblStatus)
        ' Each button's Name is the screen's form name. OnShown looks up the start screen by that
        ' key.
        AddScreen("frmDataViewer", "Kunden anzeigen / exportieren", AddressOf ShowDataViewer)
        AddScreen("frmDataGridEditorBasic", "Kunden bearbeiten", AddressOf ShowDataGridEditor)
        AddScreen("frmXmlTreeViewEditor", "XML-Datei bearbeiten", AddressOf ShowXmlEditor)
        AddScreen("frmInputBox", "Texteingabe", AddressOf ShowInputBox)
        AddScreen("frmGetValueFromDialog", "Kunde auswählen", AddressOf ShowGetValue)
        AddScreen("frmGetValueFromDialogButtons", "Auswahl über Schaltflächen", AddressOf ShowGetValueButtons)
        AddScreen("frmGetNumValueFromDialog", "Zahl eingeben", AddressOf ShowGetNumValue)
        AddScreen("frmGetDateDlg", "Datum wählen", AddressOf ShowGetDate)
        AddScreen("frmPwdDlg", "Passwort eingeben", AddressOf ShowPwd)
        AddScreen("frmLoginDlg", "Anmeldung", AddressOf ShowLogin)
        AddScreen("frmProgressBar", "Fortschritt", AddressOf ShowProgress)
        AddScreen("frmDisplayText", "Schema als Text", AddressOf ShowText)
        AddScreen("frmErrorDisplay", "Fehleranzeige", AddressOf ShowError)
        AddScreen("frmNotification", "Benachrichtigung", AddressOf ShowNotification)
        AddScreen("frmMailSend", "E-Mail senden", AddressOf ShowMailSend)
        AddScreen("frm7zipCmdLine", "Datenbank zippen (7-Zip)", AddressOf ShowZip)
        AddScreen("frmFileCopyJob", "Datenbank kopieren", AddressOf ShowFileCopy)
    End Sub

    Private Sub AddScreen(strName As String, strText As String, handler As EventHandler)
        ' The Name makes the button findable through Controls.ContainsKey and Controls(key). A
        ' width of 400 fits the 440-wide form.
        Dim btn As New Button With {.Name = strName, .Text = strText & " (" & strName & ")", .Width = 400}
        AddHandler btn.Click, handler
        _pnlButtons.Controls.Add(btn)
    End Sub

    Private Sub SetStatus(strText As String)
        _lblStatus.Text = strText
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' The database is built before any screen is opened, because every handler, including the
        ' one clicked for the start screen, uses _Cnn.
        CreateDatabase()
        ' ControlCollection keys are compared without regard to case. A name that matches no
        ' button is ignored without a message.
        If _StartScreen <> "" AndAlso _pnlButtons.Controls.ContainsKey(_StartScreen) Then
            CType(_pnlButtons.Controls(_StartScreen), Button).PerformClick()
        End If
    End Sub

    ' The database is made anew at each start from the shipped schema: an empty file is an empty
    ' SQLite database.
    Private Sub CreateDatabase()
        Directory.CreateDirectory(_DataDir)
        File.WriteAllBytes(_DbPath, New Byte() {})
        _Cnn = clsDataSQLTools.CreateCnn(clsDataSQLTools.DBSysEnum.MSAccess, "", _DbPath, "", "")
        ' The script path is relative to the program folder, so db/Example.sql must sit beside the
        ' executable. The returned number of commands goes into the status text.
        Dim intCmds As Integer = New clsDataSQLTools().ExecuteSQLScript(_Cnn, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "db", "Example.sql"))
        SetStatus("Datenbank " & _DbPath & ": " & intCmds & " SQL-Befehle, " &
                  clsDataSQLTools.CountRec(_Cnn, "Kunden", "") & " Kunden, " &
                  clsDataSQLTools.CountRec(_Cnn, "Bestellungen", "") & " Bestellungen.")
    End Sub

    Private Sub ShowDataViewer(sender As Object, e As EventArgs)
        Dim f As New frmDataViewer
        ' The connection, query and texts are all set before ShowDataGrid is called.
        f.Cnn = _Cnn
        f.SQLSelect = "SELECT * FROM Kunden ORDER BY Name"
        f.TextInWindowTitle = "Kunden"
        f.InfoText = "Export als XML, CSV oder Excel über die Schaltflächen."
        f.ShowDataGrid(clsEnums.ShowFormMode.show)
    End Sub

    Private Sub ShowDataGridEditor(sender As Object, e As EventArgs)
        Dim f As New frmDataGridEditorBasic
        ' The manager gets the form and its grid first. SetData then names the table Kunden, the
        ' key column KundenID and full edit permission, and only then is the grid bound and
        ' filled.
        f.DataMgr.Init(f, clsDataMgr.DataBndObjTypeEnum.DataGridViewControl, _Cnn, f.dgvMyGrid)
        f.DataMgr.SetData("SELECT * FROM Kunden", , , "Kunden", "KundenID", , , clsEnums.PermValEnum.permVal_EditAddDelete)
        f.DataMgr.BindAndFillDataGridView()
        f.Text = "Kunden bearbeiten"
        f.Show()
    End Sub

    Private Sub ShowXmlEditor(sender As Object, e As EventArgs)
        Dim strXmlPath As String = Path.Combine(_DataDir, "Kunden.xml")
        Dim dt As DataTable = clsDataSQLTools.GetDataTable(_Cnn, "SELECT KundenID, Name, Ort FROM Kunden")
        ' DataTable.WriteXml names each row element after TableName, so every customer row becomes
        ' a Kunde element. The file is rewritten on each click.
        dt.TableName = "Kunde"
        dt.WriteXml(strXmlPath)
        Dim f As New frmXmlTreeViewEditor
        f.XmlFileFullPathIn = strXmlPath
        f.AllowEdits = True
        f.ShowXmlInTreeView()
        f.Show()
    End Sub

    Private Sub ShowInputBox(sender As Object, e As EventArgs)
        Dim f As New frmInputBox
        f.SetWindowText("Texteingabe")
        f.SetPromptText("Name des neuen Kunden:")
        f.InputTextMinLen = 3
        f.ShowDialog()
        ' Nothing is written unless the dialog was confirmed with OK.
        If f.DlgReturnOK Then
            ' The name travels as a positional ? parameter, so quotes in it need no escaping. The
            ' count is then re-read to show the new row.
            clsDataSQLTools.ExecuteSqlTextWithParamValuesOleDB(_Cnn, "INSERT INTO Kunden (Name) VALUES (?)", f.GetInputText)
            SetStatus("Kunden: " & clsDataSQLTools.CountRec(_Cnn, "Kunden", ""))
        End If
    End Sub

    Private Sub ShowGetValue(sender As Object, e As EventArgs)
        Dim objID As Object = clsToolsDiv.GetValueFromDialog(_Cnn, "SELECT KundenID, Name, Ort FROM Kunden")
        ' The value returned by the dialog is used as a KundenID to look up the customer's name
        ' for the status line.
        SetStatus("gewählt: " & CStr(clsDataSQLTools.DLookup(_Cnn, "Kunden", "Name", "KundenID", objID)))
    End Sub

    Private Sub ShowGetValueButtons(sender As Object, e As EventArgs)
        Dim f As New frmGetValueFromDialogButtons
        f.SetInfoText("Welche Tabelle zählen?")
        f.SetButtonCaptions_0to4("Kunden", "Bestellungen", "Artikel")
        f.ShowDialog()
        If f.ReturnID >= 0 Then
            ' The array repeats the button captions in the same order, so a ReturnID of 1 counts
            ' Bestellungen. A negative ReturnID skips the count.
            Dim strTbl As String = {"Kunden", "Bestellungen", "Artikel"}(f.ReturnID)
            SetStatus(strTbl & ": " & clsDataSQLTools.CountRec(_Cnn, strTbl, ""))
        End If
    End Sub

    Private Sub ShowGetNumValue(sender As Object, e As EventArgs)
        Dim decRabatt As Decimal? = clsToolsDiv.GetNumValueFromDialog("Rabatt in % für alle Kunden:", "Rabatt", 1, 2.5D, 0D, 50D)
        ' A result without a value leaves the table unchanged. The UPDATE has no WHERE, so every
        ' customer gets the same discount.
        If decRabatt.HasValue Then
            clsDataSQLTools.ExecuteSqlTextWithParamValuesOleDB(_Cnn, "UPDATE Kunden SET Rabatt = ?", decRabatt.Value)
            SetStatus("Rabatt gesetzt: " & decRabatt.Value.ToString)
        End If
    End Sub

    Private Sub ShowGetDate(sender As Object, e As EventArgs)
        Dim blnCancelled As Boolean
        ' A Date is returned either way, so only blnCancelled tells a cancel apart from a chosen
        ' date.
        Dim dtm As Date = New clsDateTime().GetDateTimeFromDlg(Now, "Liefertermin", "Bitte Liefertermin wählen", "Datum", , , , , , blnCancelled)
        If Not blnCancelled Then SetStatus("Liefertermin: " & dtm.ToString("yyyy-MM-dd HH:mm"))
    End Sub

    Private Sub ShowPwd(sender As Object, e As EventArgs)
        Dim strPwd As String = New clsToolsDiv().GetPwdFromDialog("Passwort für den Export")
        ' If(strPwd, "") keeps .Length from failing when no password comes back. Only the length
        ' is shown, never the text.
        SetStatus("Passwortlänge: " & If(strPwd, "").Length)
    End Sub

    Private Sub ShowLogin(sender As Object, e As EventArgs)
        Dim lg As New clsLogin
        SetStatus("Anmeldung: " & lg.ShowLogInDlg("Anmeldung am SQL-Server (Stand-in)", "127.0.0.1,14330", "sa").ToString)
    End Sub

    Private Sub ShowProgress(sender As Object, e As EventArgs)
        Dim f As New frmProgressBar
        Dim intCnt As Integer = clsDataSQLTools.CountRec(_Cnn, "Kunden", "")
        ' The bar runs from 0 to the number of customers in steps of 1. With 4 customers, four 300
        ' ms pauses make it take about 1.2 seconds.
        f.Init1(0, intCnt, 1, "Kunden werden gelesen", "")
        For i As Integer = 1 To intCnt
            f.SetValue1(i, "Kunde " & i & " von " & intCnt)
            clsToolsDiv.WaitAWhile(300)
        Next
    End Sub

    Private Sub ShowText(sender As Object, e As EventArgs)
        ' This is the same script that CreateDatabase ran, shown as text.
        Dim strSchema As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "db", "Example.sql"))
        Call New clsToolsDiv().DisplayText(strSchema, "Schema der Beispiel-Datenbank", "db/Example.sql")
    End Sub

    Private Sub ShowError(sender As Object, e As EventArgs)
        Dim cmd As DbCommand = _Cnn.CreateCommand
        cmd.CommandText = "SELECT * FROM GibtEsNicht"
        Try
            ' Querying a table that does not exist throws. The exception goes to DisplayError in
            ' message mode with three-digit OK protection.
            clsDataSQLTools.CommandExecuteScalar(cmd)
        Catch ex As Exception
            _Cnn.Close()
            clsErrHandler.DisplayError(ex, "Abfrage einer fehlenden Tabelle", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.ThreeDigits)
        End Try
    End Sub

    Private Sub ShowNotification(sender As Object, e As EventArgs)
        Dim f As New frmNotification
        f.ShowNotification(clsDataSQLTools.CountRec(_Cnn, "Bestellungen", "") & " Bestellungen in der Datenbank.", "Info...", 5)
    End Sub

    Private Sub ShowMailSend(sender As Object, e As EventArgs)
        ' The form sends to an SMTP server on this machine (port 2525).
        Call New clsEmail().SendEmail("kunde@example.org", "Bestellungen", clsDataSQLTools.CountRec(_Cnn, "Bestellungen", "") & " Bestellungen.",
                                      "127.0.0.1", "", "", 2525, strFromAdress:="beispiel@example.org", intSendMode:=clsEmail.EmailSendMode.ShowSendEmailForm)
    End Sub

    Private Sub ShowZip(sender As Object, e As EventArgs)
        Dim f As New frm7zipCmdLine
        ' The form looks for 7za.exe below its folder and %ProgramFiles%; here Debian's 7za is taken.
        If f.SevenZipExeFullPath = "" AndAlso File.Exists("/usr/bin/7za") Then f.SevenZipExeFullPath = "/usr/bin/7za"
        f.SrcFileFullPath = _DbPath
        f.Show()
    End Sub

    Private Sub ShowFileCopy(sender As Object, e As EventArgs)
        Dim f As New frmFileCopyJob
        f.Show()
        ' The job is added after Show, so the window is already visible when the copy of the
        ' database to Example-Kopie.mdb is queued.
        f.AddCopyJob(frmFileCopyJob.FileOrDirEnum.File, _DbPath, Path.Combine(_DataDir, "Example-Kopie.mdb"), "Datenbank sichern")
    End Sub

End Class
