' Runs the residual-diagnostics pass of a simple regression report (at most one slope plus an
' optional intercept). It reads each used data row, gets its per-row diagnostics, and writes the
' selected statistics into sheet cells. Along the way it builds PRESS, absolute-residual and
' Durbin-Watson sums, and collects frequency-expanded residual, X, Y and weight arrays plus lagged
' residual products. Afterwards it can fit a loess value per row, turns the lagged sums into
' autocorrelations, and runs equal-variance, lack-of-fit, moment and normality tests on those
' arrays. The first loop must finish before any of these later steps, because they all read the
' arrays it fills.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8
#Region "Calculations"
    ''' <summary>
    ''' Reads the fitted state held in _regression and writes results back into it (Press, PressAbs,
    ''' ResidAbs, PressR2, DW, SWilk, AD and others) and into the builder's fields, so callers read
    ''' those values only after it returns.
    ''' </summary>
    Private Sub ComputeFitAndDiagnostics()
        Dim NP As Integer
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(852735))
        ' This equals 2 when NoInt is 0. _errorDf and _deletedErrorDf subtract it from N.
        _parameterCount = 2 - _regression.NoInt
        ' For N = 20 with an intercept, _errorDf is 18 and _deletedErrorDf is 17.
        _errorDf = _regression.N - _parameterCount
        _deletedErrorDf = _regression.N - _parameterCount - 1
        _sumSquaredResiduals = 0
        _sumSquaredDifferences = 0
        If (_regression.N > 0) Then
            ' For N = 20 and _parameterCount = 2 this gives 0.2, _highLeverageCutoff gives 0.3 and
            ' _dffitsCutoff gives 2*sqrt(0.1) ≈ 0.632.
            _leverageCutoff = 2 * _parameterCount / _regression.N
            _residualCutoff = 2.5
            _highLeverageCutoff = 3 * _parameterCount / _regression.N
            _dffitsCutoff = 2 * Math.Sqrt(1.0# * _parameterCount / _regression.N)
        Else
            ' When N is zero or negative, fixed values of 100 replace the ratios, so nothing is
            ' ever divided by N.
            _leverageCutoff = 100
            _residualCutoff = 100
            _highLeverageCutoff = 100
            _dffitsCutoff = 100
        End If
        _regression.Press = 0
        _regression.PressAbs = 0
        _regression.ResidAbs = 0
        ' The value -1.7E+308 marks a missing value throughout this method; here it means no valid
        ' residual has been seen yet for the Durbin-Watson differences.
        _previousResidual = -1.7E+308
        _bootstrapCount = _regression.NRowsUsed
        ' These arrays are indexed from 1 up to N and get one entry per unit of frequency, so N
        ' must cover the summed frequencies of all qualifying rows.
        ReDim _standardErrors(CInt(_regression.N))
        ReDim DataY(CInt(_regression.N))
        ReDim DataRanks(CInt(_regression.N))
        ReDim DataX(CInt(_regression.N))
        ' _dataValues(k) builds up sums of residual products at lags 0 to 24.
        _plotCount = 24
        ReDim _dataValues(_plotCount)
        _regression.ResidFlag = 0
        _rowIndex = 0
        NP = 0
        For _sortCount = 1 To _regression.NRowsUsed
            NoteWriter.AppendText(500, _sortCount, _panelForm.RichTextBox_Notes, StringTable.GetString(570922) & _sortCount)
            ' ReadCaseValues loads X, Y, frequency and weight for the row's sheet position into
            ' _currentRow, and ComputeResidualDiagnostics then fills in its residual, hat, limits
            ' and influence measures.
            RegressionMethods.ReadCaseValues(_regression.RowUsed(_sortCount), _regression.NInV, _regression.Vt, _labelValues, _regression.XV, _regression.YV, _regression.F_V, _regression.Wv, _currentRow.XValue, _currentRow.YValue, _currentRow.Frequency, _currentRow.Weight, _rowValues)
            RegressionMethods.ComputeResidualDiagnostics(_regression, _currentRow)
            ' Only rows with a residual, a frequency of at least 1 and a positive weight enter the
            ' arrays, and each is repeated CInt(Frequency) times; CInt rounds to even, so 2.5
            ' gives 2 and 3.5 gives 4.
            If (Not (_currentRow.Residual = -1.7E+308)) And (_currentRow.Frequency >= 1) And (_currentRow.Weight > 0) Then
                For _rowIndex2 = 1 To CInt(_currentRow.Frequency)
                    _rowIndex = _rowIndex + 1
                    _standardErrors(_rowIndex) = _currentRow.Residual
                    DataY(_rowIndex) = _currentRow.XValue
                    DataRanks(_rowIndex) = _currentRow.YValue
                    DataX(_rowIndex) = _currentRow.Weight
                    ' For each lag k, the new residual is multiplied by the one k places earlier;
                    ' at _rowIndex 3, lag 0 adds r3², lag 1 adds r3·r2, lag 2 adds r3·r1, and
                    ' longer lags are skipped because _innerIndex is not positive.
                    For _numPredictors = 0 To _plotCount
                        _innerIndex = _rowIndex - _numPredictors
                        If (_innerIndex > 0) Then
                            _dataValues(_numPredictors) = _dataValues(_numPredictors) + _standardErrors(_rowIndex) * _standardErrors(_innerIndex)
                        End If
                    Next _numPredictors
                Next _rowIndex2
                ' NP counts plot points per complete row, not per unit of frequency, so it can be
                ' smaller than _rowIndex.
                If (_regression.RowComplete(_sortCount) = 1) Then
                    NP = NP + 1
                    With _plotPoints(NP)
                        .Resid = _currentRow.Residual
                        .RStudent = _currentRow.RStudent
                    End With
                End If
            End If
            _sourceData = _currentRow.Hat
            _dataSource = _currentRow.Predicted
            ' A PRESS residual divides by (1 − Hat), so Hat must lie strictly between Epsilon and
            ' 1; a residual of 0.4 with Hat 0.2 gives 0.5 and adds Frequency·0.25 to Press. This
            ' test checks Frequency > 0 and no weight, so rows excluded from the arrays above can
            ' still enter these sums.
            If (_currentRow.Hat > ReportSettings.Epsilon) And (_currentRow.Hat < 1) And (_currentRow.Frequency > 0) And (Not (_currentRow.Residual = -1.7E+308)) Then
                _pressResidual = _currentRow.Residual / (1 - _currentRow.Hat)
                _regression.PressAbs = _regression.PressAbs + _currentRow.Frequency * Math.Abs(_pressResidual)
                _regression.ResidAbs = _regression.ResidAbs + _currentRow.Frequency * Math.Abs(_currentRow.Residual)
                _regression.Press = _regression.Press + _currentRow.Frequency * _pressResidual * _pressResidual
                _sumSquaredResiduals += _currentRow.Frequency * _currentRow.Residual * _currentRow.Residual
                If (_previousResidual <> -1.7E+308) Then
                    ' The squared difference from the previous valid residual is not frequency
                    ' weighted, while the denominator in _sumSquaredResiduals is. The first valid residual
                    ' has no predecessor and adds nothing.
                    _sumSquaredDifferences += (_currentRow.Residual - _previousResidual) * (_currentRow.Residual - _previousResidual)
                End If
                _previousResidual = _currentRow.Residual
            End If
            ' When save columns are set up, each active slot from 1 to 23 writes its statistic at
            ' the row's sheet row number in the slot's first column.
            If (_regression.S.NumSVC > 0) Then
                For _rowIndex2 = 1 To _regression.S.NumSV
                    If (_regression.S.SV(_rowIndex2).Active = 1) Then
                        Select Case _rowIndex2
                            Case 1
                                CellWriter.WriteNumber(_currentRow.Predicted, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 2
                                CellWriter.WriteNumber(_currentRow.MeanLimits.StdError, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 3
                                CellWriter.WriteNumber(_currentRow.MeanLimits.Lower, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 4
                                CellWriter.WriteNumber(_currentRow.MeanLimits.Upper, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 5
                                CellWriter.WriteNumber(_currentRow.PredictionLimits.StdError, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 6
                                CellWriter.WriteNumber(_currentRow.PredictionLimits.Lower, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 7
                                CellWriter.WriteNumber(_currentRow.PredictionLimits.Upper, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 8
                                CellWriter.WriteNumber(_currentRow.BandStdError, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 9
                                CellWriter.WriteNumber(_currentRow.MeanBand.Lower, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 10
                                CellWriter.WriteNumber(_currentRow.MeanBand.Upper, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 11
                                CellWriter.WriteNumber(_currentRow.PredictionBand.Lower, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 12
                                CellWriter.WriteNumber(_currentRow.PredictionBand.Upper, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 13
                                CellWriter.WriteNumber(_currentRow.Residual, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 14
                                CellWriter.WriteNumber(_currentRow.RStudent, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 15
                                CellWriter.WriteNumber(_currentRow.Hat, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 16
                                CellWriter.WriteNumber(_currentRow.CooksD, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 17
                                CellWriter.WriteNumber(_currentRow.Dffits, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 18
                                ' With an intercept, both DFBETAS go out, to the slot's first and
                                ' last columns; without one, only the slope's value at index 1 is
                                ' written.
                                If (_regression.NoInt = 0) Then
                                    CellWriter.WriteNumber(_currentRow.Dfbetas(0), _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                                    CellWriter.WriteNumber(_currentRow.Dfbetas(1), _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).LCol)
                                Else
                                    CellWriter.WriteNumber(_currentRow.Dfbetas(1), _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                                End If
                            Case 19
                                CellWriter.WriteNumber(_currentRow.CovRatio, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 20
                                CellWriter.WriteNumber(_currentRow.InversePrediction, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 21
                                CellWriter.WriteNumber(_currentRow.InverseLimits.StdError, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 22
                                CellWriter.WriteNumber(_currentRow.InverseLimits.Lower, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                            Case 23
                                CellWriter.WriteNumber(_currentRow.InverseLimits.Upper, _regression.RowUsed(_sortCount), _regression.S.SV(_rowIndex2).FCol)
                        End Select
                    End If
                Next _rowIndex2
            End If
        Next _sortCount
        ' The loess pass reads every row again, because the first loop kept no per-row X values
        ' apart from the expanded arrays.
        If (_cells(156).Values(0) <> 0) Then
            _regression.Loess.N = CInt(_regression.N)
            ' Q = floor(Frac·N) + 1, kept between 3 and N. Frac 0.3 with N 20 gives 7, and Frac
            ' 0.05 gives 2, which is raised to 3. When N is below 3, the upper limit is applied
            ' second, so Q ends up as N.
            _regression.Loess.Q = CInt(Int(_regression.Loess.Frac * _regression.N) + 1)
            If (_regression.Loess.Q < 3) Then
                _regression.Loess.Q = 3
            End If
            If (_regression.Loess.Q > _regression.N) Then
                _regression.Loess.Q = CInt(_regression.N)
            End If
            For _sortCount = 1 To _regression.NRowsUsed
                NoteWriter.AppendText(500, _sortCount, _panelForm.RichTextBox_Notes, StringTable.GetString(570922) & _sortCount)
                RegressionMethods.ReadCaseValues(_regression.RowUsed(_sortCount), _regression.NInV, _regression.Vt, _labelValues, _regression.XV, _regression.YV, _regression.F_V, _regression.Wv, _currentRow.XValue, _currentRow.YValue, _currentRow.Frequency, _currentRow.Weight, _rowValues)
                If (_currentRow.XValue <> -1.7E+308) Then
                    _regression.Loess.X = _currentRow.XValue
                    ' The fit uses DataY and DataRanks, which hold the frequency-expanded X and Y
                    ' values. The result goes to slot 24's column, and this is not gated on that
                    ' slot's Active flag.
                    Dim loessValue As Double = IndexHelper.EvaluateLoess(_regression.Loess, DataY, DataRanks)
                    CellWriter.WriteNumber(loessValue, _regression.RowUsed(_sortCount), _regression.S.SV(24).FCol)
                End If
            Next _sortCount
        End If
        ' Dividing each lag sum by the lag-0 sum gives autocorrelations. Lags at or above N − 5
        ' are set to the missing marker, so for N = 20, lags 1 to 14 are kept and 15 to 24 are
        ' marked. If the lag-0 sum does not exceed Epsilon, the raw sums are left as they are.
        If (_dataValues(0) > ReportSettings.Epsilon) Then
            For _rowIndex2 = 1 To _plotCount
                If (Not IsDBNull(_dataValues(_rowIndex2))) Then
                    If (_rowIndex2 < _regression.N - 5) Then
                        _dataValues(_rowIndex2) = _dataValues(_rowIndex2) / _dataValues(0)
                    Else
                        _dataValues(_rowIndex2) = -1.7E+308
                    End If
                End If
            Next _rowIndex2
        End If
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(597571))
        Call NonparametricTests.Initialize(_normalityTestB)
        If (_regression.N > 0) Then
            ' The equal-variance, lack-of-fit and moment steps receive residuals together with
            ' DataY by index. The in-place sort of _standardErrors therefore has to come after
            ' them, ahead of the Wilk and Anderson-Darling calls that receive the sorted array.
            Call RegressionMethods.PrepareEqualVarianceTest(CInt(_regression.N), _regression.LevGroups, _standardErrors, DataY, _regression.Alpha, _regression.LT)
            Call RegressionMethods.ComputeLackOfFit(DataY, DataRanks, DataX, _regression)
            Call RegressionMethods.ComputeMomentCoefficients(CInt(_regression.N), _gridStep, 0, _standardErrors, DataY, _normalityTestB.MaxMoments, _axisValues, _residualVector, _panelForm)
            Call NonparametricTests.Release(_gridStep, _axisValues, _residualVector, _normalityTestB)
            Call ArraySorter.Sort(CInt(_regression.N), _standardErrors)
            Call Sampler.ComputeWilkProb(CInt(_regression.N), _standardErrors, _regression.SWilk, _regression.SWilkProb, _yCount)
            Call Sampler.AndersonDarling(CInt(_regression.N), _standardErrors, 2, _regression.AD, _regression.ADProb, _yCount)
            Call ProgressReporter.DoEvents()
        End If
        ' PressR2 = 1 − Press/AX(4): Press 12 with AX(4) 48 gives 0.75. A zero Press or a tiny
        ' AX(4) leaves the missing marker.
        If (_regression.Press > 0) Then
            If (_regression.AX(4) > ReportSettings.Epsilon) Then
                _regression.PressR2 = 1 - _regression.Press / _regression.AX(4)
            Else
                _regression.PressR2 = -1.7E+308
            End If
        Else
            _regression.PressR2 = -1.7E+308
        End If
        ' The Durbin-Watson ratio divides the summed squared differences by the summed squared
        ' residuals, so 30 over 20 gives 1.5. A near-zero denominator sets ZWarn and stores the
        ' missing marker instead.
        If (System.Math.Abs(_sumSquaredResiduals) > ReportSettings.Epsilon) Then
            _regression.DW.DW = _sumSquaredDifferences / _sumSquaredResiduals
        Else
            _regression.ZWarn = 1
            _regression.DW.DW = -1.7E+308
        End If
    End Sub
#End Region

End Class
End Namespace
