' Fits model parameters by damped least squares with simple bounds, using a numerically estimated
' Jacobian. The outer loop rebuilds the gradient and a packed lower-triangular normal matrix from
' every observation. The inner loop keeps raising the damping until a bounded step lowers the
' error reported by Calculate. Parameter state lives in ParameterActiveFlags: 0 is fixed, 1 is
' free, -2 is held at its lower bound and -1 is held at its upper bound. These flags steer the
' gradient, the solve and the update.
Namespace Reporting
Partial Friend NotInheritable Class NonlinearFitter

#Region " Step Method Support Routines "

    ''' <summary>
    ''' Results reach the caller only through shared fields: CurrentEstimates, IterationCount,
    ''' FinalError and ErrorMessage.
    ''' </summary>
    Private Sub RunLevenbergMarquardtFit()

        ' IterationLimit is 10 and is also used below as a scale for the finite-difference step
        ' and as an offset in the no-change test.
        IterationLimit = 10
        ' This is the size of a packed symmetric matrix. n(n+1) is always even, so the division is
        ' exact; for example, 3 parameters give 6.
        PackedSize = CInt((ParameterCount * (ParameterCount + 1)) / 2)

        ' The arrays are indexed from 1. ReDim allocates 0 to N, so index 0 goes unused.
        ReDim NormalEquations(PackedSize)
        ReDim PackedNormalMatrix(PackedSize)
        ReDim StepDirection(ParameterCount)
        ReDim GradientVector(ParameterCount)
        ReDim JacobianColumn(ParameterCount)

        ' The first Calculate sets FinalError, which the first pass copies into InitialError as
        ' the error to beat.
        Call Calculate()

        ' There must be at least as many observations as parameters, or the normal equations
        ' cannot determine them.
        If (ObservationTotal < ParameterCount) Then
            ErrorMessage = ReportSettings.MessageTexts(588)
            Exit Sub
        End If

        Do
            ' This scales the damping at the start of each outer pass, which follows either the
            ' first call or an accepted step.
            LambdaDamping = LambdaNumerator * LambdaDamping / LambdaDenominator
            Call ProgressReporter.DoEvents()
            InitialError = FinalError
            Call WriteSummary()

            ' ReDim without Preserve zeroes both accumulators, so each pass sums over the
            ' observations from scratch.
            ReDim GradientVector(ParameterCount)
            ReDim NormalEquations(PackedSize)

            Call ParseNumbers()
            ModeFlag = 0

            ' The first sweep evaluates every observation at the current estimates, leaving its
            ' residual in YValues for the second sweep.
            For ObservationIndex = 1 To DataRowCount
                If ((ObservationIndex Mod 1000) = 0) Then
                    Call ProgressReporter.DoEvents()
                    Call NoteWriter.AppendText(OutputPanel.RichTextBox_Notes, StringTable.GetString(570922) & ObservationIndex)
                End If
                Call EvaluateObservation()
            Next ObservationIndex

            ' This is the relative step for forward differences. With Tolerance = 1E-8, StepSize =
            ' 10 * 1E-4 = 0.001.
            StepSize = IterationLimit * Math.Sqrt(Tolerance)

            For ObservationIndex = 1 To DataRowCount
                If ((ObservationIndex Mod 1000) = 0) Then
                    Call ProgressReporter.DoEvents()
                    Call NoteWriter.AppendText(OutputPanel.RichTextBox_Notes, StringTable.GetString(570922) & ObservationIndex)
                End If
                ' Saves this observation's unperturbed residual before the parameters are nudged.
                CurrentResidual = YValues(ObservationIndex)

                For ParameterIndex = 1 To ParameterCount
                    If (ParameterActiveFlags(ParameterIndex) <> 0.0#) Then
                        ParameterValue = CurrentEstimates(ParameterIndex)
                        ' The step grows with the parameter's size and stays nonzero at 0. For a
                        ' value of 2, the step is 0.001 * 2.001 = 0.002001.
                        ParameterStep = StepSize * (Math.Abs(ParameterValue) + StepSize)
                        CurrentEstimates(ParameterIndex) = CurrentEstimates(ParameterIndex) + ParameterStep
                        Call ParseNumbers()
                        Call EvaluateObservation()
                        ' Rows carrying the marker value or the sentinel residual leave the
                        ' Jacobian entry unchanged.
                        If ((YValues(ObservationIndex) <> -1.7E+308) And (Math.Abs(CurrentResidual) <> SentinelValue)) Then
                            JacobianColumn(ParameterIndex) = (CurrentResidual - PreviousResidual) / ParameterStep
                        End If
                        ' Restoring the value exactly keeps the perturbation from leaking into
                        ' later parameters or observations.
                        CurrentEstimates(ParameterIndex) = ParameterValue
                    End If
                Next ParameterIndex

                PreviousResidual = CurrentResidual
                YValues(ObservationIndex) = CurrentResidual
                If (Math.Abs(YValues(ObservationIndex)) <> SentinelValue) Then
                    For ColumnIndex = 1 To ParameterCount
                        ' The gradient is accumulated as the negative of J-transpose times r, so
                        ' StepDirection = -GradientVector below points downhill.
                        GradientVector(ColumnIndex) = GradientVector(ColumnIndex) - JacobianColumn(ColumnIndex) * PreviousResidual
                        ' Row i of the packed triangle starts after i(i-1)/2 entries. Row 3 uses
                        ' slots 4 to 6.
                        PackedIndex = CInt((ColumnIndex * (ColumnIndex - 1)) / 2)
                        For DataIndex = 1 To ColumnIndex
                            NormalEquations(PackedIndex + DataIndex) = NormalEquations(PackedIndex + DataIndex) + JacobianColumn(ColumnIndex) * JacobianColumn(DataIndex)
                        Next DataIndex
                    Next ColumnIndex
                End If
            Next ObservationIndex

            Call ProgressReporter.DoEvents()
            IterationCount = IterationCount + 1
            Call NoteWriter.AppendText(OutputPanel.RichTextBox_Notes, ReportSettings.MessageTexts(589) & StringTable.GetString(50054) & IterationCount)
            Call ProgressReporter.DoEvents()

            ' Keeps an undamped copy, because each damping trial below overwrites NormalEquations.
            For ColumnIndex = 1 To PackedSize
                PackedNormalMatrix(ColumnIndex) = NormalEquations(ColumnIndex)
            Next ColumnIndex

            ' Every trial step starts from this snapshot, so a rejected trial needs no undo.
            For ColumnIndex = 1 To ParameterCount
                PreviousEstimates(ColumnIndex) = CurrentEstimates(ColumnIndex)
            Next ColumnIndex

            ' A bound-held parameter is released only when the descent direction moves it back
            ' inside. For -2 the factor is -0.5, so a gradient below 0 releases it. For -1 the
            ' factor is +0.5, so a gradient above 0 releases it.
            For ColumnIndex = 1 To ParameterCount
                If (ParameterActiveFlags(ColumnIndex) < 0.0#) Then
                    If ((ParameterActiveFlags(ColumnIndex) + 1.5) * GradientVector(ColumnIndex) > 0.0#) Then
                        ParameterActiveFlags(ColumnIndex) = 1.0#
                        If (ShowReportFlag = 1) Then
                            If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then
                                Call WriteFooter()
                            End If
                            Call ReportPrinter.WriteCells(StringTable.GetString(924812) & VariableNameList(ColumnIndex), 0, ReportSection)
                        End If
                    Else
                        ' Zeroing the gradient keeps a still-held parameter from taking any part
                        ' in the step.
                        GradientVector(ColumnIndex) = 0.0#
                    End If
                End If
            Next ColumnIndex

            Do
                Call ProgressReporter.DoEvents()

                ' This rebuilds the damped matrix from the saved copy. Only the diagonal at
                ' i(i+1)/2 is damped; row 3, for example, has its diagonal at slot 6.
                For ColumnIndex = 1 To ParameterCount
                    PackedIndex = CInt((ColumnIndex * (ColumnIndex + 1)) / 2)
                    ' Raising the diagonal by a factor of (1 + λ) and adding MomentumTerm * λ
                    ' moves the step toward scaled gradient descent as λ grows.
                    NormalEquations(PackedIndex) = PackedNormalMatrix(PackedIndex) * (1.0# + LambdaDamping) + MomentumTerm * LambdaDamping
                    StepDirection(ColumnIndex) = -GradientVector(ColumnIndex)
                    If (ColumnIndex > 1) Then
                        PreviousIndex = ColumnIndex - 1
                        For InnerIndex = 1 To PreviousIndex
                            ' Offsets 1 to i-1 below the diagonal cover the rest of row i, and
                            ' these off-diagonal entries are copied undamped.
                            NormalEquations(PackedIndex - InnerIndex) = PackedNormalMatrix(PackedIndex - InnerIndex)
                        Next InnerIndex
                    End If
                Next ColumnIndex

                SolverStatus = 0

                Call CurveFitRoutines.FactorMatrix(ParameterCount, SolverStatus, SolverTolerance, ParameterActiveFlags, NormalEquations)
                Call ProgressReporter.DoEvents()

                ' If factoring fails, no step is tried. Control falls through to a larger damping.
                If (SolverStatus <> 0) Then
                    If (ShowReportFlag = 1) Then
                        If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then
                            Call WriteFooter()
                        End If
                        Call ReportPrinter.WriteCells(ReportPhrases(48), 0, ReportSection)
                    End If
                Else
                    Call CurveFitRoutines.SolveFactored(ParameterCount, PackedSize, SolverTolerance, ParameterActiveFlags, NormalEquations, StepDirection)
                    Call ProgressReporter.DoEvents()

                    DirectionalDerivative = 0.0#
                    For ColumnIndex = 1 To ParameterCount
                        ' Any parameter that is not free gets a zero step, whatever the solve
                        ' returned.
                        If (ParameterActiveFlags(ColumnIndex) <> 1.0#) Then
                            StepDirection(ColumnIndex) = 0.0#
                        End If
                        DirectionalDerivative = DirectionalDerivative + GradientVector(ColumnIndex) * StepDirection(ColumnIndex)
                    Next ColumnIndex

                    ' A positive dot product with the gradient means the step would not descend,
                    ' so the damping is raised instead.
                    If (DirectionalDerivative <= 0.0#) Then
                        InitialStep = 1.0#
                        BestStep = InitialStep
                        For ColumnIndex = 1 To ParameterCount
                            StepCandidate = InitialStep
                            If (StepDirection(ColumnIndex) < 0.0#) Then
                                ' Shortens the step so the parameter stays within its bounds.
                                ' Previous 0.5, lower 0 and direction -2 give (0 - 0.5) / -2 =
                                ' 0.25.
                                StepCandidate = (LowerBoundValues(ColumnIndex) - PreviousEstimates(ColumnIndex)) / StepDirection(ColumnIndex)
                            ElseIf (StepDirection(ColumnIndex) > 0.0#) Then
                                StepCandidate = (UpperBoundValues(ColumnIndex) - PreviousEstimates(ColumnIndex)) / StepDirection(ColumnIndex)
                            End If
                            ' Keeps the smallest fraction over all parameters, so every bound
                            ' holds at once.
                            If (BestStep >= StepCandidate) Then
                                BestStep = StepCandidate
                            End If
                        Next ColumnIndex

                        If (BestStep < InitialStep) AndAlso (ShowReportFlag = 1) Then
                            If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then
                                Call WriteFooter()
                            End If
                            Call ReportPrinter.WriteCells(StringTable.GetString(924849) _
                                & CStr(CSng(BestStep)) _
                                & StringTable.GetString(924890), 0, ReportSection)
                        End If

                        ClampedCount = 0

                        For ColumnIndex = 1 To ParameterCount
                            If (ParameterActiveFlags(ColumnIndex) <> 0.0#) Then
                                CurrentEstimates(ColumnIndex) = PreviousEstimates(ColumnIndex) + BestStep * StepDirection(ColumnIndex)
                                ' Compares in single precision after adding 10. A change too small
                                ' to survive that rounding counts as no change, and the old value
                                ' is kept.
                                If (CSng(CurrentEstimates(ColumnIndex)) + IterationLimit = CSng(PreviousEstimates(ColumnIndex)) + IterationLimit) Then
                                    CurrentEstimates(ColumnIndex) = PreviousEstimates(ColumnIndex)
                                    ClampedCount = ClampedCount + 1
                                End If
                            End If
                        Next ColumnIndex

                        ' When no free parameter moves, the fit is treated as converged and this
                        ' last pass is not counted.
                        If (ClampedCount = (ParameterCount - ConstraintCount)) Then
                            If (ShowReportFlag = 1) Then
                                If (ReportSettings.PageLayout.CurrentPage >= (ReportSettings.PageLayout.PageLimit - 1)) Then
                                    Call WriteFooter()
                                End If
                                Call ReportPrinter.WriteCells(ReportPhrases(22), 0, ReportSection)
                                Call ReportPrinter.WriteBlankLine(ReportSection)
                            End If
                            IterationCount = IterationCount - 1
                            Exit Sub
                        End If

                        ' Stops at the iteration cap, and reports it only when the report is
                        ' shown.
                        If (IterationCount > MaxIterationsAllowed) Then
                            IterationCount = IterationCount - 1
                            If (ShowReportFlag <> 1) Then
                                Exit Sub
                            End If
                            If (ReportSettings.PageLayout.CurrentPage >= (ReportSettings.PageLayout.PageLimit - 1)) Then
                                Call WriteFooter()
                            End If
                            Call ReportPrinter.WriteCells(ReportPhrases(23), 0, ReportSection)
                            Call ReportPrinter.WriteBlankLine(ReportSection)
                            Exit Sub
                        End If

                        ' Recomputes FinalError at the trial estimates.
                        Call Calculate()

                        ' SolverStatus was 0 on entry to this branch, so a nonzero value here
                        ' comes from Calculate.
                        If (SolverStatus <> 0) Then
                            ErrorMessage = ReportSettings.MessageTexts(590)
                            Exit Sub
                        End If

                        ' The step is accepted only if it lowers the error. Otherwise the damping
                        ' grows and a new step is tried from PreviousEstimates.
                        If (FinalError < InitialError) Then
                            For ColumnIndex = 1 To ParameterCount
                                If (ParameterActiveFlags(ColumnIndex) > 0.0#) Then
                                    ' This is a relative tolerance test. A value within Tolerance
                                    ' * (|bound| + Tolerance) of the lower bound is held there.
                                    If (CurrentEstimates(ColumnIndex) - LowerBoundValues(ColumnIndex) <= Tolerance * (Math.Abs(LowerBoundValues(ColumnIndex)) + Tolerance)) Then
                                        If (ShowReportFlag = 1) Then
                                            If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then
                                                Call WriteFooter()
                                            End If
                                            Call ReportPrinter.WriteCells(ReportPhrases(24) & StringTable.GetString(50054) & VariableNameList(ColumnIndex), 0, ReportSection)
                                        End If
                                        ' A parameter held at a bound is skipped by the next solve
                                        ' until the gradient test above releases it.
                                        ParameterActiveFlags(ColumnIndex) = -2.0#
                                    End If
                                    If (UpperBoundValues(ColumnIndex) - CurrentEstimates(ColumnIndex) <= Tolerance * (Math.Abs(UpperBoundValues(ColumnIndex)) + Tolerance)) Then
                                        If (ShowReportFlag = 1) Then
                                            If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then
                                                Call WriteFooter()
                                            End If
                                            Call ReportPrinter.WriteCells(ReportPhrases(25) & StringTable.GetString(50054) & VariableNameList(ColumnIndex), 0, ReportSection)
                                        End If
                                        ' When both tests pass, this later assignment wins and the
                                        ' parameter is held at the upper bound.
                                        ParameterActiveFlags(ColumnIndex) = -1.0#
                                    End If
                                End If
                            Next ColumnIndex
                            ' Returns to the outer loop, which lowers the damping and relinearizes
                            ' at the accepted point.
                            Exit Do
                        End If
                    End If
                End If

                ' Multiplying by LambdaDenominator raises the damping after a failed,
                ' non-descending or rejected step.
                LambdaDamping = LambdaDamping * LambdaDenominator
                ' A zero damping value can never grow by multiplication, so it is restarted at
                ' Tolerance.
                If (LambdaDamping <= 0.0#) Then
                    LambdaDamping = Tolerance
                End If
            Loop
        Loop
    End Sub

#End Region

End Class
End Namespace
