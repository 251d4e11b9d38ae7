' Fits a negative binomial regression by iterative scoring. Slot 0 of the coefficient arrays holds
' the dispersion alpha, and slots 1 to NumActiveXs hold the regression coefficients, applied to
' row columns through the IXD map. Each pass recomputes fitted means, residuals, log-likelihood,
' deviance and information criteria over the active rows. It then takes a Newton step whose alpha
' part is kept apart from the coefficient block. A weighted least squares helper builds and
' inverts X'WX, and a loader fills the report label table from the string table. Row and
' observation arrays are read from index 1.
Imports System.Math
Imports FENBEFEN

Namespace Reporting
Partial Friend NotInheritable Class RegressionReportWriter


#Region " NBRegMod "

    ''' <summary>
    ''' Updates model, summary and each row's residual fields in place, and writes one note line per
    ''' pass to the panel; rows must hold Offset, XM, Y, W and the two exclusion flags for indices 1
    ''' to NumRows.Total.
    ''' </summary>
    Private Sub FitModel(ByRef summary As NBRegSumType, ByRef model As NBSubModelType, ByRef rows() As DataRow, ByRef panel As PanelFrm)

        Dim idx As Integer
        Dim converged As Boolean       'convergence flag
        Dim prevLogLike As Double      'previous log-likelihood

        Dim alpha As Double
        Dim invAlpha As Double
        Dim invAlphaSq As Double

        ReDim model.Beta(model.NumActiveXs)
        ReDim model.BetaNew(model.NumActiveXs)
        ' Holds row weights packed by active-row count, so its first rowCount entries follow row
        ' order with excluded rows skipped; it is filled only on the first pass.
        Dim weights(summary.NumRows.Total) As Double

        'some initial sum definitions
        Dim det As Double
        Dim startIdx As Integer
        Dim iter As Integer 'counter for model convergence
        Dim rowCount As Integer
        Dim sumLogFactY As Double 'sum of log-factorial(Y)
        Dim sumLogGamma As Double
        Dim sumLogTerm As Double
        Dim sumYXb As Double
        Dim devSumA As Double
        Dim devSumB As Double
        Dim logAlpha As Double
        Dim logLikeCheck As Double
        Dim sumWeights As Double
        Dim col As Integer
        Dim row1 As Integer
        Dim col1 As Integer
        Dim rowIdx As Integer
        Dim xb As Double
        Dim sdFit As Double
        Dim xIdx As Integer
        Dim onePlusAlphaMu As Double
        Dim devTerm As Double
        Dim logOnePlus As Double
        Dim ratio As Double
        Dim ratio2 As Double
        Dim param As Integer
        Dim score0, gradAlpha, hessAlpha, digammaSum As Double
        Dim k As Integer
        Dim xVal1 As Double
        Dim param2 As Integer
        Dim xVal2 As Double
        Dim paramIdx As Integer

        Dim hi, hj, si, sj, bi As Integer

        'initialize old betas with zero
        For idx = 0 To model.NumActiveXs
            model.Beta(idx) = 0
            model.BetaNew(idx) = 0
        Next

        ' With AlphaDispFlag 1, alpha stays at the supplied AlphaDisp for the whole fit; otherwise
        ' it starts at 1 and is estimated.
        If summary.AlphaDispFlag = 1 Then
            model.BetaNew(0) = summary.AlphaDisp
        Else
            model.BetaNew(0) = 1
        End If
        ' Starting coefficient 1 with the rest 0 gives every row the same first mean, exp(Offset +
        ' XM of the first mapped column).
        If model.NumActiveXs > 0 Then model.BetaNew(1) = 1

        prevLogLike = 0
        model.PctDiffLL = 0
        converged = False

        ' Runs at most MaxIterations + 1 passes; the step computed in the converging pass is still
        ' applied before the loop exits.
        For iter = 0 To CInt(summary.MaxIterations)

            model.Iterations = iter
            'set the values for beta
            For col = 0 To model.NumActiveXs
                model.Beta(col) = model.BetaNew(col)
            Next

            ProgressReporter.DoEvents()

            rowCount = 0
            ReDim model.Grad(model.NumActiveXs)
            ReDim model.Hess(model.NumActiveXs, model.NumActiveXs)
            For row1 = 0 To model.NumActiveXs
                model.Grad(row1) = 0
                For col1 = 0 To model.NumActiveXs
                    model.Hess(row1, col1) = 0
                Next col1
            Next row1

            ' The constant log-factorial term of Y comes precomputed on the model and is the same
            ' in every pass.
            sumLogFactY = model.SumLogFactorialY
            sumLogGamma = 0
            sumLogTerm = 0
            sumYXb = 0
            devSumA = 0
            devSumB = 0
            sumWeights = 0
            summary.DevP = 0
            summary.Pearson = 0
            alpha = model.Beta(0)   'inverse dispersion parameter
            ' A zero alpha would divide by zero, so 1/alpha and 1/alpha² are set to 0 and the
            ' alpha-dependent terms vanish.
            If (alpha = 0) Then
                invAlpha = 0
                invAlphaSq = 0
            Else
                invAlpha = 1 / alpha
                invAlphaSq = invAlpha * invAlpha
            End If

            '*       Compute intermediate values for each row of data and
            '*       accumulate the sums required to compute the Likelihood,
            '*       Residual Sum of Squares (RSS), and Weighted RSS
            logAlpha = 0
            'Select parameters for dispersion here
            If (alpha > 0) Then logAlpha = Log(alpha)

            For rowIdx = 1 To summary.NumRows.Total

                xb = 0
                ' The linear predictor starts from the row's offset, so the mean is exp(Offset)
                ' times the covariate effect.
                xb = rows(rowIdx).Offset
                For xIdx = 1 To model.NumActiveXs
                    xb = xb + model.Beta(xIdx) * rows(rowIdx).XM(model.IXD(xIdx))
                Next xIdx

                ' Exp overflows Double just above 709, so predictors from 700 upward get a fixed
                ' mean of 1E+300.
                If (xb < 700) Then
                    rows(rowIdx).XExp = Exp(xb)
                Else
                    rows(rowIdx).XExp = 1.0E+300
                End If

                ' Square root of the negative binomial variance mu + alpha·mu², used to scale the
                ' residual into Resw.
                sdFit = Sqrt(Abs(rows(rowIdx).XExp + (model.Beta(0) * rows(rowIdx).XExp * rows(rowIdx).XExp)))
                ' Deleted rows and rows whose class value was not found are left out of every sum
                ' and get the -1.7E+308 marker values in the Else branch.
                If (rows(rowIdx).DeletedRowFlag = 0 And rows(rowIdx).ClassValueNotFound = 0) Then
                    rowCount = rowCount + 1
                    If (model.Iterations = 0) Then
                        'Assume that there is a choice for weight variable
                        weights(rowCount) = rows(rowIdx).W
                    End If
                    rows(rowIdx).Res = rows(rowIdx).Y - rows(rowIdx).XExp
                    ' A mean that underflows to 0 keeps its raw residual but adds nothing to the
                    ' sums, gradient or Hessian.
                    If (rows(rowIdx).XExp > 0) Then
                        sumWeights = sumWeights + rows(rowIdx).W
                        If (sdFit > 0) Then
                            rows(rowIdx).Resw = rows(rowIdx).Res / sdFit
                        Else
                            rows(rowIdx).Resw = rows(rowIdx).Res
                        End If
                        'Compute values of residual and working sum of squares
                        onePlusAlphaMu = 1 + (alpha * rows(rowIdx).XExp)
                        ' LL = sumLogGamma − sumLogFactY − sumLogTerm + sumYXb, with sumLogTerm
                        ' adding w·(Y + 1/alpha)·log(1 + alpha·mu).
                        logOnePlus = Log(onePlusAlphaMu)
                        sumLogGamma = sumLogGamma + rows(rowIdx).W * SumLogFactorial(rows(rowIdx).Y, invAlpha)
                        sumLogTerm = sumLogTerm + rows(rowIdx).W * (rows(rowIdx).Y + invAlpha) * logOnePlus
                        ' xb + log(alpha) equals log(alpha·mu), giving the Y·log(alpha·mu) term of
                        ' the likelihood.
                        sumYXb = sumYXb + rows(rowIdx).W * rows(rowIdx).Y * (xb + logAlpha)
                        If (rows(rowIdx).XExp > 0) Then
                            ratio = rows(rowIdx).Y / rows(rowIdx).XExp
                            ' A zero Y makes the ratio 0, so its y·log(y/mu) term is skipped
                            ' rather than passed to Log(0).
                            If (ratio > 0) Then devSumA = devSumA + rows(rowIdx).W * rows(rowIdx).Y * Log(ratio)

                        End If
                        If (onePlusAlphaMu > 0) Then
                            ' Second deviance part: w·(Y + 1/alpha)·log((1 + alpha·Y)/(1 +
                            ' alpha·mu)).
                            ratio2 = (1 + (alpha * rows(rowIdx).Y)) / onePlusAlphaMu
                            If ratio2 > 0 Then devSumB = devSumB + rows(rowIdx).W * (rows(rowIdx).Y + invAlpha) * Log(ratio2)
                        End If

                        'Begin Compute gradient vector (grad) and Hessian matrix (hess) entries
                        For param = 0 To model.NumActiveXs
                            paramIdx = param
                            If (paramIdx = 0) Then
                                'Grad(0) = d-loglikelihood/dbeta(0)
                                'Hess = matrix of second derivatives

                                digammaSum = 0
                                ' Sums 1/(k + 1/alpha) for k = 0 to Y−1; for example Y = 3 and
                                ' alpha = 0.5 give 1/2 + 1/3 + 1/4 ≈ 1.083, and Y = 0 gives 0.
                                If (rows(rowIdx).Y > 0) Then
                                    For k = 0 To CInt(rows(rowIdx).Y - 1)
                                        digammaSum = digammaSum + (1 / (k + invAlpha))
                                    Next k

                                End If

                                score0 = logOnePlus - digammaSum

                                gradAlpha = score0 * invAlphaSq
                                If (alpha > 0 And onePlusAlphaMu > 0) Then

                                    ' With that row and mu = 2: log(2) − 1.083 ≈ −0.390, times
                                    ' 1/alpha² = 4 gives −1.561, plus (3−2)/(0.5·2) = 1, so the
                                    ' row adds −0.561·w to Grad(0).
                                    model.Grad(0) = model.Grad(0) + rows(rowIdx).W * (gradAlpha + ((rows(rowIdx).Y - rows(rowIdx).XExp) / (alpha * onePlusAlphaMu)))
                                End If
                                ' The alpha curvature adds the squared alpha score to
                                ' mu/(alpha²(1+alpha·mu)), which keeps Hess(0,0) non-negative.
                                hessAlpha = gradAlpha * gradAlpha
                                If (onePlusAlphaMu > 0) Then
                                    hessAlpha = hessAlpha + rows(rowIdx).XExp * invAlphaSq / onePlusAlphaMu
                                End If
                                model.Hess(0, 0) = model.Hess(0, 0) + rows(rowIdx).W * hessAlpha
                            Else
                                xVal1 = rows(rowIdx).XM(model.IXD(param))
                                ' Coefficient score w·x·(Y − mu)/(1 + alpha·mu) for the log link.
                                model.Grad(param) = model.Grad(param) + rows(rowIdx).W * xVal1 * ((rows(rowIdx).Y - rows(rowIdx).XExp) / onePlusAlphaMu)
                                For param2 = param To model.NumActiveXs
                                    xVal2 = rows(rowIdx).XM(model.IXD(param2))
                                    'If Modulus is negative or zero no update is done
                                    If (onePlusAlphaMu > 0) Then
                                        model.Hess(param, param2) = model.Hess(param, param2) + rows(rowIdx).W * xVal1 * xVal2 * rows(rowIdx).XExp / onePlusAlphaMu
                                        ' Fills the upper triangle from param onward and mirrors
                                        ' each entry, so the information matrix
                                        ' w·x1·x2·mu/(1+alpha·mu) stays symmetric.
                                        model.Hess(param2, param) = model.Hess(param, param2)
                                    End If
                                Next param2

                            End If
                        Next param

                        ' Poisson-form unit deviance y·log(y/mu) − (y − mu); at Y = 0 only −(y −
                        ' mu) remains, which avoids Log(0).
                        If (rows(rowIdx).Y = 0) Then
                            devTerm = -rows(rowIdx).Res
                        Else
                            devTerm = rows(rowIdx).Y * Log(rows(rowIdx).Y / rows(rowIdx).XExp) - rows(rowIdx).Res
                        End If

                        summary.DevP = summary.DevP + rows(rowIdx).W * devTerm
                        ' Deviance residual sqrt(|2·devTerm|), given the sign of the raw residual
                        ' on the next line.
                        rows(rowIdx).DevR = Sqrt(Abs(devTerm + devTerm))

                        If (rows(rowIdx).Res < 0) Then rows(rowIdx).DevR = -rows(rowIdx).DevR

                    End If
                Else
                    ' -1.7E+308 marks a row as not fitted for later readers of DevR, Resw and Res.
                    rows(rowIdx).DevR = -1.7E+308
                    rows(rowIdx).Resw = -1.7E+308
                    rows(rowIdx).Res = -1.7E+308
                End If

            Next rowIdx

            ' The same sum is also computed into logLikeCheck.
            model.LogLike = sumLogGamma - sumLogFactY - sumLogTerm + sumYXb

            ' The first pass only records a baseline; later passes stop once the relative change
            ' |(prev − LL)/LL| falls below MinBetaChange, and a zero LL skips the test.
            If (model.Iterations = 0) Then
                prevLogLike = model.LogLike
                model.PctDiffLL = Abs(model.LogLike)
            Else
                If (model.LogLike <> 0) Then

                    model.PctDiffLL = Abs((prevLogLike - model.LogLike) / model.LogLike)
                    If (model.PctDiffLL < summary.MinBetaChange) Then converged = True

                    prevLogLike = model.LogLike

                End If
            End If

            ' Twice the gap between the y·log(y/mu) sum and the (Y + 1/alpha) log-ratio sum.
            model.Deviance = 2 * (devSumA - devSumB)

            model.LogLikeMax = -1.7E+308
            If (model.Deviance <> -1.7E+308 And model.LogLike <> -1.7E+308) Then
                ' Deviance = 2(LLmax − LL), so LLmax is rebuilt as Deviance/2 + LL and copied to
                ' the summary.
                model.LogLikeMax = model.Deviance / 2 + model.LogLike
                summary.LogLikeMax = model.LogLikeMax
            End If

            ' AIC1 counts NumActiveXs as the parameter count.
            model.AIC1 = -2 * (model.LogLike - model.NumActiveXs)    'AIC is same for all dispersion parametrizations

            ' The sample-size criteria need a positive total weight; otherwise they get the
            ' -1.7E+308 marker.
            If (sumWeights > 0) Then
                model.AICn = model.AIC1 / sumWeights
                model.BIC_R = model.Deviance - ((sumWeights - model.NumActiveXs) * Log(sumWeights))
                model.BIC_L = (-2 * model.LogLike) + (model.NumActiveXs * Log(sumWeights))
                model.BIC_Q = (-2 * (model.LogLike - (model.NumActiveXs * Log(model.NumActiveXs)))) / sumWeights
            Else
                model.AICn = -1.7E+308
                model.BIC_R = -1.7E+308
                model.BIC_L = -1.7E+308
                model.BIC_Q = -1.7E+308
            End If

            NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(997107) & model.Iterations & StringTable.GetString(1071667) & model.LogLike)

            logLikeCheck = sumLogGamma - sumLogFactY - sumLogTerm + sumYXb

            ' Copies only the coefficient block into HessInv and zeroes the alpha cross terms, so
            ' alpha and the coefficients are stepped independently.
            ReDim model.HessInv(model.NumActiveXs, model.NumActiveXs)
            For hi = 1 To model.NumActiveXs
                model.HessInv(hi, 0) = 0
                model.HessInv(0, hi) = 0
                For hj = 1 To model.NumActiveXs
                    model.HessInv(hi, hj) = model.Hess(hi, hj)
                Next hj
            Next hi

            ' Inverts the NumActiveXs-square coefficient block in place; det receives the
            ' determinant output.
            MatrixPrinter.InvertMatrixInPlace(model.HessInv, model.NumActiveXs, det, ReportSettings.Epsilon)

            ' Alpha is the only parameter in its block, so its inverse is the reciprocal; a fixed
            ' alpha, or a Hess(0,0) that is not positive, gets 0 and so no alpha step.
            Select Case summary.AlphaDispFlag

                Case 0 'This estimates alpha or inverse dispersion parameter
                    If (model.Hess(0, 0) > 0) Then
                        model.HessInv(0, 0) = 1 / model.Hess(0, 0)
                    Else
                        model.HessInv(0, 0) = 0
                    End If
                Case 1
                    model.HessInv(0, 0) = 0

            End Select

            ' AlphaDispFlag 1 starts the step at index 1 so alpha is not moved; with flag 0 the
            ' zeroed cross terms keep alpha's step to Grad(0)/Hess(0,0).
            startIdx = summary.AlphaDispFlag
            Dim delta(model.NumActiveXs) As Double

            For si = startIdx To model.NumActiveXs
                For sj = startIdx To model.NumActiveXs
                    delta(si) = delta(si) + model.HessInv(si, sj) * (model.Grad(sj))
                Next sj
            Next si

            If (summary.AlphaDispFlag = 1) Then delta(0) = 0

            ' The Newton step is added because Hess holds the positive information matrix rather
            ' than raw second derivatives, so this climbs the likelihood.
            For bi = 0 To model.NumActiveXs
                model.BetaNew(bi) = model.BetaNew(bi) + delta(bi)
            Next bi

            ' Keeps alpha non-negative, so the Log(alpha) and 1/alpha terms in the next pass stay
            ' defined.
            model.BetaNew(0) = CDbl(Abs(model.BetaNew(0)))

            If (converged = True) Then Exit For

        Next iter

    End Sub
#End Region

    ''' <summary>
    ''' Solves weighted normal equations (X'WX)b = X'Wy; x is indexed (parameter, observation), all
    ''' indices start at 1, and xtwx is returned holding the inverse.
    ''' </summary>
    Private Sub SolveWeightedLeastSquares(ByRef numObs As Integer, ByRef numParams As Integer, ByRef y() As Double, ByRef x(,) As Double, ByRef w() As Double, ByRef solution() As Double, ByRef xtwx(,) As Double, ByRef status As Integer)
        Dim obs As Integer
        Dim p1 As Integer
        Dim p2 As Integer
        Dim r1 As Integer
        Dim c1 As Integer
        Dim det As Double
        Dim xtwy() As Double
        status = 0
        ' ReDim zeroes the accumulators, so row and column 0 stay unused at 0.
        ReDim xtwx(numParams, numParams)
        det = 0
        ReDim xtwy(numParams)
        ReDim solution(numParams)
        For obs = 1 To numObs
            For p1 = 1 To numParams
                ' Accumulates only the lower triangle (p2 ≤ p1) of X'WX, along with X'Wy.
                For p2 = 1 To p1
                    xtwx(p1, p2) = xtwx(p1, p2) + w(obs) * x(p1, obs) * x(p2, obs)
                Next p2
                xtwy(p1) = xtwy(p1) + w(obs) * x(p1, obs) * y(obs)
            Next p1
        Next obs
        ' Mirrors the lower triangle into the upper, so the full symmetric matrix is passed to the
        ' inverter.
        For r1 = 1 To numParams
            For c1 = 1 To r1
                xtwx(c1, r1) = xtwx(r1, c1)
            Next c1
        Next r1
        MatrixPrinter.InvertMatrixInPlace(xtwx, numParams, det, ReportSettings.Epsilon)
        ' Mode 0 combines the inverted matrix with X'Wy to fill solution.
        MatrixInversion.MultiplyByMode(0, numParams, numParams, xtwx, xtwy, solution)
    End Sub


    ''' <summary>
    ''' Fills the 1-based label table used for report text; index 0 is unused, 26 to 28 are empty
    ''' strings and 29 to 34 are left Nothing.
    ''' </summary>
    Private Sub LoadMessages()
        ReDim _labels(37)
        _labels(1) = StringTable.GetString(1171730)
        _labels(2) = StringTable.GetString(1171787)
        _labels(3) = StringTable.GetString(865766)
        _labels(4) = StringTable.GetString(865809)
        _labels(5) = StringTable.GetString(865872)
        _labels(6) = StringTable.GetString(865220)
        _labels(7) = StringTable.GetString(865923)
        _labels(8) = StringTable.GetString(865948)
        _labels(9) = StringTable.GetString(865983)
        _labels(10) = StringTable.GetString(857510)
        _labels(11) = StringTable.GetString(576077)
        _labels(12) = StringTable.GetString(866032)
        _labels(13) = StringTable.GetString(796367)
        _labels(14) = StringTable.GetString(866125)
        _labels(15) = StringTable.GetString(865157)
        _labels(16) = StringTable.GetString(676010)
        _labels(17) = StringTable.GetString(866160)
        _labels(18) = StringTable.GetString(654135)
        _labels(19) = StringTable.GetString(13674)
        _labels(20) = StringTable.GetString(648941)
        _labels(21) = StringTable.GetString(648972)
        _labels(22) = StringTable.GetString(866185)
        _labels(23) = StringTable.GetString(654856)
        _labels(24) = StringTable.GetString(769114)
        _labels(25) = StringTable.GetString(414827)
        _labels(26) = ""
        _labels(27) = ""
        _labels(28) = ""

        _labels(35) = StringTable.GetString(858426)
        _labels(36) = StringTable.GetString(866320)
        _labels(37) = StringTable.GetString(1071804)
    End Sub

End Class
End Namespace
