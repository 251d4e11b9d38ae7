' Fits a linear least-squares model in which each parameter's column is a product of powers of up
' to four active predictor values, optionally multiplied by the response, and then writes the
' fitted values into the model label text. CountObservations sets PlotParms.NumObs, which bounds
' the observation pass in SolveLeastSquares. That pass keeps running means and a packed triangular
' matrix of centered cross-products, which are then eliminated and back-substituted.
' BuildPlotLabels reads Solution, so it relies on SolveLeastSquares having filled it first.
Namespace Reporting
Partial Friend NotInheritable Class RegressionEngine
	Private Sub BuildPlotLabels()
		For LoopIndex = 1 To PlotParms.NumParms
			' Converting through Single when DecimalPlaces is 2 drops precision, so the value
			' inserted into the label has fewer digits.
			If DecimalPlaces = 2 Then
				PlotParms.Mdl = ValueFormatter.ResolveLabel(0, PlotParms.Mdl, _
				 StringTable.GetString(37189) & ParmNames(LoopIndex) & StringTable.GetString(36888), _
				 StringTable.GetString(37189) & CStr(CSng(Solution(LoopIndex))) & StringTable.GetString(36888))
			Else
				PlotParms.Mdl = ValueFormatter.ResolveLabel(0, PlotParms.Mdl, _
				 StringTable.GetString(37189) & ParmNames(LoopIndex) & StringTable.GetString(36888), _
				 StringTable.GetString(37189) & CStr(Solution(LoopIndex)) & StringTable.GetString(36888))
			End If
		Next
		' Chr(84 + LoopIndex) gives the placeholders "U" to "X" for predictors 1 to 4. Only active
		' predictors are replaced, and a transform number of 6 inserts its label without the
		' delimiters.
		For LoopIndex = 1 To 4
			If ActiveFlags(LoopIndex) > 0 Then
				If PlotParms.Xtransnos(LoopIndex) = 6 Then
					PlotParms.Mdl = ValueFormatter.ResolveLabel(0, PlotParms.Mdl, _
					 CStr(Chr(84 + LoopIndex)), PlotParms.LabTranXs(LoopIndex))
				Else
					PlotParms.Mdl = ValueFormatter.ResolveLabel(0, PlotParms.Mdl, _
					 CStr(Chr(84 + LoopIndex)), _
					 StringTable.GetString(37189) & PlotParms.LabTranXs(LoopIndex) & StringTable.GetString(36888))
				End If
			End If
		Next
		PlotParms.Mdl = ValueFormatter.ResolveLabel(0, PlotParms.Mdl, _
		 StringTable.GetString(924496), StringTable.GetString(924503))
	End Sub
	Private Sub SolveLeastSquares()
		' This is the size of a packed triangle, n(n+1)/2. For example, 4 parameters give 6 + 4 =
		' 10 entries.
		PackedSize = (PlotParms.NumParms * (PlotParms.NumParms - 1)) / 2 + PlotParms.NumParms
		ReDim InformationMatrix(PackedSize)
		ReDim Mean(PlotParms.NumParms)
		ValidCount = 0
		Weight = 0.0#
		ReDim Products(PlotParms.NumParms)
		For ObsIndex = 1 To PlotParms.NumObs
			' Yields to the UI every 50 observations so a long pass stays responsive.
			If ObsIndex Mod 50 = 0 Then
				ProgressReporter.DoEvents()
			End If
			If ActiveFlags(1) > 0 Then Values(1) = OpenX(ObsIndex)
			If ActiveFlags(2) > 0 Then Values(2) = Cov2(ObsIndex)
			If ActiveFlags(3) > 0 Then Values(3) = GammaB(ObsIndex)
			If ActiveFlags(4) > 0 Then Values(4) = Theta(ObsIndex)
			Values(5) = Responses(ObsIndex)
			If StatusFlags(ObsIndex) = 0 Then
				For LoopIndex = 1 To LastParm
					Products(LoopIndex) = 1.0#
					For RowLoop = 1 To 4
						' The magnitude of the pattern entry is the power, so a negative entry
						' raises to the same power as a positive one. A power of 1 skips the ^
						' operator, and 0 leaves the value out.
						Sign = Math.Abs(SignPattern(RowLoop, LoopIndex))
						If Sign = 1 Then
							Products(LoopIndex) = Products(LoopIndex) * Values(RowLoop)
						ElseIf Sign <> 0 Then
							Products(LoopIndex) = Products(LoopIndex) * Values(RowLoop) ^ Sign
						End If
					Next
					' Row 0 of SignPattern marks terms that are also multiplied by the response.
					If SignPattern(0, LoopIndex) <> 0 Then
						Products(LoopIndex) = Products(LoopIndex) * Values(5)
					End If
				Next
				Products(PlotParms.NumParms) = Values(5)
			Else
				' A rejected row gets a sentinel in the response slot, so the test below skips it.
				Products(PlotParms.NumParms) = -1.7E+308
			End If
			If Products(PlotParms.NumParms) <> -1.7E+308 Then
				ValidCount += 1
				Weight += 1
				For LoopIndex = 1 To PlotParms.NumParms
					CurrentValue = Products(LoopIndex)
					' Inner means are still the old ones, so each entry gains (w-1)/w·dx·dy. For x
					' = 1 then 3: the mean is 1, then delta = 1, Step = 1, and the entry becomes
					' 2, the sum of squared deviations about 2.
					If ValidCount > 1 Then
						StepDelta = (CurrentValue - Mean(LoopIndex)) / Weight
						[Step] = (Weight - 1.0#) * StepDelta
						For InnerIndex = LoopIndex To PlotParms.NumParms
							RowIdx = CurveFitRoutines.PackedIndex(InnerIndex, LoopIndex)
							InformationMatrix(RowIdx) = InformationMatrix(RowIdx) + [Step] * (Products(InnerIndex) - Mean(InnerIndex))
						Next
					Else
						StepDelta = (CurrentValue - Mean(LoopIndex)) / Weight
					End If
					Mean(LoopIndex) = Mean(LoopIndex) + StepDelta
				Next
			End If
		Next
		SavedValidCount = ValidCount
		ProgressReporter.DoEvents()
		ReDim Solution(PlotParms.NumParms)
		ReDim Gradient(PackedSize)
		ReDim Scratch(PlotParms.NumParms)
		ReducedRank = CurveFitRoutines.PackedIndex(PlotParms.NumParms, PlotParms.NumParms)
		For LoopIndex = 1 To PlotParms.NumParms
			' A near-zero diagonal means that column has no spread, so the fit stops with Solution
			' still all zero.
			If InformationMatrix(CurveFitRoutines.PackedIndex(LoopIndex, LoopIndex)) < PlotParms.Azero Then
				ErrorMessage = StringTable.GetString(919419) & CStr(LoopIndex) & StringTable.GetString(924508)
				Exit Sub
			End If
		Next
		ProgressReporter.DoEvents()
		' Works on a copy so that elimination leaves InformationMatrix intact.
		For LoopIndex = 0 To ReducedRank
			Gradient(LoopIndex) = InformationMatrix(LoopIndex)
		Next
		RankCheck = CurveFitRoutines.PackedIndex(PlotParms.NumParms, PlotParms.NumParms)
		' An intercept plus LastParm coefficients needs at least LastParm + 1 usable rows.
		If ValidCount < LastParm + 1 Then
			ErrorMessage = StringTable.GetString(814469)
			Exit Sub
		End If
		' Gaussian elimination on the packed triangle also reduces the response row. A pivot at or
		' below Azero is zeroed so its column drops out.
		For ParmIndex = 2 To PlotParms.NumParms
			PrevParm = ParmIndex - 1
			For CurCol = 1 To PrevParm
				DiagIndex = CurveFitRoutines.PackedIndex(CurCol, CurCol)
				If Gradient(DiagIndex) <= PlotParms.Azero Then
					Gradient(DiagIndex) = 0.0#
					Pivot = 0.0#
				Else
					PivotRow = CurveFitRoutines.PackedIndex(ParmIndex, CurCol)
					Pivot = Gradient(PivotRow) / Gradient(DiagIndex)
				End If
				For LoopIndex = ParmIndex To PlotParms.NumParms
					RowIdx = CurveFitRoutines.PackedIndex(LoopIndex, ParmIndex)
					ColIdx = CurveFitRoutines.PackedIndex(LoopIndex, CurCol)
					Gradient(RowIdx) = Gradient(RowIdx) - Gradient(ColIdx) * Pivot
				Next
			Next
		Next
		ProgressReporter.DoEvents()
		' Back-substitution runs from the last parameter down. A coefficient whose pivot vanished
		' stays 0.
		For LoopIndex = LastParm To 1 Step -1
			PivotIndex = CurveFitRoutines.PackedIndex(LoopIndex, LoopIndex)
			Solution(LoopIndex) = 0.0#
			If Gradient(PivotIndex) <= PlotParms.Azero Then
				Gradient(PivotIndex) = 0.0#
			Else
				Solution(LoopIndex) = Gradient(CurveFitRoutines.PackedIndex(PlotParms.NumParms, LoopIndex)) / Gradient(PivotIndex)
				If LoopIndex <> LastParm Then
					NextIndex = LoopIndex + 1
					For ParmIndex = NextIndex To LastParm
						Solution(LoopIndex) = Solution(LoopIndex) - Solution(ParmIndex) * Gradient(CurveFitRoutines.PackedIndex(ParmIndex, LoopIndex)) / Gradient(PivotIndex)
					Next
				End If
			End If
		Next
		ProgressReporter.DoEvents()
		' Because the fit used centered data, the intercept is the response mean minus each
		' predictor mean times its coefficient. Tiny values are snapped to 0.
		Solution(0) = Mean(PlotParms.NumParms)
		For LoopIndex = 1 To LastParm
			If Math.Abs(Solution(LoopIndex)) < PlotParms.Azero Then
				Solution(LoopIndex) = 0.0#
			End If
			Solution(0) = Solution(0) - Mean(LoopIndex) * Solution(LoopIndex)
		Next
		If Math.Abs(Solution(0)) < PlotParms.Azero Then
			Solution(0) = 0.0#
		End If
		' Frees the work arrays and keeps Solution for BuildPlotLabels.
		ReDim InformationMatrix(0)
		ReDim Mean(0)
		ReDim Gradient(0)
	End Sub
	''' <summary>
	''' Takes the largest observation count among the MaxIter variable and each listed variable, and
	''' rejects fewer than 2.
	''' </summary>
	Private Sub CountObservations()
		Mode2 = CellWriter.GetCount()
		BlockSize = CellWriter.CountObservations(MaxIter, Mode2)
		For LoopIndex = 1 To ObsCount
			Stage = CellWriter.CountObservations(ValueTypes(LoopIndex).VarNo, Mode2)
			If Stage > BlockSize Then BlockSize = Stage
		Next
		PlotParms.NumObs = BlockSize
		If PlotParms.NumObs < 2 Then
			ErrorMessage = StringTable.GetString(924684)
			Exit Sub
		End If
	End Sub
End Class
End Namespace
