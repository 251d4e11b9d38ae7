Namespace Reporting
    Partial Friend NotInheritable Class AnalysisParameters

        ''' <summary>The report of the pair just compared (HypothesisTests.WriteTwoSampleReport).</summary>
        Private Sub WriteReport()
            ' Rulers is filled here before WriteTwoSampleReport receives it, so the report lays
            ' out its columns with these rulers.
            ReportPrinter.SetStandardRulers(Rulers, 12)
            ' MeanKind and AlternativeMeanKind come from the group loader that LoadPanel runs
            ' first, which left a running sum in Mean; DataSourceName and Description name the two
            ' groups.
            HypothesisTests.WriteTwoSampleReport(Labels(1), DataSourceName, Description, MeanKind, AlternativeMeanKind,
                _ttest, EqualVariance, MannWhitney, NormTestOne, NormTestTwo, Sigma, Beta, Alpha, Gamma,
                TitleText, FooterText, PageIndex, Headings, ListIndex, Labels, Rulers, SectionLists, HeData, Mode)
        End Sub

    End Class
End Namespace
