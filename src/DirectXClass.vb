' Draws a 3D view of simulation results with Direct3D: zones, walls, stairs, ramps, lift cars,
' smoke layers, vents, fires, exits and people, for one chosen time step. InitializeGraphics
' creates the device on the picture box and wires OnResetDevice, which rebuilds the shared meshes
' and the material palette and calls LookAt_Set to fit the camera to the visible zones. Render
' draws one frame: it refuses re-entry, sets view and projection through SetupMatrices, then calls
' the Draw methods for each selected zone. Every world matrix ends the same way, adding the LookAt
' midpoints to centre the scene and then applying SpinX, SpinY, LeftRight and UpDown, so all
' objects move together. Model X stays X, model height Z goes to Direct3D Y, and model plan Y goes
' to Direct3D Z.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports TTAM.TTAMdataCls_00
Imports TTAM.mod_TTAMRun
Imports TTAM.mod_constants
Imports TTAM.mod_CorT
Imports TTAM.mod_variables
Imports TTAM.mod_BQRA

Partial Public Class DirectXClass

    ''' <summary>
    ''' Settings read during every frame: background colour, axis grid, analysis time step,
    ''' population limit, tenability limits and display switches.
    ''' </summary>
    Public Options As cls_Options
    ''' <summary>
    ''' Created by InitializeGraphics. Render returns at once while it is Nothing.
    ''' </summary>
    Public Device As Microsoft.DirectX.Direct3D.Device
    Private MainForm As System.Windows.Forms.Form
    Private pic_DirectX As System.Windows.Forms.PictureBox
    Private cmb_Zone As System.Windows.Forms.ComboBox
    Private trk_Time As System.Windows.Forms.TrackBar
    Private trk_Clipper As System.Windows.Forms.TrackBar
    Private num_ExitNumber As System.Windows.Forms.NumericUpDown
    Private num_PersonNumber As System.Windows.Forms.NumericUpDown
    Private cmbShowCellPaths As System.Windows.Forms.ComboBox
    Private NumX_Int As System.Windows.Forms.NumericUpDown
    Private NumY_Int As System.Windows.Forms.NumericUpDown
    ''' <summary>
    ''' Unit boxes rebuilt on each device reset in OnResetDevice and scaled to size by the world
    ''' matrix at each draw.
    ''' </summary>
    Private ZoneEndMesh As Mesh
    Private StairMesh As Mesh
    Private LiftMesh As Mesh
    Private RampMesh As Mesh
    ''' <summary>
    ''' Scratch vertex array that DrawSmoke refills from the zone's wall vertices before it builds a
    ''' temporary mesh.
    ''' </summary>
    Public NewWallsVertics() As Microsoft.DirectX.Direct3D.CustomVertex.PositionOnly
    Public NewNPPVertics() As Microsoft.DirectX.Direct3D.CustomVertex.PositionOnly
    ''' <summary>
    ''' Scratch vertex array that DrawZone and DrawSmoke refill from the zone's area vertices before
    ''' they build a temporary mesh.
    ''' </summary>
    Public NewAreaVertics() As Microsoft.DirectX.Direct3D.CustomVertex.PositionOnly
    ''' <summary>
    ''' BuildingQRA makes the view frame and draw all zones, ignoring the zone combo box.
    ''' </summary>
    Private ProgramType As ProgramType_
    Public Enum ProgramType_
        BuildingQRA = 0
        TTAM = 1
    End Enum
    ''' <summary>
    ''' Scratch red, green and blue values for the body colour in DrawPeopleInZone.
    ''' </summary>
    Private pR As Single
    Private pG As Single
    Private pB As Single
    Private HRRMesh As Mesh
    Private VentNPPMesh As Mesh
    Private VentMesh As Mesh
    Private VentFlow As Mesh
    Private PersonMesh As Mesh
    Private BoxPersonMesh As Mesh
    Private ExitMesh As Mesh
    Private ExitWayPoint As Mesh
    Private APlane As Mesh
    Public MaxTD As Single
    ''' <summary>
    ''' Text mesh that DrawExits rebuilds and disposes for each label.
    ''' </summary>
    Private ExitInfo As Mesh
    Private ExitFont As System.Drawing.Font
    Private Axis As Mesh
    ''' <summary>
    ''' While True, Render draws nothing. InitializeGraphics clears it once the device exists.
    ''' </summary>
    Public Pause As Boolean
    Private presentParams As PresentParameters
    ''' <summary>
    ''' Materials read from Person.x, indexed by mesh subset. The ReDim in OnResetDevice gives it
    ''' one slot more than the file has materials.
    ''' </summary>
    Private PersonMaterials() As Material
    Private meshTextures() As Texture
    Private RampMaterial As Material
    Private RampColor As Color
    Private StairMaterial As Material
    Private StairColor As Color
    Private LiftMaterial As Material
    Private LiftColor As Color
    Private zoneEndMaterial As Material
    Private ZoneEndColor As Color
    Private MatrixScale As Matrix
    Private WorldCentre As Matrix
    ''' <summary>
    ''' Shared scratch world matrix. Each Draw method overwrites it fully before assigning
    ''' Device.Transform.World, so no value carries from one object to the next.
    ''' </summary>
    Private WorldMatix As Matrix
    Public Drawfont As Direct3D.Font
    ''' <summary>
    ''' Camera state changed by the input handlers and used in every world matrix: SpinX is the yaw
    ''' and SpinY the pitch of the whole scene. LeftRight and UpDown multiply the LookAt midpoints
    ''' to pan, and ZoomZ moves the camera along Z in SetupMatrices.
    ''' </summary>
    Public SpinX As Single
    Public SpinY As Single
    Public ZoomZ As Single
    Public LeftRight As Single
    Public UpDown As Single
    ''' <summary>
    ''' Near plane as a fraction of the camera distance. DrawPeopleInZone sets it to 0.1 while
    ''' drawing people and then restores it from trk_Clipper.
    ''' </summary>
    Public ClippingDist As Single
    ''' <summary>
    ''' The LookAt box widened to include the origin, used for the axis grid.
    ''' </summary>
    Private AxisLimit As Point
    Private Camera As Point
    ''' <summary>
    ''' Bounds of the framed zones, set in LookAt_Set. Each Mid holds the negated centre, so adding
    ''' it moves the scene centre to the origin.
    ''' </summary>
    Private LookAt As Point
    ''' <summary>
    ''' Negated largest side of the LookAt box. SetupMatrices multiplies it by ZoomZ - 1 to get the
    ''' camera distance.
    ''' </summary>
    Private OffsetCamera As Single
    ''' <summary>
    ''' True from BeginScene until EndScene, so a Render call arriving in between returns without
    ''' drawing.
    ''' </summary>
    Public Rendering As Boolean
    ''' <summary>
    ''' True when TotalPeopleToDraw is within txtMaxPopulation. People are then drawn as the
    ''' detailed Person.x mesh; otherwise each person is a plain box.
    ''' </summary>
    Public DrawPeople As Boolean
    ''' <summary>
    ''' Palette of 12 materials filled in OnResetDevice. Draw methods choose by index, for example
    ''' 11 for black and 2 for red.
    ''' </summary>
    Private Materials_() As Material
    Private Colors_() As Color
    ''' <summary>
    ''' Smoke layer colour, whose alpha DrawSmoke derives from visibility.
    ''' </summary>
    Private SmkColour As Color
    Private SmkMaterial As Material
    Public Class MeshData
        Public ZoneName As String
        Public DirectXmesh As Mesh
        Public Sub New(ByVal ZoneName_ As String, ByVal Mesh_ As Mesh)
            ZoneName = ZoneName_
            DirectXmesh = Mesh_
        End Sub
    End Class
    ''' <summary>
    ''' Range along one axis. Mid holds the negated centre, not the centre.
    ''' </summary>
    Private Structure MinMinMax
        Dim min As Single
        Dim Mid As Single
        Dim max As Single
    End Structure
    ''' <summary>
    ''' Three axis ranges, used for the LookAt and AxisLimit boxes.
    ''' </summary>
    Private Structure Point
        Dim X As MinMinMax
        Dim Y As MinMinMax
        Dim Z As MinMinMax
    End Structure
    ''' <summary>
    ''' Creates the device and sets it up through one direct reset. Returns False after a message
    ''' box if Direct3D throws, and True otherwise.
    ''' </summary>
    Public Function InitializeGraphics() As Boolean
        Try
            ' Windowed, with a 16-bit automatic depth buffer, which the Z-buffer test enabled in
            ' OnResetDevice uses.
            Me.presentParams.Windowed = True
            Me.presentParams.SwapEffect = SwapEffect.Discard
            Me.presentParams.EnableAutoDepthStencil = True
            Me.presentParams.AutoDepthStencilFormat = DepthFormat.D16
            ' Adapter 0 with hardware rasterising and software vertex processing, presenting into
            ' pic_DirectX.
            Me.Device = New Microsoft.DirectX.Direct3D.Device(0, _
                DeviceType.Hardware, Me.pic_DirectX, CreateFlags.SoftwareVertexProcessing, _
                New PresentParameters() {Me.presentParams})
            ' The handlers are attached before the direct call below, so later resets rebuild
            ' everything the same way.
            AddHandler Me.Device.DeviceReset, AddressOf Me.OnResetDevice
            AddHandler Me.Device.DeviceResizing, AddressOf Me.OnSizeChange
            ' Called once directly, so meshes, materials and LookAt exist before the first Render.
            Me.OnResetDevice(Device, Nothing)
            Drawfont = New Direct3D.Font(Device, New System.Drawing.Font("Arial", 18, FontStyle.Regular))
            Pause = False
        Catch ex As DirectXException
            MsgBox(ex.Message & vbCr & "Error String: " & _
                ex.ErrorString.ToString & vbCr & "Error Code: " & _
                ex.ErrorCode.ToString & vbCr, MsgBoxStyle.Critical)
            Application.DoEvents()
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Cancels the device's automatic resize while the main form is minimised. Any exception here,
    ''' such as e not being CancelEventArgs, is ignored.
    ''' </summary>
    Public Sub OnSizeChange(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Is the form minimized?
            If My.Application.frmMain.WindowState = FormWindowState.Minimized Then
                CType(e, System.ComponentModel.CancelEventArgs).Cancel = True
            End If
        Catch setViewportEx As Exception
            ' Eat any exceptions we get on resize
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds all device-owned meshes and the material palette, then refits the camera with
    ''' LookAt_Set. Any exception is swallowed, so a failure partway, such as a missing Person.x,
    ''' leaves the later meshes unbuilt and shows no message.
    ''' </summary>
    Public Sub OnResetDevice(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim new_device As Microsoft.DirectX.Direct3D.Device = _
                CType(sender, Microsoft.DirectX.Direct3D.Device)
            ' Filled by Mesh.FromFile with the person mesh materials. It stays Nothing when the
            ' application type is TSAM, which the PersonMaterials step below tests.
            Dim MeshMaterials As ExtendedMaterial() = Nothing
            Dim materialBuffer As GraphicsStream = Nothing
            Dim i As Integer

            ' Person.x is opened by a relative path, so the working directory is set to the
            ' program folder first.
            System.IO.Directory.SetCurrentDirectory(Application.StartupPath)

            new_device.RenderState.ZBufferEnable = True
            ' A white ambient level lets each material's Ambient colour show at full strength.
            new_device.RenderState.Ambient = Color.White

            ' Each reset makes the meshes anew, so those of the last one are released first.
            For Each OldMesh As Mesh In {PersonMesh, BoxPersonMesh, ZoneEndMesh, VentMesh, VentFlow, VentNPPMesh, HRRMesh, StairMesh, LiftMesh, RampMesh, ExitMesh, Axis, ExitWayPoint}
                If OldMesh IsNot Nothing Then OldMesh.Dispose()
            Next
            ' Applications of type TSAM load no person mesh. DrawPeopleInZone also returns early
            ' for that type.
            If My.Application.Type <> AppType.TSAM Then
                Me.PersonMesh = Mesh.FromFile("Person.x", MeshFlags.SystemMemory, new_device, _
                    materialBuffer, MeshMaterials)
                ' The GraphicsStream from FromFile is the mesh adjacency. Clean reads it and
                ' writes it back, and OptimizeInPlace uses it before it is closed.
                Me.PersonMesh = Mesh.Clean(CleanType.BackFacing, PersonMesh, materialBuffer, materialBuffer)
                ' Attribute sorting keeps each material's faces together as one subset, which
                ' DrawPeopleInZone draws one at a time by subset number.
                PersonMesh.OptimizeInPlace(MeshFlags.OptimizeCompact Or MeshFlags.OptimizeAttributeSort Or MeshFlags.OptimizeVertexCache, materialBuffer)
                materialBuffer.Close()
            End If
            ' Person box 0.25 by 1 by 0.25, centred on the origin. DXMatrix(1, 2, 1, ...) later
            ' makes it 2 high and raises it by 1, so it spans floor to 2.
            Me.BoxPersonMesh = Mesh.Box(new_device, 0.25, 1, 0.25)
            ' Unit cubes centred on the origin. Each Draw method scales one into a bar, slab or
            ' box and offsets it by half its size.
            Me.ZoneEndMesh = Mesh.Box(new_device, 1, 1, 1)
            Me.VentMesh = Mesh.Box(new_device, 1, 1, 1)
            Me.VentFlow = Mesh.Box(new_device, 1, 1, 1)
            Me.VentNPPMesh = Mesh.Box(new_device, 1, 1, 1)
            ' Cylinder with radius 1 at one end and 0 at the other, length 1 along Z. DrawFires
            ' scales it to the fire diameter and height and stands it upright.
            Me.HRRMesh = Mesh.Cylinder(new_device, 1, 0, 1, 10, 10)
            Me.StairMesh = Mesh.Box(new_device, 1, 1, 1)
            Me.LiftMesh = Mesh.Box(new_device, 1, 1, 1)
            Me.RampMesh = Mesh.Box(new_device, 1, 1, 1)
            ' Door box 2.1 high. DrawExits centres it 1.05 above the floor, so its base rests on
            ' the floor.
            Me.ExitMesh = Mesh.Box(new_device, 1, 2.1, 1)
            Me.Axis = Mesh.Box(new_device, 1, 1, 1)
            Me.ExitWayPoint = Mesh.Box(new_device, 1, 1, 1)

            ' Palette: index 0 is blue at alpha 100, 1 and 2 are opaque red, 11 is opaque black,
            ' and the rest are at alpha 200. With the blending set in Render, the lower alphas let
            ' geometry behind show through.
            For i = 0 To 11
                Select Case i
                    Case 0 : Me.Colors_(i) = Color.FromArgb(100, Color.Blue)
                    Case 1 : Me.Colors_(i) = Color.FromArgb(255, Color.Red)
                    Case 2 : Me.Colors_(i) = Color.FromArgb(255, Color.Red)
                    Case 3 : Me.Colors_(i) = Color.FromArgb(200, Color.Black)
                    Case 4 : Me.Colors_(i) = Color.FromArgb(200, Color.DarkSlateBlue)
                    Case 5 : Me.Colors_(i) = Color.FromArgb(200, Color.Green)
                    Case 6 : Me.Colors_(i) = Color.FromArgb(200, Color.Green)
                    Case 7 : Me.Colors_(i) = Color.FromArgb(200, Color.SlateBlue)
                    Case 8 : Me.Colors_(i) = Color.FromArgb(200, Color.OliveDrab)
                    Case 9 : Me.Colors_(i) = Color.FromArgb(200, Color.Orange)
                    Case 10 : Me.Colors_(i) = Color.FromArgb(200, Color.Blue)
                    Case 11 : Me.Colors_(i) = Color.Black
                End Select
                Me.Materials_(i).Ambient = Me.Colors_(i)
                Me.Materials_(i).Diffuse = Me.Colors_(i)
            Next

            ' Read only while meshTextures is Nothing and a person mesh was loaded. When
            ' MeshMaterials stays Nothing, PersonMaterials keeps whatever it held.
            If meshTextures Is Nothing And MeshMaterials IsNot Nothing Then
                ' Store the material for the mesh
                ReDim Me.PersonMaterials(MeshMaterials.Length) ' Extra for non textured pictures
                For i = 0 To MeshMaterials.Length - 1
                    ' Copy the material
                    Me.PersonMaterials(i) = MeshMaterials(i).Material3D
                    ' Set ambient color for material, D3D doesn't do this for us like 
                    ' D3DX does
                    Me.PersonMaterials(i).Ambient = Me.PersonMaterials(i).Diffuse
                Next
            End If

            ' Single-colour materials: ambient equals diffuse, so the surface shows one colour.
            Me.RampMaterial.Ambient = RampColor
            Me.RampMaterial.Diffuse = RampColor

            Me.StairMaterial.Ambient = StairColor
            Me.StairMaterial.Diffuse = StairColor

            Me.LiftMaterial.Ambient = LiftColor
            Me.LiftMaterial.Diffuse = LiftColor

            Me.zoneEndMaterial.Ambient = ZoneEndColor
            Me.zoneEndMaterial.Diffuse = ZoneEndColor

            ' Fits LookAt and OffsetCamera to the current zones. This message appears only when
            ' LookAt_Set caught an exception.
            If LookAt_Set() = False Then
                MessageBox.Show("Could not initialize Direct3D.")
                Exit Sub
            End If

            If materialBuffer IsNot Nothing Then materialBuffer.Dispose()
            materialBuffer = Nothing
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Computes the bounding box of the zones in view, then derives the centring offsets and the
    ''' camera distance from it. Returns True without changes when no results are loaded, and False
    ''' if anything throws.
    ''' </summary>
    Public Function LookAt_Set() As Boolean
        Try
            Dim TargetZoneName As String
            Dim i As Integer

            If TTAMdata_Result Is Nothing Then Return True

            ' Start values far apart, so that the first matching zone within that range replaces
            ' both ends. With no matching zone, min stays 1000000 and max -10000000.
            LookAt.X.min = 1000000
            LookAt.X.max = -10000000
            LookAt.Y.min = 1000000
            LookAt.Y.max = -10000000
            LookAt.Z.min = 1000000
            LookAt.Z.max = -10000000

            TargetZoneName = cmb_Zone.SelectedItem
            ' BuildingQRA always frames all zones, whatever the combo box shows.
            If ProgramType = ProgramType_.BuildingQRA Then TargetZoneName = "(all zones)"
            With TTAMdata_Result
                For i = 0 To UBound(.AllZones)
                    If (.AllZones(i).Name = TargetZoneName Or _
                        TargetZoneName = "(all zones)") _
                        And .AllZones(i).Visible = True _
                        And .AllZones(i).Type <> Zones.ZoneType.Ramp _
                        AndAlso Not .AllZones(i).isOutside Then
                        ' A zone spans Position to Position plus Length along X, plus Width along
                        ' Y and plus Height along Z. For example, a zone at X 5 with Length 10
                        ' raises X.max to at least 15.
                        If LookAt.X.max <= (.AllZones(i).Position.X + .AllZones(i).Length) Then LookAt.X.max = (.AllZones(i).Position.X + .AllZones(i).Length)
                        If LookAt.X.min >= .AllZones(i).Position.X Then LookAt.X.min = .AllZones(i).Position.X
                        If LookAt.Y.max <= (.AllZones(i).Position.Y + .AllZones(i).Width) Then LookAt.Y.max = (.AllZones(i).Position.Y + .AllZones(i).Width)
                        If LookAt.Y.min >= .AllZones(i).Position.Y Then LookAt.Y.min = .AllZones(i).Position.Y
                        If LookAt.Z.max <= (.AllZones(i).Position.Z + .AllZones(i).Height) Then LookAt.Z.max = (.AllZones(i).Position.Z + .AllZones(i).Height)
                        If LookAt.Z.min >= .AllZones(i).Position.Z Then LookAt.Z.min = .AllZones(i).Position.Z
                    End If
                Next
            End With

            ' The grid extent always includes the origin. A scene from X 5 to 15 gives AxisLimit.X
            ' 0 to 15, while LookAt keeps 5 to 15.
            AxisLimit.X.max = Math.Max(LookAt.X.max, 0)
            AxisLimit.Y.max = Math.Max(LookAt.Y.max, 0)
            AxisLimit.Z.max = Math.Max(LookAt.Z.max, 0)
            AxisLimit.X.min = Math.Min(LookAt.X.min, 0)
            AxisLimit.Y.min = Math.Min(LookAt.Y.min, 0)
            AxisLimit.Z.min = Math.Min(LookAt.Z.min, 0)
            ' Mid is minus the centre: AxisLimit.X 0 to 15 gives Mid -7.5.
            AxisLimit.X.Mid = -(AxisLimit.X.min + (AxisLimit.X.max - AxisLimit.X.min) / 2)
            AxisLimit.Y.Mid = -(AxisLimit.Y.min + (AxisLimit.Y.max - AxisLimit.Y.min) / 2)
            AxisLimit.Z.Mid = -(AxisLimit.Z.min + (AxisLimit.Z.max - AxisLimit.Z.min) / 2)

            ' LookAt X 5 to 15 gives Mid -10. The world matrices add this, moving the scene centre
            ' to the origin, where the camera looks.
            LookAt.X.Mid = -(LookAt.X.min + (LookAt.X.max - LookAt.X.min) / 2.0)
            LookAt.Y.Mid = -(LookAt.Y.min + (LookAt.Y.max - LookAt.Y.min) / 2.0)
            LookAt.Z.Mid = -(LookAt.Z.min + (LookAt.Z.max - LookAt.Z.min) / 2.0)

            ' Largest side of the box: 10 for a box of 10 by 4 by 3.
            OffsetCamera = Math.Max((LookAt.X.max - LookAt.X.min), Math.Max(LookAt.Y.max - LookAt.Y.min, LookAt.Z.max - LookAt.Z.min))

            ' Negated, so SetupMatrices turns it back into a positive distance. A largest side of
            ' 10 gives -10, and ZoomZ 0 then puts the camera at Z -10, looking along +Z at the
            ' origin.
            OffsetCamera = OffsetCamera * (1.0# * -1)

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Called by Render each frame, after LookAt_Set has fixed OffsetCamera and before any world
    ''' matrix is set.
    ''' </summary>
    Public Sub SetupMatrices()

        With Device.Transform
            ' Camera Z is -OffsetCamera * (ZoomZ - 1). With OffsetCamera -10, ZoomZ 0 gives -10
            ' and ZoomZ 0.5 gives -5, so raising ZoomZ moves the camera closer.
            Dim camPos = New Vector3(0, 0, -OffsetCamera * (ZoomZ - 1.0#))
            Dim camTarget = New Vector3(0, 0, 0)
            Dim camUpVector = New Vector3(0, 1, 0) 'Camera orientation (Y is up and down)
            .View = Matrix.LookAtLH(camPos, camTarget, camUpVector)

            ' set the projection transform...
            Dim Offset As Single
            ' Offset equals the camera's distance: 10 in the example above. The near plane is
            ' Offset * ClippingDist * 2, so ClippingDist 0.1 gives 2, and at 0.5 the near plane
            ' reaches the scene centre, cutting away the nearer half. The far plane stays at 1500.
            Offset = OffsetCamera * (ZoomZ - 1.0#)
            .Projection = Matrix.PerspectiveFovLH(System.Math.PI / 4, _
                Me.pic_DirectX.Width / Me.pic_DirectX.Height, Offset * ClippingDist * 2, 1500.0F)

        End With

    End Sub
    ''' <summary>
    ''' Draws one frame at time step Time, or at the trk_Time position when Time is -1. While a
    ''' movie runs, only calls that pass an explicit Time draw.
    ''' </summary>
    Public Sub Render(ByVal SelectedName As String, Optional ByVal Time As Integer = -1)
        ' Static, so only the first rendering failure shows a message box and later ones are
        ' silent.
        Static ErrorShown As Boolean

        If My.Application.MovieRunning And Time = -1 Then Exit Sub
        ' A call made while a frame is between BeginScene and EndScene returns here without
        ' drawing.
        If Rendering Then Exit Sub
        If Device Is Nothing Then Exit Sub
        If Pause Then Exit Sub
        If SelectedCase Is Nothing Then Exit Sub
        If TTAMdata_Result Is Nothing Then Exit Sub

        Dim t As Integer
        Try
            ' Culling off, so single-sided meshes such as the floor polygon stay visible from
            ' either side.
            Device.RenderState.CullMode = Cull.None
            Device.RenderState.FillMode = FillMode.Solid
            ' Clearing depth to 1.0, the far plane, lets each new frame's surfaces pass the depth
            ' test.
            Device.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.FromArgb(Options.General.BackColor), 1.0F, 0)
            Device.BeginScene()
            Rendering = True
            SetupMatrices()
            ' Source-alpha blending, so the alpha of each material colour sets how translucent its
            ' surface is.
            Device.RenderState.AlphaBlendEnable = True
            Device.RenderState.SourceBlend = Blend.SourceAlpha
            Device.RenderState.DestinationBlend = Blend.InvSourceAlpha
            SetupLights()

            If Time > -1 Then
                t = Time
            Else
                t = trk_Time.Value
            End If
            ' A step beyond AnalysisTime / TimeStepSmk falls back to 0. For example, with 600 and
            ' a step of 10, t 60 draws and t 61 draws step 0.
            If t > Options.Analysis.AnalysisTime / Options.Analysis.TimeStepSmk Then t = 0

            ' The axis grid is drawn once per frame, before the zone loop and independent of the
            ' selection.
            DrawAxis()
            For Each Zone_ In TTAMdata_Result.AllZones
                ' Outside and hidden zones get no Draw calls of their own, even when selected by
                ' name.
                If (Zone_.Name = SelectedName Or SelectedName = "(all zones)") AndAlso (Not Zone_.isOutside And Zone_.Visible) Then
                    DrawImages(Zone_)
                    ' HideZones removes only outlines, floors and walls. Stairs, people, smoke and
                    ' the rest still appear.
                    If Not Options.General.HideZones Then
                        DrawZone(Zone_)
                        DrawWalls(Zone_)
                    End If
                    DrawStairs(Zone_)
                    DrawLiftCar(Zone_, t)
                    DrawRamps(Zone_)
                    DrawSmoke(Zone_, t)
                    DrawVents(Zone_, t)
                    DrawExits(Zone_, t)
                    DrawFires(Zone_, t)
                    DrawPeopleInZone(Zone_, t)
                    DrawExitZoneMesh(Zone_, t)
                    DrawZoneCellMesh(Zone_, t)
                End If
            Next
            ' Text is drawn last within the scene, so no mesh drawn in this frame covers it.
            DrawText(t)
            Device.EndScene()
            Rendering = False
            Device.Present()

            ' When a movie form is open with a camera row selected, each frame copies the current
            ' camera values into its text boxes.
            If My.Application.Movie IsNot Nothing Then
                With My.Application.Movie
                    If .data_Camera.CurrentRow IsNot Nothing Then
                        .txt_Rotate_X.Text = Format(SpinX, "0.00")
                        .txt_Rotate_Y.Text = Format(SpinY, "0.00")
                        .txt_Zoom.Text = Format(ZoomZ, "0.00")
                        .txt_UpDown.Text = Format(UpDown, "0.00")
                        .txt_LeftRight.Text = Format(LeftRight, "0.00")
                    End If
                End With
            End If
        Catch ex As Exception
            If Not ErrorShown Then
                MsgBox("Error rendering scene. Error message: " & ex.Message, MsgBoxStyle.Exclamation)
                ErrorShown = True
            End If
            ' Closes the scene and presents whatever was drawn, so the device is not left inside
            ' BeginScene. Failures here are ignored.
            Try
                Device.EndScene()
                Device.Present()
            Catch ex2 As Exception
            End Try
            Rendering = False
        End Try
        Rendering = False
    End Sub
    ''' <summary>
    ''' World matrix used by DrawAxis, DrawPeopleInZone and the exit labels. It applies object
    ''' scale, the Centre offset, object rotation about X, Y and Z, and placement at Location, then
    ''' the shared scene steps. In Direct3D's row-vector order each Multiply applies its right
    ''' operand after everything before it. Location is in Direct3D axes, so callers pass model Z
    ''' second.
    ''' </summary>
    Private Function DXMatrix(ByVal Scale_X As Single, ByVal Scale_Y As Single, ByVal Scale_Z As Single, ByVal Spin_X As Single, ByVal Spin_Y As Single, ByVal Spin_Z As Single, ByVal Centre_X As Single, ByVal Centre_Y As Single, ByVal Centre_Z As Single, ByVal Location_X As Single, ByVal Location_Y As Single, ByVal Location_Z As Single) As Matrix
        Dim Result As Matrix = New Matrix()
        Result = Matrix.Scaling(Scale_X, Scale_Y, Scale_Z)
        Result = Matrix.Multiply(Result, Matrix.Translation(Centre_X, Centre_Y, Centre_Z))
        Result = Matrix.Multiply(Result, Matrix.RotationX(Spin_X))
        Result = Matrix.Multiply(Result, Matrix.RotationY(Spin_Y))
        Result = Matrix.Multiply(Result, Matrix.RotationZ(Spin_Z))
        Result = Matrix.Multiply(Result, Matrix.Translation(Location_X, Location_Y, Location_Z))
        ' LookAt.Z.Mid goes in the Y slot and LookAt.Y.Mid in the Z slot, matching the swap of
        ' model height to Direct3D Y.
        Result = Matrix.Multiply(Result, Matrix.Translation(LookAt.X.Mid, LookAt.Z.Mid, LookAt.Y.Mid))
        ' The scene turns after centring, so the model rotates about its own centre rather than
        ' the world origin.
        Result = Matrix.Multiply(Result, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
        ' Pan is scaled by the scene centre. With a centre at X 10, Mid is -10, so LeftRight 1
        ' shifts the view by -10 and LeftRight 0.5 by -5.
        Result = Matrix.Multiply(Result, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
        Return Result
    End Function
    Private Sub SetupLights()
    End Sub
    ''' <summary>
    ''' Draws a grid of thin bars on up to three planes, one for each GridAxis entry that is
    ''' switched on, spaced AxisGridSize apart across AxisLimit. Bars at coordinates of 0 or more
    ''' are black (Materials_ 11) and negative ones red (Materials_ 2).
    ''' </summary>
    Private Sub DrawAxis()
        Dim AxisGridSpace As Single
        Dim AxisLength(2) As Single
        Dim Locations(2) As Single
        Dim i As Integer
        Dim LoopLocation As Single

        AxisGridSpace = Options.General.AxisGridSize
        Locations(0) = Options.General.GridAxis(0).Location
        Locations(1) = Options.General.GridAxis(1).Location
        Locations(2) = Options.General.GridAxis(2).Location

        ' Each bar spans the whole grid extent along its axis.
        AxisLength(0) = AxisLimit.X.max - AxisLimit.X.min
        AxisLength(1) = AxisLimit.Y.max - AxisLimit.Y.min
        AxisLength(2) = AxisLimit.Z.max - AxisLimit.Z.min

        If Options.General.AllAxisOnOff = False Then Exit Sub

        For i = 0 To 2
            Select Case i
                Case 0
                    If Options.General.GridAxis(0).AxisOnOff = False Then Exit Select
                    ' Case 0 is a horizontal plane at height Locations(0): bars along model Y at
                    ' each X step, then bars along X at each Y step.
                    For LoopLocation = AxisLimit.X.min To Math.Max(AxisLimit.X.max, 0) Step AxisGridSpace
                        ' -AxisLimit.Y.Mid is the centre of the Y range, so a bar AxisLength(1)
                        ' long centred there covers min to max. For example, with Y 0 to 15, the
                        ' bar is 15 long and centred at 7.5.
                        Device.Transform.World = DXMatrix(0.1, 0.1, AxisLength(1), 0, 0, 0, 0, 0, 0, LoopLocation, Locations(i), -AxisLimit.Y.Mid)
                        If LoopLocation >= 0 Then
                            Device.Material = Me.Materials_(11)
                        Else
                            Device.Material = Me.Materials_(2)
                        End If
                        Axis.DrawSubset(0)
                    Next
                    For LoopLocation = AxisLimit.Y.min To Math.Max(AxisLimit.Y.max, 0) Step AxisGridSpace
                        Device.Transform.World = DXMatrix(AxisLength(0), 0.1, 0.1, 0, 0, 0, 0, 0, 0, -AxisLimit.X.Mid, Locations(i), LoopLocation)
                        If LoopLocation >= 0 Then
                            Device.Material = Me.Materials_(11)
                        Else
                            Device.Material = Me.Materials_(2)
                        End If
                        Axis.DrawSubset(0)
                    Next
                ' Case 1 is an upright plane at X = Locations(1): vertical bars at each Y step,
                ' then bars along Y at each height step.
                Case 1
                    If Options.General.GridAxis(1).AxisOnOff = False Then Exit Select
                    For LoopLocation = AxisLimit.Y.min To Math.Max(AxisLimit.Y.max, 0) Step AxisGridSpace
                        Device.Transform.World = DXMatrix(0.1, AxisLength(2), 0.1, 0, 0, 0, 0, 0, 0, Locations(i), -AxisLimit.Z.Mid, LoopLocation)
                        If LoopLocation >= 0 Then
                            Device.Material = Me.Materials_(11)
                        Else
                            Device.Material = Me.Materials_(2)
                        End If
                        Axis.DrawSubset(0)
                    Next
                    For LoopLocation = AxisLimit.Z.min To Math.Max(AxisLimit.Z.max, 0) Step AxisGridSpace
                        Device.Transform.World = DXMatrix(0.1, 0.1, AxisLength(1), 0, 0, 0, 0, 0, 0, Locations(i), LoopLocation, -AxisLimit.Y.Mid)
                        If LoopLocation >= 0 Then
                            Device.Material = Me.Materials_(11)
                        Else
                            Device.Material = Me.Materials_(2)
                        End If
                        Axis.DrawSubset(0)
                    Next
                ' Case 2 is an upright plane at model Y = Locations(2): bars along X at each
                ' height step, then vertical bars at each X step.
                Case 2
                    If Options.General.GridAxis(2).AxisOnOff = False Then Exit Select
                    For LoopLocation = AxisLimit.Z.min To Math.Max(AxisLimit.Z.max, 0) Step AxisGridSpace
                        Device.Transform.World = DXMatrix(AxisLength(0), 0.1, 0.1, 0, 0, 0, 0, 0, 0, -AxisLimit.X.Mid, LoopLocation, Locations(i))
                        If LoopLocation >= 0 Then
                            Device.Material = Me.Materials_(11)
                        Else
                            Device.Material = Me.Materials_(2)
                        End If
                        Axis.DrawSubset(0)
                    Next
                    MatrixScale = Matrix.Scaling(0.1, AxisLength(2), 0.1)
                    For LoopLocation = AxisLimit.X.min To Math.Max(AxisLimit.X.max, 0) Step AxisGridSpace
                        Device.Transform.World = DXMatrix(0.1, AxisLength(2), 0.1, 0, 0, 0, 0, 0, 0, LoopLocation, -AxisLimit.Z.Mid, Locations(i))
                        If LoopLocation >= 0 Then
                            Device.Material = Me.Materials_(11)
                        Else
                            Device.Material = Me.Materials_(2)
                        End If
                        Axis.DrawSubset(0)
                    Next
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Draws each person in the zone at step t, coloured by hazard and exit choice, and nothing
    ''' when the application type is TSAM. The detailed mesh is used only while the total population
    ''' is within the limit; otherwise each person is a box.
    ''' </summary>
    Private Sub DrawPeopleInZone(ByVal Zone As Zones, ByVal t As Integer)
        If My.Application.Type = AppType.TSAM Then Exit Sub
        If TotalPeopleToDraw <= Options.Egress.txtMaxPopulation Then
            DrawPeople = True
        Else
            DrawPeople = False
        End If

        Dim Offset As Single

        ' While people are drawn, the near plane uses ClippingDist 0.1 whatever trk_Clipper says.
        ' The slider value is restored at the end of the method.
        ClippingDist = 0.1
        Offset = OffsetCamera * (ZoomZ - 1.0#)
        Device.Transform.Projection = Matrix.PerspectiveFovLH(System.Math.PI / 4, _
             Me.pic_DirectX.Width / Me.pic_DirectX.Height, Offset * ClippingDist * 2, 1500.0F)

        Dim count As Integer = -1
        Dim m As Material
        Dim Colour As Color

        With Zone
            If .Pop_t IsNot Nothing Then
                ' People come from Pop_t(t), and each person's position and hazards come from
                ' their own t(t) entry.
                For Each Person_ In .Pop_t(t)
                    count += 1

                    If DrawPeople Then

                        ' Person.x is scaled by 0.01, with height scaled further by Height / 1.8,
                        ' so a Height of 0.9 gives Y scale 0.005. It is offset by (-0.3, 0,
                        ' -0.15), turned about the vertical by Direction - pi/2, and placed at the
                        ' person's position with model Z as height.
                        Device.Transform.World = DXMatrix(0.01, 0.01 * (Person_.General.Height / 1.8), 0.01, 0, Person_.t(t).Direction - Math.PI / 2, 0, -0.3, 0, -0.15, Person_.t(t).Position.X, Person_.t(t).Position.Z, Person_.t(t).Position.Y)
                        Dim Red As Integer
                        ' CO_FED 0 gives red 0, and 1 or more gives 255. For example, 0.4 gives
                        ' 102, which shifts the top from green towards red below.
                        Red = Math.Min(255.0F, Person_.t(t).Hazard.CO_FED * 255)
                        If Red < 0 Then Red = 0
                        Dim Green As Integer
                        ' Green rises with radiation as a share of MaxRadiationFlux: half the
                        ' limit gives 128, from 127.5 rounded to even.
                        Green = Math.Min(255.0F, ((Person_.t(t).Hazard.Rad / Options.Tenability.MaxRadiationFlux) * 255))
                        If Green < 0 Then Green = 0

                        ' One pass per material slot. The slot number is also the mesh subset
                        ' drawn, and some slots get computed colours in place of the file's
                        ' material.
                        For ActicleNumber As Integer = 0 To UBound(Me.PersonMaterials)

                            Device.RenderState.FillMode = FillMode.Solid

                            Select Case ActicleNumber
                                ' Face: blue with no radiation, shifting to red as radiation
                                ' rises, and black once it reaches MaxRadiationFlux.
                                Case 1 'Face
                                    Colour = Color.FromArgb(Green, 0, 255 - Green)
                                    If Person_.t(t).Hazard.Rad >= Options.Tenability.MaxRadiationFlux Then Colour = Color.Black

                                    m.Ambient = Colour
                                    m.Diffuse = Colour
                                    Device.Material = m

                                Case 6 'Shoes
                                    m.Ambient = Color.Peru
                                    m.Diffuse = Color.Peru
                                    Device.Material = m

                                ' Top: green with no CO, turning red as CO_FED nears 1. The later
                                ' checks override in order, so the last one that holds wins:
                                ' incapacitated or FED at FED_max gives cyan, and FED at FED_max *
                                ' FED_Lethal gives black. A person with an allocation type above 0
                                ' who has no CO dose and is not incapacitated shows the colour of
                                ' that type.
                                Case 4 'Top
                                    Colour = Color.FromArgb(Red, 255 - Red, 0)

                                    If Person_.t(t).Incapcitated Then
                                        Colour = Color.Cyan
                                    End If

                                    If Person_.t(t).Hazard.CO_FED >= Person_.Tenability.FED_max Then
                                        Colour = Color.Cyan
                                    End If

                                    If Person_.t(t).Hazard.CO_FED >= (Person_.Tenability.FED_max * Options.Tenability.FED_Lethal) Then
                                        Colour = Color.Black
                                    End If

                                    If Person_.t(t).ExitTowardsType > 0 And Person_.t(t).Incapcitated = False And Person_.t(t).Hazard.CO_FED = 0 Then

                                        Select Case Person_.t(t).ExitTowardsType
                                            Case Exits.AllocationType_.Uni_direction
                                                Colour = Color.Red

                                            Case Exits.AllocationType_.Bi_direction
                                                Colour = Color.Blue

                                            Case Exits.AllocationType_.MonteCarlo
                                                Colour = Color.Green

                                            Case Exits.AllocationType_.UserDefinedReRoute
                                                Colour = Color.Indigo

                                            Case Exits.AllocationType_.BFE
                                                Colour = Color.Violet

                                            Case Exits.AllocationType_.UserDefined
                                                Colour = Color.Orange

                                            Case Exits.AllocationType_.NearestExitRnd
                                                Colour = Color.PowderBlue

                                            Case Exits.AllocationType_.NearestExistAll
                                                Colour = Color.Maroon

                                            Case Exits.AllocationType_.NoAllocation
                                                Colour = Color.RosyBrown

                                            Case Exits.AllocationType_.UniDirection_Uniform
                                                Colour = Color.BlueViolet

                                            Case Exits.AllocationType_.OriginalBFE
                                                Colour = Color.GreenYellow

                                            Case Exits.AllocationType_.UniDirection_PermitTeamA
                                                Colour = Color.Ivory

                                            Case Exits.AllocationType_.UniDirection_PermitTeamB
                                                Colour = Color.YellowGreen

                                            Case Exits.AllocationType_.AllocationClass
                                                Colour = Color.Purple

                                            Case Exits.AllocationType_.KingsCross
                                                Colour = Color.MediumAquamarine

                                            Case Exits.AllocationType_.STM
                                                Colour = Color.Moccasin

                                        End Select
                                    End If

                                    m.Ambient = Colour
                                    m.Diffuse = Colour
                                    Device.Material = m

                                ' Body: for TrouserColour between 0 and 1, below 1/3 gives red 150
                                ' with green and blue rising to about 67, and above 2/3 gives grey
                                ' from black to about 85. Otherwise the colour is blue 200 with
                                ' red and green rising to about 67. For example, 0.5 gives (33,
                                ' 33, 200).
                                Case 3  'Body
                                    If Person_.General.TrouserColour < 0.33333334F Then
                                        pR = 150.0F
                                        pG = 200.0F * Person_.General.TrouserColour
                                        pB = 200.0F * Person_.General.TrouserColour
                                    ElseIf Person_.General.TrouserColour > 0.6666667F Then
                                        pR = 255.0F * (Person_.General.TrouserColour - 0.6666666666666666)
                                        pG = 255.0F * (Person_.General.TrouserColour - 0.6666666666666666)
                                        pB = 255.0F * (Person_.General.TrouserColour - 0.6666666666666666)
                                    Else
                                        pR = 200.0F * (Person_.General.TrouserColour - 0.3333333333333333)
                                        pG = 200.0F * (Person_.General.TrouserColour - 0.3333333333333333)
                                        pB = 200.0F
                                    End If
                                    Colour = Color.FromArgb(CInt(pR), CInt(pG), CInt(pB))

                                    m.Ambient = Colour
                                    m.Diffuse = Colour

                                    Device.Material = m

                                ' Other slots keep the material read from Person.x.
                                Case Else
                                    Device.Material = Me.PersonMaterials(ActicleNumber)

                            End Select

                            If ActicleNumber <> 8 Then
                                PersonMesh.DrawSubset(ActicleNumber)
                            End If

                        Next

                    Else
                        ' Box mode: the 0.25 by 1 by 0.25 box becomes 2 high and is raised by 1 so
                        ' it stands on the floor, without turning for direction.
                        Device.Transform.World = DXMatrix(1, 2, 1, 0, 0, 0, 0, 0, 0, Person_.t(t).Position.X, Person_.t(t).Position.Z + 1, Person_.t(t).Position.Y)

                        Dim Red As Integer

                        Red = Math.Min(255.0F, Person_.t(t).Hazard.CO_FED * 255)
                        If Red < 0 Then Red = 0
                        Colour = Color.FromArgb(Red, 255 - Red, 0)

                        ' Box people show only CO: green to red with CO_FED, and black at 1 or
                        ' more. Radiation and allocation do not show.
                        If Person_.t(t).Hazard.CO_FED >= 1 Then Colour = Color.Black

                        m.Ambient = Colour
                        m.Diffuse = Colour
                        Device.Material = m
                        For ActicleNumber As Integer = 0 To BoxPersonMesh.GetAttributeTable.Length
                            BoxPersonMesh.DrawSubset(ActicleNumber)
                        Next
                    End If

                Next
            End If
        End With
        ' Restores the slider's near plane: value 50 of a maximum of 100 gives ClippingDist 0.5.
        ClippingDist = trk_Clipper.Value / trk_Clipper.Maximum
        Offset = OffsetCamera * (ZoomZ - 1.0#)
        Device.Transform.Projection = Matrix.PerspectiveFovLH(System.Math.PI / 4, _
             Me.pic_DirectX.Width / Me.pic_DirectX.Height, Offset * ClippingDist * 2, 1500.0F)

    End Sub
    ''' <summary>
    ''' Draws each exit in the zone other than stairs as a thin door slab, and nothing when the
    ''' application type is TSAM. With RenderExitData on, it adds floating text with density, flow
    ''' and allocation, plus wireframe boxes over the near-exit cells whose height is the cell
    ''' density. Vertical exits put their text halfway along model Y, others halfway along X.
    ''' </summary>
    Private Sub DrawExits(ByVal Zone As Zones, ByVal t As Integer)
        If My.Application.Type = AppType.TSAM Then Exit Sub
        Dim ColourValue As Color = Color.FromArgb(200, Color.Lime)
        Dim Str As String
        Dim FontSize As Integer = 100
        Dim m As Material
        Dim ExitCell_ As ZoneCell
        With Zone
            For Each Ex_ In .MyExits
                If Ex_ IsNot Nothing Then
                    With Ex_
                        If .ExitType <> Exits.Type.Stair Then
                            If .Vertical = True Then
                                If Options.General.RenderExitData Then
                                    Str = .Name & " : Density " & Format(.t(t).Density, "#.##") & "p/m2 : FlowRateSought " & Format(.t(t).Flowrate, "#.##") & "p/m/s: FlowRateActual " & Format(.t(t).FlowrateActual, "#.##") & "p(in time step)"
                                    ' Each label is a new 3D text mesh built from ExitFont, drawn
                                    ' and disposed at once, so every label costs a mesh build per
                                    ' frame.
                                    ExitInfo = Mesh.TextFromFont(Device, ExitFont, Str, FontSize, 0.1)
                                    ' The centre offset of -Str.Length * 0.4 / 2 shifts the text
                                    ' by 0.2 per character: a 50-character label moves 10 units.
                                    Device.Transform.World = DXMatrix(1, 1, 1, 0, 0, 0, -Str.Length * 0.4 / 2, 0, 0, .Position.x, .Position.z + 4.5, .Position.y + .Width / 2)
                                    Device.Material = Materials_(11)
                                    ExitInfo.DrawSubset(0)
                                    ExitInfo.Dispose()

                                    Str = .AllocationType
                                    ExitInfo = Mesh.TextFromFont(Device, ExitFont, Str, FontSize, 0.1)
                                    Device.Transform.World = DXMatrix(1, 1, 1, 0, 0, 0, 0, 0, 0, .Position.x, .Position.z + 2.5, .Position.y + .Width / 2)
                                    ' The allocation text is red (Materials_ 2) when the exit is
                                    ' off at step t, and blue (Materials_ 10) otherwise.
                                    If .t(t).Off_t Then
                                        Device.Material = Materials_(2)
                                    Else
                                        Device.Material = Materials_(10)
                                    End If
                                    ExitInfo.DrawSubset(0)
                                    ExitInfo.Dispose()

                                    ' A third line, 1 unit above the allocation, names the exit to
                                    ' allocate to, in red, only when one is set.
                                    If .ExitToAllocate <> "" Then
                                        Str = .ExitToAllocate
                                        ExitInfo = Mesh.TextFromFont(Device, ExitFont, Str, FontSize, 0.1)
                                        Device.Transform.World = DXMatrix(1, 1, 1, 0, 0, 0, 0, 0, 0, .Position.x, .Position.z + 3.5, .Position.y + .Width / 2)
                                        Device.Material = Materials_(2)
                                        ExitInfo.DrawSubset(0)
                                        ExitInfo.Dispose()
                                    End If

                                    ' Each near-exit cell becomes a 1 by 1 wireframe box, Density
                                    ' tall, standing on the floor of the cell's parent zone at the
                                    ' cell's X and Y.
                                    For Each ExitCell_ In .Waypoint.NearExitCells
                                        WorldMatix = Matrix.Scaling(1, ExitCell_.Density, 1)
                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(ExitCell_.ParentZone.Position.X + LookAt.X.Mid, ((ExitCell_.Density * 0.5) + ExitCell_.ParentZone.Position.Z + LookAt.Z.Mid), LookAt.Y.Mid + ExitCell_.ParentZone.Position.Y))
                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(ExitCell_.X, 0, ExitCell_.Y))
                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                                        Device.Transform.World = WorldMatix
                                        ' Fill mode returns to solid after each box, so later
                                        ' meshes draw filled.
                                        Device.RenderState.FillMode = FillMode.WireFrame
                                        Me.ExitWayPoint.DrawSubset(0)
                                        Device.RenderState.FillMode = FillMode.Solid

                                    Next
                                End If
                                ' Door slab 0.2 thick and Width long, keeping the mesh's 2.1
                                ' height. It is shifted by half its width so it starts at
                                ' Position, turned by Orintation, and raised 1.05 so its base
                                ' meets the floor.
                                WorldMatix = Matrix.Scaling(0.2, 1, .Width)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(0, 0, .Width / 2))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationY(.Orintation))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.x + LookAt.X.Mid, .Position.z + LookAt.Z.Mid + 1.05, .Position.y + LookAt.Y.Mid))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                            Else
                                ' The same labels for exits along X. Here the first line has no
                                ' actual flow and is blue instead of black.
                                If Options.General.RenderExitData Then
                                    Str = .Name & " : Density " & Format(.t(t).Density, "#.##") & "p/m2 : Flowrate " & Format(.t(t).Flowrate, "#.##") & "p/m/s"
                                    ExitInfo = Mesh.TextFromFont(Device, ExitFont, Str, FontSize, 0.1)
                                    Device.Transform.World = DXMatrix(1, 1, 1, 0, 0, 0, -Str.Length * 0.4 / 2, 0, 0, .Position.x + .Width / 2, .Position.z + 4.5, .Position.y)
                                    Device.Material = Materials_(10)
                                    ExitInfo.DrawSubset(0)
                                    ExitInfo.Dispose()

                                    Str = .AllocationType
                                    ExitInfo = Mesh.TextFromFont(Device, ExitFont, Str, FontSize, 0.1)
                                    Device.Transform.World = DXMatrix(1, 1, 1, 0, 0, 0, 0, 0, 0, .Position.x + .Width / 2, .Position.z + 2.5, .Position.y)
                                    If .t(t).Off_t Then
                                        Device.Material = Materials_(2)
                                    Else
                                        Device.Material = Materials_(10)
                                    End If

                                    ExitInfo.DrawSubset(0)
                                    ExitInfo.Dispose()

                                    If .ExitToAllocate <> "" Then
                                        Str = .ExitToAllocate
                                        ExitInfo = Mesh.TextFromFont(Device, ExitFont, Str, FontSize, 0.1)
                                        Device.Transform.World = DXMatrix(1, 1, 1, 0, 0, 0, 0, 0, 0, .Position.x + .Width / 2, .Position.z + 3.5, .Position.y)
                                        Device.Material = Materials_(2)
                                        ExitInfo.DrawSubset(0)
                                        ExitInfo.Dispose()
                                    End If

                                    For Each ExitCell_ In .Waypoint.NearExitCells
                                        WorldMatix = Matrix.Scaling(1, ExitCell_.Density, 1)
                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(ExitCell_.ParentZone.Position.X + LookAt.X.Mid, ((ExitCell_.Density * 0.5) + ExitCell_.ParentZone.Position.Z + LookAt.Z.Mid), LookAt.Y.Mid + ExitCell_.ParentZone.Position.Y))
                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(ExitCell_.X, 0, ExitCell_.Y))
                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                                        Device.Transform.World = WorldMatix
                                        Device.RenderState.FillMode = FillMode.WireFrame
                                        Me.ExitWayPoint.DrawSubset(0)
                                        Device.RenderState.FillMode = FillMode.Solid
                                    Next

                                End If
                                WorldMatix = Matrix.Scaling(0.2, 1, .Width)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(0, 0, .Width / 2))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationY(.Orintation))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.x + LookAt.X.Mid, .Position.z + LookAt.Z.Mid + 1.05, .Position.y + LookAt.Y.Mid))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                            End If
                            ' Off exits are red, and open ones lime at alpha 200.
                            Device.Transform.World = WorldMatix
                            If .t(t).Off_t Then
                                Device.Material = Materials_(2)
                            Else
                                m.Ambient = ColourValue
                                m.Diffuse = ColourValue
                                Device.Material = m
                            End If

                            Me.ExitMesh.DrawSubset(0)
                        End If
                    End With
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Draws each wall polyline of the zone as thin slabs, one per pair of consecutive points. Lift
    ''' cars, ramps and zones without WallCoordinates get none.
    ''' </summary>
    Private Sub DrawWalls(ByVal aZone As Zones)
        If aZone.LiftCar Or aZone.Type = Zones.ZoneType.Ramp Then Exit Sub
        If aZone.MyArea.WallCoordinates Is Nothing Then Exit Sub
        Dim LengthOfWall As Single
        Dim Rotation As Single
        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single
        With aZone
            For Each WallPoint In .MyArea.WallCoordinates
                ' Count - 2 stops at the last pair, so n points give n - 1 slabs, and the last
                ' point is not joined back to the first.
                For counter = 0 To WallPoint.Count - 2
                    X1 = WallPoint(counter).X
                    Y1 = WallPoint(counter).Y
                    X2 = WallPoint(counter + 1).X
                    Y2 = WallPoint(counter + 1).Y
                    ' Distance takes X0, X1, Y0, Y1, Z0, Z1 in that order, so this is the plan
                    ' length of the segment.
                    LengthOfWall = Distance(X1, X2, Y1, Y2, 0, 0)
                    ' Slab 0.1 thick, 0.8 of the zone height tall, and the wall length along
                    ' Direct3D Z. Moving it by -Length/2 makes it run from 0 to -Length before
                    ' turning.
                    WorldMatix = Matrix.Scaling(0.1, .Height * 0.8, LengthOfWall)
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(0, 0, -LengthOfWall / 2))
                    ' Atan2(X1 - X2, Y1 - Y2) turns the far end (0, 0, -Length) onto (X2 - X1, Y2
                    ' - Y1). After the move to point 1 the slab spans point 1 to point 2: from (0,
                    ' 0) to (3, 4), Length is 5 and the end lands at (3, 4).
                    Rotation = System.Math.Atan2(X1 - X2, Y1 - Y2)
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationY(Rotation))
                    ' Placed at zone position plus point 1 and centred at half the zone height, so
                    ' at 0.8 of the height it runs from 0.1 to 0.9 of it.
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + X1 + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Height / 2, LookAt.Y.Mid + Y1 + .Position.Y))
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                    Device.Transform.World = WorldMatix
                    Device.Material = Materials_(8)
                    ZoneEndMesh.DrawSubset(0)
                Next
            Next
        End With
    End Sub
    ''' <summary>
    ''' Euclidean distance between (X0, Y0, Z0) and (X1, Y1, Z1), with the arguments grouped by axis
    ''' rather than by point.
    ''' </summary>
    Private Function Distance(ByVal X0 As Single, ByVal X1 As Single, ByVal Y0 As Single, ByVal Y1 As Single, ByVal Z0 As Single, ByVal Z1 As Single) As Single
        Return ((X0 - X1) ^ 2 + (Y0 - Y1) ^ 2 + (Z0 - Z1) ^ 2) ^ (1 / 2)

    End Function
    ''' <summary>
    ''' Draws a zone's outline and floor: with RenderBox on, the twelve edges of its bounding box as
    ''' thin bars; then a post at each area coordinate; then the floor polygon as a temporary mesh.
    ''' Lift cars and ramps are skipped. Any exception is swallowed, leaving the zone partly drawn.
    ''' </summary>
    Private Sub DrawZone(ByVal Zone As Zones)
        Try
            With Zone
                If .LiftCar Or .Type = Zones.ZoneType.Ramp Then Exit Sub

                Me.Device.Material = Materials_(0)
                ' Per-vertex colour is off, so the floor takes the material colour.
                Device.SetRenderState(RenderStates.ColorVertex, False)
                If Options.General.RenderBox Then
                    ' Bottom edges at floor height: two along X at Y = Position.Y + Width and
                    ' Position.Y, and two along Y at X = Position.X and Position.X + Length.
                    For i = 1 To 4
                        Select Case i
                            Case 1
                                WorldMatix = Matrix.Scaling(.Length, 0.1, 0.1)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + .Length / 2 + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid, LookAt.Y.Mid + .Width / 1 + .Position.Y))
                            Case 2
                                WorldMatix = Matrix.Scaling(.Length, 0.1, 0.1)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + .Length / 2 + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid, LookAt.Y.Mid + .Position.Y))
                            Case 3
                                WorldMatix = Matrix.Scaling(0.1, 0.1, .Width)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid, LookAt.Y.Mid + .Position.Y + .Width / 2))
                            Case 4
                                WorldMatix = Matrix.Scaling(0.1, 0.1, .Width)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid + .Length, .Position.Z + LookAt.Z.Mid, LookAt.Y.Mid + .Position.Y + .Width / 2))
                        End Select
                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                        Device.Transform.World = WorldMatix
                        Me.ZoneEndMesh.DrawSubset(0)
                    Next
                    ' The same four edges, raised by Height, form the top.
                    For i = 1 To 4
                        Select Case i
                            Case 1
                                WorldMatix = Matrix.Scaling(.Length, 0.1, 0.1)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + .Length / 2 + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Height, LookAt.Y.Mid + .Width / 1 + .Position.Y))
                            Case 2
                                WorldMatix = Matrix.Scaling(.Length, 0.1, 0.1)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + .Length / 2 + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Height, LookAt.Y.Mid + .Position.Y))
                            Case 3
                                WorldMatix = Matrix.Scaling(0.1, 0.1, .Width)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Height, LookAt.Y.Mid + .Position.Y + .Width / 2))
                            Case 4
                                WorldMatix = Matrix.Scaling(0.1, 0.1, .Width)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid + .Length, .Position.Z + LookAt.Z.Mid + .Height, LookAt.Y.Mid + .Position.Y + .Width / 2))
                        End Select
                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                        Device.Transform.World = WorldMatix
                        Me.ZoneEndMesh.DrawSubset(0)
                    Next
                    ' Four upright corner posts, each Height tall and centred at half height.
                    For i = 1 To 4
                        WorldMatix = Matrix.Scaling(0.1, .Height, 0.1)
                        Select Case i
                            Case 1
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Height / 2, LookAt.Y.Mid + .Position.Y))
                            Case 2
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + .Length + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Height / 2, LookAt.Y.Mid + .Position.Y))
                            Case 3
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Height / 2, LookAt.Y.Mid + .Position.Y + .Width))
                            Case 4
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid + .Length, .Position.Z + LookAt.Z.Mid + .Height / 2, LookAt.Y.Mid + .Position.Y + .Width))
                        End Select
                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                        Device.Transform.World = WorldMatix
                        Me.ZoneEndMesh.DrawSubset(0)
                    Next
                End If

                ' Posts at the area's polygon points, shifted by OffsetOrigin into zone
                ' coordinates. Lift shafts use black (Materials_ 3), other zones red.
                For Each Coordinate_ In .MyArea.Coordinates

                    WorldMatix = Matrix.Scaling(0.1, .Height, 0.1)
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + Coordinate_.X - .MyArea.OffsetOrigin.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Height / 2, LookAt.Y.Mid + Coordinate_.Y - .MyArea.OffsetOrigin.Y + .Position.Y))
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                    Device.Transform.World = WorldMatix
                    Select Case .Type
                        Case Zones.ZoneType.LiftShaft
                            Device.Material = Materials_(3)
                        Case Else
                            Device.Material = Materials_(1)
                    End Select
                    Me.ZoneEndMesh.DrawSubset(0)
                Next

                ' Floor colour by zone type: lift shafts black, stairs dark slate blue, others
                ' translucent blue.
                Select Case .Type
                    Case Zones.ZoneType.LiftShaft
                        Device.Material = Materials_(3)
                    Case Zones.ZoneType.Stair
                        Device.Material = Materials_(4)
                    Case Else
                        Device.Material = Materials_(0)
                End Select

                ' Scaling Z by -Height and then turning a quarter about X sends a vertex (x, y, z)
                ' to Direct3D (x, Height * z, y). Plan Y becomes depth, and z is a fraction of the
                ' zone height, so z 0 lies on the floor.
                WorldMatix = Matrix.Scaling(1, 1, -.Height)
                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationX(Math.PI / 2)) 'Flat on the floor
                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid, LookAt.Y.Mid + .Position.Y))
                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                Device.Transform.World = WorldMatix

                ' Vertices are copied only when the source has more than one element (UBound above
                ' 0). Otherwise NewAreaVertics keeps what the previous call left.
                If UBound(.MyArea.VerticesNotserilised) > 0 Then
                    ReDim Me.NewAreaVertics(UBound(.MyArea.VerticesNotserilised))

                    Dim Cnt As Integer = 0
                    For Each Verts In .MyArea.VerticesNotserilised
                        Me.NewAreaVertics(Cnt).X = Verts.x
                        Me.NewAreaVertics(Cnt).Y = Verts.y
                        Me.NewAreaVertics(Cnt).Z = Verts.z
                        Cnt = Cnt + 1
                    Next
                End If

                Dim X As Mesh

                ' Triangle list: faces = index count / 3. The index count is also passed as the
                ' vertex count, so 6 indices give 2 faces and room for 6 vertices.
                X = New Mesh(.MyArea.Indices.Length / 3, .MyArea.Indices.Length, 0, VertexFormats.Position, Device)

                X.VertexBuffer.SetData(Me.NewAreaVertics, 0, LockFlags.None)
                X.IndexBuffer.SetData(.MyArea.Indices, 0, LockFlags.None)
                X.DrawSubset(0)
                ' Built and disposed within the frame, so no floor mesh outlives the draw.
                X.Dispose()
                X = Nothing
            End With
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Draws the zone's image texture flat at the zone's floor height, unlit, when the main form's
    ''' image check box is ticked. Only the height comes from the zone; plan position comes from the
    ''' coordinates in vertexImageBuffer.
    ''' </summary>
    Private Sub DrawImages(ByVal aZone As Zones)
        If My.Application.frmMain.chk_RenderImage.Checked = False Then Exit Sub
        If aZone.MyArea.ImageTexture Is Nothing Then Exit Sub
        ' Lighting is off so the picture keeps its own colours. It is turned back on at the end
        ' for the meshes drawn after it.
        Device.RenderState.Lighting = False
        WorldMatix = Matrix.Scaling(1, 1, -aZone.Height)
        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationX(System.Math.PI / 2)) 'Flat on the floor
        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid, aZone.Position.Z + LookAt.Z.Mid, LookAt.Y.Mid))
        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
        Device.Transform.World = WorldMatix
        Device.SetTexture(0, aZone.MyArea.ImageTexture)
        Device.SetStreamSource(0, aZone.MyArea.vertexImageBuffer, 0)

        ' The stream is read as PositionTextured vertices, and two triangles (six vertices) are
        ' drawn from offset 0.
        Device.VertexFormat = CustomVertex.PositionTextured.Format
        Device.DrawPrimitives(PrimitiveType.TriangleList, 0, 2)

        ' Set after the image is drawn, so these apply to later draws. BlendTextureAlpha then
        ' replaces BlendDiffuseAlpha.
        Device.TextureState.TextureState(0).AlphaArgument0 = TextureArgument.Diffuse
        Device.TextureState.TextureState(0).AlphaArgument1 = TextureArgument.Diffuse
        Device.TextureState.TextureState(0).AlphaArgument2 = TextureArgument.Diffuse
        Device.TextureState.TextureState(0).AlphaOperation = TextureOperation.BlendDiffuseAlpha

        Device.TextureState.TextureState(0).AlphaOperation = TextureOperation.BlendTextureAlpha
        Device.RenderState.Lighting = True
    End Sub
    ''' <summary>
    ''' Draws a stair zone as a solid box of its full size in StairMaterial, then four low bars
    ''' round its base, 0.25 high (SetBackPlia), in zoneEndMaterial.
    ''' </summary>
    Private Sub DrawStairs(ByVal Zone As Zones)
        Dim SetBackPlia As Single = 0.25
        With Zone
            If .isOutside = False And .Type = Zones.ZoneType.Stair Then
                'The main box
                WorldMatix = Matrix.Scaling(.Length, .Height, .Width)
                ' The unit box, scaled to Length by Height by Width and centred on the zone's
                ' middle, fills Position to Position plus size.
                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + .Length / 2 + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Height / 2, LookAt.Y.Mid + .Width / 2 + .Position.Y))

                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))

                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                Device.Transform.World = WorldMatix
                Me.Device.Material = StairMaterial

                Me.StairMesh.DrawSubset(0)

                Device.Material = zoneEndMaterial

                For i = 1 To 4

                    Select Case i

                        Case 1
                            WorldMatix = Matrix.Scaling(.Length, SetBackPlia, 0.1)
                            WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + .Length / 2 + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid, LookAt.Y.Mid + .Width / 1 + .Position.Y))
                        Case 2
                            WorldMatix = Matrix.Scaling(.Length, SetBackPlia, 0.1)
                            WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + .Length / 2 + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid, LookAt.Y.Mid + .Position.Y))
                        Case 3
                            WorldMatix = Matrix.Scaling(0.1, SetBackPlia, .Width)
                            WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid, LookAt.Y.Mid + .Position.Y + .Width / 2))
                        Case 4
                            WorldMatix = Matrix.Scaling(0.1, SetBackPlia, .Width)
                            WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid + .Length, .Position.Z + LookAt.Z.Mid, LookAt.Y.Mid + .Position.Y + .Width / 2))
                    End Select
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                    Device.Transform.World = WorldMatix
                    Me.ZoneEndMesh.DrawSubset(0)
                Next

            End If

        End With

    End Sub
    ''' <summary>
    ''' Draws a lift car as a box of the zone's size whose floor height comes from Lift.Z(t) instead
    ''' of Position.Z, so the car moves with the time step. Nothing is drawn when the application
    ''' type is TSAM or the zone is not a lift car.
    ''' </summary>
    Private Sub DrawLiftCar(ByVal Zone As Zones, ByVal t As Integer)
        If My.Application.Type = AppType.TSAM Then Exit Sub
        With Zone
            If .LiftCar = False Then Exit Sub
            WorldMatix = Matrix.Scaling(.Length, .Height, .Width)
            WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + .Length / 2 + LookAt.X.Mid, .Lift.Z(t) + LookAt.Z.Mid + .Height / 2, LookAt.Y.Mid + .Width / 2 + .Position.Y))
            WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
            WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
            Device.Transform.World = WorldMatix
            Me.Device.Material = LiftMaterial
            Me.LiftMesh.DrawSubset(0)
        End With
    End Sub
    ''' <summary>
    ''' Draws a ramp zone as one tilted box, or, when Loops is not zero, as a spiral of short box
    ''' segments. SpinHorz turns it in plan and SpinVert tilts it, both given in degrees.
    ''' </summary>
    Private Sub DrawRamps(ByVal Zone As Zones)
        ' Degrees to radians, with SpinHorz negated: 90 gives -pi/2.
        Dim Rotate As Single = -2 * Math.PI * (Zone.SpinHorz / 360)
        Dim RotateWholeObj As Single = 2 * Math.PI * (Zone.SpinVert / 360)
        With Zone
            If .isOutside = False And .Type = Zones.ZoneType.Ramp Then

                If Math.Abs(.Loops) > 0 Then
                    Dim XLenght As Single
                    Dim YLength As Single
                    Dim SegmentAngle As Single

                    Dim SpiralRadius As Single

                    YLength = Zone.Length
                    ' Plan length of the tilted ramp: Length 20 at SpinVert 30 gives about 17.3.
                    XLenght = YLength * System.Math.Cos(RotateWholeObj)

                    ' Radius of a circle whose circumference is the plan length divided by Loops:
                    ' 17.3 over 1 loop gives about 2.76.
                    SpiralRadius = XLenght / .Loops / Math.PI / 2
                    Dim LengthReduce As Single
                    ' LengthReduce is (Int(Length) + 1) / Length: Length 20 gives 1.05, and Length
                    ' 20.5 gives about 1.02.
                    LengthReduce = Int(.Length) + 1
                    LengthReduce = LengthReduce / Zone.Length

                    Dim Xsin As Single
                    Dim Ycos As Single
                    Dim Zsin As Single

                    ' Int(Length) segments, each turned a further 2 * pi * Loops / Int(Length):
                    ' Length 20 with 1 loop gives 18 degrees per segment.
                    For i = 0 To Int(Zone.Length) - 1
                        SegmentAngle = 2 * Math.PI * Zone.Loops * (i / Int(Zone.Length)) - Rotate

                        WorldMatix = Matrix.Scaling(LengthReduce, Zone.Height, Zone.Width)
                        ' Shifting by half the size, turning, then shifting back makes each
                        ' segment pivot on its lower near corner rather than its centre.
                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LengthReduce / 2, Zone.Height / 2, Zone.Width / 2))
                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(SegmentAngle, 0, 0))

                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(-LengthReduce / 2, -Zone.Height / 2, -Zone.Width / 2))
                        ' Offset round the circle: at angle 0 it is (0, 0), and at a quarter turn
                        ' with radius 2.76 it is (2.76, -2.76).
                        Xsin = System.Math.Sin(SegmentAngle) * SpiralRadius
                        Ycos = System.Math.Cos(SegmentAngle) * SpiralRadius - SpiralRadius
                        ' Height rises in step with the segment number, by sin(SpinVert) *
                        ' LengthReduce per segment.
                        Zsin = System.Math.Sin(RotateWholeObj) * i * LengthReduce
                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(Zone.Position.X + LengthReduce / 2 + LookAt.X.Mid + Xsin, Zone.Position.Z + LookAt.Z.Mid + Zone.Height / 2 + Zsin, LookAt.Y.Mid + Zone.Width / 2 + Zone.Position.Y + Ycos))
                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))

                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                        Device.Transform.World = WorldMatix
                        Me.Device.Material = RampMaterial
                        ' Ramp segments reuse StairMesh, a unit box, drawn in RampMaterial.
                        Me.StairMesh.DrawSubset(0)

                    Next

                Else
                    ' Straight ramp: the shift and shift back around the rotation make turning and
                    ' tilt pivot on the box's lower start edge rather than its centre.
                    WorldMatix = Matrix.Scaling(.Length, .Height, .Width)
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Length / 2, .Height / 2, 0))
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Rotate, 0, RotateWholeObj))

                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(-.Length / 2, -.Height / 2, 0))

                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + .Length / 2 + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Height / 2, LookAt.Y.Mid + .Width / 2 + .Position.Y))
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                    Device.Transform.World = WorldMatix
                    Me.Device.Material = RampMaterial
                    Me.StairMesh.DrawSubset(0)
                End If

            End If
        End With

    End Sub
    ''' <summary>
    ''' Draws the zone's fire at step t as a red wireframe cylinder of diameter Fire(t).Dia at its
    ''' wide end, narrowing to a point, and m_height long. It is centred at half its height above
    ''' the fire position. Nothing is drawn when the application type is TSEA.
    ''' </summary>
    Private Sub DrawFires(ByVal Zone As Zones, ByVal t As Integer)
        If My.Application.Type = AppType.TSEA Then Exit Sub
        With Zone
            If .MyHRR IsNot Nothing Then
                With .MyHRR
                    WorldMatix = Matrix.Scaling(.Fire(t).Dia / 2, .Fire(t).Dia / 2, .Fire(t).m_height)
                    ' Pitch -pi/2 sends the mesh's length from Direct3D Z to Y, so the cylinder
                    ' stands upright.
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(0, -Math.PI / 2, 0))
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Fire(t).m_height / 2, .Position.Y + LookAt.Y.Mid))
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                    WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                    Device.Transform.World = WorldMatix
                    Me.Device.Material = Materials_(2)
                    Me.Device.RenderState.FillMode = FillMode.WireFrame
                    Me.HRRMesh.DrawSubset(0)
                    Me.Device.RenderState.FillMode = FillMode.Solid
                End With

            End If
        End With
    End Sub
    ''' <summary>
    ''' Draws the zone's vents at step t, skipping reciprocal entries, ramps and applications of
    ''' type TSEA. Natural vents not tied to an exit are drawn here; vents whose natural part is not
    ''' available go to DrawMechVents.
    ''' </summary>
    Private Sub DrawVents(ByVal Zone As Zones, ByVal t As Integer)
        If My.Application.Type = AppType.TSEA Then Exit Sub

        If Zone.Type = Zones.ZoneType.Ramp Then Exit Sub
        Dim Rotate As Single
        For Each V_ In Zone.MyVents
            With V_
                If .Reciprocal = False Then
                    If .Nat.IsAvailable Then
                        If V_.myLandE.myExit Is Nothing Then
                            Dim Flip As Integer
                            ' Flip turns the vent and its flow bars half round and mirrors the
                            ' flow lengths.
                            If V_.Flip Then
                                Flip = -1
                                Rotate = Math.PI
                            Else
                                Flip = 1
                                Rotate = 0
                            End If

                            ' Windows are upright slabs 0.2 thick, m_Height tall and Width long,
                            ' starting at Position and centred at half height. Other natural vents
                            ' are flat squares of side sqrt(m2_vent), so 4 m2 gives 2 by 2.
                            If .Nat.Window Then
                                WorldMatix = Matrix.Scaling(0.2, .Nat.m_Height, .Width)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(0, 0, .Width / 2))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationY(.Orintation + Rotate))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Nat.m_Height / 2, .Position.Y + LookAt.Y.Mid))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                            Else
                                WorldMatix = Matrix.Scaling(.Nat.m2_vent ^ 0.5, 0.2, .Nat.m2_vent ^ 0.5)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid, .Position.Y + LookAt.Y.Mid))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                            End If

                            Device.Transform.World = WorldMatix
                            ' Green when VentOnOff_Log(t) is set, slate blue when not.
                            If .VentOnOff_Log(t) Then
                                Device.Material = Me.Materials_(5)
                                Me.VentMesh.DrawSubset(0)
                            Else
                                Device.Material = Me.Materials_(7)
                                Me.VentMesh.DrawSubset(0)
                            End If

                            If .Nat.Window Then

                                If Options.Smoke.ShowNPP Then
                                    ' Three flow bars per window from VentFlow(i, t). Each is
                                    ' Length long outwards (mirrored by Flip) and Depth tall from
                                    ' Bottom, coloured Materials_ 8, 7 and 6 for i 0, 1 and 2.
                                    For i = 0 To 2
                                        WorldMatix = Matrix.Scaling(.Nat.VentFlow(i, t).Length * Flip, .Nat.VentFlow(i, t).Depth, .Width)
                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation((.Nat.VentFlow(i, t).Length * Flip) / 2, .Nat.VentFlow(i, t).Depth / 2, .Width / 2))

                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationY(.Orintation + Rotate))
                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Nat.VentFlow(i, t).Bottom, .Position.Y + LookAt.Y.Mid))
                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                                        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                                        Device.Transform.World = WorldMatix
                                        Device.Material = Me.Materials_(8 - i)
                                        Me.VentFlow.DrawSubset(0)
                                    Next
                                End If

                                ' Thin blue marker at the NPP height: raised 0.05, so the lower
                                ' face of the 0.1-high slab lies at NPP(t).
                                WorldMatix = Matrix.Scaling(0.5, 0.1, .Width)
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(0, 0, .Width / 2))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationY(.Orintation + Rotate))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Nat.NPP(t) + 0.05, .Position.Y + LookAt.Y.Mid))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                                Device.Transform.World = WorldMatix
                                Device.Material = Me.Materials_(10)
                                Me.VentNPPMesh.DrawSubset(0)

                            End If

                        End If
                    Else
                        Me.DrawMechVents(Zone, V_, t)

                    End If
                End If
            End With
        Next

    End Sub
    ''' <summary>
    ''' Places NumperOfExtractPoints markers for a vent at m_Height above the zone floor. If the
    ''' zone has cells, the markers sit at evenly spaced cell indices; otherwise they walk a grid
    ''' across the zone. Any exception ends the drawing silently.
    ''' </summary>
    Private Sub DrawMechVents(ByVal Zone As Zones, ByVal Vent_ As Vents, ByVal t As Integer)
        If My.Application.Type = AppType.TSEA Then Exit Sub
        Try

            Dim NumberOfPoints As Integer = Zone.AllCells.Count
            Dim AreaPer As Single

            If Vent_.Mech.NumperOfExtractPoints > 0 Then
                ' With no extract points, AreaPer stays 0 and the loop below does not run.
                AreaPer = Zone.Area_Nett / Vent_.Mech.NumperOfExtractPoints
            End If
            ' Side of the square each point covers: 100 m2 net over 4 points gives spacing 5.
            Dim PointSpacing As Single = Math.Sqrt(AreaPer)
            ' Grid rows across Width, rounded on conversion to Integer: Width 10 at spacing 3
            ' gives 3.
            Dim intWidth As Integer = Zone.Width / PointSpacing
            Dim intLength As Integer = Zone.Length / PointSpacing
            Dim XofPoint As Integer
            Dim YofPoint As Integer
            Dim FractionOfZone As Single
            Dim PointN As Integer

            Dim ExtractLocation As Vents.Point_
            ExtractLocation.Z = Zone.Position.Z + Vent_.Mech.m_Height
            For PointNumber = 1 To Vent_.Mech.NumperOfExtractPoints
                If Zone.AllCells.Count > 0 Then
                    ' Point k of n takes the fraction k / (n + 1) of the cell list, so 3 points
                    ' over 100 cells use cells 25, 50 and 75.
                    FractionOfZone = PointNumber / (Vent_.Mech.NumperOfExtractPoints + 1)
                    PointN = FractionOfZone * NumberOfPoints
                    ExtractLocation.X = Zone.Position.X + Zone.AllCells.Item(PointN).X
                    ExtractLocation.Y = Zone.Position.Y + Zone.AllCells.Item(PointN).Y
                Else
                    ' The grid walk fills along Y first and moves to the next X column once
                    ' YofPoint reaches intWidth. Points that fall outside the zone are pulled back
                    ' towards its middle.
                    If (XofPoint * PointSpacing) + PointSpacing / 2 > Zone.Length Then YofPoint = YofPoint + 1
                    ExtractLocation.X = Zone.Position.X + ((XofPoint * PointSpacing) + PointSpacing / 2)
                    If (YofPoint * PointSpacing) + PointSpacing / 2 > Zone.Width Then
                        XofPoint = XofPoint + 1
                        YofPoint = 0
                    End If
                    ExtractLocation.Y = Zone.Position.Y + ((YofPoint * PointSpacing) + PointSpacing / 2)
                    YofPoint = YofPoint + 1
                    If YofPoint >= intWidth Then
                        YofPoint = 0
                        XofPoint = XofPoint + 1
                    End If
                    If ExtractLocation.X > Zone.Position.X + Zone.Length Or ExtractLocation.X < Zone.Position.X Then
                        ExtractLocation.X = Zone.Position.X + (Zone.Length / 2) - (PointSpacing / 2)
                        If ExtractLocation.X < Zone.Position.X Then ExtractLocation.X = Zone.Position.X + (Zone.Length / 2)
                    End If
                    If ExtractLocation.Y > (Zone.Position.Y + Zone.Width) Then

                        ExtractLocation.Y = Zone.Position.Y + (Zone.Width / 2) - (PointSpacing / 2)

                        If ExtractLocation.Y < Zone.Position.Y Then ExtractLocation.Y = Zone.Position.Y + Zone.Width / 2

                    End If

                End If

                ' Marker 0.5 by 0.2 by 0.5: green (Materials_ 6) when VentOnOff_Log(t) is set,
                ' slate blue otherwise.
                WorldMatix = Matrix.Scaling(0.5, 0.2, 0.5)
                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(ExtractLocation.X + LookAt.X.Mid, ExtractLocation.Z + LookAt.Z.Mid, ExtractLocation.Y + LookAt.Y.Mid))
                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                Device.Transform.World = WorldMatix
                If Vent_.VentOnOff_Log(t) Then
                    Device.Material = Me.Materials_(6)
                Else
                    Device.Material = Me.Materials_(7)
                End If

                Me.VentMesh.DrawSubset(0)

            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draws the zone's smoke layer at step t, with opacity taken from visibility. It builds one
    ''' mesh from the layer wall vertices and one from the zone's area polygon, both under a
    ''' transform that hangs down from the ceiling to the layer height smk(t).m. Nothing is drawn
    ''' for TSEA or for ramps.
    ''' </summary>
    Private Sub DrawSmoke(ByVal Zone As Zones, ByVal t As Integer)
        If My.Application.Type = AppType.TSEA Then Exit Sub

        If Zone.Type = Zones.ZoneType.Ramp Then Exit Sub
        Dim cnt As Integer = 0

        With Zone
            ' The layer is drawn only when m is above -1 and below the ceiling. For example,
            ' Height 3 and m 1.2 give a layer 1.8 deep.
            If .Height - .smk(t).m > 0 And .smk(t).m > -1 Then
                ' Unlike the floor's -Height, a positive scale moved to the ceiling makes vertex z
                ' hang downwards: the height is ceiling minus (Height - m) * z. So z 1 meets the
                ' layer at m, for example 3 - 1.8 = 1.2.
                WorldMatix = Matrix.Scaling(1, 1, .Height - .smk(t).m)
                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationX(System.Math.PI / 2)) 'Flat on the floor
                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(.Position.X + LookAt.X.Mid, .Position.Z + LookAt.Z.Mid + .Height, LookAt.Y.Mid + .Position.Y))
                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
                WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
                Device.Transform.World = WorldMatix

                ' Alpha = 200 - 20 * ln(Vis_Emit), clamped to 0..255. Vis_Emit 1 gives 200, 10
                ' gives about 154, and above about 22000 gives 0; values below 1 give more than
                ' 200, and 0 gives 255.
                SmkColour = Color.FromArgb(Math.Max(Math.Min(System.Math.Log(.smk(t).Vis_Emit) * -20.0# + 200, 255), 0), Color.Black)
                Me.SmkMaterial.Ambient = SmkColour
                Me.SmkMaterial.Diffuse = SmkColour

                Device.Material = Me.SmkMaterial

                ' Both meshes are drawn only when the wall vertex list has more than one element.
                If UBound(.NewWallsVerticsNoneSerilised) > 0 Then

                    ReDim Me.NewWallsVertics(UBound(.NewWallsVerticsNoneSerilised))

                    cnt = 0
                    For Each Verts In .NewWallsVerticsNoneSerilised
                        Me.NewWallsVertics(cnt).X = Verts.x
                        Me.NewWallsVertics(cnt).Y = Verts.y
                        Me.NewWallsVertics(cnt).Z = Verts.z
                        cnt = cnt + 1
                    Next

                    Dim X As Object
                    ' Temporary triangle-list mesh with index count / 3 faces, built, filled,
                    ' drawn and disposed within the frame.
                    X = New Mesh(.NewWallsIndices.Length / 3, Me.NewWallsVertics.Length, 0, VertexFormats.Position, Device)

                    X.VertexBuffer.SetData(Me.NewWallsVertics, 0, LockFlags.None)
                    X.IndexBuffer.SetData(.NewWallsIndices, 0, LockFlags.None)
                    X.DrawSubset(0)
                    X.Dispose()
                    X = Nothing

                    If UBound(Zone.MyArea.VerticesNotserilised) > 0 Then

                        ReDim Me.NewAreaVertics(UBound(Zone.MyArea.VerticesNotserilised))

                        cnt = 0
                        For Each Verts In Zone.MyArea.VerticesNotserilised
                            Me.NewAreaVertics(cnt).X = Verts.x
                            Me.NewAreaVertics(cnt).Y = Verts.y
                            Me.NewAreaVertics(cnt).Z = Verts.z
                            cnt = cnt + 1
                        Next
                    End If

                    X = New Mesh(Zone.MyArea.Indices.Length / 3, Zone.MyArea.Indices.Length, 0, VertexFormats.Position, Device)

                    X.VertexBuffer.SetData(Me.NewAreaVertics, 0, LockFlags.None)
                    X.IndexBuffer.SetData(Zone.MyArea.Indices, 0, LockFlags.None)
                    X.DrawSubset(0)
                    X.Dispose()
                    X = Nothing
                End If
            End If
        End With

    End Sub
    ''' <summary>
    ''' Writes the elapsed time, t * TimeStepSmk, in the lower right corner and, when DrawFileName
    ''' is set, the file name in the top left. Any failure skips the text for this frame.
    ''' </summary>
    Public Sub DrawText(ByVal t As Integer)
        Try
            ' Draw a 2D text.
            If Me.Drawfont Is Nothing Then
                Drawfont = New Direct3D.Font(Device, New System.Drawing.Font("Arial", 18, FontStyle.Regular))
            End If
            Dim Str As String

            ' t 12 with a step of 5 prints 060.00 Sec.
            Str = Format(t * Options.Analysis.TimeStepSmk, "000.00")

            ' 140 pixels in from the right edge and 30 up from the bottom of the picture box.
            Drawfont.DrawText(Nothing, Str & " Sec", Me.pic_DirectX.Width - 100 - 40, Me.pic_DirectX.Height - 30, Color.Black)
            If Options.General.DrawFileName Then
                Str = System.IO.Path.GetFileNameWithoutExtension(My.Application.FileName)
                Drawfont.DrawText(Nothing, Str, 10, 10, Color.Black)
            End If

        Catch ex As Exception
            Return
        End Try
    End Sub
    ''' <summary>
    ''' With RenderExitData on, draws a direction cone for each waypoint cell of each exit whose
    ''' zone cell is a wall.
    ''' </summary>
    Private Sub DrawExitZoneMesh(ByVal aZone As Zones, ByVal t As Integer)
        If Options.General.RenderExitData = True Then
            For Each Ex_ In aZone.MyExits
                For Each ExitCells_ In Ex_.Waypoint.AllCells
                    If ExitCells_.myZoneCell.IsWall = True Then
                        DrawCell(ExitCells_, aZone, Ex_, 2, t)
                    End If
                Next
            Next
        End If
    End Sub
    Private Sub DrawZoneCellMesh(ByVal aZone As Zones, ByVal t As Integer)
    End Sub
    ''' <summary>
    ''' Draws one cell as a cone of radius 0.25 and length 1, lying flat and turned about the
    ''' vertical by the cell's Direction, 1.5 above the zone floor at the cell's X and Y. It is
    ''' filled orange (Materials_ 9) with a red wireframe drawn over it. The cone mesh is created
    ''' and disposed on every call.
    ''' </summary>
    Private Sub DrawCell(ByVal aCell As ExitCell, ByVal aZone As Zones, ByVal anExit As Exits, ByVal Colour As Integer, ByVal t As Integer)
        Dim aMesh As Mesh
        aMesh = Mesh.Cylinder(Device, 0.25, 0, 1, 10, 1)
        MatrixScale = Matrix.Scaling(1, 1, 1)
        If t > 0 Then
            WorldMatix = Matrix.Multiply(MatrixScale, Matrix.RotationY(aCell.Direction))
        Else
            WorldMatix = Matrix.Multiply(MatrixScale, Matrix.RotationY(aCell.Direction))
        End If
        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(0, 1, 0))
        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(aZone.Position.X + LookAt.X.Mid, aZone.Position.Z + LookAt.Z.Mid + 0.5, LookAt.Y.Mid + aZone.Position.Y))
        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(aCell.X, 0, aCell.Y))

        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.RotationYawPitchRoll(Me.SpinX, Me.SpinY, 0))
        WorldMatix = Matrix.Multiply(WorldMatix, Matrix.Translation(LookAt.X.Mid * Me.LeftRight, LookAt.Z.Mid * Me.UpDown, 0))
        Device.Transform.World = WorldMatix

        Device.Material = Materials_(9)
        Device.RenderState.FillMode = FillMode.Solid
        aMesh.DrawSubset(0)

        Device.RenderState.FillMode = FillMode.WireFrame
        Device.Material = Materials_(1)
        aMesh.DrawSubset(0)
        Device.RenderState.FillMode = FillMode.Solid
        aMesh.Dispose()
        aMesh = Nothing
    End Sub
End Class
