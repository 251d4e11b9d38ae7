' Builds a multi-section comparison report on the owner panel from an array of ruler records, one
' section per compared pair. Text, numeric limits and layout values are read from fixed positions
' in the ruler array into the class's shared fields, which the section builders called in the
' loops then use. The input type picks which ruler supplies the variable spec. Pairs are formed
' either among the data points alone or, when break variables exist, between break groups for each
' data point. Each pair gets a comparison, box plots and a summary, then a page break except after
' the last.
Namespace Reporting
Partial Friend NotInheritable Class FactorReportBuilder

    Friend Sub BuildPanelResults(ByRef procNumber As Int32, ByRef cellRecords() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        ' The arguments are kept in shared fields because the other section builders of this class
        ' read them instead of taking parameters.
        RulerList = cellRecords
        OwnerPanel = panel
        ReportPrinter.InitializeRuler(HeType.TitleRuler)
        'labels dim 
        FirstLabels = New String(4) {}
        CorrelationItems = New BootSettings.ChartSeries(0) {}
        Factors = New Factors.FactorType(5) {}

        ' ReDim drops any contents left from an earlier run; CellData is later handed to
        ' SetupBreaks.
        ReDim CellData(1, 1)
        ReDim Sections(1)

        ' Errors raised from here on restore the cursor, show a fatal error and resume at DoEnd,
        ' so the page display is still refreshed.
        On Error GoTo err1
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ReportSettings.RulerCounter = 0
        Dim seed As Single = 0
        RandomSource.InitSeed(seed)

        InitRulers()

        ValueTools.LoadProcStrings(procNumber, ReportStrings)

        SecondExpression = ValueFormatter.FormatValue(RulerList(151).ParagraphValues(0), ColumnCount)
        FirstSummaryText = ValueFormatter.FormatValue(RulerList(153).ParagraphValues(0), ColumnCount)
        FirstLabelText = ValueFormatter.FormatValue(RulerList(154).ParagraphValues(0), ColumnCount)
        SecondSummaryText = ValueFormatter.FormatValue(RulerList(152).ParagraphValues(0), ColumnCount)

        ' The input type decides which ruler holds the variable spec that ReadVariables parses
        ' into DataPointCount and AllFactors.
        InputType = CType(RulerList(122).ParagraphValues(0), FENBEFEN.Enums._InputType)

        HypothesisTests.ApplyInputsPercent(2, CorrelationItems(0), RulerList)
        Select Case InputType
            Case FENBEFEN.Enums._InputType.RespColGrpCol
                CellWriter.ReadVariables(RulerList(63).ParagraphValues(0), 0, 0, DataPointCount, AllFactors)

            Case FENBEFEN.Enums._InputType.TwoCols
                VariableIndex = SpecParser.ReadFirstValue(1, RulerList(123).ParagraphValues(0))
                FirstDimension = SpecParser.ReadFirstValue(1, RulerList(124).ParagraphValues(0))

                ' In the two-column case the spec is built as text from the two numbers read
                ' above, joined by a table string.
                ResultObject = VariableIndex.ToString & StringTable.GetString(50054) & FirstDimension.ToString

                CellWriter.ReadVariables(ResultObject, 0, 0, DataPointCount, AllFactors)

            Case Else
                CellWriter.ReadVariables(RulerList(125).ParagraphValues(0), 0, 0, DataPointCount, AllFactors)

        End Select

        ' With no variables to compare, the message from ReportStrings(70) is shown through err3,
        ' which ends the method without refreshing the page display.
        If DataPointCount <= 0 Then
            SecondNoteText = ReportStrings(70)
            GoTo err3
        End If

        MaxValue = MathHelper.ReadDouble(RulerList(142).ParagraphValues(0))
        XMin = MathHelper.ReadDouble(RulerList(140).ParagraphValues(0))
        XMax = MathHelper.ReadDouble(RulerList(141).ParagraphValues(0))
        UpperBound = MathHelper.ReadDouble(RulerList(149).ParagraphValues(0))
        RowEnd = CInt(RulerList(127).ParagraphValues(0))
        RowStart = CInt(RulerList(128).ParagraphValues(0))
        ColumnIndex = CInt(RulerList(146).ParagraphValues(0))
        LegendRows = CInt(RulerList(155).ParagraphValues(0))
        LegendColumns = CInt(RulerList(156).ParagraphValues(0))
        FirstRow = CInt(RulerList(145).ParagraphValues(0))
        LeftMargin = CInt(RulerList(129).ParagraphValues(0))
        PlotTop = CInt(RulerList(137).ParagraphValues(0))
        MarkerSize = CInt(RulerList(130).ParagraphValues(0))
        PlotWidth = CInt(RulerList(138).ParagraphValues(0))
        LineWidth = CInt(RulerList(139).ParagraphValues(0))
        TopMargin = CInt(RulerList(132).ParagraphValues(0))
        SectionCount = CInt(RulerList(131).ParagraphValues(0))
        ColumnStart = CInt(RulerList(43).ParagraphValues(0))
        RightMargin = CInt(RulerList(76).ParagraphValues(0))
        SecondDimension = CInt(RulerList(72).ParagraphValues(0))
        StatusCode = CInt(RulerList(73).ParagraphValues(0))
        PlotHeight = CInt(RulerList(77).ParagraphValues(0))
        ColumnEnd = CInt(RulerList(78).ParagraphValues(0))
        BottomMargin = CInt(RulerList(75).ParagraphValues(0))
        ChartWidth = CInt(RulerList(30).ParagraphValues(0))
        ChartHeight = CInt(RulerList(31).ParagraphValues(0))
        PlotLeft = CInt(RulerList(32).ParagraphValues(0))
        AxisTickCount = CInt(RulerList(103).ParagraphValues(0))
        ' The sample count is the absolute value rounded by CInt, so a stored -1000 gives 1000.
        T2Data.MCSamples = CInt(Math.Abs(MathHelper.ReadDouble(RulerList(104).ParagraphValues(0))))

        MaxSampleIndex = CellWriter.GetCount()
        ' The sample range is kept at least 1 wide, so StartIndex never exceeds EndIndex.
        If MaxSampleIndex < 1 Then
            MaxSampleIndex = 1
        End If
        StartIndex = 1
        EndIndex = MaxSampleIndex
        FirstMedian = MathHelper.ReadDouble(RulerList(69).ParagraphValues(0))

        ColumnCount = 0
        If ColumnCount = 1 Then
            ColumnCount = 0
        Else
            ColumnCount = 2
        End If

        LowerBound = MathHelper.ReadDouble(RulerList(70).ParagraphValues(0))
        ' Converts a percentage into its complement as a fraction: a MaxValue of 95 gives 0.05.
        MinValue = 1 - MaxValue / 100

        Caption = MaxValue.ToString

        NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, ReportSettings.MessageTexts(65))
        ReportPrinter.ResetDocument(HeType)

        If InputType = FENBEFEN.Enums._InputType.RespColGrpCol Then
            CellWriter.ReadVariables(RulerList(126).ParagraphValues(0), 0, 0, CountA, SecondFactors)
            ' At most five break variables are taken, which fits Factors indices 1 to 5; index 0
            ' is left unused.
            BreakParm.MaxBreaks = MathHelper.SmallerOf(5, CountA)

            For FactorIndex = 1 To BreakParm.MaxBreaks
                Factors(FactorIndex).Varin = SpecParser.ReadFirstValue(0, SecondFactors(FactorIndex).Var.VarNo.ToString)
            Next

        Else
            BreakParm.MaxBreaks = 1

            For FactorIndex = 1 To BreakParm.MaxBreaks
                Factors(FactorIndex).Varin = SpecParser.ReadFirstValue(0, "")
            Next
        End If

        ' NumVars and NumBreaks, tested below, are not assigned in this method, so the choice of
        ' loop depends on what SetupBreaks leaves in BreakParm.
        ColumnWriter.SetupBreaks(BreakParm, Factors, CellData, False, False, 0)

        ReportSettings.PageLayout.OutputWidth = 100
        ProgressReporter.DoEvents()

        If BreakParm.NumVars = 0 Then
            ' Fewer than two data points leave no pair to compare, so the method only restores the
            ' cursor and leaves without the settings report.
            If DataPointCount < 2 Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If
            ' Each unordered pair of data points is visited once: with 3 points the sections are
            ' (1,2), (1,3) and (2,3).
            For FactorIndex = 1 To DataPointCount
                For LevelIndex = FactorIndex + 1 To DataPointCount
                    RunMeanComparison()
                    ProgressReporter.DoEvents()
                    BuildBoxPlots()
                    ProgressReporter.DoEvents()
                    WriteSectionSummary()
                    ' True for every pair except the last; with 3 points (1,2) and (1,3) pass,
                    ' while (2,3) fails because 2 < 2 and 3 < 3 are both false, so no page follows
                    ' the final section.
                    If FactorIndex < DataPointCount - 1 Or LevelIndex < DataPointCount Then
                        ReportSettings.PageLayout.PageBreakFlag = -1
                        ReportPrinter.InsertPageBreakIfNeeded(HeType)
                        ReportSettings.PageLayout.CurrentPage = 0
                    End If
                    ProgressReporter.DoEvents()
                Next
            Next
        Else
            ' For each data point every unordered pair of break groups gets its own section, so 2
            ' points and 3 groups give 6 sections.
            For FactorIndex = 1 To DataPointCount
                For FirstGroupCode = 1 To BreakParm.NumBreaks
                    For SecondGroupCode = FirstGroupCode + 1 To BreakParm.NumBreaks
                        BuildFactorReport()
                        ProgressReporter.DoEvents()
                        BuildBoxPlots()
                        ProgressReporter.DoEvents()
                        WriteSectionSummary()
                        ' False only for the final combination, FactorIndex = DataPointCount with
                        ' groups NumBreaks - 1 and NumBreaks, so no page break follows the last
                        ' section.
                        If FactorIndex < DataPointCount Or FirstGroupCode < BreakParm.NumBreaks - 1 Or SecondGroupCode < BreakParm.NumBreaks Then
                            ReportSettings.PageLayout.PageBreakFlag = -1
                            ReportPrinter.InsertPageBreakIfNeeded(HeType)
                            ReportSettings.PageLayout.CurrentPage = 0
                        End If
                        ProgressReporter.DoEvents()
                    Next
                Next
            Next

        End If

        ReportPrinter.ReserveSectionSlots(0, RulerCount, Sections, ReportStrings)

        ' The settings report is written only after all sections, and is skipped on the error and
        ' early exit paths.
        OwnerPanel.WriteProcSettingsReport(1, HeType)
DoEnd:
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
err1:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()
        Resume DoEnd
' Reached only through the explicit GoTo above, not as an error handler; after the message the
' method falls through to End Sub.
err3:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(SecondNoteText)

    End Sub

End Class
End Namespace
