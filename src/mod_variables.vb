''' <summary>
''' Declares a program-wide module that holds one enum of four application kinds.
''' </summary>
Public Module mod_variables

    Public Enum AppType
        BuildingQRA
        TTAM
        TSEA
        TSAM
    End Enum

End Module
