' Builds scatter-plot inputs from the per-group fit results in the shared PlotBuilder state and
' passes them to PlotWriter2.WritePlot. LaunchScatterPlot plots each group's output mean against
' its input mean. LaunchScatterPlotBySe plots value divided by standard error against the
' reciprocal of the standard error for the current column. Both launchers copy display flags from
' the current plot spec, fill a 1-based point array and write only when at least one group
' qualified. ConfigurePlotAxes sets axis and title fields on the scatter-maker objects and does
' not write a plot.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class PlotBuilder
	
	Private Sub LaunchScatterPlot()
		Dim NumObs As Integer
		Dim GraphParms As ScatterPlots.SpInParmsType
		Dim PlotArray() As ScatterPlots.PlotArrayType
		Dim ii, varnum As Integer
		
		GraphParms.PlotSubType = _plotSpecs(_plotIndex).PlotSubType
		GraphParms.ShowRadiusPct = _plotSpecs(_plotIndex).ShowRadiusPct
		GraphParms.ShowAlpha = _plotSpecs(_plotIndex).ShowAlpha
		GraphParms.ShowNoInt = _plotSpecs(_plotIndex).ShowNoInt
		
		GraphParms.DataLabelVar = 0
		
		GraphParms.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
		
		' EditInteractive is read from the spec at _editPlotIndex, not from the current plot spec.
		GraphParms.EditInteractive = CInt(_plotSpecs(_editPlotIndex).Values(0))
		
		GraphParms.Overlay = 0
		GraphParms.NumGroups = _analysisInput.Channels
		
		GraphParms.NumRows = _analysisInput.Mode
		' This changes shared input state: Start is left equal to Mode after the plot is launched.
		_analysisInput.Start = _analysisInput.Mode
		
		GraphParms.RadiusVar = 1
		' This replaces the ShowRadiusPct copied from the plot spec, so the plot is always written
		' with 1.
		GraphParms.ShowRadiusPct = 1
		
		' The array gets Channels+1 slots and only indices 1..Channels are filled, matching the
		' 1-based Names.
		ReDim GraphParms.GroupName(_analysisInput.Channels)
		For ii = 1 To _analysisInput.Channels
			GraphParms.GroupName(ii) = _analysisInput.Names(ii)
		Next ii
		
		GraphParms.Labels.X = StringTable.GetString(1128791)
		GraphParms.Labels.Y = StringTable.GetString(1128828)
		GraphParms.Labels.Z = StringTable.GetString(8916)
		' A group label is used only with more than one channel, and the factor is picked by the
		' Retries index.
		If (_analysisInput.Channels > 1) Then
			GraphParms.Labels.G = _analysisInput.Factors(_analysisInput.Retries).VarName
		Else
			GraphParms.Labels.G = ""
		End If
		GraphParms.Labels.T = GraphParms.Labels.Y & StringTable.GetString(567973) & GraphParms.Labels.X
		
		GraphParms.Labels.T1 = ""
		GraphParms.Labels.T2 = ""
		GraphParms.Labels.S = ""
		GraphParms.Labels.M = ""
		GraphParms.Labels.YVar = GraphParms.Labels.Y
		GraphParms.Labels.XVar = GraphParms.Labels.X
		
		GraphParms.OutMsg = GraphParms.Labels.T
		GraphParms.Labels.XVarDataType = DataTypes.DataKind.Number
		GraphParms.Labels.YVarDataType = DataTypes.DataKind.Number
		
		' Sizing to Mode+1 leaves room for the 1-based fill even when every group qualifies.
		ReDim PlotArray(GraphParms.NumRows)
		
		NumObs = 0
		For varnum = 1 To _analysisInput.Mode
			' Groups with a negative count on either side are skipped, so point NumObs need not be
			' group varnum.
			If (_plotGroups(varnum).Fit.Output.Count >= 0# And (_plotGroups(varnum).Fit.Input.Count >= 0#)) Then
				NumObs = NumObs + 1
				With PlotArray(NumObs)
					.F = 1.0#
					.Group = _plotGroups(varnum).Code
					.Text = _plotGroups(varnum).Status.ToString
					.W = 1.0#
					.X = _plotGroups(varnum).Fit.Input.Mean
					.Y = _plotGroups(varnum).Fit.Output.Mean
					.Z = _plotGroups(varnum).Deviation
				End With
			End If
		Next varnum
		' NumRows is cut to the filled points so the unused tail is ignored, and nothing is
		' written when no group qualified.
		If (NumObs > 0) Then
			GraphParms.NumRows = NumObs
			PlotWriter2.WritePlot(GraphParms, PlotArray, _metaFileCount, _metaFileNames, _plotSpecs(_plotIndex).Values(0), _panelForm)
		End If
	End Sub
	
	Private Sub LaunchScatterPlotBySe()
		Dim NumObs As Integer
		Dim GraphParms As ScatterPlots.SpInParmsType
		Dim PlotArray() As ScatterPlots.PlotArrayType
		Dim ii, varnum As Integer
		
		GraphParms.PlotSubType = _plotSpecs(_plotIndex).PlotSubType
		GraphParms.ShowRadiusPct = _plotSpecs(_plotIndex).ShowRadiusPct
		GraphParms.ShowAlpha = _plotSpecs(_plotIndex).ShowAlpha
		GraphParms.ShowNoInt = _plotSpecs(_plotIndex).ShowNoInt
		
		' The first launcher sets this to 0, so only this plot uses data label variable 1.
		GraphParms.DataLabelVar = 1
		
		GraphParms.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
		
		GraphParms.EditInteractive = CInt(_plotSpecs(_editPlotIndex).Values(0))
		
		GraphParms.Overlay = 0
		GraphParms.NumGroups = _analysisInput.Channels
		
		GraphParms.NumRows = _analysisInput.Mode
		_analysisInput.Start = _analysisInput.Mode
		
		GraphParms.RadiusVar = 1
		GraphParms.ShowRadiusPct = 1
		
		ReDim GraphParms.GroupName(GraphParms.NumGroups)
		For ii = 1 To GraphParms.NumGroups
			GraphParms.GroupName(ii) = _analysisInput.Names(ii)
		Next ii
		
		GraphParms.Labels.X = StringTable.GetString(1127201)
		GraphParms.Labels.Y = StringTable.GetString(1127238)
		GraphParms.Labels.Z = StringTable.GetString(8916)
		If (_analysisInput.Channels > 1) Then
			GraphParms.Labels.G = _analysisInput.Factors(_analysisInput.Retries).VarName
		Else
			GraphParms.Labels.G = ""
		End If
		GraphParms.Labels.T = GraphParms.Labels.Y & StringTable.GetString(567973) & GraphParms.Labels.X
		
		GraphParms.Labels.T1 = ""
		GraphParms.Labels.T2 = ""
		GraphParms.Labels.S = ""
		GraphParms.Labels.M = ""
		GraphParms.Labels.YVar = GraphParms.Labels.Y
		GraphParms.Labels.XVar = GraphParms.Labels.X
		
		GraphParms.OutMsg = GraphParms.Labels.T
		GraphParms.Labels.XVarDataType = DataTypes.DataKind.Number
		GraphParms.Labels.YVarDataType = DataTypes.DataKind.Number
		
		ReDim PlotArray(GraphParms.NumRows)
		
		NumObs = 0
		For varnum = 1 To _analysisInput.Mode
			' _currentSe is a class field, so after the loop it still holds the SE of the last
			' group.
			_currentSe = _plotGroups(varnum).LowerLimits(_columnCursor).SE
			' This guard prevents division by zero and drops groups with zero or negative SE; for
			' value 2.4 and SE 0.6 the point is X ≈ 1.667, Y = 4.
			If (_currentSe > 0.0#) Then
				NumObs = NumObs + 1
				With PlotArray(NumObs)
					.F = 1.0#
					.Group = _plotGroups(varnum).Code
					.Text = _plotGroups(varnum).Status.ToString
					.W = 1.0#
					.X = 1.0# / _currentSe
					.Y = _plotGroups(varnum).LowerLimits(_columnCursor).Value / _currentSe
					.Z = _plotGroups(varnum).Deviation
				End With
			End If
		Next varnum
		If (NumObs > 0) Then
			GraphParms.NumRows = NumObs
			PlotWriter2.WritePlot(GraphParms, PlotArray, _metaFileCount, _metaFileNames, _plotSpecs(_plotIndex).Values(0), _panelForm)
		End If
	End Sub
	
	Private Sub ConfigurePlotAxes()
		_scatterInputA.PictureSizeFlag = 9
		_scatterMaker.HortAxisType = 0
		
		' A Precision of 0 selects a table string, and any other value selects that factor's name.
		If (_analysisInput.Precision = 0) Then
			_trailingText = StringTable.GetString(553675)
		Else
			_trailingText = _analysisInput.Factors(_analysisInput.Precision).VarName
		End If
		
		' The unit label follows the same column cursor that the SE plot reads.
		_unitLabel = _analysisInput.Tags(_columnCursor)
		
		_pageTitle = ""
		
		' The group count includes one extra slot, so 3 channels give 4 groups.
		_scatterMaker.NumGroups = _analysisInput.Channels + 1
		' The page title follows the same channel rule as the group label in the launchers.
		If (_analysisInput.Channels > 1) Then
			_pageTitle = _analysisInput.Factors(_analysisInput.Retries).VarName
		Else
			_pageTitle = StringTable.GetString(64943)
		End If
		
		_scatterMaker.HortAxisTextType = 0
		_scatterMaker.RowLabelsActive = -2
		_scatterMaker.GroupsActive = 1
		
	End Sub
End Class
End Namespace
