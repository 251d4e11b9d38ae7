' Computes confidence limits for the odds ratio of a 2x2 table of counts a, b, c, d and returns
' them through three ByRef limit structures. A closed-form pass on the log scale fills LimitsType
' and seeds MeanLimitsType, and a pass without the 0.5 correction fills VarianceLimitsType. Two
' Newton searches, one per side, then refine MeanLimitsType. Each search relies on
' ProportionStatistics.SolveQuadraticTerms to refill the cell fields of the shared Terms structure
' for each trial odds ratio.
Imports System.Math

Namespace Reporting
Partial Module OddsRatioCalculator

    Public Sub ComputeOddsRatioLimits( _
        ByRef a As Double, ByRef b As Double, _
        ByRef c As Double, ByRef d As Double, _
        ByRef Confidence As Double, _
        ByRef LimitsType As ConfidenceLimits.ConLimType, _
        ByRef MeanLimitsType As ConfidenceLimits.ConLimType, _
        ByRef VarianceLimitsType As ConfidenceLimits.ConLimType)
        'This routine calculates the confidence limits
        ' for the odds ratio of a 2x2 table.
        Dim X1, X2, N1, N2 As Double
        Dim Y1, Y2, M1, M2 As Double
        Dim Ratio, RatioUncorrected As Double
        Dim LogRatio, LogRatioUncorrected As Double
        Dim StdErr, StdErrUncorrected As Double
        Dim Iter, MaxIter As Integer
        Dim Tolerance As Double
        Dim Terms As BootSettings.QuadraticTerms
        Dim Term As Double

        ' Confidence acts as a normal multiplier, not a percentage; its square is the target that
        ' each residual below must reach.
        Term = Confidence * Confidence

        'Find limits and value for the odds ratio
        X1 = a + 0.5
        N1 = b + 0.5
        X2 = c + 0.5
        N2 = d + 0.5
        ' Adding 0.5 to every cell keeps the ratio and standard error finite when a count is zero.
        ' Example: a=10, b=20, c=5, d=25 gives (10.5/20.5)/(5.5/25.5) ≈ 2.375 and standard error ≈
        ' 0.604, so Confidence 1.96 gives limits ≈ 0.727 and 7.76.
        Ratio = X1 / N1 / (X2 / N2)
        LogRatio = Log(Ratio)
        StdErr = Sqrt((1 / X1) + (1 / N1) + (1 / X2) + (1 / N2))
        LimitsType.Upper = Exp(LogRatio + (Confidence * StdErr))
        LimitsType.Lower = Exp(LogRatio - (Confidence * StdErr))
        ' These closed-form bounds stay in MeanLimitsType until each search finishes, and serve as
        ' the restart base when a step goes nonpositive.
        MeanLimitsType.Upper = LimitsType.Upper
        MeanLimitsType.Lower = LimitsType.Lower
        LimitsType.Value = Ratio
        MeanLimitsType.Value = Ratio

        ' Every count must be positive, since a zero would divide by zero; otherwise all three
        ' fields are 0.
        If (a > 0 And b > 0 And c > 0 And d > 0) Then
            Y1 = a
            M1 = b
            Y2 = c
            M2 = d
            RatioUncorrected = Y1 / M1 / (Y2 / M2)
            LogRatioUncorrected = Log(RatioUncorrected)
            StdErrUncorrected = Sqrt((1 / Y1) + (1 / M1) + (1 / Y2) + (1 / M2))
            VarianceLimitsType.Upper = Exp(LogRatioUncorrected + (Confidence * StdErrUncorrected))
            VarianceLimitsType.Lower = Exp(LogRatioUncorrected - (Confidence * StdErrUncorrected))
            VarianceLimitsType.Value = RatioUncorrected
        Else
            VarianceLimitsType.Upper = 0
            VarianceLimitsType.Lower = 0
            VarianceLimitsType.Value = 0
        End If

        'Calculate the iterative confidence limits for the odds ratio.
        Terms.RowTotal1 = a + b
        Terms.ColTotal1 = c + a
        Terms.RowTotal2 = c + d
        Terms.ColTotal2 = d + b
        Terms.GrandTotal = b + c + a + d
        MaxIter = 100
        Tolerance = 0.0000001

        'Lower limit
        Terms.OddsRatio = LimitsType.Lower
        ' The residual is zero when the sum of reciprocal fitted cells times the squared gap
        ' between a and CellA, shifted by 0.5, equals Confidence squared. The search stops below
        ' Tolerance or after 100 passes, and a pass with any nonpositive fitted cell changes
        ' nothing.
        For Iter = 1 To MaxIter
            ProportionStatistics.SolveQuadraticTerms(Terms)
            If (Terms.CellA > 0 And Terms.CellC > 0 And Terms.CellB > 0 And Terms.CellD > 0) Then
                Terms.VarianceSum = (1 / Terms.CellA) + (1 / Terms.CellB) + (1 / Terms.CellC) + (1 / Terms.CellD)
                Terms.Residual = Terms.VarianceSum * (a - Terms.CellA - 0.5) ^ 2 - Term
                If Abs(Terms.Residual) < Tolerance Then
                    Exit For
                End If
                ' Dividing by (OddsRatio - 1) squared makes the slope infinite at a trial value of
                ' exactly 1.
                Terms.Slope = 1 / (2 * ((Terms.OddsRatio - 1) ^ 2))
                Terms.Slope = Terms.Slope * (Terms.Root - Terms.GrandTotal - (Terms.OddsRatio - 1) / Terms.Root * (Terms.Coefficient * (Terms.RowTotal1 + Terms.ColTotal1) - 2 * Terms.RowTotal1 * Terms.ColTotal1 * (Terms.OddsRatio + Terms.OddsRatio - 1)))
                Terms.SquaredSum = ((1 / Terms.CellB) ^ 2) + ((1 / Terms.CellC) ^ 2) - ((1 / Terms.CellA) ^ 2) - ((1 / Terms.CellD) ^ 2)
                Terms.Derivative = Terms.Slope * (((a - Terms.CellA - 0.5) ^ 2) * Terms.SquaredSum - 2 * Terms.VarianceSum * (a - Terms.CellA - 0.5))
                Terms.OddsRatio = Terms.OddsRatio - Terms.Residual / Terms.Derivative
                If (Terms.OddsRatio <= 0) Then
                    ' One tenth of the closed-form lower limit, still held in
                    ' MeanLimitsType.Lower.
                    Terms.OddsRatio = MeanLimitsType.Lower * 0.1
                End If
            End If
        Next Iter
        ' The last trial value is stored whether or not the tolerance was met.
        MeanLimitsType.Lower = Terms.OddsRatio
        If (Terms.OddsRatio <> 1) Then
            ProportionStatistics.SolveQuadraticTerms(Terms)
        End If

        'Upper limit
        Terms.OddsRatio = LimitsType.Upper
        ' Mirrors the lower search with the 0.5 shift reversed, starting from the closed-form
        ' upper limit.
        For Iter = 1 To MaxIter
            ProportionStatistics.SolveQuadraticTerms(Terms)
            If (Terms.CellA > 0 And Terms.CellC > 0 And Terms.CellB > 0 And Terms.CellD > 0) Then
                Terms.VarianceSum = (1 / Terms.CellA) + (1 / Terms.CellB) + (1 / Terms.CellC) + (1 / Terms.CellD)
                Terms.Residual = Terms.VarianceSum * (a - Terms.CellA + 0.5) ^ 2 - Term
                If Abs(Terms.Residual) < Tolerance Then
                    Exit For
                End If
                Terms.Slope = 1 / (2 * ((Terms.OddsRatio - 1) ^ 2))
                Terms.Slope = Terms.Slope * (Terms.Root - Terms.GrandTotal - (Terms.OddsRatio - 1) / Terms.Root * (Terms.Coefficient * (Terms.RowTotal1 + Terms.ColTotal1) - 2 * Terms.RowTotal1 * Terms.ColTotal1 * (Terms.OddsRatio + Terms.OddsRatio - 1)))
                Terms.SquaredSum = ((1 / Terms.CellB) ^ 2) + ((1 / Terms.CellC) ^ 2) - ((1 / Terms.CellA) ^ 2) - ((1 / Terms.CellD) ^ 2)
                Terms.Derivative = Terms.Slope * (((a - Terms.CellA + 0.5) ^ 2) * Terms.SquaredSum - 2 * Terms.VarianceSum * (a - Terms.CellA + 0.5))
                Terms.OddsRatio = Terms.OddsRatio - Terms.Residual / Terms.Derivative
                If (Terms.OddsRatio <= 0) Then
                    ' 1.1 times the closed-form upper limit, still held in MeanLimitsType.Upper.
                    Terms.OddsRatio = MeanLimitsType.Upper * 1.1
                End If
            End If
        Next Iter
        MeanLimitsType.Upper = Terms.OddsRatio
    End Sub

End Module
End Namespace
