' Fills the page header's title and caption lines from the regression model, then writes the
' report's sections in a fixed order. Each section is gated on the first value of a numbered entry
' in _dataBlocks, sometimes combined with a model flag. Some calls depend on shared fields set
' just before them: _analysisMode for BuildMatrixSection and BuildSummaryPage, _reportVariant for
' GenerateReport, and BT.N for the bootstrap run.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder6
#Region "Dimensions"
#End Region

#Region "Private Sub BuildTitle"
	Private Sub BuildTitle()

		_header.Ptt.Title = _labels2(1)
		' With robust fitting off the title is one fixed string. Otherwise it is a base string, a
		' piece chosen by RType, C as text and a closing string; an RType outside 0 to 2 adds no
		' piece. With RType 2 and C 3 the title is base, piece for 2, "3", closing.
		If _regressionModel.Rob.Active = 0 Then
			_header.Ptt.Title = StringTable.GetString(862299)
		Else
			_header.Ptt.Title = StringTable.GetString(1162827)
			Select Case _regressionModel.Rob.RType
				Case 0
					_header.Ptt.Title = _header.Ptt.Title & StringTable.GetString(1162894)
				Case 1
					_header.Ptt.Title = _header.Ptt.Title & StringTable.GetString(1162929)
				Case 2
					_header.Ptt.Title = _header.Ptt.Title & StringTable.GetString(1162968)
			End Select
			_header.Ptt.Title = _header.Ptt.Title & CStr(_regressionModel.Rob.C) & StringTable.GetString(36888)
		End If

		_header.Ptt.Line1a = StringTable.GetString(812119)
		_header.Ptt.Line1b = _regressionModel.Mdl.VLab(_regressionModel.YPos)

		' Both halves are cleared when FreqColumn is not positive, so a value from an earlier run
		' does not stay in the reused header.
		If _regressionModel.FreqColumn > 0 Then
			_header.Ptt.Line2a = StringTable.GetString(809229)
			_header.Ptt.Line2b = _regressionModel.Mdl.VLab(_regressionModel.FreqPos)
		Else
			_header.Ptt.Line2a = ""
			_header.Ptt.Line2b = ""
		End If

		_header.Ptt.Line3a = ""
		_header.Ptt.Line3b = ""
		If _regressionModel.ZWarn <> 0 Then
			_header.Ptt.Line3a = ReportPrinter.BuildPageLabel()
		End If

		'Warning
		If Len(_regressionModel.Warning) > 0 Then _header.Ptt.Line4a = _regressionModel.Warning Else _header.Ptt.Line4a = ""

		ReportSettings.PageLayout.PageBreakFlag = 0

		If _dataBlocks(257).Values(0) <> 0 Then WriteDiagnostics()
		If _dataBlocks(212).Values(0) <> 0 Then WriteMeanAndRangeTable()
		If _dataBlocks(213).Values(0) <> 0 Then BuildCorrelationPage()

		' And does not short-circuit here, so both sides are evaluated. The page needs block 198
		' to hold exactly 1, not just a nonzero value, and SSType must be nonzero.
		If _dataBlocks(198).Values(0) = 1 And _regressionModel.SSType <> 0 Then
			BuildPoissonSummaryPage()
		End If

		If _dataBlocks(199).Values(0) = 1 And _regressionModel.SSType <> 0 Then
			BuildDetailRows()
		End If

		' The beta section is written once even when both blocks are set.
		If _dataBlocks(214).Values(0) <> 0 Or _dataBlocks(242).Values(0) <> 0 Then
			BuildBetaSection()
		End If

		If _dataBlocks(215).Values(0) <> 0 Then BuildConfidenceSection()

		' These two tables are written only for robust fits.
		If _regressionModel.Rob.Active <> 0 Then
			If _dataBlocks(116).Values(0) <> 0 Then WriteBetaTable()
			If _dataBlocks(119).Values(0) <> 0 Then WriteMaxChangeTable()
		End If

		If _dataBlocks(216).Values(0) <> 0 Then WriteResults()

		If _regressionModel.ShowAOVD <> 0 Then WriteReport()

		WriteStoredVariables()

		If _regressionModel.BT.Active <> 0 Then
			' BT.N is copied from the model's N before RunBootstrap, and BuildResultsSection runs
			' only after the bootstrap.
			_regressionModel.BT.N = _regressionModel.N
			RowPredictor.RunBootstrap(_regressionModel, _panel)
			BuildResultsSection()
		End If

		If _dataBlocks(258).Values(0) <> 0 Then
			WritePressTable()
		End If

		If _dataBlocks(255).Values(0) <> 0 Then WriteNormalityTests()
		If _dataBlocks(256).Values(0) <> 0 Then WriteSerialTests()

		If _dataBlocks(217).Values(0) <> 0 Then
			WriteSimpleCorrTable()
		End If

		' The fit statistics are skipped whenever NoInt is nonzero, even if block 218 is set.
		If _dataBlocks(218).Values(0) <> 0 And _regressionModel.Mdl.NoInt = 0 Then BuildFitStatistics()

		If _dataBlocks(219).Values(0) <> 0 Then
			WriteSumOfSquaresTable()
		End If

		If _dataBlocks(220).Values(0) <> 0 Then WriteRegressionReport()

		If _dataBlocks(225).Values(0) <> 0 Then WriteSummaryPage()

		' ComputeCollinearityEigen runs once, only when at least one of the four sections below is requested, and
		' before any of them.
		If _dataBlocks(226).Values(0) <> 0 Or _dataBlocks(227).Values(0) <> 0 _
				 Or _dataBlocks(228).Values(0) <> 0 Or _dataBlocks(229).Values(0) <> 0 Then
			'** Iteration Checks
			RegressionSolver.ComputeCollinearityEigen(_regressionModel)
		End If

		If _dataBlocks(226).Values(0) <> 0 Then
			' _analysisMode is set before each call. With blocks 226 to 229 all set, the calls run
			' as matrix mode 1, summary mode 1, matrix mode 2, summary mode 2.
			_analysisMode = 1
			BuildMatrixSection()
		End If

		If _dataBlocks(227).Values(0) <> 0 Then
			_analysisMode = 1
			BuildSummaryPage()
		End If

		If _dataBlocks(228).Values(0) <> 0 Then
			_analysisMode = 2
			BuildMatrixSection()
		End If

		If _dataBlocks(229).Values(0) <> 0 Then
			_analysisMode = 2
			BuildSummaryPage()
		End If

		' _reportVariant picks the GenerateReport variant. Variant 5 exists only for robust fits, and
		' 1 to 4 follow blocks 221 to 224.
		If _regressionModel.Rob.Active <> 0 Then
			If _dataBlocks(113).Values(0) <> 0 Then
				_reportVariant = 5
				GenerateReport()
			End If
		End If

		' Each set block makes its own GenerateReport call, so several variants can be written in
		' one pass, with variant 5 first.
		If _dataBlocks(221).Values(0) <> 0 Then
			_reportVariant = 1
			GenerateReport()
		End If

		If _dataBlocks(222).Values(0) <> 0 Then
			_reportVariant = 2
			GenerateReport()
		End If

		If _dataBlocks(223).Values(0) <> 0 Then
			_reportVariant = 3
			GenerateReport()
		End If

		If _dataBlocks(224).Values(0) <> 0 Then
			_reportVariant = 4
			GenerateReport()
		End If

		If _dataBlocks(230).Values(0) <> 0 Then WriteObservationTable()

		' Notes are printed only when _pictureCount is positive.
		If _pictureCount > 0 Then
			'****** Notes in Section 1
			_header.FirstSectionTitle = 1
			' FirstSectionTitle is set to 1 on _header before it is passed here.
			ReportPrinter.WritePictureSection(_pictureCount, _labels2(138), 138, 139, 21, _labels, _sectionIndex, _labels2, _rulers, _sectionList, _header)
		End If

	End Sub
#End Region

End Class
End Namespace
