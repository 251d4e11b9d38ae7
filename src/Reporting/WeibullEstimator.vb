' Sizes the nested arrays inside result rows and parameter records, then fits lifetime models for
' the one group chosen by data.GroupIndex. The fits are a product-limit survival with per-cause
' cumulative incidence, a rank-regression fit against plotting-position quantiles, an iterative
' censored normal fit on optionally log-transformed times, a gamma fit with threshold, and a
' Newton-style censored linear regression. Each fitting routine reads counts, tolerances and
' transform settings from the AnalysisData record and writes estimates, standard errors and limits
' back into data.Groups(groupIndex). A failed fit is flagged by writing -1.7E+308 into the
' log-likelihood and parameter values.
Namespace Reporting
Module WeibullEstimator

#Region "Redimensionalizers"
    ''' <summary>
    ''' Creates rows 0..upperBound, so upperBound+1 elements, discarding any previous contents
    ''' because ReDim is used without Preserve. FactorValues gets indices 0..7 and every other
    ''' per-row array gets 0..2. Both cluster records of every row are sized through
    ''' InitializeBinClusType.
    ''' </summary>
    Public Sub AllocateBinClusterRows(ByRef upperBound As Integer, ByRef rows() As PoissonModels.BinClusterRow)
        ReDim rows(upperBound)
        For N As Integer = 0 To upperBound
            With rows(N)
                ReDim .FactorValues(7)
                ReDim .Means(2)
                ReDim .Variances(2)
                ReDim .Estimates(2)
                ReDim .StdErrors(2)
                ReDim .Labels(2)
                ReDim .LowerLimits(2)
                ReDim .UpperLimits(2)
            End With
            ' Each row carries two cluster records, and both need their arrays before any routine
            ' indexes into them.
            InitializeBinClusType(rows(N).PrimaryCluster)
            InitializeBinClusType(rows(N).SecondaryCluster)
        Next N
    End Sub

    ''' <summary>
    ''' Sizes each factor row with three-slot vectors and a 3×3×3 CellCounts cube, all indexed from
    ''' 0 to 2.
    ''' </summary>
    Public Sub AllocateFactorRows(ByRef upperBound As Integer, ByRef rows() As SectionVariable.FactorRow)
        ReDim rows(upperBound)
        For N As Integer = 0 To upperBound
            With rows(N)
                ReDim .LevelCounts(2)
                ReDim .CellCounts(2, 2, 2)
                ReDim .Estimates(2)
                ReDim .StdErrors(2)
            End With
        Next N
    End Sub

    ''' <summary>
    ''' Gives the four per-cluster vectors index range 0..2, so callers may use either 0- or 1-based
    ''' slots up to 2.
    ''' </summary>
    Public Sub InitializeBinClusType(ByRef clusType As PoissonModels.BinClusType)
        With clusType
            ReDim .CIP(2)
            ReDim .P(2)
            ReDim .SDP(2)
            ReDim .VarP(2)
        End With
    End Sub

    ''' <summary>
    ''' F2Int becomes 3×3 and F3Int 4×4. The likelihood fits below write F2Int at (1,1), (1,2),
    ''' (2,1) and (2,2) only, so row and column 0 stay unused there.
    ''' </summary>
    Public Sub InitializeWeibullParms(ByRef parms As PoissonModels.WeibullParmsType)
        With parms
            ReDim .F2Int(2, 2)
            ReDim .F3Int(3, 3)
        End With
    End Sub

    ''' <summary>
    ''' Every Weibull row gets SurvivalCL and Hazard vectors with indices 0..4. Only those two
    ''' arrays are sized here.
    ''' </summary>
    Public Sub AllocateWeibullRows(ByRef upperBound As Integer, ByRef rows() As PoissonModels.WeibullRowType)
        ReDim rows(upperBound)
        For N As Integer = 0 To upperBound
            With rows(N)
                ReDim .SurvivalCL(4)
                ReDim .Hazard(4)
            End With
        Next N
    End Sub
#End Region

#Region "Data Manipulators"
    ''' <summary>
    ''' Walks the group rows 1..RowCount but only uses those whose GroupIndex equals
    ''' data.GroupIndex, so rows of other groups are skipped in place rather than filtered out
    ''' first. The first pass builds survival and cumulative incidence and the second pass builds
    ''' variances and limits. The second pass needs the first pass finished, because it reads
    ''' CumulativeIncidence and PriorSurvival of earlier rows.
    ''' </summary>
    Public Sub ComputeRankHazards(ByRef data As PoissonModels.AnalysisData, ByRef groups() As PoissonModels.GroupData)
        Dim rowCount As Integer
        Dim survival As Double
        Dim halfWidth As Double
        Dim groupIndex As Integer
        Dim cumulative() As Double
        Dim incidence As Double
        Dim causeCount As Integer
        Dim rowsInGroup As Integer
        Dim diff As Double
        Dim variance As Double
        Dim priorSurvival As Double
        Dim lower As Double
        Dim upper As Double

        ' AtRisk must be non-zero for every matching row, since each pass divides by it.
        rowCount = data.RowCount
        groupIndex = data.GroupIndex
        causeCount = data.CauseCount

        ' One running total per cause, indexed 1..causeCount and shared across all matching rows,
        ' so each row sees the incidence accumulated up to and including itself.
        ReDim cumulative(causeCount)
        survival = 1
        priorSurvival = 1
        ' Worked example with one cause. For a row with AtRisk 10 and Deaths 2, survival goes 1 →
        ' 0.8 and incidence = 2/10·1 = 0.2. For a next row with AtRisk 8 and Deaths 1, survival is
        ' 0.8·(1−1/8) = 0.7 and incidence = 0.2 + 1/8·0.8 = 0.3.
        For N As Integer = 1 To rowCount
            If groups(N).GroupIndex = groupIndex Then
                With groups(N)
                    .PriorSurvival = priorSurvival
                    ' Product-limit update: survival is multiplied by the fraction of the at-risk
                    ' count that survived this row.
                    survival = survival * (1 - (.Deaths / .AtRisk))
                    .KMSurvival = survival
                    priorSurvival = survival

                    ' The per-row result arrays are reallocated here, so any earlier values in
                    ' them are lost.
                    ReDim .CumulativeIncidence(causeCount)
                    ReDim .IncidenceSE(causeCount)
                    ReDim .IncidenceUpper(causeCount)
                    ReDim .IncidenceLower(causeCount)

                    For M As Integer = 1 To causeCount
                        ' Cause-specific hazard at this row is weighted by survival just before
                        ' the row (PriorSurvival), not by survival after it.
                        cumulative(M) = cumulative(M) + (.CauseDeaths(M) / .AtRisk * .PriorSurvival)
                        .CumulativeIncidence(M) = cumulative(M)
                    Next M
                End With
            End If
        Next N

        ' For row N the variance sums over every matching row L from 1 to N, including N itself,
        ' so the cost grows with the square of the row count.
        rowsInGroup = 0
        For N As Integer = 1 To rowCount
            If groups(N).GroupIndex = groupIndex Then
                rowsInGroup = rowsInGroup + 1

                For M As Integer = 1 To causeCount
                    incidence = groups(N).CumulativeIncidence(M)
                    variance = 0
                    For L As Integer = 1 To N
                        If groups(L).GroupIndex = groupIndex Then
                            With groups(L)
                                diff = incidence - .CumulativeIncidence(M)
                                ' The Greenwood-type term is left out when everyone at risk died,
                                ' which would otherwise divide by zero.
                                If (.AtRisk > .Deaths) Then _
                                    variance = variance + (diff * diff * .Deaths / (.AtRisk * (.AtRisk - .Deaths)))
                                ' This term uses only the cause-specific deaths of row L and its
                                ' prior survival, independent of row N.
                                variance = variance + (.PriorSurvival * .PriorSurvival * ((.AtRisk - .CauseDeaths(M)) / .AtRisk) * (.CauseDeaths(M) / (.AtRisk * .AtRisk)))
                                variance = variance - (2 * ((diff * .PriorSurvival * (.CauseDeaths(M) / (.AtRisk * .AtRisk)))))
                            End With
                        End If
                    Next L
                    With groups(N)
                        ' The absolute value keeps the square root defined if the subtracted cross
                        ' terms drive the sum below zero.
                        .IncidenceSE(M) = Math.Sqrt(Math.Abs(variance))
                        If .CumulativeIncidence(M) > 0 Then
                            ' The limits are built on the log of the incidence: CI·exp(±z·SE/CI).
                            ' For CI 0.3, SE 0.06 and z 1.96, halfWidth is 0.392, giving limits of
                            ' about 0.203 and 0.444.
                            halfWidth = .IncidenceSE(M) / .CumulativeIncidence(M) * data.ZValue
                            upper = Math.Log(.CumulativeIncidence(M))
                            lower = Math.Exp(upper - halfWidth)
                            upper = Math.Exp(upper + halfWidth)
                            ' After back-transforming, both limits are kept within 0..1.
                            If (lower > 1.0) Then lower = 1
                            If (lower < 0) Then lower = 0
                            If (upper > 1.0#) Then upper = 1
                            .IncidenceLower(M) = lower
                            .IncidenceUpper(M) = upper
                        Else
                            ' A zero incidence has no logarithm, so both limits are set to 0
                            ' instead.
                            .IncidenceLower(M) = 0
                            .IncidenceUpper(M) = 0
                        End If
                    End With
                Next M
            End If
        Next N

        ' Stores how many rows belonged to the group, counted during the second pass.
        data.Groups(groupIndex).NumRowsTotal = rowsInGroup
    End Sub

    ''' <summary>
    ''' Fits location and spread by least squares on plotting positions. Only rows with non-zero
    ''' Censor are used as failures, while censored rows only shift the adjusted ranks of later
    ''' failures. Rows 1..Groups(groupIndex).N are read in their stored order, and adjacent equal
    ''' times are treated as ties.
    ''' </summary>
    Public Sub ComputeRankRegression(ByRef data As PoissonModels.AnalysisData, ByRef rows() As PoissonModels.WeibullRowType)
        Dim groupIndex As Integer
        Dim rowCount As Integer
        Dim rankSum As Double
        Dim adjustedCount As Double
        Dim skipNext As Integer
        Dim failedCount As Double
        Dim sumX As Double
        Dim sumY As Double
        Dim meanX As Double
        Dim meanY As Double
        Dim sxx As Double
        Dim sxy As Double
        Dim syy As Double
        Dim dx As Double
        Dim dy As Double
        Dim shifted As Double
        Dim increment As Double
        Dim probability As Double
        Dim intercept As Double
        Dim rSquared As Double
        Dim slope As Double
        Dim index As Integer

        groupIndex = data.GroupIndex
        rowCount = data.Groups(groupIndex).N

        ' The total count, failed plus censored, drives the adjusted-rank formula below.
        Dim dblSumTotalCount As Double = data.Groups(groupIndex).SumTotalCount

        '*** Estimate Threshold Use Rank
        rankSum = 0
        ' adjustedCount counts units already passed, either failed or censored, and skipNext marks
        ' a censored tie already counted ahead of time.
        adjustedCount = 0
        skipNext = 0
        data.Groups(groupIndex).Nxy = 0
        failedCount = 0.0

        For N As Integer = 1 To rowCount
            With rows(N)
                ' Non-zero Censor means a failure. Nxy counts failure rows, not units.
                If .Censor <> 0 Then
                    data.Groups(groupIndex).Nxy = data.Groups(groupIndex).Nxy + 1
                    ' TransformType 0 keeps time minus threshold. Type 1 uses its natural log and
                    ' any other type uses its common log.
                    If data.TransformType = 0 Then
                        .Y = .Time - data.Groups(groupIndex).wPP.Threshold.Value
                    Else
                        shifted = .Time - data.Groups(groupIndex).wPP.Threshold.Value
                        If shifted > 0 Then
                            If data.TransformType = 1 Then
                                .Y = Math.Log(shifted)
                            Else
                                .Y = MathHelper.CommonLog(shifted)
                            End If
                        Else
                            ' Times at or below the threshold have no logarithm and are given the
                            ' fixed value -99.
                            .Y = -99
                        End If
                    End If

                    ' A censored row with the same time as this failure is counted as removed
                    ' before the failure's rank is computed. skipNext stops that row's count from
                    ' being added again when the loop reaches it.
                    If N + 1 <= rowCount Then
                        If ((.Time = rows(N + 1).Time) And (rows(N + 1).Censor = 0)) Then
                            adjustedCount = adjustedCount + rows(N + 1).Count
                            skipNext = 1
                        End If
                    End If
                    ' Adjusted-rank increment. With 10 units in total, the first failure gets
                    ' (11−0)/(11−0) = 1, so rankSum becomes 1. If one censored unit follows, the
                    ' next failure gets (11−1)/(11−2) ≈ 1.111, so rankSum becomes about 2.111.
                    increment = (dblSumTotalCount + 1 - rankSum) / (1 + dblSumTotalCount - adjustedCount)

                    ' A row with Count c advances the rank by c increments, and its failures enter
                    ' the means with weight c.
                    failedCount = failedCount + .Count
                    rankSum = rankSum + increment * .Count

                    ' The cumulative rank becomes a probability under the selected rank method,
                    ' and that probability is then mapped to a quantile of the chosen
                    ' distribution.
                    probability = WeibullEstimators.ComputeRankProbability(data.RankMethod, rankSum, dblSumTotalCount)
                    ' Types 4, 5 and 8 use extreme-value quantiles, types 1, 2 and 3 use normal
                    ' quantiles, and types 6 and 7 use logistic quantiles. Any other type leaves X
                    ' as it was.
                    If ((data.DistributionType = 4) Or (data.DistributionType = 5) Or (data.DistributionType = 8)) Then
                        .X = NormalDistribution.ExtremeValueQuantile(probability)
                    ElseIf ((data.DistributionType = 1) Or (data.DistributionType = 2) Or (data.DistributionType = 3)) Then
                        .X = NormalDistribution.ComputeNormalQuantile(probability)
                    ElseIf ((data.DistributionType = 6) Or (data.DistributionType = 7)) Then
                        .X = NormalDistribution.LogisticQuantile(probability)
                    End If

                    ' Sums are weighted by Count, so the means below divide by failedCount, the
                    ' summed failure counts, rather than by the number of rows.
                    sumX = sumX + .X * .Count
                    sumY = sumY + .Y * .Count
                    adjustedCount = adjustedCount + .Count
                Else
                    If skipNext = 0 Then
                        adjustedCount = adjustedCount + .Count
                    Else
                        skipNext = 0
                    End If
                End If
            End With
        Next N

        ' With no failures the means stay 0.
        If (failedCount > 0.0) Then
            meanX = sumX / failedCount
            meanY = sumY / failedCount
        End If
        sxx = 0
        sxy = 0
        syy = 0
        ' Centred sums of squares and cross products over failures only, each weighted by Count.
        For index = 1 To rowCount
            With rows(index)
                If (.Censor <> 0) Then
                    dx = .X - meanX
                    dy = .Y - meanY
                    sxy = sxy + (dx * dy * .Count)
                    sxx = sxx + (dx * dx * .Count)
                    syy = syy + (dy * dy * .Count)
                End If
            End With
        Next index

        With data.Groups(groupIndex)
            ' For extreme-value types, direction 0 regresses Y on X and takes shape as the inverse
            ' slope sxx/sxy, while any other direction regresses X on Y and takes the slope as the
            ' shape. Scale is exp of the intercept on the Y axis in both cases.
            If (data.DistributionType = 4) Or (data.DistributionType = 5) Or (data.DistributionType = 8) Then
                If (data.RegressionDirection = 0) Then
                    ' When sxy is 0 the shape keeps whatever value it had before, and the next
                    ' test decides from that value.
                    If Not (sxy = 0) Then .wPP.Shape.Value = sxx / sxy
                    If (.wPP.Shape.Value <> 0) Then
                        intercept = meanY - (1 / .wPP.Shape.Value) * meanX
                        .wPP.Scale.Value = Math.Exp(intercept)
                        If ((sxx > 0.0) And (syy > 0.0)) Then rSquared = (sxy * sxy) / sxx / syy
                    End If
                Else
                    ' Here X = intercept + shape·Y, so the Y-intercept is −intercept/shape, and
                    ' its exponential is the scale.
                    If syy > 0 Then
                        .wPP.Shape.Value = sxy / syy
                        intercept = meanX - .wPP.Shape.Value * meanY
                        .wPP.Scale.Value = Math.Exp(-intercept / .wPP.Shape.Value)
                        If ((sxx > 0.0) And (syy > 0.0)) Then rSquared = (sxy * sxy) / sxx / syy
                    End If
                End If
            ElseIf (data.DistributionType = 1) Or (data.DistributionType = 2) Or (data.DistributionType = 3) Then
                ' For normal types, Scale receives the slope of Y on X and Shape receives the Y
                ' intercept, so Shape holds the location and Scale holds the spread.
                If (data.RegressionDirection = 0) Then
                    slope = sxy / sxx
                    If (failedCount > 0.0) Then
                        .wPP.Scale.Value = slope
                        .wPP.Shape.Value = meanY - slope * meanX
                    End If
                Else
                    ' When X is regressed on Y, inverting X = a + b·Y gives Y = X/b − a/b, so
                    ' spread is 1/b and location is −spread·a.
                    If failedCount > 0 Then
                        slope = sxy / syy
                        intercept = meanX - slope * meanY
                        If Not (slope = 0) Then
                            .wPP.Scale.Value = 1 / slope
                            .wPP.Shape.Value = -.wPP.Scale.Value * intercept
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Fits a normal model to time minus threshold, optionally log-transformed, with right-censored
    ''' rows (Censor 0). While censored units remain, it iterates by replacing each censored value
    ''' with an expected value from the current mean and deviation, until both relative changes fall
    ''' to data.Tolerance. The mean is stored as Shape and the deviation as Scale, together with
    ''' their variances, the negated log-likelihood, and reliability and percentile limits.
    ''' </summary>
    Public Sub ComputeMaximumLikelihood(ByRef data As PoissonModels.AnalysisData, ByRef rows() As PoissonModels.WeibullRowType)
        Dim failedCount As Double
        Dim changeMean As Double
        Dim changeStd As Double
        Dim rawValue As Double
        Dim shapeVariance As Double
        Dim scaleVariance As Double
        Dim covariance As Double
        Dim censor() As Integer
        Dim counts() As Double
        Dim values() As Double
        Dim censoredCount As Double
        Dim totalCount As Double
        Dim mean As Double
        Dim stdDev As Double
        Dim index As Integer
        Dim groupIndex As Integer
        Dim rowCount As Integer
        Dim logLikelihood As Double
        Dim sumSqResiduals As Double
        Dim sumLogSurvival As Double
        Dim residual As Double
        Dim survival As Double
        Dim sumFailed As Double
        Dim sumFailedSq As Double
        Dim sumCensored As Double
        Dim sumCensoredSq As Double
        Dim logTimeSum As Double
        Dim sumAll As Double
        Dim sumAllSq As Double
        Dim threshold As Double

        Dim AA As Double
        Dim DD As Double
        Dim FF As Double
        Dim KK As Double
        Dim NN As Double
        Dim PP As Double
        Dim QQ As Double
        Dim SS As Double
        Dim TT As Double
        Dim UU As Double
        Dim VV As Double
        Dim WW As Double
        Dim XX As Double
        Dim YY As Double
        Dim WWW As Double
        Dim shapeSE As Double
        Dim scaleSE As Double
        Dim pm As Double
        Dim ppm As Double
        Dim ppp As Double
        Dim ppA As Double
        Dim Q As Double
        Dim ERC As Double
        Dim yu As Double
        Dim yl As Double
        '
        Dim epsilon As Double
        Dim Nd As Double
        Dim iter As Integer
        Dim MaxIter As Integer

        '*** Convergency criterian
        epsilon = 0.000001
        ' MaxIterations caps the iteration, while epsilon is only the accuracy handed to the
        ' helper that supplies WW and YY.
        MaxIter = data.MaxIterations
        '*** Input Data
        Nd = data.Tolerance
        ' Nd, the relative-change tolerance, applies to both the mean and the deviation.
        groupIndex = data.GroupIndex
        rowCount = data.Groups(groupIndex).N

        sumFailed = 0
        sumFailedSq = 0
        sumCensoredSq = 0
        sumCensored = 0
        logTimeSum = 0

        threshold = data.Groups(data.GroupIndex).wMLE.Threshold.Value

        ' Working arrays use indices 1..rowCount and copy each row's transformed value, count and
        ' censor flag.
        ReDim values(rowCount)
        ReDim counts(rowCount)
        ReDim censor(rowCount)
        '*** Loop for all data values
        For N As Integer = 1 To rowCount
            With rows(N)
                '*** Transform Data
                If data.TransformType = 0 Then
                    values(N) = .Time - threshold
                Else
                    values(N) = .Time - threshold
                    ' rawValue keeps the untransformed shifted time, because the common-log case
                    ' needs its natural log for the likelihood adjustment.
                    rawValue = values(N)
                    If values(N) > 0 Then
                        If data.TransformType = 1 Then
                            values(N) = Math.Log(values(N))
                        Else
                            values(N) = MathHelper.CommonLog(values(N))
                        End If
                    Else
                        ' Shifted times at or below zero enter the fit as 0 on the transformed
                        ' scale.
                        values(N) = 0
                    End If
                End If
                counts(N) = .Count
                censor(N) = .Censor
                '*** Accumulate Failed Values
                If censor(N) = 1 Then
                    ' Only failures with positive shifted time add to logTimeSum, weighted by
                    ' Count.
                    If data.TransformType = 2 Then
                        If (rawValue > 0) Then logTimeSum = logTimeSum + Math.Log(rawValue) * .Count
                    End If
                    sumFailed = sumFailed + (values(N) * .Count)
                    sumFailedSq = sumFailedSq + (values(N) * .Count * values(N))
                Else
                    sumCensored = sumCensored + (values(N) * .Count)
                    sumCensoredSq = sumCensoredSq + (values(N) * .Count * values(N))
                End If
            End With
        Next N

        ' The combined sums over all units are kept alongside the separate failed and censored
        ' sums.
        sumAll = sumCensored + sumFailed
        sumAllSq = sumCensoredSq + sumFailedSq

        ' The failure and censored totals come from the group record, not from the rows, so they
        ' must agree with the rows' counts for the means to be consistent.
        failedCount = data.Groups(groupIndex).SumFailedCount
        censoredCount = data.Groups(groupIndex).SumCensorCount
        totalCount = failedCount + censoredCount

        ' With no failures the routine returns without writing anything to the group.
        If failedCount <= 0 Then Return

        mean = sumFailed / failedCount
        '*** Estimate Standard Deviation
        stdDev = Math.Sqrt((sumFailedSq - (failedCount * mean * mean)) / failedCount)
        iter = 0
        ' With no censoring the fit is closed-form: Var(mean) = σ²/n, Var(σ) is half of that, and
        ' the covariance stays 0.
        If censoredCount = 0 Then
            shapeVariance = stdDev * stdDev / failedCount
            scaleVariance = shapeVariance / 2
            iter = 1
        Else
            changeMean = 1
            changeStd = 1
            ' The loop continues while either relative change exceeds the tolerance, so it
            ' stops once both the mean and the standard deviation settle, or MaxIter is
            ' reached.
            Do While (changeMean > Nd Or changeStd > Nd) And iter < MaxIter
                ' Each pass restarts from the failure sums and adds, for each censored row, the
                ' imputed value UU = mean + σ·WW with weight Count. XX starts at the failure count
                ' and gains the correction WW·(WW−VV)·Count.
                iter = iter + 1
                'reset the total elements in each iteration
                AA = sumFailed
                FF = sumFailedSq
                XX = failedCount
                For N As Integer = 1 To rowCount
                    If censor(N) = 0 Then
                        ' A zero deviation would divide by zero, so the standardized value is
                        ' taken as 0.
                        If stdDev = 0 Then
                            VV = 0
                        Else
                            VV = (values(N) - mean) / stdDev
                        End If
                        PlotHelpers.ComputeBesselFunction(VV, WW, epsilon)
                        UU = mean + stdDev * WW
                        XX = XX + WW * (WW - VV) * counts(N)
                        AA = AA + UU * counts(N)
                        FF = FF + UU * UU * counts(N)
                    End If
                Next N

                ' New mean is the sum over all units divided by totalCount. The expression FF +
                ' n·mean² − 2·AA·mean equals Σ(y − old mean)², and dividing by XX gives the new
                ' variance.
                KK = AA / totalCount
                SS = (FF + totalCount * mean * mean - 2 * AA * mean) / XX
                If SS > 0 Then
                    SS = Math.Sqrt(SS)
                Else
                    SS = 0
                End If

                ' A zero mean or deviation would divide by zero in the relative-change test. The
                ' routine marks the fit as failed in data.Groups and returns here.
                If ((stdDev = 0) Or (mean = 0)) Then
                    logLikelihood = -1.7E+308
                    data.Groups(groupIndex).LogLikelihood = -1.7E+308
                    data.Groups(groupIndex).wMLE.Shape.Value = -1.7E+308
                    data.Groups(groupIndex).wMLE.Scale.Value = -1.7E+308
                    Return
                End If

                ' The relative change uses the previous mean and deviation as divisors, which is
                ' why the zero check above must come first.
                changeMean = Math.Abs((mean - KK) / mean)
                changeStd = Math.Abs((stdDev - SS) / stdDev)

                mean = KK
                stdDev = SS
            Loop

            mean = KK
            stdDev = SS
            ' A zero deviation after iterating ends the routine, and nothing is written to the
            ' group.
            If SS = 0 Then
                logLikelihood = -1.7E+308
                Return
            End If

            ' TT is the variance, which scales the inverse of the information matrix built next.
            TT = stdDev * stdDev

            ' NN, PP and QQ form the symmetric matrix [[NN, PP], [PP, QQ]]. Failures add fixed
            ' contributions in the standardized value and censored rows add terms from YY.
            NN = 0
            PP = 0
            QQ = 0
            For N As Integer = 1 To rowCount
                If stdDev > 0 Then
                    VV = (values(N) - mean) / stdDev
                Else
                    VV = 0
                End If
                PlotHelpers.ComputeBesselFunction(VV, YY, epsilon)
                WWW = YY * (YY - VV)

                If censor(N) = 0 Then
                    NN = NN + WWW * counts(N)
                    QQ = QQ + ((2 * VV * YY + VV * VV * WWW) * counts(N))
                    PP = PP + ((YY + VV * WWW) * counts(N))
                Else
                    NN = NN + counts(N)
                    QQ = QQ - (counts(N) * (1 - (3 * VV * VV)))
                    PP = PP + 2 * VV * counts(N)
                End If
            Next N

            ' Inverting the 2×2 matrix gives σ²/(NN·QQ−PP²)·[[QQ, −PP], [−PP, NN]]. A zero
            ' determinant leaves DD at 0, so all three variance terms come out 0.
            If ((NN * QQ) - (PP * PP)) <> 0 Then DD = TT / ((NN * QQ) - (PP * PP))
            shapeVariance = DD * QQ
            scaleVariance = DD * NN
            covariance = -DD * PP
        End If

        ProgressReporter.DoEvents()

        ' These standard errors come from whichever branch ran: closed-form or information-based.
        shapeSE = Math.Sqrt(shapeVariance)
        scaleSE = Math.Sqrt(scaleVariance)
        ' Failure part of the normal log-likelihood on the transformed scale. For log transforms,
        ' the change-of-variable term is subtracted so the value refers to the untransformed
        ' times.
        logLikelihood = -failedCount * (Math.Log(6.28318530717958) / 2 + Math.Log(stdDev))
        If data.TransformType = 1 Then
            logLikelihood = logLikelihood - sumFailed
        ElseIf data.TransformType = 2 Then
            logLikelihood = logLikelihood - failedCount * Math.Log(2.30258509299405) - logTimeSum
        End If

        sumSqResiduals = 0
        sumLogSurvival = 0
        For N As Integer = 1 To rowCount
            ' Failures add squared residuals, while censored rows add log(1 − Φ(z)), their
            ' probability of lasting beyond the recorded value. Zero survival is skipped to avoid
            ' log(0).
            If censor(N) = 1 Then
                residual = values(N) - mean
                sumSqResiduals = sumSqResiduals + (residual * residual * counts(N))
            Else
                residual = (values(N) - mean) / stdDev
                survival = 1 - NormalDistribution.NormalCdf(residual)
                If survival > 0 Then sumLogSurvival = sumLogSurvival + (Math.Log(survival) * counts(N))
            End If
        Next N

        logLikelihood = logLikelihood - (sumSqResiduals / 2 / stdDev / stdDev) + sumLogSurvival
        ' The group stores the negated log-likelihood.
        data.Groups(groupIndex).LogLikelihood = -logLikelihood
#Region "Confidence Intervals"
        ' ppm is the two-sided normal critical value. For Alpha 0.05, pm is 0.025 and ppm is about
        ' 1.96.
        pm = data.Alpha / 2
        ppm = Math.Abs(NormalDistribution.ComputeNormalQuantile(pm))

        '*** Confidence Limits on Parameters
        With data.Groups(groupIndex)
            ' Location limits are symmetric. Scale limits are multiplicative, σ·exp(±ppm·SE/σ), so
            ' they stay positive. For σ 2, SE 0.2 and ppm 1.96, the factor is about 1.217, giving
            ' limits of about 1.64 and 2.43.
            .wMLE.Shape.Value = mean
            .wMLE.Shape.SE = shapeSE
            .wMLE.Shape.Lower = mean - ppm * (shapeSE)
            .wMLE.Shape.Upper = mean + ppm * (shapeSE)
            .wMLE.Scale.Value = stdDev
            .wMLE.Scale.SE = scaleSE
            .wMLE.Scale.Lower = stdDev / (Math.Exp(ppm * (scaleSE) / stdDev))
            .wMLE.Scale.Upper = stdDev * Math.Exp(ppm * (scaleSE) / stdDev)
            ' Index 1 holds the deviation's variance and index 2 holds the mean's variance.
            .wMLE.F2Int(1, 1) = scaleVariance
            .wMLE.F2Int(2, 2) = shapeVariance
            .wMLE.F2Int(1, 2) = covariance
            .wMLE.F2Int(2, 1) = covariance
            '**** Confidence Intervals on Data and percetiles
            ReDim .wMLE.Reliability(data.ReliabilityCount)
            ReDim .wMLE.Percentile(data.PercentileCount)
            For index = 1 To data.ReliabilityCount
                ' Times at or before the threshold get reliability 1 with both limits 1.
                pp = data.ReliabilityTimes(index) - .wMLE.Threshold.Value
                If pp > 0 Then
                    If data.TransformType = 1 Then
                        pp = Math.Log(pp)
                    ElseIf data.TransformType = 2 Then
                        pp = MathHelper.CommonLog(pp)
                    End If
                    ' The time is standardized on the transformed scale, and reliability is 1 −
                    ' Φ(z).
                    ppp = (pp - .wMLE.Shape.Value) / .wMLE.Scale.Value
                    .wMLE.Reliability(index).Value = 1 - NormalDistribution.NormalCdf(ppp)
                    ' Variance of z from the delta method, (Var μ + z²·Var σ + 2z·Cov)/σ².
                    Q = (shapeVariance + ppp * ppp * scaleVariance + (2 * ppp * covariance)) / .wMLE.Scale.Value ^ 2
                    ' Reliability falls as z rises, so subtracting from z gives the upper
                    ' reliability limit and adding gives the lower one.
                    yu = ppp - (ppm * Math.Sqrt(Math.Abs(Q)))
                    yl = ppp + (ppm * Math.Sqrt(Math.Abs(Q)))
                    .wMLE.Reliability(index).Upper = 1 - NormalDistribution.NormalCdf(yu)
                    .wMLE.Reliability(index).Lower = 1 - NormalDistribution.NormalCdf(yl)
                Else
                    .wMLE.Reliability(index).Value = 1
                    .wMLE.Reliability(index).Lower = 1
                    .wMLE.Reliability(index).Upper = 1
                End If
            Next index

            For index = 1 To data.PercentileCount
                ' Percentile on the transformed scale is μ + z_p·σ, with standard error from the
                ' same delta-method variance without the σ² divisor. For μ 3, σ 0.5 and p 0.1 (z ≈
                ' −1.2816), that gives 2.359, which with TransformType 1 back-transforms to about
                ' 10.58 plus the threshold.
                ppp = NormalDistribution.ComputeNormalQuantile(data.PercentileProbabilities(index))
                ppA = .wMLE.Shape.Value + (ppp * .wMLE.Scale.Value)
                Q = shapeVariance + ppp * ppp * scaleVariance + 2 * ppp * covariance
                ERC = Math.Sqrt(Math.Abs(Q))
                ' The limits are formed on the transformed scale and then back-transformed, so for
                ' log types they are not symmetric about the percentile.
                Select Case data.TransformType
                    Case 0
                        .wMLE.Percentile(index).Value = ppA + .wMLE.Threshold.Value
                        .wMLE.Percentile(index).Lower = ppA - ppm * ERC + .wMLE.Threshold.Value
                        .wMLE.Percentile(index).Upper = ppA + ppm * ERC + .wMLE.Threshold.Value
                    Case 1
                        '*** Due to the exponential function being unsymmetric about the mean
                        'perform transform rather then locating thershold variable in center
                        .wMLE.Percentile(index).Value = Math.Exp(ppA) + .wMLE.Threshold.Value
                        .wMLE.Percentile(index).Lower = Math.Exp(ppA - ppm * ERC) + .wMLE.Threshold.Value
                        .wMLE.Percentile(index).Upper = Math.Exp(ppA + ppm * ERC) + .wMLE.Threshold.Value
                    Case Else
                        '*** Due to the exponential function being unsymmetric about the mean
                        'perform transform rather then locating thershold variable in center
                        .wMLE.Percentile(index).Value = 10 ^ ppA + .wMLE.Threshold.Value
                        .wMLE.Percentile(index).Lower = 10 ^ (ppA - ppm * ERC) + .wMLE.Threshold.Value
                        .wMLE.Percentile(index).Upper = 10 ^ (ppA + ppm * ERC) + .wMLE.Threshold.Value
                End Select
            Next index
        End With
#End Region
    End Sub

    ''' <summary>
    ''' Sets lower and upper around a reliability value only when shape is positive. Otherwise both
    ''' keep the values the caller passed in. Both bounds are clamped to 0..1.
    ''' </summary>
    Public Sub ComputeShapeBounds(ByRef time As Double, ByRef reliability As Double, ByRef rate As Double, ByRef shape As Double, ByRef zValue As Double, ByRef failedCount As Double, ByRef lower As Double, ByRef upper As Double)
        Dim zStat As Double
        Dim rootShape As Double
        Dim correction As Double
        Dim halfWidth As Double
        Dim varianceTerm As Double

        If (shape > 0) Then
            'square root of shape
            rootShape = Math.Sqrt(shape)
            ' zStat standardizes rate·time against the shape, dividing by the square root of the
            ' shape.
            zStat = (((rate * time) - shape) / rootShape)
            ' failedCount divides the squared normal density, so more failures narrow the band.
            varianceTerm = Math.Pow((NormalDistribution.NormalDensity(zStat, 0, 1)), 2) / failedCount
            correction = ((2 * shape) - 1) * (1 + (zStat / (2 * rootShape))) * (1 + (((3 * zStat) / (2 * rootShape))))
            varianceTerm = varianceTerm * ((2 * ((rate * rate) / shape)) * (time * time) - correction)
            halfWidth = Math.Sqrt(Math.Abs(varianceTerm))
            ' zValue is the critical value the caller supplies, so the band is reliability ±
            ' zValue·halfWidth.
            lower = reliability - (zValue * halfWidth)
            If lower < 0 Then lower = 0
            upper = reliability + (zValue * halfWidth)
            If upper > 1 Then upper = 1
        End If
    End Sub

    ''' <summary>
    ''' Fits a gamma model with threshold by alternating two steps until the relative change in
    ''' shape is within data.Tolerance or MaxIterations is reached. Each censored unit is replaced
    ''' by its conditional mean given survival past its time, and shape and scale are re-solved from
    ''' the arithmetic and geometric means. Results, limits, reliabilities and percentiles are
    ''' written into data.Groups(groupIndex).wMLE.
    ''' </summary>
    Public Function EstimateThresholdFit(ByRef data As PoissonModels.AnalysisData, ByRef rows() As PoissonModels.WeibullRowType) As Double
        Dim result As Double
        Dim status As Integer
        Dim change As Double
        Dim iteration As Integer
        Dim logTime As Double
        Dim times() As Double
        Dim counts() As Double
        Dim censor() As Integer
        Dim groupIndex As Integer
        Dim lowerBound As Double
        Dim upperBound As Double

        Dim EE As Integer
        Dim LL As Double
        Dim PP As Double
        Dim vCL As Double
        Dim ictime As Double
        Dim Lv As Double
        Dim Lu As Double
        Dim sVt_1 As Double
        Dim sVt_2 As Double
        Dim sS As Double
        Dim rr As Double
        Dim rrr As Double
        Dim rrrr As Double
        Dim shhh As Double
        Dim pppp As Double
        Dim ppppp As Double
        Dim Ng As Double
        Dim TTm As Double
        Dim ct As Double
        Dim tN As Double
        Dim SeSc As Double
        Dim SeSs As Double
        Dim pm As Double
        Dim ppm As Double
        Dim PsiP As Double
        Dim Q As Double
        Dim Y1 As Integer
        Dim Ttja As Double
        Dim z1 As Double
        '
        Dim epsilon As Double
        Dim Nc As Double
        Dim Nd As Double
        Dim MaxIter As Integer
        Dim mu0 As Double

        mu0 = 0
        '*** Convergency criterian
        epsilon = 0.000001
        MaxIter = data.MaxIterations
        '*** Input Data
        Nd = data.Tolerance
        groupIndex = data.GroupIndex
        EE = data.Groups(groupIndex).N

        ' LL accumulates Count·ln(time − threshold) over failures, and shifted times at or below
        ' zero contribute 0.
        LL = 0

        ReDim times(EE)
        ReDim counts(EE)
        ReDim censor(EE)

        '*** Loop for all data values
        PP = data.Groups(data.GroupIndex).wMLE.Threshold.Value
        ' Rows 1..N of the group are copied with the threshold subtracted.
        For N As Integer = 1 To EE
            With rows(N)
                '*** Transform Data
                times(N) = .Time - PP
                If (times(N) > 0) Then
                    logTime = Math.Log(times(N))
                Else
                    logTime = 0
                End If
                counts(N) = .Count
                censor(N) = .Censor
                '*** Accumulate Failed Values
                If censor(N) = 1 Then LL = LL + (logTime * .Count)
            End With
        Next N

        ' mu0 is the failure total and vCL the total of failed plus censored units. ictime is the
        ' group's stored SumFailedTime, used as the failure part of the time sum.
        mu0 = data.Groups(groupIndex).SumFailedCount
        vCL = data.Groups(groupIndex).SumFailedCount + data.Groups(groupIndex).SumCensorCount
        ictime = data.Groups(groupIndex).SumFailedTime

        With data.Groups(groupIndex)
            ' With no failures, control falls through to FitFailed.
            If (mu0 > 0) Then
                ' Lv is the mean failure time and Lu is the geometric mean, exp(LL/mu0), that the
                ' parameter solver takes as inputs.
                Lv = ictime / mu0
                Lu = Math.Exp(LL / mu0)

                ' Provides starting shape and scale. A status above 0 skips the iteration and
                ' falls through to FitFailed.
                ModelUtilities2.SolveStepParameter(Lv, Lu, .wMLE.Shape.Value, .wMLE.Scale.Value, status)
                '*** If we were able to estimate roots then perform the iterations to find the new roots
                If status <= 0 Then
                    iteration = 0
                    change = 1
                    ' The sums restart each pass from the failure-only totals.
                    Do While change > Nd And iteration < MaxIter
                        iteration = iteration + 1
                        ProgressReporter.DoEvents()
                        sVt_1 = ictime
                        sVt_2 = LL

                        sS = .wMLE.Scale.Value

                        ' Only censored rows (Censor 0) are imputed, using the scale at the start
                        ' of this pass.
                        For N As Integer = 1 To EE
                            If censor(N) = 0 Then
                                rrr = .wMLE.Shape.Value
                                rr = times(N) / sS
                                ' rrrr is the gamma tail probability beyond this censored time.
                                ' Zero or negative means underflow, and the fit is abandoned.
                                rrrr = 1 - NormalDistribution.IncompleteGamma(rr, rrr)
                                '*** Guard against the numeric limits of the computer
                                If (rrrr <= 0) Then
                                    GoTo FitFailed
                                End If
                                ' The conditional mean is added once per unit of Count, and with a
                                ' Double loop variable a fractional count is cut to its whole
                                ' part.
                                For M As Double = 1 To counts(N)
                                    shhh = .wMLE.Shape.Value + 1
                                    ' The tail of the shape+1 distribution, times scale·shape,
                                    ' divided by rrrr gives the expected time given survival
                                    ' beyond t. Its log feeds the geometric mean.
                                    pppp = .wMLE.Scale.Value * .wMLE.Shape.Value * (1 - NormalDistribution.IncompleteGamma(rr, shhh))

                                    ppppp = pppp / rrrr
                                    '*** Guard against the numeric limits of the computer
                                    If (ppppp <= 0) Then
                                        GoTo FitFailed
                                    End If
                                    sVt_1 = sVt_1 + ppppp
                                    sVt_2 = sVt_2 + Math.Log(ppppp)
                                Next M
                            End If
                        Next N

                        ' The means now run over all units, so the solver sees data with censored
                        ' units filled in.
                        Lv = sVt_1 / vCL
                        Lu = Math.Exp(sVt_2 / vCL)
                        Nc = .wMLE.Scale.Value
                        Ng = .wMLE.Shape.Value

                        ' A positive status from the re-solve ends the fit as failed.
                        ModelUtilities2.SolveStepParameter(Lv, Lu, .wMLE.Shape.Value, .wMLE.Scale.Value, status)

                        If status > 0 Then
                            GoTo FitFailed
                        End If

                        ' Convergence is judged only on the relative change of the shape.
                        change = Math.Abs((.wMLE.Shape.Value - Ng) / .wMLE.Shape.Value)

                    Loop

                    ' Gamma log-likelihood: −r·(lnΓ(k) + k·ln θ) + (k−1)·Σln t − Σt/θ over
                    ' failures, plus Count·ln(tail) for each censored row.
                    TTm = MathHelper.LogGamma(.wMLE.Shape.Value)
                    ct = -mu0 * (TTm + ((.wMLE.Shape.Value * Math.Log(.wMLE.Scale.Value)))) + (((.wMLE.Shape.Value - 1) * LL))
                    ct = ct - (ictime / .wMLE.Scale.Value)
                    For N As Integer = 1 To EE
                        If (censor(N) = 0) Then
                            tN = times(N) / .wMLE.Scale.Value
                            rr = 1 - NormalDistribution.IncompleteGamma(tN, .wMLE.Shape.Value)
                            ct = ct + (Math.Log(rr) * counts(N))
                        End If
                    Next N

                    '*** Compute the variance covariance matrix (Fisher integrated)
                    SeSc = Math.Abs(.wMLE.Scale.Value)
                    ' Absolute values are used in the variance formulas below.
                    SeSs = Math.Abs(.wMLE.Shape.Value)
                    .LogLikelihood = ct

                    pm = data.Alpha / 2
                    ppm = Math.Abs(NormalDistribution.ComputeNormalQuantile(pm))

                    ' With trigamma ψ′(k), Q = k·ψ′(k) − 1 must be positive for the inverse
                    ' information to exist. For k 2, ψ′ is about 0.645, giving Q about 0.29.
                    PsiP = NormalDistribution.Trigamma(SeSs)
                    Q = SeSs * PsiP - 1

                    ' If Q is not positive, the standard errors and parameter limits are left as
                    ' they were.
                    If Q > 0 Then
                        Q = 1 / (mu0 * Q)

                        ' Inverse information for mu0 failures: Var θ = θ²ψ′/(r·Q′), Var k =
                        ' k/(r·Q′) and Cov = −θ/(r·Q′), where Q′ = kψ′ − 1.
                        .wMLE.F2Int(1, 1) = SeSc * SeSc * PsiP * Q
                        .wMLE.F2Int(2, 2) = SeSs * Q
                        .wMLE.F2Int(1, 2) = -SeSc * Q
                        .wMLE.F2Int(2, 1) = .wMLE.F2Int(1, 2)

                        .wMLE.Shape.SE = Math.Sqrt(.wMLE.F2Int(2, 2))
                        .wMLE.Shape.Lower = SeSs - (ppm * .wMLE.Shape.SE)
                        .wMLE.Shape.Upper = SeSs + (ppm * .wMLE.Shape.SE)
                        .wMLE.Scale.SE = Math.Sqrt(.wMLE.F2Int(1, 1))
                        ' Scale limits are multiplicative so they remain positive, and shape
                        ' limits are symmetric.
                        .wMLE.Scale.Lower = SeSc / (Math.Exp(ppm * .wMLE.Scale.SE / SeSc))
                        .wMLE.Scale.Upper = SeSc * (Math.Exp(ppm * .wMLE.Scale.SE / SeSc))
                    End If
                    '*** Confidence Limits on Data and percetiles
                    ReDim .wMLE.Reliability(data.ReliabilityCount)
                    ' Reliability is the upper incomplete-gamma tail at (time − threshold)/θ, with
                    ' its band from ComputeShapeBounds using rate 1/θ, critical value ppm and mu0
                    ' failures.
                    ReDim .wMLE.Percentile(data.PercentileCount)
                    For Y1 = 1 To data.ReliabilityCount
                        Ttja = (data.ReliabilityTimes(Y1) - .wMLE.Threshold.Value) / .wMLE.Scale.Value
                        If Ttja > 0 Then
                            .wMLE.Reliability(Y1).Value = 1 - NormalDistribution.IncompleteGamma(Ttja, .wMLE.Shape.Value)
                            z1 = data.ReliabilityTimes(Y1) - .wMLE.Threshold.Value
                            ComputeShapeBounds(z1, .wMLE.Reliability(Y1).Value, _
                                1 / (.wMLE.Scale.Value), .wMLE.Shape.Value, ppm, mu0, _
                                lowerBound, upperBound)
                            .wMLE.Reliability(Y1).Upper = upperBound
                            .wMLE.Reliability(Y1).Lower = lowerBound
                        Else
                            ' Times at or before the threshold set only Value to 1, and no limits
                            ' are written.
                            .wMLE.Reliability(Y1).Value = 1
                        End If
                    Next Y1

                    ' Percentiles are the gamma quantile for the shape, scaled by θ and shifted by
                    ' the threshold, with no limits attached.
                    For Y1 = 1 To data.PercentileCount
                        .wMLE.Percentile(Y1).Value = NormalDistribution.GammaQuantile(data.PercentileProbabilities(Y1), .wMLE.Shape.Value) * .wMLE.Scale.Value + _
                            .wMLE.Threshold.Value
                    Next Y1
                    ' A successful fit jumps past the failure marking, while every other path
                    ' reaches FitFailed.
                    GoTo FitDone
                End If
            End If
        End With

' The -1.7E+308 sentinel lets a later comparison of fits rank this one lowest.
FitFailed:
        '*** Assign very small value to log likelihood and values, used to select best
        '*** distribution, only indicate failed to fit
        data.Groups(groupIndex).LogLikelihood = -1.7E+308
        data.Groups(groupIndex).wMLE.Shape.Value = -1.7E+308
        data.Groups(groupIndex).wMLE.Scale.Value = -1.7E+308
FitDone:
        Return result
    End Function
#End Region

#Region "Regression Utilities"
    ''' <summary>
    ''' Fits a linear model for a transformed response with a scale parameter at index Nx1+1, from
    ''' possibly interval-censored rows. A weighted least-squares start on the lower values is
    ''' followed by Newton steps driven by numeric derivatives of
    ''' LikelihoodCalculator.ComputeLogLikelihood. On exit reg.B holds the coefficients and scale,
    ''' reg.Vc the inverted negative Hessian, and reg.RSquared a fit measure. xValues is indexed
    ''' (column, row) with rows 1..reg.N.
    ''' </summary>
    Public Sub FitCensoredRegression(ByRef reg As PoissonModels.CensorRegType, ByRef xValues(,) As Double, ByRef lowerValues() As Double, ByRef upperValues() As Double, ByRef weights() As Double, ByRef observations() As PoissonModels.ObservationRow)
        Dim converged As Integer
        Dim iteration As Integer
        Dim sy As Double
        Dim sy2 As Double
        Dim yhat As Double
        Dim ToTal As Double
        Dim MaxPara As Double
        Dim N1p1 As Integer
        Dim StructureTag As String
        Dim yvali As Double
        Dim Ntot As Double
        Dim Csts As Double
        Dim row As Integer
        Dim GYYAve() As Double
        Dim TYav As Double
        Dim col As Integer
        Dim col2 As Integer
        Dim GXYAve() As Double
        Dim TYVal() As Double
        Dim param As Integer
        Dim param2 As Integer
        Dim W As Double
        Dim UU As Double
        Dim lsfit As Double
        Dim CF As Double
        Dim determinant As Double
        Dim ier As Integer
        Dim ndeter As Integer
        Dim Bm1() As Double
        Dim Bm2() As Double
        Dim YPlus As Double
        Dim YMinus As Double
        Dim stepSize() As Double
        Dim gradient() As Double
        Dim TTtot As Double
        Dim res As Double
        Dim trialReg As PoissonModels.CensorRegType
        Dim bestReg As PoissonModels.CensorRegType

        ' N1p1 is the slot of the scale parameter, one past the Nx1 regression coefficients.
        N1p1 = reg.Nx1 + 1
        ' A fresh zeroed matrix accumulates the weighted cross products.
        ReDim reg.XXInv(reg.Nx1, reg.Nx1)
        ReDim GXYAve(reg.Nx1)
        ' TYVal receives upper values per row only when IntervalVar is positive, so interval rows
        ' (CensorType 3) require IntervalVar > 0 for TYVal(row) to exist.
        If reg.IntervalVar > 0 Then
            ReDim TYVal(reg.N)
        Else
            ReDim TYVal(1)
        End If
        ReDim GYYAve(reg.N)
        TYav = 0
        Ntot = 0
        '*** Use the left truncated values to perform the initial estimates
        For row = 1 To reg.N
            ' Only rows with positive weight and positive lower value enter the starting fit.
            If weights(row) > 0 And lowerValues(row) > 0 Then
                ' Distribution codes 2, 4, 6 and 8 take the natural log, code 1 the common log,
                ' and 3, 5 and 7 the raw value. Any other code leaves the response at 0.
                Select Case reg.distribution
                    Case 2, 4, 6, 8
                        GYYAve(row) = Math.Log(lowerValues(row))
                    Case 1
                        GYYAve(row) = MathHelper.CommonLog(lowerValues(row))
                    Case 3, 5, 7
                        GYYAve(row) = lowerValues(row)
                End Select

                ' Only the lower triangle is summed here and mirrored afterwards.
                For col = 1 To reg.Nx1
                    For col2 = 1 To col
                        reg.XXInv(col, col2) = reg.XXInv(col, col2) + weights(row) * xValues(col, row) * xValues(col2, row)
                    Next col2
                    GXYAve(col) = GXYAve(col) + weights(row) * xValues(col, row) * GYYAve(row)
                Next col

                ' The mean response for R-squared uses exact rows (type 1) at their value and
                ' interval rows (type 3) at their midpoint.
                If (observations(row).CensorType = 1) Then
                    Ntot = Ntot + weights(row)
                    TYav = TYav + GYYAve(row) * weights(row)
                ElseIf (observations(row).CensorType = 3) Then
                    If upperValues(row) > 0 Then
                        Select Case reg.distribution
                            Case 2, 4, 6, 8
                                TYVal(row) = Math.Log(upperValues(row))
                            Case 1
                                TYVal(row) = MathHelper.CommonLog(upperValues(row))
                            Case 3, 5, 7
                                TYVal(row) = upperValues(row)
                        End Select
                        W = (GYYAve(row) + TYVal(row)) / 2
                        TYav = TYav + W * weights(row)

                        Ntot = Ntot + weights(row)
                    End If
                End If
            End If
        Next
        If Ntot > 0 Then
            TYav = TYav / Ntot
        End If

        '*** Solve x=b
        For col = 1 To reg.Nx1
            ' Copies the lower triangle to the upper so the full symmetric matrix is inverted.
            For col2 = 1 To col
                reg.XXInv(col2, col) = reg.XXInv(col, col2)
            Next col2
        Next col

        ' XXInv is overwritten by its inverse.
        MatrixPrinter.InvertMatrixInPlace(reg.XXInv, reg.Nx1, determinant, ReportSettings.Epsilon)

        ier = 0
        ' Combines the inverted matrix with GXYAve into reg.B, giving the least-squares starting
        ' coefficients.
        MatrixInversion.MultiplyByMode(ier, reg.Nx1, reg.Nx1, reg.XXInv, GXYAve, reg.B)
        ' The starting scale is the weighted RMS residual, unless reg.Sts already supplies one.
        ' For distribution 4 it is fixed at 1.
        If reg.distribution <> 4 Then
            If reg.Sts = 0 Then
                UU = 0
                Csts = 0
                For row = 1 To reg.N
                    If weights(row) > 0 Then
                        Csts = Csts + weights(row)
                        W = 0
                        For col = 1 To reg.Nx1
                            W = W + xValues(col, row) * reg.B(col)
                        Next col
                        UU = UU + weights(row) * (GYYAve(row) - W) ^ 2
                    End If
                Next
                MaxPara = Csts
                '*** Compute the resduals
                If (MaxPara > 0) Then
                    lsfit = Math.Sqrt(Math.Abs(UU / MaxPara))
                Else
                    lsfit = 1
                End If
            Else
                lsfit = reg.Sts
            End If
        Else
            ' Distribution 4 keeps scale 1, and below it also excludes the scale from the Newton
            ' parameters.
            lsfit = 1
        End If

        ' B is extended to N1p1 with Preserve so the coefficients survive and the scale can be
        ' stored at the end.
        ReDim Preserve reg.B(N1p1)
        reg.B(N1p1) = lsfit
        CF = lsfit
        ReDim stepSize(N1p1)
        ReDim gradient(N1p1)

        ' bestReg always holds a copy of the last accepted parameters.
        converged = 0
        bestReg = CType(reg.Clone(), PoissonModels.CensorRegType)
        ' A pass after convergence is still needed. It rebuilds and inverts the Hessian at the
        ' final estimates so Vc matches them, then restores B from bestReg and exits.
        For iteration = 1 To reg.MaxIters
            reg.iter = iteration

            ' Vc and the gradient start from zero each pass.
            reg.Vc = New Double(N1p1, N1p1) {}
            ReDim gradient(N1p1)
            ToTal = LikelihoodCalculator.ComputeLogLikelihood(reg, xValues, GYYAve, TYVal, weights, observations)

            reg.LogLikelihood = ToTal

            ' With a non-positive scale no derivatives are computed, and Vc stays zero.
            If (lsfit > 0) Then
                trialReg = CType(reg.Clone(), PoissonModels.CensorRegType)
                MaxPara = reg.MP

                ReDim Bm1(N1p1)
                ReDim Bm2(N1p1)

                ' ndeter is the number of parameters differentiated and updated.
                If reg.distribution = 4 Then
                    ndeter = N1p1 - 1
                Else
                    ndeter = N1p1
                End If

                For param = 1 To ndeter
                    ' Step size h = MP·(|b| + MP). For MP 0.001 and b 2, h is 0.002001.
                    Bm2(param) = MaxPara * (Math.Abs(reg.B(param)) + MaxPara)
                    trialReg.B(param) = reg.B(param) + Bm2(param)
                    ' h is recomputed as the difference actually stored, so rounding in b + h does
                    ' not bias the quotients.
                    Bm2(param) = trialReg.B(param) - reg.B(param)
                    ' Bm1 keeps the likelihood at b + h for reuse in the second differences.
                    Bm1(param) = LikelihoodCalculator.ComputeLogLikelihood(trialReg, xValues, GYYAve, TYVal, weights, observations)

                    ' The gradient is the central difference (f(b + h/2) − f(b − h/2))/h.
                    trialReg.B(param) = reg.B(param) + Bm2(param) / 2
                    YPlus = LikelihoodCalculator.ComputeLogLikelihood(trialReg, xValues, GYYAve, TYVal, weights, observations)

                    trialReg.B(param) = reg.B(param) - Bm2(param) / 2
                    YMinus = LikelihoodCalculator.ComputeLogLikelihood(trialReg, xValues, GYYAve, TYVal, weights, observations)

                    If Bm2(param) <> 0 Then
                        gradient(param) = (YPlus - YMinus) / Bm2(param)
                    End If

                    trialReg.B(param) = reg.B(param)
                Next param

                ' Only the lower triangle is computed, then mirrored. On the diagonal the same
                ' step is added twice, giving f(b + 2h).
                For param2 = 1 To ndeter
                    For param = 1 To param2
                        trialReg.B(param2) = trialReg.B(param2) + Bm2(param2)
                        trialReg.B(param) = trialReg.B(param) + Bm2(param)
                        YPlus = LikelihoodCalculator.ComputeLogLikelihood(trialReg, xValues, GYYAve, TYVal, weights, observations)
                        ' The negated forward second difference is −(f(b+hi+hj) − f(b+hi) −
                        ' f(b+hj) + f(b))/(hi·hj).
                        reg.Vc(param2, param) = -(YPlus - Bm1(param2) - (Bm1(param) - ToTal)) / Bm2(param2) / Bm2(param)
                        reg.Vc(param, param2) = reg.Vc(param2, param)
                        trialReg.B(param) = reg.B(param)
                        trialReg.B(param2) = reg.B(param2)
                    Next param
                Next param2
            End If

            'This invokes the inverse of the variance-covariance matrix
            MatrixPrinter.InvertMatrixInPlace(reg.Vc, ndeter, determinant, (ReportSettings.Epsilon))

            ' After convergence, B is reset from bestReg and the log-likelihood is recomputed
            ' before leaving the loop.
            If converged = 1 Then
                For param = 1 To ndeter
                    reg.B(param) = bestReg.B(param)
                Next param
                reg.LogLikelihood = LikelihoodCalculator.ComputeLogLikelihood(reg, xValues, GYYAve, TYVal, weights, observations)
                Exit For
            End If

            ' A non-positive determinant means the matrix cannot serve as the Newton step, so the
            ' fit is reported as failed.
            If determinant <= 0 Then
                GoTo FitFailed
            End If

            ier = 0
            ' The step comes from the inverted matrix and the gradient, and reg.Lambda damps it.
            MatrixInversion.MultiplyByMode(ier, ndeter, ndeter, reg.Vc, gradient, stepSize)
            MaxPara = 0
            For param = 1 To ndeter
                ' MaxPara is reused to hold the largest absolute parameter change.
                TTtot = reg.B(param) + reg.Lambda * stepSize(param)
                res = Math.Abs(TTtot - reg.B(param))
                If res > MaxPara Then
                    MaxPara = res
                End If
                ' A step that would make the scale non-positive halves the scale instead.
                If param = N1p1 Then
                    If TTtot <= 0 Then
                        reg.B(N1p1) = reg.B(N1p1) / 2
                    Else
                        reg.B(param) = TTtot
                    End If
                Else
                    reg.B(param) = TTtot
                End If

            Next param
            ' The scale is kept non-negative and mirrored into reg.S and lsfit for the next pass.
            reg.B(N1p1) = Math.Abs(reg.B(N1p1))
            reg.S = reg.B(N1p1)
            lsfit = reg.S

            If MaxPara < reg.MinRelChange Then
                converged = 1
            End If

            ' At the last allowed pass, lowering the loop variable by one makes Next run one more
            ' pass. That pass sees converged set and finishes as described above.
            If iteration = reg.MaxIters Then
                '*** Convergency not reached
                converged = 1
                iteration = iteration - 1
            End If
            bestReg = CType(reg.Clone(), PoissonModels.CensorRegType)
        Next iteration

        ' R-squared compares residuals from the fitted coefficients with spread about the mean
        ' response. It uses the same values as the starting fit: exact rows at their value,
        ' interval rows at their midpoint.
        sy = 0
        sy2 = 0
        If reg.B(N1p1) > 0 Then
            For row = 1 To reg.N
                If weights(row) > 0 Then
                    If observations(row).CensorType = 1 Then
                        yhat = 0
                        For col = 1 To reg.Nx1
                            yhat = yhat + xValues(col, row) * reg.B(col)
                        Next col
                        sy2 = sy2 + (weights(row) * (GYYAve(row) - TYav) ^ 2)
                        sy = sy + (weights(row) * (GYYAve(row) - yhat) ^ 2)
                    ElseIf observations(row).CensorType = 3 Then
                        yhat = 0
                        For col = 1 To reg.Nx1
                            yhat = yhat + xValues(col, row) * reg.B(col)
                        Next col

                        ' Interval rows without a positive upper value are left out.
                        If TYVal(row) > 0 Then
                            yvali = (GYYAve(row) + TYVal(row)) / 2
                            sy2 = sy2 + (weights(row) * ((yvali - TYav) ^ 2))
                            sy = sy + (weights(row) * ((yvali - yhat) ^ 2))
                        End If
                    End If
                End If
            Next
        End If


        ' With no spread the previous RSquared stays. Values outside 0..1 are replaced by the
        ' -1.7E+308 sentinel.
        If sy2 > 0 Then
            reg.RSquared = 1 - (sy / sy2)
            If (reg.RSquared < 0) Then
                reg.RSquared = -1.7E+308
            End If
            If (reg.RSquared > 1) Then
                reg.RSquared = -1.7E+308
            End If
        End If
        Return

FitFailed:
        '*** Guessed value for standard deviation was not sufficient to reach diff
        reg.S = reg.B(N1p1)
        StructureTag = (StringTable.GetString(1020015) & CSng(CF))
        StructureTag = StructureTag + StringTable.GetString(1020155)
        Dim ret As MsgBoxResult = MsgBox(StructureTag)

        StructureTag = ("")
    End Sub
#End Region

End Module
End Namespace
