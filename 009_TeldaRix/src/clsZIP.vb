Imports System.IO
Imports System.IO.Compression ' .NET 4.5
Imports System.Runtime.InteropServices

<ComClass()>
<ComVisible(True)>
Public Class clsZIP

    ''' <summary>
    ''' Values are handed to ZipFile as CompressionLevel by number, so keep this order: Optimal
    ''' 0, Fastest 1, NoCompression 2.
    ''' </summary>
    Public Enum ZIPCompressionLevelEnum
        Optimal '= 0 = The compression operation should be optimally compressed, even if the operation takes a longer time to complete.
        Fastest '= 1 = The compression operation should complete as quickly as possible, even if the resulting file is not optimally compressed.
        NoCompression '= 2 = No compression
    End Enum

    ''' <summary>
    ''' Never throws; a failure returns False with the exception text in strRet_ExMsg.
    ''' </summary>
    Public Function ZIPDirectory(strSrcDirFullPath As String,
                                 strZIPFileFullPath As String,
                                 Optional intComprLevel As ZIPCompressionLevelEnum = ZIPCompressionLevelEnum.Optimal,
                                 Optional blnIncludeBaseDir As Boolean = True,
                                 Optional ByRef dblRet_SizeMB As Double = 0.0,
                                 Optional ByRef strRet_ExMsg As String = "") As Boolean

        Try
            ' Throws if the archive file already exists. With blnIncludeBaseDir True,
            ' C:\Data\a.txt is stored as Data/a.txt, otherwise as a.txt.
            System.IO.Compression.ZipFile.CreateFromDirectory(strSrcDirFullPath, strZIPFileFullPath, intComprLevel, blnIncludeBaseDir) ' INCLUDEs the SrcWithDirectory !
            Dim objIO As New clsIO
            dblRet_SizeMB = objIO.GetFileSizeInUnit(strZIPFileFullPath, clsIO.FileSizeUnitEnum.MB)

            ' The ByRef message may still hold text from an earlier call, so success clears
            ' it.
            strRet_ExMsg = ""
            Return True
        Catch ex As Exception
            strRet_ExMsg = ex.Message
            Return False
        End Try

    End Function


    Public Function ZIPFile(strSrcFileFullPath As String,
                            strZIPFileFullPath As String,
                            Optional intComprLevel As ZIPCompressionLevelEnum = ZIPCompressionLevelEnum.Optimal,
                            Optional ByRef dblRet_SizeMB As Double = 0.0,
                             Optional ByRef strRet_ExMsg As String = "") As Boolean

        Dim strTempDirFullPath As String = ""
        Try
            Dim objIO As New clsIO
            Dim strTempSrcFileFullPath As String = ""

            ' Copy the srcFilePath into a temporary directory
            ' it is easier to extend to Multiple files after this ....
            strTempDirFullPath = Path.Combine(objIO.GetTempPath(), Guid.NewGuid().ToString())
            ' A fresh GUID-named folder keeps other files out of the archive and avoids
            ' clashes between calls.
            Directory.CreateDirectory(strTempDirFullPath)
            ' The entry name is only the file name, so C:\x\report.csv becomes report.csv at
            ' the archive root.
            strTempSrcFileFullPath = Path.Combine(strTempDirFullPath, Path.GetFileName(strSrcFileFullPath))
            File.Copy(strSrcFileFullPath, strTempSrcFileFullPath, True)

            ' Zip the TEMP-Directory (blnIncludeBaseDir has no effect for zipping a file
            System.IO.Compression.ZipFile.CreateFromDirectory(strTempDirFullPath, strZIPFileFullPath, intComprLevel, False)
            dblRet_SizeMB = objIO.GetFileSizeInUnit(strZIPFileFullPath, clsIO.FileSizeUnitEnum.MB)

            ' Delete temp-dir 
            Directory.Delete(strTempDirFullPath, True)

            strRet_ExMsg = ""
            Return True
        Catch ex As Exception
            strRet_ExMsg = ex.Message
            If strTempDirFullPath <> "" AndAlso Directory.Exists(strTempDirFullPath) Then
                Try
                    Directory.Delete(strTempDirFullPath, True)
                Catch
                End Try
            End If
            Return False
        End Try

    End Function

    Public Function Unzip(strSrcZipFileFullPath As String, strDestinationDirFullPath As String,
                          Optional ByRef strRet_ExMsg As String = "") As Boolean
        Try
            ' Creates the destination folder if missing; throws if any extracted file already
            ' exists there.
            System.IO.Compression.ZipFile.ExtractToDirectory(strSrcZipFileFullPath, strDestinationDirFullPath)
            strRet_ExMsg = ""
            Return True
        Catch ex As Exception
            strRet_ExMsg = ex.Message
            Return False
        End Try
    End Function
End Class
