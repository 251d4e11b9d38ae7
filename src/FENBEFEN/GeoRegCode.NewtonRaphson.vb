' Fits a negative-binomial count regression by Newton-Raphson, with the dispersion alpha in
' Beta(0) and the slope coefficients in Beta(1..NumActiveXs), and also solves weighted least
' squares and fills the message table. Each pass of FitNewtonRaphson does three things. It
' evaluates the weighted log-likelihood, score and information at Beta, writing fitted means and
' residuals back into each included Data row. It then inverts the coefficient block and the alpha
' entry separately and adds the step to BetaNew. Results and fit statistics are left in grl and
' grs for later reporting, and the loop stops once the relative log-likelihood change is below
' MinBetaChange.
Imports System.Math
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class GeoRegCode

#Region "Members"

    ''' <summary>
    ''' Sets initial values and performs Newton-Raphson iteration for alpha-dispersion.
    ''' </summary>
    Private Sub FitNewtonRaphson(ByRef grs As GeoRegSumType, _
                                ByRef grl As GeoSubModelType, _
                                ByRef Data() As ObservationRow, _
                                ByRef PanelForm As PanelFrm)

        Dim Col As Integer
        Dim i As Integer
        Dim K As Integer
        Dim L As Integer
        Dim Cy As Integer
        Dim IAlpha As Integer
        Dim ICheck As Integer
        Dim DevIter As Double
        Dim Denom As Double
        Dim Denom2 As Double
        Dim Pred As Double
        Dim Temp As Double
        Dim Sum1 As Double
        Dim Sum2 As Double
        Dim Sum3 As Double
        Dim Sum4 As Double
        Dim Sum5 As Double
        Dim SumW As Double
        Dim DevResid As Double
        Dim SY As Double
        Dim LogLikeCheck As Double
        Dim Det As Double

        ' Both arrays run from 0 to NumActiveXs: index 0 holds alpha, and index K holds the
        ' coefficient for column IXD(K) of each row's Targets.
        ReDim grl.Beta(grl.NumActiveXs)
        ReDim grl.BetaNew(grl.NumActiveXs)

        ' Filled only on the first pass, with the Gamma weight of each included row, packed in the
        ' order ICheck counts them.
        Dim Y(grs.NumRows.Total) As Double

        ' Initial values
        For i = 0 To grl.NumActiveXs
            grl.Beta(i) = 0.0
            grl.BetaNew(i) = 0.0
        Next i
        ' When AlphaDispFlag is 1, alpha starts at grs.AlphaDisp and later steps leave it
        ' unchanged. Otherwise alpha starts at 1.0. The first coefficient starts at 1.0 and all
        ' others at 0.
        If (grs.AlphaDispFlag = 1) Then
            grl.BetaNew(0) = grs.AlphaDisp
        Else
            grl.BetaNew(0) = 1.0
        End If
        If (grl.NumActiveXs > 0) Then grl.BetaNew(1) = 1.0

        ' Perform Newton-Raphson Iteration
        DevIter = 0.0
        grl.PctDiffLL = 0.0
        ' Set once the relative log-likelihood change drops under MinBetaChange. The loop still
        ' applies that pass's step before leaving.
        Dim LogLikeDiff As Boolean = False

        ' Runs at most MaxIterations + 1 passes, and Iterations keeps the index of the last one.
        For IAlpha = 0 To CInt(grs.MaxIterations)
            grl.Iterations = IAlpha

            For Col = 0 To grl.NumActiveXs
                ' Beta is the point evaluated in this pass, while BetaNew collects the Newton step
                ' for the next pass.
                grl.Beta(Col) = grl.BetaNew(Col)
            Next Col

            ' Lets the interface stay responsive during long fits.
            ProgressReporter.DoEvents()

            ICheck = 0

            ReDim grl.Grad(grl.NumActiveXs)
            ReDim grl.Hess(grl.NumActiveXs, grl.NumActiveXs)
            For Col = 0 To grl.NumActiveXs
                grl.Grad(Col) = 0.0
                For i = 0 To grl.NumActiveXs
                    grl.Hess(Col, i) = 0.0
                Next i
            Next Col

            SY = grl.SumLogFactorialY
            Sum1 = 0.0
            Sum2 = 0.0
            Sum3 = 0.0
            Sum4 = 0.0
            Sum5 = 0.0
            SumW = 0.0
            grs.DevP = 0.0
            grs.Pearson = 0.0


            ' Temp is alpha, Temp1 is 1/alpha and Temp2 is 1/alpha². Zero stands in for both when
            ' alpha is 0, which avoids division by zero. LogBeta0 stays 0 unless alpha is
            ' positive.
            Temp = grl.Beta(0)
            Dim Temp1, Temp2 As Double
            If Temp = 0.0 Then
                Temp1 = 0.0
                Temp2 = 0.0
            Else
                Temp1 = 1.0 / Temp
                Temp2 = Temp1 * Temp1
            End If

            Dim LogBeta0 As Double = 0.0
            If Temp > 0 Then LogBeta0 = Log(Temp)


            For i = 1 To grs.NumRows.Total
                Pred = 0.0

                With Data(i)
                    ' The linear predictor starts from .Residual as an offset, so Leverage =
                    ' Exp(Pred) is the fitted mean mu.
                    Pred = .Residual
                    For Col = 1 To grl.NumActiveXs
                        Pred = Pred + grl.Beta(Col) * .Targets(grl.IXD(Col))
                    Next Col
                    ' Exp overflows a Double a little above 709, so predictors of 700 or more are
                    ' capped; for example, Pred = 710 gives 1E+300.
                    If Pred < 700.0 Then
                        .Leverage = Exp(Pred)
                    Else
                        .Leverage = 1.0E+300
                    End If

                    ' Denominator for Pearson and deviance residual
                    Denom = Sqrt(Abs(.Leverage + (grl.Beta(0) * .Leverage * .Leverage)))

                    ' Only rows with Steps and Flags both 0 enter the fit. The rest receive
                    ' sentinels in the Else branch.
                    If (.Steps = 0) And (.Flags = 0) Then
                        ICheck = ICheck + 1
                        If grl.Iterations = 0 Then
                            Y(ICheck) = .Gamma
                        End If

                        ' Score check
                        .Gradient = .Scale - .Leverage

                        ' mu is zero only if Exp underflows. Such a row is still counted by ICheck
                        ' but adds nothing to any sum.
                        If .Leverage > 0.0 Then
                            SumW = SumW + .Gamma
                            If Denom > 0.0 Then
                                ' Pearson residual (y - mu) / sqrt(mu + alpha·mu²). For example, y
                                ' = 5, mu = 4 and alpha = 0.5 give variance 12, so the residual is
                                ' 1 / 3.464 ≈ 0.289.
                                .Tolerance = .Gradient / Denom
                            Else
                                .Tolerance = .Gradient
                            End If

                            ' Denom2 = 1 + alpha·mu, which is 3 in the example above.
                            Denom2 = 1.0 + (Temp * .Leverage)
                            Dim LogDenom As Double = Log(Denom2)
                            ' Sum1, Sum2 and Sum3 are the data terms of the weighted
                            ' log-likelihood. Because Pred is log mu, Sum3 adds y·log(alpha·mu).
                            Sum1 = Sum1 + .Gamma * LogFactorialSum(.Scale, Temp1)
                            Sum2 = Sum2 + (.Gamma * (.Scale + Temp1) * LogDenom)
                            Sum3 = Sum3 + (.Gamma * .Scale * (Pred + LogBeta0))

                            If .Leverage > 0.0 Then
                                Dim TempSum1 As Double = .Scale / .Leverage
                                ' Sum5 and Sum4 feed the deviance 2(Sum5 - Sum4). Rows with y = 0
                                ' skip Sum5 because y/mu is then 0.
                                If TempSum1 > 0.0 Then Sum5 = Sum5 + .Gamma * .Scale * Log(TempSum1)
                            End If

                            If Denom2 > 0.0 Then
                                Dim TempSum4 As Double = (1.0 + (Temp * .Scale)) / Denom2
                                If TempSum4 > 0.0 Then Sum4 = Sum4 + (.Gamma * (.Scale + Temp1) * Log(TempSum4))
                            End If

                            ' Gradient and Hessian

                            For K = 0 To grl.NumActiveXs
                                Select Case K

                                    Case 0

                                        Dim DLogB As Double = 0.0
                                        If .Scale > 0.0 Then
                                            ' Adds 1/(c + 1/alpha) for c = 0 to y - 1, and CInt
                                            ' rounds a non-integer Scale. For example, y = 2 and
                                            ' alpha = 0.5 give 1/2 + 1/3 ≈ 0.833.
                                            For Cy = 0 To CInt(.Scale - 1.0)
                                                DLogB = DLogB + 1.0 / (Cy + Temp1)
                                            Next Cy
                                        End If

                                        Dim GradLogB As Double = LogDenom - DLogB
                                        Dim GradSum As Double = GradLogB * Temp2

                                        ' The alpha score is added only when alpha and Denom2 are
                                        ' both positive, because it divides by Temp·Denom2.
                                        If (Temp > 0.0) And (Denom2 > 0.0) Then
                                            grl.Grad(0) = grl.Grad(0) + .Gamma * (GradSum + _
                                                ((.Scale - .Leverage) / (Temp * Denom2)))
                                        End If

                                        ' The alpha information weight is the squared score piece
                                        ' plus mu·Temp2/Denom2, and the next line adds that second
                                        ' term once more when Denom2 is positive.
                                        Dim WHess As Double = GradSum * GradSum + (.Leverage * Temp2 / Denom2)
                                        If Denom2 > 0.0 Then WHess = WHess + (.Leverage * Temp2 / Denom2)
                                        grl.Hess(0, 0) = grl.Hess(0, 0) + .Gamma * WHess

                                    Case Else

                                        ' Coefficient score w·x·(y - mu)/(1 + alpha·mu). The
                                        ' Hessian weights mu/(1 + alpha·mu) are positive, so Hess
                                        ' is an information matrix and the step is added to
                                        ' BetaNew.
                                        Dim XTemp As Double = .Targets(grl.IXD(K))
                                        grl.Grad(K) = grl.Grad(K) + _
                                                            (.Gamma * XTemp * ((.Scale - .Leverage) / Denom2))

                                        ' Only entries with L ≥ K are accumulated and then
                                        ' mirrored. Cross terms between alpha (index 0) and the
                                        ' coefficients are never filled.
                                        For L = K To grl.NumActiveXs
                                            Dim XTemp2 As Double = .Targets(grl.IXD(L))
                                            If Denom2 > 0.0 Then
                                                grl.Hess(K, L) = grl.Hess(K, L) + (.Gamma * XTemp * _
                                                                        XTemp2 * .Leverage / Denom2)
                                                grl.Hess(L, K) = grl.Hess(K, L)
                                            End If
                                        Next L
                                End Select
                            Next K

                            ' DevResid is half the Poisson-form unit deviance, y·log(y/mu) - (y -
                            ' mu), which reduces to mu when y is 0.
                            If .Scale = 0.0 Then
                                DevResid = -.Gradient
                            Else
                                DevResid = (.Scale * Log(.Scale / .Leverage)) - .Gradient
                            End If

                            grs.DevP = grs.DevP + .Gamma * DevResid
                            grs.Pearson = grs.Pearson + .Gamma * .Tolerance * .Tolerance
                            ' Signed deviance residual sqrt(2·DevResid), taking the sign of y -
                            ' mu.
                            .Mean = Sqrt(Abs(DevResid + DevResid))
                            If .Gradient < 0.0 Then .Mean = -.Mean
                        End If
                    Else
                        ' The -1.7E+308 sentinel marks rows that were left out of the fit.
                        .Mean = -1.7E+308
                        .Tolerance = -1.7E+308
                        .Gradient = -1.7E+308
                    End If
                End With
            Next i
            grl.LogLike = Sum1 - SY - Sum2 + Sum3

            ' Relative change against the previous pass. For example, -105 followed by -100 gives
            ' |-5 / -100| = 0.05. An exact zero log-likelihood skips the test and keeps the
            ' previous value.
            If grl.Iterations = 0 Then
                DevIter = grl.LogLike
                grl.PctDiffLL = Abs(grl.LogLike)
            ElseIf grl.LogLike <> 0.0 Then
                grl.PctDiffLL = Abs((DevIter - grl.LogLike) / grl.LogLike)
                If grl.PctDiffLL < grs.MinBetaChange Then
                    LogLikeDiff = True
                End If
                DevIter = grl.LogLike
            End If
            ' Negative-binomial deviance: y·log(y/mu) minus (y + 1/alpha)·log((1 + alpha·y)/(1 +
            ' alpha·mu)), summed with weights and doubled.
            grl.Deviance = 2.0 * (Sum5 - Sum4)

            ' Fix Lower Bound
            grl.LogLikeMax = -1.7E+308
            If (grl.Deviance <> -1.7E+308) And (grl.LogLike <> -1.7E+308) Then
                ' Adding half the deviance to the log-likelihood gives the saturated-model
                ' log-likelihood. Sentinel inputs leave it at the sentinel.
                grl.LogLikeMax = (grl.Deviance / 2.0) + grl.LogLike
                grs.LogLikeMax = grl.LogLikeMax
            End If

            ' Fixed 9/30/05 Adjust N to N-df for AIC and BIC
            grl.AIC1 = -2.0 * (grl.LogLike - grl.NumActiveXs)     ' Formula from Shwarz and Tseng
            ' SumW, the total weight of included rows, serves as the sample size and NumActiveXs
            ' as the parameter count. Without positive weight every criterion gets the sentinel.
            If SumW > 0 Then
                grl.AICn = grl.AIC1 / SumW
                grl.BIC_R = grl.Deviance - ((SumW - grl.NumActiveXs) * Log(SumW))
                grl.BIC_L = (-2.0 * grl.LogLike) + (grl.NumActiveXs * Log(SumW))
                grl.BIC_Q = -2.0 * (grl.LogLike - (grl.NumActiveXs * Log(grl.NumActiveXs))) / SumW
            Else
                grl.AICn = -1.7E+308
                grl.BIC_R = -1.7E+308
                grl.BIC_L = -1.7E+308
                grl.BIC_Q = -1.7E+308
            End If
            ' Writes one progress line per pass to the notes box.
            NoteWriter.AppendText(PanelForm.RichTextBox_Notes, "Iteration = " & grl.Iterations & _
               ", LogLike = " & grl.LogLike)


            LogLikeCheck = Sum1 - SY - Sum2 + Sum3

            ' Update Hessian Inverse
            ReDim grl.HessInv(grl.NumActiveXs, grl.NumActiveXs)
            ' Only the coefficient block is copied and inverted. Zeroing row and column 0 keeps
            ' the alpha step independent of the coefficient step.
            For Col = 1 To grl.NumActiveXs
                grl.HessInv(Col, 0) = 0.0
                grl.HessInv(0, Col) = 0.0
                For i = 1 To grl.NumActiveXs
                    grl.HessInv(Col, i) = grl.Hess(Col, i)
                Next i
            Next Col
            Call MatrixPrinter.InvertMatrixInPlace(grl.HessInv, grl.NumActiveXs, Det, ReportSettings.Epsilon)

            ' The alpha entry is inverted as a scalar. Under flag 1 it is zero, so alpha receives
            ' no step.
            Select Case grs.AlphaDispFlag
                Case 0
                    If grl.Hess(0, 0) > 0.0 Then
                        grl.HessInv(0, 0) = 1.0 / grl.Hess(0, 0)
                    Else
                        grl.HessInv(0, 0) = 0.0
                    End If
                Case 1
                    grl.HessInv(0, 0) = 0.0
            End Select

            ' Starting at AlphaDispFlag skips index 0 in the step product when alpha is held
            ' fixed.
            Col = grs.AlphaDispFlag
            Dim BetaChange(grl.NumActiveXs) As Double
            For i = Col To grl.NumActiveXs
                For ICheck = Col To grl.NumActiveXs
                    BetaChange(i) = BetaChange(i) + (grl.HessInv(i, ICheck) * _
                                    grl.Grad(ICheck))
                Next ICheck
            Next i
            If grs.AlphaDispFlag = 1 Then BetaChange(0) = 0.0
            For i = 0 To grl.NumActiveXs
                grl.BetaNew(i) = grl.BetaNew(i) + BetaChange(i)
            Next i
            ' Keeps alpha non-negative; for example, a step ending at -0.1 becomes 0.1.
            grl.BetaNew(0) = Math.Abs(grl.BetaNew(0))
            ' On exit, BetaNew is one step past the Beta that produced the final LogLike.
            If LogLikeDiff Then Exit For
        Next IAlpha

    End Sub

    ''' <summary>
    ''' Weighted least squares. It accumulates X'WX and X'Wy with 1-based indices, inverts X'WX in
    ''' place, and derives Beta from the inverse and X'Wy.
    ''' </summary>
    Private Sub BuildNormalEquations(ByRef MatrixRows As Integer, ByRef MatrixColumns As Integer, ByRef ObsResponse() As Double, _
                        ByRef ObsExplan(,) As Double, ByRef FrequencyWeights() As Double, _
                        ByRef Beta() As Double, ByRef XPX(,) As Double, ByRef NumXsOut As Integer)


        ' Nothing later changes NumXsOut, so it returns 0.
        NumXsOut = 0
        ' Fresh zeroed arrays sized 0..MatrixColumns. Index 0 is never touched by the loops.
        XPX = New Double(MatrixColumns, MatrixColumns) {}
        Dim A As Double
        Dim ccXPY(MatrixColumns) As Double
        ReDim Beta(MatrixColumns)
        Dim RowN As Integer
        Dim ColM As Integer
        Dim ColN As Integer

        ' ObsExplan is indexed (column, row). For example, weights 1 and 2 with column-1 values 3
        ' and 1 give XPX(1,1) = 9 + 2 = 11.
        For RowN = 1 To MatrixRows
            For ColM = 1 To MatrixColumns
                For ColN = 1 To ColM
                    XPX(ColM, ColN) = XPX(ColM, ColN) + (FrequencyWeights(RowN) * ObsExplan(ColM, RowN) * ObsExplan(ColN, RowN))
                Next ColN
                ccXPY(ColM) = ccXPY(ColM) + (FrequencyWeights(RowN) * ObsExplan(ColM, RowN) * ObsResponse(RowN))
            Next ColM
        Next RowN
        ' Only the lower triangle was accumulated, so it is mirrored to make XPX symmetric before
        ' inversion.
        For ColM = 1 To MatrixColumns
            For ColN = 1 To ColM
                XPX(ColN, ColM) = XPX(ColM, ColN)
            Next ColN
        Next ColM

        ' The caller's XPX holds the inverse on return, and A receives a value this method does
        ' not read.
        MatrixPrinter.InvertMatrixInPlace(XPX, MatrixColumns, A, ReportSettings.Epsilon)
        ' Beta comes from MultiplyByMode applied to the inverted XPX and the cross-product vector
        ' ccXPY.
        MatrixInversion.MultiplyByMode(0, MatrixColumns, MatrixColumns, XPX, ccXPY, Beta)


    End Sub

    Private Sub InitMessages()

        ' Slots run from 0 to 37. Slots 0 and 29 to 34 are never assigned and stay Nothing, unlike
        ' 26 to 28.
        _labels = New String(37) {}
        _labels(1) = "BinLik: N less than zero."                      '1071690
        _labels(2) = "BinLik: M less than zero."                      '1071731
        _labels(3) = "Input Error: Numerator DF of IBeta less than 0"   '865766
        _labels(4) = "Input Error: Denominator DF of IBeta less than 0" '865809
        _labels(5) = "Input Error: IBeta value less than 0"             '865872
        _labels(6) = "IBetaFrac: Did not converge"                          '865220
        _labels(7) = "Input Error: Degrees of freedom for FCum less than 1"      '865923
        _labels(8) = "Input Error: F Ratio less than 0"                           '865948
        _labels(9) = "FCum: Did not converge"                                '865983
        _labels(10) = "Input Error: Degrees of freedom for TCum less than 1"   '857510
        _labels(11) = "TCum: Not Converged"                                  '576077
        _labels(12) = "Input Error: One sided T value less than 0"            '866032
        _labels(13) = "Input Error: Two sided T value less than 0"             '796367
        _labels(14) = "Input Error: Degrees of freedom for TInv less than 1"   '866125
        _labels(15) = "Input Error: Probability less than 0.0"                  '865157
        _labels(16) = "TInv: Probability greater than 1"                        '676010
        _labels(17) = "Input Error: Degrees of freedom for ChiCum less than 1." '866160
        _labels(18) = "Input Error: ChiSquare less than 0.0."                  '654135

        _labels(19) = "ChiCDF: K1 <=0."                                    '13674
        _labels(20) = "ChiCDF: X < 0."                                         '648941
        _labels(21) = "ChiCDF: Out of Range. Could not find quantile."                         '648972
        _labels(22) = "Input Error: Probability exceeds 1.0" '866185
        _labels(23) = "IChiInv: Out of Range. Could not find quantile." '654856
        ' Slot 24 alone takes its text from StringTable instead of a literal.
        _labels(24) = StringTable.GetString(769114)
        _labels(25) = "Input Error: Upper tail Probability Less than Zero"            '414827

        ' Redundant errors 26-28
        _labels(26) = ""
        _labels(27) = ""
        _labels(28) = ""

        _labels(35) = "BinComb: Combinations less than 1."             '858426
        _labels(36) = "Input Error: Total number of input rows less than or equal 0"     '866320
        _labels(37) = "Input Error: Dependent variable index out of range"   '1071804
    End Sub

#End Region

End Class
End Namespace
