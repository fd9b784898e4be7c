''' <summary>
''' The flow rate through an exit against the density before it, for stairs, corridors and doors,
''' drawn from the densities and rates in the options dialog's boxes and curved by the slope
''' factor as Exits.e_MovePeopleThroughExit curves it. The slope factor chosen goes to the options.
''' </summary>
Public Class frm_EgressRates

    Private frmOptions As frm_Options

    ''' <summary>
    ''' Made while the options dialog is still being built, so only the reference is kept here;
    ''' the slope factor is wired after InitializeComponent, whose settings change its value. The
    ''' graph belongs to the dialog and closes with it.
    ''' </summary>
    Public Sub New(ByVal frmOptions_ As frm_Options)
        InitializeComponent()
        frmOptions = frmOptions_
        Me.Owner = frmOptions
        AddHandler frmOptions.FormClosed, Sub() Me.Dispose()
        AddHandler num_SlopeFactor.ValueChanged, AddressOf num_SlopeFactor_ValueChanged
    End Sub

    ''' <summary>
    ''' Flow (p/m/s) at a density (p/m2): the Moderate rate up to the Moderate density, rising on a
    ''' sine to the Optimum rate, falling to the Crush rate at the Crush density, then flat.
    ''' </summary>
    Friend Shared Function FlowRate(ByVal Density As Single, ByVal D As cls_Options.FlowTypes, ByVal F As cls_Options.FlowTypes, ByVal SlopeFactor As Single) As Single
        Select Case Density
            Case Is <= D.Moderate
                Return F.Moderate
            Case D.Moderate To D.Optimum
                Return F.Moderate + (F.Optimum - F.Moderate) * (Math.Sin((Density - D.Moderate) / (D.Optimum - D.Moderate) * Math.PI / 2)) ^ SlopeFactor
            Case D.Optimum To D.Crush
                Return F.Crush + (F.Optimum - F.Crush) * (Math.Sin((Density - D.Crush) / (D.Optimum - D.Crush) * Math.PI / 2)) ^ SlopeFactor
            Case Else
                Return F.Crush
        End Select
    End Function

    ''' <summary>
    ''' Redraws the three curves; the options dialog calls it on every edit of its egress boxes, so
    ''' text that is not (yet) a number counts as 0 and a drawing that fails is skipped.
    ''' </summary>
    Public Sub ShowGraph()
        Dim Names() As String = {"Stair", "Corridor", "Door"}
        Dim Colours() As Color = {Color.Red, Color.Blue, Color.Green}
        Dim D(2), F(2) As cls_Options.FlowTypes
        With frmOptions
            D(0) = New cls_Options.FlowTypes(Val(.txt_SD_Mod.Text), Val(.txt_SD_Opt.Text), Val(.txt_SD_Cru.Text))
            D(1) = New cls_Options.FlowTypes(Val(.txt_CD_Mod.Text), Val(.txt_CD_Opt.Text), Val(.txt_CD_Cru.Text))
            D(2) = New cls_Options.FlowTypes(Val(.txt_DD_Mod.Text), Val(.txt_DD_Opt.Text), Val(.txt_DD_Cru.Text))
            F(0) = New cls_Options.FlowTypes(Val(.txt_SF_Mod.Text), Val(.txt_SF_Opt.Text), Val(.txt_SF_Cru.Text))
            F(1) = New cls_Options.FlowTypes(Val(.txt_CF_Mod.Text), Val(.txt_CF_Opt.Text), Val(.txt_CF_Cru.Text))
            F(2) = New cls_Options.FlowTypes(Val(.txt_DF_Mod.Text), Val(.txt_DF_Opt.Text), Val(.txt_DF_Cru.Text))
        End With
        Dim xMax As Single = Math.Max(1, D.Max(Function(x) x.Crush) * 1.25)
        Dim yMax As Single = Math.Max(0.1, F.Max(Function(x) Math.Max(x.Moderate, Math.Max(x.Optimum, x.Crush))) * 1.2)
        Dim bmp As New Bitmap(pic_Graph.Width, pic_Graph.Height)
        Dim x0 As Integer = 45, y0 As Integer = bmp.Height - 30, w As Integer = bmp.Width - 60, h As Integer = y0 - 20
        Try
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.DrawLine(Pens.Black, x0, y0, x0 + w, y0)
                g.DrawLine(Pens.Black, x0, y0, x0, y0 - h)
                g.DrawString("Flow (p/m/s)", Font, Brushes.Black, 2, 2)
                g.DrawString(Format(yMax, "0.00"), Font, Brushes.Black, 2, y0 - h)
                g.DrawString("0", Font, Brushes.Black, x0 - 12, y0 - 6)
                g.DrawString(Format(xMax, "0.0"), Font, Brushes.Black, x0 + w - 20, y0 + 2)
                g.DrawString("Density (p/m2)", Font, Brushes.Black, x0 + w / 2 - 40, y0 + 12)
                For c = 0 To 2
                    Dim Points(w) As PointF
                    For i = 0 To w
                        Points(i) = New PointF(x0 + i, y0 - FlowRate(i / w * xMax, D(c), F(c), num_SlopeFactor.Value) / yMax * h)
                    Next
                    Using p As New Pen(Colours(c), 2)
                        g.DrawLines(p, Points)
                        g.DrawString(Names(c), Font, p.Brush, x0 + w - 60, 4 + 14 * c)
                    End Using
                Next
            End Using
        Catch ex As Exception
            bmp.Dispose()
            Exit Sub
        End Try
        If pic_Graph.Image IsNot Nothing Then pic_Graph.Image.Dispose()
        pic_Graph.Image = bmp
    End Sub

    Private Sub num_SlopeFactor_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmOptions.Options.Egress.SlopeFactor = num_SlopeFactor.Value
        ShowGraph()
    End Sub

    ''' <summary>
    ''' The options dialog keeps one graph and shows it again, so closing it only hides it.
    ''' </summary>
    Private Sub frm_EgressRates_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

End Class
