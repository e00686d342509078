Module enmBase

    ''' <summary>
    ''' Partner group IDs as stored in GPGPGr.GPGrID.
    ''' </summary>
    Enum GPGrID
        IK = GPGrEnum.sbGPGrLohnauftraggeber  'TypID = 19
    End Enum

End Module
