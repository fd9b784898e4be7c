<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_DetecionPhasedEgress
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
        Me.chk_AddDetectionToPremovement = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmd_OK = New System.Windows.Forms.Button
        Me.cmd_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'chk_AddDetectionToPremovement
        '
        Me.chk_AddDetectionToPremovement.AutoSize = True
        Me.chk_AddDetectionToPremovement.Location = New System.Drawing.Point(12, 12)
        Me.chk_AddDetectionToPremovement.Name = "chk_AddDetectionToPremovement"
        Me.chk_AddDetectionToPremovement.Size = New System.Drawing.Size(230, 17)
        Me.chk_AddDetectionToPremovement.TabIndex = 0
        Me.chk_AddDetectionToPremovement.Text = "Add detection to the pre-movement phase"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(330, 56)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Ticked: nobody in a zone starts to move until the fire is detected there, when the smoke layer has filled the percentage set on the Egress tab; then all leave at once. Not ticked: pre-movement times count from the start."
        '
        'cmd_OK
        '
        Me.cmd_OK.Location = New System.Drawing.Point(190, 100)
        Me.cmd_OK.Name = "cmd_OK"
        Me.cmd_OK.Size = New System.Drawing.Size(73, 24)
        Me.cmd_OK.TabIndex = 2
        Me.cmd_OK.Text = "OK"
        '
        'cmd_Cancel
        '
        Me.cmd_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmd_Cancel.Location = New System.Drawing.Point(269, 100)
        Me.cmd_Cancel.Name = "cmd_Cancel"
        Me.cmd_Cancel.Size = New System.Drawing.Size(73, 24)
        Me.cmd_Cancel.TabIndex = 3
        Me.cmd_Cancel.Text = "Cancel"
        '
        'frm_DetecionPhasedEgress
        '
        Me.AcceptButton = Me.cmd_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmd_Cancel
        Me.ClientSize = New System.Drawing.Size(354, 136)
        Me.Controls.Add(Me.cmd_Cancel)
        Me.Controls.Add(Me.cmd_OK)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chk_AddDetectionToPremovement)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_DetecionPhasedEgress"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Detection & Phased Egress Strategy"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chk_AddDetectionToPremovement As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmd_OK As System.Windows.Forms.Button
    Friend WithEvents cmd_Cancel As System.Windows.Forms.Button

End Class
