Namespace Reporting
Partial Module HypothesisTests

    ''' <summary>
    ''' Writes the report of a one-sample test of the mean of the last of groups (the one-sample
    ''' procedure's sample, the paired procedure's differences after its two columns): the groups'
    ''' descriptive statistics, the t and z tests of the mean against hypothesized, the Wilcoxon
    ''' signed-rank test, the randomization test (Outputs.ComputeT2) when it ran, the normality
    ''' tests of the sample, then the plots the procedure drew.
    ''' </summary>
    Sub WriteOneSampleReport(ByVal title As String, ByVal names() As String, ByVal groups() As Boundaries.MeanType,
            ByVal hypothesized As Double, ByRef wilcoxon As PowerModel.WilcoxonType, ByRef t2 As SectionVariable.T2Type,
            ByRef norm As Grid.NormTestType, ByVal wilk As Double, ByVal wilkProb As Double,
            ByVal valueFormat As String, ByVal probFormat As String,
            ByRef plotCount As Integer, ByRef plotNames() As String, ByRef sectionCount As Integer,
            ByRef labels() As String, ByRef rulers() As ReportTypes.RulerType,
            ByRef sections() As ReportTypes.SectionListType, ByRef he As ReportTypes.HeType)

        ' Only this last group feeds the median, the t, z and Wilcoxon rows and the normality row;
        ' the loop below still prints every group, including this one.
        Dim sample As Boundaries.MeanType = groups(groups.Length - 1)
        Dim name As String = names(names.Length - 1)
        ' The shared page-layout width is changed before the title block is written, and this
        ' routine does not restore it.
        ReportSettings.PageLayout.OutputWidth = 7
        he.Ptt.Title = title
        he.Ptt.Line1a = name
        he.Ptt.Line1b = ""
        he.FirstSectionTitle = 1
        ' rulers must hold indices 1 and 2: index 1 styles the title and index 2 sets the tab
        ' stops for every table below.
        he.TitleRuler = rulers(1)
        ReportPrinter.WriteTitleBlock(he)
        ReportPrinter.ApplyTabStops(rulers(2), he)

        ' Each header row is wrapped by ApplyFormatting(he, 1, 1) and ApplyFormatting(he, 0, 0),
        ' so the value rows after it go back to the plain setting.
        ReportPrinter.ApplyFormatting(he, 1, 1)
        ReportPrinter.WriteRow("", 0, "N", 0, "Mean", 0, "Std Dev", 0, "Std Err", 0, "LCL", 0, "UCL", 0, he)
        ReportPrinter.ApplyFormatting(he, 0, 0)
        For k As Integer = 0 To groups.Length - 1
            WriteGroupRow(names(k), groups(k), valueFormat, he)
        Next k
        ReportPrinter.WriteCells("Median", 0, ValueFormatter.FormatValue(sample.Median, valueFormat), 0, he)
        ReportPrinter.WriteBlankLine(he)

        Dim test As Boundaries.Ttest1Type
        test.HypoValue = hypothesized
        ' Diff is the sample mean minus the hypothesized mean. For example, mean 12.5, H0 10 and
        ' SE 1.25 give T = 2.0, with df = N - 1.
        test.Diff = sample.Mean - hypothesized
        test.SE = sample.SE
        test.df = sample.N - 1
        ' LCL and UCL are the sample's own limits for the mean, copied as they are, not limits
        ' built around Diff.
        test.LCL = sample.LCL
        test.UCL = sample.UCL
        ' A sample whose values are all equal (SE 0), or one with a single value (df 0), gets
        ' Missing for T and Prob instead of a division by zero.
        If test.SE > 0 AndAlso test.df >= 1 Then
            test.TValue = test.Diff / test.SE
            ' Doubling the value at -|T| makes T = 2 and T = -2 give the same two-sided
            ' probability.
            test.TprobBoth = NormalDistribution.Tdist(-Math.Abs(test.TValue), test.df) * 2.0
        Else
            test.TValue = Missing
            test.TprobBoth = Missing
        End If
        ReportPrinter.WriteCells("H0", 0, ValueFormatter.FormatValue(hypothesized, valueFormat), 0, he)
        ReportPrinter.ApplyFormatting(he, 1, 1)
        ReportPrinter.WriteRow("", 0, "Diff", 0, "Std Err", 0, "T", 0, "DF", 0, "Prob", 0, "LCL / UCL", 0, he)
        ReportPrinter.ApplyFormatting(he, 0, 0)
        WriteTestRow("T", test, valueFormat, probFormat, he)
        ' The z statistic is read from the sample as already computed, unlike T, which is derived
        ' above.
        ReportPrinter.WriteCells("Z", 0, ValueFormatter.FormatValue(sample.ZTest, valueFormat), 0, he)
        ReportPrinter.WriteRow("Wilcoxon W", 0, ValueFormatter.FormatValue(wilcoxon.Statistic, valueFormat), 0, "Z", 0,
            ValueFormatter.FormatValue(wilcoxon.Z, valueFormat), 0, "Prob", 0, ValueFormatter.FormatValue(wilcoxon.Prob, probFormat), 0, "", 0, he)
        ' The randomization row appears only when T2O is nonzero and G exists; otherwise that line
        ' is left out.
        If t2.T2O <> 0 AndAlso t2.G IsNot Nothing Then
            ReportPrinter.WriteRow("T2", 0, ValueFormatter.FormatValue(t2.T2O, valueFormat), 0, "MC", 0, t2.MCSamples, 0,
                "Prob", 0, ValueFormatter.FormatValue(t2.MCProb, probFormat), 0, "", 0, he)
        End If
        ReportPrinter.WriteBlankLine(he)

        ReportPrinter.ApplyFormatting(he, 1, 1)
        ReportPrinter.WriteRow("", 0, "W", 0, "Prob", 0, "Skewness Z", 0, "Prob", 0, "Kurtosis Z", 0, "Prob", 0, he)
        ReportPrinter.ApplyFormatting(he, 0, 0)
        ' W and its probability come from the separate arguments, while the skewness and kurtosis
        ' values come from norm.
        ReportPrinter.WriteRow(name, 0, ValueFormatter.FormatValue(wilk, valueFormat), 0, ValueFormatter.FormatValue(wilkProb, probFormat), 0,
            ValueFormatter.FormatValue(norm.Sb1z, valueFormat), 0, ValueFormatter.FormatValue(norm.Sb1Prob, probFormat), 0,
            ValueFormatter.FormatValue(norm.B2z, valueFormat), 0, ValueFormatter.FormatValue(norm.B2prob, probFormat), 0, he)
        ReportPrinter.WriteBlankLine(he)

        ' The plots are written only when plotCount > 0, but the section breaks are written either
        ' way.
        If plotCount > 0 Then
            ReportPrinter.WritePictureSection(plotCount, title, 1, 1, 1, plotNames, sectionCount, labels, rulers, sections, he)
        End If
        ReportPrinter.WriteSectionBreaks(he)
    End Sub

End Module
End Namespace
