' Writes a grouped results table into the report. For each group index from 1 to Channels it scans
' every plot group from 1 to Order and writes a row only for those whose Code matches, then ends
' with one limits row taken from the plot group at index Order. The title block, tab stops and
' header row are written lazily, on the first row and again after the page limit is reached, under
' control of the _titleWritten flag. Loop counters, row values and the header object are shared
' class fields.
Namespace Reporting
Partial Friend NotInheritable Class PlotBuilder

    ''' <summary>
    ''' Writes the result rows of each group, followed by the limits row.
    ''' </summary>
    Private Sub WriteGroupedRows()
        ' The output width is set before anything is written: 12 plus Start, so a Start of 3 gives
        ' 15.
        ReportSettings.PageLayout.OutputWidth = 12 + _analysisInput.Start

        ' Starting the flag at 0 makes the first row that is processed write the title and header.
        _titleWritten = 0
        _plotHeader.FirstSectionTitle = 1

        ' Each group pass walks all Order plot groups, so the work is Channels × Order checks, and
        ' the rows keep plot-group order within each group.
        For _groupIndex = 1 To _analysisInput.Channels
            ' Cleared per group so each group's heading appears at most once.
            _groupHeaderWritten = 0
            ' The title check sits inside the row loop, so a title reset after a full page takes
            ' effect on the very next row, even in the middle of a group.
            For _currentRow = 1 To _analysisInput.Order
                '   Table Title
                '   **************************
                If _titleWritten = 0 Then
                    _titleWritten = 1
                    _plotHeader.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_plotHeader)
                    ReportPrinter.ApplyTabStops(_rulers(1), _plotHeader)
                    ReportPrinter.ApplyFormatting(_plotHeader, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(873092) & _analysisInput.Note, 0, _plotHeader)
                    ReportPrinter.AddSectionEntry(32, 32, _sectionCount, _sectionLists)
                    ReportPrinter.WriteBlankLine(_plotHeader)
                    '---------------------------------------------------------------------------------------
                    ReportPrinter.SetRulerSixTabStops(_rulers(2), 7, 0.5, 1.4, 3.0, 3.9, 4.8, 5.7, 6.6, 0, 0, 1, 1, 1, 1, 1)
                    ' Ruler 2 carries the column tab positions that the header and data rows are
                    ' laid out against.
                    ReportPrinter.ApplyTabStops(_rulers(2), _plotHeader)

                    ' A positive Precision is used as a 1-based index into Factors to name the
                    ' first column; zero or less falls back to a fixed string.
                    If _analysisInput.Precision > 0 Then
                        _variableHeading = _analysisInput.Factors(_analysisInput.Precision).VarName
                    Else
                        _variableHeading = StringTable.GetString(553675)
                    End If
                    If _analysisInput.Channels <= 1 Then
                        _groupHeading = ""
                    Else
                        _groupHeading = StringTable.GetString(464630) & _analysisInput.Factors(_analysisInput.Retries).VarName & StringTable.GetString(327220)
                    End If
                    '   Table Header
                    '   **************************
                    ReportPrinter.WriteRow(_variableHeading, 0, StringTable.GetString(1128736), 0, StringTable.GetString(1128747), 0, StringTable.GetString(1128760), 0, StringTable.GetString(808044), 0, StringTable.GetString(1128773), 0, StringTable.GetString(1128782), 0, _plotHeader)
                    ReportPrinter.ApplyFormatting(_plotHeader, 0, 0)
                End If

                ' Eight slots are allocated, but slot 0 is never filled; slots 1 to 7 map to the
                ' seven columns.
                _rowValues = New Object(7) {}
                With _plotGroups(_currentRow)
                    ' Plot groups whose Code does not equal the current group index are skipped in
                    ' this pass.
                    If _groupIndex = .Code Then
                        '   Group heading
                        If _groupHeaderWritten = 0 And _analysisInput.Channels > 1 Then
                            _groupHeaderWritten = 1
                            ReportPrinter.ApplyFormatting(_plotHeader, 1, 1)
                            ReportPrinter.WriteCells(StringTable.GetString(464630) & _analysisInput.Names(_groupIndex) & StringTable.GetString(327220), 0, _plotHeader)
                            ReportPrinter.ApplyFormatting(_plotHeader, 0, 0)
                        End If

                        '   Fill in the row values
                        _rowValues(1) = .Sequence
                        ' The second column joins the two counts with a separator, e.g. output 12
                        ' and input 10 give "12", the separator, then "10".
                        _rowValues(2) = CStr(.Fit.Output.Count) & StringTable.GetString(233980) & CStr(.Fit.Input.Count)
                        _rowValues(3) = ValueFormatter.FormatValue(.Fit.Output.Mean, _analysisInput.Format)
                        _rowValues(4) = ValueFormatter.FormatValue(.Fit.Input.Mean, _analysisInput.Format)
                        _rowValues(5) = ValueFormatter.FormatValue(.Fit.Span, _analysisInput.Format)
                        _rowValues(6) = ValueFormatter.FormatValue(.Fit.Output.StdDev, _analysisInput.Format)
                        _rowValues(7) = ValueFormatter.FormatValue(.Fit.Input.StdDev, _analysisInput.Format)
                        ' A Quality of 1 marks a limit row: the counts, means and output spread
                        ' are blanked, the span column shows the first upper limit, the label is
                        ' fixed, and only six cells are written.
                        If .Quality = 1 Then
                            _rowValues(2) = ""
                            _rowValues(3) = ""
                            _rowValues(4) = ""
                            _rowValues(6) = ""
                            _rowValues(5) = ValueFormatter.FormatValue(.UpperLimits(1).Value, _analysisInput.Format)
                            _rowValues(1) = StringTable.GetString(180489)
                            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _analysisInput.Rows, _rowValues(3), _analysisInput.Rows, _rowValues(4), _analysisInput.Rows, _rowValues(5), _analysisInput.Rows, _rowValues(6), _analysisInput.Rows, _plotHeader)
                        Else
                            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _analysisInput.Rows, _rowValues(3), _analysisInput.Rows, _rowValues(4), _analysisInput.Rows, _rowValues(5), _analysisInput.Rows, _rowValues(6), _analysisInput.Rows, _rowValues(7), _analysisInput.Rows, _plotHeader)
                        End If
                        ' Reaching the page limit clears the flag, so the next matching row starts
                        ' with the title and header again.
                        If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                            _titleWritten = 0    '----so that the next page begins with the table title
                        End If
                    End If
                End With
            Next _currentRow
            ' A blank line follows every group, even one that had no matching rows.
            ReportPrinter.WriteBlankLine(_plotHeader)
        Next _groupIndex

        '    Insert row for the limits
        '---------------------------------
        With _plotGroups(_analysisInput.Order)
            ' The closing limits row always reads the plot group at index Order and fills only the
            ' label and the fifth column, so the other cells stay Nothing.
            _rowValues = New Object(7) {}
            ReportPrinter.ApplyFormatting(_plotHeader, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(1125099), 0, _plotHeader)
            ReportPrinter.ApplyFormatting(_plotHeader, 0, 0)
            _rowValues(5) = ValueFormatter.FormatValue(.UpperLimits(1).Value, _analysisInput.Format)
            _rowValues(1) = StringTable.GetString(1127743)
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _analysisInput.Rows, _rowValues(3), _analysisInput.Rows, _rowValues(4), _analysisInput.Rows, _rowValues(5), _analysisInput.Rows, _rowValues(7), _analysisInput.Rows, _plotHeader)
            ReportPrinter.WriteBlankLine(_plotHeader)

            ' Two extra note lines appear only when Width is nonzero.
            If _analysisInput.Width <> 0 Then
                ReportPrinter.WriteCells(StringTable.GetString(1127760), 0, _plotHeader)
                ReportPrinter.WriteCells(StringTable.GetString(1127952), 0, _plotHeader)
                ReportPrinter.WriteBlankLine(_plotHeader)
            End If

            '   Write End Table
            '   ***************
            ReportPrinter.WriteBlankLine(_plotHeader)
        End With
    End Sub

End Class
End Namespace
