' Writes two report sections for the current group into the shared section object _heSection: a
' per-distribution failure table and a censoring summary. Both begin the same way: set an output
' width, append the section label to the notes box, write the title block and a bold title line,
' then apply column rulers before emitting header and data rows through ReportPrinter. They read
' shared builder state such as _dataSet, _groupIndex, _labels, _rulers and _columnIndex2. The
' failure section also overwrites fields such as _currentRow, _rowIndex2 and the ranking arrays,
' so those keep its final values afterwards.
Namespace Reporting
Partial Friend NotInheritable Class WeibullReportBuilder

    ''' <summary>
    ''' Writes one line for each flagged row of _censorValues in the data set's group, in the order
    ''' given by ranking the negated column-0 values. When no row is flagged, it writes a single
    ''' placeholder cell instead.
    ''' </summary>
    Private Sub WriteFailureSection()
        ReportSettings.PageLayout.OutputWidth = 11
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _labels(15))
        _heSection.TitleRuler = _rulers(5)
        Call ReportPrinter.WriteTitleBlock(_heSection)
        Call ReportPrinter.ApplyTabStops(_rulers(1), _heSection)
        Call ReportPrinter.ApplyFormatting(_heSection, 1, 1)
        _heSection.FirstSectionTitle = 1
        ' A flag of 1 prints the bare label. Any other value appends the unit name and group label
        ' after fixed separator strings.
        If _dataSet.PrintAllHeaderFont = 1 Then
            Call ReportPrinter.WriteSectionTitle(_labels(15), 0, _heSection)
        Else
            Dim Segment As String() = New String(4) {}
            Segment(0) = _labels(15)
            Segment(1) = StringTable.GetString(912502)
            Segment(2) = _unitNames(_dataSet.UnitIndex)
            Segment(3) = StringTable.GetString(567839)
            Segment(4) = _groupLabels(_groupIndex)
            Call ReportPrinter.WriteSectionTitle(String.Concat(Segment), 0, _heSection)
        End If
        Call ReportPrinter.ApplyTabStops(_rulers(6), _heSection)
        Call ReportPrinter.WriteRow(StringTable.GetString(364478), 0, StringTable.GetString(843034), 0, StringTable.GetString(105128), 0, StringTable.GetString(20159), 0, StringTable.GetString(1019331), 0, _heSection)
        Call ReportPrinter.ApplyFormatting(_heSection, 0, 0)
        ' Both arrays are sized to _maxIndex and filled from index 1, which compacts the flagged
        ' rows. For flags at rows 2 and 5, _rowIndex2 ends at 2, with _activeIndices(1)=2 and
        ' _activeIndices(2)=5.
        ReDim _gradientValues(_maxIndex)
        ReDim _activeIndices(_maxIndex)
        _rowIndex2 = 0
        For _currentRow = 1 To _maxIndex
            If _activeFlags(_currentRow) <> 0 Then
                _rowIndex2 = _rowIndex2 + 1
                _activeIndices(_rowIndex2) = _currentRow
                ' The value is negated before ranking, so the ranking works on the reversed sign
                ' of column 0.
                _gradientValues(_rowIndex2) = -_censorValues(_dataSet.GroupIndex, _currentRow, 0)
            End If
        Next
        If _rowIndex2 > 0 Then
            ReDim _atRiskCounts(_rowIndex2)
            ' _atRiskCounts receives positions into the compacted list, not source row numbers.
            ' The next lines map them back through _activeIndices.
            ArraySorter.RankIndices(_rowIndex2, _gradientValues, _atRiskCounts)
            For _lastGroup = 1 To _rowIndex2
                _currentRow = _activeIndices(_atRiskCounts(_lastGroup))
                ' Cells 2 to 4 are passed raw, while cell 5 is formatted with the data set's
                ' decimal setting.
                ReDim _rowCells(5)
                _rowCells(1) = WeibullCalculations.GetDistributionName(_currentRow)
                _rowCells(2) = _censorValues(_dataSet.GroupIndex, _currentRow, 0)
                _rowCells(3) = _censorValues(_dataSet.GroupIndex, _currentRow, 1)
                _rowCells(4) = _censorValues(_dataSet.GroupIndex, _currentRow, 2)
                _rowCells(5) = ValueFormatter.FormatValue(_censorValues(_dataSet.GroupIndex, _currentRow, 4), _dataSet.ForDec)
                Call ReportPrinter.WriteRow(_rowCells(1), 0, _rowCells(2), _columnIndex2, _rowCells(3), _columnIndex2, _rowCells(4), _columnIndex2, _rowCells(5), _columnIndex2, _heSection)
            Next
        Else
            Call ReportPrinter.WriteCells(StringTable.GetString(1019350), 0, _heSection)
        End If
        Call ReportPrinter.WriteBlankLine(_heSection)
    End Sub

    ''' <summary>
    ''' Summarises the current group's failure, right, left and interval censoring categories, then
    ''' writes a total line.
    ''' </summary>
    Private Sub WriteCensorSummary()
        ReportSettings.PageLayout.OutputWidth = 10
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _labels(88))
        _heSection.TitleRuler = _rulers(5)
        Call ReportPrinter.WriteTitleBlock(_heSection)
        Call ReportPrinter.ApplyTabStops(_rulers(1), _heSection)
        Call ReportPrinter.ApplyFormatting(_heSection, 1, 1)
        _heSection.FirstSectionTitle = 1
        If _dataSet.PrintAllHeaderFont = 1 Then
            Call ReportPrinter.WriteSectionTitle(_labels(88), 0, _heSection)
        Else
            Dim Segment As String() = New String(4) {}
            Segment(0) = _labels(88)
            Segment(1) = StringTable.GetString(912502)
            Segment(2) = _unitNames(_dataSet.UnitIndex)
            Segment(3) = StringTable.GetString(567839)
            Segment(4) = _groupLabels(_groupIndex)
            Call ReportPrinter.WriteSectionTitle(String.Concat(Segment), 0, _heSection)
        End If
        Call ReportPrinter.ApplyTabStops(_rulers(8), _heSection)
        Call ReportPrinter.ApplyFormatting(_heSection, 1, 0)
        Call ReportPrinter.WriteCells(_labels(3), 0, _heSection)
        Call ReportPrinter.ApplyFormatting(_heSection, 1, 1)
        Call ReportPrinter.WriteRow(_labels(4), 0, StringTable.GetString(143770), 0, _labels(5), 0, _labels(6), 0, _labels(7), 0, _heSection)
        Call ReportPrinter.ApplyFormatting(_heSection, 0, 0)
        ' GT refers to the data set's group array, and j selects the builder's current group
        ' through _groupIndex.
        Dim GT As PoissonModels.WeibullGroupType() = _dataSet.Group
        Dim j As Integer = _groupIndex
        ' A category with a positive count gets a full row that includes its minimum and maximum
        ' times. With a zero count, only the label, row count and count total are written, leaving
        ' the time columns empty.
        If GT(j).SumFailCensorCount > 0 Then
            Call ReportPrinter.WriteRow(_labels(9), 0, GT(j).NumFailCensorRows, 0, GT(j).SumFailCensorCount, _columnIndex2, GT(j).TMinFCensor, _columnIndex2, GT(j).TMaxFCensor, _columnIndex2, _heSection)
        Else
            Call ReportPrinter.WriteCells(_labels(9), 0, GT(j).NumFailCensorRows, 0, GT(j).SumFailCensorCount, _columnIndex2, _heSection)
        End If
        If GT(j).SumRightCensorCount > 0 Then
            Call ReportPrinter.WriteRow(_labels(17), 0, GT(j).NumRightCensorRows, _columnIndex2, GT(j).SumRightCensorCount, _columnIndex2, GT(j).TMinRCensor, _columnIndex2, GT(j).TMaxRCensor, _columnIndex2, _heSection)
        Else
            Call ReportPrinter.WriteCells(_labels(17), 0, GT(j).NumRightCensorRows, _columnIndex2, GT(j).SumRightCensorCount, _columnIndex2, _heSection)
        End If
        If GT(j).SumLeftCensorCount > 0 Then
            Call ReportPrinter.WriteRow(_labels(18), 0, GT(j).NumLeftCensorRows, _columnIndex2, GT(j).SumLeftCensorCount, _columnIndex2, GT(j).TMinLCensor, _columnIndex2, GT(j).TMaxLCensor, _columnIndex2, _heSection)
        Else
            Call ReportPrinter.WriteCells(_labels(18), 0, GT(j).NumLeftCensorRows, _columnIndex2, GT(j).SumLeftCensorCount, _columnIndex2, _heSection)
        End If
        If GT(j).SumIntCensorCount > 0 Then
            Call ReportPrinter.WriteRow(_labels(19), 0, GT(j).NumIntCensorRows, _columnIndex2, GT(j).SumIntCensorCount, _columnIndex2, GT(j).TMinICensor, _columnIndex2, GT(j).TMaxICensor, _columnIndex2, _heSection)
        Else
            Call ReportPrinter.WriteCells(_labels(19), 0, GT(j).NumIntCensorRows, _columnIndex2, GT(j).SumIntCensorCount, _columnIndex2, _heSection)
        End If
        ' The total adds the four row counts and the four count sums. For example, 3 failure, 2
        ' right, 0 left and 1 interval rows give 6. The overall TMin and TMax fill the time
        ' columns.
        Call ReportPrinter.WriteRow(_labels(11), 0, GT(j).NumFailCensorRows + GT(j).NumRightCensorRows + GT(j).NumLeftCensorRows + GT(j).NumIntCensorRows, 0, GT(j).SumLeftCensorCount + GT(j).SumIntCensorCount + GT(j).SumRightCensorCount + GT(j).SumFailCensorCount, _columnIndex2, GT(j).TMin, _columnIndex2, GT(j).TMax, _columnIndex2, _heSection)
        Call ReportPrinter.WriteBlankLine(_heSection)
    End Sub
End Class
End Namespace
