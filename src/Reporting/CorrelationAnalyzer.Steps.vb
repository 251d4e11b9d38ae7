Namespace Reporting
    Partial Friend NotInheritable Class CorrelationAnalyzer

        ''' <summary>The rulers the report's tables use (slots 1 to 12).</summary>
        Private Sub InitializeRulers()
            ReportPrinter.SetStandardRulers(Rulers, 12)
        End Sub

        ''' <summary>
        ''' The report of the pair just compared: both columns' statistics, then the tests of their
        ''' differences (HypothesisTests.WriteOneSampleReport).
        ''' </summary>
        Private Sub WriteResults()
            HypothesisTests.WriteOneSampleReport(ColumnHeaders(1), New String() {XStatisticsText, YStatisticsText, XStatisticsText & " - " & YStatisticsText},
                New Boundaries.MeanType() {GroupOne, GroupTwo, PooledStats}, Upper, WilcoxonTest, TwoSampleTest, NormalityDiff,
                XNormSum, YNormSum, FooterText, XAxisTitle, Rank, XLabels, TickCount, ColumnHeaders, Rulers, Sections, HeStatistic)
        End Sub

    End Class
End Namespace
