' Builds the tabular sections of a sample-statistics report on ReportTable and computes
' distribution-shape tests for one item. FillReportTable turns CountMatrix into a pairwise matrix
' that is printed through MatrixPrinter. WriteDataRows prints one summary row per item and calls
' WriteReportHeaders whenever NeedsNewSection is set. ComputeDistributionStats fills class-level
' result fields for the item at RowIndex. These methods share class fields rather than parameters:
' CountMatrix with its index-0 row and column entries, _itemCount, the label arrays and RowIndex.
Namespace Reporting
Partial Friend NotInheritable Class SampleStatistics

#Region " Code Detection "

	Private Sub FillReportTable()
		ReportSettings.PageLayout.OutputWidth = 4 + _itemCount

		MatrixPrinter.ResetPrintType(MaterialPrintType)
		MaterialPrintType.Page = ReportTable.Ptt

		Dim Ttl, x As Integer
		' Setting45 = 1 selects the count form with section and title 19; any other value selects
		' the percentage form with section and title 20. Ttl and x hold the same number in each
		' branch, so their order in the AddSectionEntry call makes no difference.
		If Setting45 = 1 Then
			Ttl = 19
			x = 19
			ReportPrinter.AddSectionEntry(Ttl, x, LayoutId, SectionLists)
			MaterialPrintType.SectionTitle = _labels(19)
			For LoopIndex = 1 To 7
				MaterialPrintType.ColFormat(LoopIndex) = StringTable.GetString(920134)
			Next
		Else
			x = 20
			Ttl = 20
			ReportPrinter.AddSectionEntry(x, Ttl, LayoutId, SectionLists)
			MaterialPrintType.SectionTitle = _labels(20)
			For LoopIndex = 1 To 7
				MaterialPrintType.ColFormat(LoopIndex) = StringTable.GetString(907501)
			Next
		End If

		MaterialPrintType.Dbl = ColumnOffset ' Just use dbl as default value
		MaterialPrintType.NumHeaders = 1
		MaterialPrintType.BoldHeaders = True
		MaterialPrintType.UnderlineHeaders = True
		MaterialPrintType.MatFormat = 1
		MaterialPrintType.NumRows = _itemCount
		MaterialPrintType.NumColumns = _itemCount
		MaterialPrintType.MaxRows = ReportSettings.PageLayout.PageLimit ' MaxRows
		MaterialPrintType.BoldRowLabels = True
		MaterialPrintType.MaxColumns = 6 ' MaxCols
		MaterialPrintType.LabelRuler = Rulers(8)
		MaterialPrintType.DataRuler = Rulers(8)

		' The bounds are upper indices, so the array spans 0 to _itemCount both ways; the loops
		' fill only 1 to _itemCount, and index 0 stays zero.
		ReportMatrix = New Double(_itemCount, _itemCount) {}

		' Compute probabilities with or without margins
		If Setting45 = 1 Then

			' Each item's total is CountMatrix(k, 0) + CountMatrix(0, k). An off-diagonal cell is
			' the smaller of the two totals minus the pair's joint count, and the diagonal is
			' MatchCount minus the item's own count. Setting05 and Setting06 are not declared
			' here, so these loops overwrite shared fields.
			For ItemIndex = 1 To _itemCount
				For Setting07 = 1 To _itemCount

					If ItemIndex = Setting07 Then
						ReportMatrix(ItemIndex, Setting07) = MatchCount - CountMatrix(ItemIndex, Setting07)
					Else
						Setting06 = CountMatrix(Setting07, 0) + CountMatrix(0, Setting07)
						Setting05 = CountMatrix(ItemIndex, 0) + CountMatrix(0, ItemIndex)
						If Setting05 > Setting06 Then Setting05 = Setting06
						ReportMatrix(ItemIndex, Setting07) = Setting05 - CountMatrix(ItemIndex, Setting07)

					End If
				Next
			Next

			' Ttl is reset to 0 before printing, so the section number used above is not what
			' PrintMatrix receives.
			Ttl = 0
			MatrixPrinter.PrintMatrix(Ttl, MaterialPrintType, ReportMatrix, Labels, Labels, Labels, ReportTable)

		Else

			' Each cell is 100 minus the joint count as a percent of the smaller total. For
			' example, totals 10 and 6 with a joint count of 3 give 100 - 100 * 3 / 6 = 50. When
			' the smaller total is 0, the cell is skipped and keeps 0, which avoids division by
			' zero.
			For ItemIndex = 1 To _itemCount
				For Setting07 = 1 To _itemCount

					Setting06 = CountMatrix(Setting07, 0) + CountMatrix(0, Setting07)
					Setting05 = CountMatrix(ItemIndex, 0) + CountMatrix(0, ItemIndex)
					If Setting05 > Setting06 Then Setting05 = Setting06
					If Setting05 > 0 Then
						ReportMatrix(ItemIndex, Setting07) = 100 - 100 * CountMatrix(ItemIndex, Setting07) / Setting05
					End If
				Next
			Next

			Ttl = 0
			MatrixPrinter.PrintMatrix(Ttl, MaterialPrintType, ReportMatrix, Labels, Labels, Labels, ReportTable)

		End If
		ReportPrinter.WriteBlankLine(ReportTable)

	End Sub

	''' <summary>
	''' Clearing NeedsNewSection at the end stops WriteDataRows from repeating these headers until a
	''' page fills.
	''' </summary>
	Private Sub WriteReportHeaders()
		ReportTable.TitleRuler = Rulers(6)
		ProgressReporter.DoEvents
		ReportPrinter.WriteTitleBlock(ReportTable)
		ReportPrinter.ApplyTabStops(Rulers(1), ReportTable)
		ReportPrinter.ApplyFormatting(ReportTable, 1, 1)
		ReportPrinter.WriteSectionTitle(_labels(21), 0, ReportTable)
		ReportPrinter.ApplyTabStops(Rulers(4), ReportTable)
		ReportPrinter.ApplyFormatting(ReportTable, 1, 1)

		' The empty strings hold column positions, so both header lines span the same eight
		' columns that WriteDataRows prints.
		ReportPrinter.WriteRow(_labels(25), 0, "", 0, _labels(22), 0, _labels(23), 0, "", 0, "", 0, "", 0, _labels(31), 0, ReportTable)

		ReportPrinter.WriteRow(_labels(26), 0, _labels(24), 0, _labels(18), 0, _labels(18), 0, _labels(27), 0, _labels(28), 0, _labels(29), 0, _labels(30), 0, ReportTable)
		ReportPrinter.ApplyFormatting(ReportTable, 0, 0)

		NeedsNewSection = 0
	End Sub

#End Region

#Region " Main Process "

	Private Sub WriteDataRows()
		Dim Ttl, x As Integer
		Ttl = 21
		x = 21
		ReportPrinter.AddSectionEntry(Ttl, x, LayoutId, SectionLists)
		' NeedsNewSection starts at 1 so the headers are written before the first row.
		ReportSettings.PageLayout.OutputWidth = 10
		NeedsNewSection = 1
		ReportTable.FirstSectionTitle = 1

		For RowIndex = 1 To _itemCount

			If NeedsNewSection = 1 Then

				' Create Title and Set
				WriteReportHeaders()

			End If

			' A fresh nine-slot array is built for each row, and slot 0 is never used.
			Extras = New Object(8) {}

			Extras(2) = Left(Labels(RowIndex), 20)
			' The first column shows _labels(32) when RankMatrix has a positive column-0 entry for
			' the row, and _labels(33) otherwise.
			If RankMatrix(RowIndex, 0) > 0 Then
				Extras(1) = _labels(32)
			Else
				Extras(1) = _labels(33)
			End If
			Extras(3) = CountMatrix(RowIndex, 0)
			Extras(4) = CountMatrix(0, RowIndex)
			Extras(5) = MinByRow(RowIndex)
			Extras(6) = MaxByRow(RowIndex)
			Extras(7) = SumByRow(RowIndex)
			Extras(8) = Vector10(RowIndex)
			' The two text columns use offset 0, and the six numeric columns use ColumnOffset.
			ReportPrinter.WriteRow(Extras(1), 0, Extras(2), 0, _
						Extras(3), ColumnOffset, Extras(4), ColumnOffset, _
						Extras(5), ColumnOffset, Extras(6), ColumnOffset, _
						Extras(7), ColumnOffset, Extras(8), ColumnOffset, _
						ReportTable)

			' Reaching the page limit sets the flag, so the headers are repeated before the next
			' row is written.
			If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
				' New Page
				NeedsNewSection = 1
			End If
		Next

		ReportPrinter.WriteBlankLine(ReportTable)
	End Sub

	''' <summary>
	''' Reads RowIndex as the caller left it, so that field must name the item first. Vector10
	''' serves as the standard deviation. The method runs the D'Agostino skewness test and the
	''' Anscombe–Glynn kurtosis test, then sums the two squared Z values into ChiSquareValue.
	''' </summary>
	Private Sub ComputeDistributionStats()
		SampleSize = CountMatrix(RowIndex, 0)
		ProgressReporter.DoEvents
		' Eight or more cases keep every (n - 2) and (n - 3) denominator nonzero. The Tolerance
		' check keeps the divisions by powers of Vector10 finite.
		If SampleSize >= 8 And Vector10(RowIndex) > Tolerance Then
			If Math.Abs(Vector11(RowIndex)) < Tolerance Then Vector11(RowIndex) = 0
			' Approx Z Statistic
			MomentEstimate = 0
			' Measure27 scales the third moment into the adjusted skewness G1. StandardError then
			' holds the plain skewness g1 = G1 (n - 2) / sqrt(n (n - 1)), not an error.
			Measure27 = SampleSize / (SampleSize - 1) / (SampleSize - 2)
			MomentEstimate = Vector11(RowIndex) / Vector10(RowIndex) / Vector10(RowIndex) / Vector10(RowIndex) * Measure27
			StandardError = MomentEstimate * (SampleSize - 2) / Math.Sqrt(SampleSize * (SampleSize - 1))
			' SkewnessStatistic is Y, KurtosisStatistic is beta2, Measure23 is W squared,
			' SkewnessScale is delta and Measure21 is alpha. The result is ZScore = delta *
			' asinh(Y / alpha).
			SkewnessStatistic = StandardError * Math.Sqrt((SampleSize + 1) * (SampleSize + 3) / (6 * (SampleSize - 2)))
			KurtosisStatistic = 3 * (SampleSize * SampleSize + 27 * SampleSize - 70) * (SampleSize + 1) * (SampleSize + 3) / ((SampleSize - 2) * (SampleSize + 5) * (SampleSize + 7) * (SampleSize + 9))
			Measure23 = Math.Sqrt(2 * (KurtosisStatistic - 1)) - 1
			SkewnessScale = 1 / Math.Sqrt(Math.Log(Math.Sqrt(Measure23)))
			Measure21 = Math.Sqrt(2 / (Measure23 - 1))
			SkewnessStatistic /= Measure21
			ZScore = SkewnessScale * Math.Log(SkewnessStatistic + Math.Sqrt(SkewnessStatistic * SkewnessStatistic + 1))
			ThresholdValue = 2 * (1 - NormalDistribution.NormalCdf(Math.Abs(ZScore)))

			If Vector12(RowIndex) < Tolerance Then Vector12(RowIndex) = 0
			Measure18 = Vector12(RowIndex) / Vector10(RowIndex) / Vector10(RowIndex) / Vector10(RowIndex) / Vector10(RowIndex)

			' Measure18 becomes the adjusted excess kurtosis G2. Measure16 converts it back to
			' plain kurtosis b2, which is then standardised with its mean Measure15 and variance
			' Measure14.
			Measure27 = SampleSize / (SampleSize - 1) * (SampleSize + 1) / (SampleSize - 2) / (SampleSize - 3)
			Measure17 = 3 * (SampleSize - 1) / (SampleSize - 2) * (SampleSize - 1) / (SampleSize - 3)
			Measure18 = Measure18 * Measure27 - Measure17
			Measure16 = (SampleSize - 2) * (SampleSize - 3) / (SampleSize + 1) / (SampleSize - 1) * Measure18 + 3 * (SampleSize - 1) / (SampleSize + 1)
			Measure15 = 3 * (SampleSize - 1) / (SampleSize + 1)
			Measure14 = 24 * SampleSize * (SampleSize - 2) / (SampleSize + 1) / (SampleSize + 1) * (SampleSize - 3) / (SampleSize + 3) / (SampleSize + 5)
			Measure13 = (Measure16 - Measure15) / Math.Sqrt(Measure14)
			Measure12 = 6 * (SampleSize * SampleSize - 5 * SampleSize + 2) / (SampleSize + 7) / (SampleSize + 9)
			Measure12 *= Math.Sqrt(6 * (SampleSize + 3) * (SampleSize + 5) / (SampleSize - 2) / SampleSize / (SampleSize - 3))
			Measure11 = 6 + 8 / Measure12 * (2 / Measure12 + Math.Sqrt(1 + 4 / (Measure12 * Measure12)))
			Measure10 = (1 - 2 / Measure11) / (1 + Measure13 * Math.Sqrt(2 / (Measure11 - 4)))

			' Math.Pow returns NaN for a negative base with a fractional exponent, so the cube
			' root is taken of the magnitude and the sign is restored.
			Measure10 = Math.Pow(Math.Abs(Measure10), (1.0# / 3)) * Math.Sign(Measure10)
			Measure10 = (1 - 2 / (9 * Measure11) - Measure10) / Math.Sqrt(2 / (9 * Measure11))
			ProbabilityValue = 2 * (1 - NormalDistribution.NormalCdf(Math.Abs(Measure10)))
			ChiSquareValue = Math.Pow(Measure10, 2) + Math.Pow(ZScore, 2)
		Else
			' Insufficient number of cases, set probabilities to one
			ZScore = 0
			ThresholdValue = 1
			StandardError = 0
			Measure16 = 0
			Measure10 = 0
			ProbabilityValue = 1
			ChiSquareValue = 1
		End If

	End Sub

#End Region

End Class
End Namespace
