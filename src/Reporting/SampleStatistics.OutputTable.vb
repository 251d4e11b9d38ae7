' Writes two paged report sections from per-item results held in shared class state. The first is
' a ten-column table of statistics with a warning flag for each item; the second lists value/rank
' pairs for items that have any. Each section loop calls its own header writer whenever
' NeedsNewSection is 1. The flag is set before the first row and again once the current page
' reaches PageLimit, and every header writer clears it. WriteFooter builds a third header in the
' same pattern.
Namespace Reporting
Partial Friend NotInheritable Class SampleStatistics

    Private Sub WriteMainHeader()
        ReportTable.TitleRuler = Rulers(6)
        ' Lets pending UI events run once per header, so long reports stay responsive between
        ' pages.
        ProgressReporter.DoEvents()
        ReportPrinter.WriteTitleBlock(ReportTable)
        ReportPrinter.ApplyTabStops(Rulers(1), ReportTable)
        ReportPrinter.ApplyFormatting(ReportTable, 1, 1)
        ReportPrinter.WriteSectionTitle(_labels(34), 0, ReportTable)
        ReportPrinter.ApplyTabStops(Rulers(3), ReportTable)
        ReportPrinter.ApplyFormatting(ReportTable, 1, 1)
        ReportPrinter.WriteRow("", 0, _labels(35), 0, _labels(36), 0, _labels(37), 0, _labels(24), 0, ReportTable)
        ReportPrinter.ApplyTabStops(Rulers(2), ReportTable)
        ' This second heading line uses ruler 2, which sets the tab stops the ten-column data rows
        ' are written against.
        ReportPrinter.WriteRow(_labels(24), 0, _labels(22), 0, StringTable.GetString(387208), 0, _labels(38), 0, _labels(22), 0, StringTable.GetString(387208), 0, _labels(38), 0, StringTable.GetString(1309353), 0, _labels(38), 0, _labels(39), 0, ReportTable)
        ReportPrinter.ApplyFormatting(ReportTable, 0, 0)
        ' Clearing the flag means this header is written once per page, not once per row.
        NeedsNewSection = 0
    End Sub

    Private Sub WriteOutputTable()
        ' Registers the section with id 34, the same index as the title label used in
        ' WriteMainHeader.
        ReportPrinter.AddSectionEntry(34, 34, LayoutId, SectionLists)
        ReportSettings.PageLayout.OutputWidth = 10
        ' Starts at 1 so the header is written before the first row.
        NeedsNewSection = 1
        ReportTable.FirstSectionTitle = 1

        For RowIndex = 1 To _itemCount
            If NeedsNewSection = 1 Then
                WriteMainHeader()
            End If
            ' ReDim gives empty cells for every row; index 0 is unused and 1 to 10 are the
            ' columns.
            ReDim Extras(10)
            Extras(1) = Left(Labels(RowIndex), 20)
            ' The statistics read below are only valid after this call, so it must run first for
            ' each row.
            ComputeDistributionStats()
            HasWarning = 0
            ' A warning is raised if any of three tail values falls below ScaleFactor2. For
            ' example, ChiSquareValue 6 gives Exp(-3) ≈ 0.0498, which flags the row when
            ' ScaleFactor2 is 0.05 even if the other two pass.
            If ThresholdValue < ScaleFactor2 Then
                HasWarning = 1
            End If
            If ProbabilityValue < ScaleFactor2 Then
                HasWarning = 1
            End If
            ' Exp(-x/2) is the upper-tail probability of a chi-square value with two degrees of
            ' freedom, and it is also printed in column 9.
            If Math.Exp(-ChiSquareValue / 2) < ScaleFactor2 Then
                HasWarning = 1
            End If
            Extras(2) = ValueFormatter.FormatValue(StandardError, StringTable.GetString(894086))
            Extras(3) = ValueFormatter.FormatValue(ZScore, StringTable.GetString(894086))
            Extras(4) = ValueFormatter.FormatValue(ThresholdValue, StringTable.GetString(894553))
            Extras(5) = ValueFormatter.FormatValue(Measure16, StringTable.GetString(894086))
            Extras(6) = ValueFormatter.FormatValue(Measure10, StringTable.GetString(894086))
            Extras(7) = ValueFormatter.FormatValue(ProbabilityValue, StringTable.GetString(894553))
            Extras(8) = ValueFormatter.FormatValue(ChiSquareValue, StringTable.GetString(894086))
            Extras(9) = ValueFormatter.FormatValue(Math.Exp(-ChiSquareValue / 2), StringTable.GetString(894553))
            If HasWarning = 1 Then
                Extras(10) = _labels(41)
            Else
                Extras(10) = _labels(40)
            End If
            ' Columns 4 to 9 are shifted by ColumnOffset, while the label, the first statistic and
            ' the flag are not.
            ReportPrinter.WriteRow(Extras(1), 0, Extras(2), 0, Extras(3), ColumnOffset, Extras(4), ColumnOffset, Extras(5), ColumnOffset, Extras(6), ColumnOffset, Extras(7), ColumnOffset, Extras(8), ColumnOffset, Extras(9), ColumnOffset, Extras(10), 0, ReportTable)
            ' The check runs after the row is written, so a page that reaches the limit gets a new
            ' header before the next row.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                NeedsNewSection = 1

            End If
        Next
        ReportPrinter.WriteBlankLine(ReportTable)
    End Sub

    Private Sub WriteSummaryHeader()
        ReportTable.TitleRuler = Rulers(6)
        ProgressReporter.DoEvents()
        ReportPrinter.WriteTitleBlock(ReportTable)
        ReportPrinter.ApplyTabStops(Rulers(1), ReportTable)
        ReportPrinter.ApplyFormatting(ReportTable, 1, 1)
        ReportPrinter.WriteSectionTitle(_labels(42), 0, ReportTable)
        ReportPrinter.ApplyTabStops(Rulers(5), ReportTable)
        ReportPrinter.WriteBlankLine(ReportTable)
        ReportPrinter.ApplyFormatting(ReportTable, 1, 1)
        ReportPrinter.WriteCells(_labels(24), 0, _labels(43), 0, ReportTable)
        ReportPrinter.ApplyFormatting(ReportTable, 0, 0)
        NeedsNewSection = 0
    End Sub

    Private Sub WriteCellRows()
        ' Registers the section with id 42, matching the title label in WriteSummaryHeader.
        ReportPrinter.AddSectionEntry(42, 42, LayoutId, SectionLists)
        ReportSettings.PageLayout.OutputWidth = 10
        NeedsNewSection = 1
        ReportTable.FirstSectionTitle = 1

        For RowIndex = 1 To _itemCount
            ' Column 0 holds the number of pairs for the row. Rows with a count of zero print
            ' nothing, and they do not trigger a header either.
            If RankMatrix(RowIndex, 0) > 0 Then
                If NeedsNewSection = 1 Then
                    WriteSummaryHeader()
                End If
                ReDim Extras(2)
                Extras(1) = Left(Labels(RowIndex), 20)
                Extras(2) = ""
                ' Each pair is built from value, separator, rank and closing text, then trimmed
                ' and appended with a separator, so the cell ends with one trailing separator.
                For _columnIndex = 1 To RankMatrix(RowIndex, 0)
                    ReportTitle = ValueMatrix(RowIndex, _columnIndex) & StringTable.GetString(37189) & RankMatrix(RowIndex, _columnIndex) & StringTable.GetString(36888)
                    ValueFormatter.TrimText(ReportTitle, StringTable.GetString(50054))
                    Extras(2) = Extras(2) & ReportTitle & StringTable.GetString(50054)
                Next _columnIndex
                ReportPrinter.WriteCells(Extras(1), 0, Extras(2), 0, ReportTable)
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                    NeedsNewSection = 1
                End If
            End If
        Next RowIndex
        ReportPrinter.WriteBlankLine(ReportTable)
    End Sub

    Private Sub WriteFooter()
        ' Uses the same header sequence as the other two, but with ruler 7 and two heading lines.
        ReportTable.TitleRuler = Rulers(6)
        ProgressReporter.DoEvents()
        ReportPrinter.WriteTitleBlock(ReportTable)
        ReportPrinter.ApplyTabStops(Rulers(1), ReportTable)
        ReportPrinter.ApplyFormatting(ReportTable, 1, 1)
        ReportPrinter.WriteSectionTitle(_labels(44), 0, ReportTable)
        ReportPrinter.ApplyTabStops(Rulers(7), ReportTable)
        ReportPrinter.WriteBlankLine(ReportTable)
        ReportPrinter.ApplyFormatting(ReportTable, 1, 1)
        ReportPrinter.WriteCells("", 0, StringTable.GetString(833996), 0, StringTable.GetString(833996), 0, ReportTable)
        ReportPrinter.WriteCells(_labels(45), 0, _labels(22), 0, _labels(38), 0, _labels(46), 0, ReportTable)
        ReportPrinter.ApplyFormatting(ReportTable, 0, 0)
        NeedsNewSection = 0
    End Sub

End Class
End Namespace
