Namespace Reporting
  Friend NotInheritable Partial Class ControlChartCalculator

    ''' <summary>The rulers the report's tables use (slots 1 to 12).</summary>
    Private Sub InitRulers()
      ReportPrinter.SetStandardRulers(RulerSpecs, 12)
    End Sub

    ''' <summary>The report of the variable just tested (HypothesisTests.WriteOneSampleReport).</summary>
    Private Sub WriteReport()
      HypothesisTests.WriteOneSampleReport(Labels(1), New String() {FooterText}, New Boundaries.MeanType() {MeanResults},
          Sigma, WilcoxonResult, T2Result, NormTestC, StatA, StatB, AxisName, LegendText,
          ResultCode, LabelsB, Columns, Labels, RulerSpecs, SectionLists, HeTestResult)
    End Sub

  End Class
End Namespace
