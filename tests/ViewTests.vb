Imports System.Windows.Forms
Imports TTAMdataCls_00

''' <summary>
''' The 3D view in the main window, drawing a result: two 10 m x 10 m rooms, each with a door to
''' OUTSIDE, whose people walk out; what a frame drew is read from the DirectX stand-in's record.
''' </summary>
<Collection("Forms")>
Public Class ViewTests
    Private Opts As New cls_Options
    Private Data As New TTAMAnalysis With {.TTAM_rnd = New Random(1)}

    Public Sub New()
        Opts.Analysis.AnalysisTime = 60
        Opts.Analysis.TimeStepEgressInteger = 1
    End Sub

    ''' <summary>
    ''' A room with People in it and a 1 m door in its east wall to OUTSIDE, set up in the order
    ''' the analysis sets up a case.
    ''' </summary>
    Private Function Room(ByVal Name As String, ByVal People As Integer) As Zones
        Dim R As New Zones(Opts, False, False) With {.Name = Name, .Type = Zones.ZoneType.Floor, .Height = 3, .MyArea_Ref = Name, .InitialPopulation = People}
        R.ExitTo_.Add(New Exits.ExitData With {.ExitName = Name & "DOOR", .ZoneName = "OUTSIDE", .Direction = Exits.OutsideDirection.East, .Offset = 4.5})
        Dim Plan As New Areas With {.Name = Name}
        Plan.Coordinates = New List(Of Areas.Coordinate) From {New Areas.Coordinate(0, 0), New Areas.Coordinate(0, 10), New Areas.Coordinate(10, 10), New Areas.Coordinate(10, 0)}
        Dim Door As New Exits(Opts, Nothing, Data) With {.Name = Name & "DOOR"}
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
        R.z_InitializeHRR(New HRRS() {}, Data)
        R.z_InitializeVents(New Vents() {}, AllZones, Data)
        R.z_InitializePopulation(Data)
        Return R
    End Function

    ''' <summary>
    ''' Runs ROOM (30 people) and ROOM2 (10) to the end, people stepping every smoke step, and
    ''' shows the result in a main window.
    ''' </summary>
    Private Function ShowBuilding() As frmMain
        TTAMAnalysis.People.Clear() : TTAMAnalysis.PopulationCount = 0
        TTAMAnalysis.Outside = New Zones(Opts, False, False) With {.Name = "OUTSIDE", .isOutside = True}
        Data.AllZones = {Room("ROOM", 30), Room("ROOM2", 10), TTAMAnalysis.Outside}
        For t = 1 To UBound(Data.AllZones(0).smk)
            For Each R In Data.AllZones.Take(2)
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
            Next
        Next
        TTAMdata_Result = Data : SelectedCase = 0 : TotalPeopleToDraw = 40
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
            Assert.Equal(120, Last)
            Assert.Equal({"(all zones)", "ROOM", "ROOM2"}, Main.cmb_Zone.Items.Cast(Of String))
            Main.trk_Time.Value = Last
            Dim Empty As Integer = Device.DrawSubsetCount
            Assert.Equal(0, Data.AllZones(0).Pop_t(Last).Count + Data.AllZones(1).Pop_t(Last).Count)
            Assert.Contains("060.00 Sec", Device.TextDrawn)
            For Each t In {10, 20}
                Main.trk_Time.Value = t
                Dim People As Integer = Data.AllZones(0).Pop_t(t).Count + Data.AllZones(1).Pop_t(t).Count
                Assert.InRange(People, 1, 39)
                ' The stand-in's person mesh has one subset and one material, drawn as two subsets.
                Assert.Equal(2 * People, Device.DrawSubsetCount - Empty)
                Assert.Equal({Format(t / 2, "000.00") & " Sec"}, Device.TextDrawn)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ChosenZone_DrawsOnlyThatZone()
        Opts.General.AllAxisOnOff = False
        Using Main = ShowBuilding()
            Dim Device = Main.DirectX_.Device
            Main.trk_Time.Value = 10
            Dim All As Integer = Device.DrawSubsetCount
            Main.cmb_Zone.SelectedItem = "ROOM"
            Dim Room1 As Integer = Device.DrawSubsetCount
            Main.cmb_Zone.SelectedItem = "ROOM2"
            Dim Room2 As Integer = Device.DrawSubsetCount
            Assert.Equal(All, Room1 + Room2)
            Assert.Equal(2 * (Data.AllZones(0).Pop_t(10).Count - Data.AllZones(1).Pop_t(10).Count), Room1 - Room2)
        End Using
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
End Class
