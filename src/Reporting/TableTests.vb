Imports Dist = MathNet.Numerics.Distributions

Namespace Reporting
''' <summary>Fisher's exact test of a two-by-two table.</summary>
Module TableTests

    ''' <summary>
    ''' Conditions on the margins of N11..N22: FirstProbability is the two-sided probability (the
    ''' tables no more likely than the one seen), SecondProbability P(N11 or fewer) and
    ''' ThirdProbability P(N11 or more). Status becomes 0 once the probabilities are set.
    ''' </summary>
    Sub RunTableTests(ByRef table As DataRecords.ColorSetting)
        Dim a As Integer = CInt(table.N11), b As Integer = CInt(table.N12)
        Dim c As Integer = CInt(table.N21), d As Integer = CInt(table.N22)
        Dim total As Integer = a + b + c + d
        If a < 0 OrElse b < 0 OrElse c < 0 OrElse d < 0 OrElse total = 0 Then
            table.FirstProbability = -1.7E+308 : table.SecondProbability = -1.7E+308 : table.ThirdProbability = -1.7E+308
            Return
        End If
        Dim row1 As Integer = a + b, col1 As Integer = a + c
        Dim dist As New Dist.Hypergeometric(total, col1, row1)
        Dim low As Integer = Math.Max(0, row1 + col1 - total), high As Integer = Math.Min(row1, col1)
        Dim seen As Double = dist.Probability(a)
        Dim twoSided As Double = 0, lower As Double = 0, upper As Double = 0
        For k As Integer = low To high
            Dim p As Double = dist.Probability(k)
            If p <= seen * (1 + 0.0000001) Then twoSided += p
            If k <= a Then lower += p
            If k >= a Then upper += p
        Next
        table.FirstProbability = Math.Min(1, twoSided)
        table.SecondProbability = Math.Min(1, lower)
        table.ThirdProbability = Math.Min(1, upper)
        table.Status = 0
    End Sub

End Module
End Namespace
