' Runs two rank-based tests on grouped samples stored in a 2-D array indexed (group, item) from 1,
' with the size of each group in a parallel array. RunRankedVarianceTest ranks absolute deviations
' from each group mean, averages tied ranks, and tests a statistic built from squared ranks
' against a chi-square distribution. RunMannWhitneyTest pools two groups and ranks them in the
' same way. From that ranking it derives Kolmogorov-Smirnov differences, rank sums and U values,
' then hands the record to ComputeMannWhitney. It writes result arrays at indices 1 and 2, which
' CreateMannWhitneyResult allocates.
Imports System.Math

Namespace Reporting
Partial Module HypothesisTests
    ''' <summary>
    ''' result.Faccept ends as 1 after any early exit or with a single group, 3 when FProb is below
    ''' result.Alpha, and 2 otherwise. groupCounts(0) is overwritten with the total count, and the
    ''' caller sees that change through the shared array.
    ''' </summary>
    Public Sub RunRankedVarianceTest(ByRef numGroups As Integer, ByRef data As Double(,), ByRef groupCounts As Integer(), ByRef result As Boundaries.EqualVarianceType)
        Dim KO_renamed, SSb As Double
        Dim n As Integer
        Dim itemGroup() As Integer
        Dim rank1 As Double
        Dim x As Integer
        Dim sumrank As Double
        Dim tot, totPlusOne As Integer
        Dim totalRanked As Double
        Dim m1, r1 As Integer
        Dim tiesum, tieterm As Double
        Dim rank() As Double
        Dim collist() As Integer
        Dim meanSquare As Double
        Dim ri2 As Integer
        Dim sigma() As Double
        Dim sum1, sum4, sum5, rkave, Ep As Double
        Dim counts(,) As Double
        Dim w() As Double
        Dim counts1() As Double
        Dim values() As Double
        Dim k1, k2, k, facont_renamed, i1, i2, v, t As Integer

        ReDim counts1(numGroups)
        result.Faccept = 1
        groupCounts(0) = 0 'ignore category 0
        counts1(0) = 0


        For k1 = 1 To numGroups
            ' One oversized group aborts the whole test before the means are complete, leaving
            ' Faccept at 1.
            If groupCounts(k1) > ReportSettings.MaxGroupSize Then Exit Sub
            ' Empty groups add nothing to the total and keep the zero mean left by ReDim.
            If groupCounts(k1) <= 0 Then Continue For
            groupCounts(0) = groupCounts(0) + groupCounts(k1)
            counts1(k1) = 0
            For k2 = 1 To groupCounts(k1)
                counts1(k1) = counts1(k1) + data(k1, k2)
            Next k2
            counts1(0) = counts1(0) + counts1(k1)
            ' counts1(k1) first holds the group sum, then becomes the group mean, while counts1(0)
            ' collects the grand sum.
            counts1(k1) = counts1(k1) / groupCounts(k1)
        Next k1

        If numGroups < 1 Or groupCounts(0) <= 0 Then Exit Sub
        Ep = groupCounts(0)
        counts1(0) = counts1(0) / groupCounts(0)

        ' x is the largest group size and bounds the second dimension of counts.
        x = groupCounts(1)
        For k1 = 2 To numGroups
            If groupCounts(k1) > x Then x = groupCounts(k1)
        Next k1

        ' Requires more observations than groups, so 3 groups with 3 values in total exit here.
        ' This also keeps the later N-1 divisor at least 1.
        If numGroups >= Ep Then Exit Sub

        ReDim counts(numGroups, x)
        ReDim w(numGroups)
        For k1 = 1 To numGroups
            For k2 = 1 To groupCounts(k1)
                ' Ranking uses the absolute deviation of each value from its own group mean, not
                ' the raw data.
                counts(k1, k2) = Abs(data(k1, k2) - counts1(k1))
                w(k1) = w(k1) + counts(k1, k2)
            Next k2
        Next k1
        MatrixPrinter.SortRowValues(numGroups, groupCounts, counts)

        ' Pools the deviations into 1-based arrays. itemGroup keeps each item's group so ranks can
        ' be summed per group after sorting.
        ReDim values(groupCounts(0))
        ReDim collist(groupCounts(0))
        ReDim itemGroup(groupCounts(0))
        tot = 0
        For facont_renamed = 1 To numGroups
            For k = 1 To groupCounts(facont_renamed)
                tot = tot + 1
                values(tot) = counts(facont_renamed, k)
                collist(tot) = tot
                itemGroup(tot) = facont_renamed
            Next k
        Next facont_renamed
        totalRanked = tot

        ' From here collist is read as the sorted order, with collist(i) the index of the i-th
        ' item.
        ArraySorter.RankIndices(tot, values, collist)

        ReDim rank(tot)
        ' Starting one below the first sorted value makes the first item open a new run instead of
        ' matching.
        rank1 = values(collist(1)) - 1
        sumrank = 0
        r1 = 0
        m1 = 0
        rkave = 0

        ' Each item first gets its sorted position, and each run of equal values is then
        ' overwritten with its mean position. Sorted values 3, 5, 5, 7 get ranks 1, 2.5, 2.5, 4,
        ' because (2+3)/2 = 2.5.
        For i1 = 1 To tot
            ri2 = collist(i1)
            rank(ri2) = i1
            If values(ri2) = rank1 Then
                m1 = m1 + 1
                rkave = rkave + i1
                ' On the final item the run ends on itself, so offsets 0 to m1-1 are used. In the
                ' Else branch the run ended on the previous item, so the offsets are 1 to m1.
                If i1 = tot Then
                    If m1 > 1 Then
                        rkave = rkave / m1
                        For i2 = 0 To m1 - 1
                            rank(collist(i1 - i2)) = rkave
                        Next i2
                        r1 = r1 + 1
                        sumrank = sumrank + m1 * (m1 * m1 - 1.0)
                    End If
                End If
            Else
                If m1 > 1 Then
                    rkave = rkave / m1
                    For i2 = 1 To m1
                        rank(collist(i1 - i2)) = rkave
                    Next i2
                    sumrank = sumrank + m1 * (m1 * m1 - 1.0)
                    r1 = r1 + 1
                End If
                m1 = 1
                rank1 = values(ri2)
                rkave = i1
            End If
        Next i1

        ReDim sigma(numGroups)
        For v = 1 To numGroups
            sigma(v) = 0
        Next v
        totPlusOne = tot + 1
        sum1 = 0
        ' tiesum is the squared rank and tieterm its square. sigma sums squared ranks per group
        ' and sum1 sums the fourth powers.
        For ri2 = 1 To tot
            tiesum = rank(ri2) * rank(ri2)
            sigma(itemGroup(ri2)) = sigma(itemGroup(ri2)) + tiesum
            tieterm = tiesum * tiesum
            sum1 = sum1 + tieterm
        Next ri2
        sum4 = 0
        For t = 1 To numGroups
            sum4 = sum4 + sigma(t)
            If groupCounts(t) > 0 Then sum5 = sum5 + sigma(t) * sigma(t) / groupCounts(t)
        Next t
        ' meanSquare is the mean squared rank, and SSb is the sample variance of the squared ranks
        ' with divisor N-1.
        meanSquare = sum4 / totalRanked
        SSb = (sum1 - totalRanked * meanSquare * meanSquare) / (totalRanked - 1)

        ' When all squared ranks are equal the variance is zero, so the statistic is set to 0
        ' instead of dividing.
        If SSb <> 0 Then
            ' The numerator is the sum over groups of sigma(g)^2 / n_g minus N times meanSquare
            ' squared.
            KO_renamed = (sum5 - totalRanked * meanSquare * meanSquare) / SSb
        Else
            KO_renamed = 0
        End If
        n = numGroups - 1
        If numGroups > 1 Then
            result.FRatio = KO_renamed
            ' Upper-tail probability from chi-square with numGroups-1 degrees of freedom.
            result.FProb = 1 - NormalDistribution.ChiSquareCdf(result.FRatio, numGroups - 1)  '042304

            If result.FProb < result.Alpha Then
                result.Faccept = 3
            Else
                result.Faccept = 2
            End If
        End If
    End Sub

    ''' <summary>
    ''' result.N(1) and N(2) are the sizes of group1 and group2. G1 marks the smaller one, or group1
    ''' when sizes are equal, which is placed first in the pooled array.
    ''' </summary>
    Public Sub RunMannWhitneyTest(ByRef group1 As Integer, ByRef group2 As Integer, ByRef data As Double(,), ByRef groupCounts As Integer(), ByRef result As Boundaries.MannWhitneytype)
        Dim diff12, diff21, absDiff As Double
        Dim r, r1, y As Integer
        Dim rank1, rate As Double
        Dim ne As Integer

        'Do a Mann-Whitney test
        ne = groupCounts(group1) + groupCounts(group2)
        rate = ne

        ' Leaves result untouched if either group is empty or the pooled size exceeds the limit.
        If ne > ReportSettings.MaxGroupSize Or groupCounts(group1) = 0 Or groupCounts(group2) = 0 Then Exit Sub
        If groupCounts(group1) <= groupCounts(group2) Then
            result.G1 = 1
            result.G2 = 2
        Else
            result.G1 = 2
            result.G2 = 1
        End If
        result.N(1) = groupCounts(group1)
        result.N(2) = groupCounts(group2)
        Dim m1 As Double
        Dim rord() As Double
        Dim rorder2() As Integer
        Dim sumr, rankx As Double
        Dim ity As Integer
        Dim rkave, kmax As Double
        Dim z() As Double
        ReDim z(ne)
        ReDim rorder2(ne)
        For r = 1 To result.N(result.G1)
            If result.G1 = 1 Then
                z(r) = data(group1, r)
            Else
                z(r) = data(group2, r)
            End If
        Next r

        y = result.N(result.G1)
        ' The other group follows: group2 offset by Diff0, or group1 offset by -Diff0.
        For r = 1 To result.N(result.G2)
            y = y + 1
            If result.G1 = 2 Then
                z(y) = MathHelper.AddOffset(data(group1, r), -result.Diff0)
            Else
                z(y) = MathHelper.AddOffset(data(group2, r), result.Diff0)
            End If
        Next r

        ArraySorter.RankIndices(ne, z, rorder2)

        'back out the original ranks
        ReDim rord(ne)
        rank1 = z(rorder2(1)) - 1
        result.Multiplicity = 0
        result.NumTieSets = 0
        sumr = 0
        rankx = 0
        result.ksmaxdiff12 = 0
        result.ksmaxdiff21 = 0
        result.KSMaxdiffAbs = 0
        ' Walking in sorted order, sumr and rankx are the empirical distribution functions of the
        ' first and second blocks, each rising by 1/n per item.
        For r = 1 To ne
            ity = rorder2(r)
            rord(ity) = r
            If ity > result.N(result.G1) Then
                rankx = rankx + 1 / result.N(result.G2)
            Else
                sumr = sumr + 1 / result.N(result.G1)
            End If
            ' r1 wraps to 1 so the look-ahead stays in range on the last item, where r = ne forces
            ' the check anyway.
            r1 = r + 1
            If r1 > ne Then r1 = 1
            ' Differences are compared only where the next value changes, so a tie shared by both
            ' groups moves both functions first.
            If z(ity) <> z(rorder2(r1)) Or r = ne Then
                diff12 = sumr - rankx
                diff21 = rankx - sumr
                absDiff = Abs(diff12)
                If diff12 > result.ksmaxdiff12 Then result.ksmaxdiff12 = diff12
                If diff21 > result.ksmaxdiff21 Then result.ksmaxdiff21 = diff21
                If absDiff > result.KSMaxdiffAbs Then result.KSMaxdiffAbs = absDiff
            End If

            ' Ties are averaged as in RunRankedVarianceTest, and Multiplicity accumulates m^3 - m
            ' over the tie sets.
            If z(ity) = rank1 Then
                m1 = m1 + 1
                rkave = rkave + r
                If r = ne Then
                    If m1 > 1 Then
                        rkave = rkave / m1
                        For y = 0 To m1 - 1
                            rord(rorder2(r - y)) = rkave
                        Next y
                        result.NumTieSets = result.NumTieSets + 1
                        result.Multiplicity = result.Multiplicity + m1 * (m1 * m1 - 1)
                    End If
                End If
            Else
                If m1 > 1 Then
                    rkave = rkave / m1
                    For y = 1 To m1
                        rord(rorder2(r - y)) = rkave
                    Next y
                    result.Multiplicity = result.Multiplicity + m1 * (m1 * m1 - 1)
                    result.NumTieSets = result.NumTieSets + 1
                End If
                m1 = 1
                rank1 = z(ity)
                rkave = r
            End If
        Next r

        ' When group2 was placed first, sumr belonged to group2. Swapping makes ksmaxdiff12 always
        ' mean group1 minus group2.
        If result.G1 = 2 Then
            kmax = result.ksmaxdiff12
            result.ksmaxdiff12 = result.ksmaxdiff21
            result.ksmaxdiff21 = kmax
        End If

        If result.N(result.G1) > 20 And result.N(result.G2) > 20 Then
            'Zar Eq 8.4 and 8.5
            result.KSProb95 = 1.36 * Sqrt(result.N(result.G1) + result.N(result.G2)) / Sqrt(result.N(result.G1) * result.N(result.G2))
        Else
            'Zar Eq 8.6 albeit EXCEL code used
            result.KSProb95 = 0.5755946 + 0.98961563 * Sqrt(result.N(result.G1) + result.N(result.G2))
            result.KSProb95 = result.KSProb95 / (1 + 0.78939096 * Sqrt(result.N(result.G1) * result.N(result.G2)))
        End If
        result.ksprobExact = NormalDistribution.KolmogorovSmirnovProb(result.N(result.G1), result.N(result.G2), result.KSMaxdiffAbs)
        ' Each one-sided probability is half of what the routine returns for the signed maximum.
        result.ksprobExactLessThan = NormalDistribution.KolmogorovSmirnovProb(result.N(result.G1), result.N(result.G2), result.ksmaxdiff12) / 2
        result.ksprobExactGreaterThan = NormalDistribution.KolmogorovSmirnovProb(result.N(result.G1), result.N(result.G2), result.ksmaxdiff21) / 2

        result.SumRanks(result.G1) = 0
        ' The first N(G1) positions belong to the smaller group, so these are its ranks.
        For r = 1 To result.N(result.G1)
            result.SumRanks(result.G1) = result.SumRanks(result.G1) + rord(r)
        Next r
        ' Tie-averaged ranks still total N(N+1)/2, so the second sum follows, e.g. 15 for ne = 5.
        ' rate is Double, so the product is formed in floating point.
        result.SumRanks(result.G2) = rate * (rate + 1) / 2 - result.SumRanks(result.G1)

        ' U is the rank sum minus n(n+1)/2, e.g. n = 3 with ranks 1, 2, 4 gives 7 - 6 = 1.
        result.U(result.G1) = result.SumRanks(result.G1) - result.N(result.G1) / 2 * (result.N(result.G1) + 1)
        result.U(result.G2) = result.SumRanks(result.G2) - result.N(result.G2) / 2 * (result.N(result.G2) + 1)

        ComputeMannWhitney(result)
    End Sub

    ''' <summary>
    ''' Replaces result with a fresh record whose arrays run from 0 to 2, so the indices 1 and 2
    ''' used through G1 and G2 are valid.
    ''' </summary>
    Public Sub CreateMannWhitneyResult(ByRef result As Boundaries.MannWhitneytype)
        Dim Mw As Boundaries.MannWhitneytype
        ReDim Mw.N(2), Mw.VarName(2), Mw.U(2), Mw.Wnmean(2), Mw.SumRanks(2)
        result = Mw
    End Sub

End Module
End Namespace
