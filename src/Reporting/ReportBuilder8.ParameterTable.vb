' Writes a regression report's parameter table for two coefficients, indexed 0 and 1, then an
' optional notes section and a one-line summary of the fitted equation. WriteParameterTable reads
' every figure from _regression and sends rows through ReportPrinter into _document. The title
' block, tab ruler and formatting calls must therefore come before the rows they shape. Page width
' is set before the table and narrowed to 4 before the summary block.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8

    Private Sub WriteParameterTable()

        ' Width depends on Notes: 21 when it is 0, and 30 for any other value.
        If _regression.Notes = 0 Then
            ReportSettings.PageLayout.OutputWidth = 21
        Else
            ReportSettings.PageLayout.OutputWidth = 30
        End If
        ' Step is reset here and tested just below, so the header block is always written; the
        ' increment afterwards leaves Step at 1.
        [Step] = 0
        ReportPrinter.AddSectionEntry(5, 5, _sectionCount, _sectionLists)
        'now _sectionCount = new section number

        _document.FirstSectionTitle = 1
        '1st section title on same page as parameters
        If [Step] = 0 Then
            'print beta params and tests
            _document.TitleRuler = _rulers(6) : ProgressReporter.DoEvents()
            ReportPrinter.WriteTitleBlock(_document)
            ' Ruler 1 governs the section title; ruler 12 is then applied so the label and both
            ' value columns of every following row line up.
            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(955228), 0, _document)
            ReportPrinter.ApplyTabStops(_rulers(12), _document)
            ' The two header rows sit above the value columns; the first has an empty label cell.
            ReportPrinter.WriteCells("", 0, StringTable.GetString(387269), 0, StringTable.GetString(953647), 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(955287), 0, StringTable.GetString(955296), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)
        End If
        [Step] = [Step] + 1

        ' Each row is a label cell with flag 0, followed by two values formatted with the
        ' regression's format strings and passed _regression.Dbl. The first value comes from index
        ' 0 and the second from index 1.
        ReportPrinter.WriteCells(StringTable.GetString(609790), 0, ValueFormatter.FormatValue(_regression.Beta(0), _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.Beta(1), _regression.FmtB), _regression.Dbl, _document)
        ReportPrinter.WriteCells(StringTable.GetString(416322) & _regression.AlphaCL & StringTable.GetString(955305), 0, ValueFormatter.FormatValue(_regression.BetaLCL(0), _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.BetaLCL(1), _regression.FmtB), _regression.Dbl, _document)
        ReportPrinter.WriteCells(StringTable.GetString(416393) & _regression.AlphaCL & StringTable.GetString(955305), 0, ValueFormatter.FormatValue(_regression.BetaUCL(0), _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.BetaUCL(1), _regression.FmtB), _regression.Dbl, _document)
        ReportPrinter.WriteCells(StringTable.GetString(412105), 0, ValueFormatter.FormatValue(_regression.SeBeta(0), _regression.FmtSE), _regression.Dbl, ValueFormatter.FormatValue(_regression.SeBeta(1), _regression.FmtSE), _regression.Dbl, _document)
        ' The first column is a literal 0.0 formatted with FmtB; only StdBeta(1) is read from the
        ' regression.
        ReportPrinter.WriteCells(StringTable.GetString(955342), 0, ValueFormatter.FormatValue(0.0, _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.StdBeta(1), _regression.FmtB), _regression.Dbl, _document)
        ReportPrinter.WriteBlankLine(_document)

        ReportPrinter.WriteCells(StringTable.GetString(955391), 0, ValueFormatter.FormatValue(_regression.TValue(0), _regression.FmtT), _regression.Dbl, ValueFormatter.FormatValue(_regression.TValue(1), _regression.FmtT), _regression.Dbl, _document)
        ReportPrinter.WriteCells(StringTable.GetString(955406), 0, ValueFormatter.FormatValue(_regression.TProb(0), _regression.FmtPr), _regression.Dbl, ValueFormatter.FormatValue(_regression.TProb(1), _regression.FmtPr), _regression.Dbl, _document)
        ' The randomization row appears only when NRandTest is positive. Its middle cell is empty,
        ' so ProbRand shows only in the second value column.
        If _regression.NRandTest > 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(955445) & _regression.ProbRandN & StringTable.GetString(36888), 0, "", 0, ValueFormatter.FormatValue(_regression.ProbRand, _regression.FmtPr), _regression.Dbl, _document)
        End If
        ' Decision entries are already text, so they go out with flag 0 and no formatter, while
        ' Alpha is formatted with FmtPr into the label.
        ReportPrinter.WriteCells(StringTable.GetString(955514) & ValueFormatter.FormatValue(_regression.Alpha, _regression.FmtPr) & StringTable.GetString(36888), 0, _regression.Decision(0), 0, _regression.Decision(1), 0, _document)
        ReportPrinter.WriteCells(StringTable.GetString(955553) & ValueFormatter.FormatValue(_regression.Alpha, _regression.FmtPr) & StringTable.GetString(36888), 0, ValueFormatter.FormatValue(_regression.Power(0), _regression.FmtPr), _regression.Dbl, ValueFormatter.FormatValue(_regression.Power(1), _regression.FmtPr), _regression.Dbl, _document)
        ReportPrinter.WriteBlankLine(_document)

        ReportPrinter.WriteCells(StringTable.GetString(955584), 0, ValueFormatter.FormatValue(_regression.Beta(0), _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.Beta(1), _regression.FmtB), _regression.Dbl, _document)
        ReportPrinter.WriteCells(StringTable.GetString(955625), 0, ValueFormatter.FormatValue(_regression.BXY(0), _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.BXY(1), _regression.FmtB), _regression.Dbl, _document)
        ReportPrinter.WriteCells(StringTable.GetString(955686), 0, ValueFormatter.FormatValue(_regression.BYX(0), _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.BYX(1), _regression.FmtB), _regression.Dbl, _document)
        ReportPrinter.WriteBlankLine(_document)

        ' The notes section is written only when Notes is exactly 1, although the width above was
        ' set to 30 for any nonzero Notes.
        If _regression.Notes = 1 Then RegressionMethods.WriteReportSection(19, _document)

        ' Width 4 and a fresh title block start the summary as its own block after the table.
        ReportSettings.PageLayout.OutputWidth = 4
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(924942), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        ' With NoInt = 0 the summary includes both coefficients; otherwise only Beta(1) and the
        ' Collab label for Xp are used. The & operator converts the Double values with the default
        ' string conversion rather than FmtB, so their digits need not match the table.
        If _regression.NoInt = 0 Then
            _summaryText = StringTable.GetString(37189) & _regression.Beta(0) & StringTable.GetString(955751) & _regression.Beta(1) & StringTable.GetString(955762) & _regression.Collab(_regression.Xp) & StringTable.GetString(36888)
        Else
            _summaryText = CStr(_regression.Beta(1)) & StringTable.GetString(193246) & _regression.Collab(_regression.Xp)
        End If

        ReportPrinter.WriteCells(_summaryText, 0, _document)
        _summaryText = "" 'clear summary text ready for further use
        ReportPrinter.WriteBlankLine(_document)

    End Sub

End Class
End Namespace
