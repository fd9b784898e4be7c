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
    Private Function Room(ByVal People As Integer, Optional ByVal Fire As HRRS = Nothing, Optional ByVal Vent As Vents = Nothing) As Zones
        TTAMAnalysis.People.Clear() : TTAMAnalysis.PopulationCount = 0
        Dim R As Zones = WaypointTests.Floor(Opts, Data, 4.5, Nothing, 0, 0, 0, 0, 10, 10, 10, 10, 0)
        R.InitialPopulation = People
        If Fire IsNot Nothing Then R.myHRR_RefData.FireName = Fire.Name : R.myHRR_RefData.Automatic = True
        R.z_InitializeHRR(If(Fire Is Nothing, New HRRS() {}, {Fire}), Data)
        If Vent IsNot Nothing Then
            Dim InRoof As New Vents(Opts, False)
            InRoof.myLandE.VentName = Vent.Name : InRoof.myLandE.ZoneToVentName = "OUTSIDE"
            R.MyVents.Add(InRoof)
        End If
        R.z_InitializeVents(If(Vent Is Nothing, New Vents() {}, {Vent}), {R, TTAMAnalysis.Outside}, Data)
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

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub Fire_FollowsTheHeatReleaseItsDataGive_UntilItsStopTime(ByVal BuildingQRA As Boolean)
        ' Both give 10 kW/s for 100 s, then 1000 kW: as dQ per smoke step, or as a file of t, Q.
        Dim F As New HRRS(Opts, Nothing) With {.Name = "FIRE", .Q_UnitArea = 500, .FireStopTime = 250, .BuildingQRAData = BuildingQRA}
        If BuildingQRA Then
            F.dQ = Enumerable.Range(0, 601).Select(Function(i) If(i >= 1 And i <= 200, 5.0F, 0.0F)).ToArray
        Else
            F.FilePath = IO.Path.GetTempFileName
            IO.File.WriteAllText(F.FilePath, "time (s), HRR (kW)" & vbLf & "0, 0" & vbLf & "100, 1000" & vbLf & "200, 1000" & vbLf)
        End If
        Dim H As HRRS = Room(0, F).MyHRR
        If Not BuildingQRA Then IO.File.Delete(F.FilePath)
        Assert.Equal(500, H.Fire(100).Q, 2)
        Assert.Equal(1000, H.Fire(400).Q, 2)
        Assert.Equal(700, H.Fire(400).Qp, 2)
        Assert.Equal(0, H.Fire(500).Q)
    End Sub

    <Theory>
    <InlineData(Vents.When_.Temperature, 0)>
    <InlineData(Vents.When_.Time, 40)>
    Public Sub Sprinkler_GoesOffWhenItsCeilingJetOrTimeComes_ThenTheFireGrowsNoMore(ByVal Type As Vents.When_, ByVal Value As Single)
        Dim F As HRRS = Fire()
        F.ActivationType = Type : F.ActivationValue = Value
        F.Spk.Availible = True : F.Spk.CeilingJetTempActivationK = 341 : F.Spk.LimitSmkTemp = True
        Dim R As Zones = Room(0, F)
        Dim H As HRRS = R.MyHRR
        Dim t As Integer = 0
        Do
            t += 1
            R.s_LayerCalc(t)
        Loop Until H.Spk.Activated Or t = 300
        Assert.Equal(t * Opts.Analysis.TimeStepSmk, H.Spk.SpkActivationTime)
        ' Alpert's jet above the fire: the layer plus 16.9 Q^(2/3) / H^(5/3).
        Dim JetBefore As Single = R.smk(t - 1).K + 16.9 * H.Fire(t - 1).Q ^ (2 / 3) / 3 ^ (5 / 3)
        If Type = Vents.When_.Time Then
            Assert.Equal(80, t)
        Else
            Assert.True(H.Spk.Temp >= 341 And JetBefore < 341)
        End If
        For i = t + 1 To UBound(H.Fire)
            Assert.Equal(H.Fire(t).Q, H.Fire(i).Q)
        Next
        For i = t + 1 To t + 40
            R.s_LayerCalc(i)
            Assert.True(R.smk(i).K <= 341.01)
        Next
    End Sub

    <Theory>
    <InlineData(True, True)>
    <InlineData(False, True)>
    <InlineData(False, False)>
    Public Sub Flashover_ComesAtItsManualTimeOrWhenTheLayerReaches600C_ThenTheFloorBurns(ByVal Manual As Boolean, ByVal Modelled As Boolean)
        Opts.Smoke.ModelFlashover = Modelled
        Dim F As HRRS = Fire()
        F.Alpha = 0.1876 : F.m2_Max = 20 : F.Manual_Flashover = Manual : F.Manual_FlashTime_Sec = 30
        Dim R As Zones = Room(0, F)
        Dim H As HRRS = R.MyHRR
        For t = 1 To UBound(R.smk)
            R.s_LayerCalc(t)
        Next
        Dim Hot As Integer = Array.FindIndex(R.smk, Function(L) L.K >= 873)
        Assert.Equal(Manual Or Modelled, H.FlashedOver)
        If Manual Then
            Assert.Equal(30, H.FlashedOverTime)
        ElseIf Modelled Then
            Assert.Equal(Hot * Opts.Analysis.TimeStepSmk, H.FlashedOverTime)
        Else
            Assert.True(Hot > 0)
            Return
        End If
        Dim After As Integer = H.FlashedOverTime / Opts.Analysis.TimeStepSmk + 1
        Assert.Equal(500 * R.Area_Nett, H.Fire(After).Q, 0)
        Assert.True(H.Fire(After - 1).Q < H.Fire(After).Q)
    End Sub

    ''' <summary>
    ''' A fan of 2 m3/s drawing at 2.5 m, from the start, extracts smoke as soon as the layer is a
    ''' few tenths of a metre below it, up to what the fan moves.
    ''' </summary>
    <Fact>
    Public Sub MechanicalExtract_DrawsTheLayerOnceItReachesTheFan()
        Dim Fan As New Vents(Opts, False) With {.Name = "FAN"}
        Fan.Mech.IsAvailable = True : Fan.Mech.ActivationType = Vents.When_.Time : Fan.Mech.m_Height = 2.5 : Fan.Mech.m3s_vent = 2 : Fan.Mech.NumperOfExtractPoints = 1
        Dim R As Zones = Room(0, Fire(), Fan)
        Dim t As Integer = 0
        Do
            t += 1
            R.s_LayerCalc(t)
        Loop Until R.smk(t).m < 2.3
        Assert.InRange(R.smk(t).SmkVented, 0.0001, 2 / (Opts.Smoke.Rg * R.smk(t).K / (Opts.Smoke.P / 1000)) * Opts.Smoke.MW_smk)
    End Sub

    ''' <summary>
    ''' A stair with no zone below, filled down to its floor with no vent, keeps its smoke there as
    ''' a floor does.
    ''' </summary>
    <Fact>
    Public Sub BottomStair_FilledToTheFloor_KeepsItsSmoke()
        Dim R As Zones = Room(0, Fire())
        R.Type = Zones.ZoneType.Stair
        For t = 1 To UBound(R.smk)
            R.s_LayerCalc(t)
        Next
        Assert.Equal(0.0F, R.smk(UBound(R.smk)).m)
        Assert.True(R.smk(UBound(R.smk)).kg_smoke > R.smk(UBound(R.smk) - 1).kg_smoke)
    End Sub
End Class
