' Turns one procedure's option records into a capability report on the panel. Settings are read
' from fixed slots of the record array into QcParams and class fields, the analysis variables and
' an optional label variable are resolved, and the row range is set. Then the class's own
' statistics routines run, and each enabled chart is drawn. Picture sections and per-segment
' tables are written last. Those later steps read the fields set here, so the order of the steps
' matters. Any runtime error goes to one handler that restores the cursor and still refreshes the
' page.
Imports System.Math

Namespace Reporting
	Partial Friend NotInheritable Class CapabilityCalculator
		''' <summary>
		''' Keeps the records and form in class fields so the other BuildChart helpers can use them.
		''' Each record's ParagraphValues(0) holds one setting, addressed by a fixed index.
		''' </summary>
		Friend Sub BuildChart(ByRef procedureId As Integer, ByRef optionRecords() As ReportTypes.CellRecord, ByRef panelForm As FENBEFEN.PanelFrm)
			ChartSeries = optionRecords
			Panel = panelForm
			FitArrayHelper.Clear(InputKind)
			ReportPrinter.InitializeRuler(Orientation.TitleRuler)
			XbarLimitCalculator.ResetParams(QcParams)
			' Seven slots, indexes 0 through 6.
			Payloads = New Object(6) {}
			Dim specText As String
			Dim allValues() As Double
			Dim allCount As Integer
			Dim segmentValues() As Double
			Dim segmentCount As Integer
			Dim sectionTitles() As String

			Dim x As Integer = 1
			FitArrayHelper.Resize(x, Plots)
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			ReportSettings.RulerCounter = 0
			' Columns and Rows are later passed to WritePictureSection and CreateHistogram as the
			' section title arrays.
			Columns = New String(2) {}
			Rows = New String(1) {}

			'****************************************************************
			On Error GoTo Err_Renamed
			'*****************************************************************

			'************************************************************************************************
			'  INITIALIZE VARIABLES
			'************************************************************************************************
			Batch = 1
			LabelText = ""

			'************************************************************************************************
			'  LOAD INPUT VARIABLES
			'************************************************************************************************
			ValueTools.LoadStrings(procedureId, Tokens)

			' Slots read with plain CInt or CStr hold flags or text. Numeric slots go through
			' MathHelper.ReadDouble first, and CInt rounds the result where an integer is needed.
			QcParams.RangeChart = CInt(ChartSeries(14).ParagraphValues(0))
			QcParams.showCusum = CInt(ChartSeries(54).ParagraphValues(0))
			QcParams.CusumH = MathHelper.ReadDouble(ChartSeries(121).ParagraphValues(0))
			QcParams.CuSumK = MathHelper.ReadDouble(ChartSeries(122).ParagraphValues(0))
			QcParams.CalcRows.rowList = CStr(ChartSeries(166).ParagraphValues(0))
			QcParams.CuSumRestart = CInt(MathHelper.ReadDouble(ChartSeries(123).ParagraphValues(0)))

			QcParams.ShowLowerLimit = CInt(ChartSeries(165).ParagraphValues(0))
			QcParams.shownormal = CInt(ChartSeries(125).ParagraphValues(0))
			QcParams.normalcount = CInt(MathHelper.ReadDouble(ChartSeries(126).ParagraphValues(0)))
			QcParams.showHistoSpecs = CInt(ChartSeries(203).ParagraphValues(0))
			QcParams.CalcRows.Method = CInt((ChartSeries(4).ParagraphValues(0)))
			QcParams.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(ChartSeries(5).ParagraphValues(0)))
			QcParams.CalcRows.LastRow = CInt(MathHelper.ReadDouble(ChartSeries(6).ParagraphValues(0)))
			QcParams.CalcRows.N = CInt(MathHelper.ReadDouble(ChartSeries(163).ParagraphValues(0)))
			QcParams.ChartRows.Method = CInt((ChartSeries(8).ParagraphValues(0)))
			QcParams.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(ChartSeries(9).ParagraphValues(0)))
			QcParams.ChartRows.LastRow = CInt(MathHelper.ReadDouble(ChartSeries(10).ParagraphValues(0)))
			QcParams.ChartRows.N = CInt(MathHelper.ReadDouble(ChartSeries(164).ParagraphValues(0)))

			QcParams.ReportSubTitle = CStr(ChartSeries(42).ParagraphValues(0))
			QcParams.PlotSubtitle = CStr(ChartSeries(43).ParagraphValues(0))
			QcParams.PrimaryMult = MathHelper.ReadDouble(ChartSeries(12).ParagraphValues(0))
			QcParams.SecondaryMult = MathHelper.ReadDouble(ChartSeries(13).ParagraphValues(0))

			' A multiplier of zero turns its flag off, so 3 gives flag 1 and 0 gives flag 0.
			QcParams.PrimaryFlag = 1
			QcParams.SecondaryFlag = 1
			If QcParams.PrimaryMult = 0 Then QcParams.PrimaryFlag = 0
			If QcParams.SecondaryMult = 0 Then QcParams.SecondaryFlag = 0


			Norm = MathHelper.ReadDouble(ChartSeries(32).ParagraphValues(0))
			Top = MathHelper.ReadDouble(ChartSeries(19).ParagraphValues(0))

			' Each call fills a presence flag and a value by reference. The flags later decide
			' which limits appear in the histogram spec text.
			ControlChartRules.ParseSampleText(ChartSeries(33).ParagraphValues(0), QcParams.LowerSpecFlag, QcParams.LowerSpec)

			ControlChartRules.ParseSampleText(ChartSeries(34).ParagraphValues(0), QcParams.UpperSpecFlag, QcParams.UpperSpec)

			ControlChartRules.ParseSampleText(ChartSeries(35).ParagraphValues(0), QcParams.TargetFlag, QcParams.Target)

			' The three numbers are the slot indexes that ReadFixedValue reads from ChartSeries.
			ChartCalculator.ReadFixedValue(36, 37, 38, QcParams.FixedMeanInt, QcParams.fixedxbar, ChartSeries)

			ChartCalculator.ReadFixedValue(39, 40, 41, DecimalPlaces, QcParams.FixedSigma, ChartSeries)

			Level = CInt(MathHelper.ReadDouble(ChartSeries(66).ParagraphValues(0)))
			' The format is nine '#' characters, then table string 248804, then Level zeros. So
			' Level 3 ends in "000".
			If Level > 0 Then
				QcParams.LabelFmt = New String("#"c, 9) + StringTable.GetString(248804) + New String("0"c, Level)
			Else
				QcParams.LabelFmt = New String("#"c, 9) + StringTable.GetString(5586)
			End If
			Phase = CInt(MathHelper.ReadDouble(ChartSeries(31).ParagraphValues(0)))
			' Generation is 0 only when Phase is exactly 0. Any other value, negative ones
			' included, gives 1.
			If Phase = 0 Then
				Generation = 0
			Else
				Generation = 1
			End If

			Retries = CInt(ChartSeries(15).ParagraphValues(0))

			QcParams.ShowMean = 1
			QcParams.showtrend = 1
			QcParams.showIndData = 1
			QcParams.showspecs = 1
			QcParams.showzones = 1

			QcParams.UseRuns = CInt(ChartSeries(28).ParagraphValues(0))
			QcParams.Showruns = 1
			QcParams.ShowEwmaXbar = CInt(ChartSeries(51).ParagraphValues(0))
			QcParams.ShowMA = CInt(ChartSeries(53).ParagraphValues(0))
			QcParams.MaWidth = CInt(MathHelper.ReadDouble(ChartSeries(18).ParagraphValues(0)))
			QcParams.ShowEwmaR = CInt(ChartSeries(52).ParagraphValues(0))
			QcParams.Ewma = MathHelper.ReadDouble(ChartSeries(17).ParagraphValues(0))
			ProgressReporter.DoEvents()
			' EwmaFactor = Ewma / (2 - Ewma), so 0.2 gives 0.2 / 1.8 ≈ 0.111. It is assigned here
			' only when one of the two EWMA charts is on.
			If QcParams.ShowEwmaXbar <> 0 Or QcParams.ShowEwmaR <> 0 Then QcParams.EwmaFactor = QcParams.Ewma / (2.0! - QcParams.Ewma)

			QcParams.showCap = CInt(ChartSeries(47).ParagraphValues(0))
			Frame = CInt(ChartSeries(48).ParagraphValues(0))
			Group = CInt(ChartSeries(46).ParagraphValues(0))
			QcParams.ShowXBARplot = CInt(ChartSeries(49).ParagraphValues(0))
			QcParams.ShowHistogram = CInt(ChartSeries(55).ParagraphValues(0))
			QcParams.ShowRplot = CInt(ChartSeries(50).ParagraphValues(0))
			QcParams.rowvarskip = CInt(MathHelper.ReadDouble(ChartSeries(16).ParagraphValues(0)))
			QcParams.showOOClabels = 1

			'************************************************************************************************
			' Initialize Constants
			'************************************************************************************************


			'X-bar Constants
			Level = 0
			' The loop runs 8 times and stores -3.5, -2.5, … 3.5 into Curvatures(1) through
			' Curvatures(8).
			Shear = -3.5
			While Shear <= 3.5
				Level = Level + 1
				Curvatures(Level) = Shear
				Shear = Shear + 1.0
			End While
			' Residuals(2..25) come from Tokens(51..74).
			For Level = 2 To 25
				Residuals(Level) = MathHelper.ParseDouble(Tokens(Level + 49))
			Next
			' Samples(2..25) come from Tokens(76..99).
			For Level = 2 To 25
				Samples(Level) = MathHelper.ParseDouble(Tokens(Level + 74))
			Next
			' The value of 2π.
			Gap = 6.28318530717958
			Bucket = CInt(ChartSeries(44).ParagraphValues(0))
			' [End] starts as CellWriter's count and is replaced after the variable loop by the
			' largest observation count found.
			[End] = CellWriter.GetCount()
			QcParams.LabelVar = SpecParser.ReadFirstValue(0, ChartSeries(2).ParagraphValues(0))
			Factors = New Factors.FactorType(1) {}
			' Pass receives how many variables slot 2 names. The label variable is taken from
			' Factors(1) only when Pass > 0, and its observation count seeds Cursor.
			CellWriter.ReadVariables(ChartSeries(2).ParagraphValues(0), 0, 0, Pass, Factors)
			Cursor = 0
			If Pass > 0 Then
				QcParams.LabelVar = Factors(1).Var.VarNo
				QcParams.LabelVarFormat = Factors(1).Var.Format
				QcParams.LabelVarDataType = Factors(1).Var.DataType
				Cursor = CellWriter.CountObservations(QcParams.LabelVar, [End])
			End If

			CellWriter.ReadVariables(ChartSeries(1).ParagraphValues(0), 0, 0, QcParams.NumVars, FactorLevels)
			' With no analysis variables there is nothing to chart. The message from Tokens(37) is
			' shown, and the page refresh at Exit_Renamed is skipped.
			If QcParams.NumVars < 1 Then
				Caption = Tokens(37)
				GoTo ShowMessage
			End If

			' There are two column lists: Buckets(n) holds how many entries list n has, and
			' Cells(n, depth) holds the entries.
			Channel = 2
			Buckets = New Integer(Channel) {}
			Cells = New Integer(Channel, 1) {}

			CellWriter.ParseColumnList(1, ChartSeries(56).ParagraphValues(0), Buckets, Cells)

			CellWriter.ParseColumnList(2, ChartSeries(57).ParagraphValues(0), Buckets, Cells)

			ProgressReporter.DoEvents()
			Dimension = SpecParser.ReadFirstValue(0, ChartSeries(56).ParagraphValues(0))
			Version = SpecParser.ReadFirstValue(0, ChartSeries(57).ParagraphValues(0))
			Clusters = 0

			' Clusters becomes 1 as soon as any entry in either list is positive. The second Exit
			' For stops the outer loop too.
			For Mode = 1 To Channel
				For Depth = 1 To Buckets(Mode)
					If Cells(Mode, Depth) > 0 Then
						Clusters = 1
						Exit For
					End If
				Next
				If Clusters = 1 Then Exit For
			Next

			ColumnIndices(1) = 0
			ColumnIndices(2) = 0

			' The label variable is appended after the analysis variables. With NumVars = 3 it
			' sits at index 4, and the arrays below run up to that index.
			If QcParams.LabelVar > 0 Then
				CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, QcParams.LabelVar, VarInfo)
				LabelVarIndex = QcParams.NumVars + 1
				ReDim Preserve FactorLevels(LabelVarIndex)
				FactorLevels(LabelVarIndex) = Factors(1)
			Else
				LabelVarIndex = QcParams.NumVars
			End If

			ReDim Aliases(LabelVarIndex)
			Aliases(0) = Tokens(3)
			ReDim Entries(LabelVarIndex)
			Kind = 0
			RowCount = 0
			' Kind tracks the highest VarNo. RowCount becomes 1 when two neighbouring analysis
			' variables differ in VarNo by more than 1, for example 4 then 7. Cursor tracks the
			' largest observation count.
			For Level = 1 To LabelVarIndex
				Aliases(Level) = ColumnWriter.FormatFactor(FactorLevels(Level), Bucket, 0)
				Entries(Level) = FactorLevels(Level).Var
				If Kind < FactorLevels(Level).Var.VarNo Then Kind = FactorLevels(Level).Var.VarNo
				If Level <= QcParams.NumVars And Level > 1 Then
					If Abs(FactorLevels(Level).Var.VarNo - FactorLevels(Level - 1).Var.VarNo) > 1 Then RowCount = 1
				End If

				Status = CellWriter.CountObservations(FactorLevels(Level).Var.VarNo, [End])
				If Status > Cursor Then Cursor = Status

				ProgressReporter.DoEvents()
			Next

			[End] = Cursor
			Label = ""
			' A single variable is treated like a non-contiguous set, so its name is used alone.
			' Contiguous variables such as 4, 5, 6 are labelled first-separator-last. Otherwise
			' every name is joined.
			If QcParams.NumVars = 1 Then RowCount = 1
			If RowCount = 1 Then
				For Level = 1 To QcParams.NumVars
					Label = Label & FactorLevels(Level).VarName
					If Level < QcParams.NumVars Then Label = Label & StringTable.GetString(37148)
				Next

			Else
				Label = FactorLevels(1).VarName + StringTable.GetString(1743) + FactorLevels(QcParams.NumVars).VarName
			End If

			If QcParams.LabelVar > 0 Then
				' The label entry is always treated as text. The format from VarInfo is copied
				' only when it is non-empty.
				Entries(LabelVarIndex).InternalType = Global.FENBEFEN.Enums._InternalType.Text
				If Len(VarInfo.Format) > 0 Then
					Entries(LabelVarIndex).Format = VarInfo.Format
					Entries(LabelVarIndex).formatflag = 1
				End If
			End If

			' Rows run from 1 to the largest observation count found above.
			QcParams.NumRows = [End]
			QcParams.RowStart = 1
			QcParams.RowStop = QcParams.NumRows

			Index = CInt(ChartSeries(45).ParagraphValues(0))
			' A setting of 1 maps to 0, and any other value maps to 2.
			If Index = 1 Then
				Index = 0
			Else
				Index = 2
			End If

			ReportPrinter.ResetDocument(Orientation)

			InitializeOutput()

			SetTitleBlock()

			BuildChartStatistics()
			' Caption holding text at this point means the statistics step hit a problem. The
			' report stops and shows the message.
			If Len(Caption) > 0 Then GoTo ShowMessage

			FillSubgroupStats()
			ReportSettings.PageLayout.PageBreakFlag = 0
			NoteWriter.AppendText(Panel.RichTextBox_Notes, Tokens(33))
			NoteWriter.AppendText(Panel.RichTextBox_Notes, Tokens(46))
			' Charts are drawn in this fixed order. ColumnIndex 1 marks the time-series charts and
			' 2 marks the histogram.
			If QcParams.ShowXBARplot <> 0 Then
				ColumnIndex = 1
				DrawMeanChart()
			End If
			If QcParams.ShowEwmaXbar <> 0 Then
				ColumnIndex = 1
				DrawEwmaXbarChart()
			End If
			If QcParams.ShowMA <> 0 Then
				ColumnIndex = 1
				DrawXbarChart()
			End If
			If QcParams.showCusum <> 0 Then
				ColumnIndex = 1
				BuildCusumChart()
			End If
			If QcParams.ShowRplot <> 0 Then
				ColumnIndex = 1
				DrawRangeChart()
			End If
			If QcParams.ShowEwmaR <> 0 Then
				ColumnIndex = 1
				DrawEwmaChart()
			End If
			If QcParams.ShowHistogram <> 0 Then
				ColumnIndex = 2
				specText = ""
				' The spec text is built only when slot 203 is non-zero. Each limit that is
				' present adds a table-string prefix plus its value.
				If ChartSeries(203).ParagraphValues(0) <> 0 Then
					If QcParams.LowerSpecFlag <> 0 Then specText = specText + StringTable.GetString(50054) + QcParams.LowerSpec.ToString
					If QcParams.TargetFlag <> 0 Then specText = specText + StringTable.GetString(50054) + QcParams.Target.ToString
					If QcParams.UpperSpecFlag <> 0 Then specText = specText + StringTable.GetString(50054) + QcParams.UpperSpec.ToString
				End If
				' With zero or one segment, one histogram pools every row whose Segment is above
				' 0. With more segments, each segment gets its own histogram with a row-range
				' footer.
				Select Case QcParams.CalcRows.NumSegments
					Case 0, 1
						' The buffer is sized for the worst case, for example 3 variables × 10
						' rows gives slots 0 to 30. It is filled from index 1 and then trimmed to
						' allCount.
						ReDim allValues(QcParams.NumVars * QcParams.obscount)
						allCount = 0
						For CurrentRow = 1 To QcParams.obscount
							If SubgroupRows(CurrentRow).Segment > 0 Then
								For Level = 1 To SubgroupRows(CurrentRow).NumRawData
									allCount = allCount + 1
									allValues(allCount) = SubgroupRows(CurrentRow).RawData(Level)
								Next

							End If

						Next

						ReDim Preserve allValues(allCount)
						PlotRenderer.CreateHistogram(specText, ChartSeries(20).ParagraphValues(0), CInt(ChartSeries(21).ParagraphValues(0)), ChartSeries(20).ListIndex, ColumnIndices(2), Rows, allCount, allValues, StringTable.GetString(39112), StringTable.GetString(199037), Panel)
					Case Else
						For Layer = 1 To QcParams.CalcRows.NumSegments
							ReDim segmentValues(QcParams.NumVars * QcParams.obscount)
							Footer = StringTable.GetString(911410) + CStr(QcParams.CalcRows.rFirst(Layer)) + StringTable.GetString(341362) + CStr(QcParams.CalcRows.RLast(Layer))
							segmentCount = 0
							' Only rows tagged with the current segment number contribute.
							For CurrentRow = 1 To QcParams.obscount
								If SubgroupRows(CurrentRow).Segment = Layer Then
									For Level = 1 To SubgroupRows(CurrentRow).NumRawData
										segmentCount = segmentCount + 1
										segmentValues(segmentCount) = SubgroupRows(CurrentRow).RawData(Level)
									Next
								End If
							Next

							ReDim Preserve segmentValues(segmentCount)
							PlotRenderer.CreateHistogram(specText, ChartSeries(20).ParagraphValues(0), CInt(ChartSeries(21).ParagraphValues(0)), ChartSeries(20).ListIndex, ColumnIndices(2), Rows, segmentCount, segmentValues, StringTable.GetString(39112) + Footer, StringTable.GetString(199037), Panel)
						Next
				End Select
			End If

			ColumnIndex = 1
			' The column-1 picture section is written only when some chart has registered a
			' picture in ColumnIndices(1).
			If ColumnIndices(1) > 0 Then
				NoteWriter.AppendText(Panel.RichTextBox_Notes, Tokens(138))
				Orientation.PictureSizeFlag = 1
				Header = StringTable.GetString(911410) + CStr(QcParams.ChartRows.First) + StringTable.GetString(1743) + CStr(QcParams.ChartRows.Last)
				Orientation.FirstSectionTitle = 1
				ReportPrinter.WritePictureSection(ColumnIndices(1), Tokens(129) + Header, 129, 130, 7, Columns, Section, Tokens, Rulers, Sections, Orientation)
			End If

			' For each layer, the header, summary and capability tables are written according to
			' their flags. The layer's histogram picture follows only when ColumnIndices(2)
			' reaches that layer, and it takes its title from Rows(Layer).
			For Layer = 1 To Attempts
				Footer = StringTable.GetString(911410) + CStr(QcParams.CalcRows.rFirst(Layer)) + StringTable.GetString(341362) + CStr(QcParams.CalcRows.RLast(Layer))
				If Group <> 0 Then WriteReportHeader()
				If Frame <> 0 Then WriteSummarySection()
				If QcParams.showCap <> 0 Then WriteCapabilityTables()
				ColumnIndex = 2
				If ColumnIndices(2) > 0 Then
					NoteWriter.AppendText(Panel.RichTextBox_Notes, Tokens(138))
					Orientation.PictureSizeFlag = 1
					sectionTitles = New String(1) {}
					If ColumnIndices(2) >= Layer Then
						sectionTitles(1) = Rows(Layer)
						Orientation.FirstSectionTitle = 1
						ReportPrinter.WritePictureSection(1, Tokens(131) + Footer, 131, 132, 7, sectionTitles, Section, Tokens, Rulers, Sections, Orientation)
					End If
				End If
			Next

			' Section slots are reserved before the procedure settings are appended.
			ReportPrinter.ReserveSectionSlots(Clusters, Section, Sections, Tokens)
			Panel.WriteProcSettingsReport(1, Orientation)

Exit_Renamed:
			' Both normal completion and the error handler's Resume arrive here, so the page is
			' refreshed and the cursor reset either way.
			ReportPrinter.RefreshPageDisplay(True)
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Sub


' Any runtime error after On Error lands here. The cursor is restored before the error message so
' the dialog does not show a wait cursor.
Err_Renamed:
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			StringSplitter.ShowFatalError()
			Resume Exit_Renamed

' The early-exit path only restores the cursor and shows Caption, with no page refresh.
ShowMessage:
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			MsgBox(Caption)
		End Sub

	End Class
End Namespace
