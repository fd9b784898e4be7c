Imports TTAMdataCls_00

''' <summary>
''' The zones' cell grids and the exits' direction grids, set up in code in the order the analysis
''' sets up a case; then the geometry they rest on.
''' </summary>
Public Class WaypointTests
    Private Opts As New cls_Options
    Private Data As New TTAMAnalysis With {.TTAM_rnd = New Random(1)}

    ''' <summary>
    ''' A floor standing at (X, 0), of the given outline (x, y pairs) with a 1 m door to OUTSIDE in its
    ''' east wall, Offset up from its south-east corner, and a wall inside through the points Wall
    ''' (x, y pairs) if any, set up as the analysis does: area, mesh, exits, cells, then each exit's
    ''' grid.
    ''' </summary>
    Friend Shared Function Floor(ByVal Opts As cls_Options, ByVal Data As TTAMAnalysis, ByVal Offset As Single, ByVal Wall() As Single, ByVal X As Single, ByVal ParamArray XY() As Single) As Zones
        TTAMAnalysis.Outside = New Zones(Opts, False, False) With {.Name = "OUTSIDE", .isOutside = True}
        Dim R As New Zones(Opts, False, False) With {.Name = "ROOM", .Type = Zones.ZoneType.Floor, .Height = 3, .MyArea_Ref = "ROOM"}
        R.Position.X = X
        R.ExitTo_.Add(New Exits.ExitData With {.ExitName = "DOOR", .ZoneName = "OUTSIDE", .Direction = Exits.OutsideDirection.East, .Offset = Offset})
        Dim Plan As New Areas With {.Name = "ROOM"}
        For i = 0 To XY.Length - 1 Step 2
            Plan.Coordinates.Add(New Areas.Coordinate(XY(i), XY(i + 1)))
        Next
        If Wall IsNot Nothing Then Plan.WallCoordinates = {Enumerable.Range(0, Wall.Length / 2).Select(Function(i) New Areas.Coordinate(Wall(2 * i), Wall(2 * i + 1))).ToList}
        Dim Door As New Exits(Opts, Nothing, Data) With {.Name = "DOOR"}
        Door.SetExits(Exits.Type.Door, 1, False)
        Dim AllAreas() As Areas = {Plan}
        Dim AllZones() As Zones = {R, TTAMAnalysis.Outside}
        R.z_InitializeArea(AllAreas)
        R.z_InitiliseZoneMesh(AllAreas, AllZones)
        R.z_InitializeExits({Door}, AllZones, AllAreas, False, Data)
        R.z_InitializeCells(False, Data)
        For Each E In R.MyExits
            E.SetExitWayPoints(R, Data)
            E.SetNearestCellsToExit(R)
            E.Waypoint.AllCellsInMainLoop.AddRange(E.Waypoint.AllCells)
            E.CalcWeightedAngle(0, Data)
        Next
        Return R
    End Function

    ''' <summary>
    ''' From every cell, someone who keeps stepping 0.5 m along the heading of the cell they are
    ''' put on (e_CalcGetClosetWaypoint, then DirectionChosen as e_Destination takes it) comes
    ''' within 1.25 door widths of the door, where they make straight for it. In the 10 m square
    ''' every cell sees the door: its TD is the straight distance and its heading has a part
    ''' towards the door. In the L the upper arm's cells do not, and their TD goes round the corner;
    ''' in the square with a wall, TD where the door is hidden is no shorter than the way round the
    ''' wall's end. All the while they stand on one cell only.
    ''' </summary>
    <Theory>
    <InlineData("square")>
    <InlineData("L")>
    <InlineData("wall")>
    Public Sub EveryCellLeadsToTheDoor(ByVal Shape As String)
        Dim R As Zones
        If Shape = "L" Then R = Floor(Opts, Data, 1.5, Nothing, 0, 0, 0, 0, 10, 4, 10, 4, 4, 10, 4, 10, 0) Else R = Floor(Opts, Data, 4.5, If(Shape = "wall", {6, 2, 6, 9.5F}, Nothing), 0, 0, 0, 0, 10, 10, 10, 10, 0)
        Dim Door As Exits = R.MyExits(0)
        Dim DoorX As Single = Door.Position.x + Math.Sin(Door.Orintation) * Door.Width / 2
        Dim DoorY As Single = Door.Position.y + Math.Cos(Door.Orintation) * Door.Width / 2
        Assert.Equal(R.AllCells.Count, Door.Waypoint.AllCells.Count)
        Dim P As New Person(0, Opts, Data.TTAM_rnd)
        P.Egress.ExitTowards = Door : P.Egress.CurrentZone = R : P.Egress.ExitPosition = 0.5
        For Each C In Door.Waypoint.AllCells
            Dim Straight As Single = ((DoorX - C.X) ^ 2 + (DoorY - C.Y) ^ 2) ^ 0.5
            If Shape = "square" Then
                Assert.True(C.DirectionSet)
                Assert.Equal(Straight, C.TD, 3)
                Assert.True(Math.Sin(C.DirectionChosen) * (DoorX - C.X) + Math.Cos(C.DirectionChosen) * (DoorY - C.Y) > 0)
            ElseIf Shape = "L" And C.Y > 6 And C.X < 3 Then
                Assert.False(C.DirectionSet)
                Assert.True(C.TD > Straight + 1)
            ElseIf Shape = "wall" And C.X < 6 And Not C.DirectionSet Then
                Assert.True(C.TD >= ((6 - C.X) ^ 2 + (2 - C.Y) ^ 2) ^ 0.5 + ((DoorX - 6) ^ 2 + (DoorY - 2) ^ 2) ^ 0.5 - 0.001)
            End If
            P.Egress.Position.X = C.X : P.Egress.Position.Y = C.Y
            For Steps = 0 To 100
                mod_TTAMRun.e_CalcGetClosetWaypoint(P, 0)
                If P.Egress.TD < 1.25 * Door.Width Then Exit For
                Assert.True(Steps < 100, "no way out from " & C.X & "," & C.Y)
                P.Egress.Position.X += Math.Sin(P.Egress.CurrentExitCell.DirectionChosen) * 0.5
                P.Egress.Position.Y += Math.Cos(P.Egress.CurrentExitCell.DirectionChosen) * 0.5
            Next
            Assert.Equal(1, R.AllCells.Sum(Function(Z) Z.Density))
            Assert.Contains(P, P.Egress.CurrentExitCell.myZoneCell.People)
        Next
    End Sub

    ''' <summary>
    ''' Outlines as x, y pairs: a U open at the top (concave), a square with a 2 m blockage cut in as
    ''' z_InitializeBlockages does (a keyhole from (0,0), the hole turning the other way), a 2 m
    ''' column, and a 10 m square listed clockwise.
    ''' </summary>
    Private Shared Function Outline(ByVal Name As String) As List(Of Areas.Coordinate)
        Dim XY() As Single
        Select Case Name
            Case "U" : XY = {0, 0, 6, 0, 6, 6, 4, 6, 4, 2, 2, 2, 2, 6, 0, 6}
            Case "keyhole" : XY = {0, 0, 4, 4, 4, 6, 6, 6, 6, 4, 4, 4, 0, 0, 10, 0, 10, 10, 0, 10}
            Case "column" : XY = {0, 0, 0, 2, 2, 2, 2, 0}
            Case Else : XY = {0, 0, 0, 10, 10, 10, 10, 0}
        End Select
        Dim Points As New List(Of Areas.Coordinate)
        For i = 0 To XY.Length - 1 Step 2
            Points.Add(New Areas.Coordinate(XY(i), XY(i + 1)))
        Next
        Return Points
    End Function

    <Theory>
    <InlineData("U", 1, 5, True)>
    <InlineData("U", 3, 1, True)>
    <InlineData("U", 3, 4, False)>
    <InlineData("U", 3, 7, False)>
    <InlineData("U", 7, 1, False)>
    <InlineData("U", 2, 4, True)>
    <InlineData("U", 4, 6, True)>
    <InlineData("keyhole", 5, 5, False)>
    <InlineData("keyhole", 5, 3, True)>
    <InlineData("keyhole", 2, 2, True)>
    <InlineData("keyhole", 4, 5, True)>
    Public Sub PointInPolygonIsInsideOnEdgesAndOutsideNotchesAndHoles(ByVal Name As String, ByVal X As Single, ByVal Y As Single, ByVal Inside As Boolean)
        Dim Polygon = Outline(Name).Select(Function(C) New Areas.VerticeData(C.X, C.Y)).ToList()
        Assert.Equal(Inside, Areas.IsPointInsidePolygon(Polygon, X, Y))
    End Sub

    ''' <summary>
    ''' The floor's triangles cover the outline: their areas add up to its area and each lies
    ''' inside it.
    ''' </summary>
    <Theory>
    <InlineData("U", 28)>
    <InlineData("clockwise", 100)>
    Public Sub TrianglesCoverTheOutline(ByVal Name As String, ByVal Expected As Single)
        Dim Plan As New Areas With {.Coordinates = Outline(Name)}
        Plan.TriangulateVertices()
        Assert.Equal(Expected, Plan.Area, 3)
        Dim Polygon = Plan.Coordinates.Select(Function(C) New Areas.VerticeData(C.X, C.Y)).ToList()
        Dim V = Plan.VerticesNotserilised
        Assert.Equal(Plan.Indices.Length, V.Length)
        For i = 0 To V.Length / 2 - 1 Step 3
            Assert.True(Areas.IsPointInsidePolygon(Polygon, (V(i).x + V(i + 1).x + V(i + 2).x) / 3, (V(i).y + V(i + 1).y + V(i + 2).y) / 3))
        Next
    End Sub

    ''' <summary>
    ''' A 2 m square zone standing in a 10 m square floor is cut out of it as a blockage: the
    ''' floor's gross area is 100 m², its net area 96 m², and none of its triangles lies on the
    ''' blockage.
    ''' </summary>
    <Fact>
    Public Sub ABlockageIsCutOutOfTheFloor()
        Dim R As New Zones(Opts, False, False) With {.Name = "ROOM", .Type = Zones.ZoneType.Floor, .Height = 3, .MyArea_Ref = "ROOM"}
        Dim B As New Zones(Opts, False, False) With {.Name = "COLUMN", .Type = Zones.ZoneType.Floor, .Height = 3, .MyArea_Ref = "COLUMN"}
        B.Position.X = 4 : B.Position.Y = 4
        Dim AllAreas() As Areas = {New Areas With {.Name = "ROOM", .Coordinates = Outline("square")}, New Areas With {.Name = "COLUMN", .Coordinates = Outline("column")}}
        R.z_InitializeArea(AllAreas) : B.z_InitializeArea(AllAreas)
        R.z_InitiliseZoneMesh(AllAreas, {R, B})
        Assert.Equal(100, R.Area_Gross, 3)
        Assert.Equal(96, R.Area_Nett, 3)
        Dim V = R.MyArea.VerticesNotserilised
        For i = 0 To V.Length / 2 - 1 Step 3
            Dim X As Single = (V(i).x + V(i + 1).x + V(i + 2).x) / 3, Y As Single = (V(i).y + V(i + 1).y + V(i + 2).y) / 3
            Assert.False(X > 4 And X < 6 And Y > 4 And Y < 6)
        Next
    End Sub

    ''' <summary>
    ''' chkAngle is the bearing in degrees clockwise from +Y, so that the grid's own step along it,
    ''' CellTowards (x + Sin, y + Cos), lands on the cell it was taken to.
    ''' </summary>
    <Theory>
    <InlineData(0, 1, 0)>
    <InlineData(1, 1, 45)>
    <InlineData(1, 0, 90)>
    <InlineData(0, -1, 180)>
    <InlineData(-1, 0, -90)>
    Public Sub BearingIsClockwiseFromNorth(ByVal dX As Integer, ByVal dY As Integer, ByVal Degrees As Single)
        Dim R As Zones = Floor(Opts, Data, 4.5, Nothing, 0, 0, 0, 0, 10, 10, 10, 10, 0)
        Dim Grid = R.MyExits(0).Waypoint.Cells
        For Each Bearing As Single In {R.Cells(5, 5).chkAngle(R.Cells(5 + dX, 5 + dY)), Grid(5, 5).chkAngle(Grid(5 + dX, 5 + dY))}
            Assert.Equal(Degrees, If(Degrees = 180, Math.Abs(Bearing), Bearing), 3)
            Assert.Same(Grid(5 + dX, 5 + dY), R.MyExits(0).CellTowards(Grid(5, 5), Bearing * Math.PI / 180))
        Next
    End Sub

    ''' <summary>
    ''' On a floor standing 20 m east, a probe from a cell west of the wall to one east of it is
    ''' stopped by the wall, while the same probe south of the wall's end finds its cell.
    ''' </summary>
    <Fact>
    Public Sub AProbeDoesNotSeeThroughTheWall_WhereverTheFloorStands()
        Dim R As Zones = Floor(Opts, Data, 4.5, {6, 2, 6, 9.5F}, 20, 0, 0, 0, 10, 10, 10, 10, 0)
        Dim Door As Exits = R.MyExits(0)
        Dim Grid = Door.Waypoint.Cells
        Assert.Same(Grid(8, 1), Door.CellTowardsExit(Grid(4, 1), Math.PI / 2, 4))
        Assert.Null(Door.CellTowardsExit(Grid(4, 5), Math.PI / 2, 4))
    End Sub

    ''' <summary>
    ''' A wall that ends on the floor's far edge is marked up to the cell at that edge.
    ''' </summary>
    <Fact>
    Public Sub AWallToTheFarEdge_IsMarkedUpToIt()
        Dim R As Zones = Floor(Opts, Data, 4.5, {4, 5, 10, 5}, 0, 0, 0, 0, 10, 10, 10, 10, 0)
        Assert.True(R.Cells(9, 5).IsWall)
        Assert.False(R.Cells(2, 5).IsWall)
    End Sub

    ''' <summary>
    ''' With a screen right before the door no cell sees it; the ways then grow from the cell
    ''' nearest the door, so the TD of the far corner is at least its distance from there.
    ''' </summary>
    <Fact>
    Public Sub ADoorNoCellSees_GetsItsWaysFromTheNearestCell()
        Dim R As Zones = Floor(Opts, Data, 4.5, {9.9F, 3, 9.9F, 7}, 0, 0, 0, 0, 10, 10, 10, 10, 0)
        Dim Grid = R.MyExits(0).Waypoint.Cells
        Assert.DoesNotContain(R.MyExits(0).Waypoint.AllCells, Function(C) C.DirectionSet)
        Assert.True(Grid(0, 0).TD >= 9, "TD " & Grid(0, 0).TD)
    End Sub
End Class
