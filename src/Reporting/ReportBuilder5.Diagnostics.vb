' Computes regression diagnostics for a report in one pass over the observations.
' RegressionEngine2.ComputePrediction fills _currentRow for each row, and the row is then added to
' running totals for PRESS, absolute residuals, average absolute percentage error, residual
' products by lag and the Durbin-Watson sums. The same pass can store DFBETAS values in _valueGrid
' and write chosen per-row statistics to output columns through CellWriter. After the loop, the
' inverse cross-product matrix can be written out and the totals are normalised. The non-missing
' residuals are then compacted, sorted and passed to the normality tests, with all state shared
' through _model and the class's private fields.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder5


    ''' <summary>
    ''' Values of -1.7E+308 mark missing data throughout, both in the values read from _currentRow
    ''' and in the values written out.
    ''' </summary>
    Private Sub ComputeDiagnostics()

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(852735))

        ' With NAX = 3 and Mdl.NoInt = 0, P is 4; with N = 20 that gives NP = 16 and NP1 = 15.
        _model.P = _model.NAX + 1 - _model.Mdl.NoInt
        _model.NP = _model.N - _model.P
        _model.NP1 = _model.N - _model.P - 1

        ' The Durbin-Watson sums are reset on every call because they accumulate across the
        ' observation loop.
        _dwDenominator = 0
        _dwNumerator = 0

        ' Cutoffs scale with P/N: for P = 4 and N = 20 the leverage cutoff is 0.6 and the DFFITS
        ' cutoff is 2*sqrt(0.2), about 0.894. A non-positive N sets them to 100 instead of
        ' dividing by it.
        If _model.N > 0 Then
            _rotation = 2 * _model.P / _model.N
            _gap = 2.5
            _leverageCutoff = 3 * _model.P / _model.N
            _dffitsCutoff = 2 * Math.Sqrt((1 * _model.P) / _model.N)
        Else
            _rotation = 100
            _gap = 100
            _leverageCutoff = 100
            _dffitsCutoff = 100
        End If

        _model.Press = 0
        _model.PressAbs = 0
        _model.SumAbsResid = 0

        ' Starting at the missing marker tells the Durbin-Watson step that no earlier qualifying
        ' residual exists yet.
        _previousResidual = -1.7E+308

        ' DfBetasFlag 1 stores per-row DFBETAS in _valueGrid, with one row per observation and
        ' columns up to MC; flags 2 and 0 leave the grid untouched in this method.
        If _dataRows(230).Values(0) > 0 Then

            _model.DfBetasFlag = 1

            ReDim _valueGrid(_model.Nobs, _model.MC)

        Else

            If _dataRows(260).Values(0) <> 0 And _dataRows(241).Values(0) <> 0 Then
                _model.DfBetasFlag = 2
            Else
                _model.DfBetasFlag = 0
            End If

        End If

        ' Resid is sized to the full observation count because each non-missing residual is
        ' appended at the next 1-based position; with no observations the method stops here with
        ' FormError set, and none of the later steps run.
        If _model.Nobs > 0 Then

            ReDim _model.A.Resid(_model.Nobs)

        Else

            _model.FormError = StringTable.GetString(897757)
            Exit Sub

        End If

        ' _elementValues is a shift register of recent residuals in which index k holds the
        ' residual k rows back, and SerialCorr(k) accumulates products at lag k.
        _repeatCount = 24

        ReDim _elementValues(_repeatCount)

        ReDim _model.Mat.SerialCorr(_repeatCount)

        For _rowIndex = 0 To _repeatCount

            _elementValues(_rowIndex) = -1.7E+308
            _model.Mat.SerialCorr(_rowIndex) = 0

        Next _rowIndex

        ' Lags are capped at five fewer than the observations, so 20 observations give 15 lags;
        ' the arrays keep their 25 slots, but only the capped range is filled and normalised.
        If _repeatCount + 5 > _model.Nobs Then _repeatCount = _model.Nobs - 5

        _model.NumNoMissResid = 0
        _model.AAPError = 0
        _model.AAPErrorN = 0

        For _alphaIndex = 1 To _model.Nobs

            _sectionCount2 = _model.A.RowUsed(_alphaIndex)

            ' ComputePrediction fills _currentRow for observation _sectionCount2, the data row
            ' mapped from the loop position, and every statistic below reads from it.
            RegressionEngine2.ComputePrediction(_sectionCount2, _currentRow, _model)

            ' Every 200 rows the UI gets a chance to update, and a progress note names the current
            ' row.
            If _alphaIndex Mod 200 = 0 Then

                ProgressReporter.DoEvents()

                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & Math.Abs(_sectionCount2))

            End If

            ' Shifting runs for every row, including rows with a missing actual, so lags count
            ' positions in observation order rather than only usable rows.
            For _rowIndex = _repeatCount To 1 Step -1

                _elementValues(_rowIndex) = _elementValues(_rowIndex - 1)

            Next _rowIndex

            _elementValues(0) = _currentRow.Diag.Residual

            ' Only rows with a known actual feed the totals; the ElseIf branch marks their DFBETAS
            ' grid cells as missing instead.
            If _currentRow.Actual <> -1.7E+308 Then

                If _model.DfBetasFlag = 1 Then

                    ' Coefficient index 0 is stored in column NAX1, and every other coefficient
                    ' uses the column index taken from _model.i.
                    For _rowIndex2 = 0 To _model.NAX

                        _rowIndex = _model.i(_rowIndex2)

                        If _rowIndex <> 0 Then

                            _valueGrid(_alphaIndex, _rowIndex) = _currentRow.Diag.DFBet(_rowIndex)

                        Else

                            _valueGrid(_alphaIndex, _model.NAX1) = _currentRow.Diag.DFBet(_rowIndex)

                        End If

                    Next _rowIndex2

                End If

                _model.SumAbsResid = _model.SumAbsResid + Math.Abs(_currentRow.Diag.Residual)

                ' Each row adds a relative error, so residual 2 with actual 50 adds 0.04. When the
                ' actual is near zero, the predicted value becomes the divisor, and when both are
                ' near zero the raw residual is added.
                If Math.Abs(_currentRow.Actual) > ReportSettings.Epsilon Then

                    _model.AAPError = _model.AAPError + Math.Abs(_currentRow.Diag.Residual / _currentRow.Actual)

                    _model.AAPErrorN = _model.AAPErrorN + 1

                ElseIf Math.Abs(_currentRow.Diag.Predicted) > ReportSettings.Epsilon Then

                    _model.AAPError = _model.AAPError + Math.Abs(_currentRow.Diag.Residual / _currentRow.Diag.Predicted)

                    _model.AAPErrorN = _model.AAPErrorN + 1

                Else

                    _model.AAPError = _model.AAPError + Math.Abs(_currentRow.Diag.Residual)

                    _model.AAPErrorN = _model.AAPErrorN + 1

                End If

                For _rowIndex = 0 To _repeatCount

                    ' Lag k counts only once k earlier rows exist, and a pair with a missing
                    ' residual at either end is skipped.
                    If _alphaIndex - _rowIndex > 0 Then

                        If Not _elementValues(0) = -1.7E+308 And Not _elementValues(_rowIndex) = -1.7E+308 Then

                            _model.Mat.SerialCorr(_rowIndex) = _model.Mat.SerialCorr(_rowIndex) + _elementValues(0) * _elementValues(_rowIndex)

                        End If

                    End If

                Next _rowIndex

                ' PRESS and the Durbin-Watson sums take only rows whose leverage lies strictly
                ' between epsilon and 1; outside that range the row contributes to neither.
                If _currentRow.Diag.Hat > ReportSettings.Epsilon And _currentRow.Diag.Hat < 1 Then

                    _intercept = _currentRow.Diag.PressResid

                    _model.PressAbs = _model.PressAbs + Math.Abs(_currentRow.Diag.PressResid)
                    _model.Press = _model.Press + _currentRow.Diag.PressResid ^ 2

                    _dwDenominator = _dwDenominator + _currentRow.Diag.Residual ^ 2

                    ' _previousResidual holds the previous qualifying residual; it starts at the missing
                    ' marker, so the first qualifying row adds to the denominator but not to the
                    ' differences.
                    If _previousResidual <> -1.7E+308 Then

                        _dwNumerator = _dwNumerator + (_currentRow.Diag.Residual - _previousResidual) ^ 2

                    End If

                    _previousResidual = _currentRow.Diag.Residual

                End If

                ' Non-missing residuals are packed densely from index 1 so the later tests see no
                ' gaps.
                If _currentRow.Diag.Residual <> -1.7E+308 Then

                    _model.NumNoMissResid = _model.NumNoMissResid + 1
                    _model.A.Resid(_model.NumNoMissResid) = _currentRow.Diag.Residual

                End If

            ElseIf _model.DfBetasFlag = 1 Then

                For _rowIndex2 = 0 To _model.NAX

                    _rowIndex = _model.i(_rowIndex2)
                    If _rowIndex = 0 Then _rowIndex = _model.NAX1

                    _valueGrid(_alphaIndex, _rowIndex) = -1.7E+308

                Next _rowIndex2

            End If

            ' Each active SV entry writes one statistic for this row at data row _sectionCount2
            ' and column FCol, and the case number fixes which statistic.
            If _model.S.NumSVC > 0 Then

                For _rowIndex = 1 To _model.S.NumSV

                    If _model.S.SV(_rowIndex).Active = 1 Then

                        Select Case _rowIndex

                            Case 1

                                CellWriter.WriteNumber(_currentRow.Diag.Predicted, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 2

                                CellWriter.WriteNumber(_currentRow.Diag.Residual, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 3

                                CellWriter.WriteNumber(_currentRow.Diag.MeanCI.SE, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 4

                                CellWriter.WriteNumber(_currentRow.Diag.MeanCI.Lower, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 5

                                CellWriter.WriteNumber(_currentRow.Diag.MeanCI.Upper, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 6

                                CellWriter.WriteNumber(_currentRow.Diag.PredCI.SE, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 7

                                CellWriter.WriteNumber(_currentRow.Diag.PredCI.Lower, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 8

                                CellWriter.WriteNumber(_currentRow.Diag.PredCI.Upper, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 9

                                CellWriter.WriteNumber(_currentRow.Diag.StudentResid, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 10

                                CellWriter.WriteNumber(_currentRow.Diag.Hat, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 11

                                CellWriter.WriteNumber(_currentRow.Diag.RStudent, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 12

                                CellWriter.WriteNumber(_currentRow.Diag.CovRatio, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 13

                                CellWriter.WriteNumber(_currentRow.Diag.DFFits, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 14

                                CellWriter.WriteNumber(_currentRow.Diag.CookD, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                            Case 15


                                ' Robust weights are written only when robust fitting is on;
                                ' otherwise the column is left as it was.
                                If _model.Rob.Active <> 0 Then

                                    CellWriter.WriteNumber(_currentRow.RobustWeight, _sectionCount2, _model.S.SV(_rowIndex).FCol)

                                End If

                            Case 16

                                ' Starting at Mdl.NoInt makes the column offset xIndex - NoInt
                                ' begin at zero, so the DFBETAS values fill consecutive columns
                                ' from FCol.
                                For _xIndex = _model.Mdl.NoInt To _model.NAX

                                    _markerSize = _model.i(_xIndex)

                                    CellWriter.WriteNumber(_currentRow.Diag.DFBet(_markerSize), _sectionCount2, _model.S.SV(_rowIndex).FCol + _xIndex - _model.Mdl.NoInt)

                                Next _xIndex

                            Case 19

                                ' Predictor values go to consecutive columns FCol through FCol +
                                ' NAX - 1, in _model.i order.
                                For _xIndex = 1 To _model.NAX
                                    _markerSize = _model.i(_xIndex)
                                    CellWriter.WriteNumber(_currentRow.Observation.Xd(_markerSize), _sectionCount2, _model.S.SV(_rowIndex).FCol + _xIndex - 1)

                                Next _xIndex

                        End Select

                    End If

                Next _rowIndex

            End If

        Next _alphaIndex

        If _model.S.NumSVC > 0 Then

            ' PrepareInverseMatrix runs once, before either matrix is written, and only if SV 17
            ' or SV 18 needs XXI.
            If _model.S.SV(17).Active = 1 Or _model.S.SV(18).Active = 1 Then RowPredictor.PrepareInverseMatrix(_model)
            If _model.S.SV(17).Active = 1 Then

                For _rowIndex = 1 To _model.NAX + Math.Abs(_model.Mdl.Intercept)

                    For _markerSize = 1 To _model.NAX + Math.Abs(_model.Mdl.Intercept)

                        ' The matrix has NAX + |Intercept| rows and columns; entry (r, c) is
                        ' written at output row c and column FCol + r - 1.
                        CellWriter.WriteNumber(_model.Mat.XXI(_rowIndex, _markerSize), _markerSize, _model.S.SV(17).FCol + _rowIndex - 1)

                    Next _markerSize

                Next _rowIndex

            End If

            If _model.S.SV(18).Active = 1 Then

                For _rowIndex = 1 To _model.NAX + Math.Abs(_model.Mdl.Intercept)

                    For _markerSize = 1 To _model.NAX + Math.Abs(_model.Mdl.Intercept)

                        ' The second matrix scales XXI by MSE, and a negative MSE writes the
                        ' missing marker to every cell.
                        If _model.MSE >= 0 Then

                            CellWriter.WriteNumber((_model.Mat.XXI(_rowIndex, _markerSize)) * _model.MSE, _markerSize, _model.S.SV(18).FCol + _rowIndex - 1)

                        Else

                            CellWriter.WriteNumber(-1.7E+308, _markerSize, _model.S.SV(18).FCol + _rowIndex - 1)

                        End If

                    Next _markerSize

                Next _rowIndex

            End If

        End If

        ProgressReporter.DoEvents()

        If _model.AAPErrorN > 0 Then

            ' Converts the summed ratios to a mean percentage, so a sum of 0.12 over 3 rows gives
            ' 4.
            _model.AAPError = _model.AAPError / _model.AAPErrorN * 100

        End If

        ' Lag 0 holds the sum of squared residuals, so dividing each lag by it gives
        ' autocorrelations; if that sum is near zero, the raw sums are kept.
        If _model.Mat.SerialCorr(0) > ReportSettings.Epsilon Then

            For _rowIndex = 1 To _repeatCount

                If IsNothing(_model.Mat.SerialCorr(_rowIndex)) = False Then

                    _model.Mat.SerialCorr(_rowIndex) = _model.Mat.SerialCorr(_rowIndex) / _model.Mat.SerialCorr(0)

                End If

            Next _rowIndex

        End If


        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(597571))

        NonparametricTests.Initialize(_model.Ntd)

        If _model.NumNoMissResid > 0 Then

            ' Trimming to the count of non-missing residuals makes the array length match the
            ' count passed to the rank and normality routines.
            ReDim Preserve _model.A.Resid(_model.NumNoMissResid)

            HypothesisTests.ComputeRankMoments(CDbl(_model.NumNoMissResid), _model.A.Resid, 0, _model.Ntd.MaxMoments, _model.Mat.SsResid, _model.Mat.MuResid, _panelForm)

            NonparametricTests.Release(CDbl(_model.NumNoMissResid), _model.Mat.SsResid, _model.Mat.MuResid, _model.Ntd)

            ' Sorting happens in place after the moments are computed, so the Shapiro-Wilk and
            ' Anderson-Darling calls receive ordered residuals.
            ArraySorter.SortValues(_model.NumNoMissResid, _model.A.Resid)

            Sampler.ComputeWilkProb((_model.NumNoMissResid), _model.A.Resid, _model.SWilk, _model.SWilkProb, _gridRows)

            Sampler.AndersonDarling((_model.NumNoMissResid), _model.A.Resid, 2, _model.AD, _model.ADProb, _gridRows)

            ProgressReporter.DoEvents()

        End If

        ' PRESS R-squared stays missing unless PRESS is positive. PRESS 30 with SST 120 gives
        ' 0.75, and values below zero are clamped to 0.
        _model.PressR2 = -1.7E+308

        If _model.Press > 0 Then

            _model.PressR2 = 1 - _model.Press / _model.SST

            If _model.PressR2 < 0 Then _model.PressR2 = 0

        End If

        ' With qualifying residuals 1, -1 and 2, the numerator is 4 + 9 = 13 and the denominator
        ' is 1 + 1 + 4 = 6, so DW is about 2.17; a near-zero denominator leaves DW missing.
        If Math.Abs(_dwDenominator) > ReportSettings.Epsilon Then

            _model.DW.DW = _dwNumerator / _dwDenominator

        Else

            _model.DW.DW = -1.7E+308

        End If


    End Sub

End Class
End Namespace
