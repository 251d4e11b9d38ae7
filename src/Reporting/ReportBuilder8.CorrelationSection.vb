' Builds the correlation part of a regression report and writes it into _document. Spearman's
' coefficient is computed from the data arrays first. A title block and four heading rows follow,
' then rows for the estimates, confidence limits, t-values and probabilities, each cell formatted
' through ValueFormatter with formats held in _regression. Two interval calls fill Pearson and
' Spearman limit variables shared with the rest of the class. A randomization row and a notes
' section are added only when the matching _regression settings ask for them.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8
    'The data and intermediate values for the correlation computations.
    ''' <summary>
    ''' Writes the correlation section: a header, Pearson and Spearman estimates, confidence limits,
    ''' t-values and probabilities, then optional notes.
    ''' </summary>
    Private Sub WriteCorrelationSection()
        ' _regression.Spearman is handed to this call before the estimates row and the Spearman
        ' interval call read it. N is converted to Integer for this call only.
        RegressionMethods.ComputeSpearmanCorrelation(CInt(_regression.N), _regression.WP, DataY, DataRanks, DataX, _regression.Spearman)
        If _regression.Notes = 0 Then
            ' The output width depends only on whether notes are off; any Notes value other than 0
            ' takes the wider setting.
            ReportSettings.PageLayout.OutputWidth = 14
        Else
            ReportSettings.PageLayout.OutputWidth = 33
        End If
        ' [Step] is reset so the heading block below is written, and it is incremented once after
        ' that block.
        [Step] = 0
        ReportPrinter.AddSectionEntry(8, 8, _sectionCount, _sectionLists)
        _document.FirstSectionTitle = 1
        If [Step] = 0 Then
            ' Header setup runs in a fixed order: title ruler, title block, then tab stops.
            ' Formatting is switched on for the headings and switched off again after the last
            ' heading row.
            _document.TitleRuler = _rulers(6)
            ProgressReporter.DoEvents()
            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            'Row 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(857310), 0, _document)
            ReportPrinter.ApplyTabStops(_rulers(12), _document)
            'Row 2
            ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(956296), 0, _document)
            ReportPrinter.WriteCells("", 0, StringTable.GetString(803074), 0, "", 0, StringTable.GetString(805532), 0, _document)
            ReportPrinter.WriteCells("", 0, StringTable.GetString(201047), 0, "", 0, StringTable.GetString(201047), 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(821983), 0, StringTable.GetString(647241), 0, StringTable.GetString(821983), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)
        End If
        [Step] = [Step] + 1
        ' In the estimates row, the Pearson correlation, R² and Spearman coefficient share the
        ' FmtR2 format, with Dbl passed as each value cell's setting.
        ReportPrinter.WriteCells(StringTable.GetString(956313), 0, ValueFormatter.FormatValue(_regression.Corr, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(_regression.R2, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(_regression.Spearman, _regression.FmtR2), _regression.Dbl, _document)
        'Compute the correlation confidence intervals and significance levels
        RegressionMethods.ComputeCorrelationInterval(_regression.N, _regression.Corr, _regression.Alpha, _regression.CorrLCL, _regression.CorrUCL, PearsonLowerBound, PearsonUpperBound, TStatistic, ProbabilityValue, 0.00001, 0)
        ' The final argument 1 marks the Spearman call; the Pearson call above passes 0 with the
        ' same 0.00001 tolerance.
        RegressionMethods.ComputeCorrelationInterval(_regression.N, _regression.Spearman, _regression.Alpha, SpearmanLowerBound, SpearmanUpperBound, SpearmanLowerR2, SpearmanUpperR2, SpearmanTValue, PStatistic, 0.00001, 1)
        ' -1.7E+308 is checked for and carried over unchanged rather than squared, because
        ' squaring it overflows a Double to infinity. Any other limit is squared, so a lower limit
        ' of 0.6 gives 0.36.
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
        ' Each row label is assembled from a text, the confidence level AlphaCL and a suffix text.
        ReportPrinter.WriteCells(StringTable.GetString(416322) & _regression.AlphaCL & StringTable.GetString(956344), 0, ValueFormatter.FormatValue(_regression.CorrLCL, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(_regression.R2LCL, _regression.FmtR2), _regression.Dbl, _document)
        ReportPrinter.WriteCells(StringTable.GetString(416393) & _regression.AlphaCL & StringTable.GetString(956344), 0, ValueFormatter.FormatValue(_regression.CorrUCL, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(_regression.R2UCL, _regression.FmtR2), _regression.Dbl, _document)
        PearsonLowerR2 = -1.7E+308
        PearsonUpperR2 = -1.7E+308
        ' These rows show the bounds returned by the two interval calls above, using the same
        ' FmtR2 format as the estimates.
        ReportPrinter.WriteCells(StringTable.GetString(416322) & _regression.AlphaCL & StringTable.GetString(956393), 0, ValueFormatter.FormatValue(PearsonLowerBound, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(PearsonLowerR2, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(SpearmanLowerR2, _regression.FmtR2), _regression.Dbl, _document)
        ReportPrinter.WriteCells(StringTable.GetString(416393) & _regression.AlphaCL & StringTable.GetString(956393), 0, ValueFormatter.FormatValue(PearsonUpperBound, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(PearsonUpperR2, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(SpearmanUpperR2, _regression.FmtR2), _regression.Dbl, _document)
        ' RBar appears only in the second value column; the other value cells stay empty.
        ReportPrinter.WriteCells(StringTable.GetString(956446), 0, "", 0, ValueFormatter.FormatValue(_regression.RBar, _regression.FmtR2), _regression.Dbl, "", 0, _document)
        ' The t-value and probability rows switch to the FmtT and FmtPr formats instead of FmtR2.
        ReportPrinter.WriteCells(StringTable.GetString(956477), 0, ValueFormatter.FormatValue(TStatistic, _regression.FmtT), _regression.Dbl, ValueFormatter.FormatValue(TStatistic, _regression.FmtT), _regression.Dbl, ValueFormatter.FormatValue(SpearmanTValue, _regression.FmtT), _regression.Dbl, _document)
        ReportPrinter.WriteCells(StringTable.GetString(956524), 0, ValueFormatter.FormatValue(ProbabilityValue, _regression.FmtPr), _regression.Dbl, ValueFormatter.FormatValue(ProbabilityValue, _regression.FmtPr), _regression.Dbl, ValueFormatter.FormatValue(PStatistic, _regression.FmtPr), _regression.Dbl, _document)
        ' This row is written only when NRandTest is positive, and its label embeds ProbRandN
        ' between two texts.
        If _regression.NRandTest > 0 Then ReportPrinter.WriteCells(StringTable.GetString(955445) & _regression.ProbRandN & StringTable.GetString(36888), 0, ValueFormatter.FormatValue(_regression.ProbRand, _regression.FmtPr), _regression.Dbl, _document)
        ' The blank line closes the table before any notes.
        ReportPrinter.WriteBlankLine(_document)
        ' Notes are appended only when Notes is exactly 1.
        If _regression.Notes = 1 Then
            RegressionMethods.WriteReportSection(20, _document)
        End If
    End Sub
End Class
End Namespace
