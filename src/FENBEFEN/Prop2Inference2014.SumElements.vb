' Returns the total of an integer array, adding its elements in index order.
Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

    Private Function SumElements(ByVal d() As Integer) As Integer

        Dim n As Integer = d.Count

        Dim sum As Integer = 0

        ' An empty array skips the loop and returns zero.
        For i As Integer = 0 To n - 1
            sum = sum + d(i)
        Next i

        Return sum

    End Function

End Class
End Namespace
