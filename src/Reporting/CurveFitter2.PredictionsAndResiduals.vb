' Computes, for each row, a prediction from a fitted ratio of power terms, its residual and a
' standard error, and writes prediction bands to cells. ComputePrediction evaluates Beta for row
' ObsRow into Alpha2; UpdatePrediction and UpdateResidual wrap it, and EvaluateFit runs
' UpdateResidual over every row to total the squared errors. ProcessObservations calls
' ProcessObservation for each ColumnPrint, which builds powers of the row in slot 0 and then has
' ComputeStandardError differentiate the prediction numerically. All routines pass data through
' shared class fields, so ObsRow, ColIndex and Terms must be set before a prediction routine runs,
' and a value of -1.7E+308 in any input is carried through to the outputs.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class CurveFitter2

    Private Sub UpdatePrediction()
        ' When the row's Observed is -1.7E+308, Alpha2 gets that value and Terms for the row are
        ' never read.
        If Observed(ObsRow) = -1.7E+308 Then
            Alpha2 = -1.7E+308
            Exit Sub
        End If
        ComputePrediction()
    End Sub

    Private Sub UpdateResidual()
        ' DisplayRows works as a flag here: 1 when the row's Observed is -1.7E+308, which sets
        ' every per-row output to -1.7E+308.
        DisplayRows = 0
        If Observed(ObsRow) = -1.7E+308 Then
            DisplayRows = 1
        End If
        If DisplayRows = 1 Then
            Alpha2 = -1.7E+308
            LastY = -1.7E+308
            PrevY(ObsRow) = -1.7E+308
            PrevX(ObsRow) = -1.7E+308
            Offsets(ObsRow) = -1.7E+308
            Exit Sub
        End If
        ComputePrediction()
        If Xs(ObsRow) = -1.7E+308 Or Alpha2 = -1.7E+308 Then
            LastY = -1.7E+308
            PrevX(ObsRow) = -1.7E+308
            PrevY(ObsRow) = -1.7E+308
        Else
            ' Residual on the transformed scale, e.g. Xs 5.0 and Alpha2 3.5 give LastY 1.5; PrevX
            ' then gets Untransform(Alpha2) minus Untransform(Xs), or -1.7E+308 if either
            ' untransform returns that value.
            LastY = Xs(ObsRow) - Alpha2
            PrevY(ObsRow) = LastY
            YValue = CurveFitRoutines.Untransform(FitType.FPT.YTransNo, Alpha2)
            PrevX(ObsRow) = -1.7E+308
            If YValue <> -1.7E+308 Then
                PrevX(ObsRow) = YValue
                YValue = CurveFitRoutines.Untransform(FitType.FPT.YTransNo, Xs(ObsRow))
                If YValue <> -1.7E+308 Then
                    PrevX(ObsRow) = PrevX(ObsRow) - YValue
                Else
                    PrevX(ObsRow) = -1.7E+308
                End If
            End If
        End If
        ' Only EvaluateFit sets ColIndex to 1, so only that pass stores the untransformed
        ' prediction in Scratch.
        If ColIndex = 1 Then
            Scratch(ObsRow) = YValue
        End If
    End Sub

    ''' <summary>
    ''' Numerator starts at Beta(1) and denominator at 1.0; parameter k adds Beta(k) times a power
    ''' chosen by Model1(k-1), where codes 1-5 feed powers 1-5 to the numerator and 6-10 to the
    ''' denominator, and other codes add nothing. E.g. Beta {2, 3, 0.5}, Model1 {1, 6}, Observed 2:
    ''' (2+3*2)/(1+0.5*2) = 4.
    ''' </summary>
    Private Sub ComputePrediction()
        ChiFloor = FitType.FPT.Beta(1)
        CurrentY = 1.0
        For ColumnWidth = 2 To FitType.FPT.NumParms
            Select Case FitType.FPT.Model1(ColumnWidth - 1)
                Case 1
                    ChiFloor += Observed(ObsRow) * FitType.FPT.Beta(ColumnWidth)
                Case 2
                    ChiFloor += Terms(2, ObsRow) * FitType.FPT.Beta(ColumnWidth)
                Case 3
                    ChiFloor += Terms(3, ObsRow) * FitType.FPT.Beta(ColumnWidth)
                Case 4
                    ChiFloor += Terms(4, ObsRow) * FitType.FPT.Beta(ColumnWidth)
                Case 5
                    ChiFloor += Terms(5, ObsRow) * FitType.FPT.Beta(ColumnWidth)
                Case 6
                    CurrentY += Observed(ObsRow) * FitType.FPT.Beta(ColumnWidth)
                Case 7
                    CurrentY += Terms(2, ObsRow) * FitType.FPT.Beta(ColumnWidth)
                Case 8
                    CurrentY += Terms(3, ObsRow) * FitType.FPT.Beta(ColumnWidth)
                Case 9
                    CurrentY += Terms(4, ObsRow) * FitType.FPT.Beta(ColumnWidth)
                Case 10
                    CurrentY += Terms(5, ObsRow) * FitType.FPT.Beta(ColumnWidth)
            End Select
        Next
        ' A zero denominator gives -1.7E+308 instead of dividing.
        If Math.Abs(CurrentY) > 0.0 Then
            Alpha2 = ChiFloor / CurrentY
        Else
            Alpha2 = -1.7E+308
        End If
    End Sub

    Private Sub ProcessObservations()
        MaxIterationsPlus = 0
        ' Each of TermIndex, MaxLabels, ParamsTotal and ExtraCount is a column for
        ' CellWriter.WriteNumber; zero skips that output, and MaxIterationsPlus becomes 1 only if
        ' at least one is positive.
        If TermIndex > 0 Or MaxLabels > 0 Or ExtraCount > 0 Or ParamsTotal > 0 Then
            MaxIterationsPlus = 1
            For ColumnPrint = 1 To FitType.FPT.NumObs
                ProcessObservation()
                If TermIndex > 0 Then
                    CellWriter.WriteNumber(Weight, ColumnPrint, TermIndex)
                End If
                If MaxLabels > 0 Then
                    CellWriter.WriteNumber(Alpha2, ColumnPrint, MaxLabels)
                End If
                If ParamsTotal > 0 Or ExtraCount > 0 Then
                    If ParamsTotal > 0 Then
                        CellWriter.WriteNumber(InitialDamping, ColumnPrint, ParamsTotal)
                    End If
                    If ExtraCount > 0 Then
                        CellWriter.WriteNumber(ErrorTerm, ColumnPrint, ExtraCount)
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub ProcessObservation()
        DeltaLimit = CurveFitRoutines.Untransform(FitType.FPT.YTransNo, Xs(ColumnPrint))
        If Observed(ColumnPrint) <> -1.7E+308 Then
            ' The row is copied to slot 0, so the prediction routines read Terms(p, 0) =
            ' Observed^p for p from 2 to MaxPower and leave row ColumnPrint's own Terms as they
            ' were.
            ObsRow = 0
            Observed(0) = Observed(ColumnPrint)
            Scale = Observed(ObsRow)
            For RowOffset = 2 To FitType.FPT.MaxPower
                Scale *= Observed(ObsRow)
                Terms(RowOffset, ObsRow) = Scale
            Next
            ComputeStandardError()
            Alpha2 = LowerCI
            Tail = CurveFitRoutines.Untransform(FitType.FPT.XTransNo, Observed(ColumnPrint))
            If Alpha2 <> -1.7E+308 Then
                ' Band half-width is TV times Penalty on the transformed scale; prediction 4, TV 2
                ' and Penalty 0.5 give ErrorTerm 5 and InitialDamping 3 before untransforming.
                LastCost = FitType.FPT.TV * Penalty
                ErrorTerm = Alpha2 + LastCost
                InitialDamping = Alpha2 - LastCost
                Alpha2 = CurveFitRoutines.Untransform(FitType.FPT.YTransNo, Alpha2)
                InitialDamping = CurveFitRoutines.Untransform(FitType.FPT.YTransNo, InitialDamping)
                ErrorTerm = CurveFitRoutines.Untransform(FitType.FPT.YTransNo, ErrorTerm)
                If OutputWidth <> 0 Then
                    Alpha2 = CurveFitRoutines.BiasCorrect(FitType.FPT.YTransNo, Alpha2, FitType.FPT.Sgm2, FitType.FPT.LogSgm2)
                    InitialDamping = CurveFitRoutines.BiasCorrect(FitType.FPT.YTransNo, InitialDamping, FitType.FPT.Sgm2, FitType.FPT.LogSgm2)
                    ErrorTerm = CurveFitRoutines.BiasCorrect(FitType.FPT.YTransNo, ErrorTerm, FitType.FPT.Sgm2, FitType.FPT.LogSgm2)
                End If
                ' If untransforming or BiasCorrect put the bounds in reverse order, the swap keeps
                ' ErrorTerm as the larger one.
                If ErrorTerm < InitialDamping Then
                    MathHelper.SwapElements(ErrorTerm, InitialDamping)
                End If
                If Not (DeltaLimit = -1.7E+308) And Not (Alpha2 = -1.7E+308) Then
                    ' Weight is the residual on the original scale: observed minus predicted, both
                    ' untransformed.
                    Weight = DeltaLimit - Alpha2
                Else
                    Weight = -1.7E+308
                End If
            Else
                Weight = -1.7E+308
                ErrorTerm = -1.7E+308
                InitialDamping = -1.7E+308
            End If
        Else
            Tail = -1.7E+308
            ErrorTerm = -1.7E+308
            InitialDamping = -1.7E+308
            Weight = -1.7E+308
            Alpha2 = -1.7E+308
        End If
    End Sub

    ''' <summary>
    ''' Penalty = SdErr * sqrt(1 + g' CorrInv g), where g holds forward-difference gradients of the
    ''' prediction; a parameter whose FixedBound is 0 keeps a gradient of 0.
    ''' </summary>
    Private Sub ComputeStandardError()
        If FitType.FPT.NumParms > 0 Then
            UpdatePrediction()
            LowerCI = Alpha2
            For ResidualCount = 1 To FitType.FPT.NumParms
                FitType.FPT.Gradient(ResidualCount) = 0.0
                If FitType.FPT.FixedBound(ResidualCount) <> 0.0 Then
                    UpdatePrediction()
                    LowerCI = Alpha2
                    If LowerCI <> -1.7E+308 Then
                        Tolerance = FitType.FPT.Beta(ResidualCount)
                        ' The step scales with the coefficient: DerivStep 0.001 and Beta 10 give
                        ' 0.001 * 10.001 = 0.010001.
                        StepSize = FitType.FPT.DerivStep * (Math.Abs(Tolerance) + FitType.FPT.DerivStep)
                        FitType.FPT.Beta(ResidualCount) = FitType.FPT.Beta(ResidualCount) + StepSize
                        UpdatePrediction()
                        If Alpha2 <> -1.7E+308 Then
                            FitType.FPT.Gradient(ResidualCount) = (Alpha2 - LowerCI) / StepSize
                        End If
                        ' Restoring Beta is needed; otherwise every later prediction would use the
                        ' shifted coefficient.
                        FitType.FPT.Beta(ResidualCount) = Tolerance
                    End If
                End If
            Next
            CoeffA = 1.0
            For PrintColumn = 1 To FitType.FPT.NumParms
                For ResidualCount = 1 To FitType.FPT.NumParms
                    CoeffA += FitType.FPT.Gradient(ResidualCount) * FitType.FPT.Gradient(PrintColumn) * FitType.FPT.CorrInv(PrintColumn, ResidualCount)
                Next
            Next
            Penalty = FitType.FPT.SdErr * Math.Sqrt(CoeffA)
        Else
            UpdatePrediction()
            LowerCI = Alpha2
            Penalty = FitType.FPT.SdErr
        End If
    End Sub

    Private Sub EvaluateFit()
        ' Only rows whose LastY is not -1.7E+308 are counted; CtotalSS is sum(x^2) - (sum x)^2 /
        ' n, so Xs 1, 2, 3 give 14 - 36/3 = 2.
        FitType.FPT.SSError = 0.0
        FitType.FPT.CantCompute = 0
        FitType.FPT.NumNmObs = 0
        TotalSS = 0.0
        Shrink = 0.0
        ColIndex = 1
        For ObsRow = 1 To FitType.FPT.NumObs
            ' ProgressReporter.DoEvents runs once every 50 rows during the pass.
            If ObsRow Mod 50 = 0 Then
                ProgressReporter.DoEvents()
            End If
            UpdateResidual()
            If LastY <> -1.7E+308 Then
                FitType.FPT.NumNmObs = FitType.FPT.NumNmObs + 1
                FitType.FPT.SSError = FitType.FPT.SSError + LastY * LastY
                Shrink += Xs(ObsRow)
                TotalSS += Xs(ObsRow) * Xs(ObsRow)
            End If
        Next
        ' ColIndex is reset so later UpdateResidual calls leave Scratch alone.
        ColIndex = 0
        If FitType.FPT.NumNmObs > 0 Then
            FitType.FPT.CtotalSS = TotalSS - Shrink * Shrink / FitType.FPT.NumNmObs
        End If
    End Sub
End Class
End Namespace
