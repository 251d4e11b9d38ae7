' Writes two blocks of a regression report to the shared print target: a table of sums of squares
' and mean squares by source, and a two-column panel of fit statistics beside row counts. Both
' methods run in the same order: set the output width, add a section entry, lay out the page
' through RowPredictor, write rows read from _analysis, then finish with a blank line.
' WriteModelSummary also sets _savedNax, _savedDfError and _probabilityValue as class fields, so
' their values outlast the call.
Namespace Reporting

    Partial Friend NotInheritable Class RegressionReport2

        Private Sub WriteModelSummary()
            ' Print a summary output

            ' Page Setup
            ReportSettings.PageLayout.OutputWidth = 12
            ReportPrinter.AddSectionEntry(152, 2, _sectionNumber, _sectionList)
            _printTarget.FirstSectionTitle = 1

            ' Set Column Headings
            RowPredictor.LayoutReportPage(11, 0, _printTarget, _rulers, _messageTexts, _analysis)
            ' ReDim without Preserve clears the array to indices 0 to 8. Only index 3 is used
            ' here, as scratch for each row's second column.
            ReDim _rowValues(8)

            ' The mean row is written only when NoInt is 0. Its count argument, 1 - NoInt, is then
            ' always 1, and SSMean fills both the sum and the mean-square columns.
            If _analysis.Mdl.NoInt = 0 Then
                ReportPrinter.WriteRow(StringTable.GetString(387269), 0, 1 - _analysis.Mdl.NoInt, _zeroIndex, _
                    "", 0, ValueFormatter.FormatValue(_analysis.SSMean, _analysis.FmtMS), _zeroIndex, _
                    ValueFormatter.FormatValue(_analysis.SSMean, _analysis.FmtMS), _zeroIndex, _printTarget)
            End If

            ' When FRatio holds exactly -1.7E+308, the three saved fields keep whatever values
            ' they already had.
            If _analysis.FRatio <> -1.7E+308 Then
                _savedNax = _analysis.NAX
                _savedDfError = _analysis.DFe
                ' The DFe > 0 guard keeps FInverse from being called with a zero or negative error
                ' count. The probability passed is 1 - AlphaTests, so an AlphaTests of 0.05 passes
                ' 0.95.
                If _savedDfError > 0 Then _probabilityValue = NormalDistribution.FInverse(1 - _analysis.AlphaTests, _savedNax, _savedDfError)
            End If

            ' Model terms
            If _analysis.RSquare >= 0 Then _rowValues(3) = ValueFormatter.FormatValue(_analysis.RSquare, _analysis.FmtCorr) Else _rowValues(3) = ""
            ' In the model row, the proportion column shows RSquare only when it is non-negative
            ' and is blank otherwise.
            ReportPrinter.WriteRow(_messageTexts(19), 0, _analysis.NAX, _zeroIndex, _
                _rowValues(3), _zeroIndex, ValueFormatter.FormatValue(_analysis.SSModel, _analysis.FmtMS), _zeroIndex, _
                ValueFormatter.FormatValue(_analysis.MSModel, _analysis.FmtMS), _zeroIndex, _
                ValueFormatter.FormatValue(_analysis.FRatio, _analysis.FmtT), _zeroIndex, _
                ValueFormatter.FormatValue(_analysis.FFProb, _analysis.FmtPr), _zeroIndex, _printTarget)

            ' The error row shows the complement, so an RSquare of 0.82 gives 0.18. Together with
            ' the model row, this adds up to the 1 printed on the total row.
            If _analysis.RSquare >= 0 Then _rowValues(3) = ValueFormatter.FormatValue(1 - _analysis.RSquare, _analysis.FmtCorr) Else _rowValues(3) = ""
            ReportPrinter.WriteRow(StringTable.GetString(340974), 0, _analysis.DFe, _zeroIndex, _rowValues(3), _zeroIndex, _
                ValueFormatter.FormatValue(_analysis.SSError, _analysis.FmtMS), _zeroIndex, _
                ValueFormatter.FormatValue(_analysis.MSError, _analysis.FmtMS), _zeroIndex, _printTarget)
            If _analysis.Mdl.NoInt = 0 Then _rowValues(3) = StringTable.GetString(851282) Else _rowValues(3) = StringTable.GetString(553682)

            ' The total count is N + NoInt - 1. With N = 20, that is 19 when NoInt is 0 and 20
            ' when NoInt is 1.
            ReportPrinter.WriteRow(_rowValues(3), 0, _analysis.N + _analysis.Mdl.NoInt - 1, _zeroIndex, _
                ValueFormatter.FormatValue(1, _analysis.FmtCorr), _zeroIndex, _
                ValueFormatter.FormatValue(_analysis.SSTotal, _analysis.FmtMS), _zeroIndex, _
                ValueFormatter.FormatValue(_analysis.MSTotal, _analysis.FmtMS), _zeroIndex, _printTarget)

            ReportPrinter.WriteBlankLine(_printTarget)
        End Sub

        Private Sub WriteFitStatistics()
            ' Page Setup
            ReportSettings.PageLayout.OutputWidth = 15
            ReportPrinter.AddSectionEntry(140, 140, _sectionNumber, _sectionList)
            _printTarget.FirstSectionTitle = 1

            RowPredictor.LayoutReportPage(14, 0, _printTarget, _rulers, _messageTexts, _analysis)

            ' Each WriteCells call writes a left label and value and a right label and value. The
            ' right column walks through the NumRows counts.
            ReportPrinter.WriteCells(StringTable.GetString(583595), 0, _analysis.Mdl.VLab(_analysis.YPos), 0, StringTable.GetString(898254), 0, _analysis.NumRows.Total, 0, _printTarget)
            ReportPrinter.WriteCells(StringTable.GetString(1164363), 0, _analysis.NAX, 0, StringTable.GetString(898296), 0, _analysis.NumRows.Filtered, 0, _printTarget)

            ' Uses the label of the frequency variable when FreqPos is positive, and a fixed
            ' string otherwise.
            If _analysis.FreqPos > 0 Then _statusText = _analysis.Mdl.VLab(_analysis.FreqPos) Else _statusText = StringTable.GetString(165885)
            ReportPrinter.WriteCells(StringTable.GetString(614148), 0, _statusText, 0, StringTable.GetString(898370), 0, _analysis.NumRows.XMissing, 0, _printTarget)

            ReportPrinter.WriteCells(StringTable.GetString(836215), 0, ValueFormatter.FormatValue(_analysis.RSquare, _analysis.FmtCorr), _zeroIndex, StringTable.GetString(1164406), 0, _analysis.NumRows.FMissing, 0, _printTarget)
            ReportPrinter.WriteCells(StringTable.GetString(1166710), 0, ValueFormatter.FormatValue(_analysis.RBar, _analysis.FmtCorr), _zeroIndex, StringTable.GetString(898331), 0, _analysis.NumRows.YMissing, 0, _printTarget)
            ReportPrinter.WriteCells(StringTable.GetString(851393), 0, ValueFormatter.FormatValue(_analysis.CV, _analysis.FmtCorr), _zeroIndex, StringTable.GetString(898450), 0, _analysis.NumRows.Used, 0, _printTarget)

            ReportPrinter.WriteCells(StringTable.GetString(822890), 0, ValueFormatter.FormatValue(_analysis.MSE, _analysis.FmtMS), _zeroIndex, _
                StringTable.GetString(1088117), 0, ValueFormatter.FormatValue(_analysis.SumWeights, _analysis.FmtT), _zeroIndex, _printTarget)
            ' Later assignments override earlier ones, so FormError takes precedence over Warning,
            ' which takes precedence over the default. Len returns 0 for Nothing, so an unset
            ' message counts as empty.
            _statusText = StringTable.GetString(898157)
            If Len(_analysis.Warning) > 0 Then _statusText = StringTable.GetString(898192)
            If Len(_analysis.FormError) > 0 Then _statusText = StringTable.GetString(898223)

            ReportPrinter.WriteCells(StringTable.GetString(898413), 0, ValueFormatter.FormatValue(_analysis.RootMSE, _analysis.FmtMS), _zeroIndex, _
                StringTable.GetString(898532), 0, _statusText, 0, _printTarget)

            ' AAPError and CO.Rho close the panel; Rho uses the correlation format.
            ReportPrinter.WriteCells(StringTable.GetString(898497), 0, ValueFormatter.FormatValue(_analysis.AAPError, _analysis.FmtT), _zeroIndex, _
                StringTable.GetString(1166969), 0, ValueFormatter.FormatValue(_analysis.CO.Rho, _analysis.FmtCorr), _zeroIndex, _printTarget)

            ReportPrinter.WriteBlankLine(_printTarget)
        End Sub

    End Class

End Namespace
