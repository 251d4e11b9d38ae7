' Finishes a two-sample report once both samples have been gathered. Each sample's running total
' becomes a mean, and the sample is sorted to give its median and median confidence limits; then
' the sample alphas and the shared settings of the equal-variance, unequal-variance and Z tests
' are set. When both samples hold data, they are packed into one two-row matrix for the
' Brown-Forsythe and optional Mann-Whitney tests. Each sample's moments feed the two-mean tests
' and the normality results, and the histograms, probability plots and combined box plot are drawn
' as the flags ask. Every step reads class fields that earlier steps fill.
Namespace Reporting
    Partial Friend NotInheritable Class BoxPlotReport

        ''' <summary>
        ''' Expects each Mean field to hold a sum and each value array to hold N values from index 1
        ''' on, since all loops and ReDims below count from 1 to N.
        ''' </summary>
        Private Sub BuildReport()

            Dim IFault, J, I, K As Integer

            NoteWriter.AppendText(_inputPanel.RichTextBox_Notes, _columnHeaders(88))

            If _meanOption.N > 0 Then
                ' Mean arrives as a running sum, so a sum of 12 over N = 4 gives a mean of 3.
                _meanOption.Mean = _meanOption.Mean / _meanOption.N
                ReDim Preserve _weightValues(_meanOption.N)
                ReDim Preserve _factorNames(_meanOption.N)
                ' The copy is taken before the in-place sort, so _lowerBounds keeps the entry
                ' order that later becomes the box plot's Y values.
                _lowerBounds = _weightValues.Clone
                ArraySorter.Sort(_meanOption.N, _weightValues)
                _meanOption.Median = Medians.PercentileValue(1, 0.5, _meanOption.N, _weightValues)
                ' Returns two indices into the sorted array in _confidenceLevel and _upperLimit;
                ' the limits are the sorted values at those positions.
                NormalDistribution.MedianConfidenceLimits((_meanOption.N), 0.5, _complement, _confidenceLevel, _upperLimit, _zScore)
                If _confidenceLevel > 0 And _upperLimit > 0 Then
                    _meanOption.LCLMedian = _weightValues(_confidenceLevel)
                    _meanOption.UCLMedian = _weightValues(_upperLimit)
                Else
                    ' When either index is not positive, both limits get -1.7E+308, close to the
                    ' most negative Double.
                    _meanOption.LCLMedian = -1.7E+308
                    _meanOption.UCLMedian = -1.7E+308
                End If
            End If
            If _secondMeanOption.N > 0 Then
                ' Same steps for the second sample: values in _upperBounds, labels in _levelNames,
                ' unsorted copy in _coefficients.
                _secondMeanOption.Mean = _secondMeanOption.Mean / _secondMeanOption.N
                ReDim Preserve _upperBounds(_secondMeanOption.N)
                ReDim Preserve _levelNames(_secondMeanOption.N)
                _coefficients = _upperBounds.Clone
                ArraySorter.Sort(_secondMeanOption.N, _upperBounds)
                _secondMeanOption.Median = Medians.PercentileValue(1, 0.5, _secondMeanOption.N, _upperBounds)
                NormalDistribution.MedianConfidenceLimits((_secondMeanOption.N), 0.5, _complement, _confidenceLevel, _upperLimit, _zScore)
                If _confidenceLevel > 0 And _upperLimit > 0 Then
                    _secondMeanOption.LCLMedian = _upperBounds(_confidenceLevel)
                    _secondMeanOption.UCLMedian = _upperBounds(_upperLimit)
                Else
                    _secondMeanOption.LCLMedian = -1.7E+308
                    _secondMeanOption.UCLMedian = -1.7E+308
                End If
            End If

            ' The samples' own alpha comes from _complement, while the three mean tests below use
            ' _testAlpha.
            _meanOption.Alpha = _complement
            _secondMeanOption.Alpha = _complement

            ' The equal-variance, unequal-variance and Z tests all test against _lowerLimit, which
            ' the Mann-Whitney test also uses as Diff0.
            _ttest.Equal.HypoValue = _lowerLimit
            _ttest.Equal.Alpha = _testAlpha

            _ttest.Unequal.HypoValue = _lowerLimit
            _ttest.Unequal.Alpha = _testAlpha

            _ttest.Z.HypoValue = _lowerLimit
            _ttest.Z.Alpha = _testAlpha


            NonparametricTests.Initialize(_normalityTestOne)
            NonparametricTests.Initialize(_normalityTestTwo)

            ' Sb1z and B2prob are given 0 and 1 before Release fills the normality results.
            _normalityTestOne.MaxMoments = 4
            _normalityTestTwo.MaxMoments = 4

            _normalityTestOne.Sb1z = 0
            _normalityTestOne.B2prob = 1
            _normalityTestTwo.Sb1z = 0
            _normalityTestTwo.B2prob = 1

            ' These run before the both-samples check, so both results are initialized even when a
            ' sample is empty and the tests are skipped.
            HypothesisTests.CreateMannWhitneyResult(_mannWhitneyOption)
            HypothesisTests.ResetEqualVarianceResult(_equalVarianceOption)

            If _meanOption.N > 0 And _secondMeanOption.N > 0 Then

                _mannWhitneyOption.VarName(1) = _firstGroupName
                _mannWhitneyOption.VarName(2) = _secondGroupName

                ' The matrix width is the larger sample size; N1 = 3 and N2 = 5 give 5.
                If _meanOption.N < _secondMeanOption.N Then
                    _iterationCount = _secondMeanOption.N
                Else
                    _iterationCount = _meanOption.N
                End If

                ' Holds each group's size at indices 1 and 2, and the tests read how many matrix
                ' cells of each row are real values from it.
                ReDim _rankArray(2)
                _rankArray(1) = _meanOption.N
                _rankArray(2) = _secondMeanOption.N

                ' ReDim fills with zeros, so with sizes 3 and 5, row 1 keeps zeros in columns 4
                ' and 5 and only _rankArray marks them unused.
                ReDim _matrixValues(2, _iterationCount)

                ' Both arrays are sorted, so the smaller of the two first entries is the pooled
                ' minimum.
                If _weightValues(1) < _upperBounds(1) Then
                    _pValue = _weightValues(1)
                Else
                    _pValue = _upperBounds(1)
                End If

                ' Likewise the larger of the two last entries, at positions N1 and N2, is the
                ' pooled maximum.
                If _weightValues(_rankArray(1)) > _upperBounds(_rankArray(2)) Then
                    _chiSquareValue = _weightValues(_rankArray(1))
                Else
                    _chiSquareValue = _upperBounds(_rankArray(2))
                End If

                For _valueIndex = 1 To _rankArray(1)
                    _matrixValues(1, _valueIndex) = _weightValues(_valueIndex)
                Next _valueIndex
                For _valueIndex = 1 To _rankArray(2)
                    _matrixValues(2, _valueIndex) = _upperBounds(_valueIndex)
                Next _valueIndex


                _equalVarianceOption.Alpha = _testAlpha
                HypothesisTests.TestBrownForsytheVariance(2, _matrixValues, _rankArray, _equalVarianceOption)
                ' A nonzero _showMannWhitney turns on the Mann-Whitney test.
                If _showMannWhitney <> 0 Then
                    _mannWhitneyOption.Diff0 = _lowerLimit
                    HypothesisTests.RunMannWhitneyTest(1, 2, _matrixValues, _rankArray, _mannWhitneyOption)
                End If


                ' Moments go into _observedValues and _expectedValues; DoEvents between the calls
                ' lets the interface respond during long runs.
                HypothesisTests.ComputeRankMoments(_meanOption.N, _weightValues, _meanOption.Mean, _normalityTestOne.MaxMoments, _observedValues, _firstSample, _inputPanel)
                ProgressReporter.DoEvents()
                HypothesisTests.ComputeRankMoments(_secondMeanOption.N, _upperBounds, _secondMeanOption.Mean, _normalityTestTwo.MaxMoments, _expectedValues, _secondSample, _inputPanel)
                ProgressReporter.DoEvents()

                ' Element 2 of each moment array is taken as that sample's sum of squares before
                ' the two-mean tests read the mean options.
                _meanOption.SumSquares = _observedValues(2)
                _secondMeanOption.SumSquares = _expectedValues(2)

                ' The t-test runs before Release, which takes the same moment arrays. The Z test
                ' takes the sigmas of cells 140 and 141 (0 none), as the two-sample t test's.
                _sumOfSquares = MathHelper.ReadDouble(_cells(140).ParagraphValues(0)) : _standardDeviation = MathHelper.ReadDouble(_cells(141).ParagraphValues(0))
                HypothesisTests.ComputeTTest2TwoMeans(_meanOption, _secondMeanOption, _ttest, _testType, _complement, _sumOfSquares, _standardDeviation)
                NonparametricTests.Release(_meanOption.N, _observedValues, _firstSample, _normalityTestOne)
                NonparametricTests.Release(_secondMeanOption.N, _expectedValues, _secondSample, _normalityTestTwo)

                ' Runs on the sorted arrays; IFault keeps only the second call's code.
                Sampler.ComputeWilkProb(_rankArray(1), _weightValues, _lowerQuartile, _medianValue, IFault)
                Sampler.ComputeWilkProb(_rankArray(2), _upperBounds, _upperQuartile, _modeValue, IFault)

                ' Starts at 0 and is passed to each plot call in turn.
                _columnIndex = 0

                ' A nonzero _showHistograms turns on histograms, a nonzero _showProbabilityPlots turns on
                ' probability plots, and a nonzero _showBoxPlot turns on the box plot.
                If _showHistograms <> 0 Then
                    ' Both histograms share the settings in cells 24 and 25; each title joins
                    ' string 917920 with the sample label.
                    PlotRenderer.CreateHistogram("", _cells(24).Values(0), _cells(25).Values(0), _cells(24).Number, _columnIndex, _labels, _rankArray(1), _weightValues, StringTable.GetString(917920) & _firstSampleLabel, _firstSampleLabel, _inputPanel)
                    ProgressReporter.DoEvents()
                    PlotRenderer.CreateHistogram("", _cells(24).Values(0), _cells(25).Values(0), _cells(24).Number, _columnIndex, _labels, _rankArray(2), _upperBounds, StringTable.GetString(917920) & _secondSampleLabel, _secondSampleLabel, _inputPanel)
                    ProgressReporter.DoEvents()
                End If

                If _showProbabilityPlots <> 0 Then

                    ProgressReporter.DoEvents()

                    ' Whichever branch runs, _quaternaryValueType takes _tertiaryValueType and the
                    ' second sample is plotted with the same cells 28 and 29 as the first.
                    _secondaryValueType = _primaryValueType
                    PlotRenderer.CreateProbPlot(_cells(28), _cells(29), _nameOption, _columnIndex, _labels, _rankArray(1), _weightValues, _firstSampleLabel, _inputPanel, 1, 0)
                    ProgressReporter.DoEvents()

                    If _tertiaryValueType.VarNo > 0 Then
                        _quaternaryValueType = _tertiaryValueType
                        PlotRenderer.CreateProbPlot(_cells(28), _cells(29), _nameOption, _columnIndex, _labels, _rankArray(2), _upperBounds, _secondSampleLabel, _inputPanel, 1, 0)
                    Else
                        _quaternaryValueType = _tertiaryValueType
                        PlotRenderer.CreateProbPlot(_cells(28), _cells(29), _nameOption, _columnIndex, _labels, _rankArray(2), _upperBounds, _secondSampleLabel, _inputPanel, 1, 0)
                    End If
                    ProgressReporter.DoEvents()

                End If


                'BoxPlot Graphic
                If _showBoxPlot <> 0 And _meanOption.N > 0 And _secondMeanOption.N > 0 Then

                    _boxPlotConfig.SPL.GraphicsInitType = 2
                    ' One row per value of both samples, for example 3 + 5 = 8 rows.
                    _boxPlotConfig.SPL.NumRows = _meanOption.N + _secondMeanOption.N
                    _boxPlotConfig.SPL.Formtype = FENBEFEN.Enums._FormType.BoxPlotFrm1


                    ' The interactive-edit setting is the first value of cell 36, converted to
                    ' Integer.
                    _boxPlotConfig.SPL.EditInteractive = CInt(_cells(36).Values(0))

                    _boxPlotConfig.SPL.VariableLabels = _nameOption

                    _boxPlotConfig.SPL.NumGroups = 2
                    _boxPlotConfig.SPL.NumGrp1s = 2
                    _boxPlotConfig.SPL.NumGrp2s = 1

                    ReDim _boxPlotConfig.SPL.GroupName(2)
                    ReDim _boxPlotConfig.SPL.Grp1Name(2)
                    ReDim _boxPlotConfig.SPL.Grp2Name(2)

                    ' With no break variables the axes and groups use the fixed strings and sample
                    ' labels; otherwise the Y label comes from the current factor and the groups
                    ' from the group names.
                    If _breakParams.NumVars = 0 Then
                        _boxPlotConfig.SPL.Labels.Y = StringTable.GetString(808356)
                        _boxPlotConfig.SPL.Labels.X = StringTable.GetString(143841)

                        _boxPlotConfig.SPL.GroupName(1) = _firstSampleLabel
                        _boxPlotConfig.SPL.GroupName(2) = _secondSampleLabel

                        _boxPlotConfig.SPL.Grp1Name(1) = _firstSampleLabel
                        _boxPlotConfig.SPL.Grp1Name(2) = _secondSampleLabel

                    Else

                        _boxPlotConfig.SPL.Labels.Y = ColumnWriter.FormatFactor(_auxFactors(_factorIndex), _nameOption, 0)
                        _boxPlotConfig.SPL.Labels.X = StringTable.GetString(26420)

                        _boxPlotConfig.SPL.GroupName(1) = _firstGroupName
                        _boxPlotConfig.SPL.GroupName(2) = _secondGroupName

                        _boxPlotConfig.SPL.Grp1Name(1) = _firstGroupName
                        _boxPlotConfig.SPL.Grp1Name(2) = _secondGroupName

                    End If

                    _boxPlotConfig.SPL.Labels.YVar = _boxPlotConfig.SPL.Labels.Y
                    _boxPlotConfig.SPL.Labels.XVar = _boxPlotConfig.SPL.Labels.X

                    ' The title joins the Y label, string 560752 and the X label.
                    _boxPlotConfig.SPL.Labels.T = _boxPlotConfig.SPL.Labels.Y & StringTable.GetString(560752) & _boxPlotConfig.SPL.Labels.X
                    _boxPlotConfig.SPL.OutMsg = StringTable.GetString(894395)

                    ' Rows are used from 1 to NumRows; J runs 1..N1 for the first sample and
                    ' N1+1..N1+N2 for the second, with row 0 unused.
                    ReDim _boxPlotConfig.XYData(_boxPlotConfig.SPL.NumRows)

                    J = 0

                    For I = 1 To _meanOption.N
                        J = J + 1
                        With _boxPlotConfig.XYData(J)
                            .Group = 1
                            .Grp1 = 1
                            .Grp2 = 1
                            .F = 1
                            .W = 1
                            .Text = _factorNames(I)
                            ' Text and Y follow the original entry order, while X comes from the
                            ' sorted array.
                            .Y = _lowerBounds(I)
                            .X = _weightValues(I)
                        End With
                    Next I

                    For K = 1 To _secondMeanOption.N
                        J = J + 1
                        With _boxPlotConfig.XYData(J)
                            .Group = 2
                            .Grp1 = 2
                            .Grp2 = 1
                            .F = 1
                            .W = 1
                            .Text = _levelNames(K)
                            .Y = _coefficients(K)
                            .X = _upperBounds(K)
                        End With
                    Next K

                    ' Draws the combined plot with the settings in cell 35 and the rows built
                    ' above.
                    BoxPlotRendering.RunBoxPlotDialog(_cells(35), _boxPlotConfig, _columnIndex, _labels, _inputPanel)
                    ProgressReporter.DoEvents()
                    'End of Combined Boxplot Code

                End If

            End If

        End Sub

    End Class
End Namespace
