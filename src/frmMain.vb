''' <summary>
''' The main window: the editor of the case text and the program's menus.
''' </summary>
Public Class frmMain

    Public Options As New TTAMdataCls_00.cls_Options
    ''' <summary>
    ''' The 3D view of the result in pic_DirectX; the options dialog hands it the options it sets.
    ''' </summary>
    Public DirectX_ As DirectXClass

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DirectX_ = New DirectXClass(Me, pic_DirectX, cmb_Zone, trk_Time, trk_Clipper, Options)
        DirectX_.InitializeGraphics()
    End Sub

    ''' <summary>
    ''' Shows the result of the analysis just run, TTAMdata_Result: the zone list ("(all zones)" and
    ''' each zone inside the building) and the time steps 0 to the last; choosing the first entry
    ''' frames the whole building and draws it.
    ''' </summary>
    Public Sub ShowResult()
        cmb_Zone.Items.Clear()
        cmb_Zone.Items.Add("(all zones)")
        For Each Zone_ In TTAMdata_Result.AllZones
            If Not Zone_.isOutside Then cmb_Zone.Items.Add(Zone_.Name)
        Next
        trk_Time.Maximum = Options.Analysis.AnalysisTime / Options.Analysis.TimeStepSmk
        cmb_Zone.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Another zone: the view frames it and draws it.
    ''' </summary>
    Private Sub cmb_Zone_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_Zone.SelectedIndexChanged
        If DirectX_ Is Nothing Then Exit Sub
        DirectX_.LookAt_Set()
        DirectX_.Render(cmb_Zone.SelectedItem)
    End Sub

    ''' <summary>
    ''' Another time, clipping or plan image setting: the view draws again.
    ''' </summary>
    Private Sub View_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trk_Time.ValueChanged, trk_Clipper.ValueChanged, chk_RenderImage.CheckedChanged
        If DirectX_ IsNot Nothing Then DirectX_.Render(cmb_Zone.SelectedItem)
    End Sub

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
            ShowResult()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Case")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnu_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Exit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The dialog stores its edits in Options, and hands them to the view, on OK; Restore gives
    ''' the program and the view the defaults.
    ''' </summary>
    Private Sub mnu_Options_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Options.Click
        Dim frmOptions As New frm_Options(Me, Options)
        frmOptions.ShowDialog()
        If frmOptions.Restore Then
            Options = New TTAMdataCls_00.cls_Options
            DirectX_.Options = Options
        End If
    End Sub

    Private Sub mnu_LicensePeriod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_LicensePeriod.Click
        Dim frmLicensePeriod As New frm_LicensePeriod
        frmLicensePeriod.ShowDialog()
    End Sub

End Class
