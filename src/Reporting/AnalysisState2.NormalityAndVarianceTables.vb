' Writes two report sections onto the shared _sheet: a normality table with three statistic rows,
' and an equal-variance table with four test rows or, when SampleIndices(1) is not above 1, a
' single message line. Both methods follow the same order: set OutputWidth, write the title block
' under formatting (1, 1), load tab stops into a ruler, write the section heading and two header
' rows, switch to formatting (0, 0), then write the data rows. Statistics use
' AppraisalFormat.TestStats and probabilities use AppraisalFormat.PVals, both with _decimalPlaces,
' and the last cell of each row is a label picked by Choose.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2

    Private Sub WriteNormalityTables()
        Dim str1 As String
        Dim statText As String
        Dim probText As String

        ' OutputWidth is held in the shared ReportSettings, so it stays 11 until another writer
        ' sets it; the variance method sets its own value.
        ReportSettings.PageLayout.OutputWidth = 11
        _sheet.FirstSectionTitle = 1
        _sheet.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_sheet)
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)

        ' This table keeps its stops on _rulers(8), while the variance table passes the same
        ' arguments to _rulers(2).
        ReportPrinter.SetRulerSixTabStops(_rulers(8), 4, 0.5, 3.5, 4.5, 5, 6, 7, 8, 0, 1, 1, 0, 0, 0, 0)
        ReportPrinter.ApplyTabStops(_rulers(8), _sheet)

        ReportPrinter.WriteSection(StringTable.GetString(1299090), StringTable.GetString(1299090), 0, _sheet)
        ReportPrinter.WriteBlankLine(_sheet)
        ' The last cell of the second header row places FooterText2 between two string-table
        ' pieces.
        str1 = StringTable.GetString(1119113) & FooterText2 & StringTable.GetString(36888)
        ReportPrinter.WriteCells(StringTable.GetString(893251), 0, StringTable.GetString(892850), 0, "", 0, StringTable.GetString(893292), 0, _sheet)
        ReportPrinter.WriteCells(StringTable.GetString(893327), 0, StringTable.GetString(340963), 0, StringTable.GetString(817308), 0, str1, 0, _sheet)
        ' The header rows above are written under formatting (1, 1); every data row after this
        ' switch uses (0, 0).
        ReportPrinter.ApplyFormatting(_sheet, 0, 0)

        ' Each row first passes its statistic and probability to ClassifyCellValues, and the
        ' Extent read right after that call picks the verdict label.
        HypothesisTests.ClassifyCellValues(NormalityTest.Sb1z, NormalityTest.Sb1Prob, Payload, Source, MaxValue, Extent)
        statText = ValueFormatter.FormatValue(NormalityTest.Sb1z, AppraisalFormat.TestStats)
        probText = ValueFormatter.FormatValue(NormalityTest.Sb1Prob, AppraisalFormat.PVals)
        ' Choose is one-based, so Extent 1 gives an empty cell, 2 gives string 199614 and 3 gives
        ' string 199621; any other value makes Choose return Nothing.
        ReportPrinter.WriteCells(StringTable.GetString(1299179), 0, statText, _decimalPlaces, probText, _decimalPlaces, Choose(Extent, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _sheet)

        HypothesisTests.ClassifyCellValues(NormalityTest.B2z, NormalityTest.B2prob, Payload, Source, MaxValue, Extent)
        statText = ValueFormatter.FormatValue(NormalityTest.B2z, AppraisalFormat.TestStats)
        probText = ValueFormatter.FormatValue(NormalityTest.B2prob, AppraisalFormat.PVals)
        ReportPrinter.WriteCells(StringTable.GetString(1299206), 0, statText, _decimalPlaces, probText, _decimalPlaces, Choose(Extent, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _sheet)

        HypothesisTests.ClassifyCellValues(NormalityTest.OmniK, NormalityTest.OmniProb, Payload, Source, MaxValue, Extent)
        statText = ValueFormatter.FormatValue(NormalityTest.OmniK, AppraisalFormat.TestStats)
        probText = ValueFormatter.FormatValue(NormalityTest.OmniProb, AppraisalFormat.PVals)
        ReportPrinter.WriteCells(StringTable.GetString(893368), 0, statText, _decimalPlaces, probText, _decimalPlaces, Choose(Extent, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _sheet)

        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteBlankLine(_sheet)
    End Sub

    Private Sub WriteEqualVarianceTables()
        Dim str1 As String

        ' A value above 1, such as 2, writes the full four-row table; 1 or less writes only the
        ' heading and one message line.
        If SampleIndices(1) > 1 Then

            ReportSettings.PageLayout.OutputWidth = 12
            _sheet.FirstSectionTitle = 1
            _sheet.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)

            ReportPrinter.SetRulerSixTabStops(_rulers(2), 4, 0.5, 3.5, 4.5, 5, 6, 7, 8, 0, 1, 1, 0, 0, 0, 0)
            ReportPrinter.ApplyTabStops(_rulers(2), _sheet)

            ReportPrinter.WriteSection(StringTable.GetString(1299233), StringTable.GetString(1299233), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)

            ' The header shape matches the normality table, but HeaderText is wrapped here instead
            ' of FooterText2.
            str1 = StringTable.GetString(1119113) & HeaderText & StringTable.GetString(36888)
            ReportPrinter.WriteCells(StringTable.GetString(892831), 0, StringTable.GetString(892850), 0, "", 0, StringTable.GetString(892872), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(892919), 0, StringTable.GetString(340963), 0, StringTable.GetString(817308), 0, str1, 0, _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 0, 0)
            ' Faccept lists the two labels in the reverse order from the normality rows, so
            ' Faccept 2 gives string 199621 and 3 gives 199614. CDbl turns each FRatio and FProb
            ' into a Double before it is formatted.
            ReportPrinter.WriteCells(StringTable.GetString(892938), 0, ValueFormatter.FormatValue(CDbl(PooledVarianceMode.FRatio), AppraisalFormat.TestStats), _decimalPlaces, ValueFormatter.FormatValue(CDbl(PooledVarianceMode.FProb), AppraisalFormat.PVals), _decimalPlaces, Choose(PooledVarianceMode.Faccept, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(893001), 0, ValueFormatter.FormatValue(CDbl(SeparateVarianceMode.FRatio), AppraisalFormat.TestStats), _decimalPlaces, ValueFormatter.FormatValue(CDbl(SeparateVarianceMode.FProb), AppraisalFormat.PVals), _decimalPlaces, Choose(SeparateVarianceMode.Faccept, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(893044), 0, ValueFormatter.FormatValue(CDbl(WelchVarianceMode.FRatio), AppraisalFormat.TestStats), _decimalPlaces, ValueFormatter.FormatValue(CDbl(WelchVarianceMode.FProb), AppraisalFormat.PVals), _decimalPlaces, Choose(WelchVarianceMode.Faccept, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(893103), 0, ValueFormatter.FormatValue(CDbl(DefaultVarianceMode.FRatio), AppraisalFormat.TestStats), _decimalPlaces, ValueFormatter.FormatValue(CDbl(DefaultVarianceMode.FProb), AppraisalFormat.PVals), _decimalPlaces, Choose(DefaultVarianceMode.Faccept, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
            ReportPrinter.WriteBlankLine(_sheet)

        Else
            ' The fallback uses a narrower width of 5 and writes no header rows, yet it still
            ' loads the same tab stops into _rulers(2).
            ReportSettings.PageLayout.OutputWidth = 5
            _sheet.FirstSectionTitle = 1
            _sheet.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            ReportPrinter.SetRulerSixTabStops(_rulers(2), 4, 0.5, 3.5, 4.5, 5, 6, 7, 8, 0, 1, 1, 0, 0, 0, 0)
            ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
            ReportPrinter.WriteSection(StringTable.GetString(1299233), StringTable.GetString(1299233), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
            ' The switch to (0, 0) comes before the single message cell, as it does before the
            ' data rows of the full table.
            ReportPrinter.ApplyFormatting(_sheet, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(1299332), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
            ReportPrinter.WriteBlankLine(_sheet)
        End If

    End Sub

End Class
End Namespace
