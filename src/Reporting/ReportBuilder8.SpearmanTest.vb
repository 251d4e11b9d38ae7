' Writes the Spearman rank correlation section of a report into _document. It first fills
' _regression.Spearman, then writes a title and a column header, then one result row whose cells
' are formatted from that value. IsCompact picks between two layouts: zero gives a seven-column
' row that includes N - 2, and any other value gives a six-column row whose label and statistics
' also use Amount. Tab stops from _rulers are applied before the rows they align, and each result
' row is staged in _rowValues2 before it is written.
Namespace Reporting
Friend NotInheritable Partial Class ReportBuilder8

    'Spearman rank correlation test report.
    Private Sub WriteSpearmanTest()

        'First, compute the Spearman correlation.
        Call RegressionMethods.ComputeSpearmanCorrelation(CInt(_regression.N), _regression.WP, DataY, DataRanks, DataX, _regression.Spearman)

        'Make the report title.
        ReportSettings.PageLayout.OutputWidth = 8
        ' Because Step is reset to 0 here, the header block below runs every time this section is
        ' written.
        [Step] = 0
        _document.FirstSectionTitle = 1

        If [Step] = 0 Then
            ' Ruler 6 lays out the title block, and ruler 1 then sets the tab stops for the
            ' section title.
            _document.TitleRuler = _rulers(6)
            Call ProgressReporter.DoEvents()
            Call ReportPrinter.WriteTitleBlock(_document)
            Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
            Call ReportPrinter.ApplyFormatting(_document, 1, 1)

            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(957651), 0, _document)

            Call ReportPrinter.ApplyFormatting(_document, 0, 0)

            ' Each header layout has the same number of columns as the result row written later in
            ' the matching branch.
            If IsCompact = 0 Then
                Call ReportPrinter.WriteCells(StringTable.GetString(957482), 0, _document)
                Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                Call ReportPrinter.ApplyTabStops(_rulers(26), _document)
                Call ReportPrinter.WriteBlankLine(_document)
                Call ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(956296), 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(796544), 0, _document)
                ' The last header cell shows Offset, which is the same threshold the result row
                ' compares its p-value against.
                Call ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(201047), 0, StringTable.GetString(623777), 0, StringTable.GetString(821278), 0, StringTable.GetString(800643), 0, StringTable.GetString(817308), 0, StringTable.GetString(913744) & CStr(Offset) & StringTable.GetString(233983), 0, _document)
                Call ReportPrinter.ApplyFormatting(_document, 0, 0)
            Else
                ' The compact heading appends Amount, which is also passed to the compact
                ' computation below.
                Call ReportPrinter.WriteCells(StringTable.GetString(957501) & CStr(Amount), 0, _document)
                Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                Call ReportPrinter.ApplyTabStops(_rulers(30), _document)
                Call ReportPrinter.WriteCells("", 0, StringTable.GetString(957728), 0, _document)
                Call ReportPrinter.ApplyTabStops(_rulers(28), _document)
                Call ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(956296), 0, "", 0, "", 0, "", 0, StringTable.GetString(796544), 0, _document)
                Call ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(201047), 0, StringTable.GetString(623777), 0, StringTable.GetString(797137), 0, StringTable.GetString(817308), 0, StringTable.GetString(913744) & CStr(Offset) & StringTable.GetString(233983), 0, _document)
                Call ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If
        End If

        [Step] = [Step] + 1

        If IsCompact = 0 Then
            ' This fills SpearmanTValue and PStatistic from N, DisplayMode and the correlation,
            ' and they become cells 5 and 6 of the row.
            Call RegressionMethods.ComputeCorrelationBounds(_regression.N, DisplayMode, _regression.Spearman, SpearmanTValue, PStatistic)
            ' Resizing gives indices 0 to 8 and clears earlier values, but only slots 1 to 7 are
            ' written.
            ReDim _rowValues2(8)
            ' DisplayMode picks the row label and is the same value passed to the computation
            ' above. Any value other than 0 or 1 gets the third label.
            Select Case DisplayMode
                Case 0
                    _rowValues2(1) = StringTable.GetString(957591)
                Case 1
                    _rowValues2(1) = StringTable.GetString(957602)
                Case Else
                    _rowValues2(1) = StringTable.GetString(957613)
            End Select
            _rowValues2(2) = ValueFormatter.FormatValue(_regression.Spearman, _regression.FmtB)
            _rowValues2(3) = _regression.N
            ' The fourth cell is N minus 2, so N = 10 shows 8.
            _rowValues2(4) = _regression.N - 2
            _rowValues2(5) = ValueFormatter.FormatValue(SpearmanTValue, _regression.FmtT)
            _rowValues2(6) = ValueFormatter.FormatValue(PStatistic, _regression.FmtPr)
            ' A p-value of -1.7E+308 leaves the verdict cell blank. Otherwise, with Offset 0.05, p
            ' = 0.03 gives string 199614 and p = 0.2 gives string 199621. A p-value equal to
            ' Offset takes the first string.
            If PStatistic <> -1.7E+308 Then
                If PStatistic <= Offset Then
                    _rowValues2(7) = StringTable.GetString(199614)
                Else
                    _rowValues2(7) = StringTable.GetString(199621)
                End If
            Else
                _rowValues2(7) = ""
            End If
            Call ReportPrinter.WriteRow(_rowValues2(1), 0, _rowValues2(2), 0, _rowValues2(3), 0, _rowValues2(4), 0, _rowValues2(5), 0, _rowValues2(6), 0, _rowValues2(7), 0, _document)
        Else
            ' The compact variant passes Amount in and gets TValue and PValue back.
            Call RegressionMethods.ComputeCorrelationDifferenceStatistic(_regression.N, DisplayMode, _regression.Spearman, Amount, TValue, PValue)
            ReDim _rowValues2(8)
            Select Case DisplayMode
                Case 0
                    _rowValues2(1) = StringTable.GetString(957624) & CStr(Amount)
                Case 1
                    _rowValues2(1) = StringTable.GetString(957633) & CStr(Amount)
                Case Else
                    _rowValues2(1) = StringTable.GetString(957642) & CStr(Amount)
            End Select
            _rowValues2(2) = ValueFormatter.FormatValue(_regression.Spearman, _regression.FmtB)
            ' No N - 2 cell is written here, which keeps the row at the six columns of the compact
            ' header.
            _rowValues2(3) = _regression.N
            _rowValues2(4) = ValueFormatter.FormatValue(TValue, _regression.FmtT)
            _rowValues2(5) = ValueFormatter.FormatValue(PValue, _regression.FmtPr)
            ' This uses the same sentinel and Offset rule as the full layout, but puts the verdict
            ' in cell 6.
            If PValue <> -1.7E+308 Then
                If PValue <= Offset Then
                    _rowValues2(6) = StringTable.GetString(199614)
                Else
                    _rowValues2(6) = StringTable.GetString(199621)
                End If
            Else
                _rowValues2(6) = ""
            End If
            Call ReportPrinter.WriteRow(_rowValues2(1), 0, _rowValues2(2), 0, _rowValues2(3), 0, _rowValues2(4), 0, _rowValues2(5), 0, _rowValues2(6), 0, _document)
        End If

        ' Two blank lines close the section and separate it from whatever is written next.
        Call ReportPrinter.WriteBlankLine(_document)
        Call ReportPrinter.WriteBlankLine(_document)

    End Sub

End Class
End Namespace
