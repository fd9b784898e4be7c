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
        Me.mnu_Help = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_LicensePeriod = New System.Windows.Forms.ToolStripMenuItem
        Me.txt_Input = New System.Windows.Forms.TextBox
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_File, Me.mnu_Analysis, Me.mnu_Help})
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
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 662)
        Me.Controls.Add(Me.txt_Input)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "TTAM"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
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
    Friend WithEvents mnu_Help As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_LicensePeriod As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txt_Input As System.Windows.Forms.TextBox

End Class
