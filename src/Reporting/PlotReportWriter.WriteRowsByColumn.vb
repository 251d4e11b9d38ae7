' Writes a five-column table with one row for each item from Mode+1 through Order, crossed with
' each column 1 through Group whose size is nonzero. Each row holds the item's sequence, the
' column tag, and the formatted intensity, background and noise of that column's spot. The title,
' ruler and two header lines are written lazily, just before the first printed row. The flag
' `_sectionStarted` is cleared when the current page equals the page limit, so the header block
' repeats before the next row. After the loop, four extra lines are written only when Width is
' nonzero, followed by blank lines.
Namespace Reporting
Partial Friend NotInheritable Class PlotReportWriter

#Region " Fields "

#End Region

#Region " Methods "

    Private Sub WriteRowsByColumn()

        ' Width grows with channels times group; for example, 2 channels and 3 groups give 12 + 6
        ' = 18.
        ReportSettings.PageLayout.OutputWidth = 12 + SessionConfig.Channels * SessionConfig.Group

        _sectionStarted = 0

        _headerFormat.FirstSectionTitle = 1
        ' If Mode is at least Order, no rows are written, and only the trailing lines appear.
        For _rowNumber = SessionConfig.Mode + 1 To SessionConfig.Order
            For _columnNumber = 1 To SessionConfig.Group
                ' Zero-size columns are skipped entirely and never trigger the header, so if every
                ' column is empty no header is written.
                If SessionConfig.Sizes(_columnNumber) <> 0 Then
                    If _sectionStarted = 0 Then
                        _sectionStarted = 1
                        _headerFormat.TitleRuler = _rulerSpecs(1)
                        ReportPrinter.WriteTitleBlock(_headerFormat)
                        ReportPrinter.ApplyTabStops(_rulerSpecs(1), _headerFormat)
                        ReportPrinter.ApplyFormatting(_headerFormat, 1, 1)
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(1125532), 0, _headerFormat)
                        ReportPrinter.AddSectionEntry(33, 33, _sectionListIndex, _sectionLists)
                        ReportPrinter.WriteBlankLine(_headerFormat)
                        ' Ruler 2 sets seven tab positions, which the following header rows and
                        ' data rows use.
                        ReportPrinter.SetRulerSixTabStops(_rulerSpecs(2), 7, 0.5, 1.75, 3.75, 4.35, 5.2, 5.75, 6.75, 0, 0, 1, 1, 1, 1, 1)
                        ReportPrinter.ApplyTabStops(_rulerSpecs(2), _headerFormat)
                        ' The heading for the first column of the second header line depends on
                        ' the channel count.
                        If SessionConfig.Channels <= 1 Then
                            _groupHeading = StringTable.GetString(143770)
                        Else
                            _groupHeading = SessionConfig.Factors(SessionConfig.Retries).VarName
                        End If
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(728665), 0, StringTable.GetString(1125605), 0, "", 0, StringTable.GetString(799954), 0, _headerFormat)
                        ReportPrinter.WriteRow(_groupHeading, 0, StringTable.GetString(1006349), 0, StringTable.GetString(561774), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _headerFormat)
                        ReportPrinter.ApplyFormatting(_headerFormat, 0, 0)
                    End If

                    ' ReDim discards the previous row's values; only indexes 1 to 5 are filled.
                    ReDim _rowValues(7)
                    With _sectionItems(_rowNumber)
                        _rowValues(1) = .Sequence
                        _rowValues(2) = SessionConfig.Tags(_columnNumber)
                        _rowValues(3) = ValueFormatter.FormatValue(.Spots(_columnNumber).Intensity, SessionConfig.Path)
                        ' Background is formatted with a string-table entry rather than the Path
                        ' setting used for intensity and noise.
                        _rowValues(4) = ValueFormatter.FormatValue(.Spots(_columnNumber).Background, StringTable.GetString(5586))
                        _rowValues(5) = ValueFormatter.FormatValue(.Spots(_columnNumber).Noise, SessionConfig.Path)
                    End With
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), SessionConfig.Rows, _rowValues(3), SessionConfig.Rows, _rowValues(4), SessionConfig.Rows, _rowValues(5), SessionConfig.Rows, _headerFormat)
                    ' Clearing the flag makes the next printed row start with a fresh header
                    ' block.
                    If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                        _sectionStarted = 0
                    End If
                End If
            Next _columnNumber
        Next _rowNumber

        ReportPrinter.WriteBlankLine(_headerFormat)

        If SessionConfig.Width <> 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(1125624), 0, _headerFormat)
            ReportPrinter.WriteCells(StringTable.GetString(1125794), 0, _headerFormat)
            ReportPrinter.WriteCells(StringTable.GetString(1125956), 0, _headerFormat)
            ReportPrinter.WriteCells(StringTable.GetString(1126140), 0, _headerFormat)
            ReportPrinter.WriteBlankLine(_headerFormat)
        End If

        ReportPrinter.WriteBlankLine(_headerFormat)

    End Sub

#End Region

End Class
End Namespace
