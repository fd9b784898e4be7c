' Fills the options dialog from the shared Options object on load, and wires edits on the second
' tab page to redraw the egress-rate graph. It then hides or removes tabs and groups according to
' the application type. Apart from the two path combo boxes, which write the chosen file to
' Options.General as soon as it is picked, these handlers only copy values one way, into the
' controls. The time-step boxes derive read-only step totals as they change, and several buttons
' open modal editors that receive the same Options reference.
Partial Public Class frm_Options
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created once per options form and reused by the graph button and every TextChanged handler
    ''' wired in Load. Field initializers run before the constructor body, so this form is passed in
    ''' before InitializeComponent has created its controls.
    ''' </summary>
    Private f As New frm_EgressRates(Me)

    Private Sub frm_Options_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' One Try covers the whole load, so a failure on any value stops there: controls filled
        ' before it keep their values and the rest keep their designer defaults.
        Try
            Me.Icon = My.Resources.Icon

            With Options.Analysis
                txt_TimeStep.Text = .TimeStepSmk
                txt_EgressUpdateInt.Text = .TimeStepEgressInteger
                txt_AnalysisTime.Text = .AnalysisTime
                rad_Latin.Checked = .Latin
                rad_Monte.Checked = .Monte
                txt_Iterations.Text = .Iterations
                txt_Iteration.Text = .Iteration
                txt_RndSeed.Text = .Seed
                cmb_Units.Text = .Units
                chk_Comparative.Checked = .ComparativeOnly
            End With

            With Options.Egress
                txt_SD_Mod.Text = .StairDensity.Moderate
                txt_SD_Opt.Text = .StairDensity.Optimum
                txt_SD_Cru.Text = .StairDensity.Crush

                txt_CD_Mod.Text = .CorridorDensity.Moderate
                txt_CD_Opt.Text = .CorridorDensity.Optimum
                txt_CD_Cru.Text = .CorridorDensity.Crush

                txt_DD_Mod.Text = .DoorDensity.Moderate
                txt_DD_Opt.Text = .DoorDensity.Optimum
                txt_DD_Cru.Text = .DoorDensity.Crush

                txt_SF_Mod.Text = .StairFlow.Moderate
                txt_SF_Opt.Text = .StairFlow.Optimum
                txt_SF_Cru.Text = .StairFlow.Crush

                txt_CF_Mod.Text = .CorridorFlow.Moderate
                txt_CF_Opt.Text = .CorridorFlow.Optimum
                txt_CF_Cru.Text = .CorridorFlow.Crush

                txt_DF_Mod.Text = .DoorFlow.Moderate
                txt_DF_Opt.Text = .DoorFlow.Optimum
                txt_DF_Cru.Text = .DoorFlow.Crush

                txt_MaxDensity.Text = .MaxDensity
                txt_StairUpFactor.Text = .StairUpFactor
                txt_PersonRadius.Text = .PersonPoolRadius

                txt_MaxPopulation.Text = .txtMaxPopulation
                txt_UpdateWaypoint.Text = .UpdateWaypoint
                txt_RandomMovement.Text = .RndMovement


                ' Only the matching button of the pair is checked, relying on the radio group to
                ' clear the other.
                If .ModelFireAffected = True Then
                    rad_YesRestrictEgress.Checked = True
                Else
                    rad_NoAssumeFullEgress.Checked = True
                End If

                chk_WeightWidth.Checked = .WeightDistance
                chk_StopAnalysisWhenOutside.Checked = .StopAnalysisWhenAllOutside
                Chk_IgnoreOverlapToOtherExits.Checked = .IgnoreOverlap
                chkAllocateNewExit.Checked = .ChkAllocateNewExit
                chk_Hydraulic.Checked = .HydraulicMode
                chkReuseWaypoints.Checked = .ReuseWaypoints
                chk_modifyMovingSlow.Checked = .IncreaseSizeWhenMoving
                chk_ReuseWaypointsFromPreviousRuns.Checked = .ReuseWaypointsFromOldRuns
            End With


            With Options.Smoke
                txt_Temp.Text = .T_amb
                txt_ConvectivePortion.Text = .ConvPortion
                txt_CombustionEff.Text = .CombustionEfficeny
                txt_FlashoverComplete.Text = .FlashoverCompletePerCent
                txt_FuelBedTime.Text = .t_FuelBedCtl
                txt_MassParticulateFuel.Text = .Ys_mass_Fuel
                txt_MassParticulateVent.Text = .Ys_mass_Vent
                txt_COFuel.Text = .Ys_CO_Fuel
                txt_COVent.Text = .Ys_CO_Vent
                chk_Diffusion.Checked = .HorizontalDiffusion
                chk_HorizontalEntrainment.Checked = .HorizontalEntrainment
                chk_ShowNPPFlows.Checked = .ShowNPP
                chk_Radiation.Checked = .RadLoss
                chk_ModelFlashover.Checked = .ModelFlashover
            End With

            With Options.Tenability
                txt_K_Incap.Text = .K_Incap
                txt_FED_Lethal.Text = .FED_Lethal
                txt_MaxSmkTemp.Text = .MaxSmkTemp
                txt_MinVisibility.Text = .MinimumVisibityInjury
                txt_MaxRaditionFlux.Text = .MaxRadiationFlux

                txt_TenMinor.Text = .EquivalentFatality_Minor
                txt_TenMajor.Text = .EquivalentFatality_Major
                txt_TenFatal.Text = .EquivalentFatality_Fatal

                txt_Continue.Text = .ProbContinue
                txt_TurnBack.Text = .ProbTurnBack
                txt_PercentSmkLayerFull.Text = .PercentSmokeFullBeforeEgress

            End With


            With Options.General
                ' The stored colour is an ARGB integer, so FromArgb restores both the alpha and
                ' the RGB parts.
                lab_Colour.BackColor = Color.FromArgb(.BackColor)
                txt_TextSize.Text = .TextSize

                ' Cleared before refilling so the checked list holds exactly one entry per output
                ' parameter, each checked from its On_ flag.
                cklLst_Outputs.Items.Clear()
                For Each col As TTAMdataCls_00.cls_Options.cls_General.OutputParameter In .OutputParameters
                    cklLst_Outputs.Items.Add(col.Value, col.On_)
                Next

                txt_OutputInterval.Text = .OutputTimeInterval

                chk_ShowTime.Checked = .ShowAnalysisTime
                chk_RenderBox.Checked = .RenderBox
                chk_SnapToGrid.Checked = .SnapToGrid
                chk_HideZones.Checked = .HideZones
                chk_ExitData.Checked = .RenderExitData
                chk_DrawFileName.Checked = .DrawFileName
                chk_SaveResults.Checked = .SaveResults

                txt_QueuingSpeed.Text = .QueingSpeed

                ' The saved path is inserted at index 0, ahead of the designer items. The browse
                ' handlers below rely on index 0 being the current path. Selecting index 0 here
                ' raises SelectedIndexChanged, which does nothing unless that item is "(Browse)".
                cmb_FileLocation.Items.Insert(0, .ManualPath)
                cmb_FileLocation.SelectedIndex = 0
                cmb_ExcelLocation.Items.Insert(0, .ExcelPath)
                cmb_ExcelLocation.SelectedIndex = 0

            End With

            'Add change procedure to updaet graph
            For Each col As Control In tab_Options.TabPages(1).Controls
                ' Only controls placed directly on tab page 1 are checked, not controls inside its
                ' group boxes. This runs before the tab removals below, so index 1 is the second
                ' page of the full designer tab set.
                If Strings.Left(col.Name, 3) = "txt" Then
                    AddHandler col.TextChanged, AddressOf f.ShowGraph
                End If
            Next


            ' BuildingQRA hides the Excel location and its label. TSEA drops the fire/smoke and
            ' tenability tabs, and TSAM drops the egress and tenability tabs. Both of those also
            ' hide the egress-time group.
            Select Case My.Application.Type
                Case mod_variables.AppType.BuildingQRA
                    grp_Sampling.Visible = True
                    Label57.Visible = False
                    cmb_ExcelLocation.Visible = False
                Case mod_variables.AppType.TTAM
                    grp_Sampling.Visible = True
                Case mod_variables.AppType.TSEA
                    tab_Options.TabPages.Remove(tab_FireandSmoke)
                    tab_Options.TabPages.Remove(tab_Tenability)
                    grp_EgressTimes.Visible = False
                    grp_Sampling.Visible = True
                Case mod_variables.AppType.TSAM
                    tab_Options.TabPages.Remove(tab_Egress)
                    tab_Options.TabPages.Remove(tab_Tenability)
                    grp_EgressTimes.Visible = False
                    grp_Sampling.Visible = False
            End Select

        Catch ex As Exception
            ' Reached for any exception in the load, leaving the form partly filled.
            MsgBox("Error loading - try restore botton", MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub cmdGraph_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_Graph.Click
        ' The slope factor is copied in before ShowGraph so the first redraw uses the stored
        ' value. The graph form is shown non-modally, so both forms stay usable.
        f.num_SlopeFactor.Value = Options.Egress.SlopeFactor
        f.Show()
        f.ShowGraph()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_Cancel.Click
        ' Closes without reading the controls back into Options. Path changes already made through
        ' the browse combos stay in Options.General.
        Me.Close()
    End Sub


    Private Sub cmd_Colour_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim f As New ColorDialog
        f.Color = lab_Colour.BackColor
        f.ShowDialog()

        lab_Colour.BackColor = f.Color
    End Sub

    Private Sub cmb_FileLocation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_FileLocation.SelectedIndexChanged
        Dim box As ComboBox = CType(sender, ComboBox)

        ' Only the "(Browse)" entry opens the dialog. Picking a real path just selects it and
        ' changes nothing in Options.
        If box.SelectedItem = "(Browse)" Then
            ' Declared As Object, so the dialog members below are late-bound, which is why the
            ' lower-case filename still resolves.
            Dim d As Object = New OpenFileDialog
            With d
                .InitialDirectory = Options.General.ManualPath
                .Multiselect = False
                .ShowDialog()
            End With
            Dim s As String = d.filename

            ' A cancelled dialog returns an empty filename, leaving both the list item and
            ' ManualPath unchanged.
            If s <> "" Then
                box.Items(0) = s
                Options.General.ManualPath = s
            End If

            ' Moves the selection off "(Browse)" back to the path item. The event this raises sees
            ' a non-browse item and exits.
            box.SelectedIndex = 0
            d = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Same browse behaviour as the file-location combo, but for ExcelPath.
    ''' </summary>
    Private Sub cmb_ExcelLocation_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_ExcelLocation.SelectedIndexChanged
        Dim box As ComboBox = CType(sender, ComboBox)

        If box.SelectedItem = "(Browse)" Then
            Dim d As Object = New OpenFileDialog
            With d
                .InitialDirectory = Options.General.ExcelPath
                .Multiselect = False
                .ShowDialog()
            End With
            Dim s As String = d.filename

            If s <> "" Then
                box.Items(0) = s
                Options.General.ExcelPath = s
            End If

            box.SelectedIndex = 0
            d = Nothing
        End If
    End Sub

    Private Sub UpdateEgressTimeStep(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_TimeStep.TextChanged, txt_EgressUpdateInt.TextChanged
        Try
            ' The egress step is the smoke time step times the whole-number part of the update
            ' interval, rounded to two decimals. For example, 1.2 and "4.7" give 1.2 × 4 = 4.80,
            ' which triggers the warning below. Non-numeric text makes the multiplication throw.
            Dim val As Single = Format(txt_TimeStep.Text * Int(txt_EgressUpdateInt.Text), "#.00")
            txt_EgressTimeStep.Text = val
            If IsNumeric(val) Then
                ' Runs on every keystroke in either box, so the warning repeats on each edit while
                ' the product stays above 4.
                If val > 4 Then
                    MsgBox("The egress time step is greater than 4 seconds, this is very large and should be reduced.", MsgBoxStyle.Exclamation)
                End If
            End If
        Catch ex As Exception
            ' During Load the time-step box is filled before the interval box, so a non-numeric
            ' interval at that moment lands here. The second assignment then recomputes the value.
            txt_EgressTimeStep.Text = "error"
        End Try
    End Sub

    Private Sub cmd_Dist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Dist.Click
        ' Modal, and given the same Options object, so edits made in the distribution form apply
        ' to it directly.
        Dim g As New frm_Distribution(Options.Tenability.FED_Incapacitation, True, Options)
        g.ShowDialog()
        g = Nothing
    End Sub

    Private Sub cmd_PersonHeightDist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_PersonHeightDist.Click
        Dim g As New frm_Distribution(Options.Egress.P_height, True, Options)
        g.ShowDialog()
        g = Nothing
    End Sub

    ''' <summary>
    ''' Options_ is stored by reference in Options. Load and every button handler read and edit that
    ''' object, so changes are visible to the caller.
    ''' </summary>
    Public Sub New(ByVal MainForm_ As System.Windows.Forms.Form, ByRef Options_ As TTAMdataCls_00.cls_Options)
        InitializeComponent()
        MainForm = MainForm_
        Options = Options_
    End Sub

    Private Sub cmd_DistWalkingSpeedPremovementTimes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_DistWalkingSpeedPremovementTime.Click
        Dim g As New frm_Distributions(Options)
        g.ShowDialog()
        g = Nothing
    End Sub

    Private Sub cmd_Colour_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Colour.Click
        Dim g As New ColorDialog
        g.Color = lab_Colour.BackColor

        g.ShowDialog()

        ' The dialog starts from the label's colour, and Cancel leaves its Color unchanged.
        ' Assigning it back without checking the result therefore keeps the old colour on cancel.
        lab_Colour.BackColor = g.Color
    End Sub

    Private Sub Label38_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label38.Click

    End Sub

    Private Sub txt_OutputInterval_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_OutputInterval.TextChanged
        Try
            ' The output step is the time step times the whole-number part of the output interval,
            ' for example 0.5 × Int(10) = 5. Changing only the time-step box does not recompute
            ' this.
            Dim val As Double = Format(txt_TimeStep.Text * Int(txt_OutputInterval.Text), "#.00")
            txtOutputTimeStep.Text = val
        Catch ex As Exception

        End Try

    End Sub

    Private Sub cmd_PhasedEgress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_PhasedEgress.Click
        Dim g As New frm_DetecionPhasedEgress(Options)
        g.ShowDialog()
        g = Nothing
    End Sub
    Private Sub rad_Growing_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim rad As RadioButton = CType(sender, RadioButton)

        If rad.Checked Then
            MsgBox("Warning this function is designed to speed setting up the egress cases, but it will not work on complex geometry", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub cmd_WalkingSpeed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_WalkingSpeed.Click
        ' The maximum density is passed as the text currently typed, even if it has not been
        ' stored in Options.
        Dim g As New frm_WalkingSpeed(Options, txt_MaxDensity.Text)
        g.ShowDialog()
    End Sub

    Private Sub txt_MaxSmkTemp_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_MaxSmkTemp.TextChanged

    End Sub

End Class
