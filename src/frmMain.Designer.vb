<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.mnu_File = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Open = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Save = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Exit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Analysis = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Run = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Tools = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Options = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Help = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_LicensePeriod = New System.Windows.Forms.ToolStripMenuItem
        Me.txt_Input = New System.Windows.Forms.TextBox
        Me.pic_DirectX = New System.Windows.Forms.PictureBox
        Me.cmb_Zone = New System.Windows.Forms.ComboBox
        Me.trk_Time = New System.Windows.Forms.TrackBar
        Me.trk_Clipper = New System.Windows.Forms.TrackBar
        Me.chk_RenderImage = New System.Windows.Forms.CheckBox
        Me.MenuStrip1.SuspendLayout()
        CType(Me.pic_DirectX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trk_Time, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trk_Clipper, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_File, Me.mnu_Analysis, Me.mnu_Tools, Me.mnu_Help})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(984, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'mnu_File
        '
        Me.mnu_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Open, Me.mnu_Save, Me.mnu_Exit})
        Me.mnu_File.Name = "mnu_File"
        Me.mnu_File.Text = "&File"
        '
        'mnu_Open
        '
        Me.mnu_Open.Name = "mnu_Open"
        Me.mnu_Open.Text = "&Open..."
        '
        'mnu_Save
        '
        Me.mnu_Save.Name = "mnu_Save"
        Me.mnu_Save.Text = "&Save..."
        '
        'mnu_Exit
        '
        Me.mnu_Exit.Name = "mnu_Exit"
        Me.mnu_Exit.Text = "E&xit"
        '
        'mnu_Analysis
        '
        Me.mnu_Analysis.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Run})
        Me.mnu_Analysis.Name = "mnu_Analysis"
        Me.mnu_Analysis.Text = "&Analysis"
        '
        'mnu_Run
        '
        Me.mnu_Run.Name = "mnu_Run"
        Me.mnu_Run.Text = "&Run"
        '
        'mnu_Tools
        '
        Me.mnu_Tools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Options})
        Me.mnu_Tools.Name = "mnu_Tools"
        Me.mnu_Tools.Text = "&Tools"
        '
        'mnu_Options
        '
        Me.mnu_Options.Name = "mnu_Options"
        Me.mnu_Options.Text = "&Options..."
        '
        'mnu_Help
        '
        Me.mnu_Help.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_LicensePeriod})
        Me.mnu_Help.Name = "mnu_Help"
        Me.mnu_Help.Text = "&Help"
        '
        'mnu_LicensePeriod
        '
        Me.mnu_LicensePeriod.Name = "mnu_LicensePeriod"
        Me.mnu_LicensePeriod.Text = "&Licence period..."
        '
        'txt_Input
        '
        Me.txt_Input.Dock = System.Windows.Forms.DockStyle.Left
        Me.txt_Input.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.txt_Input.Location = New System.Drawing.Point(0, 24)
        Me.txt_Input.Multiline = True
        Me.txt_Input.Name = "txt_Input"
        Me.txt_Input.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txt_Input.Size = New System.Drawing.Size(360, 638)
        Me.txt_Input.TabIndex = 1
        Me.txt_Input.WordWrap = False
        '
        'pic_DirectX
        '
        Me.pic_DirectX.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pic_DirectX.BackColor = System.Drawing.Color.White
        Me.pic_DirectX.Location = New System.Drawing.Point(363, 27)
        Me.pic_DirectX.Name = "pic_DirectX"
        Me.pic_DirectX.Size = New System.Drawing.Size(618, 526)
        Me.pic_DirectX.TabIndex = 2
        Me.pic_DirectX.TabStop = False
        '
        'cmb_Zone
        '
        Me.cmb_Zone.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmb_Zone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Zone.Location = New System.Drawing.Point(363, 565)
        Me.cmb_Zone.Name = "cmb_Zone"
        Me.cmb_Zone.Size = New System.Drawing.Size(150, 21)
        Me.cmb_Zone.TabIndex = 3
        '
        'trk_Time
        '
        Me.trk_Time.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trk_Time.Location = New System.Drawing.Point(519, 559)
        Me.trk_Time.Maximum = 0
        Me.trk_Time.Name = "trk_Time"
        Me.trk_Time.Size = New System.Drawing.Size(462, 45)
        Me.trk_Time.TabIndex = 4
        Me.trk_Time.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'trk_Clipper
        '
        Me.trk_Clipper.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trk_Clipper.Location = New System.Drawing.Point(519, 610)
        Me.trk_Clipper.Maximum = 100
        Me.trk_Clipper.Minimum = 1
        Me.trk_Clipper.Name = "trk_Clipper"
        Me.trk_Clipper.Size = New System.Drawing.Size(462, 45)
        Me.trk_Clipper.TabIndex = 6
        Me.trk_Clipper.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trk_Clipper.Value = 5
        '
        'chk_RenderImage
        '
        Me.chk_RenderImage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chk_RenderImage.Location = New System.Drawing.Point(363, 614)
        Me.chk_RenderImage.Name = "chk_RenderImage"
        Me.chk_RenderImage.Size = New System.Drawing.Size(150, 24)
        Me.chk_RenderImage.TabIndex = 5
        Me.chk_RenderImage.Text = "Plan images"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 662)
        Me.Controls.Add(Me.pic_DirectX)
        Me.Controls.Add(Me.cmb_Zone)
        Me.Controls.Add(Me.trk_Time)
        Me.Controls.Add(Me.chk_RenderImage)
        Me.Controls.Add(Me.trk_Clipper)
        Me.Controls.Add(Me.txt_Input)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "TTAM"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.pic_DirectX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trk_Time, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trk_Clipper, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnu_File As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Analysis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Run As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Tools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Options As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Help As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_LicensePeriod As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents txt_Input As System.Windows.Forms.TextBox
    Friend WithEvents pic_DirectX As System.Windows.Forms.PictureBox
    Friend WithEvents cmb_Zone As System.Windows.Forms.ComboBox
    Friend WithEvents trk_Time As System.Windows.Forms.TrackBar
    Friend WithEvents trk_Clipper As System.Windows.Forms.TrackBar
    Friend WithEvents chk_RenderImage As System.Windows.Forms.CheckBox

End Class
