' Finishes a two-sample comparison for the current entry in _looks. It turns accumulated sums into
' means, sorts each sample, and finds medians with confidence limits. It then runs t,
' Brown-Forsythe, Mann-Whitney, moment and optional bootstrap steps, and finally draws optional
' histograms, probability plots and a box plot. Samples live in 1-based arrays .X1/.X2, with their
' counts in .M1.N/.M2.N. Unsorted copies are taken before sorting for later use by the box plot.
' Class flags such as _tickCount, _marginRight, _gridStep and _offsetY choose which steps run.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Reporting
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa
    ''' <summary>
    ''' Expects .M1.Mean and .M2.Mean to hold running sums on entry, since each is divided by its
    ''' count here, so it must run once per accumulation.
    ''' </summary>
    Private Sub CompareTwoMeans()
        'ENTRY FOR TwoMeansG N Sample t-Test w/ X1 X2 Data Summary stored
        Dim I4 As Integer
        Dim I5 As Integer
        Dim JJ As Integer
        Dim KJ As Integer
        Dim SDIJ As Double
        Dim RIJ As Double

        Dim ALT1 As Double
        Dim ALT2 As Double
        Dim ALPHA0 As Double
        Dim ALT3 As Double
        Dim ALT4 As Double
        Dim ALPHA1 As Double
        Dim XMIN As Double
        Dim XMAX As Double

        Dim SC1(), SC2() As Double
        Dim AVE(), YL() As Double
        Dim MCP(,) As Double

        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(798058))

        With _looks(_currentIndex)
            ' GET DATA SUMMARY INFORMATION

            If .M1.N > 0 Then
                ' Turns the stored sum into the mean, e.g. a sum of 30 over N = 6 gives 5.
                .M1.Mean = .M1.Mean / .M1.N
                ' Trims the value and label arrays to N+1 elements, so indexes 1..N hold data and
                ' element 0 stays unused.
                ReDim Preserve .X1(.M1.N), _labels1(.M1.N)
                ' Copies the values before sorting, so entry order survives for the box plot's Y
                ' values and labels.
                _doubleArray = CType(_looks(_currentIndex).X1.Clone(), Double())

                ' Sorting is required because the percentile and quantile-interval routines read
                ' ordered data, and the XMIN/XMAX step later uses the first and last elements.
                ArraySorter.Sort(CInt(.M1.N), .X1)
                .M1.Median = Medians.PercentileValue(1, 0.5, CInt(.M1.N), .X1)
                ' ALT1 and ALT2 come back as ranks that index the sorted X1 directly to give the
                ' median's lower and upper limits.
                Call NormalDistribution.ConfIntQuantileSortedData(.M1.N, 0.5, .CIAlpha, ALT1, ALT2, ALPHA0)
                ' A non-positive rank means no interval could be formed, so both limits get
                ' -1.7E+308, the missing-value marker used throughout.
                If ALT1 > 0# And ALT2 > 0# Then
                    .M1.LCLMedian = .X1(CInt(ALT1))
                    .M1.UCLMedian = .X1(CInt(ALT2))
                Else
                    .M1.LCLMedian = -1.7E+308
                    .M1.UCLMedian = -1.7E+308
                End If
            End If
            ' Set even when the sample is empty, so the confidence level is always recorded.
            .M1.Alpha = .CIAlpha

            If .M2.N > 0 Then
                .M2.Mean = .M2.Mean / .M2.N
                ReDim Preserve .X2(.M2.N), _labels2(.M2.N)
                _doubleArrayTwo = CType(_looks(_currentIndex).X2.Clone(), Double())

                ArraySorter.Sort(CInt(.M2.N), .X2)
                .M2.Median = Medians.PercentileValue(1, 0.5, CInt(.M2.N), .X2)
                Call NormalDistribution.ConfIntQuantileSortedData(.M2.N, 0.5, .CIAlpha, ALT3, ALT4, ALPHA1)
                If ALT3 > 0# And ALT4 > 0# Then
                    .M2.LCLMedian = .X2(CInt(ALT3))
                    .M2.UCLMedian = .X2(CInt(ALT4))
                Else
                    .M2.LCLMedian = -1.7E+308
                    .M2.UCLMedian = -1.7E+308
                End If
            End If

            ' The same hypothesized difference and alpha go into the equal-variance,
            ' unequal-variance and Z result records.
            .TT.Equal.HypoValue = _hypoValue
            .TT.Equal.Alpha = _alphaLevel

            .TT.Unequal.HypoValue = _hypoValue
            .TT.Unequal.Alpha = _alphaLevel

            .TT.Z.HypoValue = _hypoValue
            .TT.Z.Alpha = _alphaLevel
            NonparametricTests.Initialize(.Nt1)
            NonparametricTests.Initialize(.Nt2)


            ' Requests moments up to the fourth; ComputeRankMoments later fills the SC arrays to
            ' this depth.
            .Nt1.MaxMoments = 4
            .Nt2.MaxMoments = 4

            ' Neutral defaults that stay in place unless a later step overwrites them.
            .Nt1.Sb1z = 0
            .Nt1.B2prob = 1.0#
            .Nt2.Sb1z = 0
            .Nt2.B2prob = 1.0#
            HypothesisTests.CreateMannWhitneyResult(.MW)
            HypothesisTests.ResetEqualVarianceResult(.LT)
            ' Reset to the missing marker before the pair check, so a run with only one non-empty
            ' sample leaves them missing.
            .Diff = -1.7E+308
            .SDdiff = -1.7E+308

            If .M1.N > 0 And .M2.N > 0 Then

                .MW.VarName(1) = _groupOneName
                .MW.VarName(2) = _groupTwoName
                ' The larger count sets the column size of MCP. For example, N1 = 8 and N2 = 12
                ' give MCP(2,12), where row 1 columns 9..12 stay zero and Nobs tells each test how
                ' many to read.
                If .M1.N < .M2.N Then
                    _maxObservations = CInt(.M2.N)
                Else
                    _maxObservations = CInt(.M1.N)
                End If
                ReDim .Nobs(2)

                .Nobs(1) = CInt(.M1.N)
                .Nobs(2) = CInt(.M2.N)


                ReDim MCP(2, _maxObservations)

                ' Depends on the sort: the smaller first element is the overall minimum, e.g.
                ' X1(1) = 2 and X2(1) = 3 give XMIN = 2, and the last elements give XMAX likewise.
                If .X1(1) < .X2(1) Then
                    XMIN = .X1(1)
                Else
                    XMIN = .X2(1)
                End If
                If .X1(.Nobs(1)) > .X2(.Nobs(2)) Then
                    XMAX = .X1(.Nobs(1))
                Else
                    XMAX = .X2(.Nobs(2))
                End If

                For I4 = 1 To .Nobs(1)
                    MCP(1, I4) = .X1(I4)
                Next I4

                For I5 = 1 To .Nobs(2)
                    MCP(2, I5) = .X2(I5)
                Next I5
                ' The t statistics from the raw sorted arrays run only when _tickCount is nonzero.
                If _tickCount <> 0 Then
                    Call HypothesisTests.ComputeT2Statistics(.RTest, .M1.N, .M2.N, .TT.Equal.HypoValue, .X1, .X2, _panel)
                End If

                .LT.Alpha = _alphaLevel
                ' Each sample is one row of MCP with its count in Nobs, and the alpha set just
                ' above goes into the result.
                Call HypothesisTests.TestBrownForsytheVariance(2, MCP, .Nobs, .LT) 'PERF LEVENE TEST FOR HOMOVAR

                ' Runs if either flag is nonzero, with Diff0 carrying the hypothesized location
                ' shift into the rank test.
                If _paddingValue <> 0 Or _marginBottom <> 0 Then
                    .MW.Diff0 = _hypoValue
                    Call HypothesisTests.RunMannWhitneyTest(1, 2, MCP, .Nobs, .MW)
                End If

                ' Sized to one element so the called routine can fill them; index 2 of SC1/SC2 is
                ' read next as each sample's sum of squares.
                ReDim SC1(0), SC2(0), AVE(0), YL(0)
                Call HypothesisTests.ComputeRankMoments(.M1.N, .X1, .M1.Mean, .Nt1.MaxMoments, SC1, AVE, _panel)
                Call HypothesisTests.ComputeRankMoments(.M2.N, .X2, .M2.Mean, .Nt2.MaxMoments, SC2, YL, _panel)
                .M1.Alpha = .CIAlpha
                .M2.Alpha = .CIAlpha
                .M1.SumSquares = SC1(2)
                .M2.SumSquares = SC2(2)
                ' Must come after the sums of squares are stored, since it builds the TT records
                ' from the completed sample summaries.
                Call HypothesisTests.ComputeTTest2TwoMeans(.M1, .M2, .TT, .CILimitType, .CIAlpha, .Sigma1, .Sigma2)
                .Dif.N = .M1.N + .M2.N
                ' Needs both samples and at least 3 observations in all. The standard error is
                ' sqrt(s1²/n1 + s2²/n2): s1 = 2, n1 = 4, s2 = 3, n2 = 9 give sqrt(1 + 1) ≈ 1.414,
                ' and a mean difference of 1 gives a z of about 0.707.
                If .M1.N >= 1 And .M2.N >= 1 And .M1.N + .M2.N >= 3 Then
                    SDIJ = System.Math.Sqrt(System.Math.Abs(.M1.StdDev ^ 2 / .M1.N + .M2.StdDev ^ 2 / .M2.N))

                    .SDdiff = SDIJ
                    RIJ = ((.M1.Mean - .M2.Mean)) / SDIJ
                    .Dif.StdDev = SDIJ
                    .Dif.ZTest = RIJ
                Else
                    .SDdiff = -1.7E+308
                    .Dif.ZTest = -1.7E+308
                End If


                If .M1.N >= 1 And .M2.N >= 1 Then
                    ' Copies the difference computed by ComputeTTest2TwoMeans, so that call must
                    ' come first.
                    .Diff = .TT.Z.Diff
                Else
                    .Diff = -1.7E+308
                End If
                ' Hands the moment arrays back into the Nt records after their last use here.
                NonparametricTests.Release(.M1.N, SC1, AVE, .Nt1)
                NonparametricTests.Release(.M2.N, SC2, YL, .Nt2)

                ' Stage statistics are computed before information times, in that order.
                ComputeStageStats()
                ComputeInformationTimes()
                ' The bootstrap copies each summary and its sorted values 1..N into T(0). It uses
                ' the class field _lastRow3 as the loop counter, leaving it at N+1.
                If .T(0).Boot.Active <> 0.0# Then
                    .T(0).SA = .M1
                    ReDim .T(0).Values1(CInt(.M1.N))
                    For _lastRow3 = 1 To CInt(.M1.N)
                        .T(0).Values1(_lastRow3) = .X1(_lastRow3)
                    Next _lastRow3
                    .T(0).SB = .M2
                    ReDim .T(0).Values2(CInt(.M2.N))
                    For _lastRow3 = 1 To CInt(.M2.N)
                        .T(0).Values2(_lastRow3) = .X2(_lastRow3)
                    Next _lastRow3
                    Call HypothesisTests.RunBootstrapAlternate(.T(0), _panel)
                End If

                ' The plotting calls below all share .NumPlots, which is reset to zero before they
                ' run.
                .NumPlots = 0

                If _marginRight <> 0 Then
                    ' Both histograms use the sorted samples with the same settings from chart
                    ' elements 24 and 25. DoEvents runs between the calls so the interface can
                    ' update.
                    Call PlotRenderer.CreateHistogram("", _chartElements(24).ParagraphValues(0), CInt(_chartElements(25).ParagraphValues(0)), _chartElements(24).PlotIndex, .NumPlots, _stringArrayOne, .Nobs(1), .X1, StringTable.GetString(39112), _dataSource, _panel)
                    ProgressReporter.DoEvents()
                    Call PlotRenderer.CreateHistogram("", _chartElements(24).ParagraphValues(0), CInt(_chartElements(25).ParagraphValues(0)), _chartElements(24).PlotIndex, .NumPlots, _stringArrayOne, .Nobs(2), .X2, StringTable.GetString(39112), _dataTag, _panel)
                    ProgressReporter.DoEvents()
                End If

                If _gridStep <> 0 Then
                    Call sngBoxPlot()
                    ProgressReporter.DoEvents()

                    ' _endValue is set before the first probability plot and _maxSpec before the
                    ' second; both branches of the VarNo test make the same call.
                    _endValue = _factorCell1
                    Call PlotRenderer.CreateProbPlot(_chartElements(28), _chartElements(29), _factorCursor, .NumPlots, _stringArrayOne, .Nobs(1), .X1, _dataSource, _panel, 1, 0)
                    ProgressReporter.DoEvents()
                    If _factorCell2.VarNo > 0 Then
                        _maxSpec = _factorCell2
                        Call PlotRenderer.CreateProbPlot(_chartElements(28), _chartElements(29), _factorCursor, .NumPlots, _stringArrayOne, .Nobs(2), .X2, _dataTag, _panel, 1, 0)
                    Else
                        _maxSpec = _factorCell2
                        Call PlotRenderer.CreateProbPlot(_chartElements(28), _chartElements(29), _factorCursor, .NumPlots, _stringArrayOne, .Nobs(2), .X2, _dataTag, _panel, 1, 0)
                    End If
                    ProgressReporter.DoEvents()
                End If

                ' The box plot needs its flag and a non-empty sample on each side.
                If _offsetY <> 0 And _looks(_currentIndex).M1.N > 0 And _looks(_currentIndex).M2.N > 0 Then


                    _boxPlotSpec.SPL.GraphicsInitType = 2


                    ' The total row count sizes XYData. KJ runs from 1 to N1+N2, with group 1's
                    ' rows first.
                    _boxPlotSpec.SPL.NumRows = (CInt(_looks(_currentIndex).M1.N + _looks(_currentIndex).M2.N))
                    _boxPlotSpec.SPL.Formtype = Enums._FormType.BoxPlotFrm1

                    _boxPlotSpec.SPL.EditInteractive = CInt(_chartElements(36).ParagraphValues(0))
                    _boxPlotSpec.SPL.VariableLabels = _factorCursor
                    _boxPlotSpec.SPL.NumGroups = 2

                    _boxPlotSpec.SPL.NumGrp1s = 2
                    _boxPlotSpec.SPL.NumGrp2s = 1
                    ReDim _boxPlotSpec.SPL.GroupName(2), _boxPlotSpec.SPL.Grp1Name(2), _boxPlotSpec.SPL.Grp2Name(2)

                    ' With no break variables, the groups are named from the data source and tag;
                    ' otherwise they use the group names and a factor label.
                    If _breakParms.NumVars = 0 Then
                        _boxPlotSpec.SPL.Labels.Y = StringTable.GetString(808356)
                        _boxPlotSpec.SPL.Labels.X = StringTable.GetString(143841)
                        _boxPlotSpec.SPL.GroupName(1) = _dataSource
                        _boxPlotSpec.SPL.GroupName(2) = _dataTag
                        _boxPlotSpec.SPL.Grp1Name(1) = _dataSource
                        _boxPlotSpec.SPL.Grp1Name(2) = _dataTag
                    Else


                        _boxPlotSpec.SPL.Labels.Y = ColumnWriter.GetFactorLabel(_allFactors(_anchorIndex), _factorCursor, 0)
                        _boxPlotSpec.SPL.Labels.X = StringTable.GetString(26420)

                        _boxPlotSpec.SPL.GroupName(1) = _groupOneName
                        _boxPlotSpec.SPL.GroupName(2) = _groupTwoName
                        _boxPlotSpec.SPL.Grp1Name(1) = _groupOneName
                        _boxPlotSpec.SPL.Grp1Name(2) = _groupTwoName
                    End If
                    _boxPlotSpec.SPL.Labels.YVar = _boxPlotSpec.SPL.Labels.Y
                    _boxPlotSpec.SPL.Labels.XVar = _boxPlotSpec.SPL.Labels.X
                    ' The title joins the Y label, a separator string and the X label.
                    _boxPlotSpec.SPL.Labels.T = _boxPlotSpec.SPL.Labels.Y + StringTable.GetString(560752) + _boxPlotSpec.SPL.Labels.X

                    _boxPlotSpec.SPL.OutMsg = StringTable.GetString(894395)

                    ReDim _boxPlotSpec.XYData(_boxPlotSpec.SPL.NumRows)
                    KJ = 0

                    For JJ = 1 To CInt(_looks(_currentIndex).M1.N)
                        KJ = KJ + 1

                        With _boxPlotSpec.XYData(KJ)
                            .Group = 1
                            .Grp1 = 1
                            .Grp2 = 1
                            .F = 1.0#
                            .W = 1.0#
                            .Text = _labels1(JJ)
                            ' Y and Text come from entry order, while X comes from the sorted
                            ' array at the same index.
                            .Y = _doubleArray(JJ)
                            .X = _looks(_currentIndex).X1(JJ)
                        End With

                    Next JJ

                    For JJ = 1 To CInt(_looks(_currentIndex).M2.N)
                        KJ = KJ + 1

                        With _boxPlotSpec.XYData(KJ)
                            .Group = 2
                            .Grp1 = 2
                            .Grp2 = 1
                            .F = 1.0#
                            .W = 1.0#
                            .Text = _labels2(JJ)

                            .Y = _doubleArrayTwo(JJ)
                            .X = _looks(_currentIndex).X2(JJ)
                        End With

                    Next JJ
                    ' Hands the completed spec and the shared plot counter to the box plot dialog.
                    Call BoxPlotRendering.RunBoxPlotDialog(_chartElements(35), _boxPlotSpec, _looks(_currentIndex).NumPlots, _stringArrayOne, _panel)
                    ProgressReporter.DoEvents()
                End If
            End If
        End With
    End Sub
End Class
End Namespace
