''' <summary>
''' One occupant. Egress holds where the person is and where they are heading, Tenability what the
''' smoke has done to them, General their build, and t() one record per smoke step for the results
''' and the view. Positions are absolute, in metres.
''' </summary>
<Serializable()> Public Class Person
    Private Options As TTAMdataCls_00.cls_Options
    Private Rnd As Random
    ''' <summary>
    ''' The person's index in TTAMAnalysis.People.
    ''' </summary>
    Public Number As Integer
    Public Egress As New EgressData
    Public Tenability As New TenabilityData
    Public General As New GeneralData
    Public t() As Interval
    ''' <summary>
    ''' The last few headings in radians, newest last, which e_Destination averages.
    ''' </summary>
    Public Direction As New List(Of Single)

    <Serializable()> Public Class EgressData
        Public Position As Zones.ZonePosition
        ''' <summary>
        ''' Where the exit position across the exit width was last drawn.
        ''' </summary>
        Public PositionLastSet As Zones.ZonePosition
        Public CurrentZone As Zones
        Public ExitTowards As Exits
        Public CurrentExitCell As ExitCell
        ''' <summary>
        ''' The exit rule: DEFAULT, RANDOM, a distribution name or an allocation type. ExitTypeInt
        ''' is the allocation type taken.
        ''' </summary>
        Public ExitType As String = ""
        Public ExitTypeInt As Integer
        ''' <summary>
        ''' The person's point across the exit width, 0 to 1.
        ''' </summary>
        Public ExitPosition As Single
        ''' <summary>
        ''' Distance left to the exit (m).
        ''' </summary>
        Public TD As Single
        ''' <summary>
        ''' Free walking speed (m/s), the value or distribution name it came from, and this step's
        ''' speed.
        ''' </summary>
        Public WalkingSpeed As Single
        Public WalkingSpeedOrginal As String
        Public TravelSpeed As Single
        Public Direction_deg As Single
        Public LocalDensity As Single
        Public NearPeople As New List(Of Person)
        ''' <summary>
        ''' Pre-movement time (s), and seconds spent in the current zone.
        ''' </summary>
        Public t_pre As Single
        Public TimeInZone As Single
        Public Moved As Boolean
        Public Stop_ As Boolean
        Public FromFloor As Boolean
        ''' <summary>
        ''' True while the position lies on no cell of the zone.
        ''' </summary>
        Public isOutside As Boolean
        Public Jiggles As Integer
        Public MoveBackCounter As Integer
        Public RadsComplete As Single
        Public MaxLiftWaitingTime As Single
        ''' <summary>
        ''' Random fractions of a zone's length and width, where the person stands when the grid
        ''' of places is full.
        ''' </summary>
        Public x_rnd As Single
        Public y_rnd As Single
    End Class

    <Serializable()> Public Class TenabilityData
        ''' <summary>
        ''' The CO dose that incapacitates this person.
        ''' </summary>
        Public FED_max As Single
        Public Incapacitated As Boolean
        Public Fatal As Boolean
        ''' <summary>
        ''' Turns back in smoke under 3 m visibility (drawn against ProbTurnBack).
        ''' </summary>
        Public CanWalkBackwards As Boolean
        Public WalkingBackwards As Boolean
        Public WalkedThroughLowVisSmk As Boolean
        ''' <summary>
        ''' Keeps going into a zone with a hotter layer (drawn against ProbContinue).
        ''' </summary>
        Public Stuborn As Boolean
    End Class

    <Serializable()> Public Class GeneralData
        Public Height As Single
        Public TrouserColour As Single
    End Class

    <Serializable()> Public Structure HazardData
        Public CO_FED As Single
        ''' <summary>
        ''' Radiation from the layer (kW/m2).
        ''' </summary>
        Public Rad As Single
    End Structure

    ''' <summary>
    ''' The person at one smoke step. Direction is in radians.
    ''' </summary>
    <Serializable()> Public Structure Interval
        Public Position As Zones.ZonePosition
        Public Direction As Single
        Public ZoneType As Zones.ZoneType
        Public ExitTowardsType As Integer
        Public Hazard As HazardData
        Public Incapcitated As Boolean
    End Structure

    Public Sub New(ByVal Number_ As Integer, ByVal Options_ As TTAMdataCls_00.cls_Options, ByVal Rnd_ As Random)
        Number = Number_
        Options = Options_
        Rnd = Rnd_
        Egress.x_rnd = Rnd.NextDouble
        Egress.y_rnd = Rnd.NextDouble
        SetExitPosition()
        Tenability.CanWalkBackwards = Rnd.NextDouble < Options.Tenability.ProbTurnBack
        Tenability.Stuborn = Rnd.NextDouble < Options.Tenability.ProbContinue
    End Sub

    ''' <summary>
    ''' Metres walked since the exit position was last drawn.
    ''' </summary>
    Public ReadOnly Property DistanceBetweenPoints() As Single
        Get
            Return ((Egress.Position.X - Egress.PositionLastSet.X) ^ 2 + (Egress.Position.Y - Egress.PositionLastSet.Y) ^ 2) ^ 0.5
        End Get
    End Property

    ''' <summary>
    ''' Draws the person's point across the exit width again.
    ''' </summary>
    Public Sub SetExitPosition()
        Egress.ExitPosition = Rnd.NextDouble
    End Sub

    ''' <summary>
    ''' Steps the person back out of the space of anyone in NearPeople. Each person takes 1 /
    ''' MaxDensity m2, so two people stand at least 1 / √MaxDensity apart (0.5 m at 4 p/m2). With
    ''' IncreaseSizeWhenMoving the area grows with the share of free speed walked, up to double. With
    ''' IgnoreOverlap people heading for another exit type are passed through.
    ''' </summary>
    Public Sub PersonOverLap(ByVal t As Integer, ByVal MaxDensity As Single, ByVal Options_ As TTAMdataCls_00.cls_Options)
        If MaxDensity <= 0 Then Exit Sub
        Dim Space As Single = 1 / MaxDensity
        If Options_.Egress.IncreaseSizeWhenMoving And Egress.WalkingSpeed > 0 Then
            Space *= 1 + Math.Min(Math.Abs(Egress.TravelSpeed) / (Egress.WalkingSpeed * Options_.Analysis.TimeStepEgressInteger), 1)
        End If
        Dim MinDist As Single = Space ^ 0.5
        For Each Other In Egress.NearPeople
            If Options_.Egress.IgnoreOverlap And Other.Egress.ExitTypeInt <> Egress.ExitTypeInt Then Continue For
            Dim dx As Single = Egress.Position.X - Other.Egress.Position.X
            Dim dy As Single = Egress.Position.Y - Other.Egress.Position.Y
            Dim D As Single = (dx ^ 2 + dy ^ 2) ^ 0.5
            If D > 0 And D < MinDist Then
                Egress.Position.X = Other.Egress.Position.X + dx * MinDist / D
                Egress.Position.Y = Other.Egress.Position.Y + dy * MinDist / D
            End If
        Next
    End Sub
End Class
