' Fits four groups of coefficients to the smoothed samples by repeated damped least-squares steps,
' then turns the final matrix into standard errors and correlations. InitializeAndSolve sets
' starting values and pads the series, then loops: BuildInfluenceMatrix fills _correlation and
' _auxValues, ComputeCholeskyFactors solves the damped system and adds the step to the coefficient
' arrays, and ArimaLikelihood.EvaluateSumOfSquares rescores the fit. CurrentPage and ColumnIndex
' are loop counters shared by both methods rather than locals. Any failure puts text in
' _errorMessage and ends the run before _isSolved is set.
Namespace Reporting
Partial Friend NotInheritable Class SpectrumReport

#Region "Private Methods"
    Private Sub InitializeAndSolve()
        ' Every coefficient array is used from index 1, so slot 0 stays unused, and each term
        ' starts at 0.1.
        ReDim _capacitanceValues(_fixedCount)
        ReDim _filterCoefficientsB(_midCount)
        ReDim _admittanceValues(_lowCount)
        ReDim _conductanceValues(_highCount)
        For CurrentPage = 1 To _fixedCount
            _capacitanceValues(CurrentPage) = 0.1
        Next
        For CurrentPage = 1 To _lowCount
            _admittanceValues(CurrentPage) = 0.1
        Next
        For CurrentPage = 1 To _midCount
            _filterCoefficientsB(CurrentPage) = 0.1
        Next
        For CurrentPage = 1 To _highCount
            _conductanceValues(CurrentPage) = 0.1
        Next
        _sampleCount = _outputCount
        ' With no low or high terms, the backcast limit is four times the fixed plus mid count.
        ' Otherwise it is twice that count, plus one group length for each low and each high term,
        ' plus 1. For example, fixed 2, mid 1, low 1, high 0 and _groupCount 12 give 6 + 12 + 1 =
        ' 19.
        If _lowCount + _highCount = 0 Then
            _backcastLength = 4 * (_fixedCount + _midCount)
        Else
            _backcastLength = 2 * (_fixedCount + _midCount) + (_lowCount * _groupCount + _highCount * _groupCount) + 1
        End If
        ' The working series has _backcastLength + 1 slots before the data and _backcastLength + 2
        ' after it. For example, _fixedCount = 1, _midCount = 1, no low or high terms and 100
        ' samples give a limit of 8 and 9 + 100 + 10 = 119 columns.
        _columnCount = _backcastLength + 1 + _sampleCount + _backcastLength + 2

        ReDim _extendedSeries(_columnCount)
        ReDim _forwardFilter(_columnCount)
        ReDim _backwardSeries(_columnCount)

        LagOffset = _backcastLength + 1
        ' Samples are copied to indices LagOffset + 1 through LagOffset + _sampleCount,
        ' so the slots on both sides stay zero.
        For _codeIndex = 1 To _sampleCount
            CurrentPage = _codeIndex + LagOffset
            _extendedSeries(CurrentPage) = SmoothedValues(_codeIndex)
        Next
        ProgressReporter.DoEvents()
        ' Each parameter gets a code of 1000 times its group number plus its 1-based index within
        ' the group. ComputeCholeskyFactors decodes these codes to find which array to update. For
        ' example, two fixed terms and one low term give 1001, 1002 and 2001.
        ParamCount = _fixedCount + _lowCount + _midCount + _highCount
        ReDim _positions(ParamCount)
        ReDim _columnHeaders(ParamCount)
        _parameterIndex = 0
        For CurrentPage = 1 To _fixedCount
            _parameterIndex = _parameterIndex + 1
            _positions(_parameterIndex) = 1000 + CurrentPage
            _columnHeaders(_parameterIndex) = StringTable.GetString(908282) & CurrentPage & StringTable.GetString(36888)
        Next
        ProgressReporter.DoEvents()
        For CurrentPage = 1 To _lowCount
            _parameterIndex = _parameterIndex + 1
            _positions(_parameterIndex) = 2000 + CurrentPage
            _columnHeaders(_parameterIndex) = StringTable.GetString(908289) & CurrentPage & StringTable.GetString(36888)
        Next
        ProgressReporter.DoEvents()
        For CurrentPage = 1 To _midCount
            _parameterIndex = _parameterIndex + 1
            _positions(_parameterIndex) = 3000 + CurrentPage
            _columnHeaders(_parameterIndex) = StringTable.GetString(908298) & CurrentPage & StringTable.GetString(36888)
        Next
        ProgressReporter.DoEvents()
        For CurrentPage = 1 To _highCount
            _parameterIndex = _parameterIndex + 1
            _positions(_parameterIndex) = 4000 + CurrentPage
            _columnHeaders(_parameterIndex) = StringTable.GetString(908305) & CurrentPage & StringTable.GetString(36888)
        Next
        ProgressReporter.DoEvents()
        _iterationCount = 0
        StepSize = 0.01

        ' The label table holds at most four levels, whatever ParamCount is.
        If ParamCount < 4 Then _levelCount = ParamCount Else _levelCount = 4
        ReDim _table(_levelCount + 1, RoundedA + 1)

        ArimaLikelihood.EvaluateSumOfSquares(_forwardFilter, _extendedSeries, _backwardSeries, _capacitanceValues, _admittanceValues, _filterCoefficientsB, _conductanceValues, _groupCount, LagOffset, _sampleCount, _columnCount, _backcastLength, _fixedCount, _midCount, _lowCount, _highCount, Criterion)
        ' A criterion of exactly -100 is the failure value from the evaluation, so the solve stops
        ' with an error message.
        If Criterion = -100 Then
            SetErrorMessage()
            Exit Sub
        End If
        FillLabelTable()
        ' PreviousCriterion keeps the last accepted sum of squares for the convergence test.
        PreviousCriterion = Criterion

        ReDim _trialValues(_columnCount)
        _tagText = ""
100:    ProgressReporter.DoEvents()
        ' Each accepted step comes back here through GoTo 100 and rebuilds the matrix from the
        ' updated coefficients.
        BuildInfluenceMatrix()
        If Len(_errorMessage) > 0 Then Exit Sub

110:
        ' A rejected step re-enters at 110 and skips the rebuild, so the same matrix is solved
        ' again with a larger damping value. Such retries also count toward the RoundedA limit.
        _iterationCount = _iterationCount + 1
        If _iterationCount > RoundedA Then
            _iterationCount = _iterationCount - 1
            ' Criterion is reset to the last accepted value, so Sigma2 is based on a score that
            ' was actually accepted.
            Criterion = PreviousCriterion
            _stopReason = StringTable.GetString(908314)
            GoTo 200  ' maximum number of iterations exceeded
        End If
        Call ComputeCholeskyFactors()

        If Len(_errorMessage) > 0 Then Exit Sub
        ArimaLikelihood.EvaluateSumOfSquares(_forwardFilter, _extendedSeries, _backwardSeries, _capacitanceValues, _admittanceValues, _filterCoefficientsB, _conductanceValues, _groupCount, LagOffset, _sampleCount, _columnCount, _backcastLength, _fixedCount, _midCount, _lowCount, _highCount, Criterion)
        If Criterion = -100 Then
            SetErrorMessage()
            Exit Sub
        End If
        FillLabelTable()
        'Test for convergence of the algorithm
        If PreviousCriterion < Criterion Then
            ' The damping grows tenfold after a worse fit. The tiny added term makes a zero
            ' MeasureB grow as well, since 0 * 10 + 1E-20 is not zero.
            MeasureB = MeasureB * 10 + 0.00000000000000000001
            ApplyCorrections()
            GoTo 110
        End If
        ' After an improvement the damping shrinks, for example from 0.01 to 0.004. The relative
        ' change is then compared with MeasureC: scores of 100 and 99.95 give 0.0005.
        MeasureB = MeasureB * 0.4
        If System.Math.Abs(PreviousCriterion - Criterion) / Criterion < MeasureC Then
            _stopReason = StringTable.GetString(908371)
            GoTo 210
        End If
        PreviousCriterion = Criterion
        GoTo 100

200: 'no convergence
210:    Sigma2 = Criterion / (_outputCount - _fixedCount - _midCount - _lowCount - _highCount)
        ' Sigma2 above is the residual variance, the sum of squares divided by observations
        ' minus the number of terms. _outputCount must exceed that total.
        MatrixPrinter.InvertMatrixInPlace(_correlation, ParamCount, Determinant, Threshold)
        ' After the inversion, each diagonal entry times Sigma2 is a parameter variance, and its
        ' square root is the standard error.
        ProgressReporter.DoEvents()

        ReDim _standardError(ParamCount)
        For CurrentPage = 1 To ParamCount
            _standardError(CurrentPage) = System.Math.Sqrt(Sigma2 * _correlation(CurrentPage, CurrentPage))
        Next
        ' Each off-diagonal entry is divided by the square root of its two diagonal entries.
        ' Diagonals of 4 and 9 with an off-diagonal of 3 give 3 / 6 = 0.5. A diagonal at or below
        ' Epsilon gives 0 instead, and the matrix is kept symmetric.
        For CurrentPage = 1 To ParamCount
            For ColumnIndex = CurrentPage + 1 To ParamCount
                If _correlation(CurrentPage, CurrentPage) > ReportSettings.Epsilon And _correlation(ColumnIndex, ColumnIndex) > ReportSettings.Epsilon Then
                    _correlation(CurrentPage, ColumnIndex) = _correlation(CurrentPage, ColumnIndex) / System.Math.Sqrt(_correlation(CurrentPage, CurrentPage) * _correlation(ColumnIndex, ColumnIndex))
                Else
                    _correlation(CurrentPage, ColumnIndex) = 0
                End If
                _correlation(ColumnIndex, CurrentPage) = _correlation(CurrentPage, ColumnIndex)
            Next
            _correlation(CurrentPage, CurrentPage) = 1
        Next
        ' This line is reached only after convergence or the iteration limit, never after an error
        ' exit.
        _isSolved = 1
    End Sub
    Private Sub ComputeCholeskyFactors()
        ReDim _matrixValues(ParamCount, ParamCount)
        ReDim _sliceValues(ParamCount)
        ReDim _weightValues(ParamCount)

        ' Dividing by the square root of each diagonal gives the system a unit diagonal. This
        ' keeps terms of very different size comparable before damping is added.
        For CurrentPage = 1 To ParamCount
            _weightValues(CurrentPage) = System.Math.Sqrt(_correlation(CurrentPage, CurrentPage))
            _sliceValues(CurrentPage) = _auxValues(CurrentPage) / _weightValues(CurrentPage)
        Next

        For CurrentPage = 1 To ParamCount
            ' Only the diagonal carries 1 + MeasureB, so larger damping gives shorter,
            ' steepest-descent-like steps. The loop also copies the upper triangle of _correlation
            ' into its lower triangle.
            _matrixValues(CurrentPage, CurrentPage) = 1 + MeasureB
            For ColumnIndex = 1 To CurrentPage - 1
                _correlation(CurrentPage, ColumnIndex) = _correlation(ColumnIndex, CurrentPage)
                _matrixValues(ColumnIndex, CurrentPage) = _correlation(ColumnIndex, CurrentPage) / (_weightValues(CurrentPage) * _weightValues(ColumnIndex))
                _matrixValues(CurrentPage, ColumnIndex) = _matrixValues(ColumnIndex, CurrentPage)
            Next
        Next

        'Check that matrix is positive-definite (i.e., could be correlations)
        MatrixPrinter.InvertMatrixInPlace(_matrixValues, ParamCount, Determinant, ReportSettings.Epsilon)
        ' A determinant below Epsilon, as left by the inversion, stops the step with an error
        ' rather than applying a step from a near-singular matrix.
        If Determinant < ReportSettings.Epsilon Then
            _errorMessage = StringTable.GetString(908410)
            Exit Sub
        End If
        ReDim _offsets(ParamCount)
        ProgressReporter.DoEvents()

        For CurrentPage = 1 To ParamCount
            For ColumnIndex = 1 To ParamCount
                ' The scaled step is the inverted matrix times the scaled right-hand side.
                ' Dividing by the weight returns it to the parameter's own scale.
                _offsets(CurrentPage) = _offsets(CurrentPage) + _matrixValues(CurrentPage, ColumnIndex) * _sliceValues(ColumnIndex)
            Next
            _offsets(CurrentPage) = _offsets(CurrentPage) / _weightValues(CurrentPage)
            ' The code is split back into group and index, so 2001 gives group 2, index 1. Any
            ' group other than 1 to 3 goes to the high-order array.
            _segmentIndex = Int(_positions(CurrentPage) / 1000)
            _pointIndex = _positions(CurrentPage) - _segmentIndex * 1000

            Select Case _segmentIndex
                Case 1
                    _capacitanceValues(_pointIndex) = _capacitanceValues(_pointIndex) + _offsets(CurrentPage)
                Case 2
                    _admittanceValues(_pointIndex) = _admittanceValues(_pointIndex) + _offsets(CurrentPage)
                Case 3
                    _filterCoefficientsB(_pointIndex) = _filterCoefficientsB(_pointIndex) + _offsets(CurrentPage)
                Case Else
                    _conductanceValues(_pointIndex) = _conductanceValues(_pointIndex) + _offsets(CurrentPage)
            End Select
        Next
    End Sub
#End Region

End Class
End Namespace
