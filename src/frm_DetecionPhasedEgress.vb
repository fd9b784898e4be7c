''' <summary>
''' Detection and phased egress: whether a zone's pre-movement phase waits for detection
''' (Egress.DetectionSystem.AddDetectionToPremovement, read by Zones.z_InitializePopulation).
''' </summary>
Public Class frm_DetecionPhasedEgress

    Private Options As cls_Options

    Public Sub New(ByVal Options_ As cls_Options)
        InitializeComponent()
        Options = Options_
        chk_AddDetectionToPremovement.Checked = Options.Egress.DetectionSystem.AddDetectionToPremovement
    End Sub

    Private Sub cmd_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_OK.Click
        Options.Egress.DetectionSystem.AddDetectionToPremovement = chk_AddDetectionToPremovement.Checked
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
