' Computes residual diagnostics for a fitted regression, one observation at a time. For each row
' it calls RegressionEngine2.ComputePrediction and accumulates PRESS, absolute residual sums, mean
' absolute percentage error, lagged residual cross-products and Durbin-Watson terms, and writes
' the selected per-row values to sheet columns. After the loop it writes the XXI blocks,
' normalizes the serial correlations and runs normality tests on the non-missing residuals. It
' then derives PRESS R² and the Durbin-Watson ratio. State is shared through _model and class
' fields, with _pageNumber reused as the maximum lag.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder14

        Private Sub ComputeResidualStatistics()
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(852735))

            ' Example: Nax=3 with NoInt=0 gives P=4, and with NoInt=1 gives P=3.
            _model.P = _model.Nax + 1.0 - _model.Mdl.NoInt
            _model.NonPredictors = _model.N - _model.P
            _model.NonPredictorsMinusOne = _model.N - _model.P - 1

            _sumSquaredResiduals = 0
            _sumSquaredDifferences = 0

            If _model.N > 0 Then
                ' Cutoffs scale with P/N, so P=4 and N=100 give leverage 0.08, high leverage 0.12
                ' and DFFITS 2*sqrt(0.04)=0.4. The Else branch sets 100 so that N=0 never divides
                ' by zero.
                _leverageCutoff = 2 * _model.P / _model.N
                _residualCutoff = 2.5
                _highLeverageCutoff = 3 * _model.P / _model.N
                _dffitsCutoff = 2 * Math.Sqrt(_model.P / _model.N)
            Else
                _leverageCutoff = 100
                _residualCutoff = 100
                _highLeverageCutoff = 100
                _dffitsCutoff = 100
            End If

            _model.Press = 0
            _model.PressAbs = 0
            _model.SumAbsResid = 0

            ' Starting at the missing-value marker means the first contributing row adds no
            ' Durbin-Watson difference term.
            _previousResidual = -1.7E+308
            ' DfBetasFlag 1 keeps a DFBETAS row per observation in _matrixValues. Both operands of
            ' the And are always evaluated.
            If _annotationItems(230).ParagraphValues(0) > 0 Then
                _model.DfBetasFlag = 1
                ReDim _matrixValues(_model.Nobs, _model.MaxCases)
            ElseIf (_annotationItems(260).ParagraphValues(0) <> 0 And _annotationItems(241).ParagraphValues(0) <> 0) Then
                _model.DfBetasFlag = 2
            Else
                _model.DfBetasFlag = 0
            End If
            ' Nobs is the upper bound on non-missing residuals. With no observations FormError is
            ' set and the method returns before any statistic is touched.
            If _model.Nobs > 0 Then
                ReDim _model.A.Resid(_model.Nobs)
            Else
                _model.FormError = StringTable.GetString(897757)
                Exit Sub
            End If
            ' _pageNumber now serves as the maximum lag, so both arrays hold lags 0 to 24, all
            ' starting as missing or zero.
            _pageNumber = 24
            ReDim _laggedResiduals(_pageNumber)
            ReDim _model.Mat.SerialCorr(_pageNumber)
            For _rowIndex = 0 To _pageNumber
                _laggedResiduals(_rowIndex) = -1.7E+308
                _model.Mat.SerialCorr(_rowIndex) = 0.0
            Next
            ' The lag is capped at Nobs-5, so Nobs=20 gives 15. Below 5 observations it goes
            ' negative and every lag loop runs zero times.
            If _pageNumber + 5 > _model.Nobs Then _pageNumber = _model.Nobs - 5

            _model.NumNoMissResid = 0
            _model.AAPError = 0.0
            _model.AAPErrorN = 0.0

            For CurrentAlpha = 1 To _model.Nobs
                _sheetRow = _model.A.RowUsed(CurrentAlpha)
                RegressionEngine2.ComputePrediction(_sheetRow, _currentRow, _model)
                ' Every 200 rows the UI is given a turn and a progress note with the absolute
                ' sheet row is appended.
                If (CurrentAlpha Mod 200) = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & Math.Abs(_sheetRow))
                End If
                ' Slot k holds the residual from k rows back. Copying from the top down moves each
                ' value before it is overwritten. The shift happens even for rows with missing Y,
                ' so lags count rows, not valid residuals.
                For _rowIndex = _pageNumber To 1 Step -1
                    _laggedResiduals(_rowIndex) = _laggedResiduals(_rowIndex - 1)
                Next

                _laggedResiduals(0) = _currentRow.Pred.Residual

                ' Only rows whose Y is not the missing marker contribute to the sums.
                If _currentRow.Y <> -1.7E+308 Then
                    If _model.DfBetasFlag = 1 Then
                        ' DFBETAS go to column _model.i(k), and index 0 maps to NaxPlusOne.
                        For _rowIndex2 = 0 To _model.Nax
                            _rowIndex = _model.i(_rowIndex2)
                            If _rowIndex <> 0 Then
                                _matrixValues(CurrentAlpha, _rowIndex) = _currentRow.Pred.DfBetas(_rowIndex)
                            Else
                                _matrixValues(CurrentAlpha, _model.NaxPlusOne) = _currentRow.Pred.DfBetas(_rowIndex)
                            End If
                        Next
                    End If
                    _model.SumAbsResid = _model.SumAbsResid + Math.Abs(_currentRow.Pred.Residual)

                    ' The APE denominator is |Y| if above Epsilon, else |Predicted|, else none, so
                    ' the raw absolute residual is added. Each case counts once. Example: Y=0,
                    ' Predicted=2, Residual=-2 adds 1.
                    If Math.Abs(_currentRow.Y) > ReportSettings.Epsilon Then
                        _model.AAPError = _model.AAPError + Math.Abs(_currentRow.Pred.Residual / _currentRow.Y)
                        _model.AAPErrorN = _model.AAPErrorN + 1
                    ElseIf Math.Abs(_currentRow.Pred.Predicted) > ReportSettings.Epsilon Then 'if the denominator in APE formula is zero..but not the estimate itself
                        _model.AAPError = _model.AAPError + Math.Abs(_currentRow.Pred.Residual / _currentRow.Pred.Predicted)
                        _model.AAPErrorN = _model.AAPErrorN + 1
                    Else
                        _model.AAPError = _model.AAPError + Math.Abs(_currentRow.Pred.Residual)
                        _model.AAPErrorN = _model.AAPErrorN + 1
                    End If

                    ' Lag k adds r0*rk only when at least k earlier rows exist and neither value
                    ' is missing. Lag 0 therefore accumulates the sum of squared residuals.
                    For _rowIndex = 0 To _pageNumber
                        If CurrentAlpha - _rowIndex > 0 Then
                            If (_laggedResiduals(0) <> -1.7E+308) And (_laggedResiduals(_rowIndex) <> -1.7E+308) Then
                                _model.Mat.SerialCorr(_rowIndex) = _model.Mat.SerialCorr(_rowIndex) + _laggedResiduals(0) * _laggedResiduals(_rowIndex)
                            End If
                        End If
                    Next

                    ' PRESS and Durbin-Watson terms use only rows whose hat diagonal lies strictly
                    ' between Epsilon and 1. _previousResidual is updated only here, so
                    ' differences skip excluded rows.
                    If _currentRow.Pred.HatDiag > ReportSettings.Epsilon And _currentRow.Pred.HatDiag < 1 Then
                        _pValue = _currentRow.Pred.PressResid

                        _model.PressAbs = _model.PressAbs + Math.Abs(_currentRow.Pred.PressResid)
                        _model.Press = _model.Press + _currentRow.Pred.PressResid ^ 2
                        _sumSquaredResiduals = _sumSquaredResiduals + (_currentRow.Pred.Residual ^ 2)
                        If _previousResidual <> -1.7E+308 Then
                            _sumSquaredDifferences = _sumSquaredDifferences + (_currentRow.Pred.Residual - _previousResidual) ^ 2
                        End If
                        _previousResidual = _currentRow.Pred.Residual
                    End If

                    ' Non-missing residuals are packed into Resid from index 1 upward, and
                    ' NumNoMissResid is the last filled index.
                    If _currentRow.Pred.Residual <> -1.7E+308 Then
                        _model.NumNoMissResid = _model.NumNoMissResid + 1
                        _model.A.Resid(_model.NumNoMissResid) = _currentRow.Pred.Residual
                    End If
                ElseIf _model.DfBetasFlag = 1 Then
                    For _rowIndex2 = 0 To _model.Nax
                        _rowIndex = _model.i(_rowIndex2)
                        If _rowIndex = 0 Then _rowIndex = _model.NaxPlusOne
                        _matrixValues(CurrentAlpha, _rowIndex) = -1.7E+308
                    Next
                End If
                ' Each active SV entry writes one quantity to its FCol on the row's sheet row.
                ' Entry 15 writes only when robust fitting is active. Entries 16 and 19 spread
                ' over consecutive columns from FCol.
                If _model.S.NumSVC > 0 Then
                    For _rowIndex = 1 To _model.S.NumSV
                        If _model.S.SV(_rowIndex).Active = 1 Then
                            Select Case _rowIndex
                                Case 1
                                    CellWriter.WriteNumber(_currentRow.Pred.Predicted, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 2
                                    CellWriter.WriteNumber(_currentRow.Pred.Residual, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 3
                                    CellWriter.WriteNumber(_currentRow.Pred.MeanLimits.SE, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 4
                                    CellWriter.WriteNumber(_currentRow.Pred.MeanLimits.Lower, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 5
                                    CellWriter.WriteNumber(_currentRow.Pred.MeanLimits.Upper, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 6
                                    CellWriter.WriteNumber(_currentRow.Pred.PredLimits.SE, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 7
                                    CellWriter.WriteNumber(_currentRow.Pred.PredLimits.Lower, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 8
                                    CellWriter.WriteNumber(_currentRow.Pred.PredLimits.Upper, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 9
                                    CellWriter.WriteNumber(_currentRow.Pred.StudentizedResid, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 10
                                    CellWriter.WriteNumber(_currentRow.Pred.HatDiag, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 11
                                    CellWriter.WriteNumber(_currentRow.Pred.CookD, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 12
                                    CellWriter.WriteNumber(_currentRow.Pred.DfFits, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 13
                                    CellWriter.WriteNumber(_currentRow.Pred.RStudent, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 14
                                    CellWriter.WriteNumber(_currentRow.Pred.CovRatio, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 15
                                    If _model.Rob.Active = 0 Then Exit Select
                                    CellWriter.WriteNumber(_currentRow.RobustWeight, _sheetRow, _model.S.SV(_rowIndex).FCol)
                                Case 16 'dfbetas all
                                    For _startIndex = _model.Mdl.NoInt To _model.Nax
                                        _labelCount = _model.i(_startIndex)
                                        CellWriter.WriteNumber(_currentRow.Pred.DfBetas(_labelCount), _sheetRow, _model.S.SV(_rowIndex).FCol + _startIndex - _model.Mdl.NoInt)
                                    Next
                                Case 19 'x matrix
                                    For _startIndex = 1 To _model.Nax
                                        _labelCount = _model.i(_startIndex)
                                        CellWriter.WriteNumber(_currentRow.Data.Xd(_labelCount), _sheetRow, _model.S.SV(_rowIndex).FCol + _startIndex - 1)
                                    Next
                            End Select
                        End If
                    Next
                End If

            Next

            If _model.S.NumSVC > 0 Then

                ' The inverse is prepared once, before either matrix block is written.
                If (_model.S.SV(17).Active = 1) Or (_model.S.SV(18).Active = 1) Then RowPredictor.PrepareInverseMatrix(_model)

                If _model.S.SV(17).Active = 1 Then
                    ' Dimension is Nax + |Intercept|. XXI(r, c) lands on sheet row c, column FCol
                    ' + r - 1.
                    For _rowIndex = 1 To _model.Nax + Math.Abs(_model.Mdl.Intercept)
                        For _labelCount = 1 To _model.Nax + Math.Abs(_model.Mdl.Intercept)
                            CellWriter.WriteNumber(_model.Mat.XXI(_rowIndex, _labelCount), _labelCount, _model.S.SV(17).FCol + _rowIndex - 1)
                        Next
                    Next
                End If

                If _model.S.SV(18).Active = 1 Then
                    For _rowIndex = 1 To _model.Nax + Math.Abs(_model.Mdl.Intercept)
                        For _labelCount = 1 To _model.Nax + Math.Abs(_model.Mdl.Intercept)
                            ' The covariance entry is XXI times Mse. A negative Mse writes the
                            ' missing marker instead.
                            If _model.Mse >= 0 Then
                                CellWriter.WriteNumber(_model.Mat.XXI(_rowIndex, _labelCount) * _model.Mse, _labelCount, _model.S.SV(18).FCol + _rowIndex - 1)
                            Else
                                CellWriter.WriteNumber(-1.7E+308, _labelCount, _model.S.SV(18).FCol + _rowIndex - 1)
                            End If
                        Next
                    Next

                End If
            End If
            ProgressReporter.DoEvents()

            ' This turns the sum into a mean percentage, so a sum of 0.5 over 10 rows gives 5.
            If _model.AAPErrorN > 0 Then
                _model.AAPError = _model.AAPError / _model.AAPErrorN * 100
            End If

            ' Lags 1 and up are divided by the lag-0 sum of squares to give autocorrelation
            ' ratios, while lag 0 keeps the raw sum. Nothing is divided when that sum is at most
            ' Epsilon.
            If _model.Mat.SerialCorr(0) > ReportSettings.Epsilon Then
                For _rowIndex = 1 To _pageNumber
                    If Not IsNothing(_model.Mat.SerialCorr(_rowIndex)) Then _model.Mat.SerialCorr(_rowIndex) = _model.Mat.SerialCorr(_rowIndex) / _model.Mat.SerialCorr(0)
                Next
            End If

            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(597571))
            ' Ntd is initialized before the moment computation fills it.
            NonparametricTests.Initialize(_model.Ntd)
            If _model.NumNoMissResid > 0 Then
                ' The trim keeps only the filled residuals. The moments are taken before the
                ' in-place sort, and both normality tests receive the sorted array.
                ReDim Preserve _model.A.Resid(_model.NumNoMissResid)
                HypothesisTests.ComputeRankMoments(_model.NumNoMissResid, _model.A.Resid, 0, _model.Ntd.MaxMoments, _model.Mat.SsResid, _model.Mat.MuResid, _panel)
                NonparametricTests.Release(_model.NumNoMissResid, _model.Mat.SsResid, _model.Mat.MuResid, _model.Ntd)
                ArraySorter.Sort(_model.NumNoMissResid, _model.A.Resid)
                Sampler.ComputeWilkProb(_model.NumNoMissResid, _model.A.Resid, _model.SWilk, _model.SWilkProb, _legendPosition)
                Sampler.AndersonDarling(_model.NumNoMissResid, _model.A.Resid, 2, _model.AndersonDarling, _model.ADProb, _legendPosition)
                ProgressReporter.DoEvents()

            End If
            ' PRESS R² stays at the missing marker unless PRESS is positive. Example: Press=30 and
            ' Sst=100 give 0.7, while Press=150 is clamped to 0.
            _model.PressR2 = -1.7E+308
            If _model.Press > 0 Then

                _model.PressR2 = 1 - (_model.Press / _model.Sst)
                If _model.PressR2 < 0 Then _model.PressR2 = 0

            End If
            ' Example: residuals 1, -1, 1 give differences squared 4+4=8 over a sum of squares of
            ' 3, so DW is about 2.67. A near-zero denominator leaves DW at the missing marker.
            If Math.Abs(_sumSquaredResiduals) > ReportSettings.Epsilon Then
                _model.DW.DW = _sumSquaredDifferences / _sumSquaredResiduals    'DW approx=Sum(res[t]-res[t-1])^2 / sum(res[t]^2)
            Else
                _model.DW.DW = -1.7E+308
            End If

        End Sub

    End Class
End Namespace
