Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder20

    ''' <summary>Each used value's data row, group and value, in reading order (for the stored residuals).</summary>
    Private _valueRows As New List(Of Integer)
    Private _valueGroups As New List(Of Integer)
    Private _valueData As New List(Of Double)

    ''' <summary>
    ''' Reads the groups of the one-way analysis: with a factor, the values of variable _resultCode
    ''' by the levels of the first factor; without one, each chosen variable is a group. Leaves the
    ''' group sizes, sums and means, the values by group (_valueMatrix), the analysis of variance
    ''' (term 1 the groups with _standardDeviations(1) its sum of squares, _sumOfSquares(0) the
    ''' error and _totalsByGroup(0) the total sum of squares, the error df in _data.ListCount), the
    ''' F test, the group means with their limits, the normality tests of the residuals and the
    ''' four equal-variance tests; and draws the means plot when slot 18 asks for it. Fewer than two
    ''' groups, or no error df, sets _captionText.
    ''' </summary>
    Private Sub GetPlotSequence()
        Dim names As New List(Of String)
        Dim groups As New List(Of List(Of Double))
        Dim rows As Integer = CellWriter.GetCount()
        Dim value As DataTypes.ValueType
        _valueRows.Clear()
        _valueGroups.Clear()
        _valueData.Clear()
        If _showFactorNames = 1 Then
            Dim response As DataTypes.ValueType = _factorTypes(_resultCode).Var
            Dim level As DataTypes.ValueType = _factorLevels(1).Var
            _formattedText = ColumnWriter.FormatFactor(_factorTypes(_resultCode), _factorIndex, 0)
            For row As Integer = 1 To rows
                If Not FilterEngine.IsRowAllowed(row) Then Continue For
                _data.RowCount += 1
                response.Row = row : level.Row = row
                Dim y As Object = CellWriter.ReadValue(response)
                Dim g As Object = CellWriter.ReadValue(level)
                If response.IsMissing OrElse level.IsMissing Then _data.MissingCount += 1 : Continue For
                Dim index As Integer = names.IndexOf(CStr(g))
                If index < 0 Then names.Add(CStr(g)) : groups.Add(New List(Of Double)) : index = names.Count - 1
                groups(index).Add(CDbl(y))
                _valueRows.Add(row) : _valueGroups.Add(index + 1) : _valueData.Add(CDbl(y))
            Next
        Else
            _factorLevels(1).Fixed = 1
            _formattedText = ""
            For v As Integer = 1 To _tableColumns
                names.Add(ColumnWriter.FormatFactor(_factorTypes(v), _factorIndex, 0))
                groups.Add(New List(Of Double))
                value = _factorTypes(v).Var
                For row As Integer = 1 To rows
                    If Not FilterEngine.IsRowAllowed(row) Then Continue For
                    _data.RowCount += 1
                    value.Row = row
                    Dim y As Object = CellWriter.ReadValue(value)
                    If value.IsMissing Then _data.MissingCount += 1 : Continue For
                    groups(v - 1).Add(CDbl(y))
                    _valueRows.Add(row) : _valueGroups.Add(v) : _valueData.Add(CDbl(y))
                Next
            Next
        End If

        Dim k As Integer = names.Count
        Dim n As Integer = 0
        For Each g As List(Of Double) In groups
            n += g.Count
        Next
        If k < 2 OrElse n <= k Then
            _captionText = StringTable.GetString(798371)
            Exit Sub
        End If

        ReDim _groupSizes(k), _groupSums(k), _sampleValues(k), _varianceValues(k), _sumOfSquares(k), _totalsByGroup(k), _stdDevValues(k)
        ReDim _valueMatrix(k, groups.Max(Function(g) g.Count))
        Dim grand As Double = 0
        For g As Integer = 1 To k
            _groupSizes(g) = groups(g - 1).Count
            For r As Integer = 1 To _groupSizes(g)
                _valueMatrix(g, r) = groups(g - 1)(r - 1)
                _groupSums(g) += _valueMatrix(g, r)
            Next
            _totalsByGroup(g) = _groupSums(g)
            grand += _groupSums(g)
            _sampleValues(g) = If(_groupSizes(g) > 0, _groupSums(g) / _groupSizes(g), 0)
        Next
        grand /= n
        Dim ssBetween As Double = 0, ssWithin As Double = 0
        Dim moments(4) As Double
        For g As Integer = 1 To k
            For r As Integer = 1 To _groupSizes(g)
                Dim residual As Double = _valueMatrix(g, r) - _sampleValues(g)
                _sumOfSquares(g) += residual * residual
                For p As Integer = 2 To 4
                    moments(p) += residual ^ p / n
                Next
            Next
            ssWithin += _sumOfSquares(g)
            ssBetween += _groupSizes(g) * (_sampleValues(g) - grand) ^ 2
            _stdDevValues(g) = If(_groupSizes(g) > 1, Math.Sqrt(_sumOfSquares(g) / (_groupSizes(g) - 1)), -1.7E+308)
        Next

        ' The design of the table: one factor of k levels, its term and the error.
        _data.FactorCount = 1
        _data.TermCount = 2
        _data.GroupCount = 2
        _data.VariableCount = 2
        _data.ValidCount = n
        _data.ObservationCount = n
        _data.TotalCount = n
        _data.VarCount = n
        _data.ListCount = n - k
        _groupCounts(1) = k
        ReDim _groupLengths(2), _sampleSizes(2)
        ReDim _standardDeviations(2)
        _standardDeviations(1) = ssBetween
        _sumOfSquares(0) = ssWithin
        _totalsByGroup(0) = ssBetween + ssWithin
        _groupSizes(0) = n
        _groupSums(0) = grand * n

        Dim mse As Double = ssWithin / (n - k)
        _statsResult.FRatio = If(mse > 0, ssBetween / (k - 1) / mse, -1.7E+308)
        _statsResult.FProb = If(mse > 0, 1 - NormalDistribution.FProbability(_statsResult.FRatio, k - 1, n - k), -1.7E+308)
        _statsResult.SampleSize = n
        _statsResult.TermCount = k
        _statsResult.DimCount = k
        ReDim _columnTitles(k), _rankedItems(k)
        Dim t As Double = Math.Abs(NormalDistribution.InverseT(_probThreshold / 2, n - k))
        For g As Integer = 1 To k
            _columnTitles(g) = names(g - 1)
            Dim se As Double = Math.Sqrt(mse / Math.Max(_groupSizes(g), 1))
            With _rankedItems(g)
                .Count = _groupSizes(g)
                .MeanValue = _sampleValues(g)
                .LowerLimit = _sampleValues(g) - t * se
                .UpperLimit = _sampleValues(g) + t * se
                .TestStat = If(se > 0, _sampleValues(g) / se, -1.7E+308)
            End With
        Next

        NonparametricTests.Initialize(_normalityTest)
        NonparametricTests.Release(n, Nothing, moments, _normalityTest)
        HypothesisTests.TestBrownForsytheVariance(k, CType(_valueMatrix.Clone, Double(,)), _groupSizes, _fTestOne)
        HypothesisTests.TestWeightedVariance(k, CType(_valueMatrix.Clone, Double(,)), _groupSizes, _fTestTwo)
        HypothesisTests.RunRankedVarianceTest(k, CType(_valueMatrix.Clone, Double(,)), _groupSizes, _fTestThree)
        HypothesisTests.RunEqualVarianceTest(k, CType(_valueMatrix.Clone, Double(,)), _groupSizes, _fTestFour)

        If _showMeanPlot <> 0 Then
            ReportWriter4.WriteMeanPlot(k, _sampleValues, _columnTitles, ColumnWriter.FormatFactor(_factorLevels(1), _factorIndex, 0), _formattedText, _formattedText, "", _boxPlotData)
            ReportWriter4.ShowPlotForm(FENBEFEN.Enums._FormType.BoxPlotSpread, 0, k, _boxPlotData, _endRow, _summaryValues, "", 0, _notesPanel, False)
        End If
    End Sub

    ''' <summary>The box plots of the groups' values (slot 17), counted in _startRow.</summary>
    Private Sub SaveGroupData()
        Dim k As Integer = _groupCounts(1)
        Dim values(_data.ValidCount) As Double
        Dim levels(_data.ValidCount) As Integer
        Dim i As Integer = 0
        For g As Integer = 1 To k
            For r As Integer = 1 To _groupSizes(g)
                i += 1
                values(i) = _valueMatrix(g, r)
                levels(i) = g
            Next
        Next
        ReportWriter4.BoxPlotSingleFactor(i, k, values, levels, _columnTitles, ColumnWriter.FormatFactor(_factorLevels(1), _factorIndex, 0), _formattedText, _formattedText, _boxPlotData)
        ReportWriter4.ShowPlotForm(FENBEFEN.Enums._FormType.BoxPlotSpread, 0, i, _boxPlotData, _startRow, _summaryLabels, "", 0, _notesPanel, False)
    End Sub

    ''' <summary>The stored-result columns of storage, as the panel's slots name them.</summary>
    Private Sub AssignStorageColumns(ByRef storage As SectionVariable.StorageType, ByRef cells() As ReportTypes.CellRecord)
        ColumnWriter.DefineColumns(storage, _columnHeaders, cells)
    End Sub

    ''' <summary>
    ''' The groups' statistics (slot 127) under the summary headings: size, mean, standard
    ''' deviation, standard error and the limits of the mean.
    ''' </summary>
    Private Sub BuildHomogeneityPage()
        ReportSettings.PageLayout.OutputWidth = 7
        _reportSection.FirstSectionTitle = 1
        WriteSummarySection()
        For g As Integer = 1 To _groupCounts(1)
            ReportPrinter.WriteRow(_columnTitles(g), 0, _groupSizes(g), _defaultAlign, ValueFormatter.FormatValue(_sampleValues(g), _numberFormats.Mean), _defaultAlign, ValueFormatter.FormatValue(_stdDevValues(g), _numberFormats.SD), _defaultAlign, ValueFormatter.FormatValue(If(_stdDevValues(g) = -1.7E+308, -1.7E+308, _stdDevValues(g) / Math.Sqrt(_groupSizes(g))), _numberFormats.SD), _defaultAlign, ValueFormatter.FormatValue(_rankedItems(g).LowerLimit, _numberFormats.Mean), _defaultAlign, ValueFormatter.FormatValue(_rankedItems(g).UpperLimit, _numberFormats.Mean), _defaultAlign, _reportSection)
        Next
        ReportPrinter.WriteBlankLine(_reportSection)
    End Sub

    ''' <summary>
    ''' The Kruskal-Wallis test of the groups (slot 16): its df (k - 1), statistic, chi-square
    ''' probability and decision, in the layout of the variance tests' table.
    ''' </summary>
    Private Sub WriteKruskalWallisTest()
        Dim k As Integer = _groupCounts(1)
        Dim sizes(k) As Double
        For g As Integer = 1 To k
            sizes(g) = _groupSizes(g)
        Next
        Dim values(,) As Double = CType(_valueMatrix.Clone, Double(,))
        TableBuilder.KruskalWallisStatistic(k, values, sizes, _chiSquare)
        _degreesOfFreedom = k - 1
        Dim p As Double = 1 - NormalDistribution.ChiSquareCdf(_chiSquare, _degreesOfFreedom)
        ReportSettings.PageLayout.OutputWidth = 12
        _reportSection.FirstSectionTitle = 1
        _reportSection.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_reportSection)
        ReportPrinter.ApplyTabStops(_rulers(2), _reportSection)
        ReportPrinter.ApplyFormatting(_reportSection, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(892831), 0, StringTable.GetString(892850), 0, StringTable.GetString(892861), 0, StringTable.GetString(892872), 0, _reportSection)
        ReportPrinter.WriteCells(StringTable.GetString(892919), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(892824) & _titleSuffix & StringTable.GetString(36888), 0, _reportSection)
        ReportPrinter.ApplyFormatting(_reportSection, 0, 0)
        ReportPrinter.WriteCells(_degreesOfFreedom, 0, ValueFormatter.FormatValue(_chiSquare, _numberFormats.TS), _defaultAlign, ValueFormatter.FormatValue(p, _numberFormats.Prob), _defaultAlign, If(p < _tolerance, StringTable.GetString(199614), StringTable.GetString(199621)), 0, _reportSection)
        ReportPrinter.WriteBlankLine(_reportSection)
    End Sub

    ''' <summary>
    ''' The multiple comparisons of the group means the panel asks for (the positions EigenSolver's
    ''' PopulateWorksheet reads): each requested method in turn on the groups PrepareSummary gives,
    ''' with the error mean square and df of the analysis of variance.
    ''' </summary>
    Private Sub WriteSupportVectorReport()
        PrepareSummary()
        Dim k As Integer = _correlationMatrices.GroupCount
        If k < 2 OrElse _correlationMatrices.ParamPos Is Nothing Then Exit Sub
        With _correlationMatrices
            ReDim .GroupCounts(k), .Counts(k), .GroupOrder(k)
            Dim means(k) As Double
            For g As Integer = 1 To k
                .GroupCounts(g) = .GroupSizes(g)
                .Counts(g) = .GroupSizes(g)
                means(g) = .GroupMeans(g)
            Next
            ArraySorter.RankIndices(k, means, .GroupOrder)
            .MeanSquareError = _previousValue
            .ErrorDF = _data.ErrorDF
            Dim harmonic As Double = 0
            For g As Integer = 1 To k
                harmonic += 1 / Math.Max(.GroupSizes(g), 1)
            Next
            .StandardError = Math.Sqrt(_previousValue * harmonic / k)
        End With
        For Each method As Integer In {1, 2, 3, 4, 5, 6, 7, 20, 21, 22, 23, 24, 25, 26}
            If method > _correlationMatrices.ParamPos.GetUpperBound(0) OrElse _correlationMatrices.ParamPos(method) = 0 Then Continue For
            _correlationMatrices.TestType = method
            _correlationMatrices.TestMethod = method
            _correlationMatrices.ReportType = method
            _reportSection.FirstSectionTitle = 1
            If method >= 23 Then
                EigenSolver.RunReport(_correlationMatrices, _reportSection)
            Else
                EigenSolver.ComparePairs(_correlationMatrices, _reportSection)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stores each used value's residual (its value less its group's mean) and its group's mean in
    ''' the result columns the panel chose, in the value's data row.
    ''' </summary>
    Private Sub SaveResidualsToSheet()
        If _storageMode.NumSVC = 0 Then Exit Sub
        For i As Integer = 0 To _valueRows.Count - 1
            Dim mean As Double = _sampleValues(_valueGroups(i))
            If _storageMode.SV(1).Active = 1 Then CellWriter.WriteNumber(_valueData(i) - mean, _valueRows(i), _storageMode.SV(1).FCol)
            If _storageMode.NumSV >= 2 AndAlso _storageMode.SV(2).Active = 1 Then CellWriter.WriteNumber(mean, _valueRows(i), _storageMode.SV(2).FCol)
        Next
    End Sub

    ''' <summary>Starts the term table's page count afresh.</summary>
    Private Sub ResetPage()
        _lineNumber = 0
        _pageNumber = 0
    End Sub

    ''' <summary>
    ''' The pairwise Kruskal-Wallis statistics of the groups into the square matrix BuildPage
    ''' prints, with the groups' names and its degrees of freedom.
    ''' </summary>
    Private Sub PrintMat()
        Dim k As Integer = _groupCounts(1)
        Dim sizes(k) As Double
        For g As Integer = 1 To k
            sizes(g) = _groupSizes(g)
        Next
        Dim values(,) As Double = CType(_valueMatrix.Clone, Double(,))
        ReDim _distanceMatrix(k, k)
        ModelUtilities2.ComputeRankedPairwise(0, k, values, sizes, _distanceMatrix)
        _statsResult.DimCount = k
        _statsResult.vDfe = k - 1
        _statsResult.vDfU = _data.ValidCount - k
    End Sub

End Class
End Namespace
