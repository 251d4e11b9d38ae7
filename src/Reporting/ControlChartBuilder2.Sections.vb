Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder2

    ''' <summary>The out-of-control points of phase Phase (ControlChartRules.WriteExceptionRows).</summary>
    Private Sub WriteExceptionRows()
        ' RightIndices and LeftIndices are looked up by Phase, so Phase must be a valid index in
        ' both; HeadingInfo, Sections and _rulers pass along the shared report state.
        ControlChartRules.WriteExceptionRows(Phase, _chartParams, XbarTypes, Names, RightIndices(Phase), LeftIndices(Phase), IterationCount, Categories, _rulers, ZoneCount, Sections, HeadingInfo, _panel)
    End Sub

End Class
End Namespace
