' Writes two paged report sections from per-row zero-inflated negative binomial results: a
' parameter estimates table with a symmetric interval, and a table of predicted probabilities for
' up to five observed counts. Both methods skip the section when the row count exceeds
' ReportSettings.MaxRows and register a section entry first. They then walk ResultRows from 1 to
' the row total, using the shared _linesOnPage counter to decide when to reprint the title block
' and column headers. Each row is staged in the shared _rowValues array, whose slot 0 is never
' printed.
Namespace Reporting
Partial Friend NotInheritable Class ZinbReportWriter

	Private Sub WriteEstimatesSection(ByRef d As FENBEFEN.ZINBRegSumType, ByRef e As FENBEFEN.ZINBSubModelType)

		If d.Mdl(0).NumRows.Total > ReportSettings.MaxRows Then Exit Sub

		ReportSettings.PageLayout.OutputWidth = 4 + d.Mdl(0).NumRows.Total

		' Zero here makes the first loop pass print the title block and headers before any data
		' row.
		_linesOnPage = 0

		Dim HC() As Integer, JC As ReportTypes.RulerType
		Dim W() As Double

		Dim Row As Integer
		Dim YName As String
		Dim Plus As Double, Minus As Double

		ReportPrinter.AddSectionEntry(9, 9, _sectionCount, _sectionLists)

		Report.FirstSectionTitle = 1

		For Row = 1 To d.Mdl(0).NumRows.Total

			If (Row Mod 10) = 0 Then ProgressReporter.DoEvents()

			If _linesOnPage = 0 Then
				Report.TitleRuler = _rulers(9)
				ProgressReporter.DoEvents()
				ReportPrinter.WriteTitleBlock(Report)

				HC = New Integer() {0, 1, 1, 1, 1, 1, 1, 1, 1}

				W = New Double() {0, 0.5, 1.1, 1, 1, 1, 1, 1, 1}

				ReportPrinter.BuildRulerFromSpacing(JC, CellSpacing, W, HC)
				ReportPrinter.ApplyTabStops(JC, Report)

				' The three header rows sit between ApplyFormatting(Report, 1, 1) and
				' ApplyFormatting(Report, 0, 0), so the data rows are written with the second
				' setting.
				ReportPrinter.ApplyFormatting(Report, 1, 1)

				YName = d.Mdl(0).YName

				ReportPrinter.WriteSectionTitle(StringTable.GetString(1341700), 0, Report)

				ReportPrinter.WriteRow(StringTable.GetString(198178), 0, StringTable.GetString(198178), 0, StringTable.GetString(1341745), 0, StringTable.GetString(1341760), 0, StringTable.GetString(1327717), 0, StringTable.GetString(671772), 0, StringTable.GetString(416322) & d.CcStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & d.CcStr & StringTable.GetString(29085), 0, Report)

				ReportPrinter.WriteRow(StringTable.GetString(198178), 0, YName, 0, StringTable.GetString(1073951), 0, StringTable.GetString(1341779), 0, StringTable.GetString(1341794), 0, StringTable.GetString(1341817), 0, StringTable.GetString(1341842), 0, StringTable.GetString(1341842), 0, Report)

				ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(1072033), 0, StringTable.GetString(1341863), 0, StringTable.GetString(1341878), 0, StringTable.GetString(1341889), 0, StringTable.GetString(1341912), 0, StringTable.GetString(1341931), 0, StringTable.GetString(1341931), 0, Report)

				ReportPrinter.ApplyFormatting(Report, 0, 0)

			End If

			_linesOnPage += 1

			' ReDim clears the previous row's cells.
			ReDim _rowValues(8)

			With ResultRows(Row)
				_rowValues(1) = .Status
				_rowValues(2) = ValueFormatter.FormatValue(.Tolerance, NumberFormats(7))
				_rowValues(3) = ValueFormatter.FormatValue(.Gamma, NumberFormats(9))
				_rowValues(4) = ValueFormatter.FormatValue(.Threshold, NumberFormats(9))
				_rowValues(5) = ValueFormatter.FormatValue(.Median, NumberFormats(9))
				_rowValues(6) = ValueFormatter.FormatValue(.Lower, NumberFormats(9))

				' The interval is Median ± ZAlpha·Lower, so Median 2, ZAlpha 1.96 and Lower 0.5
				' give 1.02 and 2.98.
				Minus = .Median - d.ZAlpha * .Lower
				Plus = .Median + d.ZAlpha * .Lower
				_rowValues(7) = ValueFormatter.FormatNumber(ColumnWidth, Minus, NumberFormats(9))
				_rowValues(8) = ValueFormatter.FormatNumber(ColumnWidth, Plus, NumberFormats(9))
			End With
			ReportPrinter.WriteRow(_rowValues(1), CellSpacing, _rowValues(2), CellSpacing, _rowValues(3), CellSpacing, _rowValues(4), CellSpacing, _rowValues(5), CellSpacing, _rowValues(6), CellSpacing, _rowValues(7), CellSpacing, _rowValues(8), CellSpacing, Report)

			' Resetting the counter after PageLimit rows makes the next row reprint the headers on
			' a new page. The reset after the last row leaves the counter at zero for the
			' following section.
			If _linesOnPage = ReportSettings.PageLayout.PageLimit Or Row = d.Mdl(0).NumRows.Total Then
				_linesOnPage = 0
			End If
		Next

		ReportPrinter.WriteSectionBreaks(Report)
	End Sub
	Private Sub WriteCountDistributionSection(ByRef d As FENBEFEN.ZINBRegSumType, ByRef e As FENBEFEN.ZINBSubModelType)
		If d.Mdl(0).NumRows.Total > ReportSettings.MaxRows Then
			Exit Sub
		End If
		ReportSettings.PageLayout.OutputWidth = 6 + d.Mdl(0).NumRows.Total
		_linesOnPage = 0

		Dim Th As Double, rTh As Double
		Dim Z As Double


		Dim LProbs() As Double, L As Double, LL As Double, S As Double
		Dim i As Integer, Row As Integer

		Dim Mu As Double, Mn As Double, Lmu As Double
		Dim Zcnt As Double, Oz As Double, Ez As Double
		Dim LogIt As Double
		Dim rX As Double, rX1 As Double
		Dim tRtr As Double

		ReportPrinter.AddSectionEntry(14, 14, _sectionCount, _sectionLists)
		tRtr = Math.Exp(1) ' Tuning parameter

		Report.FirstSectionTitle = 1

		Th = e.Beta(0)
		' A zero e.Beta(0) would make the reciprocal divide by zero, so the shape rTh falls back
		' to 1. For example, Beta(0) = 0.5 gives rTh = 2.
		If Th = 0 Then rTh = 1 Else rTh = 1 / Th
		Mn = MathHelper.LogGamma(rTh)

		ReDim LProbs(d.NumECnts)
		Lmu = MathHelper.LogGamma(rTh)

		' For each nonzero count k, LProbs holds ln Γ(k+rTh) − ln Γ(k+1) − ln Γ(rTh), the log of
		' the negative binomial coefficient. Zero counts get 0 because their probability uses a
		' closed form below.
		For i = 1 To d.NumECnts

			Zcnt = d.ECnt(i)
			If Zcnt = 0 Then
				LProbs(i) = 0
			Else
				rX = Zcnt + 1.0
				rX1 = MathHelper.LogGamma(rX)
				rX = Zcnt + rTh
				Mu = MathHelper.LogGamma(rX)
				LProbs(i) = Mu - rX1 - Lmu
			End If
		Next

		For Row = 1 To d.Mdl(0).NumRows.Total
			If (Row Mod 10) = 0 Then ProgressReporter.DoEvents()

			If _linesOnPage = 0 Then
				Report.TitleRuler = _rulers(9)
				ProgressReporter.DoEvents()
				ReportPrinter.WriteTitleBlock(Report)

				ReportPrinter.ApplyTabStops(_rulers(9), Report)

				ReportPrinter.ApplyFormatting(Report, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1072047) & ValueFormatter.FormatValue(d.Exposure, NumberFormats(7)), 0, Report)
				ReportPrinter.WriteBlankLine(Report)
				ReportPrinter.WriteRow("", 0, StringTable.GetString(180489), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, Report)
				ReportPrinter.WriteRow("", 0, StringTable.GetString(654168), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, Report)

				' The header row shows the first five entries of d.ECnt. Slots past d.NumECnts
				' keep the value ReDim leaves.
				ReDim _rowValues(5)
				For i = 1 To 5
					If i <= d.NumECnts Then _rowValues(i) = d.ECnt(i)
				Next
				ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(942393), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, Report)

				ReportPrinter.ApplyFormatting(Report, 0, 0)
			End If
			_linesOnPage += 1

			ReDim _rowValues(7)
			With ResultRows(Row)
				_rowValues(1) = .Status
				Z = .Upper
				' A nonpositive Upper is replaced by 1, which keeps the divisions for the expected
				' value Ez and the mean Oz defined.
				If Z <= 0 Then Z = 1
				Ez = .Median / Z * d.Exposure
				_rowValues(2) = ValueFormatter.FormatNumber(ColumnWidth, Ez, NumberFormats(9))

				Oz = .Gamma / Z * d.Exposure
				' If Oz is not positive, every count cell in this row stays at its ReDim value.
				If Oz > 0.0 Then
					LogIt = Math.Log(Oz)
					For i = 1 To 5
						L = -1.7E+308
						If i <= d.NumECnts Then
							Zcnt = d.ECnt(i)
							' A zero count uses the zero-inflated zero probability Threshold + (1
							' − Threshold)·(rTh/(rTh+Oz))^rTh. With rTh 2, Oz 2 and Threshold 0.2,
							' this is 0.2 + 0.8·0.25 = 0.4.
							If Zcnt = 0.0 Then
								LL = LProbs(i)
								If rTh + Oz > 0.0 Then
									S = rTh / (rTh + Oz)
									If S > 0.0 Then
										LL = .Threshold + (1.0 - .Threshold) * S ^ rTh
										_rowValues(i + 2) = ValueFormatter.FormatValue(LL, NumberFormats(5))
									End If
								End If
							Else
								S = LProbs(i)
								If rTh + Oz > 0.0 Then
									LL = rTh / (rTh + Oz)
									LogIt = Oz / (rTh + Oz)
									If LL > 0.0 And LogIt > 0.0 Then
										' The log probability is rTh·ln(rTh/(rTh+Oz)) +
										' k·ln(Oz/(rTh+Oz)) plus the stored coefficient. For k =
										' 1, rTh 2 and Oz 2, that is 3·ln 0.5 + ln 2 = ln 0.25,
										' which scaled by 1 − 0.2 prints 0.2.
										Mu = rTh * Math.Log(LL) + Zcnt * Math.Log(LogIt)
										Mu += LProbs(i)
										' Only log values at or below e (about 2.718) are
										' exponentiated and printed. Larger values leave the cell
										' empty.
										If Mu <= tRtr Then
											L = Math.Exp(Mu) * (1.0 - .Threshold)
											_rowValues(i + 2) = ValueFormatter.FormatValue(L, NumberFormats(5))
										End If
									End If
								End If
							End If
						End If
					Next
				End If
			End With
			' Seven columns are written: the status, the expected value, and the five count
			' probabilities.
			ReportPrinter.WriteRow(_rowValues(1), CellSpacing, _rowValues(2), CellSpacing, _rowValues(3), CellSpacing, _rowValues(4), CellSpacing, _rowValues(5), CellSpacing, _rowValues(6), CellSpacing, _rowValues(7), CellSpacing, Report)

			If _linesOnPage = ReportSettings.PageLayout.PageLimit Or Row = d.Mdl(0).NumRows.Total Then
				_linesOnPage = 0
			End If
		Next

		ReportPrinter.WriteSectionBreaks(Report)
	End Sub
End Class
End Namespace
