Namespace Reporting
''' <summary>The levels of a grouping variable, in order, with their labels.</summary>
Module LevelBuilder

    ''' <summary>
    ''' Orders the count values found of a grouping factor (values(1, 1 To count)) into
    ''' levels(1 To count), and labels them as labelOption asks (CellWriter.ComputeLabel). work is
    ''' scratch room the callers free afterwards.
    ''' </summary>
    Sub BuildLevels(ByVal count As Integer, ByRef factor As Factors.FactorType, ByVal labelOption As Integer, ByRef values(,) As Object, ByRef levels() As String, ByRef labels() As String, ByRef work(,) As Object)
        ReDim work(1, count)
        Dim found(count) As Object
        For j As Integer = 1 To count
            found(j) = values(1, j)
        Next
        ColumnWriter.SortGroups(factor.Var.VarNo, count, found)
        ReDim levels(count)
        ReDim labels(count)
        For j As Integer = 1 To count
            work(1, j) = found(j)
            levels(j) = CStr(found(j))
            Dim label As Object = Nothing
            labels(j) = CStr(CellWriter.ComputeLabel(found(j), factor, labelOption, 0, "", label))
        Next
    End Sub

    Sub InitLabels(ByVal count As Integer, ByRef factor As Factors.FactorType, ByVal labelOption As Integer, ByRef values(,) As Object, ByRef levels() As String, ByRef labels() As String, ByRef work(,) As Object)
        BuildLevels(count, factor, labelOption, values, levels, labels, work)
    End Sub

End Module
End Namespace
