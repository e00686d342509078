''' <summary>
''' Calls clsReflection.CallMethodByName with string names and prints the result to debug output.
''' </summary>
Public Class cls_Dummy

    Sub Test1()
        Dim result = clsReflection.CallMethodByName("$CALLING$", "TeldaRix.clsMath", "Dummy", "System.String", "hoho")
        Debug.Print(result.ToString())
    End Sub

End Class
