' Computes ratio statistics with confidence bounds for each item and writes them as rows of a
' paged, tab-aligned text table, plus the column-heading block for that table. BuildRatioReport
' resets the row counter and row buffer, then runs one loop pass per table row. Each pass calls
' ComputePeriodStats, derives means, a ratio and two interval half-widths, formats them into
' _rowValues and prints them. It starts a new page whenever the page limit is passed. The loop
' depends on ComputePeriodStats and TableBuilder.AdvanceCounter to move the shared index state
' between passes.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2

    Private Sub BuildRatioReport()
        _sheet.FirstSectionTitle = 1
        ' Output width grows with the sample count: seven fixed columns plus one per sample.
        ReportSettings.PageLayout.OutputWidth = 7 + _sampleCount
        _rowsPerPage = 1 * 8
        ' Starting the counter at _rowsPerPage (8) counts the heading lines as already used, and
        ' the same reset follows every page break below.
        _rowsWritten = _rowsPerPage
        ' ReDim gives indices 0 to 11; the printed row reads slots 1 to 11.
        ReDim _rowValues(11)
        BuildRulerReport()

        Dim z As Double
        LoadFactors()
        For IterationCount = 1 To _sampleCount + 1 Step 1
            ComputePeriodStats()
            ' n for the current item is the divisor in every mean and interval below, so a zero
            ' count would turn them into infinities or NaN.
            _sampleSize = ColumnIndices(_itemIndex)
            ' CriticalValue is the numerator total over n, which is a mean, while TStatistic is
            ' the ratio of the Y and Z totals and Multiplier is Z's mean.
            CriticalValue = _numerators(_itemIndex) / ColumnIndices(_itemIndex)
            TStatistic = DataY(_itemIndex) / DataZ(_itemIndex)
            Alpha = DataY(_itemIndex) / _sampleSize
            Multiplier = DataZ(_itemIndex) / _sampleSize
            Wedge = _sampleSize * (1 - 2 * TrimPercent / 100)
            _rowValues(2) = _sampleSize
            _rowValues(3) = ValueFormatter.FormatValue(_scaleFactor * _totals(_itemIndex), AppraisalFormat.RatioStats)
            _rowValues(4) = ValueFormatter.FormatValue(_scaleFactor * PredictedValues(_itemIndex), AppraisalFormat.RatioStats)
            _rowValues(5) = ValueFormatter.FormatValue(_scaleFactor * ObservedSeries(_itemIndex), AppraisalFormat.RatioStats)

            ' z keeps MissingValue unless n is at least 2 and the residual is non-negative; for
            ' example, a residual of 36 with n = 10 gives sqrt(36/9) = 2.
            z = MissingValue
            If _sampleSize >= 2 And _residuals(_itemIndex) >= 0 Then
                z = _residuals(_itemIndex) / (_sampleSize - 1)
                z = Math.Sqrt(Math.Abs(z))
            End If
            ' Drift is the half-width of the mean's interval: the t quantile at 1 - (1 -
            ' ThresholdValue/100)/2 with n - 1 degrees of freedom, times z/sqrt(n); with 95, n =
            ' 10 and z = 2 this is about 2.262 × 2 / 3.162 ≈ 1.43.
            Drift = NormalDistribution.TQuantile(1 - (1 - ThresholdValue / 100) / 2, _sampleSize - 1) * z / Math.Sqrt(_sampleSize)
            _rowValues(6) = ValueFormatter.FormatValue(_scaleFactor * CriticalValue, AppraisalFormat.RatioStats)
            ' A single observation gives no interval, so both bounds print blank.
            If _sampleSize = 1 Then
                _rowValues(7) = ""
                _rowValues(8) = ""
            Else
                _rowValues(7) = ValueFormatter.FormatValue(_scaleFactor * (CriticalValue - Drift), AppraisalFormat.RatioStats)
                _rowValues(8) = ValueFormatter.FormatValue(_scaleFactor * (CriticalValue + Drift), AppraisalFormat.RatioStats)
            End If
            Loss = NormalDistribution.TQuantile(1 - (1 - ThresholdValue / 100) / 2, _sampleSize - 1)
            ' Gain is the ratio's half-width: the same t quantile times sqrt(W - 2RU + R²V), where
            ' R is TStatistic, divided by Z's mean times sqrt(n(n - 1)).
            Gain = Loss * Math.Sqrt(DataW(_itemIndex) - 2 * TStatistic * DataU(_itemIndex) + TStatistic ^ 2 * DataV(_itemIndex)) / (Multiplier * Math.Sqrt(_sampleSize * (_sampleSize - 1)))
            _rowValues(9) = ValueFormatter.FormatValue(_scaleFactor * TStatistic, AppraisalFormat.RatioStats)
            If _sampleSize = 1 Then
                _rowValues(10) = ""
                _rowValues(11) = ""
            Else
                _rowValues(10) = ValueFormatter.FormatValue(_scaleFactor * (TStatistic - Gain), AppraisalFormat.RatioStats)
                _rowValues(11) = ValueFormatter.FormatValue(_scaleFactor * (TStatistic + Gain), AppraisalFormat.RatioStats)
            End If
            ' Write report line
            If _itemIndex = 0 AndAlso _showDetails Then
                ReportPrinter.WriteBlankLine(_sheet)
                _rowsWritten = _rowsWritten + 1
            End If
            ' With details on, every pass prints a row; otherwise only passes where _itemIndex is
            ' 0 print one.
            If _showDetails Then
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces, _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _rowValues(7), _decimalPlaces, _rowValues(8), _decimalPlaces, _rowValues(9), _decimalPlaces, _rowValues(10), _decimalPlaces, _rowValues(11), _decimalPlaces, _sheet)
            ElseIf _itemIndex = 0 Then
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces, _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _rowValues(7), _decimalPlaces, _rowValues(8), _decimalPlaces, _rowValues(9), _decimalPlaces, _rowValues(10), _decimalPlaces, _rowValues(11), _decimalPlaces, _sheet)
            End If
            ' The counter rises only when a row was actually printed, mirroring the conditions
            ' above.
            If _showDetails OrElse _itemIndex = 0 Then _rowsWritten = _rowsWritten + 1
            If _rowsWritten > ReportSettings.PageLayout.PageLimit Then
                ' No page break on the final two passes, so the report does not end with an empty
                ' heading.
                If IterationCount < _sampleCount Then
                    BuildRulerReport()
                    _rowsWritten = _rowsPerPage
                End If
            End If
            ' Runs at the end of every pass, after printing and paging, with the factor count and
            ' the sample and page index arrays.
            TableBuilder.AdvanceCounter(Options.FactorCount, SampleIndices, _pageStarts, _pageEnds)
        Next IterationCount

        ' Print two blank lines.
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteBlankLine(_sheet)
        ' Shared text fields are cleared once the table is finished.
        ResultText = ""
        XmlTag = ""
        _footer = ""

    End Sub
    Private Sub WriteReportHeader()
        _sheet.TitleRuler = _rulers(1)

        ReportPrinter.WriteTitleBlock(_sheet)
        ' Formatting (1,1) wraps heading lines and (0,0) returns to body text.
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ReportPrinter.WriteSection(StringTable.GetString(1302967), StringTable.GetString(1302967), 0, _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(1303032), 0, _sheet)
        ReportPrinter.WriteCells(StringTable.GetString(1303115), 0, _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ' Eleven tab stops from 0.5 to 7.9 set the column grid that the ten-cell heading rows
        ' align to.
        ReportPrinter.SetRulerTenTabStops(_rulers(7), 11, 0.5, 2, 2.9, 3.6, 4.25, 4.9, 5.6, 6.3, 6.95, 7.6, 7.9, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(7), _sheet)
        'Print Report Text
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(1301087), 0, StringTable.GetString(800326), 0, StringTable.GetString(915714) & ConfidencePercentText & StringTable.GetString(1303238), 0, "", 0, _sheet)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(837063), 0, StringTable.GetString(83496), 0, StringTable.GetString(1303255), 0, "", 0, _sheet)
        ReportPrinter.WriteRow(HeaderText2, 0, "", 0, StringTable.GetString(803074), 0, StringTable.GetString(1301087), 0, StringTable.GetString(850687), 0, "", 0, StringTable.GetString(348075), 0, StringTable.GetString(1303296), 0, StringTable.GetString(1303311), 0, "", 0, _sheet)
        ReportPrinter.WriteRow(FooterText, 0, StringTable.GetString(623777), 0, StringTable.GetString(201047), 0, StringTable.GetString(837063), 0, StringTable.GetString(340974), 0, StringTable.GetString(955391), 0, StringTable.GetString(817308), 0, StringTable.GetString(1119113) & NoteText & StringTable.GetString(36888), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 0, 0)
    End Sub
End Class
End Namespace
