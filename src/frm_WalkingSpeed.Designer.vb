<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_WalkingSpeed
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
        Me.rad_PD7974 = New System.Windows.Forms.RadioButton
        Me.rad_Power = New System.Windows.Forms.RadioButton
        Me.txt_Power = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txt_FreeSpeed = New System.Windows.Forms.TextBox
        Me.lst_Speeds = New System.Windows.Forms.ListBox
        Me.cmd_OK = New System.Windows.Forms.Button
        Me.cmd_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'rad_PD7974
        '
        Me.rad_PD7974.AutoSize = True
        Me.rad_PD7974.Location = New System.Drawing.Point(12, 12)
        Me.rad_PD7974.Name = "rad_PD7974"
        Me.rad_PD7974.Size = New System.Drawing.Size(250, 17)
        Me.rad_PD7974.TabIndex = 0
        Me.rad_PD7974.Text = "PD 7974: speed falls on a sine of the density"
        '
        'rad_Power
        '
        Me.rad_Power.AutoSize = True
        Me.rad_Power.Location = New System.Drawing.Point(12, 36)
        Me.rad_Power.Name = "rad_Power"
        Me.rad_Power.Size = New System.Drawing.Size(230, 17)
        Me.rad_Power.TabIndex = 1
        Me.rad_Power.Text = "Speed falls by (density / max density) ^"
        '
        'txt_Power
        '
        Me.txt_Power.Location = New System.Drawing.Point(250, 35)
        Me.txt_Power.Name = "txt_Power"
        Me.txt_Power.Size = New System.Drawing.Size(50, 20)
        Me.txt_Power.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 66)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(180, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Speeds shown for a free speed (m/s):"
        '
        'txt_FreeSpeed
        '
        Me.txt_FreeSpeed.Location = New System.Drawing.Point(250, 63)
        Me.txt_FreeSpeed.Name = "txt_FreeSpeed"
        Me.txt_FreeSpeed.Size = New System.Drawing.Size(50, 20)
        Me.txt_FreeSpeed.TabIndex = 4
        Me.txt_FreeSpeed.Text = "1.2"
        '
        'lst_Speeds
        '
        Me.lst_Speeds.Location = New System.Drawing.Point(12, 92)
        Me.lst_Speeds.Name = "lst_Speeds"
        Me.lst_Speeds.Size = New System.Drawing.Size(288, 186)
        Me.lst_Speeds.TabIndex = 5
        '
        'cmd_OK
        '
        Me.cmd_OK.Location = New System.Drawing.Point(148, 288)
        Me.cmd_OK.Name = "cmd_OK"
        Me.cmd_OK.Size = New System.Drawing.Size(73, 24)
        Me.cmd_OK.TabIndex = 6
        Me.cmd_OK.Text = "OK"
        '
        'cmd_Cancel
        '
        Me.cmd_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmd_Cancel.Location = New System.Drawing.Point(227, 288)
        Me.cmd_Cancel.Name = "cmd_Cancel"
        Me.cmd_Cancel.Size = New System.Drawing.Size(73, 24)
        Me.cmd_Cancel.TabIndex = 7
        Me.cmd_Cancel.Text = "Cancel"
        '
        'frm_WalkingSpeed
        '
        Me.AcceptButton = Me.cmd_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmd_Cancel
        Me.ClientSize = New System.Drawing.Size(312, 324)
        Me.Controls.Add(Me.cmd_Cancel)
        Me.Controls.Add(Me.cmd_OK)
        Me.Controls.Add(Me.lst_Speeds)
        Me.Controls.Add(Me.txt_FreeSpeed)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txt_Power)
        Me.Controls.Add(Me.rad_Power)
        Me.Controls.Add(Me.rad_PD7974)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_WalkingSpeed"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Walking Speed"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rad_PD7974 As System.Windows.Forms.RadioButton
    Friend WithEvents rad_Power As System.Windows.Forms.RadioButton
    Friend WithEvents txt_Power As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_FreeSpeed As System.Windows.Forms.TextBox
    Friend WithEvents lst_Speeds As System.Windows.Forms.ListBox
    Friend WithEvents cmd_OK As System.Windows.Forms.Button
    Friend WithEvents cmd_Cancel As System.Windows.Forms.Button

End Class
