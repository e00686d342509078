Imports Microsoft.Win32.Registry

Module Module1
    Const conWin7BuildNo As Integer = 7601
    Const conSBProgFileName As String = "SBProg2k.mde"
    Const conSBCAnProgFileName As String = "SBCAnProg2k.mde"

    Sub Main()
        ' Prints only major.minor, e.g. "Windows-Version: 6.1" on Windows 7.
        Console.WriteLine("Windows-Version: " & Environment.OSVersion.Version.Major.ToString & "." & Environment.OSVersion.Version.Minor.ToString)
        InstallFilesOnOSversion() : Exit Sub

    End Sub

    Function InstallFilesOnOSversion()
        'Installiere die Dateie mit der einfachen Endung .mde, 
        'die passende Version, d.H. mit dem falls eine Windows 8 oder höher
        ' die Version mit der Endung ".mde.W8" und für die weiter W-Versionen
        'die Version mit der Endung ".mde.W7"
        Dim strVersion As String
        ' Anything not detected as Windows 8 or higher, including Vista and XP, gets the W7 files.
        If IsWin8orHigher() Then
            strVersion = "W8"
        Else
            strVersion = "W7"
        End If
        InstallFiles(strVersion)

    End Function

    'http://www.visualbasiccode.com/Products/BL-Archiv/Alles-in-allem/VB.Net/0104144356/Wie-stellt-man-fest-ob-Windows-32-oder-64-ist-(Windows-7-Test)-VB-Net.html
    Public Function IsWin8orHigher() As Boolean
        ' 6.1 (Windows 7) gives False; 6.2, 6.3 or 10.0 give True. Without a compatibility
        ' manifest, Windows 8.1 and later report 6.2, which still passes.
        Return (Environment.OSVersion.Version.Major > 6 Or (Environment.OSVersion.Version.Major = 6 And Environment.OSVersion.Version.Minor >= 2))

    End Function

    ''' <summary>
    ''' strVersionKey is the source suffix, so "W8" copies SBProg2k.mde.W8 over SBProg2k.mde in the
    ''' program folder.
    ''' </summary>
    Public Function InstallFiles(strVersionKey As String)
        Dim MyFolderName As String = ""
        MyFolderName = My.Application.Info.DirectoryPath

        Dim strSourceFilePathName As String
        Dim strDestinationFilePathName As String
        Dim lstFileNames As New List(Of String)

        Try
            lstFileNames.Add(conSBProgFileName)
            lstFileNames.Add(conSBCAnProgFileName)


            ' The Try encloses the whole loop, so one failed copy stops the remaining files.
            For Each strFileName As String In lstFileNames
                strSourceFilePathName = System.IO.Path.Combine(MyFolderName, strFileName & "." & strVersionKey)
                strDestinationFilePathName = System.IO.Path.Combine(MyFolderName, strFileName)

                ' A missing source is skipped silently and the existing file stays; True
                ' overwrites an existing destination.
                If System.IO.File.Exists(strSourceFilePathName) Then System.IO.File.Copy(strSourceFilePathName, strDestinationFilePathName, True)
            Next
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Function

End Module

'https://msdn.microsoft.com/en-us/library/system.environment.osversion(v=vs.110).aspx
'Windows 10	10.0*
'Windows Server 2016 Technical Preview	10.0*
'Windows 8.1	6.3*
'Windows Server 2012 R2	6.3*
'Windows 8	6.2
'Windows Server 2012	6.2
'Windows 7	6.1
'Windows Server 2008 R2	6.1
'Windows Server 2008	6.0
'Windows Vista	6.0
'Windows Server 2003 R2	5.2
'Windows Server 2003	5.2
'Windows XP 64-Bit Edition	5.2
'Windows XP	5.1
'Windows 2000	5.0
