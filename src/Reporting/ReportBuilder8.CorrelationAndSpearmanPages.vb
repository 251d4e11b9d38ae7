' Builds two report pages into the shared _document, one for a correlation coefficient and its
' interval bounds and one for a Spearman rank correlation and its interval. Each page is built the
' same way: set the output width, write a title block and header rows using the _rulers tab stops
' and StringTable text, then choose the spacing by Mode and compute the bounds through
' RegressionMethods. The results are formatted into _rowValues2 and written as a single data row
' followed by two blank lines. Both methods share the _regression fields, Mode, Spacing,
' BaseSpacing, [Step] and _rowValues2, so a caller must have filled _regression before calling
' either.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8

    Private Sub BuildCorrelationPage()

        ReportSettings.PageLayout.OutputWidth = 8

        ' Because [Step] is reset to 0 here, the header block below runs on every call.
        [Step] = 0

        _document.FirstSectionTitle = 1

        If ([Step] = 0) Then

            _document.TitleRuler = _rulers(6)

            ProgressReporter.DoEvents()

            ReportPrinter.WriteTitleBlock(_document)

            ReportPrinter.ApplyTabStops(_rulers(1), _document)

            ReportPrinter.ApplyFormatting(_document, 1, 1)

            ReportPrinter.WriteSectionTitle(StringTable.GetString(956577), 0, _document)

            ReportPrinter.ApplyFormatting(_document, 0, 0)

            ' Mode picks one of three explanatory lines; the same three-way split later decides
            ' which interval bounds are shown.
            Select Case Mode
                Case 0
                    ReportPrinter.WriteCells(StringTable.GetString(956672), 0, _document)

                Case 1
                    ReportPrinter.WriteCells(StringTable.GetString(956741), 0, _document)

                Case Else
                    ReportPrinter.WriteCells(StringTable.GetString(956822), 0, _document)

            End Select

            ReportPrinter.ApplyTabStops(_rulers(17), _document)

            ReportPrinter.ApplyFormatting(_document, 1, 1)

            ReportPrinter.WriteCells("", 0, StringTable.GetString(956903), 0, StringTable.GetString(759162), 0, "", 0, _document)

            ReportPrinter.ApplyTabStops(_rulers(18), _document)

            ' The two middle headings append the same suffix to Amount2, one over each pair of
            ' bound columns written in the data row.
            ReportPrinter.WriteCells(StringTable.GetString(803074), 0, Amount2 & StringTable.GetString(956936), 0, Amount2 & StringTable.GetString(956936), 0, _document)

            ReportPrinter.ApplyTabStops(_rulers(19), _document)

            ReportPrinter.WriteRow(StringTable.GetString(201047), 0, StringTable.GetString(623777), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _document)

            ReportPrinter.ApplyFormatting(_document, 0, 0)

        End If

        ' Incremented only after the header, so [Step] ends at 1 after each call.
        [Step] = [Step] + 1


        ' Spacing is BaseSpacing when both bounds are reported (Mode 0) and doubled when only one
        ' bound is kept, e.g. 0.05 becomes 0.1.
        If (Mode = 0) Then
            Spacing = BaseSpacing
        Else
            Spacing = 2 * BaseSpacing
        End If

        ' CorrLCL, CorrUCL, PearsonLowerBound and PearsonUpperBound are all read after this call,
        ' which also takes the tolerance 0.00001.
        Call RegressionMethods.ComputeCorrelationInterval(_regression.N, _regression.Corr, Spacing, _regression.CorrLCL, _regression.CorrUCL, PearsonLowerBound, PearsonUpperBound, TStatistic, ProbabilityValue, 0.00001, 0)

        ' -1.7E+308 marks a bound that has no value; it is passed through as-is, because squaring
        ' it would turn it into a huge positive number. Otherwise the bound is squared, e.g. 0.6
        ' becomes 0.36 and -0.3 becomes 0.09.
        If (Not _regression.CorrLCL = -1.7E+308) Then
            _regression.R2LCL = _regression.CorrLCL * _regression.CorrLCL
        Else
            _regression.R2LCL = -1.7E+308
        End If

        If (Not _regression.CorrUCL = -1.7E+308) Then
            _regression.R2UCL = _regression.CorrUCL * _regression.CorrUCL
        Else
            _regression.R2UCL = -1.7E+308
        End If

        ' Only slots 1 to 6 are filled and written; index 0 and slots 7 and 8 stay unused.
        ReDim _rowValues2(8)
        _rowValues2(1) = ValueFormatter.FormatValue(_regression.Corr, _regression.FmtB)

        ' N goes into the row unformatted, unlike the other cells.
        _rowValues2(2) = _regression.N

        Select Case Mode
            Case 0
                _rowValues2(3) = ValueFormatter.FormatValue(_regression.CorrLCL, _regression.FmtR2)

                _rowValues2(4) = ValueFormatter.FormatValue(_regression.CorrUCL, _regression.FmtR2)

                _rowValues2(5) = ValueFormatter.FormatValue(PearsonLowerBound, _regression.FmtR2)

                _rowValues2(6) = ValueFormatter.FormatValue(PearsonUpperBound, _regression.FmtR2)

            ' In Mode 1, string 165885 replaces both lower-bound cells; in the Case Else branch it
            ' replaces both upper-bound cells.
            Case 1
                _rowValues2(3) = StringTable.GetString(165885)
                _rowValues2(4) = ValueFormatter.FormatValue(_regression.CorrUCL, _regression.FmtR2)

                _rowValues2(5) = StringTable.GetString(165885)
                _rowValues2(6) = ValueFormatter.FormatValue(PearsonUpperBound, _regression.FmtR2)

            Case Else
                _rowValues2(3) = ValueFormatter.FormatValue(_regression.CorrLCL, _regression.FmtR2)

                _rowValues2(4) = StringTable.GetString(165885)
                _rowValues2(5) = ValueFormatter.FormatValue(PearsonLowerBound, _regression.FmtR2)

                _rowValues2(6) = StringTable.GetString(165885)
        End Select


        ' The six cells line up with the six headings written under _rulers(19).
        ReportPrinter.WriteRow(_rowValues2(1), 0, _rowValues2(2), 0, _rowValues2(3), 0, _rowValues2(4), 0, _rowValues2(5), 0, _rowValues2(6), 0, _document)

        ReportPrinter.WriteBlankLine(_document)

        ReportPrinter.WriteBlankLine(_document)

    End Sub

    Private Sub BuildSpearmanPage()

        ' The Spearman value is computed before any output, so _regression.Spearman is set even
        ' before the header is written. CInt rounds N, using banker's rounding at .5, and fails if
        ' N is outside the Integer range.
        RegressionMethods.ComputeSpearmanCorrelation(CInt(_regression.N), _regression.WP, DataY, DataRanks, DataX, _regression.Spearman)

        ReportSettings.PageLayout.OutputWidth = 8

        ' As on the correlation page, this reset makes the header below run on every call.
        [Step] = 0

        _document.FirstSectionTitle = 1

        If ([Step] = 0) Then

            _document.TitleRuler = _rulers(6)

            ProgressReporter.DoEvents()

            ReportPrinter.WriteTitleBlock(_document)

            ReportPrinter.ApplyTabStops(_rulers(1), _document)

            ReportPrinter.ApplyFormatting(_document, 1, 1)

            ReportPrinter.WriteSectionTitle(StringTable.GetString(956975), 0, _document)

            ReportPrinter.ApplyFormatting(_document, 0, 0)

            Select Case Mode
                Case 0
                    ReportPrinter.WriteCells(StringTable.GetString(957082), 0, _document)

                Case 1
                    ReportPrinter.WriteCells(StringTable.GetString(957141), 0, _document)

                Case Else
                    ReportPrinter.WriteCells(StringTable.GetString(957212), 0, _document)

            End Select

            ReportPrinter.ApplyFormatting(_document, 1, 1)

            ReportPrinter.ApplyTabStops(_rulers(20), _document)

            ReportPrinter.WriteCells("", 0, StringTable.GetString(759162), 0, "", 0, _document)

            ReportPrinter.ApplyTabStops(_rulers(21), _document)

            ReportPrinter.WriteCells(StringTable.GetString(956296), 0, Amount2 & StringTable.GetString(956936), 0, _document)

            ReportPrinter.ApplyTabStops(_rulers(22), _document)

            ReportPrinter.WriteCells(StringTable.GetString(201047), 0, StringTable.GetString(623777), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _document)

            ReportPrinter.ApplyFormatting(_document, 0, 0)

        End If

        [Step] = [Step] + 1


        ' The same Mode rule as on the correlation page, so one-sided output uses twice
        ' BaseSpacing.
        If (Mode = 0) Then
            Spacing = BaseSpacing
        Else
            Spacing = 2 * BaseSpacing
        End If

        ' Unlike the correlation page, no -1.7E+308 check is applied here; SpearmanLowerR2 and
        ' SpearmanUpperR2 are formatted exactly as the call leaves them.
        Call RegressionMethods.ComputeFisherZInterval(_regression.N, _regression.Spearman, Spacing, SpearmanLowerR2, SpearmanUpperR2)

        ' Only slots 1 to 4 are used, matching the four headings written under _rulers(22).
        ReDim _rowValues2(6)
        _rowValues2(1) = ValueFormatter.FormatValue(_regression.Spearman, _regression.FmtB)

        _rowValues2(2) = _regression.N

        ' Mode 1 shows only the upper bound and the Case Else branch only the lower, with string
        ' 165885 filling the hidden cell.
        Select Case Mode
            Case 0
                _rowValues2(3) = ValueFormatter.FormatValue(SpearmanLowerR2, _regression.FmtR2)

                _rowValues2(4) = ValueFormatter.FormatValue(SpearmanUpperR2, _regression.FmtR2)

            Case 1
                _rowValues2(3) = StringTable.GetString(165885)
                _rowValues2(4) = ValueFormatter.FormatValue(SpearmanUpperR2, _regression.FmtR2)


            Case Else
                _rowValues2(3) = ValueFormatter.FormatValue(SpearmanLowerR2, _regression.FmtR2)

                _rowValues2(4) = StringTable.GetString(165885)
        End Select

        ' Written with WriteCells, which is the same call used for the header lines of this page.
        ReportPrinter.WriteCells(_rowValues2(1), 0, _rowValues2(2), 0, _rowValues2(3), 0, _rowValues2(4), 0, _document)

        ReportPrinter.WriteBlankLine(_document)

        ReportPrinter.WriteBlankLine(_document)

    End Sub

End Class

End Namespace
