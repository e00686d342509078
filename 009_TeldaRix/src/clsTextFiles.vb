Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
Imports System.IO
''' <summary>
''' COM-visible helper that reads and writes whole text files. Failures are reported through
''' clsErrHandler and never thrown to the COM caller.
''' </summary>
<ComClass()>
<ComVisible(True)>
Public Class clsTextFiles

    ''' <summary>
    ''' Writes the text in file.
    ''' </summary>
    ''' <param name="strFileFullPath">The STR file full path.</param>
    ''' <param name="strText">The string text.</param>
    ''' <param name="blnAppend">if set to <c>true</c> [BLN append].</param>
    ''' <param name="strEncodingNoOrName">Name or No of Encoding
    ''' <see cref="System.Text.Encoding.GetEncoding(String)"/>
    ''' </param>
    ''' <returns>Boolean</returns>
    <ComVisible(True)>
    Public Function WriteAllTextToFile(ByVal strFileFullPath As String,
                                           ByVal strText As String,
                                           Optional ByVal blnAppend As Boolean = False,
                                           Optional ByVal strEncodingNoOrName As String = "utf-8") As Boolean
        Try
            Dim myCodePage As System.Text.Encoding = clsEncoding.GetEncodingFromEncodingNoOrName(strEncodingNoOrName)

            Dim strPath As String = System.IO.Path.GetDirectoryName(strFileFullPath)
            ' CreateDirectory builds every missing folder in the chain, so a write to a new nested
            ' path does not fail for lack of a parent folder.
            If Not String.IsNullOrEmpty(strPath) AndAlso Not System.IO.Directory.Exists(strPath) Then
                System.IO.Directory.CreateDirectory(strPath)
            End If


            ' With blnAppend False an existing file is overwritten, and with True the text is
            ' added at its end.
            My.Computer.FileSystem.WriteAllText(strFileFullPath, strText, blnAppend, myCodePage)
            Return True
        Catch ex As Exception
            ' The exception is shown and then swallowed, so the caller only learns of a failure
            ' from the False result.
            Dim strErrRet As String = ""
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.MsgChatOnly, clsEnums.OkProtectionLevelEnum.None, strErrRet, "Error-Display", True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads all text from text file
    ''' </summary>
    ''' <param name="strFileFullPath">The STR file full path.</param>
    ''' <param name="strEncodingNoOrName">Name or No of Encoding
    ''' <see cref="System.Text.Encoding.GetEncoding(String)"/>
    ''' </param>
    ''' <param name="strRetOnError">The string return on error.</param>
    ''' <returns>String .. All String OR $ERROR$ </returns>
    <ComVisible(True)>
    Public Function ReadTextFileAllText(ByVal strFileFullPath As String,
                                        Optional ByVal strEncodingNoOrName As String = "utf-8",
                                        Optional ByVal strRetOnError As String = "$ERROR$") As String
        Try
            Dim myCodePage As System.Text.Encoding = clsEncoding.GetEncodingFromEncodingNoOrName(strEncodingNoOrName)
            Return My.Computer.FileSystem.ReadAllText(strFileFullPath, myCodePage)
        Catch ex As Exception
            Dim strErrRet As String = ""
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.MsgChatOnly, clsEnums.OkProtectionLevelEnum.None, strErrRet, "Error-Display", True)
            ' A file whose whole content equals strRetOnError cannot be told apart from a failure,
            ' so callers choose a marker that real content never holds.
            Return strRetOnError
        End Try
    End Function

End Class
