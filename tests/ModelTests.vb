Imports TTAMdataCls_00

''' <summary>
''' The building model: a room, its door to OUTSIDE, its fire and its people, set up in code in the
''' order the analysis sets up a case, and stepped through time.
''' </summary>
<Collection("Model")>
Public Class ModelTests
    Private Opts As New cls_Options
    Private Data As New TTAMAnalysis With {.TTAM_rnd = New Random(1)}

    Public Sub New()
        Opts.Analysis.AnalysisTime = 300
        Opts.Analysis.TimeStepEgressInteger = 1
    End Sub

    ''' <summary>
    ''' A 10 m x 10 m x 3 m room with People in it, a 1 m door in the middle of its east wall to
    ''' OUTSIDE, and Fire (a case's fire, which the room copies and grows).
    ''' </summary>
    Private Function Room(ByVal People As Integer, Optional ByVal Fire As HRRS = Nothing) As Zones
        TTAMAnalysis.People.Clear() : TTAMAnalysis.PopulationCount = 0
        TTAMAnalysis.Outside = New Zones(Opts, False, False) With {.Name = "OUTSIDE", .isOutside = True}
        Dim R As New Zones(Opts, False, False) With {.Name = "ROOM", .Type = Zones.ZoneType.Floor, .Height = 3, .MyArea_Ref = "ROOM", .InitialPopulation = People}
        R.ExitTo_.Add(New Exits.ExitData With {.ExitName = "DOOR", .ZoneName = "OUTSIDE", .Direction = Exits.OutsideDirection.East, .Offset = 4.5})
        Dim Plan As New Areas With {.Name = "ROOM"}
        Plan.Coordinates = New List(Of Areas.Coordinate) From {New Areas.Coordinate(0, 0), New Areas.Coordinate(0, 10), New Areas.Coordinate(10, 10), New Areas.Coordinate(10, 0)}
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
        Next
        If Fire IsNot Nothing Then R.myHRR_RefData.FireName = Fire.Name : R.myHRR_RefData.Automatic = True
        R.z_InitializeHRR(If(Fire Is Nothing, New HRRS() {}, {Fire}), Data)
        R.z_InitializeVents(New Vents() {}, AllZones, Data)
        Assert.Equal("", R.z_InitializePopulation(Data))
        Return R
    End Function

    ''' <summary>
    ''' A case's t-squared fire (Alpha 0.0469, medium), of 500 kW/m2 up to 4 m2.
    ''' </summary>
    Private Function Fire() As HRRS
        Return New HRRS(Opts, Nothing) With {.Name = "FIRE", .UserData = True, .Alpha = 0.0469, .Q_UnitArea = 500, .m2_Max = 4, .kJ_kg = 20000}
    End Function

    ''' <summary>
    ''' One smoke step as the analysis takes it, people stepping every smoke step: the layer; the
    ''' cell everyone stands on; the exits' headings; walking and leaving; the record; the dose.
    ''' </summary>
    Private Sub StepRoom(ByVal R As Zones, ByVal t As Integer)
        R.s_LayerCalc(t)
        For Each P In R.Population
            P.Egress.Moved = False
            P.Egress.TimeInZone += Opts.Analysis.TimeStepSmk
            mod_TTAMRun.e_CalcGetClosetWaypoint(P, t)
        Next
        For Each E In R.MyExits
            E.CalcWeightedAngle(t, Data)
        Next
        R.e_MovePeople(t, Data)
        R.e_RecordPersonLocation(t, Data)
        R.t_AddDose(t)
    End Sub

    <Fact>
    Public Sub GrowingFire_FillsTheRoomWithSmoke_TheLayerFallsAndWarmsStepByStep()
        Dim R As Zones = Room(0, Fire())
        For t = 1 To 120
            R.s_LayerCalc(t)
            Assert.True(R.smk(t).m < R.smk(t - 1).m, "layer at step " & t)
            Assert.True(R.smk(t).K > R.smk(t - 1).K, "temperature at step " & t)
        Next
        Assert.True(R.smk(120).Vis_Ref < 100)
    End Sub

    <Fact>
    Public Sub PeopleLeaveTheRoomThroughItsDoor_NoFasterThanTheDoorFlowAllows()
        Dim R As Zones = Room(30)
        Dim Door As Exits = R.MyExits(0)
        Dim Allowed As Single
        For t = 1 To UBound(R.smk)
            StepRoom(R, t)
            ' The door's flow at this step's density, in people per step.
            Allowed += Door.t(t).Flowrate * Door.Width * Opts.Analysis.TimeStepSmk
            Assert.True(TTAMAnalysis.Outside.NumPeople <= Allowed + 0.001, "out by step " & t)
        Next
        Assert.Equal(30, TTAMAnalysis.Outside.NumPeople)
        Assert.Equal(0, R.NumPeople)
    End Sub

    <Fact>
    Public Sub Fire_GrowsAsTSquaredToItsPeak_ThenDecaysAtDecayRate_BurningItsFuel()
        Opts.Analysis.AnalysisTime = 600
        Dim F As HRRS = Fire()
        F.Q_UnitArea = 250 : F.kg_m2 = 2 : F.DecayRate = 5
        Dim H As HRRS = Room(0, F).MyHRR
        ' 0.0469 t² up to 250 kW/m2 x 4 m2 = 1000 kW at 146 s; 160 MJ of fuel.
        Assert.Equal(0.0469 * 100 ^ 2, H.Fire(200).Q, 1)
        Assert.Equal(1000, H.Fire(300).Q, 3)
        Dim Decay As Integer = 301
        While H.Fire(Decay).Q = 1000
            Decay += 1
        End While
        Assert.Equal(1000 - 2.5 * 201, H.Fire(Decay + 200).Q, 2)
        Assert.Equal(0, H.Fire(UBound(H.Fire)).Q)
        Dim kJ As Single = 0
        For i = 0 To UBound(H.Fire)
            kJ += H.Fire(i).Q * Opts.Analysis.TimeStepSmk
        Next
        ' The decay begins when the fuel left, 160 MJ less what has burnt, just lasts it: 100 MJ.
        Assert.InRange(kJ, 159500, 160001)
        Assert.InRange(H.kJ_EndofSS, 59500, 60500)
    End Sub
End Class
