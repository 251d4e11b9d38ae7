Namespace Reporting
    Partial Friend NotInheritable Class FactorReportBuilder

        ''' <summary>The rulers the report's tables use (slots 1 to 12).</summary>
        Private Sub InitRulers()
            ReportPrinter.SetStandardRulers(Rulers, 12)
        End Sub

        ''' <summary>
        ''' The report of the pair just compared (HypothesisTests.WriteTwoSampleReport), then the
        ''' bootstrap tables when the bootstrap ran.
        ''' </summary>
        Private Sub WriteSectionSummary()
            HypothesisTests.WriteTwoSampleReport(ReportStrings(1), FirstReportLine, SecondReportLine, FirstGroupStats, SecondGroupStats,
                TwoSampleTTest, VarianceType, MannWhitneyData, FirstNormTest, SecondNormTest, YMin, Slope, YMax, Intercept,
                SecondExpression, SecondSummaryText, CountC, FirstLabels, RulerCount, ReportStrings, Rulers, Sections, HeType)
            If CorrelationItems(0).RunOptions.Active <> 0 Then BuildReport()
        End Sub

    End Class
End Namespace
