''' <summary>
''' The named distributions of the options (Options.Egress.Distributions), which zones name for
''' their walking speeds (m/s) and pre-movement times (s): add, edit and remove.
''' </summary>
Public Class frm_Distributions

    Private Options As cls_Options

    Public Sub New(ByVal Options_ As cls_Options)
        InitializeComponent()
        Options = Options_
        ShowNames()
    End Sub

    Private Sub ShowNames()
        lst_Distributions.Items.Clear()
        For Each aDist In Options.Egress.Distributions
            lst_Distributions.Items.Add(aDist.Name)
        Next
    End Sub

    ''' <summary>
    ''' A new distribution joins the list when its editor closes with OK.
    ''' </summary>
    Private Sub cmd_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Add.Click
        Dim aDist As New cls_Data.cls_Distribution_("Distribution " & Options.Egress.Distributions.Count + 1)
        Dim g As New frm_Distribution(aDist, False, Options)
        If g.ShowDialog() = Windows.Forms.DialogResult.OK Then Options.Egress.Distributions.Add(aDist)
        ShowNames()
    End Sub

    Private Sub cmd_Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Edit.Click, lst_Distributions.DoubleClick
        If lst_Distributions.SelectedIndex < 0 Then Exit Sub
        Dim g As New frm_Distribution(Options.Egress.Distributions(lst_Distributions.SelectedIndex), False, Options)
        g.ShowDialog()
        ShowNames()
    End Sub

    Private Sub cmd_Remove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Remove.Click
        If lst_Distributions.SelectedIndex < 0 Then Exit Sub
        Options.Egress.Distributions.RemoveAt(lst_Distributions.SelectedIndex)
        ShowNames()
    End Sub

End Class
