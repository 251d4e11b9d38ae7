' Runs the regression diagnostics pass over every used row. For each row,
' RegressionEngine2.ComputePrediction fills _currentRecord. The loop then accumulates PRESS,
' absolute and percent errors, lagged residual products and successive residual differences, and
' writes the chosen per-row statistics through CellWriter. Afterwards it writes the inverse
' cross-product matrices if they are requested, turns the sums into averages, ratios and
' autocorrelations, and runs normality tests on the sorted non-missing residuals. P and the
' cutoffs must be set, and A.Resid sized from Nobs, before the loop fills them; -1.7E+308 marks a
' missing value throughout.
Option Strict Off
Option Explicit On

Imports System.Math

Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder11

        Private Sub RunDiagnostics()

            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(852735))

            ' P counts NAX plus one, less NoInt: with NAX 3, NoInt 0 gives P 4 and NoInt 1 gives P
            ' 3; NP and NP1 are the residual degrees of freedom derived from it.
            _regressionResult.P = _regressionResult.NAX + 1.0 - _regressionResult.Mdl.NoInt
            _regressionResult.NP = _regressionResult.N - _regressionResult.P
            _regressionResult.NP1 = _regressionResult.N - _regressionResult.P - 1

            _residualSquareSum = 0
            _residualDifferenceSquareSum = 0

            If _regressionResult.N > 0 Then
                ' With P 4 and N 100 these give a leverage cutoff of 0.08, a high-leverage cutoff
                ' of 0.12 and a DFFITS cutoff of 2*Sqrt(0.04) = 0.4.
                _leverageCutoff = 2 * _regressionResult.P / _regressionResult.N
                _residualCutoff = 2.5
                _highLeverageCutoff = 3 * _regressionResult.P / _regressionResult.N
                _dfFitsCutoff = 2 * Sqrt(1 * _regressionResult.P / _regressionResult.N)
            Else
                ' N of zero would divide by zero above, so every cutoff is set to the fixed value
                ' 100 instead.
                _leverageCutoff = 100
                _residualCutoff = 100
                _highLeverageCutoff = 100
                _dfFitsCutoff = 100
            End If

            _regressionResult.Press = 0
            _regressionResult.PressAbs = 0
            _regressionResult.SumAbsResid = 0
            ' Starting at the missing marker means the first qualifying row adds no
            ' successive-difference term.
            _previousResidual = -1.7E+308

            ' Flag 1 allocates a Nobs by MC matrix to hold each row's DfBetas; flag 2 allocates
            ' nothing here.
            If _gridCells(230).Values(0) > 0 Then
                _regressionResult.DfBetasFlag = 1
                ReDim _dataMatrix(_regressionResult.Nobs, _regressionResult.MC)
            ElseIf _gridCells(260).Values(0) <> 0 And _gridCells(241).Values(0) <> 0 Then
                _regressionResult.DfBetasFlag = 2
            Else
                _regressionResult.DfBetasFlag = 0
            End If

            ' With no observations the method stores an error message and returns before any
            ' accumulation, so the zeroed sums above remain as they are.
            If _regressionResult.Nobs > 0 Then
                ReDim _regressionResult.A.Resid(_regressionResult.Nobs)
            Else
                _regressionResult.FormError = StringTable.GetString(897757)
                Exit Sub
            End If

            ' Up to 24 residual lags are tracked; _valueSeries is a shift buffer of the most
            ' recent 25 residuals, newest at index 0, and every slot starts as missing.
            _selectedColumn = 24
            ReDim _valueSeries(_selectedColumn)
            ReDim _regressionResult.Mat.SerialCorr(_selectedColumn)

            For _rowIndex = 0 To _selectedColumn
                _valueSeries(_rowIndex) = -1.7E+308
                _regressionResult.Mat.SerialCorr(_rowIndex) = 0
            Next _rowIndex

            ' The lag count is capped at Nobs - 5, so 20 observations allow 15 lags; below 5
            ' observations it goes negative and the lag loops do not run.
            If _selectedColumn + 5 > _regressionResult.Nobs Then _selectedColumn = _regressionResult.Nobs - 5

            _regressionResult.NumNoMissResid = 0
            _regressionResult.AAPError = 0
            _regressionResult.AAPErrorN = 0

            ' RowUsed maps the loop position to the sheet row, and that row is used both for the
            ' prediction and for every cell written below.
            For _columnIndex2 = 1 To _regressionResult.Nobs
                _columnOffset = _regressionResult.A.RowUsed(_columnIndex2)

                RegressionEngine2.ComputePrediction(_columnOffset, _currentRecord, _regressionResult)

                ' Every 200 rows the UI is allowed to process events and a progress note with the
                ' current row is appended.
                If _columnIndex2 Mod 200 = 0 Then
                    Call ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & Abs(_columnOffset))
                End If

                ' Shifts the buffer one place toward older lags, dropping the oldest; this runs
                ' for every row, so a missing residual still occupies a lag slot.
                _rowIndex = _selectedColumn
                While _rowIndex >= 1
                    _valueSeries(_rowIndex) = _valueSeries(_rowIndex - 1)
                    _rowIndex -= 1
                End While

                _valueSeries(0) = _currentRecord.Pred.Resid

                ' Only rows with an actual Y value feed the accumulators and the residual list;
                ' the other rows get missing DfBetas when flag 1 is set.
                If _currentRecord.ActualY <> -1.7E+308 Then
                    ' If DF Betas are needed and there are filters....
                    If _regressionResult.DfBetasFlag = 1 Then
                        ' Each DfBeta goes to the matrix column given by its coefficient index
                        ' from i(); an index of 0 is stored in column NAX1 instead.
                        For _rowIndex2 = 0 To _regressionResult.NAX
                            _rowIndex = _regressionResult.i(_rowIndex2)
                            If _rowIndex <> 0 Then
                                _dataMatrix(_columnIndex2, _rowIndex) = _currentRecord.Pred.DfBetas(_rowIndex)
                            Else
                                _dataMatrix(_columnIndex2, _regressionResult.NAX1) = _currentRecord.Pred.DfBetas(_rowIndex)
                            End If
                        Next _rowIndex2
                    End If

                    _regressionResult.SumAbsResid = _regressionResult.SumAbsResid + Abs(_currentRecord.Pred.Resid)
                    ' The percent error uses actual Y as its denominator when that is non-zero,
                    ' otherwise the prediction, otherwise the bare residual; residual 2 with
                    ' actual 40 adds 0.05, and with actual 0 and prediction 8 it adds 0.25.
                    If Abs(_currentRecord.ActualY) > ReportSettings.Epsilon Then
                        _regressionResult.AAPError = _regressionResult.AAPError + Abs(_currentRecord.Pred.Resid / _currentRecord.ActualY)
                        _regressionResult.AAPErrorN = _regressionResult.AAPErrorN + 1
                    ElseIf Abs(_currentRecord.Pred.Predicted) > ReportSettings.Epsilon Then
                        _regressionResult.AAPError = _regressionResult.AAPError + Abs(_currentRecord.Pred.Resid / _currentRecord.Pred.Predicted)
                        _regressionResult.AAPErrorN = _regressionResult.AAPErrorN + 1
                    Else
                        _regressionResult.AAPError = _regressionResult.AAPError + Abs(_currentRecord.Pred.Resid)
                        _regressionResult.AAPErrorN = _regressionResult.AAPErrorN + 1
                    End If

                    ' Lag k adds resid(t) * resid(t-k) only when row t-k exists and both values
                    ' are present; lag 0 builds the sum of squares that later divides every other
                    ' lag.
                    For _rowIndex = 0 To _selectedColumn
                        If _columnIndex2 - _rowIndex > 0 Then
                            If Not (_valueSeries(0) = -1.7E+308) And Not (_valueSeries(_rowIndex) = -1.7E+308) Then
                                _regressionResult.Mat.SerialCorr(_rowIndex) = _regressionResult.Mat.SerialCorr(_rowIndex) + _valueSeries(0) * _valueSeries(_rowIndex)
                            End If
                        End If
                    Next _rowIndex

                    ' PRESS, the residual sum of squares and the successive differences only count
                    ' rows whose leverage is above Epsilon and below 1, so the previous residual
                    ' is the last such row, not simply the prior row.
                    If _currentRecord.Pred.Leverage > ReportSettings.Epsilon And _currentRecord.Pred.Leverage < 1 Then
                        _pressResidual = _currentRecord.Pred.PressResid
                        _regressionResult.PressAbs = _regressionResult.PressAbs + Abs(_currentRecord.Pred.PressResid)
                        _regressionResult.Press = _regressionResult.Press + Math.Pow(_currentRecord.Pred.PressResid, 2)
                        _residualSquareSum = _residualSquareSum + Math.Pow(_currentRecord.Pred.Resid, 2)

                        If _previousResidual <> -1.7E+308 Then
                            _residualDifferenceSquareSum = _residualDifferenceSquareSum + Math.Pow(_currentRecord.Pred.Resid - _previousResidual, 2)
                        End If

                        _previousResidual = _currentRecord.Pred.Resid

                    End If

                    ' Non-missing residuals are packed from index 1 upward, so NumNoMissResid is
                    ' both their count and the last index used.
                    If _currentRecord.Pred.Resid <> -1.7E+308 Then
                        _regressionResult.NumNoMissResid = _regressionResult.NumNoMissResid + 1
                        _regressionResult.A.Resid(_regressionResult.NumNoMissResid) = _currentRecord.Pred.Resid
                    End If
                ElseIf _regressionResult.DfBetasFlag = 1 Then
                    ' if DF Betas are needed and there are filters but a missing value is encountered
                    ' then set the DfBetas value to MISSCODE
                    For _rowIndex2 = 0 To _regressionResult.NAX
                        _rowIndex = _regressionResult.i(_rowIndex2)
                        If _rowIndex <> 0 Then
                            _dataMatrix(_columnIndex2, _rowIndex) = -1.7E+308
                        Else
                            _dataMatrix(_columnIndex2, _regressionResult.NAX1) = -1.7E+308
                        End If
                    Next _rowIndex2
                End If

                ' Each active SV entry writes one statistic into its own column, FCol, on the
                ' row's sheet row; entry 15 writes only when the robust fit is active, and entries
                ' 16 and 19 spread one value per coefficient across consecutive columns.
                If _regressionResult.S.NumSVC > 0 Then
                    For _rowIndex = 1 To _regressionResult.S.NumSV
                        If _regressionResult.S.SV(_rowIndex).Active = 1 Then
                            Select Case _rowIndex
                                Case 1
                                    CellWriter.WriteNumber(_currentRecord.Pred.Predicted, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 2
                                    CellWriter.WriteNumber(_currentRecord.Pred.Resid, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 3
                                    CellWriter.WriteNumber(_currentRecord.Pred.MeanLimits.SE, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 4
                                    CellWriter.WriteNumber(_currentRecord.Pred.MeanLimits.Lower, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 5
                                    CellWriter.WriteNumber(_currentRecord.Pred.MeanLimits.Upper, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 6
                                    CellWriter.WriteNumber(_currentRecord.Pred.PredLimits.SE, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 7
                                    CellWriter.WriteNumber(_currentRecord.Pred.PredLimits.Lower, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 8
                                    CellWriter.WriteNumber(_currentRecord.Pred.PredLimits.Upper, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 9
                                    CellWriter.WriteNumber(_currentRecord.Pred.RStudent, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 10
                                    CellWriter.WriteNumber(_currentRecord.Pred.Leverage, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 11
                                    CellWriter.WriteNumber(_currentRecord.Pred.CooksD, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 12
                                    CellWriter.WriteNumber(_currentRecord.Pred.Dffits, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 13
                                    CellWriter.WriteNumber(_currentRecord.Pred.CovRatio, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 14
                                    CellWriter.WriteNumber(_currentRecord.Pred.TolXi, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 15
                                    If _regressionResult.Rob.Active <> 0 Then CellWriter.WriteNumber(_currentRecord.RobustWeight, _columnOffset, _regressionResult.S.SV(_rowIndex).FCol)
                                Case 16
                                    ' Columns are offset by the loop index minus NoInt, so the
                                    ' first DfBeta written always lands at FCol.
                                    For _columnIndex = _regressionResult.Mdl.NoInt To _regressionResult.NAX
                                        _coefficientIndex = _regressionResult.i(_columnIndex)
                                        CellWriter.WriteNumber(_currentRecord.Pred.DfBetas(_coefficientIndex), _columnOffset, _regressionResult.S.SV(_rowIndex).FCol + _columnIndex - _regressionResult.Mdl.NoInt)
                                    Next _columnIndex
                                Case 19
                                    For _columnIndex = 1 To _regressionResult.NAX
                                        _coefficientIndex = _regressionResult.i(_columnIndex)
                                        CellWriter.WriteNumber(_currentRecord.Observations.Xd(_coefficientIndex), _columnOffset, _regressionResult.S.SV(_rowIndex).FCol + _columnIndex - 1)
                                    Next _columnIndex

                            End Select
                        End If
                    Next _rowIndex
                End If

            Next _columnIndex2

            If _regressionResult.S.NumSVC > 0 Then
                ' The inverse matrix is prepared once if either matrix output is wanted; its size
                ' is NAX plus the absolute value of Intercept.
                If _regressionResult.S.SV(17).Active = 1 Or _regressionResult.S.SV(18).Active = 1 Then RowPredictor.PrepareInverseMatrix(_regressionResult)
                If _regressionResult.S.SV(17).Active = 1 Then
                    For _rowIndex = 1 To _regressionResult.NAX + Abs(_regressionResult.Mdl.Intercept)
                        For _coefficientIndex = 1 To _regressionResult.NAX + Abs(_regressionResult.Mdl.Intercept)
                            ' The coefficient index selects the sheet row and the row index
                            ' selects the column offset from FCol.
                            CellWriter.WriteNumber(_regressionResult.Mat.XXI(_rowIndex, _coefficientIndex), _coefficientIndex, _regressionResult.S.SV(17).FCol + _rowIndex - 1)
                        Next _coefficientIndex
                    Next _rowIndex
                End If
                If _regressionResult.S.SV(18).Active = 1 Then
                    For _rowIndex = 1 To _regressionResult.NAX + Abs(_regressionResult.Mdl.Intercept)
                        For _coefficientIndex = 1 To _regressionResult.NAX + Abs(_regressionResult.Mdl.Intercept)
                            ' The scaled matrix is XXI times MSE; a negative MSE writes the
                            ' missing marker into every cell instead.
                            If _regressionResult.MSE >= 0 Then
                                CellWriter.WriteNumber(_regressionResult.Mat.XXI(_rowIndex, _coefficientIndex) * _regressionResult.MSE, _coefficientIndex, _regressionResult.S.SV(18).FCol + _rowIndex - 1)
                            Else
                                CellWriter.WriteNumber(-1.7E+308, _coefficientIndex, _regressionResult.S.SV(18).FCol + _rowIndex - 1)
                            End If
                        Next _coefficientIndex
                    Next _rowIndex
                End If
            End If

            Call ProgressReporter.DoEvents()

            ' The mean is turned into a percentage: error sums of 5 over 100 rows give 5.
            If _regressionResult.AAPErrorN > 0 Then _regressionResult.AAPError = (_regressionResult.AAPError / _regressionResult.AAPErrorN) * 100

            ' Each lag sum is divided by the lag-0 sum to give an autocorrelation; if the lag-0
            ' sum is not above Epsilon, the raw sums are left as they are.
            If _regressionResult.Mat.SerialCorr(0) > ReportSettings.Epsilon Then
                For _rowIndex = 1 To _selectedColumn
                    If IsNothing(_regressionResult.Mat.SerialCorr(_rowIndex)) = False Then _regressionResult.Mat.SerialCorr(_rowIndex) = _regressionResult.Mat.SerialCorr(_rowIndex) / _regressionResult.Mat.SerialCorr(0)
                Next _rowIndex
            End If

            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(597571))
            ' The nonparametric state in Ntd is initialised before the rank moments are computed
            ' and released into it.
            Call NonparametricTests.Initialize(_regressionResult.Ntd)

            If _regressionResult.NumNoMissResid > 0 Then
                ' Trims the residual array to the packed count so the moments, the sort and the
                ' tests see only real residuals.
                ReDim Preserve _regressionResult.A.Resid(_regressionResult.NumNoMissResid)
                Call HypothesisTests.ComputeRankMoments(CDbl(_regressionResult.NumNoMissResid), _regressionResult.A.Resid, 0, _regressionResult.Ntd.MaxMoments, _regressionResult.Mat.SsResid, _regressionResult.Mat.MuResid, _panel)
                Call NonparametricTests.Release(CDbl(_regressionResult.NumNoMissResid), _regressionResult.Mat.SsResid, _regressionResult.Mat.MuResid, _regressionResult.Ntd)
                ' The residuals are sorted in ascending order before the Shapiro-Wilk and
                ' Anderson-Darling calls, which receive the sorted array.
                Call ArraySorter.SortAscend(_regressionResult.NumNoMissResid, _regressionResult.A.Resid)

                'Shapiro-Wilke test for nonnormality
                Call Sampler.ComputeWilkProb((_regressionResult.NumNoMissResid), _regressionResult.A.Resid, _regressionResult.SWilk, _regressionResult.SWilkProb, _bottomMargin)

                'Anderson-Darling test for nonnormality
                Call Sampler.AndersonDarling((_regressionResult.NumNoMissResid), _regressionResult.A.Resid, 2, _regressionResult.AD, _regressionResult.ADProb, _bottomMargin)
                Call ProgressReporter.DoEvents()

            End If

            'This is Predicted Residual Error or Press
            _regressionResult.PressR2 = -1.7E+308
            ' PRESS R-squared is 1 - PRESS/SST clamped at 0, so PRESS 30 with SST 120 gives 0.75;
            ' with PRESS 0 it stays missing.
            If _regressionResult.Press > 0 Then
                _regressionResult.PressR2 = 1 - _regressionResult.Press / _regressionResult.SST
                If _regressionResult.PressR2 < 0 Then _regressionResult.PressR2 = 0
            End If

            ' The ratio of summed squared successive differences to summed squared residuals gives
            ' the Durbin-Watson value: 150 over 100 gives 1.5; a near-zero denominator leaves it
            ' missing.
            If Abs(_residualSquareSum) > ReportSettings.Epsilon Then
                _regressionResult.DW.DW = _residualDifferenceSquareSum / _residualSquareSum 'Tabachnick & Fidell Equation 4.25 p. 73
            Else
                _regressionResult.DW.DW = -1.7E+308
            End If

        End Sub

    End Class
End Namespace
