Partial Public Class DirectXClass
    ''' <summary>
    ''' Joins the view to the main window: the picture it draws in, the zone, time and clipping
    ''' controls it reads, and the options it draws by. Mouse moves over the picture turn, pan and
    ''' zoom the view (Meshes_MouseMove); so do the window's key presses (QRA_KeyPress) while the
    ''' focus is on no text box, the keys then going to the view alone. The window then calls
    ''' InitializeGraphics.
    ''' </summary>
    Public Sub New(ByVal MainForm_ As Form, ByVal pic_DirectX_ As PictureBox, ByVal cmb_Zone_ As ComboBox, ByVal trk_Time_ As TrackBar, ByVal trk_Clipper_ As TrackBar, ByVal Options_ As cls_Options)
        MainForm = MainForm_
        pic_DirectX = pic_DirectX_
        cmb_Zone = cmb_Zone_
        trk_Time = trk_Time_
        trk_Clipper = trk_Clipper_
        Options = Options_
        If My.Application.Type = AppType.BuildingQRA Then ProgramType = ProgramType_.BuildingQRA Else ProgramType = ProgramType_.TTAM
        ReDim Colors_(11)
        ReDim Materials_(11)
        ' The exit labels' font, and the colours of stairs, ramps, lift cars and stair outlines.
        ExitFont = New System.Drawing.Font("Arial", 10)
        StairColor = Color.FromArgb(100, Color.SaddleBrown)
        RampColor = Color.FromArgb(100, Color.Khaki)
        LiftColor = Color.FromArgb(200, Color.DimGray)
        ZoneEndColor = Color.FromArgb(200, Color.Black)
        AddHandler pic_DirectX.MouseMove, AddressOf Meshes_MouseMove
        MainForm.KeyPreview = True
        AddHandler MainForm.KeyDown, Sub(sender, e)
                                         If TypeOf MainForm.ActiveControl Is TextBoxBase Then Exit Sub
                                         QRA_KeyPress(sender, e)
                                         e.Handled = True
                                     End Sub
    End Sub
End Class
