''' <summary>
''' The main window: the editor of the case text and the program's menus.
''' </summary>
Public Class frmMain

    Public Options As New TTAMdataCls_00.cls_Options

    Private Sub mnu_Open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Open.Click
        Using dlg As New OpenFileDialog
            dlg.Filter = "Case files (*.txt)|*.txt|All files (*.*)|*.*"
            If dlg.ShowDialog(Me) = DialogResult.OK Then OpenCase(dlg.FileName)
        End Using
    End Sub

    Private Sub mnu_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Save.Click
        Using dlg As New SaveFileDialog
            dlg.Filter = "Case files (*.txt)|*.txt|All files (*.*)|*.*"
            dlg.FileName = My.Application.FileName
            If dlg.ShowDialog(Me) = DialogResult.OK Then SaveCase(dlg.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Loads the case file into the editor; it becomes the open case.
    ''' </summary>
    Public Sub OpenCase(ByVal FileName As String)
        txt_Input.Text = My.Computer.FileSystem.ReadAllText(FileName)
        My.Application.FileName = FileName
    End Sub

    ''' <summary>
    ''' Writes the editor to the case file; it becomes the open case.
    ''' </summary>
    Public Sub SaveCase(ByVal FileName As String)
        My.Computer.FileSystem.WriteAllText(FileName, txt_Input.Text, False)
        My.Application.FileName = FileName
    End Sub

    ''' <summary>
    ''' Runs the case in the editor with the program's options; a mistake in the case is shown
    ''' and the editor is left as it is.
    ''' </summary>
    Private Sub mnu_Run_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Run.Click
        Try
            Dim Analysis As New TTAMAnalysis
            Me.Cursor = Cursors.WaitCursor
            Analysis.Run(txt_Input.Text, Options)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Case")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnu_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Exit.Click
        Me.Close()
    End Sub

    Private Sub mnu_LicensePeriod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_LicensePeriod.Click
        Dim frmLicensePeriod As New frm_LicensePeriod
        frmLicensePeriod.ShowDialog()
    End Sub

End Class
