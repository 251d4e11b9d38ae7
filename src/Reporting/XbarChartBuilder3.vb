' Builds an X-bar control-chart report from the panel's settings array in two passes over the same
' shared state. LoadXbarParameters copies settings from RulerInfos into _chartParams and into
' class fields, resolves the response, subgroup, stage, filter and label variables through
' CellWriter, and works out the row count and source name. It then calls BuildChartData and
' RenderReport once with CutoffIndex 1. Next it reloads the row-selection settings from a second
' group of indexes and forces fixed mean and sigma values. A second BuildChartData, FillStatistics
' and RenderReport run with CutoffIndex 2, and the settings report is written last.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder3
#Region "******************************************* MAIN SECTION *******************************************"

	''' <summary>
	''' Arguments are passed ByRef but are not reassigned here. DefMask becomes RulerInfos and Ptab
	''' becomes _panelForm, and the later methods in this class read both. Every setting is taken
	''' from element (0) of a record's ParagraphValues, so DefMask must reach at least index 251.
	''' </summary>
	Friend Sub LoadXbarParameters(ByRef printto As Integer, ByRef DefMask() As ReportTypes.CellRecord, ByRef Ptab As FENBEFEN.PanelFrm)

		' The resets and ReDims below run before the error handler is installed. An error raised
		' between here and the On Error line goes straight to the caller, and the wait cursor is
		' not restored.
		RulerInfos = DefMask
		_panelForm = Ptab
		FitArrayHelper.ResetScatterInfo(ScatterPlotInfo)
		ReportPrinter.InitializeRuler(HeInfo.TitleRuler)
		XbarLimitCalculator.ResetParams(_chartParams)
		ReDim ExtraValues(6)
		FitArrayHelper.InitializePlots(1, ScatterPlots)
		Cursor.Current = Cursors.WaitCursor
		ReportSettings.RulerCounter = 0
		ReDim FirstTexts(2)
		ReDim _rowTitles(1)
		' From here on, a runtime error jumps to ErrHandler. It restores the cursor, shows a fatal
		' error and resumes at ENDOFPROC, so the page display is still refreshed.
		On Error GoTo ErrHandler
		LimitCount = 1
		LimitName = ""
		Call ValueTools.LoadLabelTexts(printto, LabelTexts)
		_chartParams.RangeChart = 0
		' Numeric settings pass through MathHelper.ReadDouble before CInt, while flag settings are
		' converted with CInt directly. A flag cell that cannot be converted raises an error and
		' triggers ErrHandler.
		_chartParams.showCusum = CInt(RulerInfos(54).ParagraphValues(0))
		_chartParams.CusumH = MathHelper.ReadDouble(RulerInfos(121).ParagraphValues(0))
		_chartParams.CuSumK = MathHelper.ReadDouble(RulerInfos(122).ParagraphValues(0))
		_chartParams.CalcRows.rowList = CStr(RulerInfos(166).ParagraphValues(0))
		_chartParams.CuSumRestart = CInt(MathHelper.ReadDouble(RulerInfos(123).ParagraphValues(0)))
		_chartParams.CuSumStart = CInt(MathHelper.ReadDouble(RulerInfos(251).ParagraphValues(0)))
		_chartParams.ShowLowerLimit = CInt(RulerInfos(165).ParagraphValues(0))
		_chartParams.shownormal = CInt(RulerInfos(125).ParagraphValues(0))
		_chartParams.normalcount = CInt(MathHelper.ReadDouble(RulerInfos(126).ParagraphValues(0)))
		_chartParams.showHistoSpecs = CInt(RulerInfos(203).ParagraphValues(0))
		' CalcRows and ChartRows get identical method, first, last and N values from settings 4,
		' 5, 6 and 163. The second pass reloads both from settings 8, 9, 10 and 164.
		_chartParams.CalcRows.Method = CInt(RulerInfos(4).ParagraphValues(0))
		_chartParams.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(RulerInfos(5).ParagraphValues(0)))
		_chartParams.CalcRows.LastRow = CInt(MathHelper.ReadDouble(RulerInfos(6).ParagraphValues(0)))
		_chartParams.CalcRows.N = CInt(MathHelper.ReadDouble(RulerInfos(163).ParagraphValues(0)))
		_chartParams.ChartRows.Method = CInt(RulerInfos(4).ParagraphValues(0))
		_chartParams.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(RulerInfos(5).ParagraphValues(0)))
		_chartParams.ChartRows.LastRow = CInt(MathHelper.ReadDouble(RulerInfos(6).ParagraphValues(0)))
		_chartParams.ChartRows.N = CInt(MathHelper.ReadDouble(RulerInfos(163).ParagraphValues(0)))
		_chartParams.ReportSubTitle = CStr(RulerInfos(42).ParagraphValues(0))
		_chartParams.PlotSubtitle = CStr(RulerInfos(43).ParagraphValues(0))
		ReportTitle = ""
		' FourthLevel holds the row bound passed to each CountObservations call until it is
		' replaced by the true row count near the end of setup.
		FourthLevel = CellWriter.GetCount()
		_chartParams.InputType = CInt(RulerInfos(207).ParagraphValues(0))
		SigmaCount = 0
		SourceName = ""
		' InputType 0 means one response variable split into subgroups. InputType 1 reads a list
		' of analysis variables further down.
		If _chartParams.InputType = 0 Then
			' ReadFirstValue gives a provisional variable number. If ReadVariables reports at
			' least one match, it is replaced by the resolved VarNo and that variable's format and
			' data type. The same pattern repeats for every variable resolved below.
			_chartParams.RespVar = SpecParser.ReadFirstValue(0, RulerInfos(208).ParagraphValues(0))
			ReDim FactorsB(1)
			Call CellWriter.ReadVariables(RulerInfos(208).ParagraphValues(0), 0, 0, FourthSlot, FactorsB)
			SecondColumn = 0
			If FourthSlot > 0 Then
				_chartParams.RespVar = FactorsB(1).Var.VarNo
				_chartParams.RespVarFormat = FactorsB(1).Var.Format
				_chartParams.RespVarDataType = FactorsB(1).Var.DataType
				SecondColumn = CellWriter.CountObservations(_chartParams.RespVar, FourthLevel)
				SourceName = FactorsB(1).VarName
			End If
			_chartParams.SubgroupType = CInt(RulerInfos(225).ParagraphValues(0))
			If _chartParams.SubgroupType = 0 Then
				' Subgroup by variable
				_chartParams.SubgroupVar = SpecParser.ReadFirstValue(0, RulerInfos(209).ParagraphValues(0))
				ReDim FactorsC(1)
				Call CellWriter.ReadVariables(RulerInfos(209).ParagraphValues(0), 0, 0, FirstTally, FactorsC)
				ThirdColumn = 0
				If FirstTally > 0 Then
					_chartParams.SubgroupVar = FactorsC(1).Var.VarNo
					_chartParams.SubgroupVarFormat = FactorsC(1).Var.Format
					_chartParams.SubgroupVarDataType = FactorsC(1).Var.DataType
					ThirdColumn = CellWriter.CountObservations(_chartParams.SubgroupVar, FourthLevel)
				End If
			Else
				' subgroup by fixed amount
				_chartParams.SubgroupSize = CInt(RulerInfos(211).ParagraphValues(0))
				' A fixed subgroup size of exactly 1 sets SigmaCount. The response is then handled
				' as InputType 1, with its variable list read from setting 208 rather than setting
				' 1.
				If _chartParams.SubgroupSize = 1 Then
					SigmaCount = 1
				End If
			End If
		End If
		If SigmaCount = 1 Then
			_chartParams.InputType = 1
		End If
		_chartParams.StageType = CInt(RulerInfos(239).ParagraphValues(0))
		_chartParams.StagesSpecType = CInt(RulerInfos(240).ParagraphValues(0))
		' StageType 0 is the unstaged path, where method 4 (variable equals value) and method 5
		' (variable does not equal value) each need their own filter variable and value.
		If _chartParams.StageType = 0 Then
			If _chartParams.CalcRows.Method = 4 Then
				' Variable Equals Value
				_chartParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, RulerInfos(217).ParagraphValues(0))
				ReDim FactorsG(1)
				Call CellWriter.ReadVariables(RulerInfos(217).ParagraphValues(0), 0, 0, SecondCounter, FactorsG)
				FirstTotal = 0
				If SecondCounter > 0 Then
					_chartParams.KeepRowsCalcOneVar = FactorsG(1).Var.VarNo
					_chartParams.KeepRowsCalcOneVarFormat = FactorsG(1).Var.Format
					_chartParams.KeepRowsCalcOneVarDataType = FactorsG(1).Var.DataType
					FirstTotal = CellWriter.CountObservations(_chartParams.KeepRowsCalcOneVar, FourthLevel)
				End If
				_chartParams.KeepRowsCalcOneVal = CStr(RulerInfos(218).ParagraphValues(0))
			End If
			If _chartParams.CalcRows.Method = 5 Then
				' Variable Does not Equal Value
				_chartParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, RulerInfos(219).ParagraphValues(0))
				ReDim FactorsH(1)
				Call CellWriter.ReadVariables(RulerInfos(219).ParagraphValues(0), 0, 0, ThirdCounter, FactorsH)
				SecondTotal = 0
				If ThirdCounter > 0 Then
					_chartParams.RemoveRowsCalcOneVar = FactorsH(1).Var.VarNo
					_chartParams.RemoveRowsCalcOneVarFormat = FactorsH(1).Var.Format
					_chartParams.RemoveRowsCalcOneVarDataType = FactorsH(1).Var.DataType
					SecondTotal = CellWriter.CountObservations(_chartParams.RemoveRowsCalcOneVar, FourthLevel)
				End If
				_chartParams.RemoveRowsCalcOneVal = CStr(RulerInfos(220).ParagraphValues(0))
			End If
			' For InputType 1, methods 0 to 3 leave ReportTitle empty, and only methods 4 and 5
			' set a title and RowKeepMethod 1. For other input types, every method from 0 to 5
			' gets a descriptive title.
			If _chartParams.InputType = 1 Then
				Select Case _chartParams.CalcRows.Method
					Case 0 ' Bottom N rows
						Exit Select
					Case 1 ' rows between a and b
						Exit Select
					Case 2 ' last n rows
						Exit Select
					Case 3 ' every nth row
						Exit Select
					Case 4
						_chartParams.CalcRows.RowKeepMethod = 1
						ReportTitle = "(" & RulerInfos(217).ParagraphValues(0) & " = " & RulerInfos(218).ParagraphValues(0)
					Case 5
						_chartParams.CalcRows.RowKeepMethod = 1
						ReportTitle = "(" & RulerInfos(219).ParagraphValues(0) & " != " & RulerInfos(220).ParagraphValues(0)
				End Select
			Else
				Select Case _chartParams.CalcRows.Method
					Case 0
						ReportTitle = "Bottom N Rows"
					Case 1
						ReportTitle = "Rows " & RulerInfos(5).ParagraphValues(0) & "-" & RulerInfos(6).ParagraphValues(0)
					Case 2
						ReportTitle = "Last " & RulerInfos(163).ParagraphValues(0) & " Rows"
					Case 3
						ReportTitle = "Every " & RulerInfos(163).ParagraphValues(0) & " Rows"
					Case 4
						ReportTitle = "(" & RulerInfos(217).ParagraphValues(0) & " = " & RulerInfos(218).ParagraphValues(0)
					Case 5
						ReportTitle = "(" & RulerInfos(219).ParagraphValues(0) & " != " & RulerInfos(220).ParagraphValues(0)
				End Select
			End If
		Else
			' On the staged path, RowKeepMethod comes from setting 241 and decides the filter: 1
			' keeps rows where a variable equals a value, 2 removes them. Method is overwritten
			' with 7 when a stage variable is specified or 6 otherwise, replacing the value read
			' from setting 4.
			_chartParams.CalcRows.RowKeepMethod = CInt(RulerInfos(241).ParagraphValues(0))
			If _chartParams.StagesSpecType = 0 Then
				_chartParams.StageVar = SpecParser.ReadFirstValue(0, RulerInfos(227).ParagraphValues(0))
				ReDim FactorsE(1)
				Call CellWriter.ReadVariables(RulerInfos(227).ParagraphValues(0), 0, 0, ThirdTally, FactorsE)
				FifthColumn = 0
				If ThirdTally > 0 Then
					_chartParams.StageVar = FactorsE(1).Var.VarNo
					_chartParams.StageVarFormat = FactorsE(1).Var.Format
					_chartParams.StageVarDataType = FactorsE(1).Var.DataType
					FifthColumn = CellWriter.CountObservations(_chartParams.StageVar, FourthLevel)
				End If
				_chartParams.CalcRows.Method = 7
			Else
				_chartParams.CalcRows.Method = 6 ' User Stages
			End If
			' "All Rows" remains the title unless a keep or remove filter below replaces it.
			ReportTitle = "All Rows"
			If _chartParams.CalcRows.RowKeepMethod = 1 Then
				_chartParams.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, RulerInfos(242).ParagraphValues(0))
				ReDim FactorsK(1)
				Call CellWriter.ReadVariables(RulerInfos(242).ParagraphValues(0), 0, 0, ThirdIndex, FactorsK)
				FirstMode = 0
				If ThirdIndex > 0 Then
					_chartParams.KeepRowsCalcMultVar = FactorsK(1).Var.VarNo
					_chartParams.KeepRowsCalcMultVarFormat = FactorsK(1).Var.Format
					_chartParams.KeepRowsCalcMultVarDataType = FactorsK(1).Var.DataType
					FirstMode = CellWriter.CountObservations(_chartParams.KeepRowsCalcMultVar, FourthLevel)
				End If
				_chartParams.KeepRowsCalcMultVal = CStr(RulerInfos(243).ParagraphValues(0))
				ReportTitle = "(" & RulerInfos(242).ParagraphValues(0) & " = " & RulerInfos(243).ParagraphValues(0)
			End If
			If _chartParams.CalcRows.RowKeepMethod = 2 Then
				_chartParams.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, RulerInfos(244).ParagraphValues(0))
				ReDim FactorsL(1)
				Call CellWriter.ReadVariables(RulerInfos(244).ParagraphValues(0), 0, 0, FourthIndex, FactorsL)
				SecondMode = 0
				If FourthIndex > 0 Then
					_chartParams.RemoveRowsCalcMultVar = FactorsL(1).Var.VarNo
					_chartParams.RemoveRowsCalcMultVarFormat = FactorsL(1).Var.Format
					_chartParams.RemoveRowsCalcMultVarDataType = FactorsL(1).Var.DataType
					SecondMode = CellWriter.CountObservations(_chartParams.RemoveRowsCalcMultVar, FourthLevel)
				End If
				_chartParams.RemoveRowsCalcMultVal = CStr(RulerInfos(245).ParagraphValues(0))
				ReportTitle = "(" & RulerInfos(244).ParagraphValues(0) & " != " & RulerInfos(245).ParagraphValues(0)
			End If
		End If

		_chartParams.RSpecType = CInt(RulerInfos(233).ParagraphValues(0))
		_chartParams.RValues = CStr(RulerInfos(234).ParagraphValues(0))
		_chartParams.PrimaryMult = MathHelper.ReadDouble(RulerInfos(12).ParagraphValues(0))
		_chartParams.SecondaryMult = MathHelper.ReadDouble(RulerInfos(13).ParagraphValues(0))
		_chartParams.PrimaryFlag = 1
		_chartParams.SecondaryFlag = 1
		' A multiplier of zero clears its flag, and any other value leaves the flag at 1.
		If _chartParams.PrimaryMult = 0 Then _chartParams.PrimaryFlag = 0
		If _chartParams.SecondaryMult = 0 Then _chartParams.SecondaryFlag = 0
		FirstStress = MathHelper.ReadDouble(RulerInfos(32).ParagraphValues(0))
		Tolerance = MathHelper.ReadDouble(RulerInfos(19).ParagraphValues(0))
		' ParseSampleText fills a flag and a value pair for each of the lower spec, upper spec and
		' target.
		Call ControlChartRules.ParseSampleText(RulerInfos(33).ParagraphValues(0), _chartParams.LowerSpecFlag, _chartParams.LowerSpec)
		Call ControlChartRules.ParseSampleText(RulerInfos(34).ParagraphValues(0), _chartParams.UpperSpecFlag, _chartParams.UpperSpec)
		Call ControlChartRules.ParseSampleText(RulerInfos(35).ParagraphValues(0), _chartParams.TargetFlag, _chartParams.Target)

		' A positive setting is raised by one, so 2 becomes 3, while zero or a negative value is
		' kept as it is. The second pass overwrites CenterCount with 3.
		CenterCount = CInt(RulerInfos(15).ParagraphValues(0))
		If CenterCount > 0 Then CenterCount = CenterCount + 1
		' Unstaged charts read one fixed mean and one fixed sigma. Staged charts read per-stage
		' values into UpperSeries (kind 1) and LowerSeries (kind 2), sized by the current
		' FourthLevel.
		If _chartParams.StageType = 0 Then
			Call ChartCalculator.ReadFixedMean(36, 37, 38, _chartParams.FixedMeanInt, _chartParams.fixedxbar, RulerInfos)
			Call ChartCalculator.ReadFixedSigma(CenterCount, 40, 41, SecondCount, _chartParams.FixedSigma, RulerInfos)
		Else
			Call ChartCalculator.ReadStageValues(1, 36, 37, 38, _chartParams.FixedMeanInt, UpperSeries, FourthLevel, FirstRank, RulerInfos)
			Call ChartCalculator.ReadStageValues(2, CenterCount, 40, 41, SecondCount, LowerSeries, FourthLevel, SecondRank, RulerInfos)
		End If
		' These snapshots keep the first-pass fixed-mean and centre settings, because the second
		' pass overwrites FixedMeanInt and CenterCount.
		FirstFlag = _chartParams.FixedMeanInt
		SecondFlag = CenterCount
		RunCount = CInt(MathHelper.ReadDouble(RulerInfos(66).ParagraphValues(0)))
		' The digit count sets the label format. For example, 2 gives "#########.00", while 0 or a
		' negative value gives "#########0".
		If RunCount > 0 Then
			_chartParams.LabelFmt = New String("#"c, 9) & "." & New String("0"c, RunCount)
		Else
			_chartParams.LabelFmt = New String("#"c, 9) & "0"
		End If

		SecondItem = CInt(MathHelper.ReadDouble(RulerInfos(31).ParagraphValues(0)))
		If SecondItem = 0 Then
			StressIndex = 0
		Else
			StressIndex = 1
		End If
		' These display flags are forced on whatever the settings hold, whereas the EWMA,
		' moving-average and other display options below come from settings.
		_chartParams.ShowMean = 1
		_chartParams.showtrend = 1
		_chartParams.showIndData = 1
		_chartParams.showspecs = 1
		_chartParams.showzones = 1
		_chartParams.UseRuns = 1
		_chartParams.Showruns = 1
		_chartParams.ShowEwmaXbar = CInt(RulerInfos(51).ParagraphValues(0))
		_chartParams.ShowMA = CInt(RulerInfos(53).ParagraphValues(0))
		_chartParams.MaWidth = CInt(MathHelper.ReadDouble(RulerInfos(18).ParagraphValues(0)))
		_chartParams.ShowEwmaR = CInt(RulerInfos(52).ParagraphValues(0))
		_chartParams.Ewma = MathHelper.ReadDouble(RulerInfos(17).ParagraphValues(0))
		ProgressReporter.DoEvents()
		' EwmaFactor is computed only when either EWMA display is enabled. For example, Ewma 0.2
		' gives 0.2 / 1.8 ≈ 0.111.
		If Not _chartParams.ShowEwmaXbar = 0 Or Not _chartParams.ShowEwmaR = 0 Then
			_chartParams.EwmaFactor = _chartParams.Ewma / (2 - _chartParams.Ewma)
		End If

		_chartParams.showCap = CInt(RulerInfos(47).ParagraphValues(0))
		ThirdSection = CInt(RulerInfos(48).ParagraphValues(0))
		SecondSection = CInt(RulerInfos(46).ParagraphValues(0))
		_chartParams.ShowXBARplot = CInt(RulerInfos(49).ParagraphValues(0))
		_chartParams.ShowHistogram = CInt(RulerInfos(55).ParagraphValues(0))
		_chartParams.ShowRplot = CInt(RulerInfos(50).ParagraphValues(0))
		_chartParams.rowvarskip = CInt(MathHelper.ReadDouble(RulerInfos(16).ParagraphValues(0)))
		_chartParams.showOOClabels = 1

		' RunCount is reused as a counter here. The loop stores -3.5, -2.5 and so on up to 3.5 in
		' TargetWeights(1) to TargetWeights(8), and it stops once TargetScale reaches 4.5.
		RunCount = 0
		TargetScale = -3.5
		Do
			RunCount = RunCount + 1
			TargetWeights(RunCount) = TargetScale
			TargetScale = TargetScale + 1
		Loop Until TargetScale > 3.5

		' SpreadTable(2..25) is parsed from LabelTexts(51..74), so index 2 reads text 51 and index
		' 25 reads text 74.
		For RunCount = 2 To 25
			SpreadTable(RunCount) = MathHelper.ParseValue(LabelTexts(RunCount + 49))
		Next

		' SampleValues(2..25) is parsed from LabelTexts(76..99) with the same offset scheme,
		' shifted by 25.
		For RunCount = 2 To 25
			SampleValues(RunCount) = MathHelper.ParseValue(LabelTexts(RunCount + 74))
		Next

		SecondWeight = 6.28318530717958
		CenterIndex = CInt(RulerInfos(44).ParagraphValues(0))
		FourthLevel = CellWriter.GetCount()

		' FirstColumn starts as the label variable's observation count. It later rises to the
		' largest count of any loaded column.
		_chartParams.LabelVar = SpecParser.ReadFirstValue(0, RulerInfos(2).ParagraphValues(0))
		ReDim FactorsA(1)
		Call CellWriter.ReadVariables(RulerInfos(2).ParagraphValues(0), 0, 0, ThirdStage, FactorsA)
		FirstColumn = 0
		If ThirdStage > 0 Then
			_chartParams.LabelVar = FactorsA(1).Var.VarNo
			_chartParams.LabelVarFormat = FactorsA(1).Var.Format
			_chartParams.LabelVarDataType = FactorsA(1).Var.DataType
			FirstColumn = CellWriter.CountObservations(_chartParams.LabelVar, FourthLevel)
		End If
		_chartParams.PointLabelVar = SpecParser.ReadFirstValue(0, RulerInfos(228).ParagraphValues(0))
		ReDim FactorsD(1)
		Call CellWriter.ReadVariables(RulerInfos(228).ParagraphValues(0), 0, 0, SecondTally, FactorsD)
		FourthColumn = 0
		If SecondTally > 0 Then
			_chartParams.PointLabelVar = FactorsD(1).Var.VarNo
			_chartParams.PointLabelVarFormat = FactorsD(1).Var.Format
			_chartParams.PointLabelVarDataType = FactorsD(1).Var.DataType
			FourthColumn = CellWriter.CountObservations(_chartParams.PointLabelVar, FourthLevel)
		End If
		' Only InputType 1 requires analysis variables. If none resolve, the LabelTexts(37)
		' message is shown through ShowError and nothing is built.
		If _chartParams.InputType = 1 Then
			If SigmaCount = 1 Then
				Call CellWriter.ReadVariables(RulerInfos(208).ParagraphValues(0), 0, 0, _chartParams.NumVars, FactorsO)
			Else
				Call CellWriter.ReadVariables(RulerInfos(1).ParagraphValues(0), 0, 0, _chartParams.NumVars, FactorsO)
			End If
			If _chartParams.NumVars < 1 Then
				_errorMessage = LabelTexts(37)
				GoTo ShowError
			End If
		End If
		' ItemLevels and DeltaGrid are filled from two column-range settings, 56 and 57.
		' FirstDeltaCount becomes 1 as soon as any entry in either range is positive.
		FirstSpan = 2
		ReDim ItemLevels(FirstSpan)
		ReDim DeltaGrid(FirstSpan, 1)
		Call CellWriter.ReadColumnRange(1, RulerInfos(56).ParagraphValues(0), ItemLevels, DeltaGrid)
		Call CellWriter.ReadColumnRange(2, RulerInfos(57).ParagraphValues(0), ItemLevels, DeltaGrid)
		ProgressReporter.DoEvents()
		TableCount = SpecParser.ReadFirstValue(0, RulerInfos(56).ParagraphValues(0))
		ModeIndex = SpecParser.ReadFirstValue(0, RulerInfos(57).ParagraphValues(0))
		FirstDeltaCount = 0
		For CycleCount = 1 To FirstSpan
			For PlotFlag = 1 To ItemLevels(CycleCount)
				If DeltaGrid(CycleCount, PlotFlag) > 0 Then
					FirstDeltaCount = 1
					Exit For
				End If
			Next
			' The inner Exit For only leaves the PlotFlag loop, so this check is what stops the
			' outer loop.
			If FirstDeltaCount = 1 Then Exit For
		Next
		DisplayOrder(1) = 0
		DisplayOrder(2) = 0

		' Label columns are appended after the analysis variables at fixed slots, NumVars+1 for
		' the label and NumVars+2 for the point label. With NumVars 3 and both present, FactorsO
		' holds 5 entries and SecondSpan is 5.
		If _chartParams.LabelVar > 0 Then
			Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.LabelVar, VarInfo)
			SecondSpan = _chartParams.NumVars + 1
			FirstLimitCount = SecondSpan
			ReDim Preserve FactorsO(SecondSpan)
			FactorsO(SecondSpan) = FactorsA(1)
		Else
			SecondSpan = _chartParams.NumVars
		End If
		If _chartParams.PointLabelVar > 0 Then
			Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.PointLabelVar, VarInfo)
			' The point label always takes slot NumVars+2, even when no label variable occupies
			' NumVars+1.
			SecondSpan = _chartParams.NumVars + 2
			SecondLimitCount = SecondSpan
			ReDim Preserve FactorsO(SecondSpan)
			FactorsO(SecondSpan) = FactorsD(1)
		End If
		ReDim FirstNameList(SecondSpan)
		ReDim SecondNameList(SecondSpan)

		' Slot 0 of the name lists holds a fixed heading text, and slots 1 to SecondSpan hold the
		' formatted column names.
		FirstNameList(0) = LabelTexts(3)
		SecondNameList(0) = ""
		ReDim FirstValueTypes(SecondSpan)

		FirstLevel = 0
		RowCount = 0
		' This loop tracks the highest VarNo in FirstLevel and the largest observation count in
		' FirstColumn. It sets RowCount to 1 when two neighbouring analysis variables are not
		' adjacent. For example, VarNos 3, 4 and 7 trip the check at |7-4| = 3.
		For RunCount = 1 To SecondSpan
			FirstNameList(RunCount) = ColumnWriter.FormatFactor(FactorsO(RunCount), CenterIndex, 0)
			FirstValueTypes(RunCount) = FactorsO(RunCount).Var
			If FirstLevel < FactorsO(RunCount).Var.VarNo Then
				FirstLevel = FactorsO(RunCount).Var.VarNo
			End If
			If RunCount <= _chartParams.NumVars And RunCount > 1 Then
				If Math.Abs(FactorsO(RunCount).Var.VarNo - FactorsO(RunCount - 1).Var.VarNo) > 1 Then
					RowCount = 1
				End If
			End If
			PrintIndex = CellWriter.CountObservations(FactorsO(RunCount).Var.VarNo, FourthLevel)
			If PrintIndex > FirstColumn Then
				FirstColumn = PrintIndex
			End If
			ProgressReporter.DoEvents()
		Next
		' Subgrouped input ignores the loop's maximum and takes its row count from the subgroup
		' variable, or from the response variable for fixed-size subgroups.
		If _chartParams.InputType = 0 Then
			If _chartParams.SubgroupType = 0 Then
				FirstColumn = CellWriter.CountObservations(_chartParams.SubgroupVar, FourthLevel)
			Else
				FirstColumn = CellWriter.CountObservations(_chartParams.RespVar, FourthLevel)
			End If
		End If
		FourthLevel = FirstColumn
		' A single analysis variable is treated like a non-adjacent list, so its name is used on
		' its own.
		If _chartParams.NumVars = 1 Then
			RowCount = 1
		End If
		' Non-adjacent variables are joined with spaces, for example "A C F". Adjacent ones are
		' shown as a range of first and last, for example "A-C".
		If _chartParams.InputType = 1 Then
			If RowCount = 1 Then
				SourceName = ""
				For RunCount = 1 To _chartParams.NumVars
					SourceName = SourceName & FactorsO(RunCount).VarName
					If RunCount < _chartParams.NumVars Then
						SourceName = SourceName & " "
					End If
				Next
			Else
				SourceName = FactorsO(1).VarName & "-" & FactorsO(_chartParams.NumVars).VarName
			End If
		End If
		' Label columns are marked as text, and they take the variable's stored format only when
		' that format is non-empty.
		If _chartParams.LabelVar > 0 Then
			Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.LabelVar, VarInfo)
			FirstValueTypes(FirstLimitCount).InternalType = FENBEFEN.Enums._InternalType.Text
			If Len(VarInfo.Format) > 0 Then
				FirstValueTypes(FirstLimitCount).Format = VarInfo.Format
				FirstValueTypes(FirstLimitCount).formatflag = 1
			End If
		End If
		If _chartParams.PointLabelVar > 0 Then
			Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.PointLabelVar, VarInfo)
			FirstValueTypes(SecondLimitCount).InternalType = FENBEFEN.Enums._InternalType.Text
			If Len(VarInfo.Format) > 0 Then
				FirstValueTypes(SecondLimitCount).Format = VarInfo.Format
				FirstValueTypes(SecondLimitCount).formatflag = 1
			End If
		End If
		' The row window starts out covering every row counted above.
		_chartParams.NumRows = FourthLevel
		_chartParams.RowStart = 1
		_chartParams.RowStop = _chartParams.NumRows

		StartIndex = CInt(RulerInfos(45).ParagraphValues(0))
		' A setting of 1 maps to 0, and any other value maps to 2.
		If StartIndex = 1 Then
			StartIndex = 0
		Else
			StartIndex = 2
		End If

		' First pass: the document is reset, titles are set, and the chart is built and rendered
		' with CutoffIndex 1. An error message set by BuildChartData skips rendering.
		Call ReportPrinter.ResetDocument(HeInfo)
		Call InitializeReport()
		Call SetTitles()
		CutoffIndex = 1
		Call BuildChartData()
		If Len(_errorMessage) > 0 Then GoTo ShowError
		Call RenderReport()

		' Second pass: the title is cleared and the row selection is reloaded from settings 8, 9,
		' 10 and 164 and filter settings 221 to 224. The remaining parameters carry over from the
		' first pass.
		ReportTitle = ""
		_chartParams.CalcRows.Method = CInt(RulerInfos(8).ParagraphValues(0))
		_chartParams.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(RulerInfos(9).ParagraphValues(0)))
		_chartParams.CalcRows.LastRow = CInt(MathHelper.ReadDouble(RulerInfos(10).ParagraphValues(0)))
		_chartParams.CalcRows.N = CInt(MathHelper.ReadDouble(RulerInfos(164).ParagraphValues(0)))
		_chartParams.ChartRows.Method = CInt(RulerInfos(8).ParagraphValues(0))
		_chartParams.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(RulerInfos(9).ParagraphValues(0)))
		_chartParams.ChartRows.LastRow = CInt(MathHelper.ReadDouble(RulerInfos(10).ParagraphValues(0)))
		_chartParams.ChartRows.N = CInt(MathHelper.ReadDouble(RulerInfos(164).ParagraphValues(0)))
		If _chartParams.StageType = 0 Then
			If _chartParams.CalcRows.Method = 4 Then
				' Variable Equals Value
				_chartParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, RulerInfos(221).ParagraphValues(0))
				ReDim FactorsG(1)
				Call CellWriter.ReadVariables(RulerInfos(221).ParagraphValues(0), 0, 0, SecondCounter, FactorsG)
				FirstTotal = 0
				If SecondCounter > 0 Then
					_chartParams.KeepRowsCalcOneVar = FactorsG(1).Var.VarNo
					_chartParams.KeepRowsCalcOneVarFormat = FactorsG(1).Var.Format
					_chartParams.KeepRowsCalcOneVarDataType = FactorsG(1).Var.DataType
					FirstTotal = CellWriter.CountObservations(_chartParams.KeepRowsCalcOneVar, FourthLevel)
				End If
				_chartParams.KeepRowsCalcOneVal = CStr(RulerInfos(222).ParagraphValues(0))
			End If
			If _chartParams.CalcRows.Method = 5 Then
				' Variable Does not Equal Value
				_chartParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, RulerInfos(223).ParagraphValues(0))
				ReDim FactorsH(1)
				Call CellWriter.ReadVariables(RulerInfos(223).ParagraphValues(0), 0, 0, ThirdCounter, FactorsH)
				SecondTotal = 0
				If ThirdCounter > 0 Then
					_chartParams.RemoveRowsCalcOneVar = FactorsH(1).Var.VarNo
					_chartParams.RemoveRowsCalcOneVarFormat = FactorsH(1).Var.Format
					_chartParams.RemoveRowsCalcOneVarDataType = FactorsH(1).Var.DataType
					SecondTotal = CellWriter.CountObservations(_chartParams.RemoveRowsCalcOneVar, FourthLevel)
				End If
				_chartParams.RemoveRowsCalcOneVal = CStr(RulerInfos(224).ParagraphValues(0))
			End If
			' As in the first pass, methods 4 and 5 both set RowKeepMethod to 1.
			If _chartParams.InputType = 1 Then
				Select Case _chartParams.CalcRows.Method
					Case 0 ' Bottom N rows
						Exit Select
					Case 1 ' rows between a and b
						Exit Select
					Case 2 ' last n rows
						Exit Select
					Case 3 ' every nth row
						Exit Select
					Case 4
						_chartParams.CalcRows.RowKeepMethod = 1
						ReportTitle = "(" & RulerInfos(221).ParagraphValues(0) & " = " & RulerInfos(222).ParagraphValues(0)
					Case 5
						_chartParams.CalcRows.RowKeepMethod = 1
						ReportTitle = "(" & RulerInfos(223).ParagraphValues(0) & " != " & RulerInfos(224).ParagraphValues(0)
				End Select
			Else
				Select Case _chartParams.CalcRows.Method
					Case 0
						ReportTitle = "Bottom N Rows"
					Case 1
						ReportTitle = "Rows " & RulerInfos(9).ParagraphValues(0) & "-" & RulerInfos(10).ParagraphValues(0)
					Case 2
						ReportTitle = "Last " & RulerInfos(164).ParagraphValues(0) & " Rows"
					Case 3
						ReportTitle = "Every " & RulerInfos(164).ParagraphValues(0) & " Rows"
					Case 4
						ReportTitle = "(" & RulerInfos(221).ParagraphValues(0) & " = " & RulerInfos(222).ParagraphValues(0)
					Case 5
						ReportTitle = "(" & RulerInfos(223).ParagraphValues(0) & " != " & RulerInfos(224).ParagraphValues(0)
				End Select
			End If
		Else
			' The staged path reads its keep or remove settings from 246 to 250, but the stage
			' variable still comes from setting 227, as in the first pass.
			_chartParams.CalcRows.RowKeepMethod = CInt(RulerInfos(246).ParagraphValues(0))
			If _chartParams.StagesSpecType = 0 Then
				_chartParams.StageVar = SpecParser.ReadFirstValue(0, RulerInfos(227).ParagraphValues(0))
				ReDim FactorsE(1)
				Call CellWriter.ReadVariables(RulerInfos(227).ParagraphValues(0), 0, 0, ThirdTally, FactorsE)
				FifthColumn = 0
				If ThirdTally > 0 Then
					_chartParams.StageVar = FactorsE(1).Var.VarNo
					_chartParams.StageVarFormat = FactorsE(1).Var.Format
					_chartParams.StageVarDataType = FactorsE(1).Var.DataType
					FifthColumn = CellWriter.CountObservations(_chartParams.StageVar, FourthLevel)
				End If
				_chartParams.CalcRows.Method = 7
			Else
				_chartParams.CalcRows.Method = 6 ' User Stages
			End If
			ReportTitle = "All Rows"
			If _chartParams.CalcRows.RowKeepMethod = 1 Then
				_chartParams.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, RulerInfos(247).ParagraphValues(0))
				ReDim FactorsK(1)
				Call CellWriter.ReadVariables(RulerInfos(247).ParagraphValues(0), 0, 0, ThirdIndex, FactorsK)
				FirstMode = 0
				If ThirdIndex > 0 Then
					_chartParams.KeepRowsCalcMultVar = FactorsK(1).Var.VarNo
					_chartParams.KeepRowsCalcMultVarFormat = FactorsK(1).Var.Format
					_chartParams.KeepRowsCalcMultVarDataType = FactorsK(1).Var.DataType
					FirstMode = CellWriter.CountObservations(_chartParams.KeepRowsCalcMultVar, FourthLevel)
				End If
				_chartParams.KeepRowsCalcMultVal = CStr(RulerInfos(248).ParagraphValues(0))
				ReportTitle = "(" & RulerInfos(247).ParagraphValues(0) & " = " & RulerInfos(248).ParagraphValues(0)
			End If
			If _chartParams.CalcRows.RowKeepMethod = 2 Then
				_chartParams.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, RulerInfos(249).ParagraphValues(0))
				ReDim FactorsL(1)
				Call CellWriter.ReadVariables(RulerInfos(249).ParagraphValues(0), 0, 0, FourthIndex, FactorsL)
				SecondMode = 0
				If FourthIndex > 0 Then
					_chartParams.RemoveRowsCalcMultVar = FactorsL(1).Var.VarNo
					_chartParams.RemoveRowsCalcMultVarFormat = FactorsL(1).Var.Format
					_chartParams.RemoveRowsCalcMultVarDataType = FactorsL(1).Var.DataType
					SecondMode = CellWriter.CountObservations(_chartParams.RemoveRowsCalcMultVar, FourthLevel)
				End If
				_chartParams.RemoveRowsCalcMultVal = CStr(RulerInfos(250).ParagraphValues(0))
				ReportTitle = "(" & RulerInfos(249).ParagraphValues(0) & " != " & RulerInfos(250).ParagraphValues(0)
			End If
		End If
		' The second pass forces fixed-mean mode, SecondCount 1 and CenterCount 3, and it uses
		' CutoffIndex 2. Unlike the first pass, it also calls FillStatistics before rendering.
		_chartParams.FixedMeanInt = 1
		SecondCount = 1
		CenterCount = 3
		CutoffIndex = 2
		Call BuildChartData()
		If Len(_errorMessage) > 0 Then GoTo ShowError
		Call FillStatistics()
		Call RenderReport()
		' The settings report is written only when both passes finish without an error.
		Call _panelForm.WriteProcSettingsReport(1, HeInfo)
' Both the normal exit and the ErrHandler path refresh the page display and restore the default
' cursor here.
ENDOFPROC:
		ReportPrinter.RefreshPageDisplay(True)
		Cursor.Current = Cursors.Default
		Exit Sub
ErrHandler:
		Cursor.Current = Cursors.Default
		StringSplitter.ShowFatalError()
		Resume ENDOFPROC
' The ShowError path restores the cursor and shows _errorMessage, then reaches End Sub without
' refreshing the page display.
ShowError:
		Cursor.Current = Cursors.Default
		MsgBox(_errorMessage, MsgBoxStyle.OkOnly)
	End Sub
#End Region

End Class
End Namespace
