' Fits a regression model in one of two ways, chosen by RSum.SSType: once with every variable, or
' by forward selection over terms, optionally with exchange passes. RunSelection calls
' FitNewtonRaphson repeatedly on clones of the working sub-model, which it keeps in shared fields
' (_currentModel, _bestModel, _bestTerm, _factorCount). Each accepted step is logged in
' StepDetails, and the best fit at each subset size is recorded in _subsetSummaries. RSum.Status
' marks which entries are in the model, and the LogLinearModelHelpers calls decide which terms may
' enter or leave. BuildSummary runs only on the full-model path and lays out the output storage
' columns.
Option Strict Off
Option Explicit On
Imports System.Math

Namespace FENBEFEN
Partial Public NotInheritable Class GeoRegCode

	''' <summary>
	''' On return, CurSubModel holds the chosen fit, and RSum carries its iteration count,
	''' log-likelihood and, on the selection path, R2.
	''' </summary>
	Private Sub RunSelection(ByRef RSum As GeoRegSumType, ByRef CurSubModel As GeoSubModelType)
		Dim i, kvarin, xol, kvarout As Integer
		Dim MaxLogLike As Double
		Dim NumActiveXsStart As Integer
		Dim MaxStep As Integer
		Dim KBestVarOut As Integer
		
		If RSum.SSType = 0 Then
			ReDim RSum.Status(RSum.Model.NumXs)
			CurSubModel.NumActiveXs = RSum.Model.NumXs
			' For each non-intercept term, every variable belonging to that term is left out and
			' the model is refitted. The resulting log-likelihood is stored on the term. For
			' example, with an intercept and terms 1 to 4, terms 2, 3 and 4 are each dropped once.
			If _forceFullModel <> 0 Then
				For NumActiveXsStart = 1 + RSum.Model.Intercept To RSum.Model.NumTerms
					Reporting.ProgressReporter.DoEvents()
					_currentModel = CurSubModel.Clone()
					ReDim _currentModel.IXD(RSum.Model.NumXs)
					i = 0
					For kvarin = 1 To RSum.Model.NumXs
						If RSum.Model.df(kvarin).Term <> NumActiveXsStart Then i = i + 1 : _currentModel.IXD(i) = kvarin
					Next kvarin
					_currentModel.NumActiveXs = i
					FitNewtonRaphson(RSum, _currentModel, _observations, _panelForm)
					RSum.Model.Terms(NumActiveXsStart).LogLike = _currentModel.LogLike
				Next NumActiveXsStart
			End If
				
			FitNewtonRaphson(RSum, CurSubModel, _observations, _panelForm)
			If Len(RSum.FormError) > 0 Then Exit Sub
			RSum.Iterations = CurSubModel.Iterations
			RSum.LogLike = CurSubModel.LogLike
			' R2 is the share of the gap from LogLike0 to LogLikeMax that the fit covers. For
			' example, LogLike0 = -100, LogLike = -60 and LogLikeMax = -50 give 40/50 = 0.8. It is
			' only set when the fit improves on LogLike0.
			If RSum.LogLike0 < RSum.LogLike Then CurSubModel.R2 = Abs(RSum.LogLike0 - RSum.LogLike) / Abs(RSum.LogLikeMax - RSum.LogLike0)
			BuildSummary(RSum)
			If Len(RSum.FormError) > 0 Then Exit Sub
			ReDim RSum.Status(RSum.Model.NumXs)
			For xol = 1 To RSum.Model.NumXs : RSum.Status(xol) = 1 : Next xol
		Else
			' On this path Status is indexed by term, whereas the full-model path indexes it by
			' variable.
			ReDim RSum.Status(RSum.Model.NumTerms)
			If RSum.SSMaxVars > RSum.Model.NumTerms Then RSum.SSMaxVars = RSum.Model.NumTerms
			' StepDetails starts with 100 slots and grows by 50 whenever TermCount passes the
			' bound.
			MaxStep = 100
			TermCount = 0
			ReDim StepDetails(MaxStep)
			ReDim _subsetSummaries(RSum.SSMaxVars + 1)
			_currentModel = CurSubModel.Clone()
				
			If RSum.Model.Intercept <> 0 Then
				RSum.Status(1) = 1
				CurSubModel.IXD(1) = 1
				_subsetSummaries(1).NumTerms = 1
				_subsetSummaries(1).NumXs = 1
				_subsetSummaries(1).LogLike = RSum.LogLike0
			End If
				
			' Starting near the lowest Double means the first candidate is accepted. MaxLogLike is
			' never reset between subset sizes, so a candidate wins only if it beats every earlier
			' fit.
			MaxLogLike = -1.7E+308
			For NumActiveXsStart = RSum.Model.Intercept + 1 To RSum.SSMaxVars
				_bestTerm = 0
				' Candidate variables are written into IXD after the first _activeXsBase slots,
				' which this call sets up from the current Status.
				Reporting.LogLinearModelHelpers.CollectDfVariables(RSum.Model, _currentModel.IXD, RSum.Status, _activeXsBase)
				Dim LastRestore, itempcount As Integer
				LastRestore = 0
				For kvarin = 1 + RSum.Model.Intercept To RSum.Model.NumTerms
					If Reporting.LogLinearModelHelpers.IsTermReadyToAdd(kvarin, RSum.Hierarchical, RSum.Model, RSum.Status) = 1 Then
						xol = _activeXsBase
						' LastRestore counts the slots the previous candidate wrote. They are
						' zeroed first so that leftovers from a larger term do not stay in IXD.
						If LastRestore > 0 Then
							For itempcount = 1 To LastRestore
								xol = xol + 1
								_currentModel.IXD(xol) = 0
							Next itempcount
						End If
						xol = _activeXsBase
						LastRestore = RSum.Model.Terms(kvarin).NumDF
						For itempcount = 1 To LastRestore
							xol = xol + 1
							_currentModel.IXD(xol) = RSum.Model.Terms(kvarin).df(itempcount)
						Next itempcount
						_currentModel.NumActiveXs = xol
						FitNewtonRaphson(RSum, _currentModel, _observations, _panelForm)
		
						' The first time through with an intercept, step 1 is logged as the
						' intercept entering with LogLike0, so the first real addition becomes
						' step 2.
						If RSum.Model.Intercept = 1 AndAlso TermCount = 0 Then
							TermCount = 1
							StepDetails(TermCount).Action = 1
							StepDetails(TermCount).Varin = 1
							StepDetails(TermCount).LogLike = RSum.LogLike0
							StepDetails(TermCount).MX = 1
							StepDetails(TermCount).NumTerms = 1
							_subsetSummaries(1).LogLike = RSum.LogLike0
							_subsetSummaries(1).NumTerms = 1
							_subsetSummaries(1).NumXs = 1
						End If
		
						If MaxLogLike < _currentModel.LogLike Then
							MaxLogLike = _currentModel.LogLike
							_bestTerm = kvarin
							With _subsetSummaries(NumActiveXsStart)
								.LogLike = _currentModel.LogLike
								.NumTerms = NumActiveXsStart
								.NumXs = _currentModel.NumActiveXs
								.AIC1 = _currentModel.AIC1
								.AICn = _currentModel.AICn
								.Deviance = _currentModel.Deviance
								.R2 = _currentModel.R2
							End With
							_bestModel = _currentModel.Clone()
						End If
					End If
				Next kvarin
		
				' No candidate beat MaxLogLike, so the best model is restored and selection stops
				' early.
				If _bestTerm = 0 Then
					_currentModel = _bestModel.Clone() : Exit For
				End If
		
				TermCount = TermCount + 1
				If TermCount > MaxStep Then
					MaxStep = MaxStep + 50
					ReDim Preserve StepDetails(MaxStep)
				End If
		
				With StepDetails(TermCount)
					.Action = 1
					.Varin = _bestTerm
					.LogLike = MaxLogLike
					.MX = _bestModel.NumActiveXs
					.NumTerms = NumActiveXsStart
				End With
				RSum.Status(_bestTerm) = 1
				_currentModel = _bestModel.Clone()

				' This exchange phase runs only when SSType is 2 and more than the intercept plus
				' one variable is active. Each term that IsTermSplittable allows out is removed
				' provisionally, and every other addable term is tried in its place. The first
				' swap that beats MaxLogLike is kept and logged as Action 2. The Do loop repeats
				' until a full pass makes no swap.
				If _currentModel.NumActiveXs > RSum.Model.Intercept + 1 And RSum.SSType = 2 Then
					Do
						_factorCount = 0
						Dim Var_Worst As Int32
						For Var_Worst = RSum.Model.Intercept + 1 To RSum.Model.NumTerms
							If Reporting.LogLinearModelHelpers.IsTermSplittable(Var_Worst, RSum.Hierarchical, RSum.Model, RSum.Status) = 1 Then
								KBestVarOut = 0
								RSum.Status(Var_Worst) = 0
								For kvarout = RSum.Model.Intercept + 1 To RSum.Model.NumTerms
									If Reporting.LogLinearModelHelpers.IsTermReadyToAdd(kvarout, RSum.Hierarchical, RSum.Model, RSum.Status) = 1 And kvarout <> Var_Worst Then
										RSum.Status(kvarout) = 1
										Reporting.LogLinearModelHelpers.CollectDfVariables(RSum.Model, _currentModel.IXD, RSum.Status, _activeXsBase)
										_currentModel.NumActiveXs = _activeXsBase
										FitNewtonRaphson(RSum, _currentModel, _observations, _panelForm)
										If MaxLogLike < _currentModel.LogLike Then
											_bestModel = _currentModel.Clone()
											MaxLogLike = _currentModel.LogLike
											KBestVarOut = kvarout
											_factorCount = 1
											With _subsetSummaries(NumActiveXsStart)
												.LogLike = _currentModel.LogLike
												.NumTerms = NumActiveXsStart
												.NumXs = _currentModel.NumActiveXs
												.AIC1 = _currentModel.AIC1
												.AICn = _currentModel.AICn
												.Deviance = _currentModel.Deviance
												.R2 = _currentModel.R2
											End With
											TermCount = TermCount + 1
											If TermCount > MaxStep Then
												MaxStep = MaxStep + 50
												ReDim Preserve StepDetails(MaxStep)
											End If
											With StepDetails(TermCount)
												.Action = 2
												.Varin = kvarout
												.VarOut = Var_Worst
												.LogLike = _currentModel.LogLike
												.MX = _currentModel.NumActiveXs
												.NumTerms = NumActiveXsStart
												.AIC1 = _currentModel.AIC1
												.AICn = _currentModel.AICn
												.Deviance = _currentModel.Deviance
												.R2 = _currentModel.R2
											End With
											Exit For
										End If
										' A rejected replacement is cleared from Status and the
										' best model is restored, so the next trial starts from
										' the same base.
										RSum.Status(kvarout) = 0
										_currentModel = _bestModel.Clone()
									End If
								Next kvarout
								' No replacement won, so the removed term goes back in.
								If KBestVarOut = 0 Then RSum.Status(Var_Worst) = 1
							End If
						Next Var_Worst
					Loop While _factorCount = 1
				End If
				_currentModel.LLBest = MaxLogLike
			Next NumActiveXsStart
			' The best model is refitted once more so that CurSubModel carries its complete fit
			' results.
			_currentModel = _bestModel.Clone()
			
			FitNewtonRaphson(RSum, _currentModel, _observations, _panelForm)
			CurSubModel = _currentModel.Clone()
			CurSubModel.LLBest = MaxLogLike
			RSum.Iterations = CurSubModel.Iterations
			RSum.LogLike = CurSubModel.LogLike
			' Here R2 uses LLBest rather than the refitted LogLike. When LogLikeMax does not
			' exceed LogLike0, R2 is set to 0, which also avoids dividing by zero.
			If RSum.LogLike0 < RSum.LogLikeMax Then
				RSum.R2 = Abs((CurSubModel.LLBest - RSum.LogLike0) / Abs(RSum.LogLikeMax - RSum.LogLike0))
				CurSubModel.R2 = RSum.R2
			Else
				RSum.R2 = 0
				CurSubModel.R2 = 0
			End If
		End If
	End Sub

	''' <summary>
	''' Sets up nine storage blocks. Block 1 has one column per non-intercept variable, blocks 2 to
	''' 8 have one column each, and block 9 has one column per variable. ColumnWriter then defines
	''' the columns from the labels and terms.
	''' </summary>
	Private Sub BuildSummary(ByRef RSum As GeoRegSumType)
		Dim icount As Integer
			
		RSum.Storage.NumSV = 9
		RSum.Storage.IDstr = Reporting.StringTable.GetString(1071859)
		RSum.Storage.RtOffset = 16
		RSum.Storage.FirstCol = 50
		RSum.Storage.DesCol = 51
		ReDim RSum.Storage.NCols(RSum.Storage.NumSV)
		For icount = 1 To RSum.Storage.NumSV
			Select Case icount
			Case 1
				RSum.Storage.NCols(icount) = RSum.Model.NumXs - RSum.Model.Intercept
			Case 2, 3, 4, 5, 6, 7, 8
				RSum.Storage.NCols(icount) = 1
			Case 9
				RSum.Storage.NCols(icount) = RSum.Model.NumXs
			End Select
		Next icount
		Reporting.ColumnWriter.DefineColumns(RSum.Storage, _labels, _termArray)
		' A storage error is moved into FormError and cleared. RunSelection checks FormError right
		' after this call.
		If Len(RSum.Storage.ErrStr) > 0 Then RSum.FormError = RSum.Storage.ErrStr : RSum.Storage.ErrStr = "" : Exit Sub

	End Sub

End Class
End Namespace
