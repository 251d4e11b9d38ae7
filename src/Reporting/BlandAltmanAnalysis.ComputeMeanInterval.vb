Namespace Reporting
Partial Friend NotInheritable Class BlandAltmanAnalysis

#Region " One-Sample t-Test "

    Private Sub ComputeMeanInterval(ByVal d As Double, ByVal e As Integer, ByVal g As Double, ByVal i As Double, ByRef j As Double, ByRef m As Double, ByRef n As Double)
        ' Purpose: Calculates the 1-alpha level confidence interval on the mean based on the t distribution.
        Dim b As Double
        ' probability level.
        b = 1 - d

        ' If there are not at least two non-missing values, return missing values.
        If (e < 2) Then
            ' Missing values are flagged with -1.7E+308, and all three outputs are set before
            ' returning.
            m = -1.7E+308
            n = -1.7E+308
            j = -1.7E+308
            Return
        End If

        ' Next, take the square root of the variance to get the standard deviation.
        j = Math.Sqrt(i)

        ' Next, divide the standard deviation by the square root of the sample
        '   size to get the standard error of the mean.
        Dim h As Double
        ' Same as sqrt(i) divided by sqrt(e): a variance of 16 with 4 values gives 2.
        h = Math.Sqrt(i / e)

        ' Next, calculate the degrees of freedom.
        Dim c As Double
        c = e - 1

        ' Restrict df to no more than 500.
        If (c > 500) Then c = 500

        ' Next, calculate the critical value.
        Dim f As Object
        ' Abs keeps the critical value positive, so m is always the lower limit and n the upper.
        f = Math.Abs(StatMath.Difference(b / 2, c))

        ' Next, calculate the confidence limits.
        m = g - f * h
        n = g + f * h
    End Sub

#End Region

End Class
End Namespace
