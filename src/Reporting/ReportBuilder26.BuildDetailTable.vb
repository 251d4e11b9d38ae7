' Writes one statistics detail table into the shared report document, with a layout chosen by the
' scale mode of `_statistics`. In Full mode it fills four parallel 1-based arrays: labels and
' values for the first data set, and labels and values for the B data set. It then writes the
' title block, a section heading, one header row and one four-cell row per index. In Body and
' Appendix modes it builds a single label/value column whose length grows with the category count
' and hands it to `MatrixPrinter.PrintMatrix`. Any other mode writes nothing, because the Select
' has no Case Else.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder26

    Private Sub BuildDetailTable()
        Dim i, j As Integer
        ' This heading prefix is shared by both branches; each prefixes it to `_reportName` to
        ' form the table title.
        Dim s As String = StringTable.GetString(725880)

        j = 1
        Select Case Me._statistics.Mode
            Case ChartModels.ScaleMode.Full
                ' The row count is fixed at eleven. Each array is declared with upper bound `i`,
                ' so index 0 stays unused and rows run 1 to 11.
                i = 11
                Dim xlsTitles(i) As Object
                Dim xlsInputs(i) As Object
                Dim xlsIdentifiers(i) As Object
                Dim xlsLocked(i) As Object

                j = 1
                xlsTitles(j) = StringTable.GetString(1285540)
                xlsInputs(j) = ValueFormatter.FormatValue(Me._statistics.FirstValue, CStr(0))

                j = j + 1
                xlsTitles(j) = StringTable.GetString(1285587)
                xlsInputs(j) = ValueFormatter.FormatValue(Me._statistics.SecondValue, CStr(0))

                j = j + 1
                xlsTitles(j) = StringTable.GetString(1285634)
                xlsInputs(j) = ValueFormatter.FormatValue(Me._statistics.ThirdValue, Me._numberFormat)

                ' Stepping by two leaves row 4 as Nothing, which prints as a blank spacer row
                ' between the summary values and the counts.
                j = j + 2
                xlsTitles(j) = StringTable.GetString(1285673)
                xlsInputs(j) = Me._statistics.TotalCount

                j = j + 1
                xlsTitles(j) = StringTable.GetString(1285720)
                ' The cell is the count followed by its share of `TotalCount` as a percentage,
                ' placed between literal pieces. For example, 30 of 120 gives 25, formatted with
                ' `_percentageFormat`. VB's `/` operator always divides as floating point, so the
                ' fraction is not truncated.
                xlsInputs(j) = StringTable.GetString(198178) & Me._statistics.GroupCounts(1) & StringTable.GetString(963440) & ValueFormatter.FormatValue(Me._statistics.GroupCounts(1) / Me._statistics.TotalCount * 100, Me._percentageFormat) & StringTable.GetString(920129)

                j = j + 1
                xlsTitles(j) = StringTable.GetString(1285759)
                xlsInputs(j) = StringTable.GetString(198178) & Me._statistics.GroupCounts(2) & StringTable.GetString(963440) & ValueFormatter.FormatValue(Me._statistics.GroupCounts(2) / Me._statistics.TotalCount * 100, Me._percentageFormat) & StringTable.GetString(920129)

                ' A second skip leaves row 8 blank before the test-statistic rows.
                j = j + 2
                xlsTitles(j) = StringTable.GetString(1285798)
                xlsInputs(j) = Me._statistics.TestStatistic

                j = j + 1
                xlsTitles(j) = StringTable.GetString(1285835)
                xlsInputs(j) = StringTable.GetString(198178) & Me._statistics.GroupStatistics(1)

                j = j + 1
                xlsTitles(j) = StringTable.GetString(1285870)
                xlsInputs(j) = StringTable.GetString(198178) & Me._statistics.GroupStatistics(2)


                ' The B column pair restarts at row 1 and uses the same step pattern. Its blank
                ' rows (4 and 8) therefore line up with the first pair on every printed line.
                j = 1
                xlsIdentifiers(j) = StringTable.GetString(1285540)
                xlsLocked(j) = ValueFormatter.FormatValue(Me._statistics.FirstValueB, CStr(0))

                j = j + 1
                xlsIdentifiers(j) = StringTable.GetString(1285587)
                xlsLocked(j) = ValueFormatter.FormatValue(Me._statistics.SecondValueB, CStr(0))

                j = j + 1
                xlsIdentifiers(j) = StringTable.GetString(1285634)
                xlsLocked(j) = ValueFormatter.FormatValue(Me._statistics.ThirdValueB, Me._numberFormat)

                j = j + 2
                xlsIdentifiers(j) = StringTable.GetString(1285905)
                xlsLocked(j) = Me._statistics.TotalCountB

                j = j + 1
                xlsIdentifiers(j) = StringTable.GetString(1285956)
                xlsLocked(j) = StringTable.GetString(198178) & Me._statistics.GroupCountsB(1) & StringTable.GetString(963440) & ValueFormatter.FormatValue(Me._statistics.GroupCountsB(1) / Me._statistics.TotalCountB * 100, Me._percentageFormat) & StringTable.GetString(920129)

                j = j + 1
                xlsIdentifiers(j) = StringTable.GetString(1285989)
                xlsLocked(j) = StringTable.GetString(198178) & Me._statistics.GroupCountsB(2) & StringTable.GetString(963440) & ValueFormatter.FormatValue(Me._statistics.GroupCountsB(2) / Me._statistics.TotalCountB * 100, Me._percentageFormat) & StringTable.GetString(920129)

                j = j + 2
                xlsIdentifiers(j) = StringTable.GetString(1285798)
                xlsLocked(j) = Me._statistics.TestStatisticB

                j = j + 1
                xlsIdentifiers(j) = StringTable.GetString(1286026)
                xlsLocked(j) = StringTable.GetString(198178) & Me._statistics.GroupStatisticsB(1)

                j = j + 1
                xlsIdentifiers(j) = StringTable.GetString(1286055)
                xlsLocked(j) = StringTable.GetString(198178) & Me._statistics.GroupStatisticsB(2)


                ' With `i` at 11, the output width becomes 16.
                ReportSettings.PageLayout.OutputWidth = i + 5
                Me._reportDocument.TitleRuler = Me._rulers(1)
                Call ReportPrinter.WriteTitleBlock(Me._reportDocument)
                ReportPrinter.ApplyFormatting(Me._reportDocument, 1, 1)
                Me._reportDocument.FirstSectionTitle = 1
                Call ReportPrinter.WriteSectionTitle(s + Me._reportName, 0, Me._reportDocument)
                Call ReportPrinter.WriteBlankLine(Me._reportDocument)
                ReportPrinter.ApplyFormatting(Me._reportDocument, 1, 1)
                ' Ruler 8 sets the tab stops for the two-cell header row only. Ruler 9 replaces it
                ' before the detail rows, so the header and body can align differently.
                ReportPrinter.ApplyTabStops(Me._rulers(8), Me._reportDocument)
                ReportPrinter.WriteCells(StringTable.GetString(1286088) & Me._statistics.Suffix, 0, StringTable.GetString(1286139), 0, Me._reportDocument)
                ReportPrinter.ApplyTabStops(Me._rulers(9), Me._reportDocument)
                ReportPrinter.ApplyFormatting(Me._reportDocument, 0, 0)

                ' Each printed row combines the same index from all four arrays. Blank rows come
                ' out as four empty cells because their entries were never assigned.
                For k As Integer = 1 To i
                    ReportPrinter.WriteCells(xlsTitles(k), 0, xlsInputs(k), 0, xlsIdentifiers(k), 0, xlsLocked(k), 0, Me._reportDocument)
                Next

                Call ReportPrinter.WriteSectionBreaks(Me._reportDocument)

            Case ChartModels.ScaleMode.Body, _
                ChartModels.ScaleMode.Appendix
                ' Three summary rows, a blank row, the total row, C category rows, another blank
                ' row, the test statistic and C group rows give 7 + 2C rows. For C = 3 that is 13:
                ' categories on rows 6 to 8, blank row 9, test statistic on row 10, group
                ' statistics on rows 11 to 13.
                i = 7 + Me._statistics.CategoryCount * 2
                Dim xlsTitles(i) As Object
                ' The values sit in column 1 of a two-dimensional array, with column 0 left
                ' unused, in the shape `PrintMatrix` receives them.
                Dim xlsInputs(i, 1) As Object

                j = 1
                xlsTitles(j) = StringTable.GetString(1286172)
                xlsInputs(j, 1) = ValueFormatter.FormatValue(Me._statistics.FirstValue, CStr(0))

                j = j + 1
                xlsTitles(j) = StringTable.GetString(1286227)
                xlsInputs(j, 1) = ValueFormatter.FormatValue(Me._statistics.SecondValue, CStr(0))

                j = j + 1
                xlsTitles(j) = StringTable.GetString(1285634)
                xlsInputs(j, 1) = ValueFormatter.FormatValue(Me._statistics.ThirdValue, Me._numberFormat)

                j = j + 2
                xlsTitles(j) = StringTable.GetString(1285673)
                xlsInputs(j, 1) = Me._statistics.TotalCount

                j = j + 1
                ' `i` is reused here as the category index. The arrays are already sized, so its
                ' earlier value is no longer needed, but after this line it no longer holds the
                ' row count.
                For i = 1 To Me._statistics.CategoryCount
                    xlsTitles(j) = StringTable.GetString(1286282) & i & StringTable.GetString(1286293) & Me._statistics.GroupLabels(i) & StringTable.GetString(1285533)
                    xlsInputs(j, 1) = StringTable.GetString(198178) & Me._statistics.GroupCounts(i) & StringTable.GetString(963440) & ValueFormatter.FormatValue(Me._statistics.GroupCounts(i) / Me._statistics.TotalCount * 100, Me._percentageFormat) & StringTable.GetString(920129)
                    j = j + 1
                Next

                ' After the loop, `j` already points one past the last category row. Adding one
                ' more leaves that row blank before the test statistic.
                j = j + 1
                xlsTitles(j) = StringTable.GetString(1285798)
                xlsInputs(j, 1) = Me._statistics.TestStatistic

                j = j + 1
                ' `GroupLabels` and `GroupStatistics` are indexed from 1 to `CategoryCount`, the
                ' same range as `GroupCounts` above. The final pass ends on row 7 + 2C, which is
                ' exactly the upper bound of the arrays.
                For i = 1 To Me._statistics.CategoryCount
                    xlsTitles(j) = StringTable.GetString(1286314) & Me._statistics.GroupLabels(i) & StringTable.GetString(927441)
                    xlsInputs(j, 1) = StringTable.GetString(198178) & Me._statistics.GroupStatistics(i)
                    j = j + 1
                Next

                ' The whole table, including its blank spacer rows, is handed to `PrintMatrix` in
                ' a single call.
                Call MatrixPrinter.PrintMatrix(s + Me._reportName, xlsTitles, Nothing, xlsInputs, Me._reportDocument, "", False, MatrixPrinter.Justification.Left, MatrixPrinter.ColumnWidthMode.Auto, "", False)
        End Select
    End Sub
End Class
End Namespace
