Namespace Reporting
Partial Module CurveFitRoutines

    ''' <summary>A fit report's own evaluation of its fit at the row fit.Row (its residuals, or its fitted value).</summary>
    Delegate Sub FitStep(ByRef fit As FitModels.CFitType)

    ''' <summary>
    ''' The sum of squares of a fit at its current parameters: each row's residual (residuals, the
    ''' report's ComputeResiduals), their count in NumNmObs, their sum of squares in SSError and the
    ''' corrected total of the transformed response in CtotalSS, as the rational fit's EvaluateFit
    ''' sums them; for the analysis of variance, the uncorrected total in TotalSS, the mean's sum of
    ''' squares in MeanSS and the model's about the mean in ModelSS.
    ''' </summary>
    Sub SumResidualSquares(ByRef fit As FitModels.CFitType, ByVal residuals As FitStep)
        Dim sum As Double = 0, squares As Double = 0
        fit.FPT.SSError = 0
        fit.FPT.NumNmObs = 0
        fit.FPT.CantCompute = 0
        For fit.Row = 1 To fit.FPT.NumObs
            If fit.Row Mod 50 = 0 Then ProgressReporter.DoEvents()
            residuals(fit)
            If fit.ResidTran(fit.Row) = Missing Then Continue For
            fit.FPT.NumNmObs += 1
            fit.FPT.SSError += fit.ResidTran(fit.Row) * fit.ResidTran(fit.Row)
            sum += fit.YTran(fit.Row)
            squares += fit.YTran(fit.Row) * fit.YTran(fit.Row)
        Next fit.Row
        If fit.FPT.NumNmObs > 0 Then fit.FPT.CtotalSS = squares - sum * sum / fit.FPT.NumNmObs
        fit.TotalSS = squares
        fit.MeanSS = squares - fit.FPT.CtotalSS
        fit.ModelSS = fit.FPT.CtotalSS - fit.FPT.SSError
    End Sub

    ''' <summary>
    ''' A fit's prediction at raw x (fitted, the report's ComputeFittedValue): predTran on the
    ''' transformed scale, predRaw back-transformed, and stdErr the standard error of a new
    ''' observation there (SdErr times the root of 1 plus g' CorrInv g, g the derivatives of the
    ''' prediction in the free parameters), as the rational fit's ComputeStandardError takes it.
    ''' Row 0 holds x while the model is evaluated; a missing step leaves the results missing.
    ''' </summary>
    Sub PredictAt(ByVal x As Double, ByRef fit As FitModels.CFitType, ByVal fitted As FitStep, ByRef predRaw As Double, ByRef predTran As Double, ByRef stdErr As Double)
        Dim savedRow As Integer = fit.Row
        Dim n As Integer = fit.FPT.NumParms
        Dim gradient(n) As Double
        predRaw = Missing : predTran = Missing : stdErr = Missing
        fit.Row = 0
        fit.XTran(0) = TransformValue(fit.FPT.XTransNo, x)
        fitted(fit)
        predTran = fit.YYHat
        If predTran <> Missing Then
            predRaw = InverseTransform(fit.FPT.YTransNo, predTran)
            Dim variance As Double = 1.0
            For k As Integer = 1 To n
                If fit.FPT.FixedBound(k) = 0 Then Continue For
                Dim saved As Double = fit.FPT.Beta(k)
                Dim stepSize As Double = fit.FPT.DerivStep * (Math.Abs(saved) + fit.FPT.DerivStep)
                fit.FPT.Beta(k) = saved + stepSize
                fitted(fit)
                If fit.YYHat <> Missing Then gradient(k) = (fit.YYHat - predTran) / stepSize
                fit.FPT.Beta(k) = saved
            Next k
            If fit.FPT.CorrInv IsNot Nothing Then
                For i As Integer = 1 To n
                    For j As Integer = 1 To n
                        variance += gradient(i) * gradient(j) * fit.FPT.CorrInv(i, j)
                    Next j
                Next i
            End If
            stdErr = fit.FPT.SdErr * Math.Sqrt(Math.Max(variance, 0))
        End If
        fit.YYHat = predTran
        fit.Row = savedRow
    End Sub

End Module
End Namespace
