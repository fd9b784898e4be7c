''' <summary>
''' Running an analysis from the text of a case, as Analysis > Run does.
''' </summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The "Model" collection is shared with ModelTests so the two never interleave, since both read
''' TTAMAnalysis's shared People and Outside; the assembly attribute also turns off parallel running
''' for every test.
''' </summary>
<Collection("Model")>
Public Class AnalysisTests

    ''' <summary>
    ''' Runs the example case with the given options, or fresh defaults when none are passed, so
    ''' other test classes can reuse one real analysis.
    ''' </summary>
    Friend Shared Function RunExample(Optional ByVal Options As TTAMdataCls_00.cls_Options = Nothing) As TTAMAnalysis
        Dim Analysis As New TTAMAnalysis
        If Options Is Nothing Then Options = New TTAMdataCls_00.cls_Options
        ' This overwrites any AnalysisTime the caller set, changing the passed options object in
        ' place.
        Options.Analysis.AnalysisTime = 240
        ' The path climbs four folders from the test output directory to examples/Office.txt, so
        ' the test depends on that folder layout.
        Analysis.Run(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../examples/Office.txt")), Options)
        Return Analysis
    End Function

    <Fact>
    Public Sub ExampleCase_EveryoneEndsOutside_AndTheFireZoneFillsWithSmoke()
        Dim Analysis As TTAMAnalysis = RunExample()
        ' Run leaves the analysis itself registered as the global result.
        Assert.Same(Analysis, TTAMdata_Result)
        Assert.Equal(40, TTAMAnalysis.People.Count)
        Assert.True(TTAMAnalysis.People.All(Function(P) P.Egress.CurrentZone Is TTAMAnalysis.Outside))
        Dim Floor1 As Zones = Analysis.AllZones.Single(Function(Z) Z.Name = "Floor1")
        ' At step 0 the smoke layer stands at 3; the two checks below require it to be lower by
        ' step 60 and lower again by the last step.
        Assert.Equal(3, Floor1.smk(0).m)
        Assert.True(Floor1.smk(60).m < Floor1.smk(0).m)
        Assert.True(Floor1.smk(Analysis.LastStep).m < Floor1.smk(60).m)
    End Sub

    ''' <summary>
    ''' People walk and pass doors once every TimeStepEgressInteger smoke steps, each time for that
    ''' long, so the crowd leaves a room as fast whatever that step: 1 m door, 50 people, 60 s.
    ''' </summary>
    <Fact>
    Public Sub CrowdLeavesAsFast_WhateverTheEgressStep()
        ' This is indexed by the egress step, 1 or 2, so index 0 stays unused.
        Dim Left(2) As Integer
        For Each EgressInteger In {1, 2}
            Dim Options As New TTAMdataCls_00.cls_Options
            Options.Analysis.AnalysisTime = 60
            Options.Analysis.TimeStepEgressInteger = EgressInteger
            Call New TTAMAnalysis().Run("AREA A1 0,0 10,0 10,10 0,10" & vbLf & "EXIT D1 ExitType=Door Width=1" & vbLf &
                         "ZONE Z1 Type=Floor MyArea_Ref=A1 Height=3 InitialPopulation=50 EXIT=D1,OUTSIDE,5,East", Options)
            ' This is read right after each run, because Outside is a shared member that the next
            ' pass of the loop works on.
            Left(EgressInteger) = TTAMAnalysis.Outside.DeltaP(120)
        Next
        ' Between 20 and 45 of the 50 people must be out; the step-2 count must then lie within
        ' 20% of the step-1 count, so for example 30 allows 24 to 36.
        Assert.InRange(Left(1), 20, 45)
        Assert.InRange(Left(2), Left(1) * 0.8, Left(1) * 1.2)
    End Sub

    ''' <summary>
    ''' A lift shaft gets its car, which rises to the calling floor and brings its people down.
    ''' </summary>
    <Fact>
    Public Sub LiftShaft_CarFetchesPeopleFromTheUpperFloor()
        Dim Analysis As New TTAMAnalysis
        Dim Options As New TTAMdataCls_00.cls_Options
        Options.Analysis.AnalysisTime = 120
        Analysis.Run("AREA F2 0,0 10,0 10,10 0,10" & vbLf & "EXIT L1 ExitType=Door Width=1.2" & vbLf &
                     "ZONE Floor2 Type=Floor MyArea_Ref=F2 Position.Z=3 Height=3 InitialPopulation=3 EXIT=L1,Shaft,4,West" & vbLf &
                     "ZONE Shaft Type=LiftShaft Position.X=-2 Position.Y=3 Length=2 Width=2 Height=6 Lift.Speed=1 Lift.TimeToMaxSpeed=1 Lift.TimeDoorsOpen=2 EXIT=L1,OUTSIDE,0,West", Options)
        ' Single requires exactly one car, which the run creates for the shaft even though the
        ' case text names no car.
        Dim Car As Zones = Analysis.AllZones.Single(Function(Z) Z.LiftCar)
        Assert.Same(Car, Analysis.AllZones.Single(Function(Z) Z.Name = "Shaft").Lift.myLift)
        ' The car's highest Z equals 3, the Position.Z of Floor2, so it rose to the calling floor.
        Assert.Equal(3, Car.Lift.Z.Max)
        Assert.Equal(3, TTAMAnalysis.Outside.Population.Count)
    End Sub

    ''' <summary>
    ''' A zone names the options' distributions of pre-movement time and walking speed, in any case.
    ''' </summary>
    <Fact>
    Public Sub ZoneDistributions_AreFoundByName()
        Dim Options As New TTAMdataCls_00.cls_Options
        Options.Analysis.AnalysisTime = 60
        Dim Pre As New QUALARA.cls_Data.cls_Distribution_ With {.Name = "Pre", .Type = QUALARA.cls_Data.cls_Distribution_.DistributionType.Uniform}
        Pre.Uniform.Min = 20 : Pre.Uniform.Max = 30
        ' The name "Slow" differs in case from the zone's WalkingSpeedDist=slow, which shows the
        ' lookup ignores case.
        Dim Speed As New QUALARA.cls_Data.cls_Distribution_ With {.Name = "Slow", .Type = QUALARA.cls_Data.cls_Distribution_.DistributionType.Uniform}
        Speed.Uniform.Min = 0.5 : Speed.Uniform.Max = 0.6
        Options.Egress.Distributions.AddRange({Pre, Speed})
        Call New TTAMAnalysis().Run("AREA A1 0,0 10,0 10,10 0,10" & vbLf & "EXIT D1 ExitType=Door Width=1" & vbLf &
                     "ZONE Z1 Type=Floor MyArea_Ref=A1 Height=3 InitialPopulation=5 t_preDist=Pre WalkingSpeedDist=slow EXIT=D1,OUTSIDE,5,East", Options)
        Assert.All(TTAMAnalysis.People, Sub(P) Assert.InRange(P.Egress.WalkingSpeed, 0.5, 0.6))
        ' No one is counted out at DeltaP index 39, which shows the Pre distribution set each
        ' person's pre-movement time.
        Assert.Equal(0, TTAMAnalysis.Outside.DeltaP(39))
        Assert.Equal(5, TTAMAnalysis.Outside.Population.Count)
    End Sub

    <Theory>
    <InlineData("ZONE Z1 Type=Floor Colour=Red", "Line 2: no field Colour")>
    <InlineData("EXIT D1 Width=wide", "Line 2: ")>
    <InlineData("ZONE Z1 EXIT=D1,OUTSIDE", "Line 2: EXIT=exit,zone,offset,direction")>
    <InlineData("WALL Nowhere 0,0 1,1", "Line 2: no area Nowhere")>
    Public Sub CaseLineWithAMistake_IsRefusedNamingItsLine(ByVal BadLine As String, ByVal Message As String)
        Dim Analysis As New TTAMAnalysis
        Dim ex = Assert.Throws(Of FormatException)(Sub() Analysis.Run("AREA A1 0,0 10,0 10,10 0,10" & vbCrLf & BadLine, New TTAMdataCls_00.cls_Options))
        Assert.StartsWith(Message, ex.Message)
    End Sub

    <Fact>
    Public Sub CaseFields_ReachIntoPartsAndTakeRepeatedZoneKeys()
        Dim Analysis As New TTAMAnalysis
        ' The leading comment line and the blank line are skipped; the dotted keys Nat.m2_vent and
        ' Position.Z set nested parts; B1 and D1 are kept by name without being defined.
        Analysis.Run("' a comment" & vbLf & vbLf & "AREA A1 0,0 10,0 10,10 0,10" & vbLf & "WALL A1 2,2 2,8" & vbLf &
                     "VENT V1 Nat.m2_vent=2.5 Position.Z=1" & vbLf &
                     "ZONE Z1 Type=Floor MyArea_Ref=A1 Height=3 VENT=V1,OUTSIDE,2,North BLOCKAGE=B1 EXIT=D1,OUTSIDE,1,East,A1,0.5,0.5", New TTAMdataCls_00.cls_Options)
        Assert.Equal(2.5, Analysis.AllVents.Single.Nat.m2_vent)
        Assert.Equal(1, Analysis.AllVents.Single.Position.Z)
        Dim Z1 As Zones = Analysis.AllZones.Single(Function(Z) Z.Name = "Z1")
        Assert.Equal(Zones.ZoneType.Floor, Z1.Type)
        Assert.Equal("V1", Z1.MyVents.Single.myLandE.VentName)
        Assert.Equal(Vents.VentLocation_Data.OutsideDirection.North, Z1.MyVents.Single.myLandE.Direction)
        Assert.Equal({"B1"}, Z1.MyBlockages_Ref)
        ' The EXIT key's extra A1,0.5,0.5 fields give the exit its wall name A1.
        Assert.Equal("A1", Z1.ExitTo_.Single.WallName)
        Assert.Equal(Exits.ExitData.OutsideDirection.East, Z1.ExitTo_.Single.Direction)
        ' The WALL line adds one entry to area A1's wall coordinates.
        Assert.Single(Analysis.AllAreas.Single.WallCoordinates)
    End Sub

End Class
