' Collects two numeric samples, row by row, so that two means can be compared. RunGroupedMeans
' takes one sample from each of two factors' variables over the same rows. RunTwoMeansTest takes a
' single variable and splits its rows by break level. Both clear the shared accumulators and test
' result, then fill class-level arrays with the values and their row numbers. When they return,
' each Mean field holds a running sum, not an average.
Namespace Reporting
Partial Friend NotInheritable Class BoxPlotReport

    ''' <summary>
    ''' Pairs two variables over the same row range; a row can add a value to either sample, to both
    ''' or to neither.
    ''' </summary>
    Private Sub RunGroupedMeans()

        NoteWriter.AppendText(_inputPanel.RichTextBox_Notes, _columnHeaders(89))

        ' The primary reader follows the factor at _factorIndex and the tertiary reader the factor
        ' at _currentIteration. Both are forced to numeric so GetValue returns values that can be
        ' added and converted with CDbl.
        _primaryValueType.VarNo = _auxFactors(_factorIndex).Var.VarNo
        _tertiaryValueType.VarNo = _auxFactors(_currentIteration).Var.VarNo
        _primaryValueType.InternalType = FENBEFEN.Enums._InternalType.Numeric
        _tertiaryValueType.InternalType = FENBEFEN.Enums._InternalType.Numeric

        _firstGroupName = ColumnWriter.FormatFactor(_auxFactors(_factorIndex), _nameOption, 0)
        _secondGroupName = ColumnWriter.FormatFactor(_auxFactors(_currentIteration), _nameOption, 0)

        _firstSampleLabel = _firstGroupName
        _secondSampleLabel = _secondGroupName

        ' Each array has slots 0 to _dataRowCount. N is raised before it is used as an index, so
        ' slot 0 stays unused and the k-th stored value sits at index k.
        ReDim _weightValues(_dataRowCount)
        ' _weightValues and _factorNames hold the first sample's values and row numbers, and
        ' _upperBounds and _levelNames hold the second's.
        ReDim _upperBounds(_dataRowCount)
        ReDim _factorNames(_dataRowCount)
        ReDim _levelNames(_dataRowCount)

        ' The loop adds onto N and Mean, so without these resets counts and sums from an earlier
        ' run would carry into this one.
        HypothesisTests.ResetMeanStats(_meanOption)
        HypothesisTests.ResetMeanStats(_secondMeanOption)
        HypothesisTests.ResetTwoMeansResult(_ttest)

        ' The range is inclusive at both ends. _dataRow is the row number itself.
        For _dataRow = _firstDataRow To _lastDataRow
            ' On every 1000th row (1000, 2000, …) the code yields to pending UI events and logs
            ' the row reached, so long ranges stay responsive.
            If (_dataRow Mod 1000) = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_inputPanel.RichTextBox_Notes,
                    StringTable.GetString(570922) &
                    CStr(_dataRow))
            End If
            ' Rows the filter rejects add nothing to either sample.
            If FilterEngine.IsRowAllowed(_dataRow) Then
                _primaryValueType.Row = _dataRow

                _dataCache = CellWriter.GetValue(_primaryValueType)

                ' Missing cells are skipped, so N counts only present values. A row whose primary
                ' value is missing but whose tertiary value is present grows only the second
                ' sample, so the two N values can differ.
                If Not _primaryValueType.IsMissing Then
                    _meanOption.N = _meanOption.N + 1
                    _weightValues(CInt(_meanOption.N)) = CDbl(_dataCache)
                    _factorNames(CInt(_meanOption.N)) = CStr(_dataRow)
                    ' Mean gathers a sum: values 2, 4 and 6 leave N = 3 and Mean = 12 at the end.
                    _meanOption.Mean = CDbl(_meanOption.Mean + _dataCache)
                End If
                _tertiaryValueType.Row = _dataRow
                _dataCache = CellWriter.GetValue(_tertiaryValueType)
                If Not _tertiaryValueType.IsMissing Then
                    _secondMeanOption.N = _secondMeanOption.N + 1
                    _upperBounds(CInt(_secondMeanOption.N)) = CDbl(_dataCache)
                    _levelNames(CInt(_secondMeanOption.N)) = CStr(_dataRow)
                    _secondMeanOption.Mean = CDbl(_secondMeanOption.Mean + _dataCache)
                End If
            End If
        Next

    End Sub

    '**************************************************************************
    '* Name: RunTwoMeansTest
    '* Purpose: To gather the data for a T-test for the difference between two means
    '**************************************************************************

    Private Sub RunTwoMeansTest()
        NoteWriter.AppendText(_inputPanel.RichTextBox_Notes, _columnHeaders(3))

        ' Only the primary reader is set, because both samples come from this one variable.
        _primaryValueType.VarNo = _auxFactors(_factorIndex).Var.VarNo
        _primaryValueType.InternalType = FENBEFEN.Enums._InternalType.Numeric

        ' The label is formatted from the same factor and _nameOption as _breakFactorName below.
        _breakLabel = ColumnWriter.FormatFactor(_auxFactors(_factorIndex), _nameOption, 0)

        ReDim _weightValues(_dataRowCount)
        ReDim _upperBounds(_dataRowCount)
        ReDim _factorNames(_dataRowCount)
        ReDim _levelNames(_dataRowCount)

        HypothesisTests.ResetMeanStats(_meanOption)
        HypothesisTests.ResetMeanStats(_secondMeanOption)
        HypothesisTests.ResetTwoMeansResult(_ttest)

        _breakFactorName = ColumnWriter.FormatFactor(_auxFactors(_factorIndex), _nameOption, 0)
        ' The group names describe the break levels _breakRow and _breakCol that decide where each
        ' row goes.
        _firstGroupName = ColumnWriter.FormatLevels(_breakRow, _breakParams, _factors, _grid, _nameOption, _labelOption)
        _secondGroupName = ColumnWriter.FormatLevels(_breakCol, _breakParams, _factors, _grid, _nameOption, _labelOption)

        _firstSampleLabel = _breakFactorName &
            StringTable.GetString(926351) & _firstGroupName
        _secondSampleLabel = _breakFactorName &
            StringTable.GetString(926351) & _secondGroupName

        For _dataRow = _firstDataRow To _lastDataRow
            If (_dataRow Mod 1000) = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_inputPanel.RichTextBox_Notes,
                    StringTable.GetString(570922) &
                    CStr(_dataRow))
            End If
            If FilterEngine.IsRowAllowed(_dataRow) Then
                ' _rowCount holds the row's break level, not a count; a row whose level matches
                ' neither _breakRow nor _breakCol is ignored.
                _rowCount = ColumnWriter.GetBreakLevel(_dataRow, _breakParams, _factors, _grid)
                If _rowCount = _breakRow Then
                    _primaryValueType.Row = _dataRow
                    _dataCache = CellWriter.GetValue(_primaryValueType)
                    If Not _primaryValueType.IsMissing Then
                        _meanOption.N = _meanOption.N + 1
                        _weightValues(CInt(_meanOption.N)) = CDbl(_dataCache)
                        _factorNames(CInt(_meanOption.N)) = CStr(_dataRow)
                        _meanOption.Mean = CDbl(_meanOption.Mean + _dataCache)
                    End If
                End If
                ' This is a separate If, not an ElseIf, so when _breakRow equals _breakCol the
                ' same value is read again and stored in both samples.
                If _rowCount = _breakCol Then
                    _primaryValueType.Row = _dataRow
                    _dataCache = CellWriter.GetValue(_primaryValueType)
                    If Not _primaryValueType.IsMissing Then
                        _secondMeanOption.N = _secondMeanOption.N + 1
                        _upperBounds(CInt(_secondMeanOption.N)) = CDbl(_dataCache)
                        _levelNames(CInt(_secondMeanOption.N)) = CStr(_dataRow)
                        _secondMeanOption.Mean = CDbl(_secondMeanOption.Mean + _dataCache)
                    End If
                End If
            End If
        Next

    End Sub

End Class
End Namespace
