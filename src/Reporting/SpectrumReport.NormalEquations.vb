' Builds the normal equations for a least-squares parameter fit by numeric differentiation,
' applies solved corrections to the parameters, and prints the iteration table. Each entry of
' _positions encodes a parameter as segment × 1000 + index, and the segment picks one of four
' coefficient arrays. BuildInfluenceMatrix and ApplyCorrections share this decoding, so row k of
' the matrices and _offsets(k) always refer to the same element. BuildInfluenceMatrix compares
' each perturbed evaluation against the residuals already held in _forwardFilter, so those must
' match the current parameters when it runs.
Namespace Reporting

Partial Friend NotInheritable Class SpectrumReport

    ''' <summary>
    ''' Builds a forward-difference Jacobian one parameter (row) at a time, then forms the
    ''' cross-product matrix in _correlation and the residual products in _auxValues.
    ''' </summary>
    Private Sub BuildInfluenceMatrix()
        ReDim _jacobian(ParamCount, _columnCount)
        For CurrentPage = 1 To ParamCount
            ' Decoding example: a position of 2005 gives Int(2.005) = 2, so segment 2 and point 5,
            ' which is _admittanceValues(5). A position of 7 gives segment 0, which falls to Case
            ' Else and _conductanceValues(7).
            _segmentIndex = Int(_positions(CurrentPage) / 1000)
            _pointIndex = _positions(CurrentPage) - (_segmentIndex * 1000)
            Select Case _segmentIndex
                Case 1
                    ' The original value is saved so that it can be restored exactly after the
                    ' evaluation, rather than by subtracting StepSize again.
                    _tempValue = _capacitanceValues(_pointIndex)
                    _capacitanceValues(_pointIndex) = _capacitanceValues(_pointIndex) + StepSize
                Case 2
                    _tempValue = _admittanceValues(_pointIndex)
                    _admittanceValues(_pointIndex) = _admittanceValues(_pointIndex) + StepSize
                Case 3
                    _tempValue = _filterCoefficientsB(_pointIndex)
                    _filterCoefficientsB(_pointIndex) = _filterCoefficientsB(_pointIndex) + StepSize
                Case Else
                    _tempValue = _conductanceValues(_pointIndex)
                    _conductanceValues(_pointIndex) = _conductanceValues(_pointIndex) + StepSize
            End Select
            ' The evaluation fills _trialValues with residuals for the perturbed parameters and
            ' sets Criterion.
            Call ArimaLikelihood.EvaluateSumOfSquares(_trialValues, _extendedSeries, _backwardSeries, _capacitanceValues, _admittanceValues, _filterCoefficientsB, _conductanceValues, _groupCount, LagOffset, _sampleCount, _columnCount, _backcastLength, _fixedCount, _midCount, _lowCount, _highCount, Criterion)
            ProgressReporter.DoEvents()
            ' The parameter is restored before the abort check, so an abort leaves every
            ' coefficient at its unperturbed value.
            Select Case _segmentIndex
                Case 1
                    _capacitanceValues(_pointIndex) = _tempValue
                Case 2
                    _admittanceValues(_pointIndex) = _tempValue
                Case 3
                    _filterCoefficientsB(_pointIndex) = _tempValue
                Case Else
                    _conductanceValues(_pointIndex) = _tempValue
            End Select
            ' A Criterion of -100 from the evaluation aborts the build, and the matrices stay
            ' incomplete.
            If Criterion = -100 Then
                Call SetErrorMessage()
                Exit Sub
            End If
            For ColumnIndex = 1 To _columnCount
                ' Dividing the change in residuals by the step gives the slope; a zero
                ' StepSize would divide by zero.
                _jacobian(CurrentPage, ColumnIndex) = (_forwardFilter(ColumnIndex) - _trialValues(ColumnIndex)) / StepSize
            Next ColumnIndex
        Next CurrentPage
        ' ReDim clears both arrays to zero, which the sums below rely on as their starting value.
        ReDim _correlation(ParamCount, ParamCount), _auxValues(ParamCount)
        For _pointIndex = 1 To _columnCount
            For CurrentPage = 1 To ParamCount
                ' Across all observations, _auxValues(i) accumulates the sum of J(i,t)·r(t).
                ' _correlation accumulates the sum of J(i,t)·J(j,t), but only for j ≥ i.
                _auxValues(CurrentPage) = _auxValues(CurrentPage) + _jacobian(CurrentPage, _pointIndex) * _forwardFilter(_pointIndex)
                For ColumnIndex = CurrentPage To ParamCount
                    _correlation(CurrentPage, ColumnIndex) = _correlation(CurrentPage, ColumnIndex) + _jacobian(CurrentPage, _pointIndex) * _jacobian(ColumnIndex, _pointIndex)
                Next ColumnIndex
            Next CurrentPage
        Next _pointIndex
        ' Copies the upper triangle into the lower one, which makes _correlation symmetric.
        For CurrentPage = 1 To ParamCount
            For ColumnIndex = 1 To CurrentPage - 1
                _correlation(CurrentPage, ColumnIndex) = _correlation(ColumnIndex, CurrentPage)
            Next ColumnIndex
        Next CurrentPage
    End Sub

    ''' <summary>
    ''' Subtracts each _offsets(k) from the coefficient that row k of the matrix perturbed, using
    ''' the same segment decoding.
    ''' </summary>
    Private Sub ApplyCorrections()
        For CurrentPage = 1 To ParamCount
            _segmentIndex = Int(_positions(CurrentPage) / 1000)
            _pointIndex = _positions(CurrentPage) - (_segmentIndex * 1000)
            Select Case _segmentIndex
                Case 1
                    _capacitanceValues(_pointIndex) = _capacitanceValues(_pointIndex) - _offsets(CurrentPage)
                Case 2
                    _admittanceValues(_pointIndex) = _admittanceValues(_pointIndex) - _offsets(CurrentPage)
                Case 3
                    _filterCoefficientsB(_pointIndex) = _filterCoefficientsB(_pointIndex) - _offsets(CurrentPage)
                Case Else
                    _conductanceValues(_pointIndex) = _conductanceValues(_pointIndex) - _offsets(CurrentPage)
            End Select
        Next CurrentPage
    End Sub

    ''' <summary>
    ''' Prints one row per iteration 0.._iterationCount, followed by any stop reason and a warning
    ''' message.
    ''' </summary>
    Private Sub PrintResultTable()
        ReportSettings.PageLayout.OutputWidth = _partCount + 4
        TitleWritten = 0
        _document.FirstSectionTitle = 1
        For _pointIndex = 0 To _iterationCount
            ' The title block and column headers are written before the first row and again after
            ' each page break.
            If TitleWritten = 0 Then
                TitleWritten = 1
                _document.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(_labels(2), 0, _document)
                ' Only the first ParamCount of the four header slots are filled; the rest stay
                ' empty.
                ReDim _cachedObjects(4)
                For CurrentPage = 1 To 4
                    If CurrentPage <= ParamCount Then
                        _cachedObjects(CurrentPage) = _columnHeaders(CurrentPage)
                    End If
                Next CurrentPage
                ReportPrinter.ApplyTabStops(_rulers(7), _document)
                ReportPrinter.WriteCells(StringTable.GetString(908445), 0, StringTable.GetString(812395), 0, "", 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(808514), 0, StringTable.GetString(812414), 0, StringTable.GetString(812435), 0, _cachedObjects(1), 0, _cachedObjects(2), 0, _cachedObjects(3), 0, _cachedObjects(4), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
                ReportPrinter.AddSectionEntry(144, 2, ResultCode, _sections)
            End If    ' TitleWritten = 0
            ' Clearing the array makes columns beyond _levelCount print empty instead of repeating
            ' the previous row's values.
            ReDim _cachedObjects(4)
            For ColumnIndex = 1 To _levelCount
                _cachedObjects(ColumnIndex) = _table(ColumnIndex + 1, _pointIndex + 1)
            Next ColumnIndex
            ' Iteration i is read from table column i + 1, so iteration 0 uses column 1.
            ReportPrinter.WriteRow(_pointIndex, 0, _table(1, _pointIndex + 1), CellSeparator, _table(0, _pointIndex + 1), CellSeparator, _cachedObjects(1), CellSeparator, _cachedObjects(2), CellSeparator, _cachedObjects(3), CellSeparator, _cachedObjects(4), CellSeparator, _document)
            ' When the page limit is reached, a break is requested and TitleWritten is reset, so
            ' the headers are printed again on the next row.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                TitleWritten = 0
            End If
        Next _pointIndex
        If Len(_stopReason) > 0 Then
            ReportPrinter.WriteCells(_stopReason, 0, _document)
        End If
        ' Warning levels 1 to 3 each add a blank line and their own message; any other level adds
        ' nothing.
        Select Case _warningLevel
            Case 1
                ReportPrinter.WriteBlankLine(_document)
                ReportPrinter.WriteCells(StringTable.GetString(908452), 0, _document)
            Case 2
                ReportPrinter.WriteBlankLine(_document)
                ReportPrinter.WriteCells(StringTable.GetString(908652), 0, _document)
            Case 3
                ReportPrinter.WriteBlankLine(_document)
                ReportPrinter.WriteCells(StringTable.GetString(908856), 0, _document)
        End Select
        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.WriteBlankLine(_document)
    End Sub

End Class

End Namespace
