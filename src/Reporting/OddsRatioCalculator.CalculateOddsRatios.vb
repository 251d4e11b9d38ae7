' Computes proportions, odds-ratio estimates with confidence intervals and risk-ratio limits for
' one 2×2 table of counts N11, N12, N21 and N22, writing every result back into the record passed
' in. One critical value derived from NCI_Alpha is used by every interval. Log-scale limits on
' corrected counts become the starting points for two Newton iterations, which refine the
' odds-ratio limits and then give risk-ratio limits. After that, the Exact_Table helpers run in a
' fixed order, each reading fields the previous one filled. When Exact_Option is 1, exact limits
' and a Mantel-Haenszel interval are added.
Namespace Reporting
Partial Module OddsRatioCalculator

    Public Sub CalculateOddsRatios(ByRef d As DataRecords.ColorSetting)

        ' Each proportion is written only when its denominator is positive. Otherwise the field
        ' keeps whatever value it held before the call.
        If d.N11 + d.N21 > 0 Then
            d.Treatment1_Proportion = d.N11 / (d.N11 + d.N21)
        End If
        If d.N12 + d.N22 > 0 Then
            d.Treatment2_Proportion = d.N22 / (d.N12 + d.N22)
        End If
        If d.N11 + d.N12 > 0 Then
            d.Row1_Proportion = d.N11 / (d.N11 + d.N12)
        End If
        If d.N21 + d.N22 > 0 Then
            d.Row2_Proportion = d.N22 / (d.N21 + d.N22)
        End If
        If d.N11 + d.N12 + d.N21 + d.N22 > 0 Then
            d.Group_Prevalence = (d.N11 + d.N21) / (d.N11 + d.N12 + d.N21 + d.N22)
        End If
        ' Without this guard, a Treatment2_Proportion of exactly 1 would make the denominator
        ' zero.
        If d.Treatment2_Proportion <> 1 Then
            d.Proportion_Ratio = d.Treatment1_Proportion / (1 - d.Treatment2_Proportion)
        End If

        Dim cellA As Double
        Dim cellB As Double
        Dim cellC As Double
        Dim zSquared As Double
        Dim cellD As Double
        Dim zeroAdjust As Double
        Dim proportionLimit As Double
        Dim iter As Integer
        Dim maxIter As Integer
        Dim terms As BootSettings.QuadraticTerms
        Dim tolerance As Double
        Dim h11 As Double
        Dim h12 As Double
        Dim h21 As Double
        Dim h22 As Double
        Dim norm As Double
        Dim alpha2 As Double = d.NCI_Alpha / 2

        ' Abs makes norm positive whichever tail the quantile comes from, so every interval below
        ' is formed as estimate minus or plus norm times SE.
        norm = Math.Abs(NormalDistribution.ComputeNormalQuantile(alpha2))
        zSquared = norm * norm

        ' A correction of 0 is replaced by 0.5, so the setting can't switch the correction off.
        zeroAdjust = d.Zero_Cell_Correction
        If zeroAdjust = 0 Then
            zeroAdjust = 0.5
        End If

        ' For counts 10, 0, 5, 5 with the 0.5 correction, the cells are 10.5, 0.5, 5.5 and 5.5.
        ' The odds are 21 and 1, the ratio is 21 and its log is about 3.045.
        cellA = d.N11 + zeroAdjust
        cellB = d.N12 + zeroAdjust
        cellC = d.N21 + zeroAdjust
        cellD = d.N22 + zeroAdjust

        d.TLB_Odds_Group1 = cellA / cellB
        d.TLB_Odds_Group2 = cellC / cellD
        d.TLB_Sampling_Distribution = d.TLB_Odds_Group1 / d.TLB_Odds_Group2
        d.TLB_ln_Sampling_Distribution = Math.Log(d.TLB_Sampling_Distribution)
        ' For the 10, 0, 5, 5 example this SE is sqrt(0.095 + 2 + 0.182 + 0.182), or about 1.568.
        ' The interval is formed on the log scale and then exponentiated.
        d.TLB_SE_ln_Proportion_Ratio = Math.Sqrt(1 / cellA + 1 / cellB + 1 / cellC + 1 / cellD)
        d.TLB_Z_Value = d.TLB_ln_Sampling_Distribution / d.TLB_SE_ln_Proportion_Ratio
        d.TLB_Upper_Limit_ln_Proportion_Ratio = d.TLB_ln_Sampling_Distribution + norm * d.TLB_SE_ln_Proportion_Ratio
        d.TLB_Lower_Limit_ln_Proportion_Ratio = d.TLB_ln_Sampling_Distribution - norm * d.TLB_SE_ln_Proportion_Ratio
        d.TLB_Upper_Limit_Proportion_Ratio = System.Math.Exp(d.TLB_Upper_Limit_ln_Proportion_Ratio)
        d.TLB_Lower_Limit_Proportion_Ratio = System.Math.Exp(d.TLB_Lower_Limit_ln_Proportion_Ratio)
        ' The TLBP fields keep the uncorrected log-scale limits, because the TLB limit fields are
        ' later overwritten by the iterated values.
        d.TLBP_Upper_Limit_Proportion_Ratio = d.TLB_Upper_Limit_Proportion_Ratio
        d.TLBP_Lower_Limit_Proportion_Ratio = d.TLB_Lower_Limit_Proportion_Ratio

        ' -1.7E+308 is written first, so it remains in every field whenever the all-positive guard
        ' below skips the computation.
        d.Odds_Ratio_Wald.Lower = -1.7E+308
        d.Odds_Ratio_Wald.Upper = -1.7E+308
        d.Odds_Ratio_Wald.SE = -1.7E+308
        d.Odds_Ratio_Wald.Value = -1.7E+308

        If d.N11 > 0 And d.N12 > 0 And d.N21 > 0 And d.N22 > 0 Then

            d.Odds_Ratio_Wald.Value = d.N11 / d.N12 * d.N22 / d.N21
            ' SE is the odds ratio times the log-scale SE, which puts the interval on the ratio
            ' scale. A lower limit that falls below zero is clamped to 0.
            d.Odds_Ratio_Wald.SE = d.Odds_Ratio_Wald.Value * Math.Sqrt(1 / d.N11 + 1 / d.N12 + 1 / d.N21 + 1 / d.N22)
            d.Odds_Ratio_Wald.Lower = d.Odds_Ratio_Wald.Value - Math.Abs(norm) * d.Odds_Ratio_Wald.SE
            d.Odds_Ratio_Wald.Upper = d.Odds_Ratio_Wald.Value + Math.Abs(norm) * d.Odds_Ratio_Wald.SE

            If d.Odds_Ratio_Wald.Lower < 0 Then
                d.Odds_Ratio_Wald.Lower = 0
            End If

        End If

        d.Odds_Ratio_Wald_Adjusted.Lower = -1.7E+308
        d.Odds_Ratio_Wald_Adjusted.Upper = -1.7E+308
        d.Odds_Ratio_Wald_Adjusted.SE = -1.7E+308
        d.Odds_Ratio_Wald_Adjusted.Value = -1.7E+308

        ' Int floors each count and 0.5 is added whether or not any cell is zero. Non-negative
        ' counts therefore give positive cells, so this estimate needs no guard. For 10, 0, 5, 5
        ' the value is 10.5/0.5*5.5/5.5 = 21.
        h11 = Int(d.N11) + 0.5
        h12 = Int(d.N12) + 0.5
        h21 = Int(d.N21) + 0.5
        h22 = Int(d.N22) + 0.5

        d.Odds_Ratio_Wald_Adjusted.Value = h11 / h12 * h22 / h21
        d.Odds_Ratio_Wald_Adjusted.SE = d.Odds_Ratio_Wald_Adjusted.Value * Math.Sqrt(1 / h11 + 1 / h12 + 1 / h21 + 1 / h22)
        d.Odds_Ratio_Wald_Adjusted.Lower = d.Odds_Ratio_Wald_Adjusted.Value - Math.Abs(norm) * d.Odds_Ratio_Wald_Adjusted.SE
        d.Odds_Ratio_Wald_Adjusted.Upper = d.Odds_Ratio_Wald_Adjusted.Value + Math.Abs(norm) * d.Odds_Ratio_Wald_Adjusted.SE
        If d.Odds_Ratio_Wald_Adjusted.Lower < 0 Then
            d.Odds_Ratio_Wald_Adjusted.Lower = 0
        End If

        d.Odds_Ratio_Logit.Lower = -1.7E+308
        d.Odds_Ratio_Logit.Upper = -1.7E+308
        d.Odds_Ratio_Logit.SE = -1.7E+308
        d.Odds_Ratio_Logit.Value = -1.7E+308

        If d.N11 > 0 And d.N12 > 0 And d.N21 > 0 And d.N22 > 0 Then

            ' Value stays on the log scale until both limits are formed, and is exponentiated only
            ' at the end. Exponentiating it earlier would shift the limits.
            d.Odds_Ratio_Logit.Value = Math.Log(d.N11 / d.N12 * d.N22 / d.N21)
            d.Odds_Ratio_Logit.SE = Math.Sqrt(1 / d.N11 + 1 / d.N12 + 1 / d.N21 + 1 / d.N22)
            d.Odds_Ratio_Logit.Lower = d.Odds_Ratio_Logit.Value - Math.Abs(norm) * d.Odds_Ratio_Logit.SE
            d.Odds_Ratio_Logit.Upper = d.Odds_Ratio_Logit.Value + Math.Abs(norm) * d.Odds_Ratio_Logit.SE
            d.Odds_Ratio_Logit.Lower = System.Math.Exp(d.Odds_Ratio_Logit.Lower)

            ' A log upper limit of 100 or more is reported as 99999 instead of being
            ' exponentiated.
            If d.Odds_Ratio_Logit.Upper < 100 Then
                d.Odds_Ratio_Logit.Upper = System.Math.Exp(d.Odds_Ratio_Logit.Upper)
            Else
                d.Odds_Ratio_Logit.Upper = 99999
            End If

            d.Odds_Ratio_Logit.Value = System.Math.Exp(d.Odds_Ratio_Logit.Value)

        End If

        d.Odds_Ratio_Logit_Adjusted.Lower = -1.7E+308
        d.Odds_Ratio_Logit_Adjusted.Upper = -1.7E+308
        d.Odds_Ratio_Logit_Adjusted.SE = -1.7E+308
        d.Odds_Ratio_Logit_Adjusted.Value = -1.7E+308

        h11 = Int(d.N11) + 0.5
        h12 = Int(d.N12) + 0.5
        h21 = Int(d.N21) + 0.5
        h22 = Int(d.N22) + 0.5

        d.Odds_Ratio_Logit_Adjusted.Value = Math.Log(h11 / h12 * h22 / h21)
        d.Odds_Ratio_Logit_Adjusted.SE = Math.Sqrt(1 / h11 + 1 / h12 + 1 / h21 + 1 / h22)
        d.Odds_Ratio_Logit_Adjusted.Lower = d.Odds_Ratio_Logit_Adjusted.Value - Math.Abs(norm) * d.Odds_Ratio_Logit_Adjusted.SE
        d.Odds_Ratio_Logit_Adjusted.Upper = d.Odds_Ratio_Logit_Adjusted.Value + Math.Abs(norm) * d.Odds_Ratio_Logit_Adjusted.SE
        d.Odds_Ratio_Logit_Adjusted.Lower = System.Math.Exp(d.Odds_Ratio_Logit_Adjusted.Lower)

        If d.Odds_Ratio_Logit_Adjusted.Upper < 100 Then
            d.Odds_Ratio_Logit_Adjusted.Upper = System.Math.Exp(d.Odds_Ratio_Logit_Adjusted.Upper)
        Else
            d.Odds_Ratio_Logit_Adjusted.Upper = 99999
        End If

        d.Odds_Ratio_Logit_Adjusted.Value = System.Math.Exp(d.Odds_Ratio_Logit_Adjusted.Value)

        ' These margins stay fixed for both iterations and for the risk-ratio conversions below.
        terms.Row1Total = d.N11 + d.N12
        terms.Col1Total = d.N21 + d.N11
        terms.Row2Total = d.N21 + d.N22
        terms.Col2Total = d.N22 + d.N12
        terms.Total = d.N12 + d.N21 + d.N11 + d.N22

        If d.N21 > 0 Then
            ' This equals (N11/Row1Total) divided by (N21/Row2Total). With N21 zero it is not
            ' written.
            d.Risk_Ratio = d.N11 * terms.Row2Total / (d.N21 * terms.Row1Total)
        End If

        ' Each iteration stops once the equation's residual is below tolerance or after maxIter
        ' passes. The last iterate is kept either way.
        maxIter = 100
        tolerance = 0.0000001

        ' Lower limit
        terms.OddsRatio = d.TLB_Lower_Limit_Proportion_Ratio
        ' Newton's method on the odds ratio, starting from the corrected log-scale lower limit.
        ' After SolveQuadraticTerms updates terms, the Fitted cells are read. The loop looks for
        ' the odds ratio at which ReciprocalSum times (N11 - Fitted11 - 0.5)^2 equals zSquared.
        ' The -0.5 continuity term is used for the lower side.
        For iter = 1 To maxIter
            ProportionStatistics.SolveQuadraticTerms(terms)
            ' If any fitted cell is not positive, the pass changes nothing. Later passes then
            ' re-solve at the same OddsRatio until maxIter is reached.
            If terms.Fitted11 > 0 And terms.Fitted21 > 0 And terms.Fitted12 > 0 And terms.Fitted22 > 0 Then
                terms.ReciprocalSum = 1 / terms.Fitted11 + 1 / terms.Fitted12 + 1 / terms.Fitted21 + 1 / terms.Fitted22
                terms.FunctionValue = terms.ReciprocalSum * (d.N11 - terms.Fitted11 - 0.5) ^ 2 - zSquared
                If Math.Abs(terms.FunctionValue) < tolerance Then
                    Exit For
                End If
                ' DerivativeFactor and ReciprocalSquareSum combine through the chain rule to give
                ' the derivative of FunctionValue with respect to OddsRatio, which Newton's step
                ' needs.
                terms.DerivativeFactor = 1 / (2 * (terms.OddsRatio - 1) ^ 2)
                terms.DerivativeFactor = terms.DerivativeFactor * (terms.RootTerm - terms.Total - (terms.OddsRatio - 1) / terms.RootTerm * (terms.Coefficient * (terms.Row1Total + terms.Col1Total) - 2 * terms.Row1Total * terms.Col1Total * (terms.OddsRatio + terms.OddsRatio - 1)))
                terms.ReciprocalSquareSum = (1 / terms.Fitted12) ^ 2 + (1 / terms.Fitted21) ^ 2 - (1 / terms.Fitted11) ^ 2 - (1 / terms.Fitted22) ^ 2
                terms.Derivative = terms.DerivativeFactor * ((d.N11 - terms.Fitted11 - 0.5) ^ 2 * terms.ReciprocalSquareSum - 2 * terms.ReciprocalSum * (d.N11 - terms.Fitted11 - 0.5))
                terms.OddsRatio = terms.OddsRatio - terms.FunctionValue / terms.Derivative
                ' A step to a non-positive odds ratio is replaced by one tenth of the starting
                ' limit. d.TLB_Lower_Limit_Proportion_Ratio still holds that start here, because
                ' it is overwritten only after the loop.
                If terms.OddsRatio <= 0 Then
                    terms.OddsRatio = d.TLB_Lower_Limit_Proportion_Ratio * 0.1
                End If
            End If
        Next iter

        ' The cells are re-solved at the final odds ratio so the fitted cells match it, then
        ' converted to a risk ratio with the observed margins. An odds ratio of exactly 1 maps
        ' directly to a risk ratio of 1.
        d.TLB_Lower_Limit_Proportion_Ratio = terms.OddsRatio
        If terms.OddsRatio <> 1 Then
            ProportionStatistics.SolveQuadraticTerms(terms)
            If terms.Fitted21 > 0 And terms.Row1Total > 0 Then
                d.Risk_Ratio_Lower = terms.Fitted11 * terms.Row2Total / (terms.Fitted21 * terms.Row1Total)
            End If
        Else
            d.Risk_Ratio_Lower = 1
        End If

        ' Upper limit
        terms.OddsRatio = d.TLB_Upper_Limit_Proportion_Ratio
        ' Mirrors the lower-limit loop, with two differences: the continuity term is +0.5, and a
        ' non-positive step restarts at 1.1 times the starting upper limit.
        For iter = 1 To maxIter
            ProportionStatistics.SolveQuadraticTerms(terms)
            If terms.Fitted11 > 0 And terms.Fitted21 > 0 And terms.Fitted12 > 0 And terms.Fitted22 > 0 Then
                terms.ReciprocalSum = 1 / terms.Fitted11 + 1 / terms.Fitted12 + 1 / terms.Fitted21 + 1 / terms.Fitted22
                terms.FunctionValue = terms.ReciprocalSum * (d.N11 - terms.Fitted11 + 0.5) ^ 2 - zSquared
                If Math.Abs(terms.FunctionValue) < tolerance Then
                    Exit For
                End If
                terms.DerivativeFactor = 1 / (2 * (terms.OddsRatio - 1) ^ 2)
                terms.DerivativeFactor = terms.DerivativeFactor * (terms.RootTerm - terms.Total - (terms.OddsRatio - 1) / terms.RootTerm * (terms.Coefficient * (terms.Row1Total + terms.Col1Total) - 2 * terms.Row1Total * terms.Col1Total * (terms.OddsRatio + terms.OddsRatio - 1)))
                terms.ReciprocalSquareSum = (1 / terms.Fitted12) ^ 2 + (1 / terms.Fitted21) ^ 2 - (1 / terms.Fitted11) ^ 2 - (1 / terms.Fitted22) ^ 2
                terms.Derivative = terms.DerivativeFactor * ((d.N11 - terms.Fitted11 + 0.5) ^ 2 * terms.ReciprocalSquareSum - 2 * terms.ReciprocalSum * (d.N11 - terms.Fitted11 + 0.5))
                terms.OddsRatio = terms.OddsRatio - terms.FunctionValue / terms.Derivative
                If terms.OddsRatio <= 0 Then
                    terms.OddsRatio = d.TLB_Upper_Limit_Proportion_Ratio * 1.1
                End If
            End If
        Next iter

        ' The upper limit is overwritten only here, so the restart value inside the loop still
        ' refers to the log-scale start.
        d.TLB_Upper_Limit_Proportion_Ratio = terms.OddsRatio
        If terms.OddsRatio <> 1 Then
            ProportionStatistics.SolveQuadraticTerms(terms)
            If terms.Fitted21 > 0 And terms.Row1Total > 0 Then
                d.Risk_Ratio_Upper = terms.Fitted11 * terms.Row2Total / (terms.Fitted21 * terms.Row1Total)
            End If
        Else
            d.Risk_Ratio_Upper = 1
        End If

        ' The counts are copied into both the table cells and Counts, because the helpers below
        ' read different members.
        d.Exact_Table.Cell11 = d.N11
        d.Exact_Table.Cell12 = d.N12
        d.Exact_Table.Cell21 = d.N21
        d.Exact_Table.Cell22 = d.N22
        d.Exact_Table.Counts.Cell11 = d.N11
        d.Exact_Table.Counts.Cell12 = d.N12
        d.Exact_Table.Counts.Cell21 = d.N21
        d.Exact_Table.Counts.Cell22 = d.N22
        d.Exact_Table.NCI_Alpha = d.NCI_Alpha

        ' This must run first, since its Results.Difference seeds the hypothesis value of both
        ' tests before ComputeTestLimits uses them.
        IntervalHelpers.ComputeTableStatistics(d.Exact_Table)

        d.Exact_Table.Lower_Test.HypoValue = d.Exact_Table.Results.Difference
        d.Exact_Table.Upper_Test.HypoValue = d.Exact_Table.Results.Difference

        IntervalHelpers.ComputeTestLimits(d.Exact_Table.Settings, d.Exact_Table.Counts, d.Exact_Table.Lower_Test, d.Exact_Table.Upper_Test)

        ' Limits are computed for Cell12 out of Cell12 + Cell21, the two off-diagonal cells.
        ProportionStatistics.ComputeProportionLimits(0, d.Exact_Table.Counts.Cell12, d.Exact_Table.Counts.Cell12 + d.Exact_Table.Counts.Cell21, d.Exact_Table.NCI_Alpha, proportionLimit, d.Exact_Table.Proportion_Limits)

        ' The first argument, 0 or 1, selects which group's limits are written, into Group1_Limits
        ' or Group2_Limits respectively.
        IntervalHelpers.ComputeGroupLimits(0, d.Exact_Table.Counts.Cell12, d.Exact_Table.Counts.Cell21, d.Exact_Table.NCI_Alpha, d.Exact_Table.Group1_Limits)
        IntervalHelpers.ComputeGroupLimits(1, d.Exact_Table.Counts.Cell12, d.Exact_Table.Counts.Cell21, d.Exact_Table.NCI_Alpha, d.Exact_Table.Group2_Limits)

        If d.Exact_Option = 1 Then

            ' Exact limits come from BrentSolver. The point estimate is taken from the
            ' 0.5-adjusted logit value, and SE is set to -1.7E+308.
            BrentSolver.ExactOddsRatioLimits(d.NCI_Alpha, d.N11, d.N12, d.N21, d.N22, d.Odds_Ratio_Exact.Lower, d.Odds_Ratio_Exact.Upper)
            d.Odds_Ratio_Exact.Value = d.Odds_Ratio_Logit_Adjusted.Value
            d.Odds_Ratio_Exact.SE = -1.7E+308

            ' The Mantel-Haenszel fields are reset and computed only when Exact_Option is 1.
            ' Otherwise they keep their earlier contents.
            d.Odds_Ratio_Mantel_Haenszel.Lower = -1.7E+308
            d.Odds_Ratio_Mantel_Haenszel.Upper = -1.7E+308
            d.Odds_Ratio_Mantel_Haenszel.SE = -1.7E+308
            d.Odds_Ratio_Mantel_Haenszel.Value = -1.7E+308

            If d.N11 > 0 And d.N12 > 0 And d.N21 > 0 And d.N22 > 0 Then

                d.Odds_Ratio_Mantel_Haenszel.Value = Math.Log(d.N11 / d.N12 * d.N22 / d.N21)

                ' cellA to cellD are reused here as N11+N22, N21+N12, N11*N22 and N21*N12. The
                ' corrected counts they held are no longer needed after the log-scale SE.
                cellA = d.N11 + d.N22
                cellB = d.N21 + d.N12
                cellC = d.N11 * d.N22
                cellD = d.N21 * d.N12

                ' This is the variance of the log odds ratio built from those sums and products.
                ' For counts 10, 5, 5, 10 it is 20/200 + 1500/5000 + 10/50 = 0.6, giving an SE of
                ' about 0.775 around ln 4 ≈ 1.386.
                d.Odds_Ratio_Mantel_Haenszel.SE = cellA / (2 * cellC) + (cellA * cellD + cellB * cellC) / (2 * cellC * cellD) + cellB * cellD / (2 * cellD * cellD)
                d.Odds_Ratio_Mantel_Haenszel.SE = Math.Sqrt(d.Odds_Ratio_Mantel_Haenszel.SE)
                d.Odds_Ratio_Mantel_Haenszel.Lower = d.Odds_Ratio_Mantel_Haenszel.Value - Math.Abs(norm) * d.Odds_Ratio_Mantel_Haenszel.SE
                d.Odds_Ratio_Mantel_Haenszel.Upper = d.Odds_Ratio_Mantel_Haenszel.Value + Math.Abs(norm) * d.Odds_Ratio_Mantel_Haenszel.SE
                d.Odds_Ratio_Mantel_Haenszel.Lower = System.Math.Exp(d.Odds_Ratio_Mantel_Haenszel.Lower)

                ' The same cap as the logit intervals applies: a log upper limit of 100 or more
                ' becomes 99999.
                If d.Odds_Ratio_Mantel_Haenszel.Upper < 100 Then
                    d.Odds_Ratio_Mantel_Haenszel.Upper = System.Math.Exp(d.Odds_Ratio_Mantel_Haenszel.Upper)
                Else
                    d.Odds_Ratio_Mantel_Haenszel.Upper = 99999
                End If

                d.Odds_Ratio_Mantel_Haenszel.Value = System.Math.Exp(d.Odds_Ratio_Mantel_Haenszel.Value)

            End If

        End If

    End Sub

End Module
End Namespace
