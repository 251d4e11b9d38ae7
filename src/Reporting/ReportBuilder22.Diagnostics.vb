' Runs the residual diagnostics for a fitted regression and stores the results in Results and in
' fields of the partial class. For each observation it calls RegressionEngine2.ComputePrediction,
' which fills _currentObservation. It then adds to PRESS, the absolute-residual sum, the
' percentage error, the lagged residual cross-products and the Durbin-Watson sums, and collects
' the non-missing residuals. Active output slots send per-row values, and afterwards matrices, to
' CellWriter. When the loop ends, the totals are normalised and the collected residuals go through
' rank-moment and normality tests. Throughout, -1.7E+308 marks a missing or undefined value.
Namespace Reporting
Partial NotInheritable Class ReportBuilder22
#Region "Methods"
    Private Sub RunDiagnostics()
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(852735))
        ' P is NAX plus one, minus Mdl.NoInt. For example, NAX=3 and NoInt=0 give P=4, so with
        ' N=40 this gives NP=36 and NP1=35.
        Results.P = Results.NAX + 1.0 - Results.Mdl.NoInt
        Results.NP = Results.N - Results.P
        Results.NP1 = Results.N - Results.P - 1
        _dwDenominator = 0
        _dwNumerator = 0
        ' The N>0 guard prevents division by zero. Worked example with P=4 and N=40: weight 0.2,
        ' leverage cutoff 0.3, DFFITS cutoff 2*Sqrt(0.1)≈0.632. With no observations, every cutoff
        ' gets the fixed value 100.
        If Results.N > 0 Then
            _weightValue = 2 * Results.P / Results.N
            _standardError = 2.5
            _leverageCutoff = 3 * Results.P / Results.N
            _dffitsCutoff = 2 * Math.Sqrt(1 * Results.P / Results.N)
        Else
            _weightValue = 100
            _standardError = 100
            _leverageCutoff = 100
            _dffitsCutoff = 100
        End If
        Results.Press = 0
        Results.PressAbs = 0
        Results.SumAbsResid = 0
        ' The sentinel means there is no previous residual yet, so the first contributing
        ' observation adds no difference term to the Durbin-Watson numerator.
        _previousResidual = -1.7E+308
        ' Flag 1 stores each row's DFBETAS in _coefficientMatrix, sized Nobs by MC. Flag 2 needs
        ' control items 260 and 241 both nonzero. Item 230 is checked first and takes priority.
        If _controlItems(230).Values(0) > 0 Then
            Results.DfBetasFlag = 1
            ReDim _coefficientMatrix(Results.Nobs, Results.MC)
        ElseIf _controlItems(260).Values(0) <> 0 And _controlItems(241).Values(0) <> 0 Then
            Results.DfBetasFlag = 2
        Else
            Results.DfBetasFlag = 0
        End If
        ' Resid is filled from index 1, so it is sized to Nobs. With no observations, FormError is
        ' set and the method stops before any per-row work.
        If Results.Nobs > 0 Then
            ReDim Results.A.Resid(Results.Nobs)
        Else
            Results.FormError = StringTable.GetString(897757)
            Exit Sub
        End If
        ' This value is used as the largest residual lag. Lags 0 to 24 give 25 slots in both the
        ' history array and SerialCorr.
        _tableFontSize = 24
        ReDim _residualValues(_tableFontSize)
        ReDim Results.Mat.SerialCorr(_tableFontSize)
        ' Seeding the history with the sentinel makes lags that reach back before the first
        ' observation fail the check in the lag loop.
        For _rowIndex = 0 To _tableFontSize
            _residualValues(_rowIndex) = -1.7E+308
            Results.Mat.SerialCorr(_rowIndex) = 0
        Next
        ' The lag count is capped at Nobs-5; for example, Nobs=20 gives 15 lags. When Nobs is
        ' below 5 the cap is negative, so the lag loops run zero times.
        If _tableFontSize + 5 > Results.Nobs Then
            _tableFontSize = Results.Nobs - 5
        End If
        Results.NumNoMissResid = 0
        Results.AAPError = 0
        Results.AAPErrorN = 0
        For AlphaIndex = 1 To Results.Nobs
            _displayMode = Results.A.RowUsed(AlphaIndex)
            ' _displayMode holds the row value taken from RowUsed. It is also the row argument
            ' passed to every CellWriter call for this observation.
            RegressionEngine2.ComputePrediction(_displayMode, _currentObservation, Results)
            ' Every 200 rows, the UI is given time to process events and a progress note is
            ' appended.
            If AlphaIndex Mod 200 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & CStr(Math.Abs(_displayMode)))
            End If
            ' Shifts the residual history so that slot k holds the residual from k observations
            ' earlier. The newest residual is placed in slot 0.
            For _rowIndex = _tableFontSize To 1 Step -1
                _residualValues(_rowIndex) = _residualValues(_rowIndex - 1)
            Next
            _residualValues(0) = _currentObservation.Fit.Residual
            If _currentObservation.Actual <> -1.7E+308 Then
                If Results.DfBetasFlag = 1 Then
                    ' Entries of Results.i choose the DFBETAS column. An entry of zero goes to
                    ' column NAX1 instead of column 0.
                    For RowIndex = 0 To Results.NAX
                        _rowIndex = Results.i(RowIndex)
                        If _rowIndex <> 0 Then
                            _coefficientMatrix(AlphaIndex, _rowIndex) = _currentObservation.Fit.Dfbetas(_rowIndex)
                        Else
                            _coefficientMatrix(AlphaIndex, Results.NAX1) = _currentObservation.Fit.Dfbetas(_rowIndex)
                        End If
                    Next
                End If
                Results.SumAbsResid = Results.SumAbsResid + Math.Abs(_currentObservation.Fit.Residual)
                ' The percentage-error denominator falls back from the actual value, to the
                ' predicted value, to no division at all. Example: residual 2 with actual 50 adds
                ' 0.04.
                If Math.Abs(_currentObservation.Actual) > ReportSettings.Epsilon Then
                    Results.AAPError = Results.AAPError + Math.Abs(_currentObservation.Fit.Residual / _currentObservation.Actual)
                    Results.AAPErrorN = Results.AAPErrorN + 1
                ElseIf Math.Abs(_currentObservation.Fit.Predicted) > ReportSettings.Epsilon Then
                    Results.AAPError = Results.AAPError + Math.Abs(_currentObservation.Fit.Residual / _currentObservation.Fit.Predicted)
                    Results.AAPErrorN = Results.AAPErrorN + 1
                Else
                    Results.AAPError = Results.AAPError + Math.Abs(_currentObservation.Fit.Residual)
                    Results.AAPErrorN = Results.AAPErrorN + 1
                End If
                For _rowIndex = 0 To _tableFontSize
                    ' Lag k adds the current residual times the residual k rows back, but only
                    ' when both exist and AlphaIndex exceeds k. Lag 0 therefore sums the squared
                    ' residuals.
                    If AlphaIndex - _rowIndex > 0 AndAlso (Not (_residualValues(0) = -1.7E+308) And Not (_residualValues(_rowIndex) = -1.7E+308)) Then
                        Results.Mat.SerialCorr(_rowIndex) = Results.Mat.SerialCorr(_rowIndex) + _residualValues(0) * _residualValues(_rowIndex)
                    End If
                Next
                ' Only observations whose hat diagonal lies strictly between Epsilon and 1 feed
                ' PRESS and Durbin-Watson. The previous residual used for Durbin-Watson is the
                ' last such observation, so observations that fail this test are skipped rather
                ' than breaking the chain.
                If _currentObservation.Fit.HatDiagonal > ReportSettings.Epsilon And _currentObservation.Fit.HatDiagonal < 1 Then
                    _pivotThreshold = _currentObservation.Fit.PressResidual
                    Results.PressAbs = Results.PressAbs + Math.Abs(_currentObservation.Fit.PressResidual)
                    Results.Press = Results.Press + _currentObservation.Fit.PressResidual ^ 2
                    _dwDenominator += _currentObservation.Fit.Residual ^ 2
                    If _previousResidual <> -1.7E+308 Then
                        _dwNumerator += (_currentObservation.Fit.Residual - _previousResidual) ^ 2
                    End If
                    _previousResidual = _currentObservation.Fit.Residual
                End If
                ' Non-missing residuals are packed into Resid from index 1, with no gaps.
                If _currentObservation.Fit.Residual <> -1.7E+308 Then
                    Results.NumNoMissResid = Results.NumNoMissResid + 1
                    Results.A.Resid(Results.NumNoMissResid) = _currentObservation.Fit.Residual
                End If
            ElseIf Results.DfBetasFlag = 1 Then
                For RowIndex = 0 To Results.NAX
                    _rowIndex = Results.i(RowIndex)
                    If _rowIndex = 0 Then _rowIndex = Results.NAX1
                    _coefficientMatrix(AlphaIndex, _rowIndex) = -1.7E+308
                Next
            End If
            ' Each active slot from 1 to NumSV writes its value at column FCol. Slot 16 spans one
            ' column per index from NoInt to NAX, and slot 19 spans NAX columns, both starting at
            ' FCol. Slot 15 writes only when robust fitting is active.
            If Results.S.NumSVC > 0 Then
                For _rowIndex = 1 To Results.S.NumSV
                    If Results.S.SV(_rowIndex).Active = 1 Then
                        Select Case _rowIndex
                            Case 1
                                CellWriter.WriteNumber(_currentObservation.Fit.Predicted, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 2
                                CellWriter.WriteNumber(_currentObservation.Fit.Residual, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 3
                                CellWriter.WriteNumber(_currentObservation.Fit.Confidence.SE, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 4
                                CellWriter.WriteNumber(_currentObservation.Fit.Confidence.Lower, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 5
                                CellWriter.WriteNumber(_currentObservation.Fit.Confidence.Upper, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 6
                                CellWriter.WriteNumber(_currentObservation.Fit.Prediction.SE, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 7
                                CellWriter.WriteNumber(_currentObservation.Fit.Prediction.Lower, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 8
                                CellWriter.WriteNumber(_currentObservation.Fit.Prediction.Upper, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 9
                                CellWriter.WriteNumber(_currentObservation.Fit.StdResidual, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 10
                                CellWriter.WriteNumber(_currentObservation.Fit.HatDiagonal, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 11
                                CellWriter.WriteNumber(_currentObservation.Fit.RStudent, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 12
                                CellWriter.WriteNumber(_currentObservation.Fit.CooksD, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 13
                                CellWriter.WriteNumber(_currentObservation.Fit.Dffits, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 14
                                CellWriter.WriteNumber(_currentObservation.Fit.CovRatio, _displayMode, Results.S.SV(_rowIndex).FCol)
                            Case 15
                                If Results.Rob.Active <> 0 Then
                                    CellWriter.WriteNumber(_currentObservation.RobustWeight, _displayMode, Results.S.SV(_rowIndex).FCol)
                                End If
                            Case 16
                                For _columnIndex = Results.Mdl.NoInt To Results.NAX
                                    _columnValue = Results.i(_columnIndex)
                                    CellWriter.WriteNumber(_currentObservation.Fit.Dfbetas(_columnValue), _displayMode, Results.S.SV(_rowIndex).FCol + _columnIndex - Results.Mdl.NoInt)
                                Next
                            Case 19
                                For _columnIndex = 1 To Results.NAX
                                    _columnValue = Results.i(_columnIndex)
                                    CellWriter.WriteNumber(_currentObservation.Predictors.Xd(_columnValue), _displayMode, Results.S.SV(_rowIndex).FCol + _columnIndex - 1)
                                Next
                        End Select
                    End If
                Next
            End If
        Next
        If Results.S.NumSVC > 0 Then
            ' XXI is prepared once before slot 17 or 18 uses it. Its size is NAX plus the absolute
            ' value of Mdl.Intercept. The inner index is passed as the row argument, and the outer
            ' index offsets the column from FCol.
            If Results.S.SV(17).Active = 1 Or Results.S.SV(18).Active = 1 Then RowPredictor.PrepareInverseMatrix(Results)
            If Results.S.SV(17).Active = 1 Then
                For _rowIndex = 1 To Results.NAX + Math.Abs(Results.Mdl.Intercept)
                    For _columnValue = 1 To Results.NAX + Math.Abs(Results.Mdl.Intercept)
                        CellWriter.WriteNumber(Results.Mat.XXI(_rowIndex, _columnValue), _columnValue, Results.S.SV(17).FCol + _rowIndex - 1)
                    Next
                Next
            End If
            If Results.S.SV(18).Active = 1 Then
                Dim xi As Double
                For _rowIndex = 1 To Results.NAX + Math.Abs(Results.Mdl.Intercept)
                    For _columnValue = 1 To Results.NAX + Math.Abs(Results.Mdl.Intercept)
                        ' Slot 18 scales XXI by MSE. A negative MSE writes the sentinel in every
                        ' cell instead.
                        If Results.MSE >= 0 Then
                            xi = Results.Mat.XXI(_rowIndex, _columnValue) * Results.MSE
                            CellWriter.WriteNumber(xi, _columnValue, Results.S.SV(18).FCol + _rowIndex - 1)
                        Else
                            xi = -1.7E+308
                            CellWriter.WriteNumber(xi, _columnValue, Results.S.SV(18).FCol + _rowIndex - 1)
                        End If
                    Next
                Next
            End If
        End If
        ProgressReporter.DoEvents()
        If Results.AAPErrorN > 0 Then
            ' Converts the sum of ratios into a mean percentage. Example: a sum of 0.5 over 10
            ' rows gives 5.
            Results.AAPError = Results.AAPError / Results.AAPErrorN * 100
        End If
        ' Each lag sum is divided by the lag-0 sum of squares, giving autocorrelation ratios. Lag
        ' 0 itself stays unnormalised. Normalisation is skipped when the lag-0 sum is at or below
        ' Epsilon.
        If Results.Mat.SerialCorr(0) > ReportSettings.Epsilon Then
            For _rowIndex = 1 To _tableFontSize
                If IsNothing(Results.Mat.SerialCorr(_rowIndex)) = False Then
                    Results.Mat.SerialCorr(_rowIndex) = Results.Mat.SerialCorr(_rowIndex) / Results.Mat.SerialCorr(0)
                End If
            Next
        End If
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(597571))
        NonparametricTests.Initialize(Results.Ntd)
        If Results.NumNoMissResid > 0 Then
            ' Trims Resid to the collected count so the tests see only real residuals. Rank
            ' moments are computed before the in-place sort, and Shapiro-Wilk and Anderson-Darling
            ' run on the sorted order.
            ReDim Preserve Results.A.Resid(Results.NumNoMissResid)
            HypothesisTests.ComputeRankMoments(Results.NumNoMissResid, Results.A.Resid, 0, Results.Ntd.MaxMoments, Results.Mat.SsResid, Results.Mat.MuResid, _panelForm)
            NonparametricTests.Release(Results.NumNoMissResid, Results.Mat.SsResid, Results.Mat.MuResid, Results.Ntd)
            ArraySorter.Sort(Results.NumNoMissResid, Results.A.Resid)
            Sampler.ComputeWilkProb((Results.NumNoMissResid), Results.A.Resid, Results.SWilk, Results.SWilkProb, _lineStyleIndex)
            Sampler.AndersonDarling((Results.NumNoMissResid), Results.A.Resid, 2, Results.AD, Results.ADProb, _lineStyleIndex)
            ProgressReporter.DoEvents()
        End If
        ' PRESS R2 is 1 - PRESS/SST, clipped at 0. Example: PRESS 30 and SST 100 give 0.7. It
        ' stays the sentinel when PRESS is zero.
        Results.PressR2 = -1.7E+308
        If Results.Press > 0 Then
            Results.PressR2 = 1 - Results.Press / Results.SST
            If Results.PressR2 < 0 Then
                Results.PressR2 = 0
            End If
        End If
        ' Durbin-Watson is the sum of squared successive residual differences divided by the sum
        ' of squared residuals. It becomes the sentinel when that denominator is about zero.
        If Math.Abs(_dwDenominator) > ReportSettings.Epsilon Then
            Results.DW.DW = _dwNumerator / _dwDenominator
        Else
            Results.DW.DW = -1.7E+308
        End If
    End Sub
#End Region
End Class
End Namespace
