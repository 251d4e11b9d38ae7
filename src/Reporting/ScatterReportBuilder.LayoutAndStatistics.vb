' Writes three parts of the scatter report: a table of raw values sampled at widening index steps,
' a table of per-column values with their names, and per-point prediction cells written into a
' grid. The two table builders share RulerPending and LoopIndex with the rest of the class.
' Setting RulerPending to 0 makes the next row reprint the section title and column headers, which
' happens at the start and whenever the current page reaches PageLimit. ComputeStatistics calls
' ParameterOptimizer.PredictionParts for each point to fill LowerLimit and UpperLimit. It then
' writes those limits and their ratio to the columns held in GroupSize, ErrorCode and LastColumn,
' but only where each of these is positive.
Namespace Reporting
Partial Friend NotInheritable Class ScatterReportBuilder
#Region "Classes"

#End Region

#Region "Variables"

#End Region

#Region "Modules"

    Private Sub BuildSectionLayout()
        ' Runs only when HasAnnotation is exactly 1 and there is at least one index beyond 0.
        If HasAnnotation <> 1 Or (ChartDataSource.LastValueIndex <= 0) Then Exit Sub

        RulerPending = 0 ' indicates section titles have not been printed

        TitleState = 1

        ' Starting at -1 lets the first step of 1 land on index 0.
        LoopIndex = -1

        HeadingSection.FirstSectionTitle = 1

        While True
            LoopIndex = LoopIndex + TitleState

            ' Clamping keeps the final index from being skipped when a large step overshoots it.
            ' For example, with LastValueIndex 7 the indices are 0 to 5, then 10 clamped to 7.
            If (LoopIndex > ChartDataSource.LastValueIndex) Then
                LoopIndex = ChartDataSource.LastValueIndex
            End If

            'Print section title if not already printed

            If RulerPending = 0 Then
                ReportSettings.PageLayout.OutputWidth = 20
                ProgressReporter.DoEvents()

                HeadingSection.TitleRuler = Rulers(1)

                ReportPrinter.WriteTitleBlock(HeadingSection)
                ReportPrinter.ApplyTabStops(Rulers(1), HeadingSection)

                ReportPrinter.ApplyFormatting(HeadingSection, 1, 1)
                ReportPrinter.WriteSectionTitle((StringTable.GetString(1077991)), 0, HeadingSection)

                ReportPrinter.WriteBlankLine(HeadingSection)

                ReportPrinter.ApplyTabStops(Rulers(4), HeadingSection)
                ReportPrinter.WriteCells((StringTable.GetString(908445)), 0, (StringTable.GetString(1078072)), 0, HeadingSection)
                ReportPrinter.WriteCells((StringTable.GetString(808514)), 0, (StringTable.GetString(37189) & ChartDataSource.CriterionShort & StringTable.GetString(36888)), 0, HeadingSection)
                ReportPrinter.ApplyFormatting(HeadingSection, 0, 0)

                RulerPending = 1
            End If

            ReportPrinter.WriteCells(LoopIndex, 0, RawValues(LoopIndex), PaddingWidth, HeadingSection)

            ' When the page limit is reached, the page counter restarts at 1 and the title and
            ' headers are printed again above the next row.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                ReportSettings.PageLayout.CurrentPage = 1
                RulerPending = 0
            End If

            ' The thresholds are checked in ascending order, so the largest one reached wins. The
            ' indices run 0 to 5, then every 5 to 50, then every 10 to 100, every 20 to 200, and
            ' every 50 after that.
            If (LoopIndex >= 5) Then TitleState = 5
            If (LoopIndex >= 50) Then TitleState = 10
            If (LoopIndex >= 100) Then TitleState = 20
            If (LoopIndex >= 200) Then TitleState = 50

            ' The loop exits only after the last index has been printed.
            If (LoopIndex >= ChartDataSource.LastValueIndex) Then Exit While

        End While

        ReportPrinter.WriteBlankLine(HeadingSection)

    End Sub

    Private Sub BuildRowLayout()
        If ChartDataSource.ShowRowTable <> 1 Then Exit Sub

        RulerPending = 0
        HeadingSection.FirstSectionTitle = 1

        ' The upper bound is inclusive. If LastRowIndex is negative, no rows are written, but the
        ' label and blank line below still are.
        For LoopIndex = 0 To ChartDataSource.LastRowIndex
            'Print section title if not already printed
            If RulerPending = 0 Then
                ReportSettings.PageLayout.OutputWidth = 20
                ProgressReporter.DoEvents()

                HeadingSection.TitleRuler = Rulers(1)

                ReportPrinter.WriteTitleBlock(HeadingSection)
                ReportPrinter.ApplyTabStops(Rulers(1), HeadingSection)
                ReportPrinter.ApplyFormatting(HeadingSection, 1, 1)
                ReportPrinter.WriteSectionTitle((StringTable.GetString(1078109)), 0, HeadingSection)
                ReportPrinter.WriteBlankLine(HeadingSection)

                ReportPrinter.ApplyTabStops(Rulers(4), HeadingSection)

                ReportPrinter.WriteCells((StringTable.GetString(908445)), 0, StringTable.GetString(799926), 0, HeadingSection)
                ReportPrinter.WriteCells((StringTable.GetString(808514)), 0, (StringTable.GetString(1078186)), 0, (StringTable.GetString(1078215)), 0, HeadingSection)
                ReportPrinter.ApplyFormatting(HeadingSection, 0, 0)

                ' A section entry is added each time the headers are printed, including again
                ' after a page break.
                ReportPrinter.AddSectionEntry(2, 2, RulerMarks, Sections)

                RulerPending = 1
            End If

            ReportPrinter.WriteCells(LoopIndex, 0, ColumnValues(LoopIndex), PaddingWidth, ColumnNames(LoopIndex), 0, HeadingSection)

            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                ReportSettings.PageLayout.CurrentPage = 1
                RulerPending = 0
            End If
        Next LoopIndex

        ReportPrinter.WriteCells(RowLabelA, 0, HeadingSection)
        ReportPrinter.WriteBlankLine(HeadingSection)
        ' The label is cleared after writing so a later call does not print it again.
        RowLabelA = ""
    End Sub

    Private Sub ComputeStatistics()
        ' Nothing is computed unless FirstColumn is positive.
        If FirstColumn <= 0 Then Exit Sub

        For SectionIndex = 1 To ChartDataSource.PointCount
            'Show progress

            If (SectionIndex Mod 100) = 0 Then ProgressReporter.DoEvents()

            ParameterOptimizer.PredictionParts(1, SectionIndex, ChartDataSource, ValueMatrix, UpperLimit, LowerLimit)

            If GroupSize > 0 Then
                CellWriter.WriteNumber(LowerLimit, Math.Abs(ChartDataSource.RowList(SectionIndex)), GroupSize)
            End If

            If ErrorCode > 0 Then
                CellWriter.WriteNumber(UpperLimit, Math.Abs(ChartDataSource.RowList(SectionIndex)), ErrorCode)
            End If

            If LastColumn > 0 Then
                ' An empty cell is written when either limit equals -1.7E+308 or the limits sum to
                ' zero, which also keeps the division below from dividing by zero.
                If (LowerLimit = -1.7E+308) Or (UpperLimit = -1.7E+308) Or (LowerLimit + UpperLimit = 0) Then
                    CellWriter.WriteText("", Math.Abs(ChartDataSource.RowList(SectionIndex)), LastColumn)
                Else
                    ' The cell holds the upper share of the total. For example, LowerLimit 3 and
                    ' UpperLimit 1 give 1 / 4 = 0.25.
                    CellWriter.WriteNumber(UpperLimit / (LowerLimit + UpperLimit), Math.Abs(ChartDataSource.RowList(SectionIndex)), LastColumn)
                End If
            End If

        Next SectionIndex
    End Sub

#End Region

End Class
End Namespace
