' Builds the comparison section of a break table from the counts held in InputGrid. ExportGrid
' works out the row and column range to read, counts the rows and columns in that range whose sums
' are zero, and copies the data and its titles into new arrays. It passes those arrays to the
' Calculate method of each of the three style objects. WriteReport then reads the IsBusy flag that
' ExportGrid leaves and the values on those style objects. When the flag is set it prints a
' six-column table with one row per style; otherwise it prints a single message line.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
Partial Friend NotInheritable Class BreakTableBuilder
#Region "All Code"

	Private Sub WriteReport()
		' Print comparisons
		If IsBusy Then
			' The output width depends on whether the comparison grid or only the message line
			' will be printed.
			ReportSettings.PageLayout.OutputWidth = 13
		Else
			ReportSettings.PageLayout.OutputWidth = 6
		End If

		' The title block and section heading use ruler 1 and formatting 1,1, and formatting is
		' reset to 0,0 before the body text.
		Header.TitleRuler = _rulers(1)
		ReportPrinter.WriteTitleBlock(Header)
		ReportPrinter.ApplyFormatting(Header, 1, 1)
		ReportPrinter.ApplyTabStops(_rulers(1), Header)
		Header.FirstSectionTitle = 1
		ReportPrinter.WriteSectionTitle(StringTable.GetString(1339499), SectionTreeTitle, 0, Header)
		Header.Color = ReportSettings.SectionColor
		' The coloured cell is written only when ShowSectionColor is nonzero, and Color is cleared
		' afterwards so later writes are not coloured.
		If ReportSettings.ShowSectionColor <> 0 Then
			ReportPrinter.WriteCells(StringTable.GetString(37189) & SectionTreeTitle & StringTable.GetString(36888), 0, Header)
		End If
		Header.Color = Nothing
		ReportPrinter.ApplyFormatting(Header, 0, 0)

		If IsBusy Then
			ReportPrinter.WriteCells(StringTable.GetString(1339544), 0, Header)
			ReportPrinter.WriteCells(StringTable.GetString(1339571), 0, Header)
			ReportPrinter.WriteCells(StringTable.GetString(1339622), 0, Header)
			' Ruler 15 gives the tab stops for the six-column rows, and the three header rows are
			' written with formatting 1,0.
			ReportPrinter.ApplyTabStops(_rulers(15), Header)
			ReportPrinter.ApplyFormatting(Header, 1, 0)
			ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(553478), 0, StringTable.GetString(811881), 0, StringTable.GetString(50054), 0, StringTable.GetString(882732), 0, StringTable.GetString(1339673), 0, Header)
			ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(553478), 0, StringTable.GetString(804524), 0, StringTable.GetString(50054), 0, StringTable.GetString(1339692), 0, StringTable.GetString(1339692), 0, Header)
			ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(340963), 0, StringTable.GetString(1339711), 0, StringTable.GetString(387208), 0, StringTable.GetString(1339732), 0, StringTable.GetString(1339732), 0, Header)
			ReportPrinter.ApplyFormatting(Header, 0, 0)

			' _rowValues is reused for all three rows; index 0 stays unused and indices 1 to 6 map
			' to the six columns. Statistic columns are formatted with Suffix, the parameter with
			' Source, and both probabilities with Category. Value cells pass DoubleFlag, while the
			' label cell passes 0.
			ReDim _rowValues(6)
			_rowValues(1) = StringTable.GetString(1339002)
			_rowValues(2) = ValueFormatter.FormatValue(PrimaryStyle.Statistic, Suffix)
			_rowValues(3) = ValueFormatter.FormatValue(PrimaryStyle.Statistic2, Suffix)
			_rowValues(4) = ValueFormatter.FormatValue(PrimaryStyle.Parameter, Source)
			_rowValues(5) = ValueFormatter.FormatValue(PrimaryStyle.Probability, Category)
			_rowValues(6) = ValueFormatter.FormatValue(PrimaryStyle.Probability2, Category)
			ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag, _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, _rowValues(6), DoubleFlag, Header)

			' This row has the same column layout as the row above, filled from SecondaryStyle.
			_rowValues(1) = StringTable.GetString(1339013)
			_rowValues(2) = ValueFormatter.FormatValue(SecondaryStyle.Statistic, Suffix)
			_rowValues(3) = ValueFormatter.FormatValue(SecondaryStyle.Statistic2, Suffix)
			_rowValues(4) = ValueFormatter.FormatValue(SecondaryStyle.Parameter, Source)
			_rowValues(5) = ValueFormatter.FormatValue(SecondaryStyle.Probability, Category)
			_rowValues(6) = ValueFormatter.FormatValue(SecondaryStyle.Probability2, Category)
			ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag, _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, _rowValues(6), DoubleFlag, Header)

			' This row has the same column layout again, filled from TertiaryStyle.
			_rowValues(1) = StringTable.GetString(1339060)
			_rowValues(2) = ValueFormatter.FormatValue(TertiaryStyle.Statistic, Suffix)
			_rowValues(3) = ValueFormatter.FormatValue(TertiaryStyle.Statistic2, Suffix)
			_rowValues(4) = ValueFormatter.FormatValue(TertiaryStyle.Parameter, Source)
			_rowValues(5) = ValueFormatter.FormatValue(TertiaryStyle.Probability, Category)
			_rowValues(6) = ValueFormatter.FormatValue(TertiaryStyle.Probability2, Category)
			ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag, _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, _rowValues(6), DoubleFlag, Header)
		Else
			ReportPrinter.WriteBlankLine(Header)
			ReportPrinter.WriteCells(StringTable.GetString(1339751), 0, Header)
		End If
		ReportPrinter.WriteSectionBreaks(Header)
	End Sub

	Private Sub ExportGrid()
		' With LastColumn 4 and RowTotal 4, Rank and Order are both 3, so IsBusy starts True; a
		' positive corner total later replaces this value.
		Rank = LastColumn - 1
		Order = RowTotal - 1
		If Order = Rank Then
			IsBusy = True
		Else
			IsBusy = False
		End If
		[Step] = 0
		Group = 0

		' The range skips LineCount leading rows and Repeat leading columns. With both set to
		' zero, the rows run from 1 to Order, reading InputGrid rows 2 onward, and the columns run
		' from 1 to Rank.
		[Variant] = 1 + LineCount
		Stage = 1 + Repeat

		' COUNT # CATEGORIES
		' Count categories for x variable (rows)
		For i As Integer = [Variant] To Order
			' Offset is reset for each row, and Group counts the rows whose sum across the column
			' range is zero.
			Offset = 0
			For j As Integer = Stage To Rank
				Offset += InputGrid(i + 1, j + 1 - 1)
			Next j

			If Offset = 0 Then
				' Not valid, so don't include it in count
				Group += 1
			End If
		Next i

		' Count categories for y variable (columns)
		For j As Integer = Stage To Rank
			' This mirrors the row pass: Step counts the columns whose sum down the row range is
			' zero.
			Offset = 0
			For i As Integer = [Variant] To Order
				Offset += InputGrid(i + 1, j + 1 - 1)
			Next i

			If Offset = 0 Then
				' Not valid, so don't include it in count
				[Step] += 1
			End If
		Next j

		' Is there data (general check)? Check bottom-right corner
		Weight = InputGrid(RowTotal + 1, LastColumn + 1 - 1)
		' The cell at row RowTotal + 1, column LastColumn holds the grid total; when it is zero or
		' negative, nothing is passed to the styles.
		If Weight > 0 Then
			' Dimension data, first for tables
			Dim xPlotData(Order, Rank) As Double
			' The arrays are sized from 0 but filled from index 1, so iTempRow and iTempCol end up
			' as the counts actually used. For example, Variant 2 with Order 3 gives iTempRow 2.
			Dim xPlotTitles(Order) As String
			Dim yPlotTitles(Rank) As String
			Dim iTempRow As Integer = 0
			Dim iTempCol As Integer = 0

			For i As Integer = [Variant] To Order
				iTempRow += 1
				iTempCol = 0
				' For tables
				Dim titleArgs As Object() = {InputGrid(i + 1, 0)}
				' copyBack lets the late-bound call return a changed argument, which is then
				' written back into the row label cell.
				Dim copyBack As Boolean() = {True}
				Dim title As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), titleArgs, Nothing, Nothing, copyBack)
				If copyBack(0) Then InputGrid(i + 1, 0) = titleArgs(0)
				xPlotTitles(iTempRow) = CStr(title)

				' Column titles are built only on the first row pass, joining header rows 0 and 1
				' with a separator when row 0 is not empty.
				For j As Integer = Stage To Rank
					iTempCol += 1
					' Fill data array
					xPlotData(iTempRow, iTempCol) = InputGrid(i + 1, j + 1 - 1)
					' For table
					If i = [Variant] Then yPlotTitles(iTempCol) = CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {If(InputGrid(0, j) <> "", InputGrid(0, j) & StringTable.GetString(50054), "") & InputGrid(1, j)}, Nothing, Nothing, Nothing))
				Next j
			Next i

			' All three styles receive the same arrays, and each call replaces IsBusy, so
			' WriteReport reads the tertiary result.
			IsBusy = PrimaryStyle.Calculate(iTempRow, iTempCol, xPlotData, xPlotTitles, yPlotTitles, Quality, Options.TestType.Primary)
			IsBusy = SecondaryStyle.Calculate(iTempRow, iTempCol, xPlotData, xPlotTitles, yPlotTitles, Quality, Options.TestType.Secondary)
			IsBusy = TertiaryStyle.Calculate(iTempRow, iTempCol, xPlotData, xPlotTitles, yPlotTitles, Quality, Options.TestType.Tertiary)
		Else
			' No data
			IsBusy = False
		End If
	End Sub

#End Region
End Class
End Namespace
