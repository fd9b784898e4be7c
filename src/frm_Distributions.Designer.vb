<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Distributions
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.lst_Distributions = New System.Windows.Forms.ListBox
        Me.cmd_Add = New System.Windows.Forms.Button
        Me.cmd_Edit = New System.Windows.Forms.Button
        Me.cmd_Remove = New System.Windows.Forms.Button
        Me.cmd_Close = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(300, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Zones name these distributions for their walking speeds (m/s) and pre-movement times (s)."
        '
        'lst_Distributions
        '
        Me.lst_Distributions.Location = New System.Drawing.Point(12, 42)
        Me.lst_Distributions.Name = "lst_Distributions"
        Me.lst_Distributions.Size = New System.Drawing.Size(210, 160)
        Me.lst_Distributions.TabIndex = 1
        '
        'cmd_Add
        '
        Me.cmd_Add.Location = New System.Drawing.Point(232, 42)
        Me.cmd_Add.Name = "cmd_Add"
        Me.cmd_Add.Size = New System.Drawing.Size(80, 24)
        Me.cmd_Add.TabIndex = 2
        Me.cmd_Add.Text = "Add..."
        '
        'cmd_Edit
        '
        Me.cmd_Edit.Location = New System.Drawing.Point(232, 72)
        Me.cmd_Edit.Name = "cmd_Edit"
        Me.cmd_Edit.Size = New System.Drawing.Size(80, 24)
        Me.cmd_Edit.TabIndex = 3
        Me.cmd_Edit.Text = "Edit..."
        '
        'cmd_Remove
        '
        Me.cmd_Remove.Location = New System.Drawing.Point(232, 102)
        Me.cmd_Remove.Name = "cmd_Remove"
        Me.cmd_Remove.Size = New System.Drawing.Size(80, 24)
        Me.cmd_Remove.TabIndex = 4
        Me.cmd_Remove.Text = "Remove"
        '
        'cmd_Close
        '
        Me.cmd_Close.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmd_Close.Location = New System.Drawing.Point(232, 178)
        Me.cmd_Close.Name = "cmd_Close"
        Me.cmd_Close.Size = New System.Drawing.Size(80, 24)
        Me.cmd_Close.TabIndex = 5
        Me.cmd_Close.Text = "Close"
        '
        'frm_Distributions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmd_Close
        Me.ClientSize = New System.Drawing.Size(324, 214)
        Me.Controls.Add(Me.cmd_Close)
        Me.Controls.Add(Me.cmd_Remove)
        Me.Controls.Add(Me.cmd_Edit)
        Me.Controls.Add(Me.cmd_Add)
        Me.Controls.Add(Me.lst_Distributions)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_Distributions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Distributions"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lst_Distributions As System.Windows.Forms.ListBox
    Friend WithEvents cmd_Add As System.Windows.Forms.Button
    Friend WithEvents cmd_Edit As System.Windows.Forms.Button
    Friend WithEvents cmd_Remove As System.Windows.Forms.Button
    Friend WithEvents cmd_Close As System.Windows.Forms.Button

End Class
