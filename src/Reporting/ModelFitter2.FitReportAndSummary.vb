' Writes two tables to the shared ReportWriter through ReportPrinter: a per-observation fit table
' and a short parameter summary. Both set the ruler, write the title block and apply tab stops,
' then wrap header text in ApplyFormatting (1, 1) and (0, 0) before writing rows. They share
' class-level state, including ProcessedCount, which decides when the fit table's header is
' written again. The loop counters ConfigFlag and CurrentTerm are class fields, not locals.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class ModelFitter2


	Private Sub WriteFitReport()
		Dim TopRow As Integer
		Dim LeftCol As Integer

		' Nothing is written when there are no report lines, not even the section entry.
		If (ReportLineCount = 0) Then
			Exit Sub
		End If

		LeftCol = 144
		TopRow = 15
		ReportPrinter.AddSectionEntry(LeftCol, TopRow, SectionCount, Sections)

		BlockSize = 0

		ReportWriter.FirstSectionTitle = 1
		For ConfigFlag = 1 To FitParameters.FPT.NumObs
			' ProcessedCount at 0 means the header is still due, either on the first pass or after
			' a page fills.
			If (ProcessedCount = 0) Then
				ProcessedCount = 1

                ' The width grows with the observation count, so 10 observations give a width of
                ' 22.
                ReportSettings.PageLayout.OutputWidth = 12 + FitParameters.FPT.NumObs
                ReportPrinter.WriteBlankLine(ReportWriter)

				ReportWriter.TitleRuler = RulerTypes(1)
				ReportPrinter.WriteTitleBlock(ReportWriter)

				ReportPrinter.ApplyTabStops(RulerTypes(1), ReportWriter)

                ReportPrinter.ApplyFormatting(ReportWriter, 1, 1)


				ReportPrinter.WriteSectionTitle(Messages(15), 0, ReportWriter)

                ReportPrinter.WriteBlankLine(ReportWriter)
                ReportPrinter.ApplyFormatting(ReportWriter, 0, 0)

                ReportPrinter.ApplyTabStops(RulerTypes(2), ReportWriter)

                ReportPrinter.ApplyFormatting(ReportWriter, 1, 1)

                ' Turns the confidence level into a percentage, so an Alpha of 0.05 gives 95,
                ' which is added to two column titles.
                SummaryText = Format((100.0# * (1.0# - FitParameters.FPT.Alpha)), StringTable.GetString(896481)) & StringTable.GetString(29085)

                ReportPrinter.WriteRow(Messages(27), 0, "", 0, "", 0, Messages(26), 0, (Messages(29) & StringTable.GetString(50054) & SummaryText), 0, (Messages(35) & StringTable.GetString(50054) & SummaryText), 0, ReportWriter)

                ReportPrinter.WriteRow(Messages(28), 0, ReportSettings.Columns(ParamRowCount), 0, ReportSettings.Columns(ModelIndex), 0, Messages(34), 0, Messages(34), 0, Messages(34), 0, Messages(33), 0, ReportWriter)

                ReportPrinter.ApplyFormatting(ReportWriter, 0, 0)
			End If


			' Runs once per observation before the row is written, because the row prints the
			' shared fields as they stand after this call.
			ComputeSeriesStep()
            ReportPrinter.WriteRow(ConfigFlag, 0, HessianDiag(ConfigFlag), OutputMode, ScratchVector(ConfigFlag), OutputMode, TotalBoundary, OutputMode, LambdaInit, OutputMode, ErrorAdjust, OutputMode, SecondaryTolerance, OutputMode, ReportWriter)

            ' Once the current page reaches the limit, resetting ProcessedCount makes the next
            ' observation write the header again.
            If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then
				ProcessedCount = 0
			End If
		Next ConfigFlag
        ReportPrinter.WriteBlankLine(ReportWriter)

	End Sub

	Private Sub WriteSummary()
		Dim ParmVals(4) As String

		' The summary is written only when VerboseLevel is exactly 1.
		If (VerboseLevel <> 1) Then
			Exit Sub
		End If

		ProgressReporter.DoEvents()
        ReportSettings.PageLayout.OutputWidth = 20
		ReportWriter.TitleRuler = RulerTypes(1)
		ReportPrinter.WriteTitleBlock(ReportWriter)


		ReportPrinter.ApplyTabStops(RulerTypes(1), ReportWriter)

        ReportPrinter.ApplyFormatting(ReportWriter, 1, 1)

        ReportPrinter.WriteSectionTitle(Messages(13), 0, ReportWriter)

        ReportPrinter.WriteBlankLine(ReportWriter)

        ' Only the first NumParms labels, up to four, are copied, and the rest of the cells are
        ' left unset.
        For CurrentTerm = 1 To 4
            If (CurrentTerm <= FitParameters.FPT.NumParms) Then
                ParmVals(CurrentTerm) = TermLabels(CurrentTerm)
            End If
        Next
        ReportPrinter.ApplyTabStops(RulerTypes(4), ReportWriter)

        ReportPrinter.WriteCells(StringTable.GetString(908445), 0, Messages(30), 0, "", 0, ReportWriter)

        ReportPrinter.WriteRow(Messages(28), 0, Messages(32), 0, Messages(32), 0, ParmVals(1), 0, ParmVals(2), 0, ParmVals(3), 0, ParmVals(4), 0, ReportWriter)

        ReportPrinter.ApplyFormatting(ReportWriter, 0, 0)
		' This section entry is added after the summary, while the fit report adds its entry
		' before its table.
		ReportPrinter.AddSectionEntry(144, 13, SectionCount, Sections)
	End Sub


End Class
End Namespace
