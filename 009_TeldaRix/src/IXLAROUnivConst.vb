''' <summary>
''' Module members can be used unqualified wherever TeldaRix is imported.
''' </summary>
Public Module IXLAROUnivConst

#Region "Universal Constants"
    ''' <summary>
    ''' Constant: conDummyTestConstant
    ''' </summary>
    Public Const conDummyTestConstant As String = "Dummy"

    ''' <summary>
    ''' Constant: DQ, a double quote
    ''' </summary>
    Public Const DQ As String = """"

#End Region

End Module
