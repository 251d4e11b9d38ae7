' Builds an X-bar control chart report from a form's cell records. It copies settings from
' ColumnSpecs into _chartParams, resolves the response, subgroup, label and row-filter variables
' through CellWriter, and finds the row count. It then resets the document and renders two chart
' passes with the parameterless BuildXbarChart, with ItemCount set to 1 and then 2.
' BuildChartNotes runs after each pass, and ComputeXbarValues runs only after the second pass.
' Order matters: every _chartParams field and class-level array must be filled before the first
' pass, because the passes read this shared state rather than taking arguments.
Option Strict Off
Option Explicit On

Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class CapabilityAnalyzer

	''' <summary>
	''' Each ColumnSpecs(i).Values(0) holds one form setting, and the index is fixed per setting.
	''' The reset calls come first so that nothing from an earlier run reaches the chart arrays or
	''' rulers.
	''' </summary>
	Friend Sub BuildXbarChart(ByRef ProcId As Integer, ByRef RespData() As ReportTypes.CellRecord, ByRef RENLEVO_Form As FENBEFEN.PanelFrm)
		ColumnSpecs = RespData
		_panel = RENLEVO_Form
		FitArrayHelper.ResetScatterInput(ScatterInput)
		ReportPrinter.InitializeRuler(HeightKind.TitleRuler)
		XbarLimitCalculator.InitializeParams(_chartParams)
		ReDim Payloads(6)
		FitArrayHelper.ResetPlotData(1, ScatterPlots)
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		ReportSettings.RulerCounter = 0
		ReDim RowLabels(2)
		ReDim ColumnLabels(1)
		' Any run-time error from here on goes to CalcError, which shows a fatal error and then
		' resumes at Finished. That way the page is still refreshed and the cursor restored.
		On Error GoTo CalcError
		Ordinal = 1
		Remark = ""
		ValueTools.LoadHeaders(ProcId, Headers)

		' When the setting at index 15 equals 1, RangeChart is forced to 1 and index 14 is
		' ignored. Index 15 is read again below as Bins.
		If ColumnSpecs(15).Values(0) = 1 Then
			_chartParams.RangeChart = 1
		Else
			_chartParams.RangeChart = CInt(ColumnSpecs(14).Values(0))
		End If

		_chartParams.showCusum = CInt(ColumnSpecs(54).Values(0))
		_chartParams.CusumH = MathHelper.ReadDouble(ColumnSpecs(121).Values(0))
		_chartParams.CuSumK = MathHelper.ReadDouble(ColumnSpecs(122).Values(0))
		_chartParams.CalcRows.rowList = CStr(ColumnSpecs(166).Values(0))
		_chartParams.CuSumRestart = CInt(MathHelper.ReadDouble(ColumnSpecs(123).Values(0)))
		_chartParams.CuSumStart = CInt(MathHelper.ReadDouble(ColumnSpecs(251).Values(0)))
		_chartParams.ShowLowerLimit = CInt(ColumnSpecs(165).Values(0))
		_chartParams.shownormal = CInt(ColumnSpecs(125).Values(0))
		_chartParams.normalcount = CInt(MathHelper.ReadDouble(ColumnSpecs(126).Values(0)))
		_chartParams.showHistoSpecs = CInt(ColumnSpecs(203).Values(0))

		'DEFAULT ROW SPECIFICATIONS
		_chartParams.CalcRows.Method = CInt(ColumnSpecs(4).Values(0))
		' CalcRows and ChartRows get identical method and row bounds, so both start out covering
		' the same row selection.
		_chartParams.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(ColumnSpecs(5).Values(0)))
		_chartParams.CalcRows.LastRow = CInt(MathHelper.ReadDouble(ColumnSpecs(6).Values(0)))
		_chartParams.CalcRows.N = CInt(MathHelper.ReadDouble(ColumnSpecs(163).Values(0)))
		_chartParams.ChartRows.Method = CInt(ColumnSpecs(4).Values(0))
		_chartParams.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(ColumnSpecs(5).Values(0)))
		_chartParams.ChartRows.LastRow = CInt(MathHelper.ReadDouble(ColumnSpecs(6).Values(0)))
		_chartParams.ChartRows.N = CInt(MathHelper.ReadDouble(ColumnSpecs(163).Values(0)))

		_chartParams.ReportSubTitle = CStr(ColumnSpecs(42).Values(0))
		_chartParams.PlotSubtitle = CStr(ColumnSpecs(43).Values(0))

		Label = ""
		Counter = CellWriter.GetCount()

		' A value of 2 at index 207 means response-and-subgroup input. It is mapped to InputType 0
		' with SubgroupType 1 and SubgroupSize 1, so each response row becomes its own subgroup.
		' Any other value is used directly as InputType.
		Threads = CInt(ColumnSpecs(207).Values(0))
		If Threads = 2 Then
			'response/subgroup form, treat as a single response variable
			_chartParams.InputType = 0
			Footer = StringTable.GetString(374329)
			Comment = StringTable.GetString(802525)
		Else
			_chartParams.InputType = Threads
			Footer = StringTable.GetString(88063)
			Comment = StringTable.GetString(83639)
		End If

		Summary = ""
		If _chartParams.InputType = 0 Then
			' The first value of the spec is only a fallback. If ReadVariables resolves at least
			' one variable, its VarNo, format and data type replace it.
			_chartParams.RespVar = SpecParser.ReadFirstValue(0, ColumnSpecs(208).Values(0))

			ReDim FactorSet2(1)
			Call CellWriter.ReadVariables(ColumnSpecs(208).Values(0), 0, 0, Block, FactorSet2)
			'if zero is returned, then there are no response variables selected
			Version = 0
			If Block > 0 Then
				_chartParams.RespVar = FactorSet2(1).Var.VarNo
				_chartParams.RespVarFormat = FactorSet2(1).Var.Format
				_chartParams.RespVarDataType = FactorSet2(1).Var.DataType
				Version = CellWriter.CountObservations(_chartParams.RespVar, Counter)
				Summary = FactorSet2(1).VarName
			End If
			If Threads = 2 Then
				'response subgroup form
				_chartParams.SubgroupType = 1
			Else
				_chartParams.SubgroupType = CInt(ColumnSpecs(225).Values(0))
			End If
			' SubgroupType 0 takes subgroups from a variable. Any other type uses a fixed size
			' from index 211, or 1 in response/subgroup form.
			If _chartParams.SubgroupType = 0 Then
				_chartParams.SubgroupVar = SpecParser.ReadFirstValue(0, ColumnSpecs(209).Values(0))

				ReDim FactorSet3(1)
				Call CellWriter.ReadVariables(ColumnSpecs(209).Values(0), 0, 0, Section, FactorSet3)
				Status = 0
				If Section > 0 Then
					_chartParams.SubgroupVar = FactorSet3(1).Var.VarNo
					_chartParams.SubgroupVarFormat = FactorSet3(1).Var.Format
					_chartParams.SubgroupVarDataType = FactorSet3(1).Var.DataType
					Status = CellWriter.CountObservations(_chartParams.SubgroupVar, Counter)
				End If
			Else
				If Threads = 2 Then
					_chartParams.SubgroupSize = 1
				Else
					_chartParams.SubgroupSize = CInt(ColumnSpecs(211).Values(0))
				End If
			End If
		End If

		_chartParams.StageType = 0
		_chartParams.StagesSpecType = CInt(ColumnSpecs(240).Values(0))

		If _chartParams.StageType = 0 Then
			' Method 4 keeps rows whose variable matches the value at index 218. Method 5 removes
			' rows matching the value at index 220. Both resolve their variable the same way as
			' the response variable.
			If _chartParams.CalcRows.Method = 4 Then
				_chartParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, ColumnSpecs(217).Values(0))

				ReDim FactorSet7(1)
				Call CellWriter.ReadVariables(ColumnSpecs(217).Values(0), 0, 0, Tier, FactorSet7)
				Group = 0
				If Tier > 0 Then
					_chartParams.KeepRowsCalcOneVar = FactorSet7(1).Var.VarNo
					_chartParams.KeepRowsCalcOneVarFormat = FactorSet7(1).Var.Format
					_chartParams.KeepRowsCalcOneVarDataType = FactorSet7(1).Var.DataType
					Group = CellWriter.CountObservations(_chartParams.KeepRowsCalcOneVar, Counter)
				End If
				_chartParams.KeepRowsCalcOneVal = CStr(ColumnSpecs(218).Values(0))
			End If
			If _chartParams.CalcRows.Method = 5 Then
				_chartParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, ColumnSpecs(219).Values(0))

				ReDim FactorSet8(1)
				Call CellWriter.ReadVariables(ColumnSpecs(219).Values(0), 0, 0, Grade, FactorSet8)
				Batch = 0
				If Grade > 0 Then
					_chartParams.RemoveRowsCalcOneVar = FactorSet8(1).Var.VarNo
					_chartParams.RemoveRowsCalcOneVarFormat = FactorSet8(1).Var.Format
					_chartParams.RemoveRowsCalcOneVarDataType = FactorSet8(1).Var.DataType
					Batch = CellWriter.CountObservations(_chartParams.RemoveRowsCalcOneVar, Counter)
				End If
				_chartParams.RemoveRowsCalcOneVal = CStr(ColumnSpecs(220).Values(0))
			End If
			' Label is built from string-table pieces plus the raw spec values. With multi-column
			' input (InputType 1), methods 0 to 3 leave Label empty.
			If _chartParams.InputType = 1 Then
				Select Case _chartParams.CalcRows.Method
					Case 0, 1, 2, 3
					Case 4
						Label = StringTable.GetString(920577) & ColumnSpecs(217).Values(0) & StringTable.GetString(920592) & ColumnSpecs(218).Values(0)
					Case 5
						Label = StringTable.GetString(920577) & ColumnSpecs(219).Values(0) & StringTable.GetString(920609) & ColumnSpecs(220).Values(0)
				End Select
			Else
				Select Case _chartParams.CalcRows.Method
					Case 0
						Label = StringTable.GetString(920644) & Footer
					Case 1
						Label = StringTable.GetString(920663) & Footer & StringTable.GetString(920674) & ColumnSpecs(5).Values(0) & StringTable.GetString(920361) & ColumnSpecs(6).Values(0)
					Case 2
						Label = StringTable.GetString(920663) & Footer & StringTable.GetString(920697) & ColumnSpecs(163).Values(0) & StringTable.GetString(920730)
					Case 3
						Label = StringTable.GetString(920663) & Footer & StringTable.GetString(920743) & ColumnSpecs(163).Values(0) & StringTable.GetString(920730)
					Case 4
						Label = StringTable.GetString(920577) & ColumnSpecs(217).Values(0) & StringTable.GetString(920592) & ColumnSpecs(218).Values(0)
					Case 5
						Label = StringTable.GetString(920577) & ColumnSpecs(219).Values(0) & StringTable.GetString(920609) & ColumnSpecs(220).Values(0)
				End Select
			End If
		End If

		'(2) What statistic for R/sigma ?
		_chartParams.RSpecType = CInt(ColumnSpecs(233).Values(0))
		_chartParams.RValues = CStr(ColumnSpecs(234).Values(0))

		'(3) Read in the options
		_chartParams.PrimaryMult = MathHelper.ReadDouble(ColumnSpecs(12).Values(0))
		_chartParams.SecondaryMult = MathHelper.ReadDouble(ColumnSpecs(13).Values(0))
		_chartParams.PrimaryFlag = 1
		_chartParams.SecondaryFlag = 1
		' A multiplier of 0 clears its flag, so that limit line is switched off instead of being
		' drawn at zero width.
		If _chartParams.PrimaryMult = 0 Then _chartParams.PrimaryFlag = 0
		If _chartParams.SecondaryMult = 0 Then _chartParams.SecondaryFlag = 0

		'(4) Read in the chart specifications
		Residual = MathHelper.ReadDouble(ColumnSpecs(32).Values(0))
		Axial = MathHelper.ReadDouble(ColumnSpecs(19).Values(0))

		' ParseSampleText sets a presence flag and a numeric value for each of the lower spec,
		' upper spec and target.
		ControlChartRules.ParseSampleText(ColumnSpecs(33).Values(0), _chartParams.LowerSpecFlag, _chartParams.LowerSpec)
		ControlChartRules.ParseSampleText(ColumnSpecs(34).Values(0), _chartParams.UpperSpecFlag, _chartParams.UpperSpec)
		ControlChartRules.ParseSampleText(ColumnSpecs(35).Values(0), _chartParams.TargetFlag, _chartParams.Target)

		Bins = CInt(ColumnSpecs(15).Values(0))

		'(5) Read in the output options
		If _chartParams.StageType = 0 Then
			' ReadFixedMean and ReadFixedSigma fill FixedMeanInt and StepCount. The second chart
			' pass later overwrites both with 1.
			ChartCalculator.ReadFixedMean(36, 37, 38, _chartParams.FixedMeanInt, _chartParams.fixedxbar, ColumnSpecs)
			ChartCalculator.ReadFixedSigma(Bins, 40, 41, StepCount, _chartParams.FixedSigma, ColumnSpecs)
		Else
			ChartCalculator.ReadFixedValues(1, 36, 37, 38, _chartParams.FixedMeanInt, Samples, Counter, MinCount, ColumnSpecs)
			ChartCalculator.ReadFixedValues(2, Bins, 40, 41, StepCount, Weights, Counter, MaxCount, ColumnSpecs)
		End If
		StartRow = _chartParams.FixedMeanInt
		EndRow = Bins

		ColumnNumber = CInt(MathHelper.ReadDouble(ColumnSpecs(66).Values(0)))
		If ColumnNumber > 0 Then
			' Nine '#' digits, then a string-table piece, then ColumnNumber zeros. For example, a
			' ColumnNumber of 2 appends "00", which fixes the number of decimal places shown for
			' labels.
			_chartParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, ColumnNumber)
		Else
			_chartParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(5586)
		End If

		Misses = CInt(MathHelper.ReadDouble(ColumnSpecs(31).Values(0)))
		' Dof is 1 whenever the setting at index 31 is non-zero, and 0 otherwise.
		If Misses = 0 Then
			Dof = 0
		Else
			Dof = 1
		End If
		_chartParams.ShowMean = 1
		_chartParams.showtrend = 1
		_chartParams.showIndData = 1
		_chartParams.showspecs = 1
		_chartParams.showzones = 1
		_chartParams.UseRuns = 1
		_chartParams.Showruns = 1

		_chartParams.ShowEwmaXbar = CInt(ColumnSpecs(51).Values(0))
		_chartParams.ShowMA = CInt(ColumnSpecs(53).Values(0))
		_chartParams.MaWidth = CInt(MathHelper.ReadDouble(ColumnSpecs(18).Values(0)))
		_chartParams.ShowEwmaR = CInt(ColumnSpecs(52).Values(0))
		_chartParams.Ewma = MathHelper.ReadDouble(ColumnSpecs(17).Values(0))
		ProgressReporter.DoEvents()
		' EwmaFactor is lambda/(2-lambda), used in EWMA limits. For example, Ewma 0.2 gives
		' 0.2/1.8 ≈ 0.1111. It is only computed when at least one EWMA plot is requested.
		If _chartParams.ShowEwmaXbar <> 0 Or _chartParams.ShowEwmaR <> 0 Then _chartParams.EwmaFactor = _chartParams.Ewma / (2 - _chartParams.Ewma)

		_chartParams.showCap = CInt(ColumnSpecs(47).Values(0))
		Retries = CInt(ColumnSpecs(253).Values(0))
		Stage = CInt(ColumnSpecs(46).Values(0))
		_chartParams.ShowXBARplot = CInt(ColumnSpecs(49).Values(0))
		_chartParams.ShowHistogram = CInt(ColumnSpecs(55).Values(0))
		_chartParams.ShowRplot = CInt(ColumnSpecs(50).Values(0))
		_chartParams.rowvarskip = CInt(MathHelper.ReadDouble(ColumnSpecs(16).Values(0)))

		_chartParams.showOOClabels = 1

		ColumnNumber = 0
		' The counter steps by 1. With a Double counter this fills Nodes(1) to Nodes(8) with -3.5,
		' -2.5, …, 3.5.
		For Threshold = -3.5 To 3.5
			ColumnNumber = ColumnNumber + 1
			Nodes(ColumnNumber) = Threshold
		Next
		' Forces(2..25) is read from Headers(51..74) and Coordinates(2..25) from Headers(76..99).
		' Index 1 of each array is left untouched here.
		For ColumnNumber = 2 To 25
			Forces(ColumnNumber) = MathHelper.ReadConstant(Headers(ColumnNumber + 49))
		Next
		For ColumnNumber = 2 To 25
			Coordinates(ColumnNumber) = MathHelper.ReadConstant(Headers(ColumnNumber + 74))
		Next

		'2 * pi
		Beta = 6.28318530717958

		Rounds = CInt(ColumnSpecs(44).Values(0))
		Counter = CellWriter.GetCount()

		' The label variable resolves like the other variables. Code starts from its observation
		' count and is later raised to the largest count among the analysis columns.
		_chartParams.LabelVar = SpecParser.ReadFirstValue(0, ColumnSpecs(2).Values(0))
		ReDim PrimaryFactors(1)
		Call CellWriter.ReadVariables(ColumnSpecs(2).Values(0), 0, 0, Retry, PrimaryFactors)
		Code = 0
		If Retry > 0 Then
			_chartParams.LabelVar = PrimaryFactors(1).Var.VarNo
			_chartParams.LabelVarFormat = PrimaryFactors(1).Var.Format
			_chartParams.LabelVarDataType = PrimaryFactors(1).Var.DataType
			Code = CellWriter.CountObservations(_chartParams.LabelVar, Counter)
		End If

		_chartParams.PointLabelVar = SpecParser.ReadFirstValue(0, ColumnSpecs(228).Values(0))
		ReDim FactorSet4(1)
		Call CellWriter.ReadVariables(ColumnSpecs(228).Values(0), 0, 0, Zone, FactorSet4)
		Mode = 0
		If Zone > 0 Then
			_chartParams.PointLabelVar = FactorSet4(1).Var.VarNo
			_chartParams.PointLabelVarFormat = FactorSet4(1).Var.Format
			_chartParams.PointLabelVarDataType = FactorSet4(1).Var.DataType
			Mode = CellWriter.CountObservations(_chartParams.PointLabelVar, Counter)
		End If

		' Multi-column input needs at least one analysis variable. Without one, the message in
		' Headers(37) goes into FileName and the ShowError path displays it.
		If _chartParams.InputType = 1 Then
			Call CellWriter.ReadVariables(ColumnSpecs(1).Values(0), 0, 0, _chartParams.NumVars, FactorSet15)
			If _chartParams.NumVars < 1 Then
				FileName = Headers(37)
				GoTo ShowError
			End If
		End If

		'number of hierarchical levels: subgroups and samples
		Repeat = 2
		ReDim Lengths(Repeat)
		ReDim CellGrid(Repeat, 1)
		' Two hierarchy levels, subgroups and samples, are parsed into Lengths and CellGrid. Level
		' 1 comes from index 56 and level 2 from index 57.
		Call CellWriter.ParseColumnList(1, ColumnSpecs(56).Values(0), Lengths, CellGrid)
		Call CellWriter.ParseColumnList(2, ColumnSpecs(57).Values(0), Lengths, CellGrid)
		ProgressReporter.DoEvents()

		Batches = SpecParser.ReadFirstValue(0, ColumnSpecs(56).Values(0))
		Precision = SpecParser.ReadFirstValue(0, ColumnSpecs(57).Values(0))

		Quota = 0
		' Quota becomes 1 as soon as any level holds a positive column entry. The inner Exit For
		' plus the outer check leave both loops at the first hit.
		For RowNumber = 1 To Repeat
			For TableRows = 1 To Lengths(RowNumber)
				If CellGrid(RowNumber, TableRows) > 0 Then
					Quota = 1
					Exit For
				End If
			Next
			If Quota = 1 Then Exit For
		Next

		Breaks(1) = 0
		Breaks(2) = 0

		' Extra text columns are appended after the NumVars analysis columns. The label variable
		' goes to slot NumVars+1. The point label variable always goes to slot NumVars+2, whether
		' or not slot NumVars+1 was filled.
		If _chartParams.LabelVar > 0 Then
			Call CellWriter.GetVarInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.LabelVar, Variable)
			Passes = _chartParams.NumVars + 1
			ReDim Preserve FactorSet15(Passes)
			FactorSet15(Passes) = PrimaryFactors(1)
		Else
			Passes = _chartParams.NumVars
		End If

		If _chartParams.PointLabelVar > 0 Then
			Call CellWriter.GetVarInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.PointLabelVar, Variable)
			Passes = _chartParams.NumVars + 2
			ReDim Preserve FactorSet15(Passes)
			FactorSet15(Passes) = FactorSet4(1)
		End If

		ReDim Remarks(Passes)
		ReDim Aliases(Passes)

		Remarks(0) = Headers(3)
		Aliases(0) = ""
		ReDim Values(Passes)
		Total = 0
		RowIndex = 0
		' For each column, this loop stores the formatted header and variable definition, tracks
		' the largest VarNo in Total, and raises Code to the largest observation count. RowIndex
		' becomes 1 when two neighbouring analysis variables are not adjacent. For example, VarNos
		' 3, 4, 7 set it, while 3, 4, 5 do not.
		For ColumnNumber = 1 To Passes
			Remarks(ColumnNumber) = ColumnWriter.FormatFactor(FactorSet15(ColumnNumber), Rounds, 0)
			Values(ColumnNumber) = FactorSet15(ColumnNumber).Var
			If Total < FactorSet15(ColumnNumber).Var.VarNo Then
				Total = FactorSet15(ColumnNumber).Var.VarNo
			End If
			If ColumnNumber <= _chartParams.NumVars And ColumnNumber > 1 Then
				If Abs(FactorSet15(ColumnNumber).Var.VarNo - FactorSet15(ColumnNumber - 1).Var.VarNo) > 1 Then
					RowIndex = 1
				End If
			End If
			Flag = CellWriter.CountObservations(FactorSet15(ColumnNumber).Var.VarNo, Counter)
			If Flag > Code Then
				Code = Flag
			End If
			ProgressReporter.DoEvents()
		Next

		' Single-response input overrides the column maximum. The row count comes from the
		' subgroup variable when SubgroupType is 0, and from the response variable otherwise.
		If _chartParams.InputType = 0 Then
			If _chartParams.SubgroupType = 0 Then
				Code = CellWriter.CountObservations(_chartParams.SubgroupVar, Counter)
			Else
				Code = CellWriter.CountObservations(_chartParams.RespVar, Counter)
			End If
		End If
		Counter = Code
		If _chartParams.NumVars = 1 Then RowIndex = 1

		' Non-adjacent or single variables are listed by name with a separator between them. An
		' adjacent run is shown as first name, separator, last name.
		If _chartParams.InputType = 1 Then
			If RowIndex = 1 Then
				For ColumnNumber = 1 To _chartParams.NumVars
					Summary &= FactorSet15(ColumnNumber).VarName
					If ColumnNumber < _chartParams.NumVars Then
						Summary &= StringTable.GetString(37148)
					End If
				Next
			Else
				Summary = FactorSet15(1).VarName & StringTable.GetString(1743) & FactorSet15(_chartParams.NumVars).VarName
			End If
		End If

		' The last column is marked as text. It takes the format from the most recent GetVarInfo
		' call, which is the point label variable if one is set and otherwise the label variable.
		If _chartParams.LabelVar > 0 Or _chartParams.PointLabelVar > 0 Then
			Values(Passes).InternalType = FENBEFEN.Enums._InternalType.Text
			If Len(Variable.Format) > 0 Then
				Values(Passes).Format = Variable.Format
				Values(Passes).formatflag = 1
			End If
		End If
		_chartParams.NumRows = Counter
		_chartParams.RowStart = 1
		_chartParams.RowStop = _chartParams.NumRows
		PointCount = CInt(ColumnSpecs(45).Values(0))
		' A setting of 1 becomes 0, and every other value becomes 2.
		If PointCount = 1 Then
			PointCount = 0
		Else
			PointCount = 2
		End If

		'setup and analysis module
		Call ReportPrinter.ResetDocument(HeightKind)
		SetReportRulers()
		Call SetReportTitles()
		ItemCount = 1
		Call BuildXbarChart()
		If Len(FileName) > 0 Then
			GoTo ShowError
		End If
		Call BuildChartNotes()
		' Label is rebuilt for the second pass. It matches the first build except that method 0
		' with single-response input appends one more string piece.
		Label = ""
		If _chartParams.StageType = 0 Then
			If _chartParams.CalcRows.Method = 4 Then
				_chartParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, ColumnSpecs(217).Values(0))

				ReDim FactorSet7(1)
				Call CellWriter.ReadVariables(ColumnSpecs(217).Values(0), 0, 0, Tier, FactorSet7)
				Group = 0
				If Tier > 0 Then
					_chartParams.KeepRowsCalcOneVar = FactorSet7(1).Var.VarNo
					_chartParams.KeepRowsCalcOneVarFormat = FactorSet7(1).Var.Format
					_chartParams.KeepRowsCalcOneVarDataType = FactorSet7(1).Var.DataType
					Group = CellWriter.CountObservations(_chartParams.KeepRowsCalcOneVar, Counter)
				End If
				_chartParams.KeepRowsCalcOneVal = CStr(ColumnSpecs(218).Values(0))
			End If
			If _chartParams.CalcRows.Method = 5 Then
				_chartParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, ColumnSpecs(219).Values(0))

				ReDim FactorSet8(1)
				Call CellWriter.ReadVariables(ColumnSpecs(219).Values(0), 0, 0, Grade, FactorSet8)
				Batch = 0
				If Grade > 0 Then
					_chartParams.RemoveRowsCalcOneVar = FactorSet8(1).Var.VarNo
					_chartParams.RemoveRowsCalcOneVarFormat = FactorSet8(1).Var.Format
					_chartParams.RemoveRowsCalcOneVarDataType = FactorSet8(1).Var.DataType
					Batch = CellWriter.CountObservations(_chartParams.RemoveRowsCalcOneVar, Counter)
				End If
				_chartParams.RemoveRowsCalcOneVal = CStr(ColumnSpecs(220).Values(0))
			End If
			If _chartParams.InputType = 1 Then
				Select Case _chartParams.CalcRows.Method
					Case 0, 1, 2, 3
					Case 4
						Label = StringTable.GetString(920577) & ColumnSpecs(217).Values(0) & StringTable.GetString(920592) & ColumnSpecs(218).Values(0)
					Case 5
						Label = StringTable.GetString(920577) & ColumnSpecs(219).Values(0) & StringTable.GetString(920609) & ColumnSpecs(220).Values(0)
				End Select
			Else
				Select Case _chartParams.CalcRows.Method
					Case 0
						Label = StringTable.GetString(920644) & Footer & StringTable.GetString(50054)
					Case 1
						Label = StringTable.GetString(920663) & Footer & StringTable.GetString(920674) & ColumnSpecs(5).Values(0) & StringTable.GetString(920361) & ColumnSpecs(6).Values(0)
					Case 2
						Label = StringTable.GetString(920663) & Footer & StringTable.GetString(920697) & ColumnSpecs(163).Values(0) & StringTable.GetString(920730)
					Case 3
						Label = StringTable.GetString(920663) & Footer & StringTable.GetString(920743) & ColumnSpecs(163).Values(0) & StringTable.GetString(920730)
					Case 4
						Label = StringTable.GetString(920577) & ColumnSpecs(217).Values(0) & StringTable.GetString(920592) & ColumnSpecs(218).Values(0)
					Case 5
						Label = StringTable.GetString(920577) & ColumnSpecs(219).Values(0) & StringTable.GetString(920609) & ColumnSpecs(220).Values(0)
				End Select
			End If
		End If

		' The second pass (ItemCount 2) runs with FixedMeanInt and StepCount at 1 and Bins at 3.
		' These override the values read from the spec, so it does not depend on the first pass's
		' fixed-value settings.
		_chartParams.FixedMeanInt = 1
		StepCount = 1
		Bins = 3
		ItemCount = 2
		Call BuildXbarChart()
		If Len(FileName) > 0 Then GoTo ShowError
		'compute statistics and store values
		Call ComputeXbarValues()
		Call BuildChartNotes()
		Call _panel.WriteProcSettingsReport(1, HeightKind)
' Both the normal end and the error path reach Finished. There the page display is refreshed and
' the cursor restored before exiting.
Finished:
		ReportPrinter.RefreshPageDisplay(True)
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		Exit Sub
CalcError:
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		StringSplitter.ShowFatalError()
		Resume Finished
' ShowError restores the cursor and shows FileName, then reaches End Sub without passing through
' Finished, so RefreshPageDisplay does not run on this path.
ShowError:
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		MsgBox(FileName)
	End Sub

End Class
End Namespace
