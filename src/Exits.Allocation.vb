Partial Public Class Exits
    ''' <summary>
    ''' The exit allocation types. An exit's AllocationType and a person's ExitTowardsType hold
    ''' these values, and 0 means none, so the first type is 1.
    ''' </summary>
    Public Enum AllocationType_
        Uni_direction = 1
        Bi_direction
        MonteCarlo
        UserDefinedReRoute
        BFE
        UserDefined
        NearestExitRnd
        NearestExistAll
        NoAllocation
        UniDirection_Uniform
        OriginalBFE
        UniDirection_PermitTeamA
        UniDirection_PermitTeamB
        AllocationClass
        KingsCross
        STM
    End Enum
End Class
