' Lays out the correlation report: a heading page, one row per ranked term, a summary heading
' block, and the centred sample values behind them. BuildCorrelationPage sets tab stops and writes
' heading rows, then numerator and denominator rows, each marked by comparing its probability with
' _probThreshold, then the F ratio and the column headings for the term rows. WriteSections calls
' BuildCorrelationPage again whenever its item counter restarts, so each block of term rows gets
' its own heading. _runCount is set by ComputeSampleMeans and read by WriteSections to size the
' output width.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder20

    Private Sub BuildCorrelationPage()
        Dim numeratorMark As String
        Dim denominatorMark As String

        _reportSection.TitleRuler = _rulers(1)

        ReportPrinter.WriteTitleBlock(_reportSection)

        ' Each layout loads its stops into a ruler, which ApplyTabStops then applies; rows written
        ' afterwards line up on those stops until another ruler is applied.
        ReportPrinter.SetRulerSixTabStops(_rulers(14), 5, 1 / 2, 5 / 2, 7 / 2, 43 / 10, 47 / 10, 6, 7, 0, 1, 1, 1, 0, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(14), _reportSection)
        ' Heading rows are written with ApplyFormatting(…, 1, 1) and value rows after switching
        ' back to (…, 0, 0); this pattern repeats through the page.
        ReportPrinter.ApplyFormatting(_reportSection, 1, 1)

        ReportPrinter.WriteSection(StringTable.GetString(805457), StringTable.GetString(805457), 0, _reportSection)

        ReportPrinter.AddSectionEntry(123, 65, _rulerCount, _sectionList)

        ReportPrinter.WriteBlankLine(_reportSection)

        ReportPrinter.WriteCells(StringTable.GetString(800119), 0, _reportSection)

        ReportPrinter.ApplyFormatting(_reportSection, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(805630), 0, _reportSection)
        ReportPrinter.WriteCells(StringTable.GetString(893994), 0, _reportSection)

        ReportPrinter.WriteBlankLine(_reportSection)

        ReportPrinter.ApplyFormatting(_reportSection, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(800140), 0, _reportSection)
        ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(893779), 0, StringTable.GetString(892861), 0, StringTable.GetString(893802), 0, _reportSection)
        ReportPrinter.WriteRow(StringTable.GetString(800081), 0, StringTable.GetString(797856), 0, StringTable.GetString(893823), 0, StringTable.GetString(799963), 0, StringTable.GetString(892824) & _alphaText & StringTable.GetString(36888), 0, _reportSection)

        ReportPrinter.ApplyFormatting(_reportSection, 0, 0)

        ' The test is strictly less than, so a probability equal to the threshold gets the second
        ' mark, the same as a larger one.
        If _statsResult.NumeratorProb < _probThreshold Then
            numeratorMark = StringTable.GetString(199614)
        Else
            numeratorMark = StringTable.GetString(199621)
        End If

        If _statsResult.DenominatorProb < _probThreshold Then
            denominatorMark = StringTable.GetString(199614)
        Else
            denominatorMark = StringTable.GetString(199621)
        End If

        ReportPrinter.WriteRow(StringTable.GetString(805585), 0, _statsResult.Estimate, _defaultAlign, ValueFormatter.FormatValue(_statsResult.NumeratorStat, _numberFormats.TS), _defaultAlign, ValueFormatter.FormatValue(_statsResult.NumeratorProb, _numberFormats.Prob), _defaultAlign, numeratorMark, 0, _reportSection)
        ReportPrinter.WriteRow(StringTable.GetString(805548), 0, _statsResult.Estimate, _defaultAlign, ValueFormatter.FormatValue(_statsResult.DenominatorStat, _numberFormats.TS), _defaultAlign, ValueFormatter.FormatValue(_statsResult.DenominatorProb, _numberFormats.Prob), _defaultAlign, denominatorMark, 0, _reportSection)

        ReportPrinter.WriteBlankLine(_reportSection)

        ' The F ratio and its probability go out as raw values, without passing through
        ' ValueFormatter like the rows above.
        ReportPrinter.WriteCells(StringTable.GetString(797262), 0, (_statsResult.FRatio), _defaultAlign, _reportSection)
        ReportPrinter.WriteCells(StringTable.GetString(797223), 0, (_statsResult.FProb), _defaultAlign, _reportSection)
        ReportPrinter.WriteBlankLine(_reportSection)

        ' This second ruler sets the columns used by the term rows that WriteSections writes under
        ' this page.
        ReportPrinter.SetRulerSixTabStops(_rulers(13), 6, 1 / 2, 27 / 10, 37 / 10, 47 / 10, 57 / 10, 67 / 10, 0, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(13), _reportSection)
        ReportPrinter.ApplyFormatting(_reportSection, 1, 1)

        ReportPrinter.WriteCells(StringTable.GetString(800094), 0, _reportSection)
        ReportPrinter.WriteCells(StringTable.GetString(553478), 0, StringTable.GetString(553478), 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, _reportSection)
        ReportPrinter.WriteRow(StringTable.GetString(111410), 0, StringTable.GetString(623777), 0, StringTable.GetString(894073), 0, StringTable.GetString(805532), 0, StringTable.GetString(797137), 0, StringTable.GetString(11433), 0, _reportSection)

        ReportPrinter.ApplyFormatting(_reportSection, 0, 0)

    End Sub

    Private Sub WriteSections()
        Dim i As Integer

        ' The width grows with the run count; for example, _runCount 4 gives an output width of
        ' 15.
        ReportSettings.PageLayout.OutputWidth = 11 + _runCount

        _itemCount = 0 : Call ResetPage()
        _reportSection.FirstSectionTitle = 1
        ' With a TermCount of zero the loop body never runs, so no correlation page is built and
        ' only the trailing blank line is written; _columnTitles and _rankedItems are read from
        ' index 1 up to TermCount.
        For i = 1 To _statsResult.TermCount
            _itemCount = _itemCount + 1
            ' Rebuilding the page when the counter is 1 reprints the headings; with PageLimit 3
            ' the counter runs 1, 2, 3, 4, resets to 0 after the fourth row, and the fifth term
            ' starts a new heading, so each block holds PageLimit + 1 rows.
            If _itemCount = 1 Then
                Call BuildCorrelationPage()
            End If

            ReportPrinter.WriteRow(_columnTitles(i), 0, _rankedItems(i).Count, _defaultAlign, ValueFormatter.FormatValue(_rankedItems(i).LowerLimit, StringTable.GetString(894086)), _defaultAlign, ValueFormatter.FormatValue(_rankedItems(i).UpperLimit, StringTable.GetString(894086)), _defaultAlign, ValueFormatter.FormatValue(_rankedItems(i).TestStat, _numberFormats.TS), _defaultAlign, ValueFormatter.FormatValue(_rankedItems(i).MeanValue, _numberFormats.Mean), _defaultAlign, _reportSection)
            If _itemCount > ReportSettings.PageLayout.PageLimit Then _itemCount = 0
        Next

        ReportPrinter.WriteBlankLine(_reportSection)

    End Sub

    Private Sub WriteSummarySection()
        ' The summary uses its own ruler with seven stops and writes only heading rows, no values.
        _reportSection.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_reportSection)
        ReportPrinter.SetRulerSixTabStops(_rulers(7), 7, 1 / 2, 21 / 10, 31 / 10, 41 / 10, 51 / 10, 61 / 10, 71 / 10, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(7), _reportSection)
        ReportPrinter.ApplyFormatting(_reportSection, 1, 1)

        ReportPrinter.WriteSection(StringTable.GetString(201097), StringTable.GetString(201097), 0, _reportSection)
        ReportPrinter.WriteRow(StringTable.GetString(553478), 0, StringTable.GetString(553478), 0, StringTable.GetString(556896), 0, StringTable.GetString(893770), 0, StringTable.GetString(556896), 0, StringTable.GetString(892831), 0, StringTable.GetString(894117), 0, _reportSection)
        ReportPrinter.WriteRow(StringTable.GetString(553478), 0, StringTable.GetString(623777), 0, StringTable.GetString(556896), 0, StringTable.GetString(893770), 0, StringTable.GetString(556896), 0, StringTable.GetString(894117), 0, StringTable.GetString(894136), 0, _reportSection)
        ReportPrinter.WriteRow(StringTable.GetString(111410), 0, StringTable.GetString(894155), 0, StringTable.GetString(204463), 0, StringTable.GetString(799531), 0, StringTable.GetString(11433), 0, StringTable.GetString(811639), 0, StringTable.GetString(894166), 0, _reportSection)

        ReportPrinter.ApplyFormatting(_reportSection, 0, 0)

    End Sub

    Private Sub ComputeSampleMeans()

        ' ReDim without Preserve discards earlier ranks and tie counts and sizes each array from 0
        ' to RowCount.
        ReDim _sampleRanks(_data.RowCount)
        ReDim _tieCounts(_data.RowCount)

        If _showFactorNames = 1 Then
            ' Only the first group's values are centred; the group mean is stored in
            ' _varianceValues(0) and each deviation from it in slots 1 to _runCount.
            _runCount = _groupCounts(1)
            ' This guard avoids dividing by zero in the mean below. When the group is empty,
            ' _valueSum and _varianceValues keep their earlier values.
            If _runCount > 0 Then
                _valueSum = 0
                Dim i As Integer
                For i = 1 To _runCount
                    _valueSum = _valueSum + _sampleValues(i)
                    _varianceValues(i) = _sampleValues(i)
                Next i
                ' For sample values 2, 4 and 6 the sum is 12, so slot 0 holds 4 and the loop below
                ' leaves -2, 0 and 2 in slots 1 to 3.
                _varianceValues(0) = _valueSum / _runCount
                For i = 1 To _runCount
                    _varianceValues(i) = _sampleValues(i) - _varianceValues(0)
                Next i
            End If
        Else
            ' On this branch neither _valueSum nor _varianceValues is touched; only the run count
            ' changes.
            _runCount = _tableColumns
        End If
    End Sub

End Class
End Namespace
