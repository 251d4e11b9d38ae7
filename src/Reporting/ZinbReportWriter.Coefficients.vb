' Writes a table of regression coefficients into the report, with one row for each index from 0 to
' model.NumActiveXs. Each page opens with the title block, a section title and three header rows,
' laid out on a ruler built from fixed column widths. Each data row then carries a label, the
' estimate, its standard error, the z statistic, the p-value and lower and upper bounds. The
' shared _linesOnPage counter drives paging, and _rowValues holds the cells of the current row.
' Values that cannot be computed are written as -1.7E+308.
Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Math
Imports FarPoint.Win.Spread
Imports TXTextControl
Imports FENBEFEN

Namespace Reporting
Partial Friend NotInheritable Class ZinbReportWriter

	Private Sub WriteZinbCoefficients(ByRef regSum As ZINBRegSumType, ByRef model As ZINBSubModelType)

		Dim t, id As Integer
		Dim tz, tp, x, y, z As Double

		Dim Prob As Double
		Dim Ruler As ReportTypes.RulerType
		Dim AcXData() As Double
		Dim AcRank() As Integer


		' Set the output width for this report
		ReportSettings.PageLayout.OutputWidth = 7 + model.NumActiveXs

		' The counter starts at zero so that the first pass through the loop writes the page
		' header.
		_linesOnPage = 0

		Call ReportPrinter.AddSectionEntry(4, 4, _sectionCount, _sectionLists)
		Report.FirstSectionTitle = 1
		id = 0
		' Index 0 takes a fixed label. Indexes 1 to Mdl(0).NumXs take labels from Mdl(0). Higher
		' indexes take labels from Mdl(1), offset by Mdl(0).NumXs.
		For t = 0 To model.NumActiveXs

			If (_linesOnPage = 0) Then

				Report.TitleRuler = _rulers(1)
				Call ReportPrinter.WriteTitleBlock(Report)
				Call ProgressReporter.DoEvents()

				Call ReportPrinter.ApplyTabStops(_rulers(1), Report)

				Call ReportPrinter.ApplyFormatting(Report, 1, 1)
				Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1342428), 0, Report)
				Call ReportPrinter.WriteBlankLine(Report)

				AcRank = New Integer(8) {0, 1, 1, 1, 1, 1, 1, 1, 1}
				AcXData = New Double(8) {0.0#, 0.5#, 2.1#, 1.2#, 0.8#, 0.8#, 1.1#, 1.1#, 0.4#}
				Call ReportPrinter.BuildRulerFromSpacing(Ruler, CellSpacing, AcXData, AcRank)

				Call ReportPrinter.ApplyTabStops(Ruler, Report)
				Call ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(951361), 0, StringTable.GetString(128886), 0, StringTable.GetString(894855), 0, StringTable.GetString(1073107), 0, StringTable.GetString(416322) & regSum.CcStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & regSum.CcStr & StringTable.GetString(29085), 0, Report)
				Call ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(821983), 0, StringTable.GetString(951429), 0, StringTable.GetString(188752), 0, StringTable.GetString(1073122), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, Report)
				Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(951488), 0, StringTable.GetString(951511), 0, StringTable.GetString(951528), 0, StringTable.GetString(817308), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, Report)

				Call ReportPrinter.ApplyFormatting(Report, 0, 0)

			End If

			_linesOnPage = _linesOnPage + 1
			ReDim _rowValues(7)
			If (t = 0) Then
				_rowValues(1) = StringTable.GetString(1342558)
			ElseIf (t <= regSum.Mdl(0).NumXs) Then
				_rowValues(1) = regSum.Mdl(0).df(t).Label
			Else
				' The id flag makes sure exactly one blank line separates the Mdl(0) rows from the
				' Mdl(1) rows.
				If (id = 0) Then
					Call ReportPrinter.WriteBlankLine(Report)
					id = 1
				End If
				_rowValues(1) = regSum.Mdl(1).df(t - regSum.Mdl(0).NumXs).Label
			End If

			_rowValues(2) = ValueFormatter.FormatValue(model.Beta(t), NumberFormats(1))

			' The standard error is the square root of the diagonal entry of the inverse Hessian.
			' A negative entry gives the -1.7E+308 value instead.
			y = model.HessInv(t, t)
			If (y >= 0.0#) Then
				y = Sqrt(y)
			Else
				y = -1.7E+308
			End If
			' When AlphaDispFlag is 1, the index-0 row shows no standard error, so its z value,
			' p-value and bounds are not computed either.
			If ((regSum.AlphaDispFlag = 1) And (t = 0)) Then y = -1.7E+308

			_rowValues(3) = ValueFormatter.FormatValue(y, NumberFormats(4))
			If (y > 0.0#) Then
				' The z statistic is the estimate divided by its standard error. One minus the
				' chi-square CDF of z squared with 1 degree of freedom gives the two-sided normal
				' p-value. For example, an estimate of 0.6 with an error of 0.2 gives z = 3, x = 9
				' and p ≈ 0.0027. With ZAlpha = 1.96 the bounds are 0.208 and 0.992.
				z = model.Beta(t) / y
				x = z * z
				tp = 1.0#
				tz = 1.0#
				Prob = tp - NormalDistribution.ChiSquareCdf(x, tz)
				_rowValues(6) = ValueFormatter.FormatValue(model.Beta(t) - regSum.ZAlpha * y, NumberFormats(1))
				_rowValues(7) = ValueFormatter.FormatValue(model.Beta(t) + regSum.ZAlpha * y, NumberFormats(1))
			Else
				z = -1.7E+308
				Prob = -1.7E+308
				_rowValues(6) = -1.7E+308
				_rowValues(7) = -1.7E+308
			End If

			_rowValues(4) = ValueFormatter.FormatValue(z, NumberFormats(3))
			_rowValues(5) = ValueFormatter.FormatValue(Prob, NumberFormats(5))

			' A label longer than SkipChars is printed on its own line, and the values follow on a
			' row with an empty label cell.
			If (Len(_rowValues(1)) > regSum.SkipChars) Then
				Call ReportPrinter.WriteCells(_rowValues(1), 0, Report)
				Call ReportPrinter.WriteRow("", 0, _rowValues(2), CellSpacing, _rowValues(3), CellSpacing, _rowValues(4), CellSpacing, _rowValues(5), CellSpacing, _rowValues(6), CellSpacing, _rowValues(7), CellSpacing, Report)
			Else
				Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), CellSpacing, _rowValues(3), CellSpacing, _rowValues(4), CellSpacing, _rowValues(5), CellSpacing, _rowValues(6), CellSpacing, _rowValues(7), CellSpacing, Report)
			End If

			' The section closes after PageLimit rows or after the last row. Resetting the counter
			' makes the next row write a fresh header.
			If (_linesOnPage = ReportSettings.PageLayout.PageLimit Or t = model.NumActiveXs) Then
				_linesOnPage = 0
				Call ReportPrinter.WriteSectionBreaks(Report)
			End If

		Next t
	End Sub

End Class
End Namespace
