' Fills the report header from the model results, then writes the report's sections in a fixed
' order, each gated by the first paragraph value of a numbered annotation item. A few sections
' also depend on model state such as SSType, NoInt, the bootstrap setting or the robust setting.
' Shared fields _reportMode and _rulerCount are set just before the writers that read them.
' ParseLayoutCodes turns a string of four-character codes into a signed list of item indexes,
' where each sign records whether that item is switched on.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder24
	
	
	
	Private Sub FillReport()
		
		' Computed once from the model's terms before any section is written.
		ColumnOffset = RegressionSolver.GetDimension(_modelResults.NAX, _modelResults.Mdl.NoInt, _modelResults.i, _modelResults.Mdl.XLab, _modelResults.SkipChars)
		
		_header.Ptt.Title = StringTable.GetString(1310351)
		_header.Ptt.Line1a = StringTable.GetString(812119)
		_header.Ptt.Line1b = _modelResults.Mdl.VLab(_modelResults.YPos)
		' The frequency line is filled only when a frequency column exists; otherwise both halves
		' are set to empty so they carry no earlier text.
		If _modelResults.FreqColumn > 0 Then
			_header.Ptt.Line2a = StringTable.GetString(809229)
			_header.Ptt.Line2b = _modelResults.Mdl.VLab(_modelResults.FreqPos)
		Else
			_header.Ptt.Line2a = ""
			_header.Ptt.Line2b = ""
		End If
		_header.Ptt.Line3a = ""
		_header.Ptt.Line3b = ""
		If _modelResults.ZWarn Then _header.Ptt.Line3a = ReportPrinter.BuildPageLabel()
		' Line4a shows the warning, and is cleared when there is none.
		If Len(_modelResults.Warning) > 0 Then _header.Ptt.Line4a = _modelResults.Warning Else _header.Ptt.Line4a = ""
		
		'Initialize variables
		ReportSettings.PageLayout.PageBreakFlag = 0
		
		
		' A nonzero flag turns a section on, and the order of these calls fixes the order of
		' sections in the output.
		If _annotationItems(257).ParagraphValues(0) <> 0 Then BuildPageReport()
		If _annotationItems(212).ParagraphValues(0) <> 0 Then BuildPageRows()
		If _annotationItems(213).ParagraphValues(0) <> 0 Then BuildCorrelationPage()
		
		' These two need the flag to be exactly 1, not just nonzero, and also need a nonzero
		' SSType.
		If _annotationItems(198).ParagraphValues(0) = 1 And _modelResults.SSType <> 0 Then WriteSumOfSquaresSection()
		If _annotationItems(199).ParagraphValues(0) = 1 And _modelResults.SSType <> 0 Then WriteDetailSection()
		If _annotationItems(214).ParagraphValues(0) <> 0 Then BuildReport()
		If _annotationItems(215).ParagraphValues(0) <> 0 Then WriteFirstReportSection()
		If _annotationItems(242).ParagraphValues(0) <> 0 Then WriteNotes()

        Call WriteVariables()

        ' N is copied into the bootstrap settings before the bootstrap runs, and its results
        ' report follows straight after.
        If _modelResults.BT.Active Then
            _modelResults.BT.N = _modelResults.N
            Call RowPredictor.RunBootstrap(_modelResults, _panelForm)
            Call BuildResultsReport()
        End If

        If _annotationItems(216).ParagraphValues(0) <> 0 Then FillFirstPage()
		If _annotationItems(288).ParagraphValues(0) <> 0 Then BuildRegressionReport()
		If _annotationItems(258).ParagraphValues(0) <> 0 Then FillSecondPage()
		If _annotationItems(255).ParagraphValues(0) <> 0 Then BuildNormalityReport()
		If _annotationItems(256).ParagraphValues(0) <> 0 Then WriteSerialCorrelation()
		If _annotationItems(217).ParagraphValues(0) <> 0 Then BuildSecondSection()
		If _annotationItems(218).ParagraphValues(0) <> 0 And _modelResults.Mdl.NoInt = 0 Then WriteSecondReportSection()
		If _annotationItems(219).ParagraphValues(0) <> 0 Then WriteVariableCorrelations()
		If _annotationItems(220).ParagraphValues(0) <> 0 Then BuildFirstSection()
		If _annotationItems(225).ParagraphValues(0) <> 0 Then BuildSections()
		' The eigen results are computed once if any of items 226 to 229 is set, before the four
		' writers below that follow them.
		If _annotationItems(226).ParagraphValues(0) <> 0 Or _annotationItems(227).ParagraphValues(0) <> 0 Or _annotationItems(228).ParagraphValues(0) <> 0 Or _annotationItems(229).ParagraphValues(0) <> 0 Then RegressionSolver.ComputeCollinearityEigen(_modelResults)
		
		' Items 226 and 227 run their writer with mode 1, and items 228 and 229 run the same
		' writers with mode 2, so both passes run when both flags are set.
		If _annotationItems(226).ParagraphValues(0) <> 0 Then _reportMode = 1 : FillMatrixPage()
		If _annotationItems(227).ParagraphValues(0) <> 0 Then _reportMode = 1 : WriteEigenvalueTable()
		If _annotationItems(228).ParagraphValues(0) <> 0 Then _reportMode = 2 : FillMatrixPage()
		If _annotationItems(229).ParagraphValues(0) <> 0 Then _reportMode = 2 : WriteEigenvalueTable()
		
		' Value 5 is used only when the robust setting is active and item 113 is set; items 221 to
		' 224 pass values 1 to 4.
		If _modelResults.Rob.Active Then
			If _annotationItems(113).ParagraphValues(0) <> 0 Then _rulerCount = 5 : WriteReport()
		End If
		If _annotationItems(221).ParagraphValues(0) <> 0 Then _rulerCount = 1 : WriteReport()
		If _annotationItems(222).ParagraphValues(0) <> 0 Then _rulerCount = 2 : WriteReport()
		If _annotationItems(223).ParagraphValues(0) <> 0 Then _rulerCount = 3 : WriteReport()
		If _annotationItems(224).ParagraphValues(0) <> 0 Then _rulerCount = 4 : WriteReport()
		If _annotationItems(230).ParagraphValues(0) <> 0 Then BuildObservationPage()
		' The picture section is written only when _marginRight is positive, with
		' FirstSectionTitle set to 1 first.
		If _marginRight > 0 Then
			_header.FirstSectionTitle = 1
			Call ReportPrinter.WritePictureSection(_marginRight, StringTable.GetString(796367), 138, 139, 3, _inputNames, _sectionIndex, _labelTexts, _rulers, _sectionLists, _header)
		End If
		
	End Sub
	
	Private Sub ParseLayoutCodes(ByRef DS As BootSettings.MRType, ByRef Com() As ReportTypes.CellRecord)
		DS.AllRows = CInt(Com(106).ParagraphValues(0))
		
		' The joined text is read as four-character fields, so a length of 12 gives three codes.
		Dim Str_Renamed As String = StringTable.GetString(1163005) & StringTable.GetString(1163110) & StringTable.GetString(1163207)
		DS.NOh = CInt(Len(Str_Renamed) / 4)
		' Slot 0 is left unused because the loop fills indexes 1 to NOh.
		ReDim DS.Oh(DS.NOh)
		Dim k As Integer
		For i As Integer = 1 To DS.NOh
			' Field i starts at character (i-1)*4+1, so i=2 reads characters 5 to 8, and Val turns
			' that field into the item index k.
			k = CInt(Val(Mid(Str_Renamed, (i - 1) * 4 + 1, 4)))
			' A stored value of -k means the item is off, and k means it is on.
			If Com(k).ParagraphValues(0) = 0 Then
				DS.Oh(i) = -k
			Else
				DS.Oh(i) = k
			End If
		Next 
		' Item 288 also gates BuildRegressionReport in FillReport.
		DS.ShowAOVD = Com(288).ParagraphValues(0)
	End Sub
End Class
End Namespace
