Imports Dist = MathNet.Numerics.Distributions

Namespace Reporting
''' <summary>
''' Probability plots of the procedures, and the missing-value test of plot coordinates. A plot's
''' distribution is its plot cell's ProbPlotType, numbered as PlotRenderer.GetAxisLabel numbers
''' them: 1 normal (0 too), 2 Weibull, 3 uniform, 4 exponential, 5 gamma, 6 chi-square, 7
''' half-normal, 8 lognormal.
''' </summary>
Module ProbPlotBuilder

    Private Const Missing As Double = -1.7E+308

    ''' <summary>The names of the distributions 1 to 8, from index 1.</summary>
    Friend ReadOnly DistributionNames() As String = {"", "Normal", "Weibull", "Uniform", "Exponential", "Gamma", "Chi-square", "Half-normal", "Lognormal"}

    ''' <summary>
    ''' The probability plot of some values against a distribution: the values it plots in ascending
    ''' order (their logarithms for the Weibull and lognormal), their plotting positions (rank - 3/8)
    ''' / (n + 1/4) and the standard distribution's quantiles there, all from index 1; the shape of
    ''' the gamma (mean squared over variance) or the chi-square's degrees of freedom (twice that,
    ''' rounded); and the least-squares line of the values on the quantiles with their correlation.
    ''' </summary>
    Friend Structure ProbPlotFit
        Dim Values() As Double
        Dim Positions() As Double
        Dim Quantiles() As Double
        Dim Shape As Double
        Dim Intercept As Double
        Dim Slope As Double
        Dim Correlation As Double

        ''' <summary>The number of values plotted.</summary>
        ReadOnly Property Count As Integer
            Get
                Return Values.Length - 1
            End Get
        End Property

        ''' <summary>The quantile the fitted line gives a plotted value, Missing when the line is flat.</summary>
        Function LineAt(ByVal value As Double) As Double
            Return If(Slope = 0, Missing, (value - Intercept) / Slope)
        End Function
    End Structure

    ''' <summary>
    ''' The probability plot of values against distribution (see ProbPlotFit); values the
    ''' distribution cannot take (not positive for the Weibull, gamma, chi-square and lognormal)
    ''' are left out.
    ''' </summary>
    Friend Function FitValues(ByVal values As IEnumerable(Of Double), ByVal distribution As Integer) As ProbPlotFit
        Dim kept() As Double = values.Where(Function(v) Plottable(v, distribution)).OrderBy(Function(v) v).ToArray()
        Dim n As Integer = kept.Length
        Dim fit As ProbPlotFit
        ReDim fit.Values(n), fit.Positions(n), fit.Quantiles(n)
        If (distribution = 5 OrElse distribution = 6) AndAlso n > 1 Then
            Dim mean As Double = kept.Average()
            fit.Shape = mean * mean / (kept.Sum(Function(v) (v - mean) ^ 2) / (n - 1))
            If distribution = 6 Then fit.Shape = Math.Max(1, CInt(fit.Shape * 2))
        End If
        For rank As Integer = 1 To n
            fit.Values(rank) = If(distribution = 2 OrElse distribution = 8, Math.Log(kept(rank - 1)), kept(rank - 1))
            fit.Positions(rank) = (rank - 0.375) / (n + 0.25)
            fit.Quantiles(rank) = Quantile(distribution, fit.Positions(rank), fit.Shape)
        Next
        If n > 1 Then
            Dim line = MathNet.Numerics.Fit.Line(fit.Quantiles.Skip(1).ToArray(), fit.Values.Skip(1).ToArray())
            fit.Intercept = line.A
            fit.Slope = line.B
            fit.Correlation = MathNet.Numerics.Statistics.Correlation.Pearson(fit.Quantiles.Skip(1), fit.Values.Skip(1))
        End If
        Return fit
    End Function

    ''' <summary>True when a distribution's plot takes the value: a number, positive for the Weibull, gamma, chi-square and lognormal.</summary>
    Private Function Plottable(ByVal value As Double, ByVal distribution As Integer) As Boolean
        Return Not InvalidDblNum(value) AndAlso (value > 0 OrElse Not {2, 5, 6, 8}.Contains(distribution))
    End Function

    ''' <summary>The quantile at p of the standard form of a distribution (of the given shape for the gamma, degrees of freedom for the chi-square).</summary>
    Private Function Quantile(ByVal distribution As Integer, ByVal p As Double, ByVal shape As Double) As Double
        Select Case distribution
            Case 2
                Return Math.Log(-Math.Log(1 - p))
            Case 3
                Return p
            Case 4
                Return -Math.Log(1 - p)
            Case 5
                Return If(shape > 0, Dist.Gamma.InvCDF(shape, 1, p), Missing)
            Case 6
                Return Dist.ChiSquared.InvCDF(shape, p)
            Case 7
                Return NormalDistribution.ComputeNormalQuantile((1 + p) / 2)
            Case Else
                Return NormalDistribution.ComputeNormalQuantile(p)
        End Select
    End Function

    ''' <summary>
    ''' Writes the probability plot of rows 1 to sp.NumRows into a new metafile: within each group
    ''' the values (X, their logarithms for the Weibull and lognormal) in ascending order against
    ''' the standard quantiles of their plotting positions, with the least-squares line (see
    ''' FitValues). The probability plot window edits the settings inString first.
    ''' </summary>
    Sub PlotNormalProbabilityPlot(ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef numPlots As Integer, ByRef fileNames() As String, ByRef inString As String, ByVal plotSubType As Integer, ByRef panel As FENBEFEN.PanelFrm, Optional ByVal distribution As Integer = 1)
        PlotWriter2.AddMetaFile(sp, numPlots, fileNames, "ProbabilityPlot")
        sp.PlotSubType = plotSubType
        Dim window As FENBEFEN.ProbabilityPlotFrm = AppContext.ActiveDocument.ProbabilityPlotFrm
        PlotWriter2.EditSettings(window, window.ProbabilitySetup, sp, data, inString)
        Dim rows() As ScatterPlots.PlotArrayType = data
        Dim numRows As Integer = Math.Min(sp.NumRows, rows.Length - 1)
        Dim scored As New List(Of ScatterPlots.PlotArrayType) From {Nothing}
        Dim fits As New Dictionary(Of Integer, ProbPlotFit)
        For Each groupRows In Enumerable.Range(1, numRows).Where(Function(r) rows(r).X <> Missing).GroupBy(Function(r) Math.Max(Math.Abs(rows(r).Group), 1))
            Dim fit As ProbPlotFit = FitValues(groupRows.Select(Function(r) rows(r).X), distribution)
            Dim ordered() As Integer = groupRows.Where(Function(r) Plottable(rows(r).X, distribution)).OrderBy(Function(r) rows(r).X).ToArray()
            For rank As Integer = 1 To fit.Count
                Dim point As ScatterPlots.PlotArrayType = CType(rows(ordered(rank - 1)).Clone, ScatterPlots.PlotArrayType)
                point.X = fit.Values(rank)
                point.Y = fit.Quantiles(rank)
                scored.Add(point)
            Next
            fits(groupRows.Key) = fit
        Next
        Dim plotted As ScatterPlots.SpInParmsType = CType(sp.Clone, ScatterPlots.SpInParmsType)
        plotted.NumRows = scored.Count - 1
        PlotWriter2.DrawScatterPlot(plotted, scored.ToArray(), False, Function(group, x) If(fits.ContainsKey(group), fits(group).LineAt(x), Missing))
    End Sub

    ''' <summary>
    ''' The probability plot of the procedure panels' settings, with the plot button's settings
    ''' string, against the distribution plotType (the plot cell's ProbPlotType).
    ''' </summary>
    Sub CmdProbPlotInit(ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef numPlots As Integer, ByRef fileNames() As String, ByVal inString As String, ByVal plotType As Integer, ByRef panel As Object)
        PlotNormalProbabilityPlot(sp, data, numPlots, fileNames, inString, 0, Nothing, plotType)
    End Sub

    ''' <summary>True when any of the values is missing or not a finite number.</summary>
    Function InvalidDblNum(ByVal ParamArray values() As Double) As Boolean
        Return values.Any(Function(v) v = Missing OrElse Double.IsNaN(v) OrElse Double.IsInfinity(v))
    End Function

End Module
End Namespace
