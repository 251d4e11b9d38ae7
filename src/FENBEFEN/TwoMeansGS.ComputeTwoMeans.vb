' Turns the accumulated observations of the current look into two-sample summaries: each group's
' mean, its sorted data, and its median with order-statistic confidence limits. It then runs the
' equal-variance, unequal-variance and Z tests and computes a z statistic for the difference. All
' results are written into _looks(CurrentIndex), and _meanResults receives the mean difference.
' Unsorted copies of both samples are kept in _savedX1 and _savedX2 before sorting.
Imports Reporting
Imports System.Math
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS


    ' Calculate Summary Statistics, Medians, Tests
    Private Sub ComputeTwoMeans()
        Dim LCL1 As Double = 0, UCL1 As Double = 0, P1 As Double = 0
        Dim LCL2 As Double = 0, UCL2 As Double = 0, P2 As Double = 0
        Dim Nobs1() As Double
        Dim Nobs2() As Double
        Dim Moments1() As Double
        Dim Moments2() As Double
        Dim Zvalue As Double

        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(798058))

        ' Trim and Sort X1 and X2
        With _looks(CurrentIndex)

            If .M1.N > 0 Then
                ' Mean holds a running sum at this point, so dividing by N gives the mean; e.g. a
                ' sum of 30 over N = 3 gives 10.
                .M1.Mean = .M1.Mean / .M1.N
                ' Shrinks X1 and Labels1 to upper bound N, dropping any slots beyond the data.
                ReDim Preserve _looks(CurrentIndex).X1(CInt(.M1.N))
                ReDim Preserve Labels1(CInt(.M1.N))
                ' The copy is taken before sorting so the original observation order is kept.
                _savedX1 = CType(_looks(CurrentIndex).X1.Clone, Double())
                ArraySorter.Sort(CInt(.M1.N), _looks(CurrentIndex).X1)
                .M1.Median = Medians.PercentileValue(1, 0.5, CInt(.M1.N), _looks(CurrentIndex).X1)

                Call NormalDistribution.LCLUCL_ORDER_STAT((.M1.N), 0.5, _looks(CurrentIndex).CIAlpha, LCL1, UCL1, P1)

                ' The limits are used as indices into the sorted sample only when both are
                ' positive; otherwise both median limits are set to -1.7E+308.
                If LCL1 > 0 And UCL1 > 0 Then
                    .M1.LCLMedian = _looks(CurrentIndex).X1(CInt(LCL1))
                    .M1.UCLMedian = _looks(CurrentIndex).X1(CInt(UCL1))
                Else
                    .M1.LCLMedian = -1.7E+308 : .M1.UCLMedian = -1.7E+308
                End If
            End If
            .M1.Alpha = _looks(CurrentIndex).CIAlpha

            ' Same steps as group 1, applied to X2 and Labels2.
            If .M2.N > 0 Then
                .M2.Mean = .M2.Mean / .M2.N
                ReDim Preserve _looks(CurrentIndex).X2(CInt(.M2.N))
                ReDim Preserve Labels2(CInt(.M2.N))
                _savedX2 = CType(_looks(CurrentIndex).X2.Clone, Double())
                ArraySorter.Sort(CInt(.M2.N), _looks(CurrentIndex).X2)
                .M2.Median = Medians.PercentileValue(1, 0.5, CInt(.M2.N), _looks(CurrentIndex).X2)
                Call NormalDistribution.LCLUCL_ORDER_STAT((.M2.N), 0.5, _looks(CurrentIndex).CIAlpha, LCL2, UCL2, P2)

                If LCL2 > 0 And UCL2 > 0 Then
                    .M2.LCLMedian = _looks(CurrentIndex).X2(CInt(LCL2))
                    .M2.UCLMedian = _looks(CurrentIndex).X2(CInt(UCL2))
                Else
                    .M2.LCLMedian = -1.7E+308 : .M2.UCLMedian = -1.7E+308
                End If
            End If
        End With

        ' Main Z or T tests
        With _looks(CurrentIndex)
            .TT.Equal.HypoValue = _hypoValue : .TT.Equal.Alpha = _baseline
            .TT.Unequal.HypoValue = _hypoValue : .TT.Unequal.Alpha = _baseline
            .TT.Z.HypoValue = _hypoValue : .TT.Z.Alpha = _baseline
            .Diff = -1.7E+308 : .SDdiff = -1.7E+308
            ' With either group empty, only the hypothesis settings and the -1.7E+308 values of
            ' Diff and SDdiff are set; the counts and tests are skipped.
            If .M1.N <= 0 Or .M2.N <= 0 Then Exit Sub

            If .M1.N < .M2.N Then _maxObs = CInt(.M2.N) Else _maxObs = CInt(.M1.N)
            ReDim .Nobs(2)
            .Nobs(1) = CInt(.M1.N)
            .Nobs(2) = CInt(.M2.N)

            ReDim Nobs1(0)
            ReDim Nobs2(0)
            ReDim Moments1(0)
            ReDim Moments2(0)
            ' Element 2 of each returned Nobs array supplies that group's sum of squares below.
            Call HypothesisTests.ComputeRankMoments(.M1.N, .X1, .M1.Mean, 2, Nobs1, Moments1, _panel)
            Call HypothesisTests.ComputeRankMoments(.M2.N, .X2, .M2.Mean, 2, Nobs2, Moments2, _panel)
            .M1.Alpha = .CIAlpha
            .M2.Alpha = .CIAlpha
            .M1.SumSquares = Nobs1(2)
            .M2.SumSquares = Nobs2(2)
            Call HypothesisTests.ComputeTTest2TwoMeans(.M1, .M2, .TT, .CILimitType, .CIAlpha, .Sigma1, .Sigma2)

            ' Difference Limits
            .Dif.N = (.M1.N + .M2.N)
            If .M1.N >= 1 And .M2.N >= 1 And (.M1.N + .M2.N >= 3.0) Then
                ' Standard error of the mean difference, sqrt(s1²/n1 + s2²/n2): s1 = 2, n1 = 4, s2
                ' = 3, n2 = 9 gives sqrt(1 + 1) ≈ 1.414.
                .SDdiff = Sqrt(Abs((.M1.StdDev ^ 2 / .M1.N) + (.M2.StdDev ^ 2 / .M2.N)))
                ' With means 10 and 8 and the standard error above, z = 2 / 1.414 ≈ 1.41.
                Zvalue = (.M1.Mean - .M2.Mean) / .SDdiff
                .Dif.StdDev = .SDdiff
                .Dif.ZTest = Zvalue
            Else
                .SDdiff = -1.7E+308
            End If

            ' Diff is copied from the Z test result and also recorded for this look in
            ' _meanResults.
            If .M1.N >= 1 And .M2.N >= 1 Then .Diff = .TT.Z.Diff : _meanResults.Diff(CurrentIndex) = .Diff Else .Diff = -1.7E+308
            .NumPlots = 0
        End With

    End Sub
End Class
End Namespace
