' Writes one group's summary section of a regression report as a four-column table. It sets the
' output width and titles, then fills a string grid. The left column pair holds the input and
' fitting settings and the two coefficients. The right pair holds row counts and error estimates.
' A single row counter is reset between the halves, so each half is laid out on its own before the
' grid is printed row by row.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport

	''' <summary>
	''' d indexes both Regression.Group and Regression.GroupingLabels, selecting the group whose
	''' results are printed.
	''' </summary>
	Private Sub WriteRegressionSummary(ByVal d As Integer)
		Dim A(,) As String
		Dim i As Integer
		Dim j As Integer
		Dim C As Integer
		Dim Model As Integer
		Dim M As Integer

		' Model is the number of grid rows. Eleven fits the longest non-Deming left half: four
		' input rows, grouping, a blank row, method, standard error, degrees of freedom and two
		' coefficients. Deming adds the iteration and convergence rows, giving 13.
		Model = 11
		If Regression.Reg_Type = Reporting.Regression.RegressionKind.Deming Then
			Model = Model + 2
		End If

		' Width follows the row count, so it is 16 or 18.
		ReportSettings.PageLayout.OutputWidth = Model + 5

		Document.TitleRuler = Rulers((1))

		ReportPrinter.WriteTitleBlock(Document)
		ReportPrinter.ApplyTabStops(Rulers((1)), Document)

		ReportPrinter.ApplyFormatting(Document, 1, 1)
		Document.FirstSectionTitle = 1
		' The grouping variable and this group's label are appended only when there is more than
		' one grouping level.
		ReportPrinter.WriteSectionTitle(StringTable.GetString(634084) & If(Regression.NumGroupingLevels > 1, StringTable.GetString(920663) & GroupVarText & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Regression.GroupingLabels(d), False), ""), 0, Document)

		Call ReportPrinter.WriteBlankLine(Document)
		ReportPrinter.ApplyTabStops(Rulers((1)), Document)
		Call ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, Document)

		ReportPrinter.ApplyFormatting(Document, 0, 0)

		' Both bounds start at 0, so row 0 and column 0 stay unused. Cells not filled below, such
		' as right-half rows past 9 or rows left over when optional rows are skipped, stay unset.
		ReDim A(Model, 4)
		With Regression.Group(d)
			M = 1
			i = 1
			j = 2
			A(M, i) = StringTable.GetString(999375)
			A(M, j) = If(Regression.Y_InputType = Reporting.Regression.InputKind.Column, StringTable.GetString(999414), StringTable.GetString(554092))
			M = M + 1
			A(M, i) = StringTable.GetString(713617) & If(Regression.Y_InputType = Reporting.Regression.InputKind.Formula, StringTable.GetString(352839), "")
			A(M, j) = ProgressReporter.FitText(YVarText, 17)
			M = M + 1
			A(M, i) = StringTable.GetString(999425)
			A(M, j) = If(Regression.X_InputType = Reporting.Regression.InputKind.Column, StringTable.GetString(999414), StringTable.GetString(554092))
			M = M + 1
			A(M, i) = StringTable.GetString(713797) & If(Regression.X_InputType = Reporting.Regression.InputKind.Formula, StringTable.GetString(352839), "")
			A(M, j) = ProgressReporter.FitText(XVarText, 17)
			M = M + 1
			If Regression.NumGroupingLevels > 1 Then
				A(M, i) = StringTable.GetString(695047)
				A(M, j) = If(Regression.NumGroupingVars > 0, GroupVarText, StringTable.GetString(165885))
				M = M + 1
			End If
			' This second increment leaves a blank separator row in the left half.
			M = M + 1
			A(M, i) = StringTable.GetString(999464)
			A(M, j) = If(Regression.Reg_Type = Reporting.Regression.RegressionKind.FixedRatio, StringTable.GetString(733815), StringTable.GetString(998408))
			M = M + 1
			A(M, i) = StringTable.GetString(999509)
			A(M, j) = If(Regression.SE_Type = Reporting.Regression.StdErrorKind.Standard, StringTable.GetString(999536), StringTable.GetString(714068))

			M = M + 1
			' The degrees-of-freedom row appears only for analytic standard errors, and later rows
			' move up by one otherwise.
			If Regression.SE_Type = Reporting.Regression.StdErrorKind.Analytic Then
				A(M, i) = StringTable.GetString(999553)
				A(M, j) = If(Regression.Deming_DF_Type = Reporting.Regression.DfKind.Classic, StringTable.GetString(999585), StringTable.GetString(999578))
				M = M + 1
			End If

			If Regression.Reg_Type = Reporting.Regression.RegressionKind.Deming Then
				A(M, i) = StringTable.GetString(809744)
				' The shown count is capped at MaxIters. With Iters 12 and MaxIters 10 it shows 10
				' against 10, and the next row takes the second string because 12 exceeds 10.
				A(M, j) = CStr(MathHelper.Min(.Iters, Regression.MaxIters)) & StringTable.GetString(325985) & CStr(Regression.MaxIters)
				M = M + 1
				A(M, i) = StringTable.GetString(843118)
				A(M, j) = If(.Iters <= Regression.MaxIters, StringTable.GetString(202358), StringTable.GetString(999592))
				M = M + 1
			End If
			A(M, i) = StringTable.GetString(387269)
			A(M, j) = ValueFormatter.FormatValue(.Beta(0), DecimalFormat.Beta)
			M = M + 1
			A(M, i) = StringTable.GetString(953647)
			A(M, j) = ValueFormatter.FormatValue(.Beta(1), DecimalFormat.Beta)
			M = M + 1

			' The right half restarts at row 1 in columns 3 and 4.
			M = 1
			i = 3
			j = 4
			A(M, i) = StringTable.GetString(898254)
			A(M, j) = CStr(Regression.NumRowsProcessed)
			M = M + 1
			A(M, i) = StringTable.GetString(999625)
			A(M, j) = CStr(Regression.MissingCount)
			M = M + 1
			A(M, i) = StringTable.GetString(898450)
			A(M, j) = CStr(.N)
			' Skipping by two leaves row 4 of the right half blank, so Lambda lands on row 5.
			M = M + 2
			A(M, i) = StringTable.GetString(999674)
			A(M, j) = ValueFormatter.FormatValue(.Lambda, DecimalFormat.Ratio)
			M = M + 1
			A(M, i) = StringTable.GetString(999723)
			A(M, j) = ValueFormatter.FormatValue(.S2ey, DecimalFormat.SD)
			M = M + 1
			A(M, i) = StringTable.GetString(999756)
			A(M, j) = ValueFormatter.FormatValue(.S2ex, DecimalFormat.SD)
			M = M + 1
			A(M, i) = StringTable.GetString(999789)
			' The square root of .S2ey is divided by .YMean, so the result depends on that mean
			' being nonzero.
			A(M, j) = ValueFormatter.FormatValue(System.Math.Sqrt(.S2ey) / .YMean, DecimalFormat.SD)
			M = M + 1
			A(M, i) = StringTable.GetString(999842)
			A(M, j) = ValueFormatter.FormatValue(System.Math.Sqrt(.S2ex) / .XMean, DecimalFormat.SD)
			M = M + 1

		End With

		' Each row 1..Model is written as four cells, in order.
		For C = 1 To Model
			Call ReportPrinter.WriteCells(A((C), 1), 0, A((C), 2), 0, A((C), 3), 0, A((C), 4), 0, Document)
		Next C

		' Two blank lines close the section.
		Call ReportPrinter.WriteBlankLine(Document)

		Call ReportPrinter.WriteBlankLine(Document)

	End Sub

End Class
End Namespace
