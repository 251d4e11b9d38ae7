' Builds one report section that compares two column pairs, a header, then one results row and,
' when allowed, a note table. The mean of Values(1) of column 1 and Values(2) of column 2 gives
' _centerX, and the other two means give Theta. Their difference is scaled by
' SecondSample.ScaleStep against the two bounds, and each result goes through
' NormalDistribution.TCdf with SecondSample.Threshold. TieCount and Slope carry the outcome from
' the results row into the note text.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder

    Private Sub WriteEquivalenceProbabilities()

        HeData.FirstSectionTitle = 1
        ReportSettings.PageLayout.FontSize = If(Chi <> 0, 14, 8)
        HeData.TitleRuler = _rulers(1)

        ReportPrinter.WriteTitleBlock(HeData)

        ' Ruler 7 gets the seven column stops before ApplyTabStops, so the three header rows and
        ' the results row all line up on the same columns.
        ReportPrinter.SetRulerSixTabStops(_rulers(7), 7, 0.5, 2.8, 3.4, 4.2, 5.1, 6, 7.1, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(7), HeData)

        ' Formatting is set to 1,1 for the header rows only and reset to 0,0 before the numbers
        ' are written.
        ReportPrinter.ApplyFormatting(HeData, 1, 1)

        ReportPrinter.WriteSection(StringTable.GetString(637056), 0, HeData)

        ReportPrinter.WriteBlankLine(HeData)

        ReportPrinter.WriteRow("", 0, StringTable.GetString(683996), 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(962683), 0, HeData)

        ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(204463), 0, "", 0, "", 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(962660), 0, HeData)

        ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(804633), 0, StringTable.GetString(463142), 0, StringTable.GetString(973923), 0, StringTable.GetString(973938), 0, StringTable.GetString(799963), 0, _defaultLabel, 0, HeData)


        ReportPrinter.ApplyFormatting(HeData, 0, 0)

        ' Example: means 10 and 12 give _centerX 11, and means 12 and 14 give Theta 13, so the
        ' difference is 2.
        _centerX = (_columns(1).Values(1).Mean + _columns(2).Values(2).Mean) / 2
        Theta = (_columns(1).Values(2).Mean + _columns(2).Values(1).Mean) / 2

        ' When DegreesOfFreedom is nonzero, Tolerance and LowerBound are percentages of _centerX.
        ' With 20 and -20 and a _centerX of 11, Sigma is 2.2 and ZScore is -2.2.
        If DegreesOfFreedom <> 0 Then
            Sigma = _centerX * (Tolerance / 100)
            ZScore = _centerX * (LowerBound / 100)
        Else
            Sigma = Tolerance
            ZScore = LowerBound
        End If

        ' With ScaleStep 1, Eta is (2 + 2.2) = 4.2 and Lambda is (2 - 2.2) = -0.2.
        Eta = (Theta - _centerX - ZScore) / SecondSample.ScaleStep

        Lambda = (Theta - _centerX - Sigma) / SecondSample.ScaleStep

        _leftEdge = NormalDistribution.TCdf(-Eta, SecondSample.Threshold)
        _rightEdge = NormalDistribution.TCdf(Lambda, SecondSample.Threshold)

        ' Slope keeps the larger of the two probabilities and appears in the row and in the note.
        Slope = Math.Max(_leftEdge, _rightEdge)
        ' Epsilon is the absolute quantile at _currentValue. Both one-sided checks below compare
        ' against it symmetrically.
        Epsilon = Math.Abs(NormalDistribution.TQuantile(_currentValue, SecondSample.Threshold))

        ReDim _cellValues(7)

        _cellValues(1) = ValueFormatter.FormatValue(ZScore, FileName) & StringTable.GetString(966088) & _columns(2).Name & StringTable.GetString(973951) & _columns(1).Name & StringTable.GetString(966081) & ValueFormatter.FormatValue(Sigma, FileName)

        _cellValues(2) = ValueFormatter.FormatValue(_leftEdge, FirstLabel)
        _cellValues(3) = ValueFormatter.FormatValue(_rightEdge, FirstLabel)
        _cellValues(4) = ValueFormatter.FormatValue(Slope, FirstLabel)

        ' Both checks must pass, meaning Eta is above Epsilon and Lambda is below -Epsilon. Only
        ' then is TieCount 1, which later picks the note wording.
        If Eta > Epsilon And Lambda < -Epsilon Then
            _cellValues(5) = StringTable.GetString(199614)
            TieCount = 1
        Else
            _cellValues(5) = StringTable.GetString(199621)
            TieCount = 0
        End If

        _cellValues(6) = ValueFormatter.FormatValue(Theta - _centerX, FileName)
        _cellValues(7) = ValueFormatter.FormatValue(SecondSample.ScaleStep, VariableName)

        ' Cells are written in the order 1, 6, 7, 2, 3, 4, 5 to match the header columns. Only the
        ' Slope cell uses Offset2.
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(6), 0, _cellValues(7), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), 0, HeData)

        ' The note table needs both counts to be positive and Chi to be nonzero. Chi also selects
        ' the 14 or 8 point font.
        If _columns(1).ColumnMeasure.Count > 0 And _columns(2).ColumnMeasure.Count > 0 And Chi <> 0 Then

            ReDim Categories(1)
            Categories(1) = StringTable.GetString(973956)
            Categories(1) = Categories(1) & StringTable.GetString(974116)
            Categories(1) = Categories(1) & StringTable.GetString(974306)
            Categories(1) = Categories(1) & StringTable.GetString(972898)
            ' The TieCount set above chooses between two phrasings. The counts, _currentValue and
            ' Slope are then appended.
            If TieCount = 1 Then
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), StringTable.GetString(974383), StringTable.GetString(5586))
            Else
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), StringTable.GetString(974402), StringTable.GetString(5586))
            End If
            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966940), CStr(_columns(1).ColumnMeasure.Count), StringTable.GetString(5586))
            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966949), CStr(_columns(2).ColumnMeasure.Count), StringTable.GetString(5586))
            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568207), Format(_currentValue, ""), "")
            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(885231), ValueFormatter.FormatValue(Slope, FirstLabel), "")

            PatternCatalog.WriteTable(0, StringTable.GetString(965283), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)

        End If

        ' Section breaks are written whether or not the note table was written.
        ReportPrinter.WriteSectionBreaks(HeData)
    End Sub

End Class
End Namespace
