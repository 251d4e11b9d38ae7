Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder2

    ''' <summary>The out-of-control points of segment SampleIndex (ControlChartRules.WriteExceptionRows).</summary>
    Private Sub WriteExceptionRows()
        ' SupportIds and ElementIds hold this segment's lowest and highest kept rows, which
        ' ComputeXbarStatistics fills only when Decks is nonzero, so it must run first.
        ControlChartRules.WriteExceptionRows(SampleIndex, ChartParams, XBars, HeaderNames, SupportIds(SampleIndex), ElementIds(SampleIndex), PointCount, Descriptions, RulerItems, Bays, SectionList, HeKind, Panel)
    End Sub

End Class
End Namespace
