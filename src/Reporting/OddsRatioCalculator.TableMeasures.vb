' Computes the statistics of one 2-by-2 table of counts, where a and b are the first row and c and
' d the second: the odds ratio, the difference of row proportions with its z test, the
' likelihood-ratio (G) test, a t-based test, Pearson chi-square and odds-ratio confidence limits.
' ComputeTableMeasures reads the four cells and Settings.Alpha from the options object, derives
' the margins and critical value, and writes every result back into that same object. The other
' two routines work only on the values passed to them. A result that cannot be formed is set to
' -1.7E+308.
Namespace Reporting
Partial Module OddsRatioCalculator

  Sub ComputeTableMeasures(ByRef D As CategoryModels.ReportOptions)
    'Purpose:
    '  This subroutine performs all of the analysis for a 2 by 2 table.
    '
    'Assumptions:
    '  1. The table has already been checked for all zeros.
    '
    'Definition of Variables:
    ' aij is the value in the first row and first column
    ' bij is the value in the first row and second column
    ' cij is the value in the second row and first column
    ' dij is the value in the second row and second column

    Dim pval As Double

    With D
      ' For Alpha = 0.05, pval = 0.975 and cmax is the two-sided normal critical value of about
      ' 1.96; Abs keeps it positive.
      pval = 1 - .Settings.Alpha / 2
      .cmax = System.Math.Abs(NormalDistribution.ComputeNormalQuantile(pval))
      .Row1 = .aij + .bij
      .Row2 = .cij + .dij
      .Col1 = .aij + .cij
      .Col2 = .bij + .dij
      .Total = .Row1 + .Row2

      .p11 = .aij / .Row1
      .p21 = .cij / .Row2

      'Odds ratio
      If (.cij <> 0.0) And (.bij <> 0.0) Then
        ' Cross-product ratio ad/(bc). For a=10, b=5, c=2, d=8 it is 80/10 = 8.
        .OddsRatio.CI.Value = .aij * .dij / (.cij * .bij)
      Else
        ' b or c is zero, so the ratio has no finite value and the marker is stored.
        .OddsRatio.CI.Value = -1.7E+308
      End If

      'Pooled proportion
      .pij = (.aij + .cij) / (.Row1 + .Row2)

      ' Each ComputeBounds call passes a numeric selector, the four cells and cmax, and names its
      ' result field last.
      ErrorMetrics.ComputeBounds(0, .aij, .bij, .cij, .dij, .cmax, .F1NN11)
      ErrorMetrics.ComputeBounds(1, .aij, .bij, .cij, .dij, .cmax, .F1N111)

      ' Standard error of p11 - p21 when both rows share the pooled proportion pij. It is zero
      ' when pij is 0 or 1, and the guard below then skips the z test.
      .varh1 = System.Math.Sqrt(.pij * (1 - .pij) / .Row1 + .pij * (1 - .pij) / .Row2)

      '################Diff Porportin 2by2 Table#################

      If (.varh1 > 0.0) Then
        ' The same z value is stored in all three fields. The tail probabilities are kept apart in
        ' H22NN11.
        .H2NN11.Lower = (.p11 - .p21) / .varh1
        .H2NN11.Upper = .H2NN11.Lower
        .H2NN11.Both = .H2NN11.Lower
        .H22NN11.Lower = NormalDistribution.NormalCdf(.H2NN11.Lower)
        .H22NN11.Upper = 1 - .H22NN11.Lower
        ' Two-sided p-value is twice the lower-tail normal area at -|z|.
        .H22NN11.Both = 2 * NormalDistribution.NormalCdf(-System.Math.Abs(.H2NN11.Lower))
      End If

      ' MI test
      If (.aij > 0.0) And (.bij > 0.0) And (.cij > 0.0) And (.dij > 0.0) Then
        ' Every cell must be positive because each term takes a logarithm. The sum of x log x over
        ' the cells, plus N log N, minus the same terms for the margins, is half the G statistic.
        .mi = (.aij * System.Math.Log(.aij)) + (.bij * System.Math.Log(.bij))
        .mi = .mi + (.cij * System.Math.Log(.cij)) + (.dij * System.Math.Log(.dij))
        .mi = .mi + (.Total * System.Math.Log(.Total))
        .mi = .mi - (.Row1 * System.Math.Log(.Row1)) - (.Row2 * System.Math.Log(.Row2))
        .mi = .mi - (.Col1 * System.Math.Log(.Col1)) - (.Col2 * System.Math.Log(.Col2))
        ' Doubling gives G, which is compared with a chi-square distribution on 1 degree of
        ' freedom.
        .mi = .mi + .mi
        .p2mi = 1 - NormalDistribution.ChiSquareCdf(.mi, 1)
      Else
        .p2mi = -1.7E+308
        .mi = -1.7E+308
      End If

      .df = .Total - 2

      ' This guard keeps the divisor inside the square root on the next line away from zero. If it
      ' fails, Q and pk keep whatever values they already held.
      If ((.Row1 * .aij * .cij) + (.Row2 * .bij * .dij)) > 0.0 Then  'Q
        .Q = (.aij * .dij) - (.bij * .cij)
        .Q = .Q * System.Math.Sqrt(System.Math.Abs(.df / .Total / ((.Row1 * .aij * .cij) + (.Row2 * .bij * .dij))))
        ' 1 - 2(F - 0.5) equals 2(1 - F), the two-tailed area beyond |Q|, using df = Total - 2.
        .pk = 1 - 2 * (NormalDistribution.CDFT(System.Math.Abs(.Q), .df) - 0.5)
      End If

      ' These bounds are only recomputed when sumadded is nonzero. Otherwise their fields are left
      ' unchanged.
      If .sumadded <> 0 Then
        ErrorMetrics.ComputeBounds(2, .aij, .bij, .cij, .dij, .cmax, .LCMH1)
        ErrorMetrics.ComputeBounds(9, .aij, .bij, .cij, .dij, .cmax, .LCMHW1)
        ErrorMetrics.ComputeBounds(3, .aij, .bij, .cij, .dij, .cmax, .UCMHW1)
        ErrorMetrics.ComputeBounds(103, .aij, .bij, .cij, .dij, .cmax, .LCMH)
        ErrorMetrics.ComputeBounds(203, .aij, .bij, .cij, .dij, .cmax, .UCMH)
        ErrorMetrics.ComputeBounds(5, .aij, .bij, .cij, .dij, .cmax, .Z2)

        ErrorMetrics.ComputeBounds(6, .aij, .bij, .cij, .dij, .cmax, .Z2C)
        ErrorMetrics.ComputeBounds(19, .aij, .bij, .cij, .dij, .cmax, .T2)
        ErrorMetrics.ComputeBounds(119, .aij, .bij, .cij, .dij, .cmax, .T2C)
        ErrorMetrics.ComputeBounds(219, .aij, .bij, .cij, .dij, .cmax, .T2MC)
        ErrorMetrics.ComputeBounds(20, .aij, .bij, .cij, .dij, .cmax, .ST2)
        ErrorMetrics.ComputeBounds(120, .aij, .bij, .cij, .dij, .cmax, .ST2C)
      End If
    End With

  End Sub

  Sub ComputeChiSquare(ByRef A As Double, _
                       ByRef B As Double, _
                       ByRef C As Double, _
                       ByRef D As Double, _
                       ByRef Test As Boundaries.Chi2TestType)
    'Purpose: Pearson chi-square test of independence for a 2 by 2 table.
    ' A and B are the first row, C and D the second row.

    Dim Col1, Col2 As Double
    Dim Total As Double = A + B + C + D
    Dim Row1 As Double = A + B
    Col1 = A + C
    Dim Row2 As Double = C + D
    Col2 = B + D

    ' An empty row or column makes the denominator zero. In that case the sentinels are stored and
    ' Decision is left unchanged.
    If (Row1 > 0.0) And (Row2 > 0.0) And (Col1 > 0.0) And (Col2 > 0.0) Then
      Test.Chi2 = (A * D - B * C) ^ 2
      ' N(ad - bc)^2/(R1 R2 C1 C2). For 10, 5, 2, 8 this is 4900*25/23400, about 5.24.
      Test.Chi2 = Test.Chi2 * Total / (Row1 * Row2 * Col1 * Col2)
      Dim P1, P2 As Double
      Test.ProbLevel = 1 - NormalDistribution.ChiSquareCdf(Test.Chi2, 1)
      If Test.ProbLevel <= Test.Alpha Then
        Test.Decision = StringTable.GetString(796544)
      Else
        Test.Decision = StringTable.GetString(1016713)
      End If
      P1 = A / Row1
      P2 = C / Row2
      ' For the same table, Value is 10/15 - 2/10, about 0.467.
      Test.Value = P1 - P2
    Else
      Test.Value = -1.7E+308
      Test.Chi2 = -1.7E+308
      Test.ProbLevel = -1.7E+308
    End If
  End Sub

  Sub ComputeOddsRatioBounds(ByRef A As Double, _
                             ByRef B As Double, _
                             ByRef C As Double, _
                             ByRef D As Double, _
                             ByRef Z As Double, _
                             ByRef LogitLimits As ConfidenceLimits.ConLimType, _
                             ByRef IterativeLimits As ConfidenceLimits.ConLimType)
    'Purpose: Confidence limits for the odds ratio of a 2 by 2 table.
    ' LogitLimits are the limits from the log odds ratio with 0.5 added to each cell.
    ' IterativeLimits are found by Newton iteration started at the logit limits.

    Dim Ac, Bc, Cc, Dc As Double
    Dim k As Integer
    Dim LogOR As Double
    Dim MaxIter As Integer
    Dim Terms As BootSettings.QuadraticTerms = Nothing
    Dim OddsRatio, Tol, SE As Double
    Dim ZSquared As Double = Z * Z

    ' Adding 0.5 to every cell keeps the logarithm and reciprocals finite when a count is zero.
    ' For 10, 5, 2, 8 the corrected ratio is 10.5/5.5/(2.5/8.5), about 6.49.
    Ac = A + 0.5
    Bc = B + 0.5
    Cc = C + 0.5
    Dc = D + 0.5
    OddsRatio = Ac / Bc / (Cc / Dc)
    LogOR = System.Math.Log(OddsRatio)
    SE = System.Math.Sqrt(1 / Ac + 1 / Bc + 1 / Cc + 1 / Dc)
    LogitLimits.Upper = System.Math.Exp(LogOR + Z * SE)
    LogitLimits.Lower = System.Math.Exp(LogOR - Z * SE)
    ' The iterative limits start equal to the logit limits, so they still hold a value if no
    ' Newton step runs.
    IterativeLimits.Upper = LogitLimits.Upper
    IterativeLimits.Lower = LogitLimits.Lower
    LogitLimits.Value = OddsRatio
    IterativeLimits.Value = OddsRatio

    Terms.Row1 = A + B
    Terms.Col1 = C + A
    Terms.Row2 = C + D
    Terms.Col2 = D + B
    Terms.Total = B + C + A + D
    MaxIter = 100
    Tol = 0.0000001

    'Lower limit
    Terms.Psi = LogitLimits.Lower
    ' Newton search for the Psi at which SumInv*(A - FitA - 0.5)^2 equals Z^2. SolveQuadraticTerms
    ' is called on each pass, and its FitA..FitD, Root and Coef outputs are read from Terms.
    For k = 1 To MaxIter
      ProportionStatistics.SolveQuadraticTerms(Terms)
      ' If any fitted cell is not positive, Psi is left as it is. The next pass then repeats the
      ' same state until MaxIter runs out.
      If (Terms.FitA > 0.0) And (Terms.FitB > 0.0) And (Terms.FitC > 0.0) And (Terms.FitD > 0.0) Then
        Terms.SumInv = 1 / Terms.FitA + 1 / Terms.FitC + 1 / Terms.FitB + 1 / Terms.FitD
        Terms.FValue = Terms.SumInv * (A - Terms.FitA - 0.5) ^ 2 - ZSquared
        If System.Math.Abs(Terms.FValue) < Tol Then
          Exit For
        End If
        Terms.Factor = 1 / (2 * (Terms.Psi - 1) ^ 2)
        Terms.Factor = Terms.Factor * (Terms.Root - Terms.Total - (Terms.Psi - 1) / Terms.Root * (Terms.Coef * (Terms.Row1 + Terms.Col1) - 2 * Terms.Row1 * Terms.Col1 * (Terms.Psi + Terms.Psi - 1)))
        Terms.DerivSum = (1 / Terms.FitC) ^ 2 + (1 / Terms.FitB) ^ 2 - (1 / Terms.FitA) ^ 2 - (1 / Terms.FitD) ^ 2
        Terms.Deriv = Terms.Factor * ((A - Terms.FitA - 0.5) ^ 2 * Terms.DerivSum - 2 * Terms.SumInv * (A - Terms.FitA - 0.5))
        ' Newton update, Psi minus F over its derivative with respect to Psi.
        Terms.Psi = Terms.Psi - Terms.FValue / Terms.Deriv
        If Terms.Psi <= 0.0 Then
          ' IterativeLimits.Lower still holds the logit lower limit here, so a negative step
          ' restarts at one tenth of it.
          Terms.Psi = IterativeLimits.Lower * 0.1
        End If
      End If
    Next k
    ' The last Psi is stored whether or not the tolerance was reached.
    IterativeLimits.Lower = Terms.Psi
    If Terms.Psi <> 1 Then
      ProportionStatistics.SolveQuadraticTerms(Terms)
    End If

    'Upper limit
    Terms.Psi = LogitLimits.Upper
    For k = 1 To MaxIter
      ProportionStatistics.SolveQuadraticTerms(Terms)
      If (Terms.FitA > 0.0) And (Terms.FitB > 0.0) And (Terms.FitC > 0.0) And (Terms.FitD > 0.0) Then
        Terms.SumInv = 1 / Terms.FitA + 1 / Terms.FitC + 1 / Terms.FitB + 1 / Terms.FitD
        ' The upper limit uses +0.5, the continuity correction on the other side of A.
        Terms.FValue = Terms.SumInv * (A - Terms.FitA + 0.5) ^ 2 - ZSquared
        If System.Math.Abs(Terms.FValue) < Tol Then
          Exit For
        End If
        Terms.Factor = 1 / (2 * (Terms.Psi - 1) ^ 2)
        Terms.Factor = Terms.Factor * (Terms.Root - Terms.Total - (Terms.Psi - 1) / Terms.Root * (Terms.Coef * (Terms.Row1 + Terms.Col1) - 2 * Terms.Row1 * Terms.Col1 * (Terms.Psi + Terms.Psi - 1)))
        Terms.DerivSum = (1 / Terms.FitC) ^ 2 + (1 / Terms.FitB) ^ 2 - (1 / Terms.FitA) ^ 2 - (1 / Terms.FitD) ^ 2
        Terms.Deriv = Terms.Factor * ((A - Terms.FitA + 0.5) ^ 2 * Terms.DerivSum - 2 * Terms.SumInv * (A - Terms.FitA + 0.5))
        Terms.Psi = Terms.Psi - Terms.FValue / Terms.Deriv
        If Terms.Psi <= 0.0 Then
          ' A negative step restarts at 1.1 times the logit upper limit.
          Terms.Psi = IterativeLimits.Upper * 1.1
        End If
      End If
    Next k
    IterativeLimits.Upper = Terms.Psi
  End Sub

End Module
End Namespace
