' Reads each filter-approved data row into survival records for a Cox regression, decoding
' failure, censored or missing status, entry and exit times, weights, covariate values and raw
' category codes, while accumulating counts, weight sums and time extremes in _analysisData. Kept
' rows are packed at the front of _regData, whose spare slots are trimmed afterwards. Categorical
' codes are then tabulated and remapped, and the model terms, contrasts and design matrix are
' built in that order, with tied times grouped last. An error from the empty-data check, from the
' model form or from the design matrix stage ends the load early.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder19

	Private Sub LoadCoxData()
		_blankText = ""

		'Allocate memory for the arrays
		ReDim _rowValues2(_maxVarNo)
		' _columnWidths holds, for each selected variable position, that variable's VarNo, which
		' is used below as the column to read continuous values from.
		ReDim _columnWidths(_analysisData.NumSelectedVars)

		'Load in the covariate numbers.
		For _rowIndex2 = 1 To _analysisData.NumSelectedVars
			_columnWidths(_rowIndex2) = _analysisData.Model.Vars(_rowIndex2).Var.VarNo
		Next _rowIndex2

		'Initialize catlevel types, missing value types
		ReDim _analysisData.Model.Cat(_analysisData.NumCats)
		ReDim _regData(_dataRowCount)
		_analysisData.NumUsedRows = 0
		_analysisData.Nt.Total = 0
		_analysisData.SumMissingWeights = 0
		_analysisData.NumFailures = 0
		_analysisData.NumCensored = 0
		_analysisData.SumCensoredWeights = 0.0
		_analysisData.SumFailureWeights = 0.0
		_analysisData.SumWeights = 0.0
		' Maxima start at a large negative sentinel and minima at a large positive one, so the
		' first kept time replaces each; a bound that no row reaches keeps its sentinel.
		_analysisData.MaxObservedTime = -1.7E+308
		_analysisData.MaxFailureTime = -1.7E+308
		_analysisData.MaxCensoredTime = -1.7E+308
		_analysisData.MinObservedTime = 1.7E+308
		_analysisData.MinFailureTime = 1.7E+308
		_analysisData.MinCensoredTime = 1.7E+308
		_analysisData.MaxFailureEndTime = -1.7E+308
		_analysisData.MaxCensoredEndTime = -1.7E+308
		_analysisData.MinFailureStartTime = 1.7E+308
		_analysisData.MinCensoredStartTime = 1.7E+308

		'Read through each data row marking missing values.
		For _currentRow = 1 To _dataRowCount
			' Progress is shown and pending events are processed on every 20th row, e.g. rows 20,
			' 40 and 60.
			If _currentRow Mod 20 = 0 Then
				ProgressReporter.DoEvents()
				NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(920181) & _currentRow)
			End If

			'Load row.
			If FilterEngine.IsRowAllowed(_currentRow) Then
				CellWriter.ReadRecord(_currentRow, _analysisData.NumSelectedVars, _argValues, _rowValues2, _decimalPlaces)

				' A positive result from ReadRecord is narrowed: the row is dropped only when one
				' of the first NumCats + NumGAs arguments is missing; otherwise the flag is
				' cleared and the row is kept.
				If _decimalPlaces > 0 Then
					_decimalPlaces = 0
					For _rowIndex2 = 1 To _analysisData.NumCats + _analysisData.NumGAs
						If _argValues(_rowIndex2).IsMissing Then
							_decimalPlaces = 1
							Exit For
						End If
					Next _rowIndex2
				End If

				'Load status.
				If _analysisData.StatusColumn = 0 Then
					_censorCode = 1
				Else
					' Status text is trimmed and upper-cased before comparing, so FailureValue and
					' CensorValue match only in that form; text matching neither falls back to
					' StatusCode unless the status argument is missing.
					_censorText = UCase(Trim(CStr(_rowValues2(_analysisData.StatusColumn))))
					If _censorText = "" Then
						_censorCode = -1
					Else
						If _censorText = _analysisData.FailureValue Then
							_censorCode = 1
						ElseIf _censorText = _analysisData.CensorValue Then
							_censorCode = 0
						ElseIf _argValues(_analysisData.StatusVar).IsMissing Then
							_censorCode = -1
						Else
							Select Case _analysisData.StatusCode
								Case 0
									_censorCode = 0
								Case 1
									_censorCode = 1
								Case Else
									_censorCode = -1
							End Select
						End If
					End If
				End If

				'Load the entry time.
				If _analysisData.EntryTimeColumn > 0 Then
					_startTime = CDbl(_rowValues2(_analysisData.EntryTimeColumn))
					' Negative entry times are clamped to zero.
					If _startTime < 0.0 Then _startTime = 0.0
				Else
					_startTime = 0.0
				End If

				'Save row.
				If _decimalPlaces = 0 Then
					_analysisData.NumUsedRows += 1
					_analysisData.Nt.Total += 1
					' NumUsedRows and Nt.Total rise together, so both index this same record; the
					' category call below relies on that.
					With _regData(_analysisData.NumUsedRows)
						.Row = _currentRow
						.Censor = _censorCode
						.Time = CDbl(_rowValues2(_analysisData.TimeColumn))

						'Observed times equal or less than zero are treated as missing.
						If .Time <= 0.0 Then
							.Time = 0.0
							.Censor = -1
						End If
						.Time0 = _startTime
						' Entry time is capped at exit time, e.g. entry 5 with time 3 gives Time0
						' = 3.
						If .Time < .Time0 Then .Time0 = .Time
						ReDim .X(_analysisData.NumGAs)
						ReDim .CI(_analysisData.NumCats)

						If _analysisData.NumGAs > 0 Then
							For _rowIndex2 = 1 To _analysisData.NumGAs
								_cellHeight = _rowIndex2
								.X(_cellHeight) = CDbl(_rowValues2(_columnWidths(_rowIndex2)))
							Next _rowIndex2
						End If
						If _analysisData.NumCats > 0 Then
							For _factorIndex = 1 To _analysisData.NumCats
								_factorVarIndex = _factorIndex + _analysisData.NumGAs
								With _analysisData.Model.Vars(_factorVarIndex)
									' Categorical variables follow the NumGAs continuous ones in
									' Model.Vars, so factor 1 is variable NumGAs + 1;
									' AddUniqueObject records each new value in the level list C
									' and stores a raw level index in this record's CI.
									LogLinearModelHelpers.AddUniqueObject(_rowValues2(.Var.VarNo), .Var.DataType, _analysisData.Model.Cat(_factorIndex).NumC, _analysisData.Model.Cat(_factorIndex).C, _regData(_analysisData.Nt.Total).CI(_factorIndex))
								End With
							Next _factorIndex
						End If

						If _analysisData.WeightColumn > 0.0 Then
							.Weight = CDbl(_rowValues2(_analysisData.WeightColumn))
							' A zero or negative weight keeps the row in NumUsedRows but marks it
							' missing, so it adds nothing to SumWeights.
							If .Weight <= 0.0 Then
								.Weight = 0.0
								.Censor = -1
							End If
						Else
							.Weight = 1.0
						End If

						'Time-weight products.
						_analysisData.SumTimeWeights = _analysisData.SumTimeWeights + .Time * .Weight
						_analysisData.SumTime0Weights = _analysisData.SumTime0Weights + .Time0 * .Weight

						'Overall max and min.
						If _analysisData.MaxObservedTime < .Time Then _analysisData.MaxObservedTime = .Time
						If _analysisData.MinObservedTime > .Time Then _analysisData.MinObservedTime = .Time

						'Censored and failure counts, max and min.
						Select Case .Censor
							Case 0
								'Censored
								_analysisData.NumCensored += 1
								_analysisData.SumCensoredWeights += .Weight
								_analysisData.SumWeights += .Weight
								If _analysisData.MaxCensoredTime < .Time Then _analysisData.MaxCensoredTime = .Time
								If _analysisData.MinCensoredTime > .Time Then _analysisData.MinCensoredTime = .Time
							Case 1
								'Failure
								_analysisData.NumFailures += 1
								_analysisData.SumFailureWeights += .Weight
								_analysisData.SumWeights += .Weight
								If _analysisData.MaxFailureTime < .Time Then _analysisData.MaxFailureTime = .Time
								If _analysisData.MinFailureTime > .Time Then _analysisData.MinFailureTime = .Time
							Case -1
								'Missing.
								_analysisData.NumMissingStatus += 1
						End Select
					End With
				Else
					' Reached when the row's flag stayed set above, so the row is not stored.
					_analysisData.SumMissingWeights += 1
				End If
			Else
				'Row excluded by the filter.
				_analysisData.NumFilteredRows += 1
			End If
		Next _currentRow

		ProgressReporter.DoEvents()

		' The load stops if no row was kept, or if every kept row had missing status, leaving
		' SumWeights at 0.
		If _analysisData.NumUsedRows <= 0 Or _analysisData.SumWeights <= 0.0 Then
			_analysisData.ErrorMessage = StringTable.GetString(949624)
			Exit Sub
		End If

		'Remove the empty spots at the end of rows.
		ReDim Preserve _regData(_analysisData.NumUsedRows)

		'Tabulate the categorical variables.
		If _analysisData.NumCats > 0 Then
			For _rowIndex2 = 1 To _analysisData.NumCats
				_catVarIndex = _rowIndex2 + _analysisData.NumGAs
				' Tabulation must run before the loop below, which uses the resulting CIS lookup
				' to replace each record's raw level index with its tabulated one.
				ColumnWriter.TabulateCategories(_analysisData.Model.Cat(_rowIndex2).NumC, _analysisData.Model.Cat(_rowIndex2).C, _analysisData.Model.Cat(_rowIndex2).CI,
					_analysisData.Model.Cat(_rowIndex2).CIS, _analysisData.Model.Vars(_catVarIndex).Var)
				_analysisData.Model.Vars(_catVarIndex).NumLevels = _analysisData.Model.Cat(_rowIndex2).NumC
			Next _rowIndex2
			For _recordIndex = 1 To _analysisData.NumUsedRows
				With _regData(_recordIndex)
					For _rowIndex2 = 1 To _analysisData.NumCats
						.CI(_rowIndex2) = _analysisData.Model.Cat(_rowIndex2).CIS(.CI(_rowIndex2))
					Next _rowIndex2
				End With
			Next _recordIndex

			' Category coding runs only after every factor's level count is known.
			ModelBuilder2.SetCategoryCoding(1, _analysisData.NumGAs, _analysisData.NumCats, _analysisData.NumVarsInModel, _catType, _analysisData.Model)
		End If

		If Len(_analysisData.Model.FormError) > 0 Then _analysisData.ErrorMessage = _analysisData.Model.FormError : Exit Sub

		LogLinearModelHelpers.BuildTerms(_analysisData.Model)

		If Len(_analysisData.Model.FormError) > 0 Then _analysisData.ErrorMessage = _analysisData.Model.FormError : Exit Sub

		ModelBuilder2.BuildContrasts(_analysisData.NumGAs, _analysisData.NumCats, _analysisData.Model)

		_analysisData.NumXs = _analysisData.Model.NumXs

		' The design matrix is built from _regData only after the terms and contrasts have set
		' Model.NumXs.
		CoxRegressionMethods.BuildDesignMatrix(_analysisData, _regData)

		_model.NumActiveXs = _analysisData.Model.NumXs
		' XDNum maps each active design column to itself, so all NumXs columns start active.
		ReDim _model.XDNum(_model.NumActiveXs)
		For _rowIndex2 = 1 To _model.NumActiveXs
			_model.XDNum(_rowIndex2) = _rowIndex2
		Next _rowIndex2

		If Len(_analysisData.ErrorMessage) > 0 Then Exit Sub

		' Tied times are grouped last, once every record holds its final design values.
		CoxRegressionMethods.SortAndGroupTiedTimes(_analysisData.NumUsedRows, _analysisData.NumTimeGroups, _regData)

	End Sub

End Class
End Namespace
