Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter

    ''' <summary>
    ''' The sum of squares of the fit at its current parameters: each row's residual
    ''' (ComputeResiduals), their count in NumNmObs, their sum of squares in SSError and the
    ''' corrected total of the transformed response in CtotalSS, as the rational fit's EvaluateFit
    ''' sums them.
    ''' </summary>
    Private Sub ComputeSumOfSquares(ByRef fit As FitModels.CFitType)
        Dim sum As Double = 0, squares As Double = 0
        fit.FPT.SSError = 0
        fit.FPT.NumNmObs = 0
        fit.FPT.CantCompute = 0
        For fit.Row = 1 To fit.FPT.NumObs
            If fit.Row Mod 50 = 0 Then ProgressReporter.DoEvents2()
            ComputeResiduals(fit)
            If fit.ResidTran(fit.Row) = -1.7E+308 Then Continue For
            fit.FPT.NumNmObs += 1
            fit.FPT.SSError += fit.ResidTran(fit.Row) * fit.ResidTran(fit.Row)
            sum += fit.YTran(fit.Row)
            squares += fit.YTran(fit.Row) * fit.YTran(fit.Row)
        Next fit.Row
        If fit.FPT.NumNmObs > 0 Then fit.FPT.CtotalSS = squares - sum * sum / fit.FPT.NumNmObs
    End Sub

    ''' <summary>
    ''' The fit's prediction at raw x: predTran on the transformed scale, predRaw back-transformed,
    ''' and stdErr the standard error of a new observation there (SdErr times the root of 1 plus
    ''' g' CorrInv g, g the derivatives of the prediction in the free parameters), as the rational
    ''' fit's ComputeStandardError takes it. Row 0 holds x while the model is evaluated; any
    ''' missing step leaves the results missing.
    ''' </summary>
    Private Sub ComputeCoefficients(ByVal x As Double, ByVal level As Double, ByRef fit As FitModels.CFitType, ByRef predRaw As Double, ByRef predTran As Double, ByRef stdErr As Double)
        Dim savedRow As Integer = fit.Row
        Dim n As Integer = fit.FPT.NumParms
        Dim gradient(n) As Double
        predRaw = -1.7E+308 : predTran = -1.7E+308 : stdErr = -1.7E+308
        fit.Row = 0
        fit.XTran(0) = CurveFitRoutines.TransformValue(fit.FPT.XTransNo, x)
        ComputeFittedValue(fit)
        predTran = fit.YYHat
        If predTran <> -1.7E+308 Then
            predRaw = CurveFitRoutines.InverseTransform(fit.FPT.YTransNo, predTran)
            Dim variance As Double = 1.0
            For k As Integer = 1 To n
                If fit.FPT.FixedBound(k) = 0 Then Continue For
                Dim saved As Double = fit.FPT.Beta(k)
                Dim stepSize As Double = fit.FPT.DerivStep * (Math.Abs(saved) + fit.FPT.DerivStep)
                fit.FPT.Beta(k) = saved + stepSize
                ComputeFittedValue(fit)
                If fit.YYHat <> -1.7E+308 Then gradient(k) = (fit.YYHat - predTran) / stepSize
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

End Class
End Namespace
