''' <summary>
''' Wraps Environment and registry queries so that results come back as strings or enum values, with
''' failures turned into fallback values instead of exceptions. Version and bit-width queries fail
''' silently to an empty string or osBitUndefined. Name and folder lookups show a message box first
''' and then return the "$ERROR$" marker. The methods share no state and can be called in any order.
''' </summary>
Public Class clsEnvironmet
    Public Enum OSVersionRetTypeEnum
        osVersionNumber = 1 'e.g.: 6.2.9200.0 
        osVersionName = 2 'e.g.: Microsoft Windows NT 6.2.9200.0 
        osVersionBuild = 3 'e.g.: 9200
    End Enum
    ''' <summary>
    ''' The values equal the bit count, so converting to Integer gives 32 or 64, and 0 means the
    ''' width could not be determined.
    ''' </summary>
    Public Enum OSBitVersion
        osBitUndefined = 0
        os32Bit = 32
        os64Bit = 64
    End Enum

    Public Function GetOSVersion(Optional vRetType As OSVersionRetTypeEnum = OSVersionRetTypeEnum.osVersionNumber) As String
        Try
            ' Any value outside the three members, such as 0, falls to Case Else and yields an
            ' empty string.
            Select Case vRetType
                Case OSVersionRetTypeEnum.osVersionNumber
                    Return Environment.OSVersion.Version.ToString
                Case OSVersionRetTypeEnum.osVersionName
                    Return Environment.OSVersion.VersionString
                Case OSVersionRetTypeEnum.osVersionBuild
                    Return Environment.OSVersion.Version.Build.ToString
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function GetOSBitVersion() As OSBitVersion
        Dim strPROCESSOR_ARCHITECTURE As String = ""
        Try
            ' The key is opened read-only. If it is missing, OpenSubKey gives Nothing, the
            ' GetValue call throws, and the Catch returns osBitUndefined.
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager\Environment", False)
            strPROCESSOR_ARCHITECTURE = regKey.GetValue("PROCESSOR_ARCHITECTURE")

            ' The 64 test runs first, so "AMD64" maps to os64Bit, while "x86" fails it and then
            ' matches "*86*" to give os32Bit.
            If strPROCESSOR_ARCHITECTURE Like "*64*" Then
                Return OSBitVersion.os64Bit
            ElseIf strPROCESSOR_ARCHITECTURE Like "*86*" Then
                Return OSBitVersion.os32Bit
            Else
                Return OSBitVersion.osBitUndefined
            End If
            End Using
        Catch ex As Exception
            Return OSBitVersion.osBitUndefined
        End Try

    End Function

    ''' <summary>
    ''' Callers must compare the result against "$ERROR$", because failure is reported only through
    ''' that string and a message box.
    ''' </summary>
    Public Function GetComputerName() As String
        Try
            Return Environment.MachineName
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return "$ERROR$"
        End Try
    End Function
    Public Function GetUserDomainName() As String
        Try
            Return Environment.UserDomainName
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return "$ERROR$"
        End Try
    End Function
    Public Function GetUserName() As String
        Try
            Return Environment.UserName
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return "$ERROR$"
        End Try
    End Function

    Public Function GetTickCount() As Integer
        Try
            Return Environment.TickCount
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return "$ERROR$"
        End Try
    End Function

    Public Function ExpandEnvironmentString(strEnvironment As String) As String
        ' There is no Try here. Tokens such as %NAME% are replaced from the environment, and names
        ' that are not defined stay in the text unchanged.
        Return Environment.ExpandEnvironmentVariables(strEnvironment)
    End Function

    Public Function GetSpecialFolder(intSpecialFolderKey As Environment.SpecialFolder) As String
        Try
            Return Environment.GetFolderPath(intSpecialFolderKey)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return "$ERROR$"
        End Try
    End Function
End Class
