''' <summary>
''' Berechtigungsprüfung auf den Bit-Werten von clsEnums.PermValEnum / permLvlEnum.
''' </summary>
<Runtime.InteropServices.ComVisible(False)>
Public Class clsPermission

    ''' <summary>
    ''' True, wenn der Berechtigungswert intPermVal die Stufe intPermLvl enthält (z.B. permVal_EditAdd enthält permLvl_Add, nicht aber permLvl_Delete).
    ''' </summary>
    Public Shared Function CheckPerm(ByVal intPermVal As clsEnums.PermValEnum, ByVal intPermLvl As clsEnums.permLvlEnum) As Boolean
        Return (CInt(intPermVal) And CInt(intPermLvl)) = CInt(intPermLvl)
    End Function

End Class
