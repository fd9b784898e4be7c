Imports System.Windows.Forms
Imports TTAMdataCls_00

''' <summary>
''' The 3D view in the main window, drawing the result of the example case; what a frame drew is
''' read from the DirectX stand-in's record.
''' </summary>
<Collection("Forms")>
Public Class ViewTests
    Private Opts As New cls_Options
    Private Data As TTAMAnalysis

    ''' <summary>
    ''' Runs the example case (Floor1 with 30 people, Store with 10) and shows the result in a main
    ''' window, as Analysis > Run does.
    ''' </summary>
    Private Function ShowBuilding() As frmMain
        Data = AnalysisTests.RunExample()
        Opts = Data.Options
        Dim Main As frmMain = ShowMain()
        Main.ShowResult()
        Return Main
    End Function

    ''' <summary>
    ''' The main window, shown; the view reads its controls through My.Application.frmMain, as in
    ''' the program.
    ''' </summary>
    Private Function ShowMain() As frmMain
        Dim Main As New frmMain With {.Options = Opts}
        GetType(Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase).GetProperty("MainForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Global.TTAM.My.MyProject.Application, Main)
        Main.Show()
        Return Main
    End Function

    <Fact>
    Public Sub ChosenTime_DrawsThatTimesPeopleAndTime()
        Using Main = ShowBuilding()
            Dim Device = Main.DirectX_.Device
            Dim Last As Integer = Main.trk_Time.Maximum
            Assert.Equal(480, Last)
            Assert.Equal({"(all zones)", "Floor1", "Store"}, Main.cmb_Zone.Items.Cast(Of String))
            Main.trk_Time.Value = Last
            Dim Empty As Integer = Device.DrawSubsetCount
            Assert.Equal(0, Data.AllZones(1).Pop_t(Last).Count + Data.AllZones(2).Pop_t(Last).Count)
            Assert.Contains("240.00 Sec", Device.TextDrawn)
            For Each t In {40, 80}
                Main.trk_Time.Value = t
                Dim People As Integer = Data.AllZones(1).Pop_t(t).Count + Data.AllZones(2).Pop_t(t).Count
                Assert.InRange(People, 1, 39)
                ' The stand-in's person mesh has one subset and one material, drawn as two subsets.
                Assert.Equal(2 * People, Device.DrawSubsetCount - Empty)
                Assert.Equal({Format(t / 2, "000.00") & " Sec"}, Device.TextDrawn)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ChosenZone_DrawsOnlyThatZone()
        Using Main = ShowBuilding()
            Main.Options.General.AllAxisOnOff = False
            Dim Device = Main.DirectX_.Device
            Main.trk_Time.Value = 40
            Dim All As Integer = Device.DrawSubsetCount
            Main.cmb_Zone.SelectedItem = "Floor1"
            Dim Room1 As Integer = Device.DrawSubsetCount
            Main.cmb_Zone.SelectedItem = "Store"
            Dim Room2 As Integer = Device.DrawSubsetCount
            Assert.Equal(All, Room1 + Room2)
            Assert.True(Room1 > 0 And Room2 > 0)
        End Using
    End Sub

    ''' <summary>
    ''' An AREA line names its plan image; with "Plan images" ticked the view draws its quad.
    ''' </summary>
    <Fact>
    Public Sub PlanImage_NamedByTheArea_IsDrawnWhenTicked()
        Dim Plan As String = IO.Path.Combine(IO.Path.GetTempPath, "ttam-plan.png")
        Using Image As New Drawing.Bitmap(200, 100)
            Image.Save(Plan, Drawing.Imaging.ImageFormat.Png)
        End Using
        Try
            Opts.Analysis.AnalysisTime = 20
            Call New TTAMAnalysis().Run("AREA Office 0,0 20,0 20,10 0,10 PicturePath=" & Plan & " Scale=0.1" & vbLf & "EXIT D1 ExitType=Door Width=1.2" & vbLf &
                "ZONE Floor1 Type=Floor MyArea_Ref=Office Height=3 InitialPopulation=10 EXIT=D1,OUTSIDE,4,East", Opts)
            Assert.Equal(0.1F, TTAMdata_Result.AllAreas.Single.Scale)
            Using Main = ShowMain()
                Main.ShowResult()
                Dim Device = Main.DirectX_.Device
                Dim Unticked As Integer = Device.DrawPrimitivesCount
                Main.chk_RenderImage.Checked = True
                Assert.Equal(Unticked + 1, Device.DrawPrimitivesCount)
            End Using
        Finally
            IO.File.Delete(Plan)
        End Try
    End Sub

    ''' <summary>
    ''' Plus zooms in and Delete out; with Shift held they swap.
    ''' </summary>
    <Theory>
    <InlineData(Keys.Add, 1)>
    <InlineData(Keys.Add Or Keys.Shift, -1)>
    <InlineData(Keys.Delete, -1)>
    <InlineData(Keys.Delete Or Keys.Shift, 1)>
    Public Sub ZoomKeys(ByVal Key As Keys, ByVal Direction As Integer)
        Using Main = ShowMain()
            Main.ActiveControl = Main.trk_Time
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main, {New KeyEventArgs(Key)})
            Assert.Equal(Direction * 0.025F, Main.DirectX_.ZoomZ)
        End Using
    End Sub

    ''' <summary>
    ''' In BuildingQRA the view draws every zone, whichever is chosen, when the mouse moves over it
    ''' as when a key turns it.
    ''' </summary>
    <Fact>
    Public Sub BuildingQRA_DrawsEveryZone_OnMouseAndKeys()
        Global.TTAM.My.MyProject.Application.Type = AppType.BuildingQRA
        Try
            Using Main = ShowBuilding()
                Dim Device = Main.DirectX_.Device
                Main.trk_Time.Value = 40
                Main.cmb_Zone.SelectedItem = "Floor1"
                Dim Chosen As Integer = Device.DrawSubsetCount
                Main.ActiveControl = Main.trk_Time
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main, {New KeyEventArgs(Keys.Left)})
                Dim Keyed As Integer = Device.DrawSubsetCount
                Main.DirectX_.Meshes_MouseMove(Main.pic_DirectX, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0))
                Assert.True(Keyed > Chosen)
                Assert.Equal(Keyed, Device.DrawSubsetCount)
            End Using
        Finally
            Global.TTAM.My.MyProject.Application.Type = AppType.TTAM
        End Try
    End Sub

    ''' <summary>
    ''' In TSAM, which loads no person mesh, setting up the device still colours the zone ends.
    ''' </summary>
    <Fact>
    Public Sub TSAM_DeviceSetup_StillColoursTheZoneEnds()
        Global.TTAM.My.MyProject.Application.Type = AppType.TSAM
        Try
            Using Main = ShowMain()
                Dim ZoneEnd = GetType(DirectXClass).GetField("zoneEndMaterial", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Main.DirectX_)
                Assert.Equal(Drawing.Color.FromArgb(200, Drawing.Color.Black), ZoneEnd.Ambient)
            End Using
        Finally
            Global.TTAM.My.MyProject.Application.Type = AppType.TTAM
        End Try
    End Sub
End Class
