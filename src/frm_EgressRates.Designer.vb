<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_EgressRates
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
        Me.pic_Graph = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.num_SlopeFactor = New System.Windows.Forms.NumericUpDown
        CType(Me.pic_Graph, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_SlopeFactor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pic_Graph
        '
        Me.pic_Graph.BackColor = System.Drawing.Color.White
        Me.pic_Graph.Location = New System.Drawing.Point(12, 12)
        Me.pic_Graph.Name = "pic_Graph"
        Me.pic_Graph.Size = New System.Drawing.Size(460, 300)
        Me.pic_Graph.TabIndex = 0
        Me.pic_Graph.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 326)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(200, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Slope factor (power of the sine curve):"
        '
        'num_SlopeFactor
        '
        Me.num_SlopeFactor.DecimalPlaces = 1
        Me.num_SlopeFactor.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.num_SlopeFactor.Location = New System.Drawing.Point(220, 324)
        Me.num_SlopeFactor.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.num_SlopeFactor.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.num_SlopeFactor.Name = "num_SlopeFactor"
        Me.num_SlopeFactor.Size = New System.Drawing.Size(60, 20)
        Me.num_SlopeFactor.TabIndex = 2
        Me.num_SlopeFactor.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'frm_EgressRates
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 356)
        Me.Controls.Add(Me.num_SlopeFactor)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pic_Graph)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frm_EgressRates"
        Me.ShowInTaskbar = False
        Me.Text = "Egress flow rates"
        CType(Me.pic_Graph, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_SlopeFactor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pic_Graph As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents num_SlopeFactor As System.Windows.Forms.NumericUpDown

End Class
