''' <summary>
''' An exit a person may be sent to when exits are weighted by distance and width
''' (e_AllocateNewExit): TD is the distance to it, TD_F and Width_F the weights, P the cumulative
''' probability.
''' </summary>
Public Class PossibleExit
    Public ExitRef As Exits
    Public TD As Single
    Public TD_F As Single
    Public Width As Single
    Public Width_F As Single
    Public P As Single
End Class

''' <summary>
''' The centroid of a triangle, relative to the zone.
''' </summary>
Public Structure TriCentreType
    Public X As Single
    Public Y As Single
End Structure
