' Computes per-observation predictions, residuals, interval bounds and summary statistics for a
' fitted rational model, then writes them to worksheet cells or to a paged report. The value
' -1.7E+308 marks a missing or uncomputable value throughout. Each routine communicates through
' shared class fields rather than arguments: ObsIndex selects the observation, Values holds its
' inputs, and ComputeRatio leaves its prediction in Psi. ComputeObservation and ComputeResiduals
' both load Values before evaluating, so callers only need to set ObsIndex first.
Namespace Reporting
Partial Friend NotInheritable Class RegressionEngine

    ''' <summary>
    ''' Loads the current observation into Values, predicts it, and stores the transformed-scale
    ''' residual in XValues and the original-scale residual against FinalValues in YValues; missing
    ''' response or prediction leaves both as the sentinel.
    ''' </summary>
    Private Sub ComputeResiduals()
        'This function calculates the transformed prediction and the residuals with the present Params
        If ActiveFlags(1) > 0 Then Values(1) = OpenX(ObsIndex)
        If ActiveFlags(2) > 0 Then Values(2) = Cov2(ObsIndex)
        If ActiveFlags(3) > 0 Then Values(3) = GammaB(ObsIndex)
        If ActiveFlags(4) > 0 Then Values(4) = Theta(ObsIndex)
        Values(5) = Responses(ObsIndex)
        'Compute Each Expression
        ComputeRatio()
        Kappa = CurveFitRoutines.Untransform(PlotParms.YTransNo, Psi)

        If Responses(ObsIndex) = -1.7E+308 Or Kappa = -1.7E+308 Then
            YValues(ObsIndex) = -1.7E+308
            XValues(ObsIndex) = -1.7E+308
        Else
            XValues(ObsIndex) = Responses(ObsIndex) - Psi
            YValues(ObsIndex) = -1.7E+308
            If Kappa <> -1.7E+308 Then
                If Kappa <> -1.7E+308 Then
                    YValues(ObsIndex) = FinalValues(ObsIndex) - Kappa
                Else
                    YValues(ObsIndex) = -1.7E+308
                End If
            End If
        End If

        ' ComputeSummaryStats sets SweepCount to 1 only for its loop, so the untransformed
        ' prediction is saved into Weights during that sweep alone.
        If SweepCount = 1 Then Weights(ObsIndex) = Kappa
    End Sub

    ''' <summary>
    ''' Evaluates the model as a ratio: Tau starts at Solution(1) and Zeta at 1, and each further
    ''' parameter adds Phi times its coefficient to one of them. Example: Solution(1)=3, a numerator
    ''' term with Phi=2 and Solution(2)=0.5 gives Tau=4; a denominator term with Phi=4 and
    ''' Solution(3)=0.25 gives Zeta=2, so Psi=2.
    ''' </summary>
    Private Sub ComputeRatio()
        Tau = Solution(1)
        Zeta = 1
        For Flag = 2 To PlotParms.NumParms
            Phi = 1
            ColumnCount = Flag - 1
            For RowLoop = 1 To 4
                ' The absolute entry in rows 1 to 4 is the exponent applied to that input; 0 or
                ' any value above 5 contributes nothing, leaving that factor at 1.
                Sign = Math.Abs(SignPattern(RowLoop, ColumnCount))
                Select Case Sign
                    Case 1
                        Phi = Phi * Values(RowLoop)
                    Case 2, 3, 4, 5 : Phi = Phi * (Values(RowLoop) ^ Sign)
                End Select
            Next RowLoop
            ' Row 0 of the column chooses the side: a non-negative entry puts the term in the
            ' numerator, a negative one in the denominator.
            If SignPattern(0, ColumnCount) >= 0 Then
                Tau = Tau + Phi * Solution(Flag)
            Else
                Zeta = Zeta + Phi * Solution(Flag)
            End If
        Next Flag

        ' A zero denominator yields the missing-value sentinel instead of a division.
        If Math.Abs(Zeta) > 0 Then
            Psi = Tau / Zeta
        Else : Psi = -1.7E+308
        End If
    End Sub

    ''' <summary>
    ''' Writes prediction, residual and bound values into the output columns whose indexes are
    ''' positive, using ObsOrder to place each observation back on its row; Alt becomes 1 only when
    ''' at least one column was requested.
    ''' </summary>
    Private Sub WriteObservations()
        Alt = 0
        If Group2 > 0 Or Level > 0 Or Bucket > 0 Or Slot > 0 Then
            Alt = 1
            For ObsIndex = 1 To PlotParms.NumObs
                ComputeObservation()
                ' Yields to the UI every 100 observations so long runs stay responsive.
                If ObsIndex Mod 100 = 0 Then ProgressReporter.DoEvents()

                If Group2 > 0 Then
                    CellWriter.WriteNumber(Offset2, ObsOrder(ObsIndex), Group2)
                End If

                If Level > 0 Then
                    CellWriter.WriteNumber(Kappa, ObsOrder(ObsIndex), Level)
                End If

                If Slot > 0 Or Bucket > 0 Then
                    If Slot > 0 Then
                        CellWriter.WriteNumber(Limit, ObsOrder(ObsIndex), Slot)
                    End If
                    If Bucket > 0 Then
                        CellWriter.WriteNumber(Bias, ObsOrder(ObsIndex), Bucket)
                    End If
                End If
            Next ObsIndex
            ProgressReporter.DoEvents()
        End If

    End Sub

    ''' <summary>
    ''' Produces the prediction Kappa, lower bound Limit, upper bound Bias and residual Offset2 for
    ''' the current observation. Example: Psi=10, TV=2, Epsilon=1.5 gives ScaleFactor 3, so Bias=13
    ''' and Limit=7 before untransforming.
    ''' </summary>
    Private Sub ComputeObservation()
        If ActiveFlags(1) > 0 Then Values(1) = OpenX(ObsIndex)
        If ActiveFlags(2) > 0 Then Values(2) = Cov2(ObsIndex)
        If ActiveFlags(3) > 0 Then Values(3) = GammaB(ObsIndex)
        If ActiveFlags(4) > 0 Then Values(4) = Theta(ObsIndex)
        Values(5) = Responses(ObsIndex)
        ComputeStandardError()
        Psi = Omega

        If Psi <> -1.7E+308 Then
            ScaleFactor = PlotParms.TV * Epsilon
            Bias = Psi + ScaleFactor
            Limit = Psi - ScaleFactor

            Kappa = CurveFitRoutines.Untransform(PlotParms.YTransNo, Psi)
            Limit = CurveFitRoutines.Untransform(PlotParms.YTransNo, Limit)
            Bias = CurveFitRoutines.Untransform(PlotParms.YTransNo, Bias)
            ' Bias correction runs only when RowCount is nonzero, and is applied to all three
            ' values alike so the bounds stay consistent with the prediction.
            If RowCount <> 0 Then
                Kappa = CurveFitRoutines.BiasCorrect(PlotParms.YTransNo, Kappa, PlotParms.Sgm2, PlotParms.LogSgm2)
                Limit = CurveFitRoutines.BiasCorrect(PlotParms.YTransNo, Limit, PlotParms.Sgm2, PlotParms.LogSgm2)
                Bias = CurveFitRoutines.BiasCorrect(PlotParms.YTransNo, Bias, PlotParms.Sgm2, PlotParms.LogSgm2)
            End If
            ' Untransforming can reverse order, so the bounds are swapped to keep Bias as the
            ' larger one.
            If Bias < Limit Then MathHelper.SwapElements(Bias, Limit)

            If (FinalValues(ObsIndex) <> -1.7E+308) And (Psi <> -1.7E+308) Then
                Offset2 = FinalValues(ObsIndex) - Kappa
            Else : Offset2 = -1.7E+308
            End If
        Else
            Offset2 = -1.7E+308
            Bias = -1.7E+308
            Limit = -1.7E+308
        End If
    End Sub

    ''' <summary>
    ''' Finds the standard error of the prediction by forward differences: each parameter with
    ''' nonzero ParmStatus is nudged by StepSize, the change in Psi gives its gradient, and the
    ''' coefficient is restored before moving on.
    ''' </summary>
    Private Sub ComputeStandardError()
        If PlotParms.NumParms > 0 Then
            ComputeRatio()
            Omega = Psi
            For Mode = 1 To PlotParms.NumParms
                Gradient(Mode) = 0
                If ParmStatus(Mode) <> 0 Then
                    ComputeRatio()
                    Omega = Psi
                    If Omega <> -1.7E+308 Then
                        Ratio = Solution(Mode)
                        ' The step grows with the coefficient's size; Lambda is added inside so a
                        ' zero coefficient still gets a nonzero step.
                        StepSize = Lambda * (Math.Abs(Ratio) + Lambda)
                        Solution(Mode) = Solution(Mode) + StepSize
                        ComputeRatio()
                        If Psi <> -1.7E+308 Then _
                            Gradient(Mode) = (Psi - Omega) / StepSize
                        Solution(Mode) = Ratio
                    End If
                End If
            Next Mode
            ' MaxAlpha is 1 plus the quadratic form of the gradient with Jacobian, so with all
            ' gradients zero Epsilon equals SdErr.
            MaxAlpha = 1
            For Offset = 1 To PlotParms.NumParms
                For Mode = 1 To PlotParms.NumParms
                    MaxAlpha = MaxAlpha + Gradient(Mode) * Gradient(Offset) * Jacobian(Offset, Mode)
                Next Mode
            Next Offset
            Epsilon = PlotParms.SdErr * Math.Sqrt(MaxAlpha)
        Else
            ComputeRatio()
            Omega = Psi : Epsilon = PlotParms.SdErr
        End If
    End Sub

    ''' <summary>
    ''' Accumulates the error sum of squares from the transformed residuals and the corrected total
    ''' sum of squares of the responses, counting only observations with a usable residual.
    ''' </summary>
    Private Sub ComputeSummaryStats()
        'Perform each new calculation
        PlotParms.SSError = 0
        PlotParms.CantCompute = 0 : PlotParms.NumNmObs = 0 : SSTotal = 0 : Xi = 0
        SweepCount = 1
        For ObsIndex = 1 To PlotParms.NumObs
            'Calculate Residual in new scale
            ComputeResiduals()

            If ObsIndex Mod 50 = 0 Then
                ProgressReporter.DoEvents()
            End If
            'Calculate some statistics for the new scale.
            If XValues(ObsIndex) <> -1.7E+308 Then
                PlotParms.NumNmObs = PlotParms.NumNmObs + 1
                PlotParms.SSError = PlotParms.SSError + XValues(ObsIndex) * XValues(ObsIndex)
                Xi = Xi + Responses(ObsIndex)
                SSTotal = SSTotal + Responses(ObsIndex) * Responses(ObsIndex)
            End If
        Next ObsIndex
        SweepCount = 0
        ' Corrected total uses sum of squares minus squared sum over count; responses 1, 2, 3 give
        ' 14 - 36/3 = 2.
        If PlotParms.NumNmObs > 0 Then
            PlotParms.CtotalSS = SSTotal - Xi * Xi / PlotParms.NumNmObs
        Else
            PlotParms.CtotalSS = 0
        End If
    End Sub

    ''' <summary>
    ''' Prints one row per observation, reprinting the page header whenever Tier is 0, which happens
    ''' after every page break.
    ''' </summary>
    Private Sub WriteObservationReport()
        'This Procedure prints out the observation report

        If Height = 0 Then Exit Sub

        ReportPrinter.AddSectionEntry(144, 15, SectionCount, Sections)

        StepCounter = 0 : Report.FirstSectionTitle = 1
        For ObsIndex = 1 To PlotParms.NumObs
            If Tier = 0 Then
                Tier = 1
                ReportSettings.PageLayout.OutputWidth = 12 + PlotParms.NumObs

                ReportPrinter.WriteBlankLine(Report)
                Report.TitleRuler = Rulers(1)
                ReportPrinter.WriteTitleBlock(Report)
                ReportPrinter.ApplyTabStops(Rulers(1), Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteSectionTitle(Messages(15), 0, Report)
                ReportPrinter.WriteBlankLine(Report)
                ReportPrinter.ApplyFormatting(Report, 0, 0)

                ReportPrinter.ApplyTabStops(Rulers(2), Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)

                ' Builds the confidence percentage for the bound column titles, e.g. Alpha 0.05
                ' gives 95.
                TextBuffer = Format(100.0 * (1.0 - PlotParms.Alpha), StringTable.GetString(896481)) + StringTable.GetString(29085)

                ReportPrinter.WriteRow(Messages(27), 0, "", 0, Messages(26), 0, Messages(29) + StringTable.GetString(50054) + TextBuffer, 0, Messages(35) + StringTable.GetString(50054) + TextBuffer, 0, Report)
                ReportPrinter.WriteRow(Messages(28), 0, ReportSettings.Columns(MaxIter), 0, Messages(34), 0, Messages(34), 0, Messages(34), 0, Messages(33), 0, Report)

                ReportPrinter.ApplyFormatting(Report, 0, 0)
            End If

            ComputeObservation()

            ReportPrinter.WriteRow(ObsOrder(ObsIndex), 0, FinalValues(ObsIndex), DecimalPlaces, Kappa, DecimalPlaces, Limit, DecimalPlaces, Bias, DecimalPlaces, Offset2, DecimalPlaces, Report)

            ' Reaching the page limit resets the page counter and clears Tier, so the next
            ' observation starts a fresh header.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                ReportSettings.PageLayout.CurrentPage = 0 : Tier = 0
                ReportPrinter.InsertPageBreakIfNeeded(Report)
            End If

        Next ObsIndex

        ReportPrinter.WriteBlankLine(Report)
    End Sub

End Class
End Namespace
