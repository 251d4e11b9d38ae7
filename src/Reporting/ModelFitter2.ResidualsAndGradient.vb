Option Strict Off
Option Explicit On


Namespace Reporting
NotInheritable Partial Friend Class ModelFitter2

#Region "Methods"
	Private Sub EnsureEvaluated()
		
		'THIS SUBROUTINE GENERATES A CHAIN RATIO MODEL FORECAST
		'FOR THE ITH OBSERVATION.
		
		If YObserved(ObservationIndex) = -1.7E+308 Then
			TotalBoundary = -1.7E+308
			Exit Sub
		End If
		
		'COMPUTE THE CHAIN RATIO EXTRAPOLATION
		
		ComputeLinearPredictor()
	End Sub
	Private Sub ComputeResidual()
		
		'THIS SUBROUTINE COMPUTES THE RATIO FIT FORECAST ERROR FOR
		'THE JTH OBSERVATION.
		
		DfRegression = 0
		
		If YObserved(ObservationIndex) = -1.7E+308 Then
			DfRegression = 1
		End If
		If DfRegression = 1 Then
			TotalBoundary = -1.7E+308
			PreviousY = -1.7E+308
			YValues(ObservationIndex) = -1.7E+308
			XValues(ObservationIndex) = -1.7E+308
			ScratchVector(ObservationIndex) = -1.7E+308
			Exit Sub
		End If
		
		ComputeLinearPredictor()
		If XData(ObservationIndex) = -1.7E+308 Or TotalBoundary = -1.7E+308 Then
			PreviousY = -1.7E+308
			XValues(ObservationIndex) = -1.7E+308
			YValues(ObservationIndex) = -1.7E+308
		Else
			PreviousY = XData(ObservationIndex) - TotalBoundary
			
			YValues(ObservationIndex) = PreviousY
			
			' XValues holds forecast minus actual back on the data's scale, the opposite sign of
			' the raw residual actual minus forecast.
			PivotValue = CurveFitRoutines.Untransform(FitParameters.FPT.YTransNo, TotalBoundary)
			XValues(ObservationIndex) = -1.7E+308
			If PivotValue <> -1.7E+308 Then
				XValues(ObservationIndex) = PivotValue
				PivotValue = CurveFitRoutines.Untransform(FitParameters.FPT.YTransNo, XData(ObservationIndex))
				If PivotValue <> -1.7E+308 Then
					XValues(ObservationIndex) = XValues(ObservationIndex) - PivotValue
				Else
					XValues(ObservationIndex) = -1.7E+308
				End If
			End If
		End If
		' PrevBeta is filled only while ComputeSummaryStatistics sets ErrorSumCount to 1.
		If ErrorSumCount = 1 Then PrevBeta(ObservationIndex) = PivotValue
	End Sub
	''' <summary>
	''' Forecast is a ratio: Beta(1) plus terms of index 5 or below form the numerator, and 1 plus
	''' the other terms form the denominator. E.g. Beta(1)=2, numerator term 1.5, denominator term
	''' 0.5 gives 3.5/1.5 = 2.333.
	''' </summary>
	Private Sub ComputeLinearPredictor()
		
		'THIS SUBROUTINE GENERATES A LOGISTIC MODEL
		'FORECAST FOR THE ITH OBSERVATION.
		UpperLimit = FitParameters.FPT.Beta(1)
		Residual = 1.0#
		Dim MissObs As Integer = 0
		For LoopMarker = 2 To FitParameters.FPT.NumParms
			BuildPassCount = LoopMarker - 1
			ConvergeCount = FitParameters.FPT.Model1(BuildPassCount)
			Dim Temp As Double = GroupUpdater.EvaluateTerm(FitParameters.FPT.Inn(ConvergeCount), YObserved(ObservationIndex), FitParameters.FPT.Add(ConvergeCount), FitParameters.FPT.Mult(ConvergeCount))
			' One missing term makes the whole forecast missing, but the loop still runs to the
			' end.
			If Temp = -1.7E+308 Then MissObs = 1 : Continue For
			'SPLIT THE INNOVATIONS VARIABLES INTO LEVEL AND GROWTH
			'COMPONENTS AND ACCUMULATE TOTALS ACCORDINGLY
			If ConvergeCount <= 5 Then
				UpperLimit = UpperLimit + Temp * FitParameters.FPT.Beta(LoopMarker)
			Else
				Residual = Residual + Temp * FitParameters.FPT.Beta(LoopMarker)
			End If
		Next

		' A zero denominator also yields the missing value -1.7E+308 rather than a division error.
		If System.Math.Abs(Residual) > 0.0# And MissObs = 0 Then
			TotalBoundary = UpperLimit / Residual
		Else
			TotalBoundary = -1.7E+308
		End If
	End Sub
	Private Sub ComputeSeriesValues()
		
		'THIS SUBROUTINE COMPUTES THE CHAIN RATIO FORECAST
		'VARIANCE ESTIMATE IF THE CONFIDENCE INTERVAL OR PERCENT
		'ERROR ESTIMATES ARE REQUESTED FROM THE USER.
		
		RowsUsed = 0

		' Each positive index selects an output column. If all are zero, nothing is computed or
		' written.
		If ParamsRemoved > 0 Or MaxRows > 0 Or SignalIndex > 0 Or ColumnCountB > 0 Then
			RowsUsed = 1
			For ConfigFlag = 1 To FitParameters.FPT.NumObs
				ComputeSeriesStep()
				If ParamsRemoved > 0 Then
					CellWriter.WriteNumber(SecondaryTolerance, ConfigFlag, ParamsRemoved)
				End If
				If MaxRows > 0 Then
					CellWriter.WriteNumber(TotalBoundary, ConfigFlag, MaxRows)
				End If
				If ColumnCountB > 0 Or SignalIndex > 0 Then
					If ColumnCountB > 0 Then
						CellWriter.WriteNumber(LambdaInit, ConfigFlag, ColumnCountB)
					End If
					If SignalIndex > 0 Then
						CellWriter.WriteNumber(ErrorAdjust, ConfigFlag, SignalIndex)
					End If
				End If
			Next
		End If
	End Sub
	Private Sub ComputeSeriesStep()
		
		'THIS SUBROUTINE CALCULATES THE VARIANCE FOR THE ITH
		'OBSERVATION FROM A CHAIN RATIO DEVELOPMENT CURVE
		'FORECAST
		
		TempValue = CurveFitRoutines.Untransform(FitParameters.FPT.YTransNo, XData(ConfigFlag))
		
		If YObserved(ConfigFlag) <> -1.7E+308 Then
			' Slot 0 is overwritten with this row's value because the evaluation routines read
			' YObserved(ObservationIndex). ObservationIndex is left at 0 afterwards.
			ObservationIndex = 0
			YObserved(0) = YObserved(ConfigFlag)
			Sigma = YObserved(ObservationIndex)
			For PanelRow = 2 To FitParameters.FPT.MaxPower
				Sigma = Sigma * YObserved(ObservationIndex)
				CorrelationMatrix(PanelRow, ObservationIndex) = Sigma
			Next

			ComputeGradient()

			TotalBoundary = MeanY

			'COMPUTE 100(1-ALPHA)% CONFIDENCE INTERVAL

			ValueAccum = CurveFitRoutines.TransformValue(FitParameters.FPT.XTransNo, YObserved(ConfigFlag))

			If TotalBoundary <> -1.7E+308 Then

				' The half-width is TV times the forecast standard error. E.g. TV 2 and 0.5 give
				' ±1 around the forecast.
				SumWeights = FitParameters.FPT.TV * RelativeChange
				ErrorAdjust = TotalBoundary + SumWeights
				LambdaInit = TotalBoundary - SumWeights
				TotalBoundary = CurveFitRoutines.Untransform(FitParameters.FPT.YTransNo, TotalBoundary)
				LambdaInit = CurveFitRoutines.Untransform(FitParameters.FPT.YTransNo, LambdaInit)
				ErrorAdjust = CurveFitRoutines.Untransform(FitParameters.FPT.YTransNo, ErrorAdjust)
				If TermIndex <> 0 Then
					TotalBoundary = CurveFitRoutines.CorrectBias(FitParameters.FPT.YTransNo, TotalBoundary, FitParameters.FPT.Sgm2, FitParameters.FPT.LogSgm2)
					LambdaInit = CurveFitRoutines.CorrectBias(FitParameters.FPT.YTransNo, LambdaInit, FitParameters.FPT.Sgm2, FitParameters.FPT.LogSgm2)
					ErrorAdjust = CurveFitRoutines.CorrectBias(FitParameters.FPT.YTransNo, ErrorAdjust, FitParameters.FPT.Sgm2, FitParameters.FPT.LogSgm2)
				End If

				' The transform or bias correction may reverse the order, so swap to keep
				' ErrorAdjust as the upper limit.
				If ErrorAdjust < LambdaInit Then
					MathHelper.SwapElements(ErrorAdjust, LambdaInit)
				End If

				If TempValue <> -1.7E+308 And TotalBoundary <> -1.7E+308 Then
					SecondaryTolerance = TempValue - TotalBoundary
				Else
					SecondaryTolerance = -1.7E+308
				End If
			Else
				SecondaryTolerance = -1.7E+308
				ErrorAdjust = -1.7E+308
				LambdaInit = -1.7E+308
			End If
		Else
			ValueAccum = -1.7E+308
			ErrorAdjust = -1.7E+308
			LambdaInit = -1.7E+308
			SecondaryTolerance = -1.7E+308
			TotalBoundary = -1.7E+308
		End If
	End Sub
	Private Sub ComputeGradient()
		
		'THIS SUBROUTINE REESTIMATES THE DERIVATIVES OF THE EXTRAPOLATE
		'WITH RESPECT TO THE STATE COMPONENTS 1 TO NUMPRMS.
		
		'Compute and save derivatives of extrapolate
		
		If FitParameters.FPT.NumParms <= 0 Then
			EnsureEvaluated()
			MeanY = TotalBoundary
			RelativeChange = FitParameters.FPT.SdErr
			Exit Sub
		End If
		
		EnsureEvaluated()
		MeanY = TotalBoundary
		For SpareIndex = 1 To FitParameters.FPT.NumParms
			FitParameters.FPT.Gradient(SpareIndex) = 0.0#
			' Parameters whose FixedBound is zero keep a zero gradient, so they add nothing to the
			' variance.
			If FitParameters.FPT.FixedBound(SpareIndex) = 0.0# Then Continue For
			EnsureEvaluated()
			MeanY = TotalBoundary

			If MeanY = -1.7E+308 Then Continue For
			ScaledFactor = FitParameters.FPT.Beta(SpareIndex)
			' The step grows with the coefficient's size and never reaches zero. E.g. DerivStep
			' 0.001 and Beta 2 gives 0.002001.
			StepDelta = FitParameters.FPT.DerivStep * (System.Math.Abs(ScaledFactor) + FitParameters.FPT.DerivStep)
			FitParameters.FPT.Beta(SpareIndex) = FitParameters.FPT.Beta(SpareIndex) + StepDelta
			EnsureEvaluated()
			If TotalBoundary <> -1.7E+308 Then FitParameters.FPT.Gradient(SpareIndex) = (TotalBoundary - MeanY) / StepDelta
			' Beta must be restored before the next parameter is perturbed, or later gradients
			' would be taken at a shifted point.
			FitParameters.FPT.Beta(SpareIndex) = ScaledFactor
		Next 
		
		'Compute estimated variance of extrapolate
		
		Offset = 1.0#
		' Offset = 1 + g'·CorrInv·g. The leading 1 keeps the observation's own error, so
		' RelativeChange is never below SdErr when that quadratic form is non-negative.
		For SolutionFlag = 1 To FitParameters.FPT.NumParms
			For SpareIndex = 1 To FitParameters.FPT.NumParms
				Offset = Offset + FitParameters.FPT.Gradient(SpareIndex) * FitParameters.FPT.Gradient(SolutionFlag) * FitParameters.FPT.CorrInv(SolutionFlag, SpareIndex)
			Next SpareIndex
		Next SolutionFlag
		
		RelativeChange = FitParameters.FPT.SdErr * System.Math.Sqrt(Offset)

	End Sub
	Private Sub ComputeSummaryStatistics()
		
		'THIS SUBROUTINE COMPUTES THE CHAIN RATIO SUM OF SQUARES
		'ERROR OF FIT SUM.
		
		FitParameters.FPT.SSError = 0.0#
		FitParameters.FPT.CantCompute = 0
		FitParameters.FPT.NumNmObs = 0
		TotalSS = 0.0#
		Threshold = 0.0#
		
		ErrorSumCount = 1
		For ObservationIndex = 1 To FitParameters.FPT.NumObs
			' Every 50 rows the UI gets a chance to process events during long runs.
			If ObservationIndex Mod 50 = 0 Then ProgressReporter.DoEvents()
			ComputeResidual()
			If PreviousY <> -1.7E+308 Then
				FitParameters.FPT.NumNmObs = FitParameters.FPT.NumNmObs + 1
				FitParameters.FPT.SSError = FitParameters.FPT.SSError + PreviousY * PreviousY
				Threshold = Threshold + XData(ObservationIndex)
				TotalSS = TotalSS + XData(ObservationIndex) * XData(ObservationIndex)
			End If
		Next

		ErrorSumCount = 0
		
		If FitParameters.FPT.NumNmObs <= 0 Then Exit Sub
		
		'COMPUTE THE TOTAL SUM OF SQUARES ONLY IF THE NUMBER OF
		'ACTUAL OBSERVATIONS IS > 0.

		FitParameters.FPT.CtotalSS = TotalSS - Threshold * Threshold / FitParameters.FPT.NumNmObs
	End Sub
#End Region
End Class
End Namespace
