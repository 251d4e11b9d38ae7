' Fits the model's parameters by damped, Marquardt-style nonlinear least squares. Each pass builds
' a finite-difference gradient and a packed lower-triangular cross-product matrix from the
' per-observation values that ComputeResiduals leaves in XValues. It then damps the diagonal,
' solves through CurveFitRoutines' Cholesky routines and shortens the step so no parameter passes
' its limits. A trial is accepted only when SSError falls below the value saved at the start of
' the pass; otherwise damping is raised and the same saved parameters are retried. ParmStatus
' holds the shared per-parameter state: 0 is skipped, 1 is free, and -1 or -2 means held at a
' limit.
Namespace Reporting
    Partial Friend NotInheritable Class RegressionEngine

        Private Sub RunIterativeFit()
            '
            '************************************
            '          Initialize Variables.
            '************************************
            '
            Delta = 10
            ' Size of a packed lower triangle; for example, 4 parameters give CInt(4*5/2) = 10
            ' cells.
            PlotParms.NM = CInt(PlotParms.NumParms * (PlotParms.NumParms + 1) / 2)
            ReDim InformationMatrix(PlotParms.NM)
            ReDim Mean(PlotParms.NM)
            ReDim Direction(PlotParms.NumParms)
            ReDim Gradient(PlotParms.NumParms)
            ReDim DeltaVector(PlotParms.NumParms)
            ComputeSummaryStats()
            '
            '************************************
            '          Title on output.
            '************************************
            '
            Report.FirstSectionTitle = 1
            '
            '*******************************************
            '          Can't get a solution.
            '*******************************************
            '
            If PlotParms.NumNmObs < PlotParms.NumParms Then
                ' Fewer usable observations than parameters leaves the system underdetermined, so
                ' the fit stops with a message.
                ErrorMessage = ReportSettings.MessageTexts(588)
                Exit Sub
            End If
            '
            '************************************
            '          Start a new iteration.
            '************************************
            '
NLIN99:
            ' Damping is cut on every entry here, including the first, and after each accepted
            ' step.
            Damping = DampNumerator * Damping / DampDivisor
            ProgressReporter.DoEvents()
            ' Keeps the current error sum as the baseline that a later trial must beat.
            PlotParms.SumSquares = PlotParms.SSError
            BuildValueTable()
            ' ReDim clears the accumulators so each pass sums only its own observations.
            ReDim Gradient(PlotParms.NumParms)
            ReDim InformationMatrix(PlotParms.NM)
            SweepCount = 0
            For ObsIndex = 1 To PlotParms.NumObs
                If ObsIndex Mod 100 = 0 Then ProgressReporter.DoEvents()
                ' ComputeResiduals works on the shared ObsIndex, so the loop variable selects
                ' which observation it updates.
                ComputeResiduals()
            Next ObsIndex
            ProgressReporter.DoEvents()
            '
            '************************************
            '          Set parm. increments.
            '************************************
            '
            Lambda = Delta * Math.Sqrt(Sigma2)
            For ObsIndex = 1 To PlotParms.NumObs
                If ObsIndex Mod 50 = 0 Then ProgressReporter.DoEvents()
                XValue = XValues(ObsIndex)
                YValue = YValues(ObsIndex)
                For ParmLoop = 1 To PlotParms.NumParms
                    If ParmStatus(ParmLoop) <> 0 Then

                        SavedValue = Solution(ParmLoop)
                        ' The step scales with the parameter's size; for example, Lambda = 0.001
                        ' and a value of 5 give 0.001*(5+0.001) = 0.005001.
                        StepSize = Lambda * (Math.Abs(SavedValue) + Lambda)
                        Solution(ParmLoop) = Solution(ParmLoop) + StepSize

                        ' Recomputes this observation with one parameter nudged, overwriting
                        ' XValues(ObsIndex).
                        ComputeResiduals()

                        'Marquardt

                        If (XValues(ObsIndex) <> -1.7E+308) And (XValue <> -1.7E+308) Then

                            ' Forward difference of the unperturbed minus the perturbed value; it
                            ' is skipped when either equals -1.7E+308.
                            DeltaVector(ParmLoop) = (XValue - XValues(ObsIndex)) / StepSize

                        End If

                        ' Restores the parameter before the next one is nudged, so each derivative
                        ' moves only one parameter.
                        Solution(ParmLoop) = SavedValue
                    End If
                Next ParmLoop
                ' Puts back the unperturbed values that the perturbed calls overwrote.
                XValues(ObsIndex) = XValue
                YValues(ObsIndex) = YValue
                ' Observations whose value is -1.7E+308 add nothing to the gradient or the matrix.
                If XValues(ObsIndex) <> -1.7E+308 Then
                    For ParmIndex = 1 To PlotParms.NumParms
                        Gradient(ParmIndex) = Gradient(ParmIndex) - DeltaVector(ParmIndex) * XValues(ObsIndex)
                        ' Row ParmIndex begins after ParmIndex*(ParmIndex-1)/2 packed cells; for
                        ' example, row 3 fills cells 4, 5 and 6.
                        TriIndex = CInt(ParmIndex * (ParmIndex - 1) / 2)
                        For CurCol = 1 To ParmIndex
                            InformationMatrix(TriIndex + CurCol) = InformationMatrix(TriIndex + CurCol) + DeltaVector(ParmIndex) * DeltaVector(CurCol)
                        Next CurCol
                    Next ParmIndex
                End If
            Next ObsIndex
            IterationCount = IterationCount + 1
            NoteWriter.AppendText(NotesPanel.RichTextBox_Notes, ReportSettings.MessageTexts(589) + StringTable.GetString(50054) + CStr(IterationCount))
            For ParmIndex = 1 To PlotParms.NM
                ' Keeps an undamped copy, because the Cholesky call overwrites InformationMatrix
                ' and a retry must rebuild it from here.
                Mean(ParmIndex) = InformationMatrix(ParmIndex)
            Next ParmIndex
            '
            '************************************
            '          Save current values
            '          of parms.
            '************************************
            '
            For ParmIndex = 1 To PlotParms.NumParms
                SavedParms(ParmIndex) = Solution(ParmIndex)
            Next ParmIndex
            For ParmIndex = 1 To PlotParms.NumParms
                If ParmStatus(ParmIndex) < 0 Then
                    ' A held parameter is released when the gradient points back inside its limit:
                    ' for -1, 0.5*G > 0 needs G > 0, and for -2, -0.5*G > 0 needs G < 0.
                    If (ParmStatus(ParmIndex) + 1.5) * Gradient(ParmIndex) > 0 Then
                        ParmStatus(ParmIndex) = 1
                        If VerboseFlag = 1 Then ReportPrinter.WriteCells(StringTable.GetString(924812) + ParmNames(ParmIndex), 0, Report)
                    Else
                        ' A parameter that stays held gets a zero gradient, so it adds nothing to
                        ' the step direction.
                        Gradient(ParmIndex) = 0
                    End If
                End If
            Next ParmIndex
            ProgressReporter.DoEvents()
NLIN40:
            ProgressReporter.DoEvents()
            For ParmIndex = 1 To PlotParms.NumParms
                ' Diagonal cell of row ParmIndex; for example, row 3 gives 6, and TriIndex-1 and
                ' TriIndex-2 are that row's off-diagonal cells.
                TriIndex = CInt(ParmIndex * (ParmIndex + 1) / 2)
                ' Only the diagonal is damped; larger Damping pushes the step toward plain
                ' gradient descent and shortens it.
                InformationMatrix(TriIndex) = Mean(TriIndex) * (1 + Damping) + Shrink * Damping
                Direction(ParmIndex) = -Gradient(ParmIndex)
                If ParmIndex > 1 Then
                    PrevIndex = ParmIndex - 1
                    For LoopIndex = 1 To PrevIndex
                        InformationMatrix(TriIndex - LoopIndex) = Mean(TriIndex - LoopIndex)
                    Next LoopIndex
                End If
            Next ParmIndex
            PlotParms.CantCompute = 0
            '
            '************************************
            '          Invert A.
            '************************************
            '
            CurveFitRoutines.CholeskyDecompose(PlotParms.NumParms, PlotParms.CantCompute, Tolerance, ParmStatus, InformationMatrix)
            ProgressReporter.DoEvents()
            '
            If PlotParms.CantCompute <> 0 Then 'Can't invert
                ' A failed decomposition skips the step and falls through to NLIN30, where damping
                ' grows and the solve is retried.
                If VerboseFlag = 1 Then ReportPrinter.WriteCells(Messages(48), 0, Report)
            Else
                '
                '************************************
                '          Get R by premultipl. inv A
                '          by -G.
                '************************************
                '
                CurveFitRoutines.CholeskySolve(PlotParms.NumParms, PlotParms.NM, Tolerance, ParmStatus, InformationMatrix, Direction)
                ProgressReporter.DoEvents()
                SumDirection = 0
                For ParmIndex = 1 To PlotParms.NumParms
                    ' Only free parameters move; held or skipped ones are given a zero step.
                    If ParmStatus(ParmIndex) <> 1 Then Direction(ParmIndex) = 0
                    SumDirection = SumDirection + Gradient(ParmIndex) * Direction(ParmIndex)
                Next ParmIndex
                ' A positive G·R means the direction does not lower the error, so the step is
                ' dropped and damping is raised instead.
                If SumDirection <= 0 Then
                    InitialStep = 1
                    MinStep = InitialStep
                    For ParmIndex = 1 To PlotParms.NumParms
                        Ratio2 = InitialStep
                        If Direction(ParmIndex) < 0 Then
                            ' For a falling parameter MaxBound is the limit it heads toward. The
                            ' ratio of distance to rate is taken through logs so a huge quotient
                            ' cannot overflow; for example, value 2, MaxBound 0 and direction -4
                            ' give exp(ln 2 - ln 4) = 0.5.
                            AbsA = Math.Abs(MaxBound(ParmIndex) - SavedParms(ParmIndex))
                            AbsB = Math.Abs(Direction(ParmIndex))
                            If AbsA = 0 Then
                                Ratio2 = 0
                            Else
                                LogA = Math.Log(AbsA)
                                If AbsB = 0 Then
                                    LogB = -1.7E+308
                                Else
                                    LogB = Math.Log(AbsB)
                                End If
                                ' Quotients above e^400 are capped at 1.7E+308 instead of being
                                ' exponentiated.
                                If LogA - LogB < 400 Then
                                    Ratio2 = Math.Exp(LogA - LogB)
                                Else
                                    Ratio2 = 1.7E+308
                                End If
                            End If
                            Ratio2 = Ratio2 * Math.Sign(Direction(ParmIndex)) * Math.Sign(MaxBound(ParmIndex) - SavedParms(ParmIndex))
                        ElseIf Direction(ParmIndex) > 0 Then
                            AbsA = Math.Abs(UpperBound(ParmIndex) - SavedParms(ParmIndex))
                            AbsB = Math.Abs(Direction(ParmIndex))
                            If AbsA = 0 Then
                                Ratio2 = 0
                            Else
                                LogA = Math.Log(AbsA)
                                If AbsB = 0 Then
                                    LogB = -1.7E+308
                                Else
                                    LogB = Math.Log(AbsB)
                                End If
                                If LogA - LogB < 400 Then
                                    Ratio2 = Math.Exp(LogA - LogB)
                                Else
                                    Ratio2 = 1.7E+308
                                End If
                            End If
                            Ratio2 = Ratio2 * Math.Sign(Direction(ParmIndex)) * Math.Sign(UpperBound(ParmIndex) - SavedParms(ParmIndex))
                        End If
                        ' MinStep keeps the smallest fraction of the full step that still keeps
                        ' every parameter within its limits, and it never exceeds 1.
                        If MinStep >= Ratio2 Then MinStep = Ratio2
                    Next ParmIndex
                    If MinStep < InitialStep AndAlso VerboseFlag = 1 Then ReportPrinter.WriteCells(StringTable.GetString(924849) + CStr(CSng(MinStep)) + StringTable.GetString(924890), 0, Report)
                    MatchCount = 0
                    For ParmIndex = 1 To PlotParms.NumParms
                        If ParmStatus(ParmIndex) <> 0 Then
                            Solution(ParmIndex) = SavedParms(ParmIndex) + MinStep * Direction(ParmIndex)
                            ' Adding Delta (10) and rounding to Single treats any move too small
                            ' to change value+10 at single precision as no move.
                            If CSng(Solution(ParmIndex) + Delta) = CSng(SavedParms(ParmIndex) + Delta) Then
                                Solution(ParmIndex) = SavedParms(ParmIndex)
                                MatchCount = MatchCount + 1
                            End If 'Small change
                        End If 'Not masked
                    Next ParmIndex
                    ProgressReporter.DoEvents()
                    ' When every counted parameter stayed put, the fit has converged; the count is
                    ' decremented again because the pass produced no step.
                    If MatchCount = PlotParms.NumParms - PlotParms.NumParmsNotMasked Then
                        If VerboseFlag = 1 Then ReportPrinter.WriteCells(Messages(22), 0, Report)
                        If VerboseFlag = 1 Then ReportPrinter.WriteBlankLine(Report)
                        IterationCount = IterationCount - 1
                        Exit Sub
                    End If
                    ' Iteration limit reached; the parameters keep the last trial values.
                    If IterationCount > MaxStagnation Then
                        '
                        '*******************************************************
                        '          Can't get parm estimates, due to iter lim.
                        '*******************************************************
                        '
                        IterationCount = IterationCount - 1
                        If VerboseFlag = 1 Then ReportPrinter.WriteCells(Messages(23), 0, Report)
                        If VerboseFlag = 1 Then ReportPrinter.WriteBlankLine(Report)
                        Exit Sub
                    End If
                    ' Recomputes SSError and CantCompute for the trial parameters now in Solution.
                    ComputeSummaryStats()
                    If PlotParms.CantCompute <> 0 Then
                        ErrorMessage = ReportSettings.MessageTexts(590)
                        Exit Sub
                    End If
                    If PlotParms.SSError < PlotParms.SumSquares Then
                        '
                        '************************************
                        '          Find which parms. are at a bound.
                        '************************************
                        '
                        For ParmIndex = 1 To PlotParms.NumParms
                            If ParmStatus(ParmIndex) > 0 Then
                                ' A parameter within Sigma2*(|bound|+Sigma2) of a limit is marked
                                ' as held there. A later check can overwrite the first, so -1
                                ' takes precedence.
                                If (Solution(ParmIndex) - MaxBound(ParmIndex)) <= Sigma2 * (Math.Abs(MaxBound(ParmIndex)) + Sigma2) Then
                                    If VerboseFlag = 1 Then ReportPrinter.WriteCells(Messages(24) + StringTable.GetString(50054) + ParmNames(ParmIndex), 0, Report)
                                    ParmStatus(ParmIndex) = -2
                                End If
                                If (UpperBound(ParmIndex) - Solution(ParmIndex)) <= Sigma2 * (Math.Abs(UpperBound(ParmIndex)) + Sigma2) Then
                                    If VerboseFlag = 1 Then ReportPrinter.WriteCells(Messages(25) + StringTable.GetString(50054) + ParmNames(ParmIndex), 0, Report)
                                    ParmStatus(ParmIndex) = -1
                                End If
                            End If
                        Next ParmIndex
                        ' Accepted step: a new pass starts from these parameters with damping cut
                        ' at NLIN99.
                        GoTo NLIN99
                    End If 'SSError < SumSquares
                End If
            End If
            '
            '************************************
            '          Adjust damping.
            '************************************
            '
NLIN30:
            ' Rejected step: damping grows, and NLIN40 retries from SavedParms with the same
            ' gradient and undamped matrix.
            Damping = Damping * DampDivisor
            ' A zero damping would stay zero under multiplication, so it is restarted at Sigma2.
            If Damping <= 0 Then Damping = Sigma2
            '
            '************************************
            '          Try a new array of parms.
            '************************************
            '
            GoTo NLIN40
        End Sub

    End Class
End Namespace
