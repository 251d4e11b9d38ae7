' Prepares data for a Cox regression. It scans every data row and keeps each row that passes the
' filter and has no missing predictor, storing it as a record with exit time, entry time, censor
' flag, weight, continuous values and raw category indices, while per-class counts, weighted sums
' and time ranges accumulate in the analysis object. After the scan it tabulates category levels
' and remaps the indices, builds terms, contrasts and the design matrix, and finally sorts the
' records and groups tied times. Failures are reported through the analysis ErrorMessage and end
' the routine early.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder23
	
	Private Sub PrepareCoxData()
		_errorText = ""
		ReDim _recordValues(_maxVarNo)
		ReDim _varNumbers(_analysis.MaxNVar)
		For _currentX = 1 To _analysis.MaxNVar
			_varNumbers(_currentX) = _analysis.DataSet.Vars(_currentX).Var.VarNo
		Next _currentX
		ReDim _analysis.DataSet.Cat(_analysis.NumX)
		ReDim _records(_dataRowCount)
		_analysis.NCases = 0
		_analysis.RowSub.Total = 0
		_analysis.NMiss = 0
		_analysis.NFail = 0
		_analysis.NCensor = 0
		_analysis.SumCensor = 0
		_analysis.SumFail = 0
		_analysis.SumDF = 0
		' Extreme sentinels let the first real value replace them; a class that gets no record
		' keeps its sentinel.
		_analysis.MaxT = -1.7E+308
		_analysis.MaxNotCensor = -1.7E+308
		_analysis.MaxCensor = -1.7E+308
		_analysis.MinT = 1.7E+308
		_analysis.MinNotCensor = 1.7E+308
		_analysis.MinCensor = 1.7E+308
		_analysis.MaxOutlier = -1.7E+308
		_analysis.MaxT0 = -1.7E+308
		_analysis.MinOutlier = 1.7E+308
		_analysis.MinT0 = 1.7E+308
		For _rowIndex2 = 1 To _dataRowCount
			' Every 20th row yields to the UI and appends the row number to the notes panel as
			' progress.
			If _rowIndex2 Mod 20 = 0 Then
				ProgressReporter.DoEvents()
				Call NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(920181) & CStr(_rowIndex2))
			End If
			If FilterEngine.IsRowAllowed(_rowIndex2) Then
				Call CellWriter.ReadRecord(_rowIndex2, _analysis.MaxNVar, _args, _recordValues, _missingCount)
				' ReadRecord counts missing values over all MaxNVar variables, but only the
				' predictors 1..NumX+NumC decide exclusion, so the count is recomputed as 0 or 1.
				If _missingCount > 0 Then
					_missingCount = 0
					For _currentX = 1 To _analysis.NumX + _analysis.NumC
						If _args(_currentX).IsMissing Then
							_missingCount = 1
							Exit For
						End If
					Next _currentX
				End If
				' Censor flag: 1 marks a failure, 0 a censored case and -1 an outlier. Without a
				' censor variable every row counts as a failure.
				If _analysis.NCen = 0 Then
					_censorFlag = 1
				Else
					_categoryKey = UCase(Trim(CStr(_recordValues(_analysis.NCen))))
					If _categoryKey = "" Then
						_censorFlag = -1
					ElseIf _categoryKey = _analysis.CensorOnVal Then 
						_censorFlag = 1
					ElseIf _categoryKey = _analysis.CensorOffVal Then 
						_censorFlag = 0
					ElseIf _args(_analysis.CensorArgIndex).IsMissing Then 
						_censorFlag = -1
					Else
						' Values matching neither the on nor the off code are classed by
						' CensorType. For example, with CensorType 0 an unrecognized code counts
						' as censored.
						Select Case _analysis.CensorType
							Case 0
								_censorFlag = 0
							Case 1
								_censorFlag = 1
							Case Else
								_censorFlag = -1
						End Select
					End If
				End If
				If _analysis.NOrder > 0 Then
					' The NOrder column supplies the entry time, and negative values are clamped
					' to 0.
					_bandwidth = CDbl(_recordValues(_analysis.NOrder))
					If _bandwidth < 0 Then _bandwidth = 0
				Else
					_bandwidth = 0
				End If
				If _missingCount = 0 Then
					_analysis.NCases = _analysis.NCases + 1
					_analysis.RowSub.Total = _analysis.RowSub.Total + 1
					With _records(_analysis.NCases)
						.Row = _rowIndex2
						.Censor = _censorFlag
						.Time = CDbl(_recordValues(_analysis.NTime))
						' A non-positive exit time turns the record into an outlier, which keeps
						' it out of SumDF.
						If .Time <= 0 Then
							.Time = 0
							.Censor = -1
						End If
						.Time0 = _bandwidth
						' Entry may not follow exit. For example, Time 3 with Time0 5 gives Time0
						' 3.
						If .Time < .Time0 Then .Time0 = .Time
						ReDim .X(_analysis.NumC)
						ReDim .CI(_analysis.NumX)
						If _analysis.NumC > 0 Then
							For _currentX = 1 To _analysis.NumC
								_columnOffset = _currentX
								.X(_columnOffset) = CDbl(_recordValues(_varNumbers(_currentX)))
							Next _currentX
						End If
						If _analysis.NumX > 0 Then
							For _catIndex = 1 To _analysis.NumX
								_factorVarIndex = _catIndex + _analysis.NumC
								With _analysis.DataSet.Vars(_factorVarIndex)
									' RowSub.Total is incremented together with NCases, so this
									' addresses the current record. It stores the value's index in
									' the category's unsorted level list.
									Call LogLinearModelHelpers.AddUniqueObject(_recordValues(.Var.VarNo), .Var.DataType, _analysis.DataSet.Cat(_catIndex).NumC, _analysis.DataSet.Cat(_catIndex).C, _records(_analysis.RowSub.Total).CI(_catIndex))
								End With
							Next _catIndex
						End If
						If _analysis.NWeight > 0 Then
							.Weight = CDbl(_recordValues(_analysis.NWeight))
							' A non-positive weight also turns the record into an outlier.
							If .Weight <= 0 Then
								.Weight = 0
								.Censor = -1
							End If
						Else
							.Weight = 1
						End If
						' These sums and the T and T0 ranges include outlier records, since they
						' are updated before the censor class is checked.
						_analysis.TSum = _analysis.TSum + .Time * .Weight
						_analysis.T0Sum = _analysis.T0Sum + .Time0 * .Weight
						If _analysis.MaxT0 < .Time0 Then _analysis.MaxT0 = .Time0
						If _analysis.MinT0 > .Time0 Then _analysis.MinT0 = .Time0
						If _analysis.MaxT < .Time Then _analysis.MaxT = .Time
						If _analysis.MinT > .Time Then _analysis.MinT = .Time
						' Only censored and failed records add weight to SumDF; outliers are
						' counted in NOut alone.
						Select Case .Censor
							Case 0
								_analysis.NCensor = _analysis.NCensor + 1
								_analysis.SumCensor = _analysis.SumCensor + .Weight
								_analysis.SumDF = _analysis.SumDF + .Weight
								If _analysis.MaxCensor < .Time Then _analysis.MaxCensor = .Time
								If _analysis.MinCensor > .Time Then _analysis.MinCensor = .Time
							Case 1
								_analysis.NFail = _analysis.NFail + 1
								_analysis.SumFail = _analysis.SumFail + .Weight
								_analysis.SumDF = _analysis.SumDF + .Weight
								If _analysis.MaxNotCensor < .Time Then _analysis.MaxNotCensor = .Time
								If _analysis.MinNotCensor > .Time Then _analysis.MinNotCensor = .Time
							Case -1
								_analysis.NOut = _analysis.NOut + 1
								If _analysis.MaxOutlier < .Time Then _analysis.MaxOutlier = .Time
								If _analysis.MinOutlier > .Time Then _analysis.MinOutlier = .Time
						End Select
					End With
				Else
					_analysis.NMiss = _analysis.NMiss + 1
				End If
			Else
				_analysis.NDel = _analysis.NDel + 1
			End If
		Next _rowIndex2
		ProgressReporter.DoEvents()
		' The routine fails when no row was kept or when kept failures and censored cases carry no
		' total weight.
		If _analysis.NCases <= 0 Or _analysis.SumDF <= 0 Then
			_analysis.ErrorMessage = StringTable.GetString(949624)
		Else
			' Trims the array, which was sized for every data row, down to the kept records.
			ReDim Preserve _records(_analysis.NCases)
			If _analysis.NumX > 0 Then
				For _currentX = 1 To _analysis.NumX
					_colIndex = _currentX + _analysis.NumC
					' Tabulation yields the final level count and, in CIS, a map from each raw
					' index to its tabulated position.
					Call ColumnWriter.TabulateCategories(_analysis.DataSet.Cat(_currentX).NumC, _analysis.DataSet.Cat(_currentX).C, _analysis.DataSet.Cat(_currentX).CI, _analysis.DataSet.Cat(_currentX).CIS, _analysis.DataSet.Vars(_colIndex).Var)
					_analysis.DataSet.Vars(_colIndex).NumLevels = _analysis.DataSet.Cat(_currentX).NumC
				Next _currentX
				For _lineWidth = 1 To _analysis.NCases
					With _records(_lineWidth)
						For _currentX = 1 To _analysis.NumX
							' Replaces each record's raw category index with its tabulated index
							' through CIS.
							.CI(_currentX) = _analysis.DataSet.Cat(_currentX).CIS(.CI(_currentX))
						Next _currentX
					End With
				Next _lineWidth
				Call ModelBuilder2.SetCategoryCoding(1, _analysis.NumC, _analysis.NumX, _analysis.NestedModels, _categoryModel, _analysis.DataSet)
			End If
			If Len(_analysis.DataSet.FormError) > 0 Then
				_analysis.ErrorMessage = _analysis.DataSet.FormError
				Exit Sub
			End If
			Call LogLinearModelHelpers.BuildTerms(_analysis.DataSet)
			If Len(_analysis.DataSet.FormError) > 0 Then
				_analysis.ErrorMessage = _analysis.DataSet.FormError
				Exit Sub
			End If
			Call ModelBuilder2.BuildContrasts(_analysis.NumC, _analysis.NumX, _analysis.DataSet)
			_analysis.NumActiveXs = _analysis.DataSet.NumXs
			Call CoxRegressionMethods.BuildDesignMatrix(_analysis, _records)
			_coxModel.NumActiveXs = _analysis.DataSet.NumXs
			ReDim _coxModel.XDNum(_coxModel.NumActiveXs)
			' Every active predictor is mapped to its own design column, in order.
			For _currentX = 1 To _coxModel.NumActiveXs
				_coxModel.XDNum(_currentX) = _currentX
			Next _currentX
			If Len(_analysis.ErrorMessage) > 0 Then Exit Sub
			' Sorting and grouping of tied times runs last because it works on the finished
			' records.
			Call CoxRegressionMethods.SortAndGroupTiedTimes(_analysis.NCases, _analysis.NumTimes, _records)
		End If
	End Sub
End Class
End Namespace
