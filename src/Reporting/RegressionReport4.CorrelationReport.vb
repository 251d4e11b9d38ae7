' Writes the correlation section of a regression report as a small table. The Spearman coefficient
' is computed first. Pearson and Spearman confidence intervals and related statistics are then
' computed into class fields. Rows are written to the shared _document in a fixed order: header,
' coefficients, interval bounds, adjusted R-squared, test statistics and probabilities. The
' optional notes setting both widens the output and appends a notes section at the end.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport4
#Region " Local Variables "

#End Region

#Region " Inline Analyze "

    ''' <summary>
    ''' Builds the whole correlation table; every value it prints is read from _regression or from
    ''' fields filled by the two ComputeCorrelationInterval calls, so those calls must stay ahead of
    ''' the rows that use them.
    ''' </summary>
    Private Sub WriteCorrelationReport()

        '--- Compute the Spearman correlation
        Call RegressionMethods.ComputeSpearmanCorrelation(CInt(_regression.N), _regression.WP, XValues, YVector, FrequencyWeights, _regression.Spearman)

        '--- Set the output width
        If _regression.Notes = 0 Then
            ' Without notes the page uses the narrower width of 14; with notes it uses 33.
            ReportSettings.PageLayout.OutputWidth = 14
        Else
            ReportSettings.PageLayout.OutputWidth = 33
        End If


        OutputLevel = 0
        ' Registers this section in the running section list before any output, using the shared
        ' counter _sectionCount.
        Call ReportPrinter.AddSectionEntry(8, 8, _sectionCount, _sectionLists)


        '--- Start the Output
        _document.FirstSectionTitle = 1
        ' OutputLevel is reset to 0 just above, so this header block is written on every call.
        If OutputLevel = 0 Then
            _document.TitleRuler = _rulers(6)

            Call ProgressReporter.DoEvents()
            Call ReportPrinter.WriteTitleBlock(_document)
            Call ReportPrinter.ApplyTabStops(_rulers(1), _document)

            Call ReportPrinter.ApplyFormatting(_document, 1, 1)

            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(857310), 0, _document)
            Call ReportPrinter.ApplyTabStops(_rulers(12), _document)

            Call ReportPrinter.WriteBlankLine(_document)

            ' The four heading rows stack text into the same four cells that the data rows use: a
            ' row label followed by three value columns.
            Call ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(956296), 0, _document)
            Call ReportPrinter.WriteCells("", 0, StringTable.GetString(803074), 0, "", 0, StringTable.GetString(805532), 0, _document)
            Call ReportPrinter.WriteCells("", 0, StringTable.GetString(201047), 0, "", 0, StringTable.GetString(201047), 0, _document)
            Call ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(821983), 0, StringTable.GetString(647241), 0, StringTable.GetString(821983), 0, _document)

            Call ReportPrinter.ApplyFormatting(_document, 0, 0)
        End If

        OutputLevel = OutputLevel + 1

        ' First data row: Pearson coefficient, R-squared and Spearman coefficient, all using the
        ' FmtR2 format, with _regression.Dbl passed beside each value.
        Call ReportPrinter.WriteCells(StringTable.GetString(956313), 0, ValueFormatter.FormatValue(_regression.Corr, _regression.FmtR2),
                         _regression.Dbl, ValueFormatter.FormatValue(_regression.R2, _regression.FmtR2),
                         _regression.Dbl, ValueFormatter.FormatValue(_regression.Spearman, _regression.FmtR2),
                         _regression.Dbl, _document)

        '--- Confidence Intervals for rho, R2
        Call RegressionMethods.ComputeCorrelationInterval(_regression.N, _regression.Corr, _regression.Alpha, _regression.CorrLCL, _regression.CorrUCL, Leverage, CrossProduct, Alpha, Tolerance, 0.00001, 0)
        ' The final argument selects the mode: 0 for the Pearson call above, 1 for this Spearman
        ' call. Its outputs land in Slope through LowerBound.
        Call RegressionMethods.ComputeCorrelationInterval(_regression.N, _regression.Spearman, _regression.Alpha, Slope, Residual, ScaleOffset, SumSquares, UpperBound, LowerBound, 0.00001, 1)


        ' A lower limit of -1.7E+308 is kept as-is rather than squared; otherwise it is squared,
        ' so 0.6 gives 0.36.
        If _regression.CorrLCL <> -1.7E+308 Then
            _regression.R2LCL = _regression.CorrLCL * _regression.CorrLCL
        Else
            _regression.R2LCL = -1.7E+308
        End If
        If _regression.CorrUCL <> -1.7E+308 Then
            _regression.R2UCL = _regression.CorrUCL * _regression.CorrUCL
        Else
            _regression.R2UCL = -1.7E+308
        End If

        _regression.R2LCL = -1.7E+308
        _regression.R2UCL = -1.7E+308
        Call ReportPrinter.WriteCells(StringTable.GetString(416322) & _regression.AlphaCL & StringTable.GetString(956344), 0, ValueFormatter.FormatValue(_regression.CorrLCL, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(_regression.R2LCL, _regression.FmtR2), _regression.Dbl, _document)

        Call ReportPrinter.WriteCells(StringTable.GetString(416393) & _regression.AlphaCL & StringTable.GetString(956344), 0, ValueFormatter.FormatValue(_regression.CorrUCL, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(_regression.R2UCL, _regression.FmtR2), _regression.Dbl, _document)

        ' The middle column of the next two rows gets the same -1.7E+308 value that the interval
        ' branches use, so it never shows a leftover number.
        RowWeight = -1.7E+308
        RowResponse = -1.7E+308
        Call ReportPrinter.WriteCells(StringTable.GetString(416322) & _regression.AlphaCL & StringTable.GetString(956393), 0, ValueFormatter.FormatValue(Leverage, _regression.FmtR2), _regression.Dbl,
                         ValueFormatter.FormatValue(RowWeight, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(ScaleOffset, _regression.FmtR2), _regression.Dbl, _document)

        Call ReportPrinter.WriteCells(StringTable.GetString(416393) & _regression.AlphaCL & StringTable.GetString(956393), 0, ValueFormatter.FormatValue(CrossProduct, _regression.FmtR2), _regression.Dbl,
                         ValueFormatter.FormatValue(RowResponse, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(SumSquares, _regression.FmtR2), _regression.Dbl, _document)

        '--- print adjusted coefficient of determination

        Call ReportPrinter.WriteCells(StringTable.GetString(956446), 0, "", 0, ValueFormatter.FormatValue(_regression.RBar, _regression.FmtR2), _regression.Dbl, "", 0, _document)

        ' Alpha holds the Pearson test statistic from the first interval call and is printed in
        ' both the correlation and R-squared columns; UpperBound holds the Spearman one.
        Call ReportPrinter.WriteCells(StringTable.GetString(956477), 0, ValueFormatter.FormatValue(Alpha, _regression.FmtT), _regression.Dbl, ValueFormatter.FormatValue(Alpha, _regression.FmtT), _regression.Dbl, ValueFormatter.FormatValue(UpperBound, _regression.FmtT), _regression.Dbl, _document)

        '--- print t test probabilities

        Call ReportPrinter.WriteCells(StringTable.GetString(956524), 0, ValueFormatter.FormatValue(Tolerance, _regression.FmtPr), _regression.Dbl, ValueFormatter.FormatValue(Tolerance, _regression.FmtPr), _regression.Dbl, ValueFormatter.FormatValue(LowerBound, _regression.FmtPr), _regression.Dbl, _document)

        ' The randomization-test probability row appears only when at least one randomization run
        ' was requested.
        If _regression.NRandTest > 0 Then
            Call ReportPrinter.WriteCells(StringTable.GetString(955445) & _regression.ProbRandN & StringTable.GetString(36888), 0, ValueFormatter.FormatValue(_regression.ProbRand, _regression.FmtPr), _regression.Dbl, _document)
        End If

        Call ReportPrinter.WriteBlankLine(_document)
        ' Notes value 1 appends report section 20 after the blank line that closes the table.
        If _regression.Notes = 1 Then
            Call RegressionMethods.WriteReportSection(20, _document)
        End If

    End Sub

#End Region

#Region ""

    Private Sub InitializeLayout()
    End Sub

    Private Sub ApplyLayout()
    End Sub

#End Region

#Region "  Support Procedures "
#End Region

End Class
End Namespace
