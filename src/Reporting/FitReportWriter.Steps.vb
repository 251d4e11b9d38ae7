Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter

    ''' <summary>The sum of squares of the fit at its parameters (CurveFitRoutines.SumResidualSquares).</summary>
    Private Sub ComputeSumOfSquares(ByRef fit As FitModels.CFitType)
        CurveFitRoutines.SumResidualSquares(fit, AddressOf ComputeResiduals)
    End Sub

    ''' <summary>The fit's prediction at raw x with its standard error (CurveFitRoutines.PredictAt).</summary>
    Private Sub ComputeCoefficients(ByVal x As Double, ByVal level As Double, ByRef fit As FitModels.CFitType, ByRef predRaw As Double, ByRef predTran As Double, ByRef stdErr As Double)
        CurveFitRoutines.PredictAt(x, fit, AddressOf ComputeFittedValue, predRaw, predTran, stdErr)
    End Sub

End Class
End Namespace
