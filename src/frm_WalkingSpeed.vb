''' <summary>
''' How walking speed falls with crowd density (Egress.UsePD7974 and Egress.WalkingSpeedPower, read
''' by Zones.e_MovePeopleInZone), with the speeds they give up to the maximum density.
''' </summary>
Public Class frm_WalkingSpeed

    Private Options As cls_Options
    Private MaxDensity As Single

    ''' <summary>
    ''' MaxDensity_ is the maximum density as typed in the options dialog (p/m2).
    ''' </summary>
    Public Sub New(ByVal Options_ As cls_Options, ByVal MaxDensity_ As String)
        InitializeComponent()
        Options = Options_
        MaxDensity = Val(MaxDensity_)
        rad_PD7974.Checked = Options.Egress.UsePD7974
        rad_Power.Checked = Not Options.Egress.UsePD7974
        txt_Power.Text = Options.Egress.WalkingSpeedPower
        ShowSpeeds()
    End Sub

    ''' <summary>
    ''' The speed (m/s) at a density (p/m2) as e_MovePeopleInZone works it out: the free speed up
    ''' to 0.54 p/m2, then less by the sine (PD 7974) or power rule, and 0 at the maximum density.
    ''' </summary>
    Private Function WalkingSpeed(ByVal FreeWalkSpeed As Single, ByVal Density As Single) As Single
        Dim DragCoefficient As Single = 0.0001
        If MaxDensity > 0 Then DragCoefficient = 1 / MaxDensity * 0.8
        Dim TravelSpeed As Single = FreeWalkSpeed
        If Density > 0.54 Then
            If rad_PD7974.Checked Then
                TravelSpeed = FreeWalkSpeed - Math.Sin(DragCoefficient * FreeWalkSpeed * Density * 4 / 3) * FreeWalkSpeed
            Else
                TravelSpeed = FreeWalkSpeed - FreeWalkSpeed * (Density / MaxDensity) ^ Val(txt_Power.Text)
            End If
        End If
        If TravelSpeed < 0 Or Density >= MaxDensity Then TravelSpeed = 0
        Return TravelSpeed
    End Function

    Private Sub ShowSpeeds() Handles rad_PD7974.CheckedChanged, txt_Power.TextChanged, txt_FreeSpeed.TextChanged
        lst_Speeds.Items.Clear()
        For i = 0 To 20
            Dim Density As Single = MaxDensity * i / 20
            lst_Speeds.Items.Add(Format(Density, "0.00") & " p/m2:  " & Format(WalkingSpeed(Val(txt_FreeSpeed.Text), Density), "0.00") & " m/s")
        Next
    End Sub

    Private Sub cmd_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_OK.Click
        Options.Egress.UsePD7974 = rad_PD7974.Checked
        Options.Egress.WalkingSpeedPower = Val(txt_Power.Text)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
