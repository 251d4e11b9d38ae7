' Fits the parameters in FitSettings.FPT.Beta by a damped Gauss-Newton iteration that keeps each
' parameter inside its lower and upper bounds. ProcessObservation fills per-row values, and
' forward differences turn them into a gradient and a packed lower triangle of J'J. FactorHessian
' and SolveHessian then produce a search direction, and the step along it is clipped at the
' nearest bound. ComputeFitStatistics scores the trial point. A lower sum of squares is accepted
' and relinearised from ML110, while any other outcome increases damping from ML330 without
' recomputing derivatives; all of this state lives in FitSettings.FPT and class fields shared with
' those routines.
Namespace Reporting
Partial Class CurveFitter

    ''' <summary>
    ''' Leaves by four exits: too few usable observations, no parameter moving appreciably, the
    ''' iteration cap being passed, or ComputeFitStatistics failing; the first and last set
    ''' ErrorMessage.
    ''' </summary>
    Private Sub RunNonlinearFit()

        FdStep = 10

        ' NM is the length of a packed lower triangle of a NumParms square matrix, e.g. 3
        ' parameters give 3*4/2 = 6 entries.
        FitSettings.FPT.NM = CInt(FitSettings.FPT.NumParms * (FitSettings.FPT.NumParms + 1) / 2)

        '   Redim the arrays used in this computation
        '       HMAT
        ReDim GradientVector(FitSettings.FPT.NM)
        '       HINV
        ReDim GradientPrev(FitSettings.FPT.NM)
        '       S
        ReDim DirectionVector(FitSettings.FPT.NumParms)
        '       G
        ReDim FitSettings.FPT.Gradient(FitSettings.FPT.NumParms)
        '       DG
        ReDim ScaledVector(FitSettings.FPT.NumParms)

        ' Gives SSError at the starting Beta, which ML110 copies into SumSquares as the value the
        ' first trial step has to beat.
        ComputeFitStatistics()

        ' The fit needs at least as many usable observations as parameters; otherwise it stops
        ' with message 588 and Beta unchanged.
        If (FitSettings.FPT.NumNmObs < FitSettings.FPT.NumParms) Then
            ErrorMessage = ReportSettings.MessageTexts(588)
            Exit Sub
        End If

' Reached at the start and after every accepted step; LambdaDamp is rescaled by LambdaUp /
' LambdaDown on each pass.
ML110:

        '   Compute new value for Dampening parameter
        LambdaDamp = LambdaUp * LambdaDamp / LambdaDown


        ProgressReporter.DoEvents()

        ' SumSquares holds the sum of squares of the last accepted point, the baseline for the
        ' acceptance test further down.
        FitSettings.FPT.SumSquares = FitSettings.FPT.SSError

        If (RestartFlag = 1) Then
            Dim X(4) As Double
            For ParamLoop = 1 To FitSettings.FPT.NumParms
                If (ParamLoop <= 4) Then
                    X(ParamLoop) = FitSettings.FPT.Beta(ParamLoop)
                End If
            Next

        End If

        ' ReDim without Preserve zeroes both accumulators, so each linearisation sums its gradient
        ' and J'J from scratch.
        ReDim FitSettings.FPT.Gradient(FitSettings.FPT.NumParms)
        ReDim GradientVector(FitSettings.FPT.NM)

        NonFixedCount = 0
        ' One pass at the current Beta so ObservedValues and WeightVector hold unperturbed values
        ' before the derivative loop reads them.
        For ObsIndex = 1 To FitSettings.FPT.NumObs

            'Update the status bar every 100 rows
            If (ObsIndex Mod 100) = 0 Then
                ProgressReporter.DoEvents()
            End If

            ' fill data arrays
            ProcessObservation()

        Next


        '       Derivative Step Size
        FitSettings.FPT.DerivStep = FdStep * Math.Sqrt(Epsilon)

' Each parameter's step is DerivStep * (|beta| + DerivStep), relative to the parameter's size when
' it is large and about DerivStep squared when beta is near zero.
ML170:
        'Find the derivatives.
        For ObsIndex = 1 To FitSettings.FPT.NumObs 'each row

            'Update the status bar every 50 rows
            If (ObsIndex Mod 50) = 0 Then
                ProgressReporter.DoEvents()
            End If

            ' Saved here because the ProcessObservation calls below run with one parameter
            ' perturbed; these values are written back once the columns are done.
            ObsValue = ObservedValues(ObsIndex)
            ObsWeight = WeightVector(ObsIndex)

            'Forward difference algorithm
            For BoundLoop = 1 To FitSettings.FPT.NumParms   ' each column
                'If the parameter is a fixed parm, skip it.
                If (FitSettings.FPT.FixedBound(BoundLoop) <> 0) Then

                    ' Parameters with FixedBound 0 are held constant and get no derivative here;
                    ' every other code is perturbed, including the negative at-bound codes.
                    SavedParam = FitSettings.FPT.Beta(BoundLoop)
                    StepSize = FitSettings.FPT.DerivStep * (Math.Abs(SavedParam) + FitSettings.FPT.DerivStep)

                    'Reestimate that parameter
                    FitSettings.FPT.Beta(BoundLoop) = FitSettings.FPT.Beta(BoundLoop) + StepSize

                    ProcessObservation()

                    ' -1.7E+308 is the marker this code uses for a row that cannot be evaluated,
                    ' so a derivative is formed only when both values carry real data.
                    If (ObservedValues(ObsIndex) <> -1.7E+308 And _
                    ObsValue <> -1.7E+308) Then
                        ScaledVector(BoundLoop) = (ObsValue - PrevObserved) _
                                 / StepSize
                    End If

                    'Reset the parameter
                    FitSettings.FPT.Beta(BoundLoop) = SavedParam
                End If
            Next BoundLoop

            'Remember this residual and weight
            PrevObserved = ObsValue
            ' Restores the unperturbed row values that the perturbed evaluations may have
            ' replaced.
            ObservedValues(ObsIndex) = ObsValue
            WeightVector(ObsIndex) = ObsWeight

            '   If a behaved row ...
            If (ObservedValues(ObsIndex) <> -1.7E+308) Then
                '       Update the gradient sum and the hessian matrix
                For ParamLoop = 1 To FitSettings.FPT.NumParms   ' each column
                    FitSettings.FPT.Gradient(ParamLoop) = FitSettings.FPT.Gradient(ParamLoop) - ScaledVector(ParamLoop) * PrevObserved
                    ' Row i of the packed triangle starts after i(i-1)/2 entries, so element (i,
                    ' j) with j <= i sits at i(i-1)/2 + j, e.g. (3, 2) goes to 3 + 2 = 5.
                    TriangleIndex = CInt((ParamLoop * (ParamLoop - 1)) / 2)
                    For ObsLoop = 1 To ParamLoop
                        GradientVector(TriangleIndex + ObsLoop) = GradientVector(TriangleIndex + ObsLoop) + ScaledVector(ParamLoop) * ScaledVector(ObsLoop)
                    Next ObsLoop
                Next ParamLoop
            End If
        Next ObsIndex 'each row

        IterationCounter = IterationCounter + 1
        NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, ReportSettings.MessageTexts(589) + StringTable.GetString(50054) & CStr(IterationCounter))

ML260:
        'Save G and Hmat
        ProgressReporter.DoEvents()


        ' GradientPrev keeps the undamped matrix so every retry at ML330 can build a fresh damped
        ' copy, and ParamStart keeps the point each trial step starts from.
        For ParamLoop = 1 To FitSettings.FPT.NM
            GradientPrev(ParamLoop) = GradientVector(ParamLoop)
        Next ParamLoop
        For ParamLoop = 1 To FitSettings.FPT.NumParms
            ParamStart(ParamLoop) = FitSettings.FPT.Beta(ParamLoop)
        Next ParamLoop

        'Check the fixed bounds on beta
        For ParamLoop = 1 To FitSettings.FPT.NumParms
            ' Negative codes mark parameters parked at a bound (-2 lower, -1 upper, set after an
            ' accepted step). The factor (code + 1.5) is -0.5 or +0.5, so a lower-bound parameter
            ' is freed when its gradient is negative and an upper-bound one when it is positive,
            ' that is when -G points back inside; otherwise its gradient is zeroed.
            If (FitSettings.FPT.FixedBound(ParamLoop) < 0) Then
                If ((FitSettings.FPT.FixedBound(ParamLoop) + 1.5) * FitSettings.FPT.Gradient(ParamLoop) > 0) Then
                    FitSettings.FPT.FixedBound(ParamLoop) = 1
                Else
                    FitSettings.FPT.Gradient(ParamLoop) = 0
                End If
            End If

        Next ParamLoop

' Retry point: rebuilds the damped system from the saved matrix with the current LambdaDamp.
ML330:

        ProgressReporter.DoEvents()

        'Invert HMat, get inverse and dampened Hmat
        For ParamLoop = 1 To FitSettings.FPT.NumParms
            ' The diagonal of row i is at i(i+1)/2, e.g. row 3 gives 6; it is scaled by (1 +
            ' LambdaDamp) plus WeightSum * LambdaDamp, while the off-diagonals just before it are
            ' copied undamped.
            TriangleIndex = CInt((ParamLoop * (ParamLoop + 1)) / 2)
            GradientVector(TriangleIndex) = GradientPrev(TriangleIndex) * (1 + LambdaDamp) _
              + WeightSum * LambdaDamp
            ' The right-hand side -G is overwritten with the search direction by SolveHessian.
            DirectionVector(ParamLoop) = -FitSettings.FPT.Gradient(ParamLoop)
            If (ParamLoop > 1) Then
                PrevParamIndex = ParamLoop - 1
                For LoopIndex = 1 To PrevParamIndex
                    GradientVector(TriangleIndex - LoopIndex) = GradientPrev(TriangleIndex - LoopIndex)
                Next LoopIndex
            End If
        Next ParamLoop

        ' FactorHessian reports failure through CantCompute; a nonzero value skips the step and
        ' falls through to the extra-damping path.
        FitSettings.FPT.CantCompute = 0

        'Solve the equations HMAT * p = -G i.e. the search direction
        Call CurveFitRoutines.FactorHessian(FitSettings.FPT.NumParms, _
         FitSettings.FPT.CantCompute, _
         NormLambda, _
         FitSettings.FPT.FixedBound, _
         GradientVector)

        'If this HMAT is factorable, then solve for S

        If FitSettings.FPT.CantCompute = 0 Then
            Call CurveFitRoutines.SolveHessian(FitSettings.FPT.NumParms, _
             FitSettings.FPT.NM, _
             NormLambda, _
             FitSettings.FPT.FixedBound, _
             GradientVector, _
             DirectionVector)

            'Check to see that the search direction and the gradient Angle is less
            'than 90 The angle is checked using the dot product. If it's greater
            'than 90 the dot product will be negative
            DirectionalDerivative = 0.0#

            '  Note that the we deleted the fixed parms here
            For ParamLoop = 1 To FitSettings.FPT.NumParms
                ' Only parameters with FixedBound 1 move, so fixed and at-bound ones get zero
                ' direction before the dot product. A positive G·S means S is not a descent
                ' direction and is handled like a failed step.
                If (FitSettings.FPT.FixedBound(ParamLoop) <> 1) Then
                    DirectionVector(ParamLoop) = 0.0#
                End If
                DirectionalDerivative = DirectionalDerivative + FitSettings.FPT.Gradient(ParamLoop) * DirectionVector(ParamLoop)
            Next

            If (DirectionalDerivative <= 0) Then

                'Compute the largest step along the search direction that
                'keeps each parameter within its bounds
                InitialStep = 1.0#
                ' Starts from a full step of 1 and shrinks it to the smallest distance to a bound
                ' among the moving parameters.
                StepCandidate = InitialStep

                For ParamLoop = 1 To FitSettings.FPT.NumParms
                    If (DirectionVector(ParamLoop) < 0) Then
                        ' The ratio distance / |S| is taken as exp of a log difference so a huge
                        ' ratio is capped at 1.7E+308 instead of overflowing; zero distance gives
                        ' a zero step. Example: start 2, lower bound 0, S = -4 gives exp(ln 2 - ln
                        ' 4) = 0.5, and the sign factor (-1)(-1) keeps it positive, so a step of
                        ' 0.5 lands exactly on the bound.
                        ParamDiff = Math.Abs(BoundLower(ParamLoop) - ParamStart(ParamLoop))
                        AbsDiff = Math.Abs(DirectionVector(ParamLoop))
                        If (ParamDiff = 0.0#) Then
                            WeightTemp = 0.0#
                        Else
                            LogNumA = Math.Log(ParamDiff)
                            If (AbsDiff = 0.0#) Then
                                LogDiffA = -1.7E+308
                            Else
                                LogDiffA = Math.Log(AbsDiff)
                            End If
                            If (LogNumA - LogDiffA < 400.0#) Then
                                WeightTemp = Math.Exp(LogNumA - LogDiffA)
                            Else
                                WeightTemp = 1.7E+308
                            End If
                        End If
                        WeightTemp = WeightTemp * Math.Sign(DirectionVector(ParamLoop)) * Math.Sign(BoundLower(ParamLoop) - ParamStart(ParamLoop))

                    ElseIf (DirectionVector(ParamLoop) > 0) Then
                        ' Same computation toward the upper bound for parameters whose direction
                        ' is positive.
                        ParamDiff = Math.Abs(UpperBound(ParamLoop) - ParamStart(ParamLoop))
                        AbsDiff = Math.Abs(DirectionVector(ParamLoop))
                        If (ParamDiff = 0.0#) Then
                            WeightTemp = 0.0#
                        Else
                            LogNumA = Math.Log(ParamDiff)
                            If (AbsDiff = 0.0#) Then
                                LogDiffA = -1.7E+308
                            Else
                                LogDiffA = Math.Log(AbsDiff)
                            End If
                            If (LogNumA - LogDiffA < 400.0#) Then
                                WeightTemp = Math.Exp(LogNumA - LogDiffA)
                            Else
                                WeightTemp = 1.7E+308
                            End If
                        End If
                        WeightTemp = WeightTemp * Math.Sign(DirectionVector(ParamLoop)) * Math.Sign(UpperBound(ParamLoop) - ParamStart(ParamLoop))
                    End If

                    If (DirectionVector(ParamLoop) <> 0 AndAlso StepCandidate >= WeightTemp) Then
                        StepCandidate = WeightTemp
                    End If

                Next

                'Update the parameter estimates. Dampen the parameters if necessary.
                ParamsAtBound = 0

                For ParamLoop = 1 To FitSettings.FPT.NumParms
                    'If the parameter is a fixed parm, skip it.
                    If (FitSettings.FPT.FixedBound(ParamLoop) <> 0) Then
                        FitSettings.FPT.Beta(ParamLoop) = ParamStart(ParamLoop) + StepCandidate * DirectionVector(ParamLoop)

                        ' Adding FdStep (10) and comparing in single precision treats a move too
                        ' small to change that sum as no move; the parameter is put back at its
                        ' start and counted.
                        If (CSng(FitSettings.FPT.Beta(ParamLoop) + FdStep) = CSng(ParamStart(ParamLoop) + FdStep)) Then
                            FitSettings.FPT.Beta(ParamLoop) = ParamStart(ParamLoop)
                            ParamsAtBound = ParamsAtBound + 1
                        End If
                    End If
                Next ParamLoop

                ' When this count equals NumParms - NumParmsNotMasked the fit stops as converged,
                ' taking back the increment made for this iteration.
                If (ParamsAtBound = FitSettings.FPT.NumParms - FitSettings.FPT.NumParmsNotMasked) Then
                    IterationCounter = IterationCounter - 1

                    Exit Sub
                End If

                ' Iteration cap; IterationCounter is stepped back the same way before leaving.
                If (IterationCounter > MaxIterations) Then
                    IterationCounter = IterationCounter - 1

                    Exit Sub
                End If

                'cant compute is set in RESDR
                Call ComputeFitStatistics()
                ' ComputeFitStatistics has just evaluated SSError at the trial Beta and signals an
                ' evaluation failure through CantCompute.
                If (FitSettings.FPT.CantCompute <> 0) Then
                    ErrorMessage = ReportSettings.MessageTexts(590)
                    Exit Sub

                End If

                ' A step is accepted only on a strictly lower sum of squares; an equal or higher
                ' value falls through to more damping.
                If (FitSettings.FPT.SSError < FitSettings.FPT.SumSquares) Then
                    '           CNDS from CONVNG
                    For ParamLoop = 1 To FitSettings.FPT.NumParms
                        If (FitSettings.FPT.FixedBound(ParamLoop) > 0) Then
                            'UB
                            If (FitSettings.FPT.Beta(ParamLoop) - BoundLower(ParamLoop) <= Epsilon _
                            * (Math.Abs(BoundLower(ParamLoop)) + Epsilon)) Then
                                ' A free parameter within a relative Epsilon of its lower bound is
                                ' marked -2, and one near its upper bound -1, ready for the
                                ' release test after ML260.
                                FitSettings.FPT.FixedBound(ParamLoop) = -2
                            End If

                            'UU
                            If (UpperBound(ParamLoop) - FitSettings.FPT.Beta(ParamLoop) <= Epsilon _
                            * (Math.Abs(UpperBound(ParamLoop)) + Epsilon)) Then
                                FitSettings.FPT.FixedBound(ParamLoop) = -1
                            End If
                        End If
                    Next ParamLoop

                    GoTo ML110
                    '******************************************************************
                End If

            End If
        End If

        ' Rejection path: LambdaDamp is scaled by LambdaDown with Epsilon as a positive floor,
        ' then ML330 re-solves from the same ParamStart and saved matrix.
        LambdaDamp = LambdaDamp * LambdaDown
        If (LambdaDamp <= 0) Then
            LambdaDamp = Epsilon
        End If
        GoTo ML330

    End Sub

    ''' <summary>
    ''' A row whose Y value is the -1.7E+308 marker passes that marker into AmpBuffer instead of
    ''' getting a prediction from ComputeLinearPrediction.
    ''' </summary>
    Private Sub CheckObservation()
        If (YValues(ObsIndex) = -1.7E+308) Then
            AmpBuffer = -1.7E+308
        Else
            ComputeLinearPrediction()
        End If
    End Sub

End Class
End Namespace
