' Builds one regression diagnostic scatter plot and passes it to PlotWriter2.WritePlot. Display
' settings come from three _annotationItems entries. The plotKind value, from 1 to 8, picks the
' axis labels, title and message, and later picks which fields of each computed row become a
' point. The loop calls RegressionEngine2.ComputePrediction for each used row into the shared
' _currentRow, keeps _previousActual from row to row for lag pairs, and fills a 1-based points
' array. Labels and NumRows must be set before the loop, because NumRows sizes the array and
' bounds the loop.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14

    ''' <summary>
    ''' xTerm is read only by cases 5 to 8. The three item arguments are indexes into
    ''' _annotationItems, and the Values(0) of formatItem is also passed to WritePlot.
    ''' </summary>
    Private Sub BuildPlot(ByVal xTerm As Integer, ByVal plotKind As Integer, ByVal formatItem As Integer, ByVal editItem As Integer, ByVal labelItem As Integer)

        Dim parms As ScatterPlots.SpInParmsType
        With parms
            .Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            .VariableLabels = CInt(_annotationItems(labelItem).Values(0))
			.EditInteractive = CInt(_annotationItems(editItem).Values(0))
        End With
		' The format item supplies the subtype and display flags, and it is the same entry whose
		' Values(0) is sent to WritePlot at the end.
		With _annotationItems(formatItem)
			parms.PlotSubType = .PlotSubType
			parms.ShowRadiusPct = .RadiusPct
			parms.ShowAlpha = .Alpha
			parms.ShowNoInt = .NoInt
		End With
        ' Only group 1 exists. GroupName is sized to two so that index 1 can be used, and every
        ' point below sets Group = 1 to match it.
        parms.Overlay = 0
        parms.NumGroups = 1
        ReDim parms.GroupName(1)
        parms.GroupName(1) = StringTable.GetString(120110)

        parms.Labels.G = StringTable.GetString(120110)
		parms.Labels.T1 = ""
		parms.Labels.T2 = ""

        ' Both axes default to numeric; cases 4 and 5 to 8 can change the X type, and case 8 also
        ' changes the Y type.
        parms.Labels.XVarDataType = DataTypes.DataKind.Number
        parms.Labels.YVarDataType = DataTypes.DataKind.Number

        Select Case plotKind
            Case 1

                ' For a plotKind outside 1 to 8, no case runs, so NumRows, labels and message are
                ' not set here.
                parms.NumRows = _model.Nobs
                parms.Labels.XVar = _model.Mdl.VLab(_model.YPos)
                parms.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                parms.Labels.X = StringTable.GetString(952578)
                parms.Labels.Y = StringTable.GetString(567891) & parms.Labels.YVar
                parms.Labels.T = StringTable.GetString(1165944) & parms.Labels.Y & StringTable.GetString(567973) & parms.Labels.X
                parms.OutMsg = StringTable.GetString(1165997)

			Case 2
				
				parms.NumRows = _model.Nobs
                parms.Labels.XVar = StringTable.GetString(10248)
                parms.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                parms.Labels.X = StringTable.GetString(10248)
                parms.Labels.Y = StringTable.GetString(567891) & parms.Labels.YVar
                parms.Labels.T = parms.Labels.Y & StringTable.GetString(567973) & parms.Labels.X
                parms.OutMsg = StringTable.GetString(952525)
				
			Case 3
				
				parms.NumRows = _model.Nobs
                parms.Labels.XVar = StringTable.GetString(864486)
                parms.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                parms.Labels.X = parms.Labels.XVar
                parms.Labels.Y = StringTable.GetString(1166062) & parms.Labels.YVar
                parms.Labels.T = parms.Labels.Y & StringTable.GetString(567973) & parms.Labels.X
                parms.OutMsg = StringTable.GetString(1166087)
				
			Case 4
				
				parms.NumRows = _model.Nobs
                parms.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                parms.Labels.XVar = StringTable.GetString(906389) & parms.Labels.YVar & StringTable.GetString(36888)
                parms.Labels.X = parms.Labels.XVar
                parms.Labels.Y = StringTable.GetString(567891) & parms.Labels.YVar
                parms.Labels.T = parms.Labels.Y & StringTable.GetString(567973) & parms.Labels.X
                parms.OutMsg = StringTable.GetString(906402)
                ' The X axis holds predicted values, so it takes the data type of the response
                ' variable at YPos.
                parms.Labels.XVarDataType = CellWriter.GetDataType(_model.Mdl.Vars(_model.YPos).Var.VarNo)
				
			Case 5
				
				parms.NumRows = _model.Nobs
                parms.Labels.XVar = _model.Mdl.XLab(xTerm)
                parms.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                parms.Labels.X = parms.Labels.XVar
                parms.Labels.Y = StringTable.GetString(567891) & parms.Labels.YVar
                parms.Labels.T = parms.Labels.Y & StringTable.GetString(567973) & parms.Labels.X
                parms.OutMsg = StringTable.GetString(906455)
                ' The term is looked up in df at xTerm shifted by Intercept, while XLab and Xd use
                ' xTerm directly. The X type is copied from the variable only when the term has
                ' exactly one variable and that variable's Fixed is not 2; otherwise it stays
                ' Number.
                If _model.Mdl.df(xTerm + _model.Mdl.Intercept).NumVars = 1 Then
                    If _model.Mdl.Vars(_model.Mdl.df(xTerm + _model.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                        parms.Labels.XVarDataType = CellWriter.GetDataType(_model.Mdl.Vars(_model.Mdl.df(xTerm + _model.Mdl.Intercept).VarId(1)).Var.VarNo)
                    End If
                End If

			Case 6
				
				parms.NumRows = _model.Nobs
                parms.Labels.XVar = _model.Mdl.XLab(xTerm)
                parms.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                parms.Labels.X = parms.Labels.XVar
                parms.Labels.Y = StringTable.GetString(1166062) & parms.Labels.YVar
                parms.Labels.T = parms.Labels.Y & StringTable.GetString(567973) & parms.Labels.X
                parms.OutMsg = StringTable.GetString(952457)
                If _model.Mdl.df(xTerm + _model.Mdl.Intercept).NumVars = 1 Then
                    If _model.Mdl.Vars(_model.Mdl.df(xTerm + _model.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                        parms.Labels.XVarDataType = CellWriter.GetDataType(_model.Mdl.Vars(_model.Mdl.df(xTerm + _model.Mdl.Intercept).VarId(1)).Var.VarNo)
                    End If
                End If

			Case 7
				
				parms.NumRows = _model.Nobs
                parms.Labels.XVar = _model.Mdl.XLab(xTerm)
                parms.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                parms.Labels.X = parms.Labels.XVar
                parms.Labels.Y = StringTable.GetString(1166138) & parms.Labels.YVar
                parms.Labels.T = parms.Labels.Y & StringTable.GetString(567973) & parms.Labels.X
                parms.OutMsg = StringTable.GetString(1166181)
                If _model.Mdl.df(xTerm + _model.Mdl.Intercept).NumVars = 1 Then
                    If _model.Mdl.Vars(_model.Mdl.df(xTerm + _model.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                        parms.Labels.XVarDataType = CellWriter.GetDataType(_model.Mdl.Vars(_model.Mdl.df(xTerm + _model.Mdl.Intercept).VarId(1)).Var.VarNo)
                    End If
                End If

			Case 8
				
				parms.NumRows = _model.Nobs
                parms.Labels.XVar = _model.Mdl.XLab(xTerm)
                parms.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                parms.Labels.X = parms.Labels.XVar
                parms.Labels.Y = parms.Labels.YVar
                parms.Labels.T = parms.Labels.Y & StringTable.GetString(567973) & parms.Labels.X
                parms.OutMsg = StringTable.GetString(952324)
                If _model.Mdl.df(xTerm + _model.Mdl.Intercept).NumVars = 1 Then
                    If _model.Mdl.Vars(_model.Mdl.df(xTerm + _model.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                        parms.Labels.XVarDataType = CellWriter.GetDataType(_model.Mdl.Vars(_model.Mdl.df(xTerm + _model.Mdl.Intercept).VarId(1)).Var.VarNo)
                    End If
                End If
                ' Case 8 is the only case that also types the Y axis from the response variable.
                parms.Labels.YVarDataType = CellWriter.GetDataType(_model.Mdl.Vars(_model.YPos).Var.VarNo)
                
		End Select

        Dim count As Integer = 0
        ' The array has NumRows + 1 slots and slot 0 is never used. Because count is incremented
        ' before each write, points fill slots 1 to count, and since each row adds at most one
        ' point, count never goes past NumRows.
        Dim points(parms.NumRows) As ScatterPlots.PlotArrayType

        Dim row As Integer
		Dim rowIndex As Integer
		
		_model.DfBetasFlag = 0
		' Resetting to the -1.7E+308 marker keeps the first lag pair of this call from linking to
		' the last value of an earlier call.
		_previousActual = -1.7E+308
		
		For rowIndex = 1 To parms.NumRows
			' The code yields to ProgressReporter on every 1000th row index, whether or not that
			' row is used.
			If rowIndex Mod 1000 = 0 Then ProgressReporter.DoEvents()
			row = _model.A.RowUsed(rowIndex)
			' Only rows with a positive RowUsed entry are plotted. Skipped rows neither add a
			' point nor reset _previousActual, so lag pairs link across them.
			If row > 0 Then
				RegressionEngine2.ComputePrediction(row, _currentRow, _model)
				Select Case plotKind
					Case 1
						' A lag point needs both the previous and the current actual to differ
						' from the marker. For actuals 2, 5 and 7 the points are (2, 5) and (5,
						' 7), and the first row gives no point.
						If Not (_previousActual = -1.7E+308) And Not (_currentRow.Pred.Actual = -1.7E+308) Then
							count = count + 1
							With points(count)
								.Y = _currentRow.Pred.Actual
								.X = _previousActual
								.Group = 1
								.W = 1
								.F = 1
								.Text = row.ToString
							End With
						End If
						' This is updated on every used row, even one that added no point, so a
						' marker actual stops the pair with the next row.
						_previousActual = _currentRow.Pred.Actual
					Case 2
						count = count + 1
						With points(count)
							.Y = _currentRow.Pred.Actual
							' X is the row number from RowUsed, not the loop position rowIndex.
							.X = row
							.Group = 1
							.W = 1
							.F = 1
							.Text = row.ToString
						End With
					Case 3
						' Only rows whose residual is greater than _baseline are plotted; the
						' others are left out and the point count drops.
						If _currentRow.Pred.Residual > _baseline Then
							count = count + 1
							With points(count)
								.Y = _currentRow.Pred.StudentResid
								.X = _currentRow.Pred.Residual
								.Group = 1
								.W = 1
								.F = 1
								.Text = row.ToString
							End With
						End If
					Case 4
						count = count + 1
						With points(count)
							.Y = _currentRow.Pred.Actual
							.X = _currentRow.Pred.Predicted
							.Group = 1
							.W = 1
							.F = 1
							.Text = row.ToString
						End With
					Case 5
						count = count + 1
						With points(count)
							.Y = _currentRow.Pred.Actual
							.X = _currentRow.Obs.Xd(xTerm)
							.Group = 1
							.W = 1
							.F = 1
							.Text = row.ToString
						End With
					Case 6
						If _currentRow.Pred.Residual > _baseline Then
							count = count + 1
							With points(count)
								.Y = _currentRow.Pred.StudentResid
								.X = _currentRow.Obs.Xd(xTerm)
								.Group = 1
								.W = 1
								.F = 1
								.Text = row.ToString
							End With
						End If
					Case 7
						count = count + 1
						With points(count)
							' X must be set before Y, because Y reads .X. For residual 3, Beta 0.5
							' and X 4, the point is (4, 5).
							.X = _currentRow.Obs.Xd(xTerm)
							.Y = _currentRow.Pred.Residual + _model.Mat.Beta(xTerm) * .X
							.Group = 1
							.W = 1
							.F = 1
							.Text = row.ToString
						End With
					Case 8
						' Rows whose Transformed value equals the marker are skipped.
						If _currentRow.Transformed <> -1.7E+308 Then
							count = count + 1
							With points(count)
								.Y = _currentRow.Transformed
								.X = _currentRow.Obs.Xd(xTerm)
								.Group = 1
								.W = 1
								.F = 1
								.Text = row.ToString
							End With
						End If
				End Select
			End If
		Next	
		ProgressReporter.DoEvents()
        ' When no row produced a point, nothing is written. Otherwise NumRows is cut to count, so
        ' the writer reads only slots 1 to count and not the unused tail of the array.
        If count > 0 Then
            parms.NumRows = count
            PlotWriter2.WritePlot(parms, points, _pictureCount, _groupLabels, _annotationItems(formatItem).Values(0), _panel)
		End If

	End Sub
End Class
End Namespace
