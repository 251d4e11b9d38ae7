Namespace Reporting
Partial Friend NotInheritable Class ModelFitter2

	Private Sub RunNonlinearFit()
		ParamStep = 10
		' Packed lower-triangle size for the normal-equations matrix. For example, 4 parameters
		' give 4*5/2 = 10 cells.
		FitParameters.FPT.NM = CInt((FitParameters.FPT.NumParms * (FitParameters.FPT.NumParms + 1)) / 2)
		GradientVector = New Double(FitParameters.FPT.NM) {}
		PriorSolution = New Double(FitParameters.FPT.NM) {}
		Direction = New Double(FitParameters.FPT.NumParms) {}
		FitParameters.FPT.Gradient = New Double(FitParameters.FPT.NumParms) {}
		JacobianColumn = New Double(FitParameters.FPT.NumParms) {}
		Me.ComputeSummaryStatistics()
		' The fit needs at least as many non-missing rows as parameters.
		If (FitParameters.FPT.NumNmObs < FitParameters.FPT.NumParms) Then
			'****************************************************************************
			'Number of non-missing rows of data is less than the number of parameters.
			'****************************************************************************
			ErrorMessage = ReportSettings.MessageTexts(588)
			Exit Sub
		End If
		'Loop through the Marquardt procedure until convergence
		Do
			' Each new iteration rescales Lambda by LambdaIncrease/LambdaDecrease. Each failed
			' step below multiplies it by LambdaDecrease.
			Lambda = (LambdaIncrease * Lambda) / LambdaDecrease
			ProgressReporter.DoEvents()
			' Holds the error at the accepted parameters, which is the baseline for the
			' improvement test.
			FitParameters.FPT.SumSquares = FitParameters.FPT.SSError
			If VerboseLevel = 1 Then
				'Print iteration output (Iteration #, Sum of Squares Error, Lambda, Values of parameters.
				Dim shownBeta(4) As Double
				For ParamIndex = 1 To FitParameters.FPT.NumParms
					If ParamIndex <= 4 Then shownBeta(ParamIndex) = FitParameters.FPT.Beta(ParamIndex)
				Next
				ReportPrinter.WriteRow(IterationCount, OutputMode, FitParameters.FPT.SumSquares, OutputMode, Lambda, OutputMode, shownBeta(1), OutputMode, shownBeta(2), OutputMode, shownBeta(3), OutputMode, shownBeta(4), OutputMode, ReportWriter)
			End If
			'Compute Gradient Vector and Information Matrix.......
			FitParameters.FPT.Gradient = New Double(FitParameters.FPT.NumParms) {}
			GradientVector = New Double(FitParameters.FPT.NM) {}
			ErrorSumCount = 0
			For ObservationIndex = 1 To FitParameters.FPT.NumObs
				If ObservationIndex Mod 100 = 0 Then
					ProgressReporter.DoEvents()
				End If
				ComputeResidual()
			Next
			FitParameters.FPT.DerivStep = ParamStep * Math.Sqrt(Epsilon)
			For ObservationIndex = 1 To FitParameters.FPT.NumObs
				'Display rows read in (every 50).......
				If ObservationIndex Mod 50 = 0 Then
					ProgressReporter.DoEvents()
				End If
				CurrentY = YValues(ObservationIndex)
				CurrentX = XValues(ObservationIndex)
				For BoundIndex = 1 To FitParameters.FPT.NumParms
					' A FixedBound of zero excludes the parameter, so no derivative is taken and
					' it is never updated.
					If FitParameters.FPT.FixedBound(BoundIndex) <> 0.0# Then
						'Move one parameter value into temporary variable...
						SavedBeta = FitParameters.FPT.Beta(BoundIndex)
						' The step is relative to the parameter's size. For example, with
						' DerivStep 1E-7 and Beta 2, the step is about 2E-7.
						StepDelta = FitParameters.FPT.DerivStep * (Math.Abs(SavedBeta) + FitParameters.FPT.DerivStep)
						'Add step to parameter...
						FitParameters.FPT.Beta(BoundIndex) = FitParameters.FPT.Beta(BoundIndex) + StepDelta
						'Recompute the function with the new value of this parameter...
						ComputeResidual()
						' -1.7E+308 marks a missing value.
						If YValues(ObservationIndex) <> -1.7E+308 And _
						 CurrentY <> -1.7E+308 Then
							JacobianColumn(BoundIndex) = (CurrentY - PreviousY) / StepDelta
						End If
						'Restore parameter to original value
						FitParameters.FPT.Beta(BoundIndex) = SavedBeta
					End If
				Next
				'Save last value of f(X)
				PreviousY = CurrentY
				'Save last value of f(X)
				YValues(ObservationIndex) = CurrentY
				'Save last value of weight
				XValues(ObservationIndex) = CurrentX
				'Update Gradient and Hessian...
				If YValues(ObservationIndex) <> -1.7E+308 Then
					For ParamIndex = 1 To FitParameters.FPT.NumParms
						FitParameters.FPT.Gradient(ParamIndex) = FitParameters.FPT.Gradient(ParamIndex) - (JacobianColumn(ParamIndex) * PreviousY)
						' Row p of the packed lower triangle starts after p(p-1)/2 cells. For
						' example, p = 3 fills cells 4, 5 and 6, with column ObsIndex running 1 to
						' p.
						PackedIndex = (ParamIndex * (ParamIndex - 1)) \ 2
						For ObsIndex = 1 To ParamIndex
							GradientVector(PackedIndex + ObsIndex) = _
							 GradientVector(PackedIndex + ObsIndex) _
							 + (JacobianColumn(ParamIndex) * _
							 JacobianColumn(ObsIndex))
						Next
					Next
				End If
			Next
			'Increment iteration count...
			IterationCount = IterationCount + 1
			'NOTE SSErrorBest must equal sum of squares (ss) here...
			'If this is not the first iteration calculate Marquardt Parameter that...
			'minimizes sum of squares errors...
			Dim PanelFrame As FENBEFEN.PanelFrm = OwnerPanel
			Dim TextBox2 As RichTextBox = PanelFrame.RichTextBox_Notes
			NoteWriter.AppendText(TextBox2, ReportSettings.MessageTexts(589) & StringTable.GetString(50054) & IterationCount)
			PanelFrame.RichTextBox_Notes = TextBox2
			ProgressReporter.DoEvents()

			' Keeps the undamped matrix so each retry at a new Lambda rebuilds from it rather than
			' from an already damped copy.
			For ParamIndex = 1 To FitParameters.FPT.NM
				PriorSolution(ParamIndex) = GradientVector(ParamIndex)
			Next
			'Save previous parameter values
			For ParamIndex = 1 To FitParameters.FPT.NumParms
				StartBeta(ParamIndex) = FitParameters.FPT.Beta(ParamIndex)
			Next
			'Check for parameters at upper and/or lower bounds...
			For ParamIndex = 1 To FitParameters.FPT.NumParms
				If FitParameters.FPT.FixedBound(ParamIndex) < 0 Then
					' FixedBound -1 marks an upper bound and -2 a lower bound, so the factor is
					' +0.5 or -0.5. The parameter is freed (set to 1) only when the gradient sign
					' moves it back inside its range. Otherwise its gradient is zeroed so it stays
					' put.
					If (FitParameters.FPT.FixedBound(ParamIndex) + 1.5) * _
					 FitParameters.FPT.Gradient(ParamIndex) > 0 Then
						FitParameters.FPT.FixedBound(ParamIndex) = 1
						If VerboseLevel = 1 Then ReportPrinter.WriteCells( _
						 StringTable.GetString(924812) + TermLabels(ParamIndex), 0, ReportWriter)
					Else
						FitParameters.FPT.Gradient(ParamIndex) = 0
					End If
				End If
			Next

			Do
				ProgressReporter.DoEvents()
				For ParamIndex = 1 To FitParameters.FPT.NumParms
					' The diagonal of row p sits at p(p+1)/2, e.g. cell 6 for p = 3. Only the
					' diagonal is damped by Lambda and Penalty; off-diagonal cells are copied back
					' unchanged.
					PackedIndex = (ParamIndex * (ParamIndex + 1)) \ 2
					GradientVector(PackedIndex) = (PriorSolution(PackedIndex) * _
					 (1.0# + Lambda)) + (Penalty * Lambda)
					Direction(ParamIndex) = -FitParameters.FPT.Gradient(ParamIndex)
					If ParamIndex > 1 Then
						PrevIndex = ParamIndex - 1
						For CurrentTerm = 1 To PrevIndex
							GradientVector(PackedIndex - CurrentTerm) = _
							 PriorSolution(PackedIndex - CurrentTerm)
						Next
					End If
				Next
				FitParameters.FPT.CantCompute = 0
				'Solve... At present this code is part of the Linpack routines
				CurveFitRoutines.CholeskyDecompose(FitParameters.FPT.NumParms, _
				 FitParameters.FPT.CantCompute, Convergence, FitParameters.FPT.FixedBound, GradientVector)
				' When decomposition fails, no step is taken and Lambda is rescaled for another
				' try.
				If FitParameters.FPT.CantCompute <> 0 Then
					If VerboseLevel = 1 Then
						ReportPrinter.WriteCells(Messages(48), 0, ReportWriter)
					End If
				Else
					CurveFitRoutines.CholeskySolve(FitParameters.FPT.NumParms, FitParameters.FPT.NM, Convergence, FitParameters.FPT.FixedBound, GradientVector, Direction)
					DirectionalSlope = 0
					For ParamIndex = 1 To FitParameters.FPT.NumParms
						'Set direction to zero if parameter is at a bound!
						If FitParameters.FPT.FixedBound(ParamIndex) <> 1 Then
							Direction(ParamIndex) = 0 'Set directional vector at bound to zero...
						End If
						DirectionalSlope = DirectionalSlope + (FitParameters.FPT.Gradient(ParamIndex) * Direction(ParamIndex))
					Next
					' A step is tried only when the slope along the direction is not positive.
					' Otherwise Lambda is rescaled below and the system is solved again.
					If DirectionalSlope <= 0 Then
						InitialStep = 1
						BestStep = InitialStep
						' Shrinks the full step (1) so no free parameter passes its bound. For
						' example, Beta 3, upper bound 5 and direction 4 give a step of 0.5.
						For ParamIndex = 1 To FitParameters.FPT.NumParms
							If Direction(ParamIndex) < 0 Then
								StepDiff = Math.Abs(_lowerBounds(ParamIndex) - StartBeta(ParamIndex))
								AbsStep = Math.Abs(Direction(ParamIndex))
								' A parameter already on its bound allows a zero step, so nothing
								' moves in this pass.
								If StepDiff = 0 Then
									StepScale = 0
								Else
									' The ratio is formed in logs so a tiny direction cannot
									' overflow. Ratios above e^400 are capped at 1.7E+308.
									LogA = Math.Log(StepDiff)
									If AbsStep = 0 Then
										LogB = -1.7E+308
									Else
										LogB = Math.Log(AbsStep)
									End If
									If LogA - LogB < 400 Then
										StepScale = Math.Exp(LogA - LogB)
									Else
										StepScale = 1.7E+308
									End If
								End If
								StepScale = StepScale * Math.Sign(Direction(ParamIndex)) * Math.Sign(_lowerBounds(ParamIndex) - StartBeta(ParamIndex))
							ElseIf Direction(ParamIndex) > 0 Then
								StepDiff = Math.Abs(UpperBounds(ParamIndex) - StartBeta(ParamIndex))
								AbsStep = Math.Abs(Direction(ParamIndex))
								If StepDiff = 0 Then
									StepScale = 0
								Else
									LogA = Math.Log(StepDiff)
									If AbsStep = 0 Then
										LogB = -1.7E+308
									Else
										LogB = Math.Log(AbsStep)
									End If
									If LogA - LogB < 400 Then
										StepScale = Math.Exp(LogA - LogB)
									Else
										StepScale = 1.7E+308
									End If
								End If
								StepScale = StepScale * Math.Sign(Direction(ParamIndex)) * Math.Sign(UpperBounds(ParamIndex) - StartBeta(ParamIndex))
							End If
							If Direction(ParamIndex) <> 0 AndAlso BestStep >= StepScale Then BestStep = StepScale
						Next
						If BestStep < InitialStep Then
							If VerboseLevel = 1 Then
								ReportPrinter.WriteCells(StringTable.GetString(924849) & CStr(CSng(BestStep)) & StringTable.GetString(924890), 0, ReportWriter)
							End If
						End If
						'Set new Beta Values BETA = BETA - beta1().
						ParamsAtBound = 0
						For ParamIndex = 1 To FitParameters.FPT.NumParms
							If FitParameters.FPT.FixedBound(ParamIndex) <> 0 Then
								FitParameters.FPT.Beta(ParamIndex) = StartBeta(ParamIndex) + (BestStep * Direction(ParamIndex))
								' A change counts as none when it vanishes in single precision
								' after adding ParamStep. For example, Beta 1 moved by 1E-7 gives
								' 11 both ways.
								If CSng(FitParameters.FPT.Beta(ParamIndex) + ParamStep) = CSng(StartBeta(ParamIndex) + ParamStep) Then
									FitParameters.FPT.Beta(ParamIndex) = StartBeta(ParamIndex)
									'Count number of unchanged parameters
									ParamsAtBound = ParamsAtBound + 1
								End If
							End If
						Next
						'Stop if no parameter has changed or if SSE is not decreasing...
						If ParamsAtBound = FitParameters.FPT.NumParms - FitParameters.FPT.NumParmsNotMasked Then
							If VerboseLevel = 1 Then
								ReportPrinter.WriteCells(Messages(22), 0, ReportWriter)
							End If
							If VerboseLevel = 1 Then ReportPrinter.WriteBlankLine(ReportWriter)
							' Leaves out the final pass that moved nothing from the reported
							' count.
							IterationCount = IterationCount - 1
							Exit Sub
						End If
						If IterationCount > MaxRetries Then
							IterationCount = IterationCount - 1
							If VerboseLevel = 1 Then
								ReportPrinter.WriteCells(Messages(23), 0, ReportWriter)
							End If
							If VerboseLevel = 1 Then
								ReportPrinter.WriteBlankLine(ReportWriter)
							End If
							Exit Sub
						End If
						'Get new, hopefully smaller value of error
						ComputeSummaryStatistics()
						If FitParameters.FPT.CantCompute <> 0 Then
							'****************************************************************************
							'Warning! Divide by zero.
							'It could be assumed to be the root when it is not!
							'****************************************************************************
							ErrorMessage = ReportSettings.MessageTexts(590)
							Exit Sub
						End If
						' The step is accepted only if the error drops. If not, the loop retries
						' from StartBeta with a rescaled Lambda.
						If FitParameters.FPT.SSError < FitParameters.FPT.SumSquares Then
							'Set Best Error to Current Error and Save Parameters (the sum-of-squares has been improved)
							'When sum-of-squares has been improved, bound parameters not at their bounds that are close to their bounds.
							For ParamIndex = 1 To FitParameters.FPT.NumParms
								If FitParameters.FPT.FixedBound(ParamIndex) > 0 Then
									' Parameters that land within Epsilon of a bound are pinned
									' there (-2 lower, -1 upper). The check near the top of the
									' next iteration decides whether to free them.
									If FitParameters.FPT.Beta(ParamIndex) - _lowerBounds(ParamIndex) <= Epsilon * (Math.Abs(_lowerBounds(ParamIndex)) + Epsilon) Then
										If VerboseLevel = 1 Then
											ReportPrinter.WriteCells(Messages(24) & StringTable.GetString(50054) & TermLabels(ParamIndex), 0, ReportWriter)
										End If
										FitParameters.FPT.FixedBound(ParamIndex) = -2
									End If
									If UpperBounds(ParamIndex) - FitParameters.FPT.Beta(ParamIndex) <= Epsilon * (Math.Abs(UpperBounds(ParamIndex)) + Epsilon) Then
										If VerboseLevel = 1 Then
											ReportPrinter.WriteCells(Messages(25) & StringTable.GetString(50054) & TermLabels(ParamIndex), 0, ReportWriter)
										End If
										FitParameters.FPT.FixedBound(ParamIndex) = -1
									End If
								End If
							Next
							Exit Do
						End If
					End If
				End If
				Lambda = Lambda * LambdaDecrease
				' Keeps Lambda positive so the damping never vanishes.
				If Lambda <= 0 Then
					Lambda = Epsilon
				End If
			Loop
		Loop

	End Sub

End Class
End Namespace
