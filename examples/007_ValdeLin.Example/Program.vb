' Example for 007_ValdeLin: asks the licence library for a licence function and prints its answer.
' Usage: 007_ValdeLin.Example.exe [LicFunction] [LicFileFullPath]
Module Program

    Sub Main(ByVal args() As String)
        Dim strLicFunction As String = If(args.Length > 0, args(0), "SteriBase-PRIVABEX-Schnittstelle")
        Dim strLicFile As String = If(args.Length > 1, args(1), "$AutoDetect$")
        Dim strMsg As String = ""
        Dim intState As ValdeLin.clsLic.LicCheckStateEnum
        Try
            Dim blnValid As Boolean = ValdeLin.clsLic.ValidLicExists(strLicFunction, "", strLicFile, strMsg, 21, intState)
            Console.WriteLine("Lizenz '" & strLicFunction & "' gültig: " & blnValid.ToString & " (" & intState.ToString & ")")
            If strMsg <> "" Then Console.WriteLine(strMsg)
        Catch ex As Exception
            Console.WriteLine("Lizenz '" & strLicFunction & "' abgelehnt: " & ex.Message)
        End Try
    End Sub

End Module
