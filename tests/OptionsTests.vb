Imports System.Windows.Forms
Imports TTAM.mod_variables
Imports TTAMdataCls_00
Imports Dist = QUALARA.cls_Data.cls_Distribution_

''' <summary>
''' Tools > Options: the options dialog as the main window opens it, its checks and what it shows
''' per application type, and the five dialogs it opens.
''' </summary>
<Collection("Forms")>
Public Class OptionsTests

    ''' <summary>
    ''' Runs Act on the first open form that Match picks, once a modal loop (a dialog or message
    ''' box) is running.
    ''' </summary>
    Private Shared Sub WhenShown(ByVal Match As Func(Of Form, Boolean), ByVal Act As Action(Of Form))
        ' A WinForms timer ticks on the UI thread's message loop, so it still fires while a modal
        ' dialog or box pumps messages. That modal loop blocks the test thread, so callers must
        ' register here before the click that opens the dialog. Forms are polled every 100 ms.
        Dim Waiter As New Timer With {.Interval = 100}
        AddHandler Waiter.Tick, Sub()
                                    ' Match is tried on every open form in turn. If none matches,
                                    ' this tick does nothing and the next tick tries again.
                                    Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Match)
                                    If f Is Nothing Then Exit Sub
                                    ' The timer stops before Act runs. Act may click something
                                    ' that opens another modal loop, and ticks inside that loop
                                    ' would otherwise re-enter Act on the same form. The nested
                                    ' WhenShown in the distributions test relies on this.
                                    Waiter.Stop()
                                    Act(f)
                                End Sub
        Waiter.Start()
    End Sub

    ''' <summary>
    ''' The main window, shown (with its view), that My.Application knows as its main form, as the
    ''' running program has.
    ''' </summary>
    Private Shared Function MainWindow() As frmMain
        Dim Main As New frmMain
        ' MainForm is a non-public property of the VB application framework, so it is set through
        ' reflection. Code that reaches the main window through My.Application then finds this
        ' window, as it would in the running program.
        GetType(ApplicationServices.WindowsFormsApplicationBase).GetProperty("MainForm", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(Global.TTAM.My.MyProject.Application, Main)
        ' Show creates the window's handle, so its controls and view exist before any menu item is
        ' clicked.
        Main.Show()
        Return Main
    End Function

    <Fact>
    Public Sub ToolsOptions_OKStoresTypedValues_RestoreGivesBackDefaults()
        Using Main = MainWindow()
            ' The current options object is kept so the test can check that OK writes into this
            ' object rather than replacing it.
            Dim Options = Main.Options
            ' The view's reference is cleared so the later Assert.Same proves that closing the
            ' dialog with OK hands the options back to the view.
            Main.DirectX_.Options = Nothing
            WhenShown(Function(f) TypeOf f Is frm_Options, Sub(f)
                                                               Dim Dlg As frm_Options = f
                                                               Dlg.txt_TimeStep.Text = "0.25"
                                                               Dlg.txt_EgressUpdateInt.Text = "4"
                                                               Dlg.txt_Iterations.Text = "50"
                                                               Dlg.rad_Latin.Checked = True
                                                               Dlg.cmb_Units.Text = "EUR"
                                                               Dlg.txt_SD_Cru.Text = "3.5"
                                                               Dlg.rad_YesRestrictEgress.Checked = True
                                                               ' A typed radius of 0 is stored as 0.01, as the
                                                               ' asserts below show, so a zero radius is raised
                                                               ' rather than kept.
                                                               Dlg.txt_PersonRadius.Text = "0"
                                                               Dlg.txt_TextSize.Text = "12"
                                                               ' Unchecking the second output turns only the second
                                                               ' of the five OutputParameters flags off.
                                                               Dlg.cklLst_Outputs.SetItemChecked(1, False)
                                                               Dlg.cmd_OK.PerformClick()
                                                           End Sub)
            ' This click returns only after the dialog has closed, so every assert after it sees
            ' what OK stored.
            Main.mnu_Options.PerformClick()
            Assert.Same(Options, Main.Options)
            With Options
                Assert.Equal(0.25F, .Analysis.TimeStepSmk)
                Assert.Equal(4, .Analysis.TimeStepEgressInteger)
                Assert.Equal(50, .Analysis.Iterations)
                Assert.True(.Analysis.Latin) : Assert.False(.Analysis.Monte)
                Assert.Equal("EUR", .Analysis.Units)
                Assert.Equal(3.5F, .Egress.StairDensity.Crush)
                Assert.True(.Egress.ModelFireAffected)
                Assert.Equal(0.01F, .Egress.PersonPoolRadius)
                Assert.Equal(12.0F, .General.TextSize)
                Assert.Equal({True, False, True, True, True}, .General.OutputParameters.Select(Function(p) p.On_))
            End With
            ' The typed text size also reaches the font of the main window's input box.
            Assert.Equal(12.0F, Main.txt_Input.Font.Size)
            Assert.Same(Options, Main.DirectX_.Options)

            ' Restore is clicked without OK. The asserts that follow show it puts a new options
            ' object in place with the default 0.5 time step, and gives that same object to the
            ' view.
            WhenShown(Function(f) TypeOf f Is frm_Options, Sub(f) CType(f, frm_Options).cmd_Restore.PerformClick())
            Main.mnu_Options.PerformClick()
            Assert.NotSame(Options, Main.Options)
            Assert.Equal(0.5F, Main.Options.Analysis.TimeStepSmk)
            Assert.Same(Main.Options, Main.DirectX_.Options)
        End Using
    End Sub

    <Fact>
    Public Sub OK_RefusesTimeStepOfZero_WithErrorBox()
        Dim Options As New cls_Options
        ' The dialog is made directly with this main window as owner, so its OK check can be
        ' tested without going through the menu.
        Using Main = MainWindow(), Dlg As New frm_Options(Main, Options)
            ' Show is modeless, so the test thread carries on. Only the error box opens a modal
            ' loop for WhenShown to act in.
            Dlg.Show()
            Dlg.txt_TimeStep.Text = "0"
            Dim Box As Form = Nothing
            ' Any open form other than the dialog and the main window is taken to be the error
            ' box. It is recorded and closed.
            WhenShown(Function(f) f IsNot Dlg AndAlso f IsNot Main, Sub(f)
                                                                      Box = f
                                                                      f.Close()
                                                                  End Sub)
            ' With a time step of 0, the box appears during this click. Afterwards the dialog
            ' stays open and the options keep their default 0.5, so nothing was stored.
            Dlg.cmd_OK.PerformClick()
            Assert.NotNull(Box)
            Assert.True(Dlg.Visible)
            Assert.Equal(0.5F, Options.Analysis.TimeStepSmk)
        End Using
    End Sub

    <Theory>
    <InlineData(AppType.BuildingQRA, "tab_Analysis tab_Egress tab_FireandSmoke tab_Tenability tab_General", True, True, False)>
    <InlineData(AppType.TTAM, "tab_Analysis tab_Egress tab_FireandSmoke tab_Tenability tab_General", True, True, True)>
    <InlineData(AppType.TSEA, "tab_Analysis tab_Egress tab_General", True, False, True)>
    <InlineData(AppType.TSAM, "tab_Analysis tab_FireandSmoke tab_General", False, False, True)>
    Public Sub Load_ShowsTabsAndGroupsOfApplicationType(ByVal Type As AppType, ByVal Tabs As String, ByVal Sampling As Boolean, ByVal EgressTimes As Boolean, ByVal ExcelPath As Boolean)
        ' The application type is shared state that the dialog reads while it loads, so it is set
        ' before the dialog is made. Finally puts back TTAM so later tests in the Forms
        ' collection, which xUnit runs one at a time, start from the default.
        Global.TTAM.My.MyProject.Application.Type = Type
        Try
            Using Dlg As New frm_Options(New Form, New cls_Options)
                Dlg.Show()
                ' Page names are joined in order with spaces. For TSEA, for example, the fire and
                ' smoke and tenability pages are removed from the tab control, not merely hidden.
                Assert.Equal(Tabs, String.Join(" ", Dlg.tab_Options.TabPages.Cast(Of TabPage).Select(Function(p) p.Name)))
                Assert.Equal(Sampling, Dlg.grp_Sampling.Visible)
                Assert.Equal(EgressTimes, Dlg.grp_EgressTimes.Visible)
                ' The General tab is selected first because Control.Visible reports False for any
                ' control whose tab page is not showing.
                Dlg.tab_Options.SelectedTab = Dlg.tab_General
                Assert.Equal(ExcelPath, Dlg.cmb_ExcelLocation.Visible)
                Assert.Equal(ExcelPath, Dlg.Label57.Visible)
            End Using
        Finally
            Global.TTAM.My.MyProject.Application.Type = AppType.TTAM
        End Try
    End Sub

    <Theory>
    <InlineData("0.5", "3", "1.5")>
    <InlineData("0.5", "3.9", "1.5")>
    <InlineData("0.25", "", "error")>
    Public Sub EgressTimeStep_IsSmokeStepTimesWholeUpdateCount(ByVal SmokeStep As String, ByVal Updates As String, ByVal Shown As String)
        ' The egress time step is the smoke step times the whole part of the update count. For
        ' example, 0.5 × 3 = 1.5, and 3.9 is cut to 3, which also gives 1.5. A blank count shows
        ' "error".
        Using Dlg As New frm_Options(New Form, New cls_Options)
            Dlg.Show()
            Dlg.txt_TimeStep.Text = SmokeStep
            Dlg.txt_EgressUpdateInt.Text = Updates
            ' The field is recomputed as the text changes, so no button is pressed.
            Assert.Equal(Shown, Dlg.txt_EgressTimeStep.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Presses a button of the options dialog as a user does, on its own tab.
    ''' </summary>
    Private Shared Sub Press(ByVal Dlg As frm_Options, ByVal Button As Button)
        ' The button's parent must be a tab page. Selecting that page makes the button visible,
        ' which matters because Button.PerformClick does nothing when the button cannot be
        ' selected.
        Dlg.tab_Options.SelectedTab = Button.Parent
        Button.PerformClick()
    End Sub

    <Fact>
    Public Sub EgressRates_DrawsTheCurves_AndStoresTheSlopeFactor()
        Dim Options As New cls_Options
        Using Dlg As New frm_Options(New Form, Options)
            Dlg.Show()
            Press(Dlg, Dlg.cmd_Graph)
            ' The graph window is modeless, so it is among the open forms once Press returns.
            ' Single also checks that exactly one such window is open.
            Dim Graph = Application.OpenForms.OfType(Of frm_EgressRates).Single
            Assert.NotNull(Graph.pic_Graph.Image)
            ' Changing the slope factor writes straight into the options, with no OK in the graph
            ' window.
            Graph.num_SlopeFactor.Value = 2.5D
            Assert.Equal(2.5F, Options.Egress.SlopeFactor)
            ' Cancel on the options dialog also closes the graph window, as the assert after the
            ' Using block checks.
            Dlg.cmd_Cancel.PerformClick()
        End Using
        Assert.Empty(Application.OpenForms.OfType(Of frm_EgressRates))
    End Sub

    <Fact>
    Public Sub Distribution_StoresTypeAndParameters_AndShowsTheirValues()
        Dim Options As New cls_Options
        ' With 9 iterations, the distribution holds and lists 10 values, one more than the
        ' iteration count.
        Options.Analysis.Iterations = 9
        Dim NameFixed As Boolean, Shown As Integer
        Using Dlg As New frm_Options(New Form, Options)
            Dlg.Show()
            WhenShown(Function(f) TypeOf f Is frm_Distribution, Sub(f)
                                                                     Dim g As frm_Distribution = f
                                                                     NameFixed = g.txt_Name.ReadOnly
                                                                     ' The combo's index is set from the enum value,
                                                                     ' which relies on the items being listed in enum
                                                                     ' order.
                                                                     g.cmb_Type.SelectedIndex = Dist.DistributionType.Uniform
                                                                     ' The grid is bound to a table. Cell 1 of row 0 is
                                                                     ' taken as the minimum and cell 1 of row 1 as the
                                                                     ' maximum, giving a uniform range of 1.5 to 1.9.
                                                                     g.dgv_Parameters.DataSource.Rows(0)(1) = 1.5
                                                                     g.dgv_Parameters.DataSource.Rows(1)(1) = 1.9
                                                                     g.cmd_OK.PerformClick()
                                                                     ' The value list is read after OK and holds one
                                                                     ' entry per sampled value.
                                                                     Shown = g.lst_Values.Items.Count
                                                                 End Sub)
            Press(Dlg, Dlg.cmd_PersonHeightDist)
        End Using
        ' When the editor is opened from the person height button, its name box is read-only.
        Assert.True(NameFixed)
        With Options.Egress.P_height
            Assert.Equal(Dist.DistributionType.Uniform, .Type)
            Assert.Equal(1.9, .Uniform.Max)
            Assert.Equal(10, Shown)
            Assert.Equal(10, .It.Length)
            Assert.All(.It, Sub(x) Assert.InRange(x, 1.5, 1.9))
        End With
    End Sub

    ''' <summary>
    ''' A discrete table added to the grid as text, as typed cells hold it, gives the values
    ''' that the analysis hands people as heights, and shows again when the dialog is reopened.
    ''' </summary>
    <Fact>
    Public Sub Distribution_DiscreteRowsTyped_GiveTheirValues_AndShowAgain()
        Dim Options As New cls_Options
        Dim Summary As String = Nothing, Shown As New List(Of String)
        Using Dlg As New frm_Options(New Form, Options)
            Dlg.Show()
            WhenShown(Function(f) TypeOf f Is frm_Distribution, Sub(f)
                                                                     Dim g As frm_Distribution = f
                                                                     g.cmb_Type.SelectedIndex = Dist.DistributionType.Discrete
                                                                     ' Rows are added as strings, as typed cells hold
                                                                     ' them. With weights 3 and 1, the expected mean is
                                                                     ' 0.75 × 1.6 + 0.25 × 1.9 = 1.675, which lies inside
                                                                     ' the 1.65 to 1.7 range asserted below.
                                                                     g.dgv_Parameters.Rows.Add("1.6", "3")
                                                                     g.dgv_Parameters.Rows.Add("1.9", "1")
                                                                     ' Calculate fills the summary, whose text ends with
                                                                     ' the range of the values.
                                                                     g.cmd_Calculate.PerformClick()
                                                                     Summary = g.lab_Summary.Text
                                                                     g.cmd_OK.PerformClick()
                                                                 End Sub)
            Press(Dlg, Dlg.cmd_PersonHeightDist)
            ' This second WhenShown is registered only after the first editor has closed, so it
            ' matches the reopened editor.
            WhenShown(Function(f) TypeOf f Is frm_Distribution, Sub(f)
                                                                     Dim g As frm_Distribution = f
                                                                     For Each Row As DataGridViewRow In g.dgv_Parameters.Rows
                                                                         ' The grid's blank entry row is skipped, so only the
                                                                         ' two stored rows are read.
                                                                         If Not Row.IsNewRow Then Shown.Add(Row.Cells(0).Value & " " & Row.Cells(1).Value)
                                                                     Next
                                                                     g.cmd_Cancel.PerformClick()
                                                                 End Sub)
            Press(Dlg, Dlg.cmd_PersonHeightDist)
        End Using
        Assert.EndsWith(", 1.6 to 1.9", Summary)
        Assert.InRange(Options.Egress.P_height.It.Average, 1.65, 1.7)
        Assert.Equal({"1.6 3", "1.9 1"}, Shown)
        ' The example case places 40 people. Each person's height must be one of the two table
        ' values, and the weight-1 value must appear at least once.
        AnalysisTests.RunExample(Options)
        Assert.Equal(40, TTAMAnalysis.People.Count)
        Assert.All(TTAMAnalysis.People, Sub(P) Assert.Contains(P.General.Height, {1.6F, 1.9F}))
        Assert.Contains(TTAMAnalysis.People, Function(P) P.General.Height = 1.9F)
    End Sub

    <Fact>
    Public Sub Distributions_AddThroughTheEditor_AndRemove()
        Dim Options As New cls_Options
        Dim Listed As String = Nothing
        Using Dlg As New frm_Options(New Form, Options)
            Dlg.Show()
            WhenShown(Function(f) TypeOf f Is frm_Distributions, Sub(f)
                                                                      Dim g As frm_Distributions = f
                                                                      For Each Name In {"WALK", "PRE"}
                                                                          ' Each Add click opens the single-distribution
                                                                          ' editor inside the distributions dialog's modal
                                                                          ' loop. The outer timer has already stopped, so only
                                                                          ' this inner timer handles the editor. Name is read
                                                                          ' during the click, before the loop moves on.
                                                                          WhenShown(Function(h) TypeOf h Is frm_Distribution, Sub(h)
                                                                                                                                   CType(h, frm_Distribution).txt_Name.Text = Name
                                                                                                                                   CType(h, frm_Distribution).cmd_OK.PerformClick()
                                                                                                                               End Sub)
                                                                          g.cmd_Add.PerformClick()
                                                                      Next
                                                                      ' The list shows the distributions in the order they
                                                                      ' were added.
                                                                      Listed = String.Join(" ", g.lst_Distributions.Items.Cast(Of String))
                                                                      g.lst_Distributions.SelectedIndex = 0
                                                                      ' Removing index 0 drops WALK, leaving PRE as the
                                                                      ' only stored distribution.
                                                                      g.cmd_Remove.PerformClick()
                                                                      ' The dialog is closed without OK, and the removal
                                                                      ' is still kept in the options.
                                                                      g.Close()
                                                                  End Sub)
            Press(Dlg, Dlg.cmd_DistWalkingSpeedPremovementTime)
        End Using
        Assert.Equal("WALK PRE", Listed)
        Assert.Equal("PRE", Options.Egress.Distributions.Single.Name)
        ' A newly added distribution is sampled with the iteration count plus one values.
        Assert.Equal(Options.Analysis.Iterations + 1, Options.Egress.Distributions.Single.It.Length)
    End Sub

    <Fact>
    Public Sub DetectionPhasedEgress_StoresWhetherPremovementWaitsForDetection()
        Dim Options As New cls_Options
        Using Dlg As New frm_Options(New Form, Options)
            Dlg.Show()
            WhenShown(Function(f) TypeOf f Is frm_DetecionPhasedEgress, Sub(f)
                                                                             CType(f, frm_DetecionPhasedEgress).chk_AddDetectionToPremovement.Checked = True
                                                                             CType(f, frm_DetecionPhasedEgress).cmd_OK.PerformClick()
                                                                         End Sub)
            ' The phased egress button opens this dialog, and its OK stores the ticked box into
            ' the options' detection system.
            Press(Dlg, Dlg.cmd_PhasedEgress)
        End Using
        Assert.True(Options.Egress.DetectionSystem.AddDetectionToPremovement)
    End Sub

    ''' <summary>
    ''' At 2 p/m2 of a typed maximum of 4, a free speed of 1.2 m/s falls to 1.2 - sin(0.2 x 1.2 x 2
    ''' x 4/3) x 1.2 by PD 7974, or to 1.2 x (1 - (2/4)^2) by the power rule with power 2.
    ''' </summary>
    <Fact>
    Public Sub WalkingSpeed_ShowsSpeedsOfEachRule_AndStoresTheRule()
        Dim Options As New cls_Options
        Dim PD7974 As String = Nothing, Power As String = Nothing
        Using Dlg As New frm_Options(New Form, Options)
            Dlg.Show()
            ' The maximum density is typed on the options dialog before the speed window opens,
            ' and that window uses it.
            Dlg.txt_MaxDensity.Text = "4"
            WhenShown(Function(f) TypeOf f Is frm_WalkingSpeed, Sub(f)
                                                                     Dim g As frm_WalkingSpeed = f
                                                                     ' Item 10 is the 2.00 p/m2 row. By PD 7974, 0.2 ×
                                                                     ' 1.2 × 2 × 4/3 = 0.64, sin 0.64 ≈ 0.597, and 1.2 −
                                                                     ' 0.597 × 1.2 ≈ 0.48 m/s.
                                                                     PD7974 = g.lst_Speeds.Items(10)
                                                                     g.rad_Power.Checked = True
                                                                     g.txt_Power.Text = "2"
                                                                     ' The list has been redrawn for the power rule: 1.2
                                                                     ' × (1 − (2/4)²) = 1.2 × 0.75 = 0.90 m/s.
                                                                     Power = g.lst_Speeds.Items(10)
                                                                     g.cmd_OK.PerformClick()
                                                                 End Sub)
            Press(Dlg, Dlg.cmd_WalkingSpeed)
        End Using
        Assert.Equal("2.00 p/m2:  0.48 m/s", PD7974)
        Assert.Equal("2.00 p/m2:  0.90 m/s", Power)
        ' Choosing the power rule stores UsePD7974 as False, along with the typed power of 2.
        Assert.False(Options.Egress.UsePD7974)
        Assert.Equal(2.0F, Options.Egress.WalkingSpeedPower)
    End Sub

End Class
