' Builds three regression report pages: a variance-analysis table with fit statistics, a
' per-variable statistics table, and a matrix of fitted values. All three set the page output
' width, add their entry to SectionList through AddSectionEntry, and then write through
' ReportPrinter or MatrixPrinter using the shared ReportHeader. The first two pages alternate
' ApplyTabStops with ApplyFormatting so that header rows and data rows are styled differently. The
' numbers come from fields this partial class shares, mainly ColumnMeans, ColumnWeights, Results,
' CorrelationMatrix and the index counters.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReportBuilder

	''' <summary>
	''' Splits ColumnWeights(TargetIndex) into an explained part, which is that value times
	''' RSquared, and a remainder, then divides each by its degrees of freedom. Example: weight 100,
	''' RSquared 0.8, MaxIndex 2, ColumnNumber 23, TargetIndex 3 gives 80 and 20, then MeanValue 40
	''' and Variance 20/20 = 1, so Ratio is 40.
	''' </summary>
	Private Sub PrintRegressionTable()
		ReportSettings.PageLayout.OutputWidth = 12
		ReportHeader.TitleRuler = RulerList(6)
		ReportPrinter.WriteTitleBlock(ReportHeader)
		ReportPrinter.ApplyTabStops(RulerList(1), ReportHeader)
		ReportPrinter.ApplyFormatting(ReportHeader, 1, 1)
		ReportHeader.FirstSectionTitle = 1
		ReportPrinter.WriteSectionTitle(Messages(2) + ReportTitle, 0, ReportHeader)
		ReportPrinter.AddSectionEntry(152, 2, TableNumber, SectionList)
		ReportPrinter.ApplyTabStops(RulerList(4), ReportHeader)
		ReportPrinter.ApplyFormatting(ReportHeader, 1, 0)
		ReportPrinter.WriteRow("", 0, "", 0, Messages(163), 0, Messages(18), 0, "", 0, Messages(161), 0, ReportHeader)
		ReportPrinter.ApplyFormatting(ReportHeader, 1, 1)
		ReportPrinter.WriteRow(Messages(10), 0, Messages(17), 0, Messages(164), 0, Messages(165), 0, Messages(33), 0, Messages(28), 0, ReportHeader)
		ReportPrinter.ApplyFormatting(ReportHeader, 0, 0)
		' The mean-correction term is mean squared times WeightTotal, and it is printed with a
		' count of 1, so it fills both the sum column and the mean column.
		SumOfProducts = ColumnMeans(TargetIndex) * ColumnMeans(TargetIndex) * WeightTotal
		ReportPrinter.WriteCells(Messages(32), 0, 1, ZeroValue, SumOfProducts, ZeroValue, SumOfProducts, ZeroValue, ReportHeader)
		SumOfSquares = ColumnWeights(TargetIndex) * Results(CurrentGroup).RSquared
		StdError = ColumnWeights(TargetIndex) - SumOfSquares
		SampleSize = MaxIndex
		DegreesOfFreedom = ColumnNumber - TargetIndex
		Variance = StdError / DegreesOfFreedom
		MeanValue = SumOfSquares / SampleSize
		Ratio = MeanValue / Variance
		' The printed probability is one minus the FCdf result for this F-ratio with
		' SampleSize and DegreesOfFreedom.
		Residual = 1 - NormalDistribution.FCdf(Ratio, SampleSize, DegreesOfFreedom)
		' The coefficient of variation divides by the mean, so it is reported as 0 whenever the
		' mean is within Epsilon of zero.
		If Math.Abs(ColumnMeans(TargetIndex)) > ReportSettings.Epsilon Then
			CoefficientOfVariation = Math.Sqrt(Variance) / ColumnMeans(TargetIndex)
		Else
			CoefficientOfVariation = 0
		End If
		ReportPrinter.WriteRow(Messages(19), 0, MaxIndex, ZeroValue, SumOfSquares, ZeroValue, MeanValue, ZeroValue, ValueFormatter.FormatValue(Ratio, StringTable.GetString(894553)), ZeroValue, ValueFormatter.FormatValue(Residual, StringTable.GetString(892355)), ZeroValue, ReportHeader)
		ReportPrinter.WriteCells(Messages(24), 0, DegreesOfFreedom, ZeroValue, StdError, ZeroValue, Variance, ZeroValue, ReportHeader)
		' The total row divides the whole weight over ColumnNumber - 1 degrees of freedom.
		ReportPrinter.WriteCells(Messages(37), 0, ColumnNumber - 1, ZeroValue, ColumnWeights(TargetIndex), ZeroValue, ColumnWeights(TargetIndex) / (ColumnNumber - 1), ZeroValue, ReportHeader)
		ReportPrinter.WriteBlankLine(ReportHeader)
		ReportPrinter.ApplyTabStops(RulerList(5), ReportHeader)
		ReportPrinter.WriteCells(Messages(39), 0, ColumnMeans(TargetIndex), ZeroValue, ReportHeader)
		ReportPrinter.WriteCells(Messages(38), 0, Math.Sqrt(Variance), ZeroValue, ReportHeader)
		ReportPrinter.WriteCells(Messages(30), 0, ValueFormatter.FormatValue(Results(CurrentGroup).RSquared, FormatSpecs(3)), ZeroValue, ReportHeader)
		ReportPrinter.WriteCells(Messages(40), 0, CoefficientOfVariation, ZeroValue, ReportHeader)
		' Optional notes are printed only when they are non-empty.
		If TitleSuffix <> "" Then ReportPrinter.WriteCells(TitleSuffix, 0, ReportHeader)
		If ExtraNote <> "" Then ReportPrinter.WriteCells(ExtraNote, 0, ReportHeader)
		ReportPrinter.WriteBlankLine(ReportHeader)
	End Sub


	''' <summary>
	''' Writes one row for each variable from 1 to TargetIndex, so the output width grows with
	''' TargetIndex.
	''' </summary>
	Private Sub WriteStatisticsPage()
		ReportSettings.PageLayout.OutputWidth = 4 + TargetIndex
		ReportHeader.TitleRuler = RulerList(6)
		ReportPrinter.WriteTitleBlock(ReportHeader)
		ReportPrinter.ApplyTabStops(RulerList(1), ReportHeader)
		ReportPrinter.ApplyFormatting(ReportHeader, 1, 1)
		ReportHeader.FirstSectionTitle = 1
		ReportPrinter.WriteSectionTitle(Messages(6), 0, ReportHeader)
		ReportPrinter.AddSectionEntry(144, 6, TableNumber, SectionList)
		ReportPrinter.ApplyTabStops(RulerList(8), ReportHeader)
		ReportPrinter.ApplyFormatting(ReportHeader, 1, 0)
		ReportPrinter.WriteCells("", 0, "", 0, "", 0, Messages(23), 0, ReportHeader)
		ReportPrinter.ApplyFormatting(ReportHeader, 1, 1)
		ReportPrinter.WriteRow(Messages(7), 0, Messages(9), 0, Messages(18), 0, Messages(20), 0, Messages(168), 0, Messages(169), 0, ReportHeader)
		ReportPrinter.ApplyFormatting(ReportHeader, 0, 0)
		For RowCursor = 1 To TargetIndex
			' MapToBlockIndex turns the diagonal position (RowCursor, RowCursor) into the RowIndex
			' and ColumnIndex used to read CorrelationMatrix.
			Global.Reporting.MatrixPrinter.MapToBlockIndex(RowCursor, RowCursor, RowIndex, ColumnIndex)
			' This value close to the most negative Double is kept when the diagonal entry is not
			' positive or ColumnNumber is at most 1. Otherwise it becomes sqrt(entry /
			' (ColumnNumber - 1)); for example, an entry of 36 with ColumnNumber 10 gives 2.
			MinimumValue = -1.7e+308
			If CorrelationMatrix(RowIndex, ColumnIndex) > 0 And ColumnNumber > 1 Then MinimumValue = Math.Sqrt(CorrelationMatrix(RowIndex, ColumnIndex) / (ColumnNumber - 1))
			ReportPrinter.WriteRow(GroupNames(RowCursor), 0, ColumnNumber, ZeroValue, ColumnMeans(RowCursor), ZeroValue, MinimumValue, ZeroValue, LowerBounds(RowCursor), ZeroValue, UpperBounds(RowCursor), ZeroValue, ReportHeader)
		Next
		ReportPrinter.WriteBlankLine(ReportHeader)
	End Sub


	''' <summary>
	''' Prints Results(0) through Results(CountPlots) as 1 + CountPlots rows against MaxIndex factor
	''' columns. At most 6 columns go in each block, which is why exactly 6 column formats are set.
	''' </summary>
	Private Sub PrintWeightTable()
		ReportPrinter.AddSectionEntry(115, 115, TableNumber, SectionList)
		ReportSettings.PageLayout.OutputWidth = 4 + CountPlots
		Global.Reporting.MatrixPrinter.ResetPrintType(MatrixPrinter)
		MatrixPrinter.Page = ReportHeader.Ptt
		MatrixPrinter.SectionTitle = Messages(115)
		MatrixPrinter.Dbl = ZeroValue
		For RowCursor = 1 To 6
			MatrixPrinter.ColFormat(RowCursor) = FormatSpecs(1)
		Next
		MatrixPrinter.NumHeaders = 1
		MatrixPrinter.BoldHeaders = -1
		MatrixPrinter.UnderlineHeaders = -1
		MatrixPrinter.MatFormat = 1
		MatrixPrinter.NumRows = 1 + CountPlots
		MatrixPrinter.NumColumns = MaxIndex
		MatrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
		ProgressReporter.DoEvents()
		MatrixPrinter.MaxColumns = 6
		MatrixPrinter.LabelRuler = RulerList(2)
		MatrixPrinter.DataRuler = RulerList(2)
		MatrixPrinter.CornerText1 = StringTable.GetString(1246128)
		' TextRow is 1-based, so TextRow(i) labels Results(i - 1).
		ReDim TextRow(1 + CountPlots)
		For RowCursor = 1 To 1 + CountPlots
			PreviousIndex = RowCursor - 1
			' Values of at least 1e-8, or exactly 0, are formatted. Tiny or negative values are
			' stored without formatting.
			If Results(PreviousIndex).CurrentRow >= 0.00000001 Or Results(PreviousIndex).CurrentRow = 0 Then
				TextRow(RowCursor) = ValueFormatter.FormatValue(Results(PreviousIndex).CurrentRow, FormatSpecs(2))
			Else
				TextRow(RowCursor) = Results(PreviousIndex).CurrentRow
			End If
		Next
		ReDim TableRowLabels(MaxIndex)
		For RowCursor = 1 To MaxIndex
			' Column labels reach the factor names through MapIndex rather than by direct
			' position.
			TableRowLabels(RowCursor) = Factors(MapIndex(RowCursor)).VarName
		Next
		ReDim TableValues(1 + CountPlots, MaxIndex)
		For MatrixRowIndex = 1 To 1 + CountPlots
			For RowCursor = 1 To MaxIndex
				TableValues(MatrixRowIndex, RowCursor) = Results(MatrixRowIndex - 1).Fitted(RowCursor)
			Next
		Next
		Global.Reporting.MatrixPrinter.PrintMatrix(0, MatrixPrinter, TableValues, TextRow, TableRowLabels, GroupNames, ReportHeader)
		' Zeroes the values after printing while keeping the array dimensions.
		Array.Clear(TableValues, 0, TableValues.Length)
	End Sub

End Class
End Namespace
