' Fits a nonlinear model by damped Gauss-Newton (Marquardt) least squares with lower and upper
' bounds on the parameters, and sets up the raw and transformed plots of the result. FitModel
' builds a numerical Jacobian from repeated ComputeResiduals calls and accumulates a packed J'J
' matrix and gradient. It then solves the damped system by Cholesky, shortens the step to stay
' inside the bounds, and accepts the step only when ComputeSumOfSquares reports a lower sum of
' squares. All working state lives in the CFitType passed by reference, and the plot routines fill
' its labels and hand that same structure to GroupUpdater.DoPlot.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter

	''' <summary>
	''' Form whose notes box receives the per-iteration notes and which DoPlot receives as its host.
	''' </summary>
	Private _panelForm As FENBEFEN.PanelFrm
	''' <summary>
	''' Model name text placed into the model label of both plot kinds.
	''' </summary>
	Private _modelLabel As String

	''' <summary>
	''' Works on Iterat in place and ends with FormError set, on convergence, or once Iteration
	''' passes MaxIters. The code treats FixedBound per parameter as follows: 0 is never varied, 1
	''' is free, -2 is held at the lower bound and -1 at the upper bound.
	''' </summary>
	Private Sub FitModel(ByRef Iterat As FitModels.CFitType)
		Dim Lambda2, DerivStep, dum, OldBeta, StepLimit As Double
		Dim i, j As Integer
		Iterat.NumEqTests = 10
		' NM is the length of a packed lower triangle of a symmetric n-by-n matrix; 3 parameters
		' give 6 entries. SSCP and Jacobian use this layout, with element (i,c), c<=i, at
		' i(i-1)/2+c.
		Iterat.FPT.NM = CInt((Iterat.FPT.NumParms * (Iterat.FPT.NumParms + 1)) / 2)
		ReDim Iterat.SSCP(Iterat.FPT.NM)
		ReDim Iterat.Jacobian(Iterat.FPT.NM)
		ReDim Iterat.T0(Iterat.FPT.NumParms)
		ReDim Iterat.FPT.Gradient(Iterat.FPT.NumParms)
		ReDim Iterat.StdErr(Iterat.FPT.NumParms)
		' Sum of squares at the starting Beta; its SSError is the baseline that the first trial
		' step must beat.
		ComputeSumOfSquares(Iterat)
		If Iterat.FPT.NumNmObs < Iterat.FPT.NumParms Then
			Iterat.FormError = ReportSettings.MessageTexts(588)
			Return
		End If
		Do
			ProgressReporter.DoEvents()
			' Shrinks damping at the start of each outer pass; for example Lambda 1 with
			' LambdaDecrease 0.4 and LambdaIncrease 10 gives 0.04.
			Iterat.Lambda = Iterat.LambdaDecrease * Iterat.Lambda / Iterat.LambdaIncrease
			ProgressReporter.DoEvents()
			' SumSquares keeps the accepted sum of squares that a trial step must improve on.
			Iterat.FPT.SumSquares = Iterat.FPT.SSError
			If Iterat.ShowIters = 1 Then
				AddIterationLine(Iterat)
				Iterat.Iter(Iterat.NumIterLines).Header = 0
				Iterat.Iter(Iterat.NumIterLines).Iter = Iterat.Iteration
				Iterat.Iter(Iterat.NumIterLines).SS = Iterat.FPT.SumSquares
				Iterat.Iter(Iterat.NumIterLines).Lambda = Iterat.Lambda
				ReDim Iterat.Iter(Iterat.NumIterLines).Beta(Iterat.FPT.NumParms)
				For i = 1 To Iterat.FPT.NumParms
					Iterat.Iter(Iterat.NumIterLines).Beta(i) = Iterat.FPT.Beta(i)
				Next
			End If
			' Gradient and SSCP are cleared every outer pass because the row loop below only adds
			' to them.
			ReDim Iterat.FPT.Gradient(Iterat.FPT.NumParms)
			ReDim Iterat.SSCP(Iterat.FPT.NM)
			Iterat.StorePred = 0
			For Iterat.Row = 1 To Iterat.FPT.NumObs
				If Iterat.Row Mod 100 = 0 Then
					ProgressReporter.DoEvents()
				End If
				ComputeResiduals(Iterat)
			Next
			' Relative finite-difference step, ten times the square root of the precision held in
			' PrecDbl.
			Iterat.FPT.DerivStep = Iterat.NumEqTests * System.Math.Sqrt(Iterat.PrecDbl)
			For Iterat.Row = 1 To Iterat.FPT.NumObs
				If Iterat.Row Mod 50 = 0 Then
					ProgressReporter.DoEvents()
				End If
				' Saves the row's unperturbed residuals, because each ComputeResiduals call below
				' overwrites them; they are put back after the parameter loop.
				dum = Iterat.ResidTran(Iterat.Row)
				OldBeta = Iterat.ResidRaw(Iterat.Row)
				For i = 1 To Iterat.FPT.NumParms
					If Iterat.FPT.FixedBound(i) <> 0.0# Then
						Lambda2 = Iterat.FPT.Beta(i)
						' The step scales with the parameter's size and stays positive at zero;
						' with DerivStep 1e-7 and Beta 2 it is about 2e-7.
						DerivStep = Iterat.FPT.DerivStep * (System.Math.Abs(Lambda2) + Iterat.FPT.DerivStep)
						Iterat.FPT.Beta(i) = Iterat.FPT.Beta(i) + DerivStep
						ComputeResiduals(Iterat)
						' -1.7E+308 marks a residual that could not be computed, so the difference
						' quotient is formed only when both the base and the perturbed residual
						' exist. StdErr here holds the current Jacobian row, (r0 - r1)/h.
						If Not (Iterat.ResidTran(Iterat.Row) = -1.7E+308) And Not (dum = -1.7E+308) Then
							Iterat.StdErr(i) = (dum - Iterat.ResidVal) / DerivStep
						End If
						Iterat.FPT.Beta(i) = Lambda2
					End If
				Next
				Iterat.ResidVal = dum
				Iterat.ResidTran(Iterat.Row) = dum
				Iterat.ResidRaw(Iterat.Row) = OldBeta
				' Rows with a missing residual add nothing; the others add -J'r to Gradient and
				' the lower triangle of J'J to SSCP.
				If Not (Iterat.ResidTran(Iterat.Row) = -1.7E+308) Then
					For i = 1 To Iterat.FPT.NumParms
						Iterat.FPT.Gradient(i) = Iterat.FPT.Gradient(i) - Iterat.StdErr(i) * Iterat.ResidVal
						' j is the packed offset of row i, so SSCP(j+col) is element (i,col); for
						' i=3, j is 3 and the entries are 4 to 6.
						j = (i * (i - 1)) / 2
						For col As Integer = 1 To i
							Iterat.SSCP(j + col) += Iterat.StdErr(i) * Iterat.StdErr(col)
						Next
					Next
				End If
			Next
			Iterat.Iteration = Iterat.Iteration + 1
			NoteWriter.AppendText(_panelForm.RichTextBox_Notes, ReportSettings.MessageTexts(589) + StringTable.GetString(50054) + CStr(Iterat.Iteration))
			ProgressReporter.DoEvents()
			' Keeps an undamped copy of J'J in Jacobian and the current Beta in FBeta, so that
			' every retry with a larger Lambda restarts from the same matrix and the same point.
			For i = 1 To Iterat.FPT.NM
				Iterat.Jacobian(i) = Iterat.SSCP(i)
			Next
			For i = 1 To Iterat.FPT.NumParms
				Iterat.FBeta(i) = Iterat.FPT.Beta(i)
			Next

			' A parameter held at a bound is released when the descent direction points back into
			' its interval. FixedBound+1.5 is -0.5 at the lower bound, which needs a negative
			' gradient, and 0.5 at the upper bound, which needs a positive one. Otherwise its
			' gradient is zeroed.
			For i = 1 To Iterat.FPT.NumParms
				If Iterat.FPT.FixedBound(i) < 0.0# Then
					If (Iterat.FPT.FixedBound(i) + 1.5) * Iterat.FPT.Gradient(i) > 0.0# Then
						Iterat.FPT.FixedBound(i) = 1.0#
						If Iterat.ShowIters = 1 Then
							AddIterationLine(Iterat)
							Iterat.Iter(Iterat.NumIterLines).Header = 1
							Iterat.Iter(Iterat.NumIterLines).Category = StringTable.GetString(924812) + Iterat.BetaName(i)
						End If
					Else
						Iterat.FPT.Gradient(i) = 0
					End If
				End If
			Next
			Do
				ProgressReporter.DoEvents()
				For i = 1 To Iterat.FPT.NumParms
					j = (i * (i + 1)) / 2
					' Marquardt damping of diagonal element i(i+1)/2: it is scaled by 1+Lambda,
					' and NashPhi*Lambda is added so that a zero diagonal still gets a positive
					' entry when both are positive. Off-diagonal entries are copied back
					' unchanged.
					Iterat.SSCP(j) = Iterat.Jacobian(j) * (1.0# + Iterat.Lambda) + Iterat.NashPhi * Iterat.Lambda
					Iterat.T0(i) = -Iterat.FPT.Gradient(i)
					If i > 1 Then
						Dim k As Integer = i - 1
						For the_sscpl As Integer = 1 To k
							Iterat.SSCP(j - the_sscpl) = Iterat.Jacobian(j - the_sscpl)
						Next
					End If
				Next
				Iterat.FPT.CantCompute = 0
				' A failed factorisation leaves CantCompute nonzero; that attempt is logged and
				' falls through to the Lambda increase below.
				CurveFitRoutines.CholeskyDecomposeWithWork(Iterat.FPT.NumParms, Iterat.FPT.CantCompute, Iterat.S, Iterat.FPT.FixedBound, Iterat.SSCP)
				If Iterat.FPT.CantCompute <> 0 Then
					If Iterat.ShowIters = 1 Then
						AddIterationLine(Iterat)
						Iterat.Iter(Iterat.NumIterLines).Header = 1
						Iterat.Iter(Iterat.NumIterLines).Category = StringTable.GetString(1241511)
					End If
				Else
					' Solves for the step T0 in place. Only free parameters keep their component,
					' and dum becomes gradient·T0, which must be non-positive for a descent
					' direction; otherwise Lambda is raised.
					CurveFitRoutines.CholeskySolveWithWork(Iterat.FPT.NumParms, Iterat.FPT.NM, Iterat.S, Iterat.FPT.FixedBound, Iterat.SSCP, Iterat.T0)
					dum = 0.0#
					For i = 1 To Iterat.FPT.NumParms
						If Iterat.FPT.FixedBound(i) <> 1.0# Then
							Iterat.T0(i) = 0.0#
						End If
						dum = dum + Iterat.FPT.Gradient(i) * Iterat.T0(i)
					Next
					If dum <= 0.0# Then
						Iterat.StepSize = 1.0#
						OldBeta = Iterat.StepSize
						' Finds the largest fraction of T0 that stays inside the bounds. Each
						' limit is the distance to the bound over |T0|, formed as a difference of
						' logs so it cannot overflow, and capped at 1.7E+308. For example FBeta 2,
						' LowerBound 0 and T0 -4 give exp(ln 2 - ln 4) = 0.5, which lands exactly
						' on the bound. OldBeta ends as the smallest limit, at most 1.
						For i = 1 To Iterat.FPT.NumParms
							If Iterat.T0(i) < 0.0# Then
								If System.Math.Abs(Iterat.LowerBound(i) - Iterat.FBeta(i)) = 0.0# Then
									StepLimit = 0.0#
								Else
									DerivStep = System.Math.Log(System.Math.Abs(Iterat.LowerBound(i) - Iterat.FBeta(i)))
									If System.Math.Abs(Iterat.T0(i)) = 0.0# Then
										dum = -1.7E+308
									Else
										dum = System.Math.Log(System.Math.Abs(Iterat.T0(i)))
									End If
									If DerivStep - dum < 400 Then
										StepLimit = System.Math.Exp(DerivStep - dum)
									Else
										StepLimit = 1.7E+308
									End If
								End If
								StepLimit = StepLimit * System.Math.Sign(Iterat.T0(i)) * System.Math.Sign(Iterat.LowerBound(i) - Iterat.FBeta(i))
							ElseIf Iterat.T0(i) > 0.0# Then
								If System.Math.Abs(Iterat.UpperBound(i) - Iterat.FBeta(i)) = 0.0# Then
									StepLimit = 0.0#
								Else
									DerivStep = System.Math.Log(System.Math.Abs(Iterat.UpperBound(i) - Iterat.FBeta(i)))
									If System.Math.Abs(Iterat.T0(i)) = 0.0# Then
										dum = -1.7E+308
									Else
										dum = System.Math.Log(System.Math.Abs(Iterat.T0(i)))
									End If
									If DerivStep - dum < 400 Then
										StepLimit = System.Math.Exp(DerivStep - dum)
									Else
										StepLimit = 1.7E+308
									End If
								End If
								StepLimit = StepLimit * System.Math.Sign(Iterat.T0(i)) * System.Math.Sign(Iterat.UpperBound(i) - Iterat.FBeta(i))
							End If
							' Components with T0 zero are skipped, so a StepLimit left over from
							' another parameter is not applied.
							If Iterat.T0(i) <> 0.0# AndAlso OldBeta >= StepLimit Then
								OldBeta = StepLimit
							End If
						Next
						If OldBeta < Iterat.StepSize Then
							If Iterat.ShowIters = 1 Then
								AddIterationLine(Iterat)
								Iterat.Iter(Iterat.NumIterLines).Header = 1
								Iterat.Iter(Iterat.NumIterLines).Category = StringTable.GetString(924849) + CStr(CSng(OldBeta)) + StringTable.GetString(924890)
							End If
						End If
						' i counts varied parameters whose move is too small to register: adding
						' 10 and comparing in single precision treats a change below roughly 1e-6
						' as no change.
						i = 0
						For j = 1 To Iterat.FPT.NumParms
							If Iterat.FPT.FixedBound(j) <> 0.0# Then
								Iterat.FPT.Beta(j) = Iterat.FBeta(j) + OldBeta * Iterat.T0(j)
								If CSng(Iterat.FPT.Beta(j) + Iterat.NumEqTests) = CSng(Iterat.FBeta(j) + Iterat.NumEqTests) Then
									Iterat.FPT.Beta(j) = Iterat.FBeta(j)
									i = i + 1
								End If
							End If
						Next
						' When the unchanged count reaches NumParms - NumParmsNotMasked, the fit
						' counts as converged and the increment made earlier in this pass is
						' undone.
						If i = Iterat.FPT.NumParms - Iterat.FPT.NumParmsNotMasked Then
							If Iterat.ShowIters = 1 Then
								AddIterationLine(Iterat)
								Iterat.Iter(Iterat.NumIterLines).Header = 1
								Iterat.Iter(Iterat.NumIterLines).Category = StringTable.GetString(812163)
								AddIterationLine(Iterat)
								Iterat.Iter(Iterat.NumIterLines).Header = 1
								Iterat.Iter(Iterat.NumIterLines).Category = StringTable.GetString(50054)
							End If
							Iterat.Iteration = Iterat.Iteration - 1
							Exit Sub
						End If
						' Reaching the iteration cap also undoes this pass's increment, and Beta
						' is left at the trial values.
						If Iterat.Iteration > Iterat.MaxIters Then
							Iterat.Iteration = Iterat.Iteration - 1
							If Iterat.ShowIters = 1 Then
								AddIterationLine(Iterat)
								Iterat.Iter(Iterat.NumIterLines).Header = 1
								Iterat.Iter(Iterat.NumIterLines).Category = StringTable.GetString(812216)
								AddIterationLine(Iterat)
								Iterat.Iter(Iterat.NumIterLines).Header = 1
								Iterat.Iter(Iterat.NumIterLines).Category = StringTable.GetString(50054)
							End If
							Exit Sub
						End If
						' The trial point is accepted only if its sum of squares is lower. On
						' acceptance, free parameters within relative precision of a bound are
						' marked as held (-2 lower, -1 upper) before the next outer pass.
						ComputeSumOfSquares(Iterat)
						If Iterat.FPT.CantCompute <> 0 Then
							Iterat.FormError = ReportSettings.MessageTexts(590)
							Exit Sub
						ElseIf Iterat.FPT.SSError < Iterat.FPT.SumSquares Then
							For i = 1 To Iterat.FPT.NumParms
								If Iterat.FPT.FixedBound(i) > 0.0# Then
									If Iterat.FPT.Beta(i) - Iterat.LowerBound(i) <= Iterat.PrecDbl * (System.Math.Abs(Iterat.LowerBound(i)) + Iterat.PrecDbl) Then
										If Iterat.ShowIters = 1 Then
											AddIterationLine(Iterat)
											Iterat.Iter(Iterat.NumIterLines).Header = 1
											Iterat.Iter(Iterat.NumIterLines).Category = StringTable.GetString(1241592) + Iterat.BetaName(i)
										End If
										Iterat.FPT.FixedBound(i) = -2.0#
									End If
									If Iterat.UpperBound(i) - Iterat.FPT.Beta(i) <= Iterat.PrecDbl * (System.Math.Abs(Iterat.UpperBound(i)) + Iterat.PrecDbl) Then
										If Iterat.ShowIters = 1 Then
											AddIterationLine(Iterat)
											Iterat.Iter(Iterat.NumIterLines).Header = 1
											Iterat.Iter(Iterat.NumIterLines).Category = StringTable.GetString(1241645) + Iterat.BetaName(i)
										End If
										Iterat.FPT.FixedBound(i) = -1.0#
									End If
								End If
							Next
							Exit Do
						End If
					End If
				End If
				' After a rejected or failed trial, damping is raised and the next try restarts
				' from FBeta. A Lambda of zero or less is reset to PrecDbl so that the
				' multiplication can make it grow.
				Iterat.Lambda = Iterat.Lambda * Iterat.LambdaIncrease
				If Iterat.Lambda <= 0.0# Then
					Iterat.Lambda = Iterat.PrecDbl
				End If
			Loop
		Loop
	End Sub

	''' <summary>
	''' Acts only when ShowFuncPlotRaw is nonzero: it fills the plot fields of Iterat.FPT and draws
	''' XRaw against YRaw. PlotYNo 0 builds the labels from LabY and the alpha limits, and 1 builds
	''' them from TitleSeries. Any other value leaves the Y, title, model and group labels as they
	''' were.
	''' </summary>
	Private Sub ConfigureRawPlot(ByVal PlotYNo As Integer, ByVal PlotXNo As Integer, ByVal VSNo As Integer, ByRef Iterat As FitModels.CFitType, ByVal TitleSeries As String)
		If Iterat.ShowFuncPlotRaw = 0 Then
		Else
			Iterat.FPT.FuncType = 1
			Iterat.FPT.RoutineSet = 3
			Iterat.GroupType = 1
			Iterat.FPT.EditInteractive = CInt(Sections(VSNo).ParagraphValues(0))
			Iterat.FPT.PlotSubType = Sections(PlotXNo).PlotSubType
			Iterat.FPT.NumRows = Iterat.FPT.NumObs
			Iterat.FPT.Labels.X = Iterat.FPT.LabX
			Select Case PlotYNo
				Case 0
					Iterat.FPT.Labels.Y = Iterat.FPT.LabY
					' Coverage percentage for the title; AlphaU 0.975 and AlphaL 0.025 give 95.
					Dim Temp As String = CStr(100.0# * (Iterat.FPT.AlphaU - Iterat.FPT.AlphaL))
					Iterat.FPT.Labels.T = Iterat.FPT.Labels.Y + StringTable.GetString(560752) + Iterat.FPT.Labels.X + StringTable.GetString(1182029) + Temp + StringTable.GetString(1241698)
					Iterat.FPT.Labels.M = StringTable.GetString(1241739) + _modelLabel + StringTable.GetString(567839) + Iterat.FPT.Mdl0
					Iterat.FPT.Labels.G = StringTable.GetString(26420)
				Case 1
					Iterat.FPT.Labels.Y = StringTable.GetString(1241756) + TitleSeries
					Iterat.FPT.Labels.T = Iterat.FPT.Labels.Y + StringTable.GetString(560752) + Iterat.FPT.Labels.X
					Iterat.FPT.Labels.M = StringTable.GetString(1241777) + Iterat.FPT.Mdl0
					Iterat.FPT.Labels.G = StringTable.GetString(26420)
					Iterat.FPT.Labels.T2 = StringTable.GetString(1241812)
			End Select
			Iterat.FPT.Labels.XVar = Iterat.FPT.Labels.X
			Iterat.FPT.Labels.YVar = Iterat.FPT.Labels.Y
			Iterat.FPT.Labels.XVarDataType = CellWriter.GetDataType(Iterat.XVar)
			Iterat.FPT.Labels.YVarDataType = CellWriter.GetDataType(Iterat.YVar)
			ProgressReporter.DoEvents()
			GroupUpdater.DoPlot(Iterat, Iterat.XRaw, Iterat.YRaw, Sections(PlotXNo).ParagraphValues(0), _panelForm)
			ProgressReporter.DoEvents()
		End If
	End Sub

	''' <summary>
	''' Draws transformed Y (YTran) against XRaw with FuncType 2 when ShowFuncPlotTrans is nonzero.
	''' EditInteractive comes from the PlotXNo section, while the subtype and the plot value come
	''' from the PlotYNo section.
	''' </summary>
	Private Sub ConfigureTransPlot(ByVal PlotYNo As Integer, ByVal PlotXNo As Integer, ByRef Iterat As FitModels.CFitType)

		If Iterat.ShowFuncPlotTrans = 0 Then
		Else
			Iterat.FPT.FuncType = 2
			Iterat.FPT.RoutineSet = 3
			Iterat.GroupType = 1
			Iterat.FPT.EditInteractive = CInt(Sections(PlotXNo).ParagraphValues(0))
			Iterat.FPT.PlotSubType = Sections(PlotYNo).PlotSubType
			Iterat.FPT.NumRows = Iterat.FPT.NumObs
			Iterat.FPT.Labels.X = Iterat.FPT.LabX
			Iterat.FPT.Labels.Y = Iterat.FPT.LabTranY
			Iterat.FPT.Labels.XVar = Iterat.FPT.Labels.X
			Iterat.FPT.Labels.YVar = Iterat.FPT.Labels.Y
			Iterat.FPT.Labels.T = Iterat.FPT.Labels.Y + StringTable.GetString(560752) + Iterat.FPT.Labels.X
			Iterat.FPT.Labels.G = StringTable.GetString(26420)
			Iterat.FPT.Labels.M = StringTable.GetString(1241739) + _modelLabel + StringTable.GetString(567839) + Iterat.FPT.Mdl0
			' Data types are passed on only for transform number 6; every other transform gets 0.
			If Iterat.FPT.XTransNo = 6 Then
				Iterat.FPT.Labels.XVarDataType = CellWriter.GetDataType(Iterat.XVar)
			Else
				Iterat.FPT.Labels.XVarDataType = 0
			End If
			If Iterat.FPT.YTransNo = 6 Then
				Iterat.FPT.Labels.YVarDataType = CellWriter.GetDataType(Iterat.YVar)
			Else
				Iterat.FPT.Labels.YVarDataType = 0
			End If
			ProgressReporter.DoEvents()
			GroupUpdater.DoPlot(Iterat, Iterat.XRaw, Iterat.YTran, Sections(PlotYNo).ParagraphValues(0), _panelForm)
			ProgressReporter.DoEvents()
		End If
	End Sub

End Class
End Namespace
