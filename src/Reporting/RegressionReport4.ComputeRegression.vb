' Computes per-row residual diagnostics for the fitted regression, writes the selected ones to
' output columns, and builds the summary statistics that depend on them. A first pass over the
' used rows reads each case, gets its diagnostics from RegressionMethods, and fills
' frequency-expanded work arrays plus running sums for PRESS, absolute residuals and the
' successive-difference ratio. An optional second pass evaluates a loess fit at each row's X from
' the arrays built in the first pass, so the two passes must run in that order. Lag products are
' then normalized, and the residual arrays feed the equal-variance, lack-of-fit, moment and
' normality tests.
Option Strict Off
Option Explicit On
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class RegressionReport4
	''' <summary>
	''' Results are left in _regression fields and in class-level arrays such as Residuals,
	''' SectionValues and PlotPoints; the value -1.7E+308 is used throughout as a marker that is
	''' compared before a value is used.
	''' </summary>
	Private Sub ComputeRegression()
        Dim RFC As Integer
        Dim n As Integer

        With OwnerPanel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(852735))
        End With

        'Initialize constants.
        MeanValue = 2.0 - _regression.NoInt

        ' MeanValue is 2 with an intercept (NoInt = 0) and 1 without, so for N = 20 with an
        ' intercept StandardError is 18 and PValue is 17.
        StandardError = _regression.N - MeanValue
        PValue = _regression.N - MeanValue - 1
        StepSize = 0
        WeightedSum = 0

        ' For N = 20 and MeanValue = 2 this gives TotalSumSquares 0.2, Threshold 0.3 and Intercept
        ' 2*Sqrt(0.1), about 0.632; an empty fit falls back to 100 for each.
        If _regression.N > 0 Then
            TotalSumSquares = 2 * MeanValue / _regression.N
            Confidence = 2.5
            Threshold = 3 * MeanValue / _regression.N
            Intercept = 2 * Sqrt(1 * MeanValue / _regression.N)
        Else
            TotalSumSquares = 100
            Confidence = 100
            Threshold = 100
            Intercept = 100
        End If

        _regression.Press = 0
        _regression.PressAbs = 0
        _regression.ResidAbs = 0
        ' ResidualSum holds the previous qualifying residual, and the marker means no previous row
        ' yet, so the first row adds nothing to WeightedSum.
        ResidualSum = -1.7E+308

        'Initialize work arrays.
        BootstrapIterations = _regression.NRowsUsed
        ' Arrays are sized by N, but each accepted row is repeated Frequency times, so N must
        ' cover the summed frequencies of accepted rows or indexing runs past the end.
        ReDim Residuals(CInt(_regression.N))
        ReDim XValues(CInt(_regression.N))
        ReDim YVector(CInt(_regression.N))
        ReDim FrequencyWeights(CInt(_regression.N))
        ' SectionValues(k) accumulates lag-k products of residuals for lags 0 through 24.
        MissingCount = 24
        ReDim SectionValues(MissingCount)
        _regression.ResidFlag = 0
        CurrentRowIndex = 0
        RFC = 0
        For SampleCount = 1 To _regression.NRowsUsed
            With OwnerPanel
                NoteWriter.AppendText(500, SampleCount, .RichTextBox_Notes, StringTable.GetString(570922) & CStr(SampleCount))
            End With
            ' RowUsed maps the loop position to the source row number, which is also the output
            ' row for CellWriter.
            n = _regression.RowUsed(SampleCount)
            RegressionMethods.ReadCaseValues( _
            n, _regression.NInV, _regression.Vt, RowLabelsData, _regression.XV, _regression.YV, _regression.F_V, _regression.Wv, _
            CurrentRow.X, CurrentRow.Y, CurrentRow.Frequency, CurrentRow.Weight, MeanVector)
            RegressionMethods.ComputeResidualDiagnostics(_regression, CurrentRow)
            ' Only rows with a residual, a frequency of at least one and a positive weight enter
            ' the expanded arrays and plot points.
            If CurrentRow.Residual <> -1.7E+308 And CurrentRow.Frequency >= 1 And CurrentRow.Weight > 0 Then
                For VariableIndex = 1 To CInt(CurrentRow.Frequency)
                    CurrentRowIndex = CurrentRowIndex + 1
                    Residuals(CurrentRowIndex) = CurrentRow.Residual
                    XValues(CurrentRowIndex) = CurrentRow.X
                    YVector(CurrentRowIndex) = CurrentRow.Y
                    FrequencyWeights(CurrentRowIndex) = CurrentRow.Weight
                    ' Each new residual is multiplied by the residual k places earlier; with index
                    ' 3, lag 0 adds r3*r3, lag 1 adds r3*r2, lag 2 adds r3*r1, and lag 3 is
                    ' skipped because the index would be 0.
                    For CellCount = 0 To MissingCount
                        GroupIndex = CurrentRowIndex - CellCount
                        If GroupIndex > 0 Then
                            SectionValues(CellCount) = SectionValues(CellCount) + Residuals(CurrentRowIndex) * Residuals(GroupIndex)
                        End If
                    Next CellCount
                Next VariableIndex

                'Get resids.
                If _regression.RowComplete(SampleCount) = 1 Then
                    ' RFC counts only complete rows, so PlotPoints is packed densely and is not
                    ' indexed by source row.
                    RFC = RFC + 1
                    PlotPoints(RFC).Resid = CurrentRow.Residual
                    PlotPoints(RFC).RStudent = CurrentRow.RStudent
                End If
            End If

            ' State and SelectedItem are overwritten each row and keep the values of the last row
            ' read.
            State = CurrentRow.Leverage
            SelectedItem = CurrentRow.Predicted
            ' Leverage must lie strictly between Epsilon and 1 so the deleted residual below never
            ' divides by zero.
            If CurrentRow.Leverage > ReportSettings.Epsilon And CurrentRow.Leverage < 1 And CurrentRow.Frequency > 0 And CurrentRow.Residual <> -1.7E+308 Then
                ' With residual 2 and leverage 0.5 the deleted residual is 4, so a row of
                ' frequency 3 adds 12 to PressAbs, 6 to ResidAbs and 48 to Press.
                MinValue = CurrentRow.Residual / (1 - CurrentRow.Leverage)
                _regression.PressAbs = _regression.PressAbs + CurrentRow.Frequency * Abs(MinValue)
                _regression.ResidAbs = _regression.ResidAbs + CurrentRow.Frequency * Abs(CurrentRow.Residual)
                _regression.Press = _regression.Press + CurrentRow.Frequency * MinValue * MinValue
                StepSize = StepSize + CurrentRow.Frequency * CurrentRow.Residual * CurrentRow.Residual
                If ResidualSum <> -1.7E+308 Then
                    ' WeightedSum sums squared differences of consecutive qualifying residuals
                    ' without frequency weighting, while StepSize sums frequency-weighted squared
                    ' residuals; their ratio is stored at the end.
                    WeightedSum = WeightedSum + (CurrentRow.Residual - ResidualSum) * (CurrentRow.Residual - ResidualSum)
                End If
                ResidualSum = CurrentRow.Residual
            End If

            ' Each active output slot writes one diagnostic to its FCol in this row; the slot
            ' number alone decides which value goes out.
            If _regression.S.NumSVC > 0 Then
                For VariableIndex = 1 To _regression.S.NumSV
                    If _regression.S.SV(VariableIndex).Active = 1 Then
                        Select Case VariableIndex
                            Case 1
                                CellWriter.WriteNumber(CurrentRow.Predicted, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 2
                                CellWriter.WriteNumber(CurrentRow.PredictedInterval.StdError, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 3
                                CellWriter.WriteNumber(CurrentRow.PredictedInterval.Lower, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 4
                                CellWriter.WriteNumber(CurrentRow.PredictedInterval.Upper, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 5
                                CellWriter.WriteNumber(CurrentRow.MeanInterval.StdError, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 6
                                CellWriter.WriteNumber(CurrentRow.MeanInterval.Lower, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 7
                                CellWriter.WriteNumber(CurrentRow.MeanInterval.Upper, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 8
                                CellWriter.WriteNumber(CurrentRow.AdjustedPrediction, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 9
                                CellWriter.WriteNumber(CurrentRow.PredictionBand.Lower, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 10
                                CellWriter.WriteNumber(CurrentRow.PredictionBand.Upper, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 11
                                CellWriter.WriteNumber(CurrentRow.ConfidenceBand.Lower, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 12
                                CellWriter.WriteNumber(CurrentRow.ConfidenceBand.Upper, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 13
                                CellWriter.WriteNumber(CurrentRow.Residual, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 14
                                CellWriter.WriteNumber(CurrentRow.RStudent, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 15
                                CellWriter.WriteNumber(CurrentRow.Leverage, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 16
                                CellWriter.WriteNumber(CurrentRow.CooksD, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 17
                                CellWriter.WriteNumber(CurrentRow.Dffits, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 18
                                ' With an intercept, two DfBetas values are written, to FCol and
                                ' LCol; without one, only DfBetas(1) is written.
                                If _regression.NoInt = 0 Then
                                    CellWriter.WriteNumber(CurrentRow.DfBetas(0), _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                                    CellWriter.WriteNumber(CurrentRow.DfBetas(1), _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).LCol)
                                Else
                                    CellWriter.WriteNumber(CurrentRow.DfBetas(1), _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                                End If
                            Case 19
                                CellWriter.WriteNumber(CurrentRow.CovRatio, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 20
                                CellWriter.WriteNumber(CurrentRow.StudentizedResidual, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 21
                                CellWriter.WriteNumber(CurrentRow.CalibrationInterval.StdError, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 22
                                CellWriter.WriteNumber(CurrentRow.CalibrationInterval.Lower, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 23
                                CellWriter.WriteNumber(CurrentRow.CalibrationInterval.Upper, _regression.RowUsed(SampleCount), _regression.S.SV(VariableIndex).FCol)
                            Case 24
                                'Loess values are stored below.
                            Case Else
                        End Select
                    End If
                Next VariableIndex
            End If
        Next SampleCount

        ' The loess pass runs only when the flag in RangeDescriptors(156) is nonzero and always
        ' writes to slot 24's FCol.
        If RangeDescriptors(156).Values(0) <> 0 Then
            _regression.Loess.N = CInt(_regression.N)
            ' Q is Int(Frac*N)+1 clamped to between 3 and N; Frac 0.3 with N = 20 gives 7, and for
            ' N below 3 the second clamp brings Q back down to N.
            _regression.Loess.Q = CInt(Int(_regression.Loess.Frac * _regression.N) + 1)
            If _regression.Loess.Q < 3 Then _regression.Loess.Q = 3
            If _regression.Loess.Q > _regression.N Then _regression.Loess.Q = CInt(_regression.N)

            For SampleCount = 1 To _regression.NRowsUsed
                With OwnerPanel
                    NoteWriter.AppendText(500, SampleCount, .RichTextBox_Notes, StringTable.GetString(570922) & CStr(SampleCount))
                End With
                n = _regression.RowUsed(SampleCount)
                RegressionMethods.ReadCaseValues( _
                n, _regression.NInV, _regression.Vt, RowLabelsData, _regression.XV, _regression.YV, _regression.F_V, _regression.Wv, _
                CurrentRow.X, CurrentRow.Y, CurrentRow.Frequency, CurrentRow.Weight, MeanVector)
                ' The fit is evaluated at each row's own X, using the frequency-expanded XValues
                ' and YVector from the first pass.
                If CurrentRow.X <> -1.7E+308 Then
                    _regression.Loess.X = CurrentRow.X
                    Dim ResultPoint As Double = IndexHelper.EvaluateLoess(_regression.Loess, XValues, YVector)
                    CellWriter.WriteNumber(ResultPoint, _regression.RowUsed(SampleCount), _regression.S.SV(24).FCol)
                End If
            Next SampleCount
        End If

        ' Lags are divided by the lag-0 sum only when it is above Epsilon; lags that are not below
        ' N-5 are set to the marker, so N = 10 keeps lags 1 to 4.
        If SectionValues(0) > ReportSettings.Epsilon Then
            For VariableIndex = 1 To MissingCount
                If Not IsDBNull(SectionValues(VariableIndex)) Then
                    If VariableIndex < _regression.N - 5 Then
                        SectionValues(VariableIndex) = SectionValues(VariableIndex) / SectionValues(0)
                    Else
                        SectionValues(VariableIndex) = -1.7E+308
                    End If
                End If
            Next VariableIndex
        End If

        With OwnerPanel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(597571))
        End With

        ' NormalityTestAlt is initialized here and released by NonparametricTests.Release after
        ' the moment coefficients are computed.
        NonparametricTests.Initialize(NormalityTestAlt)

        'Finish residuals.
        If _regression.N > 0 Then
            ' The equal-variance, lack-of-fit and moment steps use Residuals alongside XValues by
            ' position, so they run before Residuals is passed to the sort.
            RegressionMethods.PrepareEqualVarianceTest(CInt(_regression.N), _regression.LevGroups, Residuals, XValues, _regression.Alpha, _regression.LT)

            RegressionMethods.ComputeLackOfFit(XValues, YVector, FrequencyWeights, _regression)

            RegressionMethods.ComputeMomentCoefficients(CInt(_regression.N), InvariantSum, 0, Residuals, XValues, NormalityTestAlt.MaxMoments, WeightVector, ScaledValues, OwnerPanel)

            NonparametricTests.Release(InvariantSum, WeightVector, ScaledValues, NormalityTestAlt)

            ' The Wilk and Anderson-Darling statistics are computed from the sorted residuals.
            ArraySorter.Sort(CInt(_regression.N), Residuals)
            Sampler.ComputeWilkProb(CInt(_regression.N), Residuals, _regression.SWilk, _regression.SWilkProb, ColumnIndex)
            Sampler.AndersonDarling(CInt(_regression.N), Residuals, 2, _regression.AD, _regression.ADProb, ColumnIndex)

            ' DoEvents lets the interface process pending messages after the longer computations.
            ProgressReporter.DoEvents()
        End If

        ' PressR2 is 1 - Press/AX(4); Press 5 with AX(4) 50 gives 0.9. A zero Press or an AX(4) at
        ' or below Epsilon leaves the marker.
        If _regression.Press > 0 Then
            If _regression.AX(4) > ReportSettings.Epsilon Then
                _regression.PressR2 = 1 - _regression.Press / _regression.AX(4)
            Else
                _regression.PressR2 = -1.7E+308
            End If
        Else
            _regression.PressR2 = -1.7E+308
        End If

        ' The ratio is WeightedSum over StepSize; when StepSize is near zero ZWarn is set to 1 and
        ' the marker is stored instead.
        If Abs(StepSize) > ReportSettings.Epsilon Then
            _regression.DW.DW = WeightedSum / StepSize
        Else
            _regression.ZWarn = 1
            _regression.DW.DW = -1.7E+308
        End If

    End Sub
End Class
End Namespace
