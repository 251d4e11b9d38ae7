' Writes a residual diagnostics table into _document: a title block, three header rows (one shows
' the significance level _regression.Alpha1), normality rows, a constant variance row and a
' lack-of-fit row, then closing sections. Every test row follows the same two-step pattern:
' HypothesisTests.ClassifyCellValues is called, then WriteCells prints whatever it left in
' _rowValues2(1), _rowValues2(2) and _alphaCode. Because those are shared between rows, each
' classify call must come directly before its own WriteCells. ApplyFormatting(…, 1, 1) is applied
' around heading lines and (…, 0, 0) before the rows beneath them.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8
    ''' <summary>
    ''' Scratch row reused for every test; only slots 1 and 2 are read here, slot 0 is never used.
    ''' </summary>
    Dim _rowValues2 As Object()

#Region "Stats"

    Private Sub FillReport()
        ' Notes = 0 gives width 22; any other value, including 1, which later adds section 17,
        ' gives 40.
        If _regression.Notes = 0 Then
            ReportSettings.PageLayout.OutputWidth = 22
        Else
            ReportSettings.PageLayout.OutputWidth = 40
        End If

        'print table
        _document.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        _document.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(800339), 0, _document)

        ReportPrinter.AddSectionEntry(10, 10, _sectionCount, _sectionLists)
        ReportPrinter.ApplyTabStops(_rulers(2), _document)
        ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(954494), 0, _document)
        ReportPrinter.WriteCells("", 0, StringTable.GetString(348075), 0, StringTable.GetString(799954), 0, StringTable.GetString(954529) + ValueFormatter.FormatValue(_regression.Alpha1, _regression.FmtPr), 0, _document)

        ReportPrinter.WriteCells(StringTable.GetString(954566), 0,
                                 StringTable.GetString(340963),
                                 0, StringTable.GetString(799963), 0, StringTable.GetString(954597), 0, _document)

        ' New Object(2) holds indices 0 to 2; it is reallocated on each call, so no cells carry
        ' over from an earlier report.
        _rowValues2 = New Object(2) {}

        'print the Wilk's W test, dep variable
        ReportPrinter.WriteCells(StringTable.GetString(954642), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        ' The two cells and the code printed on the next row are whatever this call leaves in
        ' _rowValues2(1), _rowValues2(2) and _alphaCode.
        HypothesisTests.ClassifyCellValues(_regression.SWilk, _regression.SWilkProb, _rowValues2(1), _rowValues2(2), _regression.Alpha1, _alphaCode)

        ' Choose is 1-based: _alphaCode 1 prints an empty cell, 2 and 3 pick one of the two
        ' strings, and any other value yields Nothing.
        ReportPrinter.WriteCells(StringTable.GetString(954717), 0, _rowValues2(1), _regression.Dbl, _rowValues2(2), _regression.Dbl, Choose(_alphaCode, "",
           StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)

        'print Anderson Darling test
        HypothesisTests.ClassifyCellValues(_regression.AD, _regression.ADProb, _rowValues2(1), _rowValues2(2), _regression.Alpha1, _alphaCode)
        ReportPrinter.WriteCells(StringTable.GetString(954742), 0, _rowValues2(1), _regression.Dbl, _rowValues2(2), _regression.Dbl, Choose(_alphaCode, "",
           StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)

        ' These statistics come from _normalityTestB, yet they are still judged against
        ' _regression.Alpha1 and formatted with _regression.Dbl, so all rows share one level and
        ' format.
        HypothesisTests.ClassifyCellValues(_normalityTestB.Sb1z, _normalityTestB.Sb1Prob, _rowValues2(1), _rowValues2(2), _regression.Alpha1, _alphaCode)
        ReportPrinter.WriteCells(StringTable.GetString(905965), 0, _rowValues2(1), _regression.Dbl, _rowValues2(2), _regression.Dbl, Choose(_alphaCode, "",
           StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)

        HypothesisTests.ClassifyCellValues(_normalityTestB.B2z, _normalityTestB.B2prob, _rowValues2(1), _rowValues2(2), _regression.Alpha1, _alphaCode)
        ReportPrinter.WriteCells(StringTable.GetString(906004), 0, _rowValues2(1), _regression.Dbl, _rowValues2(2), _regression.Dbl, Choose(_alphaCode, "",
           StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)

        HypothesisTests.ClassifyCellValues(_normalityTestB.OmniK, _normalityTestB.OmniProb, _rowValues2(1), _rowValues2(2), _regression.Alpha1, _alphaCode)
        ReportPrinter.WriteCells(StringTable.GetString(906043), 0, _rowValues2(1), _regression.Dbl, _rowValues2(2), _regression.Dbl, Choose(_alphaCode, "", StringTable.GetString(199621), StringTable.GetString(199614)),
           0, _document)

        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(954775), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)

        'print test for constant variance
        HypothesisTests.ClassifyCellValues(_regression.LT.FRatio, _regression.LT.FProb, _rowValues2(1), _rowValues2(2), _regression.Alpha1, _alphaCode)
        ' Same pattern for the F ratio and probability held in _regression.LT.
        ReportPrinter.WriteCells(StringTable.GetString(954830), 0, _rowValues2(1), _regression.Dbl, _rowValues2(2), _regression.Dbl, Choose(_alphaCode, "",
           StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)
        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(954871), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)

        HypothesisTests.ClassifyCellValues(_regression.PureErrorF, _regression.PureErrorPr, _rowValues2(1), _rowValues2(2), _regression.Alpha1, _alphaCode)

        ' The row label embeds both degrees of freedom via CStr; for example DFLOF 3 and
        ' PureErrorDF 10 produce label text + "3" + separator text + "10" + closing text.
        ReportPrinter.WriteCells(StringTable.GetString(954936) + CStr(_regression.DFLOF) + StringTable.GetString(191313) + CStr(_regression.PureErrorDF) +
                               StringTable.GetString(954979), 0, _rowValues2(1), _regression.Dbl, _rowValues2(2), _regression.Dbl, Choose(_alphaCode, "",
           StringTable.GetString(199621), StringTable.GetString(199614)), 0, _document)

        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(954992), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)

        ' Section 18 is written on every call, whatever Notes holds.
        RegressionMethods.WriteReportSection(18, _document)
        ReportPrinter.WriteBlankLine(_document)

        ' Only Notes exactly 1 adds section 17; other nonzero values widen the output but add
        ' nothing here.
        If _regression.Notes = 1 Then
            RegressionMethods.WriteReportSection(17, _document)
        End If
    End Sub

#End Region

End Class
End Namespace
