' Lets the user confirm or restore the shared Options settings from this dialog. The Restore
' button only sets the Restore flag and closes the form. The OK handler copies each control's
' value into the Analysis, Egress, Smoke, Tenability and General sections of Options, in that
' order, then hands Options to the main form's DirectX_ object and closes. Any conversion or
' validation error stops the copy, shows a message and keeps the dialog open.
Partial Public Class frm_Options
    Inherits System.Windows.Forms.Form

    Private Sub cmdRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Restore.Click
        ' The flag is set before closing, so code reading Restore after the dialog closes sees
        ' True.
        Restore = True
        Me.Close()
    End Sub

    Private Sub CmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_OK.Click
        Try
            ' Text values rely on implicit conversion to each property's type. A failure at any
            ' line skips the rest, but properties already assigned keep their new values.
            With Options.Analysis
                ' The string is converted to Double at run time for the comparison. Text such as
                ' "abc" throws a cast error, while "0" or "-1" throws a bare Exception. Both reach
                ' the Catch, and "0.5" passes.
                If txt_TimeStep.Text <= 0 Then Throw New Exception
                .TimeStepSmk = txt_TimeStep.Text
                ' The egress update interval must be at least 1, so "0.5" is rejected here before
                ' anything is assigned.
                If txt_EgressUpdateInt.Text < 1 Then Throw New Exception
                .TimeStepEgressInteger = txt_EgressUpdateInt.Text
                .AnalysisTime = txt_AnalysisTime.Text
                .Latin = rad_Latin.Checked
                .Monte = rad_Monte.Checked
                .Iterations = txt_Iterations.Text
                .Iteration = txt_Iteration.Text
                .Seed = txt_RndSeed.Text
                .Units = cmb_Units.Text
                .ComparativeOnly = chk_Comparative.Checked
            End With
            With Options.Egress
                .StairDensity.Moderate = txt_SD_Mod.Text
                .StairDensity.Optimum = txt_SD_Opt.Text
                .StairDensity.Crush = txt_SD_Cru.Text
                .CorridorDensity.Moderate = txt_CD_Mod.Text
                .CorridorDensity.Optimum = txt_CD_Opt.Text
                .CorridorDensity.Crush = txt_CD_Cru.Text
                .DoorDensity.Moderate = txt_DD_Mod.Text
                .DoorDensity.Optimum = txt_DD_Opt.Text
                .DoorDensity.Crush = txt_DD_Cru.Text
                .StairFlow.Moderate = txt_SF_Mod.Text
                .StairFlow.Optimum = txt_SF_Opt.Text
                .StairFlow.Crush = txt_SF_Cru.Text
                .CorridorFlow.Moderate = txt_CF_Mod.Text
                .CorridorFlow.Optimum = txt_CF_Opt.Text
                .CorridorFlow.Crush = txt_CF_Cru.Text
                .DoorFlow.Moderate = txt_DF_Mod.Text
                .DoorFlow.Optimum = txt_DF_Opt.Text
                .DoorFlow.Crush = txt_DF_Cru.Text
                .MaxDensity = txt_MaxDensity.Text
                .StairUpFactor = txt_StairUpFactor.Text
                .txtMaxPopulation = txt_MaxPopulation.Text
                If rad_YesRestrictEgress.Checked = True Then
                    .ModelFireAffected = True
                Else
                    .ModelFireAffected = False
                End If
                ' A radius below the minimum is raised to 0.01 and written back to the box. For
                ' example, "0.005" becomes 0.01, and that value is what gets stored.
                If txt_PersonRadius.Text < 0.01 Then
                    txt_PersonRadius.Text = 0.01
                End If
                .PersonPoolRadius = txt_PersonRadius.Text
                .RndMovement = txt_RandomMovement.Text
                .UpdateWaypoint = txt_UpdateWaypoint.Text
                .WeightDistance = chk_WeightWidth.Checked
                .StopAnalysisWhenAllOutside = chk_StopAnalysisWhenOutside.Checked
                .ChkAllocateNewExit = chkAllocateNewExit.Checked
                .IgnoreOverlap = Chk_IgnoreOverlapToOtherExits.Checked
                .HydraulicMode = chk_Hydraulic.Checked
                .ReuseWaypoints = chkReuseWaypoints.Checked
                .IncreaseSizeWhenMoving = chk_modifyMovingSlow.Checked
                ' This must run before the next line because it reads the previous setting. The
                ' OldWaypoints list is replaced with an empty one only when the option changes
                ' from off to on.
                If .ReuseWaypointsFromOldRuns = False And chk_ReuseWaypointsFromPreviousRuns.Checked = True Then OldWaypoints = New List(Of Exits.Waypoints)
                .ReuseWaypointsFromOldRuns = chk_ReuseWaypointsFromPreviousRuns.Checked
            End With
            With Options.Smoke

                .T_amb = txt_Temp.Text
                .ConvPortion = txt_ConvectivePortion.Text
                .CombustionEfficeny = txt_CombustionEff.Text
                .FlashoverCompletePerCent = txt_FlashoverComplete.Text
                .t_FuelBedCtl = txt_FuelBedTime.Text
                .Ys_mass_Fuel = txt_MassParticulateFuel.Text
                .Ys_mass_Vent = txt_MassParticulateVent.Text
                .Ys_CO_Fuel = txt_COFuel.Text
                .Ys_CO_Vent = txt_COVent.Text

                .RadLoss = chk_Radiation.Checked
                .ShowNPP = chk_ShowNPPFlows.Checked
                .HorizontalDiffusion = chk_Diffusion.Checked
                .HorizontalEntrainment = chk_HorizontalEntrainment.Checked
                .ModelFlashover = chk_ModelFlashover.Checked
            End With
            With Options.Tenability
                .K_Incap = txt_K_Incap.Text
                .FED_Lethal = txt_FED_Lethal.Text
                .MaxSmkTemp = txt_MaxSmkTemp.Text
                .MinimumVisibityInjury = txt_MinVisibility.Text
                .MaxRadiationFlux = txt_MaxRaditionFlux.Text

                .EquivalentFatality_Minor = txt_TenMinor.Text
                .EquivalentFatality_Major = txt_TenMajor.Text
                .EquivalentFatality_Fatal = txt_TenFatal.Text

                .ProbContinue = txt_Continue.Text
                .ProbTurnBack = txt_TurnBack.Text

                .PercentSmokeFullBeforeEgress = txt_PercentSmkLayerFull.Text
            End With

            With Options.General
                .BackColor = lab_Colour.BackColor.ToArgb
                ' AndAlso keeps non-numeric text from reaching the comparison, so such text leaves
                ' TextSize unchanged without raising an error. The main input font is rebuilt only
                ' when the size actually changes.
                If IsNumeric(txt_TextSize.Text) AndAlso .TextSize <> txt_TextSize.Text Then
                    .TextSize = txt_TextSize.Text
                    MainForm.txt_Input.Font = New Font(FontFamily.GenericSansSerif, .TextSize)
                End If
                .OutputTimeInterval = txt_OutputInterval.Text
                ' The list is cleared and rebuilt so it matches the checked list box exactly. It
                ' gets one entry per item, in item order, each with its checked state.
                .OutputParameters.Clear()
                For i = 0 To cklLst_Outputs.Items.Count - 1
                    .OutputParameters.Add(New TTAMdataCls_00.cls_Options.cls_General.OutputParameter(cklLst_Outputs.Items(i), cklLst_Outputs.GetItemChecked(i)))
                Next
                .ShowAnalysisTime = chk_ShowTime.Checked
                .RenderBox = chk_RenderBox.Checked
                .QueingSpeed = txt_QueuingSpeed.Text
                .SaveResults = chk_SaveResults.Checked
                .RenderExitData = chk_ExitData.Checked
                .DrawFileName = chk_DrawFileName.Checked
                .SnapToGrid = chk_SnapToGrid.Checked
                .HideZones = chk_HideZones.Checked
                ' If no item is selected, SelectedItem is Nothing, ToString throws, and the Catch
                ' reports it.
                .ManualPath = cmb_FileLocation.SelectedItem.ToString
                .ExcelPath = cmb_ExcelLocation.SelectedItem.ToString
            End With
            ' This is reached only after every section was copied without error, so the renderer
            ' gets the fully updated Options.
            My.Application.frmMain.DirectX_.Options = Options
            Me.Close()
        Catch ex As Exception
            ' The dialog stays open so the user can correct the value. A bare Exception carries
            ' only the default .NET message.
            MsgBox("An input error has been found, please correct: " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
