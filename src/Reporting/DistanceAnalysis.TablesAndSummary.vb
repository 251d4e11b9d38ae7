' Writes three paginated report tables into the shared writer `_heWriter`: a per-dimension
' eigenvalue table with a text bar, a coordinate table of up to seven columns per item, and a
' per-level error summary followed by totals. Each table method appends its title to the notes
' box, sets the output width, resets `_progressTicks` and calls its header builder whenever that
' counter is zero. That way a header opens the table and follows every page break. Each table ends
' by registering a section entry. All working values are class fields shared across the partial
' class, so these loops overwrite them.
Namespace Reporting
Partial Friend NotInheritable Class DistanceAnalysis
#Region "Creating Reports"

    Private Sub BuildPrimaryTable()

        NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(2))

        ' Table width is seven columns plus one per item.
        ReportSettings.PageLayout.OutputWidth = 7 + _itemCount

        _progressTicks = 0
        _cumulativePercent = 0.0# 'initialize total
        _heWriter.FirstSectionTitle = 1

        For _rowCursor = 1 To _itemCount
            If _progressTicks = 0 Then
                BuildPrimaryHeader()
            End If
            _progressTicks += 1
            ' Share of the raw sum of squares, using the eigenvalue's magnitude: eigenvalue 3 with
            ' a sum of 12 gives 25 percent.
            _percentOfTotal = System.Math.Abs(_eigenValues(_rowCursor)) / _sumSquaresRaw * 100.0
            _cumulativePercent = _cumulativePercent + _percentOfTotal
            ' Bar length is half the percentage, so 25 percent gives 12.5. When the string is
            ' built it is converted to a whole count, and 12.5 becomes 12 under banker's rounding.
            _pairLimitB = _percentOfTotal / 2
            _dimensionLabel = Trim(_rowCursor)
            ' Only the row whose number equals `_stepCursor` gets the extra marker text.
            If _rowCursor = _stepCursor Then
                _dimensionLabel = _dimensionLabel & StringTable.GetString(50054) & _messages(14)
            End If
            ' A zero-length bar leaves just the base title text.
            If _pairLimitB > 0 Then
                _reportTitle = StringTable.GetString(233995) & New String("I"c, _pairLimitB)
            Else
                _reportTitle = StringTable.GetString(233995)
            End If
            ReportPrinter.WriteRow(_dimensionLabel, 0, ValueFormatter.FormatValue(_eigenValues(_rowCursor), StringTable.GetString(894086)), _zeroIndex, ValueFormatter.FormatValue(_percentOfTotal, StringTable.GetString(894086)), _zeroIndex, ValueFormatter.FormatValue(_cumulativePercent, StringTable.GetString(894086)), _zeroIndex, _reportTitle, 0, _heWriter)

            ' Resetting the counter makes the next row rebuild the header after the break. The row
            ' check stops a break from following the last row.
            If _progressTicks = ReportSettings.PageLayout.PageLimit And _rowCursor < _itemCount Then
                _progressTicks = 0
                ReportPrinter.InsertPageBreakIfNeeded(_heWriter)
            End If
        Next _rowCursor

        ' Closing row reports the raw sum of squares that each percentage was divided by.
        ReportPrinter.WriteCells(_messages(8), 0, ValueFormatter.FormatValue(_sumSquaresRaw, StringTable.GetString(894086)), _zeroIndex, _heWriter)
        ReportPrinter.WriteBlankLine(_heWriter)

        ReportPrinter.AddSectionEntry(2, 2, _sectionIndex, _sectionList) 'Notes

    End Sub

    Private Sub BuildSecondaryTable()
        _heWriter.TitleRuler = _rulers(6)

        ProgressReporter.DoEvents()
        ReportPrinter.WriteTitleBlock(_heWriter)
        ReportPrinter.ApplyTabStops(_rulers(1), _heWriter)

        ReportPrinter.ApplyFormatting(_heWriter, 1, 1)
        ReportPrinter.WriteSectionTitle(_messages(15), 0, _heWriter)

        ReportPrinter.ApplyTabStops(_rulers(5), _heWriter)

        ' Slot 0 holds the row label and slots 1 to 7 hold columns. When `_writeCount` is under
        ' seven, the higher slots stay Nothing.
        ReDim CellObjects(7)

        CellObjects(0) = _messages(10)

        ' Columns past the seventh are never labelled, which matches the eight fixed cells in the
        ' row below.
        For _columnCursor = 1 To _writeCount
            If _columnCursor <= 7 Then
                CellObjects(_columnCursor) = _messages(16) & CStr(_columnCursor)
            End If
        Next _columnCursor
        ReportPrinter.WriteRow(CellObjects(0), 0, CellObjects(1), 0, CellObjects(2), 0, CellObjects(3), 0, CellObjects(4), 0, CellObjects(5), 0, CellObjects(6), 0, CellObjects(7), 0, _heWriter)

        ReportPrinter.ApplyFormatting(_heWriter, 0, 0)

    End Sub

    Private Sub BuildSectionTable()

        NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(15))

        ' Column count is the smaller of `_inputSize` and `_maxLevels`, so 10 inputs with 4 levels
        ' gives 4. Plot mode 1 replaces it with `_stepCursor`.
        If _inputSize > _maxLevels Then
            _writeCount = _maxLevels
        Else
            _writeCount = _inputSize
        End If
        If _plotMode = 1 Then
            _writeCount = _stepCursor
        End If
        ReportSettings.PageLayout.OutputWidth = 7 + _writeCount

        _progressTicks = 0
        _heWriter.FirstSectionTitle = 1
        For _rowCursor = 1 To _itemCount
            If _progressTicks = 0 Then
                BuildSecondaryTable()
            End If
            _progressTicks += 1
            ' Re-dimensioning clears the previous row's values, so unused columns print empty
            ' instead of stale numbers.
            ReDim CellObjects(7)
            For _columnCursor = 1 To _writeCount
                If _columnCursor <= 7 Then
                    ' Coordinates are indexed by column first, then by item row.
                    CellObjects(_columnCursor) = ValueFormatter.FormatValue(_coordinates(_columnCursor, _rowCursor), StringTable.GetString(894553))
                End If
            Next _columnCursor
            CellObjects(0) = _labels(_rowCursor)

            ReportPrinter.WriteRow(CellObjects(0), _zeroIndex, CellObjects(1), _zeroIndex, CellObjects(2), _zeroIndex, CellObjects(3), _zeroIndex, CellObjects(4), _zeroIndex, CellObjects(5), _zeroIndex, CellObjects(6), _zeroIndex, CellObjects(7), _zeroIndex, _heWriter)

            If _progressTicks = ReportSettings.PageLayout.PageLimit And _rowCursor < _itemCount Then
                _progressTicks = 0
                ReportPrinter.InsertPageBreakIfNeeded(_heWriter)
            End If
        Next _rowCursor

        ReportPrinter.WriteBlankLine(_heWriter)
        ReportPrinter.AddSectionEntry(15, 15, _sectionIndex, _sectionList) 'Notes

    End Sub

    Private Sub BuildSummaryHeader()
        _heWriter.TitleRuler = _rulers(6)

        ReportPrinter.WriteTitleBlock(_heWriter)
        ReportPrinter.ApplyTabStops(_rulers(1), _heWriter)
        ReportPrinter.ApplyFormatting(_heWriter, 1, 1)
        ReportPrinter.WriteSectionTitle(_messages(22), 0, _heWriter)

        ReportPrinter.ApplyTabStops(_rulers(2), _heWriter)
        ReportPrinter.WriteCells(_messages(54), 0, _messages(17), 0, "", 0, _messages(20), 0, _heWriter)
        ReportPrinter.WriteCells(_messages(55), 0, _messages(18), 0, StringTable.GetString(837379), 0, _messages(21), 0, _heWriter)

        ReportPrinter.ApplyFormatting(_heWriter, 0, 0)

    End Sub

    Private Sub WriteSummary()

        NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(22))
        ProgressReporter.DoEvents()

        ' Summary width depends on `LastRow` rather than on the level count used by the loop.
        ReportSettings.PageLayout.OutputWidth = 9 + LastRow

        _progressTicks = 0
        _cumulativePercent = 0.0#  'initialize total
        _heWriter.FirstSectionTitle = 1
        For _rowCursor = 1 To _maxLevels
            If _progressTicks = 0 Then
                BuildSummaryHeader()
            End If
            _progressTicks += 1

            ' The ratio is the square root of the level's error over the sum of squares. An error
            ' of 4 against a sum of 100 gives 0.2, and a zero sum yields 0.
            If _sumOfSquares > 0.0# Then
                _percentChange = System.Math.Sqrt(System.Math.Abs(_dimensionErrors(_rowCursor) / _sumOfSquares))
            Else
                _percentChange = 0.0#
            End If
            ' Fit is one minus the level's share of the maximum stress, clamped at zero and then
            ' scaled to percent. An error of 25 against 100 gives 75.
            If _maxStress > 0.0# Then
                _percentFit = 1.0# - (_dimensionErrors(_rowCursor) / _maxStress)
                If _percentFit < 0.0# Then
                    _percentFit = 0.0# 'Shouldn't happen but just in case
                End If
            Else
                _percentFit = 1.0# 'Shouldn't happen but just in case
            End If
            _percentFit = 100.0# * _percentFit
            ReportPrinter.WriteCells(CStr(_rowCursor), 0, ValueFormatter.FormatValue(_dimensionErrors(_rowCursor), StringTable.GetString(892374)), _zeroIndex, ValueFormatter.FormatValue(_percentChange, StringTable.GetString(892374)), _zeroIndex, ValueFormatter.FormatValue(_percentFit, StringTable.GetString(894086)), _zeroIndex, _heWriter)

            If _progressTicks = ReportSettings.PageLayout.PageLimit And _rowCursor < _maxLevels Then
                _progressTicks = 0
                ReportPrinter.InsertPageBreakIfNeeded(_heWriter)
            End If
        Next _rowCursor

        ReportPrinter.WriteBlankLine(_heWriter)

        ReportPrinter.ApplyTabStops(_rulers(3), _heWriter)
        ' Footer lists the significant-digit setting and the overall totals that the per-level
        ' figures were measured against.
        ReportPrinter.WriteCells(_messages(23), 0, CStr(SignificantDigits), _zeroIndex, _heWriter)

        ReportPrinter.WriteCells(_messages(24), 0, ValueFormatter.FormatValue(_totalDistance, StringTable.GetString(892374)), _zeroIndex, _heWriter)
        ReportPrinter.WriteCells(_messages(25), 0, ValueFormatter.FormatValue(_sumOfSquares, StringTable.GetString(892374)), _zeroIndex, _heWriter)
        ReportPrinter.WriteCells(_messages(26), 0, ValueFormatter.FormatValue(_maxStress, StringTable.GetString(892374)), _zeroIndex, _heWriter)

        ReportPrinter.WriteBlankLine(_heWriter)
        ReportPrinter.AddSectionEntry(22, 22, _sectionIndex, _sectionList)

    End Sub

#End Region

End Class
End Namespace
