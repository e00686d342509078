Imports System.IO

''' <summary>
''' Datei- und Pfad-Hilfsfunktionen.
''' </summary>
<Runtime.InteropServices.ComVisible(False)>
Public Class clsIO

    Public Enum FileSizeUnitEnum
        Bytes = 0
        KB = 1
        MB = 2
        GB = 3
        Kilobytes = KB
        Megabytes = MB
        Gigabytes = GB
    End Enum

    ''' <summary>
    ''' Temp-Verzeichnis des Benutzers.
    ''' </summary>
    Public Function GetTempPath() As String
        Return Path.GetTempPath()
    End Function

    ''' <summary>
    ''' Zufälliger Dateiname mit der Endung strExt (ohne Punkt angegeben), mit blnWithTempPath im Temp-Verzeichnis.
    ''' </summary>
    Public Function GetRandomFileName(ByVal strExt As String, Optional ByVal blnWithTempPath As Boolean = False) As String
        Dim strName As String = Path.GetFileNameWithoutExtension(Path.GetRandomFileName())
        If Not String.IsNullOrEmpty(strExt) Then strName &= "." & strExt.TrimStart("."c)
        If blnWithTempPath Then strName = Path.Combine(GetTempPath(), strName)
        Return strName
    End Function

    ''' <summary>
    ''' Vollständiger Pfad einer neuen, noch nicht vorhandenen Datei im Temp-Verzeichnis mit der Endung strExt.
    ''' </summary>
    Public Function GetTempFileName(ByVal strExt As String) As String
        Dim strPath As String
        Do
            strPath = GetRandomFileName(strExt, True)
        Loop While File.Exists(strPath)
        Return strPath
    End Function

    ''' <summary>
    ''' Dateigröße in der angegebenen Einheit (1 KB = 1024 Bytes).
    ''' </summary>
    Public Function GetFileSizeInUnit(ByVal strFileFullPath As String, ByVal intUnit As FileSizeUnitEnum) As Double
        Dim lngBytes As Long = New FileInfo(strFileFullPath).Length
        Return lngBytes / Math.Pow(1024, intUnit)
    End Function

    ''' <summary>
    ''' Download-Verzeichnis des Benutzers (%USERPROFILE%\Downloads).
    ''' </summary>
    Public Function GetDownloadsPath() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Downloads")
    End Function

    ''' <summary>
    ''' True für einen vollständigen Pfad: Laufwerksbuchstabe ("C:\..."), Netzpfad ("\\server\...") oder ein absoluter Pfad dieses Systems.
    ''' </summary>
    Public Shared Function PathIsFullQualifiedPath(ByVal strPath As String) As Boolean
        If String.IsNullOrEmpty(strPath) Then Return False
        If strPath.StartsWith("\\") OrElse strPath.StartsWith("//") Then Return True
        If strPath.Length >= 3 AndAlso Char.IsLetter(strPath(0)) AndAlso strPath(1) = ":"c AndAlso (strPath(2) = "\"c OrElse strPath(2) = "/"c) Then Return True
        Return Path.DirectorySeparatorChar = "/"c AndAlso strPath.StartsWith("/")
    End Function

    ''' <summary>
    ''' Legt ein Verzeichnis samt fehlender Oberverzeichnisse an; True, wenn es danach existiert.
    ''' </summary>
    Public Shared Function CreateDirectory(ByVal strDirFullPath As String) As Boolean
        If strDirFullPath <> "" AndAlso Not Directory.Exists(strDirFullPath) Then Directory.CreateDirectory(strDirFullPath)
        Return Directory.Exists(strDirFullPath)
    End Function

End Class
