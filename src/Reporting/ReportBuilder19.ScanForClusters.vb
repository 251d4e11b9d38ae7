' Selects and fits a Cox regression model, either by fitting every X at once or by a stepwise
' search over terms, and stores the fit statistics in _analysisData. With SearchMethod 0 the full
' model is fitted, optionally after one refit per term with that term's Xs left out. Otherwise
' terms are added one at a time by largest log likelihood, and SearchMethod 2 adds repeated swap
' passes after each addition. Additions and swaps are logged in _stepwiseDetails, and the best fit
' of each step in _stepwiseSummaries. Both paths end by computing R squared, baseline hazard and
' residuals from the chosen model.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder19

	Private Sub ScanForClusters()

		If _analysisData.SearchMethod = 0 Then
			' InModel is sized by X count here and stays all zero during the leave-one-out fits;
			' it is set to all ones after the full fit.
			ReDim _analysisData.InModel(_analysisData.DataSet.NumXs)

			_model.NumActiveXs = _analysisData.DataSet.NumXs
			If _termTablesWanted <> 0 Then
				For _termIndex = 1 To _analysisData.DataSet.NumTerms
					ProgressReporter.DoEvents()

					' Each pass starts from a fresh copy of _model, so the reduced XDNum list
					' never changes the full model.
					_fullModel = DirectCast(_model.Clone(), Cox.CoxModelType)

					ReDim _fullModel.XDNum(_analysisData.DataSet.NumXs)
					_catVarIndex = 0
					' Lists, in order, each X whose term is not the current one; e.g. with four Xs
					' on terms 1,1,2,3 and term 1 left out, XDNum becomes 3,4 and NumActiveXs 2.
					For _rowIndex2 = 1 To _analysisData.DataSet.NumXs
						If (_analysisData.DataSet.df(_rowIndex2).Term <> _termIndex) Then
							_catVarIndex = _catVarIndex + 1
							_fullModel.XDNum(_catVarIndex) = _rowIndex2
						End If
					Next
					_fullModel.NumActiveXs = _catVarIndex
					CoxRegressionMethods.FitModel(_analysisData, _fullModel, _regData, _notesPanel)

					' Each term's reduced-model log likelihood is stored for comparison with the
					' full model fitted below.
					_analysisData.DataSet.Terms(_termIndex).LogLike = _fullModel.LogLike
				Next
			End If

			CoxRegressionMethods.FitModel(_analysisData, _model, _regData, _notesPanel)

			_analysisData.LogLikelihood = _model.LogLike
			_analysisData.LogLikelihood0 = _model.LogLike0
			' R squared is 1 - exp(2/n (LL0 - LL)) with n = events plus censored; e.g. n 100, LL0
			' -200, LL -190 gives 1 - exp(-0.2), about 0.18. It is 0 unless the fit beats the null
			' model.
			If (_analysisData.LogLikelihood0 < _analysisData.LogLikelihood) Then
				_analysisData.RSquared = 1 - Math.Exp(2.0 / (_analysisData.NumEvents + _analysisData.NumCensored) * (_analysisData.LogLikelihood0 - _analysisData.LogLikelihood))
			Else
				_analysisData.RSquared = 0
			End If

			CoxRegressionMethods.ComputeBaselineHazard(_analysisData, _regData, _model, _notesPanel)
			CoxRegressionMethods.ComputeResiduals(_analysisData, _regData, _model, _notesPanel)
			' Stops before settings are loaded and InModel is filled if either computation set an
			' error message.
			If (Len(_analysisData.ErrorMessage) > 0) Then
				Exit Sub
			End If
			_analysisData.IterationCount = _model.Iterations
			LoadProjectSettings()
			If (Len(_analysisData.ErrorMessage) > 0) Then
				Exit Sub
			End If

			ReDim _analysisData.InModel(_analysisData.DataSet.NumXs)
			For _rowIndex2 = 1 To _analysisData.DataSet.NumXs
				_analysisData.InModel(_rowIndex2) = 1
			Next

		Else
			' In the stepwise path InModel is indexed by term, not by X, and MaxTerms is capped so
			' the step loop cannot run past the term count.
			ReDim _analysisData.InModel(_analysisData.DataSet.NumTerms)
			If (_analysisData.MaxTerms > _analysisData.DataSet.NumTerms) Then
				_analysisData.MaxTerms = _analysisData.DataSet.NumTerms
			End If

			' The detail log starts with room for 100 entries and grows by 50 whenever an add or
			' swap would overflow it.
			_logCapacity = 100

			_sectionCount = 0
			ReDim _stepwiseDetails(_logCapacity)
			ReDim _stepwiseSummaries(_analysisData.MaxTerms + 1)

			_fullModel = DirectCast(_model.Clone(), Cox.CoxModelType)

			' Starting near the lowest Double makes the first candidate fitted the best. It is not
			' reset between steps, so a later step adds a term only if it beats the previous best
			' log likelihood.
			_bestLogLikelihood = -1.7E+308

			For _stepIndex = 1 To _analysisData.MaxTerms
				_groupCount = 0

				' Rebuilds XDNum from the terms already in the model; _includedXCount receives the
				' number of slots used, and candidate Xs are placed after them.
				LogLinearModelHelpers.CollectDfVariables(_analysisData.DataSet, _fullModel.XDNum, _analysisData.InModel, _includedXCount)
				_candidateDfCount = 0
				For _termIndex = 1 To _analysisData.DataSet.NumTerms
					If (LogLinearModelHelpers.IsTermReadyToAdd(_termIndex, _analysisData.ModelHierarchy, _analysisData.DataSet, _analysisData.InModel) = 1) Then
						_catVarIndex = _includedXCount
						' Clears the slots the previous candidate wrote; e.g. with three included
						' Xs and a two-df previous candidate, slots 4 and 5 are zeroed.
						If (_candidateDfCount > 0) Then
							For _dfIndex = 1 To _candidateDfCount
								_catVarIndex = _catVarIndex + 1
								_fullModel.XDNum(_catVarIndex) = 0
							Next
						End If
						' load up vars

						_catVarIndex = _includedXCount
						_candidateDfCount = _analysisData.DataSet.Terms(_termIndex).NumDF
						For _dfIndex = 1 To _candidateDfCount
							_catVarIndex = _catVarIndex + 1
							_fullModel.XDNum(_catVarIndex) = _analysisData.DataSet.Terms(_termIndex).df(_dfIndex)
						Next
						_fullModel.NumActiveXs = _catVarIndex
						CoxRegressionMethods.FitModel(_analysisData, _fullModel, _regData, _notesPanel)
						' The null log likelihood from the latest fit is the one the final R
						' squared uses.
						_analysisData.LogLikelihood0 = _fullModel.LogLike0
						' Only the first fit of the whole search writes the null-model entry, so
						' detail entry 1 has Action 0 and no variable.
						If (_sectionCount = 0) Then
							_sectionCount = 1
							_stepwiseDetails(_sectionCount).Action = 0
							_stepwiseDetails(_sectionCount).Varin = 0
							_stepwiseDetails(_sectionCount).LogLike = _fullModel.LogLike0
							_stepwiseDetails(_sectionCount).MX = 0
							_stepwiseDetails(_sectionCount).NumTerms = 0
							' zero explicitly
							_stepwiseSummaries(1).LogLike = _fullModel.LogLike0
							_stepwiseSummaries(1).NumTerms = 0
							_stepwiseSummaries(1).NumXs = 0

						End If

						' find variable with largest LL
						If (_bestLogLikelihood < _fullModel.LogLike) Then
							_bestLogLikelihood = _fullModel.LogLike
							_groupCount = _termIndex

							' store best
							_stepwiseSummaries(_stepIndex).LogLike = _fullModel.LogLike
							_stepwiseSummaries(_stepIndex).NumTerms = _stepIndex
							_stepwiseSummaries(_stepIndex).NumXs = _fullModel.NumActiveXs

							' A copy of the best fit is kept because _fullModel is overwritten by
							' each later candidate.
							_reducedModel = DirectCast(_fullModel.Clone(), Cox.CoxModelType)
						End If
					End If
				Next
				' add in best var
				If (_groupCount = 0) Then
					_fullModel = DirectCast(_reducedModel.Clone(), Cox.CoxModelType)
					Exit For
				End If

				_sectionCount = _sectionCount + 1
				If (_sectionCount > _logCapacity) Then
					_logCapacity = _logCapacity + 50
					ReDim Preserve _stepwiseDetails(_logCapacity)
				End If
				_stepwiseDetails(_sectionCount).Action = 1
				' add
				_stepwiseDetails(_sectionCount).Varin = _groupCount
				_stepwiseDetails(_sectionCount).LogLike = _bestLogLikelihood
				_stepwiseDetails(_sectionCount).MX = _reducedModel.NumActiveXs
				_stepwiseDetails(_sectionCount).NumTerms = _stepIndex
				_sampleSizeN = _groupCount
				_analysisData.InModel(_groupCount) = 1
				_fullModel = DirectCast(_reducedModel.Clone(), Cox.CoxModelType)

				' now do single parameter deletion
				If (_fullModel.NumActiveXs > 1 And _analysisData.SearchMethod = 2) Then
					Do
						_swapMade = 0
						For _removedTerm = 1 To _analysisData.DataSet.NumTerms
							' Each removable term is taken out in turn, and every other ready term
							' is tried in its place.
							If (LogLinearModelHelpers.IsTermSplittable(_removedTerm, _analysisData.ModelHierarchy, _analysisData.DataSet, _analysisData.InModel) = 1) Then
								_replacementTerm = 0
								_analysisData.InModel(_removedTerm) = 0
								For _addedTerm = 1 To _analysisData.DataSet.NumTerms
									If (LogLinearModelHelpers.IsTermReadyToAdd(_addedTerm, _analysisData.ModelHierarchy, _analysisData.DataSet, _analysisData.InModel) = 1) And _addedTerm <> _removedTerm Then
										_analysisData.InModel(_addedTerm) = 1
										LogLinearModelHelpers.CollectDfVariables(_analysisData.DataSet, _fullModel.XDNum, _analysisData.InModel, _includedXCount)
										_fullModel.NumActiveXs = _includedXCount
										CoxRegressionMethods.FitModel(_analysisData, _fullModel, _regData, _notesPanel)

										' A swap is kept only if it beats the best log likelihood;
										' the first such swap ends the trials for this removed
										' term, and the Do loop repeats the pass while swaps are
										' made.
										If (_bestLogLikelihood < _fullModel.LogLike) Then
											_reducedModel = DirectCast(_fullModel.Clone(), Cox.CoxModelType)
											_bestLogLikelihood = _fullModel.LogLike
											_replacementTerm = _addedTerm
											_swapMade = 1
											_stepwiseSummaries(_stepIndex).LogLike = _fullModel.LogLike
											_stepwiseSummaries(_stepIndex).NumTerms = _stepIndex
											_stepwiseSummaries(_stepIndex).NumXs = _fullModel.NumActiveXs
											_sectionCount = _sectionCount + 1
											If (_sectionCount > _logCapacity) Then
												_logCapacity = _logCapacity + 50
												ReDim Preserve _stepwiseDetails(_logCapacity)
											End If
											' Keep if improve
											_stepwiseDetails(_sectionCount).Action = 2

											' these are in and out
											_stepwiseDetails(_sectionCount).Varin = _addedTerm
											_stepwiseDetails(_sectionCount).VarOut = _removedTerm
											_stepwiseDetails(_sectionCount).LogLike = _fullModel.LogLike
											_stepwiseDetails(_sectionCount).MX = _fullModel.NumActiveXs
											_stepwiseDetails(_sectionCount).NumTerms = _stepIndex
											Exit For
										Else
											' A failed trial undoes the addition and restores the
											' model from the best copy.
											_analysisData.InModel(_addedTerm) = 0
											_fullModel = DirectCast(_reducedModel.Clone(), Cox.CoxModelType)

										End If
									End If

								Next

								' With no better replacement, the removed term goes back into the
								' model.
								If (_replacementTerm = 0) Then _analysisData.InModel(_removedTerm) = 1
							End If

						Next
					Loop Until (_swapMade <> 1)
				End If
				_fullModel.LLBest = _bestLogLikelihood

			Next
			' The best model is refitted and copied into _model, which the final statistics,
			' hazard and residuals use, as in the full-model path.
			_fullModel = DirectCast(_reducedModel.Clone(), Cox.CoxModelType)
			CoxRegressionMethods.FitModel(_analysisData, _fullModel, _regData, _notesPanel)

			_model = DirectCast(_fullModel.Clone(), Cox.CoxModelType)
			_analysisData.IterationCount = _model.Iterations
			_analysisData.LogLikelihood = _model.LogLike
			If (_analysisData.LogLikelihood0 < _analysisData.LogLikelihood) Then
				_analysisData.RSquared = 1 - Math.Exp(2.0 / (_analysisData.NumEvents + _analysisData.NumCensored) * (_analysisData.LogLikelihood0 - _analysisData.LogLikelihood))
			Else
				_analysisData.RSquared = 0
			End If

			CoxRegressionMethods.ComputeBaselineHazard(_analysisData, _regData, _model, _notesPanel)
			CoxRegressionMethods.ComputeResiduals(_analysisData, _regData, _model, _notesPanel)
		End If
	End Sub

End Class
End Namespace
