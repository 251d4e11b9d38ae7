Namespace Reporting
Partial Module HypothesisTests

Public Sub ComputeMannWhitney(ByRef d As Boundaries.MannWhitneytype)

        If d.N(d.G1) < 1 Or d.N(d.G2) < 1 Then Return

        'Calculate the Exact Probability if N1 and N2 <=20
        If d.N(d.G1) <= 20 And d.N(d.G2) <= 20 Then
            Dim i1, i2, n1, cDev, Ur, Us As Integer
            Dim Zero, mCof As Double
            i1 = d.N(d.G1)
            i2 = d.N(d.G2)

            ' i1*(i1+1) is always even, so this minimum rank sum stays exact in an Integer. For
            ' i1=3 it is 6.
            n1 = i1 * (i1 + 1) / 2
            ' Outside 0..i1*i2 the rank sum cannot be valid, so fixed extreme probabilities are
            ' stored instead.
            Ur = d.SumRanks(d.G1) - n1 'this is the desired value
            If Ur < 0 Then
                d.ExactProb.Lower = 0
                d.ExactProb.Upper = 1
                d.ExactProb.Both = 0
            ElseIf Ur > (i1 * i2) Then
                d.ExactProb.Lower = 1
                d.ExactProb.Upper = 0
                d.ExactProb.Both = 1
            Else 'These are true Exact Probabilities
                'use an auxiliary routine to get the number of samples
                'in the calculation space that we are interested in.
                Zero = 1 * (0 - i1 * i2) / 2
                ' Int rounds toward minus infinity, so an odd product rounds the midpoint up. For
                ' 3*5 = 15, Zero is -7.5 and cDev is 8.
                cDev = Math.Abs(Int(Zero))

                If Ur > cDev Then
                    Us = i1 * i2 - Ur
                Else
                    Us = Ur
                End If
                'These are the two probabilites
                mCof = MannWhitneyExactProbability(i1, i2, Us + n1)
                ' At or below the midpoint, the exact routine gives the lower tail directly. Above
                ' it, the complement is the lower tail.
                If Ur <= cDev Then
                    d.ExactProb.Lower = mCof
                    d.ExactProb.Both = 2 * d.ExactProb.Lower
                Else
                    d.ExactProb.Lower = 1 - mCof
                    d.ExactProb.Both = 2 - 2 * d.ExactProb.Lower
                End If

                'Probabilities are due to discreteness and can actually exceed
                'one.  They violate the laws of statistics.
                If d.ExactProb.Both > 1 Then d.ExactProb.Both = 1

                ' When G1 is 2, the tails are reversed relative to G1's rank sum.
                If d.G1 = 2 Then
                    d.ExactProb.Lower = 1 - d.ExactProb.Lower
                End If

                'The upper test needs to be updated
                d.ExactProb.Upper = 1 - d.ExactProb.Lower
            End If
        Else 'if N1, N2 > 20
            ' This large negative value marks the exact probabilities as not computed when either
            ' group exceeds 20.
            d.ExactProb.Upper = Missing
            d.ExactProb.Lower = Missing
            d.ExactProb.Both = Missing
        End If 'if N1,N2 <= 20

        'calculate the mean, standard deviation, z and prob(z)
        Dim xN As Double
        xN = d.N(d.G1) + d.N(d.G2)
        d.Wnmean(d.G1) = d.N(d.G1) * (xN + 1) / 2
        d.Wnmean(d.G2) = d.N(d.G2) * (xN + 1) / 2
        ' N1*N2*(xN+1)/12 is the rank-sum variance without ties. For N1=3, N2=5: 13.5*5/6 = 11.25.
        d.wnsigma = d.Wnmean(d.G1) * d.N(d.G2) / 6
        ' Ties shrink the variance by N1*N2*Multiplicity/(12*xN*(xN-1)). Abs keeps Sqrt from
        ' receiving a negative value.
        d.wnsigma = Math.Abs(d.wnsigma - d.N(d.G1) * d.N(d.G2) * d.Multiplicity / 12 / xN / (xN - 1))
        d.wnsigma = Math.Sqrt(d.wnsigma)

        'if the sd is not zero compute the probabilities
        If d.wnsigma > 0 Then
            d.Z = (d.SumRanks(d.G1) - d.Wnmean(d.G1)) / d.wnsigma
            d.ZProb.Lower = NormalDistribution.NormalCdf(d.Z)
            If d.G1 = 2 Then d.ZProb.Lower = 1 - d.ZProb.Lower
            d.ZProb.Upper = 1 - d.ZProb.Lower

            If d.ZProb.Lower < d.ZProb.Upper Then d.ZProb.Both = 2 * d.ZProb.Lower Else d.ZProb.Both = 2 * d.ZProb.Upper

            'repeat of the above for the continuity correction
            If d.G1 = 1 Then
                d.zcc.Lower = (d.SumRanks(d.G1) - d.Wnmean(d.G1) + 0.5) / d.wnsigma
                d.zcc.Upper = (d.SumRanks(d.G1) - d.Wnmean(d.G1) - 0.5) / d.wnsigma
            Else
                d.zcc.Lower = (d.SumRanks(d.G1) - d.Wnmean(d.G1) - 0.5) / d.wnsigma
                d.zcc.Upper = (d.SumRanks(d.G1) - d.Wnmean(d.G1) + 0.5) / d.wnsigma
            End If
            ' The two-sided value always uses the lower tail of the corrected deviation. Below a
            ' deviation of 0.5 it exceeds one, so it is capped.
            d.zcc.Both = (-Math.Abs(d.SumRanks(d.G1) - d.Wnmean(d.G1)) + 0.5) / d.wnsigma
            d.zProbcc.Lower = NormalDistribution.NormalCdf(d.zcc.Lower)

            If d.G1 = 2 Then d.zProbcc.Lower = 1 - d.zProbcc.Lower
            d.zProbcc.Upper = 1 - NormalDistribution.NormalCdf(d.zcc.Upper)

            If d.G1 = 2 Then d.zProbcc.Upper = 1 - d.zProbcc.Upper


            d.zProbcc.Both = 2 * NormalDistribution.NormalCdf(d.zcc.Both)


            If d.zProbcc.Both > 1 Then d.zProbcc.Both = 1
            ' The sign is dropped after the probability is taken, so only the magnitude is stored.
            d.zcc.Both = Math.Abs(d.zcc.Both)

        End If

    End Sub

    Public Sub ResetMeanStats(ByRef d As Boundaries.MeanType)
        ' ByRef makes the caller's variable take the fresh default record.
        d = New Boundaries.MeanType
    End Sub

    Public Sub ComputeRankMoments(ByRef d As Double, ByRef e As Double(), ByRef g As Double, _
                                  ByRef i As Integer, ByRef j As Double(), ByRef m As Double(), _
                                  ByRef n As FENBEFEN.PanelFrm)

        Dim value, tsum, mt As Double
        Dim k, m1, m3 As Integer
        ' ReDim clears both arrays, so sums start at zero on every call. Elements 0 and 1 always
        ' stay zero.
        ReDim j(i)
        ReDim m(i)

        ' When d is below 1, j and m come back as all-zero arrays.
        If d >= 1 Then
            For m1 = 1 To d
                ' Every 10000 items, the UI is pumped and a progress note is appended.
                If m1 Mod 10000 = 0 Then
                    ProgressReporter.DoEvents()
                End If
                If m1 Mod 10000 = 0 Then NoteWriter.AppendText(n.RichTextBox_Notes, StringTable.GetString(570922) & CStr(m1))

                value = MathHelper.AddValues(e(m1), -g)
                mt = value
                ' mt starts at the first power, so each pass raises it one more power, from 2 up
                ' to i.
                For k = 2 To i
                    mt *= value
                    tsum = mt
                    j(k) += tsum
                Next

            Next
            ProgressReporter.DoEvents()

            'loop to calculate means from sum of X^K/M
            For m3 = 2 To i
                m(m3) = j(m3) / d
            Next

        End If

    End Sub

    Public Sub ResetOneSampleTTest(ByRef d As Boundaries.Ttest1Type)
        d = New Boundaries.Ttest1Type
    End Sub
    Public Sub ResetHypothesisResult(ByRef d As Boundaries.MeanOptionsType)
        d = New Boundaries.MeanOptionsType
    End Sub
    Public Sub ResetTwoSampleTTest(ByRef d As Boundaries.Ttest2Type)
        d = New Boundaries.Ttest2Type
    End Sub
    Public Sub ResetTwoMeansResult(ByRef d As Boundaries.Ttest2TwoMeansType)
        d = New Boundaries.Ttest2TwoMeansType
    End Sub

    Public Sub ComputeTTest2(ByRef d As Boundaries.MeanType, ByRef e As Boundaries.MeanType, ByRef g As Boundaries.Ttest2Type)

        ' A result of 1 stays when the method returns early. 2 means the F test is not significant
        ' at Equal.Alpha, and 3 means it is.
        g.Faccept = 1

        If d.N < 1 Or e.N < 1 Then Return 'quit if error

        'calculate the means and std deviations
        ComputeMeanLimits(d)
        ComputeMeanLimits(e)

        'calculate the difference and the t statistic
        g.Equal.Diff = d.Mean - e.Mean
        g.Unequal.Diff = g.Equal.Diff
        g.Equal.df = d.N + e.N - 2
        ' This is reached only when both samples have N=1.
        If g.Equal.df < 1 Then Return 'quit if error, m1+m2 <=2

        Dim variance As Double
        ' Pooled variance is the combined SumSquares over N1+N2-2. For N1=4 and N2=6 the divisor
        ' is 8.
        variance = Math.Abs((d.SumSquares + e.SumSquares) / g.Equal.df)
        g.Equal.StdDev = Math.Sqrt(variance)
        variance *= 1 / d.N + 1 / e.N


        g.Equal.SE = Math.Sqrt(variance)
        If g.Equal.SE > 0 Then


            g.Equal.TValue = (g.Equal.Diff - g.Equal.HypoValue) / g.Equal.SE

            'calculate probabilities
            g.Equal.TprobBoth = NormalDistribution.cdfT(-Math.Abs(g.Equal.TValue), g.Equal.df) * 2
            g.Equal.TprobLower = NormalDistribution.cdfT(g.Equal.TValue, g.Equal.df)
            g.Equal.TprobUpper = 1 - g.Equal.TprobLower

            'calculate Critical T value (INVt!!)
            g.Equal.TAlpha = Math.Abs(NormalDistribution.invcdfT(g.Equal.Alpha / 2, g.Equal.df))
            g.Equal.UCL = g.Equal.Diff + g.Equal.TAlpha * g.Equal.SE
            g.Equal.LCL = g.Equal.Diff - g.Equal.TAlpha * g.Equal.SE

            'Equal variance hypothesis t form
            g.Equal.Power05.Both = NormalDistribution.TTestPower(0, g.Equal.TValue, g.Equal.df, 0.05)
            g.Equal.Power05.Lower = NormalDistribution.TTestPower(1, g.Equal.TValue, g.Equal.df, 0.05)
            g.Equal.Power05.Upper = NormalDistribution.TTestPower(2, g.Equal.TValue, g.Equal.df, 0.05)

            g.Equal.Power01.Both = NormalDistribution.TTestPower(0, g.Equal.TValue, g.Equal.df, 0.01)
            g.Equal.Power01.Lower = NormalDistribution.TTestPower(1, g.Equal.TValue, g.Equal.df, 0.01)
            g.Equal.Power01.Upper = NormalDistribution.TTestPower(2, g.Equal.TValue, g.Equal.df, 0.01)
        End If 'of calc if SEq > 0

        'use the complex formula for the unequal variances
        If d.N > 1 And e.N > 1 Then
            Dim var1, var2, varSum, v1 As Double
            ' SumSquares/(N*(N-1)) is each sample's variance divided by its N.
            var1 = d.SumSquares / (d.N * (d.N - 1))
            var2 = e.SumSquares / (e.N * (e.N - 1))
            varSum = var1 + var2
            g.Unequal.StdDev = Math.Sqrt(Math.Abs(d.SumSquares / (d.N - 1) + e.SumSquares / (e.N - 1)))
            g.Unequal.SE = Math.Sqrt(varSum)
            ' Take the sum now, before var1 and var2 are overwritten by their squared terms below.
            v1 = var1 + var2
            var1 = var1 * var1 / (d.N - 1)
            var2 = var2 * var2 / (e.N - 1)
            If (var1 + var2 > 0) And (g.Unequal.SE > 0) Then
                ' This is the Welch-Satterthwaite df, usually not a whole number. For var1=var2=1
                ' with N1=N2=5: 4/(0.25+0.25) = 8.
                g.Unequal.df = v1 * v1 / (var1 + var2)
                g.Unequal.TValue = (g.Unequal.Diff - g.Unequal.HypoValue) / g.Unequal.SE
                g.Unequal.TprobBoth = NormalDistribution.cdfT(-Math.Abs(g.Unequal.TValue), g.Unequal.df) * 2
                g.Unequal.TprobLower = NormalDistribution.cdfT(g.Unequal.TValue, g.Unequal.df)
                g.Unequal.TprobUpper = 1 - g.Unequal.TprobLower

                'invt now
                g.Unequal.TAlpha = Math.Abs(NormalDistribution.invcdfT(g.Unequal.Alpha / 2, g.Unequal.df))
                g.Unequal.UCL = g.Unequal.Diff + g.Unequal.TAlpha * g.Unequal.SE
                g.Unequal.LCL = g.Unequal.Diff - g.Unequal.TAlpha * g.Unequal.SE

                g.Unequal.Power05.Both = NormalDistribution.TTestPower(0, g.Unequal.TValue, g.Unequal.df, 0.05)
                g.Unequal.Power05.Lower = NormalDistribution.TTestPower(1, g.Unequal.TValue, g.Unequal.df, 0.05)
                g.Unequal.Power05.Upper = NormalDistribution.TTestPower(2, g.Unequal.TValue, g.Unequal.df, 0.05)

                g.Unequal.Power01.Both = NormalDistribution.TTestPower(0, g.Unequal.TValue, g.Unequal.df, 0.01)
                g.Unequal.Power01.Lower = NormalDistribution.TTestPower(1, g.Unequal.TValue, g.Unequal.df, 0.01)
                g.Unequal.Power01.Upper = NormalDistribution.TTestPower(2, g.Unequal.TValue, g.Unequal.df, 0.01)

            End If 'of calc if denominator positive and DF1 >1

        End If 'of calc sd if N's >1


        'determine what sample standard deviation is smaller and load for
        'F-ratio and degrees of freedom
        If d.N > 1 And e.N > 1 Then

            Dim DF1, DF2 As Double
            If d.StdDev > 0 And e.StdDev > 0 Then
                If d.StdDev < e.StdDev Then
                    g.FRatio = e.StdDev / d.StdDev
                    DF1 = e.N - 1
                    DF2 = d.N - 1
                Else
                    g.FRatio = d.StdDev / e.StdDev
                    DF1 = d.N - 1
                    DF2 = e.N - 1
                End If
            Else
                If d.StdDev = 0 And e.StdDev > 0 Then
                    g.FRatio = 0
                Else
                    g.FRatio = 99999
                End If
            End If

            ' Squaring the standard deviation ratio gives the variance ratio, with the larger
            ' variance on top so it is at least 1.
            g.FRatio *= g.FRatio
            ' The two-sided probability doubles the upper tail and is capped at one.
            g.FProb = 2 - 2 * NormalDistribution.cdfF(g.FRatio, DF1, DF2)
            If g.FProb > 1 Then g.FProb = 1

            If g.FProb < g.Equal.Alpha Then
                g.Faccept = 3
            Else
                g.Faccept = 2
            End If
        End If 'of calc if N's > 1

    End Sub

''' <summary>
''' Exact probability, without ties, that the U of the first of two groups of n1 and n2 values
''' (its rank sum less n1(n1 + 1)/2) is at most the one observed.
''' </summary>
Private Function MannWhitneyExactProbability(ByVal n1 As Integer, ByVal n2 As Integer, ByVal rankSum As Double) As Double
        Dim u As Integer = CInt(Math.Floor(rankSum - n1 * (n1 + 1) / 2.0#))
        ' counts(i, j, k): orderings of i and j values with U = k. The largest value either comes
        ' from the first group, adding j to U, or from the second group, adding nothing.
        Dim counts(n1, n2, n1 * n2) As Double
        Dim i, j, k As Integer
        For i = 0 To n1
            For j = 0 To n2
                If i = 0 Or j = 0 Then
                    counts(i, j, 0) = 1
                Else
                    For k = 0 To i * j
                        counts(i, j, k) = counts(i, j - 1, k) + If(k >= j, counts(i - 1, j, k - j), 0)
                    Next k
                End If
            Next j
        Next i
        Dim below, total As Double
        For k = 0 To n1 * n2
            total = total + counts(n1, n2, k)
            If k <= u Then below = below + counts(n1, n2, k)
        Next k
        Return below / total
End Function

End Module
End Namespace
