' Estimates Weibull life-distribution parameters for one group of rows at a time and derives the
' report quantities from them. SummarizeNonparametric copies the rows of the group chosen by
' GroupPointer into a working array and computes Kaplan-Meier and cumulative-hazard estimates. It
' also stores the group counts and time ranges that the fitting routines later read, such as N,
' TMin, SigmaFailedTime, SumTotalCount and SumFailedCount. Rank regression fills wPP through
' ComputeRankWeights, searching for a threshold first when ParameterCount is 2, while
' EstimateMleShape fills wMLE by Newton iteration and scores it with ComputeLogLikelihood.
' ComputeConfidenceLimits must follow the maximum likelihood fit, because it writes the covariance
' matrix F2Int that ComputeReliabilityBounds and the percentile limits read. A Censor of 1 marks a
' failure and 0 a censored row, arrays are used from index 1, and -1.7E+308 marks a missing or
' impossible value.
Imports System.Math

Namespace Reporting
Module WeibullEstimators

    ''' <summary>
    ''' For both lognormal cases the Shape field carries the log-scale location and Scale the
    ''' log-scale spread; for the normal case Shape is the location itself. The threshold shifts the
    ''' mean, median and mode but never the variance. Any ReportType other than 1 or 2 takes the
    ''' normal branch.
    ''' </summary>
    Public Sub ComputeMomentsByDistribution(ByRef ReportType As Integer, ByRef DParms As PoissonModels.WeibullParmsType)
        'Purpose: This routine fills the parameter structure with the mean,
        '  median, mode, and variance of the distribution chosen by ReportType.
        '  Note that DParms has the threshold, scale, and shape fields
        '  already filled when you enter this routine.

        Dim DThresh As Double
        Dim DScale As Double
        Dim DShape As Double

        DThresh = DParms.Threshold.Value
        DScale = DParms.Scale.Value
        DShape = DParms.Shape.Value

        Select Case ReportType

            Case 1 'Lognormal
                ' Example: threshold 0, Shape 0 and Scale 1 give mean e^0.5 ≈ 1.649, median 1,
                ' mode e^-1 ≈ 0.368 and variance e(e - 1) ≈ 4.670.
                DParms.Mean = DThresh + Exp(DShape + DScale * DScale / 2)
                DParms.median = DThresh + Exp(DShape)
                DParms.Mode = DThresh + Exp(DShape - DScale * DScale)
                DParms.Variance = Exp(2 * DShape + DScale * DScale) * _
                     (Exp(DScale * DScale) - 1)

            Case 2 'Base 10 lognormal
                ' Mirrors case 1 with powers of 10 in place of Exp; the squared spread is
                ' multiplied by 2.30258509299405 in the mean, mode and variance exponents.
                DParms.Mean = DThresh + 10 ^ (DShape + DScale * DScale * 2.30258509299405 / 2)
                DParms.median = DThresh + 10 ^ (DShape)
                DParms.Mode = DThresh + 10 ^ (DShape - 2.30258509299405 * DScale * DScale)
                ' Reuses DParms.Mean set two lines above, so the mean must be assigned before the
                ' variance; the squared distance of the mean from the threshold is scaled by the
                ' spread factor.
                DParms.Variance = (DParms.Mean - DThresh) * (DParms.Mean - DThresh) * (10 ^ (2.30258509299405 * DScale * DScale) - 1.0#)

            ' The normal case is symmetric and unimodal, so mean, median and mode all equal
            ' threshold plus Shape, and Scale acts as the standard deviation.
            Case Else 'Normal
                DParms.Mean = DThresh + DShape
                DParms.median = DThresh + DShape
                DParms.Mode = DThresh + DShape
                DParms.Variance = DScale * DScale
        End Select
    End Sub

    ''' <summary>
    ''' Computes 1 / (1 + (B / rank) * F), where F comes from NormalDistribution.InverseF at 1 -
    ''' Probability with 2B and 2 * rank degrees of freedom. This is the usual link between Beta and
    ''' F quantiles, so at Probability 0.5, the value ComputeRankProbability passes, it is the exact
    ''' median rank. The rank may be fractional, because ComputeRankWeights supplies adjusted ranks.
    ''' A rank of zero or below returns 0 without calling InverseF.
    ''' </summary>
    Public Function ComputeBetaMedianRank(ByRef Probability As Double, ByRef FailureMode As Double, ByRef N As Double) As Double
        'Purpose: This routine finds the rank position for the given
        '  probability from the inverse of the F distribution.

        Dim A As Double
        Dim B As Double
        Dim X As Double
        Dim Q As Double
        Dim C As Double
        Dim D As Double

        If (FailureMode > 0) Then
            ' B counts the sample items from this rank to the end; doubling B and the rank gives
            ' the two degrees of freedom.
            B = N - FailureMode + 1
            Q = 1 - Probability
            C = B + B
            D = FailureMode + FailureMode
            A = NormalDistribution.InverseF(Q, C, D)
            X = 1 / (1 + (B / FailureMode) * A)
        Else
            X = 0
        End If
        ComputeBetaMedianRank = X

    End Function

    ''' <summary>
    ''' Reliability at RelTime is exp(-exp(EC)), where EC is shape times the log of (time minus
    ''' threshold) over scale. The limits come from a normal interval on EC whose variance is built
    ''' by the delta method from F2Int, so ComputeConfidenceLimits must have filled F2Int first.
    ''' Upper, Lower and Value are all outputs.
    ''' </summary>
    Public Sub ComputeReliabilityBounds(ByRef RelTime As Double, ByRef CL As Double, ByRef DParms As PoissonModels.WeibullParmsType, ByRef Upper As Double, ByRef Lower As Double, ByRef Value As Double)
        'Purpose: Given a reliability time of RelTime, we compute the
        'reliability and its confidence limits.

        Dim EX As Double
        Dim EC As Double
        Dim B1 As Double
        Dim SP As Double
        Dim VAR5 As Double
        Dim VAR8 As Double
        Dim AL As Double
        Dim AU As Double

        EX = RelTime - DParms.Threshold.Value
        ' At or before the threshold no failure can have occurred, so the reliability and both
        ' limits are 1.
        If (EX <= 0) Then
            Lower = 1
            Upper = 1
            Value = 1
            Exit Sub
        End If

        SP = DParms.Scale.Value
        B1 = DParms.Shape.Value
        ' A nonpositive scale leaves Log(SP) undefined, so the same all-ones result is returned.
        If (SP <= 0) Then
            Lower = 1
            Upper = 1
            Value = 1
            Exit Sub
        End If
        ' Example: when time minus threshold equals the scale, EC = 0 and Value = exp(-1) ≈ 0.368
        ' whatever the shape.
        EC = B1 * (Log(EX) - Log(SP))
        ' VAR5 weights the scale variance F2Int(1,1), the shape variance F2Int(2,2) and their
        ' covariance F2Int(1,2) by the partial derivatives of EC divided by the shape. Multiplying
        ' by B1 squared on the next line gives the variance of EC itself.
        VAR5 = DParms.F2Int(1, 1) / SP ^ 2 + EC * EC * DParms.F2Int(2, 2) / B1 ^ 4
        VAR5 = VAR5 - (2 * EC / (B1 * B1 * SP)) * DParms.F2Int(1, 2)
        VAR8 = B1 ^ 2 * VAR5
        ' Reliability falls as EC rises, so the upper limit on EC gives the lower reliability
        ' limit and the lower EC limit gives the upper one. Abs keeps Sqrt defined if VAR8 is
        ' negative.
        AU = Exp(EC + CL * Sqrt(Abs(VAR8)))
        Lower = Exp(-AU)
        AL = Exp(EC - CL * Sqrt(Abs(VAR8)))
        Upper = Exp(-AL)
        Value = Exp(-Exp(EC))

    End Sub

    ''' <summary>
    ''' Uses the current group's wMLE parameters and that group's rows Data(1) to Data(N). Every row
    ''' adds Count times (U / scale)^shape, and only failure rows add the log-density terms. The
    ''' function returns that log-likelihood sum with its sign reversed. It returns -1.7E+308 when
    ''' the shape or scale is nonpositive or any row lies at or below the threshold.
    ''' </summary>
    Public Function ComputeLogLikelihood(ByRef Weibull_Data As PoissonModels.AnalysisData, ByRef Data() As PoissonModels.WeibullRowType) As Double
        'Purpose: This function computes the log likelihood for the current
        ' parameter values.

        Dim N As Double
        Dim T As Double
        Dim S As Double
        Dim U As Double
        Dim Z As Double
        Dim I As Integer
        Dim SR As Double
        Dim GroupNum As Integer
        Dim C5 As Double
        Dim X As Double

        GroupNum = Weibull_Data.GroupPointer

        If Weibull_Data.Groups(GroupNum).wMLE.Shape.Value <= 0 Then
            ComputeLogLikelihood = -1.7E+308
            Exit Function
        ElseIf Weibull_Data.Groups(GroupNum).wMLE.Scale.Value <= 0 Then
            ComputeLogLikelihood = -1.7E+308
            Exit Function
        End If

        N = 0
        S = 0
        T = 0

        X = Weibull_Data.Groups(GroupNum).wMLE.Threshold.Value
        SR = Weibull_Data.Groups(GroupNum).wMLE.Scale.Value
        C5 = Weibull_Data.Groups(GroupNum).wMLE.Shape.Value

        For I = 1 To Weibull_Data.Groups(GroupNum).N
            U = Data(I).Time - X
            Z = U / SR
            ' The check comes before the power or Log(U) is used, so a row at or below the
            ' threshold exits without taking the log of a nonpositive number.
            If U <= 0 Then
                ComputeLogLikelihood = -1.7E+308
                Exit Function
            End If
            S = S + Data(I).Count * Z ^ C5
            If Data(I).Censor = 1 Then
                N = N + Data(I).Count
                T = T + Data(I).Count * Log(U)
            End If
        Next I
        ' Example: one failure at time 1 with threshold 0, scale 1 and shape 1 gives S = 1, N = 1
        ' and T = 0, so the bracketed sum is -1 and the function returns 1.
        ComputeLogLikelihood = -(-S + N * (Log(C5) - C5 * Log(SR)) + (C5 - 1) * T)

    End Function

    ''' <summary>
    ''' Rows must already be in time order, with censored rows after failures at equal times, as
    ''' SortRowsByTime leaves them. Each failure row gets Y = log(time minus the wPP threshold) and
    ''' X = ExtremeValueQuantile of a plotting position. That position comes from an adjusted rank
    ''' that spreads the weight of censored rows over later failures. A count-weighted least-squares
    ''' line then sets the wPP shape and scale, and Nxy ends as the number of failure rows.
    ''' </summary>
    Public Sub ComputeRankWeights(ByRef Weibull_Data As PoissonModels.AnalysisData, ByRef Data() As PoissonModels.WeibullRowType)
        'Purpose: This routine computes the plotting positions of the failed
        '  rows and fits the rank regression line to them.

        Dim I As Integer
        Dim N As Integer
        Dim GroupNum As Integer
        Dim Tied As Integer
        Dim SUM_SQUARES As Double
        Dim U1 As Double
        Dim U2 As Double
        Dim R1 As Double
        Dim R6 As Double
        Dim T As Double
        Dim X As Double
        Dim B1 As Double
        Dim BETA As Double
        Dim X6 As Double
        Dim M1 As Double
        Dim AK As Double
        Dim AJ As Double
        Dim C2 As Double
        Dim C3 As Double
        Dim C4 As Double
        Dim G As Double

        GroupNum = Weibull_Data.GroupPointer
        N = Weibull_Data.Groups(GroupNum).N
        ' SUM_SQUARES holds the group's total count, failed and censored, and serves as the sample
        ' size n in the adjusted-rank formula.
        SUM_SQUARES = Weibull_Data.Groups(GroupNum).SumTotalCount
        B1 = 0
        BETA = 0
        U1 = 0
        R6 = 0
        Tied = 0
        Weibull_Data.Groups(GroupNum).Nxy = 0

        For I = 1 To N
            If Data(I).Censor = 1 Then
                Weibull_Data.Groups(GroupNum).Nxy = Weibull_Data.Groups(GroupNum).Nxy + 1
                T = Data(I).Time - Weibull_Data.Groups(GroupNum).wPP.Threshold.Value

                ' A failure at or before the threshold gets no X or Y here and adds nothing to the
                ' ranks or sums.
                If (T > 0) Then
                    Data(I).Y = Log(T)

                    'A censored row at the same time is counted with this failure.
                    If (I + 1 <= N) AndAlso (Data(I).Time = Data(I + 1).Time And Data(I + 1).Censor = 0) Then
                        R6 = R6 + Data(I + 1).Count
                        Tied = 1
                    End If

                    ' The adjusted-rank increment is (n + 1 - previous adjusted rank) / (1 + items
                    ' not yet passed). Example with n = 10: a first failure gives U2 = 11/11 = 1
                    ' and U1 = 1, which makes R6 = 1. A censored row then raises R6 to 2, and the
                    ' next failure gets U2 = 10/9 ≈ 1.111 and U1 ≈ 2.111.
                    U2 = (SUM_SQUARES + 1 - U1) / (1 + SUM_SQUARES - R6)
                    ' R1 totals the failure counts that received points and is the divisor for the
                    ' weighted means below.
                    R1 = R1 + Data(I).Count
                    U1 = U1 + U2 * Data(I).Count
                    ' U1 is passed as the rank, so its fractional value reaches
                    ' ComputeRankProbability unchanged.
                    X = ComputeRankProbability(Weibull_Data.RankMethod, U1, SUM_SQUARES)
                    Data(I).X = NormalDistribution.ExtremeValueQuantile(X)
                    B1 = B1 + Data(I).X * Data(I).Count
                    BETA = BETA + Data(I).Y * Data(I).Count
                    R6 = R6 + Data(I).Count
                End If
            ElseIf Tied = 0 Then
                R6 = R6 + Data(I).Count
            Else
                Tied = 0
            End If
        Next I

        ' With no plotted failures R1 stays 0, so the means X6 and M1 stay 0 and no division by
        ' zero occurs.
        If (R1 > 0) Then
            X6 = B1 / R1
            M1 = BETA / R1
        End If

        C4 = 0
        C3 = 0
        C2 = 0

        ' This second pass forms count-weighted centred sums of cross products (C3), X squares
        ' (C4) and Y squares (C2).
        For I = 1 To N
            If (Data(I).Censor = 1) Then
                AK = Data(I).X - X6
                AJ = Data(I).Y - M1
                C3 = C3 + AK * AJ * Data(I).Count
                C4 = C4 + AK * AK * Data(I).Count
                C2 = C2 + AJ * AJ * Data(I).Count
            End If
        Next I

        With Weibull_Data.Groups(GroupNum)
            ' Direction 0 regresses log time on X. Its slope C3/C4 is the reciprocal of the shape,
            ' and the intercept M1 - X6/shape is the log of the scale. The other direction
            ' regresses X on log time, whose slope C3/C2 is the shape and whose intercept is
            ' -shape times the log scale. If C3 is zero, the earlier shape is kept and only the
            ' scale is recomputed; a zero C2 in the other direction leaves both unchanged.
            If Weibull_Data.RegressionDirection = 0 Then
                If C3 <> 0 Then
                    .wPP.Shape.Value = C4 / C3
                End If
                If (.wPP.Shape.Value <> 0) Then
                    G = M1 - 1 / .wPP.Shape.Value * X6
                    .wPP.Scale.Value = Exp(G)
                End If
            ElseIf C2 > 0 Then
                .wPP.Shape.Value = C3 / C2
                G = X6 - .wPP.Shape.Value * M1
                .wPP.Scale.Value = Exp(-G / .wPP.Shape.Value)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Reorders Data(1..N) by time, placing censored rows (Censor = 0) after failures with the same
    ''' time, and records each row's new position in SortRow. Rows are cloned into TempData first,
    ''' so overwriting Data in the final loop cannot disturb rows not yet copied.
    ''' </summary>
    Public Sub SortRowsByTime(ByRef N As Integer, ByRef Data() As PoissonModels.WeibullRowType)
        'Purpose: This subroutine sorts the array with regards to time.
        '  Censored rows are placed after failures at the same time.

        Dim A() As Double
        Dim D() As Integer
        Dim TempData() As PoissonModels.WeibullRowType
        Dim I As Integer
        Dim J As Integer
        Dim DMIN As Double
        Dim TEMPF4 As Double

        ReDim A(N)
        ReDim D(1)
        ReDim TempData(N)

        'Store the current order.
        For I = 1 To N
            TempData(I) = CType(Data(I).Clone(), PoissonModels.WeibullRowType)
            A(I) = Data(I).Time
        Next I

        'Do the sort.
        ArraySorter.RankIndices(N, A, D)

        'D(I) points to the address.
        DMIN = A(D(N)) - A(D(1))

        ' DMIN starts as the full time range and shrinks to the smallest positive gap between
        ' consecutive sorted times. Half of that gap added to a censored time can never move it
        ' past the next larger time.
        For I = 2 To N
            TEMPF4 = A(D(I)) - A(D(I - 1))
            If (TEMPF4 > 0 AndAlso TEMPF4 < DMIN) Then
                DMIN = TEMPF4
            End If
        Next I

        DMIN = DMIN / 2

        ' If all times are equal there is no positive gap and DMIN stays 0, so 0.001 is used to
        ' still push censored rows behind failures.
        If DMIN = 0 Then
            DMIN = 0.001
        End If

        ' Example: a failure at 5, a censored row at 5 and a failure at 7 give a gap of 2 and DMIN
        ' = 1. The censored key becomes 6, which falls after the failure at 5 and before 7.
        For I = 1 To N
            A(I) = Data(I).Time
            If (Data(I).Censor = 0) Then
                A(I) = A(I) + DMIN
            End If
        Next I

        ' The second ranking uses the shifted keys; D(I) then gives the original index of the row
        ' that belongs at position I.
        ArraySorter.RankIndices(N, A, D)

        For I = 1 To N
            J = D(I)
            Data(I) = CType(TempData(J).Clone(), PoissonModels.WeibullRowType)
            ' SummarizeNonparametric writes each row's results back to Data at this SortRow index.
            Data(I).SortRow = I
        Next I

        Array.Clear(TempData, 0, TempData.Length)
        Array.Clear(A, 0, A.Length)

    End Sub

    ''' <summary>
    ''' Method picks the plotting-position formula. For J = 1 and N = 10, method 0 gives 0.7/10.4 ≈
    ''' 0.067, method 2 gives 1/11 ≈ 0.091, method 3 gives 0.625/10.25 ≈ 0.061, and any other value
    ''' gives 0.5/10 = 0.05. Method 1 calls ComputeBetaMedianRank at probability 0.5. J need not be
    ''' a whole number, and N at or below 0 returns 0.
    ''' </summary>
    Public Function ComputeRankProbability(ByRef Method As Integer, ByRef J As Double, ByRef N As Double) As Double
        'Purpose: This routine computes the plotting position of an ordered value.
        'J is the position number within N, from 1 to N.
        'The returned value is the probability.

        Dim I As Double

        If N > 0 Then
            Select Case Method
                Case 0
                    'Median rank approximation
                    I = (J - 0.3) / (N + 0.4)
                Case 1
                    'Exact median rank
                    I = ComputeBetaMedianRank(0.5, J, N)
                Case 2
                    'Mean rank
                    I = J / (N + 1)
                Case 3
                    I = (J - 0.375) / (N + 0.25)
                Case Else
                    I = (J - 0.5) / N
            End Select
        Else
            I = 0
        End If
        ComputeRankProbability = I
    End Function

    ''' <summary>
    ''' Fits Y = Coefficients(0) + Coefficients(1)X + ... + Coefficients(Degree)X^Degree over rows
    ''' 1..P.Nxy. One pass builds centred sums of squares and cross products of the powers of X and
    ''' of Y; elimination and back substitution then give the slopes, and the means give the
    ''' intercept. ReDim zeroes P.Coefficients at entry, so every early exit leaves all coefficients
    ''' at 0.
    ''' </summary>
    Public Sub SolveLeastSquares(ByRef P As PoissonModels.RegressionData, ByRef X() As Double, ByRef Y() As Double)
        'Purpose: This routine solves the least squares problem for a
        '  polynomial in X.  Rows with a missing X or Y are skipped.

        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim K2 As Integer
        Dim K3 As Integer
        Dim KDiag As Integer
        Dim KOff As Integer
        Dim KBack As Integer
        Dim Diag As Integer
        Dim N As Integer
        Dim Details As Integer
        Dim Count As Integer
        Dim LastIndex As Integer
        Dim Nxy As Integer
        Dim Degree As Integer

        Dim A() As Double
        Dim B() As Double
        Dim C() As Double
        Dim Row() As Double
        Dim Coef() As Double

        Dim TEMP As Double
        Dim XValue As Double
        Dim Value As Double
        Dim Delta As Double
        Dim Weight As Double

        Degree = P.Degree
        Nxy = P.Nxy
        ReDim Coef(Degree)
        ReDim P.Coefficients(Degree)

        'Can we go on?
        If Degree > Nxy - 1 Then
            Exit Sub
        End If

        'Add the extra column of 1's.
        N = Degree + 1
        ' Details = N(N + 1)/2 is the number of entries in one triangle of a symmetric N by N
        ' matrix; IndexHelper.LinearIndex turns a pair of indices into a position in these packed
        ' arrays.
        Details = CInt(N * (N - 1) / 2 + N)

        ReDim C(Details)
        ReDim B(N)
        ReDim A(Details)
        ReDim Row(N)
        ' Row(0) stays 1 as the base for the powers. It never enters the sums, because the loops
        ' start at column 1 and the intercept is recovered from the means.
        Row(0) = 1

        Count = 0
        For K = 1 To Nxy
            ' -1.7E+308 in either array marks a missing value; such rows are skipped, and Count
            ' counts only the rows used.
            If X(K) <> -1.7E+308 And Y(K) <> -1.7E+308 Then
                Count = Count + 1

                'First update our X vector elements.
                XValue = X(K)
                For I = 1 To Degree
                    Row(I) = Row(I - 1) * XValue
                Next I
                Row(N) = Y(K)

                'Update the means and the cross product matrix.
                For I = 1 To N
                    Value = Row(I)
                    If Count > 1 Then
                        Delta = (Value - B(I)) / Count
                        Weight = (Count - 1.0) * Delta
                        For J = I To N
                            IndexHelper.LinearIndex(J, I, K2)
                            C(K2) = C(K2) + Weight * (Row(J) - B(J))
                        Next J
                    Else
                        Delta = (Value - B(I)) / Count
                    End If
                    B(I) = B(I) + Delta
                Next I
            End If
        Next K

        ' With fewer usable rows than the degree, the coefficients stay at zero.
        If Count < Degree Then
            Exit Sub
        End If

        Diag = N
        IndexHelper.LinearIndex(N, Diag, LastIndex)

        ' A diagonal below ReportSettings.Epsilon means a column with no spread, Y included, so
        ' the fit stops with zero coefficients.
        For I = 1 To N
            Diag = I
            IndexHelper.LinearIndex(I, Diag, K2)
            If C(K2) < ReportSettings.Epsilon Then
                Exit Sub
            End If
        Next I

        For I = 0 To LastIndex
            A(I) = C(I)
        Next I

        'Reduce the matrix.
        For J = 2 To N
            For K = 1 To J - 1
                Diag = K
                IndexHelper.LinearIndex(K, Diag, KDiag)
                If A(KDiag) <= ReportSettings.Epsilon Then
                    A(KDiag) = 0#
                    TEMP = 0#
                Else
                    IndexHelper.LinearIndex(J, K, KOff)
                    TEMP = A(KOff) / A(KDiag)
                End If
                For I = J To N
                    IndexHelper.LinearIndex(I, J, K2)
                    IndexHelper.LinearIndex(I, K, K3)
                    A(K2) = A(K2) - A(K3) * TEMP
                Next I
            Next K
        Next J

        'Do the back substitution.
        For I = Degree To 1 Step -1
            Diag = I
            IndexHelper.LinearIndex(I, Diag, KBack)
            Coef(I) = 0#
            If A(KBack) <= ReportSettings.Epsilon Then
                A(KBack) = 0#
            Else
                IndexHelper.LinearIndex(N, I, K2)
                Coef(I) = A(K2) / A(KBack)

                If (I <> Degree) Then
                    For J = I + 1 To Degree
                        IndexHelper.LinearIndex(J, I, K2)
                        Coef(I) = Coef(I) - Coef(J) * A(K2) / A(KBack)
                    Next J
                End If
            End If
        Next I

        'The intercept comes from the means.
        Coef(0) = B(N)
        ' The intercept is the mean of Y minus each slope times the mean of its power of X; slopes
        ' smaller than Epsilon in size are zeroed first. In the example this gives 3 - 2 * 2 = -1,
        ' so Y = 2X - 1.
        For I = 1 To Degree
            If Abs(Coef(I)) < ReportSettings.Epsilon Then
                Coef(I) = 0
            End If
            Coef(0) = Coef(0) - B(I) * Coef(I)
            P.Coefficients(I) = Coef(I)
        Next I
        P.Coefficients(0) = Coef(0)

        Array.Clear(C, 0, C.Length)
        Array.Clear(B, 0, B.Length)
        Array.Clear(A, 0, A.Length)
        Array.Clear(Row, 0, Row.Length)
        Array.Clear(Coef, 0, Coef.Length)

    End Sub

    ''' <summary>
    ''' Solves the maximum likelihood shape equation, with the scale eliminated, by Newton steps
    ''' from shape 2. It stops when the relative change is at or below Tolerance or after
    ''' MaxIterations steps. The scale then follows in closed form, and the ComputeLogLikelihood
    ''' value is stored in the group and returned. The wMLE threshold must already be set, with
    ''' every row above it.
    ''' </summary>
    Public Function EstimateMleShape(ByRef Weibull_Data As PoissonModels.AnalysisData, ByRef Data() As PoissonModels.WeibullRowType) As Double
        'Purpose: This routine maximizes the likelihood function by the
        '  Newton Raphson method.

        Dim J As Integer
        Dim K As Integer
        Dim GroupNum As Integer
        Dim N As Integer
        Dim Z() As Double
        Dim NN() As Double
        Dim C() As Integer
        Dim XX As Double
        Dim EB As Double
        Dim H As Double
        Dim SUMEB As Double
        Dim H1 As Double
        Dim H2 As Double
        Dim H3 As Double
        Dim DELTA As Double
        Dim BETA1 As Double
        Dim Tolerance As Double
        Dim ILimit As Integer

        Tolerance = Weibull_Data.Tolerance
        ILimit = Weibull_Data.MaxIterations
        GroupNum = Weibull_Data.GroupPointer

        N = Weibull_Data.Groups(GroupNum).N

        ReDim Z(N)
        ReDim NN(N)
        ReDim C(N)

        'Load up the arrays for easy access.
        For J = 1 To N
            Z(J) = Data(J).Time - Weibull_Data.Groups(GroupNum).wMLE.Threshold.Value
            NN(J) = Data(J).Count
            C(J) = Data(J).Censor
        Next J

        Weibull_Data.Groups(GroupNum).wMLE.Shape.Value = 2.0#
        ' DELTA starts large, so the loop runs at least once whenever MaxIterations is positive.
        DELTA = 100.0#

        J = 0
        Do While (DELTA > Tolerance And J < ILimit)
            J = J + 1
            SUMEB = 0#
            H1 = 0#
            H2 = 0#
            H3 = 0#

            For K = 1 To N
                XX = Log(Z(K))
                ' A log term times the shape above 400 means Z^shape would exceed e^400. Both
                ' parameters are zeroed and 1.0E+70 is returned in place of a likelihood.
                If (XX * Weibull_Data.Groups(GroupNum).wMLE.Shape.Value > 400) Then
                    Weibull_Data.Groups(GroupNum).wMLE.Scale.Value = 0
                    Weibull_Data.Groups(GroupNum).wMLE.Shape.Value = 0
                    EstimateMleShape = 1.0E+70
                    Exit Function
                Else
                    EB = NN(K) * (Z(K) ^ Weibull_Data.Groups(GroupNum).wMLE.Shape.Value)
                    SUMEB = SUMEB + EB
                    H1 = H1 + XX * EB
                    H2 = H2 + XX * XX * EB
                    If C(K) = 1 Then
                        H3 = H3 + XX * NN(K)
                    End If
                End If
            Next K

            ' H is the shape equation sum(w ln z)/sum(w) - 1/shape - mean log failure time, with w
            ' = count * z^shape; it is zero at the maximum likelihood shape.
            H = H1 / SUMEB - 1.0# / Weibull_Data.Groups(GroupNum).wMLE.Shape.Value

            If (Weibull_Data.Groups(GroupNum).SumFailedCount > 0) Then
                ' H3 sums count * ln z over failures only, so dividing by SumFailedCount gives the
                ' mean log failure time; with no failures this term is dropped.
                H = H - H3 / Weibull_Data.Groups(GroupNum).SumFailedCount
            End If

            H1 = H1 / SUMEB
            H1 = H1 * H1
            H2 = H2 / SUMEB

            ' H1 becomes dH/dshape: the weighted variance of ln z plus 1/shape^2. It is positive,
            ' so the Newton step H/H1 always has the sign of H.
            H1 = H2 - H1 + 1.0# / (Weibull_Data.Groups(GroupNum).wMLE.Shape.Value * Weibull_Data.Groups(GroupNum).wMLE.Shape.Value)

            BETA1 = Weibull_Data.Groups(GroupNum).wMLE.Shape.Value
            Weibull_Data.Groups(GroupNum).wMLE.Shape.Value = Weibull_Data.Groups(GroupNum).wMLE.Shape.Value - (H / H1)

            ' A step past zero is clamped to 1E-8, so the next pass can still take 1/shape and the
            ' powers.
            If (Weibull_Data.Groups(GroupNum).wMLE.Shape.Value <= 0) Then
                Weibull_Data.Groups(GroupNum).wMLE.Shape.Value = 0.00000001
            End If

            ' Convergence is measured relative to the previous shape; for example, a step from 2.0
            ' to 2.001 gives DELTA = 0.0005.
            DELTA = Abs((Weibull_Data.Groups(GroupNum).wMLE.Shape.Value - BETA1) / BETA1)

        Loop

        H3 = 0#

        ' With the shape fixed, the scale is (sum of count * z^shape / failed count)^(1/shape).
        ' Example: shape 1, threshold 0 and failures at 2 and 4 give (6 / 2)^1 = 3.
        For K = 1 To N
            H3 = H3 + NN(K) * (Z(K) ^ Weibull_Data.Groups(GroupNum).wMLE.Shape.Value)
        Next K

        If Weibull_Data.Groups(GroupNum).SumFailedCount > 0 Then
            Weibull_Data.Groups(GroupNum).wMLE.Scale.Value = H3 / Weibull_Data.Groups(GroupNum).SumFailedCount
        End If

        ' A value above 1.0E+100 before the root is treated as a failed fit. Both parameters
        ' become 0, which makes ComputeLogLikelihood return -1.7E+308.
        If Weibull_Data.Groups(GroupNum).wMLE.Scale.Value > 1.0E+100 Then
            Weibull_Data.Groups(GroupNum).wMLE.Scale.Value = 0#
            Weibull_Data.Groups(GroupNum).wMLE.Shape.Value = 0#
        Else
            Weibull_Data.Groups(GroupNum).wMLE.Scale.Value = Weibull_Data.Groups(GroupNum).wMLE.Scale.Value ^ (1 / Weibull_Data.Groups(GroupNum).wMLE.Shape.Value)
        End If

        Weibull_Data.Groups(GroupNum).LogLikelihood = _
                   ComputeLogLikelihood(Weibull_Data, Data)
        EstimateMleShape = Weibull_Data.Groups(GroupNum).LogLikelihood

    End Function

    ''' <summary>
    ''' Builds the observed information for scale and shape from second derivatives of the
    ''' log-likelihood at the wMLE estimates and inverts it into the covariance F2Int. From F2Int it
    ''' sets standard errors, log-scale intervals for shape and scale, reliability limits at each
    ''' RelTimes entry and percentile limits. When ParameterCount is 2, a 3 by 3 matrix including
    ''' the threshold gives the threshold interval. Nothing is written when the scale or shape is
    ''' not positive.
    ''' </summary>
    Public Sub ComputeConfidenceLimits(ByRef Weibull_Data As PoissonModels.AnalysisData, ByRef Data() As PoissonModels.WeibullRowType)
        'Purpose: This program computes the variance/covariance matrix and the
        '  confidence limits of the maximum likelihood estimates.

        Dim I As Integer
        Dim K As Integer
        Dim GroupNum As Integer
        Dim LIMIT As Double
        Dim CL As Double

        Dim A As Double
        Dim H1 As Double
        Dim H2 As Double
        Dim H3 As Double
        Dim DET As Double
        Dim EC As Double
        Dim EC2 As Double
        Dim LZ As Double

        Dim Y As Double
        Dim DF As Double
        Dim ZC As Double

        Dim Tempf3 As Double
        Dim B1 As Double
        Dim B2 As Double
        Dim ScalePow As Double
        Dim XZ2BetaBeta As Double
        Dim XZ2AltB As Double
        Dim XZ2BETAB As Double
        Dim XZ2AltL As Double
        Dim XN2 As Double
        Dim XN2L As Double
        Dim Z As Double
        Dim ZInv As Double
        Dim Z1 As Double
        Dim L2 As Double
        Dim L3 As Double
        Dim L4 As Double
        Dim L5 As Double

        GroupNum = Weibull_Data.GroupPointer

        LIMIT = 1 - Weibull_Data.Alpha / 2
        ' CL is the two-sided normal multiplier; Alpha = 0.05 gives the 0.975 quantile, about
        ' 1.96.
        CL = NormalDistribution.ComputeNormalQuantile(LIMIT)

        Y = Weibull_Data.Groups(GroupNum).wMLE.Scale.Value
        DF = Weibull_Data.Groups(GroupNum).wMLE.Shape.Value
        ZC = Weibull_Data.Groups(GroupNum).wMLE.Threshold.Value

        If (Y <= 0 Or DF <= 0) Then
            Exit Sub
        End If

        H1 = 0
        H2 = 0
        H3 = 0

        For I = 1 To Weibull_Data.Groups(GroupNum).N
            'Now compute the 2x2 array of 2nd partial derivative values for
            ' each observation.  It is symmetric.
            EC = Data(I).Time - ZC
            ' B1 = (z/scale)^shape and LZ = ln(z/scale). Each row adds its count times the second
            ' partials of its log-density (failures) or log-survival (censored rows): H1 for
            ' scale-scale, H2 for shape-shape and H3 for scale-shape.
            B2 = DF / Y ^ 2
            B1 = (EC / Y) ^ DF
            LZ = Log(EC / Y)
            EC2 = B1 * LZ * LZ

            If (Data(I).Censor = 1) Then
                H1 = H1 + Data(I).Count * (B2 - B1 * B2 * (DF + 1))
                H2 = H2 + Data(I).Count * (-1 / DF ^ 2 - EC2)
                H3 = H3 + Data(I).Count * (-1 / Y + (B1 / Y) * (DF * LZ + 1))
            Else
                H1 = H1 + Data(I).Count * (-B1 * B2 * (DF + 1))
                H2 = H2 + Data(I).Count * (-EC2)
                H3 = H3 + Data(I).Count * ((B1 / Y) * (DF * LZ + 1))
            End If

        Next I

        'To invert 2x2, swap the diagonals, negate off diagonals,
        'and then divide all four numbers by determinant.
        DET = H1 * H2 - H3 ^ 2

        ' The inverse of the Hessian is negated, so F2Int holds the covariance: (1,1) for the
        ' scale, (2,2) for the shape and (1,2) for both. With DET = 0, F2Int keeps its earlier
        ' values, and the intervals below use them.
        If (DET <> 0) Then
            Weibull_Data.Groups(GroupNum).wMLE.F2Int(1, 1) = -H2 / DET
            Weibull_Data.Groups(GroupNum).wMLE.F2Int(1, 2) = H3 / DET
            Weibull_Data.Groups(GroupNum).wMLE.F2Int(2, 1) = H3 / DET
            Weibull_Data.Groups(GroupNum).wMLE.F2Int(2, 2) = -H1 / DET
            Weibull_Data.Groups(GroupNum).wMLE.Shape.SE = Sqrt(Abs(Weibull_Data.Groups(GroupNum).wMLE.F2Int(2, 2)))
            Weibull_Data.Groups(GroupNum).wMLE.Scale.SE = Sqrt(Abs(Weibull_Data.Groups(GroupNum).wMLE.F2Int(1, 1)))
        End If

        'Now compute the confidence intervals.
        Tempf3 = Exp(CL * Sqrt(Weibull_Data.Groups(GroupNum).wMLE.F2Int(2, 2)) / DF)
        ' The intervals are symmetric on the log scale, so the lower limit stays positive.
        ' Example: shape 2, standard error 0.2 and CL 1.96 give the factor exp(0.196) ≈ 1.217 and
        ' limits of about 1.644 and 2.433.
        Weibull_Data.Groups(GroupNum).wMLE.Shape.Lower = DF / Tempf3
        Weibull_Data.Groups(GroupNum).wMLE.Shape.Upper = DF * Tempf3

        Tempf3 = Exp(CL * Sqrt(Weibull_Data.Groups(GroupNum).wMLE.F2Int(1, 1)) / Y)
        Weibull_Data.Groups(GroupNum).wMLE.Scale.Lower = Y / Tempf3
        Weibull_Data.Groups(GroupNum).wMLE.Scale.Upper = Y * Tempf3

        ' This matrix uses ScalePow = scale^shape in place of the scale. It is passed to
        ' MatrixPrinter.InvertMatrixInPlace, and the threshold standard error is then read from
        ' its (3,3) entry.
        If (Weibull_Data.ParameterCount = 2) Then
            'Compute the 3x3 array of 2nd partial derivative values,
            '  including the threshold.
            ScalePow = Y ^ DF
            XZ2BetaBeta = 0
            XZ2AltB = 0
            XZ2BETAB = 0
            XZ2AltL = 0
            XN2 = 0
            XN2L = 0
            Z = 0
            ZInv = 0
            Z1 = 0
            ' The sums over all rows carry the survival terms, and Z, ZInv and Z1, taken over
            ' failures only, carry the density terms.
            For I = 1 To Weibull_Data.Groups(GroupNum).N
                A = Data(I).Time - ZC
                LZ = Log(A)
                XZ2BetaBeta = XZ2BetaBeta + Data(I).Count * (A ^ DF * LZ * LZ)
                XZ2AltB = XZ2AltB + Data(I).Count * A ^ DF
                XZ2BETAB = XZ2BETAB + Data(I).Count * A ^ (DF - 2)
                XZ2AltL = XZ2AltL + Data(I).Count * (A ^ DF * LZ)
                XN2 = XN2 + Data(I).Count * A ^ (DF - 1)
                XN2L = XN2L + Data(I).Count * (LZ * A ^ (DF - 1))

                If (Data(I).Censor = 1) Then
                    Z = Z + Data(I).Count * A ^ (-2)
                    ZInv = ZInv + Data(I).Count * (1 / A)
                    Z1 = Z1 + Data(I).Count
                End If
            Next I

            Weibull_Data.Groups(GroupNum).wMLE.F3Int(1, 1) = Z1 / (DF * DF) + XZ2BetaBeta / ScalePow
            Weibull_Data.Groups(GroupNum).wMLE.F3Int(2, 2) = 2 / (ScalePow * ScalePow * ScalePow) * XZ2AltB - Z1 / (ScalePow * ScalePow)
            Weibull_Data.Groups(GroupNum).wMLE.F3Int(3, 3) = (DF - 1) * Z + (DF * DF - DF) / ScalePow * XZ2BETAB
            Weibull_Data.Groups(GroupNum).wMLE.F3Int(1, 2) = -XZ2AltL / (ScalePow * ScalePow)
            Weibull_Data.Groups(GroupNum).wMLE.F3Int(1, 3) = ZInv - XN2 / ScalePow - DF * XN2L / ScalePow
            Weibull_Data.Groups(GroupNum).wMLE.F3Int(2, 3) = DF * XN2 / ScalePow / ScalePow
            Weibull_Data.Groups(GroupNum).wMLE.F3Int(3, 2) = Weibull_Data.Groups(GroupNum).wMLE.F3Int(2, 3)
            Weibull_Data.Groups(GroupNum).wMLE.F3Int(3, 1) = Weibull_Data.Groups(GroupNum).wMLE.F3Int(1, 3)
            Weibull_Data.Groups(GroupNum).wMLE.F3Int(2, 1) = Weibull_Data.Groups(GroupNum).wMLE.F3Int(1, 2)

            Call MatrixPrinter.InvertMatrixInPlace(Weibull_Data.Groups(GroupNum).wMLE.F3Int, 3, DET, ReportSettings.Epsilon)

            Weibull_Data.Groups(GroupNum).wMLE.Threshold.SE = Sqrt(Abs(Weibull_Data.Groups(GroupNum).wMLE.F3Int(3, 3)))

            'Now form the confidence interval of the threshold.
            H3 = CL * Weibull_Data.Groups(GroupNum).wMLE.Threshold.SE

            ' The threshold interval is symmetric on the original scale, CL standard errors either
            ' side, so it can extend below zero.
            Weibull_Data.Groups(GroupNum).wMLE.Threshold.Lower = ZC - H3
            Weibull_Data.Groups(GroupNum).wMLE.Threshold.Upper = ZC + H3
        End If

        ' This step must follow the F2Int assignment, because ComputeReliabilityBounds reads F2Int
        ' from wMLE.
        ReDim Weibull_Data.Groups(GroupNum).wMLE.Reliability(Weibull_Data.NumRelTimes)
        For I = 1 To Weibull_Data.NumRelTimes
            ComputeReliabilityBounds(Weibull_Data.RelTimes(I), _
                   CL, Weibull_Data.Groups(GroupNum).wMLE, _
                       Weibull_Data.Groups(GroupNum).wMLE.Reliability(I).Upper, _
                       Weibull_Data.Groups(GroupNum).wMLE.Reliability(I).Lower, _
                       Weibull_Data.Groups(GroupNum).wMLE.Reliability(I).Value)
        Next I

        ReDim Weibull_Data.Groups(GroupNum).wMLE.Percentile(Weibull_Data.NumPercentiles)
        For K = 1 To Weibull_Data.NumPercentiles
            ' Percentile p of the fitted model is threshold + scale * (-ln(1 - p))^(1/shape); for
            ' example, p = 1 - e^-1 ≈ 0.632 gives threshold + scale for any shape.
            Weibull_Data.Groups(GroupNum).wMLE.Percentile(K).Value = _
                             Y * (-Log(1 - Weibull_Data.PercentileValues(K))) ^ (1 / DF) + ZC

            L2 = NormalDistribution.ExtremeValueQuantile(Weibull_Data.PercentileValues(K))

            ' The limits come from a normal interval on ln(scale) + L2/shape, exponentiated and
            ' shifted by the threshold. Its variance uses the same delta-method weights as
            ' ComputeReliabilityBounds, with L2 in the role of EC.
            Tempf3 = Log(Y) + L2 / DF
            L3 = Weibull_Data.Groups(GroupNum).wMLE.F2Int(1, 1) / Y ^ 2 + _
                  L2 * L2 * Weibull_Data.Groups(GroupNum).wMLE.F2Int(2, 2) / DF ^ 4
            L3 = L3 - 2 * L2 / (DF * DF * Y) * Weibull_Data.Groups(GroupNum).wMLE.F2Int(1, 2)
            L4 = Tempf3 - CL * Sqrt(Abs(L3))
            L5 = Tempf3 + CL * Sqrt(Abs(L3))
            'Transform back to the x axis.
            Weibull_Data.Groups(GroupNum).wMLE.Percentile(K).Lower = Exp(L4) + ZC
            Weibull_Data.Groups(GroupNum).wMLE.Percentile(K).Upper = Exp(L5) + ZC
        Next K

    End Sub

    Public Sub UpdatePlaceholder(ByRef Weibull_Data As PoissonModels.AnalysisData, ByRef Data() As PoissonModels.WeibullRowType)

    End Sub

    ''' <summary>
    ''' When ParameterCount is not 2, this is one ComputeRankWeights call at the wPP threshold as it
    ''' stands. Otherwise a quadratic in X is fitted to log time, first just below the smallest time
    ''' and then six failure-time standard deviations lower. If the X^2 coefficient is positive at
    ''' the upper end and negative at the lower end, the interval is bisected on its sign. Every
    ''' trial refits wPP, so wPP ends with the shape and scale for the last threshold tried.
    ''' </summary>
    Public Sub EstimateRankRegression(ByRef Weibull_Data As PoissonModels.AnalysisData, ByRef Data() As PoissonModels.WeibullRowType)
        'Purpose: This routine fits the rank regression.  For the three
        '  parameter model the threshold is found by bisection on the
        '  curvature of the probability plot.

        Dim Regression As PoissonModels.RegressionData
        Dim GroupNum As Integer
        Dim Phase As Integer
        Dim Threshold As Double
        Dim UpperThreshold As Double
        Dim LowerThreshold As Double
        Dim UpperSlope As Double
        Dim LowerSlope As Double
        Dim Spread As Double
        Dim Ratio As Double
        Dim Steps As Integer
        Dim MaxSteps As Integer
        Dim Converged As Integer
        Dim NumFailed As Integer
        Dim I As Integer
        Dim XValues() As Double
        Dim YValues() As Double

        If Weibull_Data.ParameterCount <> 2 Then
            ComputeRankWeights(Weibull_Data, Data)
            Exit Sub
        End If

        GroupNum = Weibull_Data.GroupPointer
        Regression.Degree = 2
        ' Example: TMin 100 and SigmaFailedTime 10 give the range 40 to 99.999; the factor 0.99999
        ' keeps every log(time - threshold) finite when TMin is positive.
        UpperThreshold = Weibull_Data.Groups(GroupNum).TMin * 0.99999
        LowerThreshold = Weibull_Data.Groups(GroupNum).TMin - 6 * Weibull_Data.Groups(GroupNum).SigmaFailedTime
        Threshold = UpperThreshold
        Phase = 1

        Do
            'Fit a quadratic to the probability plot at this threshold.
            Weibull_Data.Groups(GroupNum).wPP.Threshold.Value = Threshold
            ComputeRankWeights(Weibull_Data, Data)
            ' Nxy from ComputeRankWeights equals the number of failure rows, so these arrays fit
            ' exactly the rows copied below.
            ReDim XValues(Weibull_Data.Groups(GroupNum).Nxy)
            ReDim YValues(Weibull_Data.Groups(GroupNum).Nxy)
            Regression.Nxy = Weibull_Data.Groups(GroupNum).Nxy
            NumFailed = 0
            For I = 1 To Weibull_Data.Groups(GroupNum).N
                If Data(I).Censor = 1 Then
                    NumFailed = NumFailed + 1
                    XValues(NumFailed) = Data(I).X
                    YValues(NumFailed) = Data(I).Y
                End If
            Next I
            ' Regression.Coefficients(2) is the X^2 coefficient; it is 0 if SolveLeastSquares
            ' stops early.
            SolveLeastSquares(Regression, XValues, YValues)

            Select Case Phase
                Case 1
                    UpperSlope = Regression.Coefficients(2)
                    Threshold = LowerThreshold
                    Phase = 2
                Case 2
                    LowerSlope = Regression.Coefficients(2)
                    ' Curvature of opposite sign at the two ends brackets a threshold where it is
                    ' zero. Otherwise the threshold returns to just below TMin, and phase 4 refits
                    ' once there and leaves.
                    If UpperSlope > 0 And LowerSlope < 0 Then
                        MaxSteps = Weibull_Data.SearchSteps
                        Steps = 0
                        Spread = Abs(LowerSlope) + Abs(UpperSlope)
                        Steps = Steps + 1
                        Threshold = (UpperThreshold + LowerThreshold) / 2
                        Phase = 3
                    Else
                        Threshold = Weibull_Data.Groups(GroupNum).TMin * 0.99999
                        Phase = 4
                    End If
                Case 3
                    ' A negative X^2 coefficient at the midpoint behaves like the lower end, so
                    ' the lower bound moves up; a zero or positive one moves the upper bound down.
                    If Regression.Coefficients(2) < 0 Then
                        LowerThreshold = Threshold
                    Else
                        UpperThreshold = Threshold
                    End If

                    If Spread > 0 Then
                        ' Convergence is the bracket width measured in failure-time standard
                        ' deviations. In the example the first width is about 6.0 and each step
                        ' halves it, so a Resolution of 0.01 needs about 10 midpoints unless
                        ' SearchSteps is smaller.
                        Ratio = (UpperThreshold - LowerThreshold) / Weibull_Data.Groups(GroupNum).SigmaFailedTime
                        If Ratio < Weibull_Data.Resolution Then
                            Converged = 1
                        Else
                            Converged = 0
                        End If
                    Else
                        Converged = 1
                    End If

                    ' The loop leaves wPP fitted at the last midpoint evaluated, not at the centre
                    ' of the final bracket.
                    If Steps < MaxSteps And Converged = 0 Then
                        Steps = Steps + 1
                        Threshold = (UpperThreshold + LowerThreshold) / 2
                    Else
                        Exit Do
                    End If
                Case Else
                    Exit Do
            End Select
        Loop

    End Sub

    ''' <summary>
    ''' Collects the rows of group GroupPointer from Data(1..NumRows) into TempData in their
    ''' existing order. Rank is the running count before each row, so ReverseRank is the number at
    ''' risk only when rows are in time order, as SortRowsByTime leaves them. Each failure row gets
    ''' Kaplan-Meier survival with four interval types and matching cumulative hazards. The group
    ''' summary read by the fitting routines is stored last.
    ''' </summary>
    Public Sub SummarizeNonparametric(ByRef Weibull_Data As PoissonModels.AnalysisData, ByRef Data() As PoissonModels.WeibullRowType, ByRef TempData() As PoissonModels.WeibullRowType)
        'Purpose: This program computes the group summaries and the
        '  nonparametric reliabilities and hazards.

        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim NumRows As Integer
        Dim GroupNum As Integer
        Dim N0 As Integer
        Dim N1 As Integer
        Dim N5 As Integer

        Dim E As Double
        Dim S1 As Double
        Dim S2 As Double
        Dim S3 As Double
        Dim S4 As Double
        Dim L As Double
        Dim Z As Double
        Dim MeanCensor As Double
        Dim R63 As Double
        Dim MinObs As Double
        Dim MaxObs As Double
        Dim MinCensor As Double
        Dim MaxCensor As Double
        Dim MinFail As Double
        Dim MaxFail As Double
        Dim SumSquares As Double
        Dim Survival As Double
        Dim COEF As Double
        Dim Greenwood As Double
        Dim AverJ As Double
        Dim HazardVar As Double
        Dim ARC As Double
        Dim Exponent As Double
        Dim ArcS As Double
        Dim LowerL As Double
        Dim UpperL As Double
        Dim Limit As Double
        Dim Root As Double

        NumRows = Weibull_Data.NumRows
        GroupNum = Weibull_Data.GroupPointer
        N5 = 0

        E = 0
        S2 = 0
        S4 = 0
        MinObs = 1.7E+308
        MaxObs = -1.7E+308
        MinCensor = 1.7E+308
        MaxCensor = -1.7E+308
        MinFail = 1.7E+308
        MaxFail = -1.7E+308
        N1 = 0
        N0 = 0

        Weibull_Data.HazardValueHigh = -1.7E+308
        Weibull_Data.HazardValueLow = -1.7E+308
        Weibull_Data.HazardLimitHigh = -1.7E+308
        Weibull_Data.HazardLimitLow = -1.7E+308

        ' MinTime and MaxTime are reset only when Initialized is 0, so they keep widening across
        ' later groups.
        If (Weibull_Data.Initialized = 0) Then
            Weibull_Data.Initialized = 1
            Weibull_Data.MinTime = 1.7E+308
            Weibull_Data.MaxTime = -1.7E+308
        End If

        'Fill the Array with the total data for this group.
        WeibullEstimator.AllocateWeibullRows(NumRows, TempData)
        For J = 1 To NumRows
            If (Data(J).GroupNum = GroupNum) Then
                N5 = N5 + 1

                If (Weibull_Data.MinTime > Data(J).Time) Then
                    Weibull_Data.MinTime = Data(J).Time
                End If

                If (Weibull_Data.MaxTime < Data(J).Time) Then
                    Weibull_Data.MaxTime = Data(J).Time
                End If

                If (MinObs > Data(J).Time) Then
                    MinObs = Data(J).Time
                End If

                If (MaxObs < Data(J).Time) Then
                    MaxObs = Data(J).Time
                End If

                TempData(N5) = CType(Data(J).Clone(), PoissonModels.WeibullRowType)
                ' Rank is the total count of the earlier rows in this group, taken before this
                ' row's count is added.
                TempData(N5).Rank = E

                E = E + Data(J).Count

                ' Any nonzero Censor is treated as a failure here.
                If (Data(J).Censor <> 0) Then
                    If (MinFail > Data(J).Time) Then
                        MinFail = Data(J).Time
                    End If

                    If (MaxFail < Data(J).Time) Then
                        MaxFail = Data(J).Time
                    End If

                    N1 = N1 + 1
                    S2 = S2 + Data(J).Count
                    S4 = S4 + Data(J).Count * Data(J).Time
                Else
                    N0 = N0 + 1
                    If (MinCensor > Data(J).Time) Then
                        MinCensor = Data(J).Time
                    End If

                    If (MaxCensor < Data(J).Time) Then
                        MaxCensor = Data(J).Time
                    End If

                    S1 = S1 + Data(J).Count
                    L = L + Data(J).Count * Data(J).Time
                End If
            End If
        Next J

        If (S2 > 0) Then
            Z = S4 / S2
        End If

        If (S1 > 0) Then
            MeanCensor = L / S1
        End If

        SumSquares = 0
        Survival = 1
        COEF = 0
        AverJ = 0
        HazardVar = 0
        Limit = 1 - Weibull_Data.Alpha / 2
        ARC = NormalDistribution.ComputeNormalQuantile(Limit)

        For I = 1 To N5
            ' ReverseRank is the total count minus the earlier counts, so it is the number still
            ' at risk. Example: 10 items and a first failure of count 1 give ReverseRank 10 and
            ' Survival 0.9.
            TempData(I).ReverseRank = E - TempData(I).Rank
            If (TempData(I).Censor <> 0) Then
                Survival = Survival * (1 - TempData(I).Count / TempData(I).ReverseRank)
                S3 = TempData(I).Time - Z
                SumSquares = SumSquares + S3 * S3 * TempData(I).Count

                'If it has any items left at risk.
                If (TempData(I).ReverseRank <> 0 And TempData(I).ReverseRank - TempData(I).Count <> 0) Then
                    ' Greenwood sum of d / (n (n - d)). Continuing the example, it is 1/90, so
                    ' Greenwood ≈ 0.105 and SE ≈ 0.095. With ARC 1.96 the plain limits are about
                    ' 0.714 and 1.086, and the upper one is clipped to 1.
                    COEF = COEF + TempData(I).Count / (TempData(I).ReverseRank * (TempData(I).ReverseRank - TempData(I).Count))
                    Greenwood = Sqrt(Abs(COEF))
                    TempData(I).SurvivalCL(1).SE = Survival * Greenwood
                    TempData(I).SurvivalCL(1).Value = Survival

                    TempData(I).SurvivalCL(1).Lower = Survival - ARC * TempData(I).SurvivalCL(1).SE
                    If (TempData(I).SurvivalCL(1).Lower <= 0) Then
                        TempData(I).SurvivalCL(1).Lower = 0
                    End If

                    TempData(I).SurvivalCL(1).Upper = Survival + ARC * TempData(I).SurvivalCL(1).SE
                    If TempData(I).SurvivalCL(1).Upper > 1 Then
                        TempData(I).SurvivalCL(1).Upper = 1
                    End If

                    TempData(I).SurvivalCL(2).Value = TempData(I).SurvivalCL(1).Value
                    TempData(I).SurvivalCL(3).Value = TempData(I).SurvivalCL(1).Value

                    'Log-log transformed limits.
                    If (Survival > 0) Then
                        ' Log(Survival) is negative here, so Exponent is below 1:
                        ' Survival^(1/Exponent) is the lower limit and Survival^Exponent the
                        ' upper. In the example Exponent ≈ exp(-1.96) ≈ 0.141, giving about 0.473
                        ' and 0.985. If Exp underflows to 0, the power 999 is used for the lower
                        ' limit.
                        Exponent = Exp(ARC * Greenwood / Log(Survival))
                        If (Exponent <> 0) Then
                            TempData(I).SurvivalCL(2).Lower = TempData(I).SurvivalCL(2).Value ^ (1 / Exponent)
                        Else
                            TempData(I).SurvivalCL(2).Lower = TempData(I).SurvivalCL(2).Value ^ (999)
                        End If

                        TempData(I).SurvivalCL(2).Upper = TempData(I).SurvivalCL(2).Value ^ (Exponent)
                    End If

                    'Arcsine square root transformed limits.
                    Root = Sqrt(Abs(Survival))
                    ArcS = MathHelper.ArcSine(Root)

                    ' Limits are set on the arcsine of sqrt(Survival) and clipped to 0 and
                    ' 1.570796326794895, where Sin^2 reaches 0 and 1, then mapped back with Sin^2.
                    ' Survival = 1 is excluded because of the division by 1 - Survival.
                    If Survival < 1 AndAlso Survival >= 0 Then
                        LowerL = ArcS - ARC / 2 * Greenwood * Sqrt(Survival / (1 - Survival))
                        UpperL = ArcS + ARC / 2 * Greenwood * Sqrt(Survival / (1 - Survival))

                        If LowerL > 0 Then
                            TempData(I).SurvivalCL(3).Lower = LowerL
                        Else
                            TempData(I).SurvivalCL(3).Lower = 0
                        End If

                        If (UpperL < 1.570796326794895) Then
                            TempData(I).SurvivalCL(3).Upper = UpperL
                        Else
                            TempData(I).SurvivalCL(3).Upper = 1.570796326794895
                        End If

                        TempData(I).SurvivalCL(3).Lower = Sin(TempData(I).SurvivalCL(3).Lower) ^ 2
                        TempData(I).SurvivalCL(3).Upper = Sin(TempData(I).SurvivalCL(3).Upper) ^ 2
                    End If

                    'Cumulative hazard
                    AverJ = AverJ + TempData(I).Count / TempData(I).ReverseRank

                    ' AverJ accumulates d / n, the Nelson-Aalen cumulative hazard, and HazardVar
                    ' adds (n - d) d / ((n - 1) n^2), skipped when only one item is at risk.
                    ' Example: d = 1 and n = 10 give AverJ 0.1 and HazardVar 9/900 = 0.01.
                    If (TempData(I).ReverseRank > 1) Then
                        HazardVar = HazardVar + (TempData(I).ReverseRank - TempData(I).Count) * TempData(I).Count / ((TempData(I).ReverseRank - 1) * TempData(I).ReverseRank ^ 2)
                    End If

                    TempData(I).Hazard(4).Value = AverJ
                    TempData(I).Hazard(4).SE = Sqrt(Abs(HazardVar))

                    ' Log-transformed limits keep the hazard positive. SurvivalCL(4) is
                    ' exp(-hazard), so the upper hazard limit gives the lower survival limit.
                    TempData(I).Hazard(4).Lower = AverJ * Exp(-ARC * TempData(I).Hazard(4).SE / AverJ)
                    TempData(I).Hazard(4).Upper = AverJ * Exp(ARC * TempData(I).Hazard(4).SE / AverJ)

                    TempData(I).SurvivalCL(4).Value = Exp(-TempData(I).Hazard(4).Value)
                    TempData(I).SurvivalCL(4).Lower = Exp(-TempData(I).Hazard(4).Upper)
                    TempData(I).SurvivalCL(4).Upper = Exp(-TempData(I).Hazard(4).Lower)

                    ' Hazards 1 to 3 are the negative logs of survival estimates 1 to 3, with
                    ' Lower and Upper swapped because the transform is decreasing.
                    TempData(I).Hazard(1).Value = ReportWriter3.NegativeLog(TempData(I).SurvivalCL(1).Value)
                    TempData(I).Hazard(1).Upper = ReportWriter3.NegativeLog(TempData(I).SurvivalCL(1).Lower)
                    TempData(I).Hazard(1).Lower = ReportWriter3.NegativeLog(TempData(I).SurvivalCL(1).Upper)

                    TempData(I).Hazard(2).Value = ReportWriter3.NegativeLog(TempData(I).SurvivalCL(2).Value)
                    TempData(I).Hazard(2).Upper = ReportWriter3.NegativeLog(TempData(I).SurvivalCL(2).Lower)
                    TempData(I).Hazard(2).Lower = ReportWriter3.NegativeLog(TempData(I).SurvivalCL(2).Upper)

                    TempData(I).Hazard(3).Value = ReportWriter3.NegativeLog(TempData(I).SurvivalCL(3).Value)
                    TempData(I).Hazard(3).Upper = ReportWriter3.NegativeLog(TempData(I).SurvivalCL(3).Lower)
                    TempData(I).Hazard(3).Lower = ReportWriter3.NegativeLog(TempData(I).SurvivalCL(3).Upper)

                    For K = 1 To 4
                        ' Every hazard value and limit is passed to MathHelper.WidenRange with the
                        ' overall low and high pair; these pairs are set to -1.7E+308 at the start
                        ' of each call.
                        MathHelper.WidenRange(TempData(I).Hazard(K).Value, Weibull_Data.HazardValueLow, Weibull_Data.HazardValueHigh)
                        MathHelper.WidenRange(TempData(I).Hazard(K).Lower, Weibull_Data.HazardLimitLow, Weibull_Data.HazardLimitHigh)
                        MathHelper.WidenRange(TempData(I).Hazard(K).Upper, Weibull_Data.HazardLimitLow, Weibull_Data.HazardLimitHigh)
                    Next K

                Else
                    ' Failure rows with no one at risk, or where every remaining item fails, get
                    ' -1.7E+308 in all four survival and hazard slots.
                    For K = 1 To 4
                        TempData(I).Hazard(K).Value = -1.7E+308
                        TempData(I).Hazard(K).Lower = -1.7E+308
                        TempData(I).Hazard(K).Upper = -1.7E+308

                        TempData(I).SurvivalCL(K).Value = -1.7E+308
                        TempData(I).SurvivalCL(K).Lower = -1.7E+308
                        TempData(I).SurvivalCL(K).Upper = -1.7E+308
                    Next K
                End If
            End If

            ' Every row of the group, failure or censored, is written back at its SortRow position
            ' as set by SortRowsByTime.
            Data(TempData(I).SortRow) = CType(TempData(I).Clone(), PoissonModels.WeibullRowType)
        Next I

        ' R63 is the count-weighted sample standard deviation of failure times about their mean Z,
        ' with S2 - 1 in the denominator. It stays 0 with one failed item or none, and
        ' EstimateRankRegression uses it to size and judge its threshold search.
        If (S2 > 1) Then
            R63 = Sqrt(SumSquares / (S2 - 1))
        End If

        ' With no rows in the group, TempData is not trimmed and the group summary is left
        ' unchanged.
        If N5 > 0 Then
            ReDim Preserve TempData(N5)

            With Weibull_Data.Groups(GroupNum)
                .N = N5
                .SumFailedCount = S2
                .SumTotalCount = E
                .SumFailedTime = S4
                .SigmaFailedTime = R63
                .MeanFailedTime = Z
                .TMin = MinObs
                .TMax = MaxObs
                .TMaxCensor = MaxCensor
                .TMaxFail = MaxFail
                .TMinCensor = MinCensor
                .TMinFail = MinFail
                .SumCensorCount = S1
                .SumCensorTime = L
                .MeanCensorTime = MeanCensor
                .NumRowsCensor = N0
                .NumRowsFail = N1
                .NumRowsTotal = N1 + N0
                If (.SumCensorCount = 0) Then
                    .CensorType = "No censoring"
                ElseIf .TMinCensor = .TMaxCensor And .TMinCensor >= .TMaxFail Then
                    .CensorType = "Type I censoring"
                Else
                    .CensorType = "Typical censoring"
                End If
            End With

        End If

    End Sub

    ''' <summary>
    ''' Weibull moments use the log-gamma function: mean = threshold + scale * Gamma(1 + 1/shape)
    ''' and variance = scale^2 * (Gamma(1 + 2/shape) - Gamma(1 + 1/shape)^2). The mode equals the
    ''' threshold when shape &lt;= 1, and the median = threshold + scale * (ln 2)^(1/shape).
    ''' Example: shape 1, scale 10 and threshold 0 give mean 10, variance 100, mode 0 and median ≈
    ''' 6.93. A nonpositive shape leaves all four fields unchanged.
    ''' </summary>
    Public Sub ComputeDerivedMeanVariance(ByRef DParms As PoissonModels.WeibullParmsType)
        'Purpose: This routine computes the mean, variance, mode, and median
        '  from the threshold, scale, and shape.

        Dim DThresh As Double
        Dim LogG1 As Double
        Dim LogG2 As Double
        Dim DScale As Double
        Dim DShape As Double
        Dim Arg As Double

        DShape = DParms.Shape.Value
        DScale = DParms.Scale.Value
        DThresh = DParms.Threshold.Value

        If DShape > 0 Then
            Arg = 1 + 1 / DShape
            LogG1 = MathHelper.LogGamma(Arg)
            DParms.Mean = DThresh + DScale * Exp(LogG1)
            Arg = 1 + 2 / DShape
            LogG2 = MathHelper.LogGamma(Arg)
            DParms.Variance = DScale * DScale * (Exp(LogG2) - Exp(LogG1) ^ 2)
            If DShape > 1 Then
                DParms.Mode = DScale * ((DShape - 1) / DShape) ^ (1 / DShape) + DThresh
            Else
                DParms.Mode = DThresh
            End If
            DParms.median = DThresh + DScale * Log(2) ^ (1 / DShape)
        End If
    End Sub

End Module
End Namespace
