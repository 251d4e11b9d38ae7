Namespace Reporting
''' <summary>
''' Pieces of the subset search on two symmetric matrices: their Cholesky factors, the exchange
''' of two variables, and the letters that name a variable in a subset.
''' </summary>
Module MatrixUtils

    ''' <summary>
    ''' Replaces the symmetric a(1..n, 1..n) by its Cholesky factor L (a = L L') in the lower
    ''' triangle, zeros above. errorCode is 0, or the row whose pivot is not positive.
    ''' </summary>
    Sub CholeskyDecompose(ByRef a(,) As Double, ByVal n As Integer, ByRef errorCode As Integer)
        errorCode = 0
        For j As Integer = 1 To n
            Dim sum As Double = a(j, j)
            For k As Integer = 1 To j - 1
                sum -= a(j, k) * a(j, k)
            Next
            If sum <= 0 Then
                errorCode = j
                Exit Sub
            End If
            a(j, j) = Math.Sqrt(sum)
            For i As Integer = j + 1 To n
                Dim value As Double = a(i, j)
                For k As Integer = 1 To j - 1
                    value -= a(i, k) * a(j, k)
                Next
                a(i, j) = value / a(j, j)
                a(j, i) = 0
            Next
        Next
    End Sub

    ''' <summary>Exchanges variables i and j in both symmetric matrices (rows and columns) and in the order list.</summary>
    Sub SwapPivotRows(ByRef first(,) As Double, ByRef second(,) As Double, ByVal n As Integer, ByVal i As Integer, ByVal j As Integer, ByRef order() As Integer)
        If i = j Then Exit Sub
        For Each m As Double(,) In {first, second}
            For k As Integer = 1 To n
                MathHelper.SwapElements(m(i, k), m(j, k))
            Next
            For k As Integer = 1 To n
                MathHelper.SwapElements(m(k, i), m(k, j))
            Next
        Next
        MathHelper.Swap(order(i), order(j))
    End Sub

    ''' <summary>The letters naming the k-th variable: A to Z, then AA, AB and so on.</summary>
    Function GetSequenceLabel(ByVal k As Integer) As String
        Dim label As String = ""
        While k > 0
            k -= 1
            label = Chr(Asc("A") + k Mod 26) & label
            k \= 26
        End While
        Return label
    End Function

End Module
End Namespace
