' Computes confidence limits and test statistics for one and two binomial proportions, and fills a
' report's hypothesis rows. Quadratic and cubic solvers find the constrained proportions.
' ComputeDifferenceScore, ComputeRiskRatioScore and ComputeOddsRatioScore turn those into a score
' statistic DY on a P2ScoreType record. SumExactScores re-runs the score routines over every table
' with the same group totals and adds the probabilities from ComputeJointLikelihood;
' MinimizeByBrent, seeded by FindGridMaximum, searches for the p2 value where that sum is largest.
' Many results use -1.7E+308 to mean "not computed", and callers test for it by equality.
' FillPanelResults drives HypothesisCalculator.FillHypothesisRow for each selected test number,
' swapping null values in HypothesisRow for some sections and restoring them afterwards.
Imports System.Math

Namespace Reporting
    '************************************************************************************************
    'Procedures used by the hypothesis tests.
    '************************************************************************************************
    Module ProportionStatistics


        ''' <summary>
        ''' Fills five fields of terms from the minus-sign root of a quadratic. The root line
        ''' divides by 2 * (TrialRatio - 1). A value of exactly 1 in that
        ''' field therefore returns early and leaves the derived fields unchanged.
        ''' </summary>
        Public Sub SolveQuadraticTerms(ByRef terms As BootSettings.QuadraticTerms)

            ' Called before the ratio check, so it runs on every call, including the early return.
            ProgressReporter.DoEvents()

            'Nothing to compute when the ratio equals one.
            If terms.TrialRatio = 1.0 Then Exit Sub

            ' LinearCoef and SqrtDiscriminant are the middle coefficient and the root of the
            ' discriminant of the quadratic that yields ExpectedA. Worked case: TrialRatio 2,
            ' RowMargin1 10, RowMargin2 10 and ColumnMargin1 6 give LinearCoef = 2*16 + 4 = 36 and
            ' SqrtDiscriminant = Sqrt(1296 - 480) = 28.566.
            terms.LinearCoef = terms.TrialRatio * (terms.RowMargin1 + terms.ColumnMargin1) + (terms.RowMargin2 - terms.ColumnMargin1)
            ' The discriminant must be nonnegative for a real result; Sqrt of a negative Double
            ' yields NaN, which then carries into all four expected cells.
            terms.SqrtDiscriminant = Sqrt(terms.LinearCoef * terms.LinearCoef - 4 * terms.RowMargin1 * terms.ColumnMargin1 * terms.TrialRatio * (terms.TrialRatio - 1))
            ' The denominator is 2*(TrialRatio - 1). In the example above ExpectedA = (36 -
            ' 28.566)/2 = 3.717.
            terms.ExpectedA = (terms.LinearCoef - terms.SqrtDiscriminant) / (terms.TrialRatio + terms.TrialRatio - 2)
            ' B, C and D are derived from A so that A + B equals RowMargin1 and A + C equals
            ' ColumnMargin1. With ColumnMargin2 14 the example gives B 6.283, C 2.283 and D 7.717,
            ' and A*D/(B*C) comes back to 2.0, the TrialRatio.
            terms.ExpectedB = terms.RowMargin1 - terms.ExpectedA
            terms.ExpectedC = terms.ColumnMargin1 - terms.ExpectedA
            terms.ExpectedD = terms.ColumnMargin2 - terms.RowMargin1 + terms.ExpectedA

        End Sub

        ''' <summary>
        ''' Solves a*x^2 + b*x + c = 0 in Single precision. Both roots start at
        ''' Single.NegativeInfinity, so a caller can tell an unsolved root from a real one. When a
        ''' is zero only root1 can be set, to the linear root, and a negative discriminant leaves
        ''' both at the marker. With positive a, root1 is the smaller root: a=1, b=-3, c=2 gives
        ''' disc 1, root1 (3-1)/2 = 1 and root2 2.
        ''' </summary>
        Public Sub SolveQuadratic(ByRef a As Single, ByRef b As Single, ByRef c As Single, ByRef root1 As Single, ByRef root2 As Single)

            '  No solution yet.
            root1 = Single.NegativeInfinity
            root2 = Single.NegativeInfinity

            '  Linear equation.
            If a = 0 Then
                ' If b is also zero, root1 stays at the marker as well.
                If b <> 0 Then root1 = -c / b
            Else
                '  Quadratic equation.
                Dim twoA As Single = a + a
                ' The expression is evaluated in Double because 4.0 is a Double literal, and CSng
                ' narrows it back.
                Dim disc As Single = CSng(b * b - 4.0 * a * c)
                'If real solution exists, compute it.
                If disc >= 0 And a <> 0 Then
                    ' The roots are ordered by the sign in front of disc, not by size: for
                    ' negative a, root1 is the larger root.
                    disc = CSng(Sqrt(disc))
                    root1 = (-b - disc) / twoA
                    root2 = (-b + disc) / twoA
                End If
            End If

        End Sub


        ''' <summary>
        ''' Same solver in Double, but here the "no solution" value is -1.7E+308, which
        ''' ComputeRiskRatioScore and ComputeOddsRatioScore compare against. With a and b both zero
        ''' neither root is set. With a zero and b nonzero, root2 stays at the marker, which the
        ''' skewness branches rely on when their square coefficient is zero.
        ''' </summary>
        Public Sub SolveQuadratic(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef root1 As Double, ByRef root2 As Double)

            '  No solution yet.
            root1 = -1.7E+308
            root2 = -1.7E+308

            '  Linear equation.
            If a = 0 Then
                If b <> 0 Then root1 = -c / b
            Else
                '  Quadratic equation.
                Dim twoA As Double = a + a
                ' A zero discriminant gives two equal roots, and both are set.
                Dim disc As Double = b * b - 4 * a * c
                'If real solution exists, compute it.
                If disc >= 0 And a <> 0 Then
                    disc = Sqrt(disc)
                    ' Worked case from ComputeRiskRatioScore (2 of 10, 4 of 10, ratio 1): a = 20,
                    ' b = -26, c = 6, disc = 196, so root1 = (26 - 14)/40 = 0.3 and root2 = 1.
                    root1 = (-b - disc) / twoA
                    root2 = (-b + disc) / twoA
                End If
            End If

        End Sub

        ''' <summary>
        ''' Fills limits.Value, Lower and Upper for a single proportion count/total, using one of
        ''' four methods chosen by intervalType. z is read only by types 1 to 3 and alpha only by
        ''' type 0. An intervalType outside 0 to 3 leaves all three fields at the marker. SE is
        ''' written only by types 2 and 3.
        ''' </summary>
        Public Sub ComputeProportionLimits(ByRef intervalType As Integer, ByRef count As Double, ByRef total As Double, ByRef alpha As Double, ByRef z As Double, ByRef limits As ConfidenceLimits.ConLimType)
            'Calculate the value of the proportion and confidence limits for the given
            'confidence level.
            '    Type = 0 for exact limits
            '         = 1 for Score type interval (Wilson method)
            '         = 2 for large sample normal approximation
            '         = 3 for continuity corrected large sample approximation.

            'If something is wrong the values stay at -1.7E+308.
            limits.Value = -1.7E+308
            limits.Lower = -1.7E+308
            limits.Upper = -1.7E+308

            ' Rejects input that cannot form a proportion: no trials, a negative count, or more
            ' successes than trials. The markers set above are then the result.
            If total <= 0 Or count < 0 Or count > total Then Exit Sub

            Dim logTerm As Double, prob As Double, spread As Double, failures As Double, fLower As Double, fUpper As Double, correction As Double
            Dim center As Double, denom As Double
            Select Case intervalType
                Case 0
                    ' The F-based exact formulas need both successes and failures, because with
                    ' either at zero one degree of freedom (2x or 2(n-x)) would be zero. The
                    ' boundary formulas below cover those cases.
                    failures = total - count
                    If count > 0 And failures > 0 Then
                        '  Compute statistics for exact confidence limits (Beta function).
                        prob = 1.0 - alpha / 2
                        ' Both FPercentPoint values are taken at 1 - alpha/2. fLower uses degrees
                        ' (2(n-x)+2, 2x) and serves the lower limit; fUpper uses (2x+2, 2(n-x))
                        ' and serves the upper limit.
                        fLower = NormalDistribution.FPercentPoint(prob, failures + failures + 2, count + count)
                        fUpper = NormalDistribution.FPercentPoint(prob, count + count + 2, failures + failures)

                        '  Set results.
                        limits.Value = count / total
                        ' Lower = x/(x + (n-x+1)*fLower) and Upper = (x+1)*fUpper/((n-x) +
                        ' (x+1)*fUpper); both stay inside 0 to 1 for positive F values.
                        limits.Lower = count / (count + (failures + 1) * fLower)
                        limits.Upper = (count + 1) * fUpper / (failures + (count + 1) * fUpper)
                    ElseIf total > 0 Then
                        'The case where x=0 or x=N.
                        If count = 0 Then
                            ' One-sided bound from (1 - p)^n = alpha/2. Example: count 0, total
                            ' 10, alpha 0.05 gives logTerm = ln(0.025)/10 = -0.3689 and Upper = 1
                            ' - 0.6915 = 0.3085.
                            logTerm = Log(alpha / 2) / total

                            '  Set results.
                            limits.Value = 0.0
                            limits.Lower = 0.0
                            limits.Upper = 1.0 - Exp(logTerm)
                        Else
                            ' Mirror case count = total, from p^n = alpha/2: the same numbers give
                            ' Lower = 0.6915, with Upper fixed at 1.
                            logTerm = Log(alpha / 2) / total

                            '  Set results.
                            limits.Value = 1.0
                            limits.Lower = Exp(logTerm)
                            limits.Upper = 1.0
                        End If
                    End If
                ' Wilson score limits: (2np + z^2 ± |z|*Sqrt(z^2 + 4np(1-p)))/(2(n + z^2)). With
                ' count 5, total 10 and z 1.96: center 13.842, spread 7.292, denominator 27.683,
                ' so Lower 0.2366 and Upper 0.7634.
                Case 1
                    'Score type.
                    Dim zAbs As Double, zSquared As Double, phat As Double
                    ' Abs makes the sign of z irrelevant, so callers may pass the quantile of
                    ' either tail.
                    zAbs = Abs(z)
                    zSquared = zAbs * zAbs
                    phat = count / total
                    limits.Value = phat
                    center = 2.0 * total * phat + zSquared
                    spread = zAbs * Sqrt(zSquared + 4 * total * phat * (1 - phat))
                    denom = 2 * (total + zSquared)
                    limits.Lower = (center - spread) / denom
                    limits.Upper = (center + spread) / denom

                    ' The results are kept within the probability range 0 to 1.
                    If limits.Lower < 0 Then limits.Lower = 0
                    If limits.Upper > 1 Then limits.Upper = 1
                ' Wald limits p ± z*SE with SE = Sqrt(p(1-p)/n). With count 5, total 10 and z
                ' 1.96, SE = 0.1581, giving 0.1901 to 0.8099. When count is 0 or total, SE is 0
                ' and both limits equal p.
                Case 2
                    'Large sample normal approximation.
                    limits.Value = count / total
                    limits.SE = Sqrt(limits.Value * (1.0 - limits.Value) / total)
                    limits.Lower = limits.Value - z * limits.SE
                    If limits.Lower < 0 Then limits.Lower = 0
                    limits.Upper = limits.Value + z * limits.SE
                    If limits.Upper > 1 Then limits.Upper = 1

                ' Same as type 2, but each side is widened by 1/(2n). The count 5 of 10 example
                ' gets correction 0.05 and becomes 0.1401 to 0.8599.
                Case 3
                    ' Continuity corrected.
                    correction = 1 / (total + total)
                    limits.Value = count / total
                    limits.SE = Sqrt(limits.Value * (1.0 - limits.Value) / total)
                    limits.Lower = limits.Value - z * limits.SE - correction
                    If limits.Lower < 0 Then limits.Lower = 0
                    limits.Upper = limits.Value + z * limits.SE + correction
                    If limits.Upper > 1 Then limits.Upper = 1
            End Select
        End Sub


        ''' <summary>
        ''' Chooses the interval method by sample size. Below 10000 trials it uses exact limits
        ''' (type 0). From 10000 on it uses Wilson score limits (type 1), with z from
        ''' ComputeNormalQuantile at 1 - alpha/2, about 1.96 for alpha 0.05. The counts are moved
        ''' into Double locals before the call.
        ''' </summary>
        Public Sub ComputeBinomialInterval(ByRef alpha As Double, ByRef sampleSize As Integer, ByRef successes As Integer, ByRef limits As ConfidenceLimits.ConLimType)
            'One-sample confidence limits.
            Dim n As Double
            Dim x As Double = successes
            n = sampleSize
            Dim z As Double
            Dim intervalType As Integer
            If sampleSize < 10000 Then
                intervalType = 0
                ' z is left at 0 here because type 0 does not read it.
                ComputeProportionLimits(intervalType, x, n, alpha, z, limits)
            Else
                Dim prob As Double = 1.0 - alpha / 2
                z = NormalDistribution.ComputeNormalQuantile(prob)
                intervalType = 1
                ComputeProportionLimits(intervalType, x, n, alpha, z, limits)
            End If

        End Sub


        ''' <summary>
        ''' Searches [lowLimit, highLimit] for the p2 value that maximizes RSum, the exact tail sum
        ''' SumExactScores gives for the difference test at the given delta. It does this by
        ''' minimizing -RSum with Brent's method, starting from FindGridMaximum's best grid point.
        ''' It stops after 100 evaluations or once the bracket is within tolerance of the current
        ''' best point. On return xOpt is the best p2 found and fOpt its RSum, while score holds the
        ''' fields of the last evaluation, which need not be at xOpt.
        ''' </summary>
        Public Sub MinimizeByBrent(ByRef delta As Double, ByRef score As SectionVariable.P2ScoreType, ByRef lowLimit As Double, ByRef highLimit As Double, ByRef xOpt As Double, ByRef fOpt As Double)

            'Brent's method of minimization.  This uses a
            'combination of parabolic interpolation and golden
            'section search to locate a minimum of a function
            'of one variable.

            Dim stepD As Double
            Dim maxCalls As Integer = 100 'Function maximum call limit
            Dim golden As Double = 0.381966 'Constant = 1 - golden ratio.
            ' The tolerance for each step is tol1 = relTol*|x| + absTol; at x = 0.5 that is about
            ' 1.05e-10, and tol2 is twice that.
            Dim absTol As Double = 0.0000000001
            Dim relTol As Double = 0.00000000001
            Dim iter As Integer
            Dim lowerEnd As Double, upperEnd As Double, midPoint As Double
            Dim xPt As Double, wPt As Double, vPt As Double, uPt As Double, xMid As Double
            Dim fx As Double, fw As Double, fv As Double, fu As Double
            Dim stepE As Double, eTemp As Double
            Dim pNum As Double, qDen As Double, rTerm As Double
            Dim tol1 As Double, tol2 As Double
            'lowerEnd = the lower bound of the interval
            'upperEnd = the upper bound of the interval
            'xPt = the location of the best minimum found so far
            'wPt = the location of the second best minimum found so far
            'vPt = the location of the previous value of wPt
            'uPt = the last point evaluated
            'stepE = the distance moved on the second to last step
            midPoint = (lowLimit + highLimit) / 2
            ' Min and Max let the two limits arrive in either order.
            lowerEnd = MathHelper.Min(lowLimit, highLimit)
            upperEnd = MathHelper.Max(lowLimit, highLimit)
            ' v, w and x start at the midpoint. x is then moved to the grid optimum, while v and w
            ' stay at the midpoint.
            vPt = midPoint
            wPt = vPt
            xPt = vPt
            stepE = 0.0
            'Start from the best point of a grid search.
            FindGridMaximum(delta, score, lowLimit, highLimit, xOpt, fOpt)
            score.Delta = delta
            xPt = xOpt
            ' Negating turns the maximum of RSum into the minimum this method looks for; fOpt is
            ' negated back at the end.
            fx = -fOpt
            fv = fx
            fw = fx
            For iter = 1 To maxCalls
                ' xMid is the centre of the current bracket, which shrinks on every pass as u
                ' replaces one of its ends.
                xMid = 0.5 * (lowerEnd + upperEnd)
                tol1 = relTol * Abs(xPt) + absTol
                tol2 = 2.0 * tol1

                ' Stopping test: |x - xMid| <= tol2 - (upperEnd - lowerEnd)/2 can hold only once
                ' the bracket is at most 4*tol1 wide and x sits near its centre.
                If Abs(xPt - xMid) <= tol2 - 0.5 * (upperEnd - lowerEnd) Then Exit For

                'See if a parabolic fit is possible.
                If Abs(stepE) > tol1 Then
                    ' pNum/qDen is the step from x to the vertex of the parabola through (x, fx),
                    ' (w, fw) and (v, fv). qDen is made positive and its sign moved into pNum.
                    rTerm = (xPt - wPt) * (fx - fv)
                    qDen = (xPt - vPt) * (fx - fw)
                    pNum = (xPt - vPt) * qDen - (xPt - wPt) * rTerm
                    qDen = 2.0 * (qDen - rTerm)
                    If qDen > 0.0 Then pNum = -pNum
                    qDen = Abs(qDen)
                    eTemp = stepE
                    ' eTemp keeps the step before last for the acceptance test. The parabolic step
                    ' is rejected, falling to the golden section, when it is not less than half of
                    ' that step or would land on or outside the bracket ends.
                    stepE = stepD
                    '  Is the parabola acceptable?
                    If Abs(pNum) >= Abs(0.5 * qDen * eTemp) Or pNum <= qDen * (lowerEnd - xPt) Or pNum >= qDen * (upperEnd - xPt) Then GoTo GoldenSectionStage
                    'Take the parabolic step.
                    stepD = pNum / qDen
                    ' A trial point within tol2 of either bracket end is replaced by a step of
                    ' tol1 toward the bracket centre.
                    uPt = xPt + stepD
                    '  f must not be evaluated too close to the ends of the interval.
                    If uPt - lowerEnd < tol2 Or upperEnd - uPt < tol2 Then
                        If xMid - xPt < 0.0 Then
                            stepD = -Abs(tol1)
                        Else
                            stepD = Abs(tol1)
                        End If
                    End If
                    ' An accepted parabolic step skips the golden-section block and goes straight
                    ' to the evaluation.
                    GoTo StepStage
                End If

' Golden-section step into the larger of the two parts of the bracket. Example: bracket 0 to 1
' with x at 0.2 gives xMid 0.5, stepE 0.8 and stepD 0.3056, so u is 0.5056.
GoldenSectionStage:
                '  Golden section step.
                If xPt >= xMid Then
                    stepE = lowerEnd - xPt
                Else
                    stepE = upperEnd - xPt
                End If
                stepD = golden * stepE

' Every step is at least tol1 long, so no two evaluations fall within the tolerance of each other.
StepStage:
                '  The function must not be evaluated too close to xPt.
                If Abs(stepD) >= tol1 Then
                    uPt = xPt + stepD
                ElseIf stepD < 0.0 Then
                    uPt = xPt - Abs(tol1)
                Else
                    uPt = xPt + Abs(tol1)
                End If

                ' Delta is set again before each evaluation so it equals the caller's delta.
                ' SumExactScores is called with testKind 0, the difference test, and u as the p2
                ' value.
                score.Delta = delta
                SumExactScores(0, uPt, score)
                ' Each evaluation sums over every table with the current group totals, so the
                ' 100-call cap also bounds the cost of the whole search.
                fu = -score.RSum

                '  Update the control parameters.
                If fu <= fx Then
                    If uPt >= xPt Then
                        lowerEnd = xPt
                    Else
                        upperEnd = xPt
                    End If
                    vPt = wPt
                    fv = fw
                    wPt = xPt
                    fw = fx
                    xPt = uPt
                    fx = fu
                Else
                    ' No improvement: u becomes the bracket end on its own side of x. u replaces w
                    ' or v only when it beats them, or when they coincide with x or each other.
                    If uPt < xPt Then
                        lowerEnd = uPt
                    Else
                        upperEnd = uPt
                    End If
                    If fu <= fw Or wPt = xPt Then
                        vPt = wPt
                        fv = fw
                        wPt = uPt
                        fw = fu
                    ElseIf fu <= fv Or vPt = xPt Or vPt = wPt Then
                        vPt = uPt
                        fv = fu
                    End If
                End If
            Next iter

            '  Set results.
            xOpt = xPt
            ' The best value is returned as RSum, with its sign restored.
            fOpt = -fx
        End Sub


        ''' <summary>
        ''' Evaluates RSum for the difference test at the interval midpoint, then at evenly spaced
        ''' points from the lower to the upper limit, keeping the largest. It uses 15 points for a
        ''' range above 1, 10 for a range above 0.5, and 5 otherwise, so a range of exactly 1 uses
        ''' 10. Ties keep the earlier point, because only a strictly larger sum replaces fOpt.
        ''' </summary>
        Public Sub FindGridMaximum(ByRef delta As Double, ByRef score As SectionVariable.P2ScoreType, ByRef lowLimit As Double, ByRef highLimit As Double, ByRef xOpt As Double, ByRef fOpt As Double)
            'Find the maximum using a grid search.
            'This gives the starting point of the Brent method.

            Dim range As Double, k As Integer, stepSize As Double, points As Integer, xTry As Double, upper As Double
            Dim lower As Double = MathHelper.Min(lowLimit, highLimit)
            upper = MathHelper.Max(lowLimit, highLimit)
            range = upper - lower
            If range > 1.0 Then
                points = 15 '  # of points to check.
            ElseIf range > 0.5 Then
                points = 10 '  # of points to check.
            Else
                points = 5 '  # of points to check.
            End If
            ' Example: limits 0.1 and 0.5 give range 0.4, five points and stepSize 0.1, so 0.1,
            ' 0.2, 0.3, 0.4 and 0.5 are tried after the midpoint 0.3. Equal limits give stepSize
            ' 0, and every try lands on the same point.
            stepSize = (upper - lower) / (points - 1)
            ' Starting one step below the lower limit lets the loop add the step first and still
            ' begin exactly at the lower limit.
            xTry = lower - stepSize
            score.Delta = delta
            '  Start the search.
            xOpt = (lowLimit + highLimit) / 2
            SumExactScores(0, xOpt, score)
            fOpt = score.RSum
            For k = 1 To points
                xTry = xTry + stepSize
                SumExactScores(0, xTry, score)
                If score.RSum > fOpt Then
                    fOpt = score.RSum
                    xOpt = xTry
                End If
            Next
        End Sub

        ''' <summary>
        ''' Computes the score statistic DY for the null hypothesis p1/p2 = score.Ratio from table
        ''' T. Cell11 and Cell12 are group 1's successes and failures; Cell21 and Cell22 are group
        ''' 2's. It solves a quadratic for the constrained P2T, sets P1T = Ratio*P2T, and
        ''' standardizes p1hat - Ratio*p2hat by the variance at those values; NFlag picks the plain,
        ''' total/(total-1)-scaled or skewness-corrected form. DY stays 0 when Ratio is the marker,
        ''' the quadratic has no real root, total is 1 or less, or NFlag is outside 0 to 2.
        ''' </summary>
        Public Sub ComputeRiskRatioScore(ByRef score As SectionVariable.P2ScoreType)
            'Compute the score statistic for the ratio of two proportions.
            Dim p1Hat As Double, p2Root As Double, otherRoot As Double, p2Hat As Double, dyRoot1 As Double, dyRoot2 As Double
            Dim count1 As Double, count2 As Double, fail1 As Double, fail2 As Double
            Dim qa As Double, qb As Double, qc As Double
            Dim skew As Double

            count1 = score.T.Cell11
            count2 = score.T.Cell21
            fail1 = score.T.Cell12
            fail2 = score.T.Cell22
            ' S, the total number of successes, becomes the constant term of the quadratic below.
            Dim successes As Double = count1 + count2
            Dim total As Double
            Dim n1 As Double = count1 + fail1
            Dim n2 As Double = count2 + fail2
            total = n1 + n2

            ' An empty group leaves its observed proportion at 0 instead of dividing by zero.
            If n1 > 0.0 Then
                p1Hat = count1 / n1
            End If
            If n2 > 0.0 Then
                p2Hat = count2 / n2
            End If

            ' DY is cleared first, so every path that fails a check below returns 0.
            score.DY = 0.0

            If score.Ratio <> -1.7E+308 Then
                '  Find the value of P2T that satisfies the equation.
                qa = total * score.Ratio
                qb = -((count2 + n1) * score.Ratio + count1 + n2)
                qc = successes
                ' The first root, (-b - Sqrt(disc))/(2a), is taken. For positive Ratio, a is
                ' positive, so this is the smaller root: 0.3 in the example, the pooled 6/20 when
                ' R is 1.
                SolveQuadratic(qa, qb, qc, p2Root, otherRoot)

                If p2Root <> -1.7E+308 Then
                    ' P2T is clipped here and P1T separately after multiplying by Ratio, so at the
                    ' edges the pair may not satisfy p1 = R*p2 exactly.
                    If p2Root < 0.0 Then p2Root = 0.0
                    If p2Root > 1.0 Then p2Root = 1.0

                    ' Constrained group-1 proportion from the null ratio; in the example it is 1 *
                    ' 0.3 = 0.3.
                    Dim p1Root As Double = score.Ratio * p2Root

                    '  Values must lie between zero and one.
                    If p1Root < 0.0 Then p1Root = 0.0
                    If p1Root > 1.0 Then p1Root = 1.0

                    score.P2T = p2Root
                    score.P1T = p1Root

                    'Calculate the derivative at P1T and P2T
                    Dim q1 As Double, q2 As Double, ratioValue As Double, varSum As Double, se As Double
                    ' Variances of the two observed proportions at the constrained values; with
                    ' P1T = P2T = 0.3 and n of 10 each is 0.021.
                    Dim var1 As Double = score.P1T * (1.0 - score.P1T) / n1
                    Dim var2 As Double = score.P2T * (1.0 - score.P2T) / n2
                    ratioValue = score.Ratio
                    ' A table with total 1 or less keeps DY at 0; this also keeps total - 1
                    ' positive in the NFlag 1 scale factor.
                    If total > 1.0 Then
                        Select Case score.NFlag
                            Case 0
                                'Pooled.
                                se = Sqrt(Abs(var1 + ratioValue * ratioValue * var2))
                                If se <= 0.0 Then se = 1.0
                                score.DY = (p1Hat - p2Hat * score.Ratio) / se

                            Case 1
                                'Non-pooled.
                                se = Sqrt(Abs(var1 + ratioValue * ratioValue * var2) * (total / (total - 1.0)))
                                If se <= 0.0 Then se = 1.0
                                score.DY = (p1Hat - p2Hat * score.Ratio) / se

                            Case 2
                                'Original method with skewness correction.
                                se = Sqrt(Abs(var1 + ratioValue * ratioValue * var2))
                                If se <= 0.0 Then se = 1.0
                                Dim zValue As Double = (p1Hat - p2Hat * score.Ratio) / se

                                ' The skewness correction divides by p1Root and p2Root, so it
                                ' needs all of p1, q1, p2 and q2 positive; otherwise the
                                ' uncorrected z is returned.
                                q1 = 1.0 - p1Root
                                q2 = 1.0 - p2Root
                                If q1 > 0.0 And q2 > 0.0 And p1Root > 0.0 And p2Root > 0.0 Then
                                    varSum = q1 / p1Root / n1 + q2 / p2Root / n2
                                    skew = q1 * (q1 - p1Root) / ((n1 * p1Root) ^ 2)
                                    skew -= q2 * (q2 - p2Root) / ((n2 * p2Root) ^ 2)
                                    ' skew is the third-moment difference divided by 6 and scaled
                                    ' by varSum^-1.5, where varSum = q1/(n1 p1) + q2/(n2 p2).
                                    skew = skew / 6 * (varSum ^ (-1.5))
                                    Dim qa2 As Double = -skew
                                    Dim qb2 As Double = -1.0
                                    Dim qc2 As Double = zValue + skew
                                    ' Solves -skew*d^2 - d + (z + skew) = 0 for the corrected
                                    ' statistic d. When skew is 0 the equation is linear, root1
                                    ' becomes z and root2 stays at the marker, so z comes back
                                    ' unchanged.
                                    SolveQuadratic(qa2, qb2, qc2, dyRoot1, dyRoot2)
                                    'Take the root nearest the uncorrected value.
                                    If Abs(dyRoot1 - zValue) < Abs(dyRoot2 - zValue) Then
                                        score.DY = dyRoot1
                                    Else
                                        score.DY = dyRoot2
                                    End If
                                Else
                                    score.DY = zValue
                                End If
                        End Select
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Computes the score statistic DY for the null hypothesis that the odds ratio equals
        ''' score.OddsRatio. A quadratic gives the constrained P2T, and P1T follows from p1 =
        ''' p2*OR/(1 + p2*(OR - 1)). DY is the difference of scaled residuals (phat - p)/(p*q)
        ''' divided by its standard deviation. Only NFlag 0 and 1 are handled; DY stays 0 for a
        ''' non-positive odds ratio, an unsolved root, or any other NFlag.
        ''' </summary>
        Public Sub ComputeOddsRatioScore(ByRef score As SectionVariable.P2ScoreType)
            'Compute the score statistic for the odds ratio of two proportions.
            Dim p1Hat As Double, p2Root As Double, otherRoot As Double, p2Hat As Double
            Dim count1 As Double, count2 As Double, fail1 As Double, fail2 As Double
            Dim qa As Double, qb As Double, qc As Double

            count1 = score.T.Cell11
            count2 = score.T.Cell21
            fail1 = score.T.Cell12
            fail2 = score.T.Cell22
            Dim successes As Double = count1 + count2
            Dim total As Double
            Dim n1 As Double = count1 + fail1
            Dim n2 As Double = count2 + fail2
            total = n1 + n2

            If n1 > 0.0 Then
                p1Hat = count1 / n1
            End If
            If n2 > 0.0 Then
                p2Hat = count2 / n2
            End If

            ' Cleared first, so each path that fails a check returns 0.
            score.DY = 0.0

            If score.OddsRatio > 0.0 Then

                '  Find the value of P2T which satisfies the equation.
                qa = n2 * (score.OddsRatio - 1)
                qb = n1 * score.OddsRatio + n2 - successes * (score.OddsRatio - 1)
                qc = -successes

                ' The second root, (-b + Sqrt(disc))/(2a), goes to p2Root; in the example that is
                ' (-24 + 28.566)/20 = 0.2283.
                SolveQuadratic(qa, qb, qc, otherRoot, p2Root)

                Dim p1Root As Double
                ' An unsolved p2 carries its marker into p1Root, which the positivity test below
                ' then rejects.
                If p2Root = -1.7E+308 Then
                    p1Root = -1.7E+308
                Else
                    '  Values must lie inside zero and one.
                    If p2Root < 0.0000000001 Then p2Root = 0.0000000001
                    If p2Root > 0.9999999999 Then p2Root = 0.9999999999

                    ' Denominator of the odds-ratio map. In the example it is 1 + 0.2283 = 1.2283,
                    ' so p1 = 0.4566/1.2283 = 0.3717. The constrained pair has odds 0.5916 and
                    ' 0.2958, a ratio of 2, and 10*0.3717 + 10*0.2283 = 6 successes, matching the
                    ' observed total.
                    p1Root = 1.0 + p2Root * (score.OddsRatio - 1)

                    If p1Root <> 0.0 Then
                        p1Root = p2Root * score.OddsRatio / p1Root
                        If p1Root > 0.9999999999 Then p1Root = 0.9999999999
                        If p1Root < 0.0000000001 Then p1Root = 0.0000000001
                    Else
                        p1Root = -1.7E+308
                    End If
                End If

                ' The marker is negative, so this test excludes every unsolved case and leaves DY
                ' at 0.
                If p1Root > 0.0 And p2Root > 0.0 Then
                    score.P2T = p2Root
                    score.P1T = p1Root

                    'Compute the derivative at P1T and P2T.
                    Dim q1 As Double = 1.0 - p1Root
                    Dim q2 As Double = 1.0 - p2Root
                    Dim variance As Double
                    Dim pq1 As Double = p1Root * q1
                    Dim pq2 As Double = p2Root * q2
                    If pq1 > 0.0 And pq2 > 0.0 Then
                        Select Case score.NFlag
                            Case 0
                                'Pooled.
                                variance = 1.0 / (pq1 * n1) + 1.0 / (pq2 * n2)
                                variance = Sqrt(Abs(variance))
                                If variance > 0.0 Then
                                    ' DY = [(p1hat - p1)/(p1 q1) - (p2hat - p2)/(p2
                                    ' q2)]/Sqrt(1/(n1 p1 q1) + 1/(n2 p2 q2)). In the OR 2 example
                                    ' this is (-0.735 - 0.975)/0.998 = -1.713.
                                    score.DY = (p1Hat - p1Root) / pq1 - (p2Hat - p2Root) / pq2
                                    score.DY = score.DY / variance
                                End If

                            Case 1
                                'Non-pooled.
                                variance = 1.0 / (pq1 * n1) + 1.0 / (pq2 * n2)
                                ' NFlag 1 scales the variance by total/(total - 1) before taking
                                ' the square root; otherwise the formula matches NFlag 0.
                                variance = variance * total / (total - 1.0)
                                variance = Sqrt(Abs(variance))
                                If variance > 0.0 Then
                                    score.DY = (p1Hat - p1Root) / pq1 - (p2Hat - p2Root) / pq2
                                    score.DY = score.DY / variance
                                End If

                        End Select
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Computes the score statistic DY for the null hypothesis p1 - p2 = score.Delta. The
        ''' constrained P2T is a root of a cubic, solved in closed form by the trigonometric method,
        ''' and P1T = P2T + Delta. p1hat - p2hat - Delta is then divided by the standard error at
        ''' those values, in plain, total/(total-1)-scaled or skewness-corrected form for NFlag 0, 1
        ''' or 2. Tables with total 1 or less give DY 0; an NFlag outside 0 to 2 leaves DY at
        ''' whatever value it already held.
        ''' </summary>
        Public Sub ComputeDifferenceScore(ByRef score As SectionVariable.P2ScoreType)
            'Compute the score statistic for the difference between two proportions.
            Dim dyRoot1 As Double, dyRoot2 As Double
            Dim count1 As Double, count2 As Double, fail1 As Double, fail2 As Double, work As Double
            count1 = score.T.Cell11
            count2 = score.T.Cell21
            fail1 = score.T.Cell12
            fail2 = score.T.Cell22
            Dim c0 As Double, c1 As Double, c2 As Double, nTotal As Double, threeN As Double
            Dim successes As Double = count1 + count2
            Dim total As Double
            Dim n1 As Double = count1 + fail1
            Dim n2 As Double = count2 + fail2
            total = n1 + n2
            Dim p1Root As Double
            Dim p1Hat As Double = count1 / n1
            Dim p2Root As Double
            Dim p2Hat As Double = count2 / n2

            ' Margins are filled only when T marks them as unset; SumExactScores clears that mark
            ' before each call so they are recomputed for every table.
            If score.T.MarginsSet = 0 Then BrentSolver.FillMargins(score.T)

            If total > 1.0 Then

                nTotal = total
                threeN = nTotal + nTotal + nTotal
                ' Coefficients of the cubic N p^3 + c2 p^2 + c1 p + c0 = 0 in p2, with N the grand
                ' total. For Delta 0 it factors as p(Np - S)(p - 1), so its roots are 0, S/N and
                ' 1.
                c2 = (total + n2) * score.Delta - successes - total
                c1 = (n2 * score.Delta - total - count2 - count2) * score.Delta + successes
                c0 = score.Delta * (1.0 - score.Delta) * count2

                'Solve the cubic equation by the trigonometric method.
                Dim vTerm As Double = c2 / threeN
                Dim uTerm As Double = vTerm * vTerm * vTerm
                vTerm = vTerm * vTerm - c1 / threeN
                vTerm = Sqrt(Abs(vTerm))
                uTerm = uTerm - c1 * c2 / 6 / nTotal / nTotal + c0 / (nTotal + nTotal)

                ' v takes the sign of u, so the ratio u/v^3 passed to ArcCos is never negative.
                If uTerm < 0.0 Then vTerm = -vTerm
                Dim se As Double, var1 As Double, var2 As Double, zValue As Double, cosArg As Double, angle As Double
                If vTerm <> 0.0 Then
                    cosArg = uTerm / vTerm / vTerm / vTerm
                    angle = (1.0 / 3.0) * (3.14159265358979 + MathHelper.ArcCos(cosArg))
                Else
                    cosArg = 0.0
                    angle = (1.0 / 3.0) * (3.14159265358979 + MathHelper.ArcCos(cosArg))
                End If

                '  Compute the new value.
                p2Root = 2.0 * vTerm * Cos(angle) - c2 / threeN

                ' Both constrained values are clipped to [0, 1]. Because P1T is clipped after
                ' adding Delta, P1T - P2T can differ from Delta near the edges.
                If p2Root > 1.0 Then p2Root = 1.0
                If p2Root < 0.0 Then p2Root = 0.0
                p1Root = p2Root + score.Delta
                If p1Root > 1.0 Then p1Root = 1.0
                If p1Root < 0.0 Then p1Root = 0.0

                score.P2T = p2Root
                score.P1T = p1Root

                var1 = score.P1T * (1.0 - score.P1T) / n1
                var2 = score.P2T * (1.0 - score.P2T) / n2
                Select Case score.NFlag
                    Case 0
                        'Pooled.
                        se = Sqrt(Abs(var1 + var2))
                        If se <= 0.0 Then se = 1.0
                        ' In the worked case var1 = var2 = 0.021, se = 0.2049 and DY = (0.2 - 0.4
                        ' - 0)/0.2049 = -0.976, the same as the ratio score at ratio 1.
                        score.DY = (p1Hat - p2Hat - score.Delta) / se

                    Case 1
                        'Non-pooled.
                        se = Sqrt(Abs(var1 + var2) * (total / (total - 1.0)))
                        If se <= 0.0 Then se = 1.0
                        score.DY = (p1Hat - p2Hat - score.Delta) / se

                    Case 2
                        'Original method with skewness correction.
                        se = Sqrt(Abs(var1 + var2))
                        If se <= 0.0 Then se = 1.0
                        ' Uncorrected statistic, equal to the NFlag 0 value; the corrected root is
                        ' compared against it.
                        zValue = (p1Hat - p2Hat - score.Delta) / se

                        ' se is reused here for the total variance raised to -1.5, set to 0 when
                        ' the variance is 0 so that the correction vanishes.
                        If Abs(var1 + var2) > 0.0 Then
                            se = Abs(var1 + var2) ^ (-1.5)
                        Else
                            se = 0.0
                        End If

                        ' work is the skewness term over 6: (var1(1 - 2p1)/n1 - var2(1 - 2p2)/n2)
                        ' times the variance to the -1.5 power.
                        work = var1 * (1.0 - 2.0 * p1Root) / n1 - var2 * (1.0 - 2.0 * p2Root) / n2
                        work = se * work / 6.0

                        Dim qa As Double = -work
                        Dim qb As Double = -1.0
                        Dim qc As Double = zValue + work
                        'Solve quadratic
                        SolveQuadratic(qa, qb, qc, dyRoot1, dyRoot2)
                        If Abs(dyRoot1 - zValue) < Abs(dyRoot2 - zValue) Then
                            score.DY = dyRoot1
                        Else
                            score.DY = dyRoot2
                        End If
                End Select
            Else
                score.DY = 0.0
            End If

        End Sub


        ''' <summary>
        ''' Computes the observed score statistic and fixes the proportions Pi1 and Pi2 used to
        ''' weight tables. It then enumerates every 2x2 table with the same group totals and sums
        ''' the probabilities of those whose statistic is at least as large in absolute value as the
        ''' observed one; the sum is left in score.RSum. testKind 0 uses the difference score and
        ''' Delta, and any other value uses the ratio score and Ratio. A p2Value of -2 uses the
        ''' constrained P1T and P2T as the weights instead of a supplied p2.
        ''' </summary>
        Public Sub SumExactScores(ByRef testKind As Integer, ByRef p2Value As Double, ByRef score As SectionVariable.P2ScoreType)
            'Sums the probabilities of all outcomes that are at least as extreme as the observed one.
            'Call with testKind equal to 0 for the difference and another value for the ratio.

            score.T.MarginsSet = 0
            BrentSolver.FillMargins(score.T)

            ' testKind selects both the observed statistic here and the per-table statistic in the
            ' loop, so the two are always of the same kind.
            If testKind = 0 Then
                cfDifference:
                ComputeDifferenceScore(score)
                ' DX keeps the observed statistic; inside the loop DY is recomputed for each table
                ' and compared with it.
                score.DX = score.DY
                ' -2 lies outside [0, 1], so it cannot be mistaken for a supplied p2 value.
                If p2Value = -2.0 Then
                    'P1T=p1, P2T=p2.
                    score.Pi1 = score.P1T
                    score.Pi2 = score.P2T
                Else
                    '  P2T=p2, P1T = p2 + Delta.
                    score.Pi2 = p2Value
                    If score.Pi2 > 1.0 Then score.Pi2 = 1.0
                    If score.Pi2 < 0.0 Then score.Pi2 = 0.0
                    score.Pi1 = p2Value + score.Delta
                    If score.Pi1 > 1.0 Then score.Pi1 = 1.0
                    If score.Pi1 < 0.0 Then score.Pi1 = 0.0
                End If
            Else
                ComputeRiskRatioScore(score)
                score.DX = score.DY
                If p2Value = -2.0 Then
                    'P1T=p1, P2T=p2.
                    score.Pi1 = score.P1T
                    score.Pi2 = score.P2T
                Else
                    '  P2T=p2, P1T = Ratio*P2T.
                    score.Pi2 = p2Value
                    If score.Pi2 > 1.0 Then score.Pi2 = 1.0
                    If score.Pi2 < 0.0 Then score.Pi2 = 0.0
                    score.Pi1 = p2Value * score.Ratio
                    If score.Pi1 > 1.0 Then score.Pi1 = 1.0
                    If score.Pi1 < 0.0 Then score.Pi1 = 0.0
                End If
            End If

            'Save the logs of the probabilities.
            If score.Pi1 > 0.0 Then
                ' The logs are stored once here for ComputeBoundedTerm. A probability of 0 or 1
                ' gets -999999 on the affected side, whose exponential is 0 in Double;
                ' ComputeBoundedTerm handles p of 0 or 1 in separate branches.
                score.LPi1 = Log(score.Pi1)
            Else
                score.LPi1 = -999999.0
            End If
            If score.Pi2 > 0.0 Then
                score.LPi2 = Log(score.Pi2)
            Else
                score.LPi2 = -999999.0
            End If
            If score.Pi1 < 1.0 Then
                score.LQi1 = Log(1.0 - score.Pi1)
            Else
                score.LQi1 = -999999.0
            End If
            If score.Pi2 < 1.0 Then
                score.LQi2 = Log(1.0 - score.Pi2)
            Else
                score.LQi2 = -999999.0
            End If

            '  Sum over all possible outcomes.
            Dim row As Integer
            Dim col As Object
            ' Group totals are read from T after FillMargins. The loops visit (N1 + 1)*(N2 + 1)
            ' tables, 121 for two groups of 10, each with its own score solve.
            Dim rowTotal As Integer = CInt(score.T.N1)
            Dim colTotal As Integer = CInt(score.T.N2)
            score.RSum = 0.0
            Dim outcome As SectionVariable.P2ScoreType
            For row = 0 To rowTotal
                For col = 0 To colTotal
                    ' outcome is assigned from score, so it carries Delta or Ratio, NFlag, the
                    ' weights and their logs, and DX, the observed statistic. Only its cells and
                    ' margins are replaced next.
                    outcome = score
                    ' Group 1 gets row successes and rowTotal - row failures, and group 2 gets col
                    ' successes and colTotal - col failures, so the group totals stay fixed.
                    outcome.T.Cell11 = row
                    outcome.T.Cell21 = CDbl(col)
                    outcome.T.Cell12 = rowTotal - row
                    outcome.T.Cell22 = CDbl(colTotal - col)
                    outcome.T.MarginsSet = 0
                    BrentSolver.FillMargins(outcome.T)
                    If testKind = 0 Then
                        ComputeDifferenceScore(outcome)
                    Else
                        ComputeRiskRatioScore(outcome)
                    End If

                    'Only outcomes at least as extreme as the observed one are added.
                    If Abs(outcome.DX) <= Abs(outcome.DY) + 0.0000000001 Then
                        ComputeJointLikelihood(outcome)
                        ' Each accepted table adds its probability under Pi1 and Pi2, computed by
                        ' ComputeJointLikelihood.
                        score.RSum = score.RSum + outcome.FY
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Sets FY to the product of the two binomial probabilities: group 1 from N1, Cell11 and
        ''' Pi1, group 2 from N2, Cell21 and Pi2. It adds their logs from ComputeBoundedTerm and
        ''' exponentiates the sum. Int truncates the counts to whole numbers first.
        ''' </summary>
        Public Sub ComputeJointLikelihood(ByRef score As SectionVariable.P2ScoreType)
            'Compute the probability of the table for the proportions Pi1 and Pi2.
            Dim logTotal As Double, logProb1 As Double, logProb2 As Double

            ' Group 1's probability uses N1 trials and Cell11 successes, with the logs stored by
            ' SumExactScores.
            Dim sampleSize As Double = Int(score.T.N1)
            Dim successes As Double = Int(score.T.Cell11)
            logProb1 = ComputeBoundedTerm(sampleSize, score.Pi1, score.LPi1, score.LQi1, successes)

            sampleSize = Int(score.T.N2)
            successes = Int(score.T.Cell21)
            logProb2 = ComputeBoundedTerm(sampleSize, score.Pi2, score.LPi2, score.LQi2, successes)
            logTotal = logProb1 + logProb2

            ' A log sum of 0 or more gives FY 1, so FY never exceeds 1. Example: two terms of
            ' -1.321 give Exp(-2.642) = 0.0712.
            If logTotal < 0.0 Then
                score.FY = Exp(logTotal)
            Else
                score.FY = 1.0
            End If

        End Sub

        ''' <summary>
        ''' Computes the two-sample statistic selected by testType into statistic; skewTerm is
        ''' written only by type 8. Types 0 and 1 are Wald-type difference tests. Types 3/103/203,
        ''' 19/119/219 and 20/120 pass the table to the score routines with NFlag 0, 1 and 2. Types
        ''' 7 and 8 solve for the constrained proportions under a ratio using PolynomialRoots. Type
        ''' 2 and any unlisted type leave statistic as passed in. hypValue is the null difference,
        ''' ratio or odds ratio.
        ''' </summary>
        Sub ComputeTestStatistic(ByRef testType As Integer, ByRef success1 As Double, ByRef fail1 As Double, ByRef success2 As Double, ByRef fail2 As Double, ByRef hypValue As Double, ByRef statistic As Double, ByRef skewTerm As Double)
            'Finds the value of the two-sample test statistic for the indicated test type.
            Dim errorFlag As Integer
            Dim scoreData As SectionVariable.P2ScoreType
            Dim dist As Double
            Dim coef(4) As Double
            Dim k As Integer, bestIndex As Integer
            Dim nTotal As Double, bestDist As Double, n1 As Double, n2 As Double, rootP1 As Double, rootP2 As Double, invRatio As Double
            Dim degree As Integer
            Dim p1 As Double, p2 As Double, q1 As Double, q2 As Double
            Dim realRoots(4) As Double, imagRoots(4) As Double
            Dim mode As Integer, tolerance As Double

            n1 = success1 + fail1
            n2 = success2 + fail2
            p1 = success1 / n1
            p2 = success2 / n2
            nTotal = n1 + n2
            Dim se As Double, varSum As Double, diff As Double, variance As Double, sdTerm As Double, numer As Double

            Select Case testType
                Case 0
                    ' Unpooled Wald statistic (p1 - p2 - hypValue)/Sqrt(p1q1/n1 + p2q2/n2). With 2
                    ' of 10, 4 of 10 and hypValue 0 this is -0.2/Sqrt(0.016 + 0.024) = -1.0. Zero
                    ' successes in either group return the marker instead.
                    diff = p1 - p2 - hypValue
                    If success1 > 0.0 And success2 > 0.0 Then
                        se = Sqrt(p1 * (1.0 - p1) / n1 + p2 * (1.0 - p2) / n2)
                        statistic = diff / se
                    Else
                        statistic = -1.7E+308
                    End If

                Case 1
                    'Continuity corrected.
                    diff = p1 - p2
                    ' Uses the same standard error as type 0. Example: 2 of 10 against 4 of 10
                    ' with hypValue 0 gives a correction of 0.1, so the statistic is (-0.2 +
                    ' 0.1)/0.2 = -0.5.
                    If success1 > 0.0 And success2 > 0.0 Then
                        se = Sqrt(p1 * (1.0 - p1) / n1 + p2 * (1.0 - p2) / n2)
                        ' The half-unit correction moves the difference toward the hypothesized value
                        ' (it took its side from the sign of that value alone, so a difference below 0
                        ' was moved away from 0). Two groups of 20 give 0.5 * (1/20 + 1/20) = 0.05.
                        If diff - hypValue < 0.0 Then
                            statistic = (diff - hypValue + 0.5 * (1.0 / n1 + 1.0 / n2)) / se
                        Else
                            statistic = (diff - hypValue - 0.5 * (1.0 / n1 + 1.0 / n2)) / se
                        End If
                    Else
                        statistic = -1.7E+308
                    End If

                ' Type 2 has no body, so statistic is returned unchanged.
                Case 2

                ' The three difference score variants share this branch and differ only in NFlag:
                ' 3 gives 0, 103 gives 1, and 203 gives 2.
                Case 3, 103, 203
                    'Score test for the difference.
                    scoreData.T.Cell11 = success1
                    scoreData.T.Cell12 = fail1
                    scoreData.T.Cell21 = success2
                    scoreData.T.Cell22 = fail2
                    scoreData.Delta = hypValue
                    Select Case testType
                        Case 3
                            scoreData.NFlag = 0
                        Case 103
                            scoreData.NFlag = 1
                        Case 203
                            scoreData.NFlag = 2
                    End Select
                    ComputeDifferenceScore(scoreData)
                    statistic = scoreData.DY

                ' Solves for the constrained p1, with p2 = p1/R and R = hypValue. N/R, -((x1 +
                ' n2)/R + x2 + n1) and x1 + x2 form the quadratic in p1, with N/R as the square
                ' term. For R = 1 it is N p^2 - (S + N)p + S, with roots S/N and 1.
                Case 7
                    'Solve the equation for the proportions under the hypothesized ratio.
                    invRatio = 1.0 / hypValue
                    degree = 2
                    coef(3) = nTotal * invRatio
                    coef(2) = -((success1 + n2) * invRatio + success2 + n1)
                    coef(1) = success1 + success2
                    mode = 1
                    tolerance = 0.0000000001
                    RationalFitFunctions.PolynomialRoots(mode, degree, tolerance, coef, realRoots, imagRoots, errorFlag)
                    ' The root kept is the one nearest the observed (p1, p2) by summed absolute
                    ' distance, among real roots in [0, 1] whose p2 = root/R lies strictly between
                    ' 0 and 1. bestDist starts at 100, above any possible distance (at most 2). In
                    ' the R = 1 example, root 1 fails the p2 < 1 test and S/N is kept.
                    bestIndex = 0
                    bestDist = 100.0
                    For k = 1 To degree
                        ' A root counts as real when its imaginary part is below 1e-7.
                        If 0.0 <= realRoots(k) And realRoots(k) <= 1.0 And Abs(imagRoots(k)) < 0.0000001 Then
                            rootP2 = realRoots(k) * invRatio
                            If 0.0 < rootP2 And rootP2 < 1.0 Then
                                dist = Abs(p1 - realRoots(k)) + Abs(p2 - realRoots(k) * invRatio)
                                If bestDist > dist Then
                                    bestDist = dist
                                    bestIndex = k
                                End If
                            End If
                        End If
                    Next k

                    ' When no root qualifies, the marker is returned.
                    If bestIndex > 0 Then
                        rootP1 = realRoots(bestIndex)
                        rootP2 = rootP1 * invRatio
                        q1 = 1.0 - rootP1
                        q2 = 1.0 - rootP2
                        ' statistic = ((x2 - n2 p2)/q2)/Sqrt(1/(varSum/R^2)). For 2 of 10 and 4 of
                        ' 10 at R = 1: p1 = p2 = 0.3, varSum = 0.4667, numerator (4 - 3)/0.7 =
                        ' 1.4286 and standard deviation 1.4639, so the statistic is 0.976. That
                        ' matches the size of the score statistics above, with the sign of group
                        ' 2's residual.
                        varSum = q1 / (n1 * rootP1) + q2 / (n2 * rootP2)
                        variance = 1.0 / (invRatio * invRatio * varSum)
                        sdTerm = Sqrt(Abs(variance))
                        numer = (success2 - n2 * rootP2) / q2
                        statistic = numer / sdTerm
                    Else
                        statistic = -1.7E+308
                    End If

                ' Type 8 repeats type 7 step for step and also returns the skewness term through
                ' skewTerm.
                Case 8
                    'Same as 7 with the skewness term.
                    invRatio = 1.0 / hypValue
                    degree = 2
                    coef(3) = nTotal * invRatio
                    coef(2) = -((success1 + n2) * invRatio + success2 + n1)
                    coef(1) = success1 + success2
                    mode = 1
                    tolerance = 0.0000000001
                    RationalFitFunctions.PolynomialRoots(mode, degree, tolerance, coef, realRoots, imagRoots, errorFlag)
                    bestIndex = 0
                    bestDist = 100.0
                    For k = 1 To degree
                        If 0.0 <= realRoots(k) And realRoots(k) <= 1.0 And Abs(imagRoots(k)) < 0.0000001 Then
                            rootP2 = realRoots(k) * invRatio
                            If 0.0 < rootP2 And rootP2 < 1.0 Then
                                dist = Abs(p1 - realRoots(k)) + Abs(p2 - realRoots(k) * invRatio)
                                If bestDist > dist Then
                                    bestDist = dist
                                    bestIndex = k
                                End If
                            End If
                        End If
                    Next k

                    If bestIndex > 0 Then
                        rootP1 = realRoots(bestIndex)
                        rootP2 = rootP1 * invRatio
                        q1 = 1.0 - rootP1
                        q2 = 1.0 - rootP2
                        varSum = q1 / (n1 * rootP1) + q2 / (n2 * rootP2)
                        variance = 1.0 / (invRatio * invRatio * varSum)
                        sdTerm = Sqrt(Abs(variance))
                        ' skewTerm = [q2(q2 - p2)/(n2 p2)^2 - q1(q1 - p1)/(n1 p1)^2]*varSum^-1.5,
                        ' with group 2 first and no division by 6. When p1 = p2 and n1 = n2 the
                        ' two parts cancel to 0.
                        skewTerm = q2 * (q2 - rootP2) / ((n2 * rootP2) ^ 2)
                        skewTerm = skewTerm - q1 * (q1 - rootP1) / ((n1 * rootP1) ^ 2)
                        skewTerm = skewTerm * (varSum ^ (-1.5))
                        numer = (success2 - n2 * rootP2) / q2
                        statistic = numer / Sqrt(variance)
                    Else
                        statistic = -1.7E+308
                    End If

                ' Score test for the ratio, with NFlag 0, 1 or 2 for 19, 119 or 219. Ratio is set
                ' to hypValue, so the marker check in ComputeRiskRatioScore sees the caller's
                ' value.
                Case 19, 119, 219
                    'Score test for the ratio.
                    scoreData.T.Cell11 = success1
                    scoreData.T.Cell12 = fail1
                    scoreData.T.Cell21 = success2
                    scoreData.T.Cell22 = fail2
                    scoreData.Ratio = hypValue
                    Select Case testType
                        Case 19
                            scoreData.NFlag = 0
                        Case 119
                            scoreData.NFlag = 1
                        Case 219
                            scoreData.NFlag = 2
                    End Select

                    ComputeRiskRatioScore(scoreData)
                    statistic = scoreData.DY

                ' The odds ratio has only NFlag 0 and 1. DY, and therefore statistic, is 0 for a
                ' non-positive hypValue.
                Case 20, 120
                    'Score test for the odds ratio.
                    scoreData.T.Cell11 = success1
                    scoreData.T.Cell12 = fail1
                    scoreData.T.Cell21 = success2
                    scoreData.T.Cell22 = fail2
                    scoreData.OddsRatio = hypValue
                    Select Case testType
                        Case 20
                            scoreData.NFlag = 0
                        Case 120
                            scoreData.NFlag = 1
                    End Select

                    ComputeOddsRatioScore(scoreData)
                    statistic = scoreData.DY

            End Select

        End Sub

        ''' <summary>
        ''' Returns the log of the probability of count successes in total trials at success
        ''' probability prob, using the caller's logs of prob and 1 - prob. Probabilities of 0 and 1
        ''' are handled exactly: prob 0 gives log 1 = 0 for no successes, and prob 1 gives 0 when
        ''' every trial succeeds. Any other count under those probabilities returns -999999, which
        ''' exponentiates to 0. An empty group returns 0, a factor of 1 in the joint likelihood.
        ''' </summary>
        Function ComputeBoundedTerm(ByRef total As Double, ByRef prob As Double, ByRef logP As Double, ByRef logQ As Double, ByRef count As Double) As Double
            'Compute the log of the binomial probability of count successes in total trials.
            'Call with logP = Log(prob) and logQ = Log(1 - prob).

            If total <= 0.0 Then
                ComputeBoundedTerm = 0.0
            ElseIf prob <= 0.0 Then
                If count <= 0.0 Then
                    ComputeBoundedTerm = 0.0
                Else
                    ' Probability is zero.
                    ComputeBoundedTerm = -999999.0
                End If
            ElseIf prob >= 1.0 Then
                If count >= total Then
                    ComputeBoundedTerm = 0.0
                Else
                    ' Probability is zero.
                    ComputeBoundedTerm = -999999.0
                End If
            Else
                Dim logComb As Double, logPower As Double
                logComb = BrentSolver.LogBinomial(total, count)
                logPower = count * logP + (total - count) * logQ
                ' Example: total 10, count 3, prob 0.3. LogBinomial contributes ln 120 = 4.787,
                ' and 3 ln 0.3 + 7 ln 0.7 = -6.109, for -1.321 in total, a probability of 0.2668.
                ComputeBoundedTerm = logComb + logPower
            End If

        End Function

        ''' <summary>
        ''' Computes a squared statistic for the ratio hypothesis from cells a, b (row 1) and c, d
        ''' (row 2), with a and c as the observed counts. When flag is 1 and pHat lies strictly
        ''' inside (0, 1), it also computes a third-moment term into derivative; otherwise
        ''' derivative is left as passed. pHat is the minus-sign root of a quadratic in the margins
        ''' and the ratio.
        ''' </summary>
        Public Sub ComputeVarianceTerm(ByRef flag As Integer, ByRef ratio As Double, ByRef cellA As Double, ByRef cellB As Double, ByRef cellC As Double, ByRef cellD As Double, ByRef statistic As Double, ByRef derivative As Double)
            'Compute the statistic for the given ratio and, when flag = 1, its third derivative term.
            Dim expected As Double, colTotal1 As Double, rowTotal1 As Double, rowTotal2 As Double, grandTotal As Double, colTotal2 As Double
            Dim pHat As Double, ratioP As Double, qHat As Double, ratioQ As Double, varSum As Double, third As Double
            Dim observed1 As Double = cellA
            Dim observed2 As Double = cellC

            rowTotal1 = cellA + cellB
            rowTotal2 = cellC + cellD
            ' colTotal1 is a + b + c and colTotal2 is c + d + a; these are the sums that enter the
            ' quadratic below.
            colTotal1 = rowTotal1 + observed2
            colTotal2 = rowTotal2 + observed1
            grandTotal = rowTotal1 + rowTotal2

            ' pHat = [R(a+b+c) + (a+c+d) - Sqrt(|(R(a+b+c) + (a+c+d))^2 - 4RN(a+c)|)]/(2N). At R =
            ' 1 the radicand is (N + S)^2 - 4NS = (N - S)^2, so pHat = S/N, the pooled proportion,
            ' whenever S < N.
            pHat = ratio * colTotal1 + colTotal2
            pHat -= Sqrt(Abs((ratio * colTotal1 + colTotal2) ^ 2 - 4 * ratio * grandTotal * (observed1 + observed2)))
            pHat /= 2 * grandTotal
            qHat = 1.0 - pHat
            expected = rowTotal1 * pHat
            ' Squared residual of cell a divided by its binomial variance at pHat; a zero expected
            ' count or zero qHat drops the division.
            statistic = observed1 - expected
            If expected > 0.0 And qHat > 0.0 Then
                statistic = statistic * statistic / (expected * qHat)
            Else
                statistic = statistic * statistic
            End If

            If qHat > 0.0 Then
                ' Multiplier 1 + n1(R - pHat)/(n2 qHat). With a = 2, b = 8, c = 4, d = 6 and R =
                ' 1: pHat 0.3, expected 3, first part 1/2.1 = 0.4762 and multiplier 2, so the
                ' statistic is 0.9524, the square of the 0.976 score statistic above.
                statistic = statistic * (1.0 + rowTotal1 * (ratio - pHat) / (rowTotal2 * qHat))
            Else
                statistic = statistic * (1.0 + rowTotal1 * (ratio - pHat))
            End If

            'Compute the 3rd derivative term.

            If flag = 1 And pHat > 0.0 And pHat < 1.0 Then
                ' ratioP = pHat/R is group 2's proportion under the ratio. derivative is
                ' varSum^-1.5 times the difference of the two third-moment parts, the same shape
                ' as skewTerm in ComputeTestStatistic type 8 but with the groups in the other
                ' order.
                ratioP = pHat / ratio
                ratioQ = 1.0 - ratioP
                varSum = qHat / (rowTotal1 * pHat) + ratioQ / (rowTotal2 * ratioP)
                third = qHat * (qHat - pHat) / ((rowTotal1 * pHat) ^ 2)
                third -= ratioQ * (ratioQ - ratioP) / ((rowTotal2 * ratioP) ^ 2)
                derivative = ((1.0 / varSum) ^ 1.5) * third
            End If

        End Sub

        ''' <summary>
        ''' Runs each selected test through FillHypothesisRow in a fixed order. In the ratio and
        ''' odds ratio sections, three fields of opts.HypothesisRow are replaced
        ''' by a first trio of values and then by a second trio. Test numbers above 100 in those
        ''' sections run with the second trio.
        ''' </summary>
        Public Sub FillPanelResults(ByRef opts As CategoryModels.ReportOptions, ByVal panel As FENBEFEN.PanelFrm)
            'Compute every requested hypothesis test and fill its row of the report.

            BrentSolver.InitTable(opts.HypothesisRow)

            ' The base null values and the four cell counts are copied from opts into
            ' HypothesisRow, which every FillHypothesisRow call receives. The section blocks below
            ' overwrite only the three null values and put the saved ones back when done.
            opts.HypothesisRow.NullDifference = opts.NullDifference
            opts.HypothesisRow.NullRatio = opts.NullRatio
            opts.HypothesisRow.NullOddsRatio = opts.NullOddsRatio
            opts.HypothesisRow.Successes1 = opts.Successes1
            opts.HypothesisRow.Failures1 = opts.Failures1
            opts.HypothesisRow.Successes2 = opts.Successes2
            opts.HypothesisRow.Failures2 = opts.Failures2
            ' Two more fields are copied across under their own names.
            opts.HypothesisRow.c0006bcc391eef26445ef58c235fbf2e0 = opts.c0006bcc391eef26445ef58c235fbf2e0
            opts.HypothesisRow.cdefd5d64f0fb4482c0bfc0f41283fdf1 = opts.cdefd5d64f0fb4482c0bfc0f41283fdf1

            Dim savedValue1 As Double, savedValue3 As Double, savedValue2 As Double
            Dim row As Integer
            Dim testNumber As Integer

            'Initialize the hypothesis probabilities.
            For row = 1 To opts.TestRowCount
                ' Every test row starts with the report alpha and the marker in Prob, Ts and
                ' Value, so a row whose test does not run keeps the marker.
                With opts.TestRows(row)
                    .Alpha = opts.TestAlpha
                    .Prob = -1.7E+308
                    .Ts = -1.7E+308
                    .Value = -1.7E+308
                End With
            Next

            ' Tests 1, 5, 9, 10, 13 and 16 are always requested, in this order, before any option
            ' is checked.
            testNumber = 1
            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
            testNumber = 5
            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
            testNumber = 9
            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
            testNumber = 10
            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
            testNumber = 13
            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
            testNumber = 16
            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)

            ' Test 21 needs three conditions. The Integer And of DoExactTests and
            ' DoExactEqualityTest must be nonzero; this is a bitwise And, so two flags of 1 pass.
            ' The difference or ratio flag must be set. At least one of the four
            ' ExactEqualityOption fields must be exactly 1.
            If (opts.DoExactTests And opts.DoExactEqualityTest) <> 0 AndAlso (opts.DoDifferenceTests Or opts.DoRatioTests) <> 0 AndAlso (opts.ExactEqualityOption1 = 1 Or opts.ExactEqualityOption2 = 1 Or opts.ExactEqualityOption3 = 1 Or opts.ExactEqualityOption4 = 1) Then
                testNumber = 21
                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
            End If

            ' Test 24 runs when odds-ratio tests are on and any of the ratio, odds or equality
            ' sections is selected.
            If opts.DoOddsRatioTests <> 0 AndAlso (opts.RatioSection Or opts.OddsSection Or opts.EqualitySection) <> 0 Then
                testNumber = 24
                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
            End If

            ' The equality, ratio and odds sections run only under DoSectionTests; the equivalence
            ' block further down is checked separately.
            If opts.DoSectionTests <> 0 Then
                'Difference section
                If opts.EqualitySection <> 0 Then
                    If opts.DoDifferenceTests <> 0 Then
                        testNumber = 41
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 49
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 55
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactDiffFM <> 0 Then
                                testNumber = 43
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactDiffMN <> 0 Then
                                testNumber = 69
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactDiffGN <> 0 Then
                                testNumber = 70
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    ' Ratio tests 42, 52 and 58 and the exact variants 71, 44 and 72 follow the
                    ' same pattern.
                    If opts.DoRatioTests <> 0 Then
                        testNumber = 42
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 52
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 58
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactRatioFM <> 0 Then
                                testNumber = 71
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactRatioMN <> 0 Then
                                testNumber = 44
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactRatioGN <> 0 Then
                                testNumber = 72
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    ' Odds-ratio tests are split by method: 81 and 82 need DoAsymptoticTests,
                    ' while 91 and 92 need DoExactTests plus their own flags.
                    If opts.DoOddsRatioTests <> 0 Then
                        If opts.DoAsymptoticTests <> 0 Then
                            testNumber = 81
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            testNumber = 82
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactOddsFM <> 0 Then
                                testNumber = 91
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactOddsMN <> 0 Then
                                testNumber = 92
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If
                End If

                'Ratio section
                If opts.RatioSection <> 0 Then
                    ' The base null values are saved before being replaced, so the odds section
                    ' and the equivalence block see them again after the restore.
                    savedValue1 = opts.HypothesisRow.NullDifference
                    savedValue2 = opts.HypothesisRow.NullRatio
                    savedValue3 = opts.HypothesisRow.NullOddsRatio
                    opts.HypothesisRow.NullDifference = opts.RatioSectionDifference1
                    opts.HypothesisRow.NullRatio = opts.RatioSectionRatio1
                    opts.HypothesisRow.NullOddsRatio = opts.RatioSectionOddsRatio1

                    ' First trio: difference 37, 50, 56 and exact 39, 65, 66; ratio 38, 53, 59 and
                    ' exact 67, 40, 68; odds 83, 84 and exact 93, 94.
                    If opts.DoDifferenceTests <> 0 Then
                        testNumber = 37
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 50
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 56
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactDiffFM <> 0 Then
                                testNumber = 39
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactDiffMN <> 0 Then
                                testNumber = 65
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactDiffGN <> 0 Then
                                testNumber = 66
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    If opts.DoRatioTests <> 0 Then
                        testNumber = 38
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 53
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 59
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactRatioFM <> 0 Then
                                testNumber = 67
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactRatioMN <> 0 Then
                                testNumber = 40
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactRatioGN <> 0 Then
                                testNumber = 68
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    If opts.DoOddsRatioTests <> 0 Then
                        If opts.DoAsymptoticTests <> 0 Then
                            testNumber = 83
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            testNumber = 84
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactOddsFM <> 0 Then
                                testNumber = 93
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactOddsMN <> 0 Then
                                testNumber = 94
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    ' Second trio; each test number is its first-trio partner plus 100, run under
                    ' the same flags.
                    opts.HypothesisRow.NullDifference = opts.RatioSectionDifference2
                    opts.HypothesisRow.NullRatio = opts.RatioSectionRatio2
                    opts.HypothesisRow.NullOddsRatio = opts.RatioSectionOddsRatio2

                    If opts.DoDifferenceTests <> 0 Then
                        testNumber = 137
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 150
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 156
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactDiffFM <> 0 Then
                                testNumber = 139
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactDiffMN <> 0 Then
                                testNumber = 165
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactDiffGN <> 0 Then
                                testNumber = 166
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    If opts.DoRatioTests <> 0 Then
                        testNumber = 138
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 153
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 159
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactRatioFM <> 0 Then
                                testNumber = 167
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactRatioMN <> 0 Then
                                testNumber = 140
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactRatioGN <> 0 Then
                                testNumber = 168
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    If opts.DoOddsRatioTests <> 0 Then
                        If opts.DoAsymptoticTests <> 0 Then
                            testNumber = 183
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            testNumber = 184
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactOddsFM <> 0 Then
                                testNumber = 193
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactOddsMN <> 0 Then
                                testNumber = 194
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    'Restore values changed above back to normal.
                    opts.HypothesisRow.NullDifference = savedValue1
                    opts.HypothesisRow.NullRatio = savedValue2
                    opts.HypothesisRow.NullOddsRatio = savedValue3
                End If
                'end ratio section

                'Odds Ratio Section
                If opts.OddsSection <> 0 Then
                    ' The odds section follows the ratio section's pattern with its own two trios.
                    ' First trio: 33, 51, 57, 35, 61, 62 for differences; 34, 54, 60, 63, 36, 64
                    ' for ratios; and 85, 86, 95, 96 for odds ratios.
                    savedValue1 = opts.HypothesisRow.NullDifference
                    savedValue2 = opts.HypothesisRow.NullRatio
                    savedValue3 = opts.HypothesisRow.NullOddsRatio
                    opts.HypothesisRow.NullDifference = opts.OddsSectionDifference1
                    opts.HypothesisRow.NullRatio = opts.OddsSectionRatio1
                    opts.HypothesisRow.NullOddsRatio = opts.OddsSectionOddsRatio1

                    If opts.DoDifferenceTests <> 0 Then
                        testNumber = 33
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 51
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 57
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactDiffFM <> 0 Then
                                testNumber = 35
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactDiffMN <> 0 Then
                                testNumber = 61
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactDiffGN <> 0 Then
                                testNumber = 62
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    If opts.DoRatioTests <> 0 Then
                        testNumber = 34
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 54
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 60
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactRatioFM <> 0 Then
                                testNumber = 63
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactRatioMN <> 0 Then
                                testNumber = 36
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactRatioGN <> 0 Then
                                testNumber = 64
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    If opts.DoOddsRatioTests <> 0 Then
                        If opts.DoAsymptoticTests <> 0 Then
                            testNumber = 85
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            testNumber = 86
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactOddsFM <> 0 Then
                                testNumber = 95
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactOddsMN <> 0 Then
                                testNumber = 96
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    ' Second odds trio, again with each number 100 above its first-trio partner.
                    opts.HypothesisRow.NullDifference = opts.OddsSectionDifference2
                    opts.HypothesisRow.NullRatio = opts.OddsSectionRatio2
                    opts.HypothesisRow.NullOddsRatio = opts.OddsSectionOddsRatio2

                    If opts.DoDifferenceTests <> 0 Then
                        testNumber = 133
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 151
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 157
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactDiffFM <> 0 Then
                                testNumber = 135
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactDiffMN <> 0 Then
                                testNumber = 161
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactDiffGN <> 0 Then
                                testNumber = 162
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    If opts.DoRatioTests <> 0 Then
                        testNumber = 134
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 154
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 160
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactRatioFM <> 0 Then
                                testNumber = 163
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactRatioMN <> 0 Then
                                testNumber = 136
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactRatioGN <> 0 Then
                                testNumber = 164
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    If opts.DoOddsRatioTests <> 0 Then
                        If opts.DoAsymptoticTests <> 0 Then
                            testNumber = 185
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            testNumber = 186
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                        If opts.DoExactTests <> 0 Then
                            If opts.DoExactOddsFM <> 0 Then
                                testNumber = 195
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                            If opts.DoExactOddsMN <> 0 Then
                                testNumber = 196
                                HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                            End If
                        End If
                    End If

                    'Restore values changed above back to normal.
                    opts.HypothesisRow.NullDifference = savedValue1
                    opts.HypothesisRow.NullRatio = savedValue2
                    opts.HypothesisRow.NullOddsRatio = savedValue3
                End If
            End If

            ' Equivalence tests run with whatever null values HypothesisRow holds at this point,
            ' which after the restores are the base ones. Difference tests: asymptotic 45, 73, 74
            ' and exact 47, 75, 76.
            If opts.EquivalenceSection <> 0 Then
                If opts.DoDifferenceTests <> 0 Then
                    If opts.DoAsymptoticTests <> 0 Then
                        testNumber = 45
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 73
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 74
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                    End If
                    If opts.DoExactTests <> 0 Then
                        If opts.DoExactDiffFM <> 0 Then
                            testNumber = 47
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                        If opts.DoExactDiffMN <> 0 Then
                            testNumber = 75
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                        If opts.DoExactDiffGN <> 0 Then
                            testNumber = 76
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                    End If
                End If

                ' Ratio asymptotic tests run in the order 77, 46, 78; the exact ones run 79, 48,
                ' 80.
                If opts.DoRatioTests <> 0 Then
                    If opts.DoAsymptoticTests <> 0 Then
                        testNumber = 77
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 46
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 78
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                    End If
                    If opts.DoExactTests <> 0 Then
                        If opts.DoExactRatioFM <> 0 Then
                            testNumber = 79
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                        If opts.DoExactRatioMN <> 0 Then
                            testNumber = 48
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                        If opts.DoExactRatioGN <> 0 Then
                            testNumber = 80
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                    End If
                End If

                ' Odds ratio: asymptotic 87 and 88, exact 89 and 90, each exact test under its own
                ' flag.
                If opts.DoOddsRatioTests <> 0 Then
                    If opts.DoAsymptoticTests <> 0 Then
                        testNumber = 87
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        testNumber = 88
                        HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                    End If
                    If opts.DoExactTests <> 0 Then
                        If opts.DoExactOddsFM <> 0 Then
                            testNumber = 89
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                        If opts.DoExactOddsMN <> 0 Then
                            testNumber = 90
                            HypothesisCalculator.FillHypothesisRow(testNumber, opts.RatioSection, opts.OddsSection, opts.EqualitySection, opts.ReservedSection, opts.HypothesisRow, opts.TestRows, panel)
                        End If
                    End If
                End If
            End If

        End Sub

    End Module
End Namespace
