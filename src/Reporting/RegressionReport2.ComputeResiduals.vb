' Runs the residual stage of a regression report. For each observation it gets a prediction from
' RowPredictor, then accumulates an average absolute percentage error and squared residuals, and
' collects the non-missing residuals in A.Resid. Selected per-row values and matrix outputs are
' written to cells through CellWriter. It then computes serial correlations for lags up to 24 and
' Durbin-Watson ratios from the two residual series held in _analysis.CO (Resid0 and Resid1), and
' finally trims and sorts the collected residuals. The value -1.7E+308 serves throughout as the
' marker for a missing value, and every test and blank in the method uses it.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport2
    Private Sub ComputeResiduals()
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _messageTexts(141))
        ' P counts the parameters: NAX predictors plus one, minus NoInt. For example, NAX=3 with
        ' NoInt=0 gives P=4, and with N=20 the next two lines give NP=16 and NP1=15.
        _analysis.P = _analysis.NAX + 1.0 - _analysis.Mdl.NoInt
        _analysis.NP = _analysis.N - _analysis.P
        _analysis.NP1 = _analysis.N - _analysis.P - 1
        _sumSquaredResiduals = 0
        _sumSquaredDiffs = 0
        _analysis.Press = 0.0
        ' Starting the previous-residual tracker at the missing marker means the first valid
        ' residual adds no squared difference.
        _previousYValue = -1.7E+308
        ' Flag 1 allocates a matrix with rows 0..Nobs and columns 0..MC, and the row loop blanks
        ' the entries of unusable rows. Flag 2 is chosen only when both of the other two options
        ' are nonzero; otherwise the flag is 0.
        If _optionItems(230).Values(0) > 0 Then
            _analysis.DfBetasFlag = 1
            ReDim _dfBetasMatrix(_analysis.Nobs, _analysis.MC)
        Else
            If _optionItems(260).Values(0) <> 0 And _optionItems(241).Values(0) <> 0 Then
                _analysis.DfBetasFlag = 2
            Else
                _analysis.DfBetasFlag = 0
            End If
        End If '_optionItems(230).ResultOptions(0) > 0
        ' With no observations, the method records a form error and returns before the row loop,
        ' leaving every accumulator at zero.
        If _analysis.Nobs > 0 Then
            ReDim _analysis.A.Resid(_analysis.Nobs)
        Else
            _analysis.FormError = StringTable.GetString(897757)
            Return
        End If 'If _analysis.Nobs > 0
        _analysis.AAPError = 0 : _analysis.AAPErrorN = 0 : _analysis.NumNoMissResid = 0
        ' _rowUsedValue is both the key passed to the predictor and the row argument used for cell
        ' output, so per-row results are written at that row.
        For _rowIndex = 1 To _analysis.Nobs  'Predict and compute residuals
            _rowUsedValue = _analysis.A.RowUsed(_rowIndex)
            RowPredictor.ComputePrediction(_rowUsedValue, _currentRow, _analysis)
            ' Every 200 rows the UI is pumped and a progress note is appended, which keeps long
            ' runs responsive without flooding the notes box.
            If _rowIndex Mod 200 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) + CStr(Math.Abs(_rowUsedValue)))
            End If '_rowIndex Mod 200 = 0
            ' Rows with a missing actual or a missing residual are left out of every accumulator.
            ' When DfBetasFlag is 1, their DFBETAS entries are set to the missing marker for each
            ' column index listed in _analysis.i.
            If _currentRow.Actual <> -1.7E+308 And _currentRow.Pred.Residual <> -1.7E+308 Then
                ' The percentage-error divisor falls back in turn: the actual value when it is not
                ' near zero, else the prediction, else no divisor and the raw residual is used.
                ' For example, an actual of 50 with a residual of 5 adds 0.1, which the scaling
                ' after the loop turns into 10 if it is the only row.
                If Math.Abs(_currentRow.Actual) > ReportSettings.Epsilon Then
                    _analysis.AAPError = _analysis.AAPError + Math.Abs(_currentRow.Pred.Residual / _currentRow.Actual)
                    _analysis.AAPErrorN = _analysis.AAPErrorN + 1
                ElseIf Math.Abs(_currentRow.Pred.Predicted) > ReportSettings.Epsilon Then
                    _analysis.AAPError = _analysis.AAPError + Math.Abs(_currentRow.Pred.Residual / _currentRow.Pred.Predicted)
                    _analysis.AAPErrorN = _analysis.AAPErrorN + 1
                Else
                    _analysis.AAPError = _analysis.AAPError + Math.Abs(_currentRow.Pred.Residual)
                    _analysis.AAPErrorN = _analysis.AAPErrorN + 1
                End If 'If Math.Abs(_currentRow.Actual) > ReportSettings.Epsilon
                If _currentRow.Pred.Residual <> -1.7E+308 Then
                    ' Residuals are packed from index 1 upward in A.Resid, so NumNoMissResid
                    ' always equals the index of the last one stored.
                    _sumSquaredResiduals = _sumSquaredResiduals + (_currentRow.Pred.Residual ^ 2)
                    If _previousYValue <> -1.7E+308 Then
                        _sumSquaredDiffs = _sumSquaredDiffs + (_currentRow.Pred.Residual - _previousYValue) ^ 2
                    End If '_previousYValue <> -1.7E+308
                    _previousYValue = _currentRow.Pred.Residual  'Used for the Durbin-Watson computations
                    _analysis.NumNoMissResid = _analysis.NumNoMissResid + 1
                    _analysis.A.Resid(_analysis.NumNoMissResid) = _currentRow.Pred.Residual
                End If '_currentRow.Interval.Residual <> -1.7E+308
            ElseIf _analysis.DfBetasFlag = 1 Then
                For _betaIndex = 1 To _analysis.NAX1
                    _currentIndex = _analysis.i(_betaIndex)
                    _dfBetasMatrix(_rowIndex, _currentIndex) = -1.7E+308
                Next _betaIndex
            End If '_currentRow.Actual <> -1.7E+308 And _currentRow.Interval.Residual <> -1.7E+308
            ' Only active slots with SV indices 1, 2, 4, 5, 7 and 8 write per-row values: the
            ' prediction, the residual, and the lower and upper mean and prediction limits. Active
            ' slots with other indices write nothing here.
            If _analysis.S.NumSVC > 0 Then
                For _currentIndex = 1 To _analysis.S.NumSV
                    If _analysis.S.SV(_currentIndex).Active = 1 Then
                        Select Case _currentIndex
                            Case 1
                                CellWriter.WriteNumber(_currentRow.Pred.Predicted, _rowUsedValue, _analysis.S.SV(_currentIndex).FCol)
                            Case 2
                                CellWriter.WriteNumber(_currentRow.Pred.Residual, _rowUsedValue, _analysis.S.SV(_currentIndex).FCol)
                            Case 4
                                CellWriter.WriteNumber(_currentRow.Pred.MeanLimits.Lower, _rowUsedValue, _analysis.S.SV(_currentIndex).FCol)
                            Case 5
                                CellWriter.WriteNumber(_currentRow.Pred.MeanLimits.Upper, _rowUsedValue, _analysis.S.SV(_currentIndex).FCol)
                            Case 7
                                CellWriter.WriteNumber(_currentRow.Pred.PredLimits.Lower, _rowUsedValue, _analysis.S.SV(_currentIndex).FCol)
                            Case 8
                                CellWriter.WriteNumber(_currentRow.Pred.PredLimits.Upper, _rowUsedValue, _analysis.S.SV(_currentIndex).FCol)
                        End Select '_currentIndex
                    End If
                Next _currentIndex
            End If '_analysis.S.NumSVC > 0
        Next _rowIndex  'Predict and compute residuals
'Write the inverse matrix and the coefficient covariance matrix
        If _analysis.S.NumSVC > 0 Then
            ' The inverse matrix is prepared once if either slot 17 or slot 18 is active. Each
            ' output is a square block of side NAX plus the absolute value of Intercept; the outer
            ' index offsets the column from FCol and the inner index gives the row.
            If _analysis.S.SV(17).Active = 1 Or _analysis.S.SV(18).Active = 1 Then
                RowPredictor.PrepareInverseMatrix(_analysis)
            End If 'S.SV(17) or 18 Active = 1
            If _analysis.S.SV(17).Active = 1 Then
                For _currentIndex = 1 To _analysis.NAX + Math.Abs(_analysis.Mdl.Intercept)
                    For _innerIndex = 1 To _analysis.NAX + Math.Abs(_analysis.Mdl.Intercept)
                        CellWriter.WriteNumber(_analysis.Mat.XXI(_currentIndex, _innerIndex), _innerIndex, _analysis.S.SV(17).FCol + _currentIndex - 1)
                    Next _innerIndex
                Next _currentIndex
            End If 'S.SV(17).Active
            If _analysis.S.SV(18).Active = 1 Then
                For _currentIndex = 1 To _analysis.NAX + Math.Abs(_analysis.Mdl.Intercept)
                    For _innerIndex = 1 To _analysis.NAX + Math.Abs(_analysis.Mdl.Intercept)
                        ' The coefficient covariance is XXI scaled by MSE. A negative MSE writes
                        ' the missing marker into every cell of the block instead.
                        If _analysis.MSE >= 0.0 Then
                            Dim VarBk As Double = _analysis.Mat.XXI(_currentIndex, _innerIndex) * _analysis.MSE
                            CellWriter.WriteNumber(VarBk, _innerIndex, _analysis.S.SV(18).FCol + _currentIndex - 1)
                        Else
                            Dim VarBk As Double = -1.7E+308
                            CellWriter.WriteNumber(VarBk, _innerIndex, _analysis.S.SV(18).FCol + _currentIndex - 1)
                        End If 'MSE >= 0.0
                    Next _innerIndex
                Next _currentIndex
            End If 'S.SV(18).Active
        End If 'S.NumSVC > 0
        ProgressReporter.DoEvents()

        If _analysis.AAPErrorN > 0 Then
            ' The sum of ratios is averaged over the rows counted and expressed as a percentage;
            ' with no counted rows it stays at 0.
            _analysis.AAPError = _analysis.AAPError / _analysis.AAPErrorN * 100.0
        End If
        'Compute Durbin-Watson and Correlogram statistics
        _lagCount = 24
        ' The arrays are sized for 24 lags before the count is cut. The shift buffers start as
        ' missing and the lag sums start at zero.
        ReDim _lagResiduals(_lagCount), _analysis.CO.LR(_lagCount)
        ReDim _analysis.Mat.SerialCorr(_lagCount), _analysis.CO.SerialCorr(_lagCount)
        For _currentIndex = 0 To _lagCount
            _lagResiduals(_currentIndex) = -1.7E+308
            _analysis.CO.LR(_currentIndex) = -1.7E+308
            _analysis.Mat.SerialCorr(_currentIndex) = 0
            _analysis.CO.SerialCorr(_currentIndex) = 0.0
        Next _currentIndex  '  For _currentIndex = 0 To _lagCount
        ' The lag count is reduced so that the used rows exceed it by at least 5. For example, 20
        ' used rows give a lag count of 15. With fewer than 6 rows, the normalisation loops do not
        ' run, although the lag-0 sum is still formed.
        If _lagCount + 5 > _analysis.NumRows.Used Then
            _lagCount = _analysis.NumRows.Used - 5
        End If '_lagCount + 5 > NumRows.Used
        _analysis.NumNoMissResid = 0
        ' Slot 0 of Resid0 and slots 0 and 1 of Resid1 are set to missing, so the first rows each
        ' pass visits (row 1 and row 2) find no predecessor to difference against.
        _analysis.CO.Resid0(0) = -1.7E+308
        _analysis.CO.Resid1(0) = -1.7E+308
        _analysis.CO.Resid1(1) = -1.7E+308
        _sumSquaresLag0 = 0.0
        _sumSquaredDiffs0 = 0.0
        _sumSquaresLag1 = 0.0
        _sumSquaredDiffs1 = 0.0
        _analysis.CO.NR1 = 0 : _analysis.CO.NR2 = 0
        ' This pass over Resid0 sums the squares and the squared differences of adjacent
        ' non-missing pairs. NR1 counts the non-missing values and then replaces NumNoMissResid.
        For _rowIndex = 1 To _analysis.NumRows.Used
            If _analysis.CO.Resid0(_rowIndex) <> -1.7E+308 Then
                _sumSquaresLag0 = _sumSquaresLag0 + _analysis.CO.Resid0(_rowIndex) ^ 2
                _analysis.CO.NR1 = _analysis.CO.NR1 + 1
            End If 'CO.Resid0(_rowIndex) <> -1.7E+308
            If _analysis.CO.Resid0(_rowIndex) <> -1.7E+308 And _analysis.CO.Resid0(_rowIndex - 1) <> -1.7E+308 Then
                _sumSquaredDiffs0 = _sumSquaredDiffs0 + (_analysis.CO.Resid0(_rowIndex) - _analysis.CO.Resid0(_rowIndex - 1)) ^ 2
            End If 'CO.Resid0(_rowIndex) <> -1.7E+308 And CO.Resid0(_rowIndex - 1) <> -1.7E+308
        Next _rowIndex  '  For _rowIndex = 1 To NumRows.Used
        _analysis.NumNoMissResid = _analysis.CO.NR1
        ' Each row shifts the buffer up one slot, so _lagResiduals(k) holds the value k rows back.
        ' Its product with the current value is added to the sum for lag k, skipping pairs with a
        ' missing side and lags that reach before row 1. For example, at row 3, lag 2 pairs row 3
        ' with row 1.
        For _rowIndex = 1 To _analysis.NumRows.Used
            For _currentIndex = _lagCount To 1 Step -1
                _lagResiduals(_currentIndex) = _lagResiduals(_currentIndex - 1)
            Next _currentIndex  '  For _currentIndex = _lagCount To 1 Step -1

            _lagResiduals(0) = _analysis.CO.Resid0(_rowIndex)
            For _currentIndex = 0 To _lagCount
                If _rowIndex - _currentIndex > 0 Then
                    If _lagResiduals(0) <> -1.7E+308 And _lagResiduals(_currentIndex) <> -1.7E+308 Then
                        _analysis.Mat.SerialCorr(_currentIndex) = _analysis.Mat.SerialCorr(_currentIndex) + _lagResiduals(0) * _lagResiduals(_currentIndex)
                    End If '_lagResiduals(0) <> -1.7E+308 And _lagResiduals(_currentIndex) <> -1.7E+308
                End If  '_rowIndex - _currentIndex > 0
            Next _currentIndex  '  For _currentIndex = 0 To _lagCount
        Next _rowIndex  '  For _rowIndex = 1 To NumRows.Used

        ' Dividing each lag sum by the lag-0 sum turns it into an autocorrelation, while lag 0
        ' keeps its raw sum. If the lag-0 sum is near zero, all the sums are left unnormalised.
        If _analysis.Mat.SerialCorr(0) > ReportSettings.Epsilon Then
            For _currentIndex = 1 To _lagCount
                If IsNothing(_analysis.Mat.SerialCorr(_currentIndex)) = 0 Then
                    _analysis.Mat.SerialCorr(_currentIndex) = _analysis.Mat.SerialCorr(_currentIndex) / _analysis.Mat.SerialCorr(0)
                End If
            Next _currentIndex  'For _currentIndex = 1 To _lagCount
        End If 'Mat.SerialCorr(0) > ReportSettings.Epsilon
        ' The same sums, lag products and normalisation are repeated for the Resid1 series
        ' starting at row 2. Its buffer is CO.LR, so these results stay separate from the Resid0
        ' ones.
        For _rowIndex = 2 To _analysis.NumRows.Used
            If _analysis.CO.Resid1(_rowIndex) <> -1.7E+308 Then
                _sumSquaresLag1 = _sumSquaresLag1 + _analysis.CO.Resid1(_rowIndex) ^ 2
                _analysis.CO.NR2 = _analysis.CO.NR2 + 1
            End If 'CO.Resid1(_rowIndex) <> -1.7E+308
            If _analysis.CO.Resid1(_rowIndex) <> -1.7E+308 And _analysis.CO.Resid1(_rowIndex - 1) <> -1.7E+308 Then
                _sumSquaredDiffs1 = _sumSquaredDiffs1 + (_analysis.CO.Resid1(_rowIndex) - _analysis.CO.Resid1(_rowIndex - 1)) ^ 2
            End If 'CO.Resid1(_rowIndex) <> -1.7E+308 And CO.Resid1(_rowIndex - 1) <> -1.7E+308
        Next _rowIndex  '  For _rowIndex = 2 To NumRows.Used
        For _rowIndex = 2 To _analysis.NumRows.Used
            For _currentIndex = _lagCount To 1 Step -1
                _analysis.CO.LR(_currentIndex) = _analysis.CO.LR(_currentIndex - 1)
            Next _currentIndex  '  For _currentIndex = _lagCount To 1 Step -1
            _analysis.CO.LR(0) = _analysis.CO.Resid1(_rowIndex)
            For _currentIndex = 0 To _lagCount
                If _rowIndex - _currentIndex > 0 Then
                    If _analysis.CO.LR(0) <> -1.7E+308 And _analysis.CO.LR(_currentIndex) <> -1.7E+308 Then
                        _analysis.CO.SerialCorr(_currentIndex) = _analysis.CO.SerialCorr(_currentIndex) + _analysis.CO.LR(0) * _analysis.CO.LR(_currentIndex)
                    End If 'CO.LR(0) <> -1.7E+308 And CO.LR(_currentIndex) <> -1.7E+308
                End If  '_rowIndex - _currentIndex > 0
            Next _currentIndex  '  For _currentIndex = 0 To _lagCount
        Next _rowIndex  '  For _rowIndex = 2 To NumRows.Used

        If _analysis.CO.SerialCorr(0) > ReportSettings.Epsilon Then
            For _currentIndex = 1 To _lagCount
                If IsNothing(_analysis.CO.SerialCorr(_currentIndex)) = 0 Then
                    _analysis.CO.SerialCorr(_currentIndex) = _analysis.CO.SerialCorr(_currentIndex) / _analysis.CO.SerialCorr(0)
                End If
            Next _currentIndex  'For _currentIndex = 1 To _lagCount
        End If 'CO.SerialCorr(0) > ReportSettings.Epsilon

        ' Durbin-Watson is the sum of squared successive differences over the sum of squares. For
        ' example, residuals 1, -1, 1 give 8/3, about 2.67. A near-zero denominator stores the
        ' missing marker instead.
        If Math.Abs(_sumSquaresLag0) > ReportSettings.Epsilon Then
            _analysis.DW.DW = _sumSquaredDiffs0 / _sumSquaresLag0
        Else
            _analysis.DW.DW = -1.7E+308
        End If 'Math.Abs(_sumSquaresLag0) > ReportSettings.Epsilon

        If Math.Abs(_sumSquaresLag1) > ReportSettings.Epsilon Then
            _analysis.CO.DW.DW = _sumSquaredDiffs1 / _sumSquaresLag1
        Else
            _analysis.CO.DW.DW = -1.7E+308
        End If 'Math.Abs(_sumSquaresLag1) > ReportSettings.Epsilon
        ' When residuals exist, A.Resid is cut to NR1 entries and its first entry is dropped by
        ' shifting the rest down one place. The count drops by one to match, and ArraySorter then
        ' sorts that many values in place.
        NonparametricTests.Initialize(_analysis.Ntd)
        If _analysis.NumNoMissResid > 0 Then 'Resize A.Resid(NumNoMissResid)
            ReDim Preserve _analysis.A.Resid(_analysis.NumNoMissResid)
            _analysis.NumNoMissResid = _analysis.NumNoMissResid - 1
            For _rowIndex = 1 To _analysis.NumNoMissResid
                _analysis.A.Resid(_rowIndex) = _analysis.A.Resid(_rowIndex + 1)
            Next _rowIndex  '  For _rowIndex = 1 To NumNoMissResid
            ArraySorter.Sort(_analysis.NumNoMissResid, _analysis.A.Resid)
        End If 'NumNoMissResid > 0
    End Sub
End Class
End Namespace
