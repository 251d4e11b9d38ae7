' Writes the regression section of a report: a header, one formatted row per pass over the
' samples, an optional block of statement lines, and closing blank lines. On each pass,
' WriteRegressionSection fills the shared _rowValues array from the CandidateModels entry at
' _itemIndex. When _showDetails is off, it prints only the pass where _itemIndex is 0. Page breaks
' compare _rowsWritten with PageLimit and reset the count to _rowsPerPage after each new header.
' WriteTitleBlock prints the title, the section heading and four column-heading rows aligned by
' the tab stops of _rulers(7).
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2

	' *************
	' ** PRIVATE **
	' *************

	Private Sub WriteRegressionSection()
        _sheet.FirstSectionTitle = 1
        'Heading 1 is only title needed, print just 9 lines
        ReportSettings.PageLayout.OutputWidth = 9 + _sampleCount
        If Attempt Then
            'Add extra 9 lines for the Groups statement (2 rows) and Variables statement (3 rows)
            ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 9
        End If

        _rowsPerPage = 13
        ' Starting the count at _rowsPerPage counts the header lines as used, so the page-limit
        ' test covers them.
        _rowsWritten = _rowsPerPage
        ' ReDim without Preserve resets all twelve slots (0 to 11), so slots 1 and 11, which the
        ' loop never fills, are written out empty.
        ReDim _rowValues(11)
        WriteReportHeader()
        LoadFactors()

        ' This runs _sampleCount + 1 passes, so 3 samples give 4 rows.
        For IterationCount = 1 To _sampleCount + 1
            ComputePeriodStats()
            ' _itemIndex picks both the column index and the candidate model, so every value in
            ' one row comes from the same entry.
            _sampleSize = ColumnIndices(_itemIndex)
            _rowValues(2) = _sampleSize
            _rowValues(3) = ValueFormatter.FormatValue(CandidateModels(_itemIndex).Corr, AppraisalFormat.Corr)
            _rowValues(4) = ValueFormatter.FormatValue(CandidateModels(_itemIndex).Beta(1), AppraisalFormat.PRB)
            _rowValues(5) = ValueFormatter.FormatValue(CandidateModels(_itemIndex).SeBeta(1), AppraisalFormat.PRB)
            _rowValues(6) = ValueFormatter.FormatValue(CandidateModels(_itemIndex).TValue(1), AppraisalFormat.TestStats)
            _rowValues(7) = ValueFormatter.FormatValue(CandidateModels(_itemIndex).TProb(1), AppraisalFormat.PVals)
            _rowValues(8) = CandidateModels(_itemIndex).Decision(1)
            _rowValues(9) = ValueFormatter.FormatValue(CandidateModels(_itemIndex).BetaLCL(1), AppraisalFormat.PRB)
            _rowValues(10) = ValueFormatter.FormatValue(CandidateModels(_itemIndex).BetaUCL(1), AppraisalFormat.PRB)

            ' In detail mode a blank line goes before the first item, and it is counted like a
            ' printed row.
            If _itemIndex = 0 AndAlso _showDetails Then
                ReportPrinter.WriteBlankLine(_sheet)
                _rowsWritten += 1
            End If

            If _showDetails Then
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces, _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _rowValues(7), _decimalPlaces, _rowValues(8), _decimalPlaces, _rowValues(9), _decimalPlaces, _rowValues(10), _decimalPlaces, _rowValues(11), _decimalPlaces, _sheet)
            Else
                If _itemIndex = 0 Then
                    Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces, _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _rowValues(7), _decimalPlaces, _rowValues(8), _decimalPlaces, _rowValues(9), _decimalPlaces, _rowValues(10), _decimalPlaces, _rowValues(11), _decimalPlaces, _sheet)
                End If
            End If

            ' This counts a line only on passes that printed a row, so not when _showDetails is
            ' off and _itemIndex is not 0.
            If _showDetails OrElse _itemIndex = 0 Then _rowsWritten += 1

            If _rowsWritten > ReportSettings.PageLayout.PageLimit Then
                ' Only passes before the last two can start a new page. With _sampleCount 4,
                ' passes 4 and 5 never print a header, even past the limit.
                If IterationCount < _sampleCount Then
                    WriteReportHeader()
                    _rowsWritten = _rowsPerPage
                End If
            End If

            ' The counter advances only after the row is printed, so each row uses the state from
            ' before the advance.
            TableBuilder.AdvanceCounter(Options.FactorCount, SampleIndices, _pageStarts, _pageEnds)
        Next

        If Attempt Then
            ' This reserves 9 lines for the statements. With PageLimit 60, a count of 52 is over
            ' 51, so the statements start on a new title block.
            If _rowsWritten > ReportSettings.PageLayout.PageLimit - 9 Then
                'If allow for both group and variable statement is more than bottom margin, print on next page
                ReportPrinter.WriteTitleBlock(_sheet)
            Else
                ReportPrinter.WriteBlankLine(_sheet)
            End If
            ' The eight statement lines are printed in this fixed order.
            ReportPrinter.WriteCells(StringTable.GetString(1303368), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1303538), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1303756), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1303946), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1304053), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1304227), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1304451), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1304540), 0, _sheet)
        End If

        'Blank line that is accounted for in linehite statement
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteBlankLine(_sheet)

        'Flag for blank line between sections
        ResultText = ""
        XmlTag = ""
        _footer = ""
	End Sub

	Private Sub WriteTitleBlock()
        ' The title uses _rulers(1), set before any output.
        _sheet.TitleRuler = _rulers(1)
        'Add title
        ReportPrinter.WriteTitleBlock(_sheet)
        ' Formatting is switched on for the heading only and reset to 0, 0 right after it.
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ReportPrinter.WriteSection(StringTable.GetString(1304686), StringTable.GetString(1304686), 0, _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 0, 0)

        ReportPrinter.WriteCells(StringTable.GetString(1303032), 0, _sheet)
        ReportPrinter.WriteCells(StringTable.GetString(1303115), 0, _sheet)
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ' This sets tab positions from 0.5 to 5.7 on _rulers(7), which must be applied before the
        ' heading rows so their columns line up.
        ReportPrinter.SetRulerSixTabStops(_rulers(7), 11, 0.5, 2.0, 3.0, 3.9, 4.8, 5.5, 5.7, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(7), _sheet)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(956296), 0, StringTable.GetString(800326), 0, _sheet)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(805532), 0, StringTable.GetString(83496), 0, _sheet)
        ReportPrinter.WriteRow(HeaderText2, 0, "", 0, StringTable.GetString(956296), 0, StringTable.GetString(348075), 0, StringTable.GetString(1303296), 0, _sheet)
        ' The last cell of the final heading row joins NoteText between two string-table pieces.
        ReportPrinter.WriteRow(FooterText, 0, StringTable.GetString(623777), 0, StringTable.GetString(201047), 0, StringTable.GetString(817308), 0, StringTable.GetString(1119113) + NoteText + StringTable.GetString(36888), 0, _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 0, 0)
    End Sub

End Class
End Namespace
