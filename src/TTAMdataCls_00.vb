Namespace Global.TTAMdataCls_00

    ''' <summary>
    ''' The analysis options that the analysis, the view and the options dialog share. A new
    ''' instance holds working defaults (the dialog's Restore gives them back). Serializable, as
    ''' the zones and exits that keep it are.
    ''' </summary>
    <Serializable()> Public Class cls_Options
        Public Analysis As New cls_Analysis
        Public Egress As New cls_Egress
        Public Smoke As New cls_Smoke
        Public Tenability As New cls_Tenability
        Public General As New cls_General

        ''' <summary>
        ''' Moderate, optimum and crush values of a density (p/m2) or a specific flow (p/m/s).
        ''' </summary>
        <Serializable()> Public Structure FlowTypes
            Public Moderate As Single
            Public Optimum As Single
            Public Crush As Single
            Public Sub New(ByVal Moderate_ As Single, ByVal Optimum_ As Single, ByVal Crush_ As Single)
                Moderate = Moderate_
                Optimum = Optimum_
                Crush = Crush_
            End Sub
        End Structure

        ''' <summary>
        ''' Times in seconds; the egress steps every TimeStepEgressInteger smoke steps. Iterations
        ''' is the number of samples drawn of each distribution, by Latin hypercube or Monte Carlo.
        ''' </summary>
        <Serializable()> Public Class cls_Analysis
            Public AnalysisTime As Single = 600
            Public TimeStepSmk As Single = 0.5
            Public TimeStepEgressInteger As Integer = 2
            Public Latin As Boolean = False
            Public Monte As Boolean = True
            Public Iterations As Integer = 100
            Public Iteration As Integer = 1
            Public Seed As Integer = 1
            Public Units As String = "GBP"
            Public ComparativeOnly As Boolean = False
        End Class

        <Serializable()> Public Class cls_DetectionSystem
            ''' <summary>
            ''' When set, the pre-movement phase waits for detection instead of starting at once.
            ''' </summary>
            Public AddDetectionToPremovement As Boolean = False
        End Class

        ''' <summary>
        ''' Densities in p/m2 and specific flows in p/m/s of clear width at the three points of
        ''' the flow curve, after the usual hydraulic model of doors, stairs and corridors.
        ''' </summary>
        <Serializable()> Public Class cls_Egress
            Public StairDensity As New FlowTypes(0.54, 1.9, 3.8)
            Public CorridorDensity As New FlowTypes(0.54, 1.9, 3.8)
            Public DoorDensity As New FlowTypes(0.54, 1.9, 3.8)
            Public StairFlow As New FlowTypes(0.5, 1.0, 0.4)
            Public CorridorFlow As New FlowTypes(0.65, 1.3, 0.5)
            Public DoorFlow As New FlowTypes(0.65, 1.3, 0.5)
            Public MaxDensity As Single = 4
            ''' <summary>
            ''' Going up a stair, flows are multiplied and travel distances divided by this.
            ''' </summary>
            Public StairUpFactor As Single = 0.8
            Public SlopeFactor As Single = 1
            ''' <summary>
            ''' Above this many people the view draws blocks instead of people.
            ''' </summary>
            Public txtMaxPopulation As Integer = 1000
            Public ModelFireAffected As Boolean = False
            Public PersonPoolRadius As Single = 1
            Public RndMovement As Single = 1
            Public UpdateWaypoint As Integer = 5
            Public WeightDistance As Boolean = True
            Public StopAnalysisWhenAllOutside As Boolean = False
            Public ChkAllocateNewExit As Boolean = True
            Public IgnoreOverlap As Boolean = False
            Public HydraulicMode As Boolean = False
            Public ReuseWaypoints As Boolean = True
            Public IncreaseSizeWhenMoving As Boolean = False
            Public ReuseWaypointsFromOldRuns As Boolean = False
            Public UsePD7974 As Boolean = True
            Public WalkingSpeedPower As Single = 1
            ''' <summary>
            ''' Person height (m), sampled per person.
            ''' </summary>
            Public P_height As New QUALARA.cls_Data.cls_Distribution_("Person height")
            ''' <summary>
            ''' The named distributions a case refers to (walking speed, pre-movement, exit choice).
            ''' </summary>
            Public Distributions As New List(Of QUALARA.cls_Data.cls_Distribution_)
            Public DetectionSystem As New cls_DetectionSystem
        End Class

        ''' <summary>
        ''' T_amb in C (the analysis adds 273), P in Pa, Rg in kJ/kmol/K, MW_smk in kg/kmol, Cp_smk in
        ''' kJ/kg/K; yields in kg per kg of fuel.
        ''' </summary>
        <Serializable()> Public Class cls_Smoke
            Public T_amb As Single = 20
            Public ConvPortion As Single = 0.7
            Public CombustionEfficeny As Single = 0.95
            Public FlashoverCompletePerCent As Single = 100
            Public t_FuelBedCtl As Single = 300
            Public Ys_mass_Fuel As Single = 0.015
            Public Ys_mass_Vent As Single = 0.05
            Public Ys_CO_Fuel As Single = 0.004
            Public Ys_CO_Vent As Single = 0.2
            Public RadLoss As Boolean = True
            Public ShowNPP As Boolean = True
            Public HorizontalDiffusion As Boolean = True
            Public HorizontalEntrainment As Boolean = True
            Public ModelFlashover As Boolean = True
            Public Cp_smk As Single = 1.0
            Public MW_smk As Single = 29
            Public P As Single = 101325
            Public Rg As Single = 8.314
        End Class

        ''' <summary>
        ''' K_Incap is the CO dose factor (per ppm^1.036 min); FED_Lethal a multiple of a person's
        ''' incapacitation dose; MaxSmkTemp in C; visibility in m; radiation in kW/m2.
        ''' </summary>
        <Serializable()> Public Class cls_Tenability
            Public K_Incap As Single = 0.00003317
            Public FED_Lethal As Single = 2
            Public MaxSmkTemp As Single = 60
            Public MinimumVisibityInjury As Single = 10
            Public MaxRadiationFlux As Single = 2.5
            Public EquivalentFatality_Minor As Single = 0.005
            Public EquivalentFatality_Major As Single = 0.1
            Public EquivalentFatality_Fatal As Single = 1
            Public ProbContinue As Single = 0.1
            Public ProbTurnBack As Single = 0.5
            Public PercentSmokeFullBeforeEgress As Single = 20
            ''' <summary>
            ''' Incapacitating CO dose, sampled per person.
            ''' </summary>
            Public FED_Incapacitation As New QUALARA.cls_Data.cls_Distribution_("FED incapacitation")
        End Class

        <Serializable()> Public Class cls_General
            ''' <summary>
            ''' One entry of the table outputs, and whether it is ticked.
            ''' </summary>
            <Serializable()> Public Class OutputParameter
                Public Value As String
                Public On_ As Boolean
                Public Sub New(ByVal Value_ As String, ByVal On__ As Boolean)
                    Value = Value_
                    On_ = On__
                End Sub
            End Class
            ''' <summary>
            ''' A grid plane of the view: its offset along its axis, and whether it is drawn.
            ''' </summary>
            <Serializable()> Public Class AxisData
                Public Location As Single
                Public AxisOnOff As Boolean
            End Class
            ''' <summary>
            ''' The view's background as a packed ARGB integer.
            ''' </summary>
            Public BackColor As Integer = Color.White.ToArgb
            Public TextSize As Single = 9
            Public OutputTimeInterval As Integer = 10
            Public OutputParameters As New List(Of OutputParameter)
            Public ShowAnalysisTime As Boolean = True
            Public RenderBox As Boolean = True
            ''' <summary>
            ''' Speeds (m/s) below this count as queuing.
            ''' </summary>
            Public QueingSpeed As Single = 0.25
            Public SaveResults As Boolean = False
            Public RenderExitData As Boolean = True
            Public DrawFileName As Boolean = False
            Public SnapToGrid As Boolean = True
            Public HideZones As Boolean = True
            Public ManualPath As String = ""
            Public ExcelPath As String = ""
            Public AllAxisOnOff As Boolean = True
            Public AxisGridSize As Single = 1
            Public GridAxis() As AxisData = {New AxisData With {.AxisOnOff = True}, New AxisData, New AxisData}
            Public Sub New()
                For Each Name In {"K", "m", "Vis_Ref", "kg_CO", "kW_m2_Rad"}
                    OutputParameters.Add(New OutputParameter(Name, True))
                Next
            End Sub
        End Class

        ''' <summary>
        ''' Person height: normal, mean 1.7 m, deviation 0.1 m, within 1.4 to 2 m. Incapacitation
        ''' dose: 0.3 for everyone. Both are sampled as the analysis options set.
        ''' </summary>
        Public Sub New()
            With Egress.P_height
                .Normal.U = 1.7
                .Normal.P = 0.1
                .Normal.Min = 1.4
                .Normal.Max = 2
            End With
            With Tenability.FED_Incapacitation
                .Type = QUALARA.cls_Data.cls_Distribution_.DistributionType.Uniform
                .Uniform.Min = 0.3
                .Uniform.Max = 0.3
            End With
            Dim Rnd As New SharpNeatLib.Maths.FastRandom(Analysis.Seed)
            Egress.P_height.CalculateDistributionValues(Analysis.Iterations, Rnd, Analysis.Monte)
            Tenability.FED_Incapacitation.CalculateDistributionValues(Analysis.Iterations, Rnd, Analysis.Monte)
        End Sub
    End Class
End Namespace
