Imports System.Text
Imports System.IO
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

<ComClass()> _
<ComVisible(True)> _
Public Class clsMD5

#Region "COM-Stuff"
#Disable Warning IDE0044 ' Modifizierer "readonly" hinzufügen
#Disable Warning IDE0060 ' Ungenutzten Parameter entfernen
#Disable Warning IDE0051 ' Nicht verwendeten privaten Member entfernen

    ' A creatable COM class must have a Public Sub New()
    ' with no parameters, otherwise, the class will not be
    ' registered in the COM registry and cannot be created
    ' via CreateObject.
    Public Sub New()
        MyBase.New()
    End Sub

#Enable Warning IDE0060 ' Ungenutzten Parameter entfernen
#Enable Warning IDE0051 ' Nicht verwendeten privaten Member entfernen

#End Region

    ''' <summary>
    ''' Gibt den MD5-Hash von einem String zurück, verschlüsselt nach angegebener Codierung
    ''' </summary>
    ''' <param name="strStringToHash">der zu hashende String</param>
    ''' <param name="strEncodingName">Der zu verwendende Encoding-Beschaffenheits-String</param>
    ''' <param name="strReturnUpperOrLowerCase">Upper, falls Großbuchstaben als Return geliefert werden sollen, sonst default low</param>
    ''' <returns>Gibt den Hash zurück, falls intFormatBlockSize = 0 (default) als string ohne Trennung. Ist intFormatBlockSize 1, 2, 4, 8 oder 16, so wird der Hash in Blöcke dieser Länge, getrennt durch strFormatChr, aufgeteilt.</returns>
    <ComVisible(False)>
    Public Shared Function GetStringMD5Hash(ByRef strStringToHash As String, Optional strEncodingName As String = "utf-8", Optional strReturnUpperOrLowerCase As String = "lower", Optional intFormatBlockSize As Integer = 0, Optional strFormatChr As String = "-") As String

        Dim objEncoder As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
        Dim hashBytes As Byte()
        Dim encodedTextBytes As Byte()
        Dim sbHashedPassword As System.Text.StringBuilder = New System.Text.StringBuilder()

        Dim sHashed As String = ""
        Dim sFormatted As String = ""

        Try
            Dim objEncodeType As Encoding = System.Text.Encoding.GetEncoding(strEncodingName)

            encodedTextBytes = objEncodeType.GetBytes(strStringToHash)
            hashBytes = objEncoder.ComputeHash(encodedTextBytes)

            ' convert hash bytes to hex representation
            Dim lenHashBytes As Integer = hashBytes.Length - 1

            For i As Integer = 0 To lenHashBytes
                sbHashedPassword.Append(hashBytes(i).ToString("x2"))
            Next

            'return hex string
            '------------------------------

            Select Case strReturnUpperOrLowerCase.ToLower
                Case "lower", "lowercase"
                    sHashed = sbHashedPassword.ToString.ToLower()
                Case "upper", "uppercase"
                    sHashed = sbHashedPassword.ToString.ToUpper()
                Case Else
                    sHashed = sbHashedPassword.ToString.ToLower()
            End Select

            '--> Reformat gem. intFormatBlockSize
            If intFormatBlockSize > 0 Then
                Select Case intFormatBlockSize
                    Case 1, 2, 4, 8, 16
                        Dim anzBlocksInHash As Integer = CInt(32 / intFormatBlockSize)
                        For i As Integer = 1 To anzBlocksInHash
                            sFormatted = sFormatted & sHashed.Substring((i - 1) * intFormatBlockSize, intFormatBlockSize) & strFormatChr
                        Next
                        'strip last '-'
                        sFormatted = sFormatted.Substring(0, sFormatted.Length - strFormatChr.Length)

                    Case Else
                        sFormatted = sHashed

                End Select
            Else
                sFormatted = sHashed

            End If

            Return sFormatted
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return "$ERROR$"

        End Try
    End Function

    ''' <summary>
    ''' Erstellt eine MD5-Endsumme aus übergebener Datei
    ''' </summary>
    ''' <param name="sFile">pfadbehaftete Path-Pointing zur Datei</param>
    ''' <returns>MD5-Checksumme</returns>
    ''' <remarks>Das ist die kürzeste Art einen MD5-Hash zu bestimmen.
    ''' Beispiel: GetFileMD5Hash("D:\test2.ct")</remarks>
    <ComVisible(False)>
    Public Shared Function GetFileMD5Hash(sFile As String) As String
        Dim objMD5 As System.Security.Cryptography.MD5CryptoServiceProvider
        Dim arrbytHash() As Byte
        Dim strHashData As String = ""
        Dim strTemp As String = ""

        objMD5 = New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim objFSt As New System.IO.FileStream(sFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read, 8192)
        objMD5.ComputeHash(objFSt)
        objFSt.Close()
        arrbytHash = objMD5.Hash

        For i As Integer = 0 To arrbytHash.Length - 1
            strTemp = Hex(arrbytHash(i))
            If (Len(strTemp) = 1) Then
                strTemp = "0" & strTemp
            End If
            strHashData = strHashData & strTemp
        Next
        Return strHashData
    End Function

    ''' <summary>
    ''' Erstellt eine MD5-Endsumme aus übergebener Datei
    ''' </summary>
    ''' <param name="sFile">pfadbehaftete Path-Pointing zur Datei</param>
    ''' <returns>MD5-Checksumme</returns>
    ''' siehe GetFileMD5Hash .. auch Beispiele
    <ComVisible(True)>
    Public Function GetFileMD5HashCOM(sFile As String) As String
        Return GetFileMD5Hash(sFile)
    End Function

    ''' <summary>
    ''' Gibt den MD5-Hash von einem String zurück, verschlüsselt nach angegebener Codierung
    ''' </summary>
    ''' <param name="strStringToHash">der zu hashende String</param>
    ''' <param name="strEncodingName">Der zu verwendende Encoding-Beschaffenheits-String</param>
    ''' <param name="strReturnUpperOrLowerCase">Upper, falls Großbuchstaben als Return geliefert werden sollen, sonst default low</param>
    ''' <returns>Gibt den Hash zurück, falls intFormatBlockSize = 0 (default) als string ohne Trennung. Ist intFormatBlockSize 1, 2, 4, 8 oder 16, so wird der Hash in Blöcke dieser Länge aufgeteilt.</returns>
    ''' <remarks>siehe GetStringMD5Hash ..</remarks>
    <ComVisible(True)>
    Public Function GetStringMD5HashCOM(ByRef strStringToHash As String, Optional strEncodingName As String = "utf-8", Optional strReturnUpperOrLowerCase As String = "lower", Optional intFormatBlockSize As Integer = 0, Optional strFormatChr As String = "-") As String
        Return GetStringMD5Hash(strStringToHash, strEncodingName, strReturnUpperOrLowerCase, intFormatBlockSize, strFormatChr)
    End Function

End Class
