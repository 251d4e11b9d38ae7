Namespace Reporting
Partial Module RoseStatistics
    ''' <summary>
    ''' Results go into slot testIndex of the rose arrays. Any early exit or failed condition leaves
    ''' the -1.7E+308 sentinel there.
    ''' </summary>
    Public Sub ComputeSubsetTests(ByRef testIndex As Integer, ByRef numGroups As Integer, ByRef groupOrder() As Integer, _
            ByRef groups() As PoissonModels.GroupStatistics, ByRef rose As PoissonModels.RoseType)
        ' This subroutine computes the F test of equal mean directions and
        ' a test of equal concentrations for the selected groups.  For more
        ' information, consult the book Statistical Analysis of Circular
        ' Data by N.I. Fisher (1993), Cambridge University Press.
        '
        ' Input variables:
        '   testIndex  = Position of the test in the result arrays
        '   numGroups  = Number of groups
        '   groupOrder = Array containing the group numbers
        '   groups()   = Array containing the group statistics
        '
        ' Output variables:
        '   rose.FTest()     = F statistic for equal mean directions
        '   rose.FTestProb() = Probability values of the F test
        '   rose.KappaTest() = Statistic for equal concentrations
        '   rose.KappaProb() = Probability values of the concentration test

        Dim totalCount, grp, k, badGroup, polyOrder As Integer
        Dim cosTotal, sinTotal, vecLen, meanLen, countD As Double
        Dim kappa, kappaAdj As Double
        Dim sumR, sumLog, sumInv, sumW, sumWX, sumWXX As Double
        Dim root, weight, score, polyArg As Double
        Dim fNum, fDen, dfNum, dfDen As Double
        Dim resid, ratio, corr As Double

        ' Set the initial values to missing.

        rose.FTest(testIndex) = -1.7E+308
        rose.FTestProb(testIndex) = -1.7E+308
        rose.KappaTest(testIndex) = -1.7E+308
        rose.KappaProb(testIndex) = -1.7E+308

        ' Check to make sure that there are at least two groups
        ' from which to compute the necessary statistics.

        If numGroups < 2 Then Exit Sub

        ' Compute the cosine and sine sums for the groups.

        totalCount = 0
        cosTotal = 0
        sinTotal = 0
        For k = 1 To numGroups
            grp = groupOrder(k)
            With groups(grp)
                totalCount = CInt(totalCount + .Count)
                cosTotal = cosTotal + .CosSum
                sinTotal = sinTotal + .SinSum
            End With
        Next k

        If totalCount <= 1 Then Exit Sub

        ' Compute the vector length and kappa.

        vecLen = Math.Sqrt(cosTotal * cosTotal + sinTotal * sinTotal) * rose.Factor
        meanLen = vecLen / totalCount
        countD = totalCount
        ' The pooled mean length chooses which concentration test is used below, with cut points
        ' at 0.45 and 0.7.
        NormalDistribution.EstimateKappa(countD, meanLen, kappa, kappaAdj)

        ' Accumulate the sums needed by both tests.

        sumR = 0
        sumLog = 0
        sumInv = 0
        sumWXX = 0
        sumW = 0
        sumWX = 0
        badGroup = 0
        root = Math.Sqrt(0.375)
        For k = 1 To numGroups
            grp = groupOrder(k)
            With groups(grp)
                If .Count > 0 Then
                    sumR = sumR + .ResultantLength
                    ' A group with fewer than 5 observations sets badGroup (here 2), which
                    ' suppresses the concentration test. Only zero versus nonzero matters.
                    If .Count >= 5 Then
                        If meanLen < 0.45 Then
                            ' For example, n = 10 gives a weight of (10 - 4) * 4 / 3 = 8.
                            weight = (.Count - 4) * 4 / 3
                            ' The score is arcsin(sqrt(3/8) * 2 * RBar). For example, RBar = 0.3
                            ' gives arcsin(0.367).
                            score = root * (.RBar + .RBar)
                            score = MathHelper.ArcSin(score)
                            sumW = sumW + weight
                            sumWX = sumWX + weight * score
                            sumWXX = sumWXX + weight * score * score
                        ElseIf meanLen <= 0.7 Then
                            weight = (.Count - 3) / 0.797449
                            polyOrder = 4
                            ' The polynomial is evaluated at the standardized value (RBar - 1.089)
                            ' / 0.258.
                            polyArg = (.RBar - 1.089) / 0.258
                            score = MathHelper.ArcSinh(polyOrder, polyArg)
                            sumW = sumW + weight
                            sumWX = sumWX + weight * score
                            sumWXX = sumWXX + weight * score * score
                        Else
                            ' Above 0.7 the weighted sums stay zero. This branch fills sumLog and
                            ' sumInv, and needs n_i > R_i.
                            score = .Count - 1
                            weight = (.Count - .ResultantLength) / score
                            If weight > 0 Then
                                sumInv = sumInv + (1 / score)
                                sumLog = sumLog + score * Math.Log(Math.Abs(weight))
                            Else
                                badGroup = 1
                            End If
                        End If
                    Else
                        badGroup = 2
                    End If
                Else
                    badGroup = 3
                End If
            End With
        Next k

        ' Compute the F test if it is appropriate.

        If totalCount >= numGroups + 1 And numGroups > 1 And kappa <> 0 Then
            ' The F test is only reached when totalCount >= numGroups + 1 and kappa <> 0. The
            ' kappa check protects the 0.375 / kappa term below.
            fNum = (sumR - vecLen) / (numGroups - 1)
            fDen = (totalCount - sumR) / (totalCount - numGroups)
            If fDen > 0 Then
                fNum = fNum / fDen
                ' The ratio is multiplied by (1 + 3 / (8 kappa)).
                rose.FTest(testIndex) = fNum * (1 + 0.375 / kappa)
                dfNum = numGroups - 1
                dfDen = totalCount - numGroups
                rose.FTestProb(testIndex) = 1 - NormalDistribution.FCdf(rose.FTest(testIndex), dfNum, dfDen)
            End If
        End If

        ' Compute the concentration test only when every group
        ' has enough data.

        If badGroup = 0 Then
            ' The weighted sum of squares about the weighted mean is sumWXX - sumWX^2 / sumW. It
            ' is only formed when sumW > 0.
            If meanLen < 0.45 Then
                If sumW > 0 Then
                    rose.KappaTest(testIndex) = sumWXX - (sumWX * sumWX / sumW)
                    dfNum = numGroups - 1
                    rose.KappaProb(testIndex) = 1 - NormalDistribution.ChiSquareCdf(rose.KappaTest(testIndex), dfNum)
                End If
            ElseIf meanLen <= 0.7 Then
                If sumW > 0 Then
                    rose.KappaTest(testIndex) = sumWXX - (sumWX * sumWX / sumW)
                    dfNum = numGroups - 1
                    rose.KappaProb(testIndex) = 1 - NormalDistribution.ChiSquareCdf(rose.KappaTest(testIndex), dfNum)
                End If
            Else
                resid = totalCount - numGroups
                If resid > 0 Then
                    ratio = (totalCount - sumR) / resid
                    If ratio > 0 Then
                        ' Statistic = (N - g) ln((N - sumR) / (N - g)) - sum of (n_i - 1) ln((n_i
                        ' - R_i) / (n_i - 1)).
                        ratio = resid * Math.Log(ratio) - sumLog
                        corr = sumInv - (1 / resid)
                        ' Correction = (sum of 1/(n_i - 1) - 1/(N - g)) / (3(g - 1)); the
                        ' statistic is divided by 1 + correction.
                        corr = corr / (numGroups - 1) / 3
                        rose.KappaTest(testIndex) = ratio / (1 + corr)
                        dfNum = numGroups - 1
                        rose.KappaProb(testIndex) = 1 - NormalDistribution.ChiSquareCdf(rose.KappaTest(testIndex), dfNum)
                    End If
                End If
            End If
        End If
    End Sub
End Module
End Namespace
