' Fits the regression model held in _model and _coxModel, either with every X entered at once
' (Type 0) or by forward selection of terms for the other types. Candidate models are built in
' clones of _coxModel: SecondaryCoxModel is the working fit, TertiaryCoxModel keeps the best fit
' found so far, and Variance holds that best log-likelihood. Each selection step is logged in
' PoissonDetails, and the best fit for each order in PoissonSummaries. Both branches end by
' computing the improvement measure, baseline hazard and residuals from the chosen fit in
' _coxModel.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState
	
	
	Private Sub RunSelection()
		
		Dim i, VarIn, VarOut, VInsert As Integer
		Dim BestT As Integer
		
		'Get the initial variables added.
		If _model.Type = 0 Then
			ReDim _model.Xs(_model.DataSet.NumXs)
			_coxModel.NumActiveXs = _model.DataSet.NumXs
			If Top <> 0 Then
				For BestT = 1 To _model.DataSet.NumTerms
					
					ProgressReporter.DoEvents()
					
					'Get the Xs in model not including terms of the same term BestT.
					SecondaryCoxModel = _coxModel.Clone
					ReDim SecondaryCoxModel.XDNum(_model.DataSet.NumXs)
					i = 0
					For VInsert = 1 To _model.DataSet.NumXs
						If _model.DataSet.df(VInsert).Term <> BestT Then
							i += 1
							SecondaryCoxModel.XDNum(i) = VInsert
						End If
					Next 
					SecondaryCoxModel.NumActiveXs = i
					FitModel(_model, SecondaryCoxModel, CoxRegData, ParentPanel)
					
					_model.DataSet.Terms(BestT).LogLike = SecondaryCoxModel.LogLike
				Next 
			End If
			
			FitModel(_model, _coxModel, CoxRegData, ParentPanel)
			
			_model.LogLike = _coxModel.LogLike
			_model.LogLike1 = _coxModel.LogLike0
			
			' Improvement is 1 - exp(2/(Obs+Events) * (base - fitted)) and stays 0 unless the fit
			' beats the base; for example, Obs+Events = 100, base -120 and fitted -110 give 1 -
			' exp(-0.2), about 0.181.
			If _model.LogLike1 < _model.LogLike Then
				_model.Improvement = 1 - System.Math.Exp(2 / (_model.Obs + _model.Events) * (_model.LogLike1 - _model.LogLike))
			Else
				_model.Improvement = 0
			End If
			
			CoxRegressionMethods.ComputeBaselineHazard(_model, CoxRegData, _coxModel, ParentPanel)
			
			'Compute Martingale Residuals if requested
			CoxRegressionMethods.ComputeResiduals(_model, CoxRegData, _coxModel, ParentPanel)
			
			' On a warning the method returns before Iterations and the Xs flags are set.
			If Len(_model.Warning) > 0 Then Exit Sub
			
			_model.Iterations = _coxModel.Iterations
			
			ReDim _model.Xs(_model.DataSet.NumXs)
			For i = 1 To _model.DataSet.NumXs
				_model.Xs(i) = 1
			Next 
			
			
		Else
			'   R.Type = 1, 2 or 4.
			
			'   If not place variables into the model, then compute log-likelihood
			'   for single Xs added to base model with maxfracs of terms.
			'Fraction terms only. Number of Xs = number of terms
			ReDim _model.Xs(_model.DataSet.NumTerms)
			' MaxTerms is capped at the number of terms, since no more can be added.
			If _model.MaxTerms > _model.DataSet.NumTerms Then
				_model.MaxTerms = _model.DataSet.NumTerms
			End If
			Rows = 100
			RowOffset = 0
			
			ReDim PoissonDetails(Rows)
			ReDim PoissonSummaries(_model.MaxTerms + 1)
			SecondaryCoxModel = _coxModel.Clone
			' Variance starts near the lowest Double so that the first candidate always beats it;
			' it carries across orders, so a later term is kept only if it raises the
			' log-likelihood above the last accepted model.
			Variance = -1.7E+308
			For Order = 1 To _model.MaxTerms
				
				ColumnCount = 0
				' The first EndIndex slots of XDNum hold the X indices of the terms already
				' flagged in _model.Xs; candidates are appended after them.
				LogLinearModelHelpers.CollectDfVariables(_model.DataSet, SecondaryCoxModel.XDNum, _model.Xs, EndIndex)
				
				'  Place one fraction term at a time into the model.
				StepCount = 0
				For BestT = 1 To _model.DataSet.NumTerms
					
					If LogLinearModelHelpers.IsTermReadyToAdd(BestT, _model.Resp, _model.DataSet, _model.Xs) = 1 Then
						
						VarIn = EndIndex
						
						' Clears the slots the previous candidate filled: with EndIndex 3, a
						' previous 2-df candidate in slots 4-5 is zeroed, then a 3-df term fills
						' 4-6 and NumActiveXs becomes 6.
						If StepCount > 0 Then
							For MinIndex = 1 To StepCount
								VarIn += 1
								SecondaryCoxModel.XDNum(VarIn) = 0
							Next 
						End If
						
						VarOut = EndIndex
						StepCount = _model.DataSet.Terms(BestT).NumDF
						For MinIndex = 1 To StepCount
							VarOut += 1
							SecondaryCoxModel.XDNum(VarOut) = _model.DataSet.Terms(BestT).df(MinIndex)
						Next 
						
						SecondaryCoxModel.NumActiveXs = VarOut
						FitModel(_model, SecondaryCoxModel, CoxRegData, ParentPanel)
						_model.LogLike1 = SecondaryCoxModel.LogLike0
						
						' The first candidate fitted also records the base row (Action 0), using
						' LogLike0, in both tables.
						If RowOffset = 0 Then
							RowOffset = 1
							PoissonDetails(RowOffset).Action = 0
							PoissonDetails(RowOffset).Varin = 0
							PoissonDetails(RowOffset).LogLike = SecondaryCoxModel.LogLike0
							PoissonDetails(RowOffset).MX = 0
							PoissonDetails(RowOffset).NumTerms = 0
							PoissonSummaries(1).LogLike = SecondaryCoxModel.LogLike0
							PoissonSummaries(1).NumTerms = 0
							PoissonSummaries(1).NumXs = 0
						End If
						
						' In the first order, the term numbered GroupCount is taken as soon as it
						' is reached, whatever its fit, and the search for that order stops.
						If Order = 1 And BestT = GroupCount Then
							Variance = SecondaryCoxModel.LogLike
							ColumnCount = BestT
							PoissonSummaries(Order).LogLike = SecondaryCoxModel.LogLike
							PoissonSummaries(Order).NumTerms = Order
							PoissonSummaries(Order).NumXs = SecondaryCoxModel.NumActiveXs
							TertiaryCoxModel = SecondaryCoxModel.Clone
							Exit For
						Else
							If Variance < SecondaryCoxModel.LogLike Then
								Variance = SecondaryCoxModel.LogLike
								ColumnCount = BestT
								PoissonSummaries(Order).LogLike = SecondaryCoxModel.LogLike
								PoissonSummaries(Order).NumTerms = Order
								PoissonSummaries(Order).NumXs = SecondaryCoxModel.NumActiveXs
								TertiaryCoxModel = SecondaryCoxModel.Clone
							End If
						End If
						
					End If
				Next 
				
				' If no candidate beat Variance, selection ends with the best model kept in
				' TertiaryCoxModel.
				If ColumnCount = 0 Then
					SecondaryCoxModel = TertiaryCoxModel.Clone
					Exit For
				End If
				
				' The step log grows by 50 rows when full; Preserve keeps the earlier rows.
				RowOffset = RowOffset + 1
				If RowOffset > Rows Then
					Rows += 50
					ReDim Preserve PoissonDetails(Rows)
				End If
				PoissonDetails(RowOffset).Action = 1
				PoissonDetails(RowOffset).Varin = ColumnCount
				PoissonDetails(RowOffset).LogLike = Variance
				PoissonDetails(RowOffset).MX = TertiaryCoxModel.NumActiveXs
				PoissonDetails(RowOffset).NumTerms = Order
				RowCount = ColumnCount
				_model.Xs(ColumnCount) = 1
				SecondaryCoxModel = TertiaryCoxModel.Clone
				
				' For Type 2, each addition is followed by swaps: each splittable term except
				' GroupCount is removed in turn and each addable term is tried in its place. The
				' first swap that beats Variance is kept and logged as Action 2, and the pass
				' repeats while any swap was kept.
				If SecondaryCoxModel.NumActiveXs > 1 And _model.Type = 2 And ColumnCount <> GroupCount Then
					Do
						Right = 0
						For RunCount = 1 To _model.DataSet.NumTerms
							If LogLinearModelHelpers.IsTermSplittable(RunCount, _model.Resp, _model.DataSet, _model.Xs) = 1 And RunCount <> GroupCount Then
								'Add term for insertion.
								Bottom = 0
								_model.Xs(RunCount) = 0
								
								For Depth = 1 To _model.DataSet.NumTerms
									If LogLinearModelHelpers.IsTermReadyToAdd(Depth, _model.Resp, _model.DataSet, _model.Xs) = 1 And Depth <> RunCount And Depth <> GroupCount Then
										_model.Xs(Depth) = 1
										
										LogLinearModelHelpers.CollectDfVariables(_model.DataSet, SecondaryCoxModel.XDNum, _model.Xs, EndIndex)
										SecondaryCoxModel.NumActiveXs = EndIndex
										FitModel(_model, SecondaryCoxModel, CoxRegData, ParentPanel)
										If Variance < SecondaryCoxModel.LogLike Then
											TertiaryCoxModel = SecondaryCoxModel.Clone
											Variance = SecondaryCoxModel.LogLike
											Bottom = Depth
											Right = 1
											PoissonSummaries(Order).LogLike = SecondaryCoxModel.LogLike
											PoissonSummaries(Order).NumTerms = Order
											PoissonSummaries(Order).NumXs = SecondaryCoxModel.NumActiveXs
											RowOffset = RowOffset + 1
											If RowOffset > Rows Then
												Rows += 50
												ReDim Preserve PoissonDetails(Rows)
											End If
											PoissonDetails(RowOffset).Action = 2
											PoissonDetails(RowOffset).Varin = Depth
											PoissonDetails(RowOffset).VarOut = RunCount
											PoissonDetails(RowOffset).LogLike = SecondaryCoxModel.LogLike
											PoissonDetails(RowOffset).MX = SecondaryCoxModel.NumActiveXs
											PoissonDetails(RowOffset).NumTerms = Order
											Exit For
										Else
											' A failed swap clears the flag again and restores the
											' working model from the best one.
											_model.Xs(Depth) = 0
											SecondaryCoxModel = TertiaryCoxModel.Clone
										End If
									End If
								Next 
								' No better replacement was found, so the removed term goes back
								' in.
								If Bottom = 0 Then
									_model.Xs(RunCount) = 1
								End If
							End If
						Next 
						
					Loop While Right = 1
				End If
				SecondaryCoxModel.LLBest = Variance
				
			Next 
			
			' The best model is refitted and copied into _coxModel, which the statistics below
			' read; LogLike1 here is the LogLike0 of the last candidate fitted.
			SecondaryCoxModel = TertiaryCoxModel.Clone
			FitModel(_model, SecondaryCoxModel, CoxRegData, ParentPanel)
			
			_coxModel = SecondaryCoxModel.Clone
			
			_model.Iterations = _coxModel.Iterations
			_model.LogLike = _coxModel.LogLike
			
			
			If _model.LogLike1 < _model.LogLike Then
				_model.Improvement = 1 - System.Math.Exp(2 / (_model.Obs + _model.Events) * (_model.LogLike1 - _model.LogLike))
			Else
				_model.Improvement = 0
			End If
			
			CoxRegressionMethods.ComputeBaselineHazard(_model, CoxRegData, _coxModel, ParentPanel)
			
			'Compute Martingale Residuals if requested
			CoxRegressionMethods.ComputeResiduals(_model, CoxRegData, _coxModel, ParentPanel)
			
		End If
	End Sub 
	
End Class
End Namespace
