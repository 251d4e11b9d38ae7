' Computes Bland–Altman agreement statistics for two methods where each subject may have several
' replicate readings per method. One pass over the filtered rows collects each subject's
' non-missing X and Y readings, their means, within-subject sums of squares and the difference of
' means. A second pass over the kept subjects gives between-subject variances and the correlation
' of subject means. These combine into the total variance of a difference, the limits of
' agreement, two kinds of confidence bounds for those limits, and a t interval for the bias. The
' first reading on each side then feeds sorted arrays for rank moments, mean limits and the shared
' agreement calculator, whose output is overwritten by the repeated-measures values according to
' MeanDiffType and LoaCiType.
Namespace Reporting
    Partial Friend NotInheritable Class BlandAltmanAnalysis

        Private Sub Compute()

            Dim XObs, YObs As Integer
            Dim SumXX, SumYY, mm, W, Z As Double
            Dim St, Mb, SbX, SbY, MhX, MhY, n, N1, N2 As Double
            Dim A, B, C, D, E, F, k, L, M, y6, y7 As Double
            Dim VXArray(), VYArray() As Object
            Dim i As Integer

            ' ValNoX and ValNoY end up as the largest variable number on each side, so the read
            ' buffers can be indexed directly by variable number.
            Dim ValNoX As Integer = 0
            Dim ValNoY As Integer
            '
            ReDim _valueRanges(_analysis.NumVars1)
            For i = 1 To _analysis.NumVars1
                _valueRanges(i).VarNo = _xVarNumbers(i)
                _valueRanges(i).InternalType = FENBEFEN.Enums._InternalType.Numeric
                If _xVarNumbers(i) > ValNoX Then ValNoX = _xVarNumbers(i)
            Next i
            _analysis.VarName1 = ValueFormatter.VarName(_analysis.NumVars1, _xVarNumbers)
            '
            ReDim _defaultRanges(_analysis.NumVars2)
            ValNoY = 0
            For i = 1 To _analysis.NumVars2
                _defaultRanges(i).VarNo = _yVarNumbers(i)
                _defaultRanges(i).InternalType = FENBEFEN.Enums._InternalType.Numeric
                If _yVarNumbers(i) > ValNoY Then ValNoY = _yVarNumbers(i)
            Next i
            _analysis.VarName2 = ValueFormatter.VarName(_analysis.NumVars2, _yVarNumbers)
            '
            _analysis.D.Count = 0 : _analysis.D.MeanOfMeans = 0 : _analysis.D.Mh = 0 : _analysis.D.Nobs = 0 : _analysis.D.SSR = 0 : _analysis.X.Count = 0 : _analysis.X.MeanOfMeans = 0
            _analysis.X.Mh = 0 : _analysis.X.Nobs = 0 : _analysis.X.SSR = 0 : _analysis.Y.Count = 0 : _analysis.Y.MeanOfMeans = 0 : _analysis.Y.Mh = 0 : _analysis.Y.Nobs = 0 : _analysis.Y.SSR = 0
            '
            ReDim VXArray(ValNoX)
            ReDim VYArray(ValNoY)
            '
            For _selectedIndex = 1 To _analysis.NumRows
                ' Every 1000 rows the UI gets a chance to process events, and the notes box shows
                ' the current row number.
                If _selectedIndex Mod 1000 = 0 Then
                    Call ProgressReporter.DoEvents()
                    Call NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_selectedIndex))
                End If
                ' Rows rejected by the active filter are skipped before any data is read.
                If FilterEngine.IsRowAllowed(_selectedIndex) = False Then GoTo PassRow
                XObs = 0
                Call CellWriter.ReadRecord(_selectedIndex, _analysis.NumVars1, _valueRanges, VXArray, XObs)
                YObs = 0
                Call CellWriter.ReadRecord(_selectedIndex, _analysis.NumVars2, _defaultRanges, VYArray, YObs)
                ' The row is dropped when either side's count from ReadRecord reaches its number
                ' of variables. A subject is kept only if both counts stay below their totals.
                If XObs >= _analysis.NumVars1 Or YObs >= _analysis.NumVars2 Then GoTo PassRow
                ' _repeatCount is both the subject counter and the index into _subjects. So
                ' _subjects must already hold a slot for every kept row, and numbering continues
                ' from whatever value _repeatCount holds on entry.
                _repeatCount = _repeatCount + 1
                With _subjects(_repeatCount)
                    .Row = _selectedIndex
                    .SubjectNo = _repeatCount
                    ' Readings are compacted: only non-missing values are stored, at positions 1
                    ' to mi. So X1(1) is the first present reading, whichever variable it came
                    ' from.
                    ReDim .X1(_analysis.NumVars1)
                    .X.Mean = 0
                    .X.mi = 0
                    For i = 1 To _analysis.NumVars1
                        If _valueRanges(i).IsMissing = False Then
                            .X.mi = .X.mi + 1
                            .X1(.X.mi) = VXArray(_valueRanges(i).VarNo)
                            ' The running value from Accumulate is turned into the mean by
                            ' dividing by mi below.
                            .X.Mean = MathHelper.Accumulate(.X.Mean, .X1(.X.mi))
                        End If
                    Next i
                    _analysis.NumMeasurements = _analysis.NumMeasurements + .X.mi
                    If .X.mi >= 1 Then
                        .X.Mean = .X.Mean / .X.mi
                        _analysis.X.Count = _analysis.X.Count + 1
                        ' Summing 1/mi here lets Mh later become the harmonic mean of replicate
                        ' counts. For subjects with 2 and 4 readings the sum is 0.75, and Mh
                        ' becomes 2 / 0.75 ≈ 2.67.
                        _analysis.X.Mh = _analysis.X.Mh + 1 / .X.mi
                    Else
                        .X.Mean = 0
                    End If
                    _analysis.X.MeanOfMeans = _analysis.X.MeanOfMeans + .X.Mean
                    ' With one reading there is no spread, so SSE stays zero. For example,
                    ' readings 3 and 5 give mean 4 and SSE (3-4)²+(5-4)² = 2.
                    If .X.mi <= 1 Then
                        .X.SSE = 0
                    Else
                        .X.SSE = 0
                        For i = 1 To .X.mi
                            .X.SSE = .X.SSE + ((.X1(i) - .X.Mean) ^ 2)
                        Next i
                    End If
                    ' SSR pools the within-subject sums of squares, and Nobs counts every reading.
                    ' Nobs minus Count is therefore the pooled degrees of freedom used later.
                    _analysis.X.SSR = _analysis.X.SSR + .X.SSE
                    _analysis.X.Nobs = _analysis.X.Nobs + .X.mi
                    .Y.mi = 0
                    ' Same steps for the Y side, with readings compacted into X2.
                    ReDim .X2(_analysis.NumVars2)
                    .Y.Mean = 0
                    For i = 1 To _analysis.NumVars2
                        If _defaultRanges(i).IsMissing = False Then
                            .Y.mi = .Y.mi + 1
                            .X2(.Y.mi) = VYArray(_defaultRanges(i).VarNo)
                            .Y.Mean = MathHelper.Accumulate(.Y.Mean, .X2(.Y.mi))
                        End If
                    Next i
                    _analysis.NumMeasurements = _analysis.NumMeasurements + .Y.mi
                    If .Y.mi >= 1 Then
                        .Y.Mean = .Y.Mean / .Y.mi
                        _analysis.Y.Count = _analysis.Y.Count + 1
                        _analysis.Y.Mh = _analysis.Y.Mh + 1 / .Y.mi
                    Else
                        .Y.Mean = 0
                    End If
                    _analysis.Y.MeanOfMeans = _analysis.Y.MeanOfMeans + .Y.Mean
                    If .Y.mi <= 1 Then
                        .Y.SSE = 0
                    Else
                        .Y.SSE = 0
                        For i = 1 To .Y.mi
                            .Y.SSE = .Y.SSE + (.X2(i) - .Y.Mean) ^ 2
                        Next i
                    End If
                    _analysis.Y.SSR = _analysis.Y.SSR + .Y.SSE
                    _analysis.Y.Nobs = _analysis.Y.Nobs + .Y.mi
                    '
                    ReDim .Diff(1)
                    ' Only subjects with readings on both sides get a difference. Others keep D.mi
                    ' = 0 and are left out of every D statistic and of the correlation.
                    If .X.mi > 0 And .Y.mi > 0 Then
                        .D.mi = 1
                        _analysis.D.Nobs = _analysis.D.Nobs + 1
                        _analysis.D.Count = _analysis.D.Count + 1
                        .Diff(1) = .X.Mean - .Y.Mean
                        _analysis.D.MeanOfMeans = _analysis.D.MeanOfMeans + .Diff(1)
                        .D.Mean = .Diff(1)
                    Else
                        .D.mi = 0
                        .Diff(1) = 0
                        .D.Mean = 0
                    End If
                End With
PassRow:
            Next _selectedIndex
            _analysis.NumSubjects = _repeatCount
            ' Trims _subjects to the kept subjects.
            ReDim Preserve _subjects(_analysis.NumSubjects)
            ' Sums are divided only when the guard is positive, so an empty side leaves its mean
            ' at zero instead of dividing by zero.
            If _analysis.D.Count > 0 Then _analysis.D.MeanOfMeans = _analysis.D.MeanOfMeans / _analysis.D.Count
            If _analysis.X.Count > 0 Then _analysis.X.MeanOfMeans = _analysis.X.MeanOfMeans / _analysis.X.Count
            If _analysis.Y.Nobs > 0 Then _analysis.Y.MeanOfMeans = _analysis.Y.MeanOfMeans / _analysis.Y.Count
            _analysis.D.SSR = 0
            _analysis.X.MSSIa = 0
            _analysis.Y.MSSIa = 0
            mm = 0
            SumXX = 0
            SumYY = 0
            ' Second pass over the subjects, using deviations from the grand means, which exist
            ' only once the first pass is complete.
            For i = 1 To _analysis.NumSubjects
                With _subjects(i)
                    ' The correlation uses only paired subjects, while each deviation is taken
                    ' from the mean over that side's own subjects.
                    If .D.mi > 0 Then
                        _analysis.D.SSR = _analysis.D.SSR + (.D.Mean - _analysis.D.MeanOfMeans) ^ 2
                        W = .X.Mean - _analysis.X.MeanOfMeans
                        Z = .Y.Mean - _analysis.Y.MeanOfMeans
                        SumXX = SumXX + W * W
                        SumYY = SumYY + Z * Z
                        mm = mm + W * Z
                    End If
                    If .X.mi > 0 Then _analysis.X.MSSIa = _analysis.X.MSSIa + (.X.Mean - _analysis.X.MeanOfMeans) ^ 2
                    If .Y.mi > 0 Then _analysis.Y.MSSIa = _analysis.Y.MSSIa + (.Y.Mean - _analysis.Y.MeanOfMeans) ^ 2
                End With
            Next i
            ' When either side has no spread the correlation is undefined, and -1.7E+308 is stored
            ' as a marker value.
            If SumXX * SumYY > 0 Then
                _analysis.Corr = mm / Math.Sqrt(SumXX * SumYY)
            Else
                _analysis.Corr = -1.7E+308
            End If

            '
            If _analysis.X.Mh <> 0 Then
                ' Turns the sum of reciprocals into the harmonic mean of readings per subject. It
                ' stays zero when no subject had readings.
                _analysis.X.Mh = _analysis.X.Count / _analysis.X.Mh
            Else
                _analysis.X.Mh = 0
            End If
            ' MSSR is the pooled within-subject variance, SSR divided by (readings minus
            ' subjects). With one reading per subject the divisor is zero and MSSR is set to 0.
            If _analysis.X.Nobs - _analysis.X.Count > 0 Then
                _analysis.X.MSSR = _analysis.X.SSR / (_analysis.X.Nobs - _analysis.X.Count)
            Else
                _analysis.X.MSSR = 0
            End If
            ' MSSIa was summed as squared deviations of subject means; dividing by Count - 1 makes
            ' it the between-subject variance of those means.
            If _analysis.X.Count > 1 Then _analysis.X.MSSIa = _analysis.X.MSSIa / (_analysis.X.Count - 1)
            If _analysis.Y.Mh <> 0 Then
                _analysis.Y.Mh = _analysis.Y.Count / _analysis.Y.Mh
            Else
                _analysis.Y.Mh = 0
            End If
            If _analysis.Y.Nobs - _analysis.Y.Count > 0 Then
                _analysis.Y.MSSR = _analysis.Y.SSR / (_analysis.Y.Nobs - _analysis.Y.Count)
            Else
                _analysis.Y.MSSR = 0
            End If
            If _analysis.Y.Count > 1 Then _analysis.Y.MSSIa = _analysis.Y.MSSIa / (_analysis.Y.Count - 1)
            '
            If _analysis.D.Count > 1 Then
                ' D.MSSIa is the sample variance of the per-subject differences of means.
                _analysis.D.MSSIa = _analysis.D.SSR / (_analysis.D.Count - 1)
            Else
                _analysis.D.MSSIa = 0
            End If
            ' The variance of a single difference adds, for each side, the within-subject variance
            ' scaled by 1 - 1/Mh. This accounts for the averaging already in the subject means;
            ' with one reading per subject Mh is 1 and the term vanishes.
            _analysis.D.Sigma2_d = _analysis.D.MSSIa
            If _analysis.X.Mh <> 0 Then _analysis.D.Sigma2_d = _analysis.D.Sigma2_d + (1 - 1 / _analysis.X.Mh) * _analysis.X.MSSR
            If _analysis.Y.Mh <> 0 Then _analysis.D.Sigma2_d = _analysis.D.Sigma2_d + (1 - 1 / _analysis.Y.Mh) * _analysis.Y.MSSR
            ' Abs keeps Sqrt defined if the variance comes out negative. The limits are the mean
            ' difference plus and minus ZMult standard deviations.
            _analysis.D.LoA_Upper.Value = _analysis.D.MeanOfMeans + _analysis.D.ZMult * Math.Sqrt(Math.Abs(_analysis.D.Sigma2_d))
            _analysis.D.LoA_Lower.Value = _analysis.D.MeanOfMeans - _analysis.D.ZMult * Math.Sqrt(Math.Abs(_analysis.D.Sigma2_d))
            '
            If _analysis.D.Count > 1 Then
                '       Var(LoA)
                _analysis.D.Var_LoA = (_analysis.D.MSSIa) / _analysis.D.Count
                ' Z collects squared variance components, each divided by its degrees of freedom.
                ' It is then scaled by ZCIAlpha²/(2·Sigma2_d) and added to the variance of the
                ' mean difference.
                Z = _analysis.D.MSSIa * _analysis.D.MSSIa / (_analysis.D.Count - 1)
                ' A within-subject term is added only when Mh is nonzero and Nobs - Count is
                ' positive.
                If _analysis.X.Mh <> 0 AndAlso _analysis.X.Nobs - _analysis.D.Count > 0 Then Z = Z + (((1 - 1 / _analysis.X.Mh) * _analysis.X.MSSR) ^ 2) / (_analysis.X.Nobs - _analysis.D.Count)
                If _analysis.Y.Mh <> 0 AndAlso _analysis.Y.Nobs - _analysis.D.Count > 0 Then Z = Z + (((1 - 1 / _analysis.Y.Mh) * _analysis.Y.MSSR) ^ 2) / (_analysis.Y.Nobs - _analysis.D.Count)
                Z = Z * _analysis.D.ZCIAlpha * _analysis.D.ZCIAlpha / (2 * _analysis.D.Sigma2_d)
                _analysis.D.Var_LoA = _analysis.D.Var_LoA + Z
                '       LCL, UCL
                _analysis.D.LoA_Upper.SD = Math.Sqrt(Math.Abs(_analysis.D.Var_LoA))
                _analysis.D.LoA_Lower.SD = _analysis.D.LoA_Upper.SD
                _analysis.D.LoA_Lower.LCL = _analysis.D.LoA_Lower.Value - _analysis.D.ZCIAlpha * _analysis.D.LoA_Lower.SD
                _analysis.D.LoA_Lower.UCL = _analysis.D.LoA_Lower.Value + _analysis.D.ZCIAlpha * _analysis.D.LoA_Lower.SD
                _analysis.D.LoA_Upper.LCL = _analysis.D.LoA_Upper.Value - _analysis.D.ZCIAlpha * _analysis.D.LoA_Upper.SD
                _analysis.D.LoA_Upper.UCL = _analysis.D.LoA_Upper.Value + _analysis.D.ZCIAlpha * _analysis.D.LoA_Upper.SD
                '
                With _analysis.D
                    ' Short aliases: St is the total variance, Mb the between-subject variance of
                    ' differences, SbX and SbY the within-subject variances, MhX and MhY the
                    ' harmonic means, n the paired subjects, and N1 and N2 the reading counts.
                    St = .Sigma2_d : Mb = .MSSIa : SbX = _analysis.X.MSSR : SbY = _analysis.Y.MSSR
                    MhX = _analysis.X.Mh : MhY = _analysis.Y.Mh : n = .Count : N1 = _analysis.X.Nobs : N2 = _analysis.Y.Nobs
                    ' With one reading per subject N - n is zero, and 1 avoids an invalid quantile.
                    If N1 - n > 0 Then B = NormalDistribution.ChiSquareQuantile(1 - _analysis.CIAlpha / 2, N1 - n) : A = NormalDistribution.ChiSquareQuantile(_analysis.CIAlpha / 2, N1 - n) Else B = 1 : A = 1
                    If N2 - n > 0 Then F = NormalDistribution.ChiSquareQuantile(1 - _analysis.CIAlpha / 2, N2 - n) : E = NormalDistribution.ChiSquareQuantile(_analysis.CIAlpha / 2, N2 - n) Else F = 1 : E = 1
                    ' n - 1 is at least 1 here because this block runs only when Count exceeds 1.
                    ' D is the upper and C the lower chi-square quantile.
                    D = NormalDistribution.ChiSquareQuantile(1 - _analysis.CIAlpha / 2, n - 1) : C = NormalDistribution.ChiSquareQuantile(_analysis.CIAlpha / 2, n - 1)
                    ' Each variance component's distance to its chi-square bound is taken with the
                    ' upper quantiles. St minus the root-sum-of-squares of these gives y6, a lower
                    ' bound for St.
                    k = Mb * (1 - (n - 1) / D)
                    L = (1 - 1 / MhX) * SbX * (1 - (N1 - n) / B)
                    M = (1 - 1 / MhY) * SbY * (1 - (N2 - n) / F)
                    y6 = St - Math.Sqrt(Math.Abs(k * k + L * L + M * M))
                    ' The same with the lower quantiles gives y7, an upper bound for St.
                    k = Mb * (-1 + (n - 1) / C)
                    L = (1 - 1 / MhX) * SbX * (-1 + (N1 - n) / A)
                    M = (1 - 1 / MhY) * SbY * (-1 + (N2 - n) / E)
                    y7 = St + Math.Sqrt(Math.Abs(k * k + L * L + M * M))
                    ' Z combines the change in standard deviation from St to y7 with the
                    ' uncertainty of the mean difference. It widens the outer side of each limit,
                    ' while A, built from y6, sets the inner side.
                    Z = (.ZMult * (Math.Sqrt(Math.Abs(y7)) - Math.Sqrt(Math.Abs(St)))) ^ 2
                    Z = Z + .ZCIAlpha * .ZCIAlpha * Mb / n
                    Z = Math.Sqrt(Math.Abs(Z))
                    A = (.ZMult * (Math.Sqrt(Math.Abs(y6)) - Math.Sqrt(Math.Abs(St)))) ^ 2
                    A = A + .ZCIAlpha * .ZCIAlpha * Mb / n
                    A = Math.Sqrt(Math.Abs(A))
                    ' The lower limit's bounds are minus the outer margin Z and plus the inner
                    ' margin A. The upper limit mirrors this, so both intervals are asymmetric.
                    .B.L6 = .LoA_Lower.Value - Z
                    .B.U6 = .LoA_Lower.Value + A
                    .B.L7 = .LoA_Upper.Value - A
                    .B.U7 = .LoA_Upper.Value + Z
                    '
                    .BC.Value = .MeanOfMeans
                    If .Count > 1 Then
                        B = .Count - 1
                        A = _analysis.CIAlpha / 2
                        ' Abs makes the multiplier positive, since the quantile is taken at the
                        ' lower tail probability CIAlpha/2.
                        B = Math.Abs(NormalDistribution.TQuantile(A, B))
                        .BC.SD = Math.Sqrt(Mb)
                        .BC.LCL = .MeanOfMeans - B * Math.Sqrt(Mb / .Count)
                        .BC.UCL = .MeanOfMeans + B * Math.Sqrt(Mb / .Count)
                    End If
                End With
            End If
            '
            ReDim _residuals(_analysis.NumSubjects), _percentiles(_analysis.NumSubjects), _tableCells(_analysis.NumSubjects), _bufferedRows(_analysis.NumSubjects), _differences(_analysis.NumSubjects), _sampleIndices(_analysis.NumSubjects), _labels(_analysis.NumSubjects)
            Call HypothesisTests.ResetMeanStats(_analysis.M1) : Call HypothesisTests.ResetMeanStats(_analysis.M2) : Call HypothesisTests.ResetMeanStats(_analysis.Diff)
            ' _repeatCount is reused here: reset, then set to the subject count after the loop.
            _repeatCount = 0
            For i = 1 To _analysis.NumSubjects
                With _subjects(i)
                    ' Only the first present reading on each side enters the single-measurement
                    ' statistics. _residuals and _percentiles will be sorted, while _tableCells
                    ' and _bufferedRows keep subject order so X and Y stay paired.
                    _residuals(i) = .X1(1)
                    _percentiles(i) = .X2(1)
                    _tableCells(i) = .X1(1)
                    _bufferedRows(i) = .X2(1)
                    _differences(i) = .Diff(1)
                    _analysis.M1.Mean = _analysis.M1.Mean + .X1(1)
                    _analysis.M2.Mean = _analysis.M2.Mean + .X2(1)
                    _analysis.Diff.Mean = _analysis.Diff.Mean + .Diff(1)
                    _labels(i) = .Row.ToString
                    ' _labels holds each subject's source row number.
                    _sampleIndices(i) = 1
                End With
            Next i
            _repeatCount = _analysis.NumSubjects
            Call ProgressReporter.DoEvents()
            _analysis.M1.N = _repeatCount : _analysis.M2.N = _repeatCount : _analysis.Diff.N = _repeatCount
            mm = 0
            If _repeatCount > 0 Then
                _analysis.M1.Mean = _analysis.M1.Mean / _analysis.M1.N : _analysis.M2.Mean = _analysis.M2.Mean / _analysis.M2.N : _analysis.Diff.Mean = _analysis.Diff.Mean / _analysis.Diff.N
                For i = 1 To _repeatCount
                    ' mm sums the cross-products of paired first readings about their means, with
                    ' _alpha and _tolerance used as scratch values.
                    _alpha = _tableCells(i) - _analysis.M1.Mean : _tolerance = _bufferedRows(i) - _analysis.M2.Mean : mm = mm + _alpha * _tolerance
                Next i
            End If
            Call NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(799901))
            _chartTitle = "" : _dataFile = "" : _exportPath = ""
            If _analysis.M1.N > 0 Then
                ' Arrays are trimmed to N before sorting, so ArraySorter sees only filled slots.
                ReDim Preserve _residuals(_analysis.M1.N) : ReDim Preserve _tableCells(_analysis.M1.N) : ReDim Preserve _bufferedRows(_analysis.M1.N)
                Call ArraySorter.Sort(_analysis.M1.N, _residuals) : ReDim Preserve _percentiles(_analysis.M2.N) : Call ProgressReporter.DoEvents() : Call ArraySorter.Sort(_analysis.M2.N, _percentiles) : Call ProgressReporter.DoEvents()
                ReDim Preserve _differences(_analysis.Diff.N) : Call ArraySorter.Sort(_analysis.Diff.N, _differences) : Call ProgressReporter.DoEvents()
            End If
            '
            _analysis.M1.Alpha = _analysis.CIAlpha
            _analysis.M2.Alpha = _analysis.CIAlpha
            _analysis.Diff.Alpha = _analysis.CIAlpha
            ' The normality test holders are reset before their moments are recomputed.
            Call NonparametricTests.Initialize(_normTestA)
            Call NonparametricTests.Initialize(_normTestB)
            Call NonparametricTests.Initialize(_normTestC)
            If _analysis.M1.N > 0 Then
                ' The sorted arrays feed the rank moments, and element 2 of each output array is
                ' taken as the sum of squares below.
                Call HypothesisTests.ComputeRankMoments(_analysis.M1.N, _residuals, _analysis.M1.Mean, _normTestA.MaxMoments, _scatterX, _meanValues, _panel)
                Call HypothesisTests.ComputeRankMoments(_analysis.M2.N, _percentiles, _analysis.M2.Mean, _normTestB.MaxMoments, _scatterY, _upperLimits, _panel)
                Call HypothesisTests.ComputeRankMoments(_analysis.Diff.N, _differences, _analysis.Diff.Mean, _normTestC.MaxMoments, _fitValues, _lowerLimits, _panel)
                _analysis.M1.SumSquares = _scatterX(2) : _analysis.M2.SumSquares = _scatterY(2) : _analysis.Diff.SumSquares = _fitValues(2)
                '
                Call HypothesisTests.ComputeMeanLimits(_analysis.M1)
                Call HypothesisTests.ComputeMeanLimits(_analysis.M2)
                Call HypothesisTests.ComputeMeanLimits(_analysis.Diff)
                '
                Call AgreementCalculator.ComputeAgreement(_analysis.M1, _analysis.M2, _analysis.Diff, _analysis.Eq, _analysis.Agr)
                '
                Select Case _analysis.MeanDiffType
                    '           Bias
                    Case 0
                        ' With MeanDiffType 0, the bias and its interval come from the
                        ' repeated-measures BC; other values keep ComputeAgreement's results.
                        _analysis.Agr.DiffMean = _analysis.D.BC.Value
                        _analysis.Agr.DiffMeanLCL = _analysis.D.BC.LCL
                        _analysis.Agr.DiffMeanUCL = _analysis.D.BC.UCL
                        '           LoAs
                        Select Case _analysis.LoaCiType
                            ' LoaCiType 0 takes the chi-square-based asymmetric bounds and 1 takes
                            ' the symmetric normal bounds. Any other value keeps the limits from
                            ' ComputeAgreement.
                            Case 0
                                _analysis.Agr.LowLimit = _analysis.D.LoA_Lower.Value
                                _analysis.Agr.LowLimitLCL = _analysis.D.B.L6
                                _analysis.Agr.LowLimitUCL = _analysis.D.B.U6
                                _analysis.Agr.UpLimit = _analysis.D.LoA_Upper.Value
                                _analysis.Agr.UpLimitLCL = _analysis.D.B.L7
                                _analysis.Agr.UpLimitUCL = _analysis.D.B.U7
                            Case 1
                                _analysis.Agr.LowLimit = _analysis.D.LoA_Lower.Value
                                _analysis.Agr.LowLimitLCL = _analysis.D.LoA_Lower.LCL
                                _analysis.Agr.LowLimitUCL = _analysis.D.LoA_Lower.UCL
                                _analysis.Agr.UpLimit = _analysis.D.LoA_Upper.Value
                                _analysis.Agr.UpLimitLCL = _analysis.D.LoA_Upper.LCL
                                _analysis.Agr.UpLimitUCL = _analysis.D.LoA_Upper.UCL
                        End Select
                End Select
                '
                _analysis.Agr.DataFlag = 1
                '
                If _measurementItems(66).ParagraphValues(0) <> 0 Then Call BuildSubjectPlot() : Call ProgressReporter.DoEvents()
            End If
            '
        End Sub

    End Class
End Namespace
