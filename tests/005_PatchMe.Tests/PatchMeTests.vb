Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' xUnit creates a new instance for each test, so each test gets its own temporary folder, a fresh
''' local web server and snapshots of the per-machine and per-user keys. Dispose restores both keys
''' and deletes the folder after every test.
''' </summary>
Public Class PatchMeTests
    Implements IDisposable

    ''' <summary>
    ''' The tests write the installed version, the running flag and the install folder under this
    ''' key, both machine-wide and per user.
    ''' </summary>
    Private Const conRegPath As String = "Software\IXLARO\SteriBase"
    ''' <summary>
    ''' Path of the update info file relative to the web base; the leading slash matches the request
    ''' paths that the server records, as in {conInfo} or "/1.01.000" &amp; conInfo.
    ''' </summary>
    Private Const conInfo As String = "/!PatchUpdInfo.xml"
    ''' <summary>
    ''' The GUID makes the folder unique per instance, so tests and runs never share files.
    ''' </summary>
    Private ReadOnly strDir As String = Path.Combine(Path.GetTempPath(), "PatchMe.Tests." & Guid.NewGuid().ToString("N"))
    Private ReadOnly server As New LocalWebServer()
    ''' <summary>
    ''' The snapshots are taken at construction, before any test writes, so Dispose puts back
    ''' exactly the values that were present before the test.
    ''' </summary>
    Private ReadOnly snapMachine As New RegistryKeySnapshot(Registry.LocalMachine, conRegPath)
    Private ReadOnly snapUser As New RegistryKeySnapshot(Registry.CurrentUser, conRegPath)

    Public Sub New()
        Directory.CreateDirectory(strDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Dispose()
        snapMachine.Dispose()
        snapUser.Dispose()
        ' The recursive delete also removes the downloaded and unzipped files; it throws if a file
        ' in the folder is still open.
        Directory.Delete(strDir, True)
    End Sub

    ' The installed version as the installer leaves it: machine-wide, and per user.
    Private Sub SetRegistry(strMachineVer As String, strUserVer As String, Optional strIsRunning As String = "False")
        ' Nothing stands for a machine without the machine-wide key; the throw flag False lets a
        ' key that is already missing pass without error.
        If strMachineVer Is Nothing Then
            Registry.LocalMachine.DeleteSubKeyTree(conRegPath, False)
        Else
            Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(conRegPath)
                k.SetValue("CurProgVer", strMachineVer)
            End Using
        End If
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(conRegPath)
            k.SetValue("CurProgVer", strUserVer)
            k.SetValue("IsRunning", strIsRunning)
            ' InstDir points into the test folder; an unzip destination can refer to this value by
            ' its registry path in angle brackets.
            k.SetValue("InstDir", Path.Combine(strDir, "inst"))
        End Using
    End Sub

    ''' <summary>
    ''' Builds the info file the program downloads: the minimum installed version it accepts, the
    ''' version it updates to, and the commands in the given order. The versions go in as they
    ''' stand, so they must hold no XML markup characters.
    ''' </summary>
    Private Shared Function InfoXml(strMin As String, strUpd As String, ParamArray cmds As String()) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><PatchUpdInfo><VersionInfo>" &
               "<MinInstalledVersion>" & strMin & "</MinInstalledVersion><UpdVersion>" & strUpd & "</UpdVersion>" &
               "</VersionInfo><CmdList>" & String.Join("", cmds) & "</CmdList></PatchUpdInfo>"
    End Function

    ''' <summary>
    ''' Only Dest and Arguments pass through SecurityElement.Escape, because they carry
    ''' angle-bracket registry references and shell quotes. For example,
    ''' "&lt;HKEY_CURRENT_USER\...\InstDir&gt;/a.txt" becomes
    ''' "&amp;lt;HKEY_CURRENT_USER\...\InstDir&amp;gt;/a.txt" in the XML and reads back unchanged.
    ''' Action, Src and ExecuteMode are inserted raw.
    ''' </summary>
    Private Shared Function Cmd(strAction As String, strSrc As String, strDest As String, Optional strArguments As String = "", Optional strExecuteMode As String = "") As String
        Return "<Cmd><Action>" & strAction & "</Action><Src>" & strSrc & "</Src><Dest>" & Security.SecurityElement.Escape(strDest) &
               "</Dest><Arguments>" & Security.SecurityElement.Escape(strArguments) & "</Arguments><ExecuteMode>" & strExecuteMode & "</ExecuteMode></Cmd>"
    End Function

    ' Opens the window as a user does and types the web base into the advanced box.
    Private Function OpenForm() As Global.PatchMe.Form1
        Dim f As New Global.PatchMe.Form1()
        f.Show()
        ' The base-folder box appears only after the show-more click; the assertion stops the test
        ' early if that changes.
        f.btnShowMore.PerformClick()
        Assert.True(f.txtPatchWebBaseDir.Visible)
        ' Every request then goes to the local server, which records it in Requests.
        f.txtPatchWebBaseDir.Text = server.BaseUrl
        Return f
    End Function

    ''' <summary>
    ''' PerformClick runs the whole patch synchronously, so the answerer's timer has to fire inside
    ''' the modal loops of the message boxes. Each box gets the next given answer. The answerer is
    ''' disposed only after the click returns, and the texts of all shown boxes are returned.
    ''' </summary>
    Private Function RunPatch(f As Global.PatchMe.Form1, ParamArray answers As DialogResult()) As List(Of String)
        Using answerer As New MsgBoxAnswerer(answers)
            f.btnStartPatch.PerformClick()
            Return answerer.Texts
        End Using
    End Function

    <Fact>
    Public Sub PatchRun_DownloadsUnzipsAndStartsAProcessAndShowsSuccess()
        SetRegistry("1.00.005", "1.00.005")
        ' A process-wide variable, so %PATCHME_TEST_DIR% in Dest and Arguments expands to this
        ' test's folder.
        Environment.SetEnvironmentVariable("PATCHME_TEST_DIR", strDir)
        server.AddText(conInfo, InfoXml("1.00.000", "1.01.000",
                                        Cmd("download", "readme.txt", "%PATCHME_TEST_DIR%/dl/readme.txt"),
                                        Cmd("unzip", "files.zip", "<HKEY_CURRENT_USER\" & conRegPath & "\InstDir>/a.txt"),
                                        Cmd("startprocess", "/bin/sh", "", "-c ""cat %PATCHME_TEST_DIR%/inst/sub/b.txt > %PATCHME_TEST_DIR%/started.txt""", "+Wait")))
        server.AddText("/readme.txt", "readme 1.01")
        Using ms As New MemoryStream()
            ' leaveOpen True keeps the memory stream usable after the archive is disposed.
            ' Disposing the archive writes its central directory, so ToArray must come after the
            ' inner Using ends.
            Using zip As New ZipArchive(ms, ZipArchiveMode.Create, True)
                ' The entry sub/b.txt checks that a folder inside the archive is created under the
                ' destination.
                For Each strName In {"a.txt", "sub/b.txt"}
                    Using w As New StreamWriter(zip.CreateEntry(strName).Open())
                        w.Write("new " & strName)
                    End Using
                Next
            End Using
            server.Files("/files.zip") = ms.ToArray()
        End Using
        Directory.CreateDirectory(Path.Combine(strDir, "inst"))
        ' The unzip must overwrite this existing a.txt.
        File.WriteAllText(Path.Combine(strDir, "inst", "a.txt"), "old")

        Dim f = OpenForm()
        Try
            ' A successful run shows no message box at all.
            Assert.Empty(RunPatch(f))
            Assert.Equal("readme 1.01", File.ReadAllText(Path.Combine(strDir, "dl", "readme.txt")))
            Assert.Equal("new a.txt", File.ReadAllText(Path.Combine(strDir, "inst", "a.txt")))
            Assert.Equal("new sub/b.txt", File.ReadAllText(Path.Combine(strDir, "inst", "sub", "b.txt")))
            Assert.Equal("new sub/b.txt", File.ReadAllText(Path.Combine(strDir, "started.txt")))
            Assert.True(f.pbxOK.Visible)
            Assert.NotEqual(Drawing.Color.Red, f.BackColor)
            ' The status text counts the three commands.
            Assert.Equal("3 Schritte beendet", f.lblProgressInfo.Text)
            ' After the run, the target version box holds the UpdVersion of the info file.
            Assert.Equal("1.01.000", f.txtDestVersion.Text)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PatchRun_TargetVersionTakesInfoAndSourcesFromThatVersionsFolder()
        SetRegistry("1.00.005", "1.00.005")
        server.AddText("/1.01.000" & conInfo, InfoXml("1.00.000", "1.01.000", Cmd("download", "readme.txt", Path.Combine(strDir, "readme.txt"))))
        server.AddText("/1.01.000/readme.txt", "readme 1.01")
        Dim f = OpenForm()
        Try
            f.txtDestVersion.Text = "1.01.000"
            Assert.Empty(RunPatch(f))
            ' Exactly these two requests, in this order, and none to the base folder itself.
            Assert.Equal({"/1.01.000" & conInfo, "/1.01.000/readme.txt"}, server.Requests)
            Assert.Equal("readme 1.01", File.ReadAllText(Path.Combine(strDir, "readme.txt")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PatchRun_WaitsWhileTheProgramIsStillRunning()
        SetRegistry("1.00.005", "1.00.005", "True")
        server.AddText(conInfo, InfoXml("1.00.000", "1.01.000"))
        Dim th As New Threading.Thread(Sub()
                                           Threading.Thread.Sleep(3000)
                                           ' Writes the same per-user value that SetRegistry
                                           ' wrote, through the full key name.
                                           Registry.SetValue("HKEY_CURRENT_USER\" & conRegPath, "IsRunning", "False")
                                       End Sub)
        Dim f = OpenForm()
        Try
            ' The stopwatch starts before the thread, so the measured time cannot be shorter than
            ' the thread's sleep.
            Dim sw = Stopwatch.StartNew()
            th.Start()
            Assert.Empty(RunPatch(f))
            Assert.True(sw.ElapsedMilliseconds >= 3000, "the run went on after " & sw.ElapsedMilliseconds & " ms")
            Assert.True(f.pbxOK.Visible)
        Finally
            ' Join keeps the thread from writing the key after Dispose has restored it.
            th.Join()
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PatchRun_StartProcessWithWaitInCapitalsWaitsForTheProcess()
        SetRegistry("1.00.005", "1.00.005")
        Dim strDone As String = Path.Combine(strDir, "done.txt")
        server.AddText(conInfo, InfoXml("1.00.000", "1.01.000", Cmd("startprocess", "/bin/sh", "", "-c ""sleep 1; echo done > " & strDone & """", "+ShowFL2+WAIT")))
        Dim f = OpenForm()
        Try
            Assert.Empty(RunPatch(f))
            Assert.True(File.Exists(strDone))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub VersionCheck_InstalledBelowTheMinimumAndNotConfirmed_RunsNoCommand()
        SetRegistry("0.09.000", "0.09.000")
        server.AddText(conInfo, InfoXml("1.00.000", "1.01.000", Cmd("download", "readme.txt", Path.Combine(strDir, "readme.txt"))))
        server.AddText("/readme.txt", "readme 1.01")
        Dim f = OpenForm()
        Try
            Dim texts = RunPatch(f, DialogResult.No)
            Assert.Single(texts)
            Assert.Contains("installierte Version 0.09.000", texts(0))
            Assert.Contains("(1.00.000)", texts(0))
            Assert.Equal({conInfo}, server.Requests)
            Assert.False(File.Exists(Path.Combine(strDir, "readme.txt")))
            Assert.Equal(Drawing.Color.Red, f.BackColor)
            Assert.False(f.pbxOK.Visible)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub VersionCheck_NewerUserVersionIsAlreadyCurrent_EndsAsSuccessWithoutCommands()
        ' The machine-wide version is below the minimum; the newer per-user version counts.
        SetRegistry("0.09.000", "1.01.000")
        server.AddText(conInfo, InfoXml("1.00.000", "1.01.000", Cmd("download", "readme.txt", Path.Combine(strDir, "readme.txt"))))
        server.AddText("/readme.txt", "readme 1.01")
        Dim f = OpenForm()
        Try
            ' The one box reports that the version is already current; the run ends as a success
            ' without any command request.
            Dim texts = RunPatch(f, DialogResult.No)
            Assert.Single(texts)
            Assert.Contains("1.01.000 ist bereits aktuell", texts(0))
            Assert.Equal({conInfo}, server.Requests)
            Assert.Equal("Die Version ist bereits aktuell", f.lblProgressInfo.Text)
            Assert.True(f.pbxOK.Visible)
            Assert.NotEqual(Drawing.Color.Red, f.BackColor)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub VersionCheck_NoMachineWideKeyAndNotConfirmed_RunsNoCommand()
        SetRegistry(Nothing, "1.00.005")
        server.AddText(conInfo, InfoXml("1.00.000", "1.01.000", Cmd("download", "readme.txt", Path.Combine(strDir, "readme.txt"))))
        Dim f = OpenForm()
        Try
            Dim texts = RunPatch(f, DialogResult.OK, DialogResult.No)
            Assert.Equal(2, texts.Count)
            Assert.Contains("Probleme beim Ermitteln", texts(1))
            Assert.Equal({conInfo}, server.Requests)
            Assert.Equal(Drawing.Color.Red, f.BackColor)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MissingInfoXml_ShowsTheErrorAndARedForm_QuitClosesIt()
        SetRegistry("1.00.005", "1.00.005")
        Dim f = OpenForm()
        Try
            Dim texts = RunPatch(f)
            Assert.Single(texts)
            Assert.Contains("404", texts(0))
            Assert.Equal(Drawing.Color.Red, f.BackColor)
            Assert.False(f.pbxOK.Visible)
            Assert.True(f.btnQuit.Visible)
            f.btnQuit.PerformClick()
            Assert.True(f.IsDisposed OrElse Not f.Visible)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SelfUpdate_OnCloseReplaceFilePutsTheUpdInPlaceOfTheProgram()
        ' The program's folder (under the test runner, the shadow copy that the code sees as such).
        Dim strAppDir As String = Path.GetDirectoryName(GetType(Global.PatchMe.Form1).Assembly.Location)
        Dim strExe As String = Path.Combine(strAppDir, "PatchMe.exe")
        Dim strUpd As String = Path.Combine(strAppDir, "PatchMe.upd")
        ' The helper and its config are copied into the program's folder from the test output
        ' folder when they are absent there, so they are found beside the program.
        For Each strName In {"ReplaceFile.exe", "ReplaceFile.exe.config"}
            If Not File.Exists(Path.Combine(strAppDir, strName)) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strName), Path.Combine(strAppDir, strName))
        Next
        ' The new version: the program itself with a marker at the end, so that it still runs.
        Dim marker As Byte() = Text.Encoding.ASCII.GetBytes("NEW-PATCHME")
        File.WriteAllBytes(strUpd, File.ReadAllBytes(strExe).Concat(marker).ToArray())
        Try
            ' Closing ends in Application.Exit(), which posts a quit message to the main window's thread:
            ' the window runs as the main window on a thread of its own, as in the program, so that the
            ' message ends that thread's loop and no later message box of another test.
            Dim th As New Threading.Thread(Sub()
                                               Dim f As New Global.PatchMe.Form1()
                                               AddHandler f.Shown, Sub() f.Close()
                                               Application.Run(f)
                                           End Sub)
            ' The window's thread needs a single-threaded apartment for Windows Forms.
            th.SetApartmentState(Threading.ApartmentState.STA)
            th.Start()
            ' Join returns once Application.Run has ended, that is, once the window has closed.
            th.Join()
            Dim sw = Stopwatch.StartNew()
            ' The replacement finishes after the window has closed, so the test polls every 200 ms
            ' for up to 30 seconds until the .upd file is gone.
            Do While File.Exists(strUpd) AndAlso sw.Elapsed.TotalSeconds < 30
                Threading.Thread.Sleep(200)
            Loop
            Assert.False(File.Exists(strUpd))
            ' Compares the last marker-length bytes of the program with the marker, 11 bytes for
            ' "NEW-PATCHME", which only the new file ends with.
            Assert.Equal(marker, File.ReadAllBytes(strExe).Skip(CInt(New FileInfo(strExe).Length) - marker.Length).ToArray())
        Finally
            ' Removes the update file when the replacement never took place.
            File.Delete(strUpd)
        End Try
    End Sub

End Class
