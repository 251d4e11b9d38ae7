' Writes one table of the plot report: for each group row and each column with a nonzero size, it
' prints a sequence, a tag and three formatted values. Those values come from either the Controls
' or the Negatives entries, chosen by _useAltLayout. The title block, section title, section entry
' and two heading rows are written before the first data row, and again after any row that reaches
' the page limit; _titleWritten tracks this. All output goes through ReportPrinter with the shared
' _pageHeader, using _rulers(1) for the title and _rulers(2) for the table.
Namespace Reporting

    Partial Friend NotInheritable Class PlotReportBuilder

        Private Sub WriteGroupRowsAlt()

            ' Width grows with the channel-by-group product; for example, 2 channels and 3 groups
            ' give 12 + 6 = 18.
            ReportSettings.PageLayout.OutputWidth = 12 + _dataSet.Channels * _dataSet.Group
            ' Zero means the heading is still due, so each call starts by writing a fresh heading.
            _titleWritten = 0
            _pageHeader.FirstSectionTitle = 1
            ' Rows up to Mode are skipped; with Mode 0 and Order 3, rows 1 to 3 are written. If
            ' Order is not above Mode, only the trailing blank lines appear.
            For _groupRow = _dataSet.Mode + 1 To _dataSet.Order
                For _columnIndex = 1 To _dataSet.Group
                    ' Columns with a zero size produce no row and do not trigger the heading.
                    If _dataSet.Sizes(_columnIndex) <> 0 Then
                        If _titleWritten = 0 Then
                            _titleWritten = 1
                            _pageHeader.TitleRuler = _rulers(1)
                            ReportPrinter.WriteTitleBlock(_pageHeader)
                            ReportPrinter.ApplyTabStops(_rulers(1), _pageHeader)
                            ReportPrinter.ApplyFormatting(_pageHeader, 1, 1)
                            ' The section title and section entry (34 or 35) follow the same flag
                            ' that later picks Controls or Negatives, so the title matches the
                            ' data.
                            If _useAltLayout = 0 Then
                                ReportPrinter.WriteSectionTitle(StringTable.GetString(873170), 0, _pageHeader)
                                ReportPrinter.AddSectionEntry(34, 34, _rulerIndex, _sectionLists)
                            Else
                                ReportPrinter.WriteSectionTitle(StringTable.GetString(873233), 0, _pageHeader)
                                ReportPrinter.AddSectionEntry(35, 35, _rulerIndex, _sectionLists)
                            End If
                            ReportPrinter.WriteBlankLine(_pageHeader)
                            ' The table ruler is set each time the heading is written, before the
                            ' heading rows that depend on it.
                            ReportPrinter.SetRulerSixTabStops(_rulers(2), 7L, 0.5, 1.75, 3.75, 4.35, 5.2, 5.75, 6.75, 0, 0, 1, 1, 1, 1, 1)
                            ReportPrinter.ApplyTabStops(_rulers(2), _pageHeader)
                            ' With one channel or fewer, a fixed caption heads the first column;
                            ' otherwise the name of the factor at index Retries is used.
                            If _dataSet.Channels <= 1 Then
                                _groupCaption = StringTable.GetString(143770)
                            Else
                                _groupCaption = _dataSet.Factors(_dataSet.Retries).VarName
                            End If
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(728665), 0, "", 0, "", 0, StringTable.GetString(799954), 0, _pageHeader)
                            ReportPrinter.WriteRow(_groupCaption, 0, StringTable.GetString(1006349), 0, StringTable.GetString(362985), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _pageHeader)
                            ReportPrinter.ApplyFormatting(_pageHeader, 0, 0)
                        End If
                        ' ReDim without Preserve clears the fields for each row, so nothing
                        ' carries over; only entries 1 to 5 are filled.
                        ReDim _outputFields(7)
                        _outputFields(1) = _sectionRows(_groupRow).Sequence
                        _outputFields(2) = _dataSet.Tags(_columnIndex)
                        If _useAltLayout = 0 Then
                            _outputFields(3) = ValueFormatter.FormatValue(_sectionRows(_groupRow).Controls(_columnIndex).Intensity, _dataSet.Path)
                            ' Background is formatted with a fixed table string, while intensity
                            ' and noise use the data set's Path.
                            _outputFields(4) = ValueFormatter.FormatValue(_sectionRows(_groupRow).Controls(_columnIndex).Background, StringTable.GetString(5586))
                            _outputFields(5) = ValueFormatter.FormatValue(_sectionRows(_groupRow).Controls(_columnIndex).Noise, _dataSet.Path)
                        Else
                            _outputFields(3) = ValueFormatter.FormatValue(_sectionRows(_groupRow).Negatives(_columnIndex).Intensity, _dataSet.Path)
                            _outputFields(4) = ValueFormatter.FormatValue(_sectionRows(_groupRow).Negatives(_columnIndex).Background, StringTable.GetString(5586))
                            _outputFields(5) = ValueFormatter.FormatValue(_sectionRows(_groupRow).Negatives(_columnIndex).Noise, _dataSet.Path)
                        End If
                        ' The sequence cell is paired with 0, and the four other cells are each
                        ' paired with _dataSet.Rows.
                        ReportPrinter.WriteRow(_outputFields(1), 0, _outputFields(2), _dataSet.Rows, _outputFields(3), _dataSet.Rows, _outputFields(4), _dataSet.Rows, _outputFields(5), _dataSet.Rows, _pageHeader)
                        ' Reaching the page limit clears the flag, so the next printed row writes
                        ' the full heading again.
                        If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                            _titleWritten = 0
                        End If
                    End If
                Next
            Next
            ReportPrinter.WriteBlankLine(_pageHeader)
            ' Footnote lines appear only when Width is nonzero; the first is the same for both
            ' layouts and the second depends on the layout.
            If _dataSet.Width <> 0 Then
                If _useAltLayout = 0 Then
                    ReportPrinter.WriteCells(StringTable.GetString(1126227), 0, _pageHeader)
                    ReportPrinter.WriteCells(StringTable.GetString(1126401), 0, _pageHeader)
                Else
                    ReportPrinter.WriteCells(StringTable.GetString(1126227), 0, _pageHeader)
                    ReportPrinter.WriteCells(StringTable.GetString(1126526), 0, _pageHeader)
                End If
                ReportPrinter.WriteBlankLine(_pageHeader)
            End If
            ' This closing blank line is written whatever the Width.
            ReportPrinter.WriteBlankLine(_pageHeader)
        End Sub

    End Class
End Namespace
