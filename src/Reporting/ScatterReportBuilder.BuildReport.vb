' Builds a scatter-style fitting report from the cell records passed in and writes it into the
' panel's report document. BuildReport reads its settings from fixed indexes in the cells array,
' then collects parameter definitions from blocks of four records into ChartDataSource.Alphas. It
' then loads the filtered data rows into ValueMatrix and expands categorical variables into one
' model column per non-reference category in CAlphas. Next it fits the parameters through
' ParameterOptimizer, compares each row's prediction with its observed value, and builds labels
' and formula text. Finally it calls the section and plot builders in a fixed order. Every early
' exit passes through the lEnd and lFinish labels, which restore the cursor and refresh the page
' display.
Namespace Reporting

    Partial Friend NotInheritable Class ScatterReportBuilder

        ''' <summary>
        ''' The cells array and the panel are stored in shared fields (ItemTypes, Panel) so that the
        ''' section builders called near the end can read them without extra parameters.
        ''' </summary>
        Friend Sub BuildReport(ByRef status As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panelForm As FENBEFEN.PanelFrm)
            ItemTypes = cells
            Panel = panelForm
            Call ReportPrinter.InitializeRuler(HeadingSection.TitleRuler)

            Call FitArrayHelper.ClearInput(ScatterInput)

            Dim fitValues() As Double
            Dim plotIndex As Integer = 0
            Call FitArrayHelper.ResetPlots(plotIndex, ScatterPlots)

            ' Sized from the sheet's column count here; ValueTypes is sized again further down to
            ' the number of parameter variables once that count is known.
            ReDim CellValues(ReportSettings.SheetColumnCount)
            ReDim ValueTypes(ReportSettings.SheetColumnCount)

            ' Four series (indexes 0 to 3) that are later filled with actual value, predicted
            ' value, ratio and percent deviation for each usable row.
            ReDim BetaItems(3)
            ReDim LabelTexts(1)
            ReDim Sections(1)
            ReDim Rulers(10)

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ReportSettings.RulerCounter = 0

            ChartDataSource.ErrorTol = 1.192093E-07
            ChartDataSource.NumGroups = 14
            ChartDataSource.NumTries = 4

            ' Errors raised before this line go to the caller; from here on, any runtime error
            ' shows the fatal-error message and still reaches lFinish.
            On Error GoTo lErrorHandler
            Call ValueTools.LoadLabels(status, RowHeadings)

            ReDim ChartDataSource.C_Strings(ChartDataSource.NumGroups)
            For LoopIndex = 0 To ChartDataSource.NumGroups
                ChartDataSource.C_Strings(LoopIndex) = ItemTypes(386 + LoopIndex).Values(0)
            Next

            PaddingWidth = ItemTypes(353).Values(0)
            ' A stored value of 1 means no padding; any other value becomes a padding width of 2
            ' for both formats below.
            If PaddingWidth = 1 Then PaddingWidth = 0 Else PaddingWidth = 2
            ChartDataSource.VarPerStep = ItemTypes(366).Values(0)
            ChartDataSource.VarToMove = ItemTypes(367).Values(0)
            ChartDataSource.VarToAdd = ItemTypes(368).Values(0)

            ' The section index read here is used later to pick the column heading shown in the
            ' report title lines.
            CurrentSectionIndex = SpecParser.ReadFirstValue(1, ItemTypes(1).Values(0))
            ValueFormat = ValueFormatter.GetFormat(ItemTypes(352).Values(0), PaddingWidth)

            NumberFormat = ValueFormatter.GetFormat(ItemTypes(354).Values(0), PaddingWidth)

            TrendValue = ItemTypes(351).Values(0)

            ' The stored percentage is scaled to a fraction. Cases 4 and 7 multiply it back for
            ' display, so a stored 95 becomes 0.95 and is shown as the "95" prefix of the type
            ' label.
            ChartDataSource.ToleranceScale = MathHelper.ReadDouble(ItemTypes(412).Values(0)) / 100
            ChartDataSource.CovType = ItemTypes(409).Values(0)

            ' Each covariance type from 0 to 7 picks a label and a bound text. Any other value
            ' leaves both fields as they were.
            Select Case ChartDataSource.CovType
                Case 0
                    ChartDataSource.CovTypeCode = StringTable.GetString(1076621)
                    ChartDataSource.Bound = StringTable.GetString(571417)
                Case 1
                    ChartDataSource.CovTypeCode = StringTable.GetString(1076662)
                    ChartDataSource.Bound = StringTable.GetString(1076709)
                Case 2
                    ChartDataSource.CovTypeCode = StringTable.GetString(1076718)
                    ChartDataSource.Bound = StringTable.GetString(1076765)
                Case 3
                    ChartDataSource.CovTypeCode = StringTable.GetString(1076778)
                    ChartDataSource.Bound = StringTable.GetString(1076823)
                Case 4
                    ChartDataSource.CovTypeCode = ChartDataSource.ToleranceScale * 100 & StringTable.GetString(1076836)
                    ChartDataSource.Bound = StringTable.GetString(1076895)
                Case 5
                    ChartDataSource.CovTypeCode = StringTable.GetString(1076904)
                    ChartDataSource.Bound = StringTable.GetString(1076935)
                Case 6
                    ChartDataSource.CovTypeCode = StringTable.GetString(1076942)
                    ChartDataSource.Bound = StringTable.GetString(1076971)
                Case 7
                    ChartDataSource.CovTypeCode = ChartDataSource.ToleranceScale * 100 & StringTable.GetString(1076978)
                    ChartDataSource.Bound = StringTable.GetString(1077021)
            End Select

            Call RandomSource.Initialize(ItemTypes(381).Values(0), TrendIndex)

            ' Types 1 to 4 take their cut value from record 410, and all others (including 0) take
            ' it from record 411.
            Select Case ChartDataSource.CovType
                Case 1, 2, 3, 4
                    ChartDataSource.CutValue = MathHelper.ReadDouble(ItemTypes(410).Values(0))
                Case Else
                    ChartDataSource.CutValue = MathHelper.ReadDouble(ItemTypes(411).Values(0))
            End Select

            ChartDataSource.SearchPrintLevel = MathHelper.ReadDouble(ItemTypes(403).Values(0))
            ChartDataSource.SearchNumTries = MathHelper.ReadDouble(ItemTypes(405).Values(0))
            ChartDataSource.LoopToleranceCoarse = MathHelper.ReadDouble(ItemTypes(404).Values(0))
            ChartDataSource.LoopTolerance = MathHelper.ReadDouble(ItemTypes(407).Values(0))
            ChartDataSource.LoopToleranceDelta = MathHelper.ReadDouble(ItemTypes(406).Values(0))
            ChartDataSource.LoopToleranceSlow = MathHelper.ReadDouble(ItemTypes(346).Values(0))
            ChartDataSource.SlowDampFactor = MathHelper.ReadDouble(ItemTypes(347).Values(0))
            ChartDataSource.SlowDampUpper = MathHelper.ReadDouble(ItemTypes(348).Values(0))
            ChartDataSource.SlowDampLower = MathHelper.ReadDouble(ItemTypes(349).Values(0))

            ' Each damping setting must fall inside its allowed range, and a failure jumps to lEnd
            ' with its own message. The first three must lie between 1e-9 and 1000, and the lower
            ' damping setting must lie between 0 and 100.
            If ChartDataSource.LoopToleranceSlow < 0.000000001 Or ChartDataSource.LoopToleranceSlow > 1000 Then
                SummaryLabel = ReportSettings.MessageTexts(578)
                GoTo lEnd
            End If

            If ChartDataSource.SlowDampUpper < 0.000000001 Or ChartDataSource.SlowDampUpper > 1000 Then
                SummaryLabel = ReportSettings.MessageTexts(579)
                GoTo lEnd
            End If

            If ChartDataSource.SlowDampFactor < 0.000000001 Or ChartDataSource.SlowDampFactor > 1000 Then
                SummaryLabel = ReportSettings.MessageTexts(580)
                GoTo lEnd
            End If

            If ChartDataSource.SlowDampLower < 0 Or ChartDataSource.SlowDampLower > 100 Then
                SummaryLabel = ReportSettings.MessageTexts(581)
                GoTo lEnd
            End If

            ChartDataSource.LoopPrintLevel = MathHelper.ReadDouble(ItemTypes(350).Values(0))
            ChartDataSource.CorrectionPrintLevel = MathHelper.ReadDouble(ItemTypes(369).Values(0))
            HasSummary = ItemTypes(361).Values(0)
            Offset = ItemTypes(355).Values(0)
            ChartDataSource.RelGroupEqVars = ItemTypes(356).Values(0)
            HasAnnotation = ItemTypes(357).Values(0)
            HasBetaPanel = ItemTypes(358).Values(0)
            HasFootnote = ItemTypes(359).Values(0)
            FirstPlotCount = ItemTypes(362).Values(0)

            SecondPlotCount = ItemTypes(364).Values(0)
            ThirdPlotCount = ItemTypes(363).Values(0)
            Tolerance = MathHelper.ReadDouble(ItemTypes(365).Values(0))

            ErrorCode = SpecParser.ReadFirstValue(0, ItemTypes(382).Values(0))
            GroupSize = SpecParser.ReadFirstValue(0, ItemTypes(383).Values(0))
            LastColumn = SpecParser.ReadFirstValue(0, ItemTypes(384).Values(0))
            ' The sum of the three counts is later passed to ReserveSectionSlots as the number of
            ' section slots to reserve.
            FirstColumn = ErrorCode + GroupSize + LastColumn

            ' PrintLayoutFlag serves as the current capacity of Alphas until the collection loop
            ' ends, and it is then reused to hold the final count. The +1 leaves room for the
            ' extra entry appended after the loop.
            PrintLayoutFlag = 30
            ReDim ChartDataSource.Alphas(PrintLayoutFlag + 1)
            CurrentPage = 0

            ' Records are read in blocks of four starting at 2: group at ItemCount-1, variable
            ' spec at ItemCount, type at ItemCount+1 and bounds text at ItemCount+2. With
            ' ItemCount running 3, 7, ... 343, this covers 86 blocks, and a block whose spec is
            ' blank is skipped.
            ItemCount = 3
            Do
                SeriesName = Trim(ItemTypes(ItemCount).Values(0))
                If Len(SeriesName) > 0 Then
                    SeriesCount = ItemTypes(ItemCount - 1).Values(0)
                    RowIndex = ItemTypes(ItemCount + 1).Values(0)
                    ' Type 1 specs go through BuildFactors and others through ReadVariables. Both
                    ' return the number of variables in ColumnIndex and the variables themselves
                    ' in Factors.
                    If RowIndex = 1 Then
                        Call SpecParser.BuildFactors(ItemTypes(ItemCount).Values(0), 0, 0, ColumnIndex, Factors)
                    Else
                        Call CellWriter.ReadVariables(ItemTypes(ItemCount).Values(0), 0, 0, ColumnIndex, Factors)
                    End If
                    ReportTitle = Trim(ItemTypes(ItemCount + 2).Values(0))
                    ' A title equal to this keyword is replaced by the default bounds text for the
                    ' block's type: VarPerStep for 0, VarToMove for 1, VarToAdd otherwise.
                    If UCase(ReportTitle) = StringTable.GetString(1077028) Then
                        Select Case RowIndex
                            Case 0
                                ReportTitle = ChartDataSource.VarPerStep
                            Case 1
                                ReportTitle = ChartDataSource.VarToMove
                            Case Else
                                ReportTitle = ChartDataSource.VarToAdd
                        End Select
                    End If
                    ' The bounds text must split into exactly three parts (lower, start, upper).
                    ' Any other count sets the ReportWidth flag to 15 so that lEnd shows the
                    ' offending title.
                    ReportHeight = StringSplitter.SplitBounds(ReportTitle, BetaNames)
                    If ReportHeight <> 3 Then
                        ReportWidth = 15
                        GoTo lEnd
                    ElseIf BetaNames(1) = StringTable.GetString(935489) Then
                        MinValue = -1000000000.0#
                    ElseIf BetaNames(1) = StringTable.GetString(2606) Then
                        MinValue = 1000000000.0#
                    Else
                        MinValue = MathHelper.ParseNumber(BetaNames(1))
                    End If

                    If BetaNames(3) = StringTable.GetString(935489) Then
                        StdValue = -1000000000.0#
                    ElseIf BetaNames(3) = StringTable.GetString(2606) Then
                        StdValue = 1000000000.0#
                    Else
                        StdValue = MathHelper.ParseNumber(BetaNames(3))
                    End If

                    MeanValue = MathHelper.ParseNumber(BetaNames(2))

                    ' Reversed bounds are swapped, and a start value outside them is reset to the
                    ' midpoint. For example, bounds 10 and 0 with start 12 become 0 and 10 with
                    ' start 5.
                    If MinValue > StdValue Then
                        Call MathHelper.SwapElements(StdValue, MinValue)
                    End If

                    If MeanValue < MinValue Or MeanValue > StdValue Then MeanValue = (StdValue + MinValue) / 2

                    ' Capacity grows in steps of 20 until it exceeds the needed count. For
                    ' example, with 28 parameters stored and 5 new ones, 33 > 30 raises capacity
                    ' to 50 and Alphas keeps its entries at size 51.
                    If CurrentPage + ColumnIndex > PrintLayoutFlag Then
                        Do
                            PrintLayoutFlag = PrintLayoutFlag + 20
                        Loop Until PrintLayoutFlag > CurrentPage + ColumnIndex
                        ReDim Preserve ChartDataSource.Alphas(PrintLayoutFlag + 1)
                    End If

                    ' Each variable in the block becomes one parameter that shares the block's
                    ' group, type and bounds. Parameters are numbered consecutively across all
                    ' blocks, and that number is appended to the BetaName prefix.
                    For BetaIndex = 1 To ColumnIndex
                        CurrentPage = CurrentPage + 1
                        With ChartDataSource.Alphas(CurrentPage)
                            .Group = SeriesCount
                            .Type = RowIndex
                            .BetaName = StringTable.GetString(2606) & CurrentPage
                            .XVar = Factors(BetaIndex).Clone
                            .LowerBound = MinValue
                            .Beta = MeanValue
                            .StartValue = MeanValue
                            .UpperBound = StdValue
                            .Name = Trim(ItemTypes(386 + .Group).Values(0)) & StringTable.GetString(50054)
                            Select Case .Type
                                Case 0
                                    .Name = .Name & StringTable.GetString(808356)
                                Case 1
                                    .Name = .Name & StringTable.GetString(1077045)
                                Case Else
                                    .Name = .Name & StringTable.GetString(942393)
                            End Select
                            .FixedBound = 1
                        End With
                    Next
                End If
                ItemCount = ItemCount + 4
            Loop While ItemCount <= 343

            ' CurrentPage now holds the number of parameters collected. With none, the build stops
            ' with a message.
            PrintLayoutFlag = CurrentPage
            ChartDataSource.AlphaLDANum = CurrentPage
            If CurrentPage = 0 Then
                SummaryLabel = StringTable.GetString(1077058)
                GoTo lEnd
            End If

            ' The variable from record 1 is appended as the last Alphas entry. Later code reads
            ' its row of ValueMatrix as the actual value that each prediction is compared with,
            ' and it is excluded from the model columns.
            Call CellWriter.ReadVariables(ItemTypes(1).Values(0), 0, 0, ColumnIndex, Factors)
            ChartDataSource.AlphaLDANum = ChartDataSource.AlphaLDANum + 1
            With ChartDataSource.Alphas(ChartDataSource.AlphaLDANum)
                .XVar = Factors(1).Clone
            End With
            ReDim fitValues(ChartDataSource.NumColsAlphas)

            ' NumColsAlphas is reused first as the largest observation count over all variables,
            ' counted from StartRow, which gives the number of data rows to scan.
            StartRow = CellWriter.GetCount()
            ReDim ValueTypes(ChartDataSource.AlphaLDANum)
            ChartDataSource.NumColsAlphas = 0
            For LoopIndex = 1 To ChartDataSource.AlphaLDANum
                With ChartDataSource.Alphas(LoopIndex)
                    ValueTypes(LoopIndex).VarNo = .XVar.Var.VarNo
                    ' Type 1 variables are prepared as categorical and read as text or numeric, so
                    ' their values can be turned into category indexes during the row scan.
                    If .Type = 1 Then
                        .XVar.Fixed = 2
                        Call CellWriter.PrepareFactor(.XVar)
                        ValueTypes(LoopIndex).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                    End If
                    PageNumber = CellWriter.CountObservations(.XVar.Var.VarNo, StartRow)
                    If PageNumber > ChartDataSource.NumColsAlphas Then ChartDataSource.NumColsAlphas = PageNumber
                End With
            Next

            ProgressReporter.DoEvents()

            ' The fit needs more data rows than variables; otherwise the build stops here.
            If ChartDataSource.NumColsAlphas <= ChartDataSource.AlphaLDANum Then
                SummaryLabel = StringTable.GetString(1077121)
                GoTo lEnd
            End If

            ReDim ValueMatrix(ChartDataSource.AlphaLDANum, ChartDataSource.NumColsAlphas)
            ReDim ExpectedValues(ChartDataSource.NumColsAlphas)
            ReDim ObservedValues(ChartDataSource.NumColsAlphas)
            ReDim ChartDataSource.AlphaMapWork(ChartDataSource.NumColsAlphas)

            LineIndex = 0
            DisplayScale = 0.0#
            ' Only rows the filter allows are read. A row with no missing values (MaxRowIndex 0)
            ' is stored with a positive source-row number. A row whose only missing value is the
            ' last variable is stored with a negative source-row number, and any other row is
            ' dropped.
            For SectionIndex = 1 To ChartDataSource.NumColsAlphas
                ' Calling DoEvents every 100 rows keeps the form responsive during long scans.
                If SectionIndex Mod 100 = 0 Then ProgressReporter.DoEvents()
                If FilterEngine.IsRowAllowed(SectionIndex) Then
                    Call CellWriter.ReadRecord(SectionIndex, ChartDataSource.AlphaLDANum, ValueTypes, CellValues, MaxRowIndex)
                    If MaxRowIndex = 0 Then
                        LineIndex = LineIndex + 1
                        ChartDataSource.AlphaMapWork(LineIndex) = SectionIndex
                        For LoopIndex = 1 To ChartDataSource.AlphaLDANum
                            With ChartDataSource.Alphas(LoopIndex)
                                If .Type = 1 Then
                                    ' AddUniqueObject returns the value's category index in
                                    ' RowCount and records new categories in the variable's C
                                    ' list; the index is stored for now and replaced by its coded
                                    ' value after the scan.
                                    Call LogLinearModelHelpers.AddUniqueObject(CellValues(.XVar.Var.VarNo), .XVar.Var.DataType, .XVar.NumCs, .XVar.C, RowCount)
                                    ValueMatrix(LoopIndex, LineIndex) = RowCount
                                Else
                                    ValueMatrix(LoopIndex, LineIndex) = CellValues(.XVar.Var.VarNo)
                                End If
                            End With
                        Next
                        ' Sum of squares of the last variable, taken over complete rows only.
                        DisplayScale = DisplayScale + ValueMatrix(ChartDataSource.AlphaLDANum, LineIndex) * ValueMatrix(ChartDataSource.AlphaLDANum, LineIndex)
                    ElseIf MaxRowIndex = 1 And ValueTypes(ChartDataSource.AlphaLDANum).IsMissing Then
                        LineIndex = LineIndex + 1
                        ChartDataSource.AlphaMapWork(LineIndex) = -SectionIndex
                        For LoopIndex = 1 To ChartDataSource.AlphaLDANum
                            With ChartDataSource.Alphas(LoopIndex)
                                If .Type = 1 Then
                                    Call LogLinearModelHelpers.AddUniqueObject(CellValues(.XVar.Var.VarNo), .XVar.Var.DataType, .XVar.NumCs, .XVar.C, RowCount)
                                    ValueMatrix(LoopIndex, LineIndex) = RowCount
                                Else
                                    ValueMatrix(LoopIndex, LineIndex) = CellValues(.XVar.Var.VarNo)
                                End If
                            End With
                        Next
                    End If
                End If
            Next
            ProgressReporter.DoEvents()

            ' After filtering, the kept rows must still outnumber the variables.
            If LineIndex <= ChartDataSource.AlphaLDANum Then
                SummaryLabel = StringTable.GetString(1077421)
                GoTo lEnd
            End If

            If LineIndex < ChartDataSource.NumColsAlphas Then
                ReDim Preserve ValueMatrix(ChartDataSource.AlphaLDANum, ChartDataSource.NumColsAlphas)
                ReDim Preserve ChartDataSource.AlphaMapWork(ChartDataSource.NumColsAlphas)
                ' From here on NumColsAlphas holds the number of kept rows, so every later loop
                ' over columns visits only filled entries.
                ChartDataSource.NumColsAlphas = LineIndex
            End If

            ' Counts model columns: a categorical variable with C_Type 4 adds 1, any other
            ' categorical adds one per category except the reference, and each numeric variable
            ' adds 1 except the last. For example, numeric, then categorical with 3 categories,
            ' then the final variable gives 1 + 2 = 3.
            ChartDataSource.NumModelAlphas = 0
            For LoopIndex = 1 To ChartDataSource.AlphaLDANum
                If ChartDataSource.Alphas(LoopIndex).Type = 1 Then
                    Call ParameterOptimizer.PrepareFactor(ChartDataSource.Alphas(LoopIndex).XVar)
                    If ChartDataSource.Alphas(LoopIndex).XVar.C_Type = 4 Then
                        ChartDataSource.NumModelAlphas = ChartDataSource.NumModelAlphas + 1
                    Else
                        ChartDataSource.NumModelAlphas = ChartDataSource.NumModelAlphas + ChartDataSource.Alphas(LoopIndex).XVar.NumCs - 1
                    End If
                ElseIf LoopIndex < ChartDataSource.AlphaLDANum Then
                    ChartDataSource.NumModelAlphas = ChartDataSource.NumModelAlphas + 1
                End If
            Next

            ' Replaces each stored category index with the coded value that CIS holds for that
            ' category.
            For LoopIndex = 1 To ChartDataSource.AlphaLDANum
                If ChartDataSource.Alphas(LoopIndex).Type = 1 Then
                    For ColumnCount = 1 To ChartDataSource.NumColsAlphas
                        ValueMatrix(LoopIndex, ColumnCount) = ChartDataSource.Alphas(LoopIndex).XVar.CIS(CInt(ValueMatrix(LoopIndex, ColumnCount)))
                    Next
                End If
            Next

            ReDim ChartDataSource.CAlphas(ChartDataSource.NumModelAlphas)

            CurrentPage = 0
            ' Builds CAlphas in the same order the count above used. In the example, entry 1 is
            ' the numeric variable and entries 2 and 3 are the categorical's non-reference levels,
            ' each with Discrete set to its category and VIndex pointing back to its Alphas entry.
            For LoopIndex = 1 To ChartDataSource.AlphaLDANum - 1
                If ChartDataSource.Alphas(LoopIndex).Type = 1 Then
                    If ChartDataSource.Alphas(LoopIndex).XVar.C_Type = 4 Then

                        CurrentPage = CurrentPage + 1
                        With ChartDataSource.CAlphas(CurrentPage)
                            ChartDataSource.CAlphas(CurrentPage) = ChartDataSource.Alphas(LoopIndex).Clone
                            .Discrete = .XVar.RefIndex
                            .VIndex = LoopIndex

                            ' The category label is appended to the variable name; numeric labels
                            ' and text labels use different joining strings.
                            RowLabelB = .XVar.C(.XVar.RefIndex)
                            If IsNumeric(RowLabelB) Then
                                .XVar.VarName = .XVar.VarName & StringTable.GetString(231553) & RowLabelB
                            Else
                                .XVar.VarName = .XVar.VarName & StringTable.GetString(1077787) & RowLabelB & StringTable.GetString(428182)
                            End If
                            .BetaName = StringTable.GetString(2606) & CurrentPage
                        End With
                    Else
                        For BetaIndex = 1 To ChartDataSource.Alphas(LoopIndex).XVar.NumCs
                            If BetaIndex <> ChartDataSource.Alphas(LoopIndex).XVar.RefIndex Then
                                CurrentPage = CurrentPage + 1
                                With ChartDataSource.CAlphas(CurrentPage)
                                    ChartDataSource.CAlphas(CurrentPage) = ChartDataSource.Alphas(LoopIndex).Clone
                                    .Discrete = BetaIndex
                                    .VIndex = LoopIndex

                                    RowLabelB = .XVar.C(BetaIndex)
                                    If IsNumeric(RowLabelB) Then
                                        .XVar.VarName = .XVar.VarName & StringTable.GetString(231553) & RowLabelB
                                    Else
                                        .XVar.VarName = .XVar.VarName & StringTable.GetString(1077787) & RowLabelB & StringTable.GetString(428182)
                                    End If
                                    .BetaName = StringTable.GetString(2606) & CurrentPage
                                End With
                            End If
                        Next
                    End If
                Else
                    CurrentPage = CurrentPage + 1
                    ChartDataSource.CAlphas(CurrentPage) = ChartDataSource.Alphas(LoopIndex).Clone
                    With ChartDataSource.CAlphas(CurrentPage)
                        .VIndex = LoopIndex
                        .BetaName = StringTable.GetString(2606) & CurrentPage
                    End With
                End If
            Next
            ProgressReporter.DoEvents()

            Call ReportPrinter.ResetDocument(HeadingSection)

            Call PopulateRulers()

            HeadingSection.Ptt.Title = StringTable.GetString(1077792) & ChartDataSource.CovTypeCode & StringTable.GetString(36888)
            HeadingSection.Ptt.Line1a = StringTable.GetString(812119)
            HeadingSection.Ptt.Line1b = ReportSettings.Columns(CurrentSectionIndex)
            ReportSettings.PageLayout.PageBreakFlag = -1

            ' FitParameters fills ColumnValues and ColumnNames. A non-empty ErrorMessage
            ' afterwards ends the build through lEnd.
            Call ParameterOptimizer.FitParameters(ChartDataSource, Panel, ValueMatrix, ColumnValues, ColumnNames, RowLabelA)

            If Len(ChartDataSource.ErrorMessage) > 0 Then GoTo lEnd
            ' Types above 0 refine the fit with an annealing search, while type 0 takes the final
            ' value directly from the fitted column values at FinalIndex.
            If ChartDataSource.CovType > 0 Then
                Call ParameterOptimizer.RunAnnealingSearch(ChartDataSource, Panel, ValueMatrix, Iterations, RawValues)
            Else
                ChartDataSource.FinalValue = ColumnValues(ChartDataSource.FinalIndex)
            End If

            For SectionIndex = 1 To ChartDataSource.NumColsAlphas
                If SectionIndex Mod 100 = 0 Then ProgressReporter.DoEvents()
                ' Computes the prediction for each kept row into the matching slots of
                ' ObservedValues and ExpectedValues.
                Call ParameterOptimizer.PredictRow(1, SectionIndex, ChartDataSource, ValueMatrix, ObservedValues(SectionIndex), ExpectedValues(SectionIndex))
            Next

            For LoopIndex = 0 To 3
                ReDim BetaItems(LoopIndex).Values(ChartDataSource.NumColsAlphas)
            Next

            ValueIndex = 0
            For ColumnCount = 1 To ChartDataSource.NumColsAlphas
                ' Rows where either value equals -1.7E+308 are skipped, so ValueIndex counts only
                ' the rows that fill the four series. For example, actual 50 and predicted 55 give
                ' a ratio of 1.1 and a deviation of 10; an actual value of 0 gives ratio 0 and
                ' deviation 100.
                If ExpectedValues(ColumnCount) <> -1.7E+308 And ValueMatrix(ChartDataSource.AlphaLDANum, ColumnCount) <> -1.7E+308 Then
                    ValueIndex = ValueIndex + 1
                    If ValueMatrix(ChartDataSource.AlphaLDANum, ColumnCount) <> 0 Then
                        ScaleRatio = ObservedValues(ColumnCount) / ValueMatrix(ChartDataSource.AlphaLDANum, ColumnCount)
                    Else
                        ScaleRatio = 0.0#
                    End If
                    BetaItems(0).Values(ValueIndex) = ValueMatrix(ChartDataSource.AlphaLDANum, ColumnCount)
                    BetaItems(1).Values(ValueIndex) = ObservedValues(ColumnCount)
                    BetaItems(2).Values(ValueIndex) = ScaleRatio
                    BetaItems(3).Values(ValueIndex) = Math.Abs(ScaleRatio - 1) * 100.0#
                End If
            Next

            ' Sorting runs only when there are at least two values, and each series is sorted on
            ' its own.
            If ValueIndex >= 2 Then
                For LoopIndex = 0 To 3
                    BetaItems(LoopIndex).Rows = ValueIndex
                    Call ParameterOptimizer.SortValues(BetaItems(LoopIndex))
                Next
            End If

            ' One slot per group (0 to NumGroups). Each slot starts at a marker string that later
            ' comparisons treat as "no terms in this group".
            ReDim BetaNames(ChartDataSource.NumGroups)
            ReDim VarNames(ChartDataSource.NumGroups)
            ReDim OutputLabels(ChartDataSource.NumGroups)
            ReDim SelectionFlags(ChartDataSource.NumGroups)
            SideNote = StringTable.GetString(926959)

            For LoopIndex = 0 To ChartDataSource.NumGroups
                BetaNames(LoopIndex) = StringTable.GetString(926959)
                VarNames(LoopIndex) = StringTable.GetString(926959)
                OutputLabels(LoopIndex) = StringTable.GetString(926959)
            Next

            ' Marks each group that has a model column and appends the column's term to its group
            ' text. Types 2 and 1 go into VarNames with modes 1 and 2, and type 0 goes into
            ' OutputLabels with mode 3.
            For LoopIndex = 1 To ChartDataSource.NumModelAlphas
                With ChartDataSource.CAlphas(LoopIndex)
                    SelectionFlags(.Group) = 1
                    RowLabelB = Trim(.XVar.VarName)
                    BottomNote = StringTable.GetString(37189) & .BetaName & StringTable.GetString(36888)
                    Call ValueFormatter.TrimText(BottomNote, StringTable.GetString(50054))
                    Select Case .Type
                        Case 2
                            Call ParameterOptimizer.AppendTerm(1, VarNames(.Group), RowLabelB, BottomNote)
                        Case 1
                            Call ParameterOptimizer.AppendTerm(2, VarNames(.Group), RowLabelB, BottomNote)
                        Case 0
                            Call ParameterOptimizer.AppendTerm(3, OutputLabels(.Group), RowLabelB, BottomNote)
                        Case Else
                    End Select
                End With
            Next

            ' Mode 0 combines each group's VarNames and OutputLabels text into that group's
            ' BetaNames entry.
            For LoopIndex = 0 To ChartDataSource.NumGroups
                Call ParameterOptimizer.AppendTerm(0, VarNames(LoopIndex), OutputLabels(LoopIndex), BetaNames(LoopIndex))
            Next

            ' The used groups 1 to NumGroups are joined into SideNote, and group 0's text, when
            ' present, is then put in front of the joined text.
            For LoopIndex = 1 To ChartDataSource.NumGroups
                If BetaNames(LoopIndex) <> StringTable.GetString(926959) Then
                    If SideNote = StringTable.GetString(926959) Then
                        SideNote = StringTable.GetString(37189) & BetaNames(LoopIndex) & StringTable.GetString(36888)
                    Else
                        SideNote = SideNote & StringTable.GetString(924461) & BetaNames(LoopIndex) & StringTable.GetString(36888)
                    End If
                End If
            Next

            If BetaNames(0) <> StringTable.GetString(926959) Then
                If SideNote = StringTable.GetString(926959) Then
                    SideNote = BetaNames(0)
                Else
                    SideNote = BetaNames(0) & StringTable.GetString(560969) & SideNote & StringTable.GetString(36888)
                End If
            End If
            TopNote = SideNote

            ' Each parameter's name in the formula text is replaced by its fitted value.
            For LoopIndex = 1 To ChartDataSource.NumModelAlphas
                With ChartDataSource.CAlphas(LoopIndex)
                    YAxisLabel = StringTable.GetString(37189) & .Beta & StringTable.GetString(36888)
                    BottomNote = StringTable.GetString(37189) & .BetaName & StringTable.GetString(36888)
                    TopNote = ValueFormatter.ResolveLabel(0, TopNote, BottomNote, YAxisLabel)
                End With
            Next

            ' RegName0 starts with group 0's name when that group is used and then appends each
            ' other used group's name. The first appended name gets one separator and later names
            ' another, and a closing string is added at the end. For example, groups 0 and 2 give
            ' name0, the first separator, name2 and the closing string.
            If SelectionFlags(0) = 1 Then
                ChartDataSource.RegName0 = ChartDataSource.C_Strings(0)
            Else
                ChartDataSource.RegName0 = ""
            End If

            XAxisLabel = StringTable.GetString(37189)

            For LoopIndex = 1 To ChartDataSource.NumGroups
                If SelectionFlags(LoopIndex) = 1 Then
                    ChartDataSource.RegName0 = ChartDataSource.RegName0 + XAxisLabel + ChartDataSource.C_Strings(LoopIndex)
                    XAxisLabel = StringTable.GetString(433444)
                End If
            Next

            ChartDataSource.RegName0 = ChartDataSource.RegName0 + StringTable.GetString(36888)

            ' The builders run in this order and read the shared fields filled above. PlotKind
            ' selects which section plot each BuildSectionPlot call draws.
            WriteSummary()
            BuildRowLayout()
            BuildSectionLayout()
            BuildBetaSection()
            BuildSummaryPlot()

            PlotKind = 2
            Call BuildSectionPlot()

            PlotKind = 1
            Call BuildSectionPlot()

            PlotKind = 0
            Call BuildSectionPlot()

            Call ComputeStatistics()

            ProgressReporter.DoEvents()
            Call ReportPrinter.ReserveSectionSlots(FirstColumn, RulerMarks, Sections, RowHeadings)
            Call Panel.WriteProcSettingsReport(1, HeadingSection)

' Every exit path ends here, refreshing the page display and restoring the default cursor.
lFinish:
            Call ReportPrinter.RefreshPageDisplay(True)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub

' Restores the cursor before the fatal-error message, then resumes at lFinish so the display is
' still refreshed.
lErrorHandler:
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Call StringSplitter.ShowFatalError()
            Resume lFinish

' Early stops arrive here. The ReportWidth flag 15 means a bounds text could not be split and
' shows that title; any other stop shows SummaryLabel.
lEnd:
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            If ReportWidth = 15 Then
                MsgBox(StringTable.GetString(1077841) & ReportTitle)
                GoTo lFinish
            End If
            MsgBox(SummaryLabel)
            GoTo lFinish

        End Sub

    End Class
End Namespace
