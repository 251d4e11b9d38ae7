' Writes a censoring summary into _reportTable as two sections. The first section has two heading
' rows, then a row of missing-row counts, one row for each of four categories of failed or
' censored data, and a totals row. The second section lists one average per variable.
' ApplyFormatting(…, 1, 1) comes before each block of headings, and ApplyFormatting(…, 0, 0) comes
' before the data rows under them.
Namespace Reporting
    Partial Friend NotInheritable Class ScatterPlotBuilder2

        Private Sub FillReport()
            ' The output width grows with the replicate count, so three replicates give 9 + 3 =
            ' 12.
            ReportSettings.PageLayout.OutputWidth = 9 + ReplicateCount
            NoteWriter.AppendText(_panel.RichTextBox_Notes, Labels2(88))
            _reportTable.TitleRuler = Rulers(5)
            ReportPrinter.WriteTitleBlock(_reportTable)
            ' Tab stops are set from Rulers(1) for the title block, then from Rulers(8) for the
            ' summary table.
            ReportPrinter.ApplyTabStops(Rulers(1), _reportTable)
            ReportPrinter.ApplyFormatting(_reportTable, 1, 1)
            _reportTable.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(Labels2(88), 0, _reportTable)
            ReportPrinter.ApplyTabStops(Rulers(8), _reportTable)
            ReportPrinter.ApplyFormatting(_reportTable, 1, 1)
            ' Two heading rows sit above the table, and the first of them puts _variableNames(1)
            ' over the last two columns.
            ReportPrinter.WriteRow(Labels2(3), 0, "", 0, "", 0, _variableNames(1), 0, _variableNames(1), 0, _reportTable)
            ReportPrinter.WriteRow(Labels2(4), 0, StringTable.GetString(143770), 0, Labels2(5), 0, Labels2(6), 0, Labels2(7), 0, _reportTable)
            ReportPrinter.ApplyFormatting(_reportTable, 0, 0)
            ' This missing-rows line has only a label and a count, with no totals or time range.
            ReportPrinter.WriteCells(StringTable.GetString(1172386), 0, CensorSettings.NumRowsMissing, ColumnWidth, _reportTable)

            ' Min and max columns are formatted only when the summed count is positive, so an
            ' empty category gets a shorter row with no time range. The three censoring rows below
            ' follow the same rule.
            If CensorSettings.SumFailedCount > 0 Then
                ReportPrinter.WriteRow(Labels2(9), 0, CensorSettings.NumRowsFail, 0, CensorSettings.SumFailedCount, ColumnWidth, ValueFormatter.FormatValue(CensorSettings.TMinFail, DataName), ColumnWidth, ValueFormatter.FormatValue(CensorSettings.TMaxFail, DataName), ColumnWidth, _reportTable)
            Else
                ReportPrinter.WriteCells(Labels2(9), 0, CensorSettings.NumRowsFail, 0, CensorSettings.SumFailedCount, ColumnWidth, _reportTable)
            End If

            If CensorSettings.SumCensorCount > 0 Then
                ReportPrinter.WriteRow(Labels2(19), 0, CensorSettings.NumRowsCensor, ColumnWidth, CensorSettings.SumCensorCount, ColumnWidth, ValueFormatter.FormatValue(CensorSettings.TMinCensor, DataName), ColumnWidth, ValueFormatter.FormatValue(CensorSettings.TMaxCensor, DataName), ColumnWidth, _reportTable)
            Else
                ReportPrinter.WriteCells(Labels2(19), 0, CensorSettings.NumRowsCensor, ColumnWidth, CensorSettings.SumCensorCount, ColumnWidth, _reportTable)
            End If

            If CensorSettings.SumLeftCensorCount > 0 Then
                ReportPrinter.WriteRow(Labels2(18), 0, CensorSettings.NumLeftCensorRows, ColumnWidth, CensorSettings.SumLeftCensorCount, ColumnWidth, ValueFormatter.FormatValue(CensorSettings.TMinLCensor, DataName), ColumnWidth, ValueFormatter.FormatValue(CensorSettings.TMaxLCensor, DataName), ColumnWidth, _reportTable)
            Else
                ReportPrinter.WriteCells(Labels2(18), 0, CensorSettings.NumLeftCensorRows, ColumnWidth, CensorSettings.SumLeftCensorCount, ColumnWidth, _reportTable)
            End If

            If CensorSettings.SumIntCensorCount > 0 Then
                ReportPrinter.WriteRow(Labels2(20), 0, CensorSettings.NumIntCensorRows, ColumnWidth, CensorSettings.SumIntCensorCount, ColumnWidth, ValueFormatter.FormatValue(CensorSettings.TMinICensor, DataName), ColumnWidth, ValueFormatter.FormatValue(CensorSettings.TMaxICensor, DataName), ColumnWidth, _reportTable)
            Else
                ReportPrinter.WriteCells(Labels2(20), 0, CensorSettings.NumIntCensorRows, ColumnWidth, CensorSettings.SumIntCensorCount, ColumnWidth, _reportTable)
            End If

            ' The totals row adds the row counts and the summed counts of all four categories. For
            ' example, 2 failed, 3 censored, 0 left-censored and 1 interval-censored rows give 6.
            ' Its range comes from the overall TMin and TMax.
            ReportPrinter.WriteRow(Labels2(11), 0, CensorSettings.NumRowsCensor + CensorSettings.NumRowsFail + CensorSettings.NumIntCensorRows + CensorSettings.NumLeftCensorRows, 0, CensorSettings.SumCensorCount + CensorSettings.SumFailedCount + CensorSettings.SumIntCensorCount + CensorSettings.SumLeftCensorCount, ColumnWidth, ValueFormatter.FormatValue(CensorSettings.TMin, DataName), ColumnWidth, ValueFormatter.FormatValue(CensorSettings.TMax, DataName), ColumnWidth, _reportTable)
            ReportPrinter.WriteBlankLine(_reportTable)

            ReportPrinter.ApplyFormatting(_reportTable, 1, 1)
            ' FirstSectionTitle is reset before each WriteSectionTitle call.
            _reportTable.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1337087), 0, _reportTable)
            ReportPrinter.WriteCells(StringTable.GetString(340341), 0, StringTable.GetString(204463), 0, _reportTable)
            ReportPrinter.ApplyFormatting(_reportTable, 0, 0)
            ' Variables are indexed from 1 to Nx1. If Nx1 is below 1, the section keeps its
            ' headings but has no rows.
            For LastIndex = 1 To CensorSettings.Nx1
                ReportPrinter.WriteCells(_variableNames(LastIndex), 0, CensorSettings.Ave(LastIndex), ColumnWidth, _reportTable)
            Next
            ReportPrinter.WriteBlankLine(_reportTable)
        End Sub
    End Class
End Namespace
