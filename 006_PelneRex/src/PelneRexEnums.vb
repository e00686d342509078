''' <summary>
''' Enums shared by the import and export of PelneRex (imported as PelneRexEnums).
''' </summary>
Namespace Global.PelneRexEnums

    Public Class clsDTrans
        ''' <summary>
        ''' Value translation contexts; the values are the ContextIDs of table DTransContextDfn.
        ''' </summary>
        Public Enum DTransContextEnum
            None = 0
        End Enum
    End Class

    Public Class clsDataExpImpDfn
    End Class

    Public Class clsEnums
    End Class

End Namespace
