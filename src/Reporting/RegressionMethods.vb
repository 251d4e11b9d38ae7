Namespace Reporting
Partial Module RegressionMethods

    Public Sub ComputeControlLimits(ByRef N As Integer, ByRef p As Integer, ByRef KZZ As Integer, ByRef _
                                                                              KKK As Integer, ByRef X As Double(), ByRef Stats As PoissonModels.BootDetailType)

        '
        ' Bootstrap Stats
        '
        ' N is the number of replicates in Stats.X.
        ' X holds the alpha levels of the confidence limits.
        ' p is the number of alpha levels.
        ' KKK = 0 gives percentile limits, otherwise reflected limits.
        '
        Dim i As Integer
        Dim Temp As Double
        Dim temp2 As Double
        Dim Mean As Double
        Dim M2 As Double
        Dim Delta As Double
        Dim Count As Double
        Dim variance As Double
        Dim alpha As Double
        Dim AL As Double
        Dim AU As Double

        '
        '**********************************************************************
        '
        Count = 0.0
        Mean = 0.0
        M2 = 0.0
        '
        '    CALCULATE THE MEAN AND VARIANCE OF THE REPLICATES.
        '    NOTE THAT THIS IS DONE WITH A ONE-PASS ALGORITHM
        '
        For i = 1 To N
            Temp = Stats.X(i)
            If i > 1 Then
                temp2 = Count
                Count = Count + 1.0
                Temp = Temp - Mean
                Delta = Temp / Count
                Mean = Mean + Delta
                ' One-pass running mean and sum of squared deviations. Temp is the distance from
                ' the old mean and temp2 the old count, so M2 grows by (n-1)/n times Temp squared.
                ' For replicates 2 and 4: Count=2, Temp=2, Delta=1, Mean=3, M2=1*1*2=2, variance
                ' 2, S about 1.414.
                M2 = M2 + temp2 * Delta * Temp
            Else
                Count = 1.0
                Mean = Temp
            End If
        Next i
        '
        Stats.Mean = Mean
        '
        '    VARIANCE
        '
        If Count >= 2.0 Then
            variance = M2 / (Count - 1.0)
            Stats.S = System.Math.Sqrt(System.Math.Abs(variance))
        Else
            Stats.S = 0.0
        End If
        '
        '     SORT THE REPLICATES
        '
        ArraySorter.SortArray(N, Stats.X)
        '
        '    CALCULATE THE PERCENTILES ACCORDING TO CRITERIA
        ReDim Stats.LCL(p)
        ReDim Stats.UCL(p)
        For i = 1 To p
            alpha = X(i)
            ' Levels above 0.5 are folded, so 0.95 and 0.05 give the same pair of limits.
            If (alpha > 0.5) Then
                alpha = 1.0 - alpha
            End If
            ' With Count replicates, the outer tails need at least 2/Count of the mass. For 100
            ' replicates, alpha 0.05 passes (0.02 < 0.05) but alpha 0.01 is flagged. When N is 0,
            ' Count stays 0, 2/0 is positive infinity, and every level is flagged.
            If (2.0 / Count) > alpha Then
                '
                '    IF TOO FEW BOOTSTRAPS, THEN PERCENTILES ARE ALMOST MEANINGLESS
                '
                Stats.LCL(i) = -1.7E+308
                Stats.UCL(i) = -1.7E+308
            Else
                AL = Medians.PercentileValue(KZZ, alpha / 2.0, N, Stats.X)
                AU = Medians.PercentileValue(KZZ, 1.0 - alpha / 2.0, N, Stats.X)
                If KKK = 0 Then
                    Stats.LCL(i) = AL
                    Stats.UCL(i) = AU
                Else
                    ' Reflected limits mirror the percentiles about Stats.Value and are then
                    ' clamped to [Stats.Min, Stats.Max]. For Value 10, AL 8 and AU 13, this gives
                    ' LCL 7 and UCL 12.
                    Stats.LCL(i) = 2.0 * Stats.Value - AU
                    If Stats.LCL(i) < Stats.Min Then
                        Stats.LCL(i) = Stats.Min
                    End If
                    If Stats.LCL(i) > Stats.Max Then
                        Stats.LCL(i) = Stats.Max
                    End If
                    Stats.UCL(i) = 2.0 * Stats.Value - AL
                    If Stats.UCL(i) < Stats.Min Then
                        Stats.UCL(i) = Stats.Min
                    End If
                    If Stats.UCL(i) > Stats.Max Then
                        Stats.UCL(i) = Stats.Max
                    End If
                End If
            End If
        Next i
    End Sub

    Public Sub FitWeightedRegression(ByRef Counts As Integer, ByRef WidthAs As Integer, ByRef X As Double(), _
                                                                               ByRef Y As Double(), ByRef W As Double(), ByRef NCases As Integer(), ByRef Intercept As Double, _
                                                                               ByRef Slope As Double, ByRef Quadratic As Double)
        '
        ' Least Squares fitting, linear or quadratic
        '
        ' Data() with weights W().
        '
        Dim k As Integer
        Dim i As Integer
        Dim XVar As Double
        Dim YVar As Double
        Dim WVar As Double
        Dim Det As Double
        Dim XX As Double
        Dim XY As Double
        Dim X2X2 As Double
        Dim X2Y As Double
        Dim YY As Double
        Dim X2X As Double
        Dim X2 As Double
        Dim XQ As Double
        Dim QQ As Double
        Dim QY As Double
        Dim Temp As Double
        Dim EPS As Double

        EPS = ReportSettings.Epsilon
        ' Raise a zero or negative setting to a floor, so the weight and spread tests below still
        ' reject exact zeros.
        If EPS < 1.0E-20 Then
            EPS = 1.0E-20
        End If
        '
        If WidthAs <> 2 Then
            '
            '     CALCULATE THE COEFFICIENTS FOR A LINEAR LEAST SQUARES FIT
            '
            '          Y = a + BX
            '
            Quadratic = 0.0
            XY = 0.0
            YY = 0.0
            WVar = 0.0
            For k = 1 To Counts
                ' W is indexed by position k in the case list, but X and Y are indexed by the case
                ' number NCases(k). Callers must pass W in the same order as NCases.
                i = NCases(k)
                Temp = W(k)
                XX = X(i)
                YVar = Y(i)
                XY = XY + Temp * XX
                YY = YY + Temp * YVar
                WVar = WVar + Temp
            Next k
            '
            '    PERFORM CALCULATIONS IF TOTAL WEIGHTS ARE GREATER THAN 0
            '
            If WVar > EPS Then
                ' From here XY holds the weighted mean of X and YY the weighted mean of Y.
                ' Deviations are taken about these means in a second pass. For (0,1), (1,3), (2,5)
                ' with unit weights: means 1 and 3, X2X=2, X2Y=4, Slope=2, Intercept=1.
                YY = YY / WVar
                XY = XY / WVar
                X2X = 0.0
                X2Y = 0.0
                For k = 1 To Counts
                    i = NCases(k)
                    Temp = W(k)
                    XX = X(i) - XY
                    YVar = Y(i) - YY
                    X2 = Temp * XX
                    X2X = X2X + X2 * XX
                    X2Y = X2Y + X2 * YVar
                Next k
                ' If all selected X are equal, no slope exists, and the weighted mean of Y is
                ' returned as a flat line.
                If X2X > EPS Then
                    Slope = X2Y / X2X
                    Intercept = YY - Slope * XY
                Else
                    Intercept = YY
                    Slope = 0.0
                End If
            Else
                Intercept = 0.0
                Slope = 0.0
            End If
        Else
            '
            '     CALCULATE THE COEFFICIENTS FOR A QUADRATIC LEAST SQUARES FIT
            '
            '         Y = a + BX + CX(SQUARED)
            '
            XY = 0.0
            X2X2 = 0.0
            YY = 0.0
            WVar = 0.0
            For k = 1 To Counts
                i = NCases(k)
                Temp = W(k)
                XX = X(i)
                YVar = Y(i)
                X2 = Temp * XX
                XY = XY + X2
                X2X2 = X2X2 + X2 * XX
                YY = YY + Temp * YVar
                WVar = WVar + Temp
            Next k
            '
            '    PERFORM CALCULATIONS IF TOTAL WEIGHTS ARE GREATER THAN 0
            '
            If WVar > EPS Then
                YY = YY / WVar
                XY = XY / WVar
                ' X2X2 is the weighted mean of raw X squared, not of centred X. The same value is
                ' subtracted in the second regressor and used again in the intercept.
                X2X2 = X2X2 / WVar
                X2X = 0.0
                XQ = 0.0
                QQ = 0.0
                X2Y = 0.0
                QY = 0.0
                For k = 1 To Counts
                    i = NCases(k)
                    Temp = W(k)
                    XX = X(i) - XY
                    XVar = X(i) * X(i) - X2X2
                    YVar = Y(i) - YY
                    X2X = X2X + Temp * XX * XX
                    XQ = XQ + Temp * XX * XVar
                    QQ = QQ + Temp * XVar * XVar
                    X2Y = X2Y + Temp * XX * YVar
                    QY = QY + Temp * XVar * YVar
                Next k
                ' Det is the determinant of the 2x2 system in the two centred regressors. When it
                ' is not above EPS, the fit falls back to a straight line, and then to a flat
                ' line.
                Det = X2X * QQ - XQ * XQ
                '
                '    CALCULATE QUADRATIC COEFFICIENTS
                '
                If Det > EPS Then
                    Slope = (QQ * X2Y - XQ * QY) / Det
                    Quadratic = (X2X * QY - XQ * X2Y) / Det
                    Intercept = YY - Slope * XY - Quadratic * X2X2
                ElseIf X2X > EPS Then
                    '
                    '    TREAT AS LINEAR FIT
                    '
                    Quadratic = 0.0
                    If System.Math.Abs(X2X) > EPS Then
                        Slope = X2Y / X2X
                        Intercept = YY - Slope * XY
                    Else
                        Intercept = YY
                        Slope = 0.0
                    End If
                Else
                    Intercept = YY
                    Slope = 0.0
                    Quadratic = 0.0
                End If
            Else
                '
                '    TOTAL WEIGHT IS AS SMALL AS EPS
                '
                Intercept = 0.0
                Slope = 0.0
                Quadratic = 0.0
            End If
        End If
    End Sub

    Public Sub ComputeCorrelationInterval(ByRef M As Double, ByRef T1 As Double, ByRef ALPHA As Double, ByRef ALPHAL As Double, ByRef _
                                                                  ALPHAU As Double, ByRef ZL As Double, ByRef ZU As Double, ByRef TValue As Double, ByRef PValue As Double, _
                                                                  ByRef EPS As Double, ByRef IFLAG As Integer)
        '******************************************************************************
        '     Computes the Fisher's Z transform of the correlation
        '                   Z=.5*LN((1+T1)/(1-T1))
        '     the confidence limits based on it, and the p-value for testing whether
        '     T1=0 or not.
        '******************************************************************************
        '
        'M       - DOUBLE PRECISION, number of bivariate data values      (INPUT)
        'T1      - DOUBLE PRECISION, the correlation coefficient           (INPUT)
        'ALPHA   - DOUBLE PRECISION, the significance level                (INPUT)
        'ALPHAL  - DOUBLE PRECISION, lower confidence limit for T1,
        '          found by bisection                                      (OUTPUT)
        'ALPHAU  - DOUBLE PRECISION, upper confidence limit for T1,
        '          found by bisection                                      (OUTPUT)
        'ZL      - DOUBLE PRECISION, lower limit based on the Z transform  (OUTPUT)
        'ZU      - DOUBLE PRECISION, upper limit based on the Z transform  (OUTPUT)
        'TValue  - DOUBLE PRECISION, t statistic for T1=0                  (OUTPUT)
        'PValue  - DOUBLE PRECISION, two-sided p-value for T1=0            (OUTPUT)
        'EPS     - DOUBLE PRECISION, tolerance of the bisection            (INPUT)
        'IFLAG   - INTEGER, if 0 the bisection limits are calculated       (INPUT)
        '
        '          If size of M is 3 or less, all outputs are -1.7D+308
        Dim RTVAL As Double
        '
        Dim VL As Double
        Dim VM As Double
        Dim J As Integer
        Dim finvER As Double
        Dim FL As Double
        Dim FR As Double
        Dim Z1 As Double
        Dim DFREE As Double

        '
        ' CHECK FOR OBVIOUS ERRORS
        '
        If T1 = -1.7E+308 Then
            ALPHAL = -1.7E+308
            ALPHAU = -1.7E+308
            ZL = -1.7E+308
            ZU = -1.7E+308
            TValue = -1.7E+308
            PValue = -1.7E+308
            Exit Sub
        End If
        '
        If T1 >= 1.0 Then
            ' A perfect correlation returns the limits equal to the correlation itself, with
            ' p-value 0 and no t statistic.
            ALPHAL = 1.0
            ALPHAU = 1.0
            ZL = 1.0
            ZU = 1.0
            TValue = -1.7E+308
            PValue = 0.0
            Exit Sub
        End If
        '
        If T1 <= -1.0 Then
            ALPHAL = -1.0
            ALPHAU = -1.0
            ZL = -1.0
            ZU = -1.0
            TValue = -1.7E+308
            PValue = 0.0
            Exit Sub
        End If
        '
        If M <= 3 Then
            ALPHAL = -1.7E+308
            ALPHAU = -1.7E+308
            ZL = -1.7E+308
            ZU = -1.7E+308
            TValue = -1.7E+308
            PValue = -1.7E+308
            Exit Sub
        End If
        '
        If M >= 3 Then
            ' t = |r| / sqrt((1-r^2)/(M-2)) with M-2 degrees of freedom, two-sided. For r=0.5 and
            ' M=11: sqrt(0.75/9)=0.2887 and t is about 1.732.
            TValue = System.Math.Sqrt(System.Math.Abs(1.0 - T1 * T1) / CDbl(M - 2))
            If TValue > 0.0 Then
                TValue = System.Math.Abs(T1) / TValue
                DFREE = M - 2.0
                PValue = (1.0 - NormalDistribution.TDistributionCdf(TValue, DFREE)) * 2.0
            Else
                TValue = -1.7E+308
                PValue = -1.7E+308
            End If
        Else
            TValue = -1.7E+308
            PValue = -1.7E+308
        End If

        '
        '     COMPUTE THE TRANSFORM
        '
        RTVAL = ALPHA / 2.0
        ' Z-based limits: Z1 plus or minus the quantile times 1/sqrt(M-3). For r=0.5 and M=28, Z1
        ' is 0.5493 and the standard error is 0.2. With quantile 1.96 this gives Z limits 0.157
        ' and 0.941 before mapping back.
        Z1 = System.Math.Log((1.0 + T1) / (1.0 - T1)) / 2.0
        finvER = System.Math.Sqrt(1.0 / CDbl(M - 3))
        ' Abs makes the result independent of which tail the quantile routine returns.
        FL = System.Math.Abs(NormalDistribution.ComputeNormalQuantile(RTVAL))
        FR = Z1 - FL * finvER
        FL = Z1 + FL * finvER
        ZL = MathHelper.HyperbolicTangent(3, FR)
        ZU = MathHelper.HyperbolicTangent(3, FL)
        If IFLAG = 0 Then

            ' CALCULATING THE CONFIDENCE LIMITS FOR T1 USING BISECTION
            '
            'SET INITIAL INTERVAL
            '
            VM = T1
            ' The lower limit is searched on [-1, T1] and the upper limit on [T1, 1]. Each loop
            ' stops after 151 halvings, or sooner when the bracket is narrower than EPS. With EPS
            ' of 0 or less, all 151 steps run. The limit returned is the last midpoint.
            VL = -1.0

            For J = 1 To 151

                '       PERFORMING BISECTION LOOP
                '
                ALPHAL = (VM + VL) / 2.0
                FL = 1.0 - NormalDistribution.CorrelationCdf(T1, M, ALPHAL)
                If FL > RTVAL Then
                    VM = ALPHAL
                Else
                    VL = ALPHAL
                End If
                If System.Math.Abs(VM - VL) < EPS Then
                    Exit For
                End If
            Next J

            '
            'SET INITIAL VALUE FOR VM
            '
            VM = 1.0
            VL = T1
            For J = 1 To 151

                '       PERFORMING BISECTION LOOP
                '
                ALPHAU = (VM + VL) / 2.0
                FL = NormalDistribution.CorrelationCdf(T1, M, ALPHAU)
                If FL > RTVAL Then
                    VL = ALPHAU
                Else
                    VM = ALPHAU
                End If
                If System.Math.Abs(VM - VL) < EPS Then
                    Exit For
                End If
            Next J
            '
            'MAKE SURE |ALPHAL| <= |ALPHAU|
            'USING A SIMPLE INTERCHANGE HERE
            '
            If System.Math.Abs(ALPHAL) > System.Math.Abs(ALPHAU) Then
                MathHelper.SwapElements(ALPHAL, ALPHAU)
            End If
            '
        End If
    End Sub

    Public Sub ComputeFisherZInterval(ByRef M As Double, ByRef T1 As Double, ByRef ALPHA As Double, ByRef ZL As Double, ByRef ZU As Double)

        '     Computes the confidence limits for the correlation T1 based on
        '     Fisher's Z transform
        '                   Z=.5*LN((1+T1)/(1-T1))
        '     with the variance (1+T1*T1/2)/(M-3).
        '******************************************************************************
        '
        ' M       -DOUBLE PRECISION, number of bivariate data values    (INPUT)
        ' T1      -DOUBLE PRECISION, the correlation coefficient        (INPUT)
        ' ALPHA   -DOUBLE PRECISION, the significance level             (INPUT)
        ' ZL      -DOUBLE PRECISION, lower confidence limit             (OUTPUT)
        '          If size of M is 3 or less, ZL=-1.7D+308
        ' ZU      -DOUBLE PRECISION, upper confidence limit             (OUTPUT)
        '          If size of M is 3 or less, ZU=-1.7D+308
        '
        Dim RTVAL As Double
        Dim RHOEST As Double
        Dim A As Double
        Dim finvER As Double
        Dim FL As Double
        Dim FR As Double
        '
        If T1 = -1.7E+308 Then
            ZL = -1.7E+308
            ZU = -1.7E+308
            '
        ElseIf T1 >= 1.0 Then
            ZL = -1.7E+308
            ZU = 1.0
            '
        ElseIf T1 <= -1.0 Then
            ZL = -1.0
            ZU = -1.7E+308
            '
        ElseIf M <= 3 Then
            ZL = -1.7E+308
            ZU = -1.7E+308
            '
        Else
            RTVAL = ALPHA / 2.0

            'COMPUTE THE TRANSFORM
            '
            A = ((1.0 + T1) / (1.0 - T1))
            A = System.Math.Log(A) / 2.0
            RHOEST = T1 * T1 / 2.0
            ' Variance (1 + r^2/2)/(M-3). For r=0.5 and M=28: 1.125/25 = 0.045, so the standard
            ' error is about 0.212.
            RHOEST = (1.0 + RHOEST) / CDbl(M - 3)
            finvER = System.Math.Sqrt(RHOEST)
            FL = System.Math.Abs(NormalDistribution.ComputeNormalQuantile(RTVAL))
            FL = FL * finvER
            FR = A - FL
            FL = A + FL
            ZL = MathHelper.HyperbolicTangent(3, FR)
            ZU = MathHelper.HyperbolicTangent(3, FL)
        End If

        '
    End Sub

    Public Sub ComputeFixedVarianceZInterval(ByRef M As Double, ByRef T1 As Double, ByRef ALPHA As Double, ByRef ZL As Double, ByRef ZU As Double)

        '     Computes the confidence limits for the correlation T1 based on
        '     Fisher's Z transform
        '            Z=.5*LN((1+T1)/(1-T1))
        '     with the variance .437/(M-4).
        '******************************************************************************
        '
        ' M       - DOUBLE PRECISION, number of bivariate data values   (INPUT)
        ' T1      - DOUBLE PRECISION, the correlation coefficient       (INPUT)
        ' ALPHA   - DOUBLE PRECISION, the significance level            (INPUT)
        ' ZL      - DOUBLE PRECISION, lower confidence limit            (OUTPUT)
        '           If size of M is 3 or less, ZL=-1.7D+308
        ' ZU      - DOUBLE PRECISION, upper confidence limit            (OUTPUT)
        '           If size of M is 3 or less, ZU=-1.7D+308
        '
        Dim RTVAL As Double
        Dim RHOEST As Double
        Dim A As Double
        Dim finvER As Double
        Dim FL As Double
        Dim FR As Double
        '
        If T1 = -1.7E+308 Then
            ZL = -1.7E+308
            ZU = -1.7E+308
            '
        ElseIf T1 >= 1.0 Then
            ZL = -1.7E+308
            ZU = 1.0
            '
        ElseIf T1 <= -1.0 Then
            ZL = -1.0
            ZU = -1.7E+308
            '
        ElseIf M <= 3 Then
            ZL = -1.7E+308
            ZU = -1.7E+308
            '
        Else
            RTVAL = ALPHA / 2.0

            RHOEST = 0.437

            '     COMPUTE THE TRANSFORM
            '
            A = ((1.0 + T1) / (1.0 - T1))
            A = System.Math.Log(A) / 2.0
            '
            RHOEST = RHOEST / CDbl(M - 4)
            finvER = System.Math.Sqrt(RHOEST)
            FL = System.Math.Abs(NormalDistribution.ComputeNormalQuantile(RTVAL))
            FL = FL * finvER
            FR = A - FL
            FL = A + FL
            ZL = MathHelper.HyperbolicTangent(3, FR)
            ZU = MathHelper.HyperbolicTangent(3, FL)
            '
        End If
        '
    End Sub

    Public Sub ComputeCorrelationBounds(ByRef M As Double, ByRef IFLAG As Integer, ByRef R As Double, ByRef VarR As Double, ByRef TestV As Double)
        '******************************************************************************
        '     COMPUTES THE T STATISTIC OF A CORRELATION AND THE P-VALUE
        '     FOR TESTING THE ZERO CORRELATION HYPOTHESIS
        '******************************************************************************
        '
        ' M        DOUBLE PRECISION NUMBER OF BIVARIATE DATA VALUES            (INPUT)
        ' IFLAG    INTEGER VARIABLE, THE TYPE OF TEST                          (INPUT)
        '   =0    TWO-SIDED TEST
        '   =1    LOWER TAIL PROBABILITY
        '   ELSE  UPPER TAIL PROBABILITY
        ' R        DOUBLE PRECISION CORRELATION COEFFICIENT                    (INPUT)
        ' VarR     DOUBLE PRECISION THE T STATISTIC                            (OUTPUT)
        ' TestV    DOUBLE PRECISION THE P-VALUE                                (OUTPUT)
        '
        Dim SE As Double
        Dim DFREE As Double
        If R = -1.7E+308 Then
            VarR = -1.7E+308
            TestV = -1.7E+308
        ElseIf R >= 1.0 Then
            VarR = -1.7E+308
            TestV = -1.7E+308
        ElseIf R <= -1.0 Then
            VarR = -1.7E+308
            TestV = -1.7E+308
        ElseIf M <= 3 Then
            VarR = -1.7E+308
            TestV = -1.7E+308
        Else
            '
            '============================================================
            ' MEANINGFUL SAMPLES
            '============================================================
            '
            '     COMPUTE THE P-VALUE ACCORDING TO VALUE OF IFLAG
            '
            If M >= 3 Then
                SE = System.Math.Sqrt(System.Math.Abs(1.0 - R * R) / CDbl(M - 2))
                If SE > 0.0 Then
                    ' IFLAG 0 uses |R| and doubles the upper tail. Other values use signed R, with
                    ' 1 giving the lower tail and anything else the upper tail.
                    Select Case IFLAG
                        Case 0
                            VarR = System.Math.Abs(R) / SE
                            DFREE = M - 2.0
                            TestV = (1.0 - NormalDistribution.TDistributionCdf(VarR, DFREE)) * 2.0
                        Case 1
                            VarR = R / SE
                            DFREE = M - 2.0
                            TestV = NormalDistribution.TDistributionCdf(VarR, DFREE)
                        Case Else
                            VarR = R / SE
                            DFREE = M - 2.0
                            TestV = 1.0 - NormalDistribution.TDistributionCdf(VarR, DFREE)
                    End Select
                Else
                    VarR = -1.7E+308
                    TestV = -1.7E+308
                End If
            Else
                VarR = -1.7E+308
                TestV = -1.7E+308
            End If
        End If
    End Sub

    Public Sub ComputeCorrelationDifferenceTest(ByRef M As Double, ByRef IFLAG As Integer, ByRef T1 As Double, ByRef TestV As Double, ByRef VarT1 As Double, ByRef DIFFE As Double, ByRef DIFFL As Double, ByRef DIFFU As Double, ByRef NUMD As Integer)
        '
        ' THIS SUBROUTINE COMPUTES THE HYPOTHESIS TESTS FOR
        '         H0: T1 = R
        'IFLAG = 0   H1: T1 .NE. R
        'IFLAG = 1   H1: T1 .LT. R
        'IFLAG = 2   H1: T1 .GT. R
        '
        ' DIFFE RECEIVES THE TEST STATISTIC, DIFFL THE P-VALUE
        '
        Dim A As Double
        Dim B As Double
        Dim TS1 As Double
        Dim PTAIL As Double
        Dim TS As Double
        Dim VARR As Double
        If T1 = -1.7E+308 Then
            VarT1 = -1.7E+308
            DIFFE = -1.7E+308
            DIFFL = -1.7E+308
        ElseIf T1 >= 1.0 Then
            VarT1 = -1.7E+308
            DIFFE = -1.7E+308
            DIFFL = -1.7E+308
        ElseIf T1 <= -1.0 Then
            VarT1 = -1.7E+308
            DIFFE = -1.7E+308
            DIFFL = -1.7E+308
        ElseIf M <= 3 Then
            VarT1 = -1.7E+308
            DIFFE = -1.7E+308
            DIFFL = -1.7E+308
        Else
            '
            '    IF ROUTINE GETS TO HERE, THE DATA IS MEANINGFUL
            '
            '    Z0=LN((1+T1)/(1-T1))/2
            '    Zr=LN((1+R)/(1-R))/2
            '    TS=(Z0-Zr)*SQRT(M-3)
            '
            A = ((1.0 + T1) / (1.0 - T1))
            A = System.Math.Log(A) / 2.0
            '
            B = ((1.0 + TestV) / (1.0 - TestV))
            B = System.Math.Log(B) / 2.0

            TS1 = 1.0 / CDbl(M - 3)
            TS1 = System.Math.Sqrt(TS1)
            ' TS = (Z0 - Zr)*sqrt(M-3). For T1=0.5, R=0.3 and M=28: A=0.5493, B=0.3095, TS about
            ' 1.199.
            TS = (A - B) / TS1
            DIFFE = TS
            '
            Select Case IFLAG
                Case 0
                    PTAIL = -System.Math.Abs(TS)
                    DIFFL = NormalDistribution.NormalCdf(PTAIL) * 2.0
                Case 1
                    DIFFL = NormalDistribution.NormalCdf(TS)
                Case Else
                    DIFFL = 1.0 - NormalDistribution.NormalCdf(TS)
            End Select
            '
            ' PROBABILITIES FROM THE DISTRIBUTION OF THE CORRELATION
            '
            Select Case IFLAG
                ' The second p-value, in VarT1, comes from the distribution of the correlation
                ' under TestV. In the two-sided case it adds both tails at equal distance |T1 -
                ' TestV| either side of TestV.
                Case 0
                    VARR = System.Math.Abs(T1 - TestV)
                    PTAIL = TestV - VARR
                    B = NormalDistribution.CorrelationCdf(PTAIL, M, TestV)
                    PTAIL = TestV + VARR
                    A = 1.0 - NormalDistribution.CorrelationCdf(PTAIL, M, TestV)
                    VarT1 = B + A
                Case 1
                    VarT1 = NormalDistribution.CorrelationCdf(T1, M, TestV)
                Case Else
                    VarT1 = 1.0 - NormalDistribution.CorrelationCdf(T1, M, TestV)
            End Select
        End If
    End Sub

    Public Sub ComputeCorrelationDifferenceStatistic(ByRef M As Double, ByRef IFLAG As Integer, ByRef T1 As Double, ByRef TestV As Double, ByRef DIFFE As Double, ByRef DIFFU As Double)

        '******************************************************************************
        '     THIS SUBROUTINE COMPUTES THE HYPOTHESIS TESTS FOR
        '             H0: T1 = R
        '     IFLAG = 0     H1: T1 .NE. R
        '     IFLAG = 1     H1: T1 .LT. R
        '     IFLAG = 2     H1: T1 .GT. R
        '     DIFFE RECEIVES THE TEST STATISTIC, DIFFU THE P-VALUE
        '******************************************************************************
        Dim A As Double
        Dim B As Double
        Dim varr As Double
        Dim PTAIL As Double
        Dim TS As Double
        Dim TS1 As Double

        If T1 = -1.7E+308 Then
            DIFFE = -1.7E+308
            DIFFU = -1.7E+308
        ElseIf T1 >= 1.0 Then
            DIFFE = -1.7E+308
            DIFFU = -1.7E+308
        ElseIf T1 <= -1.0 Then
            DIFFE = -1.7E+308
            DIFFU = -1.7E+308
        ElseIf M <= 3 Then
            DIFFE = -1.7E+308
            DIFFU = -1.7E+308
        Else
            '
            '    IF ROUTINE GETS TO HERE, THE DATA IS MEANINGFUL
            '
            '    Z0=LN((1+T1)/(1-T1))/2
            '    Zr=LN((1+R)/(1-R))/2
            '    VARIANCE OF Z0 IS (1+T1*T1/2)/(M-3)
            '
            A = ((1.0 + T1) / (1.0 - T1))
            A = System.Math.Log(A) / 2.0
            '
            B = ((1.0 + TestV) / (1.0 - TestV))
            B = System.Math.Log(B) / 2.0
            varr = (1.0 + T1 * T1 / 2.0) / CDbl(M - 3)
            TS1 = System.Math.Sqrt(varr)
            ' Unlike ComputeCorrelationDifferenceTest, the standard error here depends on T1,
            ' through (1 + T1^2/2)/(M-3).
            TS = (A - B) / TS1

            DIFFE = TS
            '
            Select Case IFLAG
                Case 0
                    PTAIL = -System.Math.Abs(TS)
                    DIFFU = NormalDistribution.NormalCdf(PTAIL) * 2.0
                Case 1
                    DIFFU = NormalDistribution.NormalCdf(TS)
                Case Else
                    DIFFU = 1.0 - NormalDistribution.NormalCdf(TS)
            End Select
            '
        End If
    End Sub

    Public Sub ComputeTwoTailedPValue(ByRef IFLAG As Integer, ByRef TS As Double, ByRef DIFFU As Double)
        '******************************************************************************
        '     THIS SUBROUTINE COMPUTES THE P-VALUE OF THE NORMAL TEST STATISTIC TS
        '     IFLAG = 0     TWO-SIDED
        '     IFLAG = 1     LOWER TAIL
        '     IFLAG = 2     UPPER TAIL
        '******************************************************************************
        Dim PTAIL As Double

        '
        Select Case IFLAG
            Case 0
                ' Two-sided p-value as 2*Phi(-|TS|). The tail is taken directly, so large |TS|
                ' does not lose precision through 1 - Phi. Any IFLAG other than 0 or 1 gives the
                ' upper tail.
                PTAIL = -System.Math.Abs(TS)
                DIFFU = NormalDistribution.NormalCdf(PTAIL) * 2.0
            Case 1
                DIFFU = NormalDistribution.NormalCdf(TS)
            Case Else
                DIFFU = 1.0 - NormalDistribution.NormalCdf(TS)
        End Select
        '
    End Sub

    Public Sub ComputeFixedVarianceCorrelationDifference(ByRef M As Double, ByRef IFLAG As Integer, ByRef T1 As Double, ByRef TestV As Double, ByRef DIFFE As Double, ByRef DIFFU As Double)
        '******************************************************************************
        '     THIS SUBROUTINE COMPUTES THE HYPOTHESIS TESTS FOR
        '             H0: T1 = R
        '     IFLAG = 0     H1: T1 .NE. R
        '     IFLAG = 1     H1: T1 .LT. R
        '     IFLAG = 2     H1: T1 .GT. R
        '     DIFFE RECEIVES THE TEST STATISTIC, DIFFU THE P-VALUE
        '******************************************************************************
        Dim A As Double
        Dim B As Double
        Dim TS1 As Double
        Dim PTAIL As Double
        Dim TS As Double
        Dim varr As Double
        If T1 = -1.7E+308 Then
            DIFFE = -1.7E+308
            DIFFU = -1.7E+308
        ElseIf T1 >= 1.0 Then
            DIFFE = -1.7E+308
            DIFFU = -1.7E+308
        ElseIf T1 <= -1.0 Then
            DIFFE = -1.7E+308
            DIFFU = -1.7E+308
        ElseIf M <= 3 Then
            DIFFE = -1.7E+308
            DIFFU = -1.7E+308
        Else
            '
            '    IF ROUTINE GETS TO HERE, THE DATA IS MEANINGFUL
            '
            '    Z0=LN((1+T1)/(1-T1))/2
            '    Zr=LN((1+R)/(1-R))/2
            '    VARIANCE OF Z0 IS .437/(M-4)
            '
            A = ((1.0 + T1) / (1.0 - T1))
            A = System.Math.Log(A) / 2.0
            '
            varr = 0.437
            '
            B = ((1.0 + TestV) / (1.0 - TestV))
            B = System.Math.Log(B) / 2.0

            ' With variance 0.437/(M-4), T1=0.5, R=0.3 and M=48: the standard error is about
            ' 0.0997 and TS about 2.41.
            TS1 = varr / CDbl(M - 4)
            TS1 = System.Math.Sqrt(TS1)
            TS = (A - B) / TS1
            DIFFE = TS
            '
            Select Case IFLAG
                Case 0
                    PTAIL = -System.Math.Abs(TS)
                    DIFFU = NormalDistribution.NormalCdf(PTAIL) * 2.0
                Case 1
                    DIFFU = NormalDistribution.NormalCdf(TS)
                Case Else
                    DIFFU = 1.0 - NormalDistribution.NormalCdf(TS)
            End Select
        End If
        '
    End Sub

    Public Sub ComputeKendallTau(ByVal N As Integer, ByVal X As Double(), ByVal Y As Double(), ByRef TS As Double, ByRef PVAL As Double)
        '
        ' THIS SUBROUTINE DOES KENDALL'S TAU RANK CORRELATION TEST WHICH MEASURES
        ' THE DEPENDENCE OF TWO RANDOM VARIABLES
        '
        '    N: NUMBER OF PAIRS OF (X,Y) VALUES,
        '    ARRAY X: OBSERVATIONS OF THE FIRST VARIABLE.
        '    ARRAY Y: OBSERVATIONS THAT CORRESPOND TO ARRAY X OBSERVATIONS.
        '
        Dim index As Integer
        Dim index1 As Integer
        Dim i1 As Integer
        Dim RX() As Integer
        Dim RY() As Integer
        Dim NCases() As Integer
        Dim icount As Integer
        Dim j As Integer
        Dim XY As Double
        Dim X0 As Double
        Dim XV As Double
        Dim XVar As Double
        Dim M1 As Double
        Dim M2 As Double
        Dim M3 As Double
        Dim Temp As Double
        Dim MS As Double
        Dim ARES As Double
        Dim F1 As Double
        Dim SDS As Double
        Dim VarS As Double
        '
        ReDim RX(N)
        ReDim RY(N)
        ReDim NCases(N)
        ArraySorter.RankIndices(N, X, RX)
        ArraySorter.RankIndices(N, Y, RY)
        icount = 0
        ArraySorter.SortIndices(icount, N, RY, NCases)
        '
        ProgressReporter.DoEvents()
        '
        M1 = 0.0
        M2 = 0.0
        M3 = 0.0
        F1 = 0.0
        X0 = 0.0
        XVar = 0.0
        ' With two or fewer pairs, both outputs are 0 and no tie or S work is done.
        If N <= 2 Then
            TS = 0.0
            PVAL = 0.0
            Exit Sub
        End If
        '
        '     TIES IN X
        '
        For index = 1 To N
            ' Runs of equal X are found by walking the cases in RX order. This relies on RX
            ' listing the cases so that equal X values are adjacent.
            i1 = RX(index)
            XV = X(i1)
            MS = 1.0
            For index1 = (index + 1) To N
                If X(RX(index1)) <> XV Then
                    Exit For
                Else
                    MS = MS + 1.0
                    ' Advancing the loop variable skips the rest of the tied run, so each group of
                    ' t equal values is counted once.
                    index = index + 1
                End If
            Next index1
            If MS > 1.0 Then
                ' ARES = t(t-1). M1, M2 and M3 collect t(t-1), t(t-1)(t-2) and t(t-1)(2t+5) over
                ' the X tie groups, for the tie-corrected variance of S.
                ARES = MS * MS - MS
                M1 = M1 + ARES
                M2 = M2 + ARES * (MS - 2.0)
                M3 = M3 + ARES * (2.0 * MS + 5.0)
            End If
        Next index

        '
        '     TIES IN Y
        '
        For index = 1 To N
            i1 = RY(index)
            SDS = Y(i1)
            MS = 1.0
            For index1 = (index + 1) To N
                If Y(RY(index1)) <> SDS Then
                    Exit For
                Else
                    MS = MS + 1.0
                    index = index + 1
                End If
            Next index1
            If MS > 1.0 Then
                ARES = MS * MS - MS
                F1 = F1 + ARES
                X0 = X0 + ARES * (MS - 2.0)
                XVar = XVar + ARES * (2.0 * MS + 5.0)
            End If
        Next index
        ' XV = N(N-1). Without ties and with N=10: XV=90, and VarS = 90*25/18 = 125.
        XV = N * N - N
        '
        '     VARIANCE OF S
        '
        VarS = (XV * (2 * N + 5) - M3 - XVar) / 18.0
        VarS = VarS + M2 * X0 / (9.0 * XV * (N - 2))
        VarS = VarS + M1 * F1 / (2.0 * XV)
        '
        '     THE RANKS ARE NOW SET
        '
        '     calculate S
        '

        Temp = 0.0
        ' X0 is reused here as a sign. This is only valid because VarS was completed above from
        ' its tie sum.
        For i1 = 2 To N
            index = RX(i1)
            ' S sums the product of the X and Y order signs over every pair. Pairs tied in either
            ' variable add 0.
            For index1 = 1 To (i1 - 1)
                j = RX(index1)
                XY = 0.0
                If (X(index) > X(j)) Then
                    XY = 1.0
                Else
                    If (X(index) < X(j)) Then
                        XY = -1.0
                    End If
                End If
                X0 = 0.0
                If (Y(index) > Y(j)) Then
                    X0 = 1.0
                Else
                    If (Y(index) < Y(j)) Then
                        X0 = -1.0
                    End If
                End If
                Temp = Temp + XY * X0
            Next index1
        Next i1
        ' The tau-b denominator is sqrt((n0 - Σt(t-1)/2)(n0 - Σu(u-1)/2)) with n0 = N(N-1)/2.
        ' Without ties and with N=10 it is 45, so TS = S/45. If every X or every Y is tied, TS is
        ' 0.
        ARES = System.Math.Abs((XV - M1) * (XV - F1) / 4.0)
        ARES = System.Math.Sqrt(ARES)

        If ARES = 0.0 Then
            TS = 0.0
        Else
            TS = Temp / ARES
        End If

        '

        If Temp < 0 Then
            PVAL = (Temp + 1) / System.Math.Sqrt(VarS)
        ElseIf Temp > 0 Then
            PVAL = (Temp - 1) / System.Math.Sqrt(VarS)
        Else
            PVAL = 0.0
        End If
    End Sub

    Public Function ComputeFisherZStatistic(ByRef CORR As Double, ByRef M As Double) As Double
        '******************************************************************************
        '     Given a correlation coefficient CORR and the data length (size) M,
        '     returns the Fisher Z transform of CORR divided by its standard
        '     error 1/SQRT(M-3).
        '******************************************************************************
        '
        Dim A As Double
        Dim SE As Double
        '
        If M <= 3 Or System.Math.Abs(CORR) >= 1.0 Then
            ComputeFisherZStatistic = -1.7E+308
            Exit Function
        End If
        A = System.Math.Log((1.0 + CORR) / (1.0 - CORR)) / 2.0
        SE = System.Math.Sqrt(1.0 / CDbl(M - 3))
        ' This is Z times sqrt(M-3). For CORR=0.5 and M=28: 0.5493*5, about 2.747.
        ComputeFisherZStatistic = A / SE
        '
    End Function
End Module
End Namespace
