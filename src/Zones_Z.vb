Imports System.Drawing
Imports System.Linq
Imports System.Math
Imports TTAMdataCls_00

<Serializable()> Partial Public Class Zones

    'This part of the class Zones holds the properties of a zone and the code that sets up its geometry, cells, exits, vents and population

    Private aDest As struc_Destination
    ''' <summary>
    ''' Scratch values for e_Destination. They are shared across calls and are not stored per
    ''' person.
    ''' </summary>
    Private x_target As Single
    Private y_target As Single
    Private target As cls_NearPeopleParameters
    Private Class PointsToSort
        Public Point As PointF
        Public Index As Integer
        Public Sub New(ByVal aPoint As PointF, ByVal aIndex As Integer)
            Point = aPoint
            Index = aIndex
        End Sub
    End Class

    ''' <summary>
    ''' Blockage outline in zone coordinates. minDist starts at MaxValue. Remove marks it for
    ''' deletion by RemoveOverlap.
    ''' </summary>
    Public Class BlockageData
        Public minDist As Single = Single.MaxValue
        Public Coordinates As List(Of Areas.Coordinate)
        Public Remove As Boolean
        Public Sub New(ByVal aCoordinates As List(Of Areas.Coordinate))
            Coordinates = aCoordinates
        End Sub
    End Class


#Region "Z_Properties"

    Public Manual As Boolean
    Public ThreadNumber As Integer
    Public Type As ZoneType
    Public Name As String
    Public Length As Single
    Public Width As Single
    Public Height As Single
    Public Area_Nett As Single
    Public Area_Gross As Single
    Public Perimeter As Single
    Public SpinHorz As Single
    Public SpinVert As Single
    ''' <summary>
    ''' The sign of Loops sets the turning direction of a spiral ramp. 0 means a straight ramp.
    ''' </summary>
    Public Loops As Single
    Public Visible As Boolean = True
    Public Position As ZonePosition
    Public Index As Integer
    Public FeederZone As Boolean = False
    Public NewWallsIndices() As Short
    Public NewWallsVerticsNoneSerilised() As CustomVertexPositionOnly
    Public AreaPolygon As New List(Of Areas.VerticeData)
    Public AreaPolygonWithBlockages As New List(Of Areas.VerticeData)
    Public Rnd As Single
    Public isOutside As Boolean
    Public LiftCar As Boolean
    Public Lift As LiftData
    Public ExitToStairLiftDirection As Direction
    Public MyArea_Ref As String
    Public MyArea As Areas
    Public MyHRR_Ref As String
    Public myHRR_RefData As New HRRS.FireSetupData
    Public MyHRR As HRRS
    Public MyVents_Ref As New List(Of String)
    Public MyVents As New List(Of Vents)
    Public ZoneBelow As Zones
    Public MyExits_Ref As New List(Of String)
    Public MyExits As New List(Of Exits)
    ''' <summary>
    ''' This is an empty array (upper bounds −1) until z_InitializeCells sizes it. Only non-feeder
    ''' floor zones with exits get cells.
    ''' </summary>
    Public Cells(-1, -1) As ZoneCell
    Public AllCells As New List(Of ZoneCell)
    Public FewNeighbourCells As New List(Of ZoneCell)
    Public AllCellsInMainLoop As New List(Of ZoneCell)
    Public MyBlockages_Ref As New List(Of String)
    Public MyBlockages As New List(Of Areas)
    Public Landings As Integer
    Public DirectionDown As Boolean
    Public ExitTo_ As New List(Of Exits.ExitData)
    Public DeltaP() As Integer
    Public DeltaQueuing() As Integer
    Public DeltaD() As Single
    Public Pop_t() As List(Of Person)
    Public NumPeople As Integer
    Public InitialPopulation As Integer
    Public Density As Single
    Public EmptyTime As Single
    Public t_preDist As String
    Public WalkingSpeedDist As String
    Public AllocatedExit As String
    Public RampSpeed As Single = 0.5
    Public hasDetector As Boolean = False
    Public isPremovementPhase As Boolean = False
    Public isEvacuatingFromLowVisibility As Boolean = False
    Public Population As New List(Of Person)
    Public TreadWidth As Single
    Public TravelDistance As Single
    ''' <summary>
    ''' These must be set before the sort and filter callbacks that read them run.
    ''' </summary>
    Private zLiftHeight As Single
    Private TargetX As Single
    Private TargetY As Single
    Public FireAffected As Boolean
    Public MassOverFlow As Single
    Public smk_t As New LayerData
    Public smk() As LayerData
    Public LowestLayerDepth As Single

    Private Delegate Function CheckExitAllocation(ByVal A As Exits) As Boolean

    <Serializable()> Public Enum Direction
        Automatic = 0
        North = 1
        South = 2
        East = 3
        West = 4
    End Enum

    ''' <summary>
    ''' Value type, so copying to smk(t) takes a snapshot. K is in kelvin, m is the interface height
    ''' above the floor, and visibility is in metres, capped at 100.
    ''' </summary>
    <Serializable()> Public Structure LayerData
        Public K As Single
        Public kJ As Single
        Public kg_smoke As Single
        Public kg_part As Single
        Public kg_CO As Single
        Public m3 As Single
        Public m As Single
        Public N_smoke As Single
        Public Vis_Ref As Single
        Public Vis_Emit As Single
        Public kW_m2_Rad As Single
        Public NumExtractPoints As Integer
        Public SmkVented As Single
        Public Plu_Temp_Av As Single
        Public Plu_Axial_Av As Single
        Public Plu_mass As Single
    End Structure

    ''' <summary>
    ''' Z holds the car height per smoke step. myLiftCalls exists only for zones built as lift cars.
    ''' </summary>
    <Serializable()> Public Structure LiftData
        Public Z() As Single
        Public Speed As Single
        Public TimeToMaxSpeed As Single
        Public TimeDoorsOpen As Single
        Public MaxTimeWaiting As Single
        Public myLiftCalls As List(Of Zones)
        Public myDestinationZone As Zones
        Public myLiftShaft As Zones
        Public myLift As Zones
        Public Docked As Boolean
    End Structure

    <Serializable()> Public Structure ZonePosition
        Public X As Single
        Public Y As Single
        Public Z As Single
    End Structure

    Public Enum ZoneType
        Stair = 0
        Floor = 1
        Lift = 2
        LiftShaft = 3
        Ramp = 4
    End Enum

#End Region

#Region "Z_Creation of this class and also clearing it"

    Public Sub New(ByVal Options_ As cls_Options, ByVal ManuallyCreated As Boolean, ByVal IsLiftCar As Boolean)
        Options = Options_
        ' A zero time step becomes 1 to avoid dividing by zero. Arrays get AnalysisTime /
        ' TimeStepSmk + 1 entries: 600 s at 0.5 s gives 1201.
        If Options.Analysis.TimeStepSmk = 0 Then Options.Analysis.TimeStepSmk = 1
        ReDim smk(Options.Analysis.AnalysisTime / Options.Analysis.TimeStepSmk)
        ReDim Lift.Z(Options.Analysis.AnalysisTime / Options.Analysis.TimeStepSmk)
        ReDim DeltaP(UBound(smk)) : ReDim DeltaD(UBound(smk)) : ReDim DeltaQueuing(UBound(smk))

        Manual = ManuallyCreated
        ' Lift cars start docked with an empty call list.
        If IsLiftCar Then
            Lift.myLiftCalls = New List(Of Zones)
            Lift.Docked = True
        End If
    End Sub

    Private SearchName As String
    ''' <summary>
    ''' SearchName must be set before this predicate is used.
    ''' </summary>
    Private Function IsNameThere(ByVal aArea As Areas) As Boolean
        If aArea.Name = SearchName Then Return True
        Return False
    End Function

#End Region

#Region "-----------------Z_MinMax Area"

    ''' <summary>
    ''' Returns the bounding-box corners in the order (minX, minY), (minX, maxY), (maxX, maxY),
    ''' (maxX, minY). Callers read index 0 for the minimum corner, 1 for maxY and 3 for maxX. An
    ''' empty input throws.
    ''' </summary>
    Private Function z_AreaMinMax(ByVal Walls() As List(Of Areas.Coordinate)) As PointF()


        Dim AreaAll As New List(Of Areas.Coordinate)
        For Each aWall In Walls
            For Each aCoordinate In aWall
                AreaAll.Add(New Areas.Coordinate(aCoordinate.X, aCoordinate.Y))
            Next
        Next

        Dim aList As New List(Of PointF)
        Dim MinX As Single
        Dim MaxX As Single
        Dim MinY As Single
        Dim MaxY As Single

        With AreaAll
            .Sort(AddressOf z_SortX)
            MinX = .Item(0).X
            MaxX = .Item(.Count - 1).X
            .Sort(AddressOf z_SortY)
            MinY = .Item(0).Y
            MaxY = .Item(.Count - 1).Y
        End With

        aList.Add(New PointF(MinX, MinY))
        aList.Add(New PointF(MinX, MaxY))
        aList.Add(New PointF(MaxX, MaxY))
        aList.Add(New PointF(MaxX, MinY))

        Return aList.ToArray

    End Function

    ''' <summary>
    ''' This overload sorts the list passed in, so callers pass a copy.
    ''' </summary>
    Private Function z_AreaMinMax(ByVal Area As List(Of Areas.Coordinate)) As PointF()


        Dim aList As New List(Of PointF)
        Dim MinX As Single
        Dim MaxX As Single
        Dim MinY As Single
        Dim MaxY As Single

        With Area
            .Sort(AddressOf z_SortX)
            MinX = .Item(0).X
            MaxX = .Item(.Count - 1).X
            .Sort(AddressOf z_SortY)
            MinY = .Item(0).Y
            MaxY = .Item(.Count - 1).Y
        End With

        aList.Add(New PointF(MinX, MinY))
        aList.Add(New PointF(MinX, MaxY))
        aList.Add(New PointF(MaxX, MaxY))
        aList.Add(New PointF(MaxX, MinY))

        Return aList.ToArray

    End Function

    Private Function z_SortX(ByVal A As Areas.Coordinate, ByVal B As Areas.Coordinate) As Integer
        If A.X = B.X Then Return 0
        If A.X > B.X Then Return 1
        If A.X < B.X Then Return -1
    End Function

    Private Function z_SortY(ByVal A As Areas.Coordinate, ByVal B As Areas.Coordinate) As Integer
        If A.Y = B.Y Then Return 0
        If A.Y > B.Y Then Return 1
        If A.Y < B.Y Then Return -1
    End Function

#End Region

#Region "-----------------Initilise Zones and stuff non dependent on Initilisation of other zones"
    <Serializable()> Public Structure CustomVertexPositionOnly
        Dim x As Single
        Dim y As Single
        Dim z As Single
    End Structure
    ''' <summary>
    ''' Gross area is taken with no blockages and net area with all of them, so the first blockage
    ''' pass must run on an empty list. A zero net area becomes 10000 so later density divisions
    ''' stay finite.
    ''' </summary>
    Public Sub z_InitiliseZoneMesh(ByVal Areas() As Areas, ByVal Zones() As Zones)
        'Walls

        If Me.isOutside Then Exit Sub
        If Me.MyArea Is Nothing Then Exit Sub
        z_AddBlockages(Zones)

        Dim holdblockages As New List(Of Areas)
        holdblockages.AddRange(Me.MyBlockages)
        Me.MyBlockages.Clear()
        z_InitializeBlockages(Areas)

        Me.MyArea.TriangulateVertices()

        Me.Area_Gross = Me.MyArea.Area
        Me.MyBlockages.AddRange(holdblockages)
        z_InitializeBlockages(Areas)

        Me.MyArea.TriangulateVertices()

        Me.Area_Nett = Me.MyArea.Area
        If Me.Area_Nett = 0 Then Me.Area_Nett = 10000

        ' The perimeter includes the closing edge from the last vertex back to the first.
        For i As Integer = 0 To Me.MyArea.OriginalCoordinates.Count - 2
            Me.Perimeter += Me.Distance(Me.MyArea.OriginalCoordinates.Item(i).X, Me.MyArea.OriginalCoordinates.Item(i + 1).X, Me.MyArea.OriginalCoordinates.Item(i).Y, Me.MyArea.OriginalCoordinates.Item(i + 1).Y, 0, 0)
        Next
        Me.Perimeter += Me.Distance(Me.MyArea.OriginalCoordinates.Item(Me.MyArea.OriginalCoordinates.Count - 1).X, Me.MyArea.OriginalCoordinates.Item(0).X, Me.MyArea.OriginalCoordinates.Item(Me.MyArea.OriginalCoordinates.Count - 1).Y, Me.MyArea.OriginalCoordinates.Item(0).Y, 0, 0)
        Dim i3 As Integer
        For i3 = Me.MyArea.VerticesNotserilised.Length / 2 To Me.MyArea.VerticesNotserilised.Length - 1
            Me.MyArea.VerticesNotserilised(i3).z = 1

        Next

        ' The wall mesh has a bottom ring at z = 0 followed by a top ring at z = 1. Each edge adds
        ' two triangles, and the top ring is offset by the vertex count. With 4 corners the first
        ' quad is (0, 4, 1) and (4, 1, 5).
        ReDim NewWallsVerticsNoneSerilised(Me.MyArea.OriginalCoordinates.Count * 2 - 1)
        Dim i2 As Integer
        i2 = 0
        For Each aCoordinate In Me.MyArea.OriginalCoordinates

            NewWallsVerticsNoneSerilised(i2).x = aCoordinate.X
            NewWallsVerticsNoneSerilised(i2).y = aCoordinate.Y
            NewWallsVerticsNoneSerilised(i2).z = 0
            i2 += 1
        Next
        For Each aCoordinate In Me.MyArea.OriginalCoordinates

            NewWallsVerticsNoneSerilised(i2).x = aCoordinate.X
            NewWallsVerticsNoneSerilised(i2).y = aCoordinate.Y
            NewWallsVerticsNoneSerilised(i2).z = 1
            i2 += 1
        Next

        Dim m As Integer
        ReDim NewWallsIndices((Me.MyArea.OriginalCoordinates.Count * 2 * 3) - 1)
        m = 0
        For i = 0 To UBound(NewWallsIndices) - 6 Step 6
            NewWallsIndices(i) = m
            NewWallsIndices(i + 1) = m + Int(UBound(NewWallsVerticsNoneSerilised) / 2) + 1
            NewWallsIndices(i + 2) = m + 1
            NewWallsIndices(i + 3) = m + Int(UBound(NewWallsVerticsNoneSerilised) / 2) + 1
            NewWallsIndices(i + 4) = m + 1
            NewWallsIndices(i + 5) = m + 1 + Int(UBound(NewWallsVerticsNoneSerilised) / 2) + 1
            m += 1
        Next

    End Sub
#End Region

#Region "-----------------Blockages"


    ''' <summary>
    ''' Other zones that are not outside and not ramps, lying within this zone's footprint and
    ''' height, become blockages. Their Origin is written on the other zone's own Areas object,
    ''' relative to this zone.
    ''' </summary>
    Private Sub z_AddBlockages(ByVal Zones() As Zones)
        Dim aBlockage As Zones
        For Each aBlockage In Zones

            If (aBlockage Is Me = False) And (aBlockage.isOutside = False) Then
                If (Not (aBlockage.MyArea Is Nothing) AndAlso Me.z_IsInside(aBlockage)) And (aBlockage.Type <> ZoneType.Ramp) Then
                    Dim aArea As Areas
                    aArea = aBlockage.MyArea
                    With aArea
                        .Origin.X = aBlockage.Position.X - Me.Position.X
                        .Origin.Y = aBlockage.Position.Y - Me.Position.Y
                        Me.MyBlockages.Add(aArea)
                    End With
                End If
            End If
        Next

    End Sub

    Private Function z_IsInside(ByVal aBlockage As Zones) As Boolean

        With aBlockage
            ' Only the far corner (Position + size) is tested, strictly inside in X and Y.
            ' Vertically, any overlap counts.
            If (.Position.X + .Length > Me.Position.X And .Position.X + .Length < Me.Position.X + Me.Length) AndAlso _
                    (.Position.Y + .Width > Me.Position.Y And .Position.Y + .Width < Me.Position.Y + Me.Width) AndAlso _
                    (.Position.z + .Height > Me.Position.z And .Position.z < Me.Position.z + Me.Height) Then

                Return True
            End If
        End With
        Return False

    End Function

    ''' <summary>
    ''' Merges blockages into the zone outline as keyhole cuts, so one polygon works with
    ''' IsPointInsidePolygon. AreaPolygonWithBlockages is rebuilt from scratch.
    ''' </summary>
    Private Sub z_InitializeBlockages(ByVal AreasLst() As Areas)
        If Me.isOutside Then Exit Sub
        If Me.MyArea Is Nothing Then Exit Sub
        Me.AreaPolygonWithBlockages.Clear()
        Dim BlockageHolder As List(Of BlockageData)
        Dim CurrentNearestLength As Single
        Dim NErestPoint As Single



        Dim CoordinatesComb As New List(Of Areas.VerticeData)
        With Me.MyArea
            For Each aCoordinate In Me.MyArea.Coordinates
                Dim a As New Areas.VerticeData
                a.X = aCoordinate.X + Me.Position.X
                a.Y = aCoordinate.Y + Me.Position.Y
                CoordinatesComb.Add(a)
            Next
        End With


        BlockageHolder = New List(Of BlockageData)
        For Each aBlockage In Me.MyBlockages
            For Each anArea In AreasLst
                If UCase(anArea.Name) = UCase(aBlockage.Name) Then
                    If anArea.Coordinates.Count > 0 Then
                        Dim AreaExtremes As PointF()
                        Dim PickArea As New List(Of Areas.Coordinate)
                        PickArea.AddRange(anArea.Coordinates)
                        AreaExtremes = z_AreaMinMax(PickArea)
                        Dim CoordinatesToFindBlockage As New List(Of Areas.Coordinate)
                        For Each aCoordinate In anArea.Coordinates
                            ' Each blockage is shifted so its minimum corner sits at the
                            ' blockage's Origin.
                            CoordinatesToFindBlockage.Add(New Areas.Coordinate(aCoordinate.X + aBlockage.Origin.X - AreaExtremes(0).X, aCoordinate.Y + aBlockage.Origin.Y - AreaExtremes(0).Y))
                        Next
                        BlockageHolder.Add(New BlockageData(CoordinatesToFindBlockage))
                    End If
                End If
            Next

        Next
        'This part deletes conflicting blockages which often overlap

        CurrentNearestLength = Single.MaxValue
        Dim CoordinatesToCheck As New List(Of Areas.VerticeData)
        ' If any vertex of one blockage lies inside another, the second is dropped. Blockages with
        ' a vertex outside the zone outline are dropped next.
        For Each aBlockage In BlockageHolder
            If aBlockage.Remove = False Then
                CoordinatesToCheck.Clear()
                For Each aCorordinate In aBlockage.Coordinates
                    Dim Coord As New Areas.VerticeData
                    Coord.X = aCorordinate.X
                    Coord.Y = aCorordinate.Y
                    CoordinatesToCheck.Add(Coord)
                Next
                For Each aBlock2 In BlockageHolder
                    If Not (aBlockage Is aBlock2) Then
                        For Each aCoordinate In aBlock2.Coordinates
                            If Areas.IsPointInsidePolygon(CoordinatesToCheck, aCoordinate.X, aCoordinate.Y) Then
                                aBlock2.Remove = True
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
        Next

        CoordinatesToCheck.Clear()
        For Each aCorordinate In Me.MyArea.Coordinates
            Dim Coord As New Areas.VerticeData
            Coord.X = aCorordinate.X
            Coord.Y = aCorordinate.Y
            CoordinatesToCheck.Add(Coord)
        Next

        For Each aBlock2 In BlockageHolder

            If aBlock2.Remove = False Then
                For Each aCoordinate In aBlock2.Coordinates
                    If Not (Areas.IsPointInsidePolygon(CoordinatesToCheck, aCoordinate.X, aCoordinate.Y)) Then aBlock2.Remove = True : Exit For
                Next
            End If
        Next

        BlockageHolder.RemoveAll(AddressOf RemoveOverlap)

        If BlockageHolder.Count > 0 Then 'finds the closest blockages first

            Dim BlockstoStartAt As BlockageData = Nothing
            CurrentNearestLength = Single.MaxValue
            For Each aBlock In BlockageHolder

                For Each aCoordinateBlock In aBlock.Coordinates
                    For Each aCoordinateArea In Me.MyArea.Coordinates
                        NErestPoint = (((aCoordinateBlock.X - aCoordinateArea.X) ^ 2 + (aCoordinateBlock.Y - aCoordinateArea.Y) ^ 2) ^ 0.5)
                        If NErestPoint < CurrentNearestLength Then
                            BlockstoStartAt = aBlock
                            CurrentNearestLength = NErestPoint
                        End If
                    Next
                Next
FirstBlockFound:
            Next

            Dim LeftStart As New Areas.VerticeData
            Dim LeftEnd As New Areas.VerticeData
            Dim RightStart As New Areas.VerticeData

            'Second section finds the next
            Dim OrderedBlockages As List(Of BlockageData)
            Dim NextBlock As BlockageData = Nothing
            CurrentNearestLength = Single.MaxValue
            Dim mm As Integer
            OrderedBlockages = New List(Of BlockageData)
            OrderedBlockages.Add(BlockstoStartAt)
            CurrentNearestLength = Single.MaxValue
            mm = 0
            Dim SearchRem As New List(Of BlockageData)
            ' Chains blockages by nearest vertices. If a pass adds nothing the count never grows,
            ' so the 10000-pass limit ends the loop.
            While OrderedBlockages.Count < BlockageHolder.Count

                CurrentNearestLength = Single.MaxValue

                For Each blk In BlockageHolder

                    If OrderedBlockages.Contains(blk) = False Then
                        SearchRem.Clear()
                        SearchRem.AddRange(BlockageHolder)
                        SearchRem.Remove(OrderedBlockages(OrderedBlockages.Count - 1))
                        SearchRem.Remove(blk)

                        For Each aCoordinateBlock In blk.Coordinates


                            For Each aCoordinateBlock2 In OrderedBlockages(OrderedBlockages.Count - 1).Coordinates

                                NErestPoint = (((aCoordinateBlock.X - aCoordinateBlock2.X) ^ 2 + (aCoordinateBlock.Y - aCoordinateBlock2.Y) ^ 2) ^ 0.5)
                                If NErestPoint < CurrentNearestLength Then
                                    LeftStart.X = aCoordinateBlock.X

                                    LeftStart.Y = aCoordinateBlock.Y

                                    RightStart.X = aCoordinateBlock2.X

                                    RightStart.Y = aCoordinateBlock2.Y
                                    LeftEnd = LeftStart

                                    CurrentNearestLength = NErestPoint
                                    NextBlock = blk
                                    blk.minDist = CurrentNearestLength
                                    GoTo blockFound
                                End If
                            Next

                        Next

                    End If

BlockFound:
                Next


                If NextBlock Is Nothing = False Then OrderedBlockages.Add(NextBlock)
                NextBlock = Nothing
                mm += 1

                If mm > 10000 Then Exit While
            End While

            BlockageHolder = OrderedBlockages

            Dim Index As Integer
            ' Each ring is inserted after its nearest outline vertex. It is closed on itself and
            ' ends with that outline vertex again, so the path returns to the outline.
            For Each aBlock In BlockageHolder
                Index = z_GetInsertionPoint(Me.MyArea.Coordinates, aBlock.Coordinates)
                If Index < 0 Then Index = 0

                aBlock.Coordinates.Add(Me.MyArea.Coordinates(Index))
                Me.MyArea.Coordinates.InsertRange(Index + 1, aBlock.Coordinates)

            Next


            ' Consecutive duplicate vertices are removed one at a time, and the scan restarts
            ' after each removal.
            While True

                For i = 0 To Me.MyArea.Coordinates.Count - 2
                    If Me.MyArea.Coordinates(i).X = Me.MyArea.Coordinates(i + 1).X Then
                        If Me.MyArea.Coordinates(i).Y = Me.MyArea.Coordinates(i + 1).Y Then
                            Me.MyArea.Coordinates.RemoveAt(i)
                            Continue While

                        End If
                    End If
                Next
                Exit While
            End While


        End If

        If Not (Me.MyArea Is Nothing) Then
            For Each aCoordinate In Me.MyArea.Coordinates
                Dim Vert As New Areas.VerticeData
                Vert.X = aCoordinate.X
                Vert.Y = aCoordinate.Y
                Me.AreaPolygonWithBlockages.Add(Vert)
            Next
        End If
    End Sub

    Private Function SortOrgin(ByVal A As PointsToSort, ByVal B As PointsToSort) As Integer
        Dim DistA As Single = (A.Point.X ^ 2 + A.Point.Y ^ 2) ^ 0.5
        Dim DistB As Single = (B.Point.X ^ 2 + B.Point.Y ^ 2) ^ 0.5

        If DistA = DistB Then Return 0
        If DistA > DistB Then Return 1
        If DistA < DistB Then Return -1

    End Function

    Private Function RemoveOverlap(ByVal aBlockage As BlockageData) As Boolean
        Return aBlockage.Remove
    End Function

    Private Function SortNearBlockages(ByVal aArea As BlockageData, ByVal bArea As BlockageData) As Integer
        If aArea.minDist > bArea.minDist Then
            Return 1
            Exit Function
        End If
        If aArea.minDist < bArea.minDist Then
            Return -1
            Exit Function
        End If
        If aArea.minDist = bArea.minDist Then
            Return 0
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Rotates the ring to start at the vertex nearest the outline, closes it, reverses it, and
    ''' replaces the caller's list. It returns the nearest outline index, or −1 when the ring has 2
    ''' points or fewer, in which case the list is untouched.
    ''' </summary>
    Private Function z_GetInsertionPoint(ByVal aArea As List(Of Areas.Coordinate), ByRef aBlockage As List(Of Areas.Coordinate)) As Integer

        If aBlockage.Count <= 2 Then Return -1

        Dim counter As Integer = 0
        Dim CounterBlockage As Integer
        Dim BlockageIndex As Integer
        Dim NearestDist As Single = Single.MaxValue
        Dim orderedBlockage As List(Of Areas.Coordinate)
        Dim IndexPoint As Integer
        For Each aPoint1 In aArea
            BlockageIndex = 0
            For Each aPoint2 In aBlockage
                Dim NearestDist2 As Single = ((aPoint2.X - aPoint1.X) ^ 2 + (aPoint2.Y - aPoint1.Y) ^ 2) ^ 0.5

                If NearestDist2 < NearestDist Then

                    NearestDist = NearestDist2
                    CounterBlockage = BlockageIndex
                    IndexPoint = counter

                End If
                BlockageIndex += 1

            Next
            counter += 1

        Next

        orderedBlockage = New List(Of Areas.Coordinate)
        For i = 0 To aBlockage.Count - 1

            orderedBlockage.Add(aBlockage(CounterBlockage))
            CounterBlockage += 1
            If CounterBlockage >= aBlockage.Count Then CounterBlockage = 0
        Next
        orderedBlockage.Add(orderedBlockage(0))
        aBlockage = orderedBlockage
        aBlockage.Reverse()

        Return IndexPoint
    End Function

#End Region

#Region "-----------------Z_Initialize"


    Public Function z_InitializePopulation(ByVal TTAMdata As TTAMAnalysis) As String
        Try
            Dim m As Integer
            Dim t As Integer
            Dim FrontOrRear As Integer
            Dim ThisPop As Integer

            m = TTAMdata.TTAM_rnd.Next(1, 250)

            'Allocated to middle of zone for now
            ThisPop = 0

            FrontOrRear = 255 - m
            ' Person numbers continue from the shared PopulationCount. Each person gets one record
            ' per smoke step.
            For nP = TTAMAnalysis.PopulationCount + 1 To TTAMAnalysis.PopulationCount + Me.InitialPopulation
                Dim aPerson As New Person(nP - 1, Options, TTAMdata.TTAM_rnd)
                TTAMAnalysis.People.Add(aPerson)
                With aPerson
                    .t = New Person.Interval(Options.Analysis.AnalysisTime / Options.Analysis.TimeStepSmk) {}

                    e_AddPerson(aPerson, 0, Me, Nothing, TTAMdata)
                End With
            Next

            ReDim Me.Pop_t(Options.Analysis.AnalysisTime / Options.Analysis.TimeStepSmk)
            For i2 = 0 To Options.Analysis.AnalysisTime / Options.Analysis.TimeStepSmk
                Me.Pop_t(i2) = New List(Of Person)
            Next

            'Add people to Population
            TTAMAnalysis.PopulationCount = TTAMAnalysis.PopulationCount + Me.InitialPopulation
            Me.DeltaP(0) = Me.NumPeople
            Me.DeltaD(0) = Me.NumPeople / Me.Area_Nett
            Me.e_SetPersonLocation(0, TTAMdata)
            For Each aPerson In Me.Population
                If aPerson.Egress.ExitTowards Is Nothing = False Then
                    aPerson.Egress.MaxLiftWaitingTime = aPerson.Egress.ExitTowards.ExitTo.Lift.MaxTimeWaiting
                End If
            Next

            'Individual Attributes
            If Me.Population.Count > 0 Then
                For Each aPerson In Me.Population
                    ' Incapacitation threshold and height are sampled per person, using a random
                    ' iteration index.
                    aPerson.Tenability.FED_max = Me.Options.Tenability.FED_Incapacitation.GetValue(TTAMdata.TTAM_rnd.Next(0, Options.Analysis.Iterations))
                    aPerson.General.Height = Options.Egress.P_height.GetValue(TTAMdata.TTAM_rnd.Next(0, Options.Analysis.Iterations))
                    aPerson.General.TrouserColour = TTAMdata.TTAM_rnd.NextDouble
                Next
            End If

            'allocate walking speed

            If WalkingSpeedDist = "" Then
                ' WalkingSpeedDist holds either a number or a distribution name. An empty value
                ' becomes 1.4.
                WalkingSpeedDist = 1.4
            End If

            If AllocatedExit = "" Then
                AllocatedExit = "DEFAULT"
            End If

            ' Exits are allocated after people are placed, because distances use their positions.
            ' Each person's direction is then copied to every step.
            e_AverageTravelDistance()
            For Each aPerson In Me.Population
                e_AllocateNewExit(aPerson, 0, TTAMdata, Nothing)

                For t = 1 To Options.Analysis.AnalysisTime / Options.Analysis.TimeStepSmk
                    aPerson.t(t).Direction = aPerson.t(0).Direction
                Next t
                t = 0

            Next
            z_AllocateWalkingSpeed(TTAMdata)

            'tA_Pre

            If (t_preDist Is Nothing) Then t_preDist = 0
            ' A numeric t_preDist is a fixed time. Otherwise a distribution of that name is
            ' sampled per person. If neither applies, t_pre is left unchanged.
            If (IsNumeric(t_preDist)) Then
                For Each aPerson In Me.Population
                    aPerson.Egress.t_pre = t_preDist
                Next
                GoTo OtherThing
            End If
            For Each distribution In Options.Egress.Distributions
                If UCase(distribution.Name) = UCase(t_preDist) Then
                    For Each aPerson In Me.Population
                        aPerson.Egress.t_pre = distribution.GetValue(TTAMdata.TTAM_rnd.Next(0, Options.Analysis.Iterations))
                    Next
                    GoTo OtherThing

                End If
            Next

OtherThing:

            ' The pre-movement phase starts at once unless detection time is added to
            ' pre-movement.
            isPremovementPhase = Not Options.Egress.DetectionSystem.AddDetectionToPremovement

            Return ""

        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' A numeric value gives everyone the same speed. A named distribution is sampled per person.
    ''' An unknown name leaves speeds unchanged.
    ''' </summary>
    Private Sub z_AllocateWalkingSpeed(ByVal TTAMdata As TTAMAnalysis)
        If IsNumeric(WalkingSpeedDist) Then
            For Each aPerson In Me.Population
                aPerson.Egress.WalkingSpeedOrginal = WalkingSpeedDist
                aPerson.Egress.WalkingSpeed = WalkingSpeedDist
            Next
            Exit Sub
        Else
            For Each DistrubitonIn In Options.Egress.Distributions
                If UCase(DistrubitonIn.Name) = UCase(WalkingSpeedDist) Then
                    For Each APersonIn In Me.Population
                        APersonIn.Egress.WalkingSpeedOrginal = WalkingSpeedDist
                        APersonIn.Egress.WalkingSpeed = DistrubitonIn.GetValue(TTAMdata.TTAM_rnd.Next(0, Options.Analysis.Iterations))

                    Next
                    GoTo DontNeedtoDoLoop
                End If
            Next
DontNeedtoDoLoop:
        End If

    End Sub

    Private Sub z_InitializeWalls()

        Dim c1, c2 As ZoneCell
        c1 = Nothing
        c2 = Nothing
        Dim NeighbourclsECells As New List(Of ExitCell)
        Dim dist As Single
        Dim dir As Single
        Dim x, j, w, z As Integer
        Dim aa, bb As Single
        If Not (Me.MyArea.WallCoordinates Is Nothing) Then

            ' Each wall edge, including the one from the last vertex back to the first, is mapped
            ' to cells, using the nearest cell when an end is off the grid.
            For Each aWall In Me.MyArea.WallCoordinates

                For x = 0 To aWall.Count - 1

                    If x < aWall.Count - 1 Then
                        j = x + 1
                    Else
                        j = 0
                    End If

                    w = Int(aWall(x).X)
                    z = Int(aWall(x).Y)
                    c1 = If(w >= 0 And z >= 0 And w <= UBound(Me.Cells, 1) And z <= UBound(Me.Cells, 2), Me.Cells(w, z), Nothing)
                    If c1 Is Nothing Then
                        c1 = getClosetCell(w, z)
                    End If

                    w = Int(aWall(j).X)
                    z = Int(aWall(j).Y)
                    c2 = If(w >= 0 And z >= 0 And w <= UBound(Me.Cells, 1) And z <= UBound(Me.Cells, 2), Me.Cells(w, z), Nothing)
                    If c2 Is Nothing Then
                        c2 = getClosetCell(w, z)
                    End If

                    If (Not (c1 Is Nothing)) And (Not (c2 Is Nothing)) Then


                        dist = Distance(c1.X, c2.X, c1.Y, c2.Y, 0, 0)

                        dir = c1.chkAngle(c2) * PI / 180

                        ' The edge is walked in 0.1 m steps four times with ±0.25 offsets, so the
                        ' marked wall is about a cell thick.
                        For m = 0 To 3
                            Select Case m
                                Case 0
                                    aa = -0.25
                                    bb = -0.25
                                Case 1
                                    aa = -0.25
                                    bb = 0.25
                                Case 2
                                    aa = 0.25
                                    bb = 0.25
                                Case 3
                                    aa = 0.25
                                    bb = -0.25

                            End Select


                            For s As Single = 0 To dist Step 0.1F
                                w = CInt(c1.X_Int + (Math.Sin(dir) * s) + aa)
                                z = CInt(c1.Y_Int + (Math.Cos(dir) * s) + bb)


                                If Not Me.Cells(w, z) Is Nothing Then
                                    Me.Cells(w, z).IsWall = True

                                End If


                            Next
                        Next


                    End If

                Next

            Next

        End If


    End Sub

    ''' <summary>
    ''' Sorts AllCells in place, so its order changes after every call. The target point is passed
    ''' through ZoneCell's static NearX and NearY.
    ''' </summary>
    Private Function getClosetCell(ByVal x As Integer, ByVal y As Integer) As ZoneCell
        ZoneCell.NearX = x
        ZoneCell.NearY = y

        Me.AllCells.Sort(AddressOf ZoneCell.SortNearest)
        If Me.AllCells.Count > 0 Then
            Return Me.AllCells.Item(0)
        Else
            Return Nothing
        End If

    End Function
    Private newWallAreaCell As Areas.WallAreaCell
    Private Function isCellSame(ByVal aCell As Areas.WallAreaCell) As Boolean
        If newWallAreaCell.Cell Is aCell.Cell Then Return True
        Return False

    End Function
    Public Sub z_InitializeCells(ByVal RenderOnly As Boolean, ByVal TTAMdata As TTAMAnalysis)
        If Me.FeederZone Then Exit Sub
        If Me.MyArea Is Nothing Then Exit Sub
        If Me.Type <> ZoneType.Floor Then Exit Sub
        If Me.MyExits.Count = 0 Then Exit Sub
        Dim MaxX As Integer
        Dim MaxY As Integer
        Dim X2 As Single


        ' A whole-number length gives cells 0 to Length − 1. A fractional length rounds to the
        ' nearest integer: 10.3 gives 0 to 10.
        If Int(Me.Length) = Me.Length Then
            MaxX = Me.Length - 1
        Else
            MaxX = Me.Length
        End If

        If Int(Me.Width) = Me.Width Then
            MaxY = Me.Width - 1
        Else
            MaxY = Me.Width
        End If

        ReDim Me.Cells(MaxX, MaxY)

        Dim isInside As Boolean
        Dim Y2 As Single
        Dim relX1, relY1 As Single
        Dim CellOffsetXY As Single
        CellOffsetXY = 0.5 'width and length of a cell in metres
        For X = 0 To UBound(Me.Cells, 1)

            For Y = 0 To UBound(Me.Cells, 2)
                ' isInside becomes False when any test point near a corner (0.1 or 0.9 into the
                ' square) lies in the polygon, and that is when the cell is created.
                isInside = True
                For i = 0 To 3
                    'this sets the corner of the grid relative to the zone
                    Select Case i
                        Case 0
                            relX1 = 0.1     'bottom left corner
                            relY1 = 0.1
                        Case 1
                            relX1 = 0.1      'top left corner
                            relY1 = 0.9
                        Case 2
                            relX1 = 0.9   'top right corner
                            relY1 = 0.9
                        Case 3
                            relX1 = 0.9    'bottom right corner
                            relY1 = 0.1
                    End Select
                    X2 = X + relX1
                    Y2 = Y + relY1
                    If Areas.IsPointInsidePolygon(Me.AreaPolygonWithBlockages, X2, Y2) Then
                        isInside = False
                        Exit For
                    End If
                Next
                If Not (isInside) Then
                    Me.Cells(X, Y) = New ZoneCell(X + CellOffsetXY, Y + CellOffsetXY, X, Y, True, Me, Options, TTAMdata)
                    Me.AllCells.Add(Me.Cells(X, Y))
                End If
            Next
        Next


        ZoneCell.AddCellNeighbours(Me.Cells, Me.FewNeighbourCells)
        Me.z_InitializeWalls()


        ' NearCells starts with the cell and its neighbours. AddNearNeighbours is then called on
        ' each neighbour with that list. e_GetLocalDensity reads NearCells.
        For Each aCell In Me.AllCells

            aCell.NearCells.Add(aCell)
            aCell.NearCells.AddRange(aCell.NeighbouringCells)
            For Each aNeighbourCell In aCell.NeighbouringCells
                aNeighbourCell.AddNearNeighbours(aCell.NearCells)

            Next
        Next

    End Sub
    ''' <summary>
    ''' Returns the smallest straight distance from the cell to any exit midpoint, or 100000 when
    ''' there are no exits.
    ''' </summary>
    Private Function z_InitializeMinDistanceToExit(ByVal aGridCell As ZoneCell, ByVal ExitLst As List(Of Exits)) As Single
        Dim TD As Single
        Dim TD2 As Single
        Dim x As Single
        Dim y As Single
        TD = 100000

        For Each anExit In ExitLst

            x = anExit.Position.x + Sin(anExit.Orintation) * anExit.Width / 2
            y = anExit.Position.y + Cos(anExit.Orintation) * anExit.Width / 2
            TD2 = (((aGridCell.X - x) ^ 2) + ((aGridCell.Y - y) ^ 2)) ^ 0.5

            If TD2 < TD Then TD = TD2

        Next
        Return TD
    End Function
    Public Sub z_InitializeArea(ByRef Areas() As Areas)
        If Me.isOutside Then Exit Sub
        Dim MinMax() As PointF
        ' Non-floor zones without an area get a Length × Width rectangle, which is appended to the
        ' array passed by reference.
        If Me.Type <> ZoneType.Floor And Me.MyArea_Ref Is Nothing Then
            Dim tempArea As New Areas
            tempArea.Name = Me.Name & "Stair/Lift"

            Me.MyArea = tempArea

            Dim NewCoordinates As New List(Of Areas.Coordinate)
            NewCoordinates.Add(New Areas.Coordinate(0, 0))
            NewCoordinates.Add(New Areas.Coordinate(0, Me.Width))
            NewCoordinates.Add(New Areas.Coordinate(Me.Length, Me.Width))
            NewCoordinates.Add(New Areas.Coordinate(Me.Length, 0))
            Me.MyArea.Coordinates = NewCoordinates
            Me.MyArea.OriginalCoordinates.AddRange(NewCoordinates)
            ReDim Preserve Areas(UBound(Areas) + 1)
            Areas(UBound(Areas)) = Me.MyArea

        Else
            ' Floor zones copy the named area and shift it so its bounding-box minimum is the
            ' origin. Length and Width come from the box, OffsetOrigin keeps the shift, and walls
            ' are shifted the same way.
            For Each aArea In Areas
                If UCase(aArea.Name) = UCase(Me.MyArea_Ref) Then
                    Dim NewArea As New Areas
                    NewArea.Coordinates = aArea.Coordinates
                    NewArea.WallCoordinates = aArea.WallCoordinates
                    NewArea.Name = aArea.Name
                    NewArea.Origin = aArea.Origin
                    NewArea.PicturePath = aArea.PicturePath
                    NewArea.OffsetX = aArea.OffsetX
                    NewArea.OffsetY = aArea.OffsetY
                    NewArea.Scale = aArea.Scale
                    Me.MyArea = NewArea


                    Dim Coordinates As New List(Of Areas.Coordinate)
                    Dim OrginalCoordinates As New List(Of Areas.Coordinate)
                    For Each aCoordinate In Me.MyArea.Coordinates
                        OrginalCoordinates.Add(New Areas.Coordinate(aCoordinate.X, aCoordinate.Y))
                    Next
                    MinMax = Me.z_AreaMinMax(OrginalCoordinates)

                    For Each aCoordinate In Me.MyArea.Coordinates
                        Coordinates.Add(New Areas.Coordinate(aCoordinate.X - MinMax(0).X, aCoordinate.Y - MinMax(0).Y))
                    Next
                    Me.MyArea.Coordinates = Coordinates
                    Me.MyArea.OriginalCoordinates.AddRange(Coordinates)
                    Me.Length = MinMax(3).X - MinMax(0).X
                    Me.Width = MinMax(1).Y - MinMax(0).Y
                    Me.MyArea.OffsetOrigin.X = MinMax(0).X
                    Me.MyArea.OffsetOrigin.Y = MinMax(0).Y
                    If Not (Me.MyArea.WallCoordinates Is Nothing) Then

                        Dim CoordinateWallcombined(UBound(Me.MyArea.WallCoordinates)) As List(Of Areas.Coordinate)
                        Dim c1 As Integer
                        c1 = 0
                        Dim Coordinates_2 As List(Of Areas.Coordinate)
                        For Each aWallCoordinates In Me.MyArea.WallCoordinates

                            Coordinates_2 = New List(Of Areas.Coordinate)
                            For Each aWallCoordinate In aWallCoordinates
                                Coordinates_2.Add(New Areas.Coordinate(aWallCoordinate.X - MinMax(0).X, aWallCoordinate.Y - MinMax(0).Y))
                            Next
                            CoordinateWallcombined(c1) = New List(Of Areas.Coordinate)
                            CoordinateWallcombined(c1).AddRange(Coordinates_2)
                            c1 += 1
                        Next

                        Me.MyArea.WallCoordinates = CoordinateWallcombined

                    End If
                End If
            Next
        End If

        If Not (Me.MyArea Is Nothing) Then
            For Each aCoordinate In Me.MyArea.Coordinates
                Dim aVertice As New Areas.VerticeData
                aVertice.X = aCoordinate.X
                aVertice.Y = aCoordinate.Y
                Me.AreaPolygon.Add(aVertice)
            Next

        End If

        ' MyArea must be set by this point: a floor zone whose area name matches nothing throws
        ' here.
        Me.MyArea.CreateImageVertexBuffer()
    End Sub

    Public Sub z_InitializeHRR(ByVal allHRRs() As HRRS, ByVal TTAMdata As TTAMAnalysis)
        Dim m As Integer
        For Each anhrr In allHRRs
            If UCase(Me.myHRR_RefData.FireName) = UCase(anhrr.Name) Then
                Dim aHRR As New HRRS(Options, Me)
                With aHRR
                    If Me.myHRR_RefData.Automatic = True Then
                        .Position.X = Me.Position.X + Me.Length / 2
                        .Position.Y = Me.Position.Y + Me.Width / 2
                    Else
                        .Position.X = Me.Position.X + Me.myHRR_RefData.x
                        .Position.Y = Me.Position.Y + Me.myHRR_RefData.y
                    End If
                    ' A random fire location picks a random cell. A zone without cells uses its
                    ' centre.
                    If Me.myHRR_RefData.RndLocation Then
                        m = TTAMdata.TTAM_rnd.Next(Me.AllCells.Count)
                        If Me.AllCells.Count > 0 Then
                            If Me.AllCells.Count > m Then
                                .Position.X = Me.Position.X + Me.AllCells.Item(m).X
                                .Position.Y = Me.Position.Y + Me.AllCells.Item(m).Y
                            End If
                        Else
                            .Position.X = Me.Position.X + Me.Length / 2
                            .Position.Y = Me.Position.Y + Me.Width / 2
                        End If
                    End If
                    .Position.Z = Me.Position.Z
                    .Alpha = anhrr.Alpha
                    .Alpha_Text = anhrr.Alpha_Text
                    .DecayDuration = anhrr.DecayDuration
                    .DecayPhase = anhrr.DecayPhase
                    .DecayRate = anhrr.DecayRate
                    .FireStopTime = anhrr.FireStopTime
                    .FlashedOver = anhrr.FlashedOver
                    .FlashedOverTime = anhrr.FlashedOverTime
                    .Growing = anhrr.Growing
                    .kg_m2 = anhrr.kg_m2
                    .kJ_Burnt = anhrr.kJ_Burnt
                    .kJ_EndofSS = anhrr.kJ_EndofSS
                    .kJ_kg = anhrr.kJ_kg
                    .kJ_Remaining = anhrr.kJ_Remaining
                    .m2_Max = anhrr.m2_Max
                    .ActivationType = anhrr.ActivationType
                    .ActivationValue = anhrr.ActivationValue
                    .Manual_Flashover = anhrr.Manual_Flashover
                    .Manual_FlashTime_Sec = anhrr.Manual_FlashTime_Sec
                    .Name = anhrr.Name
                    .DiscountExitDistance = anhrr.DiscountExitDistance
                    .Q_UnitArea = anhrr.Q_UnitArea
                    .Spk = anhrr.Spk
                    .UseZoneArea = anhrr.UseZoneArea
                    .VentilationCtled = anhrr.VentilationCtled
                    .UserData = anhrr.UserData
                    .FilePath = anhrr.FilePath
                    .Spk.Temp = Options.Smoke.T_amb + 273
                    .BuildingQRAData = anhrr.BuildingQRAData
                    If .BuildingQRAData = True And anhrr.dQ Is Nothing = False Then
                        .GrowFire(anhrr.dQ)
                    Else
                        If .UserData = True Then
                            .GrowFire(0, 0)
                        Else
                            .GrowFire(anhrr.FilePath)
                        End If
                    End If


                End With
                Me.MyHRR = aHRR
            End If
        Next
        ' The layer starts empty: interface at the ceiling, visibility 100 and ambient temperature
        ' in every step.
        LowestLayerDepth = Me.Height

        smk_t.m = Me.Height
        smk_t.Vis_Ref = 100
        smk_t.Vis_Emit = 100
        smk_t.K = Options.Smoke.T_amb + 273
        For i = 0 To UBound(smk)
            smk(i) = New LayerData
            smk(i).m = Me.Height

        Next
        smk(0) = smk_t

    End Sub

    ''' <summary>
    ''' Links each vent to its target zone and copies settings from the template vent with the
    ''' matching name. Vents that find no target are removed at the end.
    ''' </summary>
    Public Sub z_InitializeVents(ByVal AllVents() As Vents, ByVal AllZones() As Zones, ByVal TTAMdata As TTAMAnalysis)
        Dim anotherZone As Zones
        Dim AnotherVent As Vents
        Dim newVent As Vents
        For Each aVent In Me.MyVents
            For Each anotherZone In AllZones
                If (anotherZone Is Me = False) Then


                    If UCase(anotherZone.Name) = UCase(aVent.myLandE.ZoneToVentName) Then

                        For Each AnotherVent In AllVents
                            If UCase(AnotherVent.Name) = UCase(aVent.myLandE.VentName) Then


                                aVent.VentTo = anotherZone
                                With AnotherVent
                                    aVent.Nat.ActivationType = AnotherVent.Nat.ActivationType
                                    aVent.Nat.ActivationValue = AnotherVent.Nat.ActivationValue
                                    aVent.Nat.Coefficient = AnotherVent.Nat.Coefficient
                                    aVent.Nat.m_Height = .Nat.m_Height
                                    aVent.Nat.IsAvailable = AnotherVent.Nat.IsAvailable
                                    aVent.Nat.BalHeight = AnotherVent.Nat.BalHeight
                                    aVent.Nat.BalDepth = AnotherVent.Nat.BalDepth
                                    aVent.Nat.PlumeType = AnotherVent.Nat.PlumeType
                                    aVent.Nat.ChannellingScreenWidth = AnotherVent.Nat.ChannellingScreenWidth
                                    aVent.Nat.Adherred = AnotherVent.Nat.Adherred
                                    aVent.Nat.m_Soffit = AnotherVent.Nat.m_Soffit

                                    aVent.Nat.IsLimited = AnotherVent.Nat.IsLimited


                                    If aVent.Nat.m_Soffit < 0 Then aVent.Nat.m_Soffit = 0
                                    aVent.Nat.m2_Inlet = AnotherVent.Nat.m2_Inlet
                                    aVent.Nat.m2_vent = AnotherVent.Nat.m2_vent

                                    aVent.Nat.Window = AnotherVent.Nat.Window
                                    aVent.Nat.m3_s_vent = AnotherVent.Nat.m3_s_vent

                                    aVent.Mech.ActivationType = AnotherVent.Mech.ActivationType
                                    aVent.Mech.ActivationValue = AnotherVent.Mech.ActivationValue
                                    aVent.Mech.IsAvailable = AnotherVent.Mech.IsAvailable
                                    aVent.Mech.m_Height = AnotherVent.Mech.m_Height
                                    aVent.Mech.m3s_vent = AnotherVent.Mech.m3s_vent

                                    aVent.Mech.NumperOfExtractPoints = AnotherVent.Mech.NumperOfExtractPoints


                                    ' A vent tied to an exit is drawn once against ProbablityVent.
                                    ' Success sets AlwaysVent, and failure sets
                                    ' Nat.ActivationValue to Single.MaxValue.
                                    If Not (aVent.myLandE.myExit Is Nothing) Then
                                        If TTAMdata.TTAM_rnd.NextDouble() <= aVent.myLandE.myExit.ProbablityVent Then
                                            aVent.myLandE.myExit.AlwaysVent = True
                                        Else
                                            aVent.Nat.ActivationValue = Single.MaxValue
                                        End If
                                        aVent.myLandE.myExit.myVent = aVent
                                    End If
                                    If aVent.Nat.Window And aVent.Nat.m_Soffit > Me.Height Then aVent.Nat.m_Soffit = Me.Height
                                    If aVent.Mech.m_Height > Me.Height Then aVent.Mech.m_Height = Me.Height

                                    aVent.SetVentLocation(Me, aVent.VentTo)
                                    ' An internal natural window gets a mirror vent in the target
                                    ' zone, with heights re-based to the target floor. For
                                    ' example, soffit 2.5 m with this floor at 3 m and the target
                                    ' at 0 m gives 5.5 m, clamped to the target height. Compass
                                    ' direction and offset are mirrored too.
                                    If aVent.Nat.IsAvailable And aVent.Nat.Window And aVent.VentTo.isOutside = False Then
                                        newVent = New Vents(Options, False)

                                        With newVent

                                            .VentTo = Me
                                            .Reciprocal = True
                                            .Nat.ActivationType = aVent.Nat.ActivationType
                                            .Nat.ActivationValue = aVent.Nat.ActivationValue
                                            .Nat.Coefficient = aVent.Nat.Coefficient
                                            .Nat.IsAvailable = aVent.Nat.IsAvailable
                                            .Nat.m_Height = aVent.Nat.m_Height
                                            .Nat.BalHeight = aVent.Nat.BalHeight
                                            .Nat.BalDepth = aVent.Nat.BalDepth
                                            .Nat.PlumeType = aVent.Nat.PlumeType
                                            .Nat.IsLimited = aVent.Nat.IsLimited

                                            .Nat.ChannellingScreenWidth = aVent.Nat.ChannellingScreenWidth
                                            .Nat.Adherred = aVent.Nat.Adherred
                                            .Nat.m_Soffit = aVent.Nat.m_Soffit + Me.Position.Z - aVent.VentTo.Position.Z
                                            If .Nat.m_Soffit < 0 Then .Nat.m_Soffit = 0
                                            If .Nat.m_Soffit > aVent.VentTo.Height Then .Nat.m_Soffit = aVent.VentTo.Height
                                            .Nat.m2_Inlet = aVent.Nat.m2_Inlet
                                            .Nat.m2_vent = aVent.Nat.m2_vent
                                            .Nat.m3_s_vent = aVent.Nat.m3_s_vent

                                            .Nat.Window = aVent.Nat.Window


                                            .Mech.ActivationType = aVent.Mech.ActivationType
                                            .Mech.ActivationValue = aVent.Mech.ActivationValue
                                            .Mech.IsAvailable = aVent.Mech.IsAvailable
                                            .Mech.m_Height = aVent.Mech.m_Height
                                            .Mech.m3s_vent = aVent.Mech.m3s_vent

                                            .Mech.NumperOfExtractPoints = aVent.Mech.NumperOfExtractPoints
                                            .Mech.m_Height = Me.Position.Z + aVent.Mech.m_Height - aVent.VentTo.Position.Z
                                            If .Nat.m_Soffit > aVent.VentTo.Height Then .Nat.m_Soffit = aVent.VentTo.Height
                                            If .Mech.m_Height > aVent.VentTo.Height Then .Mech.m_Height = aVent.VentTo.Height

                                            Select Case aVent.myLandE.Direction

                                                Case Vents.VentLocation_Data.OutsideDirection.Automatic
                                                Case Vents.VentLocation_Data.OutsideDirection.East
                                                    .myLandE.Direction = Vents.VentLocation_Data.OutsideDirection.West
                                                    .myLandE.Offset = Me.Position.Y + aVent.myLandE.Offset - aVent.VentTo.Position.Y
                                                Case Vents.VentLocation_Data.OutsideDirection.North
                                                    .myLandE.Direction = Vents.VentLocation_Data.OutsideDirection.South
                                                    .myLandE.Offset = Me.Position.X + aVent.myLandE.Offset - aVent.VentTo.Position.X
                                                Case Vents.VentLocation_Data.OutsideDirection.South
                                                    .myLandE.Direction = Vents.VentLocation_Data.OutsideDirection.North
                                                    .myLandE.Offset = Me.Position.X + aVent.myLandE.Offset - aVent.VentTo.Position.X
                                                Case Vents.VentLocation_Data.OutsideDirection.West
                                                    .myLandE.Direction = Vents.VentLocation_Data.OutsideDirection.East
                                                    .myLandE.Offset = Me.Position.Y + aVent.myLandE.Offset - aVent.VentTo.Position.Y
                                            End Select

                                            .Position = aVent.Position

                                            .Vertical = aVent.Vertical

                                            .SetVentLocation(aVent.VentTo, Me)
                                            If .Vertical Then
                                                .Position.Y = aVent.Position.Y
                                            Else
                                                .Position.X = aVent.Position.X
                                            End If
                                            .Position.Z = aVent.Position.Z
                                        End With
                                        aVent.VentTo.MyVents.Add(newVent)
                                        aVent.MyReciprocalVent = newVent
                                        newVent.MyReciprocalVent = aVent



                                    End If
                                    ' The target of a stair's vent gets this stair as its
                                    ' ZoneBelow, which s_MassOut uses to pass overflow.
                                    If Me.Type = ZoneType.Stair Then
                                        aVent.VentTo.ZoneBelow = Me
                                    End If
                                End With
                                Exit For
                            End If

                        Next
                    End If
                End If
            Next

        Next
        Me.MyVents.RemoveAll(AddressOf RemoveVentToNoArea)
    End Sub


    Private Function RemoveVentToNoArea(ByVal aVent As Vents) As Boolean
        If aVent.VentTo Is Nothing Then
            Return True
        End If
    End Function

    Public Sub z_InitializeExits(ByVal AllExits() As Exits, ByVal Zones() As Zones, ByVal AllAreas() As Areas, ByVal RenderOnly As Boolean, ByVal TTAMdata As TTAMAnalysis)

        Dim aZone As Zones
        Dim aExit As Exits

        Dim newExit As Exits
        Dim newVent As Vents

        For Each ExitToRef In Me.ExitTo_
            For Each aExit In AllExits
                If UCase(aExit.Name) = UCase(ExitToRef.ExitName) Then
                    For Each aZone In Zones
                        If UCase(aZone.Name) = UCase(ExitToRef.ZoneName) Then
                            ' Exits 0.5 m wide or narrower are ignored.
                            If Not (aExit.Width <= 0.5) Then


                                newExit = New Exits(Options, Me, TTAMdata)

                                Me.MyExits.Add(newExit)

                                With newExit


                                    ' An exit to a lift shaft leads into its lift car.
                                    If Not (aZone.Lift.myLift Is Nothing) AndAlso aZone.Type = ZoneType.LiftShaft Then
                                        .ExitTo = aZone.Lift.myLift
                                    Else
                                        .ExitTo = aZone
                                    End If

                                    .ExitType = aExit.ExitType
                                    .FlowRates = aExit.FlowRates
                                    .FlowDensitys = aExit.FlowDensitys
                                    .Name = aExit.Name
                                    .Width = aExit.Width
                                    .ProbablityVent = aExit.ProbablityVent
                                    .SetExitLocation(ExitToRef, Me, aZone)
                                    .AllocationType = aExit.AllocationType
                                    .ExitToAllocate = aExit.ExitToAllocate
                                    .OnOff = aExit.OnOff
                                    .AlwaysTake = aExit.AlwaysTake

                                    If ExitToRef.WallName <> "" Then
                                        .MyWalls = z_InitializeWallArea(ExitToRef, AllAreas)
                                    End If

                                    ' These zones get a companion vent named "VENT_" + exit name.
                                    ' z_InitializeVents links it by name, so exits must be set up
                                    ' first.
                                    If Me.Type = ZoneType.Floor Or (Me.Type = ZoneType.Stair And aZone.Type <> ZoneType.Stair) Or Me.Type = ZoneType.LiftShaft Then

                                        newVent = New Vents(Options, True)
                                        newVent.myLandE.myExit = newExit
                                        newVent.myLandE.Direction = ExitToRef.Direction
                                        newVent.myLandE.VentName = "VENT_" & .Name
                                        newVent.myLandE.Offset = ExitToRef.Offset
                                        newVent.myLandE.ZoneToVentName = ExitToRef.ZoneName
                                        Me.MyVents_Ref.Add("VENT_" & .Name & "_" & Me.Name & ":" & ExitToRef.ZoneName)
                                        Me.MyVents.Add(newVent)

                                    End If
                                End With
                                Exit For
                            End If
                        End If
                    Next

                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Floor zones only. The wall outline is shifted so its bounding-box minimum sits at (x_wall,
    ''' y_wall).
    ''' </summary>
    Public Function z_InitializeWallArea(ByVal Wall As Exits.ExitData, ByVal Areas() As Areas) As Areas
        If Me.Type <> ZoneType.Floor Then Return Nothing
        For Each aArea In Areas
            If UCase(aArea.Name) = UCase(Wall.WallName) Then
                Dim NewArea As New Areas
                NewArea.WallCoordinates = aArea.WallCoordinates
                NewArea.Name = aArea.Name

                NewArea.Origin = aArea.Origin
                Dim MinMax() As PointF
                MinMax = z_AreaMinMax(aArea.WallCoordinates)
                Dim CoordinateWallCombined(UBound(aArea.WallCoordinates)) As List(Of Areas.Coordinate)
                Dim c1 As Integer
                Dim Coordinates2 As List(Of Areas.Coordinate)
                For Each aWallCoordinates In aArea.WallCoordinates

                    Coordinates2 = New List(Of Areas.Coordinate)
                    For Each aWallCoordinate In aWallCoordinates
                        Coordinates2.Add(New Areas.Coordinate(aWallCoordinate.X - MinMax(0).X + Wall.x_wall, aWallCoordinate.Y - MinMax(0).Y + Wall.y_wall))
                    Next
                    CoordinateWallCombined(c1) = New List(Of Areas.Coordinate)
                    CoordinateWallCombined(c1).AddRange(Coordinates2)
                    c1 += 1
                Next

                NewArea.WallCoordinates = CoordinateWallCombined

                Return NewArea
            End If
        Next
        Return Nothing

    End Function
#End Region



End Class
