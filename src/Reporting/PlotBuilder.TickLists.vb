Namespace Reporting
Partial Friend NotInheritable Class PlotBuilder

    ''' <summary>
    ''' The tick values of a list typed on an axis (numbers separated by spaces, commas or
    ''' semicolons), ascending from index 1, and their count.
    ''' </summary>
    Shared Sub ParseTickList(ByVal list As String, ByRef count As Integer, ByRef values() As Double)
        Dim ticks As List(Of Double) = PlotWriter2.ParseValues(list)
        count = ticks.Count
        ticks.Insert(0, 0)
        values = ticks.ToArray()
    End Sub

End Class
End Namespace
