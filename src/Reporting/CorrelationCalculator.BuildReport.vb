' Reads the options of a correlation report from fixed positions in the section records and checks
' them. It builds the combined list of group, variable, partial and frequency factors, runs the
' correlation computation, and then writes each report section whose flag is set. All settings go
' into shared class members, mainly DefaultPointStyle, which the later writers read, so every read
' and check must finish before ComputeCorrelations and the WriteReport calls. A failed check jumps
' to ShowMessage with its text in AxisLabel. A runtime error goes to ErrorHandler instead.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
	Partial Friend NotInheritable Class CorrelationCalculator

		''' <summary>
		''' Keeps controlData and pnlFrm in class members for the rest of the run and passes
		''' itemCount to LoadLabels. Each option is read from Values(0) of a record at a fixed index
		''' in controlData.
		''' </summary>
		Friend Sub BuildReport(ByRef itemCount As Integer, ByRef controlData As ReportTypes.CellRecord(), ByRef pnlFrm As FENBEFEN.PanelFrm)
			Dim lateArgs As Object()
			Dim copyBack As Boolean()
			Dim lateResult As Object

			' Set the global pointers
			Sections = controlData
			OwnerPanel = pnlFrm
			ReportPrinter.InitializeRuler(HeaderStyle.TitleRuler)
			FitArrayHelper.Initialize(ScatterInput)
			PlotCanvas.InitializeParms(LinePlotParms)
			Dim i As Integer = 1
			FitArrayHelper.Allocate(i, ScatterPlots)
			' The wait cursor is set back to the default on each exit path: DoneLabel,
			' ErrorHandler and ShowMessage.
			Cursor.Current = Cursors.WaitCursor
			ReportSettings.RulerCounter = 0
			' Gives ColumnNames indices 0 to 2 before the picture section at the end passes it on.
			ReDim ColumnNames(2)
			' From here on, an unhandled runtime error goes to ErrorHandler, which shows a fatal
			' error and resumes at DoneLabel.
			On Error GoTo ErrorHandler
			' Read the parameters
			ValueTools.LoadLabels(itemCount, SeriesNames)
			' A stored value of 1 selects precision mode 0, and any other value selects 2. The
			' mode must be set before the FormatOption calls below, because each of them receives
			' it.
			DefaultPointStyle.PrecisionMode = CInt(Sections(15).Values(0))
			If DefaultPointStyle.PrecisionMode = 1 Then
				DefaultPointStyle.PrecisionMode = 0
			Else
				DefaultPointStyle.PrecisionMode = 2
			End If
			' The parsed count and values go into SpecCount and SpecValues, each limited to plus
			' or minus 1E+100. Any error text comes back in AxisLabel, so an empty AxisLabel means
			' the parse succeeded.
			SpecParser.ParseDistributionSpec(CStr(Sections(77).Values(0)), StringTable.GetString(199037), -1.0E+100, 1.0E+100, DefaultPointStyle.SpecCount, DefaultPointStyle.SpecValues, AxisLabel)
			If Len(AxisLabel) > 0 Then
				AxisLabel = StringTable.GetString(1249035) & AxisLabel
				GoTo ShowMessage
			End If
			' Each report format is built from its own section and the shared precision mode.
			' StatFormat and AltStatFormat both come from section 13, so they always match.
			DefaultPointStyle.ValueFormat = ValueFormatter.FormatOption(Sections(133).Values(0), DefaultPointStyle.PrecisionMode)
			DefaultPointStyle.PercentFormat = ValueFormatter.FormatOption(Sections(134).Values(0), DefaultPointStyle.PrecisionMode)
			DefaultPointStyle.ProbFormat = ValueFormatter.FormatOption(Sections(137).Values(0), DefaultPointStyle.PrecisionMode)
			DefaultPointStyle.StatFormat = ValueFormatter.FormatOption(Sections(13).Values(0), DefaultPointStyle.PrecisionMode)
			DefaultPointStyle.CorrFormat = ValueFormatter.FormatOption(Sections(69).Values(0), DefaultPointStyle.PrecisionMode)
			DefaultPointStyle.TestFormat = ValueFormatter.FormatOption(Sections(75).Values(0), DefaultPointStyle.PrecisionMode)
			DefaultPointStyle.AltStatFormat = ValueFormatter.FormatOption(Sections(13).Values(0), DefaultPointStyle.PrecisionMode)
			DefaultPointStyle.ZFormat = ValueFormatter.FormatOption(Sections(70).Values(0), DefaultPointStyle.PrecisionMode)
			DefaultPointStyle.IterationLimit = CInt(MathHelper.ReadDouble(Sections(73).Values(0)))
			' Calls, through late binding, a member of Math whose name comes from the string
			' table, with the section 74 value as its argument. A copy-back flag of True lets the
			' binder return a changed ByRef argument, and the next line stores it back in the
			' section.
			lateArgs = New Object() {Sections(74).Values(0)}
			copyBack = New Boolean() {True}
			lateResult = NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), lateArgs, Nothing, Nothing, copyBack)
			If copyBack(0) Then Sections(74).Values(0) = lateArgs(0)
			' The late-bound result becomes the ShowNotes flag. This flag later decides whether
			' the two note lines follow the picture section.
			DefaultPointStyle.ShowNotes = CInt(lateResult)
			' Each ShowSection flag is tested later and, if it is nonzero, its matching report is
			' written, but only when more than one observation was counted.
			DefaultPointStyle.ShowSection3 = CInt(Sections(149).Values(0))
			DefaultPointStyle.ShowSection5 = CInt(Sections(163).Values(0))
			DefaultPointStyle.ShowSection4 = CInt(Sections(150).Values(0))
			DefaultPointStyle.ShowSection6 = CInt(Sections(151).Values(0))
			DefaultPointStyle.ShowSection7 = CInt(Sections(152).Values(0))
			DefaultPointStyle.ShowSection17 = CInt(Sections(154).Values(0))
			DefaultPointStyle.ShowSection19 = CInt(Sections(164).Values(0))
			DefaultPointStyle.ShowSection18 = CInt(Sections(155).Values(0))
			DefaultPointStyle.ShowSection20 = CInt(Sections(156).Values(0))
			DefaultPointStyle.ShowSection21 = CInt(Sections(157).Values(0))
			' Reads a percentage between 0 and 100 and turns it into an alpha level. For example,
			' 95 becomes (100 - 95) / 100 = 0.05.
			ReadBoundedValue(Sections(71).Values(0), 0, 1, 0, 100, DefaultPointStyle.Alpha, FooterHeight)
			DefaultPointStyle.Alpha = (100 - DefaultPointStyle.Alpha) / 100
			' The test alpha is limited to 0 to 0.5, so the two-sided percentage 100 * (1 - 2 *
			' TestAlpha) built below stays between 0 and 100.
			ReadBoundedValue(Sections(72).Values(0), 0, 1, 0, 0.5, DefaultPointStyle.TestAlpha, HeaderHeight)
			' ReadBoundedValue returns a status in its last argument, and any positive value rejects
			' the option. Both checks run before either is tested, so one message covers both
			' fields.
			If FooterHeight + HeaderHeight > 0 Then
				AxisLabel = StringTable.GetString(1247886)
				GoTo ShowMessage
			End If
			' Bounds1 keeps only its upper bound from input, limited to 0 to 1. Its lower bound is
			' set later to the negative of this value.
			ReadBoundedValue(Sections(76).Values(0), 0, 1, 0, 1, DefaultPointStyle.Bounds1.UpBound, HeaderHeight)
			If HeaderHeight > 0 Then
				AxisLabel = StringTable.GetString(1009452)
				GoTo ShowMessage
			End If
			' The Bounds2 limits are read and checked only when section 6 is on. The lower bound
			' must lie in -1 to 0 and the upper bound in 0 to 1.
			If DefaultPointStyle.ShowSection6 <> 0 Then
				ReadBoundedValue(Sections(76).Values(0), 0, 0, -1, 0, DefaultPointStyle.Bounds2.LowBound, HeaderHeight)
				If HeaderHeight > 0 Then
					AxisLabel = StringTable.GetString(1278714)
					GoTo ShowMessage
				End If
				ReadBoundedValue(Sections(161).Values(0), 0, 0, 0, 1, DefaultPointStyle.Bounds2.UpBound, HeaderHeight)
				If HeaderHeight > 0 Then
					AxisLabel = StringTable.GetString(1278813)
					GoTo ShowMessage
				End If
			End If
			' Bounds3 takes one value in -1 to 1 and mirrors it, so an input of 0.3 gives limits
			' of -0.3 and 0.3.
			If DefaultPointStyle.ShowSection7 <> 0 Then
				ReadBoundedValue(Sections(158).Values(0), 0, 0, -1, 1, DefaultPointStyle.Bounds3.UpBound, HeaderHeight)
				If HeaderHeight > 0 Then
					AxisLabel = StringTable.GetString(1278910)
					GoTo ShowMessage
				End If
				DefaultPointStyle.Bounds3.LowBound = -DefaultPointStyle.Bounds3.UpBound
			End If
			' Bounds4 follows the same rules as Bounds2, with its own sections, and on failure
			' shows the same two messages.
			If DefaultPointStyle.ShowSection20 <> 0 Then
				ReadBoundedValue(Sections(159).Values(0), 0, 0, -1, 0, DefaultPointStyle.Bounds4.LowBound, HeaderHeight)
				If HeaderHeight > 0 Then
					AxisLabel = StringTable.GetString(1278714)
					GoTo ShowMessage
				End If
				ReadBoundedValue(Sections(162).Values(0), 0, 0, 0, 1, DefaultPointStyle.Bounds4.UpBound, HeaderHeight)
				If HeaderHeight > 0 Then
					AxisLabel = StringTable.GetString(1278813)
					GoTo ShowMessage
				End If
			End If
			' Bounds5 is mirrored in the same way as Bounds3 and shares its error message.
			If DefaultPointStyle.ShowSection21 <> 0 Then
				ReadBoundedValue(Sections(160).Values(0), 0, 0, -1, 1, DefaultPointStyle.Bounds5.UpBound, HeaderHeight)
				If HeaderHeight > 0 Then
					AxisLabel = StringTable.GetString(1278910)
					GoTo ShowMessage
				End If
				DefaultPointStyle.Bounds5.LowBound = -DefaultPointStyle.Bounds5.UpBound
			End If

			' The confidence z-value uses Alpha / 2, which makes it two-tailed. If
			' ComputeNormalQuantile returns the standard normal quantile, then Alpha 0.05 gives
			' the quantile of 0.025, about -1.96, and Math.Abs turns it into 1.96.
			DefaultPointStyle.ZValue = Math.Abs(NormalDistribution.ComputeNormalQuantile(DefaultPointStyle.Alpha / 2))
			' Builds the confidence text from the percentage plus a string-table suffix. Alpha
			' 0.05 gives 95 before the suffix. ConfLevelText2 is built by the same expression.
			DefaultPointStyle.ConfLevelText = ValueFormatter.FormatValue(100 * (1 - DefaultPointStyle.Alpha), DefaultPointStyle.PercentFormat) & StringTable.GetString(29085)
			DefaultPointStyle.ConfLevelText2 = ValueFormatter.FormatValue(100 * (1 - DefaultPointStyle.Alpha), DefaultPointStyle.PercentFormat) & StringTable.GetString(29085)
			DefaultPointStyle.TestAlphaText = CStr(DefaultPointStyle.TestAlpha)
			' With TestAlpha 0.05, the two-sided text is based on 90 and the one-sided text on 95.
			DefaultPointStyle.TwoSidedText = ValueFormatter.FormatValue(100 * (1 - 2 * DefaultPointStyle.TestAlpha), DefaultPointStyle.PercentFormat) & StringTable.GetString(29085)
			DefaultPointStyle.OneSidedText = ValueFormatter.FormatValue(100 * (1 - DefaultPointStyle.TestAlpha), DefaultPointStyle.PercentFormat) & StringTable.GetString(29085)
			DefaultPointStyle.Bounds1.LowBound = -DefaultPointStyle.Bounds1.UpBound
			DefaultPointStyle.Bounds1.Alpha = DefaultPointStyle.TestAlpha
			' Unlike ZValue, each bounds set uses the one-tailed quantile of TestAlpha itself. All
			' five sets get the same Alpha and Z.
			DefaultPointStyle.Bounds1.Z = Math.Abs(NormalDistribution.ComputeNormalQuantile(DefaultPointStyle.TestAlpha))
			DefaultPointStyle.Bounds2.Alpha = DefaultPointStyle.TestAlpha
			DefaultPointStyle.Bounds2.Z = Math.Abs(NormalDistribution.ComputeNormalQuantile(DefaultPointStyle.TestAlpha))
			DefaultPointStyle.Bounds4.Alpha = DefaultPointStyle.TestAlpha
			DefaultPointStyle.Bounds4.Z = Math.Abs(NormalDistribution.ComputeNormalQuantile(DefaultPointStyle.TestAlpha))
			DefaultPointStyle.Bounds3.Alpha = DefaultPointStyle.TestAlpha
			DefaultPointStyle.Bounds3.Z = Math.Abs(NormalDistribution.ComputeNormalQuantile(DefaultPointStyle.TestAlpha))
			DefaultPointStyle.Bounds5.Alpha = DefaultPointStyle.TestAlpha
			DefaultPointStyle.Bounds5.Z = Math.Abs(NormalDistribution.ComputeNormalQuantile(DefaultPointStyle.TestAlpha))

			' The lower and upper limits are each held to 0 to 1, and both statuses are added
			' before either is tested, so one message covers them both.
			ReadBoundedValue(Sections(84).Values(0), 1, 1, 0, 1, DefaultPointStyle.LowerLimit, FooterHeight)
			ReadBoundedValue(Sections(85).Values(0), 1, 1, 0, 1, DefaultPointStyle.UpperLimit, HeaderHeight)
			If FooterHeight + HeaderHeight > 0 Then
				AxisLabel = StringTable.GetString(1248011)
				GoTo ShowMessage
			End If
			' Check for good input
			If DefaultPointStyle.LowerLimit >= DefaultPointStyle.UpperLimit Then
				AxisLabel = StringTable.GetString(1248090)
				GoTo ShowMessage
			End If

			' A limit of exactly 0 or 1 would need the quantile at an end of the probability
			' scale. The code uses fixed values of -7 and 7 there instead of calling
			' ComputeNormalQuantile.
			If DefaultPointStyle.LowerLimit <= 0 Then
				DefaultPointStyle.LowerZ = -7
			Else
				DefaultPointStyle.LowerZ = NormalDistribution.ComputeNormalQuantile(DefaultPointStyle.LowerLimit)
			End If
			If DefaultPointStyle.UpperLimit >= 1 Then
				DefaultPointStyle.UpperZ = 7
			Else
				DefaultPointStyle.UpperZ = NormalDistribution.ComputeNormalQuantile(DefaultPointStyle.UpperLimit)
			End If

			DefaultPointStyle.LimitRange = DefaultPointStyle.UpperLimit - DefaultPointStyle.LowerLimit
			' This test always passes, because of the strict check above. The first assignment
			' stores the range times the midpoint, and the second replaces it with the log of
			' (range + that) / (range - that). For limits 0.2 and 0.8, the range is 0.6 and the
			' product is 0.3, giving Log(0.9 / 0.3) = Log 3. The denominator stays positive
			' because the upper limit is at most 1 and the lower limit is below it.
			If DefaultPointStyle.LimitRange > 0 Then
				DefaultPointStyle.LogRange = DefaultPointStyle.LimitRange * (DefaultPointStyle.UpperLimit + DefaultPointStyle.LowerLimit) / 2
				DefaultPointStyle.LogRange = Math.Log((DefaultPointStyle.LimitRange + DefaultPointStyle.LogRange) / (DefaultPointStyle.LimitRange - DefaultPointStyle.LogRange))
			End If

			DefaultPointStyle.MissingOption = CInt(Sections(4).Values(0))
			DefaultPointStyle.MatrixOption = CInt(Sections(138).Values(0))

			' Makes a second late-bound call, this time to a Strings member named from the string
			' table, on the section 2 value. Any changed argument is copied back, and the result
			' becomes FooterText for every WriteReport call.
			lateArgs = New Object() {Sections(2).Values(0)}
			copyBack = New Boolean() {True}
			lateResult = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), lateArgs, Nothing, Nothing, copyBack)
			If copyBack(0) Then Sections(2).Values(0) = lateArgs(0)
			FooterText = CStr(lateResult)

			' NumSurvivors stores the entered count minus one, and PointCount adds the one back.
			' An entry of 10 gives NumSurvivors 9 and PointCount 10.
			LinePlotParms.NumSurvivors = CInt(MathHelper.ReadDouble(Sections(8).Values(0)) - 1)
			LinePlotParms.ReportSubTitle = CStr(Sections(20).Values(0))
			DefaultPointStyle.SubTitle = LinePlotParms.ReportSubTitle
			LinePlotParms.PlotSubtitle = ""
			DefaultPointStyle.PointCount = LinePlotParms.NumSurvivors + 1
			ReadBoundedValue(Sections(9).Values(0), 0, 1, 0, 1, DefaultPointStyle.TestOptions.Tolerance, HeaderHeight)
			If HeaderHeight > 0 Then
				AxisLabel = StringTable.GetString(1248207)
				GoTo ShowMessage
			End If

			' Each of these sixteen members holds the first value read from its section. Their sum
			' below decides whether the plot specification is parsed.
			ColorIndex = SpecParser.ReadFirstValue(0, Sections(67).Values(0))
			FontSize = SpecParser.ReadFirstValue(0, Sections(68).Values(0))
			LineWidth = SpecParser.ReadFirstValue(0, Sections(41).Values(0))
			LabelPrecision = SpecParser.ReadFirstValue(0, Sections(59).Values(0))
			MajorTickCount = SpecParser.ReadFirstValue(0, Sections(60).Values(0))
			PatternIndex = SpecParser.ReadFirstValue(0, Sections(61).Values(0))
			StyleIndex = SpecParser.ReadFirstValue(0, Sections(62).Values(0))
			DecimalPlaces = SpecParser.ReadFirstValue(0, Sections(63).Values(0))
			ZoomLevel = SpecParser.ReadFirstValue(0, Sections(64).Values(0))
			RotationAngle = SpecParser.ReadFirstValue(0, Sections(65).Values(0))
			StartOffset = SpecParser.ReadFirstValue(0, Sections(66).Values(0))
			EndOffset = SpecParser.ReadFirstValue(0, Sections(141).Values(0))
			BarGap = SpecParser.ReadFirstValue(0, Sections(142).Values(0))
			BarWidth = SpecParser.ReadFirstValue(0, Sections(143).Values(0))
			ExportDpi = SpecParser.ReadFirstValue(0, Sections(144).Values(0))
			PageNumber = SpecParser.ReadFirstValue(0, Sections(145).Values(0))

			GridRows = FontSize + LineWidth + LabelPrecision + MajorTickCount + PatternIndex + ColorIndex + DecimalPlaces + ZoomLevel _
				+ StyleIndex + RotationAngle + StartOffset + EndOffset + BarGap + BarWidth + ExportDpi + PageNumber

			' The plot specification in section 78 is parsed and checked only when the sum of
			' those sixteen values is positive. Otherwise PlotSpecCount and PlotSpecValues are
			' left as they were.
			If GridRows > 0 Then
				SpecParser.ParseDistributionSpec(CStr(Sections(78).Values(0)), StringTable.GetString(199037), -1.0E+100, 1.0E+100, DefaultPointStyle.PlotSpecCount, DefaultPointStyle.PlotSpecValues, AxisLabel)
				If Len(AxisLabel) > 0 Then
					AxisLabel = StringTable.GetString(1248298) & AxisLabel
					GoTo ShowMessage
				End If
			End If

			' Reads the integer report options. Each ShowReport flag enables one numbered
			' WriteReport call further down. Section 118 is read separately as RangeMode, which is
			' why the list skips from 117 to 119.
			DefaultPointStyle.SortOption = CInt(Sections(17).Values(0))
			DefaultPointStyle.ConstantOption = CInt(Sections(10).Values(0))
			DefaultPointStyle.CovarianceOption = CInt(Sections(18).Values(0))
			DefaultPointStyle.DigitsOption = CInt(Sections(12).Values(0))
			DefaultPointStyle.LabelOption = CInt(Sections(80).Values(0))
			DefaultPointStyle.TransformOption = CInt(Sections(81).Values(0))
			DefaultPointStyle.ListData = CInt(Sections(16).Values(0))
			DefaultPointStyle.RowOption = CInt(Sections(19).Values(0))
			DefaultPointStyle.PlotOption = CInt(Sections(82).Values(0))
			DefaultPointStyle.ScaleOption = CInt(Sections(83).Values(0))
			DefaultPointStyle.NameFormat = CInt(Sections(14).Values(0))
			DefaultPointStyle.ShowReport100 = CInt(Sections(110).Values(0))
			DefaultPointStyle.ShowReport101 = CInt(Sections(111).Values(0))
			DefaultPointStyle.ShowReport102 = CInt(Sections(112).Values(0))
			DefaultPointStyle.ShowReport103 = CInt(Sections(113).Values(0))
			DefaultPointStyle.ShowReport104 = CInt(Sections(114).Values(0))
			DefaultPointStyle.ShowReport105 = CInt(Sections(115).Values(0))
			DefaultPointStyle.ShowReport106 = CInt(Sections(116).Values(0))
			DefaultPointStyle.ShowReport107 = CInt(Sections(117).Values(0))
			DefaultPointStyle.ShowReport108 = CInt(Sections(119).Values(0))
			DefaultPointStyle.ShowReport109 = CInt(Sections(120).Values(0))
			DefaultPointStyle.ShowReport110 = CInt(Sections(121).Values(0))
			DefaultPointStyle.ShowReport111 = CInt(Sections(122).Values(0))
			DefaultPointStyle.ShowReport112 = CInt(Sections(123).Values(0))
			DefaultPointStyle.ShowReport114 = CInt(Sections(19).Values(0))
			DefaultPointStyle.ShowReport115 = CInt(Sections(131).Values(0))

			' Each test turns its On flag to 1 and reads its value only when its report flag is
			' set. Otherwise the flag is cleared to 0.
			If DefaultPointStyle.ShowReport107 <> 0 Then
				DefaultPointStyle.TestOptions.Test1On = 1
				ReadBoundedValue(Sections(9).Values(0), 0, 1, 0, 1, DefaultPointStyle.TestOptions.Test1Value, HeaderHeight)
			Else
				DefaultPointStyle.TestOptions.Test1On = 0
			End If
			If DefaultPointStyle.ShowReport111 <> 0 Then
				DefaultPointStyle.TestOptions.Test2On = 1
				ReadBoundedValue(Sections(135).Values(0), 0, 1, 0, 1, DefaultPointStyle.TestOptions.Test2Value, HeaderHeight)
			Else
				DefaultPointStyle.TestOptions.Test2On = 0
			End If
			If DefaultPointStyle.ShowReport112 <> 0 Then
				DefaultPointStyle.TestOptions.Test3On = 1
				ReadBoundedValue(Sections(125).Values(0), 0, 1, 0, 1, DefaultPointStyle.TestOptions.Test3Value, HeaderHeight)
				DefaultPointStyle.RangeMode = CInt(Sections(118).Values(0))
				' When RangeMode is 0, four explicit range values are read. The high and low ends
				' must differ by at least 1E-8, and a valid range jumps past the list parse in
				' section 11. Any other mode parses that list into RangeCount and RangeValues.
				If DefaultPointStyle.RangeMode = 0 Then
					ReadBoundedValue(Sections(126).Values(0), 0, 1, 0, 1.0E+100, DefaultPointStyle.RangeLow, HeaderHeight)
					ReadBoundedValue(Sections(127).Values(0), 0, 1, 0, 1.0E+100, DefaultPointStyle.RangeValue2, HeaderHeight)
					ReadBoundedValue(Sections(128).Values(0), 0, 1, 0, 1.0E+100, DefaultPointStyle.RangeValue3, HeaderHeight)
					ReadBoundedValue(Sections(129).Values(0), 0, 1, 0, 1.0E+100, DefaultPointStyle.RangeHigh, HeaderHeight)
					If Math.Abs(DefaultPointStyle.RangeHigh - DefaultPointStyle.RangeLow) < 0.00000001 Then
						AxisLabel = StringTable.GetString(1249096)
						GoTo ShowMessage
					Else
						GoTo ReadCurveOption
					End If
				End If
				SpecParser.ParseDistributionSpec(CStr(Sections(11).Values(0)), StringTable.GetString(425072), -1.0E+100, 1.0E+100, DefaultPointStyle.RangeCount, DefaultPointStyle.RangeValues, AxisLabel)
				If Len(AxisLabel) > 0 Then
					AxisLabel = StringTable.GetString(1247837) & AxisLabel
					GoTo ShowMessage
				End If
ReadCurveOption:
				' This option is read only inside the report 112 branch. Report 113 is also
				' written only inside that report's branch.
				DefaultPointStyle.ShowReport113 = CInt(Sections(136).Values(0))
			Else
				DefaultPointStyle.TestOptions.Test3On = 0
			End If
			' The smoothing value is read when either of the two report flags is set.
			If DefaultPointStyle.ShowReport114 Or DefaultPointStyle.ShowReport115 Then
				ReadBoundedValue(Sections(139).Values(0), 0, 1, 0, 1, DefaultPointStyle.SmoothingValue, HeaderHeight)
			End If

			' The factor arrays are used from index 1, so this allocation gives index 1 for the
			' single group factor. Exactly one group variable is accepted, and its type is then
			' forced to TextOrNumeric.
			DefaultPointStyle.GroupFactors = New Factors.FactorType(1) {}
			CellWriter.ReadVariables(Sections(1).Values(0), 0, 0, DefaultPointStyle.GroupCount, DefaultPointStyle.GroupFactors)
			If DefaultPointStyle.GroupCount <> 1 Then
				AxisLabel = StringTable.GetString(1249155)
				GoTo ShowMessage
			End If
			DefaultPointStyle.GroupFactors(1).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric

			' At least two analysis variables are needed. Fewer than two stops the run with a
			' message.
			CellWriter.ReadVariables(Sections(3).Values(0), 0, 0, DefaultPointStyle.VariableCount, DefaultPointStyle.VariableFactors)
			If DefaultPointStyle.VariableCount < 2 Then
				AxisLabel = StringTable.GetString(1279106)
				GoTo ShowMessage
			End If
			If DefaultPointStyle.VariableCount >= 2 Then
				DefaultPointStyle.PartialFactors = New Factors.FactorType(1) {}
				' Extra partial variables are dropped by capping the count at 1, so only
				' PartialFactors(1) is copied later.
				CellWriter.ReadVariables(Sections(5).Values(0), 0, 0, DefaultPointStyle.PartialCount, DefaultPointStyle.PartialFactors)
				If DefaultPointStyle.PartialCount >= 1 Then
					DefaultPointStyle.PartialCount = 1
					DefaultPointStyle.PartialFactors(1).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
				End If
			Else
				DefaultPointStyle.PartialCount = 0
			End If
			CellWriter.ReadVariables(Sections(6).Values(0), 0, 0, DefaultPointStyle.FrequencyCount, DefaultPointStyle.FrequencyFactors)
			' No more than one frequency variable is allowed. Zero is accepted, and then no
			' frequency slot is added.
			If DefaultPointStyle.FrequencyCount > 1 Then
				AxisLabel = StringTable.GetString(1249347)
				GoTo ShowMessage
			End If

			' The array is sized from the total count, and then FactorCount is reused as a running
			' fill index that starts at 1. When filling ends, it holds the count again.
			DefaultPointStyle.FactorCount = DefaultPointStyle.FrequencyCount + DefaultPointStyle.GroupCount + DefaultPointStyle.VariableCount + DefaultPointStyle.PartialCount
			DefaultPointStyle.AllFactors = New Factors.FactorType(DefaultPointStyle.FactorCount) {}

			DefaultPointStyle.FactorCount = 1
			DefaultPointStyle.FirstVariableIndex = 1
			DefaultPointStyle.SecondVariableIndex = 2
			DefaultPointStyle.PartialIndex = 0
			DefaultPointStyle.FrequencyIndex = 0

			' The combined list holds clones. Slot 1 is the group, slots 2 to V + 1 are the V
			' variables, and then the partial and frequency factors follow if present. With 3
			' variables, a partial and a frequency factor, the slots are group 1, variables 2 to
			' 4, partial 5 and frequency 6, with PartialIndex 5 and FrequencyIndex 6.
			DefaultPointStyle.AllFactors(DefaultPointStyle.FactorCount) = CType(DefaultPointStyle.GroupFactors(1).Clone(), Factors.FactorType)
			DefaultPointStyle.GroupName = DefaultPointStyle.GroupFactors(1).VarName

			' The class member SymbolSize serves as the loop counter here and in the naming loop
			' below.
			For SymbolSize = 1 To DefaultPointStyle.VariableCount
				DefaultPointStyle.FactorCount = DefaultPointStyle.FactorCount + 1
				DefaultPointStyle.AllFactors(DefaultPointStyle.FactorCount) = CType(DefaultPointStyle.VariableFactors(SymbolSize).Clone(), Factors.FactorType)
			Next

			If DefaultPointStyle.PartialCount > 0 Then
				DefaultPointStyle.FactorCount = DefaultPointStyle.FactorCount + 1
				DefaultPointStyle.PartialIndex = DefaultPointStyle.FactorCount
				DefaultPointStyle.AllFactors(DefaultPointStyle.FactorCount) = CType(DefaultPointStyle.PartialFactors(1).Clone(), Factors.FactorType)
			End If
			If DefaultPointStyle.FrequencyCount > 0 Then
				DefaultPointStyle.FactorCount = DefaultPointStyle.FactorCount + 1
				DefaultPointStyle.FrequencyIndex = DefaultPointStyle.FactorCount
				DefaultPointStyle.AllFactors(DefaultPointStyle.FactorCount) = CType(DefaultPointStyle.FrequencyFactors(1).Clone(), Factors.FactorType)
			End If

			' Each factor gets a formatted row name and a cloned value descriptor at its slot.
			' HighlightIndex ends up as the largest VarNo among all factors.
			RowNames = New String(DefaultPointStyle.FactorCount) {}
			Values = New DataTypes.ValueType(DefaultPointStyle.FactorCount) {}
			HighlightIndex = 0
			For SymbolSize = 1 To DefaultPointStyle.FactorCount
				RowNames(SymbolSize) = ColumnWriter.FormatFactor(DefaultPointStyle.AllFactors(SymbolSize), DefaultPointStyle.NameFormat, 0)
				Values(SymbolSize) = CType(DefaultPointStyle.AllFactors(SymbolSize).Var.Clone(), DataTypes.ValueType)
				If HighlightIndex < DefaultPointStyle.AllFactors(SymbolSize).Var.VarNo Then
					HighlightIndex = DefaultPointStyle.AllFactors(SymbolSize).Var.VarNo
				End If
			Next

			' SelectedIndex starts at 0 here, so the picture section at the end is written only if
			' something called in between raises it.
			SelectedIndex = 0
			ReportPrinter.ResetDocument(HeaderStyle)
			SetupVariables()
			' Alpha is copied into the test options, and the row count is read, before the
			' computation that follows uses them.
			DefaultPointStyle.TestOptions.Alpha = DefaultPointStyle.Alpha
			DefaultPointStyle.RowCount = CellWriter.GetCount()
			' Sizing RawValues from 0 to the largest VarNo lets any factor's VarNo index it
			' directly.
			RawValues = New Object(HighlightIndex) {}

			ComputeCorrelations()

			' Every path that reaches this line has left AxisLabel empty. Any text here therefore
			' came from ComputeCorrelations, and it stops the run before anything is written.
			If Len(AxisLabel) > 0 Then GoTo ShowMessage

			' Report 11 is written on every successful run. The optional reports follow in the
			' order of the calls below.
			CrossProducts.WriteReport(11, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			ProgressReporter.DoEvents()
			NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, StringTable.GetString(1248552))

			If DefaultPointStyle.ShowReport100 > 0 Then
				CrossProducts.WriteReport(100, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport101 > 0 Then
				CrossProducts.WriteReport(101, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport102 > 0 Then
				CrossProducts.WriteReport(102, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport103 > 0 Then
				CrossProducts.WriteReport(103, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport104 > 0 Then
				CrossProducts.WriteReport(104, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport105 > 0 Then
				CrossProducts.WriteReport(105, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport106 > 0 Then
				CrossProducts.WriteReport(106, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport107 > 0 Then
				CrossProducts.WriteReport(107, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport108 > 0 Then
				CrossProducts.WriteReport(108, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport109 > 0 Then
				CrossProducts.WriteReport(109, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport110 > 0 Then
				CrossProducts.WriteReport(110, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport111 > 0 Then
				CrossProducts.WriteReport(111, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport112 > 0 Then
				CrossProducts.WriteReport(112, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
				If DefaultPointStyle.ShowReport113 <> 0 Then
					CrossProducts.WriteReport(113, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
				End If
			End If
			If DefaultPointStyle.ShowReport114 > 0 Then
				CrossProducts.WriteReport(114, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			If DefaultPointStyle.ShowReport115 > 0 Then
				CrossProducts.WriteReport(115, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
			End If
			' Sections 3 to 21 are written only when more than one observation was counted. They
			' run in the order listed, not in numeric order.
			If DefaultPointStyle.ObservationCount > 1 Then
				If DefaultPointStyle.ShowSection3 <> 0 Then
					CrossProducts.WriteReport(3, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
				End If
				If DefaultPointStyle.ShowSection5 <> 0 Then
					CrossProducts.WriteReport(5, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
				End If
				If DefaultPointStyle.ShowSection4 <> 0 Then
					CrossProducts.WriteReport(4, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
				End If
				If DefaultPointStyle.ShowSection6 <> 0 Then
					CrossProducts.WriteReport(6, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
				End If
				If DefaultPointStyle.ShowSection7 <> 0 Then
					CrossProducts.WriteReport(7, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
				End If
				If DefaultPointStyle.ShowSection17 <> 0 Then
					CrossProducts.WriteReport(17, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
				End If
				If DefaultPointStyle.ShowSection19 <> 0 Then
					CrossProducts.WriteReport(19, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
				End If
				If DefaultPointStyle.ShowSection18 <> 0 Then
					CrossProducts.WriteReport(18, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
				End If
				If DefaultPointStyle.ShowSection20 <> 0 Then
					CrossProducts.WriteReport(20, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
				End If
				If DefaultPointStyle.ShowSection21 <> 0 Then
					CrossProducts.WriteReport(21, DefaultPointStyle, Axes, GridCells, FooterText, HeaderStyle, Rulers)
				End If
			End If
			NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, StringTable.GetString(809633))

			If DefaultPointStyle.ListData <> 0 Then
				WriteCurvePlot()
			End If

			' The picture section uses the first section title and the picture-size flag. Its two
			' note lines are added only when ShowNotes is nonzero.
			If SelectedIndex > 0 Then
				HeaderStyle.PictureSizeFlag = 1
				HeaderStyle.FirstSectionTitle = 1
				ReportPrinter.WritePictureSection(SelectedIndex, StringTable.GetString(842708), 11, 11, 3, ColumnNames, LastColumn, SeriesNames, Rulers, SectionLists, HeaderStyle)
				If DefaultPointStyle.ShowNotes <> 0 Then
					ReportPrinter.WriteCells(StringTable.GetString(1249446), 0, HeaderStyle)
					ReportPrinter.WriteCells(StringTable.GetString(1249668), 0, HeaderStyle)
				End If
			End If
			' Reserving slots, writing the settings report and closing the sections finish the
			' document on the success path, before the shared refresh at DoneLabel.
			ReportPrinter.ReserveSectionSlots(0, LastColumn, SectionLists, SeriesNames)
			OwnerPanel.WriteProcSettingsReport(1, HeaderStyle)
			CloseSections()

' The success path and the error path both end here, to refresh the page display and restore the
' default cursor.
DoneLabel:
			ReportPrinter.RefreshPageDisplay(True)
			Cursor.Current = Cursors.Default
			Exit Sub

ErrorHandler:
			Cursor.Current = Cursors.Default
			StringSplitter.ShowFatalError()
			' Resume clears the error state and continues at DoneLabel, so the refresh still runs
			' after a fatal error.
			Resume DoneLabel

' Each validation failure arrives here with its text in AxisLabel. After the message box the
' method ends, without the page refresh at DoneLabel.
ShowMessage:
			Cursor.Current = Cursors.Default
			MsgBox(AxisLabel, MsgBoxStyle.OkOnly)
		End Sub

	End Class
End Namespace
