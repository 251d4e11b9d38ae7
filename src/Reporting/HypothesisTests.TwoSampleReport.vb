Namespace Reporting
Partial Module HypothesisTests

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' Writes the report of one two-sample comparison as the two-sample procedures compute it:
    ''' each group's descriptive statistics, the equal- and unequal-variance t tests and the z test
    ''' of the difference (ComputeTTest2TwoMeans), the Brown-Forsythe variance test, the
    ''' Mann-Whitney test, each group's normality tests (Shapiro-Wilk W and its probability from
    ''' Sampler.ComputeWilkProb, skewness, kurtosis, omnibus), then the plots the comparison drew.
    ''' The tests' probability is that of the side tested (ComputeTTest2TwoMeans's test type: 0
    ''' both, 1 lower, 2 upper).
    ''' </summary>
    Sub WriteTwoSampleReport(ByVal title As String, ByVal name1 As String, ByVal name2 As String,
            ByRef first As Boundaries.MeanType, ByRef second As Boundaries.MeanType,
            ByRef ttest As Boundaries.Ttest2TwoMeansType, ByRef variance As Boundaries.EqualVarianceType,
            ByRef mannWhitney As Boundaries.MannWhitneytype,
            ByRef norm1 As Grid.NormTestType, ByRef norm2 As Grid.NormTestType,
            ByVal wilk1 As Double, ByVal wilkProb1 As Double, ByVal wilk2 As Double, ByVal wilkProb2 As Double,
            ByVal valueFormat As String, ByVal probFormat As String,
            ByRef plotCount As Integer, ByRef plotNames() As String, ByRef sectionCount As Integer,
            ByRef labels() As String, ByRef rulers() As ReportTypes.RulerType,
            ByRef sections() As ReportTypes.SectionListType, ByRef he As ReportTypes.HeType, Optional ByVal side As Integer = 0)

        ReportSettings.PageLayout.OutputWidth = 7
        he.Ptt.Title = title
        he.Ptt.Line1a = name1
        he.Ptt.Line1b = name2
        he.FirstSectionTitle = 1
        he.TitleRuler = rulers(1)
        ReportPrinter.WriteTitleBlock(he)
        ReportPrinter.ApplyTabStops(rulers(2), he)

        ReportPrinter.ApplyFormatting(he, 1, 1)
        ReportPrinter.WriteRow("", 0, "N", 0, "Mean", 0, "Std Dev", 0, "Std Err", 0, "LCL", 0, "UCL", 0, he)
        ReportPrinter.ApplyFormatting(he, 0, 0)
        WriteGroupRow(name1, first, valueFormat, he)
        WriteGroupRow(name2, second, valueFormat, he)
        ReportPrinter.WriteBlankLine(he)

        ReportPrinter.ApplyFormatting(he, 1, 1)
        ReportPrinter.WriteRow("", 0, "Diff", 0, "Std Err", 0, "T", 0, "DF", 0, "Prob", 0, "LCL / UCL", 0, he)
        ReportPrinter.ApplyFormatting(he, 0, 0)
        WriteTestRow("T (equal variances)", ttest.Equal, valueFormat, probFormat, he, side)
        WriteTestRow("T (unequal variances)", ttest.Unequal, valueFormat, probFormat, he, side)
        ' The Z row was written always, zeros and probability 0 when no sigmas were typed; it is
        ' written only when ComputeTTest2TwoMeans computed it (both sigmas above 0: its SE above 0).
        If ttest.Z.SE > 0 Then WriteTestRow("Z", ttest.Z, valueFormat, probFormat, he, side)
        ReportPrinter.WriteBlankLine(he)

        ReportPrinter.WriteCells("Brown-Forsythe F", 0, ValueFormatter.FormatValue(variance.FRatio, valueFormat), 0,
            "Prob", 0, ValueFormatter.FormatValue(variance.FProb, probFormat), 0, he)
        If mannWhitney.U IsNot Nothing AndAlso mannWhitney.U.Length > 2 Then
            ReportPrinter.WriteRow("Mann-Whitney U", 0, ValueFormatter.FormatValue(mannWhitney.U(1), valueFormat), 0,
                ValueFormatter.FormatValue(mannWhitney.U(2), valueFormat), 0, "Z", 0,
                ValueFormatter.FormatValue(mannWhitney.Z, valueFormat), 0, "Prob", 0,
                ValueFormatter.FormatValue(mannWhitney.ZProb.Both, probFormat), 0, he)
        End If
        ReportPrinter.WriteBlankLine(he)

        ReportPrinter.ApplyFormatting(he, 1, 1)
        ReportPrinter.WriteRow("", 0, "W", 0, "Prob", 0, "Skewness Z", 0, "Prob", 0, "Kurtosis Z", 0, "Prob", 0, he)
        ReportPrinter.ApplyFormatting(he, 0, 0)
        ReportPrinter.WriteRow(name1, 0, ValueFormatter.FormatValue(wilk1, valueFormat), 0, ValueFormatter.FormatValue(wilkProb1, probFormat), 0,
            ValueFormatter.FormatValue(norm1.Sb1z, valueFormat), 0, ValueFormatter.FormatValue(norm1.Sb1Prob, probFormat), 0,
            ValueFormatter.FormatValue(norm1.B2z, valueFormat), 0, ValueFormatter.FormatValue(norm1.B2prob, probFormat), 0, he)
        ReportPrinter.WriteRow(name2, 0, ValueFormatter.FormatValue(wilk2, valueFormat), 0, ValueFormatter.FormatValue(wilkProb2, probFormat), 0,
            ValueFormatter.FormatValue(norm2.Sb1z, valueFormat), 0, ValueFormatter.FormatValue(norm2.Sb1Prob, probFormat), 0,
            ValueFormatter.FormatValue(norm2.B2z, valueFormat), 0, ValueFormatter.FormatValue(norm2.B2prob, probFormat), 0, he)
        ReportPrinter.WriteBlankLine(he)

        If plotCount > 0 Then
            ReportPrinter.WritePictureSection(plotCount, title, 1, 1, 1, plotNames, sectionCount, labels, rulers, sections, he)
        End If
        ReportPrinter.WriteSectionBreaks(he)
    End Sub

    ''' <summary>One group's row of the descriptive statistics: count, mean, deviation, error, limits.</summary>
    Sub WriteGroupRow(ByVal name As String, ByRef group As Boundaries.MeanType, ByVal valueFormat As String, ByRef he As ReportTypes.HeType)
        ReportPrinter.WriteRow(name, 0, group.N, 0, ValueFormatter.FormatValue(group.Mean, valueFormat), 0,
            ValueFormatter.FormatValue(group.StdDev, valueFormat), 0, ValueFormatter.FormatValue(group.SE, valueFormat), 0,
            ValueFormatter.FormatValue(group.LCL, valueFormat), 0, ValueFormatter.FormatValue(group.UCL, valueFormat), 0, he)
    End Sub

    ''' <summary>One row of the t test table: difference, its standard error, T, DF, probability of the side and limits.</summary>
    Private Sub WriteTestRow(ByVal name As String, ByRef test As Boundaries.Ttest1Type, ByVal valueFormat As String, ByVal probFormat As String, ByRef he As ReportTypes.HeType, Optional ByVal side As Integer = 0)
        ReportPrinter.WriteRow(name, 0, ValueFormatter.FormatValue(test.Diff, valueFormat), 0,
            ValueFormatter.FormatValue(test.SE, valueFormat), 0, ValueFormatter.FormatValue(test.TValue, valueFormat), 0,
            ValueFormatter.FormatValue(test.df, valueFormat), 0, ValueFormatter.FormatValue(If(side = 1, test.TprobLower, If(side = 2, test.TprobUpper, test.TprobBoth)), probFormat), 0,
            ValueFormatter.FormatValue(test.LCL, valueFormat) & " / " & ValueFormatter.FormatValue(test.UCL, valueFormat), 0, he)
    End Sub

End Module
End Namespace
