Imports System.IO
Imports System.Xml.Linq
Imports Xunit
Imports PelneRex

Public Class ImportTests

    ''' <summary>
    ''' Sets up an import that writes into the test database as receiver system 1, application 1,
    ''' reading the given source file. No import step runs here.
    ''' </summary>
    Private Function NewImport(db As TestDb, strSrcFile As String) As clsDataImport
        Dim imp As New clsDataImport
        imp.DBSysID = TeldaRix.clsDataSQLTools.DBSysEnum.MSAccess
        imp.cnn_rcvr = db.Cnn
        imp.MyExtSysID = 1
        imp.MyExtApplID = 1
        imp.ScrDataXmlFileFullPath = strSrcFile
        Return imp
    End Function

    ''' <summary>
    ''' Runs the steps in the order the tests rely on: InitImport past the licence check,
    ''' PrepareImport, the missing-translation check, then SaveToDB. Each later step is asserted, so
    ''' a failing step stops the test at that step.
    ''' </summary>
    Private Function RunImport(db As TestDb, strSrcFile As String) As clsDataImport
        Dim imp As clsDataImport = NewImport(db, strSrcFile)
        BehindLicCheck.InitImport(imp)
        imp.PrepareImport(False)
        Assert.True(imp.PrepareDone)
        ' New records of a data table are not reported as missing translations.
        Assert.Equal(0, imp.dtDTransValMissing.Rows.Count)
        Assert.True(imp.CheckAllDTransValMissingDone())
        Assert.True(imp.SaveToDB())
        Return imp
    End Function

    <Fact>
    Public Sub InitImport_IsRefusedWithoutLicence()
        Using db As New TestDb, box As New MsgBoxCatcher
            Dim imp As clsDataImport = NewImport(db, db.CopyIn("006_PelneRex/db/Artikel-Import.xml"))
            ' InitImport refuses and shows a message box, which MsgBoxCatcher closes. Artikel
            ' keeps its two rows from the schema script, so nothing was written.
            Assert.False(imp.InitImport())
            Assert.NotEmpty(box.Texts)
            Assert.Equal(2, db.Query("SELECT * FROM Artikel").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ImportSteps_InsertNewRecordsMapSenderIDsAndMarkTheFile()
        Using db As New TestDb, box As New MsgBoxCatcher
            Dim strFile As String = db.CopyIn("006_PelneRex/db/Artikel-Import.xml")
            Dim imp As clsDataImport = RunImport(db, strFile)

            ' Only the imported articles have numbers starting with "P-". Sorting by ArtNr puts
            ' P-501 (Pinzette, price 12.5) in row 0.
            Dim dtArt As DataTable = db.Query("SELECT ArtID, ArtNr, ArtName, Preis FROM Artikel WHERE ArtNr LIKE 'P-%' ORDER BY ArtNr")
            Assert.Equal(2, dtArt.Rows.Count)
            Assert.Equal("Pinzette", dtArt.Rows(0)("ArtName"))
            Assert.Equal(12.5, CDbl(dtArt.Rows(0)("Preis")))
            ' The sender's key 501 now maps to the receiver's new key.
            Dim dtMap As DataTable = db.Query("SELECT ExtApplID, ContextID, ExtID, IntID FROM DTransVal WHERE ExtSysID=2 ORDER BY ExtID")
            Assert.Equal(2, dtMap.Rows.Count)
            Assert.Equal("501", dtMap.Rows(0)("ExtID"))
            Assert.Equal(dtArt.Rows(0)("ArtID").ToString, dtMap.Rows(0)("IntID").ToString)
            ' The mapping is stored under the sender's IDs, system 2 and application 2, not the
            ' receiver's 1 and 1 set in NewImport.
            Assert.Equal(2, CInt(dtMap.Rows(0)("ExtApplID")))
            ' The source file carries the new status and the action log.
            Dim xMgmt As XElement = XDocument.Load(strFile).Root.Element("MgmtInfo")
            ' The import writes back into the source file: the numeric value of ImportSuccess as
            ' ImportStatID, and one ActionLog element per imported record, two here.
            Assert.Equal(CInt(clsDataImport.ImportStatEnum.ImportSuccess).ToString, xMgmt.Element("ImportStatID").Value)
            Assert.Equal(2, XDocument.Load(strFile).Root.Elements("ActionLog").Count)
            Assert.All(imp.dtImpLog.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(CInt(clsDataImport.ActionLogSuccessInfoEnum.Succeeded), CInt(r("SuccessInfo"))))
            Assert.Empty(box.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub ImportSteps_SecondImportOfAMappedRecordUpdatesIt()
        Using db As New TestDb, box As New MsgBoxCatcher
            ' The two copies go to different sub folders, so both keep the name Artikel-Import.xml
            ' without overwriting each other. The second copy's price is then raised from 12.5 to
            ' 13.
            RunImport(db, db.CopyIn("006_PelneRex/db/Artikel-Import.xml", "first"))
            Dim strFile As String = db.CopyIn("006_PelneRex/db/Artikel-Import.xml", "second")
            File.WriteAllText(strFile, File.ReadAllText(strFile).Replace("<Preis>12.5</Preis>", "<Preis>13</Preis>"))
            Dim imp As clsDataImport = RunImport(db, strFile)

            ' Four articles are the two from the schema plus the two from the first import, so the
            ' second import added none. The mappings stay at 2, P-501 now costs 13, and every log
            ' row records Update.
            Assert.Equal(4, db.Query("SELECT * FROM Artikel").Rows.Count)
            Assert.Equal(13.0, CDbl(db.Query("SELECT Preis FROM Artikel WHERE ArtNr='P-501'").Rows(0)(0)))
            Assert.Equal(2, db.Query("SELECT * FROM DTransVal").Rows.Count)
            Assert.All(imp.dtImpLog.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(CInt(TeldaRix.clsDataSQLTools.DataActionEnum.Update), CInt(r("DataAction"))))
            Assert.Empty(box.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub PrepareImport_ListsUnknownSenderIDsWithTheirNamesWhereTheContextAsksForIt()
        Using db As New TestDb, box As New MsgBoxCatcher
            ' Replace changes every context in the definition from False to True. The sender keys
            ' are then listed as missing, whereas RunImport expects none.
            File.WriteAllText(db.ImpDfnFile, File.ReadAllText(db.ImpDfnFile).Replace("<ShowInMissingDTransValDlg>False<", "<ShowInMissingDTransValDlg>True<"))
            Dim imp As clsDataImport = NewImport(db, db.CopyIn("006_PelneRex/db/Artikel-Import.xml"))
            BehindLicCheck.InitImport(imp)
            imp.PrepareImport(False)

            Dim rows = imp.dtDTransValMissing.Select("", "ExtID")
            Assert.Equal(2, rows.Length)
            Assert.Equal("501", rows(0)("ExtID"))
            Assert.Equal("Pinzette", rows(0)("ExtName"))
            ' IntID holds a placeholder built from a marker text, a 1 and the sender's ExtID 501,
            ' not a receiver key.
            Assert.Equal("!DTransValMissing!~1~501", rows(0)("IntID"))
            Assert.Equal(2, CInt(rows(0)("ExtSysID")))
            ' The lookup table of the context takes new records, so the import may go on.
            Assert.True(imp.CheckAllDTransValMissingDone())

            ' The mapping editor over the missing values (step 1 opens it when values are missing).
            imp.ShowDTransValEditor()
            ' The editor is open right after the call, so ShowDTransValEditor does not block.
            ' Single asserts exactly one such form is open, and Finally closes it even when an
            ' assertion fails.
            Dim frm As frmDTransVal = Windows.Forms.Application.OpenForms.OfType(Of frmDTransVal).Single
            Try
                Assert.Equal(2, frm.DataMgr.MyDataTable.Rows.Count)
                Assert.Equal("!DTransValMissing!~1~501", frm.dgvMyGrid.Rows(0).Cells("IntID").Value)
                Assert.NotNull(frm.dgvMyGrid.Columns("LookupIntVal"))
            Finally
                frm.Close()
            End Try
            Assert.Empty(box.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateImpDfn_BringsAnOldDefinitionToTheMinimumVersion()
        Using db As New TestDb, box As New MsgBoxCatcher
            File.WriteAllText(db.ImpDfnFile, File.ReadAllText(db.ImpDfnFile).Replace("version=""5.0.35.0""", "version=""2.0.0.0"""))
            Dim imp As New clsDataImport
            imp.ImpDfnXMLFileFullPath = db.ImpDfnFile
            Assert.False(imp.CheckImpDfnVersion())
            Assert.True(imp.UpdateImpDfn(db.ImpDfnFile))

            Dim x As XDocument = XDocument.Load(db.ImpDfnFile)
            ' The update sets the version to exactly conImpDfnMinVersion, and gives every IfDBNull
            ' node DataMode 0 and an empty DataModeVal.
            Assert.Equal(clsDataImport.conImpDfnMinVersion, x.Root.Attribute("version").Value)
            Assert.All(x.Descendants("IfDBNull"), Sub(n)
                                                      Assert.Equal("0", n.Element("DataMode").Value)
                                                      Assert.Equal("", n.Element("DataModeVal").Value)
                                                  End Sub)
            ' The rewritten file is loaded into xmlDocImpDfn again before the second version
            ' check.
            imp.xmlDocImpDfn = imp.LoadImpDfn()
            Assert.True(imp.CheckImpDfnVersion())
        End Using
    End Sub

    <Fact>
    Public Sub SaveToDB_LogsARecordTheDatabaseRefuses()
        Using db As New TestDb, box As New MsgBoxCatcher
            Dim strFile As String = db.CopyIn("006_PelneRex/db/Artikel-Import.xml")
            ' ArtName may not be empty in the database.
            File.WriteAllText(strFile, File.ReadAllText(strFile).Replace("<ArtName>Skalpell</ArtName>", "<ArtName>$NULL$</ArtName>"))
            Dim imp As clsDataImport = NewImport(db, strFile)
            BehindLicCheck.InitImport(imp)
            imp.PrepareImport(False)
            ' The result is not asserted here because one of the two records is expected to fail.
            imp.SaveToDB()

            Assert.Equal(1, db.Query("SELECT * FROM Artikel WHERE ArtNr LIKE 'P-%'").Rows.Count)
            ' Both records are logged even though only one was stored. Sorted by IDValueSndr, the
            ' second row is the Skalpell record, marked FailedByException.
            Dim rows = imp.dtImpLog.Select("", "IDValueSndr")
            Assert.Equal(2, rows.Length)
            Assert.Equal(CInt(clsDataImport.ActionLogSuccessInfoEnum.FailedByException), CInt(rows(1)("SuccessInfo")))
        End Using
    End Sub

End Class
