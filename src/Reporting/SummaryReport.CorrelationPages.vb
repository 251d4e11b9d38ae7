' Four routines each add an entry to the section list, reset the shared _matrixPrinter, and set
' its title, column formats, header style, size and page limits. Each then fills label, footer and
' data arrays, passes them to MatrixPrinter.PrintMatrix and writes a blank line. The first two
' routines tabulate per-case figures from _caseRecords. The third prints _weightMatrix sized by
' Marker, and the fourth prints _loadingMatrix beside a fixed frequency column. All four share the
' printer, _tableFormat and the scratch arrays, so each one sets every printer field it needs
' after ResetPrintType.
Namespace Reporting
Partial Friend NotInheritable Class SummaryReport

#Region "Section Subroutines"

    ''' <summary>
    ''' Prints a LastRow by LastRow matrix where cell (i, j) is _caseRecords(i).Correlations(j).
    ''' Rows are numbered, and footer j is the VarName of the Factors2 entry at Ranks(j).
    ''' </summary>
    Private Sub BuildPageOne()

        ReportPrinter.AddSectionEntry(63, 63, Bucket, Sections)
        ' The output width is four plus one per matrix column, so LastRow = 8 gives 12.
        ReportSettings.PageLayout.OutputWidth = 4 + LastRow
        MatrixPrinter.ResetPrintType(_matrixPrinter)
        _matrixPrinter.Page = _tableFormat.Ptt
        _matrixPrinter.SectionTitle = _messageTexts(63)
        _matrixPrinter.Dbl = Capacity
        ' Only six column formats are set, which matches MaxColumns = 6 below.
        For Delay = 1 To 6
            _matrixPrinter.ColFormat(Delay) = _columnFormats(5)
        Next
        _matrixPrinter.NumHeaders = 1
        _matrixPrinter.BoldHeaders = -1
        _matrixPrinter.UnderlineHeaders = -1
        _matrixPrinter.MatFormat = 1
        _matrixPrinter.NumRows = LastRow
        _matrixPrinter.NumColumns = LastRow
        _matrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
        ProgressReporter.DoEvents()
        _matrixPrinter.MaxColumns = 6
        _matrixPrinter.LabelRuler = _rulers(3)
        _matrixPrinter.DataRuler = _rulers(3)
        _matrixPrinter.CornerText1 = _messageTexts(61)

        ' These arrays are filled from index 1, so element 0 is left unused.
        ReDim Titles(LastRow)
        For Delay = 1 To LastRow
            Titles(Delay) = CStr(Delay)
        Next

        ReDim Footers(LastRow)
        For Delay = 1 To LastRow
            Footers(Delay) = Factors2(Ranks(Delay)).VarName
        Next

        ReDim _summaryStats(LastRow, LastRow)
        For TickCount = 1 To LastRow
            For Delay = 1 To LastRow
                _summaryStats(TickCount, Delay) = _caseRecords(TickCount).Correlations(Delay)
            Next
        Next

        MatrixPrinter.PrintMatrix(0, _matrixPrinter, _summaryStats, Titles, Footers, _rowLabels, _tableFormat)
        ReportPrinter.WriteBlankLine(_tableFormat)
        ' The scratch matrix is zeroed after printing but keeps its dimensions. The next routine
        ' ReDims it before use.
        Array.Clear(_summaryStats, 0, _summaryStats.Length)

    End Sub

    ''' <summary>
    ''' Prints one row per case with five columns: Score, Limit, the sum of squared weights, the
    ''' mean correlation and the largest correlation.
    ''' </summary>
    Private Sub WriteCorrelationTable()

        ReportPrinter.AddSectionEntry(29, 29, Bucket, Sections)
        ReportSettings.PageLayout.OutputWidth = 4 + LastRow
        MatrixPrinter.ResetPrintType(_matrixPrinter)
        _matrixPrinter.Page = _tableFormat.Ptt
        _matrixPrinter.SectionTitle = _messageTexts(29)
        _matrixPrinter.Dbl = Capacity
        _matrixPrinter.ColFormat(1) = _columnFormats(3)
        _matrixPrinter.ColFormat(2) = _columnFormats(4)
        _matrixPrinter.ColFormat(3) = _columnFormats(1)
        _matrixPrinter.ColFormat(4) = _columnFormats(5)
        _matrixPrinter.ColFormat(5) = _columnFormats(5)
        _matrixPrinter.NumHeaders = 1
        _matrixPrinter.BoldHeaders = -1
        _matrixPrinter.UnderlineHeaders = -1
        _matrixPrinter.MatFormat = 1
        _matrixPrinter.NumRows = LastRow
        _matrixPrinter.NumColumns = 5
        _matrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
        ProgressReporter.DoEvents()
        _matrixPrinter.MaxColumns = 6
        _matrixPrinter.LabelRuler = _rulers(3)
        _matrixPrinter.DataRuler = _rulers(3)
        _matrixPrinter.CornerText1 = _messageTexts(61)

        ReDim Titles(LastRow)
        For Delay = 1 To LastRow
            Titles(Delay) = CStr(Delay)
        Next

        ' Gridlines sets both the footer count and the matrix width. It must match NumColumns = 5
        ' and the five ColFormat entries above.
        Gridlines = 5
        ReDim Footers(Gridlines)
        Footers(1) = StringTable.GetString(836215)
        Footers(2) = StringTable.GetString(571417)
        Footers(3) = StringTable.GetString(1182199)
        Footers(4) = StringTable.GetString(1182206)
        Footers(5) = StringTable.GetString(1182221)

        ReDim _summaryStats(LastRow, Gridlines)
        For TickCount = 1 To LastRow
            With _caseRecords(TickCount)
                _summaryStats(TickCount, 1) = .Score
                _summaryStats(TickCount, 2) = .Limit
                ' Angle starts from the first correlation rather than zero, so the maximum is
                ' correct even when every correlation is negative. Offset2 collects the sum used
                ' for the mean.
                Spacing = 0
                Angle = .Correlations(1)
                Offset2 = 0
                For Delay = 1 To LastRow
                    Offset = .Correlations(Delay)
                    Offset2 += Offset
                    ' With correlations 0.2, -0.5 and 0.9 and LastRow = 3, the mean is 0.2 and the
                    ' maximum is 0.9.
                    If Angle < Offset Then
                        Angle = Offset
                    End If
                    ' Spacing adds the squares of the first LastRow weights, so weights 0.6 and
                    ' 0.8 give 1.0.
                    Spacing += .Weights(Delay) ^ 2
                Next
                _summaryStats(TickCount, 3) = Spacing
                _summaryStats(TickCount, 4) = Offset2 / LastRow
                _summaryStats(TickCount, 5) = Angle
            End With
        Next

        MatrixPrinter.PrintMatrix(0, _matrixPrinter, _summaryStats, Titles, Footers, _rowLabels, _tableFormat)
        ReportPrinter.WriteBlankLine(_tableFormat)
        Array.Clear(_summaryStats, 0, _summaryStats.Length)

    End Sub

    ''' <summary>
    ''' Prints _weightMatrix as a Marker by Marker table. _rowLabels supplies the titles, footers
    ''' and row labels, and one StringTable format is used for all six visible columns. No scratch
    ''' matrix is built here, so nothing is cleared afterwards.
    ''' </summary>
    Private Sub BuildPageThree()

        ReportPrinter.AddSectionEntry(156, 12, Bucket, Sections)
        ReportSettings.PageLayout.OutputWidth = 4 + Marker
        MatrixPrinter.ResetPrintType(_matrixPrinter)
        _matrixPrinter.Page = _tableFormat.Ptt
        _matrixPrinter.SectionTitle = _messageTexts(12)
        _matrixPrinter.Dbl = Capacity
        For Delay = 1 To 6
            _matrixPrinter.ColFormat(Delay) = StringTable.GetString(892355)
        Next
        _matrixPrinter.NumHeaders = 1
        _matrixPrinter.BoldHeaders = -1
        _matrixPrinter.UnderlineHeaders = -1
        _matrixPrinter.MatFormat = 1
        _matrixPrinter.NumRows = Marker
        _matrixPrinter.NumColumns = Marker
        _matrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
        _matrixPrinter.MaxColumns = 6
        _matrixPrinter.LabelRuler = _rulers(2)
        _matrixPrinter.DataRuler = _rulers(2)

        MatrixPrinter.PrintMatrix(0, _matrixPrinter, _weightMatrix, _rowLabels, _rowLabels, _rowLabels, _tableFormat)
        ReportPrinter.WriteBlankLine(_tableFormat)

    End Sub

    ''' <summary>
    ''' LineWidth, copied from LastRow, sets the size of the square table. The table gets one extra
    ''' column for the frequency column declared through FixedColumn.
    ''' </summary>
    Private Sub BuildPageFour()

        ReportSettings.PageLayout.OutputWidth = 4 + Marker
        MatrixPrinter.ResetPrintType(_matrixPrinter)
        LineWidth = LastRow
        _matrixPrinter.SectionTitle = _messageTexts(79)
        ReportPrinter.AddSectionEntry(158, 79, Bucket, Sections)
        _matrixPrinter.Page = _tableFormat.Ptt
        _matrixPrinter.Dbl = Capacity
        _matrixPrinter.FixedColumn = 1
        _matrixPrinter.FixedColumnLabel1 = _messageTexts(77)
        _matrixPrinter.FixedColumnFormat = StringTable.GetString(892374)
        _matrixPrinter.NumRows = LineWidth
        _matrixPrinter.NumColumns = LineWidth
        _matrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
        _matrixPrinter.MaxColumns = 5
        _matrixPrinter.ColFormat(1) = _columnFormats(6)
        _matrixPrinter.ColFormat(2) = _columnFormats(6)
        _matrixPrinter.ColFormat(3) = _columnFormats(6)
        _matrixPrinter.ColFormat(4) = _columnFormats(6)
        _matrixPrinter.ColFormat(5) = _columnFormats(6)
        _matrixPrinter.NumHeaders = 1
        _matrixPrinter.BoldHeaders = -1
        _matrixPrinter.UnderlineHeaders = -1
        _matrixPrinter.MatFormat = 1
        _matrixPrinter.LabelRuler = _rulers(3)
        _matrixPrinter.DataRuler = _rulers(3)
        _matrixPrinter.CornerText1 = _messageTexts(74)

        ReDim _histogramLabels(LineWidth)
        ReDim _histogramFooters(LineWidth)
        ' Column 1 holds the frequencies and columns 2 through LineWidth + 1 hold loadings. The
        ' ReDim starts every cell at zero.
        ReDim _histogramTable(LineWidth, LineWidth + 1)
        For PointCount = 1 To LineWidth
            If PointCount = LastRow + 1 Then
                _histogramFooters(PointCount) = _messageTexts(32)
            Else
                _histogramFooters(PointCount) = _rowLabels(PointCount)
            End If
            _histogramLabels(PointCount) = Format(PointCount)
            ' Row PointCount gets its own frequency in the fixed column.
            _histogramTable(PointCount, 1) = _frequencies(PointCount)
            For SeriesIndex = 1 To LineWidth
                ' The loading matrix is written transposed: _loadingMatrix(PointCount,
                ' SeriesIndex) goes to row SeriesIndex, in a column shifted right by FixedColumn.
                ' A row whose frequency is zero or less keeps only its frequency. For example,
                ' with LineWidth = 3 and _frequencies(2) = 0, columns 2 to 4 of row 2 stay at
                ' zero.
                If _frequencies(SeriesIndex) > 0 Then
                    _histogramTable(SeriesIndex, PointCount + _matrixPrinter.FixedColumn) = _loadingMatrix(PointCount, SeriesIndex)
                End If
            Next
        Next

        ' _histogramFooters is passed twice, so it serves as both the footers and the row labels.
        MatrixPrinter.PrintMatrix(0, _matrixPrinter, _histogramTable, _histogramLabels, _histogramFooters, _histogramFooters, _tableFormat)
        ' Only the label and footer arrays are cleared here. _histogramTable keeps its values
        ' until the next ReDim.
        Array.Clear(_histogramFooters, 0, _histogramFooters.Length)
        Array.Clear(_histogramLabels, 0, _histogramLabels.Length)
        ReportPrinter.WriteBlankLine(_tableFormat)

    End Sub

#End Region

End Class
End Namespace
