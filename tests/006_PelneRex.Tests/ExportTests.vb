Imports System.IO
Imports System.Xml.Linq
Imports Xunit
Imports PelneRex

Public Class ExportTests

    ''' <summary>
    ''' Copies the shipped export definition into the test folder and points its source database at
    ''' this test's database file. The Assert stops the test here if the setter returns False,
    ''' before any export step runs.
    ''' </summary>
    Private Function NewExpDfn(db As TestDb) As String
        Dim strDfn As String = db.CopyIn("006_PelneRex/db/PelneRex.ExpDfn.xml")
        Assert.True(clsDataExport.SetExpDfnFileSrcDB(strDfn, "", db.DBFile, "", "", TeldaRix.clsDataSQLTools.DBSysEnum.MSAccess))
        Return strDfn
    End Function

    <Fact>
    Public Sub RunExport_IsRefusedWithoutLicence()
        Using db As New TestDb, box As New MsgBoxCatcher
            Dim exp As New clsDataExport
            exp.LoadExpDfnXml(NewExpDfn(db))
            ' Without a licence file the check throws; RunExport keeps the exception and returns Nothing.
            Assert.Null(exp.RunExport())
            Assert.Contains("is not available", TeldaRix.clsErrHandler.LastException.Message)
        End Using
    End Sub

    <Fact>
    Public Sub ExportSteps_WriteTheInitTableAndTheManagementInfoAsXmlAndCsv()
        Using db As New TestDb, box As New MsgBoxCatcher
            Dim exp As New clsDataExport
            exp.LoadExpDfnXml(NewExpDfn(db))
            ' This export yields data, unlike the previous test: a list with exactly one DataSet.
            ' Its Artikel table holds the two articles from the schema script, and its MgmtInfo
            ' row carries receiver system 2.
            Dim lst As List(Of DataSet) = BehindLicCheck.RunExport(exp)
            Assert.Single(lst)
            Dim ds As DataSet = lst(0)
            Assert.Equal(2, ds.Tables("Artikel").Rows.Count)
            Assert.Equal(2, CInt(ds.Tables("MgmtInfo").Rows(0)("ReceiverExtSysID")))

            Dim strXml As String = Path.Combine(db.Dir, "out", "exp.xml")
            ' The "out" folder does not exist yet, because CopyIn only created the test folder, so
            ' the save must create it. The test expects the DataSet name as root element and the
            ' Artikel rows in the order Schere, Klemme.
            exp.SaveExportDataSetAsXmlFile(ds, strXml, XmlWriteMode.IgnoreSchema)
            Dim x As XDocument = XDocument.Load(strXml)
            Assert.Equal("IXLAROExport", x.Root.Name.LocalName)
            Assert.Equal({"Schere", "Klemme"}, x.Root.Elements("Artikel").Select(Function(e) e.Element("ArtName").Value).ToArray)
            Assert.Equal("Artikel", x.Root.Element("MgmtInfo").Element("Theme").Value)

            Dim strCsv As String = Path.Combine(db.Dir, "out", "exp.csv")
            ' The given path receives the Artikel table. Each further table gets its own file,
            ' named from that path with "-" and the table name before the extension, as
            ' exp-MgmtInfo.csv shows.
            exp.SaveExportDataSetAsCsvFiles(ds, strCsv)
            Dim strArt As String = File.ReadAllText(strCsv)
            Assert.Contains("ArtName", strArt)
            Assert.Contains("Klemme", strArt)
            Assert.Contains("Artikel", File.ReadAllText(Path.Combine(db.Dir, "out", "exp-MgmtInfo.csv")))
            ' MsgBoxCatcher records each modal box it closes, so an empty list means none of the
            ' steps showed a message.
            Assert.Empty(box.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub ExportSteps_WriteOneExcelFilePerTable()
        Using db As New TestDb, box As New MsgBoxCatcher
            Dim exp As New clsDataExport
            exp.LoadExpDfnXml(NewExpDfn(db))
            Dim ds As DataSet = BehindLicCheck.RunExport(exp)(0)
            Dim strXlsx As String = Path.Combine(db.Dir, "xl", "exp.xlsx")
            ' The Excel output uses the same naming scheme as the CSV output: exp.xlsx for Artikel
            ' and exp-MgmtInfo.xlsx beside it, in an "xl" folder the save has to create.
            exp.SaveExportDataSetAsExcelFiles(ds, strXlsx)
            Using wb As New ClosedXML.Excel.XLWorkbook(strXlsx)
                Dim ws = wb.Worksheets.First
                ' Row 1 is the header row with ArtName in column 3, so row 3 is the second data
                ' row, Klemme, matching the XML order.
                Assert.Equal("ArtName", ws.Cell(1, 3).GetString)
                Assert.Equal("Klemme", ws.Cell(3, 3).GetString)
            End Using
            Assert.True(File.Exists(Path.Combine(db.Dir, "xl", "exp-MgmtInfo.xlsx")))
            Assert.Empty(box.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub ExpDfnFileSetters_ChangeTheDefinitionFile()
        Using db As New TestDb
            Dim strDfn As String = NewExpDfn(db)
            ' Reading the definition back returns the database system and source path that
            ' NewExpDfn wrote.
            Assert.Equal(TeldaRix.clsDataSQLTools.DBSysEnum.MSAccess, clsDataExport.GetExpDfnFileDBSysID(strDfn))
            Assert.Equal(db.DBFile, XDocument.Load(strDfn).Root.Element("Export").Element("SrcDB").Element("DBNameOrPath").Value)

            Assert.True(clsDataExport.SetExpDfnFileInitTblCrit(strDfn, "ArtID=2"))
            Assert.Equal("ArtID=2", clsDataExport.GetExpDfnFileInitTblCrit(strDfn))

            ' Of the six values, the second and fourth are expected in SenderExtSysID and
            ' ReceiverExtSysID and the last in Theme. So 6, 8 and "Bestellung" are checked below.
            Assert.True(clsDataExport.SetExpDfnFileMgmtInfo(strDfn, 5, 6, 7, 8, "2.0", "Bestellung"))
            Dim xVal As XElement = XDocument.Load(strDfn).Root.Element("Export").Element("MgmtInfo").Element("Values")
            Assert.Equal("6", xVal.Element("SenderExtSysID").Value)
            Assert.Equal("8", xVal.Element("ReceiverExtSysID").Value)
            Assert.Equal("Bestellung", xVal.Element("Theme").Value)
            ' No ExportID was passed to the setter; the element holds the text of an $EVAL:
            ' expression rather than a generated value.
            Assert.Equal("$EVAL:System.Guid.NewGuid()", xVal.Element("ExportID").Value)

            ' The criteria now limit the export to one record.
            Dim exp As New clsDataExport
            exp.LoadExpDfnXml(strDfn)
            Assert.Equal(1, BehindLicCheck.RunExport(exp)(0).Tables("Artikel").Rows.Count)
        End Using
    End Sub

End Class
