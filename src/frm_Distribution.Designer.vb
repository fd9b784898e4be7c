<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Distribution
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
        Me.txt_Name = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmb_Type = New System.Windows.Forms.ComboBox
        Me.dgv_Parameters = New System.Windows.Forms.DataGridView
        Me.lst_Values = New System.Windows.Forms.ListBox
        Me.lab_Summary = New System.Windows.Forms.Label
        Me.cmd_Calculate = New System.Windows.Forms.Button
        Me.cmd_OK = New System.Windows.Forms.Button
        Me.cmd_Cancel = New System.Windows.Forms.Button
        CType(Me.dgv_Parameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Name:"
        '
        'txt_Name
        '
        Me.txt_Name.Location = New System.Drawing.Point(60, 12)
        Me.txt_Name.Name = "txt_Name"
        Me.txt_Name.Size = New System.Drawing.Size(200, 20)
        Me.txt_Name.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(34, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Type:"
        '
        'cmb_Type
        '
        Me.cmb_Type.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Type.Location = New System.Drawing.Point(60, 39)
        Me.cmb_Type.Name = "cmb_Type"
        Me.cmb_Type.Size = New System.Drawing.Size(200, 21)
        Me.cmb_Type.TabIndex = 3
        '
        'dgv_Parameters
        '
        Me.dgv_Parameters.AllowUserToAddRows = False
        Me.dgv_Parameters.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv_Parameters.Location = New System.Drawing.Point(12, 70)
        Me.dgv_Parameters.Name = "dgv_Parameters"
        Me.dgv_Parameters.RowHeadersVisible = False
        Me.dgv_Parameters.Size = New System.Drawing.Size(248, 230)
        Me.dgv_Parameters.TabIndex = 4
        '
        'lst_Values
        '
        Me.lst_Values.Location = New System.Drawing.Point(275, 12)
        Me.lst_Values.Name = "lst_Values"
        Me.lst_Values.Size = New System.Drawing.Size(150, 288)
        Me.lst_Values.TabIndex = 5
        '
        'lab_Summary
        '
        Me.lab_Summary.Location = New System.Drawing.Point(12, 308)
        Me.lab_Summary.Name = "lab_Summary"
        Me.lab_Summary.Size = New System.Drawing.Size(413, 30)
        Me.lab_Summary.TabIndex = 6
        '
        'cmd_Calculate
        '
        Me.cmd_Calculate.Location = New System.Drawing.Point(12, 345)
        Me.cmd_Calculate.Name = "cmd_Calculate"
        Me.cmd_Calculate.Size = New System.Drawing.Size(80, 24)
        Me.cmd_Calculate.TabIndex = 7
        Me.cmd_Calculate.Text = "Calculate"
        '
        'cmd_OK
        '
        Me.cmd_OK.Location = New System.Drawing.Point(264, 345)
        Me.cmd_OK.Name = "cmd_OK"
        Me.cmd_OK.Size = New System.Drawing.Size(73, 24)
        Me.cmd_OK.TabIndex = 8
        Me.cmd_OK.Text = "OK"
        '
        'cmd_Cancel
        '
        Me.cmd_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmd_Cancel.Location = New System.Drawing.Point(352, 345)
        Me.cmd_Cancel.Name = "cmd_Cancel"
        Me.cmd_Cancel.Size = New System.Drawing.Size(73, 24)
        Me.cmd_Cancel.TabIndex = 9
        Me.cmd_Cancel.Text = "Cancel"
        '
        'frm_Distribution
        '
        Me.AcceptButton = Me.cmd_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmd_Cancel
        Me.ClientSize = New System.Drawing.Size(437, 381)
        Me.Controls.Add(Me.cmd_Cancel)
        Me.Controls.Add(Me.cmd_OK)
        Me.Controls.Add(Me.cmd_Calculate)
        Me.Controls.Add(Me.lab_Summary)
        Me.Controls.Add(Me.lst_Values)
        Me.Controls.Add(Me.dgv_Parameters)
        Me.Controls.Add(Me.cmb_Type)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txt_Name)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_Distribution"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Distribution"
        CType(Me.dgv_Parameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_Name As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmb_Type As System.Windows.Forms.ComboBox
    Friend WithEvents dgv_Parameters As System.Windows.Forms.DataGridView
    Friend WithEvents lst_Values As System.Windows.Forms.ListBox
    Friend WithEvents lab_Summary As System.Windows.Forms.Label
    Friend WithEvents cmd_Calculate As System.Windows.Forms.Button
    Friend WithEvents cmd_OK As System.Windows.Forms.Button
    Friend WithEvents cmd_Cancel As System.Windows.Forms.Button

End Class
