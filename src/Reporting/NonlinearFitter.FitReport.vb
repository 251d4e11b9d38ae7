' Appends a nonlinear regression's results to a shared report section. WriteFitReport prints a
' table of parameter estimates with a spread column and optional interval bounds, then summary
' lines and, when observations outnumber parameters, an analysis-of-variance table built from
' TotalSumSquares, FinalError and DegreesOfFreedom. BuildMatrixReport prints CovarianceMatrix as a
' square grid, but only when SpareCounter25 is nonzero. Both routines read class fields filled by
' the fitting code and write through ReportPrinter to ReportSection, so they must run after the
' fit has set those fields.
Namespace Reporting
Partial Friend NotInheritable Class NonlinearFitter

	Private Sub WriteFitReport()

		If ShowReportFlag = 1 Then
			ReportPrinter.WriteBlankLine(ReportSection)
		End If

		' add regression output to end of report
		ReportSettings.PageLayout.OutputWidth = 12 + ParameterCount
		' The width set just above grows with the model, so three parameters give an output width
		' of 15.
		ReportSection.TitleRuler = RulerList(1)
		' title
		ReportPrinter.WriteTitleBlock(ReportSection)
		ReportPrinter.ApplyTabStops(RulerList(1), ReportSection)
		ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
		ReportSection.FirstSectionTitle = 1
		ReportPrinter.WriteSectionTitle(ReportPhrases(4), 0, ReportSection)
		ReportPrinter.WriteBlankLine(ReportSection)
		ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
		ReportPrinter.AddSectionEntry(144, 4, ReportRowCount, SectionList) ' write control structure
		' Slot 0 holds the response name and slots 1 through ParameterCount hold the parameter
		' names; the summary line below and the matrix labels both read this list.
		VariableNameList(0) = ReportSettings.Columns(TargetVarNo) ' get response name from elsewhere
		VariableNameList(0) = Trim(VariableNameList(0)) ' remove blanks from name
		ReportPrinter.ApplyTabStops(RulerList(7), ReportSection)
		ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
		ReportPrinter.WriteRow(ReportPhrases(8), 0, ReportPhrases(8), 0, ReportPhrases(10), 0, ReportPhrases(29), 0, ReportPhrases(35), 0, ReportSection)
		' The header percentage comes from ConfidenceLevel, so a level of 0.05 gives 100 * (1 -
		' 0.05) = 95.
		ReportPrinter.WriteRow(ReportPhrases(12), 0, ReportPhrases(9), 0, ReportPhrases(11), 0, Format(100 * (1 - ConfidenceLevel), "") & StringTable.GetString(912713), 0, Format(100 * (1 - ConfidenceLevel), "") & StringTable.GetString(912713), 0, ReportSection)
		ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
		For ColumnIndex = 1 To ParameterCount
			' ReDim without Preserve resets both bounds each pass, so when ExtraObservationCount
			' is 0 a row shows default bounds rather than the previous parameter's values.
			ReDim RowValues(2)
			If ExtraObservationCount > 0 Then
				' Each bound is the estimate plus or minus ConfidenceHalfWidth times that
				' parameter's JacobianColumn entry: estimate 2, half-width 2 and entry 0.5 give
				' bounds of 1 and 3.
				RowValues(1) = CurrentEstimates(ColumnIndex) - ConfidenceHalfWidth * JacobianColumn(ColumnIndex)
				RowValues(2) = CurrentEstimates(ColumnIndex) + ConfidenceHalfWidth * JacobianColumn(ColumnIndex)
			End If
			ReportPrinter.WriteRow(VariableNameList(ColumnIndex), 0, CurrentEstimates(ColumnIndex), FormatFlag, JacobianColumn(ColumnIndex), FormatFlag, RowValues(1), FormatFlag, RowValues(2), FormatFlag, ReportSection)
		Next ColumnIndex

		ReportPrinter.WriteBlankLine(ReportSection)

		ReportPrinter.WriteCells(ReportPhrases(6), 0, VariableNameList(0) & _
			StringTable.GetString(567839) & ErrorSuffix, _
			0, ReportSection)

		' With TotalSumSquares 100, DegreesOfFreedom 40 and FinalError 10, ErrorSpan is 60,
		' RemainingError is 30 and the ratio is 0.75.
		ErrorSpan = TotalSumSquares - DegreesOfFreedom
		RemainingError = TotalSumSquares - FinalError - ErrorSpan
		ClampedRatio = RemainingError / DegreesOfFreedom
		' If FinalError exceeds DegreesOfFreedom, RemainingError goes negative, and the printed
		' ratio is held at 0 instead.
		If ClampedRatio < 0 Then ClampedRatio = 0

		ReportPrinter.WriteCells(ReportPhrases(37), 0, _
			ValueFormatter.FormatValue(ClampedRatio, StringTable.GetString(892374)), FormatFlag, ReportSection)
		ReportPrinter.WriteCells(ReportPhrases(7), 0, IterationCount, 0, ReportSection)
		ReportPrinter.WriteCells(StringTable.GetString(924942), 0, ReportSection)
		ReportPrinter.WriteCells(ReportLabel, 0, ReportSection)
		ReportPrinter.WriteBlankLine(ReportSection)

		' do the Anova
		If ObservationTotal - ParameterCount > 0 Then
			' The block runs only when ObservationTotal exceeds ParameterCount, which keeps the
			' residual divisor used further down positive.
			ReportPrinter.ApplyTabStops(RulerList(3), ReportSection)
			ReportPrinter.WriteBlankLine(ReportSection)
			ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
			ReportSection.FirstSectionTitle = 1
			ReportPrinter.WriteSectionTitle(ReportPhrases(36), 0, ReportSection)
			ReportPrinter.WriteCells("", 0, "", 0, ReportPhrases(38), 0, ReportPhrases(39), 0, ReportSection)
			ReportPrinter.WriteCells(ReportPhrases(41), 0, StringTable.GetString(797856), 0, ReportPhrases(40), 0, ReportPhrases(42), 0, ReportSection)
			ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
			ReportPrinter.WriteCells(ReportPhrases(39), 0, _
				1, FormatFlag, ErrorSpan, FormatFlag, _
				ErrorSpan, FormatFlag, ReportSection)
			ReportPrinter.WriteCells(ReportPhrases(43), 0, _
				ParameterCount, FormatFlag, TotalSumSquares - FinalError, FormatFlag, _
				(TotalSumSquares - FinalError) / ParameterCount, FormatFlag, ReportSection)
			' A single-parameter fit skips this row, so the division by ParameterCount - 1 never
			' meets zero.
			If ParameterCount - 1 > 0 Then
				ReportPrinter.WriteCells(ReportPhrases(46), 0, _
					ParameterCount - 1, FormatFlag, RemainingError, FormatFlag, _
					RemainingError / (ParameterCount - 1), FormatFlag, ReportSection)
			End If
			If ObservationTotal - ParameterCount > 0 Then
				ReportPrinter.WriteCells(ReportPhrases(45), 0, _
					ObservationTotal - ParameterCount, FormatFlag, FinalError, _
					FormatFlag, FinalError / (ObservationTotal - ParameterCount), _
					FormatFlag, ReportSection)
			End If
			ReportPrinter.WriteCells(ReportPhrases(47), 0, _
				ObservationTotal - 1, FormatFlag, DegreesOfFreedom, FormatFlag, ReportSection)
			ReportPrinter.WriteCells(ReportPhrases(44), 0, _
				ObservationTotal, FormatFlag, TotalSumSquares, FormatFlag, ReportSection)
			ReportPrinter.WriteBlankLine(ReportSection)
		End If

	End Sub

	Private Sub BuildMatrixReport()

		' print matrix output

		If SpareCounter25 = 0 Then Return

		ReportPrinter.AddSectionEntry(156, 14, ReportRowCount, SectionList) ' write control structure
		ReportSettings.PageLayout.OutputWidth = 4 + ParameterCount
		' The spec is reset before its fields are filled, so each assignment below is applied on
		' top of the reset state.
		MatrixPrinter.ResetPrintType(MatrixPrintSpec)

		MatrixPrintSpec.Page = ReportSection.Ptt
		MatrixPrintSpec.SectionTitle = ReportPhrases(14)
		MatrixPrintSpec.Dbl = FormatFlag

		' One column format is set for each of the six columns, matching MaxColumns = 6 below.
		For InnerIndex = 1 To 6
			MatrixPrintSpec.ColFormat(InnerIndex) = StringTable.GetString(892355) ' matrix format
		Next InnerIndex

		MatrixPrintSpec.NumHeaders = 1
		MatrixPrintSpec.BoldHeaders = -1
		MatrixPrintSpec.UnderlineHeaders = -1
		MatrixPrintSpec.MatFormat = 1
		MatrixPrintSpec.NumRows = ParameterCount
		MatrixPrintSpec.NumColumns = ParameterCount
		MatrixPrintSpec.MaxRows = ReportSettings.PageLayout.PageLimit
		MatrixPrintSpec.MaxColumns = 6
		MatrixPrintSpec.LabelRuler = RulerList(5)
		MatrixPrintSpec.DataRuler = RulerList(6)
		' The same name list is passed for every label argument of the
		' ParameterCount-by-ParameterCount grid.
		MatrixPrinter.PrintMatrix(0, MatrixPrintSpec, CovarianceMatrix, VariableNameList, VariableNameList, VariableNameList, ReportSection)
		ReportPrinter.WriteBlankLine(ReportSection)

	End Sub

End Class
End Namespace
