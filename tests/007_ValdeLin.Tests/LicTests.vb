Imports System.IO
Imports Xunit

''' <summary>
''' Drives clsLic's shared license check and its instance readers against XML license files in the
''' temp folder, checking both the returned messages and the check state.
''' </summary>
Public Class LicTests

    <Fact>
    Public Sub ValidLicExists_MissingLicFileIsRefused()
        ' A GUID-named path in the temp folder is sure not to exist, so every call below takes the
        ' missing-file branch.
        Dim strMissing As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        ' This three-argument overload throws rather than returning False for an absent file; only
        ' the message text is pinned, not the exception type.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() ValdeLin.clsLic.ValidLicExists("SomeFunction", "", strMissing))
        Assert.Contains("is not available!", ex.Message)
        Dim lic As New ValdeLin.clsLic
        ' Without a readable file the instance reports demo mode, and GetLicInfo returns the error
        ' key string instead of throwing.
        Assert.True(lic.IsDemo(strMissing))
        Assert.Equal(ValdeLin.clsLic.conErrReturnKeyString, lic.GetLicInfo("LicOnName", strMissing))
    End Sub

    <Fact>
    Public Sub ValidLicExists_RefusesMissingEntryAndCodeThatDoesNotMatch()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        ' One LicInfo header and a single Lic entry, for Export only; the test expects its LicCode
        ' not to match the other values.
        File.WriteAllText(strFile,
            "<LicValues><LicInfo><LicOnCustID>1</LicOnCustID><LicOnName>Test GmbH</LicOnName><LicFormatVersion>1</LicFormatVersion><CreationDate>2026-01-01</CreationDate><LicID>7</LicID></LicInfo>" &
            "<Lic><LicFunction>Export</LicFunction><LicOnName>Test GmbH</LicOnName><LicCode>0000-1111</LicCode><LicExpiryDate>2099-12-31</LicExpiryDate><LicExpiryMaxStarts>0</LicExpiryMaxStarts></Lic></LicValues>")
        Try
            Dim strMsg As String = ""
            Dim intState As ValdeLin.clsLic.LicCheckStateEnum
            ' Import has no Lic element, so the check ends at MissingEntry before any code is
            ' compared; the message and state come back through the ByRef arguments.
            Assert.False(ValdeLin.clsLic.ValidLicExists("Import", "", strFile, strMsg, 21, intState))
            Assert.Equal("Lizenz für: Import nicht eingetragen!", strMsg)
            Assert.Equal(ValdeLin.clsLic.LicCheckStateEnum.MissingEntry, intState)

            Assert.False(ValdeLin.clsLic.ValidLicExists("Export", "", strFile, strMsg, 21, intState))
            Assert.StartsWith("Lizenz-Daten und Lizenz-Code passen nicht zusammen.", strMsg)
            Assert.Equal(ValdeLin.clsLic.LicCheckStateEnum.Invalid, intState)

            Dim lic As New ValdeLin.clsLic
            ' The information text is built without validating the code: header values appear as
            ' Name:Value, and each function as a tab-separated line with its expiry date and a (+)
            ' marker.
            Assert.Contains("LicOnName:Test GmbH", lic.GetLicInformationText(strFile))
            Assert.Contains("Export" & vbTab & "2099-12-31" & vbTab & "(+)", lic.GetLicInformationText(strFile))
            Assert.False(lic.IsDemo(strFile))
        Finally
            ' Runs even when an assertion fails, so no license file is left in the temp folder.
            File.Delete(strFile)
        End Try
    End Sub

    <Fact>
    Public Sub CheckLicValues_RefusesEmptyCodeAndEmptyName()
        Dim strMsg As String = ""
        ' Inputs are checked in order: an empty code is reported first, and only with a code
        ' present does an empty name get its own message.
        Assert.False(ValdeLin.clsLic.CheckLicValues("", "Test GmbH", "Export", "2099-12-31", 0, strMsg))
        Assert.StartsWith("Es ist kein Lizenz-Code eingetragen.", strMsg)
        Assert.False(ValdeLin.clsLic.CheckLicValues("0000", "", "Export", "2099-12-31", 0, strMsg))
        Assert.StartsWith("Es ist kein Lizenzname eintragen.", strMsg)
    End Sub

End Class
