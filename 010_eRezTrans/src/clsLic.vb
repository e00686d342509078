Public Class clsLic


    Friend Shared Function CreateLicCode(strLicOnName As String, strLicFunction As String, strLicExpiryDate As String) As String
        Dim strLicCode As String = ""
        Dim strCodes As String = ""

        Try
            strCodes = strLicOnName.Substring(0, 1) & "~" & strLicOnName & "@" & strLicOnName & "~" & strLicOnName.Substring(strLicOnName.Length - 1, 1)
            strCodes = strCodes & "~" & strLicFunction
            strCodes = strCodes & "~" & strLicExpiryDate

            strLicCode = GetStringMD5Hash(strCodes, "lower", 4, "-")
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            strLicCode = "$ERROR$"
        End Try

        Return strLicCode

    End Function

    Friend Shared Function GetStringMD5Hash(ByRef strStringToHash As String, Optional strReturnUpperOrLowerCase As String = "lower", Optional intFormatBlockSize As Integer = 0, Optional strFormatChr As String = "-") As String
        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim valueToHash() As Byte
        Dim hashValue() As Byte
        Dim hashValueStr As New System.Text.StringBuilder
        Dim hashValueStrLowerOrUpper As String = ""
        Dim ii As Integer
        Dim strMD5Hash As String = ""

        Try
            ' 1. Pass the string that will be hashed to the GetBytes() 
            '   method of an ASCIIEncoding class instance.
            valueToHash = System.Text.Encoding.ASCII.GetBytes(strStringToHash)
            ' 2. Next, pass the resulting Byte array to the ComputeHash() 
            '   method of the MD5CryptoServiceProvider instance. You can
            '   use a String as the method's parameter; the method, however,
            '   will return a Byte array.
            hashValue = md5.ComputeHash(valueToHash)
            ' 3. The resulting hash is then stored in a StringBuilder class 
            '   instance so that you can return it as a String. In addition,
            '   the elements in the hash value's Byte array are each 
            '   converted to their hexadecimal value (denoted by 
            '   the format specification x2).
            For ii = 0 To hashValue.Length - 1
                hashValueStr.Append(hashValue(ii).ToString("x2"))
            Next ii
            '
            ' -> Now we have the hash as string
            '
            ' Upper- or Lowercase?
            '    string.ToUpper & string.ToLower have no side changes to the origin string.
            '    See MSDN 'String.ToLower Method'
            '
            Select Case strReturnUpperOrLowerCase.ToLower
                Case "lower", "lowercase"
                    hashValueStrLowerOrUpper = hashValueStr.ToString.ToLower
                Case "upper", "uppercase"
                    hashValueStrLowerOrUpper = hashValueStr.ToString.ToUpper
                Case Else
                    hashValueStrLowerOrUpper = hashValueStr.ToString.ToLower
            End Select
            '
            ' -> Now we have the hash as upper- or lowercase string
            '
            ' Optional: Format the MD5 hash
            '
            ' Format String:
            '  - we have 32 chr
            '  - the format chrs will be every nth position
            '    1, 2, 4, 8, 16 is reasonable because they hold
            '    no further remainder (32 / 3 = 10,66667)
            '
            If intFormatBlockSize > 0 Then
                Select Case intFormatBlockSize
                    Case 1, 2, 4, 8, 16
                        Dim ForLoopCnt As Integer = CInt(32 / intFormatBlockSize)
                        For jj As Integer = 1 To ForLoopCnt
                            strMD5Hash = strMD5Hash & hashValueStrLowerOrUpper.Substring((jj - 1) * intFormatBlockSize, intFormatBlockSize) & strFormatChr
                        Next
                        strMD5Hash = strMD5Hash.Substring(0, strMD5Hash.Length - strFormatChr.Length)
                    Case Else
                        strMD5Hash = hashValueStrLowerOrUpper
                End Select
            Else
                strMD5Hash = hashValueStrLowerOrUpper
            End If
            GetStringMD5Hash = strMD5Hash

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            GetStringMD5Hash = "$ERROR$"
        End Try
    End Function


End Class
