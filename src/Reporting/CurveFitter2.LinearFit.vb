' Fits a linear least-squares model. Its response comes from Xs, and each observation's predictor
' columns are built from Observed, Terms and the response, following the codes in
' FitType.FPT.Model1. FitLinearModel makes one pass to accumulate means and centered
' cross-products, then solves the centered normal equations by elimination and back substitution,
' leaving the intercept in Beta(0). Fit runs it and, if no error message is set, moves the
' coefficients up one index and sets default bounds. LoadData sets FitType.FPT.NumObs, which
' bounds the observation loop.
Namespace Reporting
Partial Friend NotInheritable Class CurveFitter2

	Private Sub FitLinearModel()

		ParamDim = TermCount + 1
		' Packed lower-triangle size p(p+1)/2; with TermCount 2, ParamDim is 3 and the length is
		' 6.
		HessianLength = CInt(ParamDim * (ParamDim - 1) / 2 + ParamDim)
		ReDim Hessian(HessianLength)
		ReDim Delta(ParamDim)
		ActiveCount = 0
		ObsSum = 0
		ReDim ModelValues(ParamDim)

		For ObsIndex = 1 To FitType.FPT.NumObs
			If ObsIndex Mod 50 = 0 Then
				ProgressReporter.DoEvents()
			End If
			XValue = Xs(ObsIndex)
			CurrentX = Observed(ObsIndex)
			' -1.7E+308 marks a missing value; a row missing either value gets the sentinel in its
			' last slot and is left out of the sums.
			If Not (CurrentX = -1.7E+308) And Not (XValue = -1.7E+308) Then
				For StepIndex = 1 To TermCount
					' Codes 1 to 5 take Observed or a Terms row directly; codes 6 to 10 multiply
					' the same source by the response XValue.
					Select Case FitType.FPT.Model1(StepIndex)
						Case 1
							ModelValues(StepIndex) = CurrentX
						Case 2
							ModelValues(StepIndex) = Terms(2, ObsIndex)
						Case 3
							ModelValues(StepIndex) = Terms(3, ObsIndex)
						Case 4
							ModelValues(StepIndex) = Terms(4, ObsIndex)
						Case 5
							ModelValues(StepIndex) = Terms(5, ObsIndex)
						Case 6
							ModelValues(StepIndex) = XValue * CurrentX
						Case 7
							ModelValues(StepIndex) = XValue * Terms(2, ObsIndex)
						Case 8
							ModelValues(StepIndex) = XValue * Terms(3, ObsIndex)
						Case 9
							ModelValues(StepIndex) = XValue * Terms(4, ObsIndex)
						Case 10
							ModelValues(StepIndex) = XValue * Terms(5, ObsIndex)
					End Select
				Next StepIndex
				' The response sits in the last slot, so the last row of the packed matrix holds
				' its cross-products with each predictor.
				ModelValues(ParamDim) = XValue
			Else
				ModelValues(ParamDim) = -1.7E+308
			End If
			If ModelValues(ParamDim) <> -1.7E+308 Then
				ActiveCount = ActiveCount + 1
				ObsSum += 1
				' Running update of means (Delta) and centered cross-products (Hessian): each new
				' row adds (n-1)/n times the product of its deviations from the old means. For one
				' column with values 2 then 4, the mean becomes 2, then the sum gains 1*(4-2)=2
				' and the mean becomes 3.
				For StepIndex = 1 To ParamDim
					Residual = ModelValues(StepIndex)
					If ActiveCount > 1 Then
						ScaledStep = (Residual - Delta(StepIndex)) / ObsSum
						Correction = (ObsSum - 1) * ScaledStep
						' Delta(MatrixRow) is still the old mean here because each mean is updated
						' only after its inner loop.
						For MatrixRow = StepIndex To ParamDim
							FlatIndex = CurveFitRoutines.PackedIndex(MatrixRow, StepIndex)
							Hessian(FlatIndex) += Correction * (ModelValues(MatrixRow) - Delta(MatrixRow))
						Next MatrixRow
					Else
						ScaledStep = (Residual - Delta(StepIndex)) / ObsSum
					End If
					Delta(StepIndex) += ScaledStep
				Next StepIndex
			End If
		Next ObsIndex
		ProgressReporter.DoEvents()

		ActiveTerms = ActiveCount
		ParamDim = TermCount + 1
		ReDim FitType.FPT.Beta(ParamDim)
		ReDim FitType.FPT.Gradient(HessianLength)
		ReDim Variance(ParamDim)
		ParamTotal = CurveFitRoutines.PackedIndex(ParamDim, ParamDim)

		For StepIndex = 1 To ParamDim
			' A diagonal below Azero means a column with no spread among the used rows, so the fit
			' stops and names that column's index.
			If Hessian(CurveFitRoutines.PackedIndex(StepIndex, StepIndex)) < FitType.FPT.Azero Then
				ErrorMessage = StringTable.GetString(919419) & CStr(StepIndex) & StringTable.GetString(924508)
				Exit Sub
			End If
		Next StepIndex
		ProgressReporter.DoEvents()

		' Elimination works on the copy in Gradient, leaving Hessian with the raw sums.
		For StepIndex = 0 To ParamTotal
			FitType.FPT.Gradient(StepIndex) = Hessian(StepIndex)
		Next StepIndex
		ProgressReporter.DoEvents()

		ParamCountCheck = CurveFitRoutines.PackedIndex(ParamDim, ParamDim)
		' Fewer usable rows than parameters cannot determine the fit.
		If ActiveCount < TermCount + 1 Then
			ErrorMessage = StringTable.GetString(814469)
			Exit Sub
		End If

		'PerformForwardSweep
		For ParamIndex = 2 To ParamDim
			' Column ParamIndex is reduced by each earlier pivot column in turn; a pivot at or
			' below Azero is zeroed and contributes a factor of 0.
			PrevIndex = ParamIndex - 1
			For ObsIndex = 1 To PrevIndex
				DiagIndex = CurveFitRoutines.PackedIndex(ObsIndex, ObsIndex)
				If FitType.FPT.Gradient(DiagIndex) <= FitType.FPT.Azero Then
					FitType.FPT.Gradient(DiagIndex) = 0
					StepFactor = 0
				Else
					PivotParam = CurveFitRoutines.PackedIndex(ParamIndex, ObsIndex)
					StepFactor = FitType.FPT.Gradient(PivotParam) / FitType.FPT.Gradient(DiagIndex)
				End If
				' Only entries at or below the diagonal are stored, so the update runs down the
				' column from row ParamIndex.
				For StepIndex = ParamIndex To ParamDim
					FlatIndex = CurveFitRoutines.PackedIndex(StepIndex, ParamIndex)
					PivotIndex = CurveFitRoutines.PackedIndex(StepIndex, ObsIndex)
					FitType.FPT.Gradient(FlatIndex) = FitType.FPT.Gradient(FlatIndex) - FitType.FPT.Gradient(PivotIndex) * StepFactor
				Next StepIndex
			Next ObsIndex
		Next ParamIndex
		ProgressReporter.DoEvents()

		'PerformBackwardSweep
		For StepIndex = TermCount To 1 Step -1
			' Back substitution from the last predictor upward: each coefficient is the reduced
			' response entry over its pivot, minus the later, already solved coefficients weighted
			' by their reduced entries. A pivot at or below Azero gives 0.
			RowIndex = CurveFitRoutines.PackedIndex(StepIndex, StepIndex)
			FitType.FPT.Beta(StepIndex) = 0
			If FitType.FPT.Gradient(RowIndex) <= FitType.FPT.Azero Then
				FitType.FPT.Gradient(RowIndex) = 0
			Else
				FitType.FPT.Beta(StepIndex) = FitType.FPT.Gradient(CurveFitRoutines.PackedIndex(ParamDim, StepIndex)) / FitType.FPT.Gradient(RowIndex)
				If StepIndex <> TermCount Then
					NextIndex = StepIndex + 1
					For ParamIndex = NextIndex To TermCount
						FitType.FPT.Beta(StepIndex) = FitType.FPT.Beta(StepIndex) - FitType.FPT.Beta(ParamIndex) * FitType.FPT.Gradient(CurveFitRoutines.PackedIndex(ParamIndex, StepIndex)) / FitType.FPT.Gradient(RowIndex)
					Next ParamIndex
				End If
			End If
		Next StepIndex
		ProgressReporter.DoEvents()
		' The intercept is the response mean minus each predictor mean times its slope; for means
		' 3 and 7 and slope 2, Beta(0) = 7 - 3*2 = 1.
		FitType.FPT.Beta(0) = Delta(ParamDim)

		'Check_Final_Coefficient
		For StepIndex = 1 To TermCount
			If Math.Abs(FitType.FPT.Beta(StepIndex)) < FitType.FPT.Azero Then
				FitType.FPT.Beta(StepIndex) = 0
			End If
			FitType.FPT.Beta(0) = FitType.FPT.Beta(0) - Delta(StepIndex) * FitType.FPT.Beta(StepIndex)
		Next StepIndex
		If Math.Abs(FitType.FPT.Beta(0)) < FitType.FPT.Azero Then
			FitType.FPT.Beta(0) = 0
		End If

		'End_Sweeps_on_the_Yvariable_Column
		ReDim Hessian(0)
		' The work arrays are shrunk once the coefficients are in Beta.
		ReDim Delta(0)
		ReDim FitType.FPT.Gradient(0)

		ProgressReporter.DoEvents()

	End Sub

	Private Sub Fit()
		FitLinearModel()
		' Any non-empty ErrorMessage, including one set before this call, stops here with Beta
		' unshifted.
		If Len(ErrorMessage) > 0 Then
			Exit Sub
		End If
		FitType.FPT.NumParms = TermCount + 1
		InitializeBounds()
		' Copies run top-down so each Beta(k-1) is read before being overwritten; afterward
		' Beta(1) holds the intercept. Coefficients whose Model1 code exceeds 5, the terms
		' multiplied by the response, change sign.
		For StepIndex = FitType.FPT.NumParms To 1 Step -1
			FitType.FPT.Beta(StepIndex) = FitType.FPT.Beta(StepIndex - 1)
			If FitType.FPT.Model1(StepIndex - 1) > 5 Then
				FitType.FPT.Beta(StepIndex) = -FitType.FPT.Beta(StepIndex)
			End If
		Next StepIndex
		FitType.FPT.Beta(0) = 0
	End Sub

	'Set Parameters and FixedBounds 
	Private Sub InitializeBounds()
		' Each parameter gets bounds of -1.0E+119 and 1.0E+119 and a FixedBound flag of 1.
		For StepIndex = 1 To FitType.FPT.NumParms
			PreviousBeta(StepIndex) = -1.0E+119
			UpperTrial(StepIndex) = 1.0E+119
			FitType.FPT.FixedBound(StepIndex) = 1
		Next StepIndex
	End Sub

	Private Sub OnReset()

	End Sub

	'Storing the Column Numbers of the Variables For given model
	Private Sub LoadData()

		'Vector of ValidColumns Identifiers
		ColumnStart = 2
		ReDim ValueSet(ColumnStart)
		ValueSet(1).VarNo = ParamLow
		ValueSet(2).VarNo = LabelIndex

		' ColumnIndex ends as the largest observation count among the columns in ValueSet and
		' becomes NumObs.
		RowCount = CellWriter.GetCount()
		ColumnIndex = CellWriter.CountObservations(LabelIndex, RowCount)

		For StepIndex = 1 To ColumnStart
			ObservationsUsed = CellWriter.CountObservations(ValueSet(StepIndex).VarNo, RowCount)
			If (ObservationsUsed > ColumnIndex) Then ColumnIndex = ObservationsUsed
		Next StepIndex

		NonZeroCount = 1
		ReDim ModelFlags(NonZeroCount)

		NonZeroCount = 0
		'regression x-variable is in the first column of the X matrix
		ModelFlags(1) = ParamLow
		ParamLow = ModelFlags(1)

		FitType.FPT.LabX = ReportSettings.Columns(ParamLow)

		FitType.FPT.NumObs = ColumnIndex

		' At least two observations are required.
		If (FitType.FPT.NumObs < 2) Then
			ErrorMessage = StringTable.GetString(924684)
			Exit Sub
		End If

	End Sub

End Class
End Namespace
