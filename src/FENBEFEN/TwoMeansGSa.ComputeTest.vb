' Finishes the statistics for the current look of a two-group comparison. For each non-empty group
' it turns the accumulated sum into a mean, sorts the observations and reads off the median and
' its order-statistic confidence limits. When both groups have data, it then gets rank moments,
' runs the two-mean tests and stores the standard error and z statistic of the difference. All
' results go into _looks(_currentIndex), and -1.7E+308 marks any value that could not be computed.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

    Private Sub ComputeTest()

        Dim MedDev As Double
        Dim LCL As Double
        Dim UCL As Double
        Dim MedDev2 As Double
        Dim LCL2 As Double
        Dim UCL2 As Double
        Dim Z As Double
        Dim Weights1() As Double
        Dim Weights2() As Double
        Dim Ranks1() As Double
        Dim Ranks2() As Double

        Dim GrpSD As Double

        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(798058))

        If _looks(_currentIndex).M1.N > 0 Then

            ' On entry Mean holds a running sum, so dividing by N gives the mean (sum 30, N 6
            ' gives 5). Running this method twice would divide it again.
            _looks(_currentIndex).M1.Mean = _looks(_currentIndex).M1.Mean / _looks(_currentIndex).M1.N

            ' Sets the upper bound to N while keeping the stored values, so the sort and
            ' percentile calls below see exactly N observations.
            ReDim Preserve _looks(_currentIndex).X1(CInt(_looks(_currentIndex).M1.N))
            ReDim Preserve _labels1(CInt(_looks(_currentIndex).M1.N))

            ' Keeps a copy in entry order before the in-place sort, so it stays aligned with
            ' _labels1.
            _doubleArray = _looks(_currentIndex).X1.Clone

            ArraySorter.Qsort(CInt(_looks(_currentIndex).M1.N), _looks(_currentIndex).X1)
            _looks(_currentIndex).M1.Median = Medians.PercentileValue(1, 0.5, CInt(_looks(_currentIndex).M1.N), _looks(_currentIndex).X1)

            Call NormalDistribution.MedianCI(_looks(_currentIndex).M1.N, 0.5, _looks(_currentIndex).CIAlpha, LCL, UCL, MedDev)

            ' LCL and UCL are used as indices into the sorted X1, so the limits are order
            ' statistics. If either index is not positive, both limits get the sentinel.
            If LCL > 0 And UCL > 0 Then
                _looks(_currentIndex).M1.LCLMedian = _looks(_currentIndex).X1(CInt(LCL))
                _looks(_currentIndex).M1.UCLMedian = _looks(_currentIndex).X1(CInt(UCL))
            Else
                _looks(_currentIndex).M1.LCLMedian = -1.7E+308
                _looks(_currentIndex).M1.UCLMedian = -1.7E+308
            End If

        End If

        ' Set even for an empty group, unlike the statistics above.
        _looks(_currentIndex).M1.Alpha = _looks(_currentIndex).CIAlpha

        If _looks(_currentIndex).M2.N > 0 Then

            _looks(_currentIndex).M2.Mean = _looks(_currentIndex).M2.Mean / _looks(_currentIndex).M2.N

            ReDim Preserve _looks(_currentIndex).X2(CInt(_looks(_currentIndex).M2.N))
            ReDim Preserve _labels2(CInt(_looks(_currentIndex).M2.N))

            _doubleArrayTwo = _looks(_currentIndex).X2.Clone

            ArraySorter.Qsort(CInt(_looks(_currentIndex).M2.N), _looks(_currentIndex).X2)
            _looks(_currentIndex).M2.Median = Medians.PercentileValue(1, 0.5, CInt(_looks(_currentIndex).M2.N), _looks(_currentIndex).X2)

            Call NormalDistribution.MedianCI(_looks(_currentIndex).M2.N, 0.5, _looks(_currentIndex).CIAlpha, LCL2, UCL2, MedDev2)

            If LCL2 > 0 And UCL2 > 0 Then
                _looks(_currentIndex).M2.LCLMedian = _looks(_currentIndex).X2(CInt(LCL2))
                _looks(_currentIndex).M2.UCLMedian = _looks(_currentIndex).X2(CInt(UCL2))
            Else
                _looks(_currentIndex).M2.LCLMedian = -1.7E+308
                _looks(_currentIndex).M2.UCLMedian = -1.7E+308
            End If

        End If

        ' These test settings are copied before the early exit below, so they are filled in even
        ' when a group is empty.
        _looks(_currentIndex).TT.Equal.HypoValue = _hypoValue
        _looks(_currentIndex).TT.Equal.Alpha = _alphaLevel
        _looks(_currentIndex).TT.Unequal.HypoValue = _hypoValue
        _looks(_currentIndex).TT.Unequal.Alpha = _alphaLevel
        _looks(_currentIndex).TT.Z.HypoValue = _hypoValue
        _looks(_currentIndex).TT.Z.Alpha = _alphaLevel

        ' Reset first, so leaving early marks both as not computed.
        _looks(_currentIndex).Diff = -1.7E+308
        _looks(_currentIndex).SDdiff = -1.7E+308

        If _looks(_currentIndex).M1.N <= 0 Or _looks(_currentIndex).M2.N <= 0 Then
            Exit Sub
        End If

        ' Holds the larger group size, for example 8 when the groups have 5 and 8 observations.
        If _looks(_currentIndex).M1.N < _looks(_currentIndex).M2.N Then
            _maxObservations = CInt(_looks(_currentIndex).M2.N)
        Else
            _maxObservations = CInt(_looks(_currentIndex).M1.N)
        End If

        ' Index 0 is left unused, and indices 1 and 2 hold the group sizes.
        ReDim _looks(_currentIndex).Nobs(2)

        _looks(_currentIndex).Nobs(1) = CInt(_looks(_currentIndex).M1.N)
        _looks(_currentIndex).Nobs(2) = CInt(_looks(_currentIndex).M2.N)

        ' These start with one element. Index 2 of each weight array is read below, so
        ' ComputeRankMoments must return at least three elements.
        ReDim Weights1(0)
        ReDim Weights2(0)
        ReDim Ranks1(0)
        ReDim Ranks2(0)

        Call HypothesisTests.ComputeRankMoments(_looks(_currentIndex).M1.N, _looks(_currentIndex).X1, _looks(_currentIndex).M1.Mean, 2, Weights1, Ranks1, _panel)

        Call HypothesisTests.ComputeRankMoments(_looks(_currentIndex).M2.N, _looks(_currentIndex).X2, _looks(_currentIndex).M2.Mean, 2, Weights2, Ranks2, _panel)

        _looks(_currentIndex).M1.Alpha = _looks(_currentIndex).CIAlpha

        _looks(_currentIndex).M2.Alpha = _looks(_currentIndex).CIAlpha

        ' The second weight is the group's sum of squares, which must be set before the t tests
        ' run.
        _looks(_currentIndex).M1.SumSquares = Weights1(2)

        _looks(_currentIndex).M2.SumSquares = Weights2(2)

        Call HypothesisTests.ComputeTTest2TwoMeans(_looks(_currentIndex).M1, _looks(_currentIndex).M2, _looks(_currentIndex).TT, _looks(_currentIndex).CILimitType, _looks(_currentIndex).CIAlpha, _looks(_currentIndex).Sigma1, _looks(_currentIndex).Sigma2)

        _looks(_currentIndex).Dif.N = _looks(_currentIndex).M1.N + _looks(_currentIndex).M2.N

        If _looks(_currentIndex).M1.N >= 1 And _looks(_currentIndex).M2.N >= 1 And _looks(_currentIndex).M1.N + _looks(_currentIndex).M2.N >= 3 Then

            ' Gives the standard error of the mean difference. With s1=2, n1=4, s2=3 and n2=9,
            ' this is sqrt(4/4 + 9/9) ≈ 1.414. If the means are 10 and 8, Z is about 1.414.
            GrpSD = Math.Sqrt(Math.Abs((_looks(_currentIndex).M1.StdDev ^ 2 / _looks(_currentIndex).M1.N + _looks(_currentIndex).M2.StdDev ^ 2 / _looks(_currentIndex).M2.N)))

            _looks(_currentIndex).SDdiff = GrpSD

            Z = ((_looks(_currentIndex).M1.Mean - _looks(_currentIndex).M2.Mean) / GrpSD)

            _looks(_currentIndex).Dif.StdDev = GrpSD
            _looks(_currentIndex).Dif.ZTest = Z

        Else

            _looks(_currentIndex).SDdiff = -1.7E+308

        End If

        If _looks(_currentIndex).M1.N >= 1 And _looks(_currentIndex).M2.N >= 1 Then

            ' Takes the difference from the z-test result of ComputeTTest2TwoMeans and mirrors it
            ' into MeanStats at the same look index.
            _looks(_currentIndex).Diff = _looks(_currentIndex).TT.Z.Diff

            MeanStats.Diff(_currentIndex) = _looks(_currentIndex).Diff

        Else

            _looks(_currentIndex).Diff = -1.7E+308

        End If

        _looks(_currentIndex).NumPlots = 0

    End Sub

End Class
End Namespace
