Namespace Reporting
Partial Module RoseStatistics
    ''' <summary>
    ''' Ties are found by exact equality of the sorted radian values, so angles that differ only by
    ''' rounding get separate ranks. The arrays are used from index 1; index 0 is never read.
    ''' </summary>
    Public Sub ComputeUniformityStatistic(ByRef numGroups As Integer, ByRef groupOrder() As Integer, ByRef groupCounts() As Integer, ByRef angles(,) As Double, ByRef uStat As Double, ByRef uProb As Double)
        ' This subroutine computes a uniform scores statistic for the
        ' angles of the selected groups.  The pooled angles are ranked,
        ' tied ranks are averaged, and the ranks are spread evenly around
        ' the circle.
        '
        ' Input variables:
        '   numGroups   = Number of groups to compare
        '   groupOrder  = Array of group indicators in group order
        '   groupCounts = Array containing the group counts
        '   angles      = Matrix containing the radian values of each group
        '
        ' Output variables:
        '   uStat = Uniform scores statistic
        '   uProb = P-Value for the uniform scores test

        Dim Bins1() As Double
        Dim BinOrder() As Integer
        Dim BinOrder2() As Integer
        Dim SinSums() As Double
        Dim m1, m2 As Integer
        Dim Xi, Ri As Double
        Dim NTot, NTies, n1, C As Integer
        Dim LastVal, TieVal As Double
        Dim Bins2() As Double
        Dim k, L As Integer

        ' Set the results to missing values.

        uStat = -1.7E+308
        ' The -1.7E+308 sentinel is what the caller sees after any early exit below.
        uProb = -1.7E+308

        ' Check to make sure that at least two groups are present.

        If numGroups < 2 Then Exit Sub

        ' Compute the total count.

        NTot = 0
        For m2 = 1 To numGroups
            C = groupOrder(m2)
            NTot = NTot + groupCounts(C)
        Next m2

        ' Pool the angles of all groups.

        If NTot <= 1 Then Exit Sub
        ' Every pooled array is sized to the total count and filled from index 1.
        ReDim Bins2(NTot)
        ReDim BinOrder(NTot)
        ReDim BinOrder2(NTot)
        k = 0
        For m2 = 1 To numGroups
            C = groupOrder(m2)
            n1 = groupCounts(C)
            For m1 = 1 To n1
                k = k + 1
                Bins2(k) = angles(C, m1)
                BinOrder(k) = k
                ' BinOrder2 stores the position in groupOrder, not the group number, so the
                ' per-group sums below are indexed 1..numGroups.
                BinOrder2(k) = m2
            Next m1
        Next m2
        ArraySorter.RankIndices(NTot, Bins2, BinOrder)
        ReDim Bins1(NTot)

        ' Assign the ranks, averaging the ranks of tied values.

        LastVal = Bins2(BinOrder(1)) - 1
        NTies = 0
        TieVal = 0
        For k = 1 To NTot
            Bins1(BinOrder(k)) = k
            If Bins2(BinOrder(k)) = LastVal Then

                ' Keep track of the number of ties currently present.

                NTies = NTies + 1
                TieVal = TieVal + k
                ' The last element must close its own tie run because the loop ends here. L starts
                ' at 0 so that element k is included.
                If k = NTot Then
                    If NTies > 1 Then
                        TieVal = TieVal / NTies
                        For L = 0 To NTies - 1
                            Bins1(BinOrder(k - L)) = TieVal
                        Next L
                    End If
                End If
            Else
                If NTies > 1 Then
                    TieVal = TieVal / NTies
                    ' Here the run ended at k - 1, so L starts at 1. For example, sorted values 1,
                    ' 2, 2, 3 get ranks 1, 2.5, 2.5, 4.
                    For L = 1 To NTies
                        Bins1(BinOrder(k - L)) = TieVal
                    Next L
                End If
                NTies = 1
                LastVal = Bins2(BinOrder(k))
                TieVal = k
            End If
        Next k

        ' Convert the ranks to uniform scores.

        Ri = 6.28318530717958 / NTot

        ' Compute the cosine and sine sums of each group.

        ReDim Bins2(numGroups)
        ' Bins2 is reused from here on to hold each group's cosine sum.
        ReDim SinSums(numGroups)
        ' Each rank r becomes the score 2*pi*r/NTot. For example, with NTot = 4, rank 2.5 maps to
        ' 3.93 radians.
        For k = 1 To NTot
            Bins1(k) = Bins1(k) * Ri
            C = BinOrder2(k)
            Bins2(C) = Bins2(C) + Math.Cos(Bins1(k))
            SinSums(C) = SinSums(C) + Math.Sin(Bins1(k))
        Next k
        uStat = 0
        For C = 1 To numGroups
            ' The sum is divided by the count of the group at that position, which matches the
            ' position index stored in BinOrder2.
            uStat = uStat + (Bins2(C) * Bins2(C) + SinSums(C) * SinSums(C)) / groupCounts(groupOrder(C))
        Next C

        ' Compute the statistic and its probability value.

        Xi = 2 * numGroups - 2
        ' Doubling gives 2 * sum(C_i^2 + S_i^2) / n_i. Xi = 2(g - 1) is passed with it; for a pair
        ' of groups that is 2.
        uStat = uStat + uStat
        uProb = 1 - NormalDistribution.ChiSquareCdf(uStat, Xi)
    End Sub
End Module
End Namespace
