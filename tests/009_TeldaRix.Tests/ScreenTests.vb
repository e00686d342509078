Imports System.Data.Common
Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports SQLTools = TeldaRix.clsDataSQLTools

' Short tests of 009's screens, each driven the way its caller drives it. A modal
' dialog is answered from a timer that runs inside its message loop (Answer).
Public Class ScreenTests

    ''' <summary>Runs act on the first visible form of type T once a modal loop shows it.</summary>
    Private Shared Sub Answer(Of T As Form)(act As Action(Of T), Optional strTypeName As String = "")
        ' A WinForms timer ticks on the UI thread's message loop, so the handler runs only while
        ' ShowDialog or another loop is pumping; polling every 100 ms finds the dialog soon after
        ' it opens.
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 ' When T is only Form, strTypeName narrows the search to a
                                 ' runtime type given by name, for framework-internal dialogs that
                                 ' cannot be named as a type here.
                                 Dim f As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(x) x.Visible AndAlso (strTypeName = "" OrElse x.GetType.Name = strTypeName))
                                 If f Is Nothing Then Return
                                 ' The timer is stopped and disposed before act runs, because act
                                 ' often opens or arms another modal dialog, and a timer still
                                 ' running would tick inside that loop and act on the same form
                                 ' again.
                                 tmr.Stop()
                                 tmr.Dispose()
                                 act(f)
                             End Sub
        tmr.Start()
    End Sub

    ''' <summary>Types strPath as file name into the next file dialog (Mono's own form) and saves.</summary>
    Private Shared Sub AnswerFileDialog(strPath As String, Optional andThen As Action = Nothing)
        Answer(Of Form)(Sub(f)
                            ' The file name box is the plain ComboBox (exact type, not a subclass)
                            ' with DropDown style; other combo boxes on the dialog are skipped by
                            ' these two conditions.
                            f.Controls.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = strPath
                            ' andThen runs before Save is clicked, so the answer for the dialog
                            ' that the export opens next is already armed when that dialog
                            ' appears.
                            If andThen IsNot Nothing Then andThen()
                            f.Controls.OfType(Of Button).Single(Function(b) b.Text = "Save").PerformClick()
                        End Sub, "DialogForm")
    End Sub

    ''' <summary>Picks the first row (the invariant culture) in the culture dialog of the exports.</summary>
    Private Shared Sub AnswerCultureDialog()
        ' OK is clicked without moving the current cell, so the row the dialog has selected on
        ' opening is returned.
        Answer(Of Global.TeldaRix.frmGetValueFromDialog)(Sub(f) f.btnOK.PerformClick())
    End Sub

    ' Grid editor (edit and save a table, child manager on its own grid) and data viewer.
    <Fact>
    Public Sub GridEditorSavesAndViewerExportsToExcel()
        ' ExampleDb.Create builds the example schema and data in a new Access file; the counts
        ' below rely on its three Kunden rows.
        Using cnn As DbConnection = ExampleDb.Create()
            Dim f As New Global.TeldaRix.frmDataGridEditorBasic
            f.DataMgr.Init(f, Global.TeldaRix.clsDataMgr.DataBndObjTypeEnum.DataGridViewControl, cnn, f.dgvMyGrid)
            Assert.True(f.DataMgr.SetData("SELECT * FROM Kunden", , , "Kunden", "KundenID", , , Global.TeldaRix.clsEnums.PermValEnum.permVal_EditAddDelete))
            f.DataMgr.BindAndFillDataGridView()
            f.Show()
            ' Counts only real rows; the grid's empty row for new entries is left out.
            Assert.Equal(3, f.dgvMyGrid.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
            ' Rows.Find works only on a table with a primary key, so this relies on SetData having
            ' made KundenID the key of MyDataTable.
            f.MyDataTable.Rows.Find(2)("Ort") = "Kiel"
            f.btnSaveToDatabase.PerformClick()
            ' Reads the saved value back by table, field, key field and key value.
            Assert.Equal("Kiel", SQLTools.DLookup(cnn, "Kunden", "Ort", "KundenID", 2))

            Dim fChild As New Form
            Dim dgvChild As New DataGridView
            fChild.Controls.Add(dgvChild)
            ' The child manager gets its own form and grid; the assertions check that each manager
            ' keeps the form and grid it was given, not those of the other manager.
            Dim child As Global.TeldaRix.clsDataMgrUI = f.DataMgr.AddChildDataMgr(fChild, Global.TeldaRix.clsDataMgr.DataBndObjTypeEnum.DataGridViewControl, "Bestellungen", "KundenID", "KundenID", DGV:=dgvChild)
            Assert.Same(fChild, child.MyForm)
            Assert.Same(dgvChild, child.MyDataGridView)
            Assert.Same(f, f.DataMgr.MyForm)
            Assert.Same(f.dgvMyGrid, f.DataMgr.MyDataGridView)
            ' Three Bestellungen rows are expected in the child manager's table.
            Assert.Equal(3, child.MyDataTable.Rows.Count)
            Dim drDel As DataRow = f.MyDataTable.Rows.Find(3)
            Using box As New MsgBoxCatcher
                ' Deleting customer 3 must not bring up any message box; the catcher collects the
                ' texts of any that would have been shown.
                f.DataMgr.DeleteRecord(drDel)
                Assert.Empty(box.Texts)
            End Using
            ' The row is only marked Deleted; the editor is closed without saving, and the viewer
            ' below still lists three customers.
            Assert.Equal(DataRowState.Deleted, drDel.RowState)
            f.Close()

            Dim v As New Global.TeldaRix.frmDataViewer
            v.Cnn = cnn
            v.SQLSelect = "SELECT KundenID, Name, Ort FROM Kunden ORDER BY KundenID"
            ' ShowDataGrid returns while the viewer stays open, so its grid can be inspected right
            ' away.
            v.ShowDataGrid(Global.TeldaRix.clsEnums.ShowFormMode.show)
            Assert.Equal(3, v.DataGridViewControl.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
            ' The export buttons, each with its file dialog (clsFileDialogs) and the culture dialog.
            Dim strXml As String = ExampleDb.NewTempPath(".xml")
            ' Arms the file dialog answer, which in turn arms the culture dialog answer just
            ' before clicking Save; the export click then runs both modal loops one after the
            ' other.
            AnswerFileDialog(strXml, AddressOf AnswerCultureDialog)
            v.btnExportAsXML.PerformClick()
            ' The XML holds each column as an element named after it.
            Assert.Contains("<Name>Stern-Apotheke</Name>", File.ReadAllText(strXml))
            Dim strCsv As String = ExampleDb.NewTempPath(".csv")
            AnswerFileDialog(strCsv, AddressOf AnswerCultureDialog)
            v.btnExportAsCSV.PerformClick()
            ' Line index 2 is the second data row after the header: customer 2 with the number
            ' unquoted, its name and the Ort saved earlier as Kiel in quotes, separated by
            ' semicolons.
            Assert.Equal("2;""Stern-Apotheke"";""Kiel""", File.ReadAllLines(strCsv)(2))
            ' Excel is the stand-in (stubs/Excel), found by CreateObject beside this assembly.
            Dim strXlsx As String = ExampleDb.NewTempPath(".xlsx")
            ' The Excel export asks only for a file name, so no culture answer is chained.
            AnswerFileDialog(strXlsx)
            v.btnExportAsExcel.PerformClick()
            v.Close()
            ' Row 1 holds the headers (Name in column 2), row 3 holds customer 2 with Ort Kiel in
            ' column 3, and row 4 starts with key 3 as a number, so the customer deleted in the
            ' editor but never saved is still exported.
            Using wb As New ClosedXML.Excel.XLWorkbook(strXlsx)
                Dim ws = wb.Worksheet(1)
                Assert.Equal("Name", ws.Cell(1, 2).GetString)
                Assert.Equal("Kiel", ws.Cell(3, 3).GetString)
                Assert.Equal(3.0, ws.Cell(4, 1).GetDouble)
            End Using
        End Using
    End Sub

    ' Date dialog.
    <Fact>
    Public Sub DateDialogReturnsThePickedDate()
        Answer(Of Global.TeldaRix.frmGetDateDlg)(Sub(f)
                                                     ' The picker also gets a time of day; the assertion
                                                     ' below expects only the date, at midnight.
                                                     f.dtmPicker1.Value = #5/7/2024 11:30:00 AM#
                                                     f.btnOK.PerformClick()
                                                 End Sub)
        ' Starts as True, so the assertion proves that the call reset it.
        Dim blnCancelled As Boolean = True
        Dim dtm As Date = New Global.TeldaRix.clsDateTime().GetDateTimeFromDlg(#5/1/2024#, "Liefertermin", , , , , , True, , blnCancelled)
        Assert.False(blnCancelled)
        Assert.Equal(#5/7/2024#, dtm)
    End Sub

    ' XML editor (open, edit, save a file).
    <Fact>
    Public Sub XmlEditorOpensEditsAndSaves()
        Dim strIn As String = ExampleDb.NewTempPath(".xml")
        ' One element with an attribute, and a sibling element whose text is edited.
        File.WriteAllText(strIn, "<?xml version=""1.0"" encoding=""utf-8""?><Kunden><Kunde Nr=""2"">Stern</Kunde><Ort>Hamburg</Ort></Kunden>")
        Dim f As New Global.TeldaRix.frmXmlTreeViewEditor
        f.XmlFileFullPathIn = strIn
        f.XmlFileFullPathOut = ExampleDb.NewTempPath(".xml")
        f.AllowEdits = True
        f.Show()
        Assert.True(f.ShowXmlInTreeView())
        Dim nRoot As TreeNode = f.TV1.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Kunden")
        ' An element's text shows as a child node, so the first child of the Ort node is the one
        ' edited.
        Dim nOrtText As TreeNode = nRoot.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Ort").Nodes(0)
        f.SetCurrentTreeNodeInEdit(nOrtText)
        Assert.True(f.SetCurrentTreeNodeValue("Kiel"))
        Assert.True(f.SaveTreeViewAsXml())
        f.Close()
        Dim xml As New Xml.XmlDocument
        xml.Load(f.XmlFileFullPathOut)
        ' OuterXml of the document element leaves out the declaration; the attribute and the
        ' untouched element must come through unchanged.
        Assert.Equal("<Kunden><Kunde Nr=""2"">Stern</Kunde><Ort>Kiel</Ort></Kunden>", xml.DocumentElement.OuterXml)
    End Sub

    ' XML editor: an empty tree, a top-level node, a structural edit, a default namespace and a file
    ' that is not XML.
    <Fact>
    Public Sub XmlEditorTracksStructuralEditsAndKeepsNamespaces()
        ' With no XML loaded, the tree starts empty.
        Dim f As New Global.TeldaRix.frmXmlTreeViewEditor
        f.Show()
        ' With no document, "add element" finds no parent element and says so.
        Answer(Of Global.TeldaRix.frmGetValueFromDialog)(Sub(d)
                                                             Answer(Of Form)(Sub(m) m.Close(), "MessageBoxForm")
                                                             ' Selects the value column of the first row before
                                                             ' OK.
                                                             d.dgvValueList.CurrentCell = d.dgvValueList.Rows(0).Cells(1)
                                                             d.btnOK.PerformClick()
                                                         End Sub)
        f.tsbAddNewElement.PerformClick()
        Assert.Equal(0, f.TV1.Nodes.Count)

        ' A default namespace on the root; its children inherit it without an xmlns of their own.
        f.XmlStrIn = "<?xml version=""1.0"" encoding=""utf-8""?><Liste xmlns=""urn:kunden""><Kunde>Stern</Kunde><Ort>Hamburg</Ort></Liste>"
        Assert.True(f.ShowXmlInTreeView())
        Dim nRoot As TreeNode = f.TV1.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Liste")
        Using box As New MsgBoxCatcher
            ' Both moves are expected to be refused on the tree as loaded, with any message
            ' caught.
            Assert.False(f.MoveNodeUp())
            Assert.False(f.MoveNodeDown())
        End Using
        f.TV1.SelectedNode = nRoot.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Ort")
        ' Removing a node is a structural change and must mark the editor dirty.
        f.tsbRemoveNode.PerformClick()
        Assert.True(f.Dirty)
        f.XmlFileFullPathOut = ExampleDb.NewTempPath(".xml")
        Assert.True(f.SaveTreeViewAsXml())
        ' The remaining child is still in the urn:kunden namespace in the output document, not in
        ' the empty namespace.
        Assert.Equal("urn:kunden", f.XmlDocOut.DocumentElement.FirstChild.NamespaceURI)
        Dim xml As New Xml.XmlDocument
        xml.Load(f.XmlFileFullPathOut)
        ' Once serialized, only the root carries xmlns; the child writes none because it shares
        ' the root's namespace.
        Assert.Equal("<Liste xmlns=""urn:kunden""><Kunde>Stern</Kunde></Liste>", xml.DocumentElement.OuterXml)

        Dim strBad As String = ExampleDb.NewTempPath(".xml")
        File.WriteAllText(strBad, "<Liste>")
        Dim docBefore As Xml.XmlDocument = f.XmlDocIn
        ' Setting the input path loads the file at once, so malformed XML throws from the property
        ' setter; the previous document and path must both survive.
        Assert.ThrowsAny(Of Xml.XmlException)(Sub() f.XmlFileFullPathIn = strBad)
        Assert.Same(docBefore, f.XmlDocIn)
        Assert.NotEqual(strBad, f.XmlFileFullPathIn)
        f.Close()
    End Sub

    ' 7-Zip form with Debian's 7za.
    <Fact>
    Public Sub SevenZipFormZipsAndUnzips()
        Dim strSrc As String = ExampleDb.NewTempPath(".txt")
        File.WriteAllText(strSrc, "Lieferschein 4711")
        Dim strOld As String = Environment.GetEnvironmentVariable("ProgramFiles")
        ' ProgramFiles is given a temp-folder value only around the constructor, when it is
        ' missing, and is restored right after (assigning Nothing removes it again), so later
        ' tests see the environment unchanged.
        If String.IsNullOrEmpty(strOld) Then Environment.SetEnvironmentVariable("ProgramFiles", Path.GetTempPath())
        Dim f As New Global.TeldaRix.frm7zipCmdLine
        Environment.SetEnvironmentVariable("ProgramFiles", strOld)
        ' Points the form at the 7za executable instead of any default path.
        f.SevenZipExeFullPath = "/usr/bin/7za"
        f.SrcFileFullPath = strSrc
        f.ZipFileFullPath = ExampleDb.NewTempPath(".7z")
        Dim intExit As Global.TeldaRix.frm7zipCmdLine.ExitCodes
        Assert.True(f.ZipFile(True, intExit))
        Assert.Equal(Global.TeldaRix.frm7zipCmdLine.ExitCodes.Success, intExit)
        ' NewTempPath with an empty extension yields a fresh folder path that does not exist yet.
        f.ExtractFolderFullPath = ExampleDb.NewTempPath("")
        Assert.True(f.UnzipFile(True, intExit))
        ' The extracted copy keeps the source's file name inside the extract folder.
        Assert.Equal("Lieferschein 4711", File.ReadAllText(Path.Combine(f.ExtractFolderFullPath, Path.GetFileName(strSrc))))
        f.Close()
    End Sub

    ' Copy jobs for a file and a folder.
    <Fact>
    Public Sub FileCopyJobCopiesFileAndFolder()
        Dim strDir As String = ExampleDb.NewTempPath("")
        Directory.CreateDirectory(Path.Combine(strDir, "Sub"))
        File.WriteAllText(Path.Combine(strDir, "Sub", "b.txt"), "b")
        Dim strFile As String = Path.Combine(strDir, "a.txt")
        File.WriteAllText(strFile, "a")
        Dim strDest As String = ExampleDb.NewTempPath("")
        Dim f As New Global.TeldaRix.frmFileCopyJob
        f.Show()
        ' A file job may rename (a.txt to a-Kopie.txt); a directory job copies the folder with its
        ' contents into a destination that does not exist yet.
        f.AddCopyJob(Global.TeldaRix.frmFileCopyJob.FileOrDirEnum.File, strFile, Path.Combine(strDest, "a-Kopie.txt"))
        f.AddCopyJob(Global.TeldaRix.frmFileCopyJob.FileOrDirEnum.Directory, Path.Combine(strDir, "Sub"), Path.Combine(strDest, "Sub"))
        f.RunCopyJobs()
        f.Close()
        Assert.Equal("a", File.ReadAllText(Path.Combine(strDest, "a-Kopie.txt")))
        Assert.Equal("b", File.ReadAllText(Path.Combine(strDest, "Sub", "b.txt")))
    End Sub

    ' The mail form sends through SMTP.
    <Fact>
    Public Sub MailFormSendsBySmtp()
        ' SmtpSink listens on a local port and hands back the raw message text; the form's data is
        ' filled directly rather than through its controls.
        Using sink As New ToolTests.SmtpSink
            Dim f As New Global.TeldaRix.frmMailSend
            With f.FormData
                .AdrTo = "kunde@example.org"
                .Subject = "Aus dem Formular"
                .Body = "Hallo"
                .SMTPHost = "127.0.0.1"
                .Port = sink.Port
                .FromAdress = "beispiel@example.org"
            End With
            Assert.True(f.SendMail())
            ' The subject appears as a header line in the received message.
            Assert.Contains("Subject: Aus dem Formular", sink.WaitForMessage())
            f.Close()
        End Using
    End Sub

    ' The culture dialog (clsGlobalization) on OK and on cancel.
    <Fact>
    Public Sub CultureDialogGivesTheChosenCultureOrTheCancelValue()
        ' Cancel gives back the value passed as the default, the very same instance.
        Answer(Of Global.TeldaRix.frmGetValueFromDialog)(Sub(f) f.btnCancel.PerformClick())
        Assert.Same(Globalization.CultureInfo.InvariantCulture, Global.TeldaRix.clsGlobalization.GetCultureInfoFromDlg(Globalization.CultureInfo.InvariantCulture))
        Answer(Of Global.TeldaRix.frmGetValueFromDialog)(Sub(f)
                                                             ' Row index 1 is expected to hold the culture named
                                                             ' de.
                                                             f.dgvValueList.CurrentCell = f.dgvValueList.Rows(1).Cells(1)
                                                             f.btnOK.PerformClick()
                                                         End Sub)
        Assert.Equal("de", Global.TeldaRix.clsGlobalization.GetCultureInfoFromDlg(Globalization.CultureInfo.InvariantCulture).Name)

        ' clsWinFrm finds a control inside a panel; clsListControl selects and reads a bound value.
        Using cnn As DbConnection = ExampleDb.Create(), f As New Form, pnl As New Panel, cbo As New ComboBox With {.Name = "cboKunde"}
            pnl.Controls.Add(cbo)
            f.Controls.Add(pnl)
            Dim dt As DataTable = SQLTools.GetDataTable(cnn, "SELECT KundenID, Name FROM Kunden ORDER BY KundenID")
            cbo.DataSource = dt
            cbo.DisplayMember = "Name"
            cbo.ValueMember = "KundenID"
            f.Show()
            ' The combo box sits inside a panel, so the search has to look into nested containers.
            Assert.Same(cbo, Global.TeldaRix.clsWinFrm.FindControlOnContainerControl(f, "cboKunde"))
            ' The value arrives as text together with the column's type, so 3 is matched against
            ' the Integer key; customer 3 is expected to be Linden-Apotheke.
            Assert.True(Global.TeldaRix.clsListControl.SetComboBoxSelectedValue(cbo, "3", dt.Columns("KundenID").DataType))
            Assert.Equal("Linden-Apotheke", cbo.Text)
            Assert.Equal(3, CInt(Global.TeldaRix.clsListControl.GetValue(cbo)))
        End Using
    End Sub

    ' The dialogs, each answered as a user would.
    <Fact>
    Public Sub DialogsReturnTheUsersAnswer()
        ' The dialog is created before the answer is armed; ShowDialog then runs the loop in which
        ' the timer fires.
        Dim fIb As New Global.TeldaRix.frmInputBox
        Answer(Of Global.TeldaRix.frmInputBox)(Sub(f)
                                                   f.txtInput.Text = "Neue Apotheke"
                                                   f.btnOK.PerformClick()
                                               End Sub)
        fIb.ShowDialog()
        Assert.True(fIb.DlgReturnOK)
        Assert.Equal("Neue Apotheke", fIb.GetInputText)

        Using cnn As DbConnection = ExampleDb.Create()
            ' frmGetValueFromDialog through all three overloads: a table, a SELECT, an id/caption list.
            Dim pick As Action(Of Global.TeldaRix.frmGetValueFromDialog) = Sub(f)
                                                                                f.dgvValueList.CurrentCell = f.dgvValueList.Rows(1).Cells(1)
                                                                                f.btnOK.PerformClick()
                                                                            End Sub
            Answer(pick)
            Assert.Equal(2, CInt(Global.TeldaRix.clsToolsDiv.GetValueFromDialog(SQLTools.GetDataTable(cnn, "SELECT KundenID, Name FROM Kunden ORDER BY KundenID"))))
            Answer(pick)
            Assert.Equal(2, CInt(Global.TeldaRix.clsToolsDiv.GetValueFromDialog(cnn, "SELECT KundenID, Name FROM Kunden ORDER BY KundenID")))
            Answer(pick)
            ' A flat id/caption array gives the pairs (10, zehn), (20, zwanzig) and (30, dreißig),
            ' so the second row returns 20.
            Assert.Equal(20, CInt(Global.TeldaRix.clsToolsDiv.GetValueFromDialog(New Object() {10, "zehn", 20, "zwanzig", 30, "dreißig"})))
            ' Multi-select on a query gets its flag column too.
            Dim fMulti As New Global.TeldaRix.frmGetValueFromDialog With {.MultiSelect = True, .cnn = cnn, .SQLSelect = "SELECT KundenID, Name FROM Kunden",
                .CreateValueListMode = Global.TeldaRix.frmGetValueFromDialog.GetValueFromDialogCreateValueListModeEnum.FromSqlOnFormLoad, .ShowFormMode = Global.TeldaRix.clsEnums.ShowFormMode.show}
            ' Loading a query in multi-select mode must raise no message and add the flag column.
            Using box As New MsgBoxCatcher
                fMulti.ShowForm()
                Assert.Empty(box.Texts)
            End Using
            Assert.NotNull(fMulti.dgvValueList.Columns("DLG_MULTISELECT_FLAG"))
            fMulti.Close()
        End Using

        Dim fBtn As New Global.TeldaRix.frmGetValueFromDialogButtons
        fBtn.SetButtonCaptions_0to4("Kunden", "Bestellungen")
        Answer(Of Global.TeldaRix.frmGetValueFromDialogButtons)(Sub(f) f.btnChoose1.PerformClick())
        fBtn.ShowDialog()
        ' ReturnID gives the number of the clicked choose button, here 1.
        Assert.Equal(1, fBtn.ReturnID)

        Answer(Of Global.TeldaRix.frmGetNumValueFromDialog)(Sub(f)
                                                                f.ctlNumValue.Value = 12.5D
                                                                f.btnOK.PerformClick()
                                                            End Sub)
        ' The number set on the control comes back unchanged from GetNumValueFromDialog.
        Assert.Equal(12.5D, Global.TeldaRix.clsToolsDiv.GetNumValueFromDialog("Rabatt:", "Rabatt", 1, 2D, 0D, 50D))

        Answer(Of Global.TeldaRix.frmPwdDlg)(Sub(f)
                                                 f.txtPwd.Text = "geheim"
                                                 f.btnOK.PerformClick()
                                             End Sub)
        Assert.Equal("geheim", New Global.TeldaRix.clsToolsDiv().GetPwdFromDialog())

        Dim lg As New Global.TeldaRix.clsLogin
        Answer(Of Global.TeldaRix.frmLoginDlg)(Sub(f)
                                                   f.ctlUsrName.Text = "sa"
                                                   f.ctlPWD.Text = "Test-sa-1"
                                                   ' Leaving the fields hands their text to the bound properties.
                                                   f.ValidateChildren()
                                                   f.ctlOK.PerformClick()
                                               End Sub)
        ' The server address passed in is returned as given, together with the user name and
        ' password typed into the fields.
        Assert.Equal(DialogResult.OK, lg.ShowLogInDlg("Anmeldung", "127.0.0.1,14330"))
        Assert.Equal({"127.0.0.1,14330", "sa", "Test-sa-1"}, {lg.ServerAddress, lg.UsrName, lg.PWD})

        Dim fPb As New Global.TeldaRix.frmProgressBar
        ' The progress form is not shown modally, so its bar value and label can be checked right
        ' after each call.
        fPb.Init1(0, 3, 1, "Kunden werden gelesen")
        fPb.SetValue1(2, "Kunde 2 von 3")
        Assert.Equal(2, fPb.pgb1.Value)
        Assert.Equal("Kunde 2 von 3", fPb.lblValueInfoText1.Text)
        fPb.Close()

        Answer(Of Global.TeldaRix.frmDisplayText)(Sub(f) f.btnOK.PerformClick())
        ' In showDialog mode, DisplayText returns the dialog result, here OK.
        Assert.Equal(DialogResult.OK, New Global.TeldaRix.clsToolsDiv().DisplayText("Text", "Kopf", "Titel", Global.TeldaRix.clsEnums.ShowFormMode.showDialog))

        ' frmErrorDisplay closes only after the OK-protection code is typed.
        Dim strShownCode As String = ""
        Answer(Of Global.TeldaRix.frmErrorDisplay)(Sub(f)
                                                       ' The code shown on the form is captured for the
                                                       ' assertion and typed back into the input box before
                                                       ' OK.
                                                       strShownCode = f.OkProtectionCode
                                                       f.txtOkProtectionCodeInp.Text = f.OkProtectionCode
                                                       f.btnOK.PerformClick()
                                                   End Sub)
        Global.TeldaRix.clsErrHandler.DisplayError(New Exception("Datei gesperrt"), "", Global.TeldaRix.clsErrHandler.ExHandlingModeEnum.ShowMsg, Global.TeldaRix.clsEnums.OkProtectionLevelEnum.ThreeDigits)
        ' The ThreeDigits level yields a code of exactly three digits.
        Assert.Matches("^\d{3}$", strShownCode)
    End Sub

    ' A file row whose destination was edited in the grid to its own source keeps the file.
    <Fact>
    Public Sub FileCopyJobKeepsAFileWhoseDestinationIsItsSource()
        Dim strFile As String = ExampleDb.NewTempPath(".txt")
        File.WriteAllText(strFile, "a")
        Dim f As New Global.TeldaRix.frmFileCopyJob
        f.Show()
        f.AddCopyJob(Global.TeldaRix.frmFileCopyJob.FileOrDirEnum.File, strFile, ExampleDb.NewTempPath(".txt"))
        ' The destination is edited in the grid's DataTable after the job is added, making it
        ' equal to the source.
        CType(f.dgvCopyList.DataSource, DataTable).Rows(0)("Dest") = strFile
        Using New MsgBoxCatcher
            f.RunCopyJobs()
        End Using
        f.Close()
        ' The file still holds its original content after the job has run.
        Assert.Equal("a", File.ReadAllText(strFile))
    End Sub

    ' An archive chosen while no source file is set gets the extract folder beside it.
    <Fact>
    Public Sub SevenZipFormTakesTheExtractFolderFromTheArchive()
        Dim strOld As String = Environment.GetEnvironmentVariable("ProgramFiles")
        If String.IsNullOrEmpty(strOld) Then Environment.SetEnvironmentVariable("ProgramFiles", Path.GetTempPath())
        Dim f As New Global.TeldaRix.frm7zipCmdLine
        Environment.SetEnvironmentVariable("ProgramFiles", strOld)
        Dim strZip As String = ExampleDb.NewTempPath(".7z")
        ' Only the archive path is set, with no source file, so the extract folder is derived from
        ' the archive.
        f.ZipFileFullPath = strZip
        f.Close()
        ' An archive dir/name.7z gives the folder dir/name: the same directory, and the file name
        ' without its extension.
        Assert.Equal(Path.Combine(Path.GetDirectoryName(strZip), Path.GetFileNameWithoutExtension(strZip)), f.ExtractFolderFullPath)
    End Sub

End Class
