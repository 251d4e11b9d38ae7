' Writes the report section for sales removed from the analysis, in one of two ways chosen by
' RemovedSaleCount. With no removed sales, it prints a title block, the active exclusion criteria
' (or a single fallback line when none applies) and a closing line. Otherwise it loops over
' RemovedValues and writes one row per sale, writing a header with criteria and column headings
' before the first row and again whenever the page limit is passed. The _sectionState field is the
' flag linking the rows to the headers. Both paths share _sheet, _rulers and the tab-stop setup,
' and both end with two blank lines.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2

    'Class level variable

    Private Sub WriteExcludedSales()
        Dim lsGroup As String

        ' Zero or any negative count takes the empty branch, so the loop below only runs for a
        ' count of at least 1.
        If RemovedSaleCount < 1 Then
            ReportSettings.PageLayout.OutputWidth = 9
            _sheet.FirstSectionTitle = 1
            _sheet.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            ' The ruler is configured first and only then applied to the sheet, so ApplyTabStops
            ' must follow SetRulerSixTabStops.
            ReportPrinter.SetRulerSixTabStops(_rulers(8), 4, 0.5, 3.5, 4.5, 5, 6, 7, 8, 0, 1, 1, 0, 0, 0, 0)
            ReportPrinter.ApplyTabStops(_rulers(8), _sheet)
            ReportPrinter.WriteSection(StringTable.GetString(1298363), StringTable.GetString(747889), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
            ReportPrinter.ApplyFormatting(_sheet, 0, 0)
            ' VB's Or evaluates all three tests. If any criterion is active, a heading is followed
            ' by one line per active criterion. Otherwise a single fallback line is written
            ' instead.
            If RatioBoundary.MinRatioFlag = 1 Or RatioBoundary.MaxRatioFlag = 1 Or Group = 1 Then
                ReportPrinter.WriteCells(StringTable.GetString(1298408), 0, _sheet)
                If RatioBoundary.MinRatioFlag = 1 Then
                    ReportPrinter.WriteCells(StringTable.GetString(1298493) & RatioBoundary.MinRatio, 0, _sheet)
                End If
                If RatioBoundary.MaxRatioFlag = 1 Then
                    ReportPrinter.WriteCells(StringTable.GetString(1298556) & RatioBoundary.MaxRatio, 0, _sheet)
                End If
                If Group = 1 Then
                    ' Median is inserted twice, between three fixed string pieces.
                    ReportPrinter.WriteCells(StringTable.GetString(1298619) & Median & StringTable.GetString(1298694) & Median & StringTable.GetString(1298733), 0, _sheet)
                End If 'end If Group = 1 Then
            Else
                ReportPrinter.WriteCells(StringTable.GetString(1298748), 0, _sheet)
            End If 'END If RatioBoundary.MinRatioFlag = 1 Or RatioBoundary.MaxRatioFlag = 1 Or Group = 1 Then
            ReportPrinter.WriteBlankLine(_sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1298863), 0, _sheet)
        Else
            _sheet.FirstSectionTitle = 1
            ' A value of 0 means the header is still owed before the next row. It becomes 1 once
            ' the header is written.
            _sectionState = 0
            ' Rounding doubles as the loop index. RemovedValues is read from 1 to RemovedSaleCount, so
            ' element 0 is never used and the array needs at least RemovedSaleCount + 1 elements.
            For Rounding = 1 To RemovedSaleCount
                ' True on the first iteration and after any reset following a page-limit overrun.
                If _sectionState = 0 Then
                    _sheet.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_sheet)
                    ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                    ReportPrinter.SetRulerSixTabStops(_rulers(8), 4, 0.5, 1.2, 2.5, 3.4, 6, 7, 8, 0, 0, 0, 0, 0, 0, 0)
                    ReportPrinter.ApplyTabStops(_rulers(8), _sheet)
                    ReportPrinter.WriteSection(StringTable.GetString(1298363), StringTable.GetString(747889), 0, _sheet)
                    ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                    ReportPrinter.WriteBlankLine(_sheet)
                    ReportPrinter.WriteCells(StringTable.GetString(1298408), 0, _sheet)
                    If RatioBoundary.MinRatioFlag = 1 Then
                        ReportPrinter.WriteCells(StringTable.GetString(1298493) & RatioBoundary.MinRatio, 0, _sheet)
                    End If
                    If RatioBoundary.MaxRatioFlag = 1 Then
                        ReportPrinter.WriteCells(StringTable.GetString(1298556) & RatioBoundary.MaxRatio, 0, _sheet)
                    End If
                    If Group = 1 Then
                        ReportPrinter.WriteCells(StringTable.GetString(1298619) & Median & StringTable.GetString(1298694) & Median & StringTable.GetString(1298733), 0, _sheet)
                    End If 'end If Group = 1 Then
                    ReportPrinter.WriteBlankLine(_sheet)
                    ReportPrinter.WriteCells(StringTable.GetString(1298914), 0, _sheet)
                    ReportPrinter.WriteBlankLine(_sheet)
                    ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                    ' With _showDetails, the layout has four columns, including the group and a
                    ' factor heading. Without it, the group column is dropped and the ruler is
                    ' narrowed so three columns line up.
                    If _showDetails Then
                        ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(830514), 0, "", 0, _sheet)
                        ReportPrinter.WriteCells(StringTable.GetString(1299068), 0, ColumnWriter.FormatFactor(Factors2(1), Cell, 0), 0, StringTable.GetString(824648), 0, StringTable.GetString(879240), 0, _sheet)
                    Else
                        ReportPrinter.SetRulerSixTabStops(_rulers(8), 4, 0.5, 1.2, 2.1, 5, 6, 7, 8, 0, 0, 0, 0, 0, 0, 0)
                        ReportPrinter.ApplyTabStops(_rulers(8), _sheet)
                        ReportPrinter.WriteCells("", 0, StringTable.GetString(830514), 0, "", 0, _sheet)
                        ReportPrinter.WriteCells(StringTable.GetString(1299068), 0, StringTable.GetString(824648), 0, StringTable.GetString(879240), 0, _sheet)
                    End If
                    ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                    _sectionState = 1
                End If
                ' ReDim clears the previous row's values. Slots 1 to 4 are used and slot 0 is left
                ' empty.
                ReDim _rowValues(4)
                _rowValues(1) = ValueFormatter.FormatValue(RemovedValues(Rounding).Row, ReportSettings.NumberFormats(0))
                _rowValues(2) = RemovedValues(Rounding).Group
                ' The ratio is scaled before formatting. For example, a RatioValue of 0.95 with
                ' _scaleFactor 100 is formatted as 95 under the RatioStats format.
                _rowValues(3) = ValueFormatter.FormatValue(_scaleFactor * RemovedValues(Rounding).RatioValue, AppraisalFormat.RatioStats)
                ' If both reasons are present, they are joined with a separator. If only one is
                ' present, it is used alone.
                If RemovedValues(Rounding).Reason1 <> "" Then
                    lsGroup = RemovedValues(Rounding).Reason1
                    If RemovedValues(Rounding).Reason2 <> "" Then
                        lsGroup = lsGroup & StringTable.GetString(1299079) & RemovedValues(Rounding).Reason2
                    End If
                Else
                    If RemovedValues(Rounding).Reason2 <> "" Then
                        lsGroup = RemovedValues(Rounding).Reason2
                    End If
                End If 'end If RemovedValues
                _rowValues(4) = lsGroup
                ' This choice must match the header layout chosen above, so both places depend on
                ' the same _showDetails value.
                If _showDetails Then
                    ReportPrinter.WriteCells(_rowValues(1), 2, _rowValues(2), 2, _rowValues(3), 2, _rowValues(4), 2, _sheet)
                Else
                    ReportPrinter.WriteCells(_rowValues(1), 2, _rowValues(3), 2, _rowValues(4), 2, _sheet)
                End If
                ' The check runs after the row is written. If the page has gone past the limit,
                ' the next sale's row is preceded by a fresh header.
                If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
                    _sectionState = 0
                End If
            Next
        End If
        ' Both branches end the section with these two blank lines.
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteBlankLine(_sheet)
    End Sub

End Class
End Namespace
