' Writes two normality-test tables to the report, each with three header rows followed by four
' result rows. Each result row passes a statistic and its probability as Object locals to
' HypothesisTests.ClassifyCellValues, which fills the two cell texts and a decision index. The
' values are then copied back into their Double fields with CDbl. Both tables share HeData, the
' tab stops set on _rulers(2) and the Ratio value shown in the header text. A category table
' follows only when both columns hold measures and Chi is nonzero.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder
    Private Sub WriteNormalityTables()
        HeData.FirstSectionTitle = 1
        ' The output width starts at 20 and grows to 23 when Chi is nonzero. That is the same
        ' condition that later adds the category table.
        ReportSettings.PageLayout.OutputWidth = 20
        If Chi <> 0 Then ReportSettings.PageLayout.OutputWidth += 3
        HeData.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(HeData)
        Dim statCell As Object, probCell As Object
        Dim decisionIndex As Integer
        Dim value1, value2 As Object
        Dim ratioText As String
        ' Ratio goes through an Object local for formatting and is then converted back with CDbl,
        ' so Ratio stays a Double. The formatted text is built once here and reused in both
        ' tables' headers.
        value1 = Ratio
        ratioText = ValueFormatter.FormatValue(value1, StringTable.GetString(339757))
        Ratio = CDbl(value1)
        Dim alphaText As String = StringTable.GetString(913744) & ratioText & StringTable.GetString(233983)
        ReportPrinter.ApplyFormatting(HeData, 1, 1)
        HeData.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(971287), 0, HeData)
        ' Tab stops are set on _rulers(2) only once. The second table reapplies the same ruler, so
        ' changing these stops changes both tables.
        ReportPrinter.SetRulerSixTabStops(_rulers(2), 4, 0.5, 3.6, 4.7, 5.1, 6, 7, 8, 0, 1, 1, 0, 0, 0, 0)
        ReportPrinter.ApplyTabStops(_rulers(2), HeData)
        ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(971437), 0, HeData)
        ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(770339), 0, HeData)
        ReportPrinter.WriteCells(StringTable.GetString(623911), 0, StringTable.GetString(804804), 0, StringTable.GetString(845474), 0, alphaText, 0, HeData)
        ReportPrinter.ApplyFormatting(HeData, 0, 0)
        value1 = Rate
        value2 = Shift
        ' The same Ratio used in the header text is passed here, so each row's decision matches
        ' the value the reader sees in the header. The locals are copied back afterwards because
        ' ClassifyCellValues receives them as Object.
        HypothesisTests.ClassifyCellValues(value1, value2, statCell, probCell, Ratio, decisionIndex, GroupName, FirstLabel)
        Shift = CDbl(value2)
        Rate = CDbl(value1)
        ' Choose maps the decision index to the last cell: 1 gives an empty cell, 2 gives string
        ' 199614 and 3 gives string 199621. Any other index makes Choose return Nothing.
        ReportPrinter.WriteCells(StringTable.GetString(905940), 0, statCell, Offset2, probCell, Offset2, Choose(decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, HeData)
        ' Here value2 holds the statistic and value1 the probability, but value2 is still passed
        ' first. This keeps the statistic in the same argument position as the first row's Rate.
        value2 = ShapiroResult.Sb1z
        value1 = ShapiroResult.Sb1Prob
        HypothesisTests.ClassifyCellValues(value2, value1, statCell, probCell, Ratio, decisionIndex, GroupName, FirstLabel)
        ShapiroResult.Sb1Prob = CDbl(value1)
        ShapiroResult.Sb1z = CDbl(value2)
        ReportPrinter.WriteCells(StringTable.GetString(463429), 0, statCell, Offset2, probCell, Offset2, Choose(decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, HeData)
        value2 = ShapiroResult.B2z
        value1 = ShapiroResult.B2prob
        HypothesisTests.ClassifyCellValues(value2, value1, statCell, probCell, Ratio, decisionIndex, GroupName, FirstLabel)
        ShapiroResult.B2prob = CDbl(value1)
        ShapiroResult.B2z = CDbl(value2)
        ReportPrinter.WriteCells(StringTable.GetString(463446), 0, statCell, Offset2, probCell, Offset2, Choose(decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, HeData)
        value2 = ShapiroResult.OmniK
        value1 = ShapiroResult.OmniProb
        HypothesisTests.ClassifyCellValues(value2, value1, statCell, probCell, Ratio, decisionIndex, GroupName, FirstLabel)
        ShapiroResult.OmniProb = CDbl(value1)
        ShapiroResult.OmniK = CDbl(value2)
        ReportPrinter.WriteCells(StringTable.GetString(971462), 0, statCell, Offset2, probCell, Offset2, Choose(decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, HeData)
        ReportPrinter.WriteBlankLine(HeData)
        ReportPrinter.WriteBlankLine(HeData)
        ' The second table repeats the first table's layout and row labels. Its first row uses
        ' Scale and Bias, and its remaining rows use KolmogorovResult in place of ShapiroResult.
        HeData.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(HeData)
        ReportPrinter.ApplyFormatting(HeData, 1, 1)
        HeData.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(971523), 0, HeData)
        ReportPrinter.ApplyTabStops(_rulers(2), HeData)
        ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(971437), 0, HeData)
        ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(770339), 0, HeData)
        ReportPrinter.WriteCells(StringTable.GetString(623911), 0, StringTable.GetString(804804), 0, StringTable.GetString(845474), 0, alphaText, 0, HeData)
        ReportPrinter.ApplyFormatting(HeData, 0, 0)
        value1 = Scale
        value2 = Bias
        HypothesisTests.ClassifyCellValues(value1, value2, statCell, probCell, Ratio, decisionIndex, GroupName, FirstLabel)
        Bias = CDbl(value2)
        Scale = CDbl(value1)
        ReportPrinter.WriteCells(StringTable.GetString(905940), 0, statCell, Offset2, probCell, Offset2, Choose(decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, HeData)
        value2 = KolmogorovResult.Sb1z
        value1 = KolmogorovResult.Sb1Prob
        HypothesisTests.ClassifyCellValues(value2, value1, statCell, probCell, Ratio, decisionIndex, GroupName, FirstLabel)
        KolmogorovResult.Sb1Prob = CDbl(value1)
        KolmogorovResult.Sb1z = CDbl(value2)
        ReportPrinter.WriteCells(StringTable.GetString(463429), 0, statCell, Offset2, probCell, Offset2, Choose(decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, HeData)
        value2 = KolmogorovResult.B2z
        value1 = KolmogorovResult.B2prob
        HypothesisTests.ClassifyCellValues(value2, value1, statCell, probCell, Ratio, decisionIndex, GroupName, FirstLabel)
        KolmogorovResult.B2prob = CDbl(value1)
        KolmogorovResult.B2z = CDbl(value2)
        ReportPrinter.WriteCells(StringTable.GetString(463446), 0, statCell, Offset2, probCell, Offset2, Choose(decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, HeData)
        value2 = KolmogorovResult.OmniK
        value1 = KolmogorovResult.OmniProb
        HypothesisTests.ClassifyCellValues(value2, value1, statCell, probCell, Ratio, decisionIndex, GroupName, FirstLabel)
        KolmogorovResult.OmniProb = CDbl(value1)
        KolmogorovResult.OmniK = CDbl(value2)
        ReportPrinter.WriteCells(StringTable.GetString(971462), 0, statCell, Offset2, probCell, Offset2, Choose(decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, HeData)
        ' With And rather than AndAlso, all three conditions are evaluated. This means _columns(1)
        ' and _columns(2) must both exist even when Chi is zero.
        If _columns(1).ColumnMeasure.Count > 0 And _columns(2).ColumnMeasure.Count > 0 And Chi <> 0 Then
            ' ReDim leaves index 0 empty, and the three strings are joined into the single entry
            ' at index 1.
            ReDim Categories(1)
            Categories(1) = StringTable.GetString(971673)
            Categories(1) += StringTable.GetString(971873)
            Categories(1) += StringTable.GetString(972107)
            PatternCatalog.WriteTable(0, StringTable.GetString(965283), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)

        End If
        ' Section breaks are written whether or not the category table was added.
        ReportPrinter.WriteSectionBreaks(HeData)
    End Sub
End Class
End Namespace
