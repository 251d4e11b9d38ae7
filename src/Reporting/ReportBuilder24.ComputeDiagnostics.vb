' Makes one pass over every used observation of a fitted regression and gets each row's prediction
' diagnostics. In that pass it accumulates PRESS, mean absolute percentage error, lagged residual
' products, Durbin-Watson sums and, optionally, per-row DFBETAS, and it writes selected per-row
' values to output cells. After the loop it can write the inverse cross-product matrix, normalizes
' the accumulators and runs normality tests on the non-missing residuals. All state lives in
' _modelResults and class fields, so Nax, Mdl, RowUsed and the output selector must be set before
' the call. The value -1.7E+308 marks a missing value throughout.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder24

#Region "STEPWISE"
    Private Sub ComputeDiagnostics()
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(852735))

        ' P is the parameter count: predictors plus one, less Mdl.NoInt. For example, Nax=3 and
        ' NoInt=0 give P=4; with N=100 that leaves 96 non-predictor degrees of freedom.
        _modelResults.P = _modelResults.Nax + 1.0 - _modelResults.Mdl.NoInt
        _modelResults.NonPredictors = _modelResults.N - _modelResults.P
        _modelResults.NonPredictorsMinusOne = _modelResults.N - _modelResults.P - 1
        ' _sectionWidth and _plotSpacing are reused as the denominator and numerator of the
        ' Durbin-Watson ratio computed at the end.
        _sectionWidth = 0
        _plotSpacing = 0
        If _modelResults.N > 0 Then
            ' The leverage and DFFITS cutoffs scale with P/N. For example, P=4 and N=100 give a
            ' hat cutoff of 0.08, a high-hat cutoff of 0.12 and a DFFITS cutoff of 0.4. When N is
            ' zero, each is set to 100 instead of dividing by zero.
            _hatCutoff = 2 * _modelResults.P / _modelResults.N
            _stepSize = 2.5
            _highHatCutoff = 3 * _modelResults.P / _modelResults.N
            _dffitsCutoff = 2 * System.Math.Sqrt(_modelResults.P / _modelResults.N)
        Else
            _hatCutoff = 100
            _stepSize = 100
            _highHatCutoff = 100
            _dffitsCutoff = 100
        End If
        _modelResults.Press = 0
        _modelResults.PressAbs = 0
        _modelResults.SumAbsResid = 0
        ' _betaLevel holds the previous qualifying row's residual for successive differences; the
        ' marker means no such row yet.
        _betaLevel = -1.7E+308
        ' Flag 1 stores every row's DFBETAS in _coefficientMatrix. Flag 2 is set only when both of
        ' the other two annotation options are nonzero.
        If _annotationItems(230).ParagraphValues(0) > 0 Then
            _modelResults.DfBetasFlag = 1
            ReDim _coefficientMatrix(_modelResults.Nobs, _modelResults.MaxCases)
        ElseIf (_annotationItems(260).ParagraphValues(0) <> 0) And (_annotationItems(241).ParagraphValues(0) <> 0) Then
            _modelResults.DfBetasFlag = 2
        Else
            _modelResults.DfBetasFlag = 0
        End If
        ' With no used rows, an error text is stored and the method returns before any per-row
        ' work.
        If _modelResults.Nobs > 0 Then
            ReDim _modelResults.A.Resid(_modelResults.Nobs)
        Else
            _modelResults.FormError = StringTable.GetString(897757)
            Exit Sub
        End If

        ' _residuals is a shift register of recent residuals at lags 0 to 24, and SerialCorr holds
        ' one running product sum per lag; both start cleared.
        _columnWidth = 24
        ReDim _residuals(_columnWidth)
        ReDim _modelResults.Mat.SerialCorr(_columnWidth)
        For _rowIndex = 0 To _columnWidth
            _residuals(_rowIndex) = -1.7E+308
            _modelResults.Mat.SerialCorr(_rowIndex) = 0
        Next _rowIndex

        ' The highest lag is capped at Nobs-5, so Nobs=20 gives lags up to 15 while the arrays
        ' stay sized for 24.
        If _columnWidth + 5 > _modelResults.Nobs Then
            _columnWidth = _modelResults.Nobs - 5
        End If

        _modelResults.NumNoMissResid = 0
        _modelResults.AAPError = 0
        _modelResults.AAPErrorN = 0
        For _alphaIndex = 1 To _modelResults.Nobs
            ' RowUsed maps the loop position to a data row, and ComputePrediction fills
            ' _currentObs with that row's fit and diagnostics.
            _cursorIndex = _modelResults.A.RowUsed(_alphaIndex)
            RegressionEngine2.ComputePrediction(_cursorIndex, _currentObs, _modelResults)

            ' Every 200 rows the method yields to the UI and logs the current row.
            If (_alphaIndex Mod 200 = 0) Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & Math.Abs(_cursorIndex))
            End If

            ' Shifting first makes _residuals(k) the residual from k rows back once the newest
            ' residual is placed at lag 0.
            For _rowIndex = _columnWidth To 1 Step -1
                _residuals(_rowIndex) = _residuals(_rowIndex - 1)
            Next _rowIndex
            _residuals(0) = _currentObs.Pred.Resid
            ' A marker YHat means the row has no prediction. Such a row is left out of every
            ' accumulator, and its DFBETAS entries are set to the marker.
            If _currentObs.YHat <> -1.7E+308 Then
                If _modelResults.DfBetasFlag = 1 Then
                    For LoopIndex = 0 To _modelResults.Nax
                        _rowIndex = _modelResults.i(LoopIndex)
                        ' The intercept, index 0, is stored in column NaxPlusOne, so each
                        ' predictor keeps its own column index.
                        If _rowIndex = 0 Then  'intercept
                            _coefficientMatrix(_alphaIndex, _modelResults.NaxPlusOne) = _currentObs.Pred.DfBetas(_rowIndex)
                        Else
                            _coefficientMatrix(_alphaIndex, _rowIndex) = _currentObs.Pred.DfBetas(_rowIndex)
                        End If
                    Next LoopIndex
                End If
                _modelResults.SumAbsResid += Math.Abs(_currentObs.Pred.Resid)
                ' The percentage error divides by the fitted value when it is above Epsilon,
                ' otherwise by the observed Y, otherwise it uses the raw residual. Every predicted
                ' row counts toward AAPErrorN.
                If Math.Abs(_currentObs.YHat) > ReportSettings.Epsilon Then
                    _modelResults.AAPError += Math.Abs(_currentObs.Pred.Resid / _currentObs.YHat)
                    _modelResults.AAPErrorN += 1
                ElseIf Math.Abs(_currentObs.Pred.Y) > 0 Then
                    _modelResults.AAPError += Math.Abs(_currentObs.Pred.Resid / _currentObs.Pred.Y)
                    _modelResults.AAPErrorN += 1
                Else
                    _modelResults.AAPError += Math.Abs(_currentObs.Pred.Resid)
                    _modelResults.AAPErrorN += 1
                End If
                For _rowIndex = 0 To _columnWidth
                    ' A lag-k product is added only once at least k+1 rows have been seen and
                    ' neither residual is the marker. Lag 0 therefore sums squared residuals.
                    If (_alphaIndex - _rowIndex > 0) AndAlso ((_residuals(0) <> -1.7E+308) And (_residuals(_rowIndex) <> -1.7E+308)) Then _modelResults.Mat.SerialCorr(_rowIndex) = _modelResults.Mat.SerialCorr(_rowIndex) + _residuals(0) * _residuals(_rowIndex)
                Next _rowIndex
                ' PRESS and the Durbin-Watson sums take only rows whose hat value lies strictly
                ' between Epsilon and 1. The numerator adds the squared differences between
                ' consecutive qualifying rows.
                If _currentObs.Pred.Hat > ReportSettings.Epsilon And _currentObs.Pred.Hat < 1 Then
                    _confidenceLevel = _currentObs.Pred.PressResid
                    _modelResults.PressAbs += Math.Abs(_currentObs.Pred.PressResid)
                    _modelResults.Press += _currentObs.Pred.PressResid ^ 2
                    _sectionWidth += _currentObs.Pred.Resid ^ 2
                    If _betaLevel <> -1.7E+308 Then _plotSpacing += (_currentObs.Pred.Resid - _betaLevel) ^ 2
                    _betaLevel = _currentObs.Pred.Resid
                End If
                ' Non-missing residuals are packed from index 1 upward into A.Resid for the
                ' normality tests.
                If _currentObs.Pred.Resid <> -1.7E+308 Then
                    _modelResults.NumNoMissResid = _modelResults.NumNoMissResid + 1
                    _modelResults.A.Resid(_modelResults.NumNoMissResid) = _currentObs.Pred.Resid
                End If
            ElseIf _modelResults.DfBetasFlag = 1 Then
                For LoopIndex = 0 To _modelResults.Nax
                    _rowIndex = _modelResults.i(LoopIndex)
                    If _rowIndex = 0 Then _rowIndex = _modelResults.NaxPlusOne
                    _coefficientMatrix(_alphaIndex, _rowIndex) = -1.7E+308
                Next LoopIndex
            End If

            ' Each active output slot writes one quantity, chosen by its slot number, to row
            ' _cursorIndex at column FCol. Slot 15 writes only when robust estimation is active.
            If _modelResults.S.NumSVC > 0 Then
                For _rowIndex = 1 To _modelResults.S.NumSV
                    If _modelResults.S.SV(_rowIndex).Active = 1 Then
                        Select Case _rowIndex
                            Case 1 : CellWriter.WriteNumber(_currentObs.Pred.Y, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 2 : CellWriter.WriteNumber(_currentObs.Pred.Resid, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 3 : CellWriter.WriteNumber(_currentObs.Pred.MeanLimits.SE, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 4 : CellWriter.WriteNumber(_currentObs.Pred.MeanLimits.Lower, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 5 : CellWriter.WriteNumber(_currentObs.Pred.MeanLimits.Upper, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 6 : CellWriter.WriteNumber(_currentObs.Pred.PredLimits.SE, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 7 : CellWriter.WriteNumber(_currentObs.Pred.PredLimits.Lower, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 8 : CellWriter.WriteNumber(_currentObs.Pred.PredLimits.Upper, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 9 : CellWriter.WriteNumber(_currentObs.Pred.DiffP, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 10 : CellWriter.WriteNumber(_currentObs.Pred.Hat, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 11 : CellWriter.WriteNumber(_currentObs.Pred.DiffB, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 12 : CellWriter.WriteNumber(_currentObs.Pred.DiffY, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 13 : CellWriter.WriteNumber(_currentObs.Pred.CooksD, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 14 : CellWriter.WriteNumber(_currentObs.Pred.CovRatio, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                            Case 15
                                If _modelResults.Rob.Active <> 0 Then
                                    CellWriter.WriteNumber(_currentObs.RobPredSE, _cursorIndex, _modelResults.S.SV(_rowIndex).FCol)
                                End If
                            Case 16
                                ' DFBETAS go into consecutive columns from FCol, and they include
                                ' the intercept term only when NoInt is 0.
                                For _firstIndex = _modelResults.Mdl.NoInt To _modelResults.Nax
                                    _labelDecimals = _modelResults.i(_firstIndex)
                                    CellWriter.WriteNumber(_currentObs.Pred.DfBetas(_labelDecimals), _cursorIndex, _modelResults.S.SV(_rowIndex).FCol + _firstIndex - _modelResults.Mdl.NoInt)
                                Next _firstIndex
                            Case 19
                                For _firstIndex = 1 To _modelResults.Nax
                                    _labelDecimals = _modelResults.i(_firstIndex)
                                    CellWriter.WriteNumber(_currentObs.Predictors.Xd(_labelDecimals), _cursorIndex, _modelResults.S.SV(_rowIndex).FCol + _firstIndex - 1)
                                Next _firstIndex
                        End Select
                    End If
                Next _rowIndex
            End If

        Next _alphaIndex


        ' Slots 17 and 18 write a square matrix whose side is Nax plus the absolute value of
        ' Intercept. PrepareInverseMatrix runs first if either slot is active.
        If (_modelResults.S.NumSVC > 0) Then
            If _modelResults.S.SV(17).Active = 1 Or _modelResults.S.SV(18).Active = 1 Then
                RowPredictor.PrepareInverseMatrix(_modelResults)
            End If

            If _modelResults.S.SV(17).Active = 1 Then
                For _rowIndex = 1 To _modelResults.Nax + System.Math.Abs(_modelResults.Mdl.Intercept)
                    For _labelDecimals = 1 To _modelResults.Nax + System.Math.Abs(_modelResults.Mdl.Intercept)
                        CellWriter.WriteNumber(_modelResults.Mat.XXI(_rowIndex, _labelDecimals), _labelDecimals, _modelResults.S.SV(17).FCol + _rowIndex - 1)
                    Next _labelDecimals
                Next _rowIndex
            End If

            If _modelResults.S.SV(18).Active = 1 Then 'XtXInverse*MSE 
                For _rowIndex = 1 To _modelResults.Nax + System.Math.Abs(_modelResults.Mdl.Intercept)
                    For _labelDecimals = 1 To _modelResults.Nax + System.Math.Abs(_modelResults.Mdl.Intercept)
                        Dim CCol As Double
                        ' When MSE is negative, the marker is written in place of the scaled
                        ' entry.
                        If _modelResults.Mse >= 0 Then
                            CCol = _modelResults.Mat.XXI(_rowIndex, _labelDecimals) * _modelResults.Mse
                            CellWriter.WriteNumber(CCol, _labelDecimals, _modelResults.S.SV(18).FCol + _rowIndex - 1)
                        Else
                            CCol = -1.7E+308
                            CellWriter.WriteNumber(CCol, _labelDecimals, _modelResults.S.SV(18).FCol + _rowIndex - 1)
                        End If
                    Next _labelDecimals
                Next _rowIndex
            End If
        End If

        ProgressReporter.DoEvents()

        ' The sum becomes a mean percentage: a sum of 2.5 over 50 rows gives 5.
        If _modelResults.AAPErrorN > 0 Then _modelResults.AAPError = (_modelResults.AAPError / _modelResults.AAPErrorN) * 100

        ' Each lag sum is divided by the lag-0 sum of squares to give autocorrelations. This is
        ' skipped when lag 0 is at or below Epsilon, and lag 0 itself stays as a raw sum.
        If _modelResults.Mat.SerialCorr(0) > ReportSettings.Epsilon Then
            For _rowIndex = 1 To _columnWidth
                If Not IsNothing(_modelResults.Mat.SerialCorr(_rowIndex)) Then
                    _modelResults.Mat.SerialCorr(_rowIndex) /= _modelResults.Mat.SerialCorr(0)
                End If
            Next _rowIndex
        End If


        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(597571))

        NonparametricTests.Initialize(_modelResults.Ntd)
        If _modelResults.NumNoMissResid > 0 Then
            ' The residual array is trimmed to the packed count. Moments are taken before the
            ' sort, and the sorted array then feeds the Shapiro-Wilk and Anderson-Darling tests.
            ReDim Preserve _modelResults.A.Resid(_modelResults.NumNoMissResid)
            HypothesisTests.ComputeRankMoments((_modelResults.NumNoMissResid), _modelResults.A.Resid, 0, _modelResults.Ntd.MaxMoments, _modelResults.Mat.SsResid, _modelResults.Mat.MuResid, _panelForm)
            NonparametricTests.Release((_modelResults.NumNoMissResid), _modelResults.Mat.SsResid, _modelResults.Mat.MuResid, _modelResults.Ntd)
            ArraySorter.Sort(_modelResults.NumNoMissResid, _modelResults.A.Resid)
            Sampler.ComputeWilkProb((_modelResults.NumNoMissResid), _modelResults.A.Resid, _modelResults.SWilk, _modelResults.SWilkProb, _normalityStatus)
            Sampler.AndersonDarling((_modelResults.NumNoMissResid), _modelResults.A.Resid, 2, _modelResults.AndersonDarling, _modelResults.ADProb, _normalityStatus)
            ProgressReporter.DoEvents()
        End If

        ' PRESS R² is 1 - PRESS/SST, clamped at 0, and stays the marker when PRESS is zero. For
        ' example, PRESS=30 and SST=120 give 0.75.
        _modelResults.PressR2 = -1.7E+308
        If _modelResults.Press > 0 Then
            _modelResults.PressR2 = 1 - _modelResults.Press / _modelResults.Sst
            If _modelResults.PressR2 < 0 Then _modelResults.PressR2 = 0
        End If
        ' The Durbin-Watson value is the sum of squared successive differences over the sum of
        ' squared residuals. It is the marker when the denominator is at or below Epsilon.
        If Math.Abs(_sectionWidth) > ReportSettings.Epsilon Then
            _modelResults.DW.DW = _plotSpacing / _sectionWidth
        Else
            _modelResults.DW.DW = -1.7E+308
        End If
    End Sub

#End Region

End Class
End Namespace
