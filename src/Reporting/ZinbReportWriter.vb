' Reads the analysis options from fixed slots of a cell-record array, builds a two-part (count and
' zero-group) regression setup, fits it and writes the report sections into a panel form.
' GenerateReport first parses and clamps each option into a local summary record and the class
' fields. It then loads both sub-models and checks the group count. After that it fits the models,
' calls each section writer whose flag slot is nonzero, and emits the requested plots. The fields
' carry shared state to the other writer methods, chiefly _termArray, _panelForm, the ruler, label
' and section arrays, NumberFormats and CellSpacing. Runtime errors go to a fatal-error handler,
' while validation problems go to a message box.
Imports FENBEFEN

Namespace Reporting
Partial Friend NotInheritable Class ZinbReportWriter

	Dim _sampleCount As Integer
	Dim _weights() As Double
	Dim CellSpacing As Integer
	Dim NumberFormats() As String 'descriptions of variables
	Dim _minBetaChange As Double
	Dim _panelForm As PanelFrm
	Dim _alphaStart As Double
	Dim _categoryType As CategoryModels.MLCatType
	Dim Report As ReportTypes.HeType 'title variables
	Dim TermCount As Integer
	Dim _rowCount As Integer
	Dim _linesOnPage As Integer
	''' <summary>
	''' Starts at a very large value rather than zero.
	''' </summary>
	Dim ColumnWidth As Double = 1.0E+09
	Dim _groupCount As Integer
	Dim _countModel As ZINBSubModelType
	Dim _inflationModel As ZINBSubModelType
	Dim _iterationLimit As Integer 'counter for # of section names
	Dim _termArray() As ReportTypes.CellRecord 'locations for input data
	Dim _auxiliaryRecords() As RegressionParams
	Dim ResultRows() As RegressionParams
	Dim _rowValues() As Object
	Dim DetailRows() As ZINBSSDetType
	Dim _summaryRows() As ZINBSSSumType
	Dim _labels() As String
	Dim _rulers() As ReportTypes.RulerType
	Dim _sectionCount As Integer
	Dim _sectionLists() As ReportTypes.SectionListType
	Dim _outputRowCount As Integer '1 if near-zero condition
	Dim _reportLineCount As Integer
	Dim _scaleValue As Double
	Dim _headers() As String
	Dim _coefficientsCache() As Double

	''' <summary>
	''' All options come from _termArray by fixed slot index, each read from ParagraphValues(0). The
	''' arguments are taken ByRef, but only the array and form references are kept.
	''' </summary>
	Friend Sub GenerateReport(ByRef arr_max_col As Integer, ByRef text_array() As ReportTypes.CellRecord, ByRef passed_frm As PanelFrm) 'send this routine Max column number, text_array fields and the destination frm
		Dim i As Integer
		Dim ref_model As ZINBSubModelType
		Dim ref_est As ZINBRegSumType
		' Mdl needs two slots: index 0 for the non-zero group model and index 1 for the zero group
		' model.
		ReDim ref_est.Mdl(1)
		_termArray = text_array
		_panelForm = passed_frm
		ReportPrinter.InitializeRuler(Report.TitleRuler)
		' Provides fifteen ruler slots and two section-list slots for the writer methods.
		ReDim _rulers(14)
		ReDim _sectionLists(1)

		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		ReportSettings.RulerCounter = 0

		ReDim _headers(4)

		' From here on, any runtime error jumps to the fatal-error handler, which resumes at the
		' normal exit so the page is still refreshed.
		On Error GoTo ErrorHandler_Renamed
		LoadLabelTexts()
		' The variable i only receives the parser's extra output and is reused by later
		' ParseDouble calls.
		MathHelper.ParseDouble(_termArray(13).ParagraphValues(0), ref_est.SSMaxR2, i)

		ref_est.AlphaDispFlag = _termArray(61).ParagraphValues(0)
		If ref_est.AlphaDispFlag = 1 Then
			MathHelper.ParseDouble(_termArray(62).ParagraphValues(0), ref_est.AlphaDisp, i)
		End If

		' CInt rounds the parsed double to the nearest integer rather than truncating it.
		ref_est.SSMaxVars = CInt(MathHelper.ReadDouble(_termArray(12).ParagraphValues(0)))
		ref_est.SkipChars = CInt(MathHelper.ReadDouble(_termArray(188).ParagraphValues(0)))

		ref_est.ResType = _termArray(16).ParagraphValues(0)
		' The option code sets both the type and the hierarchy flag. For example, 2 gives type 2
		' and hierarchical, 3 gives type 1 and non-hierarchical, and any other value gives 0 and
		' 0.
		Select Case _termArray(11).ParagraphValues(0)
			Case 1
				ref_est.SSType = 1
				ref_est.Hierarchical = 1
			Case 2
				ref_est.SSType = 2
				ref_est.Hierarchical = 1
			Case 3
				ref_est.SSType = 1
				ref_est.Hierarchical = 0
			Case 4
				ref_est.SSType = 2
				ref_est.Hierarchical = 0
			Case Else
				ref_est.SSType = 0
				ref_est.Hierarchical = 0
		End Select
		' A stored value of 1 becomes spacing 0, and any other value becomes spacing 2.
		CellSpacing = _termArray(15).ParagraphValues(0)
		If CellSpacing = 1 Then
			CellSpacing = 0
		Else
			CellSpacing = 2
		End If

		Dim max_name As Integer = 15
		ReDim NumberFormats(max_name)
		Dim i1 As Integer
		For i1 = 1 To max_name
			' Each format reads its option slot number from a three-character slice of one table
			' string. For example, i1 = 2 takes characters 4 to 6, and Val turns them into the
			' slot index.
			Dim var_num As Integer = Val(Mid(StringTable.GetString(1071097), 1 + (i1 - 1) * 3, 3))
			Dim index As Integer = _termArray(var_num).ParagraphValues(0)
			Select Case index
				Case 0
					If CellSpacing = 2 Then
						NumberFormats(i1) = StringTable.GetString(180486)
					Else
						NumberFormats(i1) = StringTable.GetString(949498)
					End If
				' A nonzero option picks decimal format index - 1. Zero falls back to one of two
				' fixed formats chosen by CellSpacing.
				Case Else : NumberFormats(i1) = IndexHelper.GetDecimalFormat(index - 1, 20, True)
			End Select
		Next i1

		' Numbers parsed from slot 18 are kept within 0 to 1.7E+308. At most five are used, and
		' each is truncated, so 2.7 becomes 2.
		ref_est.NumECnts = StringSplitter.SplitNumbers(0, CStr(_termArray(18).ParagraphValues(0)), _
													ref_est.ECnt, 0, 1.7E+308)

		If ref_est.NumECnts > 5 Then ref_est.NumECnts = 5
		Dim i2 As Integer
		For i2 = 1 To ref_est.NumECnts
			ref_est.ECnt(i2) = Int(ref_est.ECnt(i2))
		Next i2

		MathHelper.ParseDouble(_termArray(17).ParagraphValues(0), ref_est.Exposure, i)
		' The sign of the exposure is dropped.
		ref_est.Exposure = Math.Abs(ref_est.Exposure)

		MathHelper.ParseDouble(_termArray(5).ParagraphValues(0), ref_est.Alpha, i)
		MathHelper.ParseDouble(_termArray(9).ParagraphValues(0), ref_est.MinBetaChange, i)
		ref_est.PhiFlag = _termArray(7).ParagraphValues(0)
		' Gives the two-sided critical value. Alpha 0.05 takes the quantile at 0.025, about -1.96,
		' and Abs makes it 1.96. CcStr then shows 95.
		ref_est.ZAlpha = Math.Abs(NormalDistribution.ComputeNormalQuantile(ref_est.Alpha / 2))
		ref_est.CcStr = ValueFormatter.FormatValue(100 * (1 - ref_est.Alpha), StringTable.GetString(118566))
		ref_est.MaxIterations = _termArray(10).ParagraphValues(0)
		' Clamps the iteration count: values below 1 become 10, and values above 1000 become 1000.
		If ref_est.MaxIterations < 1 Then ref_est.MaxIterations = 10
		If ref_est.MaxIterations > 1000 Then ref_est.MaxIterations = 1000

		Dim m As Integer
		For m = 0 To 1  'First model is for non-zero group, 2nd model for zero group
			' Each sub-model is loaded in turn, and the first form error stops the run before any
			' output is written.
			ModelBuilder.LoadModelFromData(m, ref_est.Mdl(m), _termArray)
			If Len(ref_est.Mdl(m).FormError) > 0 Then
				ref_est.FormError = ref_est.Mdl(m).FormError
				GoTo ShowFormError
			End If
		Next m

		_groupCount = CellWriter.GetCount()
		' At least two groups are required before fitting.
		If _groupCount < 2 Then
			ref_est.FormError = StringTable.GetString(940610)
			GoTo ShowFormError
		End If

		ProgressReporter.DoEvents()

		'*** Output Title information ***
		ReportPrinter.ResetDocument(Report)
		_termArray(197).ParagraphValues(0) = 0
		_termArray(198).ParagraphValues(0) = 0
		If ref_est.SSType = 0 And (_termArray(197).ParagraphValues(0) = 1 Or _termArray(198).ParagraphValues(0) = 1) Then
			_outputRowCount = 1
		Else
			_outputRowCount = 0
		End If
		InitializeRulers()
		ProgressReporter.DoEvents()

		'*** Output Model information ***
		NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(852774))
		' ComputeSummary and FitModel report problems through FormError, so each call is checked
		' before continuing.
		ComputeSummary(ref_est, ref_model)
		If Len(ref_est.FormError) > 0 Then GoTo ShowFormError

		'Model 1
		ModelBuilder.SetupAxisLabels(ref_est.Mdl(0).NoInt, ref_est.Mdl(0).YPos, ref_est.Mdl(0).NumNXVars, ref_est.Mdl(0))
		Dim ix1 As Integer
		For ix1 = 0 To ref_est.Mdl(0).NumXs
			' The model 0 loop starts at index 0, but the model 1 loop below starts at 1, so the
			' model 1 label at index 0 keeps no prefix.
			ref_est.Mdl(0).df(ix1).Label = StringTable.GetString(1340980) & ref_est.Mdl(0).df(ix1).Label
		Next ix1
		'Model 2
		ModelBuilder.SetupAxisLabels(ref_est.Mdl(1).NoInt, ref_est.Mdl(1).YPos, ref_est.Mdl(1).NumNXVars, ref_est.Mdl(1))
		Dim ix2 As Integer
		For ix2 = 1 To ref_est.Mdl(1).NumXs
			ref_est.Mdl(1).df(ix2).Label = StringTable.GetString(1340987) & ref_est.Mdl(1).df(ix2).Label
		Next ix2

		FitModel(ref_est, ref_model)
		If Len(ref_est.FormError) > 0 Then GoTo ShowFormError
		NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(809094))

		'Title Rulers
		Report.Ptt.Title = StringTable.GetString(1340994)
		Report.Ptt.Line1a = StringTable.GetString(812119)
		Report.Ptt.Line1b = ref_est.Mdl(0).YName
		If ref_est.Mdl(0).FVarNo > 0 Then
			Report.Ptt.Line2a = StringTable.GetString(569377)
			Report.Ptt.Line2b = ref_est.Mdl(0).FName
		Else
			Report.Ptt.Line2a = ""
			Report.Ptt.Line2b = ""
		End If
		Report.Ptt.Line3a = ""
		Report.Ptt.Line3b = ""
		ReportSettings.PageLayout.PageBreakFlag = 0

		'*** Output Numerical Data Summaries
		If _termArray(196).ParagraphValues(0) <> 0 Then WriteModelSummary(ref_est, ref_model)
		' Each section is written only when its flag slot is nonzero. The sub-model table and
		' detail report also need a nonzero type, and WriteReport is always written.
		If _termArray(19).ParagraphValues(0) <> 0 Then WriteZinbSummary(ref_est)
		If _termArray(30).ParagraphValues(0) <> 0 And ref_est.SSType <> 0 Then WriteSubModelTable(ref_est, ref_model)
		If _termArray(31).ParagraphValues(0) <> 0 And ref_est.SSType <> 0 Then WriteDetailReport(ref_est)
		If _termArray(23).ParagraphValues(0) <> 0 Then WriteZinbCoefficients(ref_est, ref_model)
		If _termArray(25).ParagraphValues(0) <> 0 Then WriteCoefficientLabels(ref_est, ref_model)
		If _termArray(24).ParagraphValues(0) <> 0 Then WriteSubModel(ref_est, ref_model)
		WriteReport(ref_est, ref_model)
		If _termArray(26).ParagraphValues(0) <> 0 Then WriteObservationRows(ref_est)
		If _termArray(27).ParagraphValues(0) <> 0 Then WriteEstimatesSection(ref_est, ref_model)
		If _termArray(29).ParagraphValues(0) <> 0 Then WriteCountDistributionSection(ref_est, ref_model)

		' Reset before plotting; a positive value after the plots triggers the picture section
		' below.
		_iterationLimit = 0

		If _termArray(37).ParagraphValues(0) <> 0 Then
			Dim i_index As Integer
			For i_index = 1 To ref_est.Mdl(0).NumXs
				NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071424) _
																 & i_index.ToString)
				' When the model has an intercept, index 1 is skipped so no plot is drawn against
				' it. The second argument after the index selects the plot kind, 6 for model 0 and
				' 7 for model 1.
				If Not (ref_est.Mdl(0).Intercept <> 0 And i_index = 1) Then
					ProgressReporter.DoEvents()
					BuildPlot(ref_est, ref_model, i_index, 6, 178, 179, 14)
				End If
			Next i_index
			For i_index = 1 To ref_est.Mdl(1).NumXs
				NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1341093) _
																 & i_index.ToString)
				If Not (ref_est.Mdl(1).Intercept <> 0 And i_index = 1) Then
					ProgressReporter.DoEvents()
					BuildPlot(ref_est, ref_model, i_index, 7, 178, 179, 14)
				End If
			Next i_index
		End If

		If _termArray(33).ParagraphValues(0) <> 0 Then
			NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071471))
			BuildPlot(ref_est, ref_model, 0, 3, 243, 244, 14)
		End If
		If _termArray(32).ParagraphValues(0) <> 0 Then
			NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071518))
			BuildPlot(ref_est, ref_model, 0, 4, 114, 115, 14)
		End If

		If _termArray(35).ParagraphValues(0) <> 0 Then
			NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071571))
			BuildPlot(ref_est, ref_model, 0, 1, 64, 65, 14)
		End If

		If _termArray(34).ParagraphValues(0) <> 0 Then
			Dim i8_index As Integer
			For i8_index = 1 To ref_est.Mdl(0).NumXs
				NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071622) _
																 & i8_index.ToString)

				' This uses the same intercept skip as above, with plot kinds 5 and 8 for the two
				' models.
				If Not (ref_est.Mdl(0).Intercept <> 0 And i8_index = 1) Then
					ProgressReporter.DoEvents()
					BuildPlot(ref_est, ref_model, i8_index, 5, 255, 256, 14)
				End If
			Next i8_index

			Dim i9_index As Integer
			For i9_index = 1 To ref_est.Mdl(1).NumXs
				NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1341140) _
																 & i9_index.ToString)

				If Not (ref_est.Mdl(1).Intercept <> 0 And i9_index = 1) Then
					ProgressReporter.DoEvents()
					BuildPlot(ref_est, ref_model, i9_index, 8, 255, 256, 14)
				End If
			Next i9_index
		End If

		If _iterationLimit > 0 Then
			Report.FirstSectionTitle = 1
			ReportPrinter.WritePictureSection(_iterationLimit, _labels(13), 13, 13, 3, _headers, _sectionCount, _labels, _rulers, _sectionLists, Report)
		End If
		' Runs on every successful path, whether or not any plot was made.
		ReportPrinter.ReserveSectionSlots(0, _sectionCount, _sectionLists, _labels)
		_panelForm.WriteProcSettingsReport(1, Report)

		'***************************************
ExitHandler_Renamed:
		' Shared by normal completion and the fatal-error path.
		ReportPrinter.RefreshPageDisplay(True)

		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

		Exit Sub
ErrorHandler_Renamed:
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		StringSplitter.ShowFatalError()
		Resume ExitHandler_Renamed
' Validation failures restore the cursor and show the message, then leave the sub without
' refreshing the page display.
ShowFormError:
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		MsgBox(ref_est.FormError, MsgBoxStyle.OkOnly)
	End Sub

End Class
End Namespace
