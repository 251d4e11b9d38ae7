' Writes one table section of the report: a data row for each nonzero-size column of each row from
' Mode+1 through Order, taking three formatted values from either the Controls or the Negatives of
' the row's section item, depending on pooled mode. The title block, section title and column
' headings are written lazily, just before the first data row, and are written again after a row
' reaches the page limit. The loop counters, the header flag, the ruler specs and the row buffer
' are all class fields shared with the other parts of PlotReportWriter. Optional notes and
' trailing blank lines close the section.
Namespace Reporting
Partial Friend NotInheritable Class PlotReportWriter

    Private Sub WriteRowsByColumnPooled()

        ' Width grows with channels times group, for example 12 + 2 * 3 = 18.
        ReportSettings.PageLayout.OutputWidth = 12 + SessionConfig.Channels * SessionConfig.Group
        ' Clearing the flag makes the first written row emit the header first.
        _sectionStarted = 0

        _headerFormat.FirstSectionTitle = 1

        ' If Mode is at least Order, this loop does not run, so no header or rows are written and
        ' only the closing lines follow.
        For _rowNumber = SessionConfig.Mode + 1 To SessionConfig.Order

            For _columnNumber = 1 To SessionConfig.Group

                ' Zero-size columns are skipped entirely. If every column is zero, no header is
                ' written either.
                If SessionConfig.Sizes(_columnNumber) <> 0 Then
                    ' True for the first written row, or after the page-limit reset further down.
                    If _sectionStarted = 0 Then
                        _sectionStarted = 1
                        _headerFormat.TitleRuler = _rulerSpecs(1)
                        ReportPrinter.WriteTitleBlock(_headerFormat)
                        ReportPrinter.ApplyTabStops(_rulerSpecs(1), _headerFormat)
                        ReportPrinter.ApplyFormatting(_headerFormat, 1, 1)
                        ' Pooled mode changes both the section title and the section entry code,
                        ' which is 34 versus 35.
                        If _isPooledMode = 0 Then
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(873170), 0, _headerFormat)
                            ReportPrinter.AddSectionEntry(34, 34, _sectionListIndex, _sectionLists)
                        Else
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(873233), 0, _headerFormat)
                            ReportPrinter.AddSectionEntry(35, 35, _sectionListIndex, _sectionLists)
                        End If
                        ReportPrinter.WriteBlankLine(_headerFormat)
                        ' These tab stops lay out the five-value rows written below.
                        ReportPrinter.SetRulerSixTabStops(_rulerSpecs(2), 7, 0.5, 1.75, 3.75, 4.35, 5.2, 5.75, 6.75, 0, 0, 1, 1, 1, 1, 1)
                        ReportPrinter.ApplyTabStops(_rulerSpecs(2), _headerFormat)

                        ' The first heading cell is a fixed string for a single channel; otherwise
                        ' it is the name of the factor selected by Retries.
                        If SessionConfig.Channels <= 1 Then
                            _groupHeading = StringTable.GetString(143770)
                        Else
                            _groupHeading = SessionConfig.Factors(SessionConfig.Retries).VarName
                        End If

                        ReportPrinter.WriteRow("", 0, StringTable.GetString(728665), 0, "", 0, "", 0, StringTable.GetString(799954), 0, _headerFormat)
                        ReportPrinter.WriteRow(_groupHeading, 0, StringTable.GetString(1006349), 0, StringTable.GetString(362985), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _headerFormat)
                        ReportPrinter.ApplyFormatting(_headerFormat, 0, 0)

                    End If

                    ' Reallocating the buffer for each cell drops the previous cell's values. Only
                    ' indices 1 to 5 are filled.
                    ReDim _rowValues(7)

                    _rowValues(1) = _sectionItems(_rowNumber).Sequence
                    _rowValues(2) = SessionConfig.Tags(_columnNumber)

                    If _isPooledMode = 0 Then

                        _rowValues(3) = ValueFormatter.FormatValue(_sectionItems(_rowNumber).Controls(_columnNumber).Intensity, SessionConfig.Path)
                        _rowValues(4) = ValueFormatter.FormatValue(_sectionItems(_rowNumber).Controls(_columnNumber).Background, StringTable.GetString(5586))
                        _rowValues(5) = ValueFormatter.FormatValue(_sectionItems(_rowNumber).Controls(_columnNumber).Noise, SessionConfig.Path)
                    Else
                        _rowValues(3) = ValueFormatter.FormatValue(_sectionItems(_rowNumber).Negatives(_columnNumber).Intensity, SessionConfig.Path)
                        _rowValues(4) = ValueFormatter.FormatValue(_sectionItems(_rowNumber).Negatives(_columnNumber).Background, StringTable.GetString(5586))
                        _rowValues(5) = ValueFormatter.FormatValue(_sectionItems(_rowNumber).Negatives(_columnNumber).Noise, SessionConfig.Path)
                    End If

                    ' The sequence cell passes 0 as its second argument, while the other four
                    ' cells pass Rows.
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), SessionConfig.Rows, _rowValues(3), SessionConfig.Rows, _rowValues(4), SessionConfig.Rows, _rowValues(5), SessionConfig.Rows, _headerFormat)


                    ' Reaching the page limit clears the flag, so the next written row repeats the
                    ' header.
                    If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                        _sectionStarted = 0
                    End If
                End If
            Next _columnNumber

        Next _rowNumber


        ReportPrinter.WriteBlankLine(_headerFormat)
        ' The first note is shared by both modes, and the second depends on pooled mode.
        If SessionConfig.Width <> 0 Then
            If _isPooledMode = 0 Then
                ReportPrinter.WriteCells(StringTable.GetString(1126227), 0, _headerFormat)
                ReportPrinter.WriteCells(StringTable.GetString(1126401), 0, _headerFormat)
            Else
                ReportPrinter.WriteCells(StringTable.GetString(1126227), 0, _headerFormat)
                ReportPrinter.WriteCells(StringTable.GetString(1126526), 0, _headerFormat)
            End If
            ReportPrinter.WriteBlankLine(_headerFormat)
        End If

        ReportPrinter.WriteBlankLine(_headerFormat)

    End Sub
End Class
End Namespace
