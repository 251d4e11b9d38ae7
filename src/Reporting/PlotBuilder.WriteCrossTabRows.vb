' Prints a table with one row for each nonzero entry of `Sizes`, across the row indexes from `Mode
' + 1` to `Order`, using values from `_plotGroups`. The title, section entry, ruler and two
' heading rows are written only when the next row is about to print, and the `_titleWritten` flag
' controls this. The block is written again after a row lands on the page limit. The loop
' counters, `_rowValues` and `_plotHeader` are shared fields, and every `ReportPrinter` call reads
' or updates `_plotHeader`. Four optional lines and blank lines close the section.
Namespace Reporting
    NotInheritable Partial Friend Class PlotBuilder

        Private Sub WriteCrossTabRows()
            ' The width grows with channels times group count; for example, 2 channels and 3
            ' groups give 12 + 6 = 18.
            ReportSettings.PageLayout.OutputWidth = 12 + _analysisInput.Channels * _analysisInput.Group

            ' TitlesStarted flag
            _titleWritten = 0

            _plotHeader.FirstSectionTitle = 1
            ' If `Mode` is at least `Order`, no rows or headings are written, and only the closing
            ' lines appear.
            For _currentRow = _analysisInput.Mode + 1 To _analysisInput.Order
                For _columnCursor = 1 To _analysisInput.Group
                    ' Should This Reference Be Used?
                    If _analysisInput.Sizes(_columnCursor) <> 0 Then

                        ' Headings wait for the first printed row, so a table whose `Sizes`
                        ' entries are all zero gets no title block.
                        If _titleWritten = 0 Then

                            ' Initialize the Title and Heading blocks
                            _titleWritten = 1
                            ' The header takes ruler 1 before the title block and its tab stops
                            ' are written.
                            _plotHeader.TitleRuler = _rulers(1)

                            ReportPrinter.WriteTitleBlock(_plotHeader)
                            ReportPrinter.ApplyTabStops(_rulers(1), _plotHeader)

                            ReportPrinter.ApplyFormatting(_plotHeader, 1, 1)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1125532), 0, _plotHeader)

                            ReportPrinter.AddSectionEntry(33, 33, _sectionCount, _sectionLists)
                            ReportPrinter.WriteBlankLine(_plotHeader)

                            ' Set up the column ruler
                            ReportPrinter.SetRulerSixTabStops(_rulers(2), 7, 0.5, 1.75, 3.75, 4.35, 5.2, 5.75, 6.75, 0, 0, 1, 1, 1, 1, 1)
                            ReportPrinter.ApplyTabStops(_rulers(2), _plotHeader)

                            ' With zero or one channel, a fixed heading is used; otherwise the
                            ' heading is the name of the factor at index `Retries`.
                            If _analysisInput.Channels <= 1 Then
                                _groupHeading = StringTable.GetString(143770)
                            Else
                                _groupHeading = _analysisInput.Factors(_analysisInput.Retries).VarName
                            End If
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(728665), 0, StringTable.GetString(1125605), 0, "", 0, StringTable.GetString(799954), 0, _plotHeader)
                            ReportPrinter.WriteRow(_groupHeading, 0, StringTable.GetString(1006349), 0, StringTable.GetString(561774), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _plotHeader)
                            ReportPrinter.ApplyFormatting(_plotHeader, 0, 0)
                        End If

                        ' Print this reference
                        ReDim _rowValues(7)
                        ' Only cells 1 through 5 are filled and printed.
                        _rowValues(1) = _plotGroups(_currentRow).Sequence
                        _rowValues(2) = _analysisInput.Tags(_columnCursor)
                        ' Intensity and noise are formatted with `Path`, while background uses a
                        ' fixed format string.
                        _rowValues(3) = ValueFormatter.FormatValue(_plotGroups(_currentRow).Spots(_columnCursor).Intensity, _analysisInput.Path)
                        _rowValues(4) = ValueFormatter.FormatValue(_plotGroups(_currentRow).Spots(_columnCursor).Background, StringTable.GetString(5586))
                        _rowValues(5) = ValueFormatter.FormatValue(_plotGroups(_currentRow).Spots(_columnCursor).Noise, _analysisInput.Path)
                        ' The first cell gets 0 as its second argument and the others get `Rows`.
                        ReportPrinter.WriteRow( _
                            _rowValues(1), 0, _
                            _rowValues(2), _analysisInput.Rows, _
                            _rowValues(3), _analysisInput.Rows, _
                            _rowValues(4), _analysisInput.Rows, _
                            _rowValues(5), _analysisInput.Rows, _
                            _plotHeader _
                            )

                        ' Restart the title block when the page is full
                        If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                            ' The check runs after the row is written, so the next printed row
                            ' starts with a fresh title and heading block.
                            _titleWritten = 0
                        End If
                    End If
                Next
            Next

            ' End the Title Block
            ReportPrinter.WriteBlankLine(_plotHeader)

            ' The four extra lines appear only when `Width` is nonzero.
            If _analysisInput.Width <> 0 Then
                ReportPrinter.WriteCells(StringTable.GetString(1125624), 0, _plotHeader)
                ReportPrinter.WriteCells(StringTable.GetString(1125794), 0, _plotHeader)
                ReportPrinter.WriteCells(StringTable.GetString(1125956), 0, _plotHeader)
                ReportPrinter.WriteCells(StringTable.GetString(1126140), 0, _plotHeader)
                ReportPrinter.WriteBlankLine(_plotHeader)
            End If

            ' This blank line is always written, even when no rows were printed.
            ReportPrinter.WriteBlankLine(_plotHeader)

        End Sub

    End Class
End Namespace
