' Writes a correlation-estimates table to the report document, driven by two flags on _cellRow. A
' header block is written when either flag is set, then one data row per set flag, for Density and
' for ProbGreater. Each row is built in the shared _rowValues array and holds a label, both
' statistics, the estimate, its bounds and the interval width. The table closes with two blank
' lines.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

    ' Output
    Private Sub WriteCorrelationEstimates()

        ' Output the Tables
        If _cellRow.CorrReportType Or _cellRow.CorrTestOfSignificance Then

            ' Set the column widths
            ReportSettings.PageLayout.OutputWidth = 9

            ' Construct the titles
            _document.TitleRuler = _rulers(2)
            ' TitleRuler is set first, so the title block uses ruler 2 rather than the tab stops
            ' applied next.
            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            _document.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(733629), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ' Ruler 13 gets its widths here, and its tab stops must be applied before the header
            ' rows so their cells line up with the data rows below.
            ReportPrinter.ApplyRulerPreset(0, New Double() {0, 0.5, 2.2, 0.9, 0.9, 0.9, 0.9, 0.9, 0.5, 0.6}, _rulers(13))
            ReportPrinter.ApplyTabStops(_rulers(13), _document)
            ReportPrinter.WriteRow(StringTable.GetString(840363), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(553478), 0, StringTable.GetString(84070) & _cellRow.RowName, 0, StringTable.GetString(84133) & _cellRow.RowName, 0, StringTable.GetString(840363), 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(1195885), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(237591), 0, StringTable.GetString(1195906), 0, StringTable.GetString(1195906), 0, StringTable.GetString(1195921), 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(1195938), 0, StringTable.GetString(1194650), 0, StringTable.GetString(1194655), 0, StringTable.GetString(1197158), 0, StringTable.GetString(1197169), 0, StringTable.GetString(1197169), 0, StringTable.GetString(105117), 0, _document)
            ' Resetting formatting confines the earlier ApplyFormatting settings to the title and
            ' header rows.
            ReportPrinter.ApplyFormatting(_document, 0, 0)

        End If

        If _cellRow.CorrReportType Then

            ' ReDim clears elements 1 to 7, with index 0 unused, so a skipped width cell prints
            ' empty.
            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1197180)


            _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
            _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
            _rowValues(4) = ValueFormatter.FormatValue(_cellRow.Density.Value, _cellRow.EstimateFormat)
            _rowValues(5) = ValueFormatter.FormatValue(_cellRow.Density.Lower, _cellRow.EstimateFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_cellRow.Density.Upper, _cellRow.EstimateFormat)

            ' Width is computed only when neither bound equals -1.7E+308; for example, Lower 0.2
            ' and Upper 0.5 give 0.3, formatted with EstimateFormat.
            If _cellRow.Density.Lower <> -1.7E+308 And _cellRow.Density.Upper <> -1.7E+308 Then
                _rowValues(7) = ValueFormatter.FormatValue(_cellRow.Density.Upper - _cellRow.Density.Lower, _cellRow.EstimateFormat)
            End If

            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
        End If


        If _cellRow.CorrTestOfSignificance Then

            ' Without this clearing, a width left in element 7 by the density row would print in
            ' this row when its own width is skipped.
            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1197213)


            _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
            _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
            ' Same layout as the density row, filled from ProbGreater instead of Density.
            _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ProbGreater.Value, _cellRow.EstimateFormat)
            _rowValues(5) = ValueFormatter.FormatValue(_cellRow.ProbGreater.Lower, _cellRow.EstimateFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_cellRow.ProbGreater.Upper, _cellRow.EstimateFormat)

            If _cellRow.ProbGreater.Lower <> -1.7E+308 And _cellRow.ProbGreater.Upper <> -1.7E+308 Then
                _rowValues(7) = ValueFormatter.FormatValue(_cellRow.ProbGreater.Upper - _cellRow.ProbGreater.Lower, _cellRow.EstimateFormat)
            End If

            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
        End If

        ' End the Tables
        If _cellRow.CorrReportType Or _cellRow.CorrTestOfSignificance Then
            ' Matches the opening condition, so the blank lines appear only when a table was
            ' written.
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteBlankLine(_document)
        End If

    End Sub

End Class
End Namespace
