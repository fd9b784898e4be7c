Imports QUALARA
Imports SharpNeatLib.Maths
Imports Dist = QUALARA.cls_Data.cls_Distribution_

''' <summary>
''' The distributions job: samples of each type by Latin hypercube and Monte Carlo, and how the
''' analysis reads them back.
''' </summary>
Public Class DistributionTests

    <Fact>
    Public Sub Options_SampleEachPersonsHeightAndIncapacitationDose()
        Dim Options As New TTAMdataCls_00.cls_Options
        For i = 0 To Options.Analysis.Iterations - 1
            Assert.InRange(Options.Egress.P_height.GetValue(i), 1.4, 2.0)
            Assert.Equal(0.3, Options.Tenability.FED_Incapacitation.GetValue(i), 6)
        Next
    End Sub

    ''' <summary>
    ''' A and B are the type's own parameters (U/P, a/O, b, or the triangle's mode); Min..Max is the
    ''' clip range. Mean is the mean of the distribution clipped to it; the densest bin of width W
    ''' lies within W of Mode (NaN: no mode). The clip holds to the 0.001 grid of probabilities.
    ''' </summary>
    <Theory>
    <InlineData(Dist.DistributionType.Normal, 10, 2, 6, 14, 10, 10, 1)>
    <InlineData(Dist.DistributionType.LogNormal, 10, 2, 0, 30, 10, 9.43, 2)>
    <InlineData(Dist.DistributionType.Pareto, 1, 3, 0, 3, 1.385, 1, 0.5)>
    <InlineData(Dist.DistributionType.Exponential, 2, 0, 0, 6, 1.686, 0, 0.5)>
    <InlineData(Dist.DistributionType.Rayleigh, 2, 0, 1, 6, 2.704, 2, 1)>
    <InlineData(Dist.DistributionType.Uniform, 0, 0, 2, 6, 4, Double.NaN, 1)>
    <InlineData(Dist.DistributionType.Triangle, 3, 0, 0, 4, 2.333, 3, 0.5)>
    Public Sub Samples_KeepRangeMeanAndMode(ByVal Type As Dist.DistributionType, ByVal A As Double, ByVal B As Double, ByVal Min As Double, ByVal Max As Double, ByVal Mean As Double, ByVal Mode As Double, ByVal W As Double)
        For Each MonteCarlo In {False, True}
            Dim d As New Dist With {.Type = Type}
            Dim p As New Dist.Parameters With {.U = A, .P = B, .a = A, .O = B, .b = A, .Min = Min, .Max = Max, .Minimum = Min, .Maximum = Max, .MostLikely = A}
            d.Normal = p : d.LogNormal = p : d.Pareto = p : d.Exponential = p : d.Rayleigh = p : d.Uniform = p : d.Triangle = p
            Assert.NotNull(d.CalculateDistributionValues(1999, New FastRandom(7), MonteCarlo).FxResult)
            Dim v = d.It
            Assert.Equal(2000, v.Length)
            Assert.All(v, Sub(x) Assert.InRange(x, Min - 0.01 * (Max - Min), Max + 0.01 * (Max - Min)))
            Assert.InRange(v.Average, Mean - 0.1, Mean + 0.1)
            If Not Double.IsNaN(Mode) Then
                Dim Peak = v.GroupBy(Function(x) Math.Floor((x - Min) / W)).OrderByDescending(Function(g) g.Count).First.Key
                Assert.InRange(Min + (Peak + 0.5) * W, Mode - W, Mode + W)
            End If
            ' Latin hypercube values come out shuffled, not in quantile order.
            If Not MonteCarlo Then Assert.NotEqual(v.OrderBy(Function(x) x), v)
        Next
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub Discrete_KeepsTheTablesValuesAndShares(ByVal MonteCarlo As Boolean)
        Dim d As New Dist With {.Type = Dist.DistributionType.Discrete}
        ' Out of order, to show that each value keeps its own hits when the table is sorted.
        d.Discrete.ADataTable.Rows.Add(5, 1)
        d.Discrete.ADataTable.Rows.Add(1, 1)
        d.Discrete.ADataTable.Rows.Add(2, 2)
        d.CalculateDistributionValues(1999, New FastRandom(7), MonteCarlo)
        Assert.Equal(2000, d.It.Length)
        For Each Share In {(1.0, 0.25), (2.0, 0.5), (5.0, 0.25)}
            Assert.InRange(d.It.Count(Function(x) x = Share.Item1) / 2000, Share.Item2 - 0.03, Share.Item2 + 0.03)
        Next
        Assert.Equal(2000, d.It.Count(Function(x) x = 1 OrElse x = 2 OrElse x = 5))
    End Sub

    <Fact>
    Public Sub GetValue_UniqueWalksTheIterationsInTurn_ElseReadsTheOneAsked()
        Dim d As New Dist With {.It = {10, 11, 12, 13, 14}}
        Assert.Equal(12, d.GetValue(2))
        d.Unique = True
        Assert.Equal({11.0, 12, 13, 10, 11, 12, 13, 10}, Enumerable.Range(0, 8).Select(Function(i) d.GetValue(2)))
    End Sub

    <Fact>
    Public Sub GetValues_UniqueShufflesBySeedAndZone_ElseGivesTheSameOrder()
        Dim d As New Dist With {.Type = Dist.DistributionType.Uniform}
        d.CalculateDistributionValues(49, New FastRandom(3), False)
        Assert.Same(d.It, d.GetValues(1, 5))
        d.Unique = True
        Dim Zone1 = d.GetValues(1, 5)
        Assert.Equal(Zone1, d.GetValues(1, 5))
        Assert.Equal(d.It.OrderBy(Function(x) x), Zone1.OrderBy(Function(x) x))
        Assert.NotEqual(Zone1, d.GetValues(2, 5))
        Assert.NotEqual(Zone1, d.GetValues(1, 6))
        Assert.NotEqual(d.It, Zone1)
        ' Preloaded values are left as they are.
        Dim It = d.It
        d.Type = Dist.DistributionType.Preloaded
        Assert.Null(d.CalculateDistributionValues(49, New FastRandom(3), False).FxResult)
        Assert.Same(It, d.It)
    End Sub

    ''' <summary>
    ''' The exponential density is drawn as e^(-x/b) / b over its peak 1/b, inside its closed ends.
    ''' </summary>
    <Fact>
    Public Sub Exponential_DrawsItsDensity()
        Dim d As New Dist With {.Type = Dist.DistributionType.Exponential}
        d.Exponential = New Dist.Parameters With {.b = 2, .Min = 0, .Max = 6}
        Dim r = d.CalculateDistributionValues(99, New FastRandom(7), False)
        For i = 1 To 98
            Assert.Equal(Math.Exp(-r.xResult(i) / 2), r.FxResult(i), 4)
        Next
    End Sub
End Class
