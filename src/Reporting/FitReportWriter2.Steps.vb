Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter2

    ''' <summary>The sum of squares of the fit at its parameters (CurveFitRoutines.SumResidualSquares).</summary>
    Private Sub ComputeResidualSums(ByRef fit As FitModels.CFitType)
        CurveFitRoutines.SumResidualSquares(fit, AddressOf ComputeResiduals)
    End Sub

    ''' <summary>The fit's prediction at raw x with its standard error (CurveFitRoutines.PredictAt).</summary>
    Private Sub ComputeFitValues(ByVal x As Double, ByVal level As Double, ByRef fit As FitModels.CFitType, ByRef predRaw As Double, ByRef predTran As Double, ByRef stdErr As Double)
        CurveFitRoutines.PredictAt(x, fit, AddressOf ComputeFittedValue, predRaw, predTran, stdErr)
    End Sub

    ''' <summary>The stored values of row Row1: the raw prediction in YYHat and the raw residual (observed less predicted) in ResidSng.</summary>
    Private Sub ComputePredictionLimits(ByRef fit As FitModels.CFitType)
        Dim predRaw, predTran, stdErr As Double
        ComputeFitValues(fit.XRaw(fit.Row1), 50.0R, fit, predRaw, predTran, stdErr)
        fit.ResidSng = -1.7E+308
        If fit.YRaw(fit.Row1) <> -1.7E+308 AndAlso predRaw <> -1.7E+308 Then fit.ResidSng = fit.YRaw(fit.Row1) - predRaw
        fit.YYHat = predRaw
    End Sub

End Class
End Namespace
