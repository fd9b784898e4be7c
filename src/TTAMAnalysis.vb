''' <summary>
''' One analysis of a building. Here only what its zones and exits share: the random numbers of
''' the run, the zone OUTSIDE that every analysis has (where people end up and from which fires draw
''' air and heat), everyone in the building, and the area over which a person's local density is
''' counted.
''' </summary>
<Serializable()> Public Class TTAMAnalysis
    Public TTAM_rnd As New Random
    ''' <summary>
    ''' Every zone of the building, OUTSIDE among them.
    ''' </summary>
    Public AllZones() As Zones
    Public Shared Outside As Zones
    Public Shared People As New List(Of Person)
    ''' <summary>
    ''' People placed so far; the next person placed takes this number.
    ''' </summary>
    Public Shared PopulationCount As Integer
    ''' <summary>
    ''' The area (m2) of the circle of radius Options.Egress.PersonPoolRadius in which a person's
    ''' neighbours are counted, π r²: π for the default 1 m.
    ''' </summary>
    Public Shared PersonAreaDensity As Single = Math.PI
End Class
