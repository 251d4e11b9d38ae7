' Allocates an Xbartype array and gives each element an empty eleven-slot Runs array.
Namespace Reporting
Module RunTableBuilder
    Public Sub InitializeRuns(ByRef lastIndex As Integer, ByRef xbars() As ChartTypes.Xbartype)
        Dim index As Integer

        ' Discards any existing contents; lastIndex 3 gives four elements, indices 0 to 3.
        ReDim xbars(lastIndex)
        For index = 0 To lastIndex
            ' Runs(10) means indices 0 to 10.
            ReDim xbars(index).Runs(10)
        Next index
    End Sub
End Module
End Namespace
