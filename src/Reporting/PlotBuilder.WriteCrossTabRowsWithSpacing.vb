' Writes one cross-tab table of the report and the notes after it. For each row from Mode+1
' through Order, and each group column whose size is nonzero, it writes one data row. The title
' block and column headings are written just before the first such row. _layoutVariant chooses
' between the Controls and Negatives data, and it also sets the title and section entry to match.
' The class fields _titleWritten, _currentRow, _columnCursor and _rowValues carry state across the
' loop iterations.
Namespace Reporting
Partial Friend NotInheritable Class PlotBuilder

    Private Sub WriteCrossTabRowsWithSpacing()

        '   WRITES DATA STRUCTURE FOR REPORT
        ReportSettings.PageLayout.OutputWidth = 12 + (_analysisInput.Channels * _analysisInput.Group)

        ' _titleWritten works as a flag. Resetting it to 0 makes the headings print before the
        ' first row that is actually written.
        _titleWritten = 0
        'draw row for each output variable
        _plotHeader.FirstSectionTitle = 1
        ' If Mode is not below Order, this loop does nothing. Then no title is written, and only
        ' the blank lines and the optional closing text appear.
        For _currentRow = _analysisInput.Mode + 1 To _analysisInput.Order
            For _columnCursor = 1 To _analysisInput.Group
                ' A group with size zero writes no row, and it cannot trigger the title block.
                If _analysisInput.Sizes(_columnCursor) <> 0 Then
                    If _titleWritten = 0 Then
                        _titleWritten = 1
                        _plotHeader.TitleRuler = _rulers(1)
                        ReportPrinter.WriteTitleBlock(_plotHeader)
                        ReportPrinter.ApplyTabStops(_rulers(1), _plotHeader)
                        ReportPrinter.ApplyFormatting(_plotHeader, 1, 1)
                        If _layoutVariant = 0 Then
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(873170) & _analysisInput.Note, 0, _plotHeader)
                            ReportPrinter.AddSectionEntry(34, 34, _sectionCount, _sectionLists)
                        Else
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(873233) & _analysisInput.Note, 0, _plotHeader)
                            ReportPrinter.AddSectionEntry(35, 35, _sectionCount, _sectionLists)
                        End If
                        ReportPrinter.WriteBlankLine(_plotHeader)
                        ' This sets up the second ruler, with seven tab positions, for the heading
                        ' and data rows that follow.
                        ReportPrinter.SetRulerSixTabStops(_rulers(2), 7, 0.5, 1.75, 3.75, 4.35, 5.2, 5.75, 6.75, 0, 0, 1, 1, 1, 1, 1)
                        ReportPrinter.ApplyTabStops(_rulers(2), _plotHeader)
                        ' The first column's heading is a fixed string when there is at most one
                        ' channel. Otherwise it is the name of the factor at index Retries.
                        If _analysisInput.Channels <= 1 Then
                            _groupHeading = StringTable.GetString(143770)
                        Else
                            _groupHeading = _analysisInput.Factors(_analysisInput.Retries).VarName
                        End If
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(728665), 0, "", 0, "", 0, StringTable.GetString(799954), 0, _plotHeader)
                        ReportPrinter.WriteRow(_groupHeading, 0, StringTable.GetString(1006349), 0, StringTable.GetString(362985), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _plotHeader)
                        ReportPrinter.ApplyFormatting(_plotHeader, 0, 0)
                    End If
                    'new line
                    ReDim _rowValues(7)
                    _rowValues(1) = _plotGroups(_currentRow).Sequence
                    _rowValues(2) = _analysisInput.Tags(_columnCursor)
                    ' Intensity and Noise are formatted with Path. Background always uses a fixed
                    ' string-table format.
                    If _layoutVariant = 0 Then
                        _rowValues(3) = ValueFormatter.FormatValue(_plotGroups(_currentRow).Controls(_columnCursor).Intensity, _analysisInput.Path)
                        _rowValues(4) = ValueFormatter.FormatValue(_plotGroups(_currentRow).Controls(_columnCursor).Background, StringTable.GetString(5586))
                        _rowValues(5) = ValueFormatter.FormatValue(_plotGroups(_currentRow).Controls(_columnCursor).Noise, _analysisInput.Path)
                    Else
                        _rowValues(3) = ValueFormatter.FormatValue(_plotGroups(_currentRow).Negatives(_columnCursor).Intensity, _analysisInput.Path)
                        _rowValues(4) = ValueFormatter.FormatValue(_plotGroups(_currentRow).Negatives(_columnCursor).Background, StringTable.GetString(5586))
                        _rowValues(5) = ValueFormatter.FormatValue(_plotGroups(_currentRow).Negatives(_columnCursor).Noise, _analysisInput.Path)
                    End If
                    ' The first two columns pass 0. The three value columns pass Rows.
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _analysisInput.Rows, _rowValues(3), _analysisInput.Rows, _rowValues(4), _analysisInput.Rows, _rowValues(5), _analysisInput.Rows, _plotHeader)
                    ' When the page count reaches PageLimit, clearing the flag makes the title and
                    ' headings repeat before the next row.
                    If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                        _titleWritten = 0
                    End If
                End If
            Next
        Next
        'end loop for output variable
        ReportPrinter.WriteBlankLine(_plotHeader)

        'WRITE SECTION TOTALS IF necessary
        If _analysisInput.Width <> 0 Then
            ' Both variants write the same first line. Only the second line differs.
            If _layoutVariant = 0 Then
                ReportPrinter.WriteCells(StringTable.GetString(1126227), 0, _plotHeader)
                ReportPrinter.WriteCells(StringTable.GetString(1126401), 0, _plotHeader)
            Else
                ReportPrinter.WriteCells(StringTable.GetString(1126227), 0, _plotHeader)
                ReportPrinter.WriteCells(StringTable.GetString(1126526), 0, _plotHeader)
            End If
            ReportPrinter.WriteBlankLine(_plotHeader)
        End If
        ' This blank line is written whether or not the closing text was.
        ReportPrinter.WriteBlankLine(_plotHeader)
    End Sub


End Class
End Namespace
