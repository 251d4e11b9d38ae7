Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ReferenceIntervals

    ''' <summary>The rulers the report's title lines use.</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(_rulers, 5)
    End Sub

    ''' <summary>
    ''' Computes cell (_rowIndex, _columnIndex): the values of variable _rowIndex (on the scale of
    ''' its transformation) in break group _columnIndex (0: every group), each row repeated as often
    ''' as its frequency says, and from them, under the names the report sections read: the count;
    ''' mean, median, standard deviation, interquartile range, extremes, coefficient of variation
    ''' and the percentiles of _percentileLevels; the normal-theory reference limits at _alphaValue and
    ''' _betaValue with the confidence limits of those percentiles and the percent of values beyond
    ''' them; the same percentiles of the data with their order-statistic confidence limits; and the
    ''' robust (biweight) limits with their bootstrap confidence limits. Missing results hold
    ''' -1.7E+308.
    ''' </summary>
    Private Sub StoreCell()
        Const Missing As Double = -1.7E+308
        Dim values As New List(Of Double)
        Dim group As Integer
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            If _breakParameter.NumVars > 0 Then
                group = ColumnWriter.GetBreakGroup(row, _breakParameter, _factors, _cellMatrix)
                If group = 0 OrElse (_columnIndex > 0 AndAlso group <> _columnIndex) Then Continue For
            End If
            Dim weight As Double = 1
            If _valueInfo.VarNo > 0 Then
                _valueInfo.Row = row
                Dim frequency As Object = CellWriter.GetValue(_valueInfo)
                If _valueInfo.IsMissing OrElse Not IsNumeric(frequency) Then Continue For
                weight = Int(CDbl(frequency))
            End If
            _factors2(_rowIndex).Var.Row = row
            Dim x As Object = CellWriter.GetValue(_factors2(_rowIndex).Var)
            If _factors2(_rowIndex).Var.IsMissing Then Continue For
            For k As Integer = 1 To CInt(weight)
                values.Add(CDbl(x))
            Next k
        Next row
        Dim n As Integer = values.Count
        Dim sorted(n) As Double
        values.CopyTo(sorted, 1)
        ArraySorter.Sort(n, sorted)

        Dim c As Reporting.Grid.Cell
        DistributionEstimators.ResetEstimateResults(c)
        c.SubsampleID = n : c.N = n : c.Count = n : c.NN = n
        c.Sup = n : c.Statistic = n : c.Stat = n : c.Level = n
        c.FirstValue = _firstValue
        c.ConvergenceTolerance = _convergenceTolerance
        c.DeviationValue2 = _madDivisor
        c.ComponentCount = _componentCount

        Dim mean As Double = Missing, sd As Double = Missing, median As Double = Missing
        If n > 0 Then
            mean = values.Average()
            median = Medians.PercentileValue(_rankValue, 0.5, n, sorted)
        End If
        If n > 1 Then sd = Math.Sqrt(values.Sum(Function(v) (v - mean) ^ 2) / (n - 1))
        c.BoundsRecord = mean
        c.MPCIL = median
        c.FLow = sd
        c.Spread = sd
        c.DLow = If(n > 0, sorted(1), Missing)
        c.DHigh = If(n > 0, sorted(n), Missing)
        c.FHigh = If(n > 0, Medians.PercentileValue(_rankValue, 0.75, n, sorted) - Medians.PercentileValue(_rankValue, 0.25, n, sorted), Missing)
        c.ThirdRowValues = If(sd <> Missing AndAlso mean <> 0, sd / mean, Missing)
        Dim percentiles(7) As Double
        For k As Integer = 1 To 7
            percentiles(k) = If(n > 0, Medians.PercentileValue(_rankValue, _percentileLevels(k + 1), n, sorted), Missing)
        Next k
        c.Value1 = percentiles(1) : c.Value2 = percentiles(2) : c.Value3 = percentiles(3) : c.Value4 = percentiles(4)
        c.Value5 = percentiles(5) : c.Value6 = percentiles(6) : c.Value7 = percentiles(7)

        ' Normal-theory limits and the confidence limits of their percentiles (noncentral t).
        Dim lowerFit As Reporting.Grid.NormFit = NormalLimits(_alphaValue, n, mean, sd)
        Dim upperFit As Reporting.Grid.NormFit = NormalLimits(_betaValue, n, mean, sd)
        c.LowerLimit = lowerFit.Percentile : c.LowerLimitLcl = lowerFit.LowerLimit : c.LowerLimitUcl = lowerFit.UpperLimit
        c.UpperLimit = upperFit.Percentile : c.UpperLimitLcl = upperFit.LowerLimit : c.UpperLimitUcl = upperFit.UpperLimit
        c.SD = c.LowerLimit : c.MeanDifference = c.LowerLimitLcl : c.LSD = c.LowerLimitUcl
        c.LowerPercent = If(n > 0 AndAlso c.LowerLimit <> Missing, 100 * values.Where(Function(v) v < c.LowerLimit).Count() / n, Missing)
        c.UpperPercent = If(n > 0 AndAlso c.UpperLimit <> Missing, 100 * values.Where(Function(v) v > c.UpperLimit).Count() / n, Missing)

        ' The same percentiles of the data, with the order statistics that cover them.
        c.MeanContrast = If(n > 0, Medians.PercentileValue(_rankValue, _alphaValue, n, sorted), Missing)
        OrderLimits(_alphaValue, n, sorted, c.SdvContrast, c.MedContrast)
        c.IqrContrast = If(n > 0, Medians.PercentileValue(_rankValue, _betaValue, n, sorted), Missing)
        OrderLimits(_betaValue, n, sorted, c.LetrContrast, c.LbuContrast)
        c.LowerValue = c.IqrContrast : c.MidValue = c.LetrContrast : c.UpperValue = c.LbuContrast
        c.LowerValue2 = c.MeanContrast : c.MidValue2 = c.SdvContrast : c.UpperValue2 = c.MedContrast

        ' Robust limits: biweight estimates with bootstrap confidence limits.
        c.TailType = _tailType
        c.ConfidenceLevel = _gammaValue
        c.LowerProbability = _alphaValue
        c.UpperProbability = _betaValue
        c.LocationTuning = _firstValue
        c.ScaleTuning = _convergenceTolerance
        c.MadDivisor = _madDivisor
        c.Tolerance = _robustTolerance
        c.MaxIterations = _robustMaxIterations
        c.TuningFixed = _tuningFixed
        c.BootstrapEnabled = _bootstrapEnabled
        c.BootstrapSamples = _componentCount
        c.BootstrapAlpha = _confidenceAlpha
        c.PercentileMethod = _rankValue
        c.median = median
        DistributionEstimators.ComputeBootstrapInterval(n, sorted, c)
        c.Esumx = c.BiweightLower : c.Esumxsquared = c.LowerLimitLow : c.Sumxbxc = c.LowerLimitHigh
        c.Termfactor = c.BiweightUpper : c.L = c.UpperLimitLow : c.U = c.UpperLimitHigh
        c.mean = c.UpperLimit : c.median = c.UpperLimitLcl : c.LMean = c.UpperLimitUcl
        _cells(_rowIndex, _columnIndex) = c
    End Sub

    ''' <summary>
    ''' The normal-theory limit at proportion p (Percentile, mean + z(p) sd) and the two-sided
    ''' confidence limits of that percentile at level 1 - _confidenceAlpha (LowerLimit, UpperLimit).
    ''' </summary>
    Private Function NormalLimits(ByVal p As Double, ByVal n As Integer, ByVal mean As Double, ByVal sd As Double) As Reporting.Grid.NormFit
        Dim fit As Reporting.Grid.NormFit
        fit.Percentile = -1.7E+308
        fit.Proportion = p
        fit.N = n
        fit.Mean = mean
        fit.Sigma = sd
        fit.Alpha = _confidenceAlpha
        fit.IntervalType = 3
        DistributionEstimators.ComputeProbabilityInterval(fit)
        If sd <> -1.7E+308 AndAlso p > 0 AndAlso p < 1 Then fit.Percentile = mean + NormalDistribution.ComputeNormalQuantile(p) * sd
        Return fit
    End Function

    ''' <summary>
    ''' The order statistics sorted(low) and sorted(high) that cover the p-th percentile with
    ''' probability at least 1 - _confidenceAlpha: each tail of the binomial count of values below
    ''' the percentile holds at most half the rest. An end beyond the data is -1.7E+308.
    ''' </summary>
    Private Sub OrderLimits(ByVal p As Double, ByVal n As Integer, ByVal sorted() As Double, ByRef lower As Double, ByRef upper As Double)
        lower = -1.7E+308
        upper = -1.7E+308
        If n < 1 OrElse p <= 0 OrElse p >= 1 Then Exit Sub
        Dim tail As Double = _confidenceAlpha / 2
        Dim low As Integer = 0, high As Integer = n + 1
        For k As Integer = 1 To n
            If MathNet.Numerics.Distributions.Binomial.CDF(p, n, k - 1) <= tail Then low = k
        Next k
        For k As Integer = n To 1 Step -1
            If 1 - MathNet.Numerics.Distributions.Binomial.CDF(p, n, k - 1) <= tail Then high = k
        Next k
        If low >= 1 Then lower = sorted(low)
        If high <= n Then upper = sorted(high)
    End Sub

    ''' <summary>
    ''' Names every cell: its variable (untransformed, and as transformed for the titles of the
    ''' transformed tables), its break group (0 is every group) and the frequency variable.
    ''' </summary>
    Private Sub ApplyTitles()
        Dim frequencyName As String = If(_valueInfo.VarNo > 0, CellWriter.GetVariableName(_factorIndex, 0, 0, _valueInfo.VarNo), "")
        For row As Integer = 1 To _rowCount
            With _factors2(row).Var
                Dim title As String = CellWriter.GetVariableName(_factorIndex, 0, 0, .VarNo)
                Dim transformed As String = CellWriter.GetVariableName(_factorIndex, .addconstant, .powertrans, .VarNo)
                For column As Integer = 0 To _intervalCount
                    Dim level As String = If(column = 0, StringTable.GetString(553682), ColumnWriter.FormatLevels(column, _breakParameter, _factors, _cellMatrix, _factorIndex, _factorIndex))
                    With _cells(row, column)
                        .TitleText = title : .Label = title : .Formula3 = title : .Str2 = title
                        .GTitle2 = transformed : .AltLabel = transformed : .Label1 = transformed
                        .StatTitle = level : .FactorLabel = level : .Form = level : .GroupLabel = level
                        .VariableLabel = frequencyName : .VariableName = frequencyName : .Formula1 = frequencyName : .Str1 = frequencyName
                    End With
                Next column
            End With
        Next row
    End Sub

    ''' <summary>
    ''' The one-sided robust limits (mode 1 the upper, otherwise the lower biweight limit) with
    ''' their bootstrap confidence limits, as computed (0) or back-transformed (1), and the
    ''' estimator's settings.
    ''' </summary>
    Private Sub WriteOneSidedRobustIntervals(ByVal printOption As Integer)
        If printOption = 1 And _mode2 = 0 Then Exit Sub
        BuildReport(_tailType, printOption, 2)
        For _rowIndex = 1 To _rowCount
            If _rowCount > 1 And _intervalCount > 1 Then
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteCells(_cells(_rowIndex, 1).Label, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If
            Dim lastCol As Integer = If(_intervalCount > 1, _intervalCount + 1, _intervalCount)
            For _columnIndex = 1 To lastCol
                Dim col As Integer = If(_columnIndex = _intervalCount + 1, 0, _columnIndex)
                Dim limits() As Double
                With _cells(_rowIndex, col)
                    limits = If(_tailType = 1, New Double() {.Termfactor, .L, .U}, New Double() {.Esumx, .Esumxsquared, .Sumxbxc})
                    ReDim _rowValues(8)
                    _rowValues(0) = If(_intervalCount < 2, .Label, .GroupLabel)
                    _rowValues(1) = .NN
                End With
                For k As Integer = 0 To 2
                    If printOption = 1 Then limits(k) = CellWriter.InverseTransform(_factors2(_rowIndex).Var.powertrans, _factors2(_rowIndex).Var.addconstant, limits(k))
                    _rowValues(k + 2) = ValueFormatter.FormatValue(limits(k), _numberFormat)
                Next k
                If Len(_rowValues(0)) > _maxWidth Then
                    ReportPrinter.WriteCells(_rowValues(0), 0, _report)
                    ReportPrinter.WriteRow("", 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)
                Else
                    ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)
                End If
            Next _columnIndex
        Next _rowIndex
        ReportPrinter.WriteBlankLine(_report)
        ReportPrinter.WriteCells(StringTable.GetString(1245727) & ValueFormatter.FormatValue(_cells(1, 1).FirstValue, StringTable.GetString(339757)) & StringTable.GetString(1245760) & ValueFormatter.FormatValue(_cells(1, 1).ConvergenceTolerance, StringTable.GetString(339757)) & StringTable.GetString(1245810) & ValueFormatter.FormatValue(_cells(1, 1).DeviationValue2, StringTable.GetString(562033)) & StringTable.GetString(1245853) & _cells(1, 1).ComponentCount.ToString(), 0, _report)
        ReportPrinter.WriteBlankLine(_report)
        ReportPrinter.WriteBlankLine(_report)
    End Sub

End Class
End Namespace
