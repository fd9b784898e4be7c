' Builds a configurable probability distribution that yields one sampled value per simulation
' iteration, plus the curves needed to chart it. CalculateDistributionValues must run first. It
' sizes It to Its + 1 entries and fills it by inverse-transform sampling of the chosen type,
' clipped to that type's bounds. The draws are either random or evenly spaced probabilities that
' are then put in random order, and the method returns density and cumulative points for a chart.
' The discrete type gets its values and weights from a table through CalculateDiscreteData, while
' the Preloaded type leaves It as it is. GetValue and GetValues then read It per iteration or per
' zone, and GetValues reshuffles the whole set for each zone when Unique is set.
Imports TTAM
Imports BuildingQRARandom
Imports System.Math

Namespace Global.QUALARA
''' <summary>
''' Serves here only as the enclosing class of the distribution type.
''' </summary>
Public Class cls_Data


    ''' <summary>
    ''' Holds one named distribution: its type, one parameter set per type, and It, the sampled
    ''' values that CalculateDistributionValues fills and GetValue and GetValues read.
    ''' </summary>
    <Serializable()> Public Class cls_Distribution_
        Public Name As String = "Distribution 0"
        ''' <summary>
        ''' Chooses which Parameters field and which branch of CalculateDistributionValues apply;
        ''' Preloaded makes that method return at once and leave It untouched.
        ''' </summary>
        Public Type As DistributionType = DistributionType.Normal
        ''' <summary>
        ''' When True, GetValue cycles through It instead of indexing by iteration, and GetValues
        ''' returns a per-zone shuffled copy.
        ''' </summary>
        Public Unique As Boolean = False
        Public SummaryText As String = "(Add comments here)"
        ''' <summary>
        ''' Sample values indexed 0 to Its once CalculateDistributionValues has run, so it holds Its
        ''' + 1 entries; it is Nothing until then unless set directly.
        ''' </summary>
        Public It() As Double

        ''' <summary>
        ''' With Unique off, returns the value for the given iteration, which must lie within the
        ''' bounds of It.
        ''' </summary>
        Public Function GetValue(ByVal Iteration As Integer) As Double
            ' With Unique on, the iteration is ignored: this Static counter survives between calls
            ' on this instance and advances before each read, wrapping to 0 once it passes
            ' UBound(It) - 1. For It(0 To 3), successive calls give It(1), It(2), It(0), It(1) and
            ' so on.
            Static j As Integer
            If Unique Then
                j += 1
                If j > UBound(It) - 1 Then j = 0
                Return It(j)
            Else
                Return It(Iteration)
            End If
        End Function
        ''' <summary>
        ''' With Unique on, returns a new array holding the values of It in an order fixed by Seed
        ''' and ZoneNumber, so each zone gets its own repeatable ordering. With Unique off, every
        ''' zone receives It itself, so writing to the result writes to It.
        ''' </summary>
        Public Function GetValues(ByVal ZoneNumber As Integer, ByVal Seed As Integer) As Double()
            If Unique Then
                ' Adding 1 stops zone 0 from multiplying the seed by zero, which would give that
                ' zone the same ordering for every Seed.
                Dim rnd As New SharpNeatLib.Maths.FastRandom(Seed * (ZoneNumber + 1))
                Dim RndItList As New List(Of RandomiseSquence)
                Dim i As Integer
                For i = 0 To It.Length - 1
                    ' Each value is paired with a random key; sorting by key and reading the
                    ' values back is a shuffle that keeps every value exactly once.
                    RndItList.Add(New RandomiseSquence(It(i), rnd.NextDouble))
                Next
                RndItList.Sort(AddressOf SortRandom)
                i = 0
                Dim Iterations(It.Length - 1) As Double
                For Each sq As RandomiseSquence In RndItList
                    Iterations(i) = sq.Value
                    i += 1
                Next
                Return Iterations
            Else
                Return It
            End If
        End Function
        ''' <summary>
        ''' Pairs a sample with the random key that SortRandom orders by; all three shuffles in this
        ''' class use it.
        ''' </summary>
        Private Class RandomiseSquence
            Public Value As Double
            Public RndValue As Double
            Public Sub New(ByVal aValue As Double, aRnd As Double)
                Value = aValue
                RndValue = aRnd
            End Sub
        End Class
        ''' <summary>
        ''' One set of settings shared by all types, of which each type reads only some fields. Max
        ''' and Min are the bounds sampling is clipped or truncated to; the triangle keeps its shape
        ''' in Minimum, Maximum and MostLikely and its truncation in Min and Max.
        ''' </summary>
        <Serializable()> Public Structure Parameters
            ''' <summary>
            ''' Mean and standard deviation for the normal and log-normal types.
            ''' </summary>
            Public U As Double
            Public P As Double
            Public Max As Double
            Public Min As Double

            ' for pareto
            Public a As Double
            ''' <summary>
            ''' Shape exponent of the Pareto type, which uses a as its scale.
            ''' </summary>
            Public O As Double
            ''' <summary>
            ''' Scale for the exponential and Rayleigh types. Offset is added to every sample of the
            ''' Pareto, exponential, Rayleigh and triangle types, but not to the plotted density
            ''' grid.
            ''' </summary>
            Public b As Double
            Public Offset As Double

            ' for triangle
            Public Minimum As Double
            Public Maximum As Double
            Public MostLikely As Double
            ''' <summary>
            ''' Value and Hits table read by CalculateDiscreteData; the constructor creates it only
            ''' for the Discrete field.
            ''' </summary>
            Public ADataTable As DataTable
        End Structure
        ''' <summary>
        ''' Each type keeps its own parameter set, so switching Type does not lose the settings of
        ''' the others.
        ''' </summary>
        Public Normal As New Parameters
        Public LogNormal As New Parameters
        Public Pareto As New Parameters
        Public Exponential As New Parameters
        Public Rayleigh As New Parameters
        Public Uniform As New Parameters
        Public Triangle As New Parameters
        Public Discrete As New Parameters

        Public Enum DistributionType
            Normal
            LogNormal
            Pareto
            Exponential
            Rayleigh
            Uniform
            Triangle
            Discrete
            Preloaded
        End Enum
        ''' <summary>
        ''' Chart data returned by the calculations. xResult and FxResult give the density curve;
        ''' xCumResult and FxCumResult give each sample against the probability it was drawn from.
        ''' Elements are Object because the discrete case stores formatted text in the x arrays.
        ''' </summary>
        Public Structure GraphicObjects
            Public xResult() As Object
            Public FxResult() As Object
            Public xCumResult() As Object
            Public FxCumResult() As Object
        End Structure
        ''' <summary>
        ''' One bin of the log-normal lookup table: the bin midpoint, its density, the running sum,
        ''' and that sum as a share of the total.
        ''' </summary>
        Public Structure AllDistData
            Public Value As Double
            Public Hits As Double
            Public CumHits As Double
            Public PercentCumHits As Double
        End Structure
        ''' <summary>
        ''' Same layout as AllDistData, used for the rows of the discrete table.
        ''' </summary>
        <Serializable()> Public Structure DataValueStructure
            Public Value As Double
            Public Hits As Double
            Public CumHits As Double
            Public PercentCumHits As Double
        End Structure
        ''' <summary>
        ''' Sets defaults for every type so any Type can be calculated straight away; an empty
        ''' CaseName keeps the default name.
        ''' </summary>
        Public Sub New(Optional ByVal CaseName As String = "")
            If CaseName <> "" Then
                Name = CaseName
            End If
            Normal.U = 0
            Normal.P = 1
            Normal.Max = 5
            Normal.Min = -5
            LogNormal.U = 1
            LogNormal.P = 1
            LogNormal.Max = 20
            LogNormal.Min = 0

            Pareto.a = 1
            Pareto.O = 2
            Pareto.Max = 10
            Pareto.Min = 0
            Pareto.Offset = 0

            Exponential.b = 1
            Exponential.Max = 10
            Exponential.Min = 0
            Exponential.Offset = 0

            Rayleigh.b = 1
            Rayleigh.Max = 10
            Rayleigh.Min = 0
            Rayleigh.Offset = 0

            Uniform.Max = 1
            Uniform.Min = 0

            Triangle.Minimum = 0
            Triangle.Maximum = 1
            Triangle.MostLikely = 0.5
            Triangle.Max = 1
            Triangle.Min = 0

            ' Creates the discrete table with two Double columns, which CalculateDiscreteData
            ' reads by position: value first, hits second.
            Discrete.ADataTable = New DataTable
            Discrete.ADataTable.Columns.Add("Value", System.Type.GetType("System.Double"))
            Discrete.ADataTable.Columns.Add("Hits", System.Type.GetType("System.Double"))

        End Sub

        ''' <summary>
        ''' Turns the discrete table into a cumulative step distribution and fills It(0 To its) by
        ''' inverse lookup. It returns one chart point per table row rather than its + 1 points. An
        ''' empty table returns a GraphicObjects with no arrays and leaves It all zeros, and any
        ''' exception returns Nothing.
        ''' </summary>
        Protected Function CalculateDiscreteData(ByVal its As Integer, ByVal Rnd As SharpNeatLib.Maths.FastRandom, ByVal MonteCarlo As Boolean) As GraphicObjects
            'this function calculates the number of values in a certain range
            Dim r As GraphicObjects
            Dim i As Integer
            Dim n As Integer
            Dim DV() As DataValueStructure
            Try
                ReDim DV(0)
                If Discrete.ADataTable.Rows.Count - 1 < 0 Then Return r
                Dim aValues(Discrete.ADataTable.Rows.Count - 1) As Double
                Dim aHits(Discrete.ADataTable.Rows.Count - 1) As Double
                If Discrete.ADataTable.Rows.Count = 0 Then Return r
                For i = 0 To Discrete.ADataTable.Rows.Count - 1
                    ' Blank cells count as 0, so a row without hits adds nothing to the weights.
                    If Discrete.ADataTable.Rows(i).ItemArray(0) Is DBNull.Value Then
                        aValues(i) = 0
                    Else
                        aValues(i) = Discrete.ADataTable.Rows(i).Item(0)
                    End If
                    If Discrete.ADataTable.Rows(i).ItemArray(1) Is DBNull.Value Then
                        aHits(i) = 0
                    Else
                        aHits(i) = Discrete.ADataTable.Rows(i).ItemArray(1)
                    End If
                Next
                ' Sorts values ascending and moves each hit count with its value, so the
                ' cumulative sums below run in value order.
                Array.Sort(aValues, aHits)
                For i = 0 To Discrete.ADataTable.Rows.Count - 1
                    ReDim Preserve DV(i)
                    DV(i).Value = aValues(i)
                    DV(i).Hits = aHits(i)
                    If i > 0 Then
                        DV(i).CumHits = DV(i - 1).CumHits + DV(i).Hits
                    Else
                        DV(i).CumHits = DV(i).Hits
                    End If
                Next
                For i = 0 To UBound(DV)
                    ' Shares of the grand total, so the last row is 1 whenever total hits are
                    ' positive. Example: values 1, 2, 3 with hits 1, 2, 1 give CumHits 1, 3, 4 and
                    ' shares 0.25, 0.75, 1.
                    DV(i).PercentCumHits = DV(i).CumHits / DV(UBound(DV)).CumHits
                Next
                ReDim r.xResult(UBound(DV))
                ReDim r.FxResult(UBound(DV))
                ReDim r.xCumResult(UBound(DV))
                ReDim r.FxCumResult(UBound(DV))
                For i = 0 To UBound(DV)
                    r.xResult(i) = Format(DV(i).Value, "0.00E+00")
                    ' FxResult is each row's share of the total hits and FxCumResult its
                    ' cumulative share; unlike the continuous types, these are not scaled to a
                    ' peak of 1.
                    r.FxResult(i) = DV(i).Hits / DV(UBound(DV)).CumHits

                    r.xCumResult(i) = Format(DV(i).Value, "0.00E+00")
                    r.FxCumResult(i) = DV(i).PercentCumHits

                Next

                Dim value As Double
                For i = 0 To its
                    If MonteCarlo Then
                        value = Rnd.NextDouble
                    Else
                        ' Stratified draw (i + 0.5)/(its + 1), as for the other types.
                        value = (i + 1) / (its + 1) - 0.5 / (its + 1)
                    End If
                    ' Inverse lookup: a draw goes to the first row whose cumulative share reaches
                    ' it. With the example shares and its = 3, the stratified draws 0.125, 0.375,
                    ' 0.625 and 0.875 give 1, 2, 2 and 3.
                    If value <= DV(0).PercentCumHits Then
                        It(i) = DV(0).Value
                    Else
                        For n = 1 To UBound(DV)
                            If value > DV(n - 1).PercentCumHits And value <= DV(n).PercentCumHits Then
                                It(i) = DV(n).Value
                                Exit For
                            End If
                        Next

                    End If
                Next
                ' Stratified draws come out in ascending order, so they are shuffled with keys
                ' from Rnd before use, as the continuous types do.
                If MonteCarlo = False Then
                    Dim RndItList As New List(Of RandomiseSquence)
                    For i = 0 To its
                        RndItList.Add(New RandomiseSquence(It(i), Rnd.NextDouble))
                    Next
                    RndItList.Sort(AddressOf SortRandom)
                    i = 0
                    For Each sq As RandomiseSquence In RndItList
                        It(i) = sq.Value
                        i += 1
                    Next
                End If
                Return r
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Preloaded returns Nothing before It is touched; every other type resizes It to Its + 1
        ''' entries, discarding earlier samples. For continuous types the density is evaluated on an
        ''' even grid between the bounds, while It and xCumResult get samples from the inverse CDF
        ''' over the clipped range. An exception shows a message box and returns Nothing, leaving It
        ''' as far as it got.
        ''' </summary>
        Public Function CalculateDistributionValues(ByVal Its As Integer, ByVal Rnd As SharpNeatLib.Maths.FastRandom, ByVal MonteCarlo As Boolean) As GraphicObjects
            ' If there is no Monte Carlo simulation the values of the iterations are stored and fed into a generic random sequence generator to 
            ' ensure that the same values are used for all zones in a given iteration ..ie you dont call a random generator 100 times for say zone 1, then 1000 times for zone 2
            'ref: Computer generated Random Vectors, CI Bauer, insurance: Mathematics and Economics 8 (1989) 229-239
            If Type = DistributionType.Preloaded Then Return Nothing
            ' It is sized before the Discrete branch so that CalculateDiscreteData writes into
            ' It(0 To Its).
            ReDim It(Its)
            If Type = DistributionType.Discrete Then Return CalculateDiscreteData(Its, Rnd, MonteCarlo)

            Dim r As New GraphicObjects
            ReDim r.xResult(Its)
            ReDim r.FxResult(Its)
            ReDim r.xCumResult(Its)
            ReDim r.FxCumResult(Its)
            Dim i As Integer
            Dim x As Double
            Dim y As Double
            Dim O As Double
            Dim poffset As Double

            ' Bin table used only by the log-normal case.
            Dim distData() As AllDistData
            Try
                Select Case Type
                    Case DistributionType.Normal

                        Dim min, max, OneStandarddevLHS, OneStandarddevRHS As Double
                        Dim xp, mean, stdDev As Double
                        mean = Normal.U
                        ' A negative standard deviation is stored back as 0, so the field itself
                        ' changes.
                        If Normal.P < 0 Then Normal.P = 0
                        stdDev = Normal.P
                        max = Normal.Max
                        min = Normal.Min
                        ' These become the cumulative probabilities at Min and Max, and draws are
                        ' squeezed between them so samples follow the normal truncated to that
                        ' range. They stay 0 and 1 when no step of the 0.001 scans reaches the
                        ' bound.
                        OneStandarddevRHS = 1
                        OneStandarddevLHS = 0
                        Dim p As Double
                        ' Scans upward in steps of 0.001 for the first quantile at or above Max
                        ' and keeps the step before it. With mean 0, standard deviation 1 and Max
                        ' 1 this stops at 0.842 and gives 0.841, and the downward scan with Min -1
                        ' gives 0.159. The defaults of plus and minus 5 are never reached, so the
                        ' full 0 to 1 range is kept.
                        For i = 1 To 998
                            p = i / 1000
                            xp = stdDev * erf(p) + mean
                            If xp >= max Then
                                OneStandarddevRHS = (i - 1) / 1000
                                Exit For
                            End If
                        Next
                        For i = 999 To 1 Step -1
                            p = i / 1000
                            xp = stdDev * erf(p) + mean
                            If xp <= min Then
                                OneStandarddevLHS = (i + 1) / 1000
                                Exit For
                            End If
                        Next

                        Dim bValue As String
                        Dim rndValue As Double
                        For i = 0 To Its
                            If MonteCarlo Then
                                rndValue = Rnd.NextDouble
                            Else
                                ' Stratified draw at the centre of slice i of Its + 1 equal
                                ' slices; with Its = 3 the draws are 0.125, 0.375, 0.625 and
                                ' 0.875.
                                rndValue = (i + 1) / (Its + 1) - 0.5 / (Its + 1)
                            End If
                            ' Rescales the draw into the truncated probability range; with the
                            ' bounds above, 0.5 maps to 0.159 + 0.5 * 0.682 = 0.5, giving the
                            ' mean.
                            p = OneStandarddevLHS + rndValue * (OneStandarddevRHS - OneStandarddevLHS)
                            bValue = erf(p)
                            ' erf returns an empty string for probabilities not strictly between 0
                            ' and 1, and IsNumeric rejects it. The 1000000 marker set then is
                            ' turned into Max by the checks below.
                            If IsNumeric(bValue) Then
                                xp = stdDev * erf(p) + mean
                            Else
                                xp = 1000000
                            End If
                            If xp > max And xp <> 1000000 Then xp = max
                            If xp < min Then xp = min
                            If xp = 1000000 Then xp = max
                            r.FxCumResult(i) = rndValue
                            r.xCumResult(i) = xp
                            ' Density grid: Its + 1 evenly spaced x values from Min to Max,
                            ' independent of the samples.
                            r.xResult(i) = min + i / Its * (max - min)
                            r.FxResult(i) = 1 / (Sqrt(2 * PI) * stdDev) * Exp(-0.5 * ((r.xResult(i) - mean) / stdDev) ^ 2)
                            ' y ends as the last value at which the density was still rising,
                            ' which for this single-peaked curve is its peak; the curve is divided
                            ' by it after the Select.
                            If i > 0 Then
                                If r.FxResult(i) > r.FxResult(i - 1) Then
                                    y = r.FxResult(i)
                                End If
                            End If
                            It(i) = xp
                        Next

                    Case DistributionType.LogNormal

                        Dim xmin, xmax As Double
                        Dim ArraySize As Double
                        Dim udash, sdash As Double
                        Dim U1, P1 As Double
                        Dim value As Double
                        U1 = LogNormal.U
                        If LogNormal.P < 0 Then LogNormal.P = 0
                        P1 = LogNormal.P
                        ' sdash is the mean and udash the standard deviation of ln x, derived from
                        ' the arithmetic mean U1 and standard deviation P1. The defaults U1 = 1
                        ' and P1 = 1 give udash = sqrt(ln 2), about 0.833, and sdash = ln(1 / sqrt
                        ' 2), about -0.347.
                        sdash = Log((U1 ^ 2) / (Sqrt((P1 ^ 2) + (U1 ^ 2))))
                        udash = Sqrt(Log(1 + (P1 / U1) ^ 2))
                        xmax = LogNormal.Max
                        xmin = LogNormal.Min
                        distData = Nothing
                        ' Tabulates the density at the midpoints of 1000 equal bins between Min
                        ' and Max. With the defaults 0 and 20 the bins are 0.02 wide and the first
                        ' midpoint is 0.01. Entry 0 stays all zeros and serves as the lower edge
                        ' for the lookup.
                        ArraySize = 1000
                        For i = 1 To ArraySize
                            value = xmin + i / ArraySize * (xmax - xmin)
                            ReDim Preserve distData(i)
                            distData(i).Value = (value) - 1 / ArraySize * (xmax - xmin) / 2
                            distData(i).Hits = 1 / (distData(i).Value * Sqrt(2 * PI) * udash) * Exp(-0.5 * ((Log(distData(i).Value) - sdash) / udash) ^ 2)
                            distData(i).CumHits = distData(i - 1).CumHits + distData(i).Hits
                        Next
                        For i = 1 To UBound(distData)
                            ' Normalises the running sums so the last bin has share 1, turning the
                            ' table into a discrete CDF.
                            distData(i).PercentCumHits = distData(i).CumHits / distData(UBound(distData)).CumHits
                        Next
                        Dim j As Integer
                        Dim rndValue As Double
                        For i = 0 To Its
                            If MonteCarlo Then
                                rndValue = Rnd.NextDouble
                            Else
                                rndValue = (i + 1) / (Its + 1) - 0.5 / (Its + 1)
                            End If
                            ' Finds the bin whose cumulative share first reaches the draw and uses
                            ' its midpoint, so samples are quantised to the bin width.
                            For j = 1 To UBound(distData)
                                If rndValue > distData(j - 1).PercentCumHits And rndValue <= distData(j).PercentCumHits Then
                                    x = distData(j).Value
                                    Exit For
                                End If
                            Next
                            r.xResult(i) = xmin + i / Its * (xmax - xmin)
                            r.FxResult(i) = 1 / (r.xResult(i) * (Sqrt(2 * PI) * udash)) * Exp(-1 / 2 * ((Log(r.xResult(i)) - sdash) / udash) ^ 2)
                            r.FxCumResult(i) = rndValue
                            r.xCumResult(i) = (x + poffset)
                            If i > 0 Then
                                If r.FxResult(i) > r.FxResult(i - 1) Then
                                    y = r.FxResult(i)
                                End If
                            End If
                            It(i) = x
                        Next

                    Case DistributionType.Pareto

                        ' Leftside becomes the probability where the quantile first reaches Max,
                        ' and rightside the highest one where it is still at or below Min. They
                        ' are the upper and lower ends of the probability range drawn from.
                        Dim minimum, max, Leftside, rightside As Double
                        Dim a1, o1, poffset1 As Double
                        a1 = Pareto.a
                        o1 = Pareto.O
                        max = Pareto.Max
                        minimum = Pareto.Min
                        poffset1 = Pareto.Offset
                        Leftside = 1
                        rightside = 0
                        Dim value As Double
                        For i = 1 To 999
                            value = i / 1000
                            ' Inverse CDF of the Pareto type, a1 / (1 - u) ^ (1 / o1). With the
                            ' defaults a1 = 1 and o1 = 2 the quantile passes 10 at about u = 0.99,
                            ' so Leftside ends near 0.99. It never falls to 0 or below, so
                            ' rightside stays 0.
                            x = a1 / ((Math.Abs(-(value - 1))) ^ (1 / o1))
                            If x >= max Then
                                Leftside = i / 1000
                                Exit For
                            End If
                        Next
                        For i = 999 To 1 Step -1
                            value = i / 1000
                            x = a1 / ((Math.Abs(-(value - 1))) ^ (1 / o1))
                            If x <= minimum Then
                                rightside = i / 1000
                                Exit For
                            End If
                        Next
                        Dim rndValue As Double
                        For i = 0 To Its
                            If MonteCarlo Then
                                rndValue = Rnd.NextDouble
                            Else
                                rndValue = (i + 1) / (Its + 1) - 0.5 / (Its + 1)
                            End If
                            value = rightside + rndValue * (Leftside - rightside)
                            ' A probability of exactly 1 would divide by zero in the inverse, so
                            ' it is pulled just below 1; the exponential and Rayleigh cases do the
                            ' same.
                            If value = 1 Then value = 0.99999
                            x = a1 / ((Math.Abs(-(value - 1))) ^ (1 / o1))
                            r.FxCumResult(i) = rndValue
                            r.xCumResult(i) = x + poffset1
                            r.xResult(i) = minimum + i / Its * (max - minimum)
                            ' Below the scale a1 the Pareto type has no mass, so the density there
                            ' is 0.
                            If r.xResult(i) >= a1 Then
                                r.FxResult(i) = o1 * (a1 ^ o1) / (r.xResult(i) ^ (o1 + 1))
                            Else
                                r.FxResult(i) = 0
                            End If
                            If i > 0 Then
                                If r.FxResult(i) > r.FxResult(i - 1) Then
                                    y = r.FxResult(i)
                                End If
                            End If
                            It(i) = x + poffset1
                        Next

                    Case DistributionType.Exponential

                        Dim Max, minimum, leftside, rightside As Double
                        Dim b1, poffset1 As Double
                        Dim value As Double
                        b1 = Exponential.b
                        Max = Exponential.Max
                        minimum = Exponential.Min
                        poffset1 = Exponential.Offset
                        leftside = 1
                        rightside = 0
                        For i = 1 To 999
                            value = i / 1000
                            ' Inverse CDF of the exponential type, -b1 * ln(1 - u). With the
                            ' default b1 = 1, the highest scanned probability 0.999 gives about
                            ' 6.9, short of the default Max of 10, so leftside stays 1 and the top
                            ' is not truncated.
                            x = -Log(-1 * (value - 1)) * b1
                            If x >= Max Then
                                leftside = i / 1000
                                Exit For
                            End If
                        Next
                        For i = 999 To 1 Step -1
                            value = i / 1000
                            x = -Log(-1 * (value - 1)) * b1
                            If x <= minimum Then
                                rightside = i / 1000
                                Exit For
                            End If
                        Next
                        Dim rndValue As Double
                        For i = 0 To Its
                            If MonteCarlo Then
                                rndValue = Rnd.NextDouble
                            Else
                                rndValue = (i + 1) / (Its + 1) - 0.5 / (Its + 1)
                            End If
                            value = rightside + rndValue * (leftside - rightside)
                            If value = 1 Then value = 0.99999
                            x = -Log(-1 * (value - 1)) * b1
                            r.FxCumResult(i) = rndValue
                            r.xCumResult(i) = x + poffset1
                            r.xResult(i) = minimum + i / Its * (Max - minimum)
                            r.FxResult(i) = Exp(r.xResult(i) / (-b1)) / b1
                            ' An infinite density is replaced by 0 before it can become the peak y
                            ' that the whole curve is divided by.
                            If Double.IsInfinity(r.FxResult(i)) Then
                                r.FxResult(i) = 0
                            End If
                            If i > 0 Then
                                If r.FxResult(i) > r.FxResult(i - 1) Then
                                    y = r.FxResult(i)
                                End If
                            Else
                                ' The density falls from here, so this is its peak.
                                y = r.FxResult(i)
                            End If
                            It(i) = x + poffset1
                        Next

                    Case DistributionType.Rayleigh

                        Dim Max, minimum, leftside, rightside As Double
                        Dim b1, poffset1 As Double
                        Dim value As Double
                        b1 = Rayleigh.b
                        Max = Rayleigh.Max
                        minimum = Rayleigh.Min
                        poffset1 = Rayleigh.Offset
                        leftside = 1
                        rightside = 0
                        ' This scan runs to 1000, where ln 0 makes the quantile infinite, so
                        ' leftside is set even when no finite step reaches Max. With the default
                        ' b1 = 1, step 0.999 gives only about 3.72, so leftside becomes 1. The
                        ' downward scan starts from that same infinite value and passes over it.
                        For i = 1 To 1000
                            value = i / 1000
                            ' Inverse CDF of the Rayleigh type, b1 * sqrt(-2 ln(1 - u)).
                            x = (-1 * Log(-1 * (value - 1)) * 2) ^ 0.5 * b1
                            If x >= Max Then
                                leftside = i / 1000
                                Exit For
                            End If
                        Next
                        For i = 1000 To 1 Step -1
                            value = i / 1000
                            x = (-1 * Log(-1 * (value - 1)) * 2) ^ 0.5 * b1
                            If x <= minimum Then
                                rightside = i / 1000
                                Exit For
                            End If
                        Next
                        Dim rndValue As Double
                        For i = 0 To Its
                            If MonteCarlo Then
                                rndValue = Rnd.NextDouble
                            Else
                                rndValue = (i + 1) / (Its + 1) - 0.5 / (Its + 1)
                            End If
                            value = rightside + rndValue * (leftside - rightside)
                            If value = 1 Then value = 0.99999
                            x = (-1 * Log(-1 * (value - 1)) * 2) ^ 0.5 * b1
                            r.FxCumResult(i) = rndValue
                            r.xCumResult(i) = x + poffset1
                            r.xResult(i) = minimum + i / Its * (Max - minimum)
                            r.FxResult(i) = (r.xResult(i) / b1 ^ 2) * Exp(-1 / 2 * ((r.xResult(i) / b1) ^ 2))
                            If i > 0 Then
                                If r.FxResult(i) > r.FxResult(i - 1) Then
                                    y = r.FxResult(i)
                                End If
                            End If
                            It(i) = x + poffset1
                        Next

                    Case DistributionType.Uniform

                        Dim Max, minimum As Double
                        Max = Uniform.Max
                        minimum = Uniform.Min
                        For i = 0 To Its
                            Dim rndValue As Double
                            If MonteCarlo Then
                                rndValue = Rnd.NextDouble
                            Else
                                rndValue = (i + 1) / (Its + 1) - 0.5 / (Its + 1)
                            End If
                            ' Uniform needs no bound search: the draw is scaled straight onto the
                            ' range from Min to Max.
                            x = rndValue * (Max - minimum) + minimum
                            r.FxCumResult(i) = rndValue
                            r.xCumResult(i) = x
                            r.xResult(i) = minimum + i / Its * (Max - minimum)
                            ' The density is flat, so a constant 0.5 with y = 1 plots as a level
                            ' line at half height, with the end points later forced to 0.
                            r.FxResult(i) = 0.5
                            It(i) = x
                            y = 1
                        Next

                    Case DistributionType.Triangle

                        Dim Max, minimum, mostlikely As Double
                        Dim poffset1 As Double
                        minimum = Triangle.Minimum
                        Max = Triangle.Maximum
                        mostlikely = Triangle.MostLikely
                        poffset1 = Triangle.Offset
                        Dim leftside, rightside As Double
                        Dim value As Double
                        Dim z As Double
                        leftside = 1
                        rightside = 0
                        ' z is the cumulative probability at the mode, which reduces to
                        ' (mostlikely - minimum) / (Max - minimum); the defaults 0, 1 and 0.5 give
                        ' z = 0.5. When the mode equals the minimum, z takes the local O, which is
                        ' never assigned in this method and so is 0, and every draw uses the
                        ' right-hand formula.
                        If mostlikely - minimum <> 0 Then
                            z = (((mostlikely - minimum) ^ 2) / ((mostlikely - minimum) * (Max - minimum)))
                        Else
                            z = O
                        End If
                        For i = 1 To 999
                            value = i / 1000
                            ' Inverse CDF: at or below z it is minimum + sqrt(u (mostlikely -
                            ' minimum)(Max - minimum)), above z it is Max - sqrt((1 - u)(Max -
                            ' mostlikely)(Max - minimum)). With the defaults, u = 0.125 gives 0.25
                            ' and u = 0.875 gives 0.75.
                            If value <= z Then
                                x = (value * ((mostlikely - minimum) * (Max - minimum))) ^ (1 / 2) + minimum
                            Else
                                x = -1 * ((-1 * (value - 1) * ((Max - mostlikely) * (Max - minimum))) ^ (1 / 2) - Max)
                            End If
                            ' Truncation uses Triangle.Max and Triangle.Min, kept apart from the
                            ' shape's own Maximum and Minimum. With both pairs at their defaults
                            ' of 0 and 1, no scanned step reaches them and the full probability
                            ' range is used.
                            If x >= Triangle.Max Then
                                leftside = i / 1000
                                Exit For
                            End If
                        Next
                        For i = 999 To 1 Step -1
                            value = i / 1000
                            If value <= z Then
                                x = (value * ((mostlikely - minimum) * (Max - minimum))) ^ (1 / 2) + minimum
                            Else
                                x = -1 * ((-1 * (value - 1) * ((Max - mostlikely) * (Max - minimum))) ^ (1 / 2) - Max)
                            End If
                            If x <= Triangle.Min Then
                                rightside = i / 1000
                                Exit For
                            End If
                        Next
                        Dim rndValue As Double
                        For i = 0 To Its
                            If MonteCarlo Then
                                rndValue = Rnd.NextDouble
                            Else
                                rndValue = (i + 1) / (Its + 1) - 0.5 / (Its + 1) 'the 0.5 / (its+1) centres the modelling on the distribution giving an even spread of values about the distribution erather than correct at one end or the other
                            End If
                            value = rightside + rndValue * (leftside - rightside)
                            If value <= z Then
                                x = (value * ((mostlikely - minimum) * (Max - minimum))) ^ (1 / 2) + minimum
                            Else
                                x = -1 * ((-1 * (value - 1) * ((Max - mostlikely) * (Max - minimum))) ^ (1 / 2) - Max)
                            End If
                            r.FxCumResult(i) = rndValue
                            r.xCumResult(i) = x + poffset1
                            r.xResult(i) = minimum + i / Its * (Max - minimum)
                            ' Piecewise density that rises linearly from minimum to its peak at
                            ' mostlikely and falls to Max; the last branch gives 0 only for points
                            ' left of minimum.
                            If minimum <= r.xResult(i) And r.xResult(i) <= mostlikely Then
                                r.FxResult(i) = 2 * (r.xResult(i) - minimum) / ((mostlikely - minimum) * (Max - minimum))
                            ElseIf r.xResult(i) > minimum Then
                                r.FxResult(i) = 2 * (Max - r.xResult(i)) / ((Max - mostlikely) * (Max - minimum))
                            Else
                                r.FxResult(i) = 0
                            End If
                            If i > 0 Then
                                If r.FxResult(i) > r.FxResult(i - 1) Then
                                    y = r.FxResult(i)
                                End If
                            End If
                            It(i) = x + poffset1
                        Next
                    ' Discrete has already returned through CalculateDiscreteData, so nothing
                    ' happens here.
                    Case DistributionType.Discrete
                End Select
                ' Scales each density by the peak y found above, so the highest plotted point
                ' becomes 1, except for uniform, which stays at 0.5.
                For i = 0 To Its
                    r.FxResult(i) = r.FxResult(i) / y
                Next
                ' With stratified draws It is in ascending probability order; shuffling it with
                ' keys from Rnd keeps the exact set of values while removing that order.
                ' xCumResult and FxCumResult keep the unshuffled order for the cumulative plot.
                If MonteCarlo = False Then
                    Dim RndItList As New List(Of RandomiseSquence)
                    For i = 0 To Its
                        RndItList.Add(New RandomiseSquence(It(i), Rnd.NextDouble))
                    Next
                    RndItList.Sort(AddressOf SortRandom)
                    i = 0
                    For Each sq As RandomiseSquence In RndItList
                        It(i) = sq.Value
                        i += 1
                    Next
                End If
                ' The ends of the density curve are forced to 0 after scaling. This also replaces
                ' the log-normal value at a grid start of 0, where ln 0 gives no finite density.
                r.FxResult(0) = 0
                r.FxResult(Its) = 0
                Return r
            Catch myError As Exception
                MsgBox("An error has occured trying to calcuate the distribution, please correct inputs.  Error message: " & myError.Message, MsgBoxStyle.Critical)
                Return Nothing
            End Try

        End Function
        ''' <summary>
        ''' Orders pairs by ascending random key for List.Sort; equal keys compare as 0, so their
        ''' relative order is left to the sort.
        ''' </summary>
        Private Function SortRandom(ByVal A As RandomiseSquence, ByVal B As RandomiseSquence) As Integer
            If A.RndValue > B.RndValue Then
                Return 1
            ElseIf A.RndValue < B.RndValue Then
                Return -1
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Returns the standard normal quantile for probability P, using a rational approximation
        ''' in three regions split at P_LOW and P_HIGH. The result is boxed as Object, and any P not
        ''' strictly between 0 and 1 returns an empty string, which the normal branch tests for. For
        ''' P = 0.5 the central formula has q = 0 and returns 0, which becomes the mean once scaled.
        ''' </summary>
        Protected Function erf(ByVal P As Double)
            ' Lower
            'ref Inv_Normal_CDF

            If P > 0 And P < P_LOW Then
                ' Lower tail: a rational function of sqrt(-2 ln P). The upper tail below reuses
                ' the same coefficients with 1 - P and a flipped sign, relying on the curve's
                ' symmetry.
                Dim q = Math.Pow(-2 * Math.Log(P), 0.5)
                Return (((((C1 * q + C2) * q + C3) * q + C4) * q + C5) * q + C6) / ((((D1 * q + D2) * q + D3) * q + D4) * q + 1)
            End If

            ' Central
            If P >= P_LOW And P <= P_HIGH Then
                ' Central region: a rational function of the square of P - 0.5, multiplied by P -
                ' 0.5 so the result is odd about P = 0.5.
                Dim q = P - 0.5
                Dim r = q * q
                Return (((((A1 * r + A2) * r + A3) * r + A4) * r + A5) * r + A6) * q / (((((B1 * r + B2) * r + B3) * r + B4) * r + B5) * r + 1)
            End If

            ' Upper
            If P > P_HIGH And P < 1 Then
                Dim q = Math.Pow(-2 * Math.Log(1 - P), 0.5)
                Return -(((((C1 * q + C2) * q + C3) * q + C4) * q + C5) * q + C6) / ((((D1 * q + D2) * q + D3) * q + D4) * q + 1)
            End If
            Return ""
        End Function
        Protected Const PI = 3.14159265358979
        ' Coefficients in rational approximations.
        Protected Const A1 = -39.6968302866538
        Protected Const A2 = 220.946098424521
        Protected Const A3 = -275.928510446969
        Protected Const A4 = 138.357751867269
        Protected Const A5 = -30.6647980661472
        Protected Const A6 = 2.50662827745924
        Protected Const B1 = -54.4760987982241
        Protected Const B2 = 161.585836858041
        Protected Const B3 = -155.698979859887
        Protected Const B4 = 66.8013118877197
        Protected Const B5 = -13.2806815528857
        Protected Const C1 = -0.00778489400243029
        Protected Const C2 = -0.322396458041136
        Protected Const C3 = -2.40075827716184
        Protected Const C4 = -2.54973253934373
        Protected Const C5 = 4.37466414146497
        Protected Const C6 = 2.93816398269878
        Protected Const D1 = 0.00778469570904146
        Protected Const D2 = 0.32246712907004
        Protected Const D3 = 2.445134137143
        Protected Const D4 = 3.75440866190742
        ''' <summary>
        ''' Probability limits between the lower-tail, central and upper-tail formulas in erf; the
        ''' upper limit is 1 minus the lower, so the two tails are symmetric.
        ''' </summary>
        Protected Const P_LOW = 0.02425
        Protected Const P_HIGH = 0.97575

    End Class
End Class
End Namespace
