' Writes two table sections of a curve-fit report through ReportPrinter: WriteLinearSummary prints
' one row per observation index, and WriteNonlinearSummary prints one row per X value. Both
' methods follow the same pattern. Each registers a section entry, clears HeaderFlag, and then
' loops over its index range. A title and a two-line column header are printed before the first
' row, and again after any row that leaves the current page at or past the page limit. For each
' index, a per-row routine is called first, and the shared fields it is followed by are then
' formatted into the row.
Namespace Reporting
Partial Friend NotInheritable Class CurveFitter

    Private Sub WriteLinearSummary()
        Dim sList() As Object
        ReportPrinter.AddSectionEntry(144, 15, SectionRowCount, SectionList)
        SectionFlag = 0
        TableFormat.FirstSectionTitle = 1
        HeaderFlag = 0
        ' SectionIndexLoop is a class field rather than a local, so other members of the class can
        ' see the current index while ProcessRow runs. If NumObs is below 1, the loop body never
        ' runs, and only the two trailing blank lines are written.
        For SectionIndexLoop = 1 To FitSettings.FPT.NumObs
            ' HeaderFlag is cleared after a row that reaches PageLimit, so the full header block
            ' is repeated at the top of the next page's rows.
            If (HeaderFlag = 0) Then
                HeaderFlag = 1
                ' The output width grows with the row count. For example, NumObs = 3 gives 12 + 3
                ' = 15.
                ReportSettings.PageLayout.OutputWidth = 12 + FitSettings.FPT.NumObs
                ReportPrinter.WriteBlankLine(TableFormat)
                TableFormat.TitleRuler = RulerTypes(1)
                ReportPrinter.WriteTitleBlock(TableFormat)
                ReportPrinter.ApplyTabStops(RulerTypes(1), TableFormat)
                ReportPrinter.ApplyFormatting(TableFormat, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(812042), 0, TableFormat)
                ReportPrinter.WriteBlankLine(TableFormat)
                ReportPrinter.ApplyFormatting(TableFormat, 0, 0)
                ' This sets up the second ruler's tab stops for the data table, replacing the
                ' title ruler used just above.
                ReportPrinter.SetRulerSixTabStops(RulerTypes(2), 7, 0.5, 1.5, 2.7, 3.9, 5.1, 6.3, 7.5, 0, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(RulerTypes(2), TableFormat)
                ReportPrinter.ApplyFormatting(TableFormat, 1, 1)
                ' The confidence level comes from Alpha. For example, Alpha = 0.05 gives 100 * (1
                ' - 0.05) = 95, which is formatted with PctFormat and has a suffix string
                ' appended. The result is shared by both bound headings.
                ConfidenceLabel = ValueFormatter.FormatValue(100 * (1 - FitSettings.FPT.Alpha), PctFormat) & StringTable.GetString(29085)
                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, "", 0, "", 0, StringTable.GetString(568862), 0, StringTable.GetString(416322) & ConfidenceLabel, 0, StringTable.GetString(416393) & ConfidenceLabel, 0, TableFormat)
                ReportPrinter.WriteRow(StringTable.GetString(808514), 0, ReportSettings.Columns(TrendCode), 0, ReportSettings.Columns(SelectedIndex), 0, StringTable.GetString(340963), 0, StringTable.GetString(906158), 0, StringTable.GetString(906158), 0, StringTable.GetString(57007), 0, TableFormat)
                ReportPrinter.ApplyFormatting(TableFormat, 0, 0)
            End If
            ' The row's values are read only after this call, so the two must stay in this order.
            Call ProcessRow()
            ' ReDim discards the previous row's strings. Only indices 1 through 7 are filled, and
            ' index 0 stays unused.
            ReDim sList(10)
            sList(1) = SectionIndexLoop.ToString
            sList(2) = ValueFormatter.FormatValue(MeanVector(SectionIndexLoop), FormatLow)
            sList(3) = ValueFormatter.FormatValue(VectorB(SectionIndexLoop), NumberFormat)
            sList(4) = ValueFormatter.FormatValue(AmpBuffer, NumberFormat)
            sList(5) = ValueFormatter.FormatValue(CoordX, NumberFormat)
            sList(6) = ValueFormatter.FormatValue(DataMean, NumberFormat)
            sList(7) = ValueFormatter.FormatValue(TailValue, NumberFormat)
            ' The index column is written with mode 0, while every value column uses PrintMode.
            ReportPrinter.WriteRow(sList(1), 0, sList(2), PrintMode, sList(3), PrintMode, sList(4), PrintMode, sList(5), PrintMode, sList(6), PrintMode, sList(7), PrintMode, TableFormat)
            ' This check runs after the row is written, so a page break never separates a header
            ' from its first data row.
            If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then
                HeaderFlag = 0
            End If
        Next
        ' These two blank lines are written even when the loop printed nothing.
        ReportPrinter.WriteBlankLine(TableFormat)
        ReportPrinter.WriteBlankLine(TableFormat)
    End Sub

    Private Sub WriteNonlinearSummary()
        Dim sList() As Object
        ReportPrinter.AddSectionEntry(144, 15, SectionRowCount, SectionList)
        SectionFlag = 0
        TableFormat.FirstSectionTitle = 1
        HeaderFlag = 0
        ' This loop uses the same structure as the linear summary, but it iterates over
        ' FitSettings.NXVals and reads from FitSettings.XVals instead of the observation vectors.
        For SectionIndexLoop = 1 To FitSettings.NXVals
            If (HeaderFlag = 0) Then
                HeaderFlag = 1
                ' The output width uses a smaller base here. For example, NXVals = 3 gives 5 + 3 =
                ' 8.
                ReportSettings.PageLayout.OutputWidth = 5 + FitSettings.NXVals
                TableFormat.TitleRuler = RulerTypes(1)
                ReportPrinter.WriteTitleBlock(TableFormat)
                ReportPrinter.ApplyTabStops(RulerTypes(1), TableFormat)
                ReportPrinter.ApplyFormatting(TableFormat, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1073769), 0, TableFormat)
                ReportPrinter.WriteBlankLine(TableFormat)
                ReportPrinter.ApplyFormatting(TableFormat, 0, 0)
                ReportPrinter.SetRulerSixTabStops(RulerTypes(2), 7, 0.5, 1.5, 2.7, 3.9, 5.1, 6.3, 7.5, 0, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(RulerTypes(2), TableFormat)
                ReportPrinter.ApplyFormatting(TableFormat, 1, 1)
                ConfidenceLabel = ValueFormatter.FormatValue(100 * (1 - FitSettings.FPT.Alpha), PctFormat) & StringTable.GetString(29085)
                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(914129), 0, StringTable.GetString(568862), 0, StringTable.GetString(416322) & ConfidenceLabel, 0, StringTable.GetString(416393) & ConfidenceLabel, 0, TableFormat)
                ReportPrinter.WriteRow(StringTable.GetString(808514), 0, ReportSettings.Columns(TrendCode), 0, StringTable.GetString(1073848), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, TableFormat)
                ReportPrinter.ApplyFormatting(TableFormat, 0, 0)
            End If
            ' ProcessXValue must run before the AmpBuffer, CoordX and DataMean reads below.
            Call ProcessXValue()
            ReDim sList(10)
            sList(1) = SectionIndexLoop.ToString
            sList(2) = ValueFormatter.FormatValue(FitSettings.XVals(SectionIndexLoop), FormatLow)
            sList(3) = ValueFormatter.FormatValue(AmpBuffer, NumberFormat)
            sList(4) = ValueFormatter.FormatValue(CoordX, NumberFormat)
            sList(5) = ValueFormatter.FormatValue(DataMean, NumberFormat)
            ' The nonlinear table has five columns, matching its five-cell header rows.
            ReportPrinter.WriteRow(sList(1), 0, sList(2), PrintMode, sList(3), PrintMode, sList(4), PrintMode, sList(5), PrintMode, TableFormat)
            If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then
                HeaderFlag = 0
            End If
        Next
        ReportPrinter.WriteBlankLine(TableFormat)
        ReportPrinter.WriteBlankLine(TableFormat)
    End Sub
End Class
End Namespace
