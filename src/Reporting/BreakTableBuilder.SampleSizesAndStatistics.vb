' Builds a box plot and its summary report for a break table. PrepareStatistics fills OutputGrid
' cell by cell through a section-specific fill routine, copies the grid's numeric block and its
' row and column labels into arrays, then draws an interaction plot and shows the plot form.
' WriteTitleAndSummaryStatistics writes the title block, a box plot section heading and a
' two-column table of formatted statistics. Both rely on Rank, Order, Repeat and LineCount, which
' PrepareStatistics sets.
Imports System.Math
Namespace Reporting
Partial Friend NotInheritable Class BreakTableBuilder
    Private Sub WriteTitleAndSummaryStatistics()
        'report the title and sample sizes
        ReportSettings.PageLayout.OutputWidth = 17
        Header.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(Header)
        ReportPrinter.ApplyFormatting(Header, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(1), Header)
        Header.FirstSectionTitle = 1
        'Box Plot
        ReportPrinter.WriteSectionTitle(StringTable.GetString(669157), SectionTreeTitle, 0, Header)
        ' The title color applies only to the optional plot title line and is cleared straight
        ' after it, so later cells use default coloring.
        Header.Color = Drawing.Color.FromArgb(ReportSettings.TitleColor)
        If ReportSettings.ShowPlotTitle <> 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(37189) & SectionTreeTitle & StringTable.GetString(36888), 0, Header)
        End If
        Header.Color = Nothing
        ReportPrinter.ApplyFormatting(Header, 0, 0)
        ReportPrinter.WriteBlankLine(Header)
        ' When at most one data column or one data row is left after the label offsets, a single
        ' message line replaces the table; for example Rank 3 with Repeat 1 leaves 2 columns, so
        ' the table is written.
        If Rank - Repeat <= 1 Or Order - LineCount <= 1 Then
            ReportPrinter.WriteCells(StringTable.GetString(869368), 0, Header)
        Else
            'tables
            ReportPrinter.ApplyTabStops(_rulers(9), Header)
            ReportPrinter.ApplyFormatting(Header, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(340278), 0, StringTable.GetString(340963), 0, Header)
            ReportPrinter.ApplyFormatting(Header, 0, 0)
            ' Each statistic row pairs a label with its value, formatted with the shared Suffix.
            ReportPrinter.WriteCells(StringTable.GetString(868795), 0, ValueFormatter.FormatValue(Slope, Suffix), DoubleFlag, Header)

            ReportPrinter.WriteCells(StringTable.GetString(868774), 0, ValueFormatter.FormatValue(LeftMargin, Suffix), DoubleFlag, Header)
            '
            'T1 from T Distribution is undefined when DF is zero.
            '
            If Not (RightMargin + Weight = 0) And Not (RightMargin = -1.7E+308) Then
                MaxValue = Sqrt(RightMargin / (RightMargin + Weight))
            Else
                MaxValue = -1.7E+308
            End If
            ReportPrinter.WriteCells(StringTable.GetString(868802), 0, ValueFormatter.FormatValue(MaxValue, Suffix), DoubleFlag, Header)

            ' Example: Slope 2 and Variance 16 give Sqrt(4 / 4) = 1; zero or negative Variance
            ' yields -1.7E+308 instead.
            If Variance > 0 Then
                MaxValue = Sqrt(Slope * Slope / Sqrt(Variance))
            Else
                MaxValue = -1.7E+308
            End If
            ReportPrinter.WriteCells(StringTable.GetString(868869), 0, ValueFormatter.FormatValue(MaxValue, Suffix), DoubleFlag, Header)

            ReportPrinter.WriteCells(StringTable.GetString(868896), 0, ValueFormatter.FormatValue(MinValue, Suffix), DoubleFlag, Header)

            ReportPrinter.WriteCells(StringTable.GetString(868949), 0, ValueFormatter.FormatValue(Threshold, Suffix), DoubleFlag, Header)

            ReportPrinter.WriteCells(StringTable.GetString(869008), 0, ValueFormatter.FormatValue(Scale, Suffix), DoubleFlag, Header)

            ReportPrinter.WriteCells(StringTable.GetString(869041), 0, ValueFormatter.FormatValue(Epsilon, Suffix), DoubleFlag, Header)

            ReportPrinter.WriteCells(StringTable.GetString(869072), 0, ValueFormatter.FormatValue(Delta, Suffix), DoubleFlag, Header)

            ReportPrinter.WriteCells(StringTable.GetString(869157), 0, ValueFormatter.FormatValue(Cutoff, Suffix), DoubleFlag, Header)

            ReportPrinter.WriteCells(StringTable.GetString(219097), 0, ValueFormatter.FormatValue(Gamma, Suffix), DoubleFlag, Header)
        End If
        ReportPrinter.WriteSectionBreaks(Header)
    End Sub
    Private Sub PrepareStatistics()
        '
        'Extract the data into arrays
        '
        Rank = LastColumn - 1
        Order = RowTotal - 1
        ReDim OutputGrid(RowTotal + 1, LastColumn + 1)
        ReDim RowWidths(RowTotal)

        Phase = 1
        Dim plotTitle As String
        ' Every cell in 1..Order by 1..Rank goes through the same section routine, and plotTitle
        ' and Label are reassigned on each pass, so the last pass sets what the plot uses.
        For CurrentRowIndex = 1 To Order
            PreviousRow = CurrentRowIndex
            For CurrentColumn = 1 To Rank
                Select Case SectionIndex
                    Case 1
                        FillStatistic1()
                        plotTitle = StringTable.GetString(411654)
                        Label = StringTable.GetString(623777)
                    Case 2
                        FillStatistic2(False)
                        plotTitle = StringTable.GetString(947762)
                        Label = StringTable.GetString(945732)
                    Case 3
                        FillStatistic3(False)
                        plotTitle = StringTable.GetString(1187936) & Comment
                        Label = StringTable.GetString(1187975) & Comment
                    Case 4
                        FillStatistic4(False)
                        plotTitle = StringTable.GetString(1187936) & Unit
                        Label = StringTable.GetString(1187975) & Unit
                    Case 5
                        FillStatistic5()
                        plotTitle = StringTable.GetString(868290)
                        Label = StringTable.GetString(1070612)
                    Case 6
                        FillStatistic6()
                        plotTitle = StringTable.GetString(868365)
                        Label = StringTable.GetString(1340708)
                    Case 7
                        FillStatistic7()
                        plotTitle = StringTable.GetString(868414)
                        Label = StringTable.GetString(1340755)
                    Case Else
                        FillStatistic8()
                        plotTitle = StringTable.GetString(868471)
                        Label = StringTable.GetString(1340810)
                End Select
            Next
        Next

        ' Repeat and LineCount are chosen as 1 or 0 depending on whether these input cells are
        ' empty, and they shift where the data block starts by that many columns and rows.
        Repeat = BreakVariableLoader.SelectInt(InputGrid(1, 1) = "", 1, 0)
        LineCount = BreakVariableLoader.SelectInt(InputGrid(2, 0) = "", 1, 0)

        '
        'If only one column remains, quit.
        '
        If Rank - [Step] - Repeat <= 1 Then Exit Sub
        '
        'If only one row remains, quit.
        '
        If Order - Group - LineCount <= 1 Then Exit Sub

        ' Data rows start at 1 + LineCount and data columns at 1 + Repeat; Row counts the data
        ' cells, so Rank 4, Repeat 1, Order 5, LineCount 1 gives 3 * 4 = 12.
        [Variant] = 1 + LineCount
        Stage = 1 + Repeat
        Row = (Rank - Repeat) * (Order - LineCount)
        ' These arrays are filled from index 1, and index 0 stays unused.
        Dim values(Order, Rank) As Double
        Dim rowNames(Order) As String
        Dim columnNames(Rank) As String
        Gap = 0
        'Extract row names
        For rowIndex As Integer = [Variant] To Order
            Gap += 1
            ' The row name is taken from input row rowIndex + 1, matching the one-row offset used
            ' when reading OutputGrid below.
            rowNames(Gap) = InputGrid(rowIndex + 1, 0)
        Next
        Gap = 0
        'Extract column names
        For columnIndex As Integer = Stage To Rank
            Gap += 1
            ' A non-empty header from row 0 is joined to the row 1 label with a separator string;
            ' if the header is empty, only the row 1 label is used.
            columnNames(Gap) = If(InputGrid(0, columnIndex) <> "", InputGrid(0, columnIndex) & StringTable.GetString(50054), "") & InputGrid(1, columnIndex)
        Next

        'init the data array index for rows
        Dim dataRow As Integer = 0
        'Fill values with data
        For Rows = [Variant] To Order
            dataRow += 1
            Gap = 0
            For Columns = Stage To Rank
                Gap += 1
                ' CDbl raises an exception if a grid cell cannot be converted to a number.
                values(dataRow, Gap) = CDbl(OutputGrid(Rows + 1, Columns))
            Next
        Next

        Notes = Comment
        SectionTitle = Unit
        ' A value of 1 in this legend entry adds the header's second line as the plot subtitle.
        Rows = CInt(Legends(118).ParagraphValues(0))
        Dim subtitle As String = ""
        If Rows = 1 Then subtitle = Header.Ptt.Line2b
        ' FirstRow and LastRowIndex are reused here as Legends indexes whose values are passed to
        ' the plot form.
        FirstRow = 84
        LastRowIndex = 85
        ReportWriter4.WriteInteractionPlot(Order, Rank, values, rowNames, columnNames, Notes, Label, SectionTitle, plotTitle, subtitle, BoxPlot)
        ReportWriter4.ShowPlotForm(FENBEFEN.Enums._FormType.BoxPlot, ReportWriter4.FormOption.None, Row, BoxPlot, MinBin, Names, Legends(FirstRow).ParagraphValues(0), CInt(Legends(LastRowIndex).ParagraphValues(0)), Panel, IsEnabled)
        ' Clearing IsEnabled means the enabled option applies only to this one showing of the
        ' form.
        IsEnabled = False
    End Sub
End Class
End Namespace
