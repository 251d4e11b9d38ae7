' Computes residual diagnostics for a fitted regression in one pass over the used observations.
' For each one, RegressionEngine2.ComputePrediction fills _currentObservation, and its values feed
' running sums on _regressionModel: PRESS, absolute residuals, percentage error, lagged residual
' products and Durbin-Watson terms. The same pass writes the selected per-row statistics through
' CellWriter and can store DFBETAS rows in _matrix. Afterwards it writes matrix blocks, turns the
' sums into final figures, and passes the collected non-missing residuals to the moment, Wilk and
' Anderson-Darling routines. The value -1.7E+308 marks a missing number; the sums skip it and the
' outputs store it where no value exists.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder6

        ''' <summary>
        ''' Expects N, NAX, Nobs, RowUsed, the model options and the output selections on
        ''' _regressionModel to be set already; results go into its fields rather than being
        ''' returned.
        ''' </summary>
        Private Sub RunResidualDiagnostics()
            NoteWriter.AppendText(_panel.RichTextBox_Notes, _labels2(141))
            ' Parameter count is the regressors plus one, less NoInt; for example NAX = 3 gives P
            ' = 4 with an intercept (NoInt = 0) and P = 3 without, so with N = 40, NP = 36 and NP1
            ' = 35.
            _regressionModel.P = _regressionModel.NAX + 1.0 - _regressionModel.Mdl.NoInt
            _regressionModel.NP = _regressionModel.N - _regressionModel.P
            _regressionModel.NP1 = _regressionModel.N - _regressionModel.P - 1
            _dwDenominator = 0
            _dwNumerator = 0
            ' Guards the divisions by N; with N = 40 and P = 4 the ratios are 0.2, 0.3 and
            ' 2*Sqrt(0.1) ≈ 0.632, while N = 0 sets all four values to 100.
            If _regressionModel.N > 0 Then
                _confidence = 2 * _regressionModel.P / _regressionModel.N
                _criticalValue = 2.5
                _fStatistic = 3 * _regressionModel.P / _regressionModel.N
                _meanSquare = 2 * Math.Sqrt(1 * _regressionModel.P / _regressionModel.N)
            Else
                _confidence = 100
                _criticalValue = 100
                _fStatistic = 100
                _meanSquare = 100
            End If
            _regressionModel.Press = 0
            _regressionModel.PressAbs = 0
            _regressionModel.SumAbsResid = 0
            ' Seeding the previous residual with the missing marker means the first qualifying row
            ' adds only to the Durbin-Watson denominator, because no earlier residual exists to
            ' difference against.
            _dwPreviousResidual = -1.7E+308
            ' Chooses the DFBETAS mode from option blocks: 1 allocates an Nobs by MC matrix that
            ' this loop fills row by row, 2 requires both other blocks to be nonzero, and 0 stores
            ' nothing; only mode 1 is acted on in this method.
            If _dataBlocks(230).ParagraphValues(0) > 0 Then
                _regressionModel.DfBetasFlag = 1
                ReDim _matrix(_regressionModel.Nobs, _regressionModel.MC)
            ElseIf _dataBlocks(260).ParagraphValues(0) <> 0 And _dataBlocks(241).ParagraphValues(0) <> 0 Then
                _regressionModel.DfBetasFlag = 2
            Else
                _regressionModel.DfBetasFlag = 0
            End If
            ' Resid gets one slot per observation because at most one residual is kept per row;
            ' with no observations the method sets FormError and leaves, so only the accumulators
            ' already reset above are changed.
            If _regressionModel.Nobs > 0 Then
                ReDim _regressionModel.A.Resid(_regressionModel.Nobs)
            Else
                _regressionModel.FormError = StringTable.GetString(897757)
                Exit Sub
            End If
            ' _values is a shift register of recent residuals, where _values(k) holds the residual
            ' from k rows back, and SerialCorr(k) collects lag-k products; both have 25 slots, and
            ' the missing marker keeps lags that point before the first row out of the sums.
            _residualCount = 24
            ReDim _values(_residualCount)
            ReDim _regressionModel.Mat.SerialCorr(_residualCount)
            For _termIndex = 0 To _residualCount
                _values(_termIndex) = -1.7E+308
                _regressionModel.Mat.SerialCorr(_termIndex) = 0
            Next
            ' Keeps the lag count five below the number of observations, for example Nobs = 20
            ' gives 15 lags, while Nobs of 29 or more keeps 24; the arrays keep their 25 slots.
            If _residualCount + 5 > _regressionModel.Nobs Then
                _residualCount = _regressionModel.Nobs - 5
            End If
            _regressionModel.NumNoMissResid = 0
            _regressionModel.AAPError = 0
            _regressionModel.AAPErrorN = 0
            ' Loop positions run from 1 to Nobs and RowUsed maps each position to the row that
            ' supplies its data and receives its output.
            For _outlierCount = 1 To _regressionModel.Nobs
                _usedRow = _regressionModel.A.RowUsed(_outlierCount)
                RegressionEngine2.ComputePrediction(_usedRow, _currentObservation, _regressionModel)
                ' Every 200 observations the UI gets a chance to update and the notes show the
                ' absolute row number reached.
                If _outlierCount Mod 200 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & Math.Abs(_usedRow))
                End If
                ' Shifting from the high index down moves each value before it is overwritten, so
                ' after the shift _values(0) holds the current residual; rows with a missing
                ' actual value shift too.
                For _termIndex = _residualCount To 1 Step -1
                    _values(_termIndex) = _values(_termIndex - 1)
                Next
                _values(0) = _currentObservation.Pred.Residual
                ' Only rows with an actual value contribute to the sums, the lag products and the
                ' residual list.
                If _currentObservation.ActualValue <> -1.7E+308 Then
                    If _regressionModel.DfBetasFlag = 1 Then
                        ' Each term's mapped index chooses the matrix column, and a term mapped to
                        ' index 0 is stored in column NAX1.
                        For _alphaIndex = 0 To _regressionModel.NAX
                            _termIndex = _regressionModel.i(_alphaIndex)
                            If _termIndex <> 0 Then
                                _matrix(_outlierCount, _termIndex) = _currentObservation.Pred.DfBetas(_termIndex)
                            Else
                                _matrix(_outlierCount, _regressionModel.NAX1) = _currentObservation.Pred.DfBetas(_termIndex)
                            End If
                        Next
                    End If
                    _regressionModel.SumAbsResid = _regressionModel.SumAbsResid + Math.Abs(_currentObservation.Pred.Residual)
                    ' The percentage error divides by the actual value, falls back to the
                    ' prediction when the actual is near zero, and uses the raw residual when both
                    ' are near zero; actual 50 with residual 5 adds 0.1, and each branch counts
                    ' the row.
                    If Math.Abs(_currentObservation.ActualValue) > ReportSettings.Epsilon Then
                        _regressionModel.AAPError = _regressionModel.AAPError + Math.Abs(_currentObservation.Pred.Residual / _currentObservation.ActualValue)
                        _regressionModel.AAPErrorN = _regressionModel.AAPErrorN + 1
                    ElseIf Math.Abs(_currentObservation.Pred.Predicted) > ReportSettings.Epsilon Then
                        _regressionModel.AAPError = _regressionModel.AAPError + Math.Abs(_currentObservation.Pred.Residual / _currentObservation.Pred.Predicted)
                        _regressionModel.AAPErrorN = _regressionModel.AAPErrorN + 1
                    Else
                        _regressionModel.AAPError = _regressionModel.AAPError + Math.Abs(_currentObservation.Pred.Residual)
                        _regressionModel.AAPErrorN = _regressionModel.AAPErrorN + 1
                    End If
                    ' For lag k the current residual is multiplied by the one k rows earlier, only
                    ' once k earlier rows exist and neither value is missing; at row 3, lag 2
                    ' pairs rows 3 and 1, and lag 0 builds the sum of squares used later to
                    ' normalize.
                    For _termIndex = 0 To _residualCount
                        If _outlierCount - _termIndex > 0 AndAlso (Not (_values(0) = -1.7E+308) And Not (_values(_termIndex) = -1.7E+308)) Then
                            _regressionModel.Mat.SerialCorr(_termIndex) = _regressionModel.Mat.SerialCorr(_termIndex) + _values(0) * _values(_termIndex)
                        End If
                    Next
                    ' Only rows whose leverage is above Epsilon and below 1 enter PRESS and
                    ' Durbin-Watson; other rows leave _dwPreviousResidual unchanged, so the next
                    ' difference pairs residuals across them.
                    If _currentObservation.Pred.Leverage > ReportSettings.Epsilon And _currentObservation.Pred.Leverage < 1 Then
                        _pressResidual = _currentObservation.Pred.PressResidual
                        _regressionModel.PressAbs = _regressionModel.PressAbs + Math.Abs(_currentObservation.Pred.PressResidual)
                        _regressionModel.Press = _regressionModel.Press + _currentObservation.Pred.PressResidual ^ 2
                        _dwDenominator += _currentObservation.Pred.Residual ^ 2
                        If _dwPreviousResidual <> -1.7E+308 Then
                            ' Sum of squared differences between successive used residuals. It is
                            ' the numerator of Durbin-Watson; _dwDenominator is the denominator.
                            _dwNumerator += (_currentObservation.Pred.Residual - _dwPreviousResidual) ^ 2
                        End If
                        _dwPreviousResidual = _currentObservation.Pred.Residual
                    End If
                    ' Non-missing residuals are packed into Resid from index 1, so NumNoMissResid
                    ' is both the count and the last filled index.
                    If _currentObservation.Pred.Residual <> -1.7E+308 Then
                        _regressionModel.NumNoMissResid = _regressionModel.NumNoMissResid + 1
                        _regressionModel.A.Resid(_regressionModel.NumNoMissResid) = _currentObservation.Pred.Residual
                    End If
                ElseIf _regressionModel.DfBetasFlag = 1 Then
                    ' With no actual value, the DFBETAS row gets the missing marker in the same
                    ' columns the filled case would use.
                    For _alphaIndex = 0 To _regressionModel.NAX
                        _termIndex = _regressionModel.i(_alphaIndex)
                        If _termIndex = 0 Then _termIndex = _regressionModel.NAX1
                        _matrix(_outlierCount, _termIndex) = -1.7E+308
                    Next
                End If
                ' Each active slot number picks one statistic to write at the used row in column
                ' FCol; slot 15 writes only when robust fitting is active, and slots 16 and 19
                ' span consecutive columns starting at FCol.
                If _regressionModel.S.NumSVC > 0 Then
                    For _termIndex = 1 To _regressionModel.S.NumSV
                        If _regressionModel.S.SV(_termIndex).Active = 1 Then
                            Select Case _termIndex
                                Case 1
                                    CellWriter.WriteNumber(_currentObservation.Pred.Predicted, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 2
                                    CellWriter.WriteNumber(_currentObservation.Pred.Residual, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 3
                                    CellWriter.WriteNumber(_currentObservation.Pred.MeanLimits.SE, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 4
                                    CellWriter.WriteNumber(_currentObservation.Pred.MeanLimits.Lower, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 5
                                    CellWriter.WriteNumber(_currentObservation.Pred.MeanLimits.Upper, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 6
                                    CellWriter.WriteNumber(_currentObservation.Pred.PredLimits.SE, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 7
                                    CellWriter.WriteNumber(_currentObservation.Pred.PredLimits.Lower, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 8
                                    CellWriter.WriteNumber(_currentObservation.Pred.PredLimits.Upper, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 9
                                    CellWriter.WriteNumber(_currentObservation.Pred.StandardizedResidual, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 10
                                    CellWriter.WriteNumber(_currentObservation.Pred.Leverage, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 11
                                    CellWriter.WriteNumber(_currentObservation.Pred.RStudent, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 12
                                    CellWriter.WriteNumber(_currentObservation.Pred.CooksD, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 13
                                    CellWriter.WriteNumber(_currentObservation.Pred.Dffits, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 14
                                    CellWriter.WriteNumber(_currentObservation.Pred.CovRatio, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                Case 15
                                    If _regressionModel.Rob.Active <> 0 Then
                                        CellWriter.WriteNumber(_currentObservation.RobustWeight, _usedRow, _regressionModel.S.SV(_termIndex).FCol)
                                    End If
                                Case 16
                                    ' Starting at NoInt includes the index-0 term when the model
                                    ' has an intercept; for NAX = 3 this writes four columns FCol
                                    ' to FCol+3 with NoInt = 0 and three columns with NoInt = 1.
                                    For _columnIndex = _regressionModel.Mdl.NoInt To _regressionModel.NAX
                                        _labelOffset = _regressionModel.i(_columnIndex)
                                        CellWriter.WriteNumber(_currentObservation.Pred.DfBetas(_labelOffset), _usedRow, _regressionModel.S.SV(_termIndex).FCol + _columnIndex - _regressionModel.Mdl.NoInt)
                                    Next
                                Case 19
                                    For _columnIndex = 1 To _regressionModel.NAX
                                        _labelOffset = _regressionModel.i(_columnIndex)
                                        CellWriter.WriteNumber(_currentObservation.Inputs.Xd(_labelOffset), _usedRow, _regressionModel.S.SV(_termIndex).FCol + _columnIndex - 1)
                                    Next
                            End Select
                        End If
                    Next
                End If
            Next
            ' Slots 17 and 18 are whole-matrix outputs, written once after the row loop;
            ' PrepareInverseMatrix runs once if either is active, before XXI is read.
            If _regressionModel.S.NumSVC > 0 Then
                If _regressionModel.S.SV(17).Active = 1 Or _regressionModel.S.SV(18).Active = 1 Then
                    RowPredictor.PrepareInverseMatrix(_regressionModel)
                End If
                If _regressionModel.S.SV(17).Active = 1 Then
                    ' The block is square with NAX plus the absolute intercept flag on each side,
                    ' rows starting at 1 and columns at FCol; NAX = 2 with an intercept gives a 3
                    ' by 3 block in rows 1 to 3.
                    For _termIndex = 1 To _regressionModel.NAX + Math.Abs(_regressionModel.Mdl.Intercept)
                        For _labelOffset = 1 To _regressionModel.NAX + Math.Abs(_regressionModel.Mdl.Intercept)
                            CellWriter.WriteNumber(_regressionModel.Mat.XXI(_termIndex, _labelOffset), _labelOffset, _regressionModel.S.SV(17).FCol + _termIndex - 1)
                        Next
                    Next
                End If
                If _regressionModel.S.SV(18).Active = 1 Then
                    For _termIndex = 1 To _regressionModel.NAX + Math.Abs(_regressionModel.Mdl.Intercept)
                        For _labelOffset = 1 To _regressionModel.NAX + Math.Abs(_regressionModel.Mdl.Intercept)
                            ' Slot 18 scales each XXI entry by MSE, and a negative MSE writes the
                            ' missing marker in every cell instead.
                            If _regressionModel.MSE >= 0 Then
                                CellWriter.WriteNumber(_regressionModel.Mat.XXI(_termIndex, _labelOffset) * _regressionModel.MSE, _labelOffset, _regressionModel.S.SV(18).FCol + _termIndex - 1)
                            Else
                                CellWriter.WriteNumber(-1.7E+308, _labelOffset, _regressionModel.S.SV(18).FCol + _termIndex - 1)
                            End If
                        Next
                    Next
                End If
            End If
            ProgressReporter.DoEvents()
            ' Turns the summed ratios into a mean percentage; a sum of 1.5 over 30 rows becomes 5.
            If _regressionModel.AAPErrorN > 0 Then
                _regressionModel.AAPError = _regressionModel.AAPError / _regressionModel.AAPErrorN * 100
            End If
            ' Dividing each lag sum by the lag-0 sum turns it into a ratio while SerialCorr(0)
            ' keeps the raw sum; when that sum is not above Epsilon the lags stay unnormalized.
            If _regressionModel.Mat.SerialCorr(0) > ReportSettings.Epsilon Then
                For _termIndex = 1 To _residualCount
                    If Not IsNothing(_regressionModel.Mat.SerialCorr(_termIndex)) Then
                        _regressionModel.Mat.SerialCorr(_termIndex) = _regressionModel.Mat.SerialCorr(_termIndex) / _regressionModel.Mat.SerialCorr(0)
                    End If
                Next
            End If
            NoteWriter.AppendText(_panel.RichTextBox_Notes, _labels2(142))
            NonparametricTests.Initialize(_regressionModel.Ntd)
            If _regressionModel.NumNoMissResid > 0 Then
                ' Resid is trimmed to its filled length first, the moments are computed on the
                ' unsorted residuals, and the sorted array is what the Wilk and Anderson-Darling
                ' routines receive; the parentheses pass the count by value, so a ByRef parameter
                ' cannot change it.
                ReDim Preserve _regressionModel.A.Resid(_regressionModel.NumNoMissResid)
                HypothesisTests.ComputeRankMoments((_regressionModel.NumNoMissResid), _regressionModel.A.Resid, 0, _regressionModel.Ntd.MaxMoments, _regressionModel.Mat.SsResid, _regressionModel.Mat.MuResid, _panel)
                NonparametricTests.Release((_regressionModel.NumNoMissResid), _regressionModel.Mat.SsResid, _regressionModel.Mat.MuResid, _regressionModel.Ntd)
                ArraySorter.Sort(_regressionModel.NumNoMissResid, _regressionModel.A.Resid)
                Sampler.ComputeWilkProb((_regressionModel.NumNoMissResid), _regressionModel.A.Resid, _regressionModel.SWilk, _regressionModel.SWilkProb, _iterationCount)
                Sampler.AndersonDarling((_regressionModel.NumNoMissResid), _regressionModel.A.Resid, 2, _regressionModel.AD, _regressionModel.ADProb, _iterationCount)
                ProgressReporter.DoEvents()
            End If
            ' PRESS R-squared is 1 minus PRESS over SST, clipped at 0; PRESS 30 with SST 120 gives
            ' 0.75, and a PRESS of zero leaves the missing marker.
            _regressionModel.PressR2 = -1.7E+308
            If _regressionModel.Press > 0 Then
                _regressionModel.PressR2 = 1 - _regressionModel.Press / _regressionModel.SST
                If _regressionModel.PressR2 < 0 Then
                    _regressionModel.PressR2 = 0
                End If
            End If
            ' Numerator 40 over denominator 20 gives 2.0; a denominator within Epsilon of zero
            ' stores the missing marker instead of dividing.
            If Math.Abs(_dwDenominator) > ReportSettings.Epsilon Then
                _regressionModel.DW.DW = _dwNumerator / _dwDenominator
            Else
                _regressionModel.DW.DW = -1.7E+308
            End If
        End Sub

    End Class
End Namespace
