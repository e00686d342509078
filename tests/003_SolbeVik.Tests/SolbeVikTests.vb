Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Mono.Data.Sqlite
Imports Xunit

Public Class SolbeVikTests

    ''' <summary>
    ''' Walks up from the test's base directory, one parent at a time, until the relative path
    ''' exists beneath it. If it reaches the root without a match, it throws FileNotFoundException
    ''' naming the path.
    ''' </summary>
    Private Shared Function RepoFile(strRelPath As String) As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While d IsNot Nothing
            If File.Exists(Path.Combine(d.FullName, strRelPath)) Then Return Path.Combine(d.FullName, strRelPath)
            d = d.Parent
        End While
        Throw New FileNotFoundException(strRelPath)
    End Function

    ''' <summary>A folder with the 006 example database (from its schema) and an export definition for it.</summary>
    Private Shared Function NewExpDfn(ByRef strDir As String) As String
        ' strDir is ByRef so the caller receives the folder it must delete afterwards.
        strDir = Path.Combine(Path.GetTempPath(), "SolbeVikTest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strDir)
        Dim strDB As String = Path.Combine(strDir, "PelneRex.db")
        Using c As New SqliteConnection("Data Source=" & strDB)
            c.Open()
            Using cmd As SqliteCommand = c.CreateCommand()
                ' The whole schema script runs as one command against the new database.
                cmd.CommandText = File.ReadAllText(RepoFile("006_PelneRex/db/PelneRex.sql"))
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim strDfn As String = Path.Combine(strDir, "PelneRex.ExpDfn.xml")
        ' The definition is copied so that the rewrite below changes only the test's copy.
        File.Copy(RepoFile("006_PelneRex/db/PelneRex.ExpDfn.xml"), strDfn)
        ' Rewrites the copied definition so that its source database is the file just built, with
        ' the MSAccess system kind.
        Global.PelneRex.clsDataExport.SetExpDfnFileSrcDB(strDfn, "", strDB, "", "", TeldaRix.clsDataSQLTools.DBSysEnum.MSAccess)
        Return strDfn
    End Function

    <Fact>
    Public Sub CmdLineParser_ReadsNamedValues()
        Dim p As New SolbeVik.clsCmdLineParser
        ' Values are split at the first '=' only, so "ExpTo=/out/a=b.csv" keeps everything after
        ' it. Names are matched regardless of case.
        p.ParseArguments(New ReadOnlyCollection(Of String)({"ExpDfn=/data/dfn.xml", "run=TRUE", "ExpTo=/out/a=b.csv", "Flag"}))
        Assert.Equal("/data/dfn.xml", p.GetParamValueByName("expdfn"))
        Assert.Equal("TRUE", p.GetParamValueByName("Run"))
        Assert.Equal("/out/a=b.csv", p.GetParamValueByName("ExpTo"))
        ' A name that is present without a value returns an empty string, even when a default is
        ' given.
        Assert.Equal("", p.GetParamValueByName("Flag", "x"))
        ' A name that is absent and has no default returns an empty string.
        Assert.Equal("", p.GetParamValueByName("WriteSchemaX"))
        Assert.Equal("true", p.GetParamValueByName("WriteSchema", "true"))
    End Sub

    <Fact>
    Public Sub FormatChoice_ChangesTheTargetExtension()
        Using frm As New SolbeVik.frm_MM
            frm.Show()
            ' A new form starts on XML as its export format.
            Assert.Equal(CInt(Global.PelneRex.clsDataExport.ExportFormatEnum.XML), CInt(frm.cboExportFormat.SelectedValue))
            frm.txtExpToFullPath.Text = "/out/exp.xml"
            ' Changing the format replaces the extension of the target path and disables the XML
            ' write mode box for CSV.
            frm.cboExportFormat.SelectedValue = CInt(Global.PelneRex.clsDataExport.ExportFormatEnum.CSV)
            Assert.Equal("/out/exp.csv", frm.txtExpToFullPath.Text)
            Assert.False(frm.cbxXMLWriteMode.Enabled)
            ' Excel maps to the .xlsx extension.
            frm.cboExportFormat.SelectedValue = CInt(Global.PelneRex.clsDataExport.ExportFormatEnum.Excel)
            Assert.Equal("/out/exp.xlsx", frm.txtExpToFullPath.Text)
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DroppedFile_GoesIntoThePathBox()
        Using frm As New SolbeVik.frm_MM
            frm.Show()
            Dim data As New DataObject(DataFormats.FileDrop, New String() {"/data/dfn.xml", "/data/other.xml"})
            Dim e As New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy Or DragDropEffects.Move, DragDropEffects.None)
            ' The drag handlers are private, so they are invoked by reflection with the path box
            ' as sender.
            Dim f = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            GetType(SolbeVik.frm_MM).GetMethod("PathControl_DragEnter", f).Invoke(frm, {frm.txtExpDfnFileFullPath, e})
            ' Copy is chosen even though Move is also allowed.
            Assert.Equal(DragDropEffects.Copy, e.Effect)
            GetType(SolbeVik.frm_MM).GetMethod("PathControl_DragDrop", f).Invoke(frm, {frm.txtExpDfnFileFullPath, e})
            ' Only the first of the dropped files lands in the box.
            Assert.Equal("/data/dfn.xml", frm.txtExpDfnFileFullPath.Text)
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RunExport_StopsAtTheLicenceCheck()
        Dim strDir As String = ""
        Dim strDfn As String = NewExpDfn(strDir)
        ' The catcher collects the text of every message box shown while it lives, so the test can
        ' inspect messages without a user.
        Using frm As New SolbeVik.frm_MM, box As New MsgBoxCatcher
            frm.Show()
            frm.txtExpDfnFileFullPath.Text = strDfn
            frm.txtExpToFullPath.Text = Path.Combine(strDir, "new", "exp.xml")
            ' RunExport first creates the target folder and then fails at the licence check,
            ' before any file is written.
            frm.RunExport()
            Assert.Contains("is not available", box.AllText)
            Assert.Equal("Export ERROR...", frm.lblStatusInfo.Text)
            ' The target folder is made, but no file is written.
            Assert.True(Directory.Exists(Path.Combine(strDir, "new")))
            Assert.False(File.Exists(Path.Combine(strDir, "new", "exp.xml")))
            frm.Close()
        End Using
        Directory.Delete(strDir, True)
    End Sub

    <Fact>
    Public Sub ExportSteps_WriteXmlAndCsv()
        Dim strDir As String = ""
        Dim strDfn As String = NewExpDfn(strDir)
        Using box As New MsgBoxCatcher
            Dim exp As New Global.PelneRex.clsDataExport
            exp.LoadExpDfnXml(strDfn)
            ' Calls the export steps directly, past the form's licence check, and takes the first
            ' DataSet of the result.
            Dim ds As DataSet = BehindLicCheck.RunExport(exp, "IXLAROExport")(0)
            ' WriteSchema puts an inline schema element under the root, which the assertion below
            ' looks for.
            exp.SaveExportDataSetAsXmlFile(ds, Path.Combine(strDir, "exp.xml"), XmlWriteMode.WriteSchema, True)
            ' Besides the named CSV file, a companion file with "-MgmtInfo" in its name is written
            ' beside it.
            exp.SaveExportDataSetAsCsvFiles(ds, Path.Combine(strDir, "exp.csv"))

            Dim x As XDocument = XDocument.Load(Path.Combine(strDir, "exp.xml"))
            Assert.NotNull(x.Root.Elements.FirstOrDefault(Function(e) e.Name.LocalName = "schema"))
            Assert.Equal({"A-100", "A-101"}, x.Root.Elements("Artikel").Select(Function(e) e.Element("ArtNr").Value).ToArray)
            Dim strCsv As String = File.ReadAllText(Path.Combine(strDir, "exp.csv"))
            Assert.Contains("Schere", strCsv)
            ' The value must be written with a decimal point.
            Assert.Contains("4.25", strCsv)
            Assert.True(File.Exists(Path.Combine(strDir, "exp-MgmtInfo.csv")))
            ' A successful export shows no message box at all.
            Assert.Empty(box.Texts)
        End Using
        Directory.Delete(strDir, True)
    End Sub

End Class
