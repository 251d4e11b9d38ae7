' Finishes two samples accumulated in the current look entry, compares them and optionally plots
' them. For each sample, the stored total becomes a mean, the value array is trimmed, an unsorted
' copy is kept, and the array is sorted so the median and its confidence limits can be read by
' position. When both samples have values, the method runs in order a variance test, optional t2
' and Mann-Whitney tests, moments, t tests, a z statistic for the difference, a summary report and
' an optional bootstrap. Histograms, probability plots and a box plot follow when their flags are
' nonzero; the box plot pairs the saved unsorted copies with the sorted arrays.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS
#Region "Dimensions"
    Private Sub RunTwoMeansComparison()
        Dim MinCVLCL1 As Double
        Dim MinCVUCL1 As Double
        Dim ActualAlpha1 As Double
        Dim MinCVLCL2 As Double
        Dim MinCVUCL2 As Double
        Dim ActualAlpha2 As Double
        Dim F1() As Double
        Dim F2() As Double
        Dim XMax As Double
        Dim XMin As Double
        Dim X1Moments() As Double
        Dim X2Moments() As Double
        Dim D(,) As Double
        Dim i As Integer
        Dim StdDev_Difference As Double
        Dim Z_Test As Double
        Dim J1 As Integer
        Dim K As Integer
        Call NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(798058))
        With _looks(CurrentIndex)
            If .M1.N > 0 Then
                ' Mean is divided by N here, so on entry it must hold the sum of the values, and a
                ' second call would divide again; a sum of 30 over N = 6 gives 5.
                .M1.Mean = .M1.Mean / .M1.N
                ' Values are used from index 1 to N, so trimming to N drops the unused tail while
                ' keeping element 0.
                ReDim Preserve .X1(.M1.N)
                ReDim Preserve Labels1(.M1.N)
                ' The clone keeps the original input order, which still matches Labels1, because
                ' the next line sorts X1 in place; the box plot later reads Y values and labels
                ' from this copy.
                _savedX1 = CType(.X1.Clone, Double())
                Call ArraySorter.SortArray(.M1.N, .X1)
                .M1.Median = Medians.PercentileValue(1, 0.5, .M1.N, .X1)
                ' Wrapping N in parentheses passes it by value, so the routine cannot change the
                ' count; it returns the positions of the lower and upper limits and the alpha
                ' actually reached.
                Call NormalDistribution.MedianConfidenceLimits((.M1.N), 0.5, .CIAlpha, MinCVLCL1, MinCVUCL1, ActualAlpha1)
                If (MinCVLCL1 > 0) And (MinCVUCL1 > 0) Then
                    ' The limits are Double positions used as array indexes, so under Option
                    ' Strict Off they are rounded to an Integer; only positive positions are used.
                    .M1.LCLMedian = .X1(MinCVLCL1)
                    .M1.UCLMedian = .X1(MinCVUCL1)
                Else
                    ' -1.7E+308 marks a value as missing, and the method sets it wherever a
                    ' statistic cannot be computed.
                    .M1.LCLMedian = -1.7E+308
                    .M1.UCLMedian = -1.7E+308
                End If
            End If
            .M1.Alpha = .CIAlpha
        End With
        With _looks(CurrentIndex)
            If .M2.N > 0 Then
                .M2.Mean = .M2.Mean / .M2.N
                ReDim Preserve .X2(.M2.N)
                ReDim Preserve Labels2(.M2.N)
                _savedX2 = CType(.X2.Clone, Double())
                Call ArraySorter.SortArray(.M2.N, .X2)
                .M2.Median = Medians.PercentileValue(1, 0.5, .M2.N, .X2)
                Call NormalDistribution.MedianConfidenceLimits((.M2.N), 0.5, .CIAlpha, MinCVLCL2, MinCVUCL2, ActualAlpha2)
                If (MinCVLCL2 > 0) And (MinCVUCL2 > 0) Then
                    .M2.LCLMedian = .X2(MinCVLCL2)
                    .M2.UCLMedian = .X2(MinCVUCL2)
                Else
                    .M2.LCLMedian = -1.7E+308
                    .M2.UCLMedian = -1.7E+308
                End If
            End If
        End With
        With _looks(CurrentIndex)
            ' All three t-test variants share the same hypothesised difference and the same alpha
            ' from _baseline.
            .TT.Equal.HypoValue = _hypoValue
            .TT.Equal.Alpha = _baseline
            .TT.Unequal.HypoValue = _hypoValue
            .TT.Unequal.Alpha = _baseline
            .TT.Z.HypoValue = _hypoValue
            .TT.Z.Alpha = _baseline
            Call NonparametricTests.Initialize(.Nt1)
            Call NonparametricTests.Initialize(.Nt2)
            .Nt1.MaxMoments = 4
            .Nt2.MaxMoments = 4
            ' Before the moments are computed, the skewness z starts at 0 and the kurtosis
            ' probability at 1.
            .Nt1.Sb1z = 0.0#
            .Nt1.B2prob = 1.0#
            .Nt2.Sb1z = 0.0#
            .Nt2.B2prob = 1.0#
            Call HypothesisTests.CreateMannWhitneyResult(.MW)
            Call HypothesisTests.ResetEqualVarianceResult(.LT)
            ' Diff and SDdiff are marked missing first, so the early exit below leaves them
            ' flagged rather than stale.
            .Diff = -1.7E+308
            .SDdiff = -1.7E+308
            ' If either sample is empty the method ends here and skips the tests, report,
            ' bootstrap and every plot, the box plot included.
            If (.M1.N <= 0) Or (.M2.N <= 0) Then Exit Sub
            .MW.VarName(1) = Factor1Name
            .MW.VarName(2) = Factor2Name
            If .M1.N < .M2.N Then
                _maxObs = .M2.N
            Else
                _maxObs = .M1.N
            End If
            ReDim .Nobs(2)
            .Nobs(1) = .M1.N
            .Nobs(2) = .M2.N
            ' Row 1 of D holds sample 1 and row 2 holds sample 2, each sized to the larger count;
            ' cells beyond the shorter count stay 0, and Nobs tells the tests how many to read.
            ReDim D(2, _maxObs)
            ' Because both arrays are sorted, the extremes are their first and last elements; with
            ' X1 = {2,5,9} and X2 = {4,7}, XMin is 2 and XMax is 9.
            If .X1(1) < .X2(1) Then
                XMin = .X1(1)
            Else
                XMin = .X2(1)
            End If
            If .X1(.Nobs(1)) > .X2(.Nobs(2)) Then
                XMax = .X1(.Nobs(1))
            Else
                XMax = .X2(.Nobs(2))
            End If
            For i = 1 To .Nobs(1)
                D(1, i) = .X1(i)
            Next i
            For i = 1 To .Nobs(2)
                D(2, i) = .X2(i)
            Next i
            If Limit <> 0 Then
                Call HypothesisTests.ComputeT2Statistics(.RTest, .M1.N, .M2.N, .TT.Equal.HypoValue, .X1, .X2, _panel)
            End If
            .LT.Alpha = _baseline
            ' The Brown-Forsythe variance test runs whenever both samples have values, regardless
            ' of the flags.
            Call HypothesisTests.TestBrownForsytheVariance(2, D, .Nobs, .LT)
            If (Anchor <> 0) Or (Cursor <> 0) Then
                .MW.Diff0 = _hypoValue
                Call HypothesisTests.RunMannWhitneyTest(1, 2, D, .Nobs, .MW)
            End If
            ' The moment arrays are reset to a single element before ComputeRankMoments fills
            ' them.
            ReDim X1Moments(0)
            ReDim X2Moments(0)
            ReDim F1(0)
            ReDim F2(0)
            Call HypothesisTests.ComputeRankMoments(.M1.N, .X1, .M1.Mean, .Nt1.MaxMoments, X1Moments, F1, _panel)
            Call HypothesisTests.ComputeRankMoments(.M2.N, .X2, .M2.Mean, .Nt2.MaxMoments, X2Moments, F2, _panel)
            .M1.Alpha = .CIAlpha
            .M2.Alpha = .CIAlpha
            ' Element 2 of each moment array is stored as that sample's sum of squares.
            .M1.SumSquares = X1Moments(2)
            .M2.SumSquares = X2Moments(2)
            ' This runs after the sums of squares are stored in M1 and M2, which it receives.
            Call HypothesisTests.ComputeTTest2TwoMeans(.M1, .M2, .TT, .CILimitType, .CIAlpha, .Sigma1, .Sigma2)
            .Dif.N = .M1.N + .M2.N
            ' With both counts at least 1, a total of at least 3 means one sample has at least two
            ' values.
            If (.M1.N >= 1) And (.M2.N >= 1) And ((.M1.N + .M2.N) >= 3) Then
                ' The standard error is sqrt(s1²/n1 + s2²/n2); with s1 = 2, n1 = 4, s2 = 3, n2 = 9
                ' it is sqrt(1 + 1) ≈ 1.414, and a mean difference of 2 gives Z ≈ 1.414.
                StdDev_Difference = Math.Sqrt(Math.Abs((.M1.StdDev ^ 2 / .M1.N) + ((.M2.StdDev ^ 2 / .M2.N))))
                .SDdiff = StdDev_Difference
                Z_Test = ((.M1.Mean - .M2.Mean) / StdDev_Difference)
                .Dif.StdDev = StdDev_Difference
                .Dif.ZTest = Z_Test
            Else
                .SDdiff = -1.7E+308
                .Dif.ZTest = -1.7E+308
            End If
            If (.M1.N >= 1) And (.M2.N >= 1) Then
                ' The reported difference is taken from the z variant of the t-test results.
                .Diff = .TT.Z.Diff
            Else
                .Diff = -1.7E+308
            End If
            Call NonparametricTests.Release(.M1.N, X1Moments, F1, .Nt1)
            Call NonparametricTests.Release(.M2.N, X2Moments, F2, .Nt2)
            Call WriteSummaryReport()
            Call InitializeStageSums()
            ' The bootstrap copies each sample's statistics and its sorted values, from index 1
            ' on, into T(0) before it runs.
            If .T(0).Boot.Active <> 0 Then
                .T(0).SA = .M1
                ReDim .T(0).Values1(.M1.N)
                For Height = 1 To .M1.N
                    .T(0).Values1(Height) = .X1(Height)
                Next
                .T(0).SB = .M2
                ReDim .T(0).Values2(.M2.N)
                For Height = 1 To .M2.N
                    .T(0).Values2(Height) = .X2(Height)
                Next
                Call HypothesisTests.RunBootstrapAlternate(.T(0), _panel)
            End If
            ' NumPlots starts at 0 and is passed to every plot call below.
            .NumPlots = 0
            If Region <> 0 Then
                Call PlotRenderer.CreateHistogram("", PlotTemplates(24).ParagraphValues(0), CInt(PlotTemplates(25).ParagraphValues(0)), PlotTemplates(24).IntValue, .NumPlots, Notices, .Nobs(1), .X1, StringTable.GetString(39112), Factor1Label, _panel)
                ' DoEvents lets the interface process messages between plot renders.
                Call ProgressReporter.DoEvents()
                Call PlotRenderer.CreateHistogram("", PlotTemplates(24).ParagraphValues(0), CInt(PlotTemplates(25).ParagraphValues(0)), PlotTemplates(24).IntValue, .NumPlots, Notices, .Nobs(2), .X2, StringTable.GetString(39112), Factor2Label, _panel)
                Call ProgressReporter.DoEvents()
            End If
            If Bias <> 0 Then
                Call InitializePlotSettings()
                Call ProgressReporter.DoEvents()
                SecondValue = Factor1Cell
                Call PlotRenderer.CreateProbPlot(PlotTemplates(28), PlotTemplates(29), ScratchIndex, .NumPlots, Notices, .Nobs(1), .X1, Factor1Label, _panel, 1, 0.0#)
                Call ProgressReporter.DoEvents()
                If Factor2Cell.VarNo > 0 Then
                    FourthValue = Factor2Cell
                    Call PlotRenderer.CreateProbPlot(PlotTemplates(28), PlotTemplates(29), ScratchIndex, .NumPlots, Notices, .Nobs(2), .X2, Factor2Label, _panel, 1, 0.0#)
                Else
                    FourthValue = Factor2Cell
                    Call PlotRenderer.CreateProbPlot(PlotTemplates(28), PlotTemplates(29), ScratchIndex, .NumPlots, Notices, .Nobs(2), .X2, Factor2Label, _panel, 1, 0.0#)
                End If
                Call ProgressReporter.DoEvents()
            End If
        End With
        ' The box plot is built outside the With block, and it needs both samples to have values.
        If (Alignment <> 0) And (_looks(CurrentIndex).M1.N > 0) And (_looks(CurrentIndex).M2.N > 0) Then
            BoxPlot.SPL.GraphicsInitType = 2
            BoxPlot.SPL.NumRows = _looks(CurrentIndex).M1.N + _looks(CurrentIndex).M2.N
            BoxPlot.SPL.Formtype = Enums._FormType.BoxPlotFrm1
            BoxPlot.SPL.EditInteractive = CInt(PlotTemplates(36).ParagraphValues(0))
            BoxPlot.SPL.VariableLabels = ScratchIndex
            BoxPlot.SPL.NumGroups = 2
            BoxPlot.SPL.NumGrp1s = 2
            BoxPlot.SPL.NumGrp2s = 1
            ReDim BoxPlot.SPL.GroupName(2)
            ReDim BoxPlot.SPL.Grp1Name(2)
            ReDim BoxPlot.SPL.Grp2Name(2)
            ' With no break variables, fixed label strings and the factor labels are used;
            ' otherwise the axis label comes from the factor definition and the groups are named
            ' by the factor names.
            If _breakParams.NumVars = 0 Then
                BoxPlot.SPL.Labels.Y = StringTable.GetString(808356)
                BoxPlot.SPL.Labels.X = StringTable.GetString(143841)
                BoxPlot.SPL.GroupName(1) = Factor1Label
                BoxPlot.SPL.GroupName(2) = Factor2Label
                BoxPlot.SPL.Grp1Name(1) = Factor1Label
                BoxPlot.SPL.Grp1Name(2) = Factor2Label
            Else
                BoxPlot.SPL.Labels.Y = ColumnWriter.GetFactorLabel(Factors(Factor1Index), ScratchIndex, 0)
                BoxPlot.SPL.Labels.X = StringTable.GetString(26420)
                BoxPlot.SPL.GroupName(1) = Factor1Name
                BoxPlot.SPL.GroupName(2) = Factor2Name
                BoxPlot.SPL.Grp1Name(1) = Factor1Name
                BoxPlot.SPL.Grp1Name(2) = Factor2Name
            End If
            BoxPlot.SPL.Labels.YVar = BoxPlot.SPL.Labels.Y
            BoxPlot.SPL.Labels.XVar = BoxPlot.SPL.Labels.X
            BoxPlot.SPL.Labels.T = BoxPlot.SPL.Labels.Y & StringTable.GetString(560752) & BoxPlot.SPL.Labels.X
            BoxPlot.SPL.OutMsg = StringTable.GetString(894395)
            ' XYData holds one row per value: sample 1 rows first, then sample 2 rows, filled from
            ' index 1.
            ReDim BoxPlot.XYData(BoxPlot.SPL.NumRows)
            J1 = 0
            For K = 1 To _looks(CurrentIndex).M1.N
                J1 = J1 + 1
                With BoxPlot.XYData(J1)
                    .Group = 1
                    .Grp1 = 1
                    .Grp2 = 1
                    .F = 1
                    .W = 1
                    .Text = Labels1(K)
                    ' Y and Text keep the original input pairing, while X takes the sorted value
                    ' at the same position K.
                    .Y = _savedX1(K)
                    .X = _looks(CurrentIndex).X1(K)
                End With
            Next K
            For K = 1 To _looks(CurrentIndex).M2.N
                J1 = J1 + 1
                With BoxPlot.XYData(J1)
                    .Group = 2
                    .Grp1 = 2
                    .Grp2 = 1
                    .F = 1
                    .W = 1
                    .Text = Labels2(K)
                    .Y = _savedX2(K)
                    .X = _looks(CurrentIndex).X2(K)
                End With
            Next K
            ' The dialog receives the full BoxPlot settings and data, plus the plot counter
            ' carried over from the earlier plots.
            Call BoxPlotRendering.RunBoxPlotDialog(PlotTemplates(35), BoxPlot, _looks(CurrentIndex).NumPlots, Notices, _panel)
            Call ProgressReporter.DoEvents()
        End If
    End Sub
#End Region
End Class
End Namespace
