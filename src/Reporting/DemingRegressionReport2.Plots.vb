' Builds the scatter, Deming-fit and residual plots for a grouped Deming regression report, and
' writes each one as a picture section. Every builder first calls ApplyCommonSettings, which fills
' the shared _plotParams and _axisLabels. The builder then overrides fields such as Formtype,
' titles and plot options before passing a point array to a plot writer. Values left in
' _plotParams by an earlier plot carry over unless they are overwritten. BuildGroupedDemingPlot
' draws all groups on one plot through PreparePlotData, while BuildGroupPlot draws one group
' either as a Deming plot or as residuals. ComputeSignificanceValue is a separate numeric routine
' that scores how points fall above and below a fitted line.
Namespace Reporting
Partial Friend Class DemingRegressionReport2






	''' <summary>
	''' Must run before any builder-specific settings, because later steps read _axisLabels and
	''' overwrite Formtype.
	''' </summary>
	Private Sub ApplyCommonSettings()
		' Purposes:     Loads the common parameters into the SpInParms Data Structure.
		' Notes:        This is stuff that is not specific to a section, but is common
		'               to all sections.
		_plotParams.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
		_plotParams.VariableLabels = _groupIndex

		_plotParams.Overlay = 0

		' The loader puts the X variable's name in _yColumnName and the Y variable's in
		' _xColumnName, so the X axis takes _yColumnName.
		_axisLabels.XLabel = ProgressReporter.Truncate(_yColumnName, 30)
		_axisLabels.YLabel = ProgressReporter.Truncate(_xColumnName, 30)

		_plotParams.Labels.T1 = ""
		_plotParams.Labels.T2 = ""

		_plotParams.Alpha = _regression.Alpha_CI

		_plotParams.Labels.XVar = _axisLabels.XLabel
		_plotParams.Labels.YVar = _axisLabels.YLabel

		' A data type is copied only when the axis input kind is Variable; otherwise the data type
		' already in _plotParams is kept.
		Select Case _regression.Y_InputType
			Case Regression.InputKind.Variable
				_plotParams.Labels.YVarDataType = _regression.YVars(1).Var.DataType
		End Select
		Select Case _regression.X_InputType
			Case Regression.InputKind.Variable
				_plotParams.Labels.XVarDataType = _regression.XVars(1).Var.DataType
		End Select
	End Sub

	''' <summary>
	''' Runs only when there is more than one grouping level; with one level nothing is written.
	''' Order matters: ApplyCommonSettings sets the labels that PreparePlotData reads, and
	''' PreparePlotData replaces the Formtype it set.
	''' </summary>
	Private Sub BuildGroupedDemingPlot()
		If _regression.NumGroupingLevels > 1 Then
			_plotIndex = 0

			ApplyCommonSettings()

			_textDocument.Ptt.Line2a = StringTable.GetString(111410)
			_textDocument.Ptt.Line2b = StringTable.GetString(622460)

			PreparePlotData()

			_textDocument.FirstSectionTitle = 1
			_textDocument.PictureSizeFlag = 1

			ReportPrinter.WritePictureSection(_plotIndex, StringTable.GetString(1179794), 4, 4, 1, _groupNames, _sectionIndex, _messageTexts, _rulers, _sections, _textDocument)
		End If
	End Sub

	''' <summary>
	''' Plots each point's residual in group d against its X value, using the group's intercept
	''' Beta(0) and slope Beta(1). For example, Beta(0)=1, Beta(1)=2, X=3 and Y=8 give a residual of
	''' 8-(1+2*3)=1.
	''' </summary>
	Private Sub AddGroupPlotData(ByVal d As Integer)
		' Purposes:     Prints the scatter plot of residuals

		With _regression.Group(d)
			Dim plotData As ScatterPlots.PlotArrayType()

			' Arrays are 1-based here: slot 0 is left unused and points fill slots 1 to N.
			ReDim plotData(.N)

			For i As Integer = 1 To .N
				Dim temp As Double

				temp = .Beta(0) + .Beta(1) * .XData(i)
				plotData(i).Y = .YData(i) - temp
				plotData(i).X = .XData(i)
				plotData(i).Row = .Row(i)
				plotData(i).Text = .Row(i)
				' Every point goes into group 1 with unit F and W values, since only one group is
				' shown.
				plotData(i).Group = 1
				plotData(i).F = 1
				plotData(i).W = 1
			Next

			_plotParams.NumRows = .N

			_plotParams.EditInteractive = _plotSettings(109).Values(0)

			_plotParams.Labels.Y = StringTable.GetString(567891) & _axisLabels.YLabel

			Dim featureEnum As String

			featureEnum = StringTable.GetString(567891) & _axisLabels.YLabel
			_plotParams.Labels.X = _axisLabels.XLabel
			Dim featureEnum2 As String
			featureEnum2 = _plotParams.Labels.X

			_plotParams.Labels.T = featureEnum & StringTable.GetString(567973) & featureEnum2
			' The grouping suffix is added to the title only when there is more than one grouping
			' level.
			_plotParams.Labels.T = _plotParams.Labels.T & If(_regression.NumGroupingLevels > 1, StringTable.GetString(920663) & _groupColumnName & StringTable.GetString(567839) & ValueFormatter.FormatLabel(_regression.GroupingLabels(d), False), "")

			' The Y axis now holds residuals, so its type is forced to Number whatever the Y
			' variable's type is.
			_plotParams.Labels.YVarDataType = DataTypes.DataKind.Number
			_plotParams.Labels.T2 = ""

			_plotParams.PlotSubType = _plotSettings(108).PlotSubType
			_plotParams.ShowRadiusPct = _plotSettings(108).ShowRadiusPct
			_plotParams.ShowAlpha = _plotSettings(108).ShowAlpha
			_plotParams.ShowNoInt = _plotSettings(108).ShowNoInt
			_plotParams.OutMsg = StringTable.GetString(1002167) & _plotParams.Labels.Y & StringTable.GetString(560752) & _plotParams.Labels.X

			PlotWriter2.WritePlot(_plotParams, plotData, _labelIndex, _columnLabels, _plotSettings(108).Values(0), _panel)
		End With
	End Sub

	''' <summary>
	''' d picks the plot kind (1 for the Deming plot, 3 for the residual plot) and e picks the
	''' group. Any other d only applies the common settings and the group name, and writes nothing.
	''' The plot shows a single group, so GroupName holds one entry with group e's label.
	''' </summary>
	Private Sub BuildGroupPlot(ByVal d As Integer, e As Integer)
		Dim temp As String

		ApplyCommonSettings()

		_plotParams.NumGroups = 1

		ReDim _plotParams.GroupName(1)
		_plotParams.GroupName(1) = _regression.GroupingLabels(e)

		_plotParams.Labels.G = StringTable.GetString(24172)


		Select Case d

			Case 1 ' normal plot

				' Points are drawn only when _headerRow is set, but the picture section is written
				' either way.
				If _headerRow Then
					BuildSingleGroupPlot(e)
				End If

				_textDocument.FirstSectionTitle = 1
				_textDocument.PictureSizeFlag = 12

				temp = StringTable.GetString(771638) & If(_regression.NumGroupingLevels > 1, StringTable.GetString(920663) & _groupColumnName & StringTable.GetString(567839) & ValueFormatter.FormatLabel(_regression.GroupingLabels(e), False), "")

				ReportPrinter.WritePictureSection(_plotIndex, temp, 4, 4, 1, _groupNames, _sectionIndex, _messageTexts, _rulers, _sections, _textDocument)

			Case 3 ' residual plot
				' Residual points are drawn only when _spacingRow is set; the section is still
				' written.
				If _spacingRow Then
					AddGroupPlotData(e)
				End If

				_textDocument.FirstSectionTitle = 1
				_textDocument.PictureSizeFlag = 0

				temp = StringTable.GetString(622494) & If(_regression.NumGroupingLevels > 1, StringTable.GetString(920663) & _groupColumnName & StringTable.GetString(567839) & ValueFormatter.FormatLabel(_regression.GroupingLabels(e), False), "")

				ReportPrinter.WritePictureSection(_labelIndex, temp, 4, 4, 1, _columnLabels, _sectionIndex, _messageTexts, _rulers, _sections, _textDocument)

		End Select
	End Sub

	''' <summary>
	''' Draws group d's raw X/Y points, all tagged as group 1, on the Deming plot form.
	''' </summary>
	Private Sub BuildSingleGroupPlot(ByVal d As Integer)
		Dim plotData As ScatterPlots.PlotArrayType()

		With _regression.Group(d)
			ReDim plotData(.N)
			For i As Integer = 1 To .N
				plotData(i).X = .XData(i)
				plotData(i).Y = .YData(i)
				plotData(i).Row = .Row(i)
				plotData(i).Text = .Row(i)
				plotData(i).Group = 1
				plotData(i).F = 1
				plotData(i).W = 1
			Next

			_plotParams.Formtype = FENBEFEN.Enums._FormType.DemingRegPlotFrm

			_plotParams.NumRows = .N

			_plotParams.EditInteractive = _plotSettings(102).Values(0)

			_plotParams.Labels.X = _axisLabels.XLabel
			_plotParams.Labels.Y = _axisLabels.YLabel
			_plotParams.Labels.T = StringTable.GetString(1179889) & _plotParams.Labels.Y & StringTable.GetString(567973) & _plotParams.Labels.X
			_plotParams.Labels.T2 = If(_regression.NumGroupingLevels > 1, _groupColumnName & StringTable.GetString(567839) & ValueFormatter.FormatLabel(_regression.GroupingLabels(d), False) & StringTable.GetString(191313), "") & StringTable.GetString(1001476)

			' The plot receives a clone of the whole regression whose slot 1 is replaced by a
			' clone of group d, so the plot's group 1 carries group d's results.
			_plotParams.Deming = CType(_regression.Clone(), Regression.DemingRegType)
			_plotParams.Deming.Group(1) = CType(_plotParams.Deming.Group(d).Clone(), Regression.DemingRegGroupType)

			_plotParams.PlotSubType = _plotSettings(101).PlotSubType
			_plotParams.ShowRadiusPct = _plotSettings(101).ShowRadiusPct
			_plotParams.ShowAlpha = _plotSettings(101).ShowAlpha
			_plotParams.ShowNoInt = _plotSettings(101).ShowNoInt
			_plotParams.OutMsg = StringTable.GetString(1179948)

			PlotFormEditor.WriteDemingPlot(_plotParams, plotData, _plotIndex, _groupNames, _plotSettings(101).Values(0), _panel)
		End With
	End Sub

	''' <summary>
	''' Merges the points of every group whose fit did not fail into one array, tagging each point
	''' with its group number. NumRows doubles as the running offset. For example, groups of 3 and 2
	''' points with a failed group between them fill rows 1-3 with group 1 and rows 4-5 with group
	''' 3, leaving NumRows=5.
	''' </summary>
	Private Sub PreparePlotData()
		Dim plotData() As ScatterPlots.PlotArrayType

		With _panel
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1001562))
		End With

		_plotParams.NumGroups = _regression.NumGroupingLevels

		' GroupName lists every level, including groups whose points are skipped below.
		ReDim _plotParams.GroupName(_plotParams.NumGroups)

		For i As Integer = 1 To _plotParams.NumGroups
			_plotParams.GroupName(i) = _regression.GroupingLabels(i)
		Next

		_plotParams.Labels.G = _groupColumnName

		' Starts with only the unused slot 0; each kept group grows the array with ReDim Preserve.
		ReDim plotData(0)

		_plotParams.Formtype = FENBEFEN.Enums._FormType.DemingRegPlotFrm

		_plotParams.NumRows = 0

		_plotParams.EditInteractive = _plotSettings(102).Values(0)

		_plotParams.Labels.X = _axisLabels.XLabel
		_plotParams.Labels.Y = _axisLabels.YLabel
		_plotParams.Labels.T = StringTable.GetString(1179889) & _plotParams.Labels.Y & StringTable.GetString(567973) & _plotParams.Labels.X
		_plotParams.Labels.T2 = ""

		_plotParams.Deming = CType(_regression.Clone(), Regression.DemingRegType)

		_plotParams.PlotSubType = _plotSettings(101).PlotSubType
		_plotParams.ShowRadiusPct = _plotSettings(101).ShowRadiusPct
		_plotParams.ShowAlpha = _plotSettings(101).ShowAlpha
		_plotParams.ShowNoInt = _plotSettings(101).ShowNoInt

		For e As Integer = 1 To _regression.NumGroupingLevels
			With _regression.Group(e)
				If Not .BetaError Then
					ReDim Preserve plotData(_plotParams.NumRows + .N)
					For i As Integer = 1 To .N
						plotData(_plotParams.NumRows + i).X = .XData(i)
						plotData(_plotParams.NumRows + i).Y = .YData(i)
						plotData(_plotParams.NumRows + i).Row = .Row(i)
						plotData(_plotParams.NumRows + i).Text = .Row(i)
						plotData(_plotParams.NumRows + i).Group = e
						plotData(_plotParams.NumRows + i).F = 1
						plotData(_plotParams.NumRows + i).W = 1
					Next
					_plotParams.NumRows = _plotParams.NumRows + .N
				End If
			End With
		Next

		_plotParams.OutMsg = StringTable.GetString(1180021)

		PlotFormEditor.WriteDemingPlot(_plotParams, plotData, _plotIndex, _groupNames, _plotSettings(101).Values(0), _panel)
	End Sub

	''' <summary>
	''' Orders the points by a key taken from the line y=a+b*x, then walks them in that order. Each
	''' point above or below the line adds a signed weight, and D is the largest absolute partial
	''' sum. When b is 0 the routine returns at once, leaving D, normalizedD and probability
	''' unchanged.
	''' </summary>
	Private Sub ComputeSignificanceValue(ByVal p As Integer, ByVal t1() As Double, ByVal t2() As Double, ByVal a As Double, ByVal b As Double, ByRef D As Double, ByRef normalizedD As Double, ByRef probability As Double)
		'                Computes the statistic from the data t1, t2, a, b.  D is set to
		'                the value of the D statistic.  The probability is the probability of a
		'                D-value greater than this.

		Dim rank() As Integer, t() As Double, below As Double, above As Double, limit As Double, et As Double

		ReDim rank(p), t(p)
		Dim wts As Double
		Dim wtl As Double

		If b = 0 Then Exit Sub

		' Each point's ordering key combines t1, t2, a and b, divided by sqrt(1+1/b^2); for
		' example, b=1 gives a divisor of sqrt(2).
		et = System.Math.Sqrt(1 + (1 / (b * b)))

		For i As Integer = 1 To p
			t(i) = (t2(i) + t1(i) / b - a) / et
		Next

		' rank(i) is used below as the index of the i-th point in key order.
		ArraySorter.RankIndices(p, t, rank)
		Dim h() As Double, r() As Double
		ReDim h(p), r(p)
		r(0) = 0
		above = 0
		below = 0
		Dim ties As Double

		' t is cleared and reused to hold each point's fitted value a+b*t1.
		ReDim t(p)

		ties = 0
		Dim xt As Integer

		For i As Integer = 1 To p
			xt = rank(i)
			t(xt) = a + b * t1(xt)
			If t2(xt) > t(xt) Then
				above += 1
			ElseIf t2(xt) < t(xt) Then
				below += 1
			Else
				ties += 1
			End If
		Next

		' The weights make the above and below points cancel, since above*sqrt(below/above) equals
		' below*sqrt(above/below). For example, 4 above and 1 below give weights of 0.5 and -2,
		' which sum to 0. If either side is empty, both weights become 0 and D stays 0.
		If above > 0 Then
			wts = Math.Sqrt(below / above)
		Else
			wts = 0
		End If

		If below > 0 Then
			wtl = -Math.Sqrt(above / below)
		Else
			wtl = 0
		End If

		Dim ck = 1.36
		limit = ck * Math.Sqrt(below + 1)
		For i As Integer = 1 To p
			xt = rank(i)
			If t2(xt) > t(xt) Then
				h(xt) = wts
			ElseIf t2(xt) < t(xt) Then
				h(xt) = wtl
			Else
				h(xt) = 0
			End If
		Next

		' The walk starts from r(0)=0; points lying on the line add 0 but still advance the walk.
		D = 0
		For i As Integer = 1 To p
			r(i) = r(i - 1) + h(rank(i))
			If Math.Abs(r(i)) > D Then
				D = Math.Abs(r(i))
			End If
		Next

		' D is scaled by sqrt(below+1), and the expression then maps it to a probability. A value
		' below 70 is exponentiated, and the result is capped at 1. For normalizedD=0 the
		' expression is about 2.206, whose exponential exceeds 1, so the probability becomes 1.
		normalizedD = D / Math.Sqrt(below + 1)
		probability = (2.20561551777529 - (3.19170712246249 * normalizedD)) / (1 - (0.214798327475805 * normalizedD))
		If probability < 70 Then
			probability = Math.Exp(probability)
		Else
			probability = 1
		End If
		If probability > 1 Then probability = 1
	End Sub

End Class
End Namespace
