' Builds two parts of a report on the shared _sheet. BuildPriceReport prints a summary page and
' loads factors. It then makes one pass per sample plus one, computing statistics for the current
' item into class fields and formatting five values into the interim row array. Each pass prints
' that row for every item in detail mode, or only for item 0 otherwise, and starts a new summary
' page when the row count passes the page limit. BuildRulerReport writes a title block and section
' heading, then prints header rows under an eight-tab ruler followed by a ten-tab ruler in the
' same slot.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2

#Region " Private Members "
    ''' <summary>
    ''' Cells of one printed row: BuildPriceReport overwrites indices 2 through 6 on every pass,
    ''' while index 1 is printed but not assigned in this routine.
    ''' </summary>
    Dim _rowValues As Object() 'interim array
#End Region

#Region " Write File "

    Private Sub BuildPriceReport()
        With _sheet
            .FirstSectionTitle = 1
        End With

        ' Seven fixed columns plus one per sample, so 5 samples give a width of 12.
        ReportSettings.PageLayout.OutputWidth = 7 + _sampleCount

        _rowsPerPage = 8
        ' The count starts at the page header height so the eight summary-page lines count toward
        ' the page limit.
        _rowsWritten = _rowsPerPage  '8  'start collecting data after this line

        'Setup
        ReDim _rowValues(11)
        Call BuildSummaryPage()
        Call LoadFactors()

        'Appraisal
        For IterationCount = 1 To _sampleCount + 1

            ' The loop runs _sampleCount + 1 times, so 4 samples give 5 passes.
            Call ComputePeriodStats()
            'setup.
            CriticalValue = _numerators(_itemIndex) / ColumnIndices(_itemIndex)
            TStatistic = DataY(_itemIndex) / DataZ(_itemIndex)
            'appraisal.
            Margin = 100 / ColumnIndices(_itemIndex) * SampleValues(_itemIndex) / _totals(_itemIndex)
            ' _sampleSize must be set here because Spacing and Intercept below divide by it.
            _sampleSize = ColumnIndices(_itemIndex)
            Spacing = 100 / _totals(_itemIndex) * PercentValues(_itemIndex) / _sampleSize
            ' The square root of a square is the absolute value; deviation -6, size 3 and
            ' CriticalValue 50 give 100 / 50 * 2 = 4.
            Intercept = 100 / CriticalValue * _
                  Math.Sqrt((Math.Pow(_deviations(_itemIndex) / _sampleSize, 2)))
            'graphics.
            Wedge = _sampleSize * (1 - (2 * TrimPercent / 100))
            'write file.
            _rowValues(2) = _sampleSize
            ' DataY and DataZ are divided by the sample size to give per-sample averages, while
            ' RowMeans and RowSums are formatted as they stand.
            _rowValues(3) = ValueFormatter.FormatValue(DataY(_itemIndex) / _sampleSize, AppraisalFormat.Price_App)
            _rowValues(4) = ValueFormatter.FormatValue(DataZ(_itemIndex) / _sampleSize, AppraisalFormat.Price_App)
            _rowValues(5) = ValueFormatter.FormatValue(RowMeans(_itemIndex), AppraisalFormat.Price_App)
            _rowValues(6) = ValueFormatter.FormatValue(RowSums(_itemIndex), AppraisalFormat.Price_App)

            ' In detail mode a blank line is written before each item-0 row and counted toward the
            ' page.
            If (_itemIndex = 0) AndAlso _showDetails Then
                Call ReportPrinter.WriteBlankLine(_sheet)
                _rowsWritten += 1
            End If
            If _showDetails Then
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _
                                _rowValues(2), _decimalPlaces, _
                                _rowValues(3), _decimalPlaces, _
                                _rowValues(4), _decimalPlaces, _
                                _rowValues(5), _decimalPlaces, _
                                _rowValues(6), _decimalPlaces, _
                                _sheet)
            Else
                ' Without details, only the item-0 row of each group is printed.
                If (_itemIndex = 0) Then
                    Call ReportPrinter.WriteRow(_rowValues(1), 0, _
                                    _rowValues(2), _decimalPlaces, _
                                    _rowValues(3), _decimalPlaces, _
                                    _rowValues(4), _decimalPlaces, _
                                    _rowValues(5), _decimalPlaces, _
                                    _rowValues(6), _decimalPlaces, _
                                    _sheet)
                End If
            End If
            ' The counter advances only on passes that printed a row; summary passes print
            ' nothing for items other than 0.
            If _showDetails OrElse (_itemIndex = 0) Then
                _rowsWritten += 1
            End If

            ' No page is opened on the last two passes, when IterationCount is _sampleCount or
            ' _sampleCount + 1.
            If _rowsWritten > ReportSettings.PageLayout.PageLimit _
                    AndAlso IterationCount < _sampleCount Then
                'start new page.
                Call BuildSummaryPage()
                ' The counter resets to the header height because BuildSummaryPage reprints the
                ' same eight lines.
                _rowsWritten = _rowsPerPage  '8
            End If
            ' The counter advances on every pass, whether or not a row was printed.
            Call TableBuilder.AdvanceCounter _
                       (Options.FactorCount, _
                        SampleIndices, _
                        _pageStarts, _
                        _pageEnds)
        Next IterationCount

        Call ReportPrinter.WriteBlankLine(_sheet)
        Call ReportPrinter.WriteBlankLine(_sheet)
        ' Shared text fields are cleared once the table ends.
        ResultText = ""
        XmlTag = ""
        _footer = ""
    End Sub
    Private Sub BuildRulerReport()

        With _sheet
            ' The title uses ruler 1, while the tables below reuse ruler 7.
            .TitleRuler = _rulers(1)
        End With

        Call ReportPrinter.WriteTitleBlock(_sheet)
        Call ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ' The same string is passed as both heading arguments.
        Call ReportPrinter.WriteSection(StringTable.GetString(1017669), StringTable.GetString(1017669), 0, _sheet)

        'Sample.
        Call ReportPrinter.SetRulerEightTabStops(_rulers(7), 9, 0.5, 1.8, 2.6, 3.8, 4.5, 5.7, 6.4, 7.75, 7.9, 0, 1, 1, 1, 1, 1, 1, 1, 1)
        Call ReportPrinter.ApplyTabStops(_rulers(7), _sheet)

        ' Every cell except the seventh is empty, so a single label sits over that column.
        Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(824648), 0, "", 0, "", 0, _sheet)
        ' Three of the labels wrap DisplayLabel between two fixed strings.
        Call ReportPrinter.WriteRow(HeaderText2, 0, _
                        "", 0, _
                        StringTable.GetString(824648), 0, _
                        StringTable.GetString(566725) & DisplayLabel & StringTable.GetString(1302935), 0, _
                        StringTable.GetString(824648), 0, _
                        StringTable.GetString(566714) & DisplayLabel & StringTable.GetString(1302935), 0, _
                        StringTable.GetString(1301078), 0, _
                        StringTable.GetString(1302946) & DisplayLabel & StringTable.GetString(1302935), 0, _
                        _sheet)

        'Appraisal.
        Call ReportPrinter.SetRulerTenTabStops(_rulers(7), 11, 0.5, 1.8, 2.6, 3.2, 3.8, 4.5, 5.1, 5.7, 6.4, 7, 7.6, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
        ' The same ruler slot is reset to ten tabs, so the eight-tab layout no longer applies to
        ' the eleven-cell row that follows.
        Call ReportPrinter.ApplyTabStops(_rulers(7), _sheet)

        Call ReportPrinter.WriteRow(FooterText, 0, _
                                StringTable.GetString(623777), 0, _
                                StringTable.GetString(11433), 0, _
                                StringTable.GetString(84070), 0, _
                                StringTable.GetString(84133), 0, _
                                StringTable.GetString(204463), 0, _
                                StringTable.GetString(84070), 0, _
                                StringTable.GetString(84133), 0, _
                                StringTable.GetString(204463), 0, _
                                StringTable.GetString(84070), 0, _
                                StringTable.GetString(84133), 0, _
                                _sheet)

        ' Formatting is reapplied with 0, 0 after the headers, against 1, 1 before the title
        ' block.
        Call ReportPrinter.ApplyFormatting(_sheet, 0, 0)
    End Sub
#End Region

End Class
End Namespace
