' Fits a beta distribution to times rescaled onto the interval from LowerBound to UpperBound, then
' prepares plot data. FitWeibullParameters puts method-of-moments shapes into wPP. It then solves
' the likelihood equations for wMLE by a one-dimensional root search on the second shape through
' MleEquation, and scores that fit with ComputeLogLikelihood. ComputeMedianRanks reads the wMLE
' shapes, so it belongs after the fit for the current group. The two plot builders reset a
' LinePlotDataType and fill it through PlotWriter.AddPoint.
Option Strict Off
Option Explicit On

Namespace Reporting
Module WeibullCalculator

    ''' <summary>
    ''' Fills summary statistics of a beta with shapes P and Q stretched over A to B1; nothing is
    ''' written when B1 is not above A.
    ''' </summary>
    Public Sub ComputeDistributionStats(ByRef d As PoissonModels.WeibullParmsType)
        Dim e, g As Double
        Dim i As Double = d.P.Value
        Dim j As Double = d.Q.Value
        e = d.A
        g = d.B1 - d.A
        If g > 0 Then
            d.Mean = e + i * g / (i + j)
            If i > 1 And j > 1 Then
                ' The interior mode exists only when both shapes exceed 1; otherwise the most
                ' negative Double marks it as undefined.
                d.Mode = e + (i - 1) * g / (i + j - 2)
            Else
                d.Mode = -1.7E+308
            End If
            d.Variance = i * j * g * g / ((i + j) * (i + j) * (i + j + 1))
            d.median = e + NormalDistribution.BetaQuantile(0.5, i, j) * g
        End If
    End Sub

    ''' <summary>
    ''' Returns zero at the beta likelihood solution for second shape d, where e and g are the mean
    ''' logs of x and 1-x. Subtracting the two digamma equations gives psi(p) = e - g + psi(q), so
    ''' the matching first shape comes back through i.
    ''' </summary>
    Function MleEquation(ByRef d As Double, ByRef e As Double, ByRef g As Double, ByRef i As Double) As Double
        Dim m As Double
        m = NormalDistribution.Digamma(d)
        i = NormalDistribution.InverseDigamma(e - g + m)
        MleEquation = m - NormalDistribution.Digamma(i + d) - g
    End Function

    ''' <summary>
    ''' Fits the current group's rows, whose times must lie strictly between LowerBound and
    ''' UpperBound so both logs stay finite.
    ''' </summary>
    Function FitWeibullParameters(ByRef d As PoissonModels.AnalysisData, ByRef e() As PoissonModels.WeibullRowType) As Double
        Dim r, x, ce As Double
        Dim g, i, j, n, o As Double
        Dim y As Integer
        Dim [as], bu As Double
        Dim bv, bw As Integer
        Dim bx, by, bz As Double
        Dim ca As Integer
        Dim cb As Double
        Dim cc As Double = d.Tolerance
        ca = d.MaxIterations
        y = d.CurrentGroup
        Dim cd As Integer = d.Groups(y).N
        g = d.LowerBound
        i = d.UpperBound
        j = i - g
        ' Subtracting log of the range turns each log into a log of the scaled value, so by and bz
        ' are count-weighted sums of log x and log(1-x).
        bx = Math.Log(Math.Abs(j))
        by = 0
        bz = 0
        Dim cf, cg, ch, ci, cj, ck, cl, cm As Double
        Dim cn As Double = d.Groups(y).SumFailedCount
        cb = 0
        Dim co, cp As Double
        For bw = 1 To cd
            cj = e(bw).Time
            cb += (cj - g) / j * e(bw).Count
            by += (Math.Log(cj - g) - bx) * e(bw).Count
            bz += (Math.Log(i - cj) - bx) * e(bw).Count
        Next bw
        [as] = by / cn
        bu = bz / cn
        cb /= cn
        ci = 0
        For bw = 1 To cd
            cj = (e(bw).Time - g) / j
            ci += (cj - cb) * (cj - cb) * e(bw).Count
        Next bw
        ' Sample variance of the scaled times, divided by the failed count minus one.
        ci /= cn - 1
        ' Moment match written as q-1 and then p. With mean 0.5 and variance 0.05 this gives 1,
        ' then p = (0.5*3-1)/0.5+1 = 2, and q becomes 2 on the next line.
        d.Groups(y).wPP.Q.Value = (cb * (1 - cb) ^ 2 + ci * (cb - 2)) / ci
        d.Groups(y).wPP.P.Value = (cb * (d.Groups(y).wPP.Q.Value + 2) - 1) / (1 - cb) + 1
        d.Groups(y).wPP.Q.Value = d.Groups(y).wPP.Q.Value + 1
        cf = d.Groups(y).wPP.Q.Value
        o = MleEquation(cf, [as], bu, ce)
        ' The search keeps cg where the equation is positive and ch where it is negative, then
        ' narrows that bracket.
        Dim bisect As Boolean
        If o < 0 Then
            ch = cf
            x = o
            cg = ch
            For bv = 1 To ca
                cg += 10
                r = MleEquation(cg, [as], bu, ce)
                If r > 0 Then
                    Exit For
                End If
            Next bv
            ' When stepping by 10 never turns the value positive, bisection is skipped and the
            ' moment estimate of q is kept.
            bisect = Not (r < 0)
        Else
            cg = cf
            r = o
            ch = cg
            For bv = 1 To ca
                ch /= 2
                x = MleEquation(ch, [as], bu, ce)
                If x < 0 Then
                    Exit For
                End If
            Next bv
            bisect = Not (x > 0)
        End If
        If bisect Then
            For bv = 1 To ca
                ' ce is rewritten on every call, so the first shape always matches the last
                ' midpoint.
                cf = (cg + ch) / 2
                o = MleEquation(cf, [as], bu, ce)
                If o < 0 Then
                    ch = cf
                    x = o
                ElseIf o > 0 Then
                    cg = cf
                    r = o
                Else
                    cg = cf
                    ch = cf
                End If
                ' Stops once the bracket is narrower than Tolerance, or after MaxIterations
                ' halvings.
                If Math.Abs(cg - ch) < cc Then
                    Exit For
                End If
            Next bv
        Else
            ' Re-evaluates at cf because the last call was at a bracket end, and ce must
            ' correspond to cf.
            o = MleEquation(cf, [as], bu, ce)
        End If
        d.Groups(y).wMLE.P.Value = ce
        d.Groups(y).wMLE.Q.Value = cf
        d.Groups(y).LogLikelihood = ComputeLogLikelihood(ce, cf, by, bz, cn)
        ck = NormalDistribution.Trigamma(ce)
        cm = NormalDistribution.Trigamma(cf)
        cl = NormalDistribution.Trigamma(ce + cf)
        ' Determinant of the per-observation Fisher information [[ck-cl, -cl], [-cl, cm-cl]]. Its
        ' inverse divided by the failed count gives the covariance below; a determinant that is
        ' not positive falls back to a factor of 1.
        n = ck * cm - cl * (ck + cm)
        If n > 0 Then
            n = 1 / n / cn
        Else
            n = 1
        End If
        d.Groups(y).wMLE.F2Int(1, 1) = (cm - cl) * n
        d.Groups(y).wMLE.F2Int(2, 2) = (ck - cl) * n
        d.Groups(y).wMLE.F2Int(1, 2) = cl * n
        d.Groups(y).wMLE.F2Int(2, 1) = d.Groups(y).wMLE.F2Int(1, 2)
        d.Groups(y).wMLE.P.SE = Math.Sqrt(Math.Abs(d.Groups(y).wMLE.F2Int(1, 1)))
        d.Groups(y).wMLE.Q.SE = Math.Sqrt(Math.Abs(d.Groups(y).wMLE.F2Int(2, 2)))
        ' The absolute value makes the multiplier positive whichever tail the quantile is taken
        ' from.
        cp = Math.Abs(NormalDistribution.ComputeNormalQuantile(d.Alpha / 2))
        d.Groups(y).wMLE.P.Lower = d.Groups(y).wMLE.P.Value - cp * d.Groups(y).wMLE.P.SE
        d.Groups(y).wMLE.P.Upper = d.Groups(y).wMLE.P.Value + cp * d.Groups(y).wMLE.P.SE
        d.Groups(y).wMLE.Q.Lower = d.Groups(y).wMLE.Q.Value - cp * d.Groups(y).wMLE.Q.SE
        d.Groups(y).wMLE.Q.Upper = d.Groups(y).wMLE.Q.Value + cp * d.Groups(y).wMLE.Q.SE
        ' Shapes must be positive, so lower limits are clamped at zero.
        If d.Groups(y).wMLE.P.Lower <= 0 Then
            d.Groups(y).wMLE.P.Lower = 0
        End If
        If d.Groups(y).wMLE.Q.Lower <= 0 Then
            d.Groups(y).wMLE.Q.Lower = 0
        End If
        ReDim d.Groups(y).wMLE.Reliability(d.NumReliabilityTimes)
        ReDim d.Groups(y).wMLE.Percentile(d.NumPercentiles)
        For bv = 1 To d.NumReliabilityTimes
            ' Times are rescaled onto 0..1 before the beta distribution function; percentiles map
            ' back with j*x+g.
            co = (d.ReliabilityTimes(bv) - g) / j
            d.Groups(y).wMLE.Reliability(bv).Value = 1 - NormalDistribution.BetaCdf(co, d.Groups(y).wMLE.P.Value, d.Groups(y).wMLE.Q.Value)
        Next bv
        For bv = 1 To d.NumPercentiles
            d.Groups(y).wMLE.Percentile(bv).Value = j * NormalDistribution.BetaQuantile(d.PercentileProbs(bv), d.Groups(y).wMLE.P.Value, d.Groups(y).wMLE.Q.Value) + g
        Next bv
        ReDim d.Groups(y).wPP.Reliability(d.NumReliabilityTimes)
        ReDim d.Groups(y).wPP.Percentile(d.NumPercentiles)
        For bv = 1 To d.NumReliabilityTimes
            co = (d.ReliabilityTimes(bv) - g) / j
            d.Groups(y).wPP.Reliability(bv).Value = 1 - NormalDistribution.BetaCdf(co, d.Groups(y).wPP.P.Value, d.Groups(y).wPP.Q.Value)
        Next bv
        For bv = 1 To d.NumPercentiles
            d.Groups(y).wPP.Percentile(bv).Value = j * NormalDistribution.BetaQuantile(d.PercentileProbs(bv), d.Groups(y).wPP.P.Value, d.Groups(y).wPP.Q.Value) + g
        Next bv
    End Function

    ''' <summary>
    ''' Beta log-likelihood from summed log x (g) and log(1-x) (i) over j observations, leaving out
    ''' the constant for the interval width. Nonpositive shapes return the most negative Double.
    ''' </summary>
    Function ComputeLogLikelihood(ByRef d As Double, ByRef e As Double, ByRef g As Double, ByRef i As Double, ByRef j As Double) As Double
        If d <= 0 Or e <= 0 Then
            ComputeLogLikelihood = -1.7E+308
            Exit Function
        End If
        Return -j * (MathHelper.LogGamma(d) + MathHelper.LogGamma(e) - MathHelper.LogGamma(d + e)) + (d - 1) * g + (e - 1) * i
    End Function

    ''' <summary>
    ''' Each row gets Y set to its time and X set to the wMLE beta quantile of its adjusted rank
    ''' probability.
    ''' </summary>
    Sub ComputeMedianRanks(ByRef d As PoissonModels.AnalysisData, ByRef e() As PoissonModels.WeibullRowType)
        Dim g As Double
        Dim i As Integer
        Dim j As Double
        Dim m As Integer = d.CurrentGroup
        Dim n As Integer
        Dim o, r As Double
        Dim x As Integer = d.Groups(m).N
        Dim y, [as], bu As Double
        Dim bv As Double = d.Groups(m).SumTotalCount
        y = 0
        g = 0
        i = 0
        d.Groups(m).Nxy = 0
        [as] = d.Groups(m).wMLE.P.Value
        bu = d.Groups(m).wMLE.Q.Value
        For n = 1 To x
            With e(n)
                d.Groups(m).Nxy = d.Groups(m).Nxy + 1
                .Y = .Time
                If n < x Then
                    ' A tied next row with Censor 0 is counted as already passed, shrinking the
                    ' denominator; its count is removed again after this row.
                    If .Time = e(n + 1).Time And e(n + 1).Censor = 0 Then
                        g = g + e(n + 1).Count
                        i = 1
                    End If
                End If
                ' Adjusted rank increment. With total 10 and no ties, the first row gets 11/11 = 1
                ' and the second 10/10 = 1; a tied next row of count 1 makes the first increment
                ' 11/10 = 1.1.
                o = (bv + 1 - y) / (1 + bv - g)
                j = j + .Count
                y = y + o * .Count
                r = WeibullEstimators.ComputeRankProbability(d.RankMethod, y, bv)
                .X = NormalDistribution.BetaQuantile(r, [as], bu)
                g = g + .Count
                If i = 1 Then
                    g = g - e(n + 1).Count
                    i = 0
                End If
            End With
        Next n
    End Sub

    ''' <summary>
    ''' Builds a step curve for group e with value, lower and upper bands.
    ''' </summary>
    Sub BuildCurvePlotData(ByVal d As PlotWriter.ChartState, ByVal e As Integer, ByRef g As PoissonModels.AnalysisData, ByRef i() As PoissonModels.WeibullRowType, ByRef j As ScatterPlots.LinePlotDataType)
        Dim m, n, o, r As Double
        If g.NumRows < 1 Then
            Exit Sub
        End If
        j.XMinMax.Min = g.XMin
        j.XMinMax.Max = g.XMax
        ReDim Preserve j.XYData(0)
        ' Reliability starts at 1 and hazard at 0; any other state leaves all three at 0.
        Select Case d
            Case PlotWriter.ChartState.Reliability
                r = 1
                n = 1
                m = 1
            Case PlotWriter.ChartState.Hazard
                r = 0
                n = 0
                m = 0
        End Select
        o = 0
        PlotWriter.AddPoint(o, r, m, n, 0, j)
        Dim y As Integer
        For y = 1 To g.NumRows
            With i(y)
                If .GroupNum = e Then
                    Select Case .Censor
                        Case 1
                            ' The old level is repeated at the event time before the new one,
                            ' giving a vertical jump instead of a slope.
                            PlotWriter.AddPoint(.Time, r, m, n, 0, j)
                            Select Case d
                                Case PlotWriter.ChartState.Reliability
                                    r = .SurvivalCL(g.ConfidenceIndex).Value
                                    n = .SurvivalCL(g.ConfidenceIndex).Upper
                                    m = .SurvivalCL(g.ConfidenceIndex).Lower
                                Case PlotWriter.ChartState.Hazard
                                    r = .Hazard(g.ConfidenceIndex).Value
                                    n = .Hazard(g.ConfidenceIndex).Upper
                                    m = .Hazard(g.ConfidenceIndex).Lower
                            End Select
                            PlotWriter.AddPoint(.Time, r, m, n, 0, j)
                    End Select
                End If
            End With
        Next y
        ' Extends the last level to the latest censored time when that comes after the last
        ' failure.
        If g.Groups(e).TMaxFail < g.Groups(e).TMaxCensor And j.NumDataPoints > 1 Then
            PlotWriter.AddPoint(g.Groups(e).TMaxCensor, r, m, n, 0, j)
        End If
        ' Trims the point array to the number of points added.
        ReDim Preserve j.XYData(j.NumDataPoints)
    End Sub

    ''' <summary>
    ''' Plots the e points of fitted curve d, taking x from slot 0 and y from slot 2 of the first
    ''' index.
    ''' </summary>
    Sub BuildFittedLinePlot(ByVal d As Integer, ByRef e As Integer, ByRef g As PoissonModels.AnalysisData, ByRef i As Double(,,), ByRef j As ScatterPlots.LinePlotDataType)
        Dim m As Integer
        If e < 1 Then
            Exit Sub
        End If
        j.XMinMax.Min = g.XMin
        j.XMinMax.Max = g.XMax
        ReDim Preserve j.XYData(0)
        For m = 1 To e
            PlotWriter.AddPoint(i(0, d, m), i(2, d, m), j)
        Next m
        ReDim Preserve j.XYData(j.NumDataPoints)
    End Sub

End Module
End Namespace
