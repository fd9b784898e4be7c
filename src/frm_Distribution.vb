''' <summary>
''' Edits one distribution: its name, type and the parameters that type reads, and shows the
''' values CalculateDistributionValues gives it for the options' iterations, seed and sampling.
''' </summary>
Public Class frm_Distribution

    Private Distribution As cls_Data.cls_Distribution_
    Private Options As cls_Options

    ''' <summary>
    ''' The Parameters fields each type reads, each with its label, in DistributionType order.
    ''' Discrete reads its table of values and hits instead. Preloaded (values loaded, not
    ''' defined) is not offered.
    ''' </summary>
    Private Shared ReadOnly TypeParameters()() As String = { _
        ({"U", "Mean", "P", "Standard deviation", "Min", "Lowest value", "Max", "Highest value"}), _
        ({"U", "Mean", "P", "Standard deviation", "Min", "Lowest value", "Max", "Highest value"}), _
        ({"a", "Scale a", "O", "Shape O", "Offset", "Offset", "Min", "Lowest value", "Max", "Highest value"}), _
        ({"b", "Mean b", "Offset", "Offset", "Min", "Lowest value", "Max", "Highest value"}), _
        ({"b", "Mode b", "Offset", "Offset", "Min", "Lowest value", "Max", "Highest value"}), _
        ({"Min", "Lowest value", "Max", "Highest value"}), _
        ({"Minimum", "Minimum", "MostLikely", "Most likely", "Maximum", "Maximum", "Offset", "Offset", "Min", "Lowest value", "Max", "Highest value"}), _
        New String() {}}

    ''' <summary>
    ''' FixedName keeps the name of a distribution that the options hold under its own field.
    ''' </summary>
    Public Sub New(ByVal Distribution_ As cls_Data.cls_Distribution_, ByVal FixedName As Boolean, ByVal Options_ As cls_Options)
        InitializeComponent()
        Distribution = Distribution_
        Options = Options_
        txt_Name.Text = Distribution.Name
        txt_Name.ReadOnly = FixedName
        cmb_Type.Items.AddRange([Enum].GetNames(GetType(cls_Data.cls_Distribution_.DistributionType)).Take(TypeParameters.Length).ToArray)
        cmb_Type.SelectedIndex = Distribution.Type
        ShowValues()
    End Sub

    ''' <summary>
    ''' Fills the grid with the chosen type's parameters as the distribution holds them.
    ''' </summary>
    Private Sub cmb_Type_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_Type.SelectedIndexChanged
        dgv_Parameters.DataSource = Nothing
        dgv_Parameters.Columns.Clear()
        dgv_Parameters.AllowUserToAddRows = cmb_Type.SelectedIndex = cls_Data.cls_Distribution_.DistributionType.Discrete
        If dgv_Parameters.AllowUserToAddRows Then
            ' Unbound: under Mono a grid bound to a table loses the rows a user adds.
            dgv_Parameters.Columns.Add("Value", "Value")
            dgv_Parameters.Columns.Add("Hits", "Hits")
            For Each Row As DataRow In Distribution.Discrete.ADataTable.Rows
                dgv_Parameters.Rows.Add(Row.ItemArray)
            Next
            Exit Sub
        End If
        Dim Table As New DataTable
        Table.Columns.Add("Parameter", GetType(String)).ReadOnly = True
        Table.Columns.Add("Value", GetType(Double))
        Dim Fields() As String = TypeParameters(cmb_Type.SelectedIndex)
        Dim Values As Object = GetType(cls_Data.cls_Distribution_).GetField(cmb_Type.Text).GetValue(Distribution)
        For i = 0 To Fields.Length - 1 Step 2
            Table.Rows.Add(Fields(i + 1), GetType(cls_Data.cls_Distribution_.Parameters).GetField(Fields(i)).GetValue(Values))
        Next
        dgv_Parameters.DataSource = Table
    End Sub

    ''' <summary>
    ''' Stores the name, type and parameters in the distribution.
    ''' </summary>
    Private Sub Apply()
        dgv_Parameters.EndEdit()
        Dim Table As DataTable = dgv_Parameters.DataSource
        Distribution.Name = txt_Name.Text
        Distribution.Type = cmb_Type.SelectedIndex
        If Distribution.Type = cls_Data.cls_Distribution_.DistributionType.Discrete Then
            ' The rows that hold a value, converted to the table's Doubles; an empty cell is DBNull.
            Table = Distribution.Discrete.ADataTable.Clone
            For Each Row As DataGridViewRow In dgv_Parameters.Rows
                Dim Cells() As Object = Row.Cells.Cast(Of DataGridViewCell).Select(Function(c) If(Convert.ToString(c.Value) = "", DBNull.Value, c.Value)).ToArray
                If Cells.Any(Function(v) v IsNot DBNull.Value) Then Table.Rows.Add(Cells)
            Next
            Distribution.Discrete.ADataTable = Table
            Exit Sub
        End If
        Dim Field As System.Reflection.FieldInfo = GetType(cls_Data.cls_Distribution_).GetField(cmb_Type.Text)
        ' As ValueType, not Object, so that Visual Basic hands SetValue the boxed Parameters, not a copy.
        Dim Values As ValueType = Field.GetValue(Distribution)
        For r = 0 To Table.Rows.Count - 1
            GetType(cls_Data.cls_Distribution_.Parameters).GetField(TypeParameters(Distribution.Type)(2 * r)).SetValue(Values, CDbl(Table.Rows(r)(1)))
        Next
        Field.SetValue(Distribution, Values)
    End Sub

    Private Sub ShowValues()
        Distribution.CalculateDistributionValues(Options.Analysis.Iterations, New SharpNeatLib.Maths.FastRandom(Options.Analysis.Seed), Options.Analysis.Monte)
        lst_Values.Items.Clear()
        lab_Summary.Text = ""
        If Distribution.It Is Nothing Then Exit Sub
        For Each Value In Distribution.It
            lst_Values.Items.Add(Format(Value, "0.####"))
        Next
        lab_Summary.Text = Distribution.It.Length & " values (" & If(Options.Analysis.Monte, "Monte Carlo", "Latin hypercube") & "): mean " & Format(Distribution.It.Average, "0.###") & ", " & Format(Distribution.It.Min, "0.###") & " to " & Format(Distribution.It.Max, "0.###")
    End Sub

    ''' <summary>
    ''' Stores the edits and shows the values they give.
    ''' </summary>
    Private Sub cmd_Calculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Calculate.Click
        Try
            Apply()
            ShowValues()
        Catch ex As Exception
            MsgBox("An input error has been found, please correct: " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub cmd_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_OK.Click
        Try
            Apply()
            ShowValues()
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MsgBox("An input error has been found, please correct: " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
