' Writes the regression assumption-test page into _document: it sets the output width, writes the
' title block and a four-column header, then writes one row per test grouped under bold headings,
' and ends with report sections 18 and optionally 17. Each test row is built in two steps that
' must stay paired: HypothesisTests.ClassifyCellValues fills LabelArray(1), LabelArray(2) and
' RowsProcessed from a statistic, its probability and Alpha1, and the next WriteCells prints them.
' LabelArray and RowsProcessed are shared class state, so each row prints whatever the call just
' before it produced.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport4

    Private Sub BuildReport()
        ' A Notes value of 0 gives the narrower width of 22; any other value, including 2, gives
        ' 40.
        If _regression.Notes = 0 Then
            ReportSettings.PageLayout.OutputWidth = 22
        Else
            ReportSettings.PageLayout.OutputWidth = 40
        End If
        _document.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        _document.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(800339), 0, _document)
        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.AddSectionEntry(10, 10, _sectionCount, _sectionLists)
        ' Ruler 2 sets the tab stops for the four cell pairs that each WriteCells call below
        ' passes as text and format.
        ReportPrinter.ApplyTabStops(_rulers(2), _document)
        ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(954494), 0, _document)
        ' The significance level Alpha1 is formatted with FmtPr and appended to the fourth header
        ' cell.
        ReportPrinter.WriteCells("", 0, StringTable.GetString(348075), 0, StringTable.GetString(799954), 0, StringTable.GetString(954529) & ValueFormatter.FormatValue(_regression.Alpha1, _regression.FmtPr), 0, _document)
        ReportPrinter.WriteCells(StringTable.GetString(954566), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(954597), 0, _document)

        ' ReDim discards earlier contents; only indices 1 and 2 are used, and index 0 stays empty.
        ReDim LabelArray(2)

        ReportPrinter.WriteCells(StringTable.GetString(954642), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        HypothesisTests.ClassifyCellValues(_regression.SWilk, _regression.SWilkProb, LabelArray(1), LabelArray(2), _regression.Alpha1, RowsProcessed)
        ' Choose is 1-based. A RowsProcessed of 1 leaves the conclusion cell blank, 2 picks string
        ' 199621, 3 picks string 199614, and any other value makes Choose return Nothing.
        ReportPrinter.WriteCells(StringTable.GetString(954717), 0, LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, Choose(RowsProcessed, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)
        HypothesisTests.ClassifyCellValues(_regression.AD, _regression.ADProb, LabelArray(1), LabelArray(2), _regression.Alpha1, RowsProcessed)
        ReportPrinter.WriteCells(StringTable.GetString(954742), 0, LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, Choose(RowsProcessed, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)
        ' The skewness, kurtosis and omnibus rows read their values from NormalityTestAlt rather
        ' than from _regression.
        HypothesisTests.ClassifyCellValues(NormalityTestAlt.Sb1z, NormalityTestAlt.Sb1Prob, LabelArray(1), LabelArray(2), _regression.Alpha1, RowsProcessed)
        ReportPrinter.WriteCells(StringTable.GetString(905965), 0, LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, Choose(RowsProcessed, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)
        HypothesisTests.ClassifyCellValues(NormalityTestAlt.B2z, NormalityTestAlt.B2prob, LabelArray(1), LabelArray(2), _regression.Alpha1, RowsProcessed)
        ReportPrinter.WriteCells(StringTable.GetString(906004), 0, LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, Choose(RowsProcessed, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)

        HypothesisTests.ClassifyCellValues(NormalityTestAlt.OmniK, NormalityTestAlt.OmniProb, LabelArray(1), LabelArray(2), _regression.Alpha1, RowsProcessed)
        ReportPrinter.WriteCells(StringTable.GetString(906043), 0, LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, Choose(RowsProcessed, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)
        ReportPrinter.WriteBlankLine(_document)
        ' Each group heading is written with formatting (1, 1), and formatting is reset to (0, 0)
        ' before that group's data rows.
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(954775), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        HypothesisTests.ClassifyCellValues(_regression.LT.FRatio, _regression.LT.FProb, LabelArray(1), LabelArray(2), _regression.Alpha1, RowsProcessed)
        ReportPrinter.WriteCells(StringTable.GetString(954830), 0, LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, Choose(RowsProcessed, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)
        ReportPrinter.WriteBlankLine(_document)

        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(954871), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        HypothesisTests.ClassifyCellValues(_regression.PureErrorF, _regression.PureErrorPr, LabelArray(1), LabelArray(2), _regression.Alpha1, RowsProcessed)
        ' The row label embeds both degrees of freedom, so a DFLOF of 3 and a PureErrorDF of 10
        ' appear in the label text, separated by string 191313.
        ReportPrinter.WriteCells(StringTable.GetString(954936) & _regression.DFLOF & StringTable.GetString(191313) & _regression.PureErrorDF & StringTable.GetString(954979), 0, LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, Choose(RowsProcessed, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)
        ReportPrinter.WriteBlankLine(_document)

        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(954992), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        RegressionMethods.WriteReportSection(18, _document)
        ReportPrinter.WriteBlankLine(_document)
        ' Section 17 is added only when Notes is exactly 1, so a Notes of 2 gets the wide layout
        ' but no section 17.
        If _regression.Notes = 1 Then RegressionMethods.WriteReportSection(17, _document)

    End Sub
End Class
End Namespace
