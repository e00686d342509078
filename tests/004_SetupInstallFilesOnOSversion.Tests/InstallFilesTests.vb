Imports System.IO
Imports Xunit

Public Class InstallFilesTests

    <Fact>
    Public Sub InstallFilesOnOSversion_CopiesTheVariantOfThisOSAndSkipsAMissingSource()
        Dim strDir As String = Setup_InstallFilesOnOSversion.My.MyProject.Application.Info.DirectoryPath
        ' The expected variant comes from the module's own OS check, so the test holds on either
        ' OS.
        Dim strVariant As String = If(Setup_InstallFilesOnOSversion.Module1.IsWin8orHigher(), "W8", "W7")
        Dim strProg As String = Path.Combine(strDir, "SBProg2k.mde")
        Dim strCAnProg As String = Path.Combine(strDir, "SBCAnProg2k.mde")
        Try
            File.WriteAllText(strProg, "old")
            File.WriteAllText(strProg & ".W8", "W8")
            File.WriteAllText(strProg & ".W7", "W7")
            File.WriteAllText(strCAnProg, "old CAn")

            Setup_InstallFilesOnOSversion.Module1.InstallFilesOnOSversion()

            Assert.Equal(strVariant, File.ReadAllText(strProg))
            Assert.Equal("old CAn", File.ReadAllText(strCAnProg))
        Finally
            ' The Finally block removes all four files even when an assertion fails, so the next
            ' run starts without leftovers.
            For Each strFile As String In {strProg, strProg & ".W8", strProg & ".W7", strCAnProg}
                If File.Exists(strFile) Then File.Delete(strFile)
            Next
        End Try
    End Sub

End Class
