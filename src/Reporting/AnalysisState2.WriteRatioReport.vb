' Prints a ratio statistics table with one row per loop pass and a summary page with a two-row
' column header. WriteRatioReport sets the output width and page state, calls BuildSecondPage and
' LoadFactors, then repeats ComputePeriodStats, formats eleven columns into _rowValues and prints
' the row. The _itemIndex, the per-item arrays and the page counters are shared state that
' ComputePeriodStats, BuildSecondPage and TableBuilder.AdvanceCounter read or update between rows.
' When Attempt is nonzero, footnote lines follow the table.
Option Strict Off
Option Explicit On

Imports System
Imports VB = Microsoft.VisualBasic

Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2

    Private Sub WriteRatioReport()
        Dim StandDev As Double
        _sheet.FirstSectionTitle = 1
        ' Width is seven plus one per sample, and seven more when Attempt is nonzero, so 5 samples
        ' give 12 or 19.
        ReportSettings.PageLayout.OutputWidth = 7 + _sampleCount
        If Attempt <> 0 Then
            ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 7
        End If
        _rowsPerPage = 8
        ' Starting the count at _rowsPerPage charges the first page with the same eight-line
        ' allowance that a page break restores.
        _rowsWritten = _rowsPerPage
        ' Elements 1 through 11 hold the row's cells in print order, and element 0 is not used
        ' here.
        ReDim _rowValues(11)
        BuildSecondPage()
        LoadFactors()
        ' The loop runs _sampleCount + 1 times, and each pass reads the arrays at whatever
        ' _itemIndex ComputePeriodStats leaves.
        For IterationCount = 1 To _sampleCount + 1
            Call ComputePeriodStats()
            CriticalValue = _numerators(_itemIndex) / ColumnIndices(_itemIndex)
            TStatistic = DataY(_itemIndex) / DataZ(_itemIndex)
            Margin = 100 / ColumnIndices(_itemIndex) * SampleValues(_itemIndex) / _totals(_itemIndex)
            _sampleSize = ColumnIndices(_itemIndex)
            Spacing = 100 / _totals(_itemIndex) * PercentValues(_itemIndex) / _sampleSize
            ' Squaring and then taking the square root yields the absolute value, so this is 100 /
            ' CriticalValue times |_deviations / _sampleSize|.
            Intercept = 100 / CriticalValue * Math.Sqrt((_deviations(_itemIndex) / _sampleSize) ^ 2)
            ' With 20 sales and TrimPercent 10, Wedge is 20 * 0.8 = 16, the divisor for column 11.
            Wedge = _sampleSize * (1 - 2 * TrimPercent / 100)
            _rowValues(2) = _sampleSize
            _rowValues(3) = ValueFormatter.FormatValue(_scaleFactor * WeightVector(_itemIndex), AppraisalFormat.RatioStats)
            _rowValues(4) = ValueFormatter.FormatValue(_scaleFactor * ClassWidths(_itemIndex), AppraisalFormat.RatioStats)
            _rowValues(5) = ValueFormatter.FormatValue(_scaleFactor * TransformedValues(_itemIndex), AppraisalFormat.RatioStats)
            StandDev = MissingValue
            ' The square root is taken only when at least two sales exist and the residual sum is
            ' non-negative, and otherwise it stays MissingValue.
            If _sampleSize >= 2 And _residuals(_itemIndex) >= 0 Then
                StandDev = _residuals(_itemIndex) / (_sampleSize - 1)
                StandDev = Math.Sqrt(Math.Abs(StandDev))
            End If
            _rowValues(6) = ValueFormatter.FormatValue(100 * RowIndices(_itemIndex) / _sampleSize, AppraisalFormat.PercentStats)
            ' For the Ratios type, columns 7 and 8 print a fixed string in place of numbers.
            If _ratioType <> FENBEFEN.Enums._RatioType.Ratios Then
                _rowValues(7) = ValueFormatter.FormatValue(Spacing, AppraisalFormat.PercentStats)
                _rowValues(8) = ValueFormatter.FormatValue(100 * Intercept, AppraisalFormat.RatioStats)
            Else
                _rowValues(7) = StringTable.GetString(921632)
                _rowValues(8) = StringTable.GetString(921632)
            End If
            _rowValues(9) = ValueFormatter.FormatValue(_scaleFactor * GroupMeans(_itemIndex), AppraisalFormat.RatioStats)
            _rowValues(10) = ValueFormatter.FormatValue(GroupVariances(_itemIndex), AppraisalFormat.PercentStats)
            ' A single sale prints its own ratio. An odd count whose trimmed size falls below one
            ' prints the total. For example, 3 sales with TrimPercent 40 give Wedge 3 * 0.2 = 0.6.
            ' All other cases divide Coefficients by Wedge.
            If _sampleSize = 1 Then
                _rowValues(11) = ValueFormatter.FormatValue(_scaleFactor * CriticalValue, AppraisalFormat.RatioStats)
            ElseIf MathHelper.IsOdd(_sampleSize) <> 0 Then
                If Wedge < 1 Then
                    _rowValues(11) = ValueFormatter.FormatValue(_scaleFactor * _totals(_itemIndex), AppraisalFormat.RatioStats)
                Else
                    _rowValues(11) = ValueFormatter.FormatValue(_scaleFactor * Coefficients(_itemIndex) / Wedge, AppraisalFormat.RatioStats)
                End If
            Else
                _rowValues(11) = ValueFormatter.FormatValue(_scaleFactor * Coefficients(_itemIndex) / Wedge, AppraisalFormat.RatioStats)
            End If
            ' The blank line before the first row is written and counted only in detail mode.
            If _itemIndex = 0 AndAlso _showDetails Then
                ReportPrinter.WriteBlankLine(_sheet)
                _rowsWritten = _rowsWritten + 1
            End If
            ' Without details only the first row prints, and _rowsWritten rises only for rows
            ' that print.
            If _showDetails Then
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _
                  _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces, _
                  _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _
                  _rowValues(7), _decimalPlaces, _rowValues(8), _decimalPlaces, _
                  _rowValues(9), _decimalPlaces, _rowValues(10), _decimalPlaces, _
                  _rowValues(11), _decimalPlaces, _sheet)
            ElseIf _itemIndex = 0 Then
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _
                  _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces, _
                  _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _
                  _rowValues(7), _decimalPlaces, _rowValues(8), _decimalPlaces, _
                  _rowValues(9), _decimalPlaces, _rowValues(10), _decimalPlaces, _
                  _rowValues(11), _decimalPlaces, _sheet)
            End If
            If _showDetails OrElse _itemIndex = 0 Then _rowsWritten = _rowsWritten + 1
            ' A page break happens only while IterationCount is below _sampleCount. The last two
            ' passes never start a new page, even past PageLimit.
            If _rowsWritten > ReportSettings.PageLayout.PageLimit AndAlso IterationCount < _sampleCount Then
                Call BuildSecondPage()
                _rowsWritten = _rowsPerPage
            End If
            ' SampleIndices is stepped against _pageStarts and _pageEnds here, after the row is
            ' printed and before the next ComputePeriodStats call.
            TableBuilder.AdvanceCounter(Options.FactorCount, SampleIndices, _pageStarts, _pageEnds)
        Next IterationCount
        If Attempt <> 0 Then
            ' The footnotes fill eight or more lines, so if fewer than eight lines remain on the
            ' page, a title block is written first instead of a blank line.
            If _rowsWritten > ReportSettings.PageLayout.PageLimit - 8 Then
                ReportPrinter.WriteTitleBlock(_sheet)
            Else
                ReportPrinter.WriteBlankLine(_sheet)
            End If
            ReportPrinter.WriteCells(WithinPercentText & StringTable.GetString(1301843) & WithinPercentText & StringTable.GetString(1301973), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1302004), 0, _sheet)
            ' In the Ratios case, the same extra line is written after each of the two lines
            ' before it.
            If _ratioType = FENBEFEN.Enums._RatioType.Ratios Then
                ReportPrinter.WriteCells(StringTable.GetString(1302093), 0, _sheet)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(1302269), 0, _sheet)
            If _ratioType = FENBEFEN.Enums._RatioType.Ratios Then
                ReportPrinter.WriteCells(StringTable.GetString(1302093), 0, _sheet)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(1302356), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1302451), 0, _sheet)
            ReportPrinter.WriteCells(TrimPercentText & StringTable.GetString(1302564) & TrimPercentText & StringTable.GetString(1302591) & TrimPercentText & StringTable.GetString(1302652), 0, _sheet)
        End If
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteBlankLine(_sheet)
        ' These shared texts are cleared so that the next report starts empty.
        ResultText = ""
        XmlTag = ""
        _footer = ""
    End Sub

    ''' <summary>
    ''' Sets the title ruler and prints the title block, then writes a section heading and two
    ''' header rows under a seven-position ruler.
    ''' </summary>
    Private Sub BuildSummaryPage()
        _sheet.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_sheet)
        ' Tab positions run from 0.5 to 7, each followed by an alignment code: the first stop gets
        ' 0 and the rest get 1.
        ReportPrinter.SetRulerSixTabStops(_rulers(7), 7, 0.5, 2.2, 3.2, 4.2, 5.2, 6.2, 7, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(7), _sheet)
        ' Formatting is switched on with (1, 1) for the heading and header rows and reset with (0,
        ' 0) afterward.
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ReportPrinter.WriteSection(StringTable.GetString(1302745), StringTable.GetString(1302848), 0, _sheet)
        ReportPrinter.WriteBlankLine(_sheet)
        ' The two rows stack into column captions: the first gives two alternating pairs of
        ' captions and the second gives a second line under each.
        ReportPrinter.WriteRow(HeaderText2, 0, "", 0, StringTable.GetString(200995), 0, StringTable.GetString(750500), 0, StringTable.GetString(200995), 0, StringTable.GetString(750500), 0, _sheet)
        ReportPrinter.WriteRow(FooterText, 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(204463), 0, StringTable.GetString(11433), 0, StringTable.GetString(11433), 0, _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 0, 0)
    End Sub
End Class
End Namespace
