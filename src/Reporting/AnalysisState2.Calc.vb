Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2

    Private Const MissingValue As Double = -1.7E+308

    ''' <summary>
    ''' The ratio study of one pass of BuildRatioReport: reads the sales (ReadSales), makes the
    ''' levels of the group variable Factors2(1) the cells 1 to SampleIndices(1) of a one-factor
    ''' table (cell 0 holds all sales), fills each cell's statistics (FillCell) and, with two
    ''' levels or more, the tests across levels (CompareLevels). No sale leaves NumRowsFilled 0.
    ''' </summary>
    Private Sub ComputeRatioStudy()
        ErrorText = RatioName()
        ReadSales()
        If Options.NumRowsFilled = 0 Then Exit Sub
        Dim k As Integer = SampleIndices(1)
        ' One factor: term "A" is tested against the error term, whose formula repeats the term's
        ' so that TableBuilder.ResolveLabelIndex pairs them (WriteDetailReport, LoadFactors).
        Options.FactorCount = 1
        Options.LabelCount = 2
        Options.GroupCount = 2
        ReDim GridLabels(2, 0), Labels(2)
        GridLabels(1, 0) = "A"
        Labels(1) = GridLabels(1, 0)
        Labels(2) = GridLabels(1, 0)
        ReDim ColumnIndices(k), RowIndices(k), _numerators(k), _residuals(k), _totals(k), _deviations(k)
        ReDim DataY(k), DataZ(k), DataW(k), DataU(k), DataV(k), SampleValues(k), PercentValues(k)
        ReDim WeightVector(k), ClassWidths(k), TransformedValues(k), GroupMeans(k), GroupVariances(k), Coefficients(k)
        ReDim PredictedValues(k), ObservedSeries(k), RowMeans(k), RowSums(k)
        ReDim CandidateModels(k), PrimaryRegressions(k), ReducedModels(k), FullModels(k)
        ReDim Communalities(k), Loadings(k), Eigenvalues(k), Scores(k), NormalityTests(k), NormalityResults(k)
        For cell As Integer = 0 To k
            FillCell(cell)
        Next
        NormalityTest = NormalityTests(0)
        If k > 1 Then CompareLevels(k)
    End Sub

    ''' <summary>
    ''' Reads each row the filter allows: its sale date within the date limits, its sale code among
    ''' the chosen codes, its group value, and its ratio (ReadRatio). A ratio outside the ratio
    ''' limits (compared in the report's scale) or, with the outlier rule, outside the fences
    ''' Q1 - k IQR and Q3 + k IQR of all ratios read (k the rule's multiplier, Median) is set aside
    ''' in RemovedValues(1 To RemovedSaleCount) with its reasons. The others are the study's sales:
    ''' Observations (ratios), XValues (appraised), ZValues (sale prices), SelectedRows and
    ''' LevelCodes, with the levels' names in GroupLabels (0 for all sales).
    ''' </summary>
    Private Sub ReadSales()
        Dim dateVar As DataTypes.ValueType = ValueKind
        Dim codeVar As DataTypes.ValueType = SecondaryValueKind
        Dim groupVar As DataTypes.ValueType = Factors2(1).Var
        CellWriter.PrepareVariable(dateVar)
        CellWriter.PrepareVariable(codeVar)
        groupVar.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
        Dim ratios As New List(Of Double), apps As New List(Of Double), sales As New List(Of Double)
        Dim rows As New List(Of Integer), groups As New List(Of Object)
        Options.CountObservations = 0
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            Options.CountObservations += 1
            Dim saleDate As Double = 0
            If dateVar.VarNo > 0 Then
                dateVar.Row = row
                CellWriter.GetValue(dateVar)
                If dateVar.IsMissing Then Continue For
                saleDate = CDbl(dateVar.Value)
                If (LagCount = 1 AndAlso saleDate < Quantile) OrElse (ResampleCount = 1 AndAlso saleDate > Weight) Then Continue For
            End If
            If codeVar.VarNo > 0 Then
                codeVar.Row = row
                Dim code As String = UCase(CStr(CellWriter.GetValue(codeVar)))
                If codeVar.IsMissing OrElse Array.IndexOf(VariableNames, code, 1, PopulationSize) < 0 Then Continue For
            End If
            Dim group As Object = ""
            If _showDetails Then
                groupVar.Row = row
                group = CellWriter.GetValue(groupVar)
                If groupVar.IsMissing Then Continue For
            End If
            Dim app, sale, ratio As Double
            If Not ReadRatio(row, saleDate, app, sale, ratio) Then Continue For
            ratios.Add(ratio) : apps.Add(app) : sales.Add(sale) : rows.Add(row) : groups.Add(group)
        Next

        Dim lowerFence As Double = Double.MinValue, upperFence As Double = Double.MaxValue
        If Group = 1 AndAlso ratios.Count > 0 Then
            Dim all() As Double = ratios.Prepend(0.0).ToArray()
            Dim order() As Integer = Nothing
            ArraySorter.RankIndices(ratios.Count, all, order)
            Dim q1 As Double = Medians.PercentileByIndex(1, 0.25, ratios.Count, all, order)
            Dim q3 As Double = Medians.PercentileByIndex(1, 0.75, ratios.Count, all, order)
            lowerFence = q1 - Median * (q3 - q1)
            upperFence = q3 + Median * (q3 - q1)
        End If
        RemovedSaleCount = 0
        ReDim RemovedValues(0)
        Dim kept As New List(Of Integer)
        For i As Integer = 0 To ratios.Count - 1
            Dim reason1 As String = "", reason2 As String = ""
            If RatioBoundary.MinRatioFlag = 1 AndAlso _scaleFactor * ratios(i) < RatioBoundary.MinRatio Then reason1 = StringTable.GetString(1298493) & RatioBoundary.MinRatio
            If RatioBoundary.MaxRatioFlag = 1 AndAlso _scaleFactor * ratios(i) > RatioBoundary.MaxRatio Then reason1 = StringTable.GetString(1298556) & RatioBoundary.MaxRatio
            If ratios(i) < lowerFence OrElse ratios(i) > upperFence Then reason2 = StringTable.GetString(1298619) & Median & StringTable.GetString(1298694) & Median & StringTable.GetString(1298733)
            If reason1 = "" AndAlso reason2 = "" Then
                kept.Add(i)
            Else
                RemovedSaleCount += 1
                ReDim Preserve RemovedValues(RemovedSaleCount)
                With RemovedValues(RemovedSaleCount)
                    .Row = rows(i) : .Group = groups(i) : .RatioValue = ratios(i) : .Reason1 = reason1 : .Reason2 = reason2
                End With
            End If
        Next

        ' The levels, in the order of their values; without a group variable all sales are level 1.
        Dim names As New List(Of String)
        Dim values(0) As Object
        For Each i As Integer In kept
            If Not names.Contains(CStr(groups(i))) Then
                names.Add(CStr(groups(i)))
                ReDim Preserve values(names.Count)
                values(names.Count) = groups(i)
            End If
        Next
        Dim order2() As Integer = Nothing
        ColumnWriter.SortValues(names.Count, values, order2, groupVar)
        ReDim GroupLabels(names.Count)
        GroupLabels(0) = StringTable.GetString(553682)
        For j As Integer = 1 To names.Count
            GroupLabels(j) = If(_showDetails, CStr(values(order2(j))), GroupLabels(0))
        Next
        SampleIndices(1) = names.Count

        Dim n As Integer = kept.Count
        Options.NumRowsFilled = n
        Options.IterationCount = n
        ReDim Observations(n), XValues(n), ZValues(n), SelectedRows(n), LevelCodes(n)
        For j As Integer = 1 To n
            Dim i As Integer = kept(j - 1)
            Observations(j) = ratios(i) : XValues(j) = apps(i) : ZValues(j) = sales(i) : SelectedRows(j) = rows(i)
            LevelCodes(j) = Array.IndexOf(GroupLabels, CStr(groups(i)), 1)
            If Not _showDetails Then LevelCodes(j) = 1
        Next
    End Sub

    ''' <summary>
    ''' The ratio of a row: the ratio variable itself (app = ratio, sale = 1, so that the weighted
    ''' mean is the mean), or the appraised value (the sum of the appraisal variables) over the sale
    ''' price (the sum of the sale variables), the price time-adjusted to the reference date
    ''' ScaleFactor at Ratio percent a month when asked (simple, not compounded; a month 365.25 / 12
    ''' days). False when a value is missing or the price is not positive.
    ''' </summary>
    Private Function ReadRatio(ByVal row As Integer, ByVal saleDate As Double, ByRef app As Double, ByRef sale As Double, ByRef ratio As Double) As Boolean
        Select Case _ratioType
            Case FENBEFEN.Enums._RatioType.Ratios
                If Not ReadNumber(TertiaryFactors(1), row, ratio) Then Return False
                app = ratio
                sale = 1
                Return True
            Case FENBEFEN.Enums._RatioType.OneAppOneSale
                If Not ReadNumber(TertiaryFactors(1), row, app) OrElse Not ReadNumber(TertiaryFactors(2), row, sale) Then Return False
            Case Else
                Dim part As Double
                app = 0 : sale = 0
                For j As Integer = 1 To ProcedureMode.FirstVarCount
                    If Not ReadNumber(ProcedureMode.FirstVarList(j), row, part) Then Return False
                    app += part
                Next
                For j As Integer = 1 To ProcedureMode.SecondVarCount
                    If Not ReadNumber(ProcedureMode.SecondVarList(j), row, part) Then Return False
                    sale += part
                Next
        End Select
        If RowCount = 1 Then sale *= 1 + Ratio / 100 * (ScaleFactor - saleDate) / (365.25 / 12)
        If sale <= 0 Then Return False
        ratio = app / sale
        Return True
    End Function

    Private Function ReadNumber(ByRef factor As Factors.FactorType, ByVal row As Integer, ByRef value As Double) As Boolean
        factor.Var.Row = row
        CellWriter.GetValue(factor.Var)
        If factor.Var.IsMissing Then Return False
        value = CDbl(factor.Var.Value)
        Return True
    End Function

    ''' <summary>
    ''' The statistics of cell (a level, or 0 for all sales) that the report writers read, from its
    ''' ratios r, appraised values A and sale prices S: n (ColumnIndices), the sums of r (_numerators),
    ''' of squared deviations from the mean (_residuals), of A, S, A², AS and S² (DataY, DataZ, DataW,
    ''' DataU, DataV); mean, median, weighted mean (sum A / sum S) in WeightVector, ClassWidths
    ''' (median also in _totals) and TransformedValues; the sum of absolute deviations from the
    ''' median (PercentValues, SampleValues: the COD's numerator); the count within WithinPercent percent
    ''' of the median (RowIndices); the standard deviation (GroupMeans) and coefficient of variation
    ''' in percent (GroupVariances); the trimmed sum of the TrimPercent percent trimmed mean
    ''' (Coefficients); the order-statistic limits of the median (PredictedValues, ObservedSeries);
    ''' the medians of A and S (RowMeans, RowSums); the normality tests and the regressions.
    ''' </summary>
    Private Sub FillCell(ByVal cell As Integer)
        Dim members As New List(Of Integer)
        For i As Integer = 1 To Options.NumRowsFilled
            If cell = 0 OrElse LevelCodes(i) = cell Then members.Add(i)
        Next
        Dim n As Integer = members.Count
        Dim r(n), a(n), s(n) As Double
        For j As Integer = 1 To n
            r(j) = Observations(members(j - 1)) : a(j) = XValues(members(j - 1)) : s(j) = ZValues(members(j - 1))
            _numerators(cell) += r(j)
            DataY(cell) += a(j) : DataZ(cell) += s(j)
            DataW(cell) += a(j) * a(j) : DataU(cell) += a(j) * s(j) : DataV(cell) += s(j) * s(j)
        Next
        ColumnIndices(cell) = n
        Dim mean As Double = _numerators(cell) / n
        Dim order() As Integer = Nothing
        ArraySorter.RankIndices(n, r, order)
        Dim med As Double = Medians.PercentileByIndex(1, 0.5, n, r, order)
        Dim moments(4) As Double
        For j As Integer = 1 To n
            _residuals(cell) += (r(j) - mean) ^ 2
            SampleValues(cell) += Math.Abs(r(j) - med)
            If Math.Abs(r(j) - med) <= WithinPercent / 100 * Math.Abs(med) Then RowIndices(cell) += 1
            For p As Integer = 2 To 4
                moments(p) += (r(j) - mean) ^ p / n
            Next
        Next
        Dim weighted As Double = DataY(cell) / DataZ(cell)
        _totals(cell) = med
        WeightVector(cell) = mean
        ClassWidths(cell) = med
        TransformedValues(cell) = weighted
        PercentValues(cell) = SampleValues(cell)
        ' WriteRatioReport prints 100 * (100 / mean) * |_deviations / n| in its price-related
        ' column: stored so that it shows the price-related differential, mean / weighted mean, in
        ' percent.
        _deviations(cell) = n * mean * (mean / weighted) / 100
        ' A single ratio has no spread: its standard deviation and COV show 0.
        Dim sd As Double = If(n > 1, Math.Sqrt(_residuals(cell) / (n - 1)), 0)
        GroupMeans(cell) = sd
        GroupVariances(cell) = If(mean <> 0, 100 * sd / mean, MissingValue)
        ' Trimmed sum: TrimPercent percent of n off each end, fractional end values weighted in part, so
        ' that the divisor is n (1 - 2 TrimPercent / 100).
        Dim trim As Double = n * TrimPercent / 100
        Dim whole As Integer = CInt(Math.Floor(trim))
        For j As Integer = whole + 1 To n - whole
            Coefficients(cell) += r(order(j))
        Next
        If whole + 1 <= n - whole Then Coefficients(cell) -= (trim - whole) * (r(order(whole + 1)) + r(order(n - whole)))
        ' Distribution-free limits of the median: order statistics j and n + 1 - j, j the largest
        ' with P(Binomial(n, 1/2) < j) <= alpha / 2 (at least 1, the range).
        Dim limit As Integer = 1
        Do While limit < n AndAlso MathNet.Numerics.Distributions.Binomial.CDF(0.5, n, limit) <= (1 - ThresholdValue / 100) / 2
            limit += 1
        Loop
        PredictedValues(cell) = r(order(limit))
        ObservedSeries(cell) = r(order(n + 1 - limit))
        ArraySorter.RankIndices(n, a, order)
        RowMeans(cell) = Medians.PercentileByIndex(1, 0.5, n, a, order)
        ArraySorter.RankIndices(n, s, order)
        RowSums(cell) = Medians.PercentileByIndex(1, 0.5, n, s, order)

        NonparametricTests.Initialize(NormalityTests(cell))
        NonparametricTests.Release(n, Nothing, moments, NormalityTests(cell))
        FillSampleMoments(cell, n, NormalityTests(cell))

        If _ratioType <> FENBEFEN.Enums._RatioType.Ratios Then FillRegressions(cell, n, r, a, s, med)
    End Sub

    ''' <summary>
    ''' The large-sample tests of skewness and kurtosis: |sqrt(b1)| and |b2 - E(b2)| against their
    ''' standard errors under normality, with the two-sided normal probabilities and the 5% and 1%
    ''' critical values (missing below four ratios).
    ''' </summary>
    Private Sub FillSampleMoments(ByVal cell As Integer, ByVal n As Double, ByRef tests As Grid.NormTestType)
        With NormalityResults(cell)
            .Skewness = MissingValue : .Kurtosis = MissingValue : .ProbSkew = MissingValue : .ProbKurt = MissingValue
            .Sb1Crit95 = MissingValue : .Sb1Crit99 = MissingValue : .B2crit95 = MissingValue : .B2crit99 = MissingValue
            If n < 4 OrElse tests.Skewness = MissingValue Then Exit Sub
            Dim seSkew As Double = Math.Sqrt(6 * (n - 2) / ((n + 1) * (n + 3)))
            Dim seKurt As Double = Math.Sqrt(24 * n * (n - 2) * (n - 3) / ((n + 1) ^ 2 * (n + 3) * (n + 5)))
            .Skewness = Math.Abs(tests.Skewness)
            .Kurtosis = Math.Abs(tests.Kurtosis - 3 * (n - 1) / (n + 1))
            .ProbSkew = 2 * (1 - NormalDistribution.NormalCdf(.Skewness / seSkew))
            .ProbKurt = 2 * (1 - NormalDistribution.NormalCdf(.Kurtosis / seKurt))
            .Sb1Crit95 = NormalDistribution.ComputeNormalQuantile(0.975) * seSkew
            .Sb1Crit99 = NormalDistribution.ComputeNormalQuantile(0.995) * seSkew
            .B2crit95 = NormalDistribution.ComputeNormalQuantile(0.975) * seKurt
            .B2crit99 = NormalDistribution.ComputeNormalQuantile(0.995) * seKurt
        End With
    End Sub

    ''' <summary>
    ''' The regressions of a cell: the price-related bias (CandidateModels: (r - median) / median on
    ''' log2 of the value proxy A / (2 median) + S / 2, limits at ConfidencePercent percent, tested at MinValue),
    ''' and the ratio on the sale price (PrimaryRegressions), on the appraised value (ReducedModels)
    ''' and on the value proxy (FullModels), with the probabilities of their Spearman correlations.
    ''' </summary>
    Private Sub FillRegressions(ByVal cell As Integer, ByVal n As Integer, ByVal r() As Double, ByVal a() As Double, ByVal s() As Double, ByVal med As Double)
        Dim proxy(n), logProxy(n), bias(n) As Double
        For j As Integer = 1 To n
            proxy(j) = a(j) / med / 2 + s(j) / 2
            logProxy(j) = If(proxy(j) > 0, Math.Log(proxy(j)) / Math.Log(2), MissingValue)
            bias(j) = (r(j) - med) / med
        Next
        ' Each is fitted when its section is on, which reads its levels.
        If ShowFooter <> 0 OrElse Ceiling <> 0 Then Communalities(cell) = FitRatioLine(CandidateModels(cell), n, logProxy, bias, 1 - ConfidencePercent / 100, MinValue)
        If MarginFlag <> 0 Then Loadings(cell) = FitRatioLine(PrimaryRegressions(cell), n, s, r, FootnoteValue, FootnoteValue)
        If AlignFlag <> 0 Then Eigenvalues(cell) = FitRatioLine(ReducedModels(cell), n, a, r, AlternateSignificanceThreshold, AlternateSignificanceThreshold)
        If IndentFlag <> 0 Then Scores(cell) = FitRatioLine(FullModels(cell), n, proxy, r, NoteValue, NoteValue)
    End Sub

    ''' <summary>
    ''' Fits y on x (1 To n; a missing x leaves its pair out) through RegressionMethods, with limits at
    ''' limitAlpha and the slope's decision at testAlpha, and sets Spearman's correlation; gives its
    ''' two-sided probability (t approximation). Fewer than three pairs leave the model missing.
    ''' </summary>
    Private Function FitRatioLine(ByRef model As Regression.LinRegType, ByVal n As Integer, ByVal x() As Double, ByVal y() As Double, ByVal limitAlpha As Double, ByVal testAlpha As Double) As Double
        Dim xs As New List(Of Double), ys As New List(Of Double)
        For j As Integer = 1 To n
            If x(j) <> MissingValue Then xs.Add(x(j)) : ys.Add(y(j))
        Next
        RegressionMethods.AllocateArrays(model)
        model.Corr = MissingValue : model.Spearman = MissingValue
        For k As Integer = 0 To 1
            model.Beta(k) = MissingValue : model.SeBeta(k) = MissingValue : model.TValue(k) = MissingValue
            model.TProb(k) = MissingValue : model.BetaLCL(k) = MissingValue : model.BetaUCL(k) = MissingValue
        Next
        If xs.Count < 3 Then Return MissingValue
        ' x is centred for accuracy; the slope, its tests and the correlation do not change.
        Dim xMean As Double = xs.Average()
        model.Beta(0) = 0 : model.Beta(1) = 0 : model.SeBeta(0) = 0 : model.SeBeta(1) = 0
        For j As Integer = 0 To xs.Count - 1
            Dim cx As Double = xs(j) - xMean
            model.XX(0, 0) += 1 : model.XX(0, 1) += cx : model.XX(0, 2) += ys(j)
            model.XX(1, 1) += cx * cx : model.XX(1, 2) += cx * ys(j) : model.XX(2, 2) += ys(j) * ys(j)
        Next
        model.XX(1, 0) = model.XX(0, 1)
        model.N = xs.Count
        model.df = xs.Count - 2
        model.DFT = xs.Count - 1
        model.Mean(2) = ys.Average()
        model.Alpha = limitAlpha
        RegressionMethods.FitLinearRegression(model)
        If model.TProb(1) <> MissingValue Then model.Decision(1) = StringTable.GetString(If(model.TProb(1) <= testAlpha, 199614, 199621))
        Dim rho As Double = MathNet.Numerics.Statistics.Correlation.Spearman(xs, ys)
        If Double.IsNaN(rho) Then Return MissingValue
        model.Spearman = rho
        If Math.Abs(rho) >= 1 Then Return 0
        Return 2 * (1 - NormalDistribution.StudTProb(Math.Abs(rho) * Math.Sqrt((xs.Count - 2) / (1 - rho * rho)), xs.Count - 2))
    End Function

    ''' <summary>
    ''' The tests across the levels 1 to k: the four equal-variance tests (Brown-Forsythe, Levene,
    ''' the rank test and Bartlett, as the one-way analysis of variance reports them) at LowerLimit,
    ''' Kruskal-Wallis (LinRegOptions), and the analysis of variance of the ratios (term 1: its
    ''' df EventCounts(1) and sum of squares Highs(1); the error mean square BetaValue on ErrorDF).
    ''' </summary>
    Private Sub CompareLevels(ByVal k As Integer)
        Dim values(k, ColumnIndices.Skip(1).Max()) As Double
        Dim sizes(k) As Double
        Dim filled(k) As Integer
        For i As Integer = 1 To Options.NumRowsFilled
            filled(LevelCodes(i)) += 1
            values(LevelCodes(i), filled(LevelCodes(i))) = Observations(i)
        Next
        Dim between As Double = 0, within As Double = 0
        Dim grand As Double = _numerators(0) / ColumnIndices(0)
        For g As Integer = 1 To k
            sizes(g) = ColumnIndices(g)
            between += ColumnIndices(g) * (_numerators(g) / ColumnIndices(g) - grand) ^ 2
            within += _residuals(g)
        Next
        PooledVarianceMode.Alpha = LowerLimit : SeparateVarianceMode.Alpha = LowerLimit
        WelchVarianceMode.Alpha = LowerLimit : DefaultVarianceMode.Alpha = LowerLimit
        HypothesisTests.TestBrownForsytheVariance(k, CType(values.Clone, Double(,)), CType(ColumnIndices.Clone, Integer()), PooledVarianceMode)
        HypothesisTests.TestWeightedVariance(k, CType(values.Clone, Double(,)), CType(ColumnIndices.Clone, Integer()), SeparateVarianceMode)
        HypothesisTests.RunRankedVarianceTest(k, CType(values.Clone, Double(,)), CType(ColumnIndices.Clone, Integer()), WelchVarianceMode)
        HypothesisTests.RunEqualVarianceTest(k, CType(values.Clone, Double(,)), CType(ColumnIndices.Clone, Integer()), DefaultVarianceMode)

        Dim h As Double
        TableBuilder.KruskalWallisStatistic(k, CType(values.Clone, Double(,)), sizes, h)
        LinRegOptions.TestStatistic = h
        LinRegOptions.PValue = 1 - NormalDistribution.ChiSquareCdf(h, k - 1)

        ReDim EventCounts(1), Highs(1)
        EventCounts(1) = k - 1
        Highs(1) = between
        Options.ErrorDF = ColumnIndices(0) - k
        BetaValue = If(Options.ErrorDF > 0, within / Options.ErrorDF, 0)
    End Sub

End Class
End Namespace
