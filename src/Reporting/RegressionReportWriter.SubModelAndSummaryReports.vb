' Writes two paged table sections from regression summary data and the per-row records in the
' shared _dataRows array. The sub-model section gives, for each row, the negative binomial
' probability of each of up to five observed counts. The summary section lists each row's
' statistics. Both sections share the class-level RowsOnPage counter, the RowValues buffer,
' Document and _rulers, and they print a header block whenever RowsOnPage is zero. A helper
' computes a cube-root-style statistic from a size parameter and two values.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReportWriter

#Region " Variables "

#End Region

#Region " Main Subroutines "

	Private Sub WriteSubModelReport(ByRef A As FENBEFEN.NBRegSumType, ByRef B As FENBEFEN.NBSubModelType)

		' A section with more rows than MaxRows is skipped entirely, before any section entry is
		' added or the output width changes.
		If (A.NumRows.Total > ReportSettings.MaxRows) Then Return
		ReportSettings.PageLayout.OutputWidth = 6 + A.NumRows.Total

		RowsOnPage = 0

		Dim I As Integer
		ReportPrinter.AddSectionEntry(14, 14, SectionIndex, Sections)

		' Euler's number
		Dim E As Double = System.Math.Exp(1)

		Document.FirstSectionTitle = 1

		' Beta(0) acts as the dispersion and R as its reciprocal, the negative binomial size. A
		' zero dispersion falls back to R = 1 instead of dividing by zero.
		Dim Alpha As Double = B.Beta(0)
		Dim R As Double
		If Alpha = 0 Then
			R = 1
		Else
			R = 1 / Alpha
		End If

		Dim TopLess1 As Double = MathHelper.LogGamma(R)

		' Create the log(Choose( ... ) values.
		Dim Tij(A.NumECnts) As Double
		Dim Tj As Double = MathHelper.LogGamma(R)
		Dim Ni As Double
		Dim NiLess1 As Double
		' Tij(I) is the log of Gamma(Ni+R) / (Ni! * Gamma(R)), the count coefficient. With R = 1
		' and Ni = 0 or 1, it is 0.
		For I = 1 To A.NumECnts
			Ni = A.ECnt(I)
			NiLess1 = MathHelper.LogGamma(Ni + 1)
			Dim TopR As Double = MathHelper.LogGamma(Ni + R)
			Tij(I) = TopR - NiLess1 - Tj
		Next I

		Dim J As Integer
		For J = 1 To A.NumRows.Total
			If (J Mod 10) = 0 Then ProgressReporter.DoEvents()
			Dim Y As Double
			Dim Tn As Double
			Dim L As Integer
			If RowsOnPage = 0 Then
				Document.TitleRuler = _rulers(9)
				ProgressReporter.DoEvents()
				ReportPrinter.WriteTitleBlock(Document)
				ReportPrinter.ApplyTabStops(_rulers(9), Document)
				ReportPrinter.ApplyFormatting(Document, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1072047) & ValueFormatter.FormatValue(A.Exposure, NumberFormats(7)), 0, Document)
				ReportPrinter.WriteBlankLine(Document)
				ReportPrinter.WriteRow("", 0, StringTable.GetString(180489), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, Document)
				ReportPrinter.WriteRow("", 0, StringTable.GetString(654168), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, Document)
				' The ReDim clears any values left from the previous page, so header cells past
				' NumECnts print empty.
				ReDim RowValues(5)
				For L = 1 To 5
					If L <= A.NumECnts Then RowValues(L) = A.ECnt(L)
				Next L
				ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(942393), 0, RowValues(1), 0, RowValues(2), 0, RowValues(3), 0, RowValues(4), 0, RowValues(5), 0, Document)
				ReportPrinter.ApplyFormatting(Document, 0, 0)
			End If


			RowsOnPage = RowsOnPage + 1
			ReDim RowValues(7)
			With _dataRows(J)
				RowValues(1) = .Hold

				Dim Amn As Double = .Nij
				' A zero or negative Nij is treated as 1, so the mean U becomes Sum times
				' Exposure.
				If Amn <= 0 Then Amn = 1
				Dim U As Double = .Sum / Amn * A.Exposure
				RowValues(2) = ValueFormatter.FormatNumber(BlankValue, U, NumberFormats(9))

				If U > 0 Then

					Dim LogU As Double = System.Math.Log(U)
					For I = 1 To 5
						Y = -1.7E+308

						If I <= A.NumECnts Then
							Ni = A.ECnt(I)
							Tn = Tij(I)
							Dim RpU As Double = R + U
							If RpU > 0 Then
								Dim A1 As Double = R / RpU
								Dim B1 As Double = U / RpU
								If (A1 > 0) And (B1 > 0) Then
									' LL is the log probability of count Ni under a negative
									' binomial with size R and mean U. For example, with R = 1 and
									' U = 1, Ni = 0 gives ln 0.5 and Y = 0.5, and Ni = 1 gives 2
									' ln 0.5 and Y = 0.25.
									Dim LL As Double = R * System.Math.Log(A1) + Ni * System.Math.Log(B1)
									LL = LL + Tij(I)
									If LL <= E Then
										Y = System.Math.Exp(LL)
										RowValues(I + 2) = ValueFormatter.FormatValue(Y, NumberFormats(5))
									End If
								End If
							End If
						End If

					Next I
				End If
				ReportPrinter.WriteRow(RowValues(1), ColumnGap, RowValues(2), ColumnGap, RowValues(3), ColumnGap, RowValues(4), ColumnGap, RowValues(5), ColumnGap, RowValues(6), ColumnGap, RowValues(7), ColumnGap, Document)

			End With

			' Resetting the counter at the page limit or on the last row makes the next row start
			' a new page with its own header.
			If ((RowsOnPage = ReportSettings.PageLayout.PageLimit) Or (J = A.NumRows.Total)) Then RowsOnPage = 0

		Next J

		ReportPrinter.WriteSectionBreaks(Document)

	End Sub


	Private Sub WriteSummaryReport(ByRef A As FENBEFEN.NBRegSumType)

		If (A.NumRows.Total > ReportSettings.MaxRows) Then Return
		ReportSettings.PageLayout.OutputWidth = 6 + A.NumRows.Total

		RowsOnPage = 0

		Dim I As Integer
		ReportPrinter.AddSectionEntry(8, 8, SectionIndex, Sections)

		Document.FirstSectionTitle = 1

		' Every row writes seven columns straight from its record with no derived values. Progress
		' is yielded every tenth row and whenever a header is printed.
		For I = 1 To A.NumRows.Total

			If (I Mod 10) = 0 Then ProgressReporter.DoEvents()
			If RowsOnPage = 0 Then
				Document.TitleRuler = _rulers(9)
				ProgressReporter.DoEvents()
				ReportPrinter.WriteTitleBlock(Document)
				ReportPrinter.ApplyTabStops(_rulers(9), Document)
				ReportPrinter.ApplyFormatting(Document, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(960361), 0, Document)
				ReportPrinter.WriteBlankLine(Document)
				ReportPrinter.WriteRow("", 0, A.YName, 0, StringTable.GetString(568862), 0, StringTable.GetString(1072150), 0, StringTable.GetString(803074), 0, StringTable.GetString(1072157), 0, A.TName, 0, Document)
				ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(1072033), 0, StringTable.GetString(340963), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(1072040), 0, Document)
				ReportPrinter.ApplyFormatting(Document, 0, 0)
			End If

			RowsOnPage = RowsOnPage + 1
			ReDim RowValues(7)
			With _dataRows(I)
				RowValues(1) = .Hold

				RowValues(2) = ValueFormatter.FormatValue(.AvgY, NumberFormats(7))
				RowValues(3) = ValueFormatter.FormatNumber(BlankValue, .Sum, NumberFormats(9))
				RowValues(4) = ValueFormatter.FormatNumber(BlankValue, .ny, NumberFormats(2))
				RowValues(5) = ValueFormatter.FormatNumber(BlankValue, .Ybar, NumberFormats(10))
				RowValues(6) = ValueFormatter.FormatNumber(BlankValue, .Syn, NumberFormats(10))
				RowValues(7) = ValueFormatter.FormatValue(.Nij, NumberFormats(8))

				ReportPrinter.WriteRow(RowValues(1), ColumnGap, RowValues(2), ColumnGap, RowValues(3), ColumnGap, RowValues(4), ColumnGap, RowValues(5), ColumnGap, RowValues(6), ColumnGap, RowValues(7), ColumnGap, Document)

			End With

			' This uses the same paging rule as the sub-model report, so both sections break pages
			' at PageLimit rows.
			If ((RowsOnPage = ReportSettings.PageLayout.PageLimit) Or (I = A.NumRows.Total)) Then RowsOnPage = 0

		Next I

		ReportPrinter.WriteSectionBreaks(Document)

	End Sub


#End Region

#Region " Supporting Subroutines "

	Private Function ComputeCubeRootStatistic(ByVal R As Double, ByVal A As Double, ByVal U As Double) As Double

		Dim A1, B1, PHat2, PHat As Double

		' The value -1.7E+308 is the result for a negative A, or for a zero denominator.
		Dim MLE As Double = -1.7E+308

		If A < 0 Then Return MLE

		Dim TwoThirds As Double = 2 / 3
		' Absolute values are taken before the 2/3 powers, so a negative base never reaches Pow.
		A1 = System.Math.Pow(System.Math.Abs(1 + R * U), TwoThirds)
		B1 = System.Math.Pow(System.Math.Abs(1 + R * A), TwoThirds)
		PHat2 = System.Math.Pow(System.Math.Abs(U), TwoThirds)
		PHat = System.Math.Pow(System.Math.Abs(A), TwoThirds)


		' Do Terms.
		If R = 0 Then
			' Top
			Dim top As Double = (3 * (PHat2 - PHat))

			' Bottom
			Dim bot As Double = System.Math.Abs(A)
			' When R is 0, the statistic is 3(U^(2/3) - A^(2/3)) / (2|A|^(1/6)). For example, A =
			' 1 and U = 8 give 9 / 2 = 4.5, while A = 0 returns the sentinel.
			If bot > 0 Then bot = 2 * System.Math.Pow(bot, (1 / 6))
			If bot > 0 Then MLE = top / bot
		Else
			' Top
			Dim Top As Double = (3 / R * (A1 - B1) + 3 * (PHat2 - PHat))

			' Bottom
			Dim Bot As Double = System.Math.Abs(R * A * A + A)
			' The denominator uses |R*A*A + A|, which reduces to |A| when R is 0. It is zero when
			' A is 0 or A = -1/R, and the sentinel is returned in those cases.
			If Bot > 0 Then Bot = 2 * System.Math.Pow(Bot, (1 / 6))
			If Bot > 0 Then MLE = Top / Bot
		End If
		Return MLE
	End Function


#End Region

End Class
End Namespace
