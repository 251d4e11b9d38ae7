' Writes one report section that compares correlation results for the current cell row, and writes
' nothing when HPosit is zero. It prints a title block and a section title, then a line built from
' the lower and upper bounds of rCorrel, then an eight-column table with three header rows and one
' data row, and ends with a closing note. ApplyFormatting switches between (1, 1) for headings and
' (0, 0) for body text. The shared fields _rangeText, _footer, _rowValues and _rulers(15) are
' overwritten on every call.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014


    Private Sub WriteCorrelationComparison()


        ' The early exit skips everything, including the title block.
        If _cellRow.HPosit = 0 Then Exit Sub
        _document.TitleRuler = _rulers(2)
        ReportPrinter.WriteTitleBlock(_document)
        ' _rangeText holds the bound text so it can be placed inside the line written below.
        _rangeText = StringTable.GetString(1197244) & _cellRow.rCorrel.LowBound & StringTable.GetString(1197261) & _cellRow.rCorrel.UpBound
        _footer = StringTable.GetString(962660)
        ReportPrinter.ApplyTabStops(_rulers(1), _document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        _document.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1197286), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(1195825) & _rangeText & StringTable.GetString(1195834) & _footer, 0, _document)
        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ' ApplyRulerPreset fills _rulers(15) from these ten widths, and it must run before
        ' ApplyTabStops reads that ruler.
        Dim W As Double() = {0, 0.5, 1.7, 0.9, 0.9, 0.9, 0.9, 0.9, 0.3, 0.8}
        ReportPrinter.ApplyRulerPreset(4, W, _rulers(15))
        ReportPrinter.ApplyTabStops(_rulers(15), _document)
        ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(553478), 0, StringTable.GetString(951696), 0, StringTable.GetString(84070), 0, StringTable.GetString(951715), 0, StringTable.GetString(84133), 0, StringTable.GetString(1195853), 0, StringTable.GetString(800326), 0, _document)
        ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(824648), 0, StringTable.GetString(1194612), 0, StringTable.GetString(892861), 0, StringTable.GetString(1194612), 0, StringTable.GetString(892861), 0, StringTable.GetString(892861), 0, StringTable.GetString(1164498), 0, _document)
        ' The last header cell wraps _calcState.txtMVar between two table strings.
        ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(1195959), 0, StringTable.GetString(340278), 0, StringTable.GetString(799963), 0, StringTable.GetString(340278), 0, StringTable.GetString(799963), 0, StringTable.GetString(799963), 0, StringTable.GetString(947594) & _calcState.txtMVar & StringTable.GetString(233983), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        ' ReDim gives indexes 0 to 8; index 0 stays unused, and indexes 1 to 8 feed the eight
        ' cells of the row.
        ReDim _rowValues(8)
        _rowValues(1) = StringTable.GetString(1194675)
        ' Average cells use TsFormat, the correlation and PValue cells use ProbFormat, and cell 8
        ' is the raw Decision text.
        _rowValues(2) = ValueFormatter.FormatValue(_cellRow.ConfidenceData.CI.Value, _cellRow.ValueFormat)
        _rowValues(3) = ValueFormatter.FormatValue(_cellRow.values.Average, _cellRow.TsFormat)
        _rowValues(4) = ValueFormatter.FormatValue(_cellRow.values.Pop_Correl, _cellRow.ProbFormat)
        _rowValues(5) = ValueFormatter.FormatValue(_cellRow.valuesComp.Average, _cellRow.TsFormat)
        _rowValues(6) = ValueFormatter.FormatValue(_cellRow.valuesComp.Pop_Correl, _cellRow.ProbFormat)
        _rowValues(7) = ValueFormatter.FormatValue(_cellRow.rCorrel.PValue, _cellRow.ProbFormat)
        _rowValues(8) = _cellRow.rCorrel.Decision

        ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _document)
        ReportPrinter.WriteBlankLine(_document)
        ' The closing line and two blank lines separate this table from whatever the report writes
        ' next.
        ReportPrinter.WriteCells(StringTable.GetString(1194736), 0, _document)
        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.WriteBlankLine(_document)

    End Sub


End Class
End Namespace
