' Prints two per-group tables of a Deming regression analysis into OutputDocument: a coefficient
' table and a descriptive summary with columns for Y, X and D. Both methods follow the same order:
' set the page output width, write the title block and tab stops, switch to header formatting,
' write a section title and a header row, then switch formatting back. Each then fills a 1-based
' string grid from Analysis.Group(Group), writes it row by row and ends with two blank lines. The
' two methods share the class's Analysis, Rulers, OutputDocument, ReportSettings and variable
' names.
Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport3

    ''' <summary>
    ''' Group indexes both Analysis.Group and Analysis.GroupingLabels. The left column pair and the
    ''' right column pair are filled in separate passes, and R restarts at 1 for each pass.
    ''' </summary>
    Private Sub WriteCoefficientTable(ByVal Group As Integer)
        Dim DemingTable As String(,)

        Dim I, J As Integer, R As Integer, K As Integer

        ' NumAdded is the row count. It is 3, or 4 when there is more than one grouping level,
        ' which gives OutputWidth 9. The right pair holds only N, Beta(0) and Beta(1), so in the
        ' 4-row case the fourth row's right cells are never assigned.
        Dim NumAdded As Integer = 3
        If Analysis.NumGroupingLevels > 1 Then NumAdded = NumAdded + 1
        ReportSettings.PageLayout.OutputWidth = NumAdded + 5

        OutputDocument.TitleRuler = Rulers(1)
        ReportPrinter.WriteTitleBlock(OutputDocument)
        ReportPrinter.ApplyTabStops(Rulers(1), OutputDocument)
        ReportPrinter.ApplyFormatting(OutputDocument, 1, 1)
        OutputDocument.FirstSectionTitle = 1
        ' The " group = label" suffix is appended only when NumGroupingLevels > 1. With a single
        ' level the title is just the base string.
        ReportPrinter.WriteSectionTitle(StringTable.GetString(634084) & If(Analysis.NumGroupingLevels > 1, StringTable.GetString(920663) & GroupVarName & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Analysis.GroupingLabels(Group), False), ""), 0, OutputDocument)
        ReportPrinter.WriteBlankLine(OutputDocument)
        ReportPrinter.ApplyTabStops(Rulers(1), OutputDocument)
        ' The header repeats the same two captions over the left pair and the right pair of
        ' columns. Each caption is followed by 0, matching the value/number argument pattern
        ' WriteCells takes.
        ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, OutputDocument)
        ' Formatting is reset from (1, 1) to (0, 0) here, so the data rows are not written in the
        ' title and header style.
        ReportPrinter.ApplyFormatting(OutputDocument, 0, 0)

        ' ReDim gives bounds 0..NumAdded and 0..4. Row 0 and column 0 are never used, because
        ' every loop reads from index 1.
        ReDim DemingTable(NumAdded, 4)
        With Analysis.Group(Group)
            R = 1
            I = 1
            J = 2
            DemingTable(R, I) = StringTable.GetString(713617)
            ' Variable names are passed through FitToWidth with width 17 so a long name does not
            ' overflow its column.
            DemingTable(R, J) = ProgressReporter.FitToWidth(YVarName, 17)
            R = R + 1
            DemingTable(R, I) = StringTable.GetString(713797)
            DemingTable(R, J) = ProgressReporter.FitToWidth(XVarName, 17)
            R = R + 1
            If Analysis.NumGroupingLevels > 1 Then
                DemingTable(R, I) = StringTable.GetString(695047)
                ' When grouping levels exist but NumGroupingVars is 0, a fixed string replaces
                ' GroupVarName in this row.
                DemingTable(R, J) = If(Analysis.NumGroupingVars > 0, GroupVarName, StringTable.GetString(165885))
                R = R + 1
            End If

            ' R goes back to 1 so the right pair of columns lines up with rows already filled on
            ' the left.
            R = 1
            I = 3
            J = 4
            DemingTable(R, I) = StringTable.GetString(867857)
            DemingTable(R, J) = CStr(.N)
            R = R + 1
            DemingTable(R, I) = StringTable.GetString(1178240)
            DemingTable(R, J) = ValueFormatter.FormatValue(.Beta(0), NumberFormat.Beta)
            R = R + 1
            DemingTable(R, I) = StringTable.GetString(1178267)
            DemingTable(R, J) = ValueFormatter.FormatValue(.Beta(1), NumberFormat.Beta)
        End With

        ' Rows are written top to bottom. Any cell that was never assigned is still Nothing and is
        ' passed to WriteCells unchanged.
        For K = 1 To NumAdded
            ReportPrinter.WriteCells(DemingTable(K, 1), 0, DemingTable(K, 2), 0, DemingTable(K, 3), 0, DemingTable(K, 4), 0, OutputDocument)
        Next
        ReportPrinter.WriteBlankLine(OutputDocument)
        ReportPrinter.WriteBlankLine(OutputDocument)

    End Sub

    Private Sub WriteGroupSummary(ByVal Group As Integer)
        Dim Ruler As ReportTypes.RulerType
        Dim Weights As Double()

        Dim DemingTable As String(,)

        Dim R As Integer, K As Integer

        ' The grid has a fixed 12 rows: six for counts and dispersion, row 7 left unassigned, then
        ' five order statistics in rows 8 to 12. OutputWidth therefore becomes 17.
        Dim NumAdded As Integer = 12
        ReportSettings.PageLayout.OutputWidth = NumAdded + 5

        OutputDocument.TitleRuler = Rulers(1)
        ReportPrinter.WriteTitleBlock(OutputDocument)
        ReportPrinter.ApplyTabStops(Rulers(1), OutputDocument)
        ReportPrinter.ApplyFormatting(OutputDocument, 1, 1)
        OutputDocument.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(201097) & If(Analysis.NumGroupingLevels > 1, StringTable.GetString(920663) & GroupVarName & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Analysis.GroupingLabels(Group), False), ""), 0, OutputDocument)
        ReportPrinter.WriteBlankLine(OutputDocument)

        ' The ten weights and preset 1 produce a local Ruler. This table uses that Ruler for its
        ' tab stops instead of Rulers(1), which is still used for the title block.
        Weights = New Double() {0, 0.5, 1.5, 1.5, 1.4, 0.9, 1, 1, 0.4, 0.2}
        ReportPrinter.ApplyRulerPreset(1, Weights, Ruler)
        ReportPrinter.ApplyTabStops(Ruler, OutputDocument)
        ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(352851), 0, StringTable.GetString(352848), 0, StringTable.GetString(1180221), 0, OutputDocument)
        ReportPrinter.ApplyFormatting(OutputDocument, 0, 0)

        ReDim DemingTable(NumAdded, 4)
        With Analysis.Group(Group)
            R = 1
            DemingTable(R, 1) = StringTable.GetString(340341)
            DemingTable(R, 2) = ProgressReporter.FitToWidth(YVarName, 17)
            DemingTable(R, 3) = ProgressReporter.FitToWidth(XVarName, 17)
            ' In the first row, the fourth column holds a fixed caption rather than a variable
            ' name, labelling the D column.
            DemingTable(R, 4) = StringTable.GetString(808044)
            R = R + 1
            DemingTable(R, 1) = StringTable.GetString(191240)
            ' The same N is shown under Y, X and D, since all three come from one group's count.
            DemingTable(R, 2) = .N.ToString()
            DemingTable(R, 3) = .N.ToString()
            DemingTable(R, 4) = .N.ToString()
            R = R + 1
            DemingTable(R, 1) = StringTable.GetString(204463)
            DemingTable(R, 2) = ValueFormatter.FormatValue(.YMean, NumberFormat.Mean)
            DemingTable(R, 3) = ValueFormatter.FormatValue(.XMean, NumberFormat.Mean)
            DemingTable(R, 4) = ValueFormatter.FormatValue(.DMean, NumberFormat.Mean)
            R = R + 1
            DemingTable(R, 1) = StringTable.GetString(670495)
            DemingTable(R, 2) = ValueFormatter.FormatValue(.SDY, NumberFormat.SD)
            DemingTable(R, 3) = ValueFormatter.FormatValue(.SDX, NumberFormat.SD)
            DemingTable(R, 4) = ValueFormatter.FormatValue(.SDD, NumberFormat.SD)
            R = R + 1
            DemingTable(R, 1) = StringTable.GetString(671772)
            DemingTable(R, 2) = ValueFormatter.FormatValue(.StdErrY, NumberFormat.SD)
            DemingTable(R, 3) = ValueFormatter.FormatValue(.StdErrX, NumberFormat.SD)
            DemingTable(R, 4) = ValueFormatter.FormatValue(.StdErrD, NumberFormat.SD)
            R = R + 1
            DemingTable(R, 1) = StringTable.GetString(413761)
            DemingTable(R, 2) = ValueFormatter.FormatValue(.COVY, NumberFormat.COV)
            DemingTable(R, 3) = ValueFormatter.FormatValue(.COVX, NumberFormat.COV)
            DemingTable(R, 4) = ValueFormatter.FormatValue(.COVD, NumberFormat.COV)
            ' R jumps by 2 here, which is why row 7 stays unassigned between the COV row and the
            ' minimum row.
            R = R + 2
            ' Minimum, quartiles, median and maximum are all formatted with NumberFormat.Mean, so
            ' they share the means' format rather than the SD or COV formats.
            DemingTable(R, 1) = StringTable.GetString(81888)
            DemingTable(R, 2) = ValueFormatter.FormatValue(.YMin, NumberFormat.Mean)
            DemingTable(R, 3) = ValueFormatter.FormatValue(.XMin, NumberFormat.Mean)
            DemingTable(R, 4) = ValueFormatter.FormatValue(.DMinimum, NumberFormat.Mean)
            R = R + 1
            DemingTable(R, 1) = StringTable.GetString(1178286)
            DemingTable(R, 2) = ValueFormatter.FormatValue(.YQ1, NumberFormat.Mean)
            DemingTable(R, 3) = ValueFormatter.FormatValue(.XQ1, NumberFormat.Mean)
            DemingTable(R, 4) = ValueFormatter.FormatValue(.DQ1, NumberFormat.Mean)
            R = R + 1
            DemingTable(R, 1) = StringTable.GetString(11433)
            DemingTable(R, 2) = ValueFormatter.FormatValue(.YMedian, NumberFormat.Mean)
            DemingTable(R, 3) = ValueFormatter.FormatValue(.XMedian, NumberFormat.Mean)
            DemingTable(R, 4) = ValueFormatter.FormatValue(.DMedian, NumberFormat.Mean)
            R = R + 1
            DemingTable(R, 1) = StringTable.GetString(1178315)
            DemingTable(R, 2) = ValueFormatter.FormatValue(.YQ3, NumberFormat.Mean)
            DemingTable(R, 3) = ValueFormatter.FormatValue(.XQ3, NumberFormat.Mean)
            DemingTable(R, 4) = ValueFormatter.FormatValue(.DQ3, NumberFormat.Mean)
            R = R + 1
            DemingTable(R, 1) = StringTable.GetString(81903)
            DemingTable(R, 2) = ValueFormatter.FormatValue(.YMax, NumberFormat.Mean)
            DemingTable(R, 3) = ValueFormatter.FormatValue(.XMax, NumberFormat.Mean)
            DemingTable(R, 4) = ValueFormatter.FormatValue(.DMaximum, NumberFormat.Mean)
        End With

        ' All 12 rows are written, including the empty row 7, whose four cells are Nothing.
        For K = 1 To NumAdded
            ReportPrinter.WriteCells(DemingTable(K, 1), 0, DemingTable(K, 2), 0, DemingTable(K, 3), 0, DemingTable(K, 4), 0, OutputDocument)
        Next
        ReportPrinter.WriteBlankLine(OutputDocument)
        ReportPrinter.WriteBlankLine(OutputDocument)

    End Sub

End Class
End Namespace
