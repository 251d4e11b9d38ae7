' Writes two parts of an analysis report through ReportPrinter onto the HeTestKind output: a
' summary table of label/value pairs describing the fitted model, and a classification
' cross-tabulation. BuildCrossTab sets the class fields SelectedIndex and ItemCount, allocates
' CellValues and calls FillColumnTotals, which writes the heading row and the footer ratio into
' that shared grid. BuildCrossTab then fills the body from one of two classification tables,
' chosen by ModelType, and passes PrintFormat and the grid to MatrixPrinter. Loop counters such as
' LabelCount are class fields shared by both methods, not locals.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisReport

    Private Sub FillSummaryTable()
        ReportSettings.PageLayout.OutputWidth = 15
        HeTestKind.TitleRuler = _rulers(4)
        ReportPrinter.WriteTitleBlock(HeTestKind)
        ReportPrinter.ApplyTabStops(_rulers(1), HeTestKind)
        ' The title ruler is set before WriteTitleBlock, and tab stops are set again before the
        ' header row, so each block is laid out against its own ruler.
        With HeTestKind
            ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
        End With
        HeTestKind.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(634084), 0, HeTestKind)
        ReportPrinter.WriteBlankLine(HeTestKind)
        ReportPrinter.AddSectionEntry(5, 5, Segment, Sections)
        ReportPrinter.ApplyTabStops(_rulers(4), HeTestKind)
        ' Header row of two column pairs; each later row holds two label/value pairs that fill the
        ' same four tab stops.
        ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, HeTestKind)
        ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(713617), 0, ReportState.ReportData.Vars(ReportState.TargetVarIndex).VarName, 0, StringTable.GetString(898254), 0, ReportState.Summary.Total, 0, HeTestKind)
        ' Uses the RefIndex of the first category to pick its row label.
        Dim AM As String = _rowLabels(ReportState.ReportData.Cat(0).RefIndex)
        ReportPrinter.WriteCells(StringTable.GetString(79619), 0, AM, 0, StringTable.GetString(867857), 0, ReportState.Summary.Used, 0, HeTestKind)
        ReportPrinter.WriteCells(StringTable.GetString(1111121), 0, ReportState.GroupCount, 0, StringTable.GetString(1111158), 0, ReportState.Summary.Validation, 0, HeTestKind)
        ' When there are interactions, the name of the first secondary factor fills this cell;
        ' otherwise a fixed string from the table is shown.
        If ReportState.NumInteractions > 0 Then Hint = SecondaryFactors(1).VarName Else Hint = StringTable.GetString(165885)
        ReportPrinter.WriteCells(StringTable.GetString(950182), 0, Hint, 0, StringTable.GetString(1111197), 0, ReportState.Summary.XMissing, 0, HeTestKind)
        ReportPrinter.WriteCells(StringTable.GetString(1111230), 0, ReportState.NumYVars, 0, StringTable.GetString(1111269), 0, ReportState.Summary.FMissing, 0, HeTestKind)
        ReportPrinter.WriteCells(StringTable.GetString(1111310), 0, ReportState.NumZVars, 0, StringTable.GetString(959022), 0, ReportState.Summary.YMissing, 0, HeTestKind)
        ReportPrinter.WriteCells(StringTable.GetString(959300), 0, ValueFormatter.FormatValue(ReportState.FitStatistic, HeaderText), Alignment, StringTable.GetString(1111357), 0, ReportState.Counts(0), 0, HeTestKind)
        ReportPrinter.WriteCells(StringTable.GetString(1111404), 0, ValueFormatter.FormatValue(ReportState.ScaleStatistic, SubtitleText), Alignment, StringTable.GetString(950035), 0, ReportState.Weights(0), 0, HeTestKind)
        ' Deviance is narrowed to Single before printing, so fewer digits reach the formatter than
        ' for the other statistics.
        ReportPrinter.WriteCells(StringTable.GetString(1111421), 0, CSng(ReportState.Deviance), Alignment, StringTable.GetString(1111458), 0, ReportState.DegreesOfFreedom, 0, HeTestKind)
        ReportPrinter.WriteCells(StringTable.GetString(1111501), 0, ReportState.ChiSquare, Alignment, StringTable.GetString(959193), 0, ReportState.ChiSquareDf, 0, HeTestKind)
        ReportPrinter.WriteCells(StringTable.GetString(1111538), 0, _subModel.NumBs, Alignment, StringTable.GetString(898532), 0, ReportState.Iterations, 0, HeTestKind)
        ReportPrinter.WriteCells(StringTable.GetString(1111559), 0, ReportState.Message, 0, HeTestKind)
        ' The error row is written only for a positive IError; zero or negative values leave it
        ' out.
        If ReportState.IError > 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(1111572), 0, Message, 0, HeTestKind)
        End If
        ' When the flag equals 1, a six-line notice is printed; its first and last lines use the
        ' same string, so they frame the text between them.
        If _subModel.CSeparation = 1 Then
            ReportPrinter.WriteBlankLine(HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1111619), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1111807), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1111977), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1112159), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1112323), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1111619), 0, HeTestKind)
        End If
        If _subModel.QSeparation = 1 Then
            ReportPrinter.WriteBlankLine(HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1111619), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1112467), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1111977), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1112649), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1112815), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1111619), 0, HeTestKind)
        End If
        ReportPrinter.WriteSectionBreaks(HeTestKind)
    End Sub

    Private Sub BuildCrossTab()
        MatrixPrinter.ResetPrintType(PrintFormat)
        ' ModelType 1 selects ClassificationTable1 and a section entry width of 11; any other
        ' value selects ClassificationTable2 and a width of 38.
        If ReportState.ModelType = 1 Then
            PrintFormat.SectionTitle = StringTable.GetString(832640)
            ColumnCount = 11
        Else
            PrintFormat.SectionTitle = StringTable.GetString(867106)
            ColumnCount = 38
        End If
        ReportPrinter.AddSectionEntry(ColumnCount, ColumnCount, Segment, Sections)
        ' One extra row and column beyond the groups holds the margin, which reads table index 0.
        SelectedIndex = ReportState.GroupCount + 1
        ItemCount = SelectedIndex
        Offsets = New Integer(ItemCount) {}
        ColumnIndexes = New Integer(SelectedIndex) {}
        ' Maps grid positions to table indexes: groups map to themselves and the final position
        ' maps to 0. With GroupCount 3, positions 1..4 read indexes 1, 2, 3, 0. Offsets copies the
        ' same map for rows.
        For LabelCount = 1 To SelectedIndex
            If LabelCount < SelectedIndex Then
                ColumnIndexes(LabelCount) = LabelCount
            Else
                ColumnIndexes(LabelCount) = 0
            End If
            Offsets(LabelCount) = ColumnIndexes(LabelCount)
        Next
        ' The grid has rows 0..ItemCount+1 and columns 0..SelectedIndex. Row 1 holds the headings,
        ' column 0 holds the row labels, and data rows start at 2.
        CellValues = New Object(ItemCount + 1, SelectedIndex + 1 - 1) {}
        ' Must run after CellValues is allocated and SelectedIndex is set, because it writes row 1
        ' of the grid.
        FillColumnTotals()
        For Nodes = 1 To ItemCount
            If Nodes < ItemCount Then
                Title = _rowLabels(Nodes)
            Else
                ' The last row reuses the label of the last column heading, since both read the
                ' index-0 margin.
                Title = StringTable.GetString(553682)
            End If
            CellValues(Nodes + 1, 0) = Title
            For LabelCount = 1 To SelectedIndex
                If ReportState.ModelType = 1 Then
                    CellValues(Nodes + 1, LabelCount + 1 - 1) = ReportState.ClassificationTable1(Offsets(Nodes), ColumnIndexes(LabelCount))
                Else
                    CellValues(Nodes + 1, LabelCount + 1 - 1) = ReportState.ClassificationTable2(Offsets(Nodes), ColumnIndexes(LabelCount))
                End If
            Next
        Next
        ' The output width grows by one for each group, matching the added columns.
        ReportSettings.PageLayout.OutputWidth = 8 + ReportState.GroupCount
        PrintFormat.SkipTotal = 1
        PrintFormat.Page = HeTestKind.Ptt
        PrintFormat.Dbl = Alignment
        ' Two header rows are used only when MinDepth is 2.
        If MinDepth = 2 Then PrintFormat.NumHeaders = 2 Else PrintFormat.NumHeaders = 1
        ' -1 is the numeric value of True in VB.
        PrintFormat.BoldHeaders = -1
        PrintFormat.UnderlineHeaders = -1
        PrintFormat.SkipBlankLineAfterTitle = 0
        PrintFormat.NumRows = ItemCount
        PrintFormat.NumColumns = SelectedIndex
        PrintFormat.MaxRows = ReportSettings.PageLayout.PageLimit
        PrintFormat.MaxColumns = 5
        PrintFormat.LabelRuler = _rulers(8)
        PrintFormat.DataRuler = _rulers(8)
        PrintFormat.RowsPerCell = 1
        PrintFormat.UnderlineNextToLast = 0
        MatrixPrinter.PrintMatrix(PrintFormat, CellValues, HeTestKind)
    End Sub

    ''' <summary>
    ''' Despite its name, this method fills the heading row and the footer ratio, not totals.
    ''' </summary>
    Private Sub FillColumnTotals()
        For LabelCount = 1 To SelectedIndex
            If LabelCount < SelectedIndex Then
                CellValues(1, LabelCount + 1 - 1) = _rowLabels(LabelCount)
            Else
                CellValues(1, LabelCount + 1 - 1) = StringTable.GetString(553682)
            End If
        Next
        PrintFormat.ColumnHeading = StringTable.GetString(844446)
        CellValues(1, 0) = StringTable.GetString(804620)
        ' Sums the diagonal cells for groups 1..GroupCount of the selected table. This sum is then
        ' divided by cell (0,0). For example, a diagonal of 40 and 30 over 100 gives 0.7.
        Gamma = 0
        For ItemIndex = 1 To ReportState.GroupCount
            If ReportState.ModelType = 1 Then
                Gamma = Gamma + ReportState.ClassificationTable1(ItemIndex, ItemIndex)
            Else
                Gamma = Gamma + ReportState.ClassificationTable2(ItemIndex, ItemIndex)
            End If
        Next
        If ReportState.ModelType = 1 Then
            ' If cell (0,0) is zero or negative, the ratio is set to 0 to avoid dividing by zero.
            If ReportState.ClassificationTable1(0, 0) > 0 Then
                Curvature = Gamma / ReportState.ClassificationTable1(0, 0)
            Else
                Curvature = 0
            End If
        Else
            If ReportState.ClassificationTable2(0, 0) > 0 Then
                Curvature = Gamma / ReportState.ClassificationTable2(0, 0)
            Else
                Curvature = 0
            End If
        End If
        ' The ratio is formatted with a format string from the table and appended to the footer
        ' label.
        PrintFormat.Footer1 = StringTable.GetString(1112971) + (ValueFormatter.FormatValue(Curvature, StringTable.GetString(1018856)))
    End Sub

End Class
End Namespace
