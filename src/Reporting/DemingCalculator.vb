Namespace Reporting
''' <summary>
''' Deming regression of one group (rows 1 to N of XData and YData): the fit with a fixed ratio
''' r = S2ey / S2ex of the error variances (Linear), Linnet's weighted fit for errors with
''' constant coefficients of variation (Deming, iterated to convergence), jackknife standard
''' errors, and the limits, tests and predictions. Index 0 is the intercept, 1 the slope.
''' </summary>
Module DemingCalculator

    Private Const Missing As Double = -1.7E+308

    ''' <summary>Error variances at the means from the entered measurement errors, and their ratio.</summary>
    Private Sub SetErrorVariances(ByRef reg As Regression.DemingRegType, ByRef grp As Regression.DemingRegGroupType)
        grp.S2ex = ErrorVariance(reg.X_MeasErrorInputType, reg.X_MeasError, grp.XMean)
        grp.S2ey = ErrorVariance(reg.Y_MeasErrorInputType, reg.Y_MeasError, grp.YMean)
        grp.Lambda = If(grp.S2ex > 0, grp.S2ey / grp.S2ex, 1)
    End Sub

    Private Function ErrorVariance(ByVal kind As Regression.MeasErrorInputType, ByVal value As Double, ByVal mean As Double) As Double
        Select Case kind
            Case Regression.MeasErrorInputType.StdDev : Return value * value
            Case Regression.MeasErrorInputType.Variance : Return value
            Case Else : Return (value * mean) ^ 2
        End Select
    End Function

    ''' <summary>
    ''' Weighted Deming estimates with ratio r over the rows other than leaveOut (0 keeps all);
    ''' w(i) are the weights. Returns False when the slope cannot be formed.
    ''' </summary>
    Private Function Solve(ByRef grp As Regression.DemingRegGroupType, ByVal w() As Double, ByVal r As Double, ByVal leaveOut As Integer, ByRef b0 As Double, ByRef b1 As Double) As Boolean
        Dim sw As Double = 0, sx As Double = 0, sy As Double = 0
        For i As Integer = 1 To grp.N
            If i = leaveOut Then Continue For
            sw += w(i) : sx += w(i) * grp.XData(i) : sy += w(i) * grp.YData(i)
        Next
        If sw <= 0 Then Return False
        Dim mx As Double = sx / sw, my As Double = sy / sw
        Dim u As Double = 0, q As Double = 0, p As Double = 0
        For i As Integer = 1 To grp.N
            If i = leaveOut Then Continue For
            Dim dx As Double = grp.XData(i) - mx, dy As Double = grp.YData(i) - my
            u += w(i) * dx * dx : q += w(i) * dy * dy : p += w(i) * dx * dy
        Next
        If p = 0 Then Return False
        b1 = ((q - r * u) + Math.Sqrt((q - r * u) ^ 2 + 4 * r * p * p)) / (2 * p)
        b0 = my - b1 * mx
        Return True
    End Function

    ''' <summary>Estimated true values, residuals and the correlation of X and Y from the fitted line.</summary>
    Private Sub StoreFit(ByRef grp As Regression.DemingRegGroupType, ByVal w() As Double, ByVal r As Double, ByVal b0 As Double, ByVal b1 As Double)
        grp.Beta(0) = b0 : grp.Beta(1) = b1
        Dim sxx As Double = 0, syy As Double = 0, sxy As Double = 0
        For i As Integer = 1 To grp.N
            Dim d As Double = grp.YData(i) - b0 - b1 * grp.XData(i)
            grp.Xhat(i) = grp.XData(i) + b1 * d / (r + b1 * b1)
            grp.Yhat(i) = b0 + b1 * grp.Xhat(i)
            grp.XResid(i) = grp.XData(i) - grp.Xhat(i)
            grp.YResid(i) = grp.YData(i) - grp.Yhat(i)
            grp.RawYResid(i) = d
            grp.WeightedResid(i) = Math.Sign(d) * Math.Sqrt(w(i) * (r * grp.XResid(i) ^ 2 + grp.YResid(i) ^ 2))
            sxx += (grp.XData(i) - grp.XMean) ^ 2 : syy += (grp.YData(i) - grp.YMean) ^ 2
            sxy += (grp.XData(i) - grp.XMean) * (grp.YData(i) - grp.YMean)
        Next
        grp.Corr = If(sxx > 0 AndAlso syy > 0, sxy / Math.Sqrt(sxx * syy), 0)
    End Sub

    Private Sub SetMeans(ByRef grp As Regression.DemingRegGroupType)
        Dim sx As Double = 0, sy As Double = 0
        For i As Integer = 1 To grp.N
            sx += grp.XData(i) : sy += grp.YData(i)
        Next
        grp.XMean = sx / grp.N : grp.YMean = sy / grp.N
    End Sub

    ''' <summary>Deming fit with the fixed ratio of the error variances, leaving out row leaveOut (0 keeps all).</summary>
    Sub ComputeFitStatistics(ByVal group As Integer, ByRef reg As Regression.DemingRegType, ByVal leaveOut As Integer)
        Dim grp As Regression.DemingRegGroupType = reg.Group(group)
        SetMeans(grp)
        SetErrorVariances(reg, grp)
        Dim w(grp.N) As Double
        For i As Integer = 1 To grp.N : w(i) = 1 : Next
        Dim b0, b1 As Double
        grp.Iters = 0
        If Solve(grp, w, grp.Lambda, leaveOut, b0, b1) Then
            grp.BetaError = False
            StoreFit(grp, w, grp.Lambda, b0, b1)
        Else
            grp.BetaError = True
        End If
        reg.Group(group) = grp
    End Sub

    ''' <summary>
    ''' Linnet's weighted Deming fit: starting from the unweighted fit, each pass weights a row by
    ''' 1 / ((Xhat + Yhat) / 2)^2 with the ratio of the squared coefficients of variation, until
    ''' the slope changes by less than ConvergenceZero or MaxIters passes are made (Iters then
    ''' exceeds MaxIters).
    ''' </summary>
    Sub IterateFit(ByVal group As Integer, ByRef reg As Regression.DemingRegType, ByVal leaveOut As Integer)
        Dim grp As Regression.DemingRegGroupType = reg.Group(group)
        SetMeans(grp)
        SetErrorVariances(reg, grp)
        Dim cvx2 As Double = grp.S2ex / (grp.XMean * grp.XMean), cvy2 As Double = grp.S2ey / (grp.YMean * grp.YMean)
        Dim r As Double = If(cvx2 > 0, cvy2 / cvx2, 1)
        Dim w(grp.N) As Double
        For i As Integer = 1 To grp.N : w(i) = 1 : Next
        Dim b0, b1 As Double
        If Not Solve(grp, w, r, leaveOut, b0, b1) Then
            grp.BetaError = True
            reg.Group(group) = grp
            Return
        End If
        grp.BetaError = False
        Dim iter As Integer = 0
        Do
            iter += 1
            For i As Integer = 1 To grp.N
                Dim d As Double = grp.YData(i) - b0 - b1 * grp.XData(i)
                Dim xh As Double = grp.XData(i) + b1 * d / (r + b1 * b1)
                Dim level As Double = (xh + b0 + b1 * xh) / 2
                w(i) = If(level <> 0, 1 / (level * level), 0)
            Next
            Dim lastSlope As Double = b1
            If Not Solve(grp, w, r, leaveOut, b0, b1) Then
                grp.BetaError = True
                Exit Do
            End If
            If Math.Abs(b1 - lastSlope) < reg.ConvergenceZero OrElse iter > reg.MaxIters Then Exit Do
        Loop
        grp.Iters = iter
        grp.Lambda = r
        If Not grp.BetaError Then StoreFit(grp, w, r, b0, b1)
        reg.Group(group) = grp
    End Sub

    ''' <summary>
    ''' Jackknife standard errors of the intercept and slope: the fit is repeated with each row
    ''' left out, and SE = sqrt((N - 1) / N * sum of squared deviations of the refits from their
    ''' mean). The full-sample fit is kept.
    ''' </summary>
    Sub ComputeJackknifeErrors(ByVal group As Integer, ByRef reg As Regression.DemingRegType)
        Dim full As Regression.DemingRegGroupType = CType(reg.Group(group).Clone(), Regression.DemingRegGroupType)
        Dim n As Integer = full.N
        Dim b0(n), b1(n) As Double
        For i As Integer = 1 To n
            Dim trial As Regression.DemingRegType = reg
            trial.Group = CType(reg.Group.Clone(), Regression.DemingRegGroupType())
            trial.Group(group) = CType(full.Clone(), Regression.DemingRegGroupType)
            trial.Group(group).InitGroupMatrix(reg.NumYVars, reg.NumXVars)
            If reg.Reg_Type = Regression.RegressionKind.Deming Then
                IterateFit(group, trial, i)
            Else
                ComputeFitStatistics(group, trial, i)
            End If
            b0(i) = trial.Group(group).Beta(0) : b1(i) = trial.Group(group).Beta(1)
        Next
        Dim m0 As Double = 0, m1 As Double = 0
        For i As Integer = 1 To n : m0 += b0(i) : m1 += b1(i) : Next
        m0 /= n : m1 /= n
        Dim s0 As Double = 0, s1 As Double = 0
        For i As Integer = 1 To n
            s0 += (b0(i) - m0) ^ 2 : s1 += (b1(i) - m1) ^ 2
        Next
        full.BetaSE(0) = Math.Sqrt((n - 1) / CDbl(n) * s0)
        full.BetaSE(1) = Math.Sqrt((n - 1) / CDbl(n) * s1)
        reg.Group(group) = full
    End Sub

    ''' <summary>
    ''' t limits of the intercept and slope at Alpha_CI on N - 2 degrees of freedom, the tests of
    ''' intercept 0 and slope 1, and the predicted Y with its standard error and limits at each
    ''' row's X and at each entered X (XPredVals).
    ''' </summary>
    Sub ComputeConfidenceIntervals(ByVal group As Integer, ByRef reg As Regression.DemingRegType)
        Dim grp As Regression.DemingRegGroupType = reg.Group(group)
        grp.DF = grp.N - 2
        If grp.DF < 1 Then
            grp.TValue_CI = Missing
            reg.Group(group) = grp
            Return
        End If
        grp.TValue_CI = NormalDistribution.TQuantile(1 - reg.Alpha_CI / 2, grp.DF)
        Dim hypothesis() As Double = {0, 1}
        For k As Integer = 0 To 1
            grp.BetaLCL(k) = grp.Beta(k) - grp.TValue_CI * grp.BetaSE(k)
            grp.BetaUCL(k) = grp.Beta(k) + grp.TValue_CI * grp.BetaSE(k)
            If grp.BetaSE(k) > 0 Then
                grp.TStat(k) = (grp.Beta(k) - hypothesis(k)) / grp.BetaSE(k)
                grp.PValue(k) = 2 * (1 - NormalDistribution.TCdf(Math.Abs(grp.TStat(k)), grp.DF))
            Else
                grp.TStat(k) = Missing : grp.PValue(k) = Missing
            End If
        Next
        For i As Integer = 1 To grp.N
            Predict(grp, grp.XData(i), grp.YPred_Data(i), grp.YPredSE_Data(i), grp.YPredLCL_Data(i), grp.YPredUCL_Data(i))
        Next
        Dim m As Integer = reg.NumXPredVals
        ReDim grp.YPred_X(m), grp.YPredSE_X(m), grp.YPredLCL_X(m), grp.YPredUCL_X(m)
        For i As Integer = 1 To m
            Predict(grp, reg.XPredVals(i), grp.YPred_X(i), grp.YPredSE_X(i), grp.YPredLCL_X(i), grp.YPredUCL_X(i))
        Next
        reg.Group(group) = grp
    End Sub

    ''' <summary>b0 + b1 x; its variance is var(b0) + x^2 var(b1) - 2 x xbar var(b1), since b0 = ybar - b1 xbar.</summary>
    Private Sub Predict(ByRef grp As Regression.DemingRegGroupType, ByVal x As Double, ByRef y As Double, ByRef se As Double, ByRef lower As Double, ByRef upper As Double)
        y = grp.Beta(0) + grp.Beta(1) * x
        Dim v As Double = grp.BetaSE(0) ^ 2 + (x * x - 2 * x * grp.XMean) * grp.BetaSE(1) ^ 2
        se = Math.Sqrt(Math.Max(0, v))
        lower = y - grp.TValue_CI * se
        upper = y + grp.TValue_CI * se
    End Sub

End Module
End Namespace
