' Compares two groups of rows that each carry two numeric measurements, using a third variable as
' a group code of 1 or 2. RunComparison first reads every allowed record into Buckets, storing per
' row half the second-minus-first difference and the sum, and adds each into per-group running
' sums in _columns. A second pass over Buckets, after the means are known, accumulates sums of
' squares and cross products, which feed one-sample and two-sample tests through
' StatisticsHelpers. An optional block on Level runs rank-moment and Wilk probability routines on
' per-group Value1 minus Value2 differences, and a final pass fills Matrix with shifted, doubled
' differences per group.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder

    Private Sub RunComparison()

        Dim ReturnCode As Integer
        Dim XBar As Double
        Dim NXBar As Double
        Dim Attrib() As Double
        Dim NotAttrib() As Double
        Dim Temp() As Double
        Dim NotTemp() As Double

        NoteWriter.AppendText(ActivePanel.RichTextBox_Notes, StringTable.GetString(984856))
        ' The grand limits start at opposite extremes of the Double range, with the minimum at the
        ' top and the maximum at the bottom.
        ScatterSpecs(1).GrandMin = 1.0E+308
        ScatterSpecs(1).GrandMax = -1.0E+308

        ' Three variables are read: entries 1 and 2 are the two measurements and entry 3 is the
        ' group code; ColumnIndex ends as the largest VarNo among them.
        Iterations = 3
        ColumnIndex = 0
        ReDim ColumnNames(Iterations)
        For SelectedIndex = 1 To Iterations
            ColumnNames(SelectedIndex) = Trim(CellWriter.GetVariableName(0, 0, 0, ValueEntries(SelectedIndex).VarNo))
            If ColumnIndex < ValueEntries(SelectedIndex).VarNo Then
                ColumnIndex = ValueEntries(SelectedIndex).VarNo
            End If
        Next

        ExportPath = StringTable.GetString(984891) & ColumnWriter.FormatFactor(_factors(1), _variableLabels, 0) & StringTable.GetString(984898)
        ExportPath = ExportPath & ColumnWriter.FormatFactor(_factors(2), _variableLabels, 0)

        ' Payloads is indexed by VarNo, so sizing it to the largest VarNo keeps every lookup below
        ' in range; Buckets gets one slot per row because at most PageIndex rows can be kept.
        ReDim Payloads(ColumnIndex)
        ReDim Buckets(PageIndex)

        NonparametricTests.Initialize(ShapiroResult)
        NonparametricTests.Initialize(KolmogorovResult)
        ShapiroResult.MaxMoments = 4
        KolmogorovResult.MaxMoments = 4
        ShapiroResult.Sb1z = 0
        ShapiroResult.B2prob = 1
        KolmogorovResult.Sb1z = 0
        KolmogorovResult.B2prob = 1
        _rowCount = 0

        ' Rows are kept only if the filter allows them, ReadRecord leaves SeedValue at zero, all
        ' three values are numeric and the group code is exactly 1 or 2; anything else is silently
        ' skipped.
        For _pointIndex = 1 To PageIndex
            If (_pointIndex Mod 10 = 0) Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(ActivePanel.RichTextBox_Notes, StringTable.GetString(570922) & _pointIndex)
            End If

            If FilterEngine.IsRowAllowed(_pointIndex) Then
                CellWriter.ReadRecord(_pointIndex, Iterations, ValueEntries, Payloads, SeedValue)
                If SeedValue = 0 Then
                    If IsNumeric(Payloads(ValueEntries(3).VarNo)) Then
                        If IsNumeric(Payloads(ValueEntries(1).VarNo)) Then
                            If IsNumeric(Payloads(ValueEntries(2).VarNo)) Then
                                ' AxisMin is reused here only to hold the group code for the test
                                ' and the CInt below.
                                AxisMin = CDbl(Payloads(ValueEntries(3).VarNo))
                                If AxisMin = 1 Or AxisMin = 2 Then
                                    ' _rowCount is incremented before use, so Buckets is filled
                                    ' from index 1 and _rowCount always equals the number of
                                    ' stored rows.
                                    _rowCount = _rowCount + 1
                                    With Buckets(_rowCount)
                                        .GroupCode = CInt(AxisMin)
                                        .Value1 = CDbl(Payloads(ValueEntries(1).VarNo))
                                        .Value2 = CDbl(Payloads(ValueEntries(2).VarNo))
                                        .RowNumber = _pointIndex
                                        If AxisMin = 1 Then
                                            ' Example: Value1 = 10 and Value2 = 14 give Diff = (14
                                            ' - 10) / 2 = 2 and Total = 24; the Mean fields only
                                            ' hold running sums until the division after the count
                                            ' checks.
                                            .Diff = (.Value2 - .Value1) / 2
                                            .Total = .Value1 + .Value2
                                            _columns(1).Values(1).Mean = _columns(1).Values(1).Mean + .Value1
                                            _columns(1).Values(2).Mean = _columns(1).Values(2).Mean + .Value2
                                            _columns(1).Diff.Mean = _columns(1).Diff.Mean + .Diff
                                            _columns(1).Diff.Count = _columns(1).Diff.Count + 1
                                            _columns(1).Total.Mean = _columns(1).Total.Mean + .Total
                                            _columns(1).Total.Count = _columns(1).Total.Count + 1
                                            _columns(1).Values(1).Count = _columns(1).Values(1).Count + 1
                                            _columns(1).Values(2).Count = _columns(1).Values(2).Count + 1
                                        Else
                                            .Diff = (.Value2 - .Value1) / 2
                                            .Total = .Value1 + .Value2
                                            _columns(2).Values(1).Mean = _columns(2).Values(1).Mean + .Value1
                                            _columns(2).Values(2).Mean = _columns(2).Values(2).Mean + .Value2
                                            _columns(2).Diff.Mean = _columns(2).Diff.Mean + .Diff
                                            _columns(2).Diff.Count = _columns(2).Diff.Count + 1
                                            _columns(2).Total.Mean = _columns(2).Total.Mean + .Total
                                            _columns(2).Total.Count = _columns(2).Total.Count + 1
                                            _columns(2).Values(1).Count = _columns(2).Values(1).Count + 1
                                            _columns(2).Values(2).Count = _columns(2).Values(2).Count + 1
                                        End If
                                    End With
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' This restricts the comparison to a minimum of four rows
        If _rowCount < 4 Then
            Notes = StringTable.GetString(984909)
            Exit Sub
        End If

        If _columns(1).Diff.Count < 2 Then
            Notes = StringTable.GetString(984996)
            Exit Sub
        End If
        If _columns(2).Diff.Count < 2 Then
            Notes = StringTable.GetString(985095)
            Exit Sub
        End If

        ' BinCounts records the length of each of the six Matrix columns: odd slots take group 1's
        ' count and even slots group 2's.
        ReDim BinCounts(6)

        'The following calculates the means for group 1 and 2
        With _columns(1)
            .Values(1).Mean = .Values(1).Mean / .Values(1).Count
            .Values(2).Mean = .Values(2).Mean / .Values(2).Count
            .Diff.Mean = .Diff.Mean / .Diff.Count
            .Total.Mean = .Total.Mean / .Total.Count

            ' RowIndex ends as the larger of the two group counts and later sizes the second
            ' dimension of Matrix.
            RowIndex = CInt(.Total.Count)
            BinCounts(1) = CInt(.Total.Count)
            BinCounts(3) = CInt(.Total.Count)
            BinCounts(5) = CInt(.Total.Count)
        End With

        With _columns(2)
            .Values(1).Mean = .Values(1).Mean / .Values(1).Count
            .Values(2).Mean = .Values(2).Mean / .Values(2).Count
            .Diff.Mean = .Diff.Mean / .Diff.Count
            .Total.Mean = .Total.Mean / .Total.Count

            If .Total.Count > RowIndex Then
                RowIndex = CInt(.Total.Count)
            End If
            BinCounts(2) = CInt(.Total.Count)
            BinCounts(4) = CInt(.Total.Count)
            BinCounts(6) = CInt(.Total.Count)
        End With

        ' This pass needs the final means computed above, since each helper call measures
        ' deviations from them.
        For _pointIndex = 1 To _rowCount
            If (_pointIndex Mod 10 = 0) Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(ActivePanel.RichTextBox_Notes, StringTable.GetString(570922) & _pointIndex)
            End If
            If Buckets(_pointIndex).GroupCode = 1 Then
                With _columns(1)
                    ' The same four sums of squares plus one cross-product accumulation between
                    ' Value1 and Value2 are built for each group, selected by GroupCode.
                    StatisticsHelpers.AccumulateSumOfSquares(Buckets(_pointIndex).Diff, .Diff.Mean, .Diff.SumSquares)
                    StatisticsHelpers.AccumulateSumOfSquares(Buckets(_pointIndex).Total, .Total.Mean, .Total.SumSquares)
                    StatisticsHelpers.AccumulateSumOfSquares(Buckets(_pointIndex).Value1, .Values(1).Mean, .Values(1).SumSquares)
                    StatisticsHelpers.AccumulateSumOfSquares(Buckets(_pointIndex).Value2, .Values(2).Mean, .Values(2).SumSquares)
                    StatisticsHelpers.AccumulateCrossProducts(Buckets(_pointIndex).Value1, Buckets(_pointIndex).Value2, .Values(1).Mean, .Values(2).Mean, .Values(1).CrossSum, .Values(1).CrossSumX, .Values(1).CrossSumY)
                End With
            Else
                With _columns(2)
                    StatisticsHelpers.AccumulateSumOfSquares(Buckets(_pointIndex).Diff, .Diff.Mean, .Diff.SumSquares)
                    StatisticsHelpers.AccumulateSumOfSquares(Buckets(_pointIndex).Total, .Total.Mean, .Total.SumSquares)
                    StatisticsHelpers.AccumulateSumOfSquares(Buckets(_pointIndex).Value1, .Values(1).Mean, .Values(1).SumSquares)
                    StatisticsHelpers.AccumulateSumOfSquares(Buckets(_pointIndex).Value2, .Values(2).Mean, .Values(2).SumSquares)
                    StatisticsHelpers.AccumulateCrossProducts(Buckets(_pointIndex).Value1, Buckets(_pointIndex).Value2, .Values(1).Mean, .Values(2).Mean, .Values(1).CrossSum, .Values(1).CrossSumX, .Values(1).CrossSumY)
                End With
            End If
        Next

        ' Each of the eight accumulators gets its own one-sample test, sharing PooledVariance as
        ' the first argument.
        StatisticsHelpers.ComputeOneSampleTTest(PooledVariance, _columns(1).Values(1))
        StatisticsHelpers.ComputeOneSampleTTest(PooledVariance, _columns(1).Values(2))
        StatisticsHelpers.ComputeOneSampleTTest(PooledVariance, _columns(2).Values(1))
        StatisticsHelpers.ComputeOneSampleTTest(PooledVariance, _columns(2).Values(2))
        StatisticsHelpers.ComputeOneSampleTTest(PooledVariance, _columns(1).Diff)
        StatisticsHelpers.ComputeOneSampleTTest(PooledVariance, _columns(2).Diff)
        StatisticsHelpers.ComputeOneSampleTTest(PooledVariance, _columns(1).Total)
        StatisticsHelpers.ComputeOneSampleTTest(PooledVariance, _columns(2).Total)
        ' The explanatory paragraphs read each sequence's subject count from ColumnMeasure.
        _columns(1).ColumnMeasure = _columns(1).Diff
        _columns(2).ColumnMeasure = _columns(2).Diff

        ' Test kind 1 compares the group Diff values against Mu with the chosen Alternative; kinds
        ' 2 and 3 use zero and a two-sided alternative on Diff and Total respectively.
        StatisticsHelpers.ComputeTwoSampleTTest(1, PooledVariance, FirstSample, _columns(1).Diff, _columns(2).Diff, Mu, Alternative)
        StatisticsHelpers.ComputeTwoSampleTTest(2, PooledVariance, PreviousSample, _columns(1).Diff, _columns(2).Diff, 0, FENBEFEN.Enums._AlternativeHypo.NotEqual)
        StatisticsHelpers.ComputeTwoSampleTTest(3, PooledVariance, CurrentSample, _columns(1).Total, _columns(2).Total, 0, FENBEFEN.Enums._AlternativeHypo.NotEqual)
        SecondSample = FirstSample
        ' This call passes 1 - _currentValue * 2 where the others pass PooledVariance; for example
        ' _currentValue = 0.05 gives 0.9.
        StatisticsHelpers.ComputeTwoSampleTTest(1, 1 - _currentValue * 2, SecondSample, _columns(1).Diff, _columns(2).Diff, 0, FENBEFEN.Enums._AlternativeHypo.NotEqual)

        ' The last two arguments average crossed means, group 1's first with group 2's second and
        ' group 1's second with group 2's first, the same values stored in _centerX and Theta
        ' below.
        StatisticsHelpers.FindBracketBound(Median, Mean, Phi, _currentValue, FirstSample.ScaleStep, FirstSample.Threshold, _
            (_columns(1).Values(1).Mean + _columns(2).Values(2).Mean) / 2, _
            (_columns(1).Values(2).Mean + _columns(2).Values(1).Mean) / 2)

        ' Here the per-row difference is Value1 - Value2 without halving, the opposite sign to
        ' Diff; for Value1 = 10 and Value2 = 14 it is -4.
        If Level <> 0 Then
            ReDim Temp(0)
            ReDim NotTemp(0)
            ReDim Attrib(0)
            ReDim NotAttrib(0)

            MinCount = 0
            MaxCount = 0

            XBar = 0
            NXBar = 0
            ' Both arrays are sized to the total row count, since either group could in principle
            ' hold nearly all rows; MinCount and MaxCount track how much of each is filled.
            ReDim ForecastValues(_rowCount)
            ReDim ResidualValues(_rowCount)
            For _pointIndex = 1 To _rowCount
                If Buckets(_pointIndex).GroupCode = 1 Then
                    MinCount = MinCount + 1
                    ForecastValues(MinCount) = Buckets(_pointIndex).Value1 - Buckets(_pointIndex).Value2
                    XBar = XBar + ForecastValues(MinCount)
                Else
                    MaxCount = MaxCount + 1
                    ResidualValues(MaxCount) = Buckets(_pointIndex).Value1 - Buckets(_pointIndex).Value2
                    NXBar = NXBar + ResidualValues(MaxCount)
                End If
            Next

            ' MinCount and MaxCount are at least two here because of the group checks above.
            XBar = XBar / MinCount
            NXBar = NXBar / MaxCount
            HypothesisTests.ComputeRankMoments(MinCount, ForecastValues, XBar, ShapiroResult.MaxMoments, Temp, Attrib, ActivePanel)
            ProgressReporter.DoEvents()
            HypothesisTests.ComputeRankMoments(MaxCount, ResidualValues, NXBar, KolmogorovResult.MaxMoments, NotTemp, NotAttrib, ActivePanel)
            ProgressReporter.DoEvents()
            NonparametricTests.Release(MinCount, Temp, Attrib, ShapiroResult)
            NonparametricTests.Release(MaxCount, NotTemp, NotAttrib, KolmogorovResult)
            ' Each array is sorted over its filled length only before being passed to
            ' ComputeWilkProb.
            Call ArraySorter.Sort(MinCount, ForecastValues)
            Call ArraySorter.Sort(MaxCount, ResidualValues)
            Sampler.ComputeWilkProb(MinCount, ForecastValues, Rate, Shift, ReturnCode)
            Sampler.ComputeWilkProb(MaxCount, ResidualValues, Scale, Bias, ReturnCode)
        End If

        ' _centerX and Theta average the crossed means, for example (20 + 24) / 2 = 22.
        _centerX = (_columns(1).Values(1).Mean + _columns(2).Values(2).Mean) / 2
        Theta = (_columns(1).Values(2).Mean + _columns(2).Values(1).Mean) / 2

        ' When DegreesOfFreedom is nonzero, Tolerance and LowerBound are read as percentages of
        ' _centerX; for example _centerX = 20 and Tolerance = 10 give Sigma = 2, otherwise they
        ' are used as absolute values.
        If DegreesOfFreedom <> 0 Then
            Sigma = _centerX * (Tolerance / 100)
            ZScore = _centerX * (LowerBound / 100)
        Else
            Sigma = Tolerance
            ZScore = LowerBound
        End If

        ' Group 1 rows fill columns 1, 3 and 5, each shifted by Sigma, ZScore or Mu and doubled;
        ' group 2 rows fill columns 2, 4 and 6 with Diff doubled and unshifted.
        ReDim Matrix(6, RowIndex)
        FrequencyCount = 0
        BinCount = 0
        For _pointIndex = 1 To _rowCount
            If (_pointIndex Mod 10 = 0) Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(ActivePanel.RichTextBox_Notes, StringTable.GetString(570922) & _pointIndex)
            End If
            If Buckets(_pointIndex).GroupCode = 1 Then
                With _columns(1)
                    FrequencyCount = FrequencyCount + 1
                    ' Example: Diff = 2 and Sigma = 0.5 give (2 - 0.5) * 2 = 3; doubling turns the
                    ' halved difference back into the full second-minus-first difference.
                    Matrix(1, FrequencyCount) = (Buckets(_pointIndex).Diff - Sigma) * 2
                    Matrix(3, FrequencyCount) = (Buckets(_pointIndex).Diff - ZScore) * 2
                    Matrix(5, FrequencyCount) = (Buckets(_pointIndex).Diff - Mu) * 2
                End With
            Else
                With _columns(2)
                    ' FrequencyCount and BinCount fill their columns from index 1 independently,
                    ' so each column's used length matches its BinCounts entry.
                    BinCount = BinCount + 1
                    Matrix(2, BinCount) = Buckets(_pointIndex).Diff * 2
                    Matrix(4, BinCount) = Buckets(_pointIndex).Diff * 2
                    Matrix(6, BinCount) = Buckets(_pointIndex).Diff * 2
                End With
            End If
        Next
    End Sub

End Class
End Namespace
