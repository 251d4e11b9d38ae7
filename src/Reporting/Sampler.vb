Namespace Reporting
''' <summary>
''' Normality tests of a sorted sample x(1..n): Shapiro-Wilk W with Royston's coefficients and
''' p-value approximation, and Anderson-Darling A^2 with its p-value when the mean and standard
''' deviation are estimated. Both leave -1.7E+308 and status 1 when n is outside their range.
''' </summary>
Module Sampler

    ''' <summary>
    ''' Both subs set their outputs to this value and status to 1 before any check, so every early
    ''' Exit Sub returns it; status becomes 0 only after a statistic is computed.
    ''' </summary>
    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' Horner's rule with coefficients(0) as the constant term; for example {1, 2, 3} at x = 2
    ''' gives (3 * 2 + 2) * 2 + 1 = 17.
    ''' </summary>
    Private Function Polynomial(ByVal coefficients() As Double, ByVal x As Double) As Double
        Dim result As Double = 0
        For i As Integer = coefficients.Length - 1 To 0 Step -1
            result = result * x + coefficients(i)
        Next
        Return result
    End Function

    ''' <summary>Shapiro-Wilk W of the sorted x(1..n), 3 &lt;= n &lt;= 5000, and its upper-tail p-value.</summary>
    Sub ComputeWilkProb(ByVal n As Integer, ByVal x() As Double, ByRef w As Double, ByRef probability As Double, ByRef status As Integer)
        w = Missing
        probability = Missing
        status = 1
        If n < 3 OrElse n > 5000 Then Exit Sub
        ' Because x is sorted, a range of zero or less means every value is equal, which would
        ' make the denominator of W zero.
        Dim range As Double = x(n) - x(1)
        If range <= 0 Then Exit Sub
        ' Coefficients use indices 1 to n, matching x; a(0) is never set.
        Dim a(n) As Double
        If n = 3 Then
            a(1) = -Math.Sqrt(0.5) : a(3) = Math.Sqrt(0.5)
        Else
            Dim m(n) As Double, sumM2 As Double = 0
            For i As Integer = 1 To n
                ' m(i) is the normal quantile of (i - 0.375) / (n + 0.25); for n = 4 and i = 1
                ' that is 0.625 / 4.25, about 0.147.
                m(i) = NormalDistribution.ComputeNormalQuantile((i - 0.375) / (n + 0.25))
                sumM2 += m(i) * m(i)
            Next
            Dim u As Double = 1 / Math.Sqrt(n)
            Dim an As Double = m(n) / Math.Sqrt(sumM2) + Polynomial({0, 0.221157, -0.147981, -2.07119, 4.434685, -2.706056}, u)
            Dim first As Integer, phi As Double
            If n > 5 Then
                Dim an1 As Double = m(n - 1) / Math.Sqrt(sumM2) + Polynomial({0, 0.042981, -0.293762, -1.752461, 5.682633, -3.582633}, u)
                ' Phi rescales the inner coefficients so that the squares of all a(i) sum to 1,
                ' given that the outer pairs are fixed by the polynomials.
                phi = (sumM2 - 2 * m(n) * m(n) - 2 * m(n - 1) * m(n - 1)) / (1 - 2 * an * an - 2 * an1 * an1)
                a(n - 1) = an1 : a(2) = -an1
                first = 3
            Else
                phi = (sumM2 - 2 * m(n) * m(n)) / (1 - 2 * an * an)
                first = 2
            End If
            a(n) = an : a(1) = -an
            ' The middle coefficients come from m(i) / sqrt(phi); for n = 6 with first = 3 this
            ' fills a(3) and a(4), and for n = 4 with first = 2 it fills a(2) and a(3).
            For i As Integer = first To n - first + 1
                a(i) = m(i) / Math.Sqrt(phi)
            Next
        End If
        Dim mean As Double = 0
        For i As Integer = 1 To n
            mean += x(i)
        Next
        mean /= n
        Dim numerator As Double = 0, denominator As Double = 0
        For i As Integer = 1 To n
            numerator += a(i) * x(i)
            denominator += (x(i) - mean) * (x(i) - mean)
        Next
        ' Rounding can push the ratio above 1, so it is capped.
        w = Math.Min(1, numerator * numerator / denominator)
        status = 0
        If n = 3 Then
            ' At n = 3 the p-value is exact: asin(sqrt(0.75)) is pi / 3, so w = 0.75 gives 0 and w
            ' = 1 gives 6 / pi * (pi / 2 - pi / 3) = 1.
            probability = Math.Max(0, 6 / Math.PI * (Math.Asin(Math.Sqrt(w)) - Math.Asin(Math.Sqrt(0.75))))
            Exit Sub
        End If
        Dim z As Double
        ' For n from 4 to 11, 1 - w goes through the gamma log transform; for n = 4, gamma is
        ' -2.273 + 1.836 = -0.437.
        If n <= 11 Then
            Dim gamma As Double = -2.273 + 0.459 * n
            Dim mu As Double = Polynomial({0.544, -0.39978, 0.025054, -0.0006714}, n)
            Dim sigma As Double = Math.Exp(Polynomial({1.3822, -0.77857, 0.062767, -0.0020322}, n))
            If gamma - Math.Log(1 - w) <= 0 Then probability = 0 : Exit Sub
            z = (-Math.Log(gamma - Math.Log(1 - w)) - mu) / sigma
        Else
            ' For n of 12 or more, log(1 - w) is treated as normal, with mean and spread given by
            ' polynomials in log n.
            Dim logN As Double = Math.Log(n)
            Dim mu As Double = Polynomial({-1.5861, -0.31082, -0.083751, 0.0038915}, logN)
            Dim sigma As Double = Math.Exp(Polynomial({-0.4803, -0.082676, 0.0030302}, logN))
            z = (Math.Log(1 - w) - mu) / sigma
        End If
        probability = 1 - NormalDistribution.NormalCdf(z)
    End Sub

    ''' <summary>
    ''' Anderson-Darling A^2 of the sorted x(1..n) against a normal with the sample mean and
    ''' standard deviation (case 2 of the callers) and its p-value from the statistic adjusted by
    ''' (1 + 0.75 / n + 2.25 / n^2).
    ''' </summary>
    Sub AndersonDarling(ByVal n As Integer, ByVal x() As Double, ByVal estimated As Integer, ByRef statistic As Double, ByRef probability As Double, ByRef status As Integer)
        statistic = Missing
        probability = Missing
        status = 1
        If n < 3 Then Exit Sub
        Dim mean As Double = 0, sumSquares As Double = 0
        For i As Integer = 1 To n
            mean += x(i)
        Next
        mean /= n
        For i As Integer = 1 To n
            sumSquares += (x(i) - mean) * (x(i) - mean)
        Next
        ' This is the sample standard deviation with divisor n - 1.
        Dim sd As Double = Math.Sqrt(sumSquares / (n - 1))
        If sd <= 0 Then Exit Sub
        Dim total As Double = 0
        For i As Integer = 1 To n
            Dim lowerTail As Double = NormalDistribution.NormalCdf((x(i) - mean) / sd)
            ' The i-th smallest value is paired with the i-th largest through x(n + 1 - i).
            Dim upperTail As Double = 1 - NormalDistribution.NormalCdf((x(n + 1 - i) - mean) / sd)
            ' The 1.0E-300 floor keeps the logs finite when a tail probability rounds to 0.
            total += (2 * i - 1) * (Math.Log(Math.Max(lowerTail, 1.0E-300)) + Math.Log(Math.Max(upperTail, 1.0E-300)))
        Next
        statistic = -n - total / n
        ' CDbl keeps n * n in Double, so a large n does not overflow Integer.
        Dim adjusted As Double = statistic * (1 + 0.75 / n + 2.25 / (CDbl(n) * n))
        ' Each range of the adjusted value has its own exponential fit; for example, 0.6 gives
        ' exp(1.2937 - 3.4254 + 0.0067), about 0.119.
        If adjusted >= 0.6 Then
            probability = Math.Exp(1.2937 - 5.709 * adjusted + 0.0186 * adjusted * adjusted)
        ElseIf adjusted >= 0.34 Then
            probability = Math.Exp(0.9177 - 4.279 * adjusted - 1.38 * adjusted * adjusted)
        ElseIf adjusted >= 0.2 Then
            probability = 1 - Math.Exp(-8.318 + 42.796 * adjusted - 59.938 * adjusted * adjusted)
        Else
            probability = 1 - Math.Exp(-13.436 + 101.14 * adjusted - 223.73 * adjusted * adjusted)
        End If
        ' The fitted curves can leave [0, 1], so the result is clamped.
        probability = Math.Max(0, Math.Min(1, probability))
        status = 0
    End Sub

End Module
End Namespace
