' Prints three report tables: a per-row listing of scaled coefficients, change in cumulative
' percent and frequency; a four-column frequency histogram handed to the matrix printer; and a
' per-variable table of variance-inflation figures. The two row-by-row tables share a pagination
' scheme. Rank counts rows on the current page, and a title block and column headers are written
' whenever Rank is zero. After PageLimit rows, or after the last row, Rank goes back to zero and
' PrintNotes closes the page. All three tables take their row count from LastRow, and the first
' and third read their values from the record at index LastRow.
Namespace Reporting
    Partial Friend NotInheritable Class SummaryReport

        ''' <summary>
        ''' Writes one row per index from 1 to LastRow and repeats the headers at the top of each
        ''' page.
        ''' </summary>
        Private Sub PrintFirstPage()
            ReportSettings.PageLayout.OutputWidth = 7 + Marker
            ' Rank is zero here, so the header block is written before the first row.
            Rank = 0
            ReportPrinter.AddSectionEntry(50, 50, Bucket, Sections)
            _tableFormat.FirstSectionTitle = 1
            For Delay = 1 To LastRow
                If Rank = 0 Then
                    _tableFormat.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_tableFormat)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), _tableFormat)
                    ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
                    ReportPrinter.WriteSectionTitle(_messageTexts(50), 0, _tableFormat)
                    ReportPrinter.ApplyTabStops(_rulers(2), _tableFormat)
                    ReportPrinter.ApplyFormatting(_tableFormat, 1, 0)
                    ReportPrinter.WriteCells(_messageTexts(60), 0, StringTable.GetString(567217), 0, _messageTexts(62), 0, _tableFormat)
                    ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
                    ReportPrinter.WriteCells(_messageTexts(41), 0, _messageTexts(43), 0, _messageTexts(30), 0, _messageTexts(77), 0, _tableFormat)
                    ReportPrinter.ApplyFormatting(_tableFormat, 0, 0)
                End If
                Rank = Rank + 1
                ReDim _rowValues(3)
                ' Multiplies the coefficient by the square root of the absolute eigenvalue over
                ' SampleSize minus 1. For example, an eigenvalue of 36 with SampleSize 10 gives a
                ' factor of 2, so an alpha of 0.5 prints as 1. Abs keeps the square root defined
                ' for a negative eigenvalue.
                _rowValues(1) = ValueFormatter.FormatValue(_caseRecords(LastRow).Alphas(Delay) * Math.Sqrt(Math.Abs(_eigenValues(Marker)) / (SampleSize - 1)), _columnFormats(1))
                ' Turns cumulative percents into a per-row increase. Cumulative values of 40, 70
                ' and 90 give 40, 30 and 20.
                If Delay = 1 Then
                    ChangeValue = _caseRecords(Delay).CumulativePercent
                Else
                    ChangeValue = _caseRecords(Delay).CumulativePercent - _caseRecords(Delay - 1).CumulativePercent
                End If
                _rowValues(2) = ValueFormatter.FormatValue(ChangeValue, _columnFormats(3))
                _rowValues(3) = ValueFormatter.FormatValue(_frequencies(Delay), _columnFormats(6))
                ReportPrinter.WriteCells(StringTable.GetString(567217) & CStr(Delay), 0, _rowValues(1), Capacity, _rowValues(2), Capacity, _rowValues(3), Capacity, _tableFormat)
                ' Ends a page when it is full or on the last row. Resetting Rank makes the next
                ' iteration write a fresh header block.
                If Rank = ReportSettings.PageLayout.PageLimit Or Delay = LastRow Then
                    Rank = 0
                    ReportPrinter.WriteBlankLine(_tableFormat)
                    PrintNotes()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Fills a LineWidth-by-4 table of frequency, percent of total, cumulative percent and the
        ''' ratio of the first frequency to each row's frequency, picks a footer from the largest
        ''' ratio, and prints the table through the matrix printer.
        ''' </summary>
        Private Sub WriteHistogramTable()
            ReportSettings.PageLayout.OutputWidth = 4 + Marker
            MatrixPrinter.ResetPrintType(_matrixPrinter)
            _matrixPrinter.Page = _tableFormat.Ptt
            LineWidth = LastRow
            _matrixPrinter.SectionTitle = _messageTexts(73)
            ReportPrinter.AddSectionEntry(86, 73, Bucket, Sections)
            _matrixPrinter.NumRows = LineWidth
            _matrixPrinter.Dbl = Capacity
            _matrixPrinter.NumColumns = 4
            _matrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
            _matrixPrinter.MaxColumns = 4
            _matrixPrinter.ColFormat(1) = StringTable.GetString(892374)
            _matrixPrinter.ColFormat(2) = StringTable.GetString(1182252)
            _matrixPrinter.ColFormat(3) = StringTable.GetString(1182252)
            _matrixPrinter.ColFormat(4) = StringTable.GetString(894086)
            _matrixPrinter.NumHeaders = 2
            ' -1 is the integer value of True in Visual Basic.
            _matrixPrinter.BoldHeaders = -1
            _matrixPrinter.UnderlineHeaders = -1
            _matrixPrinter.MatFormat = 1
            _matrixPrinter.LabelRuler = _rulers(3)
            _matrixPrinter.DataRuler = _rulers(3)
            _matrixPrinter.CornerText2 = _messageTexts(74)
            ' Header slot 1 is left empty, while all four footer slots are filled.
            ReDim _histogramHeaders(4)
            ReDim _histogramFooters(4)
            _histogramHeaders(2) = _messageTexts(49)
            _histogramHeaders(3) = _messageTexts(51)
            _histogramHeaders(4) = _messageTexts(75)
            _histogramFooters(1) = _messageTexts(77)
            _histogramFooters(2) = _messageTexts(78)
            _histogramFooters(3) = _messageTexts(78)
            _histogramFooters(4) = _messageTexts(76)
            ReDim _histogramLabels(LineWidth)
            ReDim _histogramTable(LineWidth, 4)
            ' Despite its name, MinY holds the total of all frequencies and serves as the percent
            ' denominator.
            MinY = 0
            For Delay = 1 To LineWidth
                MinY += _frequencies(Delay)
            Next
            CumulativeSum = 0
            MaxRatio = 1
            For Delay = 1 To LineWidth
                _histogramLabels(Delay) = Format(Delay, "")
                _histogramTable(Delay, 1) = _frequencies(Delay)
                ' When the total is zero, columns 2 and 3 keep the zeros left by the ReDim above.
                If MinY > 0 Then
                    _histogramTable(Delay, 2) = _histogramTable(Delay, 1) / MinY * 100
                    CumulativeSum += _histogramTable(Delay, 2)
                    _histogramTable(Delay, 3) = CumulativeSum
                End If
                If _histogramTable(Delay, 1) > 0 Then
                    ' Frequencies of 50, 30 and 20 (total 100) give percents of 50, 30 and 20,
                    ' cumulative values of 50, 80 and 100, and ratios of 1, about 1.667 and 2.5.
                    _histogramTable(Delay, 4) = _histogramTable(1, 1) / _histogramTable(Delay, 1)
                Else
                    ' A zero frequency gets this fixed large ratio, which alone pushes MaxRatio
                    ' into the 1000-or-more footer.
                    _histogramTable(Delay, 4) = 9999.9999
                End If
                If _histogramTable(Delay, 4) > MaxRatio Then
                    MaxRatio = _histogramTable(Delay, 4)
                End If
            Next
            ' MaxRatio starts at 1, so the smallest footer is chosen unless some ratio reaches
            ' 100. In the example above, the 2.5 maximum selects message 81.
            If MaxRatio >= 1000 Then
                _matrixPrinter.Footer1 = _messageTexts(83)
            ElseIf MaxRatio >= 100 Then
                _matrixPrinter.Footer1 = _messageTexts(82)
            Else
                _matrixPrinter.Footer1 = _messageTexts(81)
            End If
            MatrixPrinter.PrintMatrix(0, _matrixPrinter, _histogramTable, _histogramLabels, _histogramHeaders, _histogramFooters, _tableFormat)
            ReportPrinter.WriteBlankLine(_tableFormat)
        End Sub

        ''' <summary>
        ''' Lists each variable's inflation value with 1 - 1/value and 1/value, paginated like
        ''' PrintFirstPage. Afterwards it writes one of two closing messages, depending on whether
        ''' any value exceeded 10.
        ''' </summary>
        Private Sub PrintSectionRows()
            ReportPrinter.AddSectionEntry(148, 52, Bucket, Sections)
            ReportSettings.PageLayout.OutputWidth = 4 + Marker
            Rank = 0
            ' _variableCount works as a flag, not a count: it only goes from 0 to 1.
            _variableCount = 0
            _tableFormat.FirstSectionTitle = 1
            For Delay = 1 To LastRow
                ' Reallocating Payload for each row clears the previous row's values, so columns 2
                ' and 3 print as zero when the value is not positive.
                ReDim Payload(4)
                If Rank = 0 Then
                    _tableFormat.TitleRuler = _rulers(6)
                    ReportPrinter.WriteTitleBlock(_tableFormat)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(2), _tableFormat)
                    ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
                    ReportPrinter.WriteSectionTitle(_messageTexts(52), 0, _tableFormat)
                    ReportPrinter.ApplyFormatting(_tableFormat, 1, 0)
                    ReportPrinter.WriteCells(_messageTexts(11), 0, _messageTexts(55), 0, _messageTexts(30), 0, "", 0, _tableFormat)
                    ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
                    ReportPrinter.WriteCells(_messageTexts(7), 0, _messageTexts(56), 0, _messageTexts(58), 0, _messageTexts(59), 0, _tableFormat)
                    ReportPrinter.ApplyFormatting(_tableFormat, 0, 0)
                End If
                Rank = Rank + 1
                Payload(1) = _caseRecords(LastRow).VarianceInflation(Delay)
                If _caseRecords(LastRow).VarianceInflation(Delay) > 10 Then
                    _variableCount = 1
                End If
                If _caseRecords(LastRow).VarianceInflation(Delay) > 0 Then
                    ' A value of 4 gives 0.75 here and 0.25 in the next column. The two always sum
                    ' to 1.
                    Payload(2) = 1 - 1 / _caseRecords(LastRow).VarianceInflation(Delay)
                    Payload(3) = 1 - Payload(2)
                End If
                ReportPrinter.WriteCells(_rowLabels(Delay), 0, ValueFormatter.FormatValue(Payload(1), _columnFormats(5)), Capacity, ValueFormatter.FormatValue(Payload(2), _columnFormats(3)), Capacity, ValueFormatter.FormatValue(Payload(3), _columnFormats(3)), Capacity, _tableFormat)
                ' Unlike PrintFirstPage, no blank line is written before the notes.
                If Rank = ReportSettings.PageLayout.PageLimit Or Delay = LastRow Then
                    Rank = 0
                    PrintNotes()
                End If
            Next
            ' Message 48 is written if any variable exceeded 10, otherwise message 47.
            If _variableCount = 0 Then
                ReportPrinter.WriteCells(_messageTexts(47), 0, _tableFormat)
            Else
                ReportPrinter.WriteCells(_messageTexts(48), 0, _tableFormat)
            End If
            ReportPrinter.WriteBlankLine(_tableFormat)
        End Sub

        ''' <summary>
        ''' Closes a page. Each of the two note lines is written only when it is non-empty, a blank
        ''' line follows if at least one was written, and then a page break is requested so the next
        ''' header block starts cleanly.
        ''' </summary>
        Private Sub PrintNotes()
            If Caption <> "" Then
                ReportPrinter.WriteCells(Caption, 0, _tableFormat)
            End If
            If FontName <> "" Then
                ReportPrinter.WriteCells(FontName, 0, _tableFormat)
            End If
            ' Comparing with > gives the same result as <> here, because any non-empty string
            ' sorts after an empty one.
            If Caption > "" Or FontName > "" Then
                ReportPrinter.WriteBlankLine(_tableFormat)
            End If
            ReportPrinter.InsertPageBreakIfNeeded(_tableFormat)
        End Sub

    End Class
End Namespace
