''' <summary>
''' One analysis of a building. Here only what its zones and exits share: the random numbers of
''' the run, the zone OUTSIDE that every analysis has (where people end up and from which fires draw
''' air and heat), everyone in the building, and the area over which a person's local density is
''' counted.
''' </summary>
<Serializable()> Public Class TTAMAnalysis
    Public TTAM_rnd As New Random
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

    Public Options As TTAMdataCls_00.cls_Options
    Public AllZones() As Zones = {}
    Public AllAreas() As Areas = {}
    Public AllExits() As Exits = {}
    Public AllVents() As Vents = {}
    Public AllHRRs() As HRRS = {}
    ''' <summary>
    ''' The last smoke step run: AnalysisTime / TimeStepSmk, or earlier when everyone is out.
    ''' </summary>
    Public LastStep As Integer

    ''' <summary>
    ''' Runs the case with these options: builds the building, sets it up in the order the zones'
    ''' and exits' comments require, then steps it through time. The result becomes
    ''' TTAMdata_Result.
    ''' </summary>
    Public Sub Run(ByVal CaseText As String, ByVal Options_ As TTAMdataCls_00.cls_Options)
        Options = Options_
        TTAM_rnd = New Random(Options.Analysis.Seed)
        People.Clear()
        PopulationCount = 0
        PersonAreaDensity = Math.PI * Options.Egress.PersonPoolRadius ^ 2
        Outside = New Zones(Options, True, False) With {.Name = "OUTSIDE", .isOutside = True}
        Dim aRnd As New SharpNeatLib.Maths.FastRandom(Options.Analysis.Seed)
        For Each aDistribution In Options.Egress.Distributions.Concat({Options.Egress.P_height, Options.Tenability.FED_Incapacitation})
            aDistribution.CalculateDistributionValues(Options.Analysis.Iterations, aRnd, Options.Analysis.Monte)
        Next
        ReadCase(CaseText)

        For Each anExit In AllExits
            anExit.SetExits(anExit.ExitType, anExit.Width, False)
        Next
        For Each aZone In AllZones.ToArray
            If aZone.Type = Zones.ZoneType.LiftShaft Then AddLiftCar(aZone)
        Next
        For Each aZone In AllZones
            aZone.z_InitializeArea(AllAreas)
        Next
        For Each aZone In AllZones
            aZone.z_InitiliseZoneMesh(AllAreas, AllZones)
            aZone.z_InitializeExits(AllExits, AllZones, AllAreas, False, Me)
            aZone.z_InitializeCells(False, Me)
        Next
        ' An exit's nearest cells reach into the cells of the zone it leads to.
        For Each aZone In AllZones
            For Each anExit In aZone.MyExits
                anExit.SetExitWayPoints(aZone, Me)
                anExit.SetNearestCellsToExit(aZone)
                anExit.Waypoint.AllCellsInMainLoop.AddRange(anExit.Waypoint.AllCells)
            Next
        Next
        For Each aZone In AllZones
            aZone.z_InitializeHRR(AllHRRs, Me)
            If aZone.MyHRR IsNot Nothing Then
                For Each anExit In aZone.MyExits
                    anExit.CheckExitFromFire(aZone.MyHRR)
                Next
            End If
        Next
        For Each aZone In AllZones
            aZone.z_InitializeVents(AllVents, AllZones, Me)
        Next
        For Each aZone In AllZones
            Dim Message As String = aZone.z_InitializePopulation(Me)
            If Message <> "" Then Throw New FormatException("Zone " & aZone.Name & ": " & Message)
        Next

        Dim dt As Single = Options.Analysis.TimeStepSmk
        For t = 1 To Int(Options.Analysis.AnalysisTime / dt)
            LastStep = t
            For Each aZone In AllZones
                aZone.s_LayerCalc(t)
                If aZone.LiftCar Then aZone.e_MoveLift(t)
            Next
            ' People walk every TimeStepEgressInteger smoke steps, each walk covering that time;
            ' between walks they stand where they were.
            Dim EgressStep As Boolean = t Mod Options.Analysis.TimeStepEgressInteger = 0
            For Each aPerson In People
                aPerson.Egress.TimeInZone += dt
                If EgressStep Then
                    aPerson.Egress.Moved = False
                    e_CalcGetClosetWaypoint(aPerson, t)
                Else
                    aPerson.t(t) = aPerson.t(t - 1)
                End If
            Next
            For Each aZone In AllZones
                For Each anExit In aZone.MyExits
                    anExit.SwitchOnOffVent(t)
                    If EgressStep Then anExit.CalcWeightedAngle(t, Me)
                Next
            Next
            For Each aZone In AllZones
                ' A shaft's people ride in its car, which takes them through the shaft's exits.
                If EgressStep And aZone.Type <> Zones.ZoneType.LiftShaft Then aZone.e_MovePeople(t, Me)
                aZone.e_RecordPersonLocation(t, Me)
                aZone.t_AddDose(t)
            Next
            If Options.Egress.StopAnalysisWhenAllOutside AndAlso People.All(Function(P) P.Egress.CurrentZone Is Outside Or P.Tenability.Fatal) Then Exit For
        Next
        TTAMdata_Result = Me
        SelectedCase = 0
        TotalPeopleToDraw = People.Count
    End Sub

    ''' <summary>
    ''' A lift shaft's car: a zone of the shaft's size that moves in it, linked both ways.
    ''' </summary>
    Private Sub AddLiftCar(ByVal Shaft As Zones)
        Dim Car As New Zones(Options, True, True) With {.Name = Shaft.Name & "_CAR", .Type = Zones.ZoneType.Lift, .LiftCar = True,
            .Position = Shaft.Position, .Length = Shaft.Length, .Width = Shaft.Width, .Height = Shaft.Height}
        Car.Lift.Speed = Shaft.Lift.Speed
        Car.Lift.TimeToMaxSpeed = Shaft.Lift.TimeToMaxSpeed
        Car.Lift.TimeDoorsOpen = Shaft.Lift.TimeDoorsOpen
        Car.Lift.MaxTimeWaiting = Shaft.Lift.MaxTimeWaiting
        Car.Lift.Z(0) = Shaft.Position.Z
        Car.Lift.myLiftShaft = Shaft
        Shaft.Lift.myLift = Car
        AllZones = AllZones.Concat({Car}).ToArray
    End Sub

    ''' <summary>
    ''' Builds the lists of the analysis from the text of a case, one object a line:
    ''' AREA name x,y x,y ... Field=value ...; WALL area x,y x,y ...; FIRE, EXIT, VENT or ZONE name
    ''' Field=value ...
    ''' A Field is a public field, a dotted name reaching into a part (Position.Z=3). A zone takes
    ''' repeated EXIT=exit,zone,offset,direction[,wall area,x,y], VENT=vent,zone,offset,direction
    ''' and BLOCKAGE=area. A line that names no such field, or a value that does not convert,
    ''' throws a FormatException naming the line.
    ''' </summary>
    Public Sub ReadCase(ByVal CaseText As String)
        Dim Areas_ As New List(Of Areas), Zones_ As New List(Of Zones) From {Outside}
        Dim Exits_ As New List(Of Exits), Vents_ As New List(Of Vents), HRRs_ As New List(Of HRRS)
        Dim Lines() As String = Split(Replace(CaseText, vbCr, ""), vbLf)
        For i = 0 To UBound(Lines)
            Dim Line As String = Trim(Lines(i))
            If Line = "" OrElse Line.StartsWith("'") Then Continue For
            Dim Words() As String = Line.Split(New Char() {" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
            Try
                If Words.Length < 2 Then Throw New FormatException("a line is a kind and a name")
                Dim Item As Object
                Select Case UCase(Words(0))
                    Case "AREA"
                        ' Its x,y words are its outline; its Field=value words are set below.
                        Dim anArea As New Areas
                        anArea.Coordinates.AddRange(ReadPoints(Words.Where(Function(W) Not W.Contains("=")).ToArray))
                        Item = anArea : Areas_.Add(anArea)
                    Case "WALL"
                        Dim anArea As Areas = Areas_.Find(Function(A) UCase(A.Name) = UCase(Words(1)))
                        If anArea Is Nothing Then Throw New FormatException("no area " & Words(1))
                        Dim Walls As New List(Of List(Of Areas.Coordinate))
                        If anArea.WallCoordinates IsNot Nothing Then Walls.AddRange(anArea.WallCoordinates)
                        Walls.Add(ReadPoints(Words))
                        anArea.WallCoordinates = Walls.ToArray
                        Continue For
                    Case "FIRE" : Item = New HRRS(Options, Nothing) : HRRs_.Add(Item)
                    Case "EXIT" : Item = New Exits(Options, Nothing, Me) : Exits_.Add(Item)
                    Case "VENT" : Item = New Vents(Options, False) : Vents_.Add(Item)
                    Case "ZONE" : Item = New Zones(Options, True, False) : Zones_.Add(Item)
                    Case Else : Throw New FormatException("no such kind " & Words(0))
                End Select
                Item.Name = Words(1)
                For Each Word In Words.Skip(2)
                    Dim Pair() As String = Word.Split(New Char() {"="c}, 2)
                    If Pair.Length < 2 AndAlso TypeOf Item Is Areas Then Continue For
                    If Pair.Length < 2 Then Throw New FormatException(Word & " is not Field=value")
                    If TypeOf Item Is Zones AndAlso ReadZoneList(Item, UCase(Pair(0)), Pair(1).Split(","c)) Then Continue For
                    SetField(Item, Pair(0), Pair(1))
                Next
            Catch ex As Exception
                Throw New FormatException("Line " & (i + 1) & ": " & ex.Message & " (" & Line & ")")
            End Try
        Next
        AllAreas = Areas_.ToArray : AllZones = Zones_.ToArray : AllExits = Exits_.ToArray
        AllVents = Vents_.ToArray : AllHRRs = HRRs_.ToArray
    End Sub

    Private Shared Function ReadPoints(ByVal Words() As String) As List(Of Areas.Coordinate)
        Dim Points As New List(Of Areas.Coordinate)
        For Each Word In Words.Skip(2)
            Dim XY() As String = Word.Split(","c)
            If XY.Length <> 2 Then Throw New FormatException(Word & " is not x,y")
            Points.Add(New Areas.Coordinate(Val(XY(0)), Val(XY(1))))
        Next
        Return Points
    End Function

    ''' <summary>
    ''' The repeated keys of a zone: EXIT, VENT and BLOCKAGE. False for any other key.
    ''' </summary>
    Private Function ReadZoneList(ByVal aZone As Zones, ByVal Key As String, ByVal Values() As String) As Boolean
        Select Case Key
            Case "EXIT"
                If Values.Length <> 4 And Values.Length <> 7 Then Throw New FormatException("EXIT=exit,zone,offset,direction[,wall area,x,y]")
                Dim anExit As New Exits.ExitData With {.ExitName = Values(0), .ZoneName = Values(1), .WallName = "",
                    .Offset = CSng(Values(2)), .Direction = [Enum].Parse(GetType(Exits.ExitData.OutsideDirection), Values(3), True)}
                If Values.Length = 7 Then
                    anExit.WallName = Values(4) : anExit.x_wall = CSng(Values(5)) : anExit.y_wall = CSng(Values(6))
                End If
                aZone.ExitTo_.Add(anExit)
            Case "VENT"
                If Values.Length <> 4 Then Throw New FormatException("VENT=vent,zone,offset,direction")
                Dim aVent As New Vents(Options, False)
                aVent.myLandE.VentName = Values(0)
                aVent.myLandE.ZoneToVentName = Values(1)
                aVent.myLandE.Offset = CSng(Values(2))
                aVent.myLandE.Direction = [Enum].Parse(GetType(Vents.VentLocation_Data.OutsideDirection), Values(3), True)
                aZone.MyVents.Add(aVent)
            Case "BLOCKAGE"
                aZone.MyBlockages_Ref.Add(Values(0))
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Sets the public field that a dotted name reaches from Target, converted to its type, and
    ''' returns Target: a part that is a structure comes back as a copy, to be written back.
    ''' </summary>
    Private Shared Function SetField(ByVal Target As Object, ByVal Path As String, ByVal Value As String) As Object
        ' A structure is set through a ValueType: passed on as an Object, its box would be copied.
        Dim Box As ValueType = TryCast(Target, ValueType)
        Dim Names() As String = Path.Split(New Char() {"."c}, 2)
        Dim Field As Reflection.FieldInfo = Target.GetType.GetField(Names(0), Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
        If Field Is Nothing Then Throw New FormatException("no field " & Path)
        Dim NewValue As Object
        If Names.Length = 2 Then
            NewValue = Field.GetValue(Target)
            If NewValue Is Nothing Then NewValue = Activator.CreateInstance(Field.FieldType)
            NewValue = SetField(NewValue, Names(1), Value)
        ElseIf Field.FieldType.IsEnum Then
            NewValue = [Enum].Parse(Field.FieldType, Value, True)
        Else
            NewValue = Convert.ChangeType(Value, Field.FieldType, Globalization.CultureInfo.InvariantCulture)
        End If
        If Box Is Nothing Then
            Field.SetValue(Target, NewValue)
            Return Target
        End If
        Field.SetValue(Box, NewValue)
        Return Box
    End Function
End Class
