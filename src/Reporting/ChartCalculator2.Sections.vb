Namespace Reporting
Partial Friend NotInheritable Class ChartCalculator2

    ''' <summary>
    ''' The report's section of each stage: when its option is set (CursorY), the points outside
    ''' their limits between the stage's first and last rows (ControlChartRules.WriteLimitExceptions).
    ''' </summary>
    Private Sub CalculateChart()
        If CursorY = 0 Then Exit Sub
        For stage As Integer = 1 To FirstVisible
            ControlChartRules.WriteLimitExceptions(stage, Parameters, Subgroups, Labels, Bins(stage), Ticks(stage), RulerCount, Rulers, LastVisible, Sections, HeData)
        Next stage
    End Sub

End Class
End Namespace
