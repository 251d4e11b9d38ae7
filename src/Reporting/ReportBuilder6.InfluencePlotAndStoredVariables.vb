' Turns the fitted regression model into report output: a single scatter plot chosen by plot type,
' and a listing of the model's stored variables. BuildInfluencePlot first fills the plot
' parameters and axis labels from the model and the option blocks in _dataBlocks. It then calls
' RegressionEngine2.ComputePrediction for each used row into the shared _currentObservation and
' hands the collected points to PlotWriter2.WritePlot. WriteStoredVariables writes one row per
' active stored variable through ReportPrinter. It rebuilds the header whenever _linesOnPage drops
' to 0.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder6

	''' <summary>
	''' plotType selects, in matching cases 1 to 8, both the axis labels and the per-row X/Y values;
	''' variableIndex is the model Xd column used by types 5 to 8; optionIndex, editIndex and
	''' labelIndex pick entries of _dataBlocks.
	''' </summary>
	Private Sub BuildInfluencePlot(ByVal variableIndex As Integer, ByVal plotType As Integer, ByVal optionIndex As Integer, ByVal editIndex As Integer, ByVal labelIndex As Integer)
		Dim pointCount As Integer
		Dim parms As ScatterPlots.SpInParmsType
		With parms
			.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
			' The label and edit flags come from the first value of their data blocks, converted
			' to Integer.
			.VariableLabels = CInt(_dataBlocks(labelIndex).Values(0))
			.EditInteractive = CInt(_dataBlocks(editIndex).Values(0))
			Dim points() As ScatterPlots.PlotArrayType
			Dim row As Integer
			Dim rowIndex As Integer
			' The display options are copied from the option block, whose Values(0) is also passed
			' on to the plot writer at the end.
			With _dataBlocks(optionIndex)
				parms.PlotSubType = .PlotSubType
				parms.ShowRadiusPct = .ShowRadiusPct
				parms.ShowAlpha = .ShowAlpha
				parms.ShowNoInt = .ShowNoInt
			End With
			.Overlay = 0
			.NumGroups = 1
			' ReDim to 1 gives indexes 0 and 1; only index 1 is set, matching NumGroups = 1 and
			' the Group = 1 given to every point.
			ReDim .GroupName(1)
			.GroupName(1) = StringTable.GetString(120110)
			.Labels.G = StringTable.GetString(120110)
			.Labels.T1 = ""
			.Labels.T2 = ""
			.Labels.XVarDataType = DataTypes.DataKind.Number
			.Labels.YVarDataType = DataTypes.DataKind.Number

			' Every case sets NumRows to Nobs, which sizes the point array; after the loop it is
			' replaced by the real point count.
			Select Case plotType
				Case 1 'Y vs Pred
					.NumRows = _regressionModel.Nobs
					.Labels.XVar = _regressionModel.Mdl.VLab(_regressionModel.YPos)
					.Labels.YVar = _regressionModel.Mdl.VLab(_regressionModel.YPos)
					.Labels.X = StringTable.GetString(952578)
					.Labels.Y = StringTable.GetString(567891) & .Labels.YVar
					.Labels.T = StringTable.GetString(1165944) & .Labels.Y & StringTable.GetString(567973) & .Labels.X
					.OutMsg = StringTable.GetString(1165997)
				Case 2 'RowNumber
					.NumRows = _regressionModel.Nobs
					.Labels.XVar = StringTable.GetString(10248)
					.Labels.YVar = _regressionModel.Mdl.VLab(_regressionModel.YPos)
					.Labels.X = StringTable.GetString(10248)
					.Labels.Y = StringTable.GetString(567891) & .Labels.YVar
					.Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
					.OutMsg = StringTable.GetString(952525)
				Case 3 'Residuals versus Predicted
					.NumRows = _regressionModel.Nobs
					.Labels.XVar = StringTable.GetString(864486)
					.Labels.YVar = _regressionModel.Mdl.VLab(_regressionModel.YPos)
					.Labels.X = .Labels.XVar
					.Labels.Y = StringTable.GetString(1166062) & .Labels.YVar
					.Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
					.OutMsg = StringTable.GetString(1166087)
				Case 4 'Prediction Limit versus Predicted
					.NumRows = _regressionModel.Nobs
					.Labels.YVar = _regressionModel.Mdl.VLab(_regressionModel.YPos)
					.Labels.XVar = StringTable.GetString(906389) & .Labels.YVar & StringTable.GetString(36888)
					.Labels.X = .Labels.XVar
					.Labels.Y = StringTable.GetString(567891) & .Labels.YVar
					.Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
					.OutMsg = StringTable.GetString(906402)
					.Labels.XVarDataType = CellWriter.GetDataType(_regressionModel.Mdl.Vars(_regressionModel.YPos).Var.VarNo)
				Case 5 'Preserve Y vs one of the Xd
					.NumRows = _regressionModel.Nobs
					.Labels.XVar = _regressionModel.Mdl.XLab(variableIndex)
					.Labels.YVar = _regressionModel.Mdl.VLab(_regressionModel.YPos)
					.Labels.X = .Labels.XVar
					.Labels.Y = StringTable.GetString(567891) & .Labels.YVar
					.Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
					.OutMsg = StringTable.GetString(906455)
					' For the Xd-based plots the X data type is taken from the underlying variable
					' only when the term has exactly one variable whose Fixed is not 2; otherwise
					' it stays Number. The term is looked up at variableIndex + Intercept, e.g.
					' variableIndex 2 with Intercept 1 reads df(3).
					If _regressionModel.Mdl.df(variableIndex + _regressionModel.Mdl.Intercept).NumVars = 1 Then
						If _regressionModel.Mdl.Vars(_regressionModel.Mdl.df(variableIndex + _regressionModel.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
							.Labels.XVarDataType = CellWriter.GetDataType(_regressionModel.Mdl.Vars(_regressionModel.Mdl.df(variableIndex + _regressionModel.Mdl.Intercept).VarId(1)).Var.VarNo)
						End If
					End If
				Case 6 'Residual vs Xd
					.NumRows = _regressionModel.Nobs
					.Labels.XVar = _regressionModel.Mdl.XLab(variableIndex)
					.Labels.YVar = _regressionModel.Mdl.VLab(_regressionModel.YPos)
					.Labels.X = .Labels.XVar
					.Labels.Y = StringTable.GetString(1166062) & .Labels.YVar
					.Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
					.OutMsg = StringTable.GetString(952457)
					If _regressionModel.Mdl.df(variableIndex + _regressionModel.Mdl.Intercept).NumVars = 1 Then
						If _regressionModel.Mdl.Vars(_regressionModel.Mdl.df(variableIndex + _regressionModel.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
							.Labels.XVarDataType = CellWriter.GetDataType(_regressionModel.Mdl.Vars(_regressionModel.Mdl.df(variableIndex + _regressionModel.Mdl.Intercept).VarId(1)).Var.VarNo)
						End If
					End If
				Case 7 'Stud Resid vs Xd
					.NumRows = _regressionModel.Nobs
					.Labels.XVar = _regressionModel.Mdl.XLab(variableIndex)
					.Labels.YVar = _regressionModel.Mdl.VLab(_regressionModel.YPos)
					.Labels.X = .Labels.XVar
					.Labels.Y = StringTable.GetString(1166138) & .Labels.YVar
					.Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
					.OutMsg = StringTable.GetString(1166181)
					If _regressionModel.Mdl.df(variableIndex + _regressionModel.Mdl.Intercept).NumVars = 1 Then
						If _regressionModel.Mdl.Vars(_regressionModel.Mdl.df(variableIndex + _regressionModel.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
							.Labels.XVarDataType = CellWriter.GetDataType(_regressionModel.Mdl.Vars(_regressionModel.Mdl.df(variableIndex + _regressionModel.Mdl.Intercept).VarId(1)).Var.VarNo)
						End If
					End If
				Case 8 'Variable vs Xd
					.NumRows = _regressionModel.Nobs
					.Labels.XVar = _regressionModel.Mdl.XLab(variableIndex)
					.Labels.YVar = _regressionModel.Mdl.VLab(_regressionModel.YPos)
					.Labels.X = .Labels.XVar
					.Labels.Y = .Labels.YVar
					.Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
					.OutMsg = StringTable.GetString(952324)
					If _regressionModel.Mdl.df(variableIndex + _regressionModel.Mdl.Intercept).NumVars = 1 Then
						If _regressionModel.Mdl.Vars(_regressionModel.Mdl.df(variableIndex + _regressionModel.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
							.Labels.XVarDataType = CellWriter.GetDataType(_regressionModel.Mdl.Vars(_regressionModel.Mdl.df(variableIndex + _regressionModel.Mdl.Intercept).VarId(1)).Var.VarNo)
						End If
					End If
					' Only type 8 plots the variable itself, so only here does the Y axis take
					' that variable's data type.
					.Labels.YVarDataType = CellWriter.GetDataType(_regressionModel.Mdl.Vars(_regressionModel.YPos).Var.VarNo)
			End Select
			pointCount = 0
			' Points are stored from index 1, so index 0 is unused and NumRows + 1 slots cover one
			' point per row.
			ReDim points(.NumRows)
			' The flag is cleared before the ComputePrediction calls in the loop below.
			_regressionModel.DfBetasFlag = 0
			' -1.7E+308 marks a missing value throughout this method. For plot type 1, _previousResidual holds
			' the previous used row's prediction, so it must start at the marker: the first used
			' row then yields no point.
			_previousResidual = -1.7E+308
			For rowIndex = 1 To .NumRows
				' DoEvents runs every 1000 rows, e.g. at rows 1000 and 2000, and once more after
				' the loop.
				If (rowIndex Mod 1000) = 0 Then
					ProgressReporter.DoEvents()
				End If
				' RowUsed maps the loop position to a data row; a row of 0 or less is skipped with
				' no point. For type 1 a skipped row leaves _previousResidual unchanged, so pairs
				' link consecutive used rows.
				row = _regressionModel.A.RowUsed(rowIndex)
				If row > 0 Then
					' Each case below reads its values from _currentObservation as filled by this
					' call.
					RegressionEngine2.ComputePrediction(row, _currentObservation, _regressionModel)
					Select Case plotType
						Case 1 '1 Y vs Predicted Y
							' With used rows 3, 5 and 8 having values r3, r5 and r8, the points
							' are (r3, r5) and (r5, r8). A missing current value gives no point
							' and also becomes the new previous value, so the next row gives none
							' either.
							If _previousResidual <> -1.7E+308 And _currentObservation.Fit.Residual <> -1.7E+308 Then
								pointCount = pointCount + 1
								With points(pointCount)
									.Y = _currentObservation.Fit.Residual
									.X = _previousResidual
									.Group = 1
									.W = 1
									.F = 1
									.Text = CStr(row)
								End With
							End If
							_previousResidual = _currentObservation.Fit.Residual
						Case 2 '2 RowNumber
							pointCount = pointCount + 1
							With points(pointCount)
								.Y = _currentObservation.Fit.Residual
								.X = row
								.Group = 1
								.W = 1
								.F = 1
								.Text = CStr(row)
							End With
						Case 3 '3 Residual and Predicted
							' Types 3 and 6 keep only rows whose Yhat is above _cutoffValue; other
							' rows add no point.
							If _currentObservation.Fit.Yhat > _cutoffValue Then
								pointCount = pointCount + 1
								With points(pointCount)
									.Y = _currentObservation.Fit.Res
									.X = _currentObservation.Fit.Yhat
									.Group = 1
									.W = 1
									.F = 1
									.Text = CStr(row)
								End With
							End If
						Case 4 '4 Pred Limit and Predicted Y
							pointCount = pointCount + 1
							With points(pointCount)
								.Y = _currentObservation.Fit.Residual
								.X = _currentObservation.Fit.Yhat
								.Group = 1
								.W = 1
								.F = 1
								.Text = CStr(row)
							End With
						Case 5 '5 Y vs one of the Model Xds
							pointCount = pointCount + 1
							With points(pointCount)
								.Y = _currentObservation.Fit.Residual
								.X = _currentObservation.MLObs.Xd(variableIndex)
								.Group = 1
								.W = 1
								.F = 1
								.Text = CStr(row)
							End With
						Case 6 '6 One of the Model Xds and the Residuals
							If _currentObservation.Fit.Yhat > _cutoffValue Then
								pointCount = pointCount + 1
								With points(pointCount)
									.Y = _currentObservation.Fit.Res
									.X = _currentObservation.MLObs.Xd(variableIndex)
									.Group = 1
									.W = 1
									.F = 1
									.Text = CStr(row)
								End With
							End If
						Case 7 '7 One of the Model Xds and the Best Estimate (without the error)
							pointCount = pointCount + 1
							With points(pointCount)
								.X = _currentObservation.MLObs.Xd(variableIndex)
								' X must be set first because this line reads it back: e.g.
								' Residual 0.5, Beta 2 and X 3 give Y = 0.5 + 2 * 3 = 6.5.
								.Y = _currentObservation.Fit.Residual + _regressionModel.Mat.Beta(variableIndex) * .X
								.Group = 1
								.W = 1
								.F = 1
								.Text = CStr(row)
							End With
						Case 8 '8 One of the Model Xds and the Variable
							' Type 8 drops rows whose variable value is the missing marker.
							If _currentObservation.VarValue <> -1.7E+308 Then
								pointCount = pointCount + 1
								With points(pointCount)
									.Y = _currentObservation.VarValue
									.X = _currentObservation.MLObs.Xd(variableIndex)
									.Group = 1
									.W = 1
									.F = 1
									.Text = CStr(row)
								End With
							End If
					End Select
				End If
			Next
			ProgressReporter.DoEvents()
			' NumRows is cut to the filled count so the writer sees points 1 to pointCount; with
			' no points nothing is written.
			If pointCount > 0 Then
				.NumRows = pointCount
				PlotWriter2.WritePlot(parms, points, _pictureCount, _labels, _dataBlocks(optionIndex).Values(0), _panel)
			End If
		End With
	End Sub

	''' <summary>
	''' Writes nothing when NumSVC is 0. Otherwise it writes a note, a section entry and one row per
	''' active stored variable, followed by a closing line and a blank line.
	''' </summary>
	Private Sub WriteStoredVariables()
		Dim columnWidth As Integer
		Dim headerWidth As Integer
		If _regressionModel.S.NumSVC = 0 Then Exit Sub

		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(806412))

		' Output width grows with NumSVC, e.g. 3 stored variables give 5 + 3 = 8.
		ReportSettings.PageLayout.OutputWidth = 5 + _regressionModel.S.NumSVC

		columnWidth = 171
		headerWidth = 171
		ReportPrinter.AddSectionEntry(columnWidth, headerWidth, _sectionIndex, _sectionList)

		_linesOnPage = 0
		_labelOffset = 0
		_header.FirstSectionTitle = 1
		' All NumSV entries are visited, but only those with Active = 1 are written and counted in
		' _labelOffset.
		For _termIndex = 1 To _regressionModel.S.NumSV
			With _regressionModel.S.SV(_termIndex)
				If .Active = 1 Then
					' The header is built before the first written row and again after the
					' page-limit reset below.
					If _linesOnPage = 0 Then
						headerWidth = 16
						columnWidth = 0
						RegressionEngine2.BuildReportHeader(headerWidth, columnWidth, _header, _rulers, _labels2, _regressionModel)
					End If
					' The ReDim without Preserve clears all slots for each row, so _rowValues(3)
					' stays empty when LCol is not greater than FCol instead of keeping the
					' previous row's last column.
					ReDim _rowValues(3)
					_rowValues(1) = .Name
					_rowValues(2) = ReportSettings.Columns(.FCol)
					If .LCol > .FCol Then
						_rowValues(3) = ReportSettings.Columns(.LCol)
					End If
					ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _header)
					_linesOnPage = _linesOnPage + 1
					_labelOffset = _labelOffset + 1
					' Once the current page reaches PageLimit and more counted rows remain,
					' _linesOnPage returns to 0 so the next active row rebuilds the header.
					If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _labelOffset < _regressionModel.S.NumSVC Then
						_linesOnPage = 0
					End If
				End If
			End With
		Next

		' The closing line and blank line follow the last row.
		ReportPrinter.WriteCells(StringTable.GetString(895660), 0, _header)
		ReportPrinter.WriteBlankLine(_header)
	End Sub

End Class
End Namespace
