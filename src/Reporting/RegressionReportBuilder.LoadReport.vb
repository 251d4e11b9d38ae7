' Reads the regression report's settings from the cell records, checks them, and builds a sorted
' list of positive chart values. It then runs the regression pipeline and writes plots and tables
' once for each response variable. Settings are copied into class fields before the work starts.
' Each pass puts one response into the shared slot of Factors, ValueList and GroupNames. It then
' calls PrepareRegressionData, ComputeCorrelationMatrix, ValidateVariables and ComputeRegression
' in that order, and writes output only if the pass succeeded. Runtime errors go to a fatal-error
' handler, while failed checks show a message box and end the run.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
Partial Friend NotInheritable Class RegressionReportBuilder

    ''' <summary>
    ''' Settings and panel are stored in the class fields Sections and MainPanel, so every later
    ''' step reads the same records by fixed section index.
    ''' </summary>
    Friend Sub LoadReport(ByRef language As Integer, ByRef settings() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim histAxis As String
        Dim histTitle As String
        Dim probTitle As String

        Sections = settings
        MainPanel = panel
        ReportPrinter.InitializeRuler(ReportHeader.TitleRuler)
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ReDim FormatCodes(4)
        ReDim ColumnFormats(4)
        ' The handler is armed only after the ruler, cursor and format arrays are set up, so an
        ' error in those first steps does not reach L1.
        On Error GoTo L1
        ValueTools.LoadMessages(language, Messages)
        ' Sections 204, 205 and 206 are read as variable lists. WarningFlag receives the response
        ' count, MaxIndex the predictor count and ColumnLimitCount the weight count, with the
        ' variables stored in FactorsA, Factors and FactorsB.
        PanelIndex = CInt(Sections(210).Values(0))
        CellWriter.ReadVariables(Sections(204).Values(0), 0, 0, WarningFlag, FactorsA)
        CellWriter.ReadVariables(Sections(205).Values(0), 0, 0, MaxIndex, Factors)
        CellWriter.ReadVariables(Sections(206).Values(0), 0, 0, ColumnLimitCount, FactorsB)
        ' A run needs at least one response and one predictor. Either count at zero stops before
        ' the document is reset.
        If WarningFlag = 0 Then
            ErrorMessage = Messages(22)
            GoTo L2
        End If
        If MaxIndex = 0 Then
            ErrorMessage = Messages(26)
            GoTo L2
        End If
        ' A stored 1 becomes 0 and any other value becomes 2. The result decides which default
        ' format a zero digit setting gets below.
        ZeroValue = CInt(Sections(211).Values(0))
        If ZeroValue = 1 Then
            ZeroValue = 0
        Else
            ZeroValue = 2
        End If
        ' Format rows 1 to 6 come from sections 190 to 195. A digit setting of n above zero gives
        ' a decimal format built from n minus 1.
        For RowCursor = 1 To 6
            ItemCount = CInt(Sections(RowCursor + 189).Values(0))
            Select Case ItemCount
                Case 0
                    If ZeroValue = 2 Then
                        FormatSpecs(RowCursor) = StringTable.GetString(180486)
                    Else
                        FormatSpecs(RowCursor) = StringTable.GetString(2549)
                    End If
                Case Else
                    FormatSpecs(RowCursor) = IndexHelper.GetDecimalFormat(ItemCount - 1, 20, True)
            End Select
        Next
        ' ChartValues grows in steps of 100 whenever the running count passes its capacity. The
        ' same check appears at each place a value is added.
        ArrayCapacity = 100
        ReDim ChartValues(ArrayCapacity)
        ValidOutputRows = 0
        For RowCursor = 1 To 7
            ' Seven 4-character fields of a table string are parsed as section indexes. The value
            ' of each section turns that decade of chart values on or off.
            PreviousIndex = CInt(Val(Mid(StringTable.GetString(1245929), 4 * (RowCursor - 1) + 1, 4)))
            If CBool(Sections(PreviousIndex).Values(0)) Then
                If RowCursor = 7 Then
                    DatasetCount = 10
                Else
                    DatasetCount = 9
                End If
                For CurrentGroup = 1 To DatasetCount
                    ValidOutputRows = ValidOutputRows + 1
                    ThresholdValue += SumValues
                    If ValidOutputRows > ArrayCapacity Then
                        ArrayCapacity = ArrayCapacity + 100
                        ReDim Preserve ChartValues(ArrayCapacity)
                    End If
                    ' Decade r adds k/10^(8−r). For example, r = 1 gives 1e-7 to 9e-7, and r = 7
                    ' gives 0.1 to 1.0, since the last decade runs to 10.
                    ChartValues(ValidOutputRows) = CurrentGroup / 10 ^ (8 - RowCursor)
                Next
            End If
        Next
        ' A negative value is clamped to 0, and 0 is later treated as no extra chart value.
        SelectedValue = MathHelper.ReadDouble(Sections(237).Values(0))
        If SelectedValue < 0 Then
            SelectedValue = 0
        End If
        IsMultiRegression = CInt(Sections(238).Values(0))
        If IsMultiRegression <> 0 Then
            ' The raw value of section 237 is passed by reference to a late-bound member of the
            ' Strings module. If the call writes back, the new value replaces the stored one. The
            ' result must equal a table string for ShowTrendFlag to become 1.
            Dim caseArgs As Object() = New Object() {Sections(237).Values(0)}
            Dim caseCopyBack As Boolean() = New Boolean() {True}
            Dim caseValue As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), caseArgs, Nothing, Nothing, caseCopyBack)
            If caseCopyBack(0) Then
                Sections(237).Values(0) = caseArgs(0)
            End If
            If caseValue = StringTable.GetString(1245986) Then
                ShowTrendFlag = 1
            Else
                ShowTrendFlag = 0
            End If
        Else
            ShowTrendFlag = 0
        End If
        ' The iteration limit is held in the range 1 to 1000. A value below 1 becomes 10, not 1,
        ' and 5000 becomes 1000.
        MaxIterations = MathHelper.ReadDouble(Sections(184).Values(0))
        If MaxIterations < 1 Then
            MaxIterations = 10
        End If
        If MaxIterations > 1000 Then
            MaxIterations = 1000
        End If
        If SelectedValue > 0 Then
            ValidOutputRows = ValidOutputRows + 1
            If ValidOutputRows > ArrayCapacity Then
                ArrayCapacity = ArrayCapacity + 100
                ReDim Preserve ChartValues(ArrayCapacity)
            End If
            ChartValues(ValidOutputRows) = SelectedValue
        End If
        RangeWidth = MathHelper.ReadDouble(Sections(235).Values(0))
        BasisValue = MathHelper.ReadDouble(Sections(236).Values(0))
        SumValues = MathHelper.ReadDouble(Sections(229).Values(0))
        ' A regular series is added only when the step is positive, the start lies below the end
        ' and the start is not negative. For example, start 0.5, end 1.0 and step 0.25 add 0.5,
        ' 0.75 and 1.0.
        If SumValues > 0 Then
            If RangeWidth < BasisValue Then
                If RangeWidth >= 0 Then
                    For ThresholdValue = RangeWidth To BasisValue Step SumValues
                        ValidOutputRows = ValidOutputRows + 1
                        If ValidOutputRows > ArrayCapacity Then
                            ArrayCapacity = ArrayCapacity + 100
                            ReDim Preserve ChartValues(ArrayCapacity)
                        End If
                        ChartValues(ValidOutputRows) = ThresholdValue
                    Next
                End If
            End If
        End If
        ' Once sorted, only positive entries are kept, in order, so a series starting at 0 loses
        ' its first point. MaxTotal ends holding the last positive value kept.
        ArraySorter.Sort(ValidOutputRows, ChartValues)
        CountPlots = ValidOutputRows
        ReDim Results(CountPlots)
        MaxTotal = 0
        ValidOutputRows = 0
        For CurrentRow = 1 To CountPlots
            If ChartValues(CurrentRow) > 0 Then
                ValidOutputRows = ValidOutputRows + 1
                Results(ValidOutputRows).Value = ChartValues(CurrentRow)
                MaxTotal = ChartValues(CurrentRow)
            End If
        Next
        CountPlots = ValidOutputRows
        ' Results keeps one spare slot past the last kept value.
        ReDim Preserve Results(CountPlots + 1)
        ' Slot MaxIndex+1 of Factors is reserved for the response, which is filled in on each
        ' pass. When a weight exists, the next slot holds FactorsB(1) and WeightColumn takes its
        ' variable number; otherwise the weight defaults to 1 with column 0.
        VariableCount = MaxIndex + 1
        TargetIndex = VariableCount
        If ColumnLimitCount > 0 Then
            ResultOffset = 1
            VarCount = VariableCount + 1
            ReDim Preserve Factors(VarCount)
            Factors(VariableCount + 1) = FactorsB(1)
            WeightColumn = FactorsB(1).Var.VarNo
        Else
            VarCount = VariableCount
            ReDim Preserve Factors(VarCount)
            ResultOffset = 0
            GroupWeight = 1
            WeightColumn = 0
        End If
        ' Name 0 is a fixed message, and names 1 to VarCount are formatted from the factors using
        ' the panel index.
        ReDim GroupNames(VarCount)
        GroupNames(0) = Messages(32)
        ReDim ValueList(VarCount)
        ObjectSlotCount = 0
        For RowCursor = 1 To VarCount
            GroupNames(RowCursor) = ColumnWriter.FormatFactor(Factors(RowCursor), PanelIndex, 0)
            ValueList(RowCursor) = Factors(RowCursor).Var
            If ObjectSlotCount < Factors(RowCursor).Var.VarNo Then
                ObjectSlotCount = Factors(RowCursor).Var.VarNo
            End If
        Next
        ' ObjectSlotCount becomes the largest variable number among predictors, weight and
        ' responses, so MapIndex can be indexed by any of them.
        For RowCursor = 1 To WarningFlag
            If ObjectSlotCount < FactorsA(RowCursor).Var.VarNo Then
                ObjectSlotCount = FactorsA(RowCursor).Var.VarNo
            End If
        Next
        ReDim MapIndex(ObjectSlotCount)
        ' Each of these sections is an on/off or count switch. Non-zero values below decide which
        ' plots and tables are written.
        MaxColumnIndex = CInt(Sections(212).Values(0))
        TieCount = CInt(Sections(213).Values(0))
        DefaultIndex = CInt(Sections(225).Values(0))
        ColumnsTotal = CInt(Sections(226).Values(0))
        CountOfPairs = CInt(Sections(227).Values(0))
        SortOrder = CInt(Sections(230).Values(0))
        VariableSlot = CInt(Sections(224).Values(0))
        DataRowLimit = CInt(Sections(239).Values(0))
        PageRows = CInt(Sections(214).Values(0))
        HiddenColumns = CInt(Sections(215).Values(0))
        DetailFlag = CInt(Sections(223).Values(0))
        HighIndex = CInt(Sections(216).Values(0))
        LevelCount = CInt(Sections(222).Values(0))
        RowPosition = CInt(Sections(141).Values(0))
        SubgroupIndex = CInt(Sections(142).Values(0))
        GroupIndex = CInt(Sections(232).Values(0))
        OverlayLevel = CInt(Sections(231).Values(0))
        PartitionSize = CInt(Sections(233).Values(0))
        LineSpacing = CInt(Sections(234).Values(0))
        ' Fourteen extra index entries are parsed from sections 182 and 183 into ExtraIndexes and
        ' IndexGrid.
        ReportFlag = 14
        ReDim ExtraIndexes(ReportFlag)
        ReDim IndexGrid(ReportFlag, 1)
        CellWriter.ParseIndexList(1, Sections(182).Values(0), ExtraIndexes, IndexGrid)
        CellWriter.ParseIndexList(2, Sections(183).Values(0), ExtraIndexes, IndexGrid)
        ResidualFlag = 0
        ' ResidualFlag becomes -1 if any entry covers the response count and has a positive grid
        ' value in that column. The flag is later passed to ReserveSectionSlots.
        If WarningFlag > 0 Then
            For ValueSlot = 1 To ReportFlag
                If ExtraIndexes(ValueSlot) >= WarningFlag Then
                    ColumnSlot = IndexGrid(ValueSlot, WarningFlag)
                    If ColumnSlot > 0 Then
                        ResidualFlag = -1
                        Exit For
                    End If
                End If
            Next
        End If
        ' No data rows stops the run with message 27 before any output is written.
        CaseLimit = CellWriter.GetCount()
        If CaseLimit < 1 Then
            ErrorMessage = Messages(27)
            GoTo L2
        End If
        RowsLimit = CaseLimit
        ProgressReporter.DoEvents()
        ReportPrinter.ResetDocument(ReportHeader)
        WriteRulerSetup()
        ' One pass is made per response. Each pass overwrites the shared response slot, so the
        ' steps that follow always see the current response at index VariableCount.
        For OutputDecimals = 1 To WarningFlag
            Factors(VariableCount) = FactorsA(OutputDecimals)
            ValueList(VariableCount) = FactorsA(OutputDecimals).Var
            GroupNames(VariableCount) = ColumnWriter.FormatFactor(Factors(VariableCount), PanelIndex, 0)
            ProgressReporter.DoEvents()
            NoteWriter.AppendText(MainPanel.RichTextBox_Notes, Messages(143))
            PrepareRegressionData()
            ' Only data preparation is checked for an error message. The regression steps signal
            ' through Status and FailureFlag, which decide whether anything is written.
            If Len(ErrorMessage) > 0 Then
                GoTo L2
            End If
            ProgressReporter.DoEvents()
            ComputeCorrelationMatrix()
            ProgressReporter.DoEvents()
            ValidateVariables()
            ProgressReporter.DoEvents()
            ComputeRegression()
            ProgressReporter.DoEvents()
            NoteWriter.AppendText(MainPanel.RichTextBox_Notes, Messages(140))
            ' Both counters restart for each response. The closing WritePictureSection calls run only
            ' when they are above zero.
            FormatDecimals = 0
            DecimalsSetting = 0
            If Status = -1 And FailureFlag = 0 Then
                AppendProcessingNotes()
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(MainPanel.RichTextBox_Notes, Messages(140))
                If RowPosition <> 0 Then
                    BuildScatterPlot()
                End If
                If SubgroupIndex <> 0 Then
                    BuildSecondaryScatterPlot()
                End If
                ' Both the histogram and the probability plot sort the first FiniteCount residual
                ' copies before use, so each works on ordered data whatever ran before it.
                If GroupIndex <> 0 Then
                    histTitle = StringTable.GetString(897462) & GroupNames(TargetIndex)
                    histAxis = StringTable.GetString(567891) & GroupNames(TargetIndex)
                    ArraySorter.Sort(FiniteCount, ResidualCopy)
                    PlotRenderer.CreateHistogram("", Sections(254).Values(0), CInt(Sections(255).Values(0)), Sections(254).Mode, FormatDecimals, ColumnFormats, FiniteCount, ResidualCopy, histTitle, histAxis, MainPanel)
                    ProgressReporter.DoEvents()
                End If
                If OverlayLevel <> 0 Then
                    probTitle = StringTable.GetString(567891) & GroupNames(TargetIndex)
                    ArraySorter.Sort(FiniteCount, ResidualCopy)
                    PlotRenderer.CreateProbPlot(Sections(258), Sections(259), PanelIndex, FormatDecimals, ColumnFormats, FiniteCount, ResidualCopy, probTitle, MainPanel, 1, 0)
                End If
                If PartitionSize <> 0 Then
                    ' The per-predictor group runs once for each predictor 1 to MaxIndex, while
                    ' the group above is called with index 0.
                    BuildScatterPlotGroup(0, 4, 124, 125, 210)
                End If
                If LineSpacing <> 0 Then
                    For RowCursor = 1 To MaxIndex
                        ProgressReporter.DoEvents()
                        BuildScatterPlotGroup(RowCursor, 5, 24, 25, 210)
                    Next
                End If
                ProgressReporter.DoEvents()
                ' The page heading names the response. The second line shows the weight variable
                ' only when a weight column is set.
                ReportHeader.Ptt.Title = Messages(1)
                ReportHeader.Ptt.Line1a = Messages(21)
                ReportHeader.Ptt.Line1b = GroupNames(VariableCount)
                If WeightColumn > 0 Then
                    ReportHeader.Ptt.Line2a = Messages(4)
                    ReportHeader.Ptt.Line2b = GroupNames(VariableCount + 1)
                Else
                    ReportHeader.Ptt.Line2a = ""
                    ReportHeader.Ptt.Line2b = ""
                End If
                ReportHeader.Ptt.Line3a = ""
                ReportHeader.Ptt.Line3b = ""
                ReportSettings.PageLayout.PageBreakFlag = 0
                If MaxColumnIndex <> 0 Then
                    WriteStatisticsPage()
                End If
                If TieCount <> 0 Then
                    BuildBlankTable()
                End If
                If DefaultIndex <> 0 Then
                    WriteVifTraceTable()
                End If
                If ColumnsTotal <> 0 Then
                    PrintCoefficientTraceTable()
                End If
                If CountOfPairs <> 0 Then
                    BuildFixedColumnTable()
                End If
                ' The picture section is written only if DecimalsSetting became positive during
                ' the tables above. The size flag is reset afterwards so later sections use the
                ' default.
                If DecimalsSetting > 0 Then
                    ReportHeader.PictureSizeFlag = 8
                    ReportHeader.FirstSectionTitle = 1
                    ReportPrinter.WritePictureSection(DecimalsSetting, Messages(137), 137, 139, 3, FormatCodes, TableNumber, Messages, RulerList, SectionList, ReportHeader)
                    ReportHeader.PictureSizeFlag = 0
                End If
                If SortOrder <> 0 Then
                    PrintWeightTable()
                End If
                If VariableSlot <> 0 Then
                    PrintCorrelationTable()
                End If
                If DataRowLimit <> 0 Then
                    PrintDescriptiveTable()
                End If
                If PageRows <> 0 Then
                    PrintCoefficientsTable()
                End If
                If HiddenColumns <> 0 Or DetailFlag <> 0 Then
                    PrintResidualsTable()
                End If
                If HighIndex <> 0 Then
                    PrintRegressionTable()
                End If
                ' ColumnLimit is set to 2 just before WriteReport runs.
                If LevelCount <> 0 Then
                    ColumnLimit = 2
                    WriteReport()
                End If
                If FormatDecimals > 0 Then
                    ReportHeader.FirstSectionTitle = 1
                    ReportPrinter.WritePictureSection(FormatDecimals, Messages(138), 138, 139, 3, ColumnFormats, TableNumber, Messages, RulerList, SectionList, ReportHeader)
                End If
                ' A page break and page-count reset come between responses, but not after the last
                ' one.
                If OutputDecimals < WarningFlag Then
                    ReportSettings.PageLayout.PageBreakFlag = -1
                    ReportPrinter.InsertPageBreakIfNeeded(ReportHeader)
                    ReportSettings.PageLayout.CurrentPage = 0
                End If
                ProgressReporter.DoEvents()
            End If
        Next
        ' Section slots are reserved once, after all responses, using ResidualFlag.
        ReportPrinter.ReserveSectionSlots(ResidualFlag, TableNumber, SectionList, Messages)
        MainPanel.WriteProcSettingsReport(1, ReportHeader)
' The normal path and the fatal-error path both end here: the page display is refreshed and the
' cursor restored.
L0:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
L1:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume L0
' Failed checks restore the cursor and show the message, but the page display is not refreshed.
L2:
        Cursor.Current = Cursors.Default
        MsgBox(ErrorMessage, MsgBoxStyle.OkOnly)
    End Sub

End Class
End Namespace
