' Reads a panel's report settings from fixed cell indexes, each taking the first paragraph value
' of a cell, and stores them in class-level fields. It then derives test limits and labels from
' those values and runs the comparison. If that comparison leaves Notes non-empty, it shows them
' and stops. Otherwise it writes each report section whose switch cell is nonzero, in a fixed
' order, and finishes with the settings report and a page refresh. The two column names are copied
' into the Mann-Whitney results before any test runs, so the tests and notes all see the same
' names.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder

    ''' <summary>
    ''' The arguments are only read here, never reassigned. The cells array must reach index 165,
    ''' because that is the highest cell read below.
    ''' </summary>
    Friend Sub CalculatePanelResults(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)

        ' Mode chooses the hypothesis branch and the section branch further down.
        Mode = procedureId
        GridCells = cells
        ActivePanel = panel

        'Set Title Runner
        ReportPrinter.InitializeRuler(HeData.TitleRuler)

        ' Only indexes 1 and 2 are used, so index 0 gets no period values.
        ReDim _columns(2)
        ' Each used column gets a Values array with indexes 0 to 2.
        ReDim _columns(1).Values(2)
        ReDim _columns(2).Values(2)

        ' The wait cursor is reset to the default on every exit: CLEAN_UP, TRAP_ERROR and
        ' SHOW_NOTES.
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        InitializeRulers()

        ' From here on, any runtime error jumps to TRAP_ERROR. The setup lines above are not
        ' covered.
        On Error GoTo TRAP_ERROR
        ValueTools.LoadLabels(Mode, RowNames)

        HypothesisTests.CreateMannWhitneyResult(MannWhitneyPrimary)
        HypothesisTests.CreateMannWhitneyResult(MannWhitneySecondary)
        HypothesisTests.CreateMannWhitneyResult(MannWhitneyCombined)

        'Initialize the Report Title
        ReportPrinter.ResetDocument(HeData)

        'Initialize
        ExportFormat = 3
        ' With ExportFormat at 3 the array runs from 0 to 3, but index 0 is left unset. Cells 1 to
        ' 3 supply the three variable numbers.
        ReDim ValueEntries(ExportFormat)
        ValueEntries(1).VarNo = SpecParser.ReadFirstValue(1, GridCells(1).ParagraphValues(0))
        ValueEntries(2).VarNo = SpecParser.ReadFirstValue(1, GridCells(2).ParagraphValues(0))
        ValueEntries(3).VarNo = SpecParser.ReadFirstValue(1, GridCells(3).ParagraphValues(0))

        ' Cells 4 and 5 hold the two column names. Trimming keeps stray spaces out of the titles
        ' and test labels.
        _columns(1).Name = Trim(GridCells(4).ParagraphValues(0))
        _columns(2).Name = Trim(GridCells(5).ParagraphValues(0))
        ' The hypothesis and rank-sum notes read the same names as Title and ColumnName.
        _columns(1).Title = _columns(1).Name
        _columns(2).Title = _columns(2).Name
        _columns(1).ColumnName = _columns(1).Name
        _columns(2).ColumnName = _columns(2).Name

        MannWhitneyPrimary.VarName(1) = _columns(1).Name
        MannWhitneyPrimary.VarName(2) = _columns(2).Name
        MannWhitneySecondary.VarName(1) = _columns(1).Name
        MannWhitneySecondary.VarName(2) = _columns(2).Name
        MannWhitneyCombined.VarName(1) = _columns(1).Name
        MannWhitneyCombined.VarName(2) = _columns(2).Name

        _variableLabels = GridCells(10).ParagraphValues(0)

        Rho = GridCells(11).ParagraphValues(0)

        'Results Page Info ................................
        ReDim _factors(ExportFormat)
        'Factor Info
        For SelectedIndex = 1 To ExportFormat
            ' Each factor takes its variable number first, and only then is resolved.
            _factors(SelectedIndex).Var.VarNo = ValueEntries(SelectedIndex).VarNo
            ColumnWriter.ResolveVariable(_factors(SelectedIndex))
        Next

        'ListReportData States and Factor Info.
        HeaderRows = 0

        ReportSettings.PageLayout.OutputWidth = 100
        Chi = GridCells(25).ParagraphValues(0)

        Offset2 = GridCells(9).ParagraphValues(0)
        ' A cell 9 value of 1 gives an offset of 0, and any other value gives 2. That offset is
        ' passed to all four GetFormat calls below.
        If Offset2 = 1 Then
            Offset2 = 0
        Else
            Offset2 = 2
        End If

        FileName = ValueFormatter.GetFormat(GridCells(19).ParagraphValues(0), Offset2)

        VariableName = ValueFormatter.GetFormat(GridCells(20).ParagraphValues(0), Offset2)

        FirstLabel = ValueFormatter.GetFormat(GridCells(21).ParagraphValues(0), Offset2)

        GroupName = ValueFormatter.GetFormat(GridCells(22).ParagraphValues(0), Offset2)

        ' If cell 6 is not numeric, the tolerance falls back to 20.
        If IsNumeric(GridCells(6).ParagraphValues(0)) Then
            Tolerance = MathHelper.ReadDouble(GridCells(6).ParagraphValues(0))
        Else
            Tolerance = 20.0#
        End If
        DegreesOfFreedom = GridCells(7).ParagraphValues(0)

        ' A nonzero cell 7 forces the tolerance to be positive.
        If DegreesOfFreedom <> 0 Then Tolerance = Math.Abs(Tolerance)

        ' LowerBound is the negated value of cell 28, or minus the tolerance if cell 28 is not
        ' numeric. For example, with tolerance 20 and cell 28 blank, LowerBound is -20.
        If IsNumeric(GridCells(28).ParagraphValues(0)) Then
            LowerBound = -MathHelper.ParseNumber(GridCells(28).ParagraphValues(0))
        Else
            LowerBound = -Tolerance
        End If

        ' For example, if cell 28 holds -30, LowerBound becomes 30. That exceeds a tolerance of
        ' 20, so it is replaced by -40.
        If LowerBound > Tolerance Then
            LowerBound = -2 * Math.Abs(Tolerance)
        End If

        TickLength = GridCells(12).ParagraphValues(0)
        GridSpacing = GridCells(13).ParagraphValues(0)
        LegendColumns = GridCells(129).ParagraphValues(0)
        LegendRows = GridCells(130).ParagraphValues(0)
        TitleOffset = GridCells(75).ParagraphValues(0)
        SubtitleOffset = GridCells(30).ParagraphValues(0)
        FooterOffset = GridCells(31).ParagraphValues(0)
        PageCount = GridCells(32).ParagraphValues(0)

        ' For modes 415 and 416, cell 145 (0 or 1) picks the alternative and the sign of Mu, and
        ' the two modes use opposite signs. With cell 69 at 5 and choice 0, mode 415 gives Mu = -5
        ' while mode 416 gives +5. Any other choice leaves Alternative and Mu unchanged.
        Select Case Mode
            Case 145 'One Sample
                Mu = MathHelper.ReadDouble(GridCells(69).ParagraphValues(0))
                Alternative = GridCells(145).ParagraphValues(0)
            Case 415 'One Sample - Differences
                Select Case GridCells(145).ParagraphValues(0)
                    Case 0
                        Alternative = FENBEFEN.Enums._AlternativeHypo.GreaterThan
                        Mu = -Math.Abs(MathHelper.ReadDouble(GridCells(69).ParagraphValues(0)))
                    Case 1
                        Alternative = FENBEFEN.Enums._AlternativeHypo.LessThan
                        Mu = Math.Abs(MathHelper.ReadDouble(GridCells(69).ParagraphValues(0)))
                End Select
            Case 416 'One Sample 50p
                Select Case GridCells(145).ParagraphValues(0)
                    Case 0
                        Alternative = FENBEFEN.Enums._AlternativeHypo.GreaterThan
                        Mu = Math.Abs(MathHelper.ReadDouble(GridCells(69).ParagraphValues(0)))
                    Case 1
                        Alternative = FENBEFEN.Enums._AlternativeHypo.LessThan
                        Mu = -Math.Abs(MathHelper.ReadDouble(GridCells(69).ParagraphValues(0)))
                End Select
            Case 417 'Two Sample Independent
                'Do Nothing.
        End Select

        ColumnWidth = GridCells(14).ParagraphValues(0)
        RowHeight = GridCells(36).ParagraphValues(0)
        LeftMargin = GridCells(15).ParagraphValues(0)
        TopMargin = GridCells(37).ParagraphValues(0)
        RightMargin = GridCells(16).ParagraphValues(0)
        LineWidth = GridCells(17).ParagraphValues(0)
        MarkerSize = GridCells(18).ParagraphValues(0)
        BottomMargin = GridCells(23).ParagraphValues(0)
        FontSize = GridCells(24).ParagraphValues(0)
        Level = GridCells(164).ParagraphValues(0)
        Ratio = MathHelper.ReadDouble(GridCells(165).ParagraphValues(0))

        'Data ----------------------------------------------------------------------
        PageIndex = CellWriter.GetCount()

        'Confidence Limits
        ConfidenceLevel = 1.0# - MathHelper.ReadDouble(GridCells(8).ParagraphValues(0)) / 100
        ' Cell 8 is a percentage. A value of 95 gives a ConfidenceLevel of 0.05 and a
        ' PooledVariance of 0.95, so the title formats 95. A value of 0 or below, or 100 or above,
        ' falls back to 0.05.
        If ConfidenceLevel <= 0 Or ConfidenceLevel >= 1 Then ConfidenceLevel = 0.05
        PooledVariance = 1 - ConfidenceLevel
        ReportTitle = Format(100 * PooledVariance, StringTable.GetString(896481)) & StringTable.GetString(909678)

        _currentValue = MathHelper.ReadDouble(GridCells(27).ParagraphValues(0))
        ' The value must lie strictly between 0 and 0.5, or it resets to 0.05. At 0.05, OutputPath
        ' formats 100 × (1 − 0.1) = 90.
        If _currentValue <= 0 Or _currentValue >= 0.5 Then _currentValue = 0.05
        OutputPath = Format(100 * (1 - (2 * _currentValue)), StringTable.GetString(896481)) & StringTable.GetString(909678)
        _defaultLabel = StringTable.GetString(913744) & ValueFormatter.FormatValue(_currentValue, StringTable.GetString(339757)) & StringTable.GetString(233983)
        YAxisLabel = StringTable.GetString(947594) & ValueFormatter.FormatValue(_currentValue, StringTable.GetString(339757))

        'Any Error Messages.
        RunComparison()
        ' If RunComparison leaves any notes, every section and the page refresh are skipped.
        If Len(Notes) > 0 Then GoTo SHOW_NOTES

        ReportSettings.PageLayout.OutputWidth = 100

        ' HeaderRows was zeroed above, so this block fills the screen title unless something in
        ' between set it. Setting it to 1 marks the title as done.
        If HeaderRows = 0 Then
            HeaderRows = 1
            ReportSettings.PageLayout.CurrentPage = 0
            'Screen Titel
            HeData.Ptt.Title = StringTable.GetString(963021)

            'Screen Line 1
            HeData.Ptt.Line1a = StringTable.GetString(635588)
            HeData.Ptt.Line1b = ExportPath

            'Screen Line 2
            HeData.Ptt.Line2a = StringTable.GetString(963124)
            HeData.Ptt.Line2b = StringTable.GetString(963157) & _columns(2).Name & StringTable.GetString(963180) & _columns(1).Name
            ReportSettings.PageLayout.PageBreakFlag = 0
        End If

        ' Each field loaded from a cell acts as a switch here, and a nonzero value writes that
        ' section.
        If TickLength <> 0 Then BuildTableSections()

        If GridSpacing <> 0 Then BuildTable()

        ' Mode 417 writes the equivalence sections and tests row pairs 1–2 and 3–4 into the
        ' secondary and combined results. The other modes test pair 5–6 into the primary result.
        ' ApplySectionLayout runs after the tests in mode 417 but before them in the other modes.
        If Mode = 417 Then
            If ColumnWidth <> 0 Then WriteEquivalenceLimits()
            If RowHeight <> 0 Then WriteEquivalenceSection()
            If LeftMargin <> 0 Then WriteEquivalenceTStatistics()
            If TopMargin <> 0 Then WriteEquivalenceProbabilities()
            If TitleOffset <> 0 Then
                HypothesisTests.RunMannWhitneyTest(1, 2, Matrix, BinCounts, MannWhitneySecondary)
                HypothesisTests.RunMannWhitneyTest(3, 4, Matrix, BinCounts, MannWhitneyCombined)
                WriteReport()
            End If
            If LegendRows <> 0 Then ApplySectionLayout()
        Else
            If LegendColumns <> 0 Then WriteAlternativeHypotheses()
            If LegendRows <> 0 Then ApplySectionLayout()
            If TitleOffset <> 0 Then
                HypothesisTests.RunMannWhitneyTest(5, 6, Matrix, BinCounts, MannWhitneyPrimary)
                BuildReport()
            End If
        End If
        If Level <> 0 Then WriteNormalityTables()

        If RightMargin <> 0 Then BuildScatterPlot()

        If LineWidth <> 0 Then BuildScatterPlots()

        If MarkerSize <> 0 Then BuildRotatedScatterPlot()

        If BottomMargin <> 0 Then BuildPairedScatterPlot()

        If FontSize <> 0 Then BuildProbabilityPlot()

        'Reports ------------------------------------------------------------------
        ReportPrinter.ReserveSectionSlots(0, SectionCount, _sectionLists, RowNames)

        ' The settings report is written last, after every section, using the same header data.
        ActivePanel.WriteProcSettingsReport(1, HeData)

' Reached both on normal completion and through Resume after an error, so the page display is
' refreshed in either case.
CLEAN_UP:
        ReportPrinter.RefreshPageDisplay(True)

        Cursor.Current = Cursors.Default
        Exit Sub

TRAP_ERROR:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ' Resume clears the error state before continuing at CLEAN_UP.
        Resume CLEAN_UP

' Reached only from the notes check. It ends the method without refreshing the page display.
SHOW_NOTES:
        Cursor.Current = Cursors.Default
        MsgBox(Notes, MsgBoxStyle.OkOnly)

    End Sub

End Class
End Namespace
