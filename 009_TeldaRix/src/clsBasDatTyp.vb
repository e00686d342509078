''' <summary>
''' Basis-Datentypen (BDTID) von Werten, die als Text gespeichert sind, z.B. DTransContextDfn.IntValBDTID.
''' </summary>
<Runtime.InteropServices.ComVisible(True)>
Public Class clsBasDatTyp

    Public Enum BasDatTypEnum
        Undefined = 0
        Int32 = 1
        Str = 2
        Date_or_Time = 3
        [Boolean] = 4
        Currency = 5
        [Double] = 6
        [Char] = 7
        [String] = 8
        Int16 = 9
        Int64 = 10
    End Enum

End Class
