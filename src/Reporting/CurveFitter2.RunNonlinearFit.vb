' Fits model parameters by damped Gauss-Newton (Levenberg-Marquardt style) iteration with bounded
' parameters. Numerical derivatives build a packed normal-equations matrix and a gradient. Each
' pass damps the diagonal, solves by Cholesky, and caps the step so no parameter passes its bound.
' A step that lowers the error sum of squares reduces the damping and rebuilds the derivatives at
' the new point. A failed solve or a worse fit increases the damping and solves again from the
' same start point. FixedBound codes per parameter steer the whole loop: 0 never moves, 1 is free,
' and -1 and -2 are held at a bound.
Option Strict Off
Option Explicit On

Namespace Reporting

    Partial Friend NotInheritable Class CurveFitter2

        Private Sub RunNonlinearFit()
            Precision = 10 'Step size to use in numerical derivatives
            ' NM is the length of a packed triangle holding NumParms*(NumParms+1)/2 entries, so 3
            ' parameters need 6 slots for Hessian and Delta.
            FitType.FPT.NM = FitType.FPT.NumParms * (FitType.FPT.NumParms + 1) \ 2
            ReDim Hessian(FitType.FPT.NM)
            ReDim Delta(FitType.FPT.NM)
            ReDim Direction(FitType.FPT.NumParms)
            ReDim FitType.FPT.Gradient(FitType.FPT.NumParms)
            ReDim JacobianRow(FitType.FPT.NumParms)

            ' Sets SSError and NumNmObs for the starting parameters before the data check, and
            ' before SumSquares copies SSError as the baseline.
            EvaluateFit()

            If FitType.FPT.NumNmObs < FitType.FPT.NumParms Then

                'Not enough data
                ErrorMessage = ReportSettings.MessageTexts(588)

            Else

                'We have enough data to estimate parameters
Step110:
                ' Reached first on entry and again after every accepted step, so the damping
                ' shrinks by DampingDecrease/DampingIncrease each time the fit improves.
                DampingFactor = DampingDecrease * DampingFactor / DampingIncrease

                ProgressReporter.DoEvents()

                ' SumSquares keeps the error of the accepted point so a trial step can later be
                ' compared against it.
                FitType.FPT.SumSquares = FitType.FPT.SSError

                WriteSummary()

                ProgressReporter.DoEvents()

                ' Both accumulators are cleared because the loops below add into them, and each
                ' rebuild starts from the newly accepted parameters.
                ReDim FitType.FPT.Gradient(FitType.FPT.NumParms)
                ReDim Hessian(FitType.FPT.NM)
                ColIndex = 0
                For ObsRow = 1 To FitType.FPT.NumObs
                    UpdateResidual()
                Next ObsRow

                ProgressReporter.DoEvents()

                'Step size for numerical derivatives
                FitType.FPT.DerivStep = Precision * System.Math.Sqrt(ConvergenceTol)
                'Create Upper diagonal of hessian
                For ObsRow = 1 To FitType.FPT.NumObs
                    If (ObsRow Mod 50) = 0 Then
                        ProgressReporter.DoEvents()
                    End If
                    ObservedY = PrevY(ObsRow)
                    ObservedX = PrevX(ObsRow)
                    For InnerParamIndex = 1 To FitType.FPT.NumParms
                        If FitType.FPT.FixedBound(InnerParamIndex) <> 0 Then
                            SavedParam = FitType.FPT.Beta(InnerParamIndex)
                            ' The step grows with the parameter size. If ConvergenceTol were 1E-8,
                            ' DerivStep is 10*1E-4 = 0.001, and a Beta of 2 is shifted by
                            ' 0.001*(2+0.001) = 0.002001.
                            StepSize = FitType.FPT.DerivStep * (System.Math.Abs(SavedParam) + FitType.FPT.DerivStep)
                            FitType.FPT.Beta(InnerParamIndex) = FitType.FPT.Beta(InnerParamIndex) + StepSize

                            UpdateResidual()
                            ' The forward difference uses LastY as left by UpdateResidual under
                            ' the shifted parameter. Rows where either value equals -1.7E+308
                            ' leave that JacobianRow entry unchanged.
                            If (PrevY(ObsRow) <> -1.7E+308) And (ObservedY <> -1.7E+308) Then
                                JacobianRow(InnerParamIndex) = (ObservedY - LastY) / StepSize
                            End If
                            FitType.FPT.Beta(InnerParamIndex) = SavedParam
                        End If
                    Next InnerParamIndex

                    ' Restores the unperturbed values, because the UpdateResidual calls in the
                    ' parameter loop run with shifted parameters.
                    LastY = ObservedY
                    PrevY(ObsRow) = ObservedY
                    PrevX(ObsRow) = ObservedX

                    If PrevY(ObsRow) <> -1.7E+308 Then

                        'Create Gradient, and accumulate the cross products in Hessian
                        For ParamIndex = 1 To FitType.FPT.NumParms
                            ' Gradient(p) is minus the sum over usable rows of derivative times
                            ' LastY. Direction later takes its negation.
                            FitType.FPT.Gradient(ParamIndex) = FitType.FPT.Gradient(ParamIndex) - JacobianRow(ParamIndex) * LastY
                            ' Row p of the lower triangle starts after p*(p-1)/2 entries. For p=3
                            ' it fills slots 4, 5 and 6, and slot 6 is the diagonal.
                            TriangleIndex = ParamIndex * (ParamIndex - 1) \ 2
                            For ObsIndex = 1 To ParamIndex
                                Hessian(TriangleIndex + ObsIndex) = Hessian(TriangleIndex + ObsIndex) + JacobianRow(ParamIndex) * JacobianRow(ObsIndex)
                            Next ObsIndex
                        Next ParamIndex

                    End If

                Next ObsRow

                'Main loop
Step260:
                'Increment counter
                IterationNumber = IterationNumber + 1

                NoteWriter.AppendText(Panel.RichTextBox_Notes, ReportSettings.MessageTexts(589) & StringTable.GetString(50054) & CStr(IterationNumber))

                ProgressReporter.DoEvents()

                'Replace Hessian with Hessian + Damping*Diag(Hessian) + Epsilon*Damping*Identity matrix

                For ParamIndex = 1 To FitType.FPT.NM
                    ' Delta holds the undamped matrix, so each new damping value is applied to the
                    ' original entries and never compounds on an earlier damped copy.
                    Delta(ParamIndex) = Hessian(ParamIndex)
                Next ParamIndex
                For ParamIndex = 1 To FitType.FPT.NumParms
                    ' StartBeta is the point every trial step is measured from. Retries after a
                    ' failure restart from here.
                    StartBeta(ParamIndex) = FitType.FPT.Beta(ParamIndex)
                Next ParamIndex

                'Ridge Start Here

Step280:
                For ParamIndex = 1 To FitType.FPT.NumParms
                    ' A held parameter is freed only when the descent direction -Gradient points
                    ' away from its bound. For -1, (−1+1.5)*g > 0 needs g > 0. For -2, (−2+1.5)*g
                    ' > 0 needs g < 0. Otherwise its gradient is zeroed so it adds nothing to the
                    ' step.
                    If FitType.FPT.FixedBound(ParamIndex) < 0 Then
                        'Now see if pointing in right dir
                        If ((FitType.FPT.FixedBound(ParamIndex) + 1.5) * FitType.FPT.Gradient(ParamIndex)) > 0 Then
                            FitType.FPT.FixedBound(ParamIndex) = 1
                            If VerboseLevel = 1 Then
                                ReportPrinter.WriteCells(StringTable.GetString(924812) & RowLabels(ParamIndex), 0, Report)
                            End If
                        Else
                            FitType.FPT.Gradient(ParamIndex) = 0
                        End If
                    End If
                Next ParamIndex


Step300:
                ProgressReporter.DoEvents()

                For ParamIndex = 1 To FitType.FPT.NumParms
                    ' p*(p+1)/2 is the diagonal slot of row p in the packed triangle, for example
                    ' 1, 3 and 6 for p = 1, 2 and 3.
                    TriangleIndex = ParamIndex * (ParamIndex + 1) \ 2
                    ' Scales the diagonal by 1+DampingFactor and adds Epsilon*DampingFactor. This
                    ' keeps the diagonal positive when an entry of Delta is zero, and larger
                    ' damping shortens the step toward steepest descent.
                    Hessian(TriangleIndex) = Delta(TriangleIndex) * (1 + DampingFactor) + Epsilon * DampingFactor
                    Direction(ParamIndex) = -FitType.FPT.Gradient(ParamIndex)
                    If ParamIndex > 1 Then
                        PrevParam = ParamIndex - 1
                        For StepIndex = 1 To PrevParam
                            ' Off-diagonal entries of row p sit just before its diagonal. For p=3
                            ' that is slots 5 and 4, copied back from Delta after an earlier
                            ' decomposition overwrote Hessian.
                            Hessian(TriangleIndex - StepIndex) = Delta(TriangleIndex - StepIndex)
                        Next StepIndex
                    End If
                Next ParamIndex


Step350:
                ' Cleared before each attempt because the decomposition only reports failure
                ' through this flag.
                FitType.FPT.CantCompute = 0
SolveSec:
                'Solve hessian times deltabeta  = gradient
                CurveFitRoutines.CholeskyDecompose(FitType.FPT.NumParms, FitType.FPT.CantCompute, StepNorm, FitType.FPT.FixedBound, Hessian)

                'if unable to solve, print warning and
                'try increasing ridge adjust factor
                If FitType.FPT.CantCompute Then
                    ' After this warning control falls through to Step560, which raises the
                    ' damping and rebuilds the matrix from Delta.
                    If VerboseLevel = 1 Then
                        ReportPrinter.WriteCells(Messages(48), 0, Report) 'Ridge Adjust error
                    End If
                Else

                    ' The code after this uses Direction as the solved step for the free
                    ' parameters.
                    CurveFitRoutines.CholeskySolve(FitType.FPT.NumParms, FitType.FPT.NM, StepNorm, FitType.FPT.FixedBound, Hessian, Direction)

                    'Line search to try to improve SSE
                    'Use source code from H-D, appendix E
Line390:
                    DirectionalDerivative = 0
                    For ParamIndex = 1 To FitType.FPT.NumParms
                        ' Only parameters coded 1 move. Zeroing the others also removes them from
                        ' the directional derivative.
                        If FitType.FPT.FixedBound(ParamIndex) <> 1 Then
                            Direction(ParamIndex) = 0
                        End If
                        DirectionalDerivative = DirectionalDerivative + FitType.FPT.Gradient(ParamIndex) * Direction(ParamIndex)
                    Next ParamIndex

                    ' A positive product means the solved step is not a descent direction, so it
                    ' is discarded in favour of more damping.
                    If DirectionalDerivative <= 0 Then
                        'Steepest descent
                        InitialStep = 1.0#
                        StepLength = InitialStep

                        For ParamIndex = 1 To FitType.FPT.NumParms
                            If Direction(ParamIndex) < 0 Then
                                ' The step is cut to the largest fraction that reaches the bound.
                                ' With StartBeta 2, PreviousBeta 0 and Direction -4: Difference 2,
                                ' AbsDelta 4, exp(log 2 − log 4) = 0.5, and 2 + 0.5*(−4) lands
                                ' exactly on 0.
                                Difference = System.Math.Abs(PreviousBeta(ParamIndex) - StartBeta(ParamIndex))
                                AbsDelta = System.Math.Abs(Direction(ParamIndex))
                                If Difference = 0 Then
                                    RatioA = 0
                                Else
                                    LogNumerator = System.Math.Log(Difference)
                                    If AbsDelta = 0 Then
                                        LogRatio = -1.7E+308
                                    Else
                                        LogRatio = System.Math.Log(AbsDelta)
                                    End If
                                    ' Working in logarithms avoids overflow in
                                    ' Difference/AbsDelta. Any ratio above e^400 is replaced by
                                    ' 1.7E+308, so that parameter does not limit the step.
                                    If LogNumerator - LogRatio < 400 Then
                                        RatioA = System.Math.Exp(LogNumerator - LogRatio)
                                    Else
                                        RatioA = 1.7E+308
                                    End If
                                End If
                                ' The sign product is +1 when the bound lies in the direction of
                                ' travel.
                                RatioA = RatioA * System.Math.Sign(Direction(ParamIndex)) * System.Math.Sign(PreviousBeta(ParamIndex) - StartBeta(ParamIndex))
                            ElseIf Direction(ParamIndex) > 0 Then
                                Difference = System.Math.Abs(UpperTrial(ParamIndex) - StartBeta(ParamIndex))
                                AbsDelta = System.Math.Abs(Direction(ParamIndex))
                                If Difference = 0 Then
                                    RatioA = 0
                                Else
                                    LogNumerator = System.Math.Log(Difference)
                                    If AbsDelta = 0 Then
                                        LogRatio = -1.7E+308
                                    Else
                                        LogRatio = System.Math.Log(AbsDelta)
                                    End If
                                    If LogNumerator - LogRatio < 400 Then
                                        RatioA = System.Math.Exp(LogNumerator - LogRatio)
                                    Else
                                        RatioA = 1.7E+308
                                    End If
                                End If
                                RatioA = RatioA * System.Math.Sign(Direction(ParamIndex)) * System.Math.Sign(UpperTrial(ParamIndex) - StartBeta(ParamIndex))
                            End If
                            ' StepLength becomes the smallest ratio found, starting from a full
                            ' step of 1. Parameters with zero direction are skipped, since RatioA
                            ' still holds an earlier value.
                            If Direction(ParamIndex) <> 0 AndAlso StepLength >= RatioA Then
                                StepLength = RatioA
                            End If
                        Next ParamIndex
                        If StepLength < InitialStep Then
                            If VerboseLevel = 1 Then
                                ReportPrinter.WriteCells(StringTable.GetString(924849) & CStr(CSng(StepLength)) & StringTable.GetString(924890), 0, Report)
                            End If
                        End If

                        'Search along steepest direction
Step470:
                        ClampCount = 0
                        For ParamIndex = 1 To FitType.FPT.NumParms
                            If FitType.FPT.FixedBound(ParamIndex) <> 0 Then
                                ' Parameters coded 0 keep their value. Parameters held at a bound
                                ' have zero direction, so they stay at StartBeta.
                                FitType.FPT.Beta(ParamIndex) = StartBeta(ParamIndex) + StepLength * Direction(ParamIndex)
                                ' Comparing Beta+Precision in single precision treats a change
                                ' below single-precision resolution near 10+Beta as no move. Such
                                ' a parameter is reset exactly to its start.
                                If CSng(FitType.FPT.Beta(ParamIndex) + Precision) = CSng(StartBeta(ParamIndex) + Precision) Then
                                    FitType.FPT.Beta(ParamIndex) = StartBeta(ParamIndex)
                                    ClampCount = ClampCount + 1
                                End If
                            End If
                        Next ParamIndex
                        ' Exits when the count of unchanged parameters equals NumParms −
                        ' NumParmsNotMasked. IterationNumber is lowered so it counts only
                        ' completed iterations.
                        If ClampCount = FitType.FPT.NumParms - FitType.FPT.NumParmsNotMasked Then
                            If VerboseLevel = 1 Then
                                ReportPrinter.WriteCells(Messages(22), 0, Report)
                            End If

                            If VerboseLevel = 1 Then
                                ReportPrinter.WriteBlankLine(Report)
                            End If

                            IterationNumber = IterationNumber - 1
                            Exit Sub
                        Else
                            ' Ends the fit with the current trial values once the iteration count
                            ' passes MaxRetries.
                            If IterationNumber > MaxRetries Then
                                IterationNumber = IterationNumber - 1
                                If VerboseLevel = 1 Then
                                    ReportPrinter.WriteCells(Messages(23), 0, Report)
                                End If
                                If VerboseLevel = 1 Then
                                    ReportPrinter.WriteBlankLine(Report)
                                End If
                                Exit Sub
                            Else
                                ' Recomputes SSError at the trial point. CantCompute here comes
                                ' from the evaluation and ends the fit with an error text.
                                EvaluateFit()
                                If FitType.FPT.CantCompute Then
                                    ErrorMessage = ReportSettings.MessageTexts(590)
                                    Exit Sub
                                Else
                                    If FitType.FPT.SSError < FitType.FPT.SumSquares Then
                                        For ParamIndex = 1 To FitType.FPT.NumParms
                                            ' After an accepted step, a bounded parameter within
                                            ' ConvergenceTol*(|bound|+ConvergenceTol) of
                                            ' PreviousBeta is coded -2, or of UpperTrial coded -1.
                                            ' The UpperTrial test runs second, so it wins when
                                            ' both hold.
                                            If FitType.FPT.FixedBound(ParamIndex) > 0 Then
                                                'Up Bound, check if near upper bound to see if should be released
                                                If (FitType.FPT.Beta(ParamIndex) - PreviousBeta(ParamIndex)) <= (ConvergenceTol * (System.Math.Abs(PreviousBeta(ParamIndex)) + ConvergenceTol)) Then
                                                    If VerboseLevel = 1 Then
                                                        ReportPrinter.WriteCells(Messages(24) & StringTable.GetString(50054) & RowLabels(ParamIndex), 0, Report)
                                                    End If
                                                    FitType.FPT.FixedBound(ParamIndex) = -2
                                                End If
                                                'Check if near the other bound to see if should be released
                                                '  Note see Hartley & D pg. 390 -- line 7 of code on page for AALIN
                                                If (UpperTrial(ParamIndex) - FitType.FPT.Beta(ParamIndex)) <= (ConvergenceTol * (System.Math.Abs(UpperTrial(ParamIndex)) + ConvergenceTol)) Then
                                                    If VerboseLevel = 1 Then
                                                        ReportPrinter.WriteCells(Messages(25) & StringTable.GetString(50054) & RowLabels(ParamIndex), 0, Report)
                                                    End If
                                                    FitType.FPT.FixedBound(ParamIndex) = -1
                                                End If
                                            End If
                                        Next ParamIndex
                                        ' Accepts the step: damping falls, SumSquares takes the
                                        ' new SSError, and the derivatives are rebuilt around the
                                        ' new parameters.
                                        GoTo Step110
                                    Else
                                        GoTo Step560
                                    End If
                                End If
                            End If
                        End If

                    Else
                        ' Non-descent steps share the rejection path with failed solves and steps
                        ' that do not lower SSError.
                        GoTo Step560
                    End If

                End If

Step560:
                ' Rejection multiplies the damping by DampingIncrease and retries from Step300
                ' with the same Delta, Gradient and StartBeta, without counting a new iteration.
                DampingFactor = DampingFactor * DampingIncrease
                ' A damping of zero would stay zero after multiplication, so it restarts at
                ' ConvergenceTol.
                If DampingFactor <= 0 Then
                    DampingFactor = ConvergenceTol
                End If
                GoTo Step300

            End If

        End Sub

    End Class

End Namespace
