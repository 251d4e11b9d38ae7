Imports Dist = MathNet.Numerics.Distributions
Imports SF = MathNet.Numerics.SpecialFunctions

Namespace Reporting
''' <summary>
''' The program's distribution functions. Distribution functions give the lower tail P(X &lt;= x),
''' quantile functions take a lower-tail probability, so a quantile at alpha / 2 is negative for the
''' normal and t. The callers turn these into upper tails and two-sided values themselves. The
''' central distributions hand on to MathNet.Numerics; the noncentral, range, circular and
''' order-statistic routines are worked here.
''' </summary>
Module NormalDistribution

#Region "Normal, logistic and extreme value"

    Function NormalCdf(ByVal z As Double) As Double
        Return Dist.Normal.CDF(0, 1, z)
    End Function

    Function ComputeNormalQuantile(ByVal p As Double) As Double
        Return Dist.Normal.InvCDF(0, 1, p)
    End Function

    Function NormalDensity(ByVal x As Double, ByVal mean As Double, ByVal sd As Double) As Double
        Return Dist.Normal.PDF(mean, sd, x)
    End Function

    Function LogisticCdf(ByVal z As Double) As Double
        Return 1 / (1 + Math.Exp(-z))
    End Function

    Function LogisticQuantile(ByVal p As Double) As Double
        Return Math.Log(p / (1 - p))
    End Function

    ''' <summary>Smallest extreme value (the log of a Weibull time): 1 - exp(-exp(z)).</summary>
    Function ExtremeValueCdf(ByVal z As Double) As Double
        Return 1 - Math.Exp(-Math.Exp(z))
    End Function

    Function ExtremeValueQuantile(ByVal p As Double) As Double
        Return Math.Log(-Math.Log(1 - p))
    End Function

    Function ComputeExtremeValueQuantile(ByVal p As Double) As Double
        Return ExtremeValueQuantile(p)
    End Function

    Function LogisticProbability(ByVal z As Double) As Double
        Return LogisticCdf(z)
    End Function

    Function ComputeLogisticQuantile(ByVal p As Double) As Double
        Return LogisticQuantile(p)
    End Function

    ''' <summary>Quantile of the unit exponential, -ln(1 - p).</summary>
    Function ExponentialQuantile(ByVal p As Double) As Double
        Return -Math.Log(1 - p)
    End Function

#End Region

#Region "Chi-square, gamma and beta"

    ''' <summary>Chi-square distribution function at x with df degrees of freedom.</summary>
    Function ChiSquareCdf(ByVal x As Double, ByVal df As Double) As Double
        If x <= 0 Then Return 0
        Return Dist.ChiSquared.CDF(df, x)
    End Function

    Function ChiSquareQuantile(ByVal p As Double, ByVal df As Double) As Double
        Return Dist.ChiSquared.InvCDF(df, p)
    End Function

    Function ComputeChiSquareQuantile(ByVal p As Double, ByVal df As Double) As Double
        Return ChiSquareQuantile(p, df)
    End Function

    Function ChiSquare(ByVal p As Double, ByVal df As Double) As Double
        Return ChiSquareQuantile(p, df)
    End Function

    Function InvChiStat(ByVal p As Double, ByVal df As Double) As Double
        Return ChiSquareQuantile(p, df)
    End Function

    ''' <summary>Regularized lower incomplete gamma P(shape, x).</summary>
    Function IncompleteGamma(ByVal x As Double, ByVal shape As Double) As Double
        If x <= 0 Then Return 0
        Return SF.GammaLowerRegularized(shape, x)
    End Function

    ''' <summary>Quantile of the gamma distribution with unit scale.</summary>
    Function GammaQuantile(ByVal p As Double, ByVal shape As Double) As Double
        Return Dist.Gamma.InvCDF(shape, 1, p)
    End Function

    Function BetaCdf(ByVal x As Double, ByVal a As Double, ByVal b As Double) As Double
        If x <= 0 Then Return 0
        If x >= 1 Then Return 1
        Return SF.BetaRegularized(a, b, x)
    End Function

    Function BetaQuantile(ByVal p As Double, ByVal a As Double, ByVal b As Double) As Double
        Return Dist.Beta.InvCDF(a, b, p)
    End Function

    Function Digamma(ByVal x As Double) As Double
        Return SF.DiGamma(x)
    End Function

    Function InverseDigamma(ByVal y As Double) As Double
        Return SF.DiGammaInv(y)
    End Function

    ''' <summary>Trigamma by the recurrence psi1(x) = psi1(x + 1) + 1 / x^2 and the asymptotic series.</summary>
    Function Trigamma(ByVal x As Double) As Double
        Dim sum As Double = 0
        While x < 6
            sum += 1 / (x * x)
            x += 1
        End While
        Dim y As Double = 1 / (x * x)
        Return sum + 1 / x + y / 2 + y / x * (1.0# / 6 - y * (1.0# / 30 - y * (1.0# / 42 - y / 30)))
    End Function

#End Region

#Region "F"

    ''' <summary>
    ''' F distribution function at f with df1 and df2 degrees of freedom; 1 without degrees of
    ''' freedom (the ratio of a variance to none, which the two-sample tests give as 99999^2).
    ''' </summary>
    Function FCdf(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        If f <= 0 Then Return 0
        If df1 <= 0 OrElse df2 <= 0 Then Return 1
        Return Dist.FisherSnedecor.CDF(df1, df2, f)
    End Function

    Function FProbability(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FCdf(f, df1, df2)
    End Function

    Function FDist(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FCdf(f, df1, df2)
    End Function

    Function FTstProb(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FCdf(f, df1, df2)
    End Function

    Function cdfF(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FCdf(f, df1, df2)
    End Function

    Function FDistribution(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FCdf(f, df1, df2)
    End Function

    Function FProb(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FCdf(f, df1, df2)
    End Function

    ''' <summary>F quantile at the lower-tail probability p.</summary>
    Function FInverse(ByVal p As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return Dist.FisherSnedecor.InvCDF(df1, df2, p)
    End Function

    Function InverseF(ByVal p As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FInverse(p, df1, df2)
    End Function

    Function InverseFDistribution(ByVal p As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FInverse(p, df1, df2)
    End Function

    Function FDistInverse(ByVal p As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FInverse(p, df1, df2)
    End Function

    Function FQuantile(ByVal p As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FInverse(p, df1, df2)
    End Function

    Function CriticalF(ByVal p As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FInverse(p, df1, df2)
    End Function

    Function ComputeQuantile(ByVal p As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FInverse(p, df1, df2)
    End Function

    Function QuanF(ByVal p As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FInverse(p, df1, df2)
    End Function

    Function FRat(ByVal p As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FInverse(p, df1, df2)
    End Function

    Function FTstCrit(ByVal p As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FInverse(p, df1, df2)
    End Function

    Function FPercentPoint(ByVal p As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return FInverse(p, df1, df2)
    End Function

    ''' <summary>
    ''' Noncentral F distribution function: the Poisson(lambda / 2) mixture of beta distribution
    ''' functions at x = df1 f / (df1 f + df2).
    ''' </summary>
    Function NoncentralFProb(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double, ByVal lambda As Double) As Double
        If f <= 0 Then Return 0
        If lambda <= 0 Then Return FCdf(f, df1, df2)
        Dim x As Double = df1 * f / (df1 * f + df2)
        Dim half As Double = lambda / 2
        ' Start at the largest Poisson weight and sum outward both ways.
        Dim mode As Integer = CInt(Math.Floor(half))
        Dim logWeight As Double = -half + mode * Math.Log(half) - SF.GammaLn(mode + 1)
        Dim total As Double = 0
        Dim weight As Double = Math.Exp(logWeight)
        Dim j As Integer = mode
        While j >= 0 AndAlso weight > 0.000000000000001
            total += weight * SF.BetaRegularized(df1 / 2 + j, df2 / 2, x)
            weight *= j / half
            j -= 1
        End While
        weight = Math.Exp(logWeight) * half / (mode + 1)
        j = mode + 1
        While weight > 0.000000000000001
            total += weight * SF.BetaRegularized(df1 / 2 + j, df2 / 2, x)
            j += 1
            weight *= half / j
        End While
        Return Math.Min(1, total)
    End Function

    Function NoncentralF(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double, ByVal lambda As Double) As Double
        Return NoncentralFProb(f, df1, df2, lambda)
    End Function

    Function NoncentralFDistribution(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double, ByVal lambda As Double) As Double
        Return NoncentralFProb(f, df1, df2, lambda)
    End Function

    Function NoncentralFDist(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double, ByVal lambda As Double) As Double
        Return NoncentralFProb(f, df1, df2, lambda)
    End Function

    Function NoncentralFCdf(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double, ByVal lambda As Double) As Double
        Return NoncentralFProb(f, df1, df2, lambda)
    End Function

    Function NoncentralFProbability(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double, ByVal lambda As Double) As Double
        Return NoncentralFProb(f, df1, df2, lambda)
    End Function

    Function NcFProb(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double, ByVal lambda As Double) As Double
        Return NoncentralFProb(f, df1, df2, lambda)
    End Function

    ''' <summary>
    ''' Power of the F test at level alpha when the observed F is taken as the effect: the noncentral
    ''' F tail above the critical value, with noncentrality df1 times F. The count is the callers' N.
    ''' </summary>
    Function ComputePower(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double, ByVal count As Double, ByVal alpha As Double) As Double
        If f < 0 OrElse df1 <= 0 OrElse df2 <= 0 Then Return -1.7E+308
        Dim critical As Double = FInverse(1 - alpha, df1, df2)
        Return 1 - NoncentralFProb(critical, df1, df2, df1 * f)
    End Function

    Function FPower(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double, ByVal count As Double, ByVal alpha As Double) As Double
        Return ComputePower(f, df1, df2, count, alpha)
    End Function

#End Region

#Region "Student's t"

    ''' <summary>t distribution function at t with df degrees of freedom.</summary>
    Function TCdf(ByVal t As Double, ByVal df As Double) As Double
        Return Dist.StudentT.CDF(0, 1, df, t)
    End Function

    Function cdfT(ByVal t As Double, ByVal df As Double) As Double
        Return TCdf(t, df)
    End Function

    Function Tdist(ByVal t As Double, ByVal df As Double) As Double
        Return TCdf(t, df)
    End Function

    Function TDistributionCdf(ByVal t As Double, ByVal df As Double) As Double
        Return TCdf(t, df)
    End Function

    Function Tprob(ByVal t As Double, ByVal df As Double) As Double
        Return TCdf(t, df)
    End Function

    Function StudTProb(ByVal t As Double, ByVal df As Double) As Double
        Return TCdf(t, df)
    End Function

    ''' <summary>t quantile at the lower-tail probability p; missing (-1.7E+308) without degrees of freedom.</summary>
    Function TQuantile(ByVal p As Double, ByVal df As Double) As Double
        If df <= 0 Then Return -1.7E+308
        Return Dist.StudentT.InvCDF(0, 1, df, p)
    End Function

    Function InvTDist(ByVal p As Double, ByVal df As Double) As Double
        Return TQuantile(p, df)
    End Function

    Function invcdfT(ByVal p As Double, ByVal df As Double) As Double
        Return TQuantile(p, df)
    End Function

    Function TCrit(ByVal p As Double, ByVal df As Double) As Double
        Return TQuantile(p, df)
    End Function

    Function StudentTCrit(ByVal p As Double, ByVal df As Double) As Double
        Return TQuantile(p, df)
    End Function

    Function InverseT(ByVal p As Double, ByVal df As Double) As Double
        Return TQuantile(p, df)
    End Function

    ''' <summary>
    ''' Noncentral t distribution function (Lenth's series: the Poisson mixture of incomplete beta
    ''' functions, plus the normal term).
    ''' </summary>
    Function NoncentralTCdf(ByVal t As Double, ByVal df As Double, ByVal delta As Double) As Double
        Dim negative As Boolean = t < 0
        Dim tt As Double = Math.Abs(t)
        Dim del As Double = If(negative, -delta, delta)
        Dim total As Double = 0
        Dim x As Double = tt * tt / (tt * tt + df)
        If x > 0 Then
            Dim lambda As Double = del * del
            Dim p As Double = 0.5 * Math.Exp(-0.5 * lambda)
            Dim q As Double = Math.Sqrt(2 / Math.PI) * p * del
            Dim s As Double = 0.5 - p
            Dim a As Double = 0.5
            Dim b As Double = 0.5 * df
            Dim rxb As Double = Math.Pow(1 - x, b)
            Dim logBeta As Double = 0.5 * Math.Log(Math.PI) + SF.GammaLn(b) - SF.GammaLn(0.5 + b)
            Dim xOdd As Double = SF.BetaRegularized(a, b, x)
            Dim gOdd As Double = 2 * rxb * Math.Exp(a * Math.Log(x) - logBeta)
            Dim xEven As Double = 1 - rxb
            Dim gEven As Double = b * x * rxb
            total = p * xOdd + q * xEven
            Dim n As Integer = 1
            Do
                a += 1
                xOdd -= gOdd
                xEven -= gEven
                gOdd *= x * (a + b - 1) / a
                gEven *= x * (a + b - 0.5) / (a + 0.5)
                p *= lambda / (2 * n)
                q *= lambda / (2 * n + 1)
                s -= p
                n += 1
                total += p * xOdd + q * xEven
            Loop Until 2 * s * (xOdd - gOdd) <= 0.000000000001 OrElse n > 1000
        End If
        total += NormalCdf(-del)
        If negative Then total = 1 - total
        Return Math.Max(0, Math.Min(1, total))
    End Function

    ''' <summary>Quantile of the noncentral t at the lower-tail probability p.</summary>
    Function NoncentralTQuantile(ByVal p As Double, ByVal df As Double, ByVal delta As Double) As Double
        Return MathNet.Numerics.RootFinding.Brent.FindRootExpand(Function(t As Double) NoncentralTCdf(t, df, delta) - p, delta - 2, delta + 2, 0.0000000001, 200, 1.6, 100)
    End Function

    ''' <summary>
    ''' Power of the t test at level alpha when the observed t is taken as the noncentrality. Tail 0
    ''' is the two-sided test, 1 the lower and 2 the upper one-sided test.
    ''' </summary>
    Function TTestPower(ByVal tail As Integer, ByVal t As Double, ByVal df As Double, ByVal alpha As Double) As Double
        If df <= 0 Then Return -1.7E+308
        Dim critical As Double
        Select Case tail
            Case 1
                critical = TQuantile(alpha, df)
                Return NoncentralTCdf(critical, df, t)
            Case 2
                critical = TQuantile(1 - alpha, df)
                Return 1 - NoncentralTCdf(critical, df, t)
            Case Else
                critical = TQuantile(1 - alpha / 2, df)
                Return 1 - NoncentralTCdf(critical, df, t) + NoncentralTCdf(-critical, df, t)
        End Select
    End Function

    Function TprobPowerTableTwoMean(ByVal tail As Integer, ByVal t As Double, ByVal df As Double, ByVal alpha As Double) As Double
        Return TTestPower(tail, t, df, alpha)
    End Function

    Function TPower(ByVal tail As Integer, ByVal t As Double, ByVal df As Double, ByVal alpha As Double) As Double
        Return TTestPower(tail, t, df, alpha)
    End Function

#End Region

#Region "Sample correlation, studentized range and two-sample Kolmogorov-Smirnov"

    ''' <summary>
    ''' Distribution function of the sample correlation r of n bivariate normal pairs with
    ''' population correlation rho, by integrating its exact density from -1.
    ''' </summary>
    Function CorrelationCdf(ByVal r As Double, ByVal n As Double, ByVal rho As Double) As Double
        If r <= -1 Then Return 0
        If r >= 1 Then Return 1
        Dim logConstant As Double = Math.Log(n - 2) + SF.GammaLn(n - 1) + (n - 1) / 2 * Math.Log(1 - rho * rho) _
            - 0.5 * Math.Log(2 * Math.PI) - SF.GammaLn(n - 0.5)
        Dim density As Func(Of Double, Double) =
            Function(v As Double) As Double
                If Math.Abs(v) >= 1 Then Return 0
                Dim z As Double = (1 + rho * v) / 2
                Dim term As Double = 1, series As Double = 1
                For k As Integer = 0 To 5000
                    term *= (0.5 + k) * (0.5 + k) / ((n - 0.5 + k) * (k + 1)) * z
                    series += term
                    If term < 0.000000000000001 * series Then Exit For
                Next
                Return Math.Exp(logConstant + (n - 4) / 2 * Math.Log(1 - v * v) - (n - 1.5) * Math.Log(1 - rho * v)) * series
            End Function
        ' The density may be sharp near +-1, so the range is cut into panels.
        Dim panels As Integer = 40
        Dim total As Double = 0
        Dim width As Double = (r + 1) / panels
        For i As Integer = 0 To panels - 1
            total += MathNet.Numerics.Integration.GaussLegendreRule.Integrate(density, -1 + i * width, -1 + (i + 1) * width, 16)
        Next
        Return Math.Max(0, Math.Min(1, total))
    End Function

    ''' <summary>P(range of k standard normals &lt; w).</summary>
    Private Function NormalRangeCdf(ByVal w As Double, ByVal k As Double) As Double
        If w <= 0 Then Return 0
        Dim integrand As Func(Of Double, Double) =
            Function(z As Double) As Double
                Dim inside As Double = Dist.Normal.CDF(0, 1, z) - Dist.Normal.CDF(0, 1, z - w)
                If inside <= 0 Then Return 0
                Return Dist.Normal.PDF(0, 1, z) * Math.Pow(inside, k - 1)
            End Function
        Dim total As Double = 0
        For i As Integer = 0 To 15
            total += MathNet.Numerics.Integration.GaussLegendreRule.Integrate(integrand, -8 + i, -7 + i, 16)
        Next
        Return Math.Min(1, k * total)
    End Function

    ''' <summary>
    ''' Distribution function of the studentized range q of k means with df error degrees of freedom:
    ''' the normal range distribution at q s, averaged over s = sqrt(chi-square(df) / df).
    ''' </summary>
    Function RangeProbability(ByVal q As Double, ByVal k As Double, ByVal df As Double) As Double
        If q <= 0 Then Return 0
        If df > 5000 Then Return NormalRangeCdf(q, k)
        Dim logConstant As Double = df / 2 * Math.Log(df) - SF.GammaLn(df / 2) - (df / 2 - 1) * Math.Log(2)
        Dim integrand As Func(Of Double, Double) =
            Function(s As Double) As Double
                If s <= 0 Then Return 0
                Return Math.Exp(logConstant + (df - 1) * Math.Log(s) - df * s * s / 2) * NormalRangeCdf(q * s, k)
            End Function
        Dim spread As Double = 10 / Math.Sqrt(2 * df)
        Dim low As Double = Math.Max(0, 1 - spread)
        Dim high As Double = 1 + spread + If(df < 10, 6, 0)
        Dim panels As Integer = 12
        Dim total As Double = 0
        For i As Integer = 0 To panels - 1
            total += MathNet.Numerics.Integration.GaussLegendreRule.Integrate(integrand, low + i * (high - low) / panels, low + (i + 1) * (high - low) / panels, 16)
        Next
        Return Math.Max(0, Math.Min(1, total))
    End Function

    ''' <summary>Upper-tail probability of the studentized range, P(Q &gt; q).</summary>
    Function RangeUpperTailProbability(ByVal q As Double, ByVal k As Double, ByVal df As Double) As Double
        Return 1 - RangeProbability(q, k, df)
    End Function

    ''' <summary>Quantile of the studentized range at the lower-tail probability p.</summary>
    Function RangeQuantile(ByVal p As Double, ByVal k As Double, ByVal df As Double) As Double
        Return MathNet.Numerics.RootFinding.Brent.FindRootExpand(Function(q As Double) RangeProbability(q, k, df) - p, 0.5, 10, 0.000001, 200, 1.6, 100)
    End Function

    ''' <summary>
    ''' Exact P(D &gt;= d) for the two-sample Kolmogorov-Smirnov statistic D of samples of sizes n1
    ''' and n2, by counting the lattice paths that keep |i / n1 - j / n2| below d.
    ''' </summary>
    Function KolmogorovSmirnovProb(ByVal n1 As Double, ByVal n2 As Double, ByVal d As Double) As Double
        Dim m As Integer = CInt(Math.Min(n1, n2))
        Dim n As Integer = CInt(Math.Max(n1, n2))
        If m < 1 Then Return 1
        Dim q As Double = (0.5 + Math.Floor(d * m * n - 0.0000001)) / (CDbl(m) * n)
        Dim u(n) As Double
        For j As Integer = 0 To n
            u(j) = If(j / CDbl(n) > q, 0, 1)
        Next
        For i As Integer = 1 To m
            Dim w As Double = i / CDbl(i + n)
            u(0) = If(i / CDbl(m) > q, 0, w * u(0))
            For j As Integer = 1 To n
                If Math.Abs(i / CDbl(m) - j / CDbl(n)) > q Then
                    u(j) = 0
                Else
                    u(j) = w * u(j) + u(j - 1)
                End If
            Next
        Next
        Return Math.Max(0, Math.Min(1, 1 - u(n)))
    End Function

#End Region

#Region "Confidence limits for a quantile from order statistics"

    ''' <summary>
    ''' Ranks of the order statistics that bound the q-th quantile of n sorted values with
    ''' confidence at least 1 - alpha, alpha / 2 in each tail of Binomial(n, q). Both ranks are 0
    ''' when n is too small for such limits; actualAlpha is one minus the coverage reached.
    ''' </summary>
    Sub MedianConfidenceLimits(ByVal n As Double, ByVal q As Double, ByVal alpha As Double, ByRef lowerRank As Double, ByRef upperRank As Double, ByRef actualAlpha As Double)
        Dim count As Integer = CInt(n)
        lowerRank = 0
        upperRank = 0
        actualAlpha = 1
        If count < 1 Then Exit Sub
        Dim lower As Integer = 0
        For k As Integer = 1 To count
            If Dist.Binomial.CDF(q, count, k - 1) <= alpha / 2 Then lower = k Else Exit For
        Next
        Dim upper As Integer = 0
        For k As Integer = count To 1 Step -1
            If 1 - Dist.Binomial.CDF(q, count, k - 1) <= alpha / 2 Then upper = k Else Exit For
        Next
        If lower < 1 OrElse upper < 1 OrElse upper <= lower Then Exit Sub
        lowerRank = lower
        upperRank = upper
        actualAlpha = 1 - (Dist.Binomial.CDF(q, count, upper - 1) - Dist.Binomial.CDF(q, count, lower - 1))
    End Sub

    Sub ConfidenceRanks(ByVal n As Double, ByVal q As Double, ByVal alpha As Double, ByRef lowerRank As Double, ByRef upperRank As Double, ByRef actualAlpha As Double)
        MedianConfidenceLimits(n, q, alpha, lowerRank, upperRank, actualAlpha)
    End Sub

    Sub MedianCI(ByVal n As Double, ByVal q As Double, ByVal alpha As Double, ByRef lowerRank As Double, ByRef upperRank As Double, ByRef actualAlpha As Double)
        MedianConfidenceLimits(n, q, alpha, lowerRank, upperRank, actualAlpha)
    End Sub

    Sub ConfIntQuantileSortedData(ByVal n As Double, ByVal q As Double, ByVal alpha As Double, ByRef lowerRank As Double, ByRef upperRank As Double, ByRef actualAlpha As Double)
        MedianConfidenceLimits(n, q, alpha, lowerRank, upperRank, actualAlpha)
    End Sub

    Sub LCLUCL_ORDER_STAT(ByVal n As Double, ByVal q As Double, ByVal alpha As Double, ByRef lowerRank As Double, ByRef upperRank As Double, ByRef actualAlpha As Double)
        MedianConfidenceLimits(n, q, alpha, lowerRank, upperRank, actualAlpha)
    End Sub

    Sub MedianConfidence(ByVal n As Double, ByVal q As Double, ByVal alpha As Double, ByRef lowerRank As Double, ByRef upperRank As Double, ByRef actualAlpha As Double)
        MedianConfidenceLimits(n, q, alpha, lowerRank, upperRank, actualAlpha)
    End Sub

    Sub MedianRanks(ByVal n As Double, ByVal q As Double, ByVal alpha As Double, ByRef lowerRank As Double, ByRef upperRank As Double, ByRef actualAlpha As Double)
        MedianConfidenceLimits(n, q, alpha, lowerRank, upperRank, actualAlpha)
    End Sub

    Sub ComputeRankLimits(ByVal n As Double, ByVal q As Double, ByVal alpha As Double, ByRef lowerRank As Double, ByRef upperRank As Double, ByRef actualAlpha As Double)
        MedianConfidenceLimits(n, q, alpha, lowerRank, upperRank, actualAlpha)
    End Sub

#End Region

#Region "Control chart constants"

    ''' <summary>
    ''' A constant of a subgroup of size n from a table the caller loaded for sizes 2 to the
    ''' table's end (d2 or d3 of the range); sizes past the end take the last entry.
    ''' </summary>
    Function GetD2(ByVal n As Double, ByVal table() As Double) As Double
        Dim index As Integer = CInt(Math.Max(2, Math.Min(n, UBound(table))))
        Return table(index)
    End Function

    ''' <summary>c4(n) = sqrt(2 / (n - 1)) Gamma(n / 2) / Gamma((n - 1) / 2), the bias of the standard deviation.</summary>
    Function GetC4(ByVal n As Double) As Double
        If n < 2 Then n = 2
        Return Math.Sqrt(2 / (n - 1)) * Math.Exp(SF.GammaLn(n / 2) - SF.GammaLn((n - 1) / 2))
    End Function

    ''' <summary>sqrt(1 - c4^2), the standard deviation of s in units of sigma.</summary>
    Function GetF1(ByVal n As Double, ByVal c4 As Double) As Double
        Return Math.Sqrt(Math.Max(0, 1 - c4 * c4))
    End Function

    Function GetD3(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function D2Constant(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function D3Constant(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function D2Factor(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function D3Factor(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function RangeFactor(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function RangeSpreadFactor(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function RangeBiasFactor(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function D3(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function GetD3Factor(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function GetSpreadFactor(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function ComputeRangeFactor(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function RangeDeviation(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function RangeMeanFactor(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function LookupFactor(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function GetD2Constant(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function GetD3Constant(ByVal n As Double, ByVal table() As Double) As Double
        Return GetD2(n, table)
    End Function

    Function C4Constant(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function C4Factor(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function SdFactor(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function SdBiasFactor(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function GetC4Constant(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function GetC4Factor(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function CorrectionFactor(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function ComputeSFactor(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function DefineC4(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function AdjustmentFactor(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function GetScaleFactor(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function StdevFactor(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function UnbiasingConstant(ByVal n As Double) As Double
        Return GetC4(n)
    End Function

    Function F1Factor(ByVal n As Double, ByVal c4 As Double) As Double
        Return GetF1(n, c4)
    End Function

    Function SdSpreadFactor(ByVal n As Double, ByVal c4 As Double) As Double
        Return GetF1(n, c4)
    End Function

    Function F1Constant(ByVal n As Double, ByVal c4 As Double) As Double
        Return GetF1(n, c4)
    End Function

    Function GetF1Factor(ByVal n As Double, ByVal c4 As Double) As Double
        Return GetF1(n, c4)
    End Function

    Function GetC4Spread(ByVal n As Double, ByVal c4 As Double) As Double
        Return GetF1(n, c4)
    End Function

    Function ComputeSSpread(ByVal n As Double, ByVal c4 As Double) As Double
        Return GetF1(n, c4)
    End Function

    Function DefineC5(ByVal n As Double, ByVal c4 As Double) As Double
        Return GetF1(n, c4)
    End Function

    Function StdevErrorFactor(ByVal n As Double, ByVal c4 As Double) As Double
        Return GetF1(n, c4)
    End Function

    Function SigmaDeviation(ByVal n As Double, ByVal c4 As Double) As Double
        Return GetF1(n, c4)
    End Function

#End Region

#Region "Circular"

    ''' <summary>Modified Bessel function of the first kind of integer order.</summary>
    Function BesselI(ByVal order As Integer, ByVal x As Double) As Double
        Return SF.BesselI(order, x)
    End Function

    ''' <summary>An angle in radians brought into [0, 2 pi).</summary>
    Function NormalizeAngle(ByVal angle As Double) As Double
        angle = angle Mod (2 * Math.PI)
        If angle < 0 Then angle += 2 * Math.PI
        Return angle
    End Function

    ''' <summary>
    ''' Maximum likelihood estimate of the von Mises concentration from the mean resultant length
    ''' (the inverse of A1 = I1 / I0 in its usual piecewise form) and the estimate corrected for
    ''' small samples.
    ''' </summary>
    Sub EstimateKappa(ByVal n As Double, ByVal rBar As Double, ByRef kappa As Double, ByRef kappaCorrected As Double)
        If rBar < 0.53 Then
            kappa = 2 * rBar + rBar ^ 3 + 5 * rBar ^ 5 / 6
        ElseIf rBar < 0.85 Then
            kappa = -0.4 + 1.39 * rBar + 0.43 / (1 - rBar)
        Else
            kappa = 1 / (rBar ^ 3 - 4 * rBar * rBar + 3 * rBar)
        End If
        kappaCorrected = kappa
        If n <= 15 AndAlso n > 0 Then
            If kappa < 2 Then
                kappaCorrected = Math.Max(kappa - 2 / (n * kappa), 0)
            Else
                kappaCorrected = (n - 1) ^ 3 * kappa / (n ^ 3 + n)
            End If
        End If
    End Sub

    ''' <summary>Upper-tail probability of Kuiper's modified V from its limiting distribution.</summary>
    Function KuiperProbability(ByVal v As Double) As Double
        If v <= 0.4 Then Return 1
        Dim total As Double = 0
        For j As Integer = 1 To 100
            Dim term As Double = 2 * (4 * j * j * v * v - 1) * Math.Exp(-2 * j * j * v * v)
            total += term
            If Math.Abs(term) < 0.000000000001 Then Exit For
        Next
        Return Math.Max(0, Math.Min(1, total))
    End Function

    ''' <summary>Upper-tail probability of Watson's modified U^2 for uniformity from its limiting distribution.</summary>
    Function WatsonU2Probability(ByVal u2 As Double) As Double
        If u2 <= 0 Then Return 1
        Dim total As Double = 0
        For j As Integer = 1 To 100
            Dim term As Double = 2 * If(j Mod 2 = 1, 1, -1) * Math.Exp(-2 * j * j * Math.PI * Math.PI * u2)
            total += term
            If Math.Abs(term) < 0.000000000001 Then Exit For
        Next
        Return Math.Max(0, Math.Min(1, total))
    End Function

    ''' <summary>
    ''' Von Mises distribution function with mean direction mu and concentration kappa, counted from
    ''' mu - pi, at the angle x (radians, brought within pi of mu); mode is not used.
    ''' </summary>
    Function VonMisesCdf(ByVal mode As Integer, ByVal x As Double, ByVal mu As Double, ByVal kappa As Double) As Double
        Dim theta As Double = NormalizeAngle(x - mu + Math.PI) - Math.PI
        Dim total As Double = (theta + Math.PI) / (2 * Math.PI)
        If kappa <= 0 Then Return total
        If kappa > 1000000.0 Then Return If(theta < 0, 0, If(theta > 0, 1, 0.5))
        ' The series of I_j(kappa) / I_0(kappa) sin(j theta) / j, the sines by their recurrence.
        Dim ratios() As Double = BesselRatios(kappa)
        Dim twoCos As Double = 2 * Math.Cos(theta)
        Dim sinPrevious As Double = 0, sinJ As Double = Math.Sin(theta)
        For j As Integer = 1 To ratios.Length - 1
            total += ratios(j) * sinJ / j / Math.PI
            Dim sinNext As Double = twoCos * sinJ - sinPrevious
            sinPrevious = sinJ
            sinJ = sinNext
        Next
        Return Math.Max(0, Math.Min(1, total))
    End Function

    Private _ratioKappa As Double = -1
    Private _ratios() As Double

    ''' <summary>
    ''' I_j(kappa) / I_0(kappa) from j = 1 while above 1E-12 (index 0 holds 1), by the backward
    ''' recurrence I_j / I_j-1 = 1 / (2 j / kappa + I_j+1 / I_j); kept for the last kappa asked,
    ''' as the simulation of the U^2 test asks it a hundred times a sample.
    ''' </summary>
    Private Function BesselRatios(ByVal kappa As Double) As Double()
        If kappa = _ratioKappa Then Return _ratios
        Dim n As Integer = 40 + CInt(10 * Math.Sqrt(kappa))
        Dim steps(n + 1) As Double
        For j As Integer = n To 1 Step -1
            steps(j) = 1 / (2 * j / kappa + steps(j + 1))
        Next
        Dim ratios As New List(Of Double) From {1}
        Dim product As Double = 1
        For j As Integer = 1 To n
            product *= steps(j)
            If product < 0.000000000001 Then Exit For
            ratios.Add(product)
        Next
        _ratios = ratios.ToArray()
        _ratioKappa = kappa
        Return _ratios
    End Function

    ''' <summary>
    ''' Upper-tail probability of Watson's U^2 for a von Mises fit whose mean direction and
    ''' concentration were estimated. Its null distribution depends on kappa and has no closed form,
    ''' so it is simulated (2000 samples of 100 von Mises angles, fixed seed, so the answer repeats).
    ''' </summary>
    Function WatsonU2VonMisesProbability(ByVal u2 As Double, ByVal kappa As Double) As Double
        Const Samples As Integer = 2000
        Const Size As Integer = 100
        Dim random As New Random(20011)
        Dim angles(Size) As Double
        Dim exceed As Integer = 0
        For s As Integer = 1 To Samples
            Dim sumSin As Double = 0, sumCos As Double = 0
            For i As Integer = 1 To Size
                angles(i) = VonMisesDraw(random, kappa)
                sumSin += Math.Sin(angles(i))
                sumCos += Math.Cos(angles(i))
            Next
            Dim meanDirection As Double = Math.Atan2(sumSin, sumCos)
            Dim rBar As Double = Math.Sqrt(sumSin * sumSin + sumCos * sumCos) / Size
            Dim kappaHat As Double, kappaCorrected As Double
            EstimateKappa(Size, rBar, kappaHat, kappaCorrected)
            For i As Integer = 1 To Size
                angles(i) = NormalizeAngle(angles(i) - meanDirection + Math.PI) - Math.PI
            Next
            Array.Sort(angles, 1, Size)
            Dim sumSq As Double = 0, sumCdf As Double = 0
            For i As Integer = 1 To Size
                Dim value As Double = VonMisesCdf(0, angles(i), 0, kappaHat)
                Dim expected As Double = (2 * i - 1) / (2.0# * Size)
                sumCdf += value
                sumSq += (value - expected) * (value - expected)
            Next
            sumCdf /= Size
            If sumSq - Size * (sumCdf - 0.5) * (sumCdf - 0.5) + 1 / (12.0# * Size) >= u2 Then exceed += 1
        Next
        Return exceed / CDbl(Samples)
    End Function

    ''' <summary>One von Mises angle about 0 (Best and Fisher's rejection method).</summary>
    Private Function VonMisesDraw(ByVal random As Random, ByVal kappa As Double) As Double
        If kappa < 0.000001 Then Return (random.NextDouble() * 2 - 1) * Math.PI
        Dim tau As Double = 1 + Math.Sqrt(1 + 4 * kappa * kappa)
        Dim rho As Double = (tau - Math.Sqrt(2 * tau)) / (2 * kappa)
        Dim r As Double = (1 + rho * rho) / (2 * rho)
        Do
            Dim z As Double = Math.Cos(Math.PI * random.NextDouble())
            Dim f As Double = (1 + r * z) / (r + z)
            Dim c As Double = kappa * (r - f)
            Dim u As Double = random.NextDouble()
            If c * (2 - c) - u > 0 OrElse Math.Log(c / u) + 1 - c >= 0 Then
                Return If(random.NextDouble() > 0.5, Math.Acos(f), -Math.Acos(f))
            End If
        Loop
    End Function

#End Region

End Module
End Namespace
