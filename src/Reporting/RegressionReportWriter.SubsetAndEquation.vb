' Writes two report sections for a regression submodel: a table of fit statistics for each subset
' size, and the fitted equation as text. Both read the model summary and submodel records and
' write through the shared Document, rulers and ReportPrinter. Each sets the output width and
' title block first and ends with section breaks. RowsOnPage lets the table repeat its heading on
' each page.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReportWriter

	Private Sub WriteSubsetSummary(ByRef regSum As FENBEFEN.NBRegSumType, ByRef subModel As FENBEFEN.NBSubModelType)
		Dim minVars, numVars As Integer
		Dim ratio, chiSquare, criterion As Double

		ReportSettings.PageLayout.OutputWidth = 9 + subModel.NumActiveXs
		RowsOnPage = 0
		ReportPrinter.AddSectionEntry(6, 6, SectionIndex, Sections)
		Document.FirstSectionTitle = 1
		'Determine the minimum number of variables
		minVars = 2
		If regSum.Model.Intercept = 0 Then minVars = 1
		For numVars = 1 To regSum.SSMaxVars
			' RowsOnPage is zero on entry and again after a full page, so the heading repeats on
			' every page.
			If RowsOnPage = 0 Then
				'        Write the output section heading
				Document.TitleRuler = _rulers(1)
				ReportPrinter.WriteTitleBlock(Document)
				ProgressReporter.DoEvents()
				ReportPrinter.ApplyTabStops(_rulers(1), Document)
				ReportPrinter.ApplyFormatting(Document, 1, 1)
				Call ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, Document)
				ReportPrinter.WriteBlankLine(Document)
				ReportPrinter.ApplyTabStops(_rulers(8), Document)
				ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(843027), 0, StringTable.GetString(1073079), 0, "", 0, "", 0, Document)
				ReportPrinter.WriteRow(StringTable.GetString(951249), 0, StringTable.GetString(843034), 0, StringTable.GetString(650404), 0, StringTable.GetString(950567), 0, StringTable.GetString(1073094), 0, Document)
				Call ReportPrinter.ApplyFormatting(Document, 0, 0)
			End If
			RowsOnPage = RowsOnPage + 1

			' ReDim without Preserve resets every cell on each pass, so columns 4 and 5 keep their
			' defaults on rows below minVars.
			ReDim RowValues(7)
			RowValues(1) = numVars
			RowValues(2) = ValueFormatter.FormatValue(StepSummaries(numVars).LogLike, NumberFormats(6))
			' Without an intercept the ratio prints as this large negative sentinel. With one,
			' LogLike -40, LogLike0 -60 and LogLikeMax -30 give 20/30 = 0.667.
			ratio = -1.7 * 10 ^ 308
			If regSum.Model.Intercept = 1 Then ratio = (StepSummaries(numVars).LogLike - regSum.LogLike0) / (regSum.LogLikeMax - regSum.LogLike0)
			RowValues(3) = ValueFormatter.FormatValue(ratio, NumberFormats(13))
			If numVars >= minVars Then
				' Chi-square is twice the gap to the maximum, e.g. 2*(-30 - -40) = 20. The
				' criterion is -2*LogLike plus 2 per variable, e.g. LogLike -40 and NumXs 3 give
				' 86.
				chiSquare = 2.0 * (regSum.LogLikeMax - StepSummaries(numVars).LogLike)
				criterion = (-2.0) * (StepSummaries(numVars).LogLike - StepSummaries(numVars).NumXs)
				RowValues(4) = ValueFormatter.FormatValue(chiSquare, NumberFormats(10))
				RowValues(5) = ValueFormatter.FormatValue(criterion, NumberFormats(11))
			End If

            Call ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), ColumnGap, RowValues(3), ColumnGap, RowValues(4), ColumnGap, RowValues(5), ColumnGap, Document)
			If RowsOnPage = ReportSettings.PageLayout.PageLimit Then RowsOnPage = 0
			' Stops at the submodel's active variable count even when SSMaxVars is larger.
			If numVars = subModel.NumActiveXs Then Exit For
		Next numVars

		Call ReportPrinter.WriteSectionBreaks(Document)

	End Sub

	Private Sub WriteModelEquation(ByRef regSum As FENBEFEN.NBRegSumType, ByRef subModel As FENBEFEN.NBSubModelType)
		'This will now write the equation rather than the coefficients
		Dim index As Integer
		Dim equation As String


		equation = ""
		For index = 1 To subModel.NumActiveXs
			' With an intercept the first coefficient stands alone; every other term is
			' coefficient, separator and the label found through IXD.
			If index = 1 And regSum.Model.Intercept = 1 Then
				equation = Trim(subModel.Beta(index))
			ElseIf Len(equation) = 0 Then
				equation = Trim(subModel.Beta(index)) & StringTable.GetString(193246) & regSum.Model.df(subModel.IXD(index)).Label
			Else
				' Only non-negative coefficients get this piece, since negative ones already carry
				' a minus sign in their text.
				If subModel.Beta(index) >= 0 Then equation = equation & StringTable.GetString(959485)
				equation = equation & StringTable.GetString(50054) & Trim(subModel.Beta(index)) & StringTable.GetString(193246) & regSum.Model.df(subModel.IXD(index)).Label
			End If
		Next index
		ReportSettings.PageLayout.OutputWidth = 9
		Document.TitleRuler = _rulers(4)
		ReportPrinter.WriteTitleBlock(Document)

		ReportPrinter.ApplyTabStops(_rulers(1), Document)
		ReportPrinter.ApplyFormatting(Document, 1, 1)

		Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1171787), 0, Document)
		ReportPrinter.WriteBlankLine(Document)

		ReportPrinter.ApplyFormatting(Document, 0, 0)
		Call ReportPrinter.WriteCells(regSum.Model.VLab(regSum.YPos) & StringTable.GetString(512827), 0, Document)
		' The dependent variable's label was written above; the equation is wrapped in fixed text
		' before it is written.
		equation = StringTable.GetString(959490) & equation & StringTable.GetString(561758)
		Call ReportPrinter.WriteCells(equation, 0, Document)
		ReportPrinter.WriteBlankLine(Document)
		Call ReportPrinter.WriteCells(StringTable.GetString(959501), 0, Document)
		Call ReportPrinter.WriteCells(StringTable.GetString(959542), 0, Document)
		Call ReportPrinter.WriteCells(StringTable.GetString(959754), 0, Document)
		Call ReportPrinter.WriteCells(StringTable.GetString(959952), 0, Document)
		Call ReportPrinter.WriteSectionBreaks(Document)
		equation = ""
	End Sub

End Class
End Namespace
