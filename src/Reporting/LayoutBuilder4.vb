' Builds a printed report for a two-by-two table of counts. Render reads the four counts, the
' section switches, the method codes, the confidence level and an optional prevalence from fixed
' positions in the sheet-cell array, and checks them in turn, stopping with a message box at the
' first bad value. After the checks pass, it builds the tab-stop rulers through InitRulers and
' resets the printer document. OddsRatioCalculator then fills the shared Stats record, and Render
' copies its results under diagnostic names. Up to five optional sections are written through
' ReportPrinter: counts, total proportions, row proportions, column proportions, and a statistics
' table with method notes. The run ends by restoring the saved warning settings and refreshing the
' page.
Option Strict Off
Option Explicit On

Namespace Reporting
''' <summary>
''' Render assigns every field it later reads, apart from CellFormat and Prevalence, whose cases are
''' noted on them, so a run depends on nothing left by an earlier run.
''' </summary>
Friend NotInheritable Class LayoutBuilder4

	Private SectionCount As Integer
	Private ErrorMessage As String
	''' <summary>
	''' Starts at the Integer default of 0 and is set to 0 again before the tables, so every format
	''' built and every cell written uses 0 here.
	''' </summary>
	Private CellFormat As Integer
	Private ParagraphFormat As ReportTypes.HeType
	''' <summary>
	''' Two slots, indices 0 and 1. The list is handed with SectionCount to AddSectionEntry before
	''' the title and to ReserveSectionSlots at the end.
	''' </summary>
	Private SectionList(1) As ReportTypes.SectionListType
	''' <summary>
	''' Reused for each table row and filled from index 1, so cell k sits at index k. Option Strict
	''' Off lets it mix label strings with numeric counts.
	''' </summary>
	Private cellValues() As Object
	''' <summary>
	''' Tab-stop rulers indexed by slot number. InitRulers reallocates this array, so it holds no
	''' rulers until validation has passed.
	''' </summary>
	Private StyleSlots() As ReportTypes.RulerType
	Private StringResources() As String
	''' <summary>
	''' Sheet input, read only at fixed indices: 1 to 4 for the counts, 5 for the confidence
	''' percent, 7 for the ValueFormat argument, 34 to 37 and 39 for the section switches, 41 and 42
	''' for the prevalence switch and value, and 43 to 45 for the method codes.
	''' </summary>
	Private SheetCells() As ReportTypes.CellRecord
	Private AnalysisPanel As FENBEFEN.PanelFrm
	Private ExtraTitles(4) As String
	Private FormatDec0 As String
	Private FormatDec6 As String
	''' <summary>
	''' Warning settings as found on entry. ExitPoint puts them back after the report has run with
	''' them zeroed.
	''' </summary>
	Private SavedNumWarning As Integer
	Private SavedAddWarning As Integer
	''' <summary>
	''' Shared record. Render fills in the counts and method codes, ComputeLinearFit adds the
	''' totals, proportions and limits, and Render copies those into the diagnostic fields it
	''' prints.
	''' </summary>
	Private Stats As ConfidenceLimits.SampleStatistics
	Private ZValue As Double
	Private ValueFormat As String
	Private Alpha As Double
	Private ConfidenceLevelText As String
	Private ConfMethodText As String
	Private LimitsMethodText As String
	Private OddsRatioMethodText As String
	''' <summary>
	''' Nonzero turns on the prevalence check, the two prevalence-adjusted predictive rows and the
	''' prevalence note line.
	''' </summary>
	Private UsePrevalence As Integer
	''' <summary>
	''' Read only while UsePrevalence is nonzero, and used only under that same switch, so a stale
	''' value is never printed.
	''' </summary>
	Private Prevalence As Double
	''' <summary>
	''' Working values for the prevalence-adjusted predictive rows. They are used only inside the
	''' statistics section.
	''' </summary>
	Private PpvNumerator As Double
	Private PpvDenominator As Double
	Private NpvNumerator As Double
	Private NpvDenominator As Double
	''' <summary>
	''' Section switches read with CInt; any nonzero value shows the section.
	''' </summary>
	Private ShowCounts As Integer
	Private ShowTotalProportions As Integer
	Private ShowRowProportions As Integer
	Private ShowColumnProportions As Integer
	Private ShowStatistics As Integer

	''' <summary>
	''' Only NDArr is read as data, through SheetCells. NbDatas goes to LoadLabels, and ReportFrm
	''' writes the closing settings report. Calls must keep this order: checks, rulers, document
	''' reset, fit, title, sections, section slots.
	''' </summary>
	Friend Sub Render(ByRef NbDatas As Integer, ByRef NDArr() As ReportTypes.CellRecord, ByRef ReportFrm As FENBEFEN.PanelFrm)

		SheetCells = NDArr
		AnalysisPanel = ReportFrm

		' Runs before any check, so it happens even when validation later fails.
		ReportPrinter.InitializeRuler(ParagraphFormat.TitleRuler)

		' Saved before anything changes them. Only the success path zeroes them, and ExitPoint
		' restores these copies.
		SavedNumWarning = ReportSettings.NumWarning
		SavedAddWarning = ReportSettings.AddWarning

		' Set before the error handler is armed. The success exit, the error handler and the
		' warning path all reset it to Default.
		Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		ReportSettings.RulerCounter = 0

		' From here, any runtime error, such as CInt failing on a non-numeric cell, jumps to
		' ErrorHandler.
		On Error GoTo ErrorHandler

		' StringResources is handed here and handed again to ReserveSectionSlots at the end of the
		' report.
		ValueTools.LoadLabels(NbDatas, StringResources)

		' ValueFormat takes its first argument from sheet cell 7, while FormatDec0 and FormatDec6
		' use the fixed 0 and 6. FormatDec0 formats the confidence percentage, and FormatDec6
		' formats values shown in the note column.
		ValueFormat = ValueFormatter.BuildFormat(SheetCells(7).ParagraphValues(0), CellFormat)
		FormatDec0 = ValueFormatter.BuildFormat(0, CellFormat)
		FormatDec6 = ValueFormatter.BuildFormat(6, CellFormat)

		' Sheet cells 2 and 3 map crosswise: cell 3 feeds Count12 and cell 2 feeds Count21. A
		' negative entry keeps its sign so the check below can reject it.
		Stats.Count11 = MathHelper.ReadDouble(SheetCells(1).ParagraphValues(0))
		Stats.Count12 = MathHelper.ReadDouble(SheetCells(3).ParagraphValues(0))
		Stats.Count21 = MathHelper.ReadDouble(SheetCells(2).ParagraphValues(0))
		Stats.Count22 = MathHelper.ReadDouble(SheetCells(4).ParagraphValues(0))
		' ComputeLinearFit reads the counts as Freq11 to Freq22.
		Stats.Freq11 = Stats.Count11 : Stats.Freq12 = Stats.Count12 : Stats.Freq21 = Stats.Count21 : Stats.Freq22 = Stats.Count22

		' Negative counts are rejected before the total check, so that check only sees
		' non-negative counts. For example, 5, -1, 3, 2 fails here even though it sums to 9.
		If (Stats.Count11 < 0) Or (Stats.Count12 < 0) Or (Stats.Count21 < 0) Or (Stats.Count22 < 0) Then
			ErrorMessage = StringTable.GetString(1005604)
			GoTo WarningPoint
		End If

		' With every count non-negative, a total below 1 means all four are zero, or fractions
		' such as 0.2, 0.3, 0, 0 whose sum stays under one.
		If (Stats.Count11 + Stats.Count21 + Stats.Count12 + Stats.Count22 < 1) Then
			ErrorMessage = StringTable.GetString(1005657)
			GoTo WarningPoint
		End If

		' These method codes steer the value and note selections in the statistics section. The
		' fit computes the proportions' limits by the first, which it reads as ProportionMethod.
		Stats.ProportionCIMethod = CInt(SheetCells(43).ParagraphValues(0))
		Stats.RatioCIMethod = CInt(SheetCells(44).ParagraphValues(0))
		Stats.OddsRatioCIMethod = CInt(SheetCells(45).ParagraphValues(0))
		' Copied after the codes are read, so the fit uses the same code that later selects the
		' proportion method note.
		Stats.ProportionMethod = Stats.ProportionCIMethod

		' Switches for the counts, total, row and column proportion tables and the statistics
		' table. Each section below tests its own switch independently.
		ShowCounts = CInt(SheetCells(34).ParagraphValues(0))
		ShowTotalProportions = CInt(SheetCells(35).ParagraphValues(0))
		ShowRowProportions = CInt(SheetCells(36).ParagraphValues(0))
		ShowColumnProportions = CInt(SheetCells(37).ParagraphValues(0))
		ShowStatistics = CInt(SheetCells(39).ParagraphValues(0))

		' Cell 5 holds the confidence level in percent. A value of 95 gives Alpha = (100 - 95) /
		' 100 = 0.05, and ZValue is the absolute value of the lower 0.025 normal quantile, about
		' 1.96.
		Alpha = (100 - MathHelper.ReadDouble(SheetCells(5).ParagraphValues(0))) / 100
		ZValue = Math.Abs(NormalDistribution.ComputeNormalQuantile(Alpha / 2))

		' For the example, 100 * (1 - 0.05) = 95 is formatted with zero decimals and a fixed
		' string is appended. The result later goes into the statistics header line.
		ConfidenceLevelText = ValueFormatter.FormatValue(100 * (1 - Alpha), FormatDec0) & StringTable.GetString(29085)

		' Alpha <= 0 means a level of 100 or more, and Alpha >= 1 means a level of 0 or less.
		' Either case stops here, before any output is written.
		If (Alpha <= 0) Or (Alpha >= 1) Then
			ErrorMessage = StringTable.GetString(1005754)
			GoTo WarningPoint
		End If

		' The prevalence value is read and checked only when this switch is on.
		UsePrevalence = CInt(SheetCells(41).ParagraphValues(0))
		If (UsePrevalence <> 0) Then

			Prevalence = MathHelper.ReadDouble(SheetCells(42).ParagraphValues(0))

			' The value must lie strictly between 0 and 1. This keeps both Prevalence and 1 -
			' Prevalence positive in the predictive formulas.
			If (Prevalence <= 0) Or (Prevalence >= 1) Then
				ErrorMessage = StringTable.GetString(1005886)
				GoTo WarningPoint
			End If

		End If

		' Rulers are built only after every check passes. Nothing reads StyleSlots before this
		' point.
		InitRulers()
		ReportPrinter.ResetDocument(ParagraphFormat)
		' Runs only after every input check has passed, so it sees validated counts, Alpha and
		' ZValue. It computes the counts, totals, proportions and limits printed below; the tables
		' read them under the names handed on after it.
		OddsRatioCalculator.ComputeLinearFit(Alpha, ZValue, Stats)
		' The fit's cells become diagnostic counts. Row 1 column 1 is the true-positive cell, row
		' 1 column 2 the false-negative cell, row 2 column 1 the false-positive cell, and row 2
		' column 2 the true-negative cell.
		Stats.TruePositiveCount = Stats.N11 : Stats.FalseNegativeCount = Stats.N12 : Stats.FalsePositiveCount = Stats.N21 : Stats.TrueNegativeCount = Stats.N22
		Stats.CorrectCount = Stats.DiagTotal : Stats.IncorrectCount = Stats.OffDiagTotal : Stats.YoudenIndex = Stats.RowLimitsSum - 1
		' Row-conditioned limits become sensitivity, specificity and their complements, so their
		' count notes divide by row totals. The column-conditioned limits on the next line become
		' predictive values, whose notes divide by column totals.
		Stats.Sensitivity = Stats.P11RowLimits : Stats.FalseNegativeRate = Stats.P12RowLimits : Stats.FalsePositiveRate = Stats.P21RowLimits : Stats.Specificity = Stats.P22RowLimits
		Stats.PositivePredictive = Stats.P11ColLimits : Stats.FalseOmissionRate = Stats.P12ColLimits : Stats.FalseDiscoveryRate = Stats.P21ColLimits : Stats.NegativePredictive = Stats.P22ColLimits
		Stats.PrevalenceRate = Stats.Row1PropLimits : Stats.Accuracy = Stats.DiagPropLimits : Stats.ErrorRate = Stats.OffDiagPropLimits
		' The likelihood ratios, as their formula cells show them; the method of their limits (cell
		' 44) is named only by hidden notes, so the limits stay missing.
		Stats.PositiveLikelihoodRatio.Value = Stats.Sensitivity.Value / Stats.FalsePositiveRate.Value : Stats.PositiveLikelihoodRatio.Lower = -1.7E+308 : Stats.PositiveLikelihoodRatio.Upper = -1.7E+308
		' Take sensitivity 0.9 and specificity 0.8, so the false rates are 0.1 and 0.2. The
		' positive ratio is 0.9 / 0.2 = 4.5 and this negative ratio is 0.1 / 0.8 = 0.125.
		Stats.NegativeLikelihoodRatio.Value = Stats.FalseNegativeRate.Value / Stats.Specificity.Value : Stats.NegativeLikelihoodRatio.Lower = -1.7E+308 : Stats.NegativeLikelihoodRatio.Upper = -1.7E+308
		' These are plain proportions without limits, for the row and column proportion tables. In
		' the row table, the totals row takes the column proportions; in the column table, the
		' last column takes the row proportions.
		Stats.RowProp11 = Stats.P11Row : Stats.RowProp12 = Stats.P12Row : Stats.RowProp21 = Stats.P21Row : Stats.RowProp22 = Stats.P22Row : Stats.RowPropTotal1 = Stats.Col1Prop : Stats.RowPropTotal2 = Stats.Col2Prop
		Stats.ColProp11 = Stats.P11Col : Stats.ColProp12 = Stats.P12Col : Stats.ColProp21 = Stats.P21Col : Stats.ColProp22 = Stats.P22Col : Stats.ColPropRow1 = Stats.Row1Prop : Stats.ColPropRow2 = Stats.Row2Prop

		' Zeroed only after every check has passed, so the WarningPoint path finds them unchanged,
		' and ExitPoint restores the saved values.
		ReportSettings.NumWarning = 0
		ReportSettings.AddWarning = 0
		CellFormat = 0

		' A page width of 7 matches the last stop of the title ruler slots.
		ReportSettings.PageLayout.OutputWidth = 7
		ParagraphFormat.Ptt.Title = StringTable.GetString(1006038)
		ParagraphFormat.Ptt.Line1b = ""
		ParagraphFormat.Ptt.Line3a = ""
		ParagraphFormat.Ptt.Line3b = ""
		' No page break before the title. The statistics section may set -1 later for a second
		' title block.
		ReportSettings.PageLayout.PageBreakFlag = 0

		' Registers the section before the title is written. ReserveSectionSlots at the end works
		' on the same count and list.
		ReportPrinter.AddSectionEntry(0, 32, SectionCount, SectionList)
		' The title uses slot 2, whose stops are identical to those of slot 1.
		ParagraphFormat.TitleRuler = StyleSlots(2)
		ReportPrinter.WriteTitleBlock(ParagraphFormat)

		' Every section follows the same order. Apply slot 1, switch formatting to 1,1 for the
		' header lines, apply the section's own ruler, write the title and headings, then switch
		' formatting to 0,0 before the data rows.
		If Not (ShowCounts = 0) Then

			ReportPrinter.ApplyTabStops(StyleSlots(1), ParagraphFormat)
			ReportPrinter.ApplyFormatting(ParagraphFormat, 1, 1)
			ReportPrinter.ApplyTabStops(StyleSlots(14), ParagraphFormat)

			' Set before each section title so WriteSectionTitle receives the flag for that section.
			ParagraphFormat.FirstSectionTitle = 1
			ReportPrinter.WriteSectionTitle(StringTable.GetString(411654), 0, ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)
			ReportPrinter.WriteCells(StringTable.GetString(1006097), 0, StringTable.GetString(1006106), 0, ParagraphFormat)
			ReportPrinter.ApplyTabStops(StyleSlots(15), ParagraphFormat)
			' The heading row reuses the same label strings that start the data rows, so rows and
			' columns share one set of labels, with a totals column last.
			ReportPrinter.WriteRow(StringTable.GetString(852012), 0, StringTable.GetString(1006183), 0, "", 0, StringTable.GetString(1006200), 0, "", 0, StringTable.GetString(553682), 0, ParagraphFormat)
			ReportPrinter.ApplyFormatting(ParagraphFormat, 0, 0)

			' Index 0 stays unused. Indices 1 to 6 are filled for each row, and index 7 only on
			' the totals row.
			ReDim cellValues(9)
			cellValues(1) = StringTable.GetString(1006183)
			cellValues(2) = Stats.Count11
			cellValues(3) = StringTable.GetString(1006217)
			cellValues(4) = Stats.Count12
			cellValues(5) = StringTable.GetString(1006224)
			' Each data row alternates label cells with values. The labels between the counts are
			' fixed strings, and the last value is the row total from the fit.
			cellValues(6) = Stats.Row1Total
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)
			cellValues(1) = StringTable.GetString(1006200)
			cellValues(2) = Stats.Count21
			cellValues(3) = StringTable.GetString(949562)
			cellValues(4) = Stats.Count22
			cellValues(5) = StringTable.GetString(1006231)
			cellValues(6) = Stats.Row2Total
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)
			cellValues(1) = StringTable.GetString(553682)
			cellValues(2) = Stats.Col1Total
			cellValues(3) = ""
			cellValues(4) = Stats.Col2Total
			cellValues(5) = ""
			cellValues(6) = Stats.GrandTotal
			' Only the totals row fills a seventh cell, so this WriteRow call passes one more pair
			' than the two before it.
			cellValues(7) = StringTable.GetString(936057)
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, cellValues(7), CellFormat, ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)

		End If

		' Each cell is its count divided by GrandTotal. If GrandTotal is 100, counts 40 and 10
		' with a row total of 50 print as 0.4, 0.1 and 0.5 in ValueFormat.
		If Not (ShowTotalProportions = 0) Then

			ReportPrinter.ApplyTabStops(StyleSlots(1), ParagraphFormat)
			ReportPrinter.ApplyFormatting(ParagraphFormat, 1, 1)
			ReportPrinter.ApplyTabStops(StyleSlots(4), ParagraphFormat)

			ParagraphFormat.FirstSectionTitle = 1

			ReportPrinter.WriteSectionTitle(StringTable.GetString(677525), 0, ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)

			ReportPrinter.WriteCells(StringTable.GetString(1006097), 0, StringTable.GetString(1006238), 0, ParagraphFormat)

			ReportPrinter.ApplyTabStops(StyleSlots(5), ParagraphFormat)
			ReportPrinter.WriteCells(StringTable.GetString(852012), 0, StringTable.GetString(1006183), 0, StringTable.GetString(1006200), 0, StringTable.GetString(553682), 0, ParagraphFormat)
			ReportPrinter.ApplyFormatting(ParagraphFormat, 0, 0)

			ReDim cellValues(9)
			cellValues(1) = StringTable.GetString(1006183)
			cellValues(2) = ValueFormatter.FormatValue(Stats.Count11 / Stats.GrandTotal, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.Count12 / Stats.GrandTotal, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.Row1Total / Stats.GrandTotal, ValueFormat)
			ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, ParagraphFormat)

			cellValues(1) = StringTable.GetString(1006200)
			cellValues(2) = ValueFormatter.FormatValue(Stats.Count21 / Stats.GrandTotal, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.Count22 / Stats.GrandTotal, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.Row2Total / Stats.GrandTotal, ValueFormat)
			ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, ParagraphFormat)

			cellValues(1) = StringTable.GetString(553682)
			cellValues(2) = ValueFormatter.FormatValue(Stats.Col1Total / Stats.GrandTotal, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.Col2Total / Stats.GrandTotal, ValueFormat)
			' The corner cell is fixed at 1, the grand total over itself, instead of being
			' computed by division.
			cellValues(4) = ValueFormatter.FormatValue(1.0#, ValueFormat)
			ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)

		End If

		If Not (ShowRowProportions = 0) Then

			ReportPrinter.ApplyTabStops(StyleSlots(1), ParagraphFormat)
			ReportPrinter.ApplyFormatting(ParagraphFormat, 1, 1)
			ReportPrinter.ApplyTabStops(StyleSlots(4), ParagraphFormat)

			ParagraphFormat.FirstSectionTitle = 1

			ReportPrinter.WriteSectionTitle(StringTable.GetString(677560), 0, ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)

			ReportPrinter.WriteCells(StringTable.GetString(1006097), 0, StringTable.GetString(1006238), 0, ParagraphFormat)

			ReportPrinter.ApplyTabStops(StyleSlots(5), ParagraphFormat)
			ReportPrinter.WriteCells(StringTable.GetString(852012), 0, StringTable.GetString(1006183), 0, StringTable.GetString(1006200), 0, StringTable.GetString(553682), 0, ParagraphFormat)
			ReportPrinter.ApplyFormatting(ParagraphFormat, 0, 0)

			ReDim cellValues(9)
			cellValues(1) = StringTable.GetString(1006183)
			cellValues(2) = ValueFormatter.FormatValue(Stats.RowProp11, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.RowProp12, ValueFormat)
			' Each row's proportions add to one across the row, so its last column is fixed at 1.
			cellValues(4) = ValueFormatter.FormatValue(1.0#, ValueFormat)
			ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, ParagraphFormat)

			cellValues(1) = StringTable.GetString(1006200)
			cellValues(2) = ValueFormatter.FormatValue(Stats.RowProp21, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.RowProp22, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(1.0#, ValueFormat)
			ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, ParagraphFormat)

			cellValues(1) = StringTable.GetString(553682)
			' The totals row shows the column proportions, which are the shares of each column in
			' the grand total.
			cellValues(2) = ValueFormatter.FormatValue(Stats.RowPropTotal1, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.RowPropTotal2, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(1.0#, ValueFormat)
			ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)

		End If

		If Not (ShowColumnProportions = 0) Then

			ReportPrinter.ApplyTabStops(StyleSlots(1), ParagraphFormat)
			ReportPrinter.ApplyFormatting(ParagraphFormat, 1, 1)
			ReportPrinter.ApplyTabStops(StyleSlots(4), ParagraphFormat)

			ParagraphFormat.FirstSectionTitle = 1

			ReportPrinter.WriteSectionTitle(StringTable.GetString(677591), 0, ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)

			ReportPrinter.WriteCells(StringTable.GetString(1006097), 0, StringTable.GetString(1006238), 0, ParagraphFormat)

			ReportPrinter.ApplyTabStops(StyleSlots(5), ParagraphFormat)
			ReportPrinter.WriteCells(StringTable.GetString(852012), 0, StringTable.GetString(1006183), 0, StringTable.GetString(1006200), 0, StringTable.GetString(553682), 0, ParagraphFormat)
			ReportPrinter.ApplyFormatting(ParagraphFormat, 0, 0)

			ReDim cellValues(9)
			cellValues(1) = StringTable.GetString(1006183)
			cellValues(2) = ValueFormatter.FormatValue(Stats.ColProp11, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.ColProp12, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.ColPropRow1, ValueFormat)
			ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, ParagraphFormat)

			cellValues(1) = StringTable.GetString(1006200)
			cellValues(2) = ValueFormatter.FormatValue(Stats.ColProp21, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.ColProp22, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.ColPropRow2, ValueFormat)
			ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, ParagraphFormat)

			cellValues(1) = StringTable.GetString(553682)
			' In the column table each column adds to one, so the whole totals row is fixed at 1.
			cellValues(2) = ValueFormatter.FormatValue(1.0#, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(1.0#, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(1.0#, ValueFormat)
			ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)

		End If

		If Not (ShowStatistics = 0) Then

			ReportPrinter.ApplyTabStops(StyleSlots(1), ParagraphFormat)
			ReportPrinter.ApplyFormatting(ParagraphFormat, 1, 1)

			ParagraphFormat.FirstSectionTitle = 1
			ReportPrinter.WriteSectionTitle(StringTable.GetString(677628), 0, ParagraphFormat)

			ReportPrinter.ApplyTabStops(StyleSlots(17), ParagraphFormat)
			' The header line wraps ConfidenceLevelText between two fixed strings. The following
			' heading row uses slot 16, which lays out the six-cell statistic rows.
			ReportPrinter.WriteCells("", 0, StringTable.GetString(1006299) & ConfidenceLevelText & StringTable.GetString(1006318), 0, ParagraphFormat)
			ReportPrinter.ApplyTabStops(StyleSlots(16), ParagraphFormat)
			ReportPrinter.WriteRow(StringTable.GetString(1006349), 0, StringTable.GetString(340963), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, StringTable.GetString(1006364), 0, StringTable.GetString(840340), 0, ParagraphFormat)
			ReportPrinter.ApplyFormatting(ParagraphFormat, 0, 0)

			' Each statistic row has six cells: label, estimate, lower limit, upper limit, a
			' formula label, and a note built from counts or values.
			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1006379)
			cellValues(2) = ValueFormatter.FormatValue(Stats.Sensitivity.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.Sensitivity.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.Sensitivity.Upper, ValueFormat)
			cellValues(5) = StringTable.GetString(1006414)
			' The note joins the count and its denominator with a fixed separator. With Option
			' Strict Off, the numbers become text by default conversion, not through ValueFormat.
			cellValues(6) = Stats.TruePositiveCount & StringTable.GetString(352894) & Stats.Row1Total
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1006437)
			cellValues(2) = ValueFormatter.FormatValue(Stats.Specificity.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.Specificity.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.Specificity.Upper, ValueFormat)
			cellValues(5) = StringTable.GetString(1006472)
			cellValues(6) = Stats.TrueNegativeCount & StringTable.GetString(352894) & Stats.Row2Total
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1006495)
			' This row has no limits, so both limit cells are blank. The note shows sensitivity
			' and specificity at six decimals, joined by a separator string.
			cellValues(2) = ValueFormatter.FormatValue(Stats.YoudenIndex, ValueFormat)
			cellValues(3) = ""
			cellValues(4) = ""
			cellValues(5) = StringTable.GetString(1006546)
			cellValues(6) = ValueFormatter.FormatValue(Stats.Sensitivity.Value, FormatDec6) & StringTable.GetString(339469) & ValueFormatter.FormatValue(Stats.Specificity.Value, FormatDec6)
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1006565)
			cellValues(2) = ValueFormatter.FormatValue(Stats.FalseNegativeRate.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.FalseNegativeRate.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.FalseNegativeRate.Upper, ValueFormat)
			cellValues(5) = StringTable.GetString(1006604)
			cellValues(6) = Stats.FalseNegativeCount & StringTable.GetString(352894) & Stats.Row1Total
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1006627)
			cellValues(2) = ValueFormatter.FormatValue(Stats.FalsePositiveRate.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.FalsePositiveRate.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.FalsePositiveRate.Upper, ValueFormat)
			cellValues(5) = StringTable.GetString(1006666)
			cellValues(6) = Stats.FalsePositiveCount & StringTable.GetString(352894) & Stats.Row2Total
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1006689)
			cellValues(2) = ValueFormatter.FormatValue(Stats.PositivePredictive.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.PositivePredictive.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.PositivePredictive.Upper, ValueFormat)
			cellValues(5) = StringTable.GetString(1006740)
			cellValues(6) = Stats.TruePositiveCount & StringTable.GetString(352894) & Stats.Col1Total
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			' The prevalence-adjusted predictive value. With sensitivity 0.9, specificity 0.8 and
			' prevalence 0.1, the numerator is 0.09 and the denominator is 0.09 + 0.2 × 0.9 =
			' 0.27, giving 0.3333.
			If Not (UsePrevalence = 0) Then
				ReDim cellValues(6)
				cellValues(1) = StringTable.GetString(1006763)
				PpvNumerator = Stats.Sensitivity.Value * Prevalence
				PpvDenominator = Stats.Sensitivity.Value * Prevalence + (1.0# - Stats.Specificity.Value) * (1.0# - Prevalence)
				' For values between 0 and 1, the denominator is zero only when sensitivity is 0
				' and specificity is 1. The estimate cell is then left blank instead of dividing.
				If (PpvDenominator > 0.0#) Then
					cellValues(2) = ValueFormatter.FormatValue(PpvNumerator / PpvDenominator, ValueFormat)
				Else
					cellValues(2) = ""
				End If
				cellValues(3) = ""
				cellValues(4) = ""
				cellValues(5) = StringTable.GetString(1006816)
				cellValues(6) = ""
				ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)
			End If

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1006843)
			cellValues(2) = ValueFormatter.FormatValue(Stats.NegativePredictive.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.NegativePredictive.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.NegativePredictive.Upper, ValueFormat)
			cellValues(5) = StringTable.GetString(1006894)
			cellValues(6) = Stats.TrueNegativeCount & StringTable.GetString(352894) & Stats.Col2Total
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			' In the same example, 0.8 × 0.9 = 0.72 over 0.1 × 0.1 + 0.72 = 0.73 gives about
			' 0.9863. A zero denominator, with sensitivity 1 and specificity 0, leaves the cell
			' blank.
			If Not (UsePrevalence = 0) Then
				ReDim cellValues(6)
				cellValues(1) = StringTable.GetString(1006917)
				NpvNumerator = Stats.Specificity.Value * (1.0# - Prevalence)
				NpvDenominator = (1.0# - Stats.Sensitivity.Value) * Prevalence + Stats.Specificity.Value * (1.0# - Prevalence)
				If (NpvDenominator > 0.0#) Then
					cellValues(2) = ValueFormatter.FormatValue(NpvNumerator / NpvDenominator, ValueFormat)
				Else
					cellValues(2) = ""
				End If
				cellValues(3) = ""
				cellValues(4) = ""
				cellValues(5) = StringTable.GetString(1006816)
				cellValues(6) = ""
				ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)
			End If

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1006970)
			cellValues(2) = ValueFormatter.FormatValue(Stats.FalseOmissionRate.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.FalseOmissionRate.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.FalseOmissionRate.Upper, ValueFormat)
			cellValues(5) = StringTable.GetString(1007009)
			cellValues(6) = Stats.FalseNegativeCount & StringTable.GetString(352894) & Stats.Col2Total
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1007032)
			cellValues(2) = ValueFormatter.FormatValue(Stats.FalseDiscoveryRate.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.FalseDiscoveryRate.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.FalseDiscoveryRate.Upper, ValueFormat)
			cellValues(5) = StringTable.GetString(1007073)
			cellValues(6) = Stats.FalsePositiveCount & StringTable.GetString(352894) & Stats.Col1Total
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1007096)
			cellValues(2) = ValueFormatter.FormatValue(Stats.PrevalenceRate.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.PrevalenceRate.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.PrevalenceRate.Upper, ValueFormat)
			cellValues(5) = StringTable.GetString(1007119)
			cellValues(6) = Stats.Row1Total & StringTable.GetString(352894) & Stats.GrandTotal
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1007142)
			cellValues(2) = ValueFormatter.FormatValue(Stats.Accuracy.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.Accuracy.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.Accuracy.Upper, ValueFormat)
			cellValues(5) = StringTable.GetString(1007195)
			cellValues(6) = Stats.CorrectCount & StringTable.GetString(352894) & Stats.GrandTotal
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1007218)
			cellValues(2) = ValueFormatter.FormatValue(Stats.ErrorRate.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.ErrorRate.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.ErrorRate.Upper, ValueFormat)
			cellValues(5) = StringTable.GetString(1007275)
			cellValues(6) = Stats.IncorrectCount & StringTable.GetString(352894) & Stats.GrandTotal
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1007298)
			cellValues(2) = ValueFormatter.FormatValue(Stats.PositiveLikelihoodRatio.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.PositiveLikelihoodRatio.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.PositiveLikelihoodRatio.Upper, ValueFormat)
			' Ratio method code 4 replaces the formula label with the note string used by the rows
			' without limits and blanks the value note. Every other code shows sensitivity over
			' the false positive rate at six decimals.
			If (Stats.RatioCIMethod = 4) Then
				cellValues(5) = StringTable.GetString(1006816)
				cellValues(6) = ""
			Else
				cellValues(5) = StringTable.GetString(1007305)
				cellValues(6) = ValueFormatter.FormatValue(Stats.Sensitivity.Value, FormatDec6) & StringTable.GetString(352894) & ValueFormatter.FormatValue(Stats.FalsePositiveRate.Value, FormatDec6)
			End If
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1007324)
			cellValues(2) = ValueFormatter.FormatValue(Stats.NegativeLikelihoodRatio.Value, ValueFormat)
			cellValues(3) = ValueFormatter.FormatValue(Stats.NegativeLikelihoodRatio.Lower, ValueFormat)
			cellValues(4) = ValueFormatter.FormatValue(Stats.NegativeLikelihoodRatio.Upper, ValueFormat)
			' Same rule as the positive ratio row: code 4 blanks the note, and other codes show
			' the false negative rate over specificity.
			If (Stats.RatioCIMethod = 4) Then
				cellValues(5) = StringTable.GetString(1006816)
				cellValues(6) = ""
			Else
				cellValues(5) = StringTable.GetString(1007331)
				cellValues(6) = ValueFormatter.FormatValue(Stats.FalseNegativeRate.Value, FormatDec6) & StringTable.GetString(352894) & ValueFormatter.FormatValue(Stats.Specificity.Value, FormatDec6)
			End If
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)

			ReDim cellValues(6)
			cellValues(1) = StringTable.GetString(1007350)
			' Method codes 0 and 1 pick the first and second odds ratio results. Every other code,
			' including negative ones, falls to the third.
			Select Case Stats.OddsRatioCIMethod
				Case 0
					cellValues(2) = ValueFormatter.FormatValue(Stats.OddsRatioLimits1.Value, ValueFormat)
					cellValues(3) = ValueFormatter.FormatValue(Stats.OddsRatioLimits1.Lower, ValueFormat)
					cellValues(4) = ValueFormatter.FormatValue(Stats.OddsRatioLimits1.Upper, ValueFormat)
				Case 1
					cellValues(2) = ValueFormatter.FormatValue(Stats.OddsRatioLimits2.Value, ValueFormat)
					cellValues(3) = ValueFormatter.FormatValue(Stats.OddsRatioLimits2.Lower, ValueFormat)
					cellValues(4) = ValueFormatter.FormatValue(Stats.OddsRatioLimits2.Upper, ValueFormat)
				Case Else
					cellValues(2) = ValueFormatter.FormatValue(Stats.OddsRatioLimits3.Value, ValueFormat)
					cellValues(3) = ValueFormatter.FormatValue(Stats.OddsRatioLimits3.Lower, ValueFormat)
					cellValues(4) = ValueFormatter.FormatValue(Stats.OddsRatioLimits3.Upper, ValueFormat)
			End Select
			' Only method 0 gets a formula note, the positive over the negative likelihood ratio.
			' In the running example that is 4.5 / 0.125 = 36.
			If (Stats.OddsRatioCIMethod = 0) Then
				cellValues(5) = StringTable.GetString(1007393)
				cellValues(6) = ValueFormatter.FormatValue(Stats.PositiveLikelihoodRatio.Value, FormatDec6) & StringTable.GetString(352894) & ValueFormatter.FormatValue(Stats.NegativeLikelihoodRatio.Value, FormatDec6)
			Else
				cellValues(5) = StringTable.GetString(1006816)
				cellValues(6) = ""
			End If
			ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), CellFormat, cellValues(3), CellFormat, cellValues(4), CellFormat, cellValues(5), CellFormat, cellValues(6), CellFormat, ParagraphFormat)
			ReportPrinter.WriteBlankLine(ParagraphFormat)

			' When the four table switches sum to 4, for instance all set to 1, and prevalence is
			' on, a page-break flag of -1 comes before a second title block. The closing notes
			' then follow that block.
			If ((ShowCounts + ShowTotalProportions + ShowRowProportions + ShowColumnProportions) = 4) And UsePrevalence Then
				ReportSettings.PageLayout.PageBreakFlag = -1
				ReportPrinter.WriteTitleBlock(ParagraphFormat)
			End If

			If Not (UsePrevalence = 0) Then
				' Prevalence is appended by default number-to-text conversion, not through
				' ValueFormat.
				ReportPrinter.WriteCells(StringTable.GetString(1007412) & Prevalence, 0, ParagraphFormat)
			End If

			' Proportion codes 0, 1 and 2 have their own method text; any other code gets the last
			' case.
			Select Case Stats.ProportionCIMethod
				Case 0
					ConfMethodText = StringTable.GetString(1007463)
				Case 1
					ConfMethodText = StringTable.GetString(617153)
				Case 2
					ConfMethodText = StringTable.GetString(617065)
				Case Else
					ConfMethodText = StringTable.GetString(617082)
			End Select
			ReportPrinter.WriteCells(StringTable.GetString(1007492) & ConfMethodText, 0, ParagraphFormat)

			' Ratio codes 0 to 3 have their own method text; code 4 and every other code get the
			' last case.
			Select Case Stats.RatioCIMethod
				Case 0
					LimitsMethodText = StringTable.GetString(731134)
				Case 1
					LimitsMethodText = StringTable.GetString(731183)
				Case 2
					LimitsMethodText = StringTable.GetString(1007571)
				Case 3
					LimitsMethodText = StringTable.GetString(732862)
				Case Else
					LimitsMethodText = StringTable.GetString(1007636)
			End Select
			ReportPrinter.WriteCells(StringTable.GetString(1007685) & LimitsMethodText, 0, ParagraphFormat)

			' Matches the odds ratio value selection above: codes 0 and 1 are named separately,
			' and every other code shares the third text.
			Select Case Stats.OddsRatioCIMethod
				Case 0
					OddsRatioMethodText = StringTable.GetString(1007754)
				Case 1
					OddsRatioMethodText = StringTable.GetString(1007773)
				Case Else
					OddsRatioMethodText = StringTable.GetString(733722)
			End Select
			ReportPrinter.WriteCells(StringTable.GetString(1007804) & OddsRatioMethodText, 0, ParagraphFormat)

		End If

		' Runs whether or not any section was shown, and closes the section list opened before the
		' title.
		ReportPrinter.ReserveSectionSlots(0, SectionCount, SectionList, StringResources)
		' The procedure settings report is written after the section slots are reserved, so it
		' follows every optional section.
		AnalysisPanel.WriteProcSettingsReport(1, ParagraphFormat)

' Reached on success and from ErrorHandler through Resume. It restores the warning settings,
' refreshes the display and resets the cursor.
ExitPoint:
		ReportSettings.NumWarning = SavedNumWarning
		ReportSettings.AddWarning = SavedAddWarning
		ReportPrinter.RefreshPageDisplay(True)
		Cursor.Current = System.Windows.Forms.Cursors.Default
		Exit Sub

' Any runtime error after On Error lands here. Resume ExitPoint clears the error state and sends
' control through the normal cleanup.
ErrorHandler:

		Cursor.Current = System.Windows.Forms.Cursors.Default
		StringSplitter.ShowFatalError()
		Resume ExitPoint

' Reached only through a failed input check, and every such check comes before the warning
' settings change, so skipping ExitPoint leaves them as saved. The message box shows the text
' chosen by that check, and no section is written.
WarningPoint:

		Cursor.Current = System.Windows.Forms.Cursors.Default
		MsgBox(ErrorMessage)

	End Sub

	''' <summary>
	''' Reallocates StyleSlots with indices 0 to 20 and fills a subset of them. Render applies slots
	''' 1, 2, 4, 5 and 14 to 17, and must call this before any of them is read.
	''' </summary>
	Private Sub InitRulers()
		ReDim StyleSlots(20)
		' Slots 1 and 2 carry identical stops, so the title block and each section's base ruler
		' line up.
		ReportPrinter.SetRulerSixTabStops(StyleSlots(1), 7, 0.5, 1.5, 2.75, 4, 5.25, 6.5, 7, 0, 0, 0, 0, 0, 0, 0)
		ReportPrinter.SetRulerSixTabStops(StyleSlots(2), 7, 0.5, 1.5, 2.75, 4, 5.25, 6.5, 7, 0, 0, 0, 0, 0, 0, 0)

		ReportPrinter.SetRulerSixTabStops(StyleSlots(3), 7, 0.5, 2.1, 3.2, 4.3, 5, 5.8, 6.5, 0, 1, 1, 1, 1, 1, 1)
		ReportPrinter.SetRulerSixTabStops(StyleSlots(10), 7, 0.5, 2.6, 3.7, 4.8, 5, 5.8, 6.5, 0, 1, 1, 1, 1, 1, 1)

		' Slot 4, used by the proportion sections, differs from slot 14, used by the counts
		' section, only in its second stop: 1.5 versus 1.55.
		ReportPrinter.SetRulerSixTabStops(StyleSlots(4), 7, 0.5, 1.5, 4, 5.25, 5.75, 6.5, 7, 0, 0, 0, 0, 0, 0, 0)
		' Slot 5 carries the headings and rows of the three proportion tables. Its trailing flags
		' are 1 where slot 4's are 0.
		ReportPrinter.SetRulerSixTabStops(StyleSlots(5), 7, 0.5, 2.2, 3.2, 4.2, 4.5, 5.3, 6.1, 0, 1, 1, 1, 1, 1, 1)

		ReportPrinter.SetRulerTenTabStops(StyleSlots(7), 9, 0.5, 2, 3, 3.8, 4.5, 5.4, 6.3, 7, 7.1, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
		ReportPrinter.SetRulerSixTabStops(StyleSlots(8), 5, 0.5, 3, 5.4, 7, 7.1, 7.2, 1, 1, 1, 1, 1, 1, 1, 1)
		ReportPrinter.SetRulerSixTabStops(StyleSlots(6), 7, 0.5, 1.65, 2.5, 4.2, 5, 5.2, 7, 0, 0, 0, 1, 1, 0, 1)

		ReportPrinter.SetRulerSixTabStops(StyleSlots(11), 7, 0.5, 1.7, 2.6, 3.5, 4.6, 5.7, 6.2, 1, 1, 1, 1, 1, 1, 1)
		ReportPrinter.SetRulerSevenTabStops(StyleSlots(12), 8, 0.5, 2.3, 3, 3.7, 4.4, 5.1, 5.8, 6, 0, 1, 1, 1, 1, 1, 1, 0)

		ReportPrinter.SetRulerSixTabStops(StyleSlots(13), 7, 0.5, 3.1, 4.2, 5.4, 6.6, 6.9, 7, 0, 1, 1, 1, 1, 1, 1)
		ReportPrinter.SetRulerSixTabStops(StyleSlots(14), 7, 0.5, 1.55, 4, 5.25, 5.75, 6.5, 7, 0, 0, 0, 0, 0, 0, 0)

		' Slot 15 sets the counts table's alternating label and value columns, with stops closely
		' spaced from 2.2 to 4.7.
		ReportPrinter.SetRulerSixTabStops(StyleSlots(15), 7, 0.5, 2.2, 2.5, 3.4, 3.7, 4.4, 4.7, 0, 1, 1, 1, 1, 1, 1)
		ReportPrinter.SetRulerSixTabStops(StyleSlots(16), 7, 0.5, 3, 3.9, 4.7, 5.9, 7.1, 7.4, 0, 1, 1, 1, 1, 1, 1)

		' Slot 17 serves the single confidence-level header line, with its text stop at 4.7.
		ReportPrinter.SetRulerSixTabStops(StyleSlots(17), 7, 0.5, 4.7, 5, 5.4, 5.6, 5.8, 6.5, 0, 1, 1, 1, 1, 1, 1)

	End Sub


End Class
End Namespace
