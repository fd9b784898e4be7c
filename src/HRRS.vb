''' <summary>
''' A fire in a zone and its heat release rate. GrowFire works out Fire(), one entry per smoke
''' step, from the fire's data; CalcFlashOver, called every smoke step until flashover, sets the
''' sprinkler off and flashes the zone over, and Fire() from the next step on follows. Q in kW,
''' times in s, energies in kJ.
''' </summary>
<Serializable()> Public Class HRRS
    Private Options As TTAMdataCls_00.cls_Options
    Private myZone As Zones
    ''' <summary>
    ''' The HRR the fire's data ask for at each step, before fuel, decay, stop, sprinkler and
    ''' flashover limit it.
    ''' </summary>
    Private Q_Demand() As Single
    Public Name As String
    Public Position As Zones.ZonePosition
    ''' <summary>
    ''' t-squared growth: Q = Alpha t² (kW/s²), named by Alpha_Text (slow, medium, fast...).
    ''' </summary>
    Public Alpha As Single
    Public Alpha_Text As String
    ''' <summary>
    ''' HRR per unit area (kW/m2) and the largest burning area (m2), or the zone's floor when
    ''' UseZoneArea; fuel load kg_m2 (kg/m2) of heat of combustion kJ_kg (kJ/kg). A fuel load of 0
    ''' never burns out.
    ''' </summary>
    Public Q_UnitArea As Single
    Public m2_Max As Single
    Public UseZoneArea As Boolean
    Public kg_m2 As Single
    Public kJ_kg As Single
    ''' <summary>
    ''' A linear decay of DecayRate kW/s begins when the fuel left just lasts it down to 0. The
    ''' fire stops at FireStopTime (0: never).
    ''' </summary>
    Public DecayRate As Single
    Public FireStopTime As Single
    ''' <summary>
    ''' Worked out by GrowFire, as at the end of the analysis: energy released and left, energy
    ''' released when the decay began, whether it began and how long it lasts, whether the fire is
    ''' still growing.
    ''' </summary>
    Public kJ_Burnt As Single
    Public kJ_Remaining As Single
    Public kJ_EndofSS As Single
    Public DecayPhase As Boolean
    Public DecayDuration As Single
    Public Growing As Boolean
    ''' <summary>
    ''' A ventilation-controlled fire makes smoke at the ventilation-controlled yields throughout.
    ''' </summary>
    Public VentilationCtled As Boolean
    Public FlashedOver As Boolean
    Public FlashedOverTime As Single
    ''' <summary>
    ''' A manual flashover happens at Manual_FlashTime_Sec, whatever the layer.
    ''' </summary>
    Public Manual_Flashover As Boolean
    Public Manual_FlashTime_Sec As Single
    ''' <summary>
    ''' How the sprinkler goes off: at a time (s) or a layer visibility (m) of ActivationValue, or
    ''' otherwise when the ceiling jet reaches Spk.CeilingJetTempActivationK.
    ''' </summary>
    Public ActivationType As Vents.When_
    Public ActivationValue As Single
    Public Spk As SprinklerData
    ''' <summary>
    ''' Exits nearer the fire than this (m) are not used; empty means no such rule.
    ''' </summary>
    Public DiscountExitDistance As String
    ''' <summary>
    ''' Which GrowFire the zone's set-up calls: BuildingQRAData with dQ (kW change per smoke step),
    ''' UserData (the fields above), or else the file FilePath of time (s) and HRR (kW) pairs.
    ''' </summary>
    Public BuildingQRAData As Boolean
    Public dQ() As Single
    Public UserData As Boolean
    Public FilePath As String
    Public Fire() As FireData

    ''' <summary>
    ''' Which fire a zone has and where: at its middle when Automatic, at a random cell when
    ''' RndLocation, else at (x, y) from the zone's corner.
    ''' </summary>
    <Serializable()> Public Class FireSetupData
        Public FireName As String
        Public Automatic As Boolean
        Public RndLocation As Boolean
        Public x As Single
        Public y As Single
    End Class

    ''' <summary>
    ''' The fire at one smoke step: Q and its convective part Qp (kW), diameter Dia and flame
    ''' height m_height (m), and the CO and particulate made in the step (kg).
    ''' </summary>
    <Serializable()> Public Structure FireData
        Public Q As Single
        Public Qp As Single
        Public Dia As Single
        Public m_height As Single
        Public m_smk_CO As Single
        Public m_smk_Part As Single
    End Structure

    ''' <summary>
    ''' The zone's sprinklers, if Availible. Temp is the ceiling jet (K). Once Activated at
    ''' SpkActivationTime the fire grows no more, the layer is held at C_smk (C, its temperature
    ''' then) and, with LimitSmkTemp, below CeilingJetTempActivationK; with DropLayer the spray
    ''' drags the layer down once (LayerHasDroped).
    ''' </summary>
    <Serializable()> Public Structure SprinklerData
        Public Availible As Boolean
        Public CeilingJetTempActivationK As Single
        Public Temp As Single
        Public Activated As Boolean
        Public SpkActivationTime As Single
        Public C_smk As Single
        Public LimitSmkTemp As Boolean
        Public DropLayer As Boolean
        Public LayerHasDroped As Boolean
    End Structure

    Public Sub New(ByVal Options_ As TTAMdataCls_00.cls_Options, ByVal aZone As Zones)
        Options = Options_
        myZone = aZone
        Dim n As Integer = Int(Options.Analysis.AnalysisTime / Options.Analysis.TimeStepSmk)
        ReDim Fire(n)
        ReDim Q_Demand(n)
        Spk.SpkActivationTime = Single.MaxValue
    End Sub

    ''' <summary>
    ''' The fire grows by dQ(i) kW over smoke step i, never below 0.
    ''' </summary>
    Public Sub GrowFire(ByVal dQ_() As Single)
        For i = 1 To UBound(Q_Demand)
            Q_Demand(i) = Math.Max(Q_Demand(i - 1) + If(i <= UBound(dQ_), dQ_(i), 0), 0)
        Next
        Burn()
    End Sub

    ''' <summary>
    ''' The user's fire: from t_Start (s) it grows from Q_Start as Q_Start + Alpha (t - t_Start)²,
    ''' up to Q_UnitArea over its largest area.
    ''' </summary>
    Public Sub GrowFire(ByVal t_Start As Single, ByVal Q_Start As Single)
        Dim Q_Max As Single = Q_UnitArea * If(UseZoneArea, myZone.Area_Nett, m2_Max)
        For i = 0 To UBound(Q_Demand)
            Dim Time As Single = i * Options.Analysis.TimeStepSmk
            If Time >= t_Start Then Q_Demand(i) = Math.Min(Q_Start + Alpha * (Time - t_Start) ^ 2, Q_Max)
        Next
        Burn()
    End Sub

    ''' <summary>
    ''' The fire from a file: one time (s) and HRR (kW) per line, split by commas, tabs or spaces;
    ''' other lines are skipped. HRR is interpolated between times and held after the last.
    ''' </summary>
    Public Sub GrowFire(ByVal FilePath_ As String)
        Dim Times As New List(Of Single)
        Dim Qs As New List(Of Single)
        For Each Line In IO.File.ReadAllLines(FilePath_)
            Dim Parts() As String = Line.Split(New Char() {","c, ControlChars.Tab, " "c}, StringSplitOptions.RemoveEmptyEntries)
            If Parts.Length >= 2 AndAlso IsNumeric(Parts(0)) AndAlso IsNumeric(Parts(1)) Then
                Times.Add(Val(Parts(0)))
                Qs.Add(Val(Parts(1)))
            End If
        Next
        Dim k As Integer = 0
        For i = 0 To UBound(Q_Demand)
            Dim Time As Single = i * Options.Analysis.TimeStepSmk
            While k < Times.Count - 1 AndAlso Times(k + 1) <= Time
                k += 1
            End While
            If Times.Count = 0 OrElse Time < Times(0) Then
                Q_Demand(i) = 0
            ElseIf k = Times.Count - 1 Then
                Q_Demand(i) = Qs(k)
            Else
                Q_Demand(i) = Qs(k) + (Qs(k + 1) - Qs(k)) * (Time - Times(k)) / (Times(k + 1) - Times(k))
            End If
        Next
        Burn()
    End Sub

    ''' <summary>
    ''' Called every smoke step until flashover, after the layer of step t is known. The sprinkler
    ''' goes off first: the ceiling jet above the fire is the layer plus Alpert's rise 16.9 Q^(2/3)
    ''' / H^(5/3). A fire a sprinkler controls does not flash over. Flashover comes at
    ''' Manual_FlashTime_Sec for a manual flashover, else, when the options model it, once the layer
    ''' reaches 600 C; from then FlashoverCompletePerCent of the zone's floor burns.
    ''' </summary>
    Public Sub CalcFlashOver(ByVal t As Integer, ByVal aZone As Zones)
        Dim Time As Single = t * Options.Analysis.TimeStepSmk
        With Spk
            If .Availible And Not .Activated Then
                .Temp = aZone.smk_t.K + 16.9 * Fire(t).Q ^ (2 / 3) / aZone.Height ^ (5 / 3)
                Select Case ActivationType
                    Case Vents.When_.Time : .Activated = Time >= ActivationValue
                    Case Vents.When_.Visibility : .Activated = aZone.smk_t.Vis_Ref <= ActivationValue
                    Case Else : .Activated = .Temp >= .CeilingJetTempActivationK
                End Select
                If .Activated Then
                    .SpkActivationTime = Time
                    .C_smk = aZone.smk_t.K - 273
                    Burn()
                End If
            End If
            If .Activated Then Exit Sub
        End With
        If (Manual_Flashover And Time >= Manual_FlashTime_Sec) Or (Not Manual_Flashover And Options.Smoke.ModelFlashover And aZone.smk_t.K >= 873) Then
            FlashedOver = True
            FlashedOverTime = Time
            Burn()
        End If
    End Sub

    ''' <summary>
    ''' Works out Fire() from Q_Demand, step by step from the start, so every step up to a sprinkler
    ''' or flashover is as before. After activation Q stays at most the activation step's Q. After
    ''' flashover it is at least Q_UnitArea over FlashoverCompletePerCent of the zone's floor, whose
    ''' fuel then burns. Fuel burnt leaves the rest; when that just lasts a decay at DecayRate down
    ''' to 0 the decay begins; the fire ends when the fuel is gone or at FireStopTime.
    ''' </summary>
    Private Sub Burn()
        Dim dt As Single = Options.Analysis.TimeStepSmk
        Dim Area As Single = If(UseZoneArea, myZone.Area_Nett, m2_Max)
        Dim Q_Held As Single = Single.MaxValue
        Dim Q As Single
        kJ_Burnt = 0 : kJ_EndofSS = 0 : DecayPhase = False : DecayDuration = 0
        For i = 0 To UBound(Fire)
            Dim Time As Single = i * dt
            Dim Q_Target As Single = Q_Demand(i)
            If Spk.Activated And Time > Spk.SpkActivationTime Then
                If Q_Held = Single.MaxValue Then Q_Held = Fire(i - 1).Q
                Q_Target = Math.Min(Q_Target, Q_Held)
            End If
            If FlashedOver And Time > FlashedOverTime Then
                Area = Math.Max(Area, myZone.Area_Nett * Options.Smoke.FlashoverCompletePerCent / 100)
                Q_Target = Math.Max(Q_Target, Q_UnitArea * Area)
            End If
            Dim kJ_Fuel As Single = kJ_kg * kg_m2 * Area
            Growing = Not DecayPhase And Q_Target > Q
            If DecayPhase Then
                Q = Math.Max(Q - DecayRate * dt, 0)
            Else
                Q = Q_Target
            End If
            If FireStopTime > 0 And Time >= FireStopTime Then Q = 0
            If kJ_Fuel > 0 Then
                Q = Math.Min(Q, Math.Max(kJ_Fuel - kJ_Burnt, 0) / dt)
                If Not DecayPhase And DecayRate > 0 And Q > 0 And kJ_Fuel - kJ_Burnt - Q * dt <= Q ^ 2 / (2 * DecayRate) Then
                    DecayPhase = True
                    kJ_EndofSS = kJ_Burnt + Q * dt
                    DecayDuration = Q / DecayRate
                End If
            End If
            kJ_Burnt += Q * dt
            kJ_Remaining = Math.Max(kJ_Fuel - kJ_Burnt, 0)
            SetFire(i, Q, Area, Time)
        Next
    End Sub

    ''' <summary>
    ''' The rest of step i from Q: Qp is ConvPortion of Q; the burning area Q / Q_UnitArea (at most
    ''' Area) gives the diameter, and Heskestad's flame height is 0.235 Q^(2/5) - 1.02 D. The fuel
    ''' burns at Q / (kJ_kg × CombustionEfficeny) kg/s and makes CO and particulate at the fuel-bed
    ''' yields, or at the ventilation-controlled yields for a ventilation-controlled fire and from
    ''' t_FuelBedCtl after flashover.
    ''' </summary>
    Private Sub SetFire(ByVal i As Integer, ByVal Q As Single, ByVal Area As Single, ByVal Time As Single)
        Dim BurningArea As Single = Area
        If Q_UnitArea > 0 Then BurningArea = Q / Q_UnitArea
        If Area > 0 Then BurningArea = Math.Min(BurningArea, Area)
        Dim VentCtl As Boolean = VentilationCtled Or (FlashedOver And Time > FlashedOverTime + Options.Smoke.t_FuelBedCtl)
        Dim kg As Single = 0
        If kJ_kg > 0 Then kg = Q / (kJ_kg * Options.Smoke.CombustionEfficeny) * Options.Analysis.TimeStepSmk
        With Fire(i)
            .Q = Q
            .Qp = Q * Options.Smoke.ConvPortion
            .Dia = (4 * BurningArea / Math.PI) ^ 0.5
            .m_height = Math.Max(0.235 * Q ^ 0.4 - 1.02 * .Dia, 0)
            .m_smk_CO = kg * If(VentCtl, Options.Smoke.Ys_CO_Vent, Options.Smoke.Ys_CO_Fuel)
            .m_smk_Part = kg * If(VentCtl, Options.Smoke.Ys_mass_Vent, Options.Smoke.Ys_mass_Fuel)
        End With
    End Sub
End Class
