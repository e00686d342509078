Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml.Linq
Imports Xunit
Imports SQLTools = TeldaRix.clsDataSQLTools

''' <summary>clsDataImport.MergeImportFiles reads the tables' primary keys from the SQL Server stand-in.</summary>
Public Class MergeImportFilesTests
    Implements IClassFixture(Of SqlServerStandInProcess)

    ''' <summary>
    ''' xUnit creates this fixture once for the class and passes it to the constructor, so both
    ''' tests use the same server process.
    ''' </summary>
    Private ReadOnly _srv As SqlServerStandInProcess

    Public Sub New(srv As SqlServerStandInProcess)
        _srv = srv
    End Sub

    ''' <summary>
    ''' Writes an import file with theme Artikel, sender 3 and receiver 1. It has a Notiz table
    ''' holding the ExportID and one Artikel row per "ExtApplID:ExtID:Name" string; for example,
    ''' "3:A:alt" gives ExtApplID 3, ExtID A, Name alt.
    ''' </summary>
    Private Shared Function ImportFile(strDir As String, strExportID As String, ParamArray artikel As String()) As String
        Dim x As New XElement("IXLAROExport",
            New XElement("MgmtInfo",
                New XElement("ExportID", strExportID), New XElement("ExportDate", "01.02.2025 10:00"), New XElement("VersionNo", "1"),
                New XElement("Theme", "Artikel"), New XElement("ImportStatID", "0"), New XElement("SenderExtApplID", "3"),
                New XElement("SenderExtSysID", "3"), New XElement("ReceiverExtApplID", "1"), New XElement("ReceiverExtSysID", "1")),
            New XElement("Notiz", New XElement("Text", strExportID)))
        For Each a In artikel
            Dim parts As String() = a.Split(":"c)
            x.Add(New XElement("Artikel", New XElement("ExtApplID", parts(0)), New XElement("ExtID", parts(1)), New XElement("Name", parts(2))))
        Next
        Dim strFile As String = Path.Combine(strDir, strExportID & ".xml")
        x.Save(strFile)
        Return strFile
    End Function

    <Fact>
    Public Sub MergeImportFiles_MergesRowsByTheServersCompositeKey()
        ' A new database with a random name gives each test an empty database. Its Artikel primary
        ' key (ExtApplID, ExtID) is what the merge reads from the server.
        Dim strDB As String = "M" & Guid.NewGuid().ToString("N").Substring(0, 8)
        SQLTools.ExecuteSqlText(_srv.CreateCnn("master"), "CREATE DATABASE [" & strDB & "]")
        Dim cnn As DbConnection = _srv.CreateCnn(strDB)
        SQLTools.ExecuteSqlText(cnn, "CREATE TABLE [dbo].[Artikel] ([ExtApplID] [int] NOT NULL, [ExtID] [nvarchar](20) NOT NULL, [Name] [nvarchar](50) NULL, " &
                                     "CONSTRAINT [PK_Artikel] PRIMARY KEY CLUSTERED ([ExtApplID] ASC, [ExtID] ASC))")
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "Merge-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strDir)
        ' Key 3:A is in both files, so f2's name "neu" replaces "alt". Key 4:A shares ExtID A but
        ' differs in ExtApplID, so it stays a row of its own, giving four rows in all.
        Dim f1 As String = ImportFile(strDir, "E1", "3:A:alt", "3:B:bleibt", "4:A:anderes System")
        Dim f2 As String = ImportFile(strDir, "E2", "3:A:neu", "3:C:dazu")
        Dim strMerged As String = Path.Combine(strDir, "out", "merged.xml")

        Dim ds As DataSet
        Using box As New MsgBoxCatcher
            ds = New Global.PelneRex.clsDataImport().MergeImportFiles(DirectCast(cnn, SqlConnection), New List(Of String) From {f1, f2}, strMerged)
            ' "Notiz" has no key on the server: it is left out with a message
            Assert.Contains("Primary Key für Tabelle Notiz nicht gefunden", box.AllText)
        End Using

        Assert.NotNull(ds)
        Assert.False(ds.Tables.Contains("Notiz"))
        ' rows with the same (ExtApplID, ExtID) are one row; the later file's values win
        Assert.Equal({"3:A:neu", "3:B:bleibt", "3:C:dazu", "4:A:anderes System"},
                     ds.Tables("Artikel").Select("", "ExtApplID, ExtID").Select(Function(r) r("ExtApplID").ToString() & ":" & r("ExtID").ToString() & ":" & r("Name").ToString()).ToArray())
        ' The merged MgmtInfo lists the ExportIDs joined by "|" in the order the files were given.
        ' Each source file gets a MergedTo stamp holding the merged file's path.
        Assert.Equal("E1|E2", ds.Tables("MgmtInfo").Rows(0)("MergedExportIDs"))
        Assert.True(File.Exists(strMerged))
        Assert.Equal(strMerged, XDocument.Load(f1).Root.Element("MgmtInfo").Element("MergedTo").Value)
        ' The merge is expected to leave the connection it was handed closed.
        Assert.Equal(ConnectionState.Closed, cnn.State)
        Directory.Delete(strDir, True)
    End Sub

    <Fact>
    Public Sub MergeImportFiles_LeavesTheSourceFilesUnmarkedWhenTheMergeFails()
        Dim strDB As String = "M" & Guid.NewGuid().ToString("N").Substring(0, 8)
        SQLTools.ExecuteSqlText(_srv.CreateCnn("master"), "CREATE DATABASE [" & strDB & "]")
        Dim cnn As DbConnection = _srv.CreateCnn(strDB)
        SQLTools.ExecuteSqlText(cnn, "CREATE TABLE [dbo].[Artikel] ([ExtApplID] [int] NOT NULL, [ExtID] [nvarchar](20) NOT NULL, [Name] [nvarchar](50) NULL, " &
                                     "CONSTRAINT [PK_Artikel] PRIMARY KEY CLUSTERED ([ExtApplID] ASC, [ExtID] ASC))")
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "Merge-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strDir)
        ' Each file holds one article with a different key, so the merge fails only because of the
        ' theme change below.
        Dim f1 As String = ImportFile(strDir, "E1", "3:A:alt")
        Dim f2 As String = ImportFile(strDir, "E2", "3:B:neu")
        ' The second file is of another theme, so the two cannot be merged.
        File.WriteAllText(f2, File.ReadAllText(f2).Replace("<Theme>Artikel</Theme>", "<Theme>Bestellung</Theme>"))

        Using box As New MsgBoxCatcher
            ' A theme mismatch makes MergeImportFiles return Nothing.
            Assert.Null(New Global.PelneRex.clsDataImport().MergeImportFiles(DirectCast(cnn, SqlConnection), New List(Of String) From {f1, f2}, Path.Combine(strDir, "merged.xml")))
        End Using

        ' No merged file exists, so neither source file may carry a MergedTo stamp.
        Assert.Null(XDocument.Load(f1).Root.Element("MgmtInfo").Element("MergedTo"))
        Assert.Null(XDocument.Load(f2).Root.Element("MgmtInfo").Element("MergedTo"))
        Directory.Delete(strDir, True)
    End Sub

End Class
