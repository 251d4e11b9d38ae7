' Fits a Cox proportional hazards model and derives its reporting quantities from row arrays
' indexed from 1. SortAndGroupTiedTimes must run first. It orders rows by time, puts events ahead
' of censored rows within each tied time and moves rows with a missing censor value (-1) to the
' end. It also stamps each row with its tie group bounds (Row1, Row2) and the weighted event count
' DT. BuildDesignMatrix then fills Xd and its optionally centered copy XDiff, which FitModel
' combines with the betas in B to get Xb and ExpXB before each Newton-Raphson step;
' ComputeLikelihoodDerivatives supplies LogLike, FP and FPP, stores each group's risk total in
' ExpXBR and, on a first pass with BaselineState 0, triggers ComputeBaselineHazard to set Alpha,
' H0 and S0. ComputeResiduals later reads H0, ExpXB and the inverted matrix Var left by the fit,
' and every pass walks the sorted rows group by group, jumping from a group's first row to Row2 +
' 1.
Namespace Reporting
Module CoxRegressionMethods

    ''' <summary>
    ''' Computes per-row Cox-Snell, martingale and deviance residuals, plus Schoenfeld residuals for
    ''' event rows and, with SchoenfeldOption 2, their scaled form. It needs rows in tie-group order
    ''' with H0 and ExpXB already set and, for the scaled form, model.Var from the fit. It returns
    ''' at once when project.ResidualFlag is 0.
    ''' </summary>
    Sub ComputeResiduals( _
            ByRef project As Cox.RegressionProject, _
            ByRef rows() As Cox.CoxRegDataType, _
            ByRef model As Cox.CoxModelType, _
            ByRef panel As FENBEFEN.PanelFrm)

        '   Calculate a variety of residuals.

        Dim eventFlag As Double
        Dim row As Integer
        Dim firstRow As Integer
        Dim lastRow As Integer
        Dim riskWeight As Double
        Dim riskSum As Double
        Dim meanX As Double
        Dim weightedSums As Double()
        Dim col As Integer
        Dim k As Integer
        Dim numRows As Integer
        Dim numXs As Integer
        Dim riskRow As Integer

        If project.ResidualFlag = 0 Then Return
        numRows = project.NumRows
        numXs = model.NumActiveXs

        ' Only the Schoenfeld maximum arrays are re-created here, so they restart at zero on each
        ' call; MaxResidC, MaxResidM and MaxResidD keep whatever they held on entry.
        ReDim model.MaxResidS(numXs)
        ReDim model.MaxResidSS(numXs)

        lastRow = 0
        Do
            ' The next group starts right after the previous group's last row; a row whose Row2 is
            ' 0 is treated as a one-row group.
            firstRow = lastRow + 1
            With rows(firstRow)
                If .Row2 > 0 Then
                    lastRow = .Row2
                Else
                    lastRow = firstRow
                End If
                ' All rows of a tie group share this time, so the first row's value stands for the
                ' whole group.
                Dim eventTime As Double
                eventTime = .Time

                '  Get the sum of the exp(xb)*weight for the risk set
                riskSum = 0
                ReDim weightedSums(numXs)
                ' The risk set is every row from this group onward with a known censor value whose
                ' entry time Time0 is at or before the event time; rows before firstRow have
                ' earlier times and are left out. Each member adds ExpXB times its weight to
                ' riskSum, and weightedSums(k) gathers that same weight times the row's k-th
                ' centered covariate.
                For riskRow = firstRow To numRows
                    With rows(riskRow)
                        If .Censor <> -1 Then
                            If .Time0 <= eventTime Then
                                riskWeight = .ExpXB * .Weight
                                riskSum = riskSum + riskWeight
                                For k = 1 To numXs
                                    weightedSums(k) = weightedSums(k) + .XDiff(model.XDNum(k)) * riskWeight
                                Next
                            End If
                        End If
                    End With
                Next

                ' A group whose risk total is not positive gets no new residuals, so its rows keep
                ' their previous values.
                If riskSum > 0 Then
                    For row = firstRow To lastRow
                        With rows(row)
                            '  Note: These residuals are already weighted
                            '    Cox-Snell residual
                            .ResidC = .H0 * .ExpXB

                            '  Check censor
                            If .Censor <> 0 Then
                                ' Any nonzero censor value counts as an observed event for these
                                ' residuals, while the Schoenfeld part below requires Censor = 1
                                ' exactly.
                                eventFlag = 1.0
                            Else
                                eventFlag = 0
                            End If

                            '  Martingale residual
                            .ResidM = eventFlag - .ResidC
                            ' The helpers receive magnitudes, so the tracked maxima describe
                            ' residual size regardless of sign.
                            LogLinearModelHelpers.UpdateMinMax(Math.Abs(.ResidC), model.MaxResidC)
                            LogLinearModelHelpers.UpdateMinMax(Math.Abs(.ResidM), model.MaxResidM)

                            '  Deviance residual
                            If .ResidM = 0 Then
                                .ResidD = 0
                            Else
                                ' eventFlag - ResidM equals ResidC, so this branch leaves the
                                ' deviance at 0 whenever the Cox-Snell residual is not positive
                                ' and the logarithm below would be undefined.
                                If eventFlag - .ResidM <= 0 Then
                                    .ResidD = 0
                                Else
                                    ' The deviance is sign(M) times sqrt(|2(M + d*log(d - M))|).
                                    ' For an event with ResidC 0.5, M is 0.5 and log 0.5 is about
                                    ' -0.693, so 2(0.5 - 0.693) is about -0.386 and the residual
                                    ' is about +0.622. For a censored row the log term drops out,
                                    ' leaving -sqrt(2*ResidC).
                                    .ResidD = Math.Sign(.ResidM) * Math.Sqrt(Math.Abs(2 * (.ResidM + eventFlag * Math.Log(Math.Abs(eventFlag - .ResidM)))))
                                End If
                            End If
                            LogLinearModelHelpers.UpdateMinMax(Math.Abs(.ResidD), model.MaxResidD)

                            '  Continue with Schoenfeld residuals
                            If .Censor = 1 Then
                                If project.SchoenfeldOption > 0 Then
                                    ReDim .ResidS(numXs)
                                    For k = 1 To numXs
                                        ' The mean is the risk-weighted average of covariate k at
                                        ' this event time. Example: risk weights 1 and 3 with
                                        ' covariate values 0 and 2 give weightedSums 6 and riskSum
                                        ' 4, so the mean is 1.5 and an event with value 2 gets a
                                        ' residual of 0.5.
                                        meanX = weightedSums(k) / riskSum
                                        Dim schoenfeld As Double
                                        schoenfeld = .XDiff(model.XDNum(k)) - meanX
                                        .ResidS(k) = schoenfeld
                                        LogLinearModelHelpers.UpdateMinMax(Math.Abs(schoenfeld), model.MaxResidS(k))
                                    Next
                                    If project.SchoenfeldOption = 2 Then
                                        ReDim .ResidSS(model.NumActiveXs)
                                        Dim mode As Integer
                                        mode = 0
                                        ' model.Var and the Schoenfeld vector go to
                                        ' MatrixInversion.MultiplyByMode, which fills ResidSS over
                                        ' the active terms; each entry is then multiplied by
                                        ' project.SchoenfeldScale before its magnitude is tracked
                                        ' per column.
                                        MatrixInversion.MultiplyByMode( _
                                            mode, _
                                            model.NumActiveXs, _
                                            model.NumActiveXs, _
                                            model.Var, _
                                            .ResidS, _
                                            .ResidSS)

                                        For col = 1 To model.NumActiveXs
                                            .ResidSS(col) = .ResidSS(col) * project.SchoenfeldScale
                                            LogLinearModelHelpers.UpdateMinMax(Math.Abs(.ResidSS(col)), model.MaxResidSS(col))
                                        Next
                                    End If
                                End If
                            End If
                        End With
                    Next
                End If
            End With
        Loop While lastRow < numRows
        Return
    End Sub

    ''' <summary>
    ''' Estimates the betas in model.B by Newton-Raphson. Each pass rebuilds Xb and ExpXB for every
    ''' row, gets LogLike, FP and FPP, inverts FPP into Var and adds Var times FP to B. FPP holds
    ''' risk-set covariances, the negative of the log-likelihood's second derivatives, so that
    ''' product is the Newton step and Var ends as the inverse information at the final betas.
    ''' </summary>
    Sub FitModel( _
            ByRef project As Cox.RegressionProject, _
            ByRef model As Cox.CoxModelType, _
            ByRef rows() As Cox.CoxRegDataType, _
            ByRef panel As FENBEFEN.PanelFrm)

        'Find the iterations using the Newton-Raphson method to determine
        '  the beta values.

        'Build beta arrays
        ReDim model.B(project.ModelDef.NumXs)
        ' Iterations starts at 1 and rises only after a pass that did not converge, which is also
        ' how ComputeLikelihoodDerivatives recognizes the first pass.
        model.Iterations = 1

        Dim tolerance As Double
        Dim converged As Integer
        Dim delta() As Double
        Dim determinant As Double
        Dim row As Integer
        ' state 0 means still stepping. State 1 means the betas are final, but one more pass must
        ' refresh LogLike, FP, FPP and Var at them, and state 2 ends the loop.
        Dim state As Integer = 0
        Dim k As Integer
        Dim col As Integer
        Dim userValues() As String
        Dim lastValue As Double
        Dim numValues As Integer
        Dim beta As Double
        Select Case project.StartBetaOption
            Case 0 '"0"
                For k = 1 To model.NumActiveXs
                    model.B(k) = 0.0
                Next
            Case 1 '"+.3"
                For k = 1 To model.NumActiveXs
                    model.B(k) = 0.3
                Next
            Case 2 '"+1"
                For k = 1 To model.NumActiveXs
                    model.B(k) = 1.0
                Next
            Case 3 '"-.3"
                For k = 1 To model.NumActiveXs
                    model.B(k) = -0.3
                Next
            Case 4 '"-1"
                For k = 1 To model.NumActiveXs
                    model.B(k) = -1.0
                Next
            Case 5 '"User Sets"
                ' The user's list is split into userValues, read from index 1. A missing or
                ' non-numeric entry repeats the last numeric value seen, starting from 0, so for
                ' three terms a list of 0.5 then a non-numeric entry gives 0.5, 0.5, 0.5, and a
                ' single non-numeric entry gives 0, 0, 0.
                numValues = StringSplitter.SplitValues( _
                    project.IniBetas, _
                    userValues)

                lastValue = 0
                For k = 1 To model.NumActiveXs
                    If k <= numValues Then
                        If IsNumeric(userValues(k)) Then
                            lastValue = CDbl(userValues(k))
                            model.B(k) = lastValue
                        Else
                            model.B(k) = lastValue
                        End If
                    Else
                        model.B(k) = lastValue
                    End If
                Next
        End Select

        Do
            ' When progress is shown, each pass appends a note built from two StringTable entries,
            ' the output model name and the pass number.
            If project.HideProgress = 0 Then
                With panel
                    NoteWriter.AppendText( _
                        .RichTextBox_Notes, _
                        StringTable.GetString(949747) & _
                        project.ModelDef.OutModel & _
                        StringTable.GetString(949786) & _
                        model.Iterations)
                End With
            End If

            For row = 1 To project.NumRows

                If row Mod 100 = 0 Then ProgressReporter.DoEvents()
                With rows(row)
                    'Given the current B values compute exp(XB)
                    .Xb = 0
                    ' Xb is the linear predictor over the active terms, each beta paired with its
                    ' centered design column through XDNum.
                    For k = 1 To model.NumActiveXs
                        .Xb = .Xb + (model.B(k) * .XDiff(model.XDNum(k)))
                    Next
                    ' Capping Xb at 690 keeps Math.Exp finite, since a Double overflows to
                    ' infinity just above exp(709.78); every larger predictor shares the capped
                    ' value.
                    If .Xb < 690 Then
                        .ExpXB = Math.Exp(.Xb)
                    Else
                        .ExpXB = Math.Exp(690)
                    End If
                End With
            Next

            ' This call also stores each group's risk total in ExpXBR and, on the first pass,
            ' computes the baseline hazard that residuals use later.
            ComputeLikelihoodDerivatives(project, rows, model, panel)

            ' A null model with no active terms needs only the log-likelihood, so fitting stops
            ' after this first pass.
            If project.NullModelFlag <> 0 And model.NumActiveXs = 0 Then Return

            ' LogLike0 keeps the log-likelihood at the starting betas, captured once before any
            ' step is taken.
            If model.Iterations = 1 AndAlso state = 0 Then model.LogLike0 = model.LogLike

            ' Var is rebuilt from FPP on every pass and then inverted in place; the inverse serves
            ' the step below and, after the final pass, residuals and reports.
            ReDim model.Var(model.NumActiveXs, model.NumActiveXs)

            For k = 1 To model.NumActiveXs
                For col = 1 To model.NumActiveXs
                    model.Var(k, col) = model.FPP(k, col)
                Next
            Next

            MatrixPrinter.InvertMatrixInPlace( _
                model.Var, _
                model.NumActiveXs, _
                determinant, _
                ReportSettings.Epsilon)

            'Get change in B
            If state = 0 Then

                ' delta becomes Var times FP, the Newton-Raphson change for each beta.
                ReDim delta(model.NumActiveXs)

                For k = 1 To model.NumActiveXs
                    For col = 1 To model.NumActiveXs
                        delta(k) = delta(k) + (model.Var(k, col) * model.FP(col))
                    Next
                Next

                ' Convergence is relative: a beta passes when |delta| < |beta| *
                ' ConvergenceCriterion. Betas with magnitude at or below Epsilon are skipped, and
                ' after the first failing beta no later one is checked, so Convergence reports the
                ' ratio for the last beta examined. Example: beta 2, delta 0.001 and criterion
                ' 0.0001 give tolerance 0.0002, so the fit continues.
                converged = 1
                For k = 1 To model.NumActiveXs
                    model.B(k) = model.B(k) + delta(k)

                    beta = model.B(k)

                    If Math.Abs(beta) > ReportSettings.Epsilon Then
                        If converged = 1 Then
                            If Math.Abs(model.B(k)) > 0 Then
                                model.Convergence = Math.Abs(delta(k)) / Math.Abs(beta)
                            Else
                                model.Convergence = 0
                            End If

                            'check for convergence
                            tolerance = Math.Abs(beta) * project.ConvergenceCriterion

                            If Math.Abs(delta(k)) < tolerance Then
                                converged = 1
                            Else
                                converged = 0
                            End If
                        End If
                    End If
                Next k

                If converged = 1 Then
                    'iteration is finished
                    state = 1
                Else
                    model.Iterations = model.Iterations + 1
                    ' Reaching MaxIterations ends the updates exactly as convergence does, with no
                    ' separate flag to tell the two apart.
                    If model.Iterations >= project.MaxIterations Then
                        state = 1
                    End If
                End If
            Else
                ' The extra pass at state 1 refreshed the statistics for the final betas without
                ' changing B, so the loop can now end.
                state = 2
            End If
        Loop While state <= 1
        Return

    End Sub

    ''' <summary>
    ''' Builds the baseline survivor curve group by group. Each tie group gets a survival factor
    ''' from its events, S0 is the running product of those factors and H0 = -log(S0). It relies on
    ''' ExpXBR, stored on each group's first row by ComputeLikelihoodDerivatives, and on DT from the
    ''' tie sorting.
    ''' </summary>
    Sub ComputeBaselineHazard( _
            ByRef project As Cox.RegressionProject, _
            ByRef rows() As Cox.CoxRegDataType, _
            ByRef model As Cox.CoxModelType, _
            ByRef panel As FENBEFEN.PanelFrm)

        Dim survivalFactor As Double
        Dim denominator As Double
        Dim expTerm As Double
        Dim eventFlag As Double
        Dim row As Integer
        Dim firstRow As Integer
        Dim lastRow As Integer
        Dim cumHazard As Double
        Dim iteration As Integer
        Dim stepSize As Double
        Dim numRows As Integer


        '  Calculate Alpha (the baseline survival
        '  factor at each event time) and the
        '  baseline cumulative hazard from the
        '  baseline survivor for all individuals
        '  in data set.
        numRows = project.NumRows
        lastRow = 0
        Dim survival As Double
        survival = 1
        cumHazard = 0
        Do
            firstRow = lastRow + 1
            With rows(firstRow)
                If .Row2 > 0 Then
                    lastRow = .Row2
                Else
                    lastRow = firstRow
                End If

                Dim riskSum As Double

                ' riskSum is the group's weighted risk total. Because events sort first, the first
                ' row's DT and ExpXB describe the group's events.
                riskSum = .ExpXBR
                survivalFactor = 0
                If riskSum > 0 Then
                    ' With a single unit-weight event the factor has the closed form (1 -
                    ' ExpXB/R)^(1/ExpXB). Example: ExpXB 1 and R 4 give 0.75.
                    If .DT = 1 Then
                        survivalFactor = 1 - (.ExpXB / riskSum)
                        If .ExpXB > 0 Then survivalFactor = survivalFactor ^ (1 / .ExpXB)
                        .Alpha = survivalFactor
                    ' With several events the factor a solves sum(w*ExpXB/(1 - a^ExpXB)) = R over
                    ' the group's event rows. Newton's method starts from exp(-DT/R), firstSum is
                    ' the left side, secondSum its derivative in a, and each step subtracts
                    ' (firstSum - R)/secondSum.
                    ElseIf .DT > 1 Then
                        If Math.Abs(riskSum) > 0 Then
                            survivalFactor = Math.Exp(-.DT / riskSum)
                        Else
                            survivalFactor = 0
                        End If

                        ' At most 10 steps are taken; setting iteration to 10 ends the loop once a
                        ' step is no larger than 0.0001, and a negative estimate is clamped to 0.
                        For iteration = 1 To 10

                            Dim firstSum As Double
                            Dim secondSum As Double
                            firstSum = 0
                            secondSum = 0

                            For row = firstRow To lastRow
                                With rows(row)
                                    If .Censor = 1 Then
                                        expTerm = survivalFactor ^ .ExpXB

                                        If expTerm <> 1 Then
                                            firstSum = firstSum + ((.ExpXB / (1 - expTerm)) * .Weight)
                                        End If

                                        denominator = (1 - expTerm) * (1 - expTerm)

                                        ' The 1E-20 guards drop terms whose denominator is
                                        ' effectively zero, for example when a^ExpXB equals 1. A
                                        ' vanishing derivative falls back to a tiny fixed step.
                                        If Math.Abs(survivalFactor * denominator) > 1.0E-20 Then
                                            secondSum = secondSum + ((expTerm * .ExpXB * .ExpXB) / (survivalFactor * denominator)) * .Weight
                                        End If
                                    End If
                                End With
                            Next

                            If Math.Abs(secondSum) > 1.0E-20 Then
                                stepSize = (firstSum - riskSum) / secondSum
                            Else
                                stepSize = 1.0E-08
                            End If

                            survivalFactor = survivalFactor - stepSize

                            If survivalFactor < 0 Then survivalFactor = 0
                            If Math.Abs(stepSize) <= 0.0001 Then iteration = 10
                        Next
                    End If
                    ' Check for zero expected events per unit time
                End If

                ' Any DT other than 1 or above 1, such as the 0 of a censored-only group, leaves
                ' the factor at 0, and then survival and cumulative hazard carry over unchanged.
                ' Example: factors 0.9 then 0.8 give S0 0.72 and H0 = -log 0.72, about 0.329.
                If survivalFactor > 0 Then
                    survival = survival * survivalFactor
                    cumHazard = -Math.Log(survival)
                End If

                For row = firstRow To lastRow
                    With rows(row)
                        .Alpha = survivalFactor     'Individual survivor function
                        .H0 = cumHazard   'Individual cumulative hazard function
                        .S0 = survival    'Individual survival-rate function
                        '  Martingale residuals for baseline
                        If .Censor <> 0 Then
                            eventFlag = 1.0
                        Else
                            eventFlag = 0
                        End If
                        ' BaselineState is 2 only during the call made from
                        ' ComputeLikelihoodDerivatives, so these baseline martingale residuals
                        ' (event indicator minus H0*ExpXB) are written only then.
                        If project.BaselineState = 2 Then
                            .ResidM0 = eventFlag - (cumHazard * .ExpXB)

                            LogLinearModelHelpers.UpdateMinMax(Math.Abs(.ResidM0), project.MaxResidM0)
                        End If
                    End With
                Next
            End With

        Loop While lastRow < numRows
        Return
    End Sub

    ''' <summary>
    ''' Walks the tie groups once, summing over each group's risk set, and handles tied events by
    ''' Breslow when TiesMethod is 0 and by Efron otherwise. FPP receives risk-set covariances, the
    ''' negative of the second derivatives, and FitModel inverts it.
    ''' </summary>
    Sub ComputeLikelihoodDerivatives( _
            ByRef project As Cox.RegressionProject, _
            ByRef rows() As Cox.CoxRegDataType, _
            ByRef model As Cox.CoxModelType, _
            ByRef panel As FENBEFEN.PanelFrm)

        '------------------------------------------------------------------------------
        ' Calculates first and second partial derivatives of the log-likelihood
        '
        ' LogLike       log-likelihood
        ' FP(K)         first partial derivative for variable K
        ' FPP(K,L)      second partial for the variables (Beta) K and L
        '------------------------------------------------------------------------------

        Dim adjustedXX As Double
        Dim eventSumXX(,) As Double             'Note: By definition these arrays are indexed (1,1) not (0,0).
        Dim sumXX(,) As Double
        Dim row As Integer
        Dim firstRow As Integer
        Dim lastRow As Integer
        Dim tie As Double
        Dim fraction As Double
        Dim riskWeight As Double
        Dim weightedX As Double
        Dim product As Double
        Dim isEvent As Integer
        Dim adjustedRisk As Double
        Dim eventRiskSum As Double
        Dim riskSum As Double
        Dim adjustedMean() As Double
        Dim eventSumX() As Double
        Dim meanX As Double
        Dim sumX() As Double
        Dim p As Integer
        Dim q As Integer
        Dim logRiskSum As Double
        Dim tiedCount As Double
        Dim riskRow As Integer
        Dim eventTime As Double
        Dim diff As Double

        ' Initialize sums to zero
        Dim numRows As Integer
        numRows = project.NumRows
        Dim numXs As Integer
        numXs = model.NumActiveXs

        ' FP, FPP and LogLike restart here, so each call reflects only the current Xb and ExpXB
        ' values.
        ReDim model.FP(numXs)
        ReDim model.FPP(numXs, numXs)

        model.LogLike = 0

        lastRow = 0
        If project.TiesMethod = 0 Then     'Breslow's method

            Do
                '          Sum over event time t.  First, accumulate the risk set for theta(t).
                firstRow = lastRow + 1
                With rows(firstRow)

                    If .Row2 > 0 Then
                        lastRow = .Row2
                    Else
                        lastRow = firstRow
                    End If

                    eventTime = .Time

                    riskSum = 0
                    ReDim sumX(numXs)
                    ReDim sumXX(numXs, numXs)

                    ' The risk set matches the residual code: rows from this group onward with a
                    ' known censor value that entered by eventTime. sumX and sumXX gather the
                    ' risk-weighted first moments and cross products of the centered covariates.
                    For riskRow = firstRow To numRows
                        With rows(riskRow)
                            If .Censor <> -1 Then
                                If .Time0 <= eventTime Then
                                    riskWeight = .ExpXB * .Weight

                                    riskSum = riskSum + riskWeight
                                    For p = 1 To numXs
                                        weightedX = .XDiff(model.XDNum(p)) * riskWeight
                                        sumX(p) = sumX(p) + weightedX
                                        For q = 1 To model.NumActiveXs
                                            sumXX(p, q) = sumXX(p, q) + weightedX * .XDiff(model.XDNum(q))
                                        Next
                                    Next
                                End If
                            End If
                        End With
                    Next
                    ' ExpXBR on the group's first row is the risk total that ComputeBaselineHazard
                    ' reads.
                    rows(firstRow).ExpXBR = riskSum
                    If riskSum > 0 Then
                        logRiskSum = Math.Log(riskSum)
                        For row = firstRow To lastRow
                            With rows(row)
                                ' Under Breslow every tied event uses the full risk set. Each
                                ' event adds w*(Xb - log R) to LogLike, w*(x - mean) to FP and
                                ' w*(sumXX/R - mean_p*mean_q) to FPP.
                                If .Censor = 1 Then
                                    model.LogLike = model.LogLike + .Weight * _
                                        (.Xb - logRiskSum)
                                    For p = 1 To numXs
                                        meanX = sumX(p) / riskSum
                                        diff = .XDiff(model.XDNum(p)) - meanX
                                        model.FP(p) = model.FP(p) + .Weight * diff
                                        For q = 1 To numXs
                                            model.FPP(p, q) = model.FPP(p, q) + _
                                                .Weight * (sumXX(p, q) - meanX * sumX(q)) / riskSum
                                        Next
                                    Next
                                End If

                            End With
                        Next
                    End If
                End With
            Loop While lastRow < numRows
        Else    'Efron's method

            Do

                '  Sum over event time t.  First, accumulate the risk set for theta(t)
                firstRow = lastRow + 1

                With rows(firstRow)
                    ' DT on the first row is the weighted number of events at this time, because
                    ' events sort ahead of censored rows in a group.
                    tiedCount = .DT

                    If .Row2 > 0 Then
                        lastRow = .Row2
                    Else
                        lastRow = firstRow
                    End If

                    eventTime = .Time

                    riskSum = 0
                    eventRiskSum = 0

                    ReDim eventSumXX(numXs, numXs)
                    ReDim sumXX(numXs, numXs)
                    ReDim eventSumX(numXs)
                    ReDim sumX(numXs)

                    For riskRow = firstRow To numRows
                        With rows(riskRow)

                            If .Censor <> -1 Then
                                ' An event is a row inside this group with Censor = 1. Its risk
                                ' weight and moments also go into eventRiskSum, eventSumX and
                                ' eventSumXX, so a share of them can be removed from the
                                ' denominators below.
                                If riskRow <= lastRow And .Censor = 1 Then
                                    isEvent = 1
                                Else
                                    isEvent = 0
                                End If

                                If .Time0 <= eventTime Then
                                    riskWeight = .ExpXB * .Weight
                                    riskSum = riskSum + riskWeight

                                    If isEvent = 0 Then       'This is not an event.

                                        For p = 1 To numXs
                                            weightedX = .XDiff(model.XDNum(p)) * riskWeight
                                            sumX(p) = sumX(p) + weightedX

                                            For q = 1 To model.NumActiveXs
                                                sumXX(p, q) = sumXX(p, q) + _
                                                    weightedX * .XDiff(model.XDNum(q))
                                            Next
                                        Next
                                    Else    'This is an event.

                                        eventRiskSum = eventRiskSum + riskWeight
                                        ' The numerator parts of LogLike and FP are added once per
                                        ' event row, each weighted by that row's Weight.
                                        model.LogLike = model.LogLike + .Xb * _
                                            .Weight

                                        For p = 1 To numXs
                                            weightedX = .XDiff(model.XDNum(p)) * riskWeight
                                            sumX(p) = sumX(p) + weightedX
                                            eventSumX(p) = eventSumX(p) + weightedX

                                            model.FP(p) = model.FP(p) + .Weight * _
                                                .XDiff(model.XDNum(p))

                                            For q = 1 To numXs
                                                product = weightedX * .XDiff(model.XDNum(q))
                                                sumXX(p, q) = sumXX(p, q) + product
                                                eventSumXX(p, q) = eventSumXX(p, q) + product
                                            Next
                                        Next
                                    End If

                                End If
                            End If

                        End With
                    Next
                    rows(firstRow).ExpXBR = riskSum                   'For the further calculations
                    If riskSum > 0 Then
                        ReDim adjustedMean(numXs)

                        ' Efron's approximation: the tie-th of DT steps uses the risk set minus
                        ' (tie - 1)/DT of the events' share, without any per-event Weight.
                        ' Example: R 10 and event share 3 with two events give denominators 10 and
                        ' 8.5. The counter is a Double, so DT 2.5 runs tie 1 and 2, and DT 0 runs
                        ' none.
                        For tie = 1 To tiedCount

                            fraction = (tie - 1) / tiedCount
                            adjustedRisk = riskSum - (fraction * eventRiskSum)

                            If adjustedRisk > 0 Then
                                model.LogLike = model.LogLike - Math.Log(Math.Abs(adjustedRisk))

                                For p = 1 To numXs
                                    adjustedMean(p) = (sumX(p) - (fraction * eventSumX(p))) / adjustedRisk
                                    model.FP(p) = model.FP(p) - adjustedMean(p)
                                Next

                                For p = 1 To numXs
                                    For q = 1 To numXs
                                        adjustedXX = sumXX(p, q) - (fraction * eventSumXX(p, q))
                                        model.FPP(p, q) = model.FPP(p, q) + adjustedXX / adjustedRisk - adjustedMean(p) * adjustedMean(q)
                                    Next
                                Next
                            End If
                        Next
                    End If
                End With
            Loop While lastRow < numRows
        End If

        ' This runs only on the first pass with BaselineState 0. The state is raised to 2 so
        ' ComputeBaselineHazard also writes ResidM0, then set to 1 so later passes skip the
        ' baseline.
        If model.Iterations = 1 And project.BaselineState = 0 Then
            project.BaselineState = 2
            ComputeBaselineHazard(project, rows, model, panel)
            project.BaselineState = 1
        End If
        Return
    End Sub

    ''' <summary>
    ''' Fills each row's design vector Xd from the active model terms. It gathers weighted totals,
    ''' minima and maxima for the X columns and for time, entry time and weight, then writes XDiff,
    ''' the centered or raw copy of Xd that the fit uses. It returns at once when the model has no
    ''' terms.
    ''' </summary>
    Sub BuildDesignMatrix( _
            ByRef project As Cox.RegressionProject, _
            ByRef rows() As Cox.CoxRegDataType)

        '   Build the design matrix rows

        Dim activeCol As Integer
        Dim term As Integer
        Dim k As Integer

        '  Calculate the number of columns in the design matrix.
        If project.ModelDef.NumXs = 0 Then Return

        Dim timeCol As Integer
        Dim time0Col As Integer
        Dim weightCol As Integer
        ' Summary slots follow the X columns, with time at NumXs + 1, entry time at + 2 and weight
        ' at + 4; the arrays are sized to the weight slot.
        timeCol = project.ModelDef.NumXs + 1      'time
        time0Col = project.ModelDef.NumXs + 2     'time0
        weightCol = project.ModelDef.NumXs + 4    'weight
        ' Get average, maximum, and minimum values for each X.

        Dim row As Integer
        Dim varIndex As Integer
        Dim contrast As Double
        Dim product As Double
        ReDim project.AvgVal(weightCol)
        ReDim project.MinVal(weightCol)
        ReDim project.MaxVal(weightCol)

        For k = 1 To project.ModelDef.NumXs + 4
            ' Starting the minima and maxima near Double's limits lets the first observed value
            ' replace them.
            project.MinVal(k) = 1.7E+308
            project.MaxVal(k) = -1.7E+308
            project.AvgVal(k) = 0
        Next

        For row = 1 To project.NumRows
            'For each row, get the XD value for each active X.
            With rows(row)
                ' Xd and XDiff are re-created per row. SumWeights is only added to, so its value
                ' on entry is part of the total.
                ReDim .Xd(project.ModelDef.NumXs)
                ReDim .XDiff(project.ModelDef.NumXs)

                'Calculate the sum of all weights
                project.SumWeights = project.SumWeights + .Weight
                ' Active terms fill consecutive columns from 1 and inactive terms take none, so
                ' slots past the last active column stay 0 from the ReDim and still enter the
                ' summaries below.
                activeCol = 0
                'Build the design matrix for variables

                For term = 1 To project.ModelDef.NumXs
                    With project.ModelDef.df(term)
                        If .Active = 1 Then
                            activeCol = activeCol + 1
                            ' A term with no variables yields the constant 1 for every row.
                            If .NumVars = 0 Then
                                rows(row).Xd(activeCol) = 1
                            Else
                                For k = 1 To .NumVars
                                    'Build the interaction terms
                                    varIndex = .VarId(k)
                                    ' A term's value is the product of its variables. A variable
                                    ' with at most one level contributes its raw X, while a
                                    ' categorical one contributes the contrast coefficient for the
                                    ' term's level and the row's category, indexed relative to
                                    ' FirstCategoryVar. Example: a continuous 2.5 times a contrast
                                    ' of -1 gives -2.5.
                                    If project.ModelDef.Vars(varIndex).NumLevels <= 1 Then
                                        If k = 1 Then
                                            product = rows(row).X(varIndex)
                                        Else
                                            product = product * rows(row).X(varIndex)
                                        End If
                                    Else
                                        contrast = project.ModelDef.Vars(varIndex).Contrast(.Lvl(k), rows(row).CI(varIndex - project.FirstCategoryVar))
                                        If k = 1 Then
                                            product = contrast
                                        Else
                                            product = product * contrast
                                        End If
                                    End If
                                Next
                                rows(row).Xd(activeCol) = product
                            End If
                        End If
                    End With
                Next


                With rows(row)
                    For k = 1 To project.ModelDef.NumXs
                        project.AvgVal(k) = project.AvgVal(k) + (.Weight * .Xd(k))

                        If .Xd(k) > project.MaxVal(k) Then project.MaxVal(k) = .Xd(k)
                        If .Xd(k) < project.MinVal(k) Then project.MinVal(k) = .Xd(k)
                    Next

                    '  Time
                    project.AvgVal(timeCol) = project.AvgVal(timeCol) + (.Weight * .Time)
                    If .Time > project.MaxVal(timeCol) Then project.MaxVal(timeCol) = .Time
                    If .Time < project.MinVal(timeCol) Then project.MinVal(timeCol) = .Time

                    '  Time0
                    If project.Time0Var > 0 Then
                        project.AvgVal(time0Col) = project.AvgVal(time0Col) + (.Time0 * .Weight)
                        If .Time0 > project.MaxVal(time0Col) Then project.MaxVal(time0Col) = .Time0
                        If .Time0 < project.MinVal(time0Col) Then project.MinVal(time0Col) = .Time0
                    End If

                    '  Weight
                    If project.WeightVar > 0 Then
                        project.AvgVal(weightCol) = project.AvgVal(weightCol) + .Weight
                        If .Weight > project.MaxVal(weightCol) Then project.MaxVal(weightCol) = .Weight
                        If .Weight < project.MinVal(weightCol) Then project.MinVal(weightCol) = .Weight
                    End If

                End With
            End With
        Next

        '    Weight averages
        For k = 1 To project.ModelDef.NumXs
            ' Only the X columns are divided by TotalWeight to become weighted means; the time,
            ' entry-time and weight slots keep their weighted sums.
            project.AvgVal(k) = project.AvgVal(k) / project.TotalWeight
        Next

        '   Center the X
        Select Case project.Centering
            ' Centering subtracts the same constant from every row's Xb, which cancels in the
            ' partial likelihood. It therefore changes ExpXB and the baseline quantities built
            ' from it but not the fitted betas, and any other Centering value copies Xd unchanged.
            Case 1 '"MEAN type centering (x - AVG(x))"
                'Weighted averages already calculated.
                'Centers the design matrix per X
                For row = 1 To project.NumRows
                    With rows(row)
                        For k = 1 To project.ModelDef.NumXs
                            .XDiff(k) = .Xd(k) - project.AvgVal(k)
                        Next
                    End With
                Next

            Case Else
                For row = 1 To project.NumRows
                    With rows(row)
                        For k = 1 To project.ModelDef.NumXs
                            .XDiff(k) = .Xd(k)
                        Next
                    End With
                Next

        End Select

    End Sub

    ''' <summary>
    ''' Sorts rows by time, groups tied times and puts events ahead of censored rows within a group,
    ''' with rows whose Censor is -1 at the end. It stamps each row with its group's first and last
    ''' positions (Row1, Row2) and each event row with the group's summed event weight DT. numEvents
    ''' returns the number of rows with a known censor value, censored ones included.
    ''' </summary>
    Sub SortAndGroupTiedTimes( _
            ByRef numRows As Integer, _
            ByRef numEvents As Integer, _
            ByRef rows() As Cox.CoxRegDataType)

        '   Sort a data set into groups of tied times

        '  Note: The rows with the lowest time are placed first, followed by those
        '  with the highest time.  Within equal times, the rows are ordered by their
        '  censor value.  Rows with a missing censor value are placed last.

        Dim negCensor() As Integer
        Dim groupKeys() As Integer
        Dim groupWeight As Double
        Dim groupRanks() As Integer
        Dim k As Integer
        Dim reordered() As Integer
        Dim row As Integer
        Dim pos As Integer
        Dim p As Integer
        Dim groupEnd As Integer
        Dim index As Integer
        Dim groupStart As Integer
        Dim groupTime As Double
        Dim slot As Integer
        Dim sortOrder() As Integer
        Dim sorted() As Cox.CoxRegDataType
        Dim sortStart As Integer
        Dim times() As Double

        ReDim negCensor(numRows)
        ReDim times(numRows)
        ReDim groupKeys(numRows)
        ReDim sorted(numRows)

        numEvents = 0
        ' Rows with a known censor value are copied to the front of sorted in input order, and
        ' rows with a missing value to the back, filling from numRows downward.
        slot = numRows + 1

        '  Get events and censored
        For row = 1 To numRows
            With rows(row)
                If .Censor <> -1 Then
                    numEvents = numEvents + 1
                    sorted(numEvents) = CType(rows(row).Clone(), Cox.CoxRegDataType)
                    times(numEvents) = .Time
                    negCensor(numEvents) = -.Censor
                Else
                    slot = slot - 1
                    sorted(slot) = CType(rows(row).Clone(), Cox.CoxRegDataType)
                End If
            End With
        Next

        ' Note: If there are no events, then quit now.

        If numEvents = 0 Then Return

        '  Rank the times.
        ReDim sortOrder(numEvents)
        ' The loop below reads sortOrder as indices into sorted in time order and groups
        ' consecutive equal times; when numEvents is 0 the method has already returned with rows
        ' untouched.
        ArraySorter.RankIndices(numEvents, times, sortOrder)

        '  Now, for each time, find the rows that share this value.
        For pos = 1 To numEvents
            index = sortOrder(pos)

            With sorted(index)
                ' groupKeys holds the current group's negated censor values in visiting order, so
                ' ordering them low to high puts events (key -1) before censored rows (key 0).
                ' groupWeight sums the weights of the group's Censor = 1 rows.
                If pos = 1 Then
                    groupTime = .Time
                    If .Censor = 1 Then
                        groupWeight = .Weight
                    Else
                        groupWeight = 0
                    End If
                    groupStart = 1
                    groupEnd = 1
                    groupKeys(1) = negCensor(index)

                ElseIf .Time = groupTime Then

                    If .Censor = 1 Then
                        groupWeight = groupWeight + .Weight
                    End If
                    groupEnd = pos

                    groupKeys(groupEnd - groupStart + 1) = negCensor(index)
                Else
                    '  End of a range of tied times.
                    '  In the simplest case where every value occurs
                    '  only once, groupStart = groupEnd.
                    slot = groupEnd - groupStart + 1
                    sortStart = 0
                    ' A new time closes the previous group. Its sortOrder entries are reordered by
                    ' key rank, and each member gets Row1, Row2 and a DT that is the group's event
                    ' weight on event rows and 0 otherwise.
                    ArraySorter.SortIndices(sortStart, slot, groupKeys, groupRanks)

                    '  Reorder the rows of this range.
                    ReDim reordered(slot)

                    For k = 1 To slot
                        ' groupRanks(k) is used as the 1-based position within the group of the
                        ' k-th row in key order.
                        reordered(k) = sortOrder(groupStart + groupRanks(k) - 1)
                    Next

                    For p = groupStart To groupEnd
                        sortOrder(p) = reordered(p - groupStart + 1)
                        With sorted(sortOrder(p))
                            If .Censor = 1 Then
                                .DT = groupWeight
                            Else
                                .DT = 0
                            End If
                            .Row1 = groupStart
                            .Row2 = groupEnd
                        End With
                    Next

                    '  Start a new range.
                    If .Censor = 1 Then
                        groupWeight = .Weight
                    Else
                        groupWeight = 0
                    End If

                    groupStart = pos
                    groupEnd = pos
                    groupTime = .Time
                    groupKeys(1) = negCensor(index)
                End If

                ' Is this observation the last one?

                If pos = numEvents Then

                    '  Yes.  Find the ranks for the time range.
                    slot = groupEnd - groupStart + 1
                    ' The final position closes the last group the same way, including a one-row
                    ' group that was started at this same position.
                    sortStart = 0
                    ArraySorter.SortIndices(sortStart, slot, groupKeys, groupRanks)

                    '  Reorder the rows of this range.
                    ReDim reordered(slot)

                    For k = 1 To slot
                        reordered(k) = sortOrder(groupStart + groupRanks(k) - 1)
                    Next

                    For p = groupStart To groupEnd
                        sortOrder(p) = reordered(p - groupStart + 1)

                        With sorted(sortOrder(p))
                            If .Censor = 1 Then
                                .DT = groupWeight
                            Else
                                .DT = 0
                            End If

                            .Row1 = groupStart
                            .Row2 = groupEnd
                        End With
                    Next
                End If
            End With
        Next pos

        ' Copy the sorted rows back into the data set.

        For row = 1 To numEvents
            ' Row i of the data set becomes sorted(sortOrder(i)), so Row1 and Row2, which were set
            ' as positions in sortOrder, index the rearranged rows directly.
            rows(row) = CType(sorted(sortOrder(row)).Clone(), Cox.CoxRegDataType)
            rows(row).Order = sorted(row).Row          'Keep track of old order
        Next

        For row = 1 To numEvents
            rows(sortOrder(row)).Order = row  'New order for events.
        Next

        k = 0

        ' Missing-censor rows were stored from the end backwards, so reading sorted from numRows
        ' downward restores their original relative order after the events.
        For row = numEvents + 1 To numRows
            k = k + 1
            rows(row) = CType(sorted(numRows + 1 - k).Clone(), Cox.CoxRegDataType)
            rows(row).Order = row  'New order for missing.
        Next

        Return
    End Sub

    ''' <summary>
    ''' Sets zValue to the normal quantile for alpha, one-sided when sides is 0 and otherwise
    ''' two-sided by splitting alpha between both tails. For a standard normal quantile, alpha 0.05
    ''' gives about 1.645 one-sided and 1.960 two-sided.
    ''' </summary>
    Sub ComputeTailProbability( _
            ByRef alpha As Double, _
            ByRef sides As Integer, _
            ByRef zValue As Double)

        '   Calculate Z value for a given alpha

        If sides = 0 Then
            zValue = NormalDistribution.ComputeNormalQuantile(1.0 - alpha)
        Else
            zValue = NormalDistribution.ComputeNormalQuantile(1.0 - (alpha / 2))
        End If
        Return
    End Sub
End Module
End Namespace
