' Models one opening between a source zone (ExitFrom) and a destination zone (ExitTo). It places
' the opening on the source boundary, turns width and exit type into per-step flow capacities, and
' each time step moves people across at a rate read from the local crowd density. SetExits must
' run before SetExitLocation, because the placement centres the opening using Width.
' SetExitWayPoints then reads the resulting Position and Orintation to build a grid of ExitCell
' waypoints, seeded where cells can see the opening and grown outward by travel distance TD.
' SetNearestCellsToExit fills Waypoint.NearExitCells, which GetLocalDensity scans each step to
' rebuild NearPeopleToward, the list that e_MovePeopleThroughExit and SwitchOnOffVent both act on.
' ExitLocation is shared scratch read by the distance comparers, and its meaning changes once
' SetNearestCellsToExit overwrites it.
Imports TTAM.Areas
<Serializable()> Public Class Exits
    ''' <summary>
    ''' Members mirror ExitData.OutsideDirection in the same order. SetExitLocation copies
    ''' ExitData.Direction into the Direction field, which converts between the two enums by
    ''' underlying value, so the two member orders must stay matched.
    ''' </summary>
    <Serializable()> Public Enum OutsideDirection
        Automatic
        North
        South
        East
        West
    End Enum
    ''' <summary>
    ''' Input record describing where an exit goes; SetExitLocation reads only Offset and Direction
    ''' from it.
    ''' </summary>
    <Serializable()> Public Structure ExitData
        Public ExitName As String
        Public ZoneName As String
        Public WallName As String
        ''' <summary>
        ''' Distance along the chosen wall from the source zone's origin: along X for north and
        ''' south walls, along Y for east and west walls. In Automatic mode a negative value centres
        ''' the opening on the destination zone instead.
        ''' </summary>
        Public Offset As Single
        Public x_wall As Single
        Public y_wall As Single
        ''' <summary>
        ''' Picks the wall in SetExitLocation; Automatic infers it from where the destination zone
        ''' lies relative to the source.
        ''' </summary>
        Public Direction As OutsideDirection
        Public Enum OutsideDirection
            Automatic
            North
            South
            East
            West
        End Enum
    End Structure

    ''' <summary>
    ''' Selects which of the DoorFlow, StairFlow or CorridorFlow tables SetExits scales into
    ''' FlowRates and FlowDensitys.
    ''' </summary>
    <Serializable()> Public Enum Type
        Door
        Corridor
        Stair
    End Enum
    ''' <summary>
    ''' One record per smoke time step, stored in t() by step index and filled by
    ''' e_MovePeopleThroughExit. Off_t is set when the on/off cycle has the exit closed, Density is
    ''' the value used to choose the flow, Flowrate is per unit width per second, and FlowrateActual
    ''' is the value returned from the removal calls.
    ''' </summary>
    <Serializable()> Public Structure Interval
        Public Off_t As Boolean
        Public Density As Single
        Public Flowrate As Single
        Public FlowrateActual As Single
    End Structure
    <Serializable()> Public Structure aPosition
        Public x As Single
        Public y As Single
        Public z As Single
    End Structure
    <Serializable()> Public Structure Structure_OnOff
        Public Start As Single 'Time that execution begins of on/off cycle
        Public On_ As Single 'Duration of time that exit is open
        Public Off As Single 'Duration of time that exit is closed
    End Structure
    ''' <summary>
    ''' Holds one value per crowd regime. FlowRates keeps persons per egress step, already scaled by
    ''' width and step length. FlowDensitys keeps the density thresholds that separate the regimes,
    ''' which e_MovePeopleThroughExit expects in ascending order Moderate ≤ Optimum ≤ Crush.
    ''' </summary>
    <Serializable()> Public Structure FlowRateTypes
        Public Moderate As Single
        Public Optimum As Single
        Public Crush As Single
    End Structure
    Private Structure struc_Destination
        Dim X_to As Single
        Dim Y_to As Single
        Dim Z_to As Single
    End Structure
    ''' <summary>
    ''' Supplies the time steps and egress tables; it is set only by the constructor and read by
    ''' nearly every method.
    ''' </summary>
    Private Options As TTAMdataCls_00.cls_Options
    Public Name As String
    'Type
    Public ExitType As Type
    'Location
    Public Position As aPosition
    ''' <summary>
    ''' True when the opening runs along Y, that is, on an east or west wall. SetExitLocation uses
    ''' it to pick which axis to snap to the polygon, and SetNearestCellsToExit uses it to pick
    ''' which axis OffsetDistance shifts.
    ''' </summary>
    Public Vertical As Boolean = False
    ''' <summary>
    ''' Drawn once from the shared TTAM_rnd at construction, so its value depends on how many draws
    ''' came before.
    ''' </summary>
    Public Rnd As Single
    ''' <summary>
    ''' Fraction of a person carried from one egress step to the next, so flows under one person per
    ''' step still move someone every few steps.
    ''' </summary>
    Public RemainderPopulation As Single
    ''' <summary>
    ''' Cleared by CheckExitFromFire when a fire is within its discount radius; nothing here sets it
    ''' back to True.
    ''' </summary>
    Public Available As Boolean = True

    ''' <summary>
    ''' Distance from the opening's midpoint to the fire. CheckExitFromFire writes it only when that
    ''' fire has a positive discount radius, and SortFurthestFromFire orders exits by it.
    ''' </summary>
    Public DistanceToFire As Single
    'OnOff
    Public OnOff As Structure_OnOff
    ''' <summary>
    ''' Set by SetExitLocation to the pre-snap start corner in absolute coordinates.
    ''' SetNearestCellsToExit then overwrites it with a point in the destination zone's local
    ''' coordinates. SortCellsNearest and the PointPairs SortNearest measure from whichever value is
    ''' current.
    ''' </summary>
    Public ExitLocation As Coordinate
    ''' <summary>
    ''' Radians, in the convention Atan2(dx, dy): 0 points along +Y and π/2 along +X. The opening
    ''' spans from Position to Position + Width·(sin, cos), so its midpoint, used throughout, is
    ''' Position + (Width/2)·(sin Orintation, cos Orintation).
    ''' </summary>
    Public Orintation As Double
    Public AlwaysTake As Boolean = False
    ''' <summary>
    ''' GetLocalDensity counts a nearby person toward this exit only if their target exit has the
    ''' same AllocationType, unless AlwaysTake is set.
    ''' </summary>
    Public AllocationType As Integer
    Public ExitToAllocate As String = ""
    Public Width As Single
    Public FlowRates As FlowRateTypes
    Public FlowDensitys As FlowRateTypes
    Public ExitTo As Zones
    Public ExitFrom As Zones
    ''' <summary>
    ''' Recomputed by GetLocalDensity as the largest Egress.LocalDensity among people in
    ''' NearExitCells. The toward value covers people whose current zone is the source; the away
    ''' value covers everyone else. ExitAwayDensity also stops movement in e_MovePeopleThroughExit
    ''' once it reaches MaxDensity.
    ''' </summary>
    Public ExitTowardDensity As Single
    Public ExitAwayDensity As Single
    Public LiftCalled As Boolean
    Public StepValue As Integer
    ''' <summary>
    ''' Rebuilt from scratch on every GetLocalDensity call and left sorted by ascending Egress.TD.
    ''' e_MovePeopleThroughExit hands it to e_RemovePerson and SwitchOnOffVent reads it, so both see
    ''' the last rebuild.
    ''' </summary>
    Public NearPeopleToward As New List(Of Person) 'Nearby People heading towards this exit
    Public NearPeopleThrough As New List(Of Person)

    ''' <summary>
    ''' Distance from the opening's midpoint, along its normal, to the nearest edge of the
    ''' destination's blockage polygon. It is 0 when no edge is crossed. SetNearestCellsToExit
    ''' shifts the overlay into the destination by this amount.
    ''' </summary>
    Public OffsetDistance As Single
    ''' <summary>
    ''' People frozen through Egress.Stop_ while the destination is too dense; the next step that
    ''' allows movement releases them and clears the list.
    ''' </summary>
    Public PeopleToStop As New List(Of Person)
    ''' <summary>
    ''' Waypoint grid for one floor zone. Cells shares index bounds with the zone's Cells array, so
    ''' Cells(i, j) and the zone cell at (i, j) describe the same square.
    ''' </summary>
    <Serializable()> Public Class Waypoints
        'Cell
        Public Cells(,) As ExitCell
        ''' <summary>
        ''' Every non-empty grid slot. GrowFromParent_4 and SetNearestCellsToExit sort it in place,
        ''' so its order changes over setup.
        ''' </summary>
        Public AllCells As New List(Of ExitCell)
        Public AllCellsInMainLoop As New List(Of ExitCell)
        Public PerimeterCells As New List(Of ExitCell)
        ''' <summary>
        ''' Filled by ExitCell.AddCellNeighbours_2 during SetExitWayPoints; getClosetCell falls back
        ''' to it when a polygon vertex maps to an empty grid slot.
        ''' </summary>
        Public CellsWithFewNeighbours As New List(Of ExitCell)
        ''' <summary>
        ''' Zone cells close enough to the opening that their occupants count in GetLocalDensity.
        ''' They come from the source zone and, for indoor floor destinations, from the destination
        ''' too; SetNearestCellsToExit fills the list.
        ''' </summary>
        Public NearExitCells As New List(Of ZoneCell)
        ''' <summary>
        ''' The source area's polygon in zone-local coordinates, with the opening's midpoint
        ''' inserted after the edge that holds it.
        ''' </summary>
        Public PerimeterPoints As New List(Of Coordinate)
        Public Exit_ As Exits
        Public Area As Areas
    End Class

    Public Waypoint As New Waypoints

    Public myVent As Vents
    'Allocation
    Public ProbablityVent As Single
    ''' <summary>
    ''' When True, SwitchOnOffVent never closes the vent for lack of people.
    ''' </summary>
    Public AlwaysVent As Boolean
    ''' <summary>
    ''' Wall polylines in zone-local coordinates. CheckBlockages_1b rasterises them onto the grid,
    ''' and CanSeeExit treats each segment as a sight blocker.
    ''' </summary>
    Public MyWalls As New Areas

    ''' <summary>
    ''' Indexed by smoke step number and sized by the constructor, so any t passed to the step
    ''' methods must lie within 0 to Int(AnalysisTime / TimeStepSmk).
    ''' </summary>
    Public t() As Interval

    ''' <summary>
    ''' Copied from ExitData.Direction by SetExitLocation.
    ''' </summary>
    Public Direction As OutsideDirection

    ''' <summary>
    ''' A is a candidate point where the opening meets a boundary edge, and B is that edge's end
    ''' vertex, which fixes the wall's angle. AvOffset is the mean distance of A and B from the
    ''' given ExitPosition, and SortDistance orders by it. SetExitLocation instead sorts with
    ''' SortNearest on A.
    ''' </summary>
    Public Structure PointPairs
        Public A As Coordinate
        Public B As Coordinate
        Public AvOffset As Single
        Public Keep As Boolean
        Public Sub New(ByVal NewA As Coordinate, ByVal NewB As Coordinate, ByVal ExitPosition As Coordinate)
            A = NewA
            B = NewB
            ' Example: ExitPosition (0,0), A (3,4) and B (6,8) give an 5, bn 10 and AvOffset 7.5.
            Dim an As Double = ((ExitPosition.X - A.X) ^ 2 + (ExitPosition.Y - A.Y) ^ 2) ^ 0.5
            Dim bn As Double = ((ExitPosition.X - B.X) ^ 2 + (ExitPosition.Y - B.Y) ^ 2) ^ 0.5
            AvOffset = (an + bn) / 2
        End Sub
    End Structure
    ''' <summary>
    ''' Options is stored before the ReDim because the ReDim reads the analysis time and the smoke
    ''' step. An upper bound of Int(AnalysisTime / TimeStepSmk) gives one more slot than steps:
    ''' AnalysisTime 600 and TimeStepSmk 0.5 yield t(0 to 1200).
    ''' </summary>
    Public Sub New(ByVal Options_ As TTAMdataCls_00.cls_Options, ByVal ZoneFrom As Zones, ByVal TTAMdata As TTAMAnalysis)
        Options = Options_
        Rnd = TTAMdata.TTAM_rnd.NextDouble
        ExitFrom = ZoneFrom
        ReDim t(Int(Options.Analysis.AnalysisTime / Options.Analysis.TimeStepSmk))
    End Sub

    'OnOff Vent
    Public Sub SwitchOnOffVent(ByVal t As Integer)
        ' Opens the vent and its reciprocal as soon as any person in NearPeopleToward has reached
        ' their pre-movement time t_pre. It closes both only when nobody is near and AlwaysVent is
        ' False. If people are near but none is ready, the state is left as it was, and either way
        ' the resulting state is logged at index t.
        If myVent Is Nothing Then Exit Sub
        If Me.NearPeopleToward.Count > 0 Then
            For Each aPerson As Person In NearPeopleToward
                ' t is a smoke step index, converted to seconds here: step 40 with TimeStepSmk 0.5
                ' is 20 s.
                If aPerson.Egress.t_pre <= t * Options.Analysis.TimeStepSmk Then
                    myVent.IsVenting = True
                    If Not myVent.MyReciprocalVent Is Nothing Then myVent.MyReciprocalVent.IsVenting = True
                    Exit For
                End If
            Next
        ElseIf Me.AlwaysVent = False Then
            myVent.IsVenting = False
            If Not myVent.MyReciprocalVent Is Nothing Then myVent.MyReciprocalVent.IsVenting = False
        End If
        ' The reciprocal vent's log always receives this vent's state, so the pair's entries at
        ' index t match.
        myVent.VentOnOff_Log(t) = myVent.IsVenting
        If Not myVent.MyReciprocalVent Is Nothing Then myVent.MyReciprocalVent.VentOnOff_Log(t) = myVent.IsVenting
    End Sub
    'Allocation
    Public Shared Function SortFurthestFromFire(ByVal A As Exits, ByVal B As Exits) As Integer
        If A.DistanceToFire > B.DistanceToFire Then
            Return -1
        ElseIf A.DistanceToFire < B.DistanceToFire Then
            Return 1
        ElseIf A.DistanceToFire = B.DistanceToFire Then
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Marks the exit unavailable when its midpoint lies closer to the fire than the fire's
    ''' DiscountExitDistance. An empty or non-positive distance skips the test and leaves
    ''' DistanceToFire untouched. Example: Position (10,0), Orintation 0 and Width 2 give midpoint
    ''' (10,1); a fire at (13,5) is 5 away, so a discount distance of 6 clears Available.
    ''' </summary>
    Public Sub CheckExitFromFire(ByVal aHRR As HRRS)
        If aHRR.DiscountExitDistance <> "" Then
            If aHRR.DiscountExitDistance > 0 Then
                With Me
                    Dim X_ExitPosition As Single = .Position.x + Math.Sin(.Orintation) * (.Width / 2)
                    Dim y_ExitPosition As Single = .Position.y + Math.Cos(.Orintation) * (.Width / 2)
                    ' Distance takes both X values first, then both Y values.
                    .DistanceToFire = Distance(X_ExitPosition, aHRR.Position.X, y_ExitPosition, aHRR.Position.Y)
                    If .DistanceToFire < aHRR.DiscountExitDistance Then
                        .Available = False
                    End If
                End With
            End If
        End If
    End Sub
    ''' <summary>
    ''' Converts the per-unit-width, per-second flows from Options into persons per egress step, as
    ''' rate × Width × step length. Example: door optimum 1.3, Width 0.9 and a 1 s step give 1.17
    ''' persons per step. Densities are copied unscaled. The method sets Width, so it must run
    ''' before SetExitLocation, which centres openings with it.
    ''' </summary>
    Public Sub SetExits(ByVal NewExitType As Type, ByVal NewWidth As Single, ByVal GoingUp As Boolean)
        Width = NewWidth
        ExitType = NewExitType
        ' Length in seconds of one egress step, which spans TimeStepEgressInteger smoke steps.
        Dim tTemp As Single = Options.Analysis.TimeStepSmk * Options.Analysis.TimeStepEgressInteger
        Select Case ExitType
            Case Type.Door
                FlowRates.Moderate = Options.Egress.DoorFlow.Moderate * Width * tTemp
                FlowRates.Optimum = Options.Egress.DoorFlow.Optimum * Width * tTemp
                FlowRates.Crush = Options.Egress.DoorFlow.Crush * Width * tTemp

                FlowDensitys.Moderate = Options.Egress.DoorDensity.Moderate
                FlowDensitys.Optimum = Options.Egress.DoorDensity.Optimum
                FlowDensitys.Crush = Options.Egress.DoorDensity.Crush

            Case Type.Stair
                FlowRates.Moderate = Options.Egress.StairFlow.Moderate * Width * tTemp
                FlowRates.Optimum = Options.Egress.StairFlow.Optimum * Width * tTemp
                FlowRates.Crush = Options.Egress.StairFlow.Crush * Width * tTemp
                FlowDensitys.Moderate = Options.Egress.StairDensity.Moderate
                FlowDensitys.Optimum = Options.Egress.StairDensity.Optimum
                FlowDensitys.Crush = Options.Egress.StairDensity.Crush
                ' Going up scales only the flows; the density thresholds stay the same.
                If GoingUp Then
                    FlowRates.Moderate *= Options.Egress.StairUpFactor
                    FlowRates.Optimum *= Options.Egress.StairUpFactor
                    FlowRates.Crush *= Options.Egress.StairUpFactor
                End If
            Case Type.Corridor
                FlowRates.Moderate = Options.Egress.CorridorFlow.Moderate * Width * tTemp
                FlowRates.Optimum = Options.Egress.CorridorFlow.Optimum * Width * tTemp
                FlowRates.Crush = Options.Egress.CorridorFlow.Crush * Width * tTemp
                FlowDensitys.Moderate = Options.Egress.CorridorDensity.Moderate
                FlowDensitys.Optimum = Options.Egress.CorridorDensity.Optimum
                FlowDensitys.Crush = Options.Egress.CorridorDensity.Crush
        End Select
    End Sub
    ''' <summary>
    ''' Places the opening in absolute coordinates in stages, each later stage overriding the
    ''' earlier ones. The order is: wall choice from ExitData, then stair, lift and shaft
    ''' placements, then a clamp to the source zone's box, then a snap onto the source polygon that
    ''' also sets Orintation, then ramp placements, and last OffsetDistance. Throughout, a zone's
    ''' Length is its X extent and its Width is its Y extent.
    ''' </summary>
    Public Sub SetExitLocation(ByVal anExitData As Exits.ExitData, ByVal E_F As Zones, ByVal E_T As Zones)
        Position.z = E_F.Position.Z
        Direction = anExitData.Direction
        ' Automatic tests, in order, whether the destination lies wholly east, west, north or
        ' south of the source. A destination overlapping the source on both axes matches none, and
        ' Position.x, Position.y and Vertical keep their previous values.
        Select Case anExitData.Direction
            Case Exits.ExitData.OutsideDirection.Automatic
                If E_T.Position.X >= E_F.Position.X + E_F.Length Then
                    Vertical = True
                    Position.x = E_F.Position.X + E_F.Length
                    If anExitData.Offset >= 0 Then
                        Position.y = E_F.Position.Y + anExitData.Offset
                    Else
                        ' A negative Offset centres the opening on the destination's side.
                        ' Destination Y 20, destination Width 10 and exit Width 2 give Position.y
                        ' 24, so the opening spans 24 to 26 around the midpoint 25.
                        Position.y = E_T.Position.Y + E_T.Width / 2 - Width / 2
                    End If
                ElseIf E_T.Position.X + E_T.Length <= E_F.Position.X Then
                    Vertical = True
                    Position.x = E_F.Position.X
                    If anExitData.Offset >= 0 Then
                        Position.y = E_F.Position.Y + anExitData.Offset
                    Else
                        Position.y = E_T.Position.Y + E_T.Width / 2 - Width / 2
                    End If
                ElseIf E_T.Position.Y >= E_F.Position.Y + E_F.Width Then
                    Vertical = False
                    If anExitData.Offset >= 0 Then
                        Position.x = E_F.Position.X + anExitData.Offset
                    Else
                        Position.x = E_T.Position.X + E_T.Length / 2 - Width / 2
                    End If
                    Position.y = E_F.Position.Y + E_F.Width
                ElseIf E_T.Position.Y + E_T.Width <= E_F.Position.Y Then
                    Vertical = False
                    If anExitData.Offset >= 0 Then
                        Position.x = E_F.Position.X + anExitData.Offset
                    Else
                        Position.x = E_T.Position.X + E_T.Length / 2 - Width / 2
                    End If
                    Position.y = E_F.Position.Y
                End If

            ' For explicit walls, North is the far Y side (Y + Width) and East the far X side (X +
            ' Length), and Offset runs from the zone origin along that wall.
            Case Exits.ExitData.OutsideDirection.North
                Vertical = False
                Position.x = E_F.Position.X + anExitData.Offset
                Position.y = E_F.Position.Y + E_F.Width
            Case Exits.ExitData.OutsideDirection.East
                Vertical = True
                Position.x = E_F.Position.X + E_F.Length
                Position.y = E_F.Position.Y + anExitData.Offset
            Case Exits.ExitData.OutsideDirection.South
                Vertical = False
                Position.x = E_F.Position.X + anExitData.Offset
                Position.y = E_F.Position.Y
            Case Exits.ExitData.OutsideDirection.West
                Vertical = True
                Position.x = E_F.Position.X
                Position.y = E_F.Position.Y + anExitData.Offset
        End Select

        ' From a floor into a stair or lift, the opening is centred on the destination's side
        ' named by ExitToStairLiftDirection, replacing the wall chosen above. Height still comes
        ' from the source.
        If E_F.Type = Zones.ZoneType.Floor And (E_T.Type = Zones.ZoneType.Stair Or E_T.Type = Zones.ZoneType.Lift) Then
            Select Case E_T.ExitToStairLiftDirection
                Case Zones.Direction.East
                    Position.x = E_T.Position.X + E_T.Length
                    Position.y = E_T.Position.Y + E_T.Width / 2 - Width / 2
                    Vertical = True
                Case Zones.Direction.North
                    Position.x = E_T.Position.X + E_T.Length / 2 - Width / 2
                    Position.y = E_T.Position.Y + E_T.Width
                    Vertical = False
                Case Zones.Direction.South
                    Position.x = E_T.Position.X + E_T.Length / 2 - Width / 2
                    Position.y = E_T.Position.Y
                    Vertical = False
                Case Zones.Direction.West
                    Position.x = E_T.Position.X
                    Position.y = E_T.Position.Y + E_T.Width / 2 - Width / 2
                    Vertical = True
            End Select
            Position.z = E_F.Position.Z
        End If
        'From Lift
        If E_F.Type = Zones.ZoneType.Lift Or E_F.Type = Zones.ZoneType.LiftShaft Then
            ' Out of a lift or lift shaft, the side is whichever one GetDirectionFromLift finds
            ' facing into the destination's polygon. The opening is centred on that side of the
            ' source and takes the destination's height.
            Select Case GetDirectionFromLift(E_T.MyArea, E_T, E_F)
                Case Zones.Direction.East
                    Position.x = E_F.Position.X + E_F.Length
                    Position.y = E_F.Position.Y + E_F.Width / 2 - Width / 2
                    Vertical = True
                    OffsetDistance = 0.5
                Case Zones.Direction.North
                    Position.x = E_F.Position.X + E_F.Length / 2 - Width / 2
                    Position.y = E_F.Position.Y + E_F.Width
                    Vertical = False
                    OffsetDistance = 0.5
                Case Zones.Direction.South
                    Position.x = E_F.Position.X + E_F.Length / 2 - Width / 2
                    Position.y = E_F.Position.Y
                    Vertical = False
                    OffsetDistance = -0.5
                Case Zones.Direction.West
                    Position.x = E_F.Position.X
                    Position.y = E_F.Position.Y + E_F.Width / 2 - Width / 2
                    Vertical = True
                    OffsetDistance = -0.5
            End Select
            Position.z = E_T.Position.Z
        End If
        'From stair Floor to shaft
        If E_F.Type = Zones.ZoneType.Floor And E_T.Type = Zones.ZoneType.LiftShaft Then
            ' Into a lift shaft the probe runs the other way: the floor's polygon is searched
            ' around the shaft, and the opening is centred on the shaft's matching side.
            Select Case GetDirectionFromLift(E_F.MyArea, E_F, E_T)
                Case Zones.Direction.East
                    Position.x = E_T.Position.X + E_T.Length
                    Position.y = E_T.Position.Y + E_T.Width / 2 - Width / 2
                    Vertical = True
                Case Zones.Direction.North
                    Position.x = E_T.Position.X + E_T.Length / 2 - Width / 2
                    Position.y = E_T.Position.Y + E_T.Width
                    Vertical = False
                Case Zones.Direction.South
                    Position.x = E_T.Position.X + E_T.Length / 2 - Width / 2
                    Position.y = E_T.Position.Y
                    Vertical = False
                Case Zones.Direction.West
                    Position.x = E_T.Position.X
                    Position.y = E_T.Position.Y + E_T.Width / 2 - Width / 2
                    Vertical = True
            End Select
            Position.z = E_F.Position.Z
        End If
        ' Clamps the position into the source zone's bounding box, so placements made against the
        ' destination's sides are pulled back onto the source. For a source spanning Y 0 to 10, a
        ' computed y of 12 becomes 10.
        If Position.y > E_F.Position.Y + E_F.Width Then Position.y = E_F.Position.Y + E_F.Width
        If Position.y < E_F.Position.Y Then Position.y = E_F.Position.Y
        If Position.x > E_F.Position.X + E_F.Length Then Position.x = E_F.Position.X + E_F.Length
        If Position.x < E_F.Position.X Then Position.x = E_F.Position.X
        ' Without an area polygon the box-based position stands, and Orintation and OffsetDistance
        ' keep their earlier values.
        If E_F.MyArea Is Nothing Then Exit Sub

        'Determine Wall Orintation at exit to be used for waypoint paths
        Dim Coordinates As List(Of Coordinate) = E_F.MyArea.Coordinates
        'Create list of points offset by the zone position
        Dim PerimeterPoints As New List(Of Coordinate)
        ' Area coordinates are zone-local; shifting them by the zone position lets them be
        ' compared with the absolute Position.
        For Each C As Coordinate In Coordinates
            PerimeterPoints.Add(New Coordinate(C.X + E_F.Position.X, C.Y + E_F.Position.Y))
        Next

        'Find distance of closest line that is perpendicular to exit
        Dim LineX1 As Coordinate
        Dim LineX2 As Coordinate
        ' ExitLocation holds the pre-snap point, which SortNearest measures candidates from.
        ExitLocation.X = Position.x
        ExitLocation.Y = Position.y
        ' For vertical openings, each polygon edge spanning the opening's Y yields a candidate at
        ' that edge's X for this Y, paired with the edge's end vertex. The candidate nearest the
        ' pre-snap point wins, which moves Position onto the actual wall even when the polygon is
        ' not the zone's box.
        If Vertical Then
            Dim PointStarts As New List(Of PointPairs)
            For i = 0 To PerimeterPoints.Count - 1
                Dim j As Integer = i + 1
                ' Wraps the last vertex to the first so the closing edge is tested.
                If j > PerimeterPoints.Count - 1 Then j = 0
                If ExitLocation.Y >= Math.Min(PerimeterPoints(i).Y, PerimeterPoints(j).Y) And ExitLocation.Y <= Math.Max(PerimeterPoints(i).Y, PerimeterPoints(j).Y) Then
                    LineX1.X = PerimeterPoints(i).X
                    LineX2.X = PerimeterPoints(j).X
                    LineX1.Y = PerimeterPoints(i).Y
                    LineX2.Y = PerimeterPoints(j).Y
                    Dim xintercept As Single
                    'xintercept=x1 + (y-y1)/(y2-y1) * (x2-x1)
                    xintercept = LineX1.X + (ExitLocation.Y - LineX1.Y) / (LineX2.Y - LineX1.Y) * (LineX2.X - LineX1.X)
                    ' A horizontal edge at exactly the opening's Y gives 0/0, so its end vertex's
                    ' X is used instead.
                    If Single.IsNaN(xintercept) Then xintercept = LineX2.X
                    ' A crossing exactly on the edge's start vertex is skipped; that vertex is
                    ' still offered by the previous edge, which ends there.
                    If xintercept = PerimeterPoints(i).X And ExitLocation.Y = PerimeterPoints(i).Y Then Continue For
                    PointStarts.Add(New PointPairs(New Coordinate(xintercept, ExitLocation.Y), PerimeterPoints(j), New Coordinate(0, 0)))
                End If
            Next
            PointStarts.Sort(AddressOf SortNearest)
            If PointStarts.Count > 0 Then
                Position.x = PointStarts(0).A.X
                Position.y = PointStarts(0).A.Y
                'Determine angle of wall
                Orintation = Math.Atan2(Position.x - PointStarts(0).B.X, Position.y - PointStarts(0).B.Y)
                If PointStarts(0).A.Y < PointStarts(0).B.Y Then Orintation -= Math.PI
            End If
            'If Vertical is required then Force vertical orintation regardless of nearest wall angle for stair exits
            If E_F.Type = Zones.ZoneType.Stair Then Orintation = 0
        Else
            ' Horizontal openings mirror the vertical case: edges spanning the opening's X give
            ' candidates at that X.
            Dim PointStarts As New List(Of PointPairs)
            For i = 0 To PerimeterPoints.Count - 1
                Dim j As Integer = i + 1
                If j > PerimeterPoints.Count - 1 Then j = 0
                If ExitLocation.X >= Math.Min(PerimeterPoints(i).X, PerimeterPoints(j).X) And ExitLocation.X <= Math.Max(PerimeterPoints(i).X, PerimeterPoints(j).X) Then
                    LineX1.X = PerimeterPoints(i).X
                    LineX2.X = PerimeterPoints(j).X
                    LineX1.Y = PerimeterPoints(i).Y
                    LineX2.Y = PerimeterPoints(j).Y
                    Dim yintercept As Single
                    'yintercept=y1 + (x-x1)/(x2-x1) * (y2-y1)
                    yintercept = LineX1.Y + (ExitLocation.X - LineX1.X) / (LineX2.X - LineX1.X) * (LineX2.Y - LineX1.Y)
                    ' A vertical edge at exactly the opening's X gives 0/0, so its end vertex's Y
                    ' is used instead.
                    If Single.IsNaN(yintercept) Then yintercept = LineX2.Y
                    If yintercept = PerimeterPoints(i).Y And ExitLocation.X = PerimeterPoints(i).X Then Continue For
                    PointStarts.Add(New PointPairs(New Coordinate(ExitLocation.X, yintercept), PerimeterPoints(j), New Coordinate(0, 0)))
                End If
            Next
            PointStarts.Sort(AddressOf SortNearest)
            If PointStarts.Count > 0 Then
                Position.x = PointStarts(0).A.X
                Position.y = PointStarts(0).A.Y
                'Determine angle of wall
                Orintation = Math.Atan2(Position.x - PointStarts(0).B.X, Position.y - PointStarts(0).B.Y)
                ' Subtracting π when A lies left of B makes the opening run toward increasing X.
                ' Example: A (2,5), B (8,5) give −π/2 − π, which is the same direction as π/2.
                If PointStarts(0).A.X < PointStarts(0).B.X Then Orintation -= Math.PI
            End If
            'If Vertical is required then Force vertical orintation regardless of nearest wall angle for stair exits
            If E_F.Type = Zones.ZoneType.Stair Then Orintation = Math.PI / 2
        End If

        ' Into a ramp, the opening sits at the ramp's start. For a looping ramp, that start lies
        ' on a circle whose radius makes Loops turns use up the horizontal length.
        If E_T.Type = Zones.ZoneType.Ramp Then
            Dim spinH As Single = 2 * Math.PI * (E_T.SpinHorz / 360) : Dim VertAngle As Single = 2 * Math.PI * (E_T.SpinVert / 360)
            If Math.Abs(E_T.Loops) > 0 Then
                'Determine Half loop and remainder
                Dim lastHorz As Single = spinH : Dim Horz As Single = 2 * Math.PI * (E_T.SpinVert / 360)
                Dim lenght_Traveled As Single = E_T.Length : Dim lengtht_horz As Single = lenght_Traveled * Math.Cos(Horz)
                ' Radius = horizontal length / Loops / 2π. Example: Length 62.83, SpinVert 0 and
                ' Loops 1 give r 10. With SpinHorz 0 and equal ramp and exit widths, X1 is 0 and
                ' y1 is 10 − 10 = 0, so Position lands on the ramp origin.
                Dim r As Single = (lengtht_horz / E_T.Loops) / Math.PI / 2
                Dim X1 As Single = Math.Sin(lastHorz) * (r + E_T.Width / 2 - Width / 2) : Dim y1 As Single = Math.Cos(lastHorz) * (r + E_T.Width / 2 - Width / 2) - r
                Position.x = E_T.Position.X + X1 : Position.y = E_T.Position.Y + y1
                Position.z = E_T.Position.Z
                Orintation = lastHorz
            Else
                Position.x = E_T.Position.X : Position.y = E_T.Position.Y : Position.z = E_T.Position.Z
                ' VB Case ranges are inclusive and the first match wins, so 45 and 135 fall into
                ' the lower band. Bands around 90° and 270° make the opening run along +X, shifted
                ' left by half its width to centre it on the ramp origin. A SpinHorz magnitude
                ' above 360 matches no band and leaves Vertical and Orintation as they were.
                Select Case Math.Abs(E_T.SpinHorz)
                    Case 0 To 45 : Vertical = True : Orintation = 0
                    Case 45 To 135 : Vertical = False : Orintation = Math.PI / 2 : Position.x = Position.x - Width / 2
                    Case 135 To 225 : Vertical = True : Orintation = 0
                    Case 225 To 315 : Vertical = False : Orintation = Math.PI / 2 : Position.x = Position.x - Width / 2
                    Case 315 To 360 : Vertical = True : Orintation = 0
                End Select
            End If
        End If

        ' Out of a ramp, the opening sits at the ramp's far end. For loops the angle advances by
        ' Loops full turns, and the height rises by Length·sin(SpinVert).
        If E_F.Type = Zones.ZoneType.Ramp Then
            'Horizontal Rotation Angle
            Dim spinH As Single = 2 * Math.PI * (E_F.SpinHorz / 360) : Dim VertAngle As Single = 2 * Math.PI * (E_F.SpinVert / 360)
            If Math.Abs(E_F.Loops) > 0 Then
                'Determine Half loop and remainder
                Dim lastHorz As Single = 2 * Math.PI * E_F.Loops + spinH : Dim Horz As Single = 2 * Math.PI * (E_F.SpinVert / 360)
                Dim lenght_Traveled As Single = E_F.Length : Dim lengtht_horz As Single = lenght_Traveled * Math.Cos(Horz)
                Dim r As Single = (lengtht_horz / E_F.Loops) / Math.PI / 2
                Dim X1 As Single = Math.Sin(lastHorz) * (r + E_F.Width / 2 - Width / 2) : Dim y1 As Single = Math.Cos(lastHorz) * (r + E_F.Width / 2 - Width / 2) - r
                Dim Z1 As Single = Math.Sin(VertAngle) * E_F.Length
                Position.x = E_F.Position.X + X1 : Position.y = E_F.Position.Y + y1 : Position.z = E_F.Position.Z + Z1
                Orintation = lastHorz
            Else
                ' Every branch reduces to X + Length·cos(spinH), Y + Length·sin(spinH), so here
                ' the angle is measured from +X, unlike Orintation. SpinHorz 90 gives (X, Y +
                ' Length). Negative angles take the first branch; angles above 2π match none and
                ' keep the earlier position.
                Select Case spinH
                    Case Is <= CSng(Math.PI / 2)
                        Position.x = E_F.Position.X + Math.Cos(spinH) * E_F.Length
                        Position.y = E_F.Position.Y + Math.Sin(spinH) * E_F.Length
                    Case Is <= CSng(Math.PI)
                        Position.x = E_F.Position.X - Math.Cos(spinH - Math.PI) * E_F.Length
                        Position.y = E_F.Position.Y - Math.Sin(spinH - Math.PI) * E_F.Length
                    Case Is <= CSng(3 * Math.PI / 2)
                        Position.x = E_F.Position.X + Math.Sin(spinH - 3 * Math.PI / 2) * E_F.Length
                        Position.y = E_F.Position.Y - Math.Cos(spinH - 3 * Math.PI / 2) * E_F.Length
                    Case Is <= CSng(2 * Math.PI)
                        Position.x = E_F.Position.X + Math.Cos(spinH - 2 * Math.PI) * E_F.Length
                        Position.y = E_F.Position.Y + Math.Sin(spinH - 2 * Math.PI) * E_F.Length
                End Select
                Select Case Math.Abs(E_F.SpinHorz)
                    Case 0 To 45 : Vertical = True : Orintation = 0
                    Case 45 To 135 : Vertical = False : Position.x = Position.x - Width / 2 : Orintation = Math.PI / 2
                    Case 135 To 225 : Vertical = True : Orintation = 0
                    Case 225 To 315 : Vertical = False : Position.x = Position.x - Width / 2 : Orintation = Math.PI / 2
                    Case 315 To 360 : Vertical = True : Orintation = 0
                End Select
                ' The height first rises by Length·tan(SpinVert), then the whole offset from the
                ' ramp start is rescaled to length Length. Example: SpinHorz 0, SpinVert 45° and
                ' Length 10 give offset (10, 0, 10) with magnitude 14.14, scaled to (7.07, 0,
                ' 7.07).
                Position.z = E_F.Position.Z + Math.Tan(VertAngle) * E_F.Length
                Dim mg As Single = (((Position.z - E_F.Position.Z) ^ 2 + (Position.y - E_F.Position.Y) ^ 2 + (Position.x - E_F.Position.X) ^ 2) ^ (1 / 2))
                Position.x = E_F.Position.X + (Position.x - E_F.Position.X) * (E_F.Length / mg)
                Position.y = E_F.Position.Y + (Position.y - E_F.Position.Y) * (E_F.Length / mg)
                Position.z = E_F.Position.Z + (Position.z - E_F.Position.Z) * (E_F.Length / mg)
            End If
        End If

        'Determine offsetdistance to increase exit coordinates to more siutable location- away from wall
        OffsetDistance = 1000
        ' Builds a line through the opening's midpoint along its normal (angle Orintation + π/2),
        ' reaching Width × 1000 each way. It keeps the shortest distance from the midpoint to any
        ' crossing with the destination's blockage polygon, on either side; 1000 doubles as the
        ' not-found value reset below. Ramp sources are skipped and end with 0.
        If Not E_T.MyArea Is Nothing And E_F.Type <> Zones.ZoneType.Ramp Then
            Dim X_() As Single = {0, 0} : Dim Y_() As Single = {0, 0}
            With Me
                Y_(0) = .Position.y + Math.Cos(.Orintation) * (.Width / 2) + Math.Cos(.Orintation + Math.PI / 2) * -.Width * 1000
                X_(0) = .Position.x + Math.Sin(.Orintation) * (.Width / 2) + Math.Sin(.Orintation + Math.PI / 2) * -.Width * 1000
                Y_(1) = .Position.y + Math.Cos(.Orintation) * (.Width / 2) + Math.Cos(.Orintation + Math.PI / 2) * .Width * 1000
                X_(1) = .Position.x + Math.Sin(.Orintation) * (.Width / 2) + Math.Sin(.Orintation + Math.PI / 2) * .Width * 1000
            End With
            Dim LineA As New VerticeData(X_(0), Y_(0))
            Dim LineB As New VerticeData(X_(1), Y_(1))
            Dim LineY1 As VerticeData
            Dim LineY2 As VerticeData
            Dim Dist As Single
            Dim InterSectPoint As VerticeData
            Dim NArea As Integer = 0
            ' Polygon vertices are destination-local and are shifted to absolute before
            ' intersecting; the index wraps so the closing edge is included.
            For Each xx As VerticeData In E_T.AreaPolygonWithBlockages
                Dim NArea1 As Integer
                If NArea < E_T.AreaPolygonWithBlockages.Count - 1 Then
                    NArea1 = NArea + 1
                Else
                    NArea1 = 0
                End If
                LineY1 = New VerticeData(E_T.AreaPolygonWithBlockages.Item(NArea).X + E_T.Position.X, E_T.AreaPolygonWithBlockages.Item(NArea).Y + E_T.Position.Y)
                LineY2 = New VerticeData(E_T.AreaPolygonWithBlockages.Item(NArea1).X + E_T.Position.X, E_T.AreaPolygonWithBlockages.Item(NArea1).Y + E_T.Position.Y)
                InterSectPoint = LineIntersection(LineA, LineB, LineY1, LineY2)
                If InterSectPoint IsNot Nothing Then
                    Dim StartP As New VerticeData(Me.Position.x + Math.Sin(Me.Orintation) * (Me.Width / 2), Me.Position.y + Math.Cos(Me.Orintation) * (Me.Width / 2))
                    Dist = Distance(StartP.X, InterSectPoint.X, StartP.Y, InterSectPoint.Y)
                    If Dist < OffsetDistance Then
                        OffsetDistance = Dist
                    End If
                End If
                NArea += 1
            Next
        End If
        If OffsetDistance = 1000 Then OffsetDistance = 0
    End Sub

    ''' <summary>
    ''' Segment–segment intersection in parametric form, where r and s are the fractions along each
    ''' segment. Parallel or collinear segments (denom 0) and crossings outside either segment
    ''' return Nothing. Example: (0,0)–(2,2) and (0,2)–(2,0) give denom −8, numer1 −4, r 0.5 and s
    ''' 0.5, so the result is (1,1).
    ''' </summary>
    Public Function LineIntersection(ByVal start1 As VerticeData, ByVal end1 As VerticeData, ByVal start2 As VerticeData, _
ByVal end2 As VerticeData) As VerticeData
        Dim denom As Single = ((end1.X - start1.X) * (end2.Y - start2.Y)) - ((end1.Y - start1.Y) * (end2.X - start2.X))
        If denom = 0 Then
            LineIntersection = Nothing
            Exit Function
        End If
        Dim numer1 As Single = ((start1.Y - start2.Y) * (end2.X - start2.X)) - _
        ((start1.X - start2.X) * (end2.Y - start2.Y))
        Dim numer2 As Single = ((start1.Y - start2.Y) * (end1.X - start1.X)) - _
        ((start1.X - start2.X) * (end1.Y - start1.Y))
        Dim r As Single = numer1 / denom
        Dim s As Single = numer2 / denom
        If (r < 0 OrElse r > 1) OrElse (s < 0 OrElse s > 1) Then
            LineIntersection = Nothing
            Exit Function
        End If
        LineIntersection = New VerticeData
        LineIntersection.X = start1.X + r * (end1.X - start1.X)
        LineIntersection.Y = start1.Y + r * (end1.Y - start1.Y)
    End Function
    ''' <summary>
    ''' Starts from E_F.ExitToStairLiftDirection and probes a point Gap outside the middle of each
    ''' side of E_F, in E_T's local coordinates. It returns the first side whose point lies inside
    ''' E_T's blockage polygon, trying East, North, South and West and wrapping. If no side fits,
    ''' four rotations bring it back to the starting side. A direction outside the four is returned
    ''' unchanged, and an exception returns the side reached so far.
    ''' </summary>
    Private Function GetDirectionFromLift(ByVal anArea As Areas, ByVal E_T As Zones, ByVal E_F As Zones) As Zones.Direction
        'Rotate around to see if the point beyond each side is inside the zone
        GetDirectionFromLift = E_F.ExitToStairLiftDirection
        Dim Gap As Single = 1
        'Try each direction and increase gap until pointie
        Try
            For i = 0 To 3
                Select Case GetDirectionFromLift
                    Case Zones.Direction.East
                        Dim x As Single = E_F.Position.X + E_F.Length - E_T.Position.X + Gap
                        Dim y As Single = E_F.Position.Y + E_F.Width / 2 - E_T.Position.Y
                        If IsPointInsidePolygon(E_T.AreaPolygonWithBlockages, x, y) = False Then GetDirectionFromLift = Zones.Direction.North Else Exit For
                    Case Zones.Direction.North
                        Dim x As Single = E_F.Position.X + E_F.Length / 2 - E_T.Position.X
                        Dim y As Single = E_F.Position.Y + E_F.Width - E_T.Position.Y + Gap
                        If IsPointInsidePolygon(E_T.AreaPolygonWithBlockages, x, y) = False Then GetDirectionFromLift = Zones.Direction.South Else Exit For
                    Case Zones.Direction.South
                        Dim x As Single = E_F.Position.X + E_F.Length / 2 - E_T.Position.X
                        Dim y As Single = E_F.Position.Y - E_T.Position.Y - Gap
                        If IsPointInsidePolygon(E_T.AreaPolygonWithBlockages, x, y) = False Then GetDirectionFromLift = Zones.Direction.West Else Exit For
                    Case Zones.Direction.West
                        Dim x As Single = E_F.Position.X - E_T.Position.X - Gap
                        Dim y As Single = E_F.Position.Y + E_F.Width / 2 - E_T.Position.Y
                        If IsPointInsidePolygon(E_T.AreaPolygonWithBlockages, x, y) = False Then GetDirectionFromLift = Zones.Direction.East Else Exit For
                End Select
            Next
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Orders PointPairs by ascending AvOffset.
    ''' </summary>
    Public Function SortDistance(ByVal A As PointPairs, ByVal B As PointPairs) As Integer
        If A.AvOffset > B.AvOffset Then
            Return 1
        ElseIf A.AvOffset < B.AvOffset Then
            Return -1
        ElseIf A.AvOffset = B.AvOffset Then
            Return 0
        End If
    End Function

    ''' <summary>
    ''' One egress step for this exit: it checks the on/off cycle, picks a crowd density, turns that
    ''' into a flow from the FlowRates curve, and moves whole people into ExitTo while the
    ''' destination has room. GetLocalDensity is called here except for feeder zones, so
    ''' NearPeopleToward is fresh when people are removed.
    ''' </summary>
    Public Sub e_MovePeopleThroughExit(ByVal aZone As Zones, ByVal t As Integer, ByVal TTAMdata As TTAMAnalysis)
        '-Determines exit average density (string within +/- range- read in string et cetra
        '-If exit density < min density; then move all people
        '    If between min and crushing density determine people to be moved based on lowest density exit first.
        '- If exit density > Crushing density; calc for all people- recalc exit density 'may resuly in negative exit density
        '    relating to the fly in a sandy that is being pushed away from the centre of the sand (edge or the sand?)- may result in
        '    more people moved from exit than possible in time step- assume people move in sequence and no negatives permitted

        'assume that density and exit densities are  approx equal on initiation; if there is a large descrepancies then consider reviewing 'code
        Dim flowRateactual As Integer
        Dim tNow As Single = t * Options.Analysis.TimeStepSmk
        ' Before OnOff.Start nothing moves and t(t) is left untouched.
        If tNow <= OnOff.Start Then Exit Sub
        ' A cycle of zero length leaves the exit open after Start.
        If OnOff.On_ + OnOff.Off > 0 Then
            tNow -= OnOff.Start
            ' Worked numbers: Start 10, On_ 30, Off 20, t × TimeStepSmk 75. Then tNow is 65, the
            ' cycle is 50, WholeCycles is 1 and D is 15. Since 15 ≤ 30, the exit is open.
            Dim WholeCycles As Integer = Int(tNow / (OnOff.On_ + OnOff.Off))
            Dim D As Single = tNow - WholeCycles * (OnOff.On_ + OnOff.Off)
            ' While the exit is closed the step ends here, with no flow and no change to
            ' RemainderPopulation.
            If D > OnOff.On_ Then
                Me.t(t).Off_t = True
                Exit Sub
            Else
                Me.t(t).Off_t = False
            End If
        End If
        Dim Density As Single
        ' Stairs and lifts take the higher of the local and whole-zone densities. Feeder zones use
        ' the optimum density, which the curve below maps to exactly FlowRates.Optimum because
        ' sin(π/2) = 1.
        If aZone.Type = Zones.ZoneType.Stair Or aZone.Type = Zones.ZoneType.Lift Then
            Density = Math.Max(Me.GetLocalDensity(t, TTAMdata), aZone.Density)
        ElseIf ExitFrom.FeederZone = True Then
            Density = FlowDensitys.Optimum
        Else
            Density = GetLocalDensity(t, TTAMdata)
        End If
        Me.t(t).Density = Density
        Dim Flowrate As Single
        ' Piecewise flow: flat at Moderate, a sine ease up to Optimum, a sine ease down toward
        ' Crush, then flat. The thresholds must ascend, or a density can match no case and
        ' Flowrate stays 0. A density on a boundary takes the earlier case.
        Select Case Density
            Case Is <= FlowDensitys.Moderate 'Low density flow rate
                Flowrate = FlowRates.Moderate
            Case FlowDensitys.Moderate To FlowDensitys.Optimum 'translatory function to optimum range
                ' Example: density thresholds 0.5 and 2, density 1.25 and SlopeFactor 1 give a
                ' fraction of 0.5 and sin(π/4) ≈ 0.707. With flows 0.8 and 1.2 the result is 0.8 +
                ' 0.4 × 0.707 ≈ 1.08 persons per step.
                Flowrate = FlowRates.Moderate + (FlowRates.Optimum - FlowRates.Moderate) * (Math.Sin((Density - FlowDensitys.Moderate) / (FlowDensitys.Optimum - FlowDensitys.Moderate) * Math.PI / 2)) ^ Options.Egress.SlopeFactor
            Case FlowDensitys.Optimum To FlowDensitys.Crush
                ' With ModelFireAffected, the full crush-side flow is kept only when the
                ' destination is no denser than this zone or this zone is fire affected. Otherwise
                ' the curve falls to zero at Crush, floored at a fifth of the crush flow.
                If Options.Egress.ModelFireAffected = True Then
                    If ExitTo.Density <= aZone.Density Or aZone.FireAffected = True Then
                        ' Both differences are negative below Crush, so the fraction runs from 1
                        ' at Optimum to 0 at Crush, and the flow runs from Optimum down to Crush.
                        Flowrate = FlowRates.Crush + (FlowRates.Optimum - FlowRates.Crush) * (Math.Sin((Density - FlowDensitys.Crush) / (FlowDensitys.Optimum - FlowDensitys.Crush) * Math.PI / 2)) ^ Options.Egress.SlopeFactor
                    Else
                        Flowrate = 0 + (FlowRates.Optimum - 0) * (Math.Sin((Density - FlowDensitys.Crush) / (FlowDensitys.Optimum - FlowDensitys.Crush) * Math.PI / 2)) ^ Options.Egress.SlopeFactor
                        If Flowrate < FlowRates.Crush / 5 Then Flowrate = FlowRates.Crush / 5
                    End If
                Else
                    Flowrate = FlowRates.Crush + (FlowRates.Optimum - FlowRates.Crush) * (Math.Sin((Density - FlowDensitys.Crush) / (FlowDensitys.Optimum - FlowDensitys.Crush) * Math.PI / 2)) ^ Options.Egress.SlopeFactor
                End If
            Case Is >= FlowDensitys.Crush
                If Options.Egress.ModelFireAffected = True Then
                    If ExitTo.Density <= aZone.Density Or aZone.FireAffected = True Then
                        Flowrate = FlowRates.Crush
                    Else
                        Flowrate = FlowRates.Crush / 5
                    End If
                Else
                    Flowrate = FlowRates.Crush
                End If
        End Select
        ' Logged per unit width per second before the remainder is added: 1.17 persons per step
        ' through Width 0.9 with a 1 s step logs 1.3.
        Me.t(t).Flowrate = Flowrate / Width / (Options.Analysis.TimeStepSmk * Options.Analysis.TimeStepEgressInteger) 'i.e. persons/second
        ' Adds the carried fraction, then never tries to move more people than the zone holds.
        Flowrate += Me.RemainderPopulation
        If Flowrate > aZone.NumPeople Then Flowrate = aZone.NumPeople
        ' Out of a ramp, everyone near the exit is offered at once, overriding the rate and the
        ' cap above.
        If ExitFrom.Type = Zones.ZoneType.Ramp Then Flowrate = NearPeopleToward.Count
        ' People cross only while both the destination zone's density and the away-side density
        ' stay below MaxDensity, except from feeder zones. The fractional part is carried: a flow
        ' of 2.7 moves 2 and keeps 0.7, and with 1.17 next step the total of 1.87 moves 1 and
        ' keeps 0.87. A flow under 1 is carried whole.
        If Math.Max(ExitTo.Density, ExitAwayDensity) < Options.Egress.MaxDensity Or ExitFrom.FeederZone = True Then
            'Adjust Population level for floor by rounding down population when moving occupants
            If Flowrate < 1 Then
                Me.RemainderPopulation = Flowrate
            Else
                Me.RemainderPopulation = Flowrate - Int(Flowrate)
            End If
            Dim NMove As Integer = Int(Flowrate)
            ' Stairs remove their next person without the near list. Lifts unload only when docked
            ' with ExitTo as destination, and floors and ramps board a lift only when it is docked
            ' with ExitFrom as destination. When a lift check fails the loop moves nobody, and
            ' only the fractional part set above reaches the next step.
            For j As Integer = 1 To NMove
                Select Case aZone.Type
                    Case Zones.ZoneType.Stair
                        ExitTo.e_AddPerson(aZone.e_RemovePerson(t, flowRateactual), t, aZone, Me, TTAMdata)
                    Case Zones.ZoneType.Lift
                        If aZone.Lift.Docked And aZone.Lift.myDestinationZone Is ExitTo Then ExitTo.e_AddPerson(aZone.e_RemovePerson(t, NearPeopleToward, AlwaysTake, flowRateactual), t, aZone, Me, TTAMdata)
                    Case Zones.ZoneType.Floor, Zones.ZoneType.Ramp
                        If ExitTo.Type = Zones.ZoneType.Lift Then
                            If ExitTo.Lift.Docked And ExitFrom Is ExitTo.Lift.myDestinationZone Then ExitTo.e_AddPerson(aZone.e_RemovePerson(t, NearPeopleToward, AlwaysTake, flowRateactual), t, aZone, Me, TTAMdata)
                        Else
                            ExitTo.e_AddPerson(aZone.e_RemovePerson(t, NearPeopleToward, AlwaysTake, flowRateactual), t, aZone, Me, TTAMdata)
                        End If
                End Select
            Next
            ' A step with movement releases everyone frozen in earlier blocked steps.
            For Each Person_ As Person In PeopleToStop
                Person_.Egress.Stop_ = False
            Next
            PeopleToStop.Clear()
        Else 'Next block increases flow to ensure people in exit don't get jammed inside exits
            'Get total number of people inside exit that ar ein the process of exciting- flow into exit
            'Add any people in zone that are trying to enter the exit
            For Each Person_ As Person In NearPeopleToward
                'Milling behavioural protocol
                If Not PeopleToStop.Contains(Person_) Then PeopleToStop.Add(Person_)
                ' While blocked, each person near the exit and everyone in their NearPeople is
                ' stopped and recorded once in PeopleToStop, so the release above can undo it.
                Person_.Egress.Stop_ = True
                For Each Person1_ As Person In Person_.Egress.NearPeople
                    Person1_.Egress.Stop_ = True
                    If Not PeopleToStop.Contains(Person1_) Then PeopleToStop.Add(Person1_)
                Next
            Next
        End If

        ' flowRateactual starts at 0 and holds whatever the removal calls left in it, so a blocked
        ' step records 0.
        Me.t(t).FlowrateActual = flowRateactual
    End Sub

    ''' <summary>
    ''' Rebuilds NearPeopleToward and both directional densities, then returns the density the flow
    ''' curve uses. Lift shafts take everyone in the lift car and ramps take the whole zone
    ''' population; other zones scan the people standing in NearExitCells. It also has side effects:
    ''' it may reallocate nearby people to other exits, and it registers lift calls.
    ''' </summary>
    Public Function GetLocalDensity(ByVal t As Integer, ByVal TTAMdata As TTAMAnalysis) As Single
        NearPeopleToward.Clear()
        ExitTowardDensity = 0 : ExitAwayDensity = 0
        If ExitFrom.Type = Zones.ZoneType.LiftShaft Then
            NearPeopleToward.AddRange(ExitFrom.Lift.myLift.Population)
        ElseIf ExitFrom.Type = Zones.ZoneType.Ramp Then
            NearPeopleToward.AddRange(ExitFrom.Population)
        Else
            For Each ZoneCell_ As ZoneCell In Waypoint.NearExitCells
                For Each Person_ As Person In ZoneCell_.People
                    With Person_.Egress
                        ' People whose current zone is the source raise the toward density;
                        ' everyone else in those cells raises the away density.
                        If Person_.Egress.CurrentZone Is ExitFrom Then
                            ExitTowardDensity = Math.Max(ExitTowardDensity, Person_.Egress.LocalDensity)
                            ' AlwaysTake makes every nearby source-zone person count; otherwise
                            ' only those whose target exit shares this exit's AllocationType
                            ' count.
                            If Me.AlwaysTake Or (.ExitTowards IsNot Nothing AndAlso Me.AllocationType = .ExitTowards.AllocationType) Then
                                'Don't count people heading towards different exit types
                                NearPeopleToward.Add(Person_)
                            End If
                        Else
                            ExitAwayDensity = Math.Max(ExitAwayDensity, Person_.Egress.LocalDensity)
                        End If
                        'If person isn't stubborn and exit destination is colder than person location and person can use other exits
                        If ExitTo.smk_t.K > Person_.Egress.CurrentZone.smk_t.K And Person_.Tenability.Stuborn = False And Person_.Egress.CurrentZone.ExitTo_.Count > 0 Then
                            ' Reallocation runs when ExitTo.smk_t.K exceeds the value for the
                            ' person's current zone, the person is not yet Stuborn, and their zone
                            ' has other exits. Setting Stuborn afterwards lets this happen at most
                            ' once per person.
                            Person_.Egress.CurrentZone.e_AllocateNewExit(Person_, t, TTAMdata, Me, False)
                            Person_.Tenability.Stuborn = True
                        End If
                    End With
                Next
            Next
        End If

        Dim Density As Single = Math.Max(ExitTowardDensity, ExitAwayDensity)
        ' For lift shafts and ramps the density is a plain headcount over net area: 12 people on a
        ' net area of 8 give 1.5.
        If ExitFrom.Type = Zones.ZoneType.LiftShaft Or ExitFrom.Type = Zones.ZoneType.Ramp Then
            Density = (NearPeopleToward.Count / ExitFrom.Area_Nett)
        End If
        ' A stair, lift or ramp destination raises the result to its own occupancy density if that
        ' is higher.
        If ExitTo.Type = Zones.ZoneType.Stair Or ExitTo.Type = Zones.ZoneType.Lift Or ExitTo.Type = Zones.ZoneType.Ramp Then
            If ExitTo.Population.Count / ExitTo.Area_Nett > Density Then Density = ExitTo.Population.Count / ExitTo.Area_Nett
        End If
        ' Registers a call from the source zone, at most once, while anyone waits for a lift.
        If Me.ExitTo.Type = Zones.ZoneType.Lift And NearPeopleToward.Count > 0 Then
            If Not ExitTo.Lift.myLiftCalls.Contains(Me.ExitFrom) Then ExitTo.Lift.myLiftCalls.Add(Me.ExitFrom)
        End If
        ' Ascending Egress.TD, so the people with the smallest TD come first when the list is
        ' handed to e_RemovePerson.
        NearPeopleToward.Sort(AddressOf SortNearPeople)
        Return Density
    End Function

    Private Function SortNearPeople(ByVal x As Person, ByVal y As Person) As Integer
        If x.Egress.TD < y.Egress.TD Then Return -1
        If x.Egress.TD > y.Egress.TD Then Return 1
        If x.Egress.TD = y.Egress.TD Then Return 0
    End Function

#Region "Exit Coordinating"
    ''' <summary>
    ''' Builds the waypoint grid for a floor zone; other zone types, and zones without an area or
    ''' cells, return without building it. The numbered steps must run in order. Cells come before
    ''' blockages, and neighbours before any direction. Line-of-sight seeds (3) come before growth
    ''' (4), and TD from growth comes before directions (5) and search radii (6). Step 2's
    ''' CellsWithFewNeighbours feeds the perimeter step (7). Position and Orintation must already be
    ''' set by SetExitLocation.
    ''' </summary>
    Public Sub SetExitWayPoints(ByVal aZone As Zones, ByVal TTAMdata As TTAMAnalysis)
        If aZone.MyArea Is Nothing Then Exit Sub
        If aZone.Type <> Zones.ZoneType.Floor Then Exit Sub
        If aZone.Cells.Length = 0 Then Exit Sub
        'Redim Cells
        ReDim Waypoint.Cells(UBound(aZone.Cells, 1), UBound(aZone.Cells, 2))
        '1a
        CreateAllCells_1a(aZone, TTAMdata)
        '1b
        CheckBlockages_1b(aZone)
        '2
        ExitCell.AddCellNeighbours_2(Waypoint.Cells, Waypoint.CellsWithFewNeighbours)
        '3
        SetDirectionStraightToExit_3(aZone)
        '4
        GrowFromParent_4(aZone, TTAMdata)
        '5
        SetInitialDirections_5(TTAMdata)
        '6
        AddCellsTowardsExit_6()
        '7
        SetPerimeterPoints_7(aZone)

    End Sub

    ''' <summary>
    ''' Creates one ExitCell per non-empty zone cell at the same index. It then inserts the
    ''' opening's midpoint, in zone-local coordinates, into Waypoint.PerimeterPoints after the first
    ''' edge whose bounding box contains it.
    ''' </summary>
    Public Sub CreateAllCells_1a(ByVal aZone As Zones, ByVal TTAMdata As TTAMAnalysis)
        '1a
        For i = 0 To UBound(aZone.Cells, 1)
            For j = 0 To UBound(aZone.Cells, 2)
                If aZone.Cells(i, j) IsNot Nothing Then
                    Waypoint.Cells(i, j) = New ExitCell(aZone.Cells(i, j).X, aZone.Cells(i, j).Y, i, j, aZone.Cells(i, j), TTAMdata.TTAM_rnd, Me.Options)
                    Waypoint.AllCells.Add(Waypoint.Cells(i, j))
                End If
            Next
        Next
        'Add point Perimeter Points for each exit
        Dim X As Single = Me.Position.x - aZone.Position.X
        Dim y As Single = Me.Position.y - aZone.Position.Y
        X += Math.Sin(Me.Orintation) * Me.Width / 2
        y += Math.Cos(Me.Orintation) * Me.Width / 2

        ' PerimeterPoints is rebuilt from the area's coordinates on every call.
        Waypoint.PerimeterPoints.Clear()
        Waypoint.PerimeterPoints.AddRange(aZone.MyArea.Coordinates)
        Dim NextIndex As Integer
        Dim PointStart As Coordinate
        Dim PointEnd As Coordinate
        Dim Orintation As Single
        For i_index = 0 To Waypoint.PerimeterPoints.Count - 1
            NextIndex = i_index + 1
            If NextIndex > Waypoint.PerimeterPoints.Count - 1 Then NextIndex = 0
            PointStart = Waypoint.PerimeterPoints.Item(i_index)
            PointEnd = Waypoint.PerimeterPoints.Item(NextIndex)
            ' A bounding-box test, not an exact on-segment test, so on a sloped edge any point
            ' inside the edge's box matches.
            If y >= Math.Min(PointStart.Y, PointEnd.Y) And y <= Math.Max(PointStart.Y, PointEnd.Y) _
            And X >= Math.Min(PointStart.X, PointEnd.X) And X <= Math.Max(PointStart.X, PointEnd.X) Then
                Orintation = Math.Atan2(PointEnd.X - PointStart.X, PointEnd.Y - PointStart.Y)
                Exit For
            End If
        Next
        Dim PointOrigin As New Coordinate(X, y)
        Dim Coords As New List(Of Coordinate)
        Coords.Add(PointOrigin)
        ' If no edge matches, the wrap on the last pass leaves NextIndex at 0. Both that case and
        ' a match on the closing edge become Count here, so the midpoint is appended at the end.
        If NextIndex = 0 Then NextIndex = Waypoint.PerimeterPoints.Count

        Waypoint.PerimeterPoints.InsertRange(NextIndex, Coords)
    End Sub


    ''' <summary>
    ''' Rasterises every MyWalls segment onto the grid. Endpoints are floored, and the segment is
    ''' walked in 0.1 steps from four corner offsets of ±0.25. Each rounded position marks its cell
    ''' Blocked and its zone cell IsWall. Any cell whose zone cell is already a wall is blocked too,
    ''' and an exception ends the method with whatever was marked so far.
    ''' </summary>
    Public Sub CheckBlockages_1b(ByVal aZone As Zones)
        '1b
        Dim Dist As Single
        Dim WallDir As Single
        Dim EdgeX As Integer
        Dim EdgeY As Integer
        Dim xOffset As Single
        Dim yOffset As Single
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Try
            If MyWalls.WallCoordinates Is Nothing = False Then
                For Each aWall As List(Of Coordinate) In MyWalls.WallCoordinates
                    For i = 0 To aWall.Count - 2
                        Dim j = i + 1
                        ' Example: a wall from (2.7,1) to (2.7,4) floors to (2,1)–(2,4), giving
                        ' Dist 3 and WallDir 0. The ±0.25 offsets round back to column 2 and to
                        ' rows 1 through 4, so cells (2,1) to (2,4) are blocked.
                        x1 = Int(aWall(i).X + 0)
                        y1 = Int(aWall(i).Y + 0)
                        x2 = Int(aWall(j).X + 0)
                        y2 = Int(aWall(j).Y + 0)
                        Dist = Distance(x1, x2, y1, y2)
                        WallDir = Math.Atan2(x2 - x1, y2 - y1)
                        For WallOffset = 0 To 3
                            Select Case WallOffset
                                Case 0 : xOffset = -1 * 1 / 4 : yOffset = -1 * 1 / 4
                                Case 1 : xOffset = -1 * 1 / 4 : yOffset = 1 * 1 / 4
                                Case 2 : xOffset = 1 * 1 / 4 : yOffset = 1 * 1 / 4
                                Case 3 : xOffset = 1 * 1 / 4 : yOffset = -1 * 1 / 4
                            End Select
                            For DistOffset As Single = 0 To Dist Step 0.1
                                EdgeX = CInt(x1 + Math.Sin(WallDir) * DistOffset + xOffset)
                                EdgeY = CInt(y1 + Math.Cos(WallDir) * DistOffset + yOffset)
                                If EdgeX >= 0 And EdgeY >= 0 AndAlso _
                                EdgeX <= UBound(Waypoint.Cells, 1) And EdgeY <= UBound(Waypoint.Cells, 2) AndAlso Waypoint.Cells(EdgeX, EdgeY) IsNot Nothing Then
                                    Waypoint.Cells(EdgeX, EdgeY).Blocked = True
                                    If Waypoint.Cells(EdgeX, EdgeY).myZoneCell IsNot Nothing Then
                                        Waypoint.Cells(EdgeX, EdgeY).myZoneCell.IsWall = True
                                    End If
                                End If
                            Next
                        Next
                    Next
                Next
            End If
            For Each ExitCell_ As ExitCell In Waypoint.AllCells
                If ExitCell_.myZoneCell.IsWall = True Then ExitCell_.Blocked = True
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Seeds the grid with cells that can see the opening and points each seed's Parent one unit
    ''' along its direction. It then clears every cell with no seeded neighbour, so a lone seed is
    ''' dropped and only seeds touching other seeds survive.
    ''' </summary>
    Private Sub SetDirectionStraightToExit_3(ByVal aZone As Zones)
        'Find cells between this cell and exit that are open- count average distance between cells- follow cell back to parent.
        SetInitialDirections(Waypoint, aZone, Me)
        For Each Cell_ As ExitCell In Waypoint.AllCells
            If Cell_.DirectionSet = True Then
                Cell_.Parent = CellTowards(Cell_, Cell_.Direction)
            End If
        Next
        For Each Cell_ As ExitCell In Waypoint.AllCells
            Dim Known As Boolean = False
            For Each Neighbour As ExitCell In Cell_.NeighbouringCells
                If Neighbour.DirectionSet = True Then
                    Known = True : Exit For
                End If
            Next
            If Known = False Then
                Cell_.Parent = Nothing
                Cell_.DirectionSet = False
                Cell_.TD = 0
                Cell_.Direction = Nothing

            End If
        Next
    End Sub

    ''' <summary>
    ''' A cell becomes a seed only if straight lines from four points, offset ±0.45 in x and y from
    ''' its X,Y, all reach the opening's midpoint. Seeds get TD as the straight distance to the
    ''' midpoint and a Direction pointing at it in the (sin, cos) convention. An exception stops the
    ''' marking partway.
    ''' </summary>
    Private Sub SetInitialDirections(ByRef Waypoint As Waypoints, ByVal aZone As Zones, ByVal aExit As Exits)
        'Set the initial direction for those cells that can see the exit.
        Dim CanSeeExit As Boolean
        Dim ExitArea As New VerticeData(aExit.Position.x + Math.Sin(aExit.Orintation) * (aExit.Width / 2), aExit.Position.y + Math.Cos(aExit.Orintation) * (aExit.Width / 2))
        Try
            For Each Cell_ As ExitCell In Waypoint.AllCells
                'Check if direction can see exit
                With Cell_
                    If .myZoneCell IsNot Nothing Then
                        CanSeeExit = True
                        Dim X_cell_Offset As Single
                        Dim y_cell_Offset As Single
                        For c = 0 To 3
                            Select Case c
                                Case 0 : X_cell_Offset = -0.45 : y_cell_Offset = -0.45
                                Case 1 : X_cell_Offset = -0.45 : y_cell_Offset = 0.45
                                Case 2 : X_cell_Offset = 0.45 : y_cell_Offset = 0.45
                                Case 3 : X_cell_Offset = 0.45 : y_cell_Offset = -0.45
                            End Select
                            ' The sight test takes absolute points: the cell's local X,Y plus the
                            ' zone position and the corner offset.
                            If Not DirectWayPoint.CanSeeExit(aExit, aZone, aZone.Position.X + .X + X_cell_Offset, aZone.Position.Y + .Y + y_cell_Offset, ExitArea.X, ExitArea.Y) Then CanSeeExit = False : Exit For
                        Next
                        If CanSeeExit = True Then
                            .TD = Distance(ExitArea.X, .X + aZone.Position.X, ExitArea.Y, .Y + aZone.Position.Y)
                            .Direction = Math.Atan2(ExitArea.X - (.X + aZone.Position.X), ExitArea.Y - (.Y + aZone.Position.Y))
                            .DirectionSet = True
                        End If
                    End If
                End With
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Grows parents outward from the seeds. The first front is every open, unseeded cell next to a
    ''' seed; each is parented to the first seeded neighbour in list order, with TD = neighbour TD +
    ''' step length. In each round every front cell claims all neighbours that still lack a Parent
    ''' and gives them TD one step further. A cell keeps the first parent that reaches it, and its
    ''' TD is never lowered.
    ''' </summary>
    Private Sub GrowFromParent_4(ByVal aZone As Zones, ByVal TTAMdata As TTAMAnalysis)
        'Grow from Parent Cell
        Dim AddCells As New List(Of ExitCell)
        Dim CellsSearch As New List(Of ExitCell)
        'NewCells list are cells add to completed cells at the end of the previous grow
        Dim ExpandFromList As New List(Of ExitCell)
        Dim NewCells As New List(Of ExitCell)
        For Each aCell As ExitCell In Waypoint.AllCells ' ZoneCells_List
            If aCell.DirectionSet = False And aCell.Blocked = False Then
                'List up to 4 cells and determine which cell is parent if closest direction
                For Each Neighbour As ExitCell In aCell.NeighbouringCells
                    If Neighbour.DirectionSet = True Then
                        aCell.Parent = Neighbour
                        aCell.TD = Neighbour.TD + Distance(aCell.X, Neighbour.X, aCell.Y, Neighbour.Y)
                        ExpandFromList.Add(aCell)
                        Exit For
                    End If
                Next Neighbour
            End If
        Next
        ' Random values, drawn from the shared generator in front order, decide the starting
        ' order.
        For Each aCell As ExitCell In ExpandFromList
            aCell.rndValue = TTAMdata.TTAM_rnd.NextDouble
        Next
        ' With no seed, the cell nearest ExitLocation is used, whatever ExitLocation holds at this
        ' point. Without a Parent it would not expand, so it is made its own.
        If ExpandFromList.Count = 0 Then
            Waypoint.AllCells.Sort(AddressOf SortCellsNearest)
            ExpandFromList.Add(Waypoint.AllCells.Item(0))
            If ExpandFromList(0).Parent Is Nothing Then ExpandFromList(0).Parent = ExpandFromList(0)
        End If
        ' The ExitCell overload of SortCellsRnd is chosen, which orders by rndValue descending.
        ExpandFromList.Sort(AddressOf SortCellsRnd)
        CellsSearch.Clear()
        CellsSearch.AddRange(ExpandFromList)
        Dim LoopCount As Integer
        While CellsSearch.Count > 0
            ' Each round advances the front by one neighbour step, so the cap limits growth to
            ' 1000 steps from the seeds.
            LoopCount += 1 : If LoopCount > 1000 Then Exit While
            ' Every front cell has a Parent here, since the first front was parented above and
            ' ActivateNeighbours parents each cell it adds.
            For Each Cell_ As ExitCell In CellsSearch
                If Cell_.Parent IsNot Nothing Then
                    ActivateNeighbours(Cell_, AddCells)
                    NewCells.Add(Cell_)
                End If
            Next
            For Each Cell_ As ExitCell In NewCells
                CellsSearch.Remove(Cell_)
            Next

            For Each Cell_ As ExitCell In AddCells
                CellsSearch.Add(Cell_)
            Next


            ' Processing the front in ascending TD lets lower-TD cells claim shared neighbours
            ' first.
            CellsSearch.Sort(AddressOf SortCellsTD)

            NewCells.Clear() : AddCells.Clear()
        End While
    End Sub

    ''' <summary>
    ''' Gives every unseeded cell a Direction in three passes. Pass one aims at the middle of the
    ''' first arc of reachable cells on a random circle, or at the Parent when no arc is found. Pass
    ''' two averages a 2.5-weighted Parent bearing with the neighbours' pass-one directions into
    ''' AverageDirection, and pass three adopts that average and re-points Parent one unit along it.
    ''' Seeds keep the direction from SetInitialDirections.
    ''' </summary>
    Private Sub SetInitialDirections_5(ByVal TTAMdata As TTAMAnalysis)
        'ZoneCells_List
        Dim CellAveDir As ExitCell
        Dim Neighbour_Old As ExitCell = Nothing
        For Each ParentCell As ExitCell In Waypoint.AllCells
            If ParentCell.DirectionSet = False Then
                Try
                    'Must be a better way of doing it- think
                    Dim Gap As Single = 3 + (TTAMdata.TTAM_rnd.NextDouble * (6 - 3))
                    Dim Found_ As Boolean = False
                    Dim X1 As Single = Single.MaxValue
                    Dim y1 As Single = Single.MaxValue
                    Dim X2 As Single = Single.MinValue
                    Dim y2 As Single = Single.MinValue
                    ' Probes lie on a circle of random radius Gap between 3 and 6, spaced 0.8
                    ' units of arc apart. Example: Gap 4 gives a step of 0.2 rad. Two full turns
                    ' let an arc that straddles angle 0 be found whole. Each cell's sweep starts
                    ' as if after a found cell, so an arc starts only after one of its own misses.
                    Neighbour_Old = ParentCell
                    For ang As Single = 0 To Math.PI * 4 Step Math.PI * 2 / (Gap * 2 * Math.PI) * 0.8
                        Dim Neighbour As ExitCell = CellTowardsExit(ParentCell, ang, Gap)
                        If Neighbour IsNot Nothing And Neighbour_Old Is Nothing And Found_ = False Then
                            X1 = Neighbour.X : y1 = Neighbour.Y
                            Found_ = True
                        ElseIf Neighbour Is Nothing And Found_ = True Then
                            X2 = Neighbour_Old.X : y2 = Neighbour_Old.Y
                            Exit For
                        End If
                        Neighbour_Old = Neighbour
                    Next
                    ' A sentinel left unchanged means the sweep either never started an arc or
                    ' never closed one, so the method falls back to the bearing toward Parent;
                    ' chkAngle gives that bearing in degrees.
                    If X1 = Single.MaxValue Or y1 = Single.MaxValue Or X2 = Single.MinValue Or y2 = Single.MinValue Then
                        ParentCell.Direction = ParentCell.chkAngle(ParentCell.Parent) * (Math.PI / 180)
                        Continue For
                    End If
                    ' Aims at the midpoint between the arc's first and last reachable cells.
                    Dim dirX As New VerticeData(X1 + (X2 - X1) / 2, y1 + (y2 - y1) / 2)
                    ParentCell.Direction = Math.Atan2(dirX.X - ParentCell.X, dirX.Y - ParentCell.Y)
                Catch ex As Exception
                    ' After an exception the Parent bearing is used only if a Parent exists;
                    ' otherwise Direction is left as it was.
                    If ParentCell.Parent IsNot Nothing Then
                        ParentCell.Direction = ParentCell.chkAngle(ParentCell.Parent) * (Math.PI / 180)
                    End If
                End Try
            End If
        Next
        Dim xx As Single
        Dim yy As Single
        ' Pass two reads only pass-one Direction values, since no Direction changes until pass
        ' three.
        For Each ParentCell As ExitCell In Waypoint.AllCells
            If ParentCell.DirectionSet = False Then
                If ParentCell.Parent IsNot Nothing Then
                    xx = Math.Sin(ParentCell.chkAngle(ParentCell.Parent) * (Math.PI / 180)) * 2.5
                    yy = Math.Cos(ParentCell.chkAngle(ParentCell.Parent) * (Math.PI / 180)) * 2.5
                Else
                    xx = 0 : yy = 0
                End If
                Dim ParentTD As Single = ParentCell.TD
                Dim Count As Integer = 1
                For Each ChildCell As ExitCell In ParentCell.NeighbouringCells
                    xx += Math.Sin(ChildCell.Direction)
                    yy += Math.Cos(ChildCell.Direction)
                    If ChildCell.TD > 0 Then
                        ParentTD += ChildCell.TD : Count += 1
                    End If
                Next
                ' Example: a Parent bearing of +Y gives (0, 2.5); two neighbours, both pointing
                ' +X, add (2, 0), so AverageDirection is Atan2(2, 2.5) ≈ 0.67 rad.
                ParentCell.AverageDirection = Math.Atan2(xx, yy)
            End If
        Next
        For Each ParentCell As ExitCell In Waypoint.AllCells
            If ParentCell.DirectionSet = False Then
                CellAveDir = ParentCell
                CellAveDir.Direction = ParentCell.AverageDirection
                ' CellTowards clamps to the grid, so the new Parent is the cell one unit along the
                ' direction, an empty slot (Nothing), or the cell itself.
                CellAveDir.Parent = CellTowards(ParentCell, ParentCell.Direction)
                CellAveDir = Nothing
            End If
        Next
        ' Every cell, seed or not, ends with its neighbours in the order
        ' ParentCell.SortNeighboursByTD gives.
        For Each ParentCell As ExitCell In Waypoint.AllCells
            'sort neighbours by td increasing order
            ParentCell.NeighbouringCells.Sort(AddressOf ParentCell.SortNeighboursByTD)
        Next
    End Sub

    ''' <summary>
    ''' Returns the cell Offset units from aCell along Direction. It returns Nothing unless that
    ''' cell is inside the grid, present, open, has a zone cell, and has a TD no greater than
    ''' aCell's. Beyond TD 5, SameDirection must also hold, and the cell must be no denser than
    ''' aCell and under three quarters of MaxDensity. Finally the two cells must see each other;
    ''' coordinates are shifted by ExitFrom's position, so the grid must belong to ExitFrom.
    ''' </summary>
    Public Function CellTowardsExit(ByVal aCell As ExitCell, ByVal Direction As Single, ByVal Offset As Single) As ExitCell
        Dim Xval As Integer
        Dim yVal As Integer
        ' Example: aCell at (4.5, 4.5) with Direction 0 and Offset 3 gives (4.5, 7.5), truncated
        ' to cell (4, 7).
        Dim X1 As Single = Math.Sin(Direction) * Offset + aCell.X
        Dim y1 As Single = Math.Cos(Direction) * Offset + aCell.Y
        Xval = Int(X1)
        yVal = Int(y1)
        If Xval < 0 Then Return Nothing
        If yVal < 0 Then Return Nothing
        If Xval > UBound(Waypoint.Cells, 1) Then Return Nothing
        If yVal > UBound(Waypoint.Cells, 2) Then Return Nothing
        Dim NewCell As ExitCell = Waypoint.Cells(Xval, yVal)
        If NewCell Is Nothing Then Return Nothing
        If NewCell.Blocked = True Then Return Nothing
        If NewCell.myZoneCell Is Nothing Then Return Nothing
        If NewCell.TD > aCell.TD Then Return Nothing
        If NewCell.TD > 5 Then
            If SameDirection(aCell, NewCell) = False Then Return Nothing
            If NewCell.myZoneCell.Density > aCell.myZoneCell.Density Then Return Nothing
            If NewCell.myZoneCell.Density > Options.Egress.MaxDensity * 0.75 Then Return Nothing
        End If
        If Exits.DirectWayPoint.CanSeeExit(Me, Me.ExitFrom, NewCell.X + ExitFrom.Position.X, NewCell.Y + ExitFrom.Position.Y, aCell.X + ExitFrom.Position.X, aCell.Y + ExitFrom.Position.Y) = False Then Return Nothing
        Return NewCell
    End Function

    ''' <summary>
    ''' Cells with TD under 10 search a radius of 10, those under 20 a radius of 7, and farther
    ''' cells do not search. AddNearNeighbours fills ExitTowardsCells, which CalcWeightedAngle scans
    ''' for people moving another way.
    ''' </summary>
    Public Sub AddCellsTowardsExit_6()
        Dim rSearch As Single
        For Each aCell As ExitCell In Waypoint.AllCells
            Select Case aCell.TD
                Case Is < 10
                    rSearch = 10
                Case Is < 20
                    rSearch = 7
                Case Else
                    rSearch = 0
            End Select
            If rSearch > 0 Then
                aCell.AddNearNeighbours(aCell.ExitTowardsCells, aCell, rSearch, 0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Marks every grid cell along the zone's blockage polygon as a perimeter cell. Vertices
    ''' convert to indices by VB's rounding Single-to-Integer conversion and are clamped to the
    ''' upper grid bounds; an empty slot falls back to the nearest cell with few neighbours. Each
    ''' edge is then walked in 0.5 steps, from 0.5 before its start to 0.5 past its end, clamped to
    ''' the grid, and each cell is added once.
    ''' </summary>
    Public Sub SetPerimeterPoints_7(ByVal aZone As Zones)
        Dim PerimeterPoints As List(Of VerticeData) = aZone.AreaPolygonWithBlockages
        With Waypoint
            For i = 0 To aZone.AreaPolygonWithBlockages.Count - 1
                Dim NewCell_St As ExitCell
                Dim NewCell_end As ExitCell
                Dim D As Single
                Dim EdgeAngle As Single
                Dim j As Integer
                If i < aZone.AreaPolygonWithBlockages.Count - 1 Then j = i + 1 Else j = 0
                ' Example: vertex (3.6, 0.2) maps to cell (4, 0).
                Dim X_St As Integer = PerimeterPoints(i).X
                Dim y_St As Integer = PerimeterPoints(i).Y
                If X_St > UBound(aZone.Cells, 1) Then X_St = UBound(aZone.Cells, 1)
                If y_St > UBound(aZone.Cells, 2) Then y_St = UBound(aZone.Cells, 2)
                NewCell_St = .Cells(X_St, y_St)
                If NewCell_St Is Nothing Then NewCell_St = getClosetCell(X_St, y_St)

                X_St = PerimeterPoints(j).X
                y_St = PerimeterPoints(j).Y
                If X_St > UBound(aZone.Cells, 1) Then X_St = UBound(aZone.Cells, 1)
                If y_St > UBound(aZone.Cells, 2) Then y_St = UBound(aZone.Cells, 2)
                NewCell_end = .Cells(X_St, y_St)
                If NewCell_end Is Nothing Then NewCell_end = getClosetCell(X_St, y_St)
                'end NEWCELL is Nothing =to nearest cell
                If NewCell_St Is Nothing = False And NewCell_end Is Nothing = False AndAlso NewCell_St Is NewCell_end = False Then
                    ' Edges whose ends land on the same cell, or whose ends have no cell, are
                    ' skipped.
                    D = Distance(NewCell_St.X, NewCell_end.X, NewCell_St.Y, NewCell_end.Y)
                    EdgeAngle = NewCell_St.chkAngle(NewCell_end) * (Math.PI / 180)
                    For DOffset As Single = -0.5 To D + 0.5 Step 0.5
                        X_St = Int(NewCell_St.X + Math.Sin(EdgeAngle) * DOffset)
                        y_St = Int(NewCell_St.Y + Math.Cos(EdgeAngle) * DOffset)
                        If X_St > UBound(aZone.Cells, 1) Then X_St = UBound(aZone.Cells, 1)
                        If y_St > UBound(aZone.Cells, 2) Then y_St = UBound(aZone.Cells, 2)
                        If X_St < 0 Then X_St = 0
                        If y_St < 0 Then y_St = 0
                        If .Cells(X_St, y_St) IsNot Nothing Then
                            If Me.Waypoint.PerimeterCells.Contains(.Cells(X_St, y_St)) = False Then Me.Waypoint.PerimeterCells.Add(.Cells(X_St, y_St))
                        End If
                    Next
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' For perimeter cells with TD above 2, tests the cell one unit along Direction from four
    ''' points inside the cell. On the first failure it tries neighbours in ascending TD and adopts
    ''' the first bearing that passes from all four points. If no neighbour passes, the next corner
    ''' repeats the search, and Direction may stay unchanged.
    ''' </summary>
    Public Sub CheckAllPerimeterPoints_8(ByVal aZone As Zones)
        For Each Cell_List As ExitCell In Waypoint.PerimeterCells
            If Cell_List.TD > 2 Then
                Dim offsetx As Single
                Dim offsety As Single
                Dim Found_ As Boolean = False
                For j = 0 To 3
                    Select Case j
                        Case 0 : offsetx = 0.1 : offsety = 0.1
                        Case 1 : offsetx = 0.1 : offsety = 0.9
                        Case 2 : offsetx = 0.9 : offsety = 0.9
                        Case 3 : offsetx = 0.9 : offsety = 0.1
                    End Select
                    If CellOK(Cell_List, Cell_List.Direction, offsetx, offsety) = False Then
                        Cell_List.NeighbouringCells.Sort(AddressOf SortByTD)
                        'Select shortest path in order of nearest neighbour
                        For Each Cell_List1 As ExitCell In Cell_List.NeighbouringCells
                            Dim AngCell As Single = Cell_List.chkAngle(Cell_List1) * (Math.PI / 180)
                            Found_ = True

                            For k = 0 To 3
                                Select Case k
                                    Case 0 : offsetx = 0.1 : offsety = 0.1
                                    Case 1 : offsetx = 0.1 : offsety = 0.9
                                    Case 2 : offsetx = 0.9 : offsety = 0.9
                                    Case 3 : offsetx = 0.9 : offsety = 0.1
                                End Select
                                If CellOK(Cell_List, AngCell, offsetx, offsety) = False Then
                                    Found_ = False : Exit For
                                End If
                            Next
                            If Found_ = True Then
                                Cell_List.Direction = AngCell
                                Exit For
                            End If
                        Next
                        If Found_ = True Then Exit For
                    End If
                Next
            End If
        Next
    End Sub

#End Region

#Region "Subs and Functions"
    ''' <summary>
    ''' Nearest first to (NearX, NearY), with ties broken by the smaller TD.
    ''' </summary>
    Private Function SortNearest(ByVal A As ExitCell, ByVal B As ExitCell) As Integer
        Dim aDistance As Single = ((A.X - NearX) ^ 2 + (A.Y - NearY) ^ 2) ^ 0.5
        Dim bDistance As Single = ((B.X - NearX) ^ 2 + (B.Y - NearY) ^ 2) ^ 0.5
        If aDistance = bDistance Then
            If A.TD > B.TD Then
                Return 1
            ElseIf A.TD < B.TD Then
                Return -1
            Else
                Return 0
            End If
        ElseIf aDistance > bDistance Then
            Return 1
        ElseIf aDistance < bDistance Then
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Scratch point for SortNearest, set by getClosetCell before each sort because a Comparison
    ''' delegate receives only the two items.
    ''' </summary>
    Private NearX As Single, NearY As Single
    ''' <summary>
    ''' Sorts CellsWithFewNeighbours in place around (x, y) in grid coordinates and returns its
    ''' first cell, or Nothing when the list is empty.
    ''' </summary>
    Private Function getClosetCell(ByVal x As Single, ByVal y As Single) As ExitCell
        NearX = x : NearY = y
        Waypoint.CellsWithFewNeighbours.Sort(AddressOf SortNearest)
        If Waypoint.CellsWithFewNeighbours.Count > 0 Then Return Waypoint.CellsWithFewNeighbours.Item(0)
        Return Nothing
    End Function

    ''' <summary>
    ''' Ascending TD, so neighbours closest to the exit by travel distance are tried first.
    ''' </summary>
    Private Function SortByTD(ByVal A As ExitCell, ByVal B As ExitCell) As Integer
        If A.TD = B.TD Then
            Return 0
        ElseIf A.TD > B.TD Then
            Return 1
        ElseIf A.TD < B.TD Then
            Return -1
        End If
    End Function
    ''' <summary>
    ''' True when the cell one unit along Direction from the point (X_Int + OffsetX, Y_Int +
    ''' OffsetY) exists and has a TD no greater than the current cell's. Example: X_Int 3, OffsetX
    ''' 0.9 and Direction π/2 give 4.9, which is column 4.
    ''' </summary>
    Private Function CellOK(ByVal CurrentCell As ExitCell, ByVal Direction As Single, _
    ByVal OffsetX As Single, ByVal OffsetY As Single) As Boolean
        Dim X As Single
        Dim y As Single
        Dim X_pos As Single = CurrentCell.X_Int + OffsetX
        Dim y_pos As Single = CurrentCell.Y_Int + OffsetY
        X = Int(Math.Sin(Direction) + X_pos)
        y = Int(Math.Cos(Direction) + y_pos)
        If X > UBound(Waypoint.Cells, 1) Then Return False
        If y > UBound(Waypoint.Cells, 2) Then Return False
        If X < 0 Then Return False
        If y < 0 Then Return False
        If Waypoint.Cells(X, y) Is Nothing Then Return False
        If Waypoint.Cells(X, y).TD > CurrentCell.TD Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Euclidean distance, taking both X values first and then both Y values.
    ''' </summary>
    Private Shared Function Distance(ByVal X0 As Single, ByVal X1 As Single, ByVal Y0 As Single, ByVal Y1 As Single) As Single
        Return ((X0 - X1) ^ 2 + (Y0 - Y1) ^ 2) ^ 0.5
    End Function
    ''' <summary>
    ''' Polar description of the vector (x, y) from one cell. D is its length, A0 its bearing in
    ''' degrees (0 along +Y, 90 along +X), and A_Cell the angle in degrees that a span Width wide
    ''' subtends at distance D. Example: (1, 1) with Width √2 gives D ≈ 1.414, A0 45 and A_Cell 45.
    ''' The caller fills dA, Amin and Amax.
    ''' </summary>
    Private Class cls_NearBusyAreaParameters
        Public D As Single
        Public A_Cell As Single
        Public A0 As Single
        Public dA As Single
        Public Amin As Single
        Public Amax As Single
        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal Width As Single)
            D = (x ^ 2 + y ^ 2) ^ 0.5
            A0 = Math.Atan2(x, y) * 180 / Math.PI
            A_Cell = Math.Atan2(Width, D) * 180 / Math.PI
            x_Cell = x
            y_Cell = y
        End Sub
        Public x_Cell As Single
        Public y_Cell As Single
    End Class
#End Region

    ''' <summary>
    ''' Returns True at once when the neighbour's zone cell is empty. Otherwise D1 and D2 are the
    ''' angular gaps from the neighbour's Direction to bounds 35° either side of aCell's Direction,
    ''' normalised through Atan2. For a direction inside that 70° wedge the gaps add up to 70°,
    ''' outside they add up to more, and the sum is compared with 70°. Example: aCell 0° and
    ''' neighbour 50° give 15° + 85° = 100°, so False.
    ''' </summary>
    Private Function SameDirection(ByVal aCell As ExitCell, ByVal aNeighbour As ExitCell) As Boolean

        'Parent Cell- Keep v.narrow to ensure all people go and near areas
        If aNeighbour.myZoneCell.People.Count = 0 Then Return True
        Dim DirRange As Single = 35 * Math.PI / 180
        Dim P1 As Coordinate
        Dim P2 As Coordinate
        P2.X = Math.Sin(aCell.Direction + DirRange)
        P2.Y = Math.Cos(aCell.Direction + DirRange)

        P1.X = Math.Sin(aCell.Direction - DirRange)
        P1.Y = Math.Cos(aCell.Direction - DirRange)


        Dim AngP1 As Single = Math.Atan2(P2.X, P2.Y)
        Dim AngP2 As Single = Math.Atan2(P1.X, P1.Y)


        Dim D1 As Single
        Dim D2 As Single
        If Math.Abs(AngP1 - aNeighbour.Direction) > Math.PI Then
            D1 = 2 * Math.PI - Math.Abs(AngP1 - aNeighbour.Direction)
        Else
            D1 = Math.Abs(AngP1 - aNeighbour.Direction)
        End If
        If Math.Abs(AngP2 - aNeighbour.Direction) > Math.PI Then
            D2 = 2 * Math.PI - Math.Abs(AngP2 - aNeighbour.Direction)
        Else
            D2 = Math.Abs(AngP2 - aNeighbour.Direction)
        End If
        If D1 + D2 <= 2 * DirRange Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Claims each neighbour that has no Parent yet, sets its TD one step beyond aExitCell, and
    ''' queues it in AddCells for the next round.
    ''' </summary>
    Public Sub ActivateNeighbours(ByVal aExitCell As ExitCell, ByVal AddCells As List(Of ExitCell))
        For Each Cell_ As ExitCell In aExitCell.NeighbouringCells
            If Cell_.Parent Is Nothing Then
                Cell_.Parent = aExitCell
                AddCells.Add(Cell_)
                Cell_.TD = aExitCell.TD + Distance(aExitCell.X, Cell_.X, aExitCell.Y, Cell_.Y)
            End If
        Next
    End Sub

    ''' <summary>
    ''' ZoneCell overload: ascending rndValue, the opposite order to the ExitCell overload below.
    ''' </summary>
    Public Function SortCellsRnd(ByVal A As ZoneCell, ByVal B As ZoneCell) As Integer
        If A.rndValue = B.rndValue Then
            Return 0
        ElseIf A.rndValue > B.rndValue Then
            Return 1
        ElseIf A.rndValue < B.rndValue Then
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Ascending TD, so the cells closest to the exit by travel distance come first.
    ''' </summary>
    Public Function SortCellsTD(ByVal A As ExitCell, ByVal B As ExitCell) As Integer
        'sort nearest to exit- smallest TD to largest TD
        If A.TD > B.TD Then
            Return 1
        ElseIf A.TD = B.TD Then
            Return 0 ' = values random?
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' ExitCell overload: descending rndValue.
    ''' </summary>
    Public Function SortCellsRnd(ByVal A As ExitCell, ByVal B As ExitCell) As Integer
        If A.rndValue < B.rndValue Then
            Return 1
        ElseIf A.rndValue = B.rndValue Then
            Return 0 ' = values random?
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Ascending distance from ExitLocation, so the result depends on whether SetNearestCellsToExit
    ''' has already replaced that point.
    ''' </summary>
    Public Function SortCellsNearest(ByVal A As ExitCell, ByVal B As ExitCell) As Integer
        'sort nearest to exit location first
        Dim ADistance As Single = ((A.X - ExitLocation.X) ^ 2 + (A.Y - ExitLocation.Y) ^ 2) ^ 0.5
        Dim BDistance As Single = ((B.X - ExitLocation.X) ^ 2 + (B.Y - ExitLocation.Y) ^ 2) ^ 0.5
        If ADistance = BDistance Then
            Return 0
        ElseIf ADistance > BDistance Then
            Return 1
        ElseIf ADistance < BDistance Then
            Return -1
        End If
    End Function

    Public Function SortCellsNearest(ByVal A As ZoneCell, ByVal B As ZoneCell) As Integer
        'sort nearest to exit location first
        Dim ADistance As Single = ((A.X - ExitLocation.X) ^ 2 + (A.Y - ExitLocation.Y) ^ 2) ^ 0.5
        Dim BDistance As Single = ((B.X - ExitLocation.X) ^ 2 + (B.Y - ExitLocation.Y) ^ 2) ^ 0.5
        If ADistance = BDistance Then
            Return 0
        ElseIf ADistance > BDistance Then
            Return 1
        ElseIf ADistance < BDistance Then
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Ascending distance of A from ExitLocation; SetExitLocation sets ExitLocation to the pre-snap
    ''' point just before sorting.
    ''' </summary>
    Private Function SortNearest(ByVal First As PointPairs, ByVal Second As PointPairs) As Integer
        'sort nearest to exit location first
        Dim ADistance As Single = ((First.A.X - ExitLocation.X) ^ 2 + (First.A.Y - ExitLocation.Y) ^ 2) ^ 0.5
        Dim BDistance As Single = ((Second.A.X - ExitLocation.X) ^ 2 + (Second.A.Y - ExitLocation.Y) ^ 2) ^ 0.5
        If ADistance = BDistance Then
            Return 0
        ElseIf ADistance > BDistance Then
            Return 1
        ElseIf ADistance < BDistance Then
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Collects the zone cells whose occupants count as near the opening. From the source zone it
    ''' takes cells within max(Width/2, Width^0.75) of the midpoint, for example 1 for Width 1 and
    ''' about 2.83 for Width 4. For an indoor floor destination it also takes cells inside an
    ''' ellipse around the overlay. Every collected cell is flagged IsNearExit. The list is only
    ''' appended to, so repeated calls add the cells again.
    ''' </summary>
    Public Sub SetNearestCellsToExit(ByVal aZone As Zones)
        'find nearest zone to exit and add to Waypoint.NearExitCells(list)
        'If exit has dest zone then add all zones to Waypoint.NearExitCells that are near both exits/dest zone
        Dim Within2 As Single = System.Math.Max(Width / 2, Width ^ 0.75)

        Dim ExitArea As New VerticeData(Position.x + Math.Sin(Orintation) * (Width / 2), Position.y + Math.Cos(Orintation) * (Width / 2))

        ' Reorders Waypoint.AllCells around the current ExitLocation; the radius search below
        ' walks aZone.AllCells, made absolute by the zone position.
        Waypoint.AllCells.Sort(AddressOf SortCellsNearest)
        For i = 0 To aZone.AllCells.Count - 1
            If Distance(aZone.Position.X + aZone.AllCells.Item(i).X, ExitArea.X, aZone.Position.Y + aZone.AllCells.Item(i).Y, ExitArea.Y) <= Within2 Then
                Waypoint.NearExitCells.Add(aZone.AllCells(i))
            End If
        Next
        With aZone
            ' The overlay maps the opening into destination-local coordinates and pushes it
            ' OffsetDistance across the wall, along x for vertical openings and y otherwise. B is
            ' the far end, Width along Orintation.
            If ExitTo.Type = Zones.ZoneType.Floor And ExitTo.AllCells.Count > 0 And ExitTo.isOutside = False Then
                Dim xOverlayA As Single = Position.x - ExitTo.Position.X
                Dim yOverlayA As Single = Position.y - ExitTo.Position.Y
                If Vertical Then
                    xOverlayA += OffsetDistance
                Else
                    yOverlayA += OffsetDistance
                End If
                Dim xOverlayB As Single = xOverlayA + Math.Sin(Orintation) * Width
                Dim yOverlayB As Single = yOverlayA + Math.Cos(Orintation) * Width
                ' The base size is 2·√((Width/1.5)² + min(Int(Width/2) + 1, 3)²). Width 1.5 gives
                ' 2·√2 ≈ 2.83, and Width 6 gives 2·√(16 + 9) = 10.
                Within2 = System.Math.Pow(System.Math.Pow(Width / 1.5, 2) + System.Math.Pow(System.Math.Min(Int(Width / 2) + 1, 3), 2), 0.5) * 2
                ' From here on ExitLocation is destination-local, and the SortCellsNearest calls
                ' below measure from it.
                ExitLocation.X = xOverlayA
                ExitLocation.Y = yOverlayA
                Dim xTemp As Single
                Dim yTemp As Single
                ' Ramp and lift sources use the destination's nearest cell of any kind, and other
                ' sources its nearest cell with few neighbours. Either list is reordered in place.
                If ExitFrom.Type = Zones.ZoneType.Ramp Or ExitFrom.Type = Zones.ZoneType.Lift Then
                    ExitTo.AllCells.Sort(AddressOf SortCellsNearest)
                Else
                    ExitTo.FewNeighbourCells.Sort(AddressOf SortCellsNearest)
                End If

                If ExitTo.AllCells.Count > 0 Then
                    If ExitFrom.Type = Zones.ZoneType.Ramp Or ExitFrom.Type = Zones.ZoneType.Lift Then
                        xTemp = ExitTo.AllCells(0).X
                        yTemp = ExitTo.AllCells(0).Y
                    Else
                        xTemp = ExitTo.FewNeighbourCells(0).X
                        yTemp = ExitTo.FewNeighbourCells(0).Y
                    End If
                    ' The size grows by the gap from the overlay start to that nearest cell.
                    Within2 += Distance(ExitLocation.X, xTemp, ExitLocation.Y, yTemp)

                    ' A cell is near when its distances to the nearest cell and to the overlay's
                    ' far end add up to less than the size. This is an ellipse with those two
                    ' points as foci.
                    For i = 0 To ExitTo.AllCells.Count - 1
                        If Distance(ExitTo.AllCells(i).X, xTemp, ExitTo.AllCells(i).Y, yTemp) + _
                        Distance(ExitTo.AllCells(i).X, xOverlayB, ExitTo.AllCells(i).Y, yOverlayB) < Within2 Then
                            Waypoint.NearExitCells.Add(ExitTo.AllCells(i))
                        End If
                    Next
                End If
            End If
        End With
        For Each aZoneCell As ZoneCell In Waypoint.NearExitCells
            aZoneCell.IsNearExit = True
        Next
    End Sub

    ''' <summary>
    ''' Sets DirectionChosen on each cell in AllCellsInMainLoop every step. In busy cells (two or
    ''' more people, TD above 5) the heading is the mean heading of people bound for this exit. That
    ''' heading is bent around cells ahead holding people moving another way, blended with bearings
    ''' to less dense neighbours, and in dense cells replaced by the way to the emptiest neighbour.
    ''' Every cell then gets up to 0.01 rad of jitter and is averaged with its last two choices.
    ''' </summary>
    Public Sub CalcWeightedAngle(ByVal t As Integer, ByVal TTAMdata As TTAMAnalysis)
        'Ensure that person at exit has angle of exit and wall to follow.- away from closest person moving through exit
        Dim Dir_Test As Single
        Dim DirSum(1) As Single
        For Each aExitCell As ExitCell In Waypoint.AllCellsInMainLoop
            ' Every 25th step, including step 0, unseeded cells re-derive their Direction and
            ' Parent.
            If Int(t / 25) = t / 25 Then SetDirectionWeighted(aExitCell, TTAMdata)
            Dir_Test = aExitCell.Direction
            If aExitCell.myZoneCell.People.Count > 1 And aExitCell.TD > 5 Then
                If aExitCell.myZoneCell.People.Count >= 2 Then
                    DirSum(0) = 0 : DirSum(1) = 0
                    ' People bound for another exit add the cell's own direction instead of their
                    ' heading, so they pull the average toward the waypoint.
                    For Each Person_ As Person In aExitCell.myZoneCell.People
                        If Person_.Egress.ExitTowards Is Me Then
                            DirSum(0) += Math.Sin(Person_.Egress.Direction_deg * (Math.PI / 180))
                            DirSum(1) += Math.Cos(Person_.Egress.Direction_deg * (Math.PI / 180))
                        Else
                            DirSum(0) += Math.Sin(Dir_Test)
                            DirSum(1) += Math.Cos(Dir_Test)
                        End If
                    Next
                    Dir_Test = Math.Atan2(DirSum(0), DirSum(1))
                End If
                DirSum(0) = Math.Sin(Dir_Test)
                DirSum(1) = Math.Cos(Dir_Test)
                ' c1 turns the unit heading vector into a bearing in degrees.
                Dim c1 As New cls_NearBusyAreaParameters(DirSum(0), DirSum(1), 1)
                Dim PPList As New List(Of cls_NearBusyAreaParameters)
                ' Cells ahead that hold people and for which SameDirection is false count as
                ' obstacles. Each gets its bearing and its offset dA from the heading, and PPList
                ' is sorted by |dA| so the obstacle nearest the heading is checked first.
                For Each Cell_Temp As ExitCell In aExitCell.ExitTowardsCells
                    If Cell_Temp IsNot aExitCell AndAlso Cell_Temp.myZoneCell.People.Count > 0 AndAlso SameDirection(aExitCell, Cell_Temp) = False Then
                        Dim Wt As Single = 1.4142135
                        Dim NewParam As New cls_NearBusyAreaParameters(Cell_Temp.X - aExitCell.X, Cell_Temp.Y - aExitCell.Y, Wt)
                        NewParam.dA = c1.A0 - NewParam.A0
                        PPList.Add(NewParam)
                    End If
                Next
                Dim A0 As Single = c1.A0
                PPList.Sort(AddressOf SortNearPoints)
                Dim PK As New cls_NearBusyAreaParameters(0, 0, 1)
                Dim Found As Boolean = False
                ' The heading is blocked when it falls inside an obstacle's angular half-width,
                ' A_Cell / 2 either side of its bearing.
                For Each PP As cls_NearBusyAreaParameters In PPList
                    If PP.A0 > c1.A0 - PP.A_Cell / 2 And PP.A0 < c1.A0 + PP.A_Cell / 2 Then
                        Found = True
                        PK = New cls_NearBusyAreaParameters(0, 0, 1)
                        PK.Amin = PP.A0 - PP.A_Cell / 2
                        PK.Amax = PP.A0 + PP.A_Cell / 2
                        Exit For
                    End If
                Next
                If Found = True Then
                    ' A single pass widens the blocked span by every obstacle span that overlaps
                    ' its current edges.
                    For Each PP As cls_NearBusyAreaParameters In PPList
                        If PP.A0 + PP.A_Cell / 2 > PK.Amax AndAlso PP.A0 - PP.A_Cell / 2 < PK.Amax Then
                            PK.Amax = PP.A0 + PP.A_Cell / 2
                        End If
                        If PP.A0 - PP.A_Cell / 2 < PK.Amin AndAlso PP.A0 + PP.A_Cell / 2 > PK.Amin Then
                            PK.Amin = PP.A0 - PP.A_Cell / 2
                        End If
                    Next
                    PK.A0 = PK.Amin + (PK.Amax - PK.Amin) / 2
                    ' Steers past the nearer edge by shifting the heading half the span's width
                    ' away from the span's centre. Example: heading 10° and span 0° to 30° (centre
                    ' 15°) give 10 − 15 < 0, so the new heading is 10 − 15 = −5°. Spans wider than
                    ' 90° give up and keep the cell's Direction.
                    If c1.A0 - PK.A0 < 0 Then
                        A0 = c1.A0 - (PK.Amax - PK.Amin) / 2
                    Else
                        A0 = c1.A0 + (PK.Amax - PK.Amin) / 2
                    End If
                    If PK.Amax - PK.Amin > 90 Then
                        Dir_Test = aExitCell.Direction
                    Else
                        Dir_Test = A0 * (Math.PI / 180)
                    End If
                Else
                    Dir_Test = aExitCell.Direction
                End If
                ' The chosen heading counts twice, and each neighbour's bearing is weighted (own
                ' density + 1) / (neighbour density + 1), favouring emptier neighbours. With own
                ' density 2, a neighbour at 0 weighs 3 and a neighbour at 5 weighs 0.5.
                DirSum(0) = Math.Sin(Dir_Test) * 2 : DirSum(1) = Math.Cos(Dir_Test) * 2
                For Each Cell_Neighbour As ExitCell In aExitCell.NeighbouringCells
                    Dim aCell_Ang As Single = aExitCell.chkAngle(Cell_Neighbour) * (Math.PI / 180)

                    Dim Wt As Single = (aExitCell.myZoneCell.Density + 1) / (Cell_Neighbour.myZoneCell.Density + 1)
                    DirSum(0) += Math.Sin(aCell_Ang) * Wt
                    DirSum(1) += Math.Cos(aCell_Ang) * Wt
                Next
                Dim LocalDensityFactor As Single

                ' A quarter of the density ratio shifts weight back to the chosen heading. Density
                ' 2 with MaxDensity 4 gives 0.125, keeping 87.5% of the summed vector and adding
                ' 12.5% of the unit heading.
                LocalDensityFactor = aExitCell.myZoneCell.Density / Me.Options.Egress.MaxDensity * 1 / 4
                DirSum(0) *= (1 - LocalDensityFactor) : DirSum(1) *= (1 - LocalDensityFactor)
                DirSum(0) += Math.Sin(Dir_Test) * LocalDensityFactor : DirSum(1) += Math.Cos(Dir_Test) * LocalDensityFactor
                Dir_Test = Math.Atan2(DirSum(0), DirSum(1))
                ' Above half MaxDensity, the heading becomes the bearing to the least dense
                ' neighbour below a quarter of MaxDensity; if no neighbour is that low, the
                ' blended heading stands.
                If aExitCell.myZoneCell.Density > Me.Options.Egress.MaxDensity * 1 / 2 Then 'Mimimise movement into high density areas- move away from danger
                    Dim MinDensity As Single = Me.Options.Egress.MaxDensity * 1 / 4
                    For Each Cell_Neighbour As ExitCell In aExitCell.NeighbouringCells
                        If Cell_Neighbour.myZoneCell.Density < MinDensity Then
                            MinDensity = Cell_Neighbour.myZoneCell.Density
                            Dim aCell_Ang As Single = aExitCell.chkAngle(Cell_Neighbour) * (Math.PI / 180)
                            Dir_Test = aCell_Ang
                        End If
                    Next
                End If
            End If
            ' Adds a random perturbation of up to 0.01 rad either way, using two draws from the
            ' shared generator.
            If TTAMdata.TTAM_rnd.NextDouble < 0.5 Then
                Dir_Test -= TTAMdata.TTAM_rnd.NextDouble * 0.01
            Else
                Dir_Test += TTAMdata.TTAM_rnd.NextDouble * 0.01
            End If
            ' Keeps the last three choices and takes their vector mean: 0, 0 and π/2 give Atan2(1,
            ' 2) ≈ 0.46 rad.
            aExitCell.DirectionChosenLst.Add(Dir_Test)
            If aExitCell.DirectionChosenLst.Count > 3 Then aExitCell.DirectionChosenLst.RemoveAt(0)
            DirSum(0) = 0 : DirSum(1) = 0
            For Each aDirection As Single In aExitCell.DirectionChosenLst
                DirSum(0) += Math.Sin(aDirection)
                DirSum(1) += Math.Cos(aDirection)
            Next
            Dir_Test = Math.Atan2(DirSum(0), DirSum(1))
            aExitCell.DirectionChosen = Dir_Test
        Next
    End Sub

    ''' <summary>
    ''' Uses the same arc search as pass one of SetInitialDirections_5, but the sweep starts with no
    ''' previous probe, so an arc can begin at angle 0. The result is blended 2.5 to 1 with each
    ''' neighbour's Direction, adopted, and Parent is re-pointed one unit along it. Seeds are never
    ''' changed.
    ''' </summary>
    Private Sub SetDirectionWeighted(ByVal aCell As ExitCell, ByVal TTAMdata As TTAMAnalysis)
        Dim Neighbour As ExitCell
        Dim Neighbour_Old As ExitCell = Nothing
        If aCell.DirectionSet = False Then
            Try
                Dim Gap As Single = 3 + (TTAMdata.TTAM_rnd.NextDouble * (6 - 3))
                Dim Found_ As Boolean = False
                Dim X1 As Single = Single.MaxValue
                Dim y1 As Single = Single.MaxValue
                Dim X2 As Single = Single.MinValue
                Dim y2 As Single = Single.MinValue
                For ang As Single = 0 To Math.PI * 4 Step Math.PI * 2 / (Gap * 2 * Math.PI) * 0.8
                    Neighbour = CellTowardsExit(aCell, ang, Gap)
                    If Neighbour IsNot Nothing And Neighbour_Old Is Nothing And Found_ = False Then
                        X1 = Neighbour.X : y1 = Neighbour.Y
                        Found_ = True
                    ElseIf Neighbour Is Nothing And Found_ = True Then
                        X2 = Neighbour_Old.X : y2 = Neighbour_Old.Y
                        Exit For
                    End If
                    Neighbour_Old = Neighbour
                Next
                If X1 = Single.MaxValue Or y1 = Single.MaxValue Or X2 = Single.MinValue Or y2 = Single.MinValue Then
                    aCell.Direction = aCell.chkAngle(aCell.Parent) * (Math.PI / 180)
                Else
                    Dim dirX As New VerticeData(X1 + (X2 - X1) / 2, y1 + (y2 - y1) / 2)
                    aCell.Direction = Math.Atan2(dirX.X - aCell.X, dirX.Y - aCell.Y)
                End If
            Catch ex As Exception
                If aCell.Parent IsNot Nothing Then
                    aCell.Direction = aCell.chkAngle(aCell.Parent) * (Math.PI / 180)
                End If
            End Try
            Dim xx As Single = Math.Sin(aCell.Direction) * 2.5
            Dim yy As Single = Math.Cos(aCell.Direction) * 2.5
            Dim ParentTD As Single = aCell.TD
            Dim Count As Integer = 1
            For Each ChildCell As ExitCell In aCell.NeighbouringCells
                xx += Math.Sin(ChildCell.Direction)
                yy += Math.Cos(ChildCell.Direction)
            Next
            aCell.AverageDirection = Math.Atan2(xx, yy)
            aCell.Direction = aCell.AverageDirection
            aCell.Parent = CellTowards(aCell, aCell.Direction)
        End If
    End Sub

    ''' <summary>
    ''' Ascending |dA|, so obstacles nearest the heading come first.
    ''' </summary>
    Private Function SortNearPoints(ByVal a As cls_NearBusyAreaParameters, ByVal b As cls_NearBusyAreaParameters) As Integer
        If System.Math.Abs(a.dA) > System.Math.Abs(b.dA) Then
            Return 1
        ElseIf System.Math.Abs(a.dA) < System.Math.Abs(b.dA) Then
            Return -1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns the cell one unit along Direction, with indices truncated and clamped to the grid so
    ''' the lookup never leaves the array. It can return Nothing for an empty slot, or aCell itself
    ''' when the step stays inside it. Example: (4.5, 4.5) with Direction π/2 gives (5.5, 4.5),
    ''' which is cell (5, 4).
    ''' </summary>
    Public Function CellTowards(ByVal aCell As ExitCell, ByVal Direction As Single) As ExitCell
        Dim Xval As Integer
        Dim yVal As Integer
        Dim X_pos As Single = System.Math.Sin(Direction) + aCell.X
        Dim y_pos As Single = System.Math.Cos(Direction) + aCell.Y
        Xval = Int(X_pos)
        yVal = Int(y_pos)
        If Xval < 0 Then Xval = 0
        If yVal < 0 Then yVal = 0
        If Xval > UBound(Waypoint.Cells, 1) Then Xval = UBound(Waypoint.Cells, 1)
        If yVal > UBound(Waypoint.Cells, 2) Then yVal = UBound(Waypoint.Cells, 2)
        Return Waypoint.Cells(Xval, yVal)
    End Function

    ''' <summary>
    ''' Line-of-sight helpers; CanSeeExit and LineIntersection are shared and need no instance.
    ''' </summary>
    Private Class DirectWayPoint
        Public myWaypoint As New List(Of VerticeData)
        Public mySubWaypoints As New List(Of DirectWayPoint)
        Private NearestX As Single
        Private NearestY As Single

        ''' <summary>
        ''' Centroid of the three points, shifted into zone-local coordinates.
        ''' </summary>
        Private Shared Function TriCentre(ByVal P1 As VerticeData, ByVal P2 As VerticeData, ByVal P3 As VerticeData, ByVal aZone As Zones) As TriCentreType
            Dim Centre As TriCentreType
            Centre.X = (P1.X + P2.X + P3.X) / 3 - aZone.Position.X
            Centre.Y = (P1.Y + P2.Y + P3.Y) / 3 - aZone.Position.Y
            Return Centre
        End Function

        Private Function RemoveAllSetNodes(ByVal aVertice As VerticeData) As Boolean
        End Function

        ''' <summary>
        ''' True when TriangleArea for the edge and the target point is within ±0.01; CanSeeExit
        ''' uses this to ignore edges nearly in line with the target.
        ''' </summary>
        Private Shared Function AreaIsNill(ByVal aZone As Zones, ByVal Start As VerticeData, ByVal Finish As VerticeData, ByVal Point As VerticeData) As Boolean
            Dim Centre As TriCentreType = TriCentre(Start, Finish, Point, aZone)
            Dim TriArea As Single = TriangleArea(Start.X, Start.Y, Finish.X, Finish.Y, Point.X, Point.Y)
            If TriArea > -0.01 And TriArea < 0.01 Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Boolean segment test using the same parametric math as Exits.LineIntersection. Crossings
        ''' within 0.1 of start1 do not count, so a wall touching the viewing point does not block
        ''' it.
        ''' </summary>
        Public Shared Function LineIntersection(ByVal start1 As VerticeData, ByVal end1 As VerticeData, ByVal start2 As VerticeData, _
        ByVal end2 As VerticeData) As Boolean
            Dim denom As Single = ((end1.X - start1.X) * (end2.Y - start2.Y)) - ((end1.Y - start1.Y) * (end2.X - start2.X))
            If denom = 0 Then Return False
            Dim numer1 As Single = ((start1.Y - start2.Y) * (end2.X - start2.X)) - _
            ((start1.X - start2.X) * (end2.Y - start2.Y))
            Dim numer2 As Single = ((start1.Y - start2.Y) * (end1.X - start1.X)) - _
            ((start1.X - start2.X) * (end1.Y - start1.Y))
            Dim r As Single = numer1 / denom
            Dim s As Single = numer2 / denom
            If (r < 0 OrElse r > 1) OrElse (s < 0 OrElse s > 1) Then Return False
            Dim InterSectPoint As New VerticeData
            InterSectPoint.X = start1.X + r * (end1.X - start1.X)
            InterSectPoint.Y = start1.Y + r * (end1.Y - start1.Y)
            Dim Dist As Single = Exits.Distance(start1.X, InterSectPoint.X, start1.Y, InterSectPoint.Y)
            If Dist < 0.1 Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Returns False if the segment from (X_Cell, Y_Cell) to (X_Exit, Y_Exit) crosses an edge
        ''' of the zone's blockage polygon, one of the exit's walls, or one of the area's walls.
        ''' Those are all zone-local and shifted by the zone position, so both points must be
        ''' absolute. CellTowardsExit passes a second cell as the exit point, making this a general
        ''' two-point sight test. aZone.MyArea must be set.
        ''' </summary>
        Public Shared Function CanSeeExit(ByVal aExit As Exits, ByVal aZone As Zones, ByVal X_Cell As Single, ByVal Y_Cell As Single, _
        ByVal X_Exit As Single, ByVal Y_Exit As Single) As Boolean
            Dim ExitPoint As New VerticeData(X_Exit, Y_Exit)
            Dim CellPoint As New VerticeData(X_Cell, Y_Cell)
            Dim j As Integer
            Dim LineStart As VerticeData
            Dim LineEnd As VerticeData
            For i = 0 To aZone.AreaPolygonWithBlockages.Count - 1
                If i < aZone.AreaPolygonWithBlockages.Count - 1 Then j = i + 1 Else j = 0
                LineStart = New VerticeData(aZone.AreaPolygonWithBlockages(i).X + aZone.Position.X, aZone.AreaPolygonWithBlockages(i).Y + aZone.Position.Y)
                LineEnd = New VerticeData(aZone.AreaPolygonWithBlockages(j).X + aZone.Position.X, aZone.AreaPolygonWithBlockages(j).Y + aZone.Position.Y)
                If Not AreaIsNill(aZone, LineStart, LineEnd, ExitPoint) AndAlso LineIntersection(CellPoint, ExitPoint, LineStart, LineEnd) Then Return False
            Next
            If aExit.MyWalls IsNot Nothing AndAlso aExit.MyWalls.WallCoordinates IsNot Nothing Then
                For Each aWall As List(Of Coordinate) In aExit.MyWalls.WallCoordinates
                    For i = 0 To aWall.Count - 2
                        j = i + 1
                        LineStart = New VerticeData(aWall(i).X + aZone.Position.X, aWall(i).Y + aZone.Position.Y)
                        LineEnd = New VerticeData(aWall(j).X + aZone.Position.X, aWall(j).Y + aZone.Position.Y)
                        If Not AreaIsNill(aZone, LineStart, LineEnd, ExitPoint) AndAlso LineIntersection(CellPoint, ExitPoint, LineStart, LineEnd) Then Return False
                    Next
                Next
            End If
            If aZone.MyArea.WallCoordinates IsNot Nothing Then
                For Each aWall As List(Of Coordinate) In aZone.MyArea.WallCoordinates
                    For i = 0 To aWall.Count - 2
                        j = i + 1
                        LineStart = New VerticeData(aWall(i).X + aZone.Position.X, aWall(i).Y + aZone.Position.Y)
                        LineEnd = New VerticeData(aWall(j).X + aZone.Position.X, aWall(j).Y + aZone.Position.Y)
                        If Not AreaIsNill(aZone, LineStart, LineEnd, ExitPoint) AndAlso LineIntersection(CellPoint, ExitPoint, LineStart, LineEnd) Then Return False
                    Next
                Next
            End If
            Return True
        End Function

        ''' <summary>
        ''' Returns the bounding rectangle's corners in the order (MinX, MinY), (MinX, MaxY), (MaxX,
        ''' MaxY), (MaxX, MinY). It sorts the caller's list in place, leaving it ordered by Y, and
        ''' an empty list throws when the first item is read.
        ''' </summary>
        Private Function Sub_AreaLimits(ByVal Area As List(Of VerticeData)) As System.Drawing.PointF()
            Dim Limits As New List(Of System.Drawing.PointF)
            Dim MaxX As Double
            Dim MinX As Double
            Dim MaxY As Double
            Dim MinY As Double
            With Area
                .Sort(AddressOf SortX)
                MinX = .Item(0).X
                MaxX = .Item(.Count - 1).X
                .Sort(AddressOf SortY)
                MinY = .Item(0).Y
                MaxY = .Item(.Count - 1).Y
            End With
            Limits.Add(New System.Drawing.PointF(MinX, MinY))
            Limits.Add(New System.Drawing.PointF(MinX, MaxY))
            Limits.Add(New System.Drawing.PointF(MaxX, MaxY))
            Limits.Add(New System.Drawing.PointF(MaxX, MinY))
            Return Limits.ToArray
        End Function

        Private Function SortX(ByVal A As VerticeData, ByVal B As VerticeData) As Integer
            If A.X = B.X Then
                Return 0
            ElseIf A.X > B.X Then
                Return 1
            ElseIf A.X < B.X Then
                Return -1
            End If
        End Function

        Private Function SortY(ByVal A As VerticeData, ByVal B As VerticeData) As Integer
            If A.Y = B.Y Then
                Return 0
            ElseIf A.Y > B.Y Then
                Return 1
            ElseIf A.Y < B.Y Then
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Orders by distance from (NearestX, NearestY), descending, so the farthest cell comes
        ''' first.
        ''' </summary>
        Public Function SortNeighboursNearest(ByVal A As ExitCell, ByVal B As ExitCell) As Integer
            Dim ADistance As Single = Exits.Distance(A.X, NearestX, A.Y, NearestY)
            Dim BDistance As Single = Exits.Distance(B.X, NearestX, B.Y, NearestY)
            If ADistance = BDistance Then
                Return 0
            ElseIf ADistance < BDistance Then
                Return 1
            ElseIf ADistance > BDistance Then
                Return -1
            End If
        End Function
    End Class

End Class
