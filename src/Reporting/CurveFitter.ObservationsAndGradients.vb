' Computes fitted values, residuals, error sums and bands around each prediction for a fitted
' rational model, with -1.7E+308 marking a missing value throughout. ComputeFitStatistics walks
' the observations through ProcessObservation, which gets its prediction from
' ComputeLinearPrediction, and sums the squared residuals. ComputeRowDerivatives runs ProcessRow
' per row, which uses ComputeGradient to get the prediction and its standard error, and hands the
' results to CellWriter. The methods pass values through shared class fields rather than
' arguments: AmpBuffer carries each prediction, ObsIndex picks the row being evaluated, and slot 0
' of YValues is scratch space for per-row work.
Option Strict Off
Option Explicit On
Imports System.Math


Namespace Reporting
Partial Friend NotInheritable Class CurveFitter
#Region "Early Decs"
#End Region

    ''' <summary>
    ''' Fills the residual fields for row ObsIndex. When the predictor is missing, it returns before
    ''' the DeltaVector step, so DeltaVector keeps its old value for that row.
    ''' </summary>
    Private Sub ProcessObservation()
        ModelTypeCode = 0
        If YValues(ObsIndex) = -1.7E+308 Then
            ModelTypeCode = 1
        End If
        If ModelTypeCode = 1 Then
            AmpBuffer = -1.7E+308
            PrevObserved = -1.7E+308
            ObservedValues(ObsIndex) = -1.7E+308
            WeightVector(ObsIndex) = -1.7E+308
            VectorB(ObsIndex) = -1.7E+308
            Exit Sub
        End If
        Call ComputeLinearPrediction()
        If XVals(ObsIndex) = -1.7E+308 Or AmpBuffer = -1.7E+308 Then
            PrevObserved = -1.7E+308
            WeightVector(ObsIndex) = -1.7E+308
            ObservedValues(ObsIndex) = -1.7E+308
            XStepped = -1.7E+308
        Else
            ' The residual is observed minus predicted on the raw scale. WeightVector gets
            ' predicted minus observed after YTransNo is applied, which the plots negate, and is
            ' missing if either side fails to transform.
            PrevObserved = XVals(ObsIndex) - AmpBuffer
            ObservedValues(ObsIndex) = PrevObserved
            ' XStepped reuses one field: first the transformed prediction, then the transformed
            ' observed value. Whichever it holds last is what DeltaVector receives below.
            XStepped = CurveFitRoutines.TransformValue(FitSettings.FPT.YTransNo, AmpBuffer)
            WeightVector(ObsIndex) = -1.7E+308
            If XStepped <> -1.7E+308 Then
                WeightVector(ObsIndex) = XStepped
                XStepped = CurveFitRoutines.TransformValue(FitSettings.FPT.YTransNo, XVals(ObsIndex))
                If XStepped <> -1.7E+308 Then
                    WeightVector(ObsIndex) = WeightVector(ObsIndex) - XStepped
                Else
                    WeightVector(ObsIndex) = -1.7E+308
                End If
            End If
        End If
        ' NonFixedCount is 1 only during ComputeFitStatistics's loop, so DeltaVector is filled
        ' only on that pass.
        If NonFixedCount = 1 Then
            DeltaVector(ObsIndex) = XStepped
        End If
    End Sub

    ''' <summary>
    ''' Evaluates the model as a ratio. The numerator starts at Beta(1) and takes terms whose code
    ''' in Model1 is 5 or less; the denominator starts at 1 and takes the rest. Example: Beta = (2,
    ''' 3, 0.5), a code-1 term of 4 and a code-6 term of 2 give (2 + 4*3) / (1 + 2*0.5) = 14 / 2 =
    ''' 7.
    ''' </summary>
    Private Sub ComputeLinearPrediction()
        SlopeEst = FitSettings.FPT.Beta(1)
        CurrentYMinus = 1.0#
        Dim iBadTerm As Integer = 0
        Dim dTerm As Double
        For ObsCountA = 2 To FitSettings.FPT.NumParms
            TrendIndex = ObsCountA - 1
            IterCount = FitSettings.FPT.Model1(TrendIndex)
            dTerm = GroupUpdater.EvaluateTerm(FitSettings.FPT.Inn(IterCount), YValues(ObsIndex), FitSettings.FPT.Add(IterCount), FitSettings.FPT.Mult(IterCount))
            ' A missing term doesn't stop the loop, but it makes the whole prediction missing
            ' below.
            If dTerm = -1.7E+308 Then
                iBadTerm = 1
            ElseIf IterCount <= 5 Then
                SlopeEst = SlopeEst + dTerm * FitSettings.FPT.Beta(ObsCountA)
            Else
                CurrentYMinus = CurrentYMinus + dTerm * FitSettings.FPT.Beta(ObsCountA)
            End If
        Next ObsCountA
        ' A zero denominator also yields a missing prediction rather than a division error.
        If Abs(CurrentYMinus) > 0.0# And iBadTerm = 0 Then
            AmpBuffer = SlopeEst / CurrentYMinus
        Else
            AmpBuffer = -1.7E+308
        End If
    End Sub

    ''' <summary>
    ''' Runs the per-row pass only if at least one output column index is positive. LoopStart then
    ''' becomes 1.
    ''' </summary>
    Private Sub ComputeRowDerivatives()
        LoopStart = 0
        If SaveIndex > 0 Or CheckIndex > 0 Or ResetIndex > 0 Or FixedCount > 0 Then
            LoopStart = 1

            For SectionIndexLoop = 1 To FitSettings.FPT.NumObs

                Call ProcessRow()

                ' TailValue is the transformed residual, AmpBuffer the transformed prediction,
                ' CoordX the lower band and DataMean the upper band, each passed with the row
                ' number and its own column index.
                If SaveIndex > 0 Then
                    Call CellWriter.WriteNumber(TailValue, SectionIndexLoop, SaveIndex)
                End If

                If CheckIndex > 0 Then
                    Call CellWriter.WriteNumber(AmpBuffer, SectionIndexLoop, CheckIndex)
                End If

                If FixedCount > 0 Or ResetIndex > 0 Then
                    If FixedCount > 0 Then
                        Call CellWriter.WriteNumber(CoordX, SectionIndexLoop, FixedCount)
                    End If
                    If ResetIndex > 0 Then
                        Call CellWriter.WriteNumber(DataMean, SectionIndexLoop, ResetIndex)
                    End If
                End If
            Next SectionIndexLoop

        End If

    End Sub

    ''' <summary>
    ''' Copies the row's predictor into slot 0 and points ObsIndex at it, so the evaluations inside
    ''' ComputeGradient use this row without disturbing stored rows.
    ''' </summary>
    Private Sub ProcessRow()
        ExpDecay = CurveFitRoutines.TransformValue(FitSettings.FPT.YTransNo, XVals(SectionIndexLoop))
        If YValues(SectionIndexLoop) <> -1.7E+308 Then
            ObsIndex = 0
            YValues(0) = YValues(SectionIndexLoop)
            ChiSquare = YValues(ObsIndex)
            ' Stores powers of the predictor in column 0 of HessianMatrix. Example: predictor 3
            ' with MaxPower 3 stores 9 at (2,0) and 27 at (3,0).
            For ProgressB = 2 To FitSettings.FPT.MaxPower
                ChiSquare = ChiSquare * YValues(ObsIndex)
                HessianMatrix(ProgressB, ObsIndex) = ChiSquare
            Next ProgressB

            Call ComputeGradient()
            AmpBuffer = SumPhase
            TempRes = CurveFitRoutines.TransformValue(FitSettings.FPT.XTransNo, YValues(SectionIndexLoop))

            If AmpBuffer <> -1.7E+308 Then
                ' The band is prediction ± TV * LowerBoundary, built on the raw scale before any
                ' transform.
                ResidualSum = FitSettings.FPT.TV * LowerBoundary
                DataMean = AmpBuffer + ResidualSum
                CoordX = AmpBuffer - ResidualSum
                AmpBuffer = CurveFitRoutines.TransformValue(FitSettings.FPT.YTransNo, AmpBuffer)
                CoordX = CurveFitRoutines.TransformValue(FitSettings.FPT.YTransNo, CoordX)
                DataMean = CurveFitRoutines.TransformValue(FitSettings.FPT.YTransNo, DataMean)
                ' A nonzero FitMode also applies CurveFitRoutines.BiasCorrect to all three values,
                ' using the fitted Sgm2 and LogSgm2.
                If FitMode <> 0 Then
                    AmpBuffer = CurveFitRoutines.BiasCorrect(FitSettings.FPT.YTransNo, AmpBuffer, FitSettings.FPT.Sgm2, FitSettings.FPT.LogSgm2)
                    CoordX = CurveFitRoutines.BiasCorrect(FitSettings.FPT.YTransNo, CoordX, FitSettings.FPT.Sgm2, FitSettings.FPT.LogSgm2)
                    DataMean = CurveFitRoutines.BiasCorrect(FitSettings.FPT.YTransNo, DataMean, FitSettings.FPT.Sgm2, FitSettings.FPT.LogSgm2)
                End If
                ' A transform can reverse the order of the band ends, so the swap keeps DataMean
                ' as the larger one.
                If DataMean < CoordX Then
                    MathHelper.SwapElements(DataMean, CoordX)
                End If
                If ExpDecay <> -1.7E+308 And AmpBuffer <> -1.7E+308 Then
                    TailValue = ExpDecay - AmpBuffer
                Else
                    TailValue = -1.7E+308
                End If
            Else
                TailValue = -1.7E+308
                DataMean = -1.7E+308
                CoordX = -1.7E+308
            End If
        Else
            TempRes = -1.7E+308
            DataMean = -1.7E+308
            CoordX = -1.7E+308
            TailValue = -1.7E+308
            AmpBuffer = -1.7E+308
        End If
    End Sub

    ''' <summary>
    ''' Does the same band work as ProcessRow for a value taken from FitSettings.XVals, but without
    ''' the power table, bias correction or residual. TempRes keeps the raw value.
    ''' </summary>
    Private Sub ProcessXValue()
        Dim xValue As Object = FitSettings.XVals(SectionIndexLoop)
        ' xValue is an Object, so this comparison and CDbl rely on late binding under Option
        ' Strict Off.
        If xValue <> -1.7E+308 Then
            ObsIndex = 0
            YValues(0) = CDbl(xValue)
            ChiSquare = YValues(ObsIndex)
            Call ComputeGradient()
            AmpBuffer = SumPhase
            TempRes = CDbl(xValue)
            If AmpBuffer <> -1.7E+308 Then
                ResidualSum = FitSettings.FPT.TV * LowerBoundary
                DataMean = AmpBuffer + ResidualSum
                CoordX = AmpBuffer - ResidualSum
                AmpBuffer = CurveFitRoutines.TransformValue(FitSettings.FPT.YTransNo, AmpBuffer)
                CoordX = CurveFitRoutines.TransformValue(FitSettings.FPT.YTransNo, CoordX)
                DataMean = CurveFitRoutines.TransformValue(FitSettings.FPT.YTransNo, DataMean)
                If DataMean < CoordX Then
                    MathHelper.SwapElements(DataMean, CoordX)
                End If
            Else
                DataMean = -1.7E+308
                CoordX = -1.7E+308
            End If
        Else
            TempRes = -1.7E+308
            DataMean = -1.7E+308
            CoordX = -1.7E+308
            AmpBuffer = -1.7E+308
        End If
    End Sub

	''' <summary>
	''' Forward-difference gradient of the prediction with respect to each parameter whose
	''' FixedBound is nonzero; the others keep a zero gradient. The code reads AmpBuffer after each
	''' CheckObservation call as that call's prediction.
	''' </summary>
	Private Sub ComputeGradient()
        If FitSettings.FPT.NumParms > 0 Then

            For FlagCount = 1 To FitSettings.FPT.NumParms
                FitSettings.FPT.Gradient(FlagCount) = 0.0#
                If FitSettings.FPT.FixedBound(FlagCount) <> 0.0# Then
                    Call CheckObservation()
                    SumPhase = AmpBuffer
                    If SumPhase <> -1.7E+308 Then
                        MinStep = FitSettings.FPT.Beta(FlagCount)
                        ' The step grows with the parameter's size. Example: DerivStep 0.001 and
                        ' Beta 2 give 0.001 * (2 + 0.001) = 0.002001.
                        StepSize = FitSettings.FPT.DerivStep * (Abs(MinStep) + FitSettings.FPT.DerivStep)
                        FitSettings.FPT.Beta(FlagCount) = FitSettings.FPT.Beta(FlagCount) + StepSize
                        Call CheckObservation()
                        If AmpBuffer <> -1.7E+308 Then
                            FitSettings.FPT.Gradient(FlagCount) = (AmpBuffer - SumPhase) / StepSize
                        End If
                        ' Beta is put back after the perturbed evaluation, so later evaluations
                        ' see the fitted parameters.
                        FitSettings.FPT.Beta(FlagCount) = MinStep
                    End If
                End If
            Next FlagCount

            ' ScaleFactor = 1 + g'·CorrInv·g. Multiplying SdErr by its square root gives the
            ' standard error used for the band half-width.
            ScaleFactor = 1.0#
            For TempIndexA = 1 To FitSettings.FPT.NumParms
                For FlagCount = 1 To FitSettings.FPT.NumParms
                    ScaleFactor = ScaleFactor + FitSettings.FPT.Gradient(FlagCount) * FitSettings.FPT.Gradient(TempIndexA) * FitSettings.FPT.CorrInv(TempIndexA, FlagCount)
                Next FlagCount
            Next TempIndexA
            LowerBoundary = FitSettings.FPT.SdErr * Sqrt(ScaleFactor)
        Else
            Call CheckObservation()
            SumPhase = AmpBuffer
            LowerBoundary = FitSettings.FPT.SdErr
        End If

    End Sub

    ''' <summary>
    ''' Resets the totals, then sums over rows whose residual isn't missing. NumNmObs counts those
    ''' rows, SSError sums their squared residuals, and LogRatio and TotalSsResid sum the observed
    ''' values and their squares.
    ''' </summary>
    Private Sub ComputeFitStatistics()
        FitSettings.FPT.SSError = 0.0#
        FitSettings.FPT.CantCompute = 0
        FitSettings.FPT.NumNmObs = 0
        TotalSsResid = 0.0#
        LogRatio = 0.0#
        NonFixedCount = 1

        For ObsIndex = 1 To FitSettings.FPT.NumObs
            ' Only every 50th observation calls DoEvents, which limits its cost on long loops.
            If ObsIndex Mod 50 = 0 Then
                Call ProgressReporter.DoEvents()
            End If

            Call ProcessObservation()

            If PrevObserved <> -1.7E+308 Then
                FitSettings.FPT.NumNmObs = FitSettings.FPT.NumNmObs + 1
                FitSettings.FPT.SSError = FitSettings.FPT.SSError + PrevObserved * PrevObserved
                LogRatio = LogRatio + XVals(ObsIndex)
                TotalSsResid = TotalSsResid + XVals(ObsIndex) * XVals(ObsIndex)
            End If
        Next ObsIndex
        NonFixedCount = 0

        ' CtotalSS is the corrected total sum of squares. Example: observed 1, 2, 3 give 14 -
        ' 6*6/3 = 2. With no usable rows it keeps its prior value.
        If FitSettings.FPT.NumNmObs > 0 Then
            FitSettings.FPT.CtotalSS = TotalSsResid - LogRatio * LogRatio / FitSettings.FPT.NumNmObs
        End If

    End Sub

End Class
End Namespace
