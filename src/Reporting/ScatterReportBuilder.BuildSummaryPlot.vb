' Writes a four-column summary table to the report through ReportPrinter, all into HeadingSection,
' and writes nothing when HasSummary is zero. It sets the output width, writes the title block,
' tab stops and section title, then two header rows under one formatting setting. It then switches
' formatting and writes a label row and one row per statistic, each holding the four BetaItems'
' values formatted into the shared RowBuffer. Blank lines split the statistic rows into groups,
' and two chained ratio rows built from the Stat1 values close the table. RowBuffer, LoopIndex and
' FirstRatio are class-level state that this method overwrites.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ScatterReportBuilder
	
	''' <summary>
	''' Reads BetaItems at indices 0 through 3, so BetaItems must have at least four entries or the
	''' first label read fails.
	''' </summary>
	Private Sub BuildSummaryPlot()
' Any nonzero HasSummary lets the table be written; zero returns before the page width or any
' heading is touched.
If HasSummary = 0 Then Exit Sub
ReportSettings.PageLayout.OutputWidth = 19

HeadingSection.TitleRuler = Rulers(1)
ReportPrinter.WriteTitleBlock(HeadingSection)
' The parentheses turn HeadingSection into an expression, so if the parameter is ByRef the callee
' gets a temporary and the HeadingSection field itself cannot be reassigned; the calls on the
' lines before pass it bare.
ReportPrinter.ApplyTabStops(Rulers(6), (HeadingSection))
' The two header rows below are written while this setting is active; the ApplyFormatting call
' after them resets it with zero arguments before any data row.
ReportPrinter.ApplyFormatting(HeadingSection, 1, 1)
' FirstSectionTitle is set before WriteSectionTitle, which is the next call to use HeadingSection.
HeadingSection.FirstSectionTitle = 1
ReportPrinter.WriteSectionTitle(StringTable.GetString(871923), 0, HeadingSection)
ReportPrinter.WriteBlankLine((HeadingSection))
ReportPrinter.AddSectionEntry(8, 8, RulerMarks, Sections)
ReportPrinter.WriteRow(StringTable.GetString(340278), 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, "", 0, StringTable.GetString(804509), 0, (HeadingSection))
ReportPrinter.WriteRow(StringTable.GetString(437238), 0, ReportSettings.Columns(CurrentSectionIndex), 0, ReportSettings.Columns(CurrentSectionIndex), 0, StringTable.GetString(824648), 0, StringTable.GetString(340974), 0, (HeadingSection))
ReportPrinter.ApplyFormatting(HeadingSection, 0, 0)
' ReDim without Preserve discards whatever RowBuffer held and makes four empty slots, one per
' column, reused by every row below.
ReDim RowBuffer(3)
For LoopIndex = 0 To 3
    RowBuffer(LoopIndex) = BetaItems(LoopIndex).Label
Next LoopIndex
' The label row uses the same per-cell PaddingWidth as the value rows, so the labels line up with
' the numbers beneath them.
ReportPrinter.WriteRow(StringTable.GetString(1079379), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
' In rows Stat1 through Stat11 the first two columns use NumberFormat and the last two use
' ValueFormat; keep this split if a row is added.
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat1, NumberFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat1, NumberFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat1, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat1, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(204463), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
' Blank lines divide the rows into groups: Stat1 alone, Stat2 to Stat6, Stat7 to Stat11, then
' Stat12 and Stat13.
ReportPrinter.WriteBlankLine((HeadingSection))
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat2, NumberFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat2, NumberFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat2, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat2, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(81888), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat3, NumberFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat3, NumberFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat3, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat3, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(1079410), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat4, NumberFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat4, NumberFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat4, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat4, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(11433), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat5, NumberFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat5, NumberFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat5, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat5, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(1079439), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat6, NumberFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat6, NumberFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat6, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat6, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(81903), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
ReportPrinter.WriteBlankLine((HeadingSection))
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat7, NumberFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat7, NumberFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat7, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat7, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(373436), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat8, NumberFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat8, NumberFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat8, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat8, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(1079468), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat9, NumberFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat9, NumberFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat9, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat9, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(463147), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat10, NumberFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat10, NumberFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat10, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat10, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(1079491), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat11, NumberFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat11, NumberFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat11, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat11, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(1079520), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
ReportPrinter.WriteBlankLine((HeadingSection))
' Stat12 and Stat13 format all four columns with ValueFormat, unlike the rows above.
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat12, ValueFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat12, ValueFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat12, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat12, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(1079565), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
RowBuffer(0) = ValueFormatter.FormatValue(BetaItems(0).Stat13, ValueFormat)
RowBuffer(1) = ValueFormatter.FormatValue(BetaItems(1).Stat13, ValueFormat)
RowBuffer(2) = ValueFormatter.FormatValue(BetaItems(2).Stat13, ValueFormat)
RowBuffer(3) = ValueFormatter.FormatValue(BetaItems(3).Stat13, ValueFormat)
ReportPrinter.WriteRow(StringTable.GetString(1079614), 0, RowBuffer(0), (PaddingWidth), RowBuffer(1), (PaddingWidth), RowBuffer(2), (PaddingWidth), RowBuffer(3), (PaddingWidth), (HeadingSection))
' With Option Strict Off the Double is converted to Boolean, so any nonzero value is True; this
' guards the division against a zero divisor. Example: item 0 Stat1 = 4 and item 1 Stat1 = 10 give
' FirstRatio = 2.5.
If BetaItems(0).Stat1 Then
    FirstRatio = BetaItems(1).Stat1 / BetaItems(0).Stat1
Else
    FirstRatio = 0#
End If
' The ratio goes into the fourth cell position, after two empty cells with zero width, so it sits
' apart from the first columns.
ReportPrinter.WriteCells(StringTable.GetString(1079665), 0, "", 0, "", 0, ValueFormatter.FormatValue(FirstRatio, ValueFormat), (PaddingWidth), (HeadingSection))
' The second ratio divides item 2's Stat1 by the first ratio. Continuing the example, item 2 Stat1
' = 5 gives 5 / 2.5 = 2. When the first ratio was forced to 0, this one is 0 too.
If FirstRatio Then
    FirstRatio = BetaItems(2).Stat1 / FirstRatio
Else
    FirstRatio = 0#
End If
ReportPrinter.WriteCells(StringTable.GetString(1079692), 0, "", 0, "", 0, ValueFormatter.FormatValue(FirstRatio, ValueFormat), (PaddingWidth), (HeadingSection))
' Ends the table with a blank line, so the next output starts one line below the last ratio row.
ReportPrinter.WriteBlankLine((HeadingSection))
End Sub

End Class
End Namespace
