' Writes one report sheet that compares a reference estimate with a comparison estimate, using a
' confidence interval, but only when `_cellRow` has pairs. A title block comes first, then a
' section title and a line holding the interval bounds. Three header rows and one row of formatted
' values follow, all laid out on ruler 12, and a closing line ends the sheet. The method reads
' `_cellRow` and `_calcState` and writes into the shared `_document`. Tab stops must be set before
' the rows that rely on them.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

    Private Sub BuildSheet()
        ' When `PairCount` is zero, nothing is written at all, not even the title block.
        If _cellRow.PairCount <> 0 Then
            _document.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_document)
            ' `LowBound` and `UpBound` are joined with table strings into `_rangeText`, which is
            ' reused in the cell text written below.
            _rangeText = StringTable.GetString(1195686) & _cellRow.ConfidenceData.LowBound & StringTable.GetString(1195707) & _cellRow.ConfidenceData.UpBound
            _footer = StringTable.GetString(962660)
            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ' The 1,1 setting wraps the section title and, later, the header rows; 0,0 restores
            ' the setting used for the other lines.
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            _document.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1195736), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(1195825) & _rangeText & StringTable.GetString(1195834) & _footer, 0, _document)
            ReportPrinter.WriteBlankLine(_document)

            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ' The ten widths must be loaded into ruler 12 before `ApplyTabStops`, or the rows
            ' would use the earlier stops.
            ReportPrinter.ApplyRulerPreset(4, New Double() {0.0#, 0.5, 1.7, 0.9, 0.9, 0.9, 0.9, 0.9, 0.3, 0.8}, _rulers(12))
            ReportPrinter.ApplyTabStops(_rulers(12), _document)
            ' These three rows stack into headings for eight columns; the third line of the last
            ' column includes `AlphaText`.
            ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(915714), 0, StringTable.GetString(951696), 0, StringTable.GetString(84070), 0,
                                     StringTable.GetString(951715), 0, StringTable.GetString(84133), 0, StringTable.GetString(1195853), 0, StringTable.GetString(800326), 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(808044), 0, StringTable.GetString(1194612), 0, StringTable.GetString(892861), 0,
                                     StringTable.GetString(1194612), 0, StringTable.GetString(892861), 0, StringTable.GetString(892861), 0, StringTable.GetString(1164498), 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(1195864), 0, StringTable.GetString(340278), 0, StringTable.GetString(799963), 0,
                                     StringTable.GetString(340278), 0, StringTable.GetString(799963), 0, StringTable.GetString(799963), 0,
                                     StringTable.GetString(947594) & _calcState.AlphaText & StringTable.GetString(233983), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)

            ' `ReDim` discards old values and gives indices 0 to 8; index 0 stays unused, and 1 to
            ' 8 fill the eight cells in order.
            ReDim _rowValues(8)
            _rowValues(1) = StringTable.GetString(1194675)
            _rowValues(2) = ValueFormatter.FormatValue(_cellRow.ConfidenceData.CI.Value, _cellRow.ValueFormat)
            ' Test statistics use `TsFormat`, while the p-values at indices 4, 6 and 7 share
            ' `ProbFormat`.
            _rowValues(3) = ValueFormatter.FormatValue(_cellRow.ReferenceEstimate.TestStat, _cellRow.TsFormat)
            _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ReferenceEstimate.ProbValue, _cellRow.ProbFormat)
            _rowValues(5) = ValueFormatter.FormatValue(_cellRow.ComparisonEstimate.TestStat, _cellRow.TsFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_cellRow.ComparisonEstimate.ProbValue, _cellRow.ProbFormat)
            _rowValues(7) = ValueFormatter.FormatValue(_cellRow.ConfidenceData.PValue, _cellRow.ProbFormat)
            ' `Decision` is placed as it is, with no formatting.
            _rowValues(8) = _cellRow.ConfidenceData.Decision
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0,
                                     _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteCells(StringTable.GetString(1194736), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteBlankLine(_document)
        End If
    End Sub
End Class
End Namespace
