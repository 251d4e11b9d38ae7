Namespace Reporting
Partial Friend NotInheritable Class RegressionReportWriter

	Private Sub RunSubsetSearch(ByRef d As FENBEFEN.NBRegSumType, ByRef e As FENBEFEN.NBSubModelType)

		Dim i As Int32, Term As Int32, ktry As Int32, nDf As Int32, j As Int32, LL0 As Double, ic As Int32, k As Int32

		Dim ati As Int32

		If d.SSType = 0 Then 'summary output only, backwards fit
			ReDim d.Status(d.Model.NumXs)
			e.NumActiveXs = d.Model.NumXs
			If _computeTermFits Then
				'If bkw selection and estimate negative binomial parameter, do a backwards fit so that when you compute significant tests you are testing against the reduced models (including just terms in effect in that step).
				'Compute a prelim likelihood result for each term dropped from model, with NB parameter set at final estimate.
				For Term = 1 + d.Model.Intercept To d.Model.NumTerms
					ProgressReporter.DoEvents()
					' Each drop-one fit starts from a fresh clone of e, so earlier fits do not
					' alter the next one.
					_primaryModel = CType(e.Clone, FENBEFEN.NBSubModelType)
					ReDim _primaryModel.IXD(d.Model.NumXs)
					'Get index d of the active terms for this model.
					k = 0
					' Keeps every column whose term differs from Term. k ends as the column count
					' of the reduced model.
					For i = 1 To d.Model.NumXs
						If d.Model.df(i).Term <> Term Then
							k += 1
							_primaryModel.IXD(k) = i
						End If
					Next i
					_primaryModel.NumActiveXs = k
					'Estimate model given active and independent terms.
					FitModel(d, _primaryModel, _dataRows, _panelForm)
					' Stores the likelihood of the model without this term, for the later ratio
					' tests.
					d.Model.Terms(Term).LogLike = _primaryModel.LogLike
				Next Term
			End If
			'Estimate full model or model with one fewer term taken out (if estimating NB parameter and doing a backwards fit).
			FitModel(d, e, _dataRows, _panelForm)
			If Len(d.FormError) > 0 Then Exit Sub

			'Save data likelihood (data likelihood for deleted model case).
			d.Iterations = e.Iterations
			d.LogLike = e.LogLike

			'Get likelihood ratio tests.
			FillSummary(d)
			If Len(d.FormError) > 0 Then Exit Sub

			ReDim d.Status(d.Model.NumXs)
			For j = 1 To d.Model.NumXs
				d.Status(j) = 1
			Next j
		Else 'forward or stepwise selection
			ReDim d.Status(d.Model.NumTerms)
			'Initialize data structures and add intercept
			If d.SSMaxVars > d.Model.NumTerms Then d.SSMaxVars = d.Model.NumTerms

			ktry = 100
			StepCount = 0
			ReDim Steps(ktry)
			ReDim StepSummaries(d.SSMaxVars + 1)

			_primaryModel = CType(e.Clone, FENBEFEN.NBSubModelType)

			If d.Model.Intercept Then
				d.Status(1) = 1
				e.IXD(1) = 1
				StepSummaries(1).NumTerms = 1
				StepSummaries(1).NumXs = 1
				StepSummaries(1).LogLike = d.LogLike0
			End If

			' Any fitted likelihood beats this. LL0 is never reset between sizes, so a new term or
			' swap is kept only if it beats every earlier best.
			LL0 = -1.7E+308
			For ic = 1 + d.Model.Intercept To d.SSMaxVars
				'Find the term to add to the model.
				_bestTermIndex = 0
				LogLinearModelHelpers.CollectDfVariables(d.Model, _primaryModel.IXD, d.Status, _baseXCount)
				nDf = 0
				For Term = 1 + d.Model.Intercept To d.Model.NumTerms
					ati = LogLinearModelHelpers.IsTermReadyToAdd(Term, d.Hierarchical, d.Model, d.Status)
					'Try adding term to the model.
					If ati = 1 Then
						' nDf still holds the previous candidate's degrees of freedom. Zeroing
						' those slots keeps a shorter term from inheriting stale column indices.
						k = _baseXCount
						If nDf > 0 Then
							For ati = 1 To nDf
								k += 1
								_primaryModel.IXD(k) = 0
							Next ati
						End If

						k = _baseXCount
						nDf = d.Model.Terms(Term).NumDF
						For ati = 1 To nDf
							k += 1
							_primaryModel.IXD(k) = d.Model.Terms(Term).df(ati)
						Next ati


						_primaryModel.NumActiveXs = k

						FitModel(d, _primaryModel, _dataRows, _panelForm)
						' The intercept step is recorded only once, on the first fit, while
						' StepCount is still 0.
						If d.Model.Intercept = 1 AndAlso StepCount = 0 Then
							'Add the intercept to the final result summary set.
							StepCount = 1
							Steps(StepCount).Action = 1
							Steps(StepCount).Varin = 1
							Steps(StepCount).LogLike = d.LogLike0
							Steps(StepCount).MX = 1
							Steps(StepCount).NumTerms = 1
							StepSummaries(1).LogLike = d.LogLike0
							StepSummaries(1).NumTerms = 1
							StepSummaries(1).NumXs = 1
						End If

						If LL0 < _primaryModel.LogLike Then
							'This model is the best to date. Save the information needed to recover the model if it proves to be the best of the lot.
							LL0 = _primaryModel.LogLike
							_bestTermIndex = Term
							With StepSummaries(ic)
								.LogLike = _primaryModel.LogLike
								.NumTerms = ic
								.NumXs = _primaryModel.NumActiveXs
								.AIC1 = _primaryModel.AIC1
								.AICn = _primaryModel.AICn
								.Deviance = _primaryModel.Deviance
								.R2 = _primaryModel.R2
							End With
							_bestModel = CType(_primaryModel.Clone, FENBEFEN.NBSubModelType)
						End If
					End If
				Next Term

				If _bestTermIndex = 0 Then
					'No new term to add to the model was found, so exit.
					_primaryModel = CType(_bestModel.Clone, FENBEFEN.NBSubModelType)
					' No candidate improved the likelihood, so selection stops early and jumps to
					' the final refit of the best model found so far.
					GoTo 91
				End If

				'Add term to the summary data structures.
				StepCount += 1

				' Steps starts with 100 slots and grows by 50 whenever StepCount passes the end.
				If StepCount > ktry Then
					ktry += 50
					ReDim Preserve Steps(ktry)
				End If
				With Steps(StepCount)
					.Action = 1
					.Varin = _bestTermIndex
					.LogLike = LL0
					.MX = _bestModel.NumActiveXs
					.NumTerms = ic
				End With
				d.Status(_bestTermIndex) = 1
				_primaryModel = CType(_bestModel.Clone, FENBEFEN.NBSubModelType)

				'CHECK TO SEE IF SOME MODELS SHOULD BE DELETED FROM THE MODEL
				If _primaryModel.NumActiveXs <= d.Model.Intercept + 1 Or d.SSType <> 2 Then GoTo 82
				' Swaps are tried only for stepwise selection (SSType 2) and only when the model
				' has more than the intercept plus one column.
				Do
					_sectionIndex = 0
					For Term = 1 + d.Model.Intercept To d.Model.NumTerms
						ati = LogLinearModelHelpers.IsTermSplittable(Term, d.Hierarchical, d.Model, d.Status)
						If ati = 1 Then
							j = 0
							' The term is removed tentatively. It is restored below if no
							' replacement beats LL0.
							d.Status(Term) = 0
							For k = 1 + d.Model.Intercept To d.Model.NumTerms
								ati = LogLinearModelHelpers.IsTermReadyToAdd(k, d.Hierarchical, d.Model, d.Status)
								If ati = 1 And k <> Term Then
									d.Status(k) = 1
									'Estimate model.
									LogLinearModelHelpers.CollectDfVariables(d.Model, _primaryModel.IXD, d.Status, _baseXCount)
									_primaryModel.NumActiveXs = _baseXCount
									FitModel(d, _primaryModel, _dataRows, _panelForm)
									If LL0 < _primaryModel.LogLike Then
										_bestModel = CType(_primaryModel.Clone, FENBEFEN.NBSubModelType)
										LL0 = _primaryModel.LogLike
										' The first improving swap is taken and the search for
										' this term stops. The outer loop repeats while any swap
										' was made.
										j = k : _sectionIndex = 1
										With StepSummaries(ic)
											.LogLike = _primaryModel.LogLike
											.NumTerms = ic
											.NumXs = _primaryModel.NumActiveXs
											.AIC1 = _primaryModel.AIC1
											.AICn = _primaryModel.AICn
											.Deviance = _primaryModel.Deviance
											.R2 = _primaryModel.R2
										End With
										StepCount += 1   'summary output infrastructure
										If StepCount > ktry Then
											ktry += 50
											ReDim Preserve Steps(ktry)
										End If
										With Steps(StepCount)    'summary output
											.Action = 2
											.Varin = k
											.VarOut = Term
											.LogLike = _primaryModel.LogLike
											.MX = _primaryModel.NumActiveXs
											.NumTerms = ic
											.AIC1 = _primaryModel.AIC1
											.AICn = _primaryModel.AICn
											.Deviance = _primaryModel.Deviance
											.R2 = _primaryModel.R2
										End With
										Exit For
									Else 'reset status list to original status
										' Undoes the candidate and returns to the best model, so
										' the next candidate starts from it.
										d.Status(k) = 0 : _primaryModel = CType(_bestModel.Clone, FENBEFEN.NBSubModelType)
									End If
								End If
							Next k
							If j = 0 Then d.Status(Term) = 1
						End If
					Next Term
				Loop While _sectionIndex = 1
82:				_primaryModel.LLBest = LL0
			Next ic

91:			_primaryModel = CType(_bestModel.Clone, FENBEFEN.NBSubModelType)
			FitModel(d, _primaryModel, _dataRows, _panelForm)
			' e is passed ByRef, so the caller receives the refitted best model.
			e = CType(_primaryModel.Clone, FENBEFEN.NBSubModelType)
			e.LLBest = LL0
			d.Iterations = e.Iterations
			d.LogLike = e.LogLike
			If d.LogLike0 < d.LogLikeMax Then
				' For example, LogLike0 = -100, LogLikeMax = -50 and LLBest = -60 give |40 / 50| =
				' 0.8. The guard above prevents a zero or negative denominator.
				d.R2 = Math.Abs((e.LLBest - d.LogLike0) / Math.Abs(d.LogLikeMax - d.LogLike0))
				e.R2 = d.R2
			Else
				d.R2 = 0.0#
				e.R2 = 0.0#
			End If
		End If

	End Sub

	Private Sub FillSummary(ByRef d As FENBEFEN.NBRegSumType)

		Dim j As Int32, jp As Int32

		d.Storage.NumSV = 9
		d.Storage.IDstr = StringTable.GetString(1071859)

		d.Storage.RtOffset = 16

		'Columns 1-4 of the lrt table contain the formatted results.
		'Columns 5-9 are free to be used for whatever calculations are
		'required.
		d.Storage.FirstCol = 50
		d.Storage.DesCol = 51
		ReDim d.Storage.NCols(d.Storage.NumSV)
		For jp = 1 To d.Storage.NumSV
			Select Case jp
				Case 1
					' Slopes only: with NumXs = 5 and Intercept = 1 this gives 4 columns.
					d.Storage.NCols(jp) = d.Model.NumXs - d.Model.Intercept
				Case 2, 3, 4, 5, 6, 7, 8
					d.Storage.NCols(jp) = 1
				Case 9
					d.Storage.NCols(jp) = d.Model.NumXs
			End Select
		Next jp
		ColumnWriter.SetupColumns(d.Storage, _labels, _coefficientRows)
		If Len(d.Storage.ErrStr) > 0 Then
			' The error moves to FormError, where callers check it, and is cleared from Storage.
			d.FormError = d.Storage.ErrStr : d.Storage.ErrStr = ""
			Exit Sub
		End If

	End Sub
End Class
End Namespace
