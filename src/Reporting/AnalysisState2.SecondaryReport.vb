' Builds a paged text table with one row per sampled item and its correlation, p-value, decision,
' Spearman value and eigenvalue columns, written through ReportPrinter onto the shared _sheet.
' BuildSecondaryReport sets the page layout, prints a header, then loops, filling _rowValues and
' writing a row per pass. When the line counter passes the page limit it reprints the header and
' resets the counter. WriteSecondaryHeader and WriteSecondHeader lay out the same tab ruler and
' four heading rows, so their columns match the data rows.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2

    Private Sub WriteSecondaryHeader()
        ' Each header opens with a new title block, so this method doubles as the page-break
        ' routine for BuildSecondaryReport.
        _sheet.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_sheet)
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ReportPrinter.WriteSection(StringTable.GetString(1305334), StringTable.GetString(1305427), 0, _sheet)
        ' The same tab layout is set in both header writers; it must be applied to the sheet
        ' before the heading rows are written so all eight columns line up.
        ReportPrinter.SetRulerEightTabStops(_rulers(7), 9, 0.5, 2, 2.9, 3.7, 4.5, 5.6, 6.4, 7.2, 7.4, 0, 1, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(7), _sheet)
        ReportPrinter.WriteBlankLine(_sheet)
        ' Each WriteRow call takes eight text and decimal-place pairs; heading rows pass 0
        ' decimals throughout.
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(1305319), 0, StringTable.GetString(800326), 0, "", 0, StringTable.GetString(956296), 0, StringTable.GetString(800326), 0, _sheet)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(201047), 0, StringTable.GetString(83496), 0, "", 0, StringTable.GetString(805532), 0, StringTable.GetString(83496), 0, _sheet)
        ReportPrinter.WriteRow(HeaderText2, 0, "", 0, StringTable.GetString(803074), 0, StringTable.GetString(348075), 0, StringTable.GetString(1303296), 0, StringTable.GetString(956296), 0, StringTable.GetString(348075), 0, StringTable.GetString(1303296), 0, _sheet)
        ReportPrinter.WriteRow(FooterText, 0, StringTable.GetString(623777), 0, StringTable.GetString(201047), 0, StringTable.GetString(817308), 0, StringTable.GetString(1119113) & LegendText & StringTable.GetString(36888), 0, StringTable.GetString(201047), 0, StringTable.GetString(817308), 0, StringTable.GetString(1119113) & LegendText & StringTable.GetString(36888), 0, _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 0, 0)
    End Sub
    Private Sub BuildSecondaryReport()
        _sheet.FirstSectionTitle = 1
        ' Width grows with the sample count, e.g. 3 samples give 7 + 3 = 10.
        ReportSettings.PageLayout.OutputWidth = 7 + _sampleCount
        _rowsPerPage = 10
        ' Starting the counter at _rowsPerPage charges the header block as ten lines against the
        ' page limit.
        _rowsWritten = _rowsPerPage
        ' ReDim without Preserve clears all twelve slots, so no values survive from an earlier
        ' run.
        ReDim _rowValues(11)
        WriteSecondaryHeader()
        LoadFactors()
        ' The loop runs _sampleCount + 1 times, e.g. four passes for three samples.
        For IterationCount = 1 To _sampleCount + 1
            ' ComputePeriodStats runs first on each pass; every value read below is indexed by
            ' _itemIndex as it stands afterwards.
            ComputePeriodStats()
            _sampleSize = ColumnIndices(_itemIndex)
            _rowValues(2) = _sampleSize
            With ReducedModels(_itemIndex)
                _rowValues(3) = ValueFormatter.FormatValue(.Corr, AppraisalFormat.Corr)
                ' Only the first entry of the TProb and Decision arrays is reported.
                _rowValues(4) = ValueFormatter.FormatValue(.TProb(1), AppraisalFormat.PVals)
                _rowValues(5) = .Decision(1)
                _rowValues(6) = ValueFormatter.FormatValue(.Spearman, AppraisalFormat.Corr)
            End With
            _rowValues(7) = ValueFormatter.FormatValue(Eigenvalues(_itemIndex), AppraisalFormat.PVals)
            ' A missing eigenvalue falls to the Else branch, the same as a value at or above the
            ' threshold.
            If Eigenvalues(_itemIndex) <> MissingValue And Eigenvalues(_itemIndex) < AlternateSignificanceThreshold Then
                _rowValues(8) = StringTable.GetString(199614)
            Else
                _rowValues(8) = StringTable.GetString(199621)
            End If
            If _itemIndex = 0 Then
                ' With details on, a blank line before item 0 separates groups and is counted
                ' toward the page total.
                If _showDetails Then
                    ReportPrinter.WriteBlankLine(_sheet)
                    _rowsWritten = _rowsWritten + 1
                End If
            End If
            ' With details off, only the row for item 0 is printed, and only then does the counter
            ' below advance.
            If _showDetails Then
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces, _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _rowValues(7), _decimalPlaces, _rowValues(8), _decimalPlaces, _sheet)
            Else
                If _itemIndex = 0 Then ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces, _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _rowValues(7), _decimalPlaces, _rowValues(8), _decimalPlaces, _sheet)
            End If
            If _showDetails OrElse _itemIndex = 0 Then _rowsWritten = _rowsWritten + 1
            ' With PageLimit 40, the 31st counted line after a header lifts the counter to 41 and
            ' starts a new page.
            If _rowsWritten > ReportSettings.PageLayout.PageLimit Then
                ' No header is reprinted on the last two passes, when IterationCount reaches
                ' _sampleCount or beyond.
                If IterationCount < _sampleCount Then
                    WriteSecondaryHeader()
                    _rowsWritten = _rowsPerPage
                End If
            End If
            ' This runs on every pass, printed or not, so the sample indices move on even when a
            ' row is suppressed.
            TableBuilder.AdvanceCounter(Options.FactorCount, SampleIndices, _pageStarts, _pageEnds)
        Next IterationCount
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteBlankLine(_sheet)
        ' Shared report text is cleared once the table ends so later output starts empty.
        ResultText = ""
        XmlTag = ""
        _footer = ""
    End Sub
    ''' <summary>
    ''' This matches WriteSecondaryHeader except for the section strings and the use of FormatName instead
    ''' of LegendText in both p-value headings.
    ''' </summary>
    Private Sub WriteSecondHeader()
        _sheet.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_sheet)
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ReportPrinter.WriteSection(StringTable.GetString(1305496), StringTable.GetString(1305650), 0, _sheet)
        ReportPrinter.SetRulerEightTabStops(_rulers(7), 9, 0.5, 2, 2.9, 3.7, 4.5, 5.6, 6.4, 7.2, 7.4, 0, 1, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(7), _sheet)
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(1305319), 0, StringTable.GetString(800326), 0, "", 0, StringTable.GetString(956296), 0, StringTable.GetString(800326), 0, _sheet)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(201047), 0, StringTable.GetString(83496), 0, "", 0, StringTable.GetString(805532), 0, StringTable.GetString(83496), 0, _sheet)
        ReportPrinter.WriteRow(HeaderText2, 0, "", 0, StringTable.GetString(803074), 0, StringTable.GetString(348075), 0, StringTable.GetString(1303296), 0, StringTable.GetString(956296), 0, StringTable.GetString(348075), 0, StringTable.GetString(1303296), 0, _sheet)
        ReportPrinter.WriteRow(FooterText, 0, StringTable.GetString(623777), 0, StringTable.GetString(201047), 0, StringTable.GetString(817308), 0, StringTable.GetString(1119113) & FormatName & StringTable.GetString(36888), 0, StringTable.GetString(201047), 0, StringTable.GetString(817308), 0, StringTable.GetString(1119113) & FormatName & StringTable.GetString(36888), 0, _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 0, 0)
    End Sub
End Class
End Namespace
