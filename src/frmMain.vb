''' <summary>
''' The main window: the editor of the case text and the program's menus.
''' </summary>
Public Class frmMain

    Private Sub mnu_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Exit.Click
        Me.Close()
    End Sub

    Private Sub mnu_LicensePeriod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_LicensePeriod.Click
        Dim frmLicensePeriod As New frm_LicensePeriod
        frmLicensePeriod.ShowDialog()
    End Sub

End Class
