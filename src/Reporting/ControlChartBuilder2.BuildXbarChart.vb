' Builds an X-bar control chart report from the settings stored in a panel's cell records, in two
' passes. BuildXbarChart reads chart options by fixed index into _chartParams and shared class
' fields. It resolves the response, label, stage and row-filter columns through CellWriter, and
' works out the row count and a caption for the rows chosen. It then resets the report document
' and runs RecalculateXbarCharts and GenerateReport with the first row-selection settings. A
' second run uses a second set of settings and forced limit values, and adds RecalculateXbar
' before its report. Runtime errors go to a fatal-error handler and validation failures to a
' message box.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder2

    ''' <summary>
    ''' procedureId is used only to load the label table into Categories. cellRecords and panel are
    ''' kept in class fields so the recalculation and report methods called later can read them.
    ''' </summary>
    Friend Sub BuildXbarChart(ByRef procedureId As Integer, ByRef cellRecords As ReportTypes.CellRecord(), ByRef panel As FENBEFEN.PanelFrm)
        ' Items is indexed by fixed setting numbers throughout, and each setting is read from
        ' Values(0). Every index used here must exist in cellRecords, or the error handler takes
        ' over.
        Items = cellRecords
        _panel = panel
        ' Clears all state left by any earlier build before new settings are read. ReDim without
        ' Preserve discards the old contents of Tags, Headers and Footers.
        FitArrayHelper.ResetInput(ScatterInput)
        ReportPrinter.InitializeRuler(HeadingInfo.TitleRuler)
        XbarLimitCalculator.ClearParms(_chartParams)
        ReDim Tags(6)
        FitArrayHelper.InitArray(1, ScatterPlots)
        ' The wait cursor stays on until one of the exit labels at the end resets it to the
        ' default.
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ReDim Headers(2)
        ReDim Footers(1)
        ' From here on, any runtime error jumps to L3. Statements above this line are not covered
        ' by the handler.
        On Error GoTo L3
        Tag = 1
        Comment = ""
        ' Fills Categories with text that is later read at fixed positions: 3 for the key heading,
        ' 37 for the no-variables message, and 51 to 99 for the chart constant tables.
        ValueTools.LoadLabels(procedureId, Categories)
        _chartParams.RangeChart = 0
        ' First-pass options. The row selection for calculation and for charting both come from
        ' the same settings 4, 5, 6 and 163, so the two ranges start out identical.
        _chartParams.showCusum = CInt(Items(54).Values(0))
        _chartParams.CusumH = MathHelper.ReadDouble(Items(121).Values(0))
        _chartParams.CuSumK = MathHelper.ReadDouble(Items(122).Values(0))
        _chartParams.CalcRows.rowList = CStr(Items(166).Values(0))
        _chartParams.CuSumRestart = CInt(MathHelper.ReadDouble(Items(123).Values(0)))
        _chartParams.CuSumStart = CInt(MathHelper.ReadDouble(Items(251).Values(0)))
        _chartParams.ShowLowerLimit = CInt(Items(165).Values(0))
        _chartParams.shownormal = CInt(Items(125).Values(0))
        _chartParams.normalcount = CInt(MathHelper.ReadDouble(Items(126).Values(0)))
        _chartParams.showHistoSpecs = CInt(Items(203).Values(0))
        _chartParams.CalcRows.Method = CInt(Items(4).Values(0))
        _chartParams.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(Items(5).Values(0)))
        _chartParams.CalcRows.LastRow = CInt(MathHelper.ReadDouble(Items(6).Values(0)))
        _chartParams.CalcRows.N = CInt(MathHelper.ReadDouble(Items(163).Values(0)))
        _chartParams.ChartRows.Method = CInt(Items(4).Values(0))
        _chartParams.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(Items(5).Values(0)))
        _chartParams.ChartRows.LastRow = CInt(MathHelper.ReadDouble(Items(6).Values(0)))
        _chartParams.ChartRows.N = CInt(MathHelper.ReadDouble(Items(163).Values(0)))
        _chartParams.ReportSubTitle = CStr(Items(42).Values(0))
        _chartParams.PlotSubtitle = CStr(Items(43).Values(0))
        Caption = ""
        ' MaxColumns first holds CellWriter's count and serves as the upper bound for every
        ' CountObservations call until it is replaced by the observed row count further down.
        MaxColumns = CellWriter.GetCount()
        _chartParams.InputType = 1
        Sheet = ""
        If _chartParams.InputType = 0 Then
            _chartParams.RespVar = SpecParser.ReadFirstValue(0, Items(208).Values(0))
            ReDim SecondaryFactors(1)
            CellWriter.ReadVariables(Items(208).Values(0), 0, 0, ColumnSpan, SecondaryFactors)
            PrintHeight = 0
            If ColumnSpan > 0 Then
                _chartParams.RespVar = SecondaryFactors(1).Var.VarNo
                _chartParams.RespVarFormat = SecondaryFactors(1).Var.Format
                _chartParams.RespVarDataType = SecondaryFactors(1).Var.DataType
                PrintHeight = CellWriter.CountObservations(_chartParams.RespVar, MaxColumns)
                Sheet = SecondaryFactors(1).VarName
            End If
            _chartParams.SubgroupType = 1
            If _chartParams.SubgroupType = 0 Then
                _chartParams.SubgroupVar = SpecParser.ReadFirstValue(0, Items(209).Values(0))
                ReDim TertiaryFactors(1)
                CellWriter.ReadVariables(Items(209).Values(0), 0, 0, Group, TertiaryFactors)
                Decimals = 0
                If Group > 0 Then
                    _chartParams.SubgroupVar = TertiaryFactors(1).Var.VarNo
                    _chartParams.SubgroupVarFormat = TertiaryFactors(1).Var.Format
                    _chartParams.SubgroupVarDataType = TertiaryFactors(1).Var.DataType
                    Decimals = CellWriter.CountObservations(_chartParams.SubgroupVar, MaxColumns)
                End If
            Else
                _chartParams.SubgroupSize = 1
            End If
        End If
        ' StageType 0 means a single unstaged chart whose row filter comes from CalcRows.Method.
        ' Any other value means staged limits, where the method is overwritten with 6 or 7.
        _chartParams.StageType = CInt(Items(239).Values(0))
        _chartParams.StagesSpecType = CInt(Items(240).Values(0))
        If _chartParams.StageType = 0 Then
            If _chartParams.CalcRows.Method = 4 Then
                ' Column lookup pattern repeated throughout. ReadFirstValue gives a provisional
                ' number from the spec text. ReadVariables then resolves the spec into the factor
                ' array and a count. When at least one column resolves, its VarNo, Format and
                ' DataType replace the provisional value, and its observation count, capped at
                ' MaxColumns, is taken.
                _chartParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, Items(217).Values(0))
                ReDim NestedFactors(1)
                CellWriter.ReadVariables(Items(217).Values(0), 0, 0, Chunk, NestedFactors)
                Rank = 0
                If Chunk > 0 Then
                    _chartParams.KeepRowsCalcOneVar = NestedFactors(1).Var.VarNo
                    _chartParams.KeepRowsCalcOneVarFormat = NestedFactors(1).Var.Format
                    _chartParams.KeepRowsCalcOneVarDataType = NestedFactors(1).Var.DataType
                    Rank = CellWriter.CountObservations(_chartParams.KeepRowsCalcOneVar, MaxColumns)
                End If
                ' Method 4 keeps rows where this column matches the value; method 5 below removes
                ' rows that match its value.
                _chartParams.KeepRowsCalcOneVal = CStr(Items(218).Values(0))
            End If
            If _chartParams.CalcRows.Method = 5 Then
                _chartParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, Items(219).Values(0))
                ReDim CrossFactors(1)
                CellWriter.ReadVariables(Items(219).Values(0), 0, 0, Tier, CrossFactors)
                Order = 0
                If Tier > 0 Then
                    _chartParams.RemoveRowsCalcOneVar = CrossFactors(1).Var.VarNo
                    _chartParams.RemoveRowsCalcOneVarFormat = CrossFactors(1).Var.Format
                    _chartParams.RemoveRowsCalcOneVarDataType = CrossFactors(1).Var.DataType
                    Order = CellWriter.CountObservations(_chartParams.RemoveRowsCalcOneVar, MaxColumns)
                End If
                _chartParams.RemoveRowsCalcOneVal = CStr(Items(220).Values(0))
            End If
            ' Methods 0 to 3 leave Caption empty and RowKeepMethod as it is. Methods 4 and 5 both
            ' set RowKeepMethod to 1 and build a caption from the column spec and the match value.
            If _chartParams.InputType = 1 Then
                Select Case _chartParams.CalcRows.Method
                    Case 0
                    Case 1
                    Case 2
                    Case 3
                    Case 4
                        _chartParams.CalcRows.RowKeepMethod = 1
                        Caption = StringTable.GetString(920577) & Items(217).Values(0) & StringTable.GetString(920592) & Items(218).Values(0)
                    Case 5
                        _chartParams.CalcRows.RowKeepMethod = 1
                        Caption = StringTable.GetString(920577) & Items(219).Values(0) & StringTable.GetString(920609) & Items(220).Values(0)
                End Select
            Else
                ' Each method number has its own caption. Methods 1 to 3 insert the first/last row
                ' or N settings between table strings.
                Select Case _chartParams.CalcRows.Method
                    Case 0
                        Caption = StringTable.GetString(1082598)
                    Case 1
                        Caption = StringTable.GetString(1082643) & Items(5).Values(0) & StringTable.GetString(920361) & Items(6).Values(0)
                    Case 2
                        Caption = StringTable.GetString(1082700) & Items(163).Values(0) & StringTable.GetString(920730)
                    Case 3
                        Caption = StringTable.GetString(1082767) & Items(163).Values(0) & StringTable.GetString(920730)
                    Case 4
                        Caption = StringTable.GetString(920577) & Items(217).Values(0) & StringTable.GetString(920592) & Items(218).Values(0)
                    Case 5
                        Caption = StringTable.GetString(920577) & Items(219).Values(0) & StringTable.GetString(920609) & Items(220).Values(0)
                End Select
            End If
        Else
            ' Staged charts take the keep/remove choice from setting 241: 1 keeps matching rows, 2
            ' removes them, and any other value applies no filter.
            _chartParams.CalcRows.RowKeepMethod = CInt(Items(241).Values(0))
            If _chartParams.StagesSpecType = 0 Then
                _chartParams.StageVar = SpecParser.ReadFirstValue(0, Items(227).Values(0))
                ReDim FixedFactors(1)
                CellWriter.ReadVariables(Items(227).Values(0), 0, 0, Partition, FixedFactors)
                Margin = 0
                If Partition > 0 Then
                    _chartParams.StageVar = FixedFactors(1).Var.VarNo
                    _chartParams.StageVarFormat = FixedFactors(1).Var.Format
                    _chartParams.StageVarDataType = FixedFactors(1).Var.DataType
                    Margin = CellWriter.CountObservations(_chartParams.StageVar, MaxColumns)
                End If
                ' Method becomes 7 when the stages come from a column (StagesSpecType 0) and 6
                ' otherwise, whatever was read from setting 4.
                _chartParams.CalcRows.Method = 7
            Else
                _chartParams.CalcRows.Method = 6
            End If
            ' Generic staged caption. It is replaced below when a keep or remove filter is also
            ' set.
            Caption = StringTable.GetString(1082832)
            If _chartParams.CalcRows.RowKeepMethod = 1 Then
                _chartParams.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, Items(242).Values(0))
                ReDim PooledFactors(1)
                CellWriter.ReadVariables(Items(242).Values(0), 0, 0, Lane, PooledFactors)
                Bucket = 0
                If Lane > 0 Then
                    _chartParams.KeepRowsCalcMultVar = PooledFactors(1).Var.VarNo
                    _chartParams.KeepRowsCalcMultVarFormat = PooledFactors(1).Var.Format
                    _chartParams.KeepRowsCalcMultVarDataType = PooledFactors(1).Var.DataType
                    Bucket = CellWriter.CountObservations(_chartParams.KeepRowsCalcMultVar, MaxColumns)
                End If
                _chartParams.KeepRowsCalcMultVal = CStr(Items(243).Values(0))
                Caption = StringTable.GetString(920577) & Items(242).Values(0) & StringTable.GetString(920592) & Items(243).Values(0)
            End If
            If _chartParams.CalcRows.RowKeepMethod = 2 Then
                _chartParams.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, Items(244).Values(0))
                ReDim WeightFactors(1)
                CellWriter.ReadVariables(Items(244).Values(0), 0, 0, RowOffset, WeightFactors)
                Bin = 0
                If RowOffset > 0 Then
                    _chartParams.RemoveRowsCalcMultVar = WeightFactors(1).Var.VarNo
                    _chartParams.RemoveRowsCalcMultVarFormat = WeightFactors(1).Var.Format
                    _chartParams.RemoveRowsCalcMultVarDataType = WeightFactors(1).Var.DataType
                    Bin = CellWriter.CountObservations(_chartParams.RemoveRowsCalcMultVar, MaxColumns)
                End If
                _chartParams.RemoveRowsCalcMultVal = CStr(Items(245).Values(0))
                Caption = StringTable.GetString(920577) & Items(244).Values(0) & StringTable.GetString(920609) & Items(245).Values(0)
            End If
        End If
        _chartParams.RSpecType = CInt(Items(233).Values(0))
        _chartParams.RValues = CStr(Items(234).Values(0))
        ' A multiplier of zero turns its flag off. For example, PrimaryMult 3 and SecondaryMult 0
        ' give PrimaryFlag 1 and SecondaryFlag 0.
        _chartParams.PrimaryMult = MathHelper.ReadDouble(Items(12).Values(0))
        _chartParams.SecondaryMult = MathHelper.ReadDouble(Items(13).Values(0))
        _chartParams.PrimaryFlag = 1
        _chartParams.SecondaryFlag = 1
        If _chartParams.PrimaryMult = 0 Then
            _chartParams.PrimaryFlag = 0
        End If
        If _chartParams.SecondaryMult = 0 Then
            _chartParams.SecondaryFlag = 0
        End If
        Efficiency = MathHelper.ReadDouble(Items(32).Values(0))
        Offset = MathHelper.ReadDouble(Items(19).Values(0))
        ' Each spec value is parsed into a flag that says whether it was given, plus the number
        ' itself.
        ControlChartRules.ParseSampleText(Items(33).Values(0), _chartParams.LowerSpecFlag, _chartParams.LowerSpec)
        ControlChartRules.ParseSampleText(Items(34).Values(0), _chartParams.UpperSpecFlag, _chartParams.UpperSpec)
        ControlChartRules.ParseSampleText(Items(35).Values(0), _chartParams.TargetFlag, _chartParams.Target)
        ' A positive setting is raised by one before use, so 3 becomes 4. Zero or less is left
        ' unchanged.
        Cycles = CInt(Items(15).Values(0))
        If Cycles > 0 Then
            Cycles = Cycles + 1
        End If
        ' Unstaged charts read one fixed mean and one fixed sigma. Staged charts read per-stage
        ' limit lists into LowerBounds and UpperBounds, sized against MaxColumns.
        If _chartParams.StageType = 0 Then
            ChartCalculator.ReadFixedMean(36, 37, 38, _chartParams.FixedMeanInt, _chartParams.fixedxbar, Items)
            ChartCalculator.ReadFixedSigma(Cycles, 40, 41, EndIndex, _chartParams.FixedSigma, Items)
        Else
            ChartCalculator.ReadStageLimits(1, 36, 37, 38, _chartParams.FixedMeanInt, LowerBounds, MaxColumns, RowIndex, Items)
            ChartCalculator.ReadStageLimits(2, Cycles, 40, 41, EndIndex, UpperBounds, MaxColumns, ColumnIndex, Items)
        End If
        ' These copy the first-pass FixedMeanInt and Cycles, because both are overwritten before
        ' the second pass.
        LevelIndex = _chartParams.FixedMeanInt
        CellIndex = Cycles
        ' Setting 66 gives the number of trailing zeros in the label format. For example, 2 gives
        ' nine '#' characters, then the table string, then "00".
        PageNumber = CInt(MathHelper.ReadDouble(Items(66).Values(0)))
        If PageNumber > 0 Then
            _chartParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, PageNumber)
        Else
            _chartParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(5586)
        End If
        Repeat = CInt(MathHelper.ReadDouble(Items(31).Values(0)))
        ' Index becomes 0 when setting 31 is zero and 1 for any other value.
        If Repeat = 0 Then
            Index = 0
        Else
            Index = 1
        End If
        ' These display options are switched on unconditionally, while the EWMA, moving-average
        ' and plot options below come from settings.
        _chartParams.ShowMean = 1
        _chartParams.showtrend = 1
        _chartParams.showIndData = 1
        _chartParams.showspecs = 1
        _chartParams.showzones = 1
        _chartParams.UseRuns = 1
        _chartParams.Showruns = 1
        _chartParams.ShowEwmaXbar = CInt(Items(51).Values(0))
        _chartParams.ShowMA = CInt(Items(53).Values(0))
        _chartParams.MaWidth = CInt(MathHelper.ReadDouble(Items(18).Values(0)))
        _chartParams.ShowEwmaR = CInt(Items(52).Values(0))
        _chartParams.Ewma = MathHelper.ReadDouble(Items(17).Values(0))
        ProgressReporter.DoEvents()
        If _chartParams.ShowEwmaXbar <> 0 Or _chartParams.ShowEwmaR <> 0 Then
            ' Computed only when an EWMA line is shown. For example, Ewma 0.2 gives 0.2 / 1.8 ≈
            ' 0.111.
            _chartParams.EwmaFactor = _chartParams.Ewma / (2 - _chartParams.Ewma)
        End If
        _chartParams.showCap = CInt(Items(47).Values(0))
        Generation = CInt(Items(48).Values(0))
        Turn = CInt(Items(46).Values(0))
        _chartParams.ShowXBARplot = CInt(Items(49).Values(0))
        _chartParams.ShowHistogram = CInt(Items(55).Values(0))
        _chartParams.ShowRplot = CInt(Items(50).Values(0))
        _chartParams.rowvarskip = CInt(MathHelper.ReadDouble(Items(16).Values(0)))
        _chartParams.showOOClabels = 1
        PageNumber = 0
        ' Fills Series from index 1 upward, one entry per step of 1 from -3.5 to 3.5. PageNumber
        ' is reused here only as a counter.
        For Rate = -3.5 To 3.5
            PageNumber = PageNumber + 1
            Series(PageNumber) = Rate
        Next
        ' Entries 2 to 25 come from Categories 51 to 74 for YValues and 76 to 99 for XValues. For
        ' example, PageNumber 2 reads Categories(51) and Categories(76).
        For PageNumber = 2 To 25
            YValues(PageNumber) = MathHelper.ParseValue(Categories(PageNumber + 49))
        Next
        For PageNumber = 2 To 25
            XValues(PageNumber) = MathHelper.ParseValue(Categories(PageNumber + 74))
        Next
        SumSquares = 6.28318530717958
        Harmonic = CInt(Items(44).Values(0))
        ' The count is read again before the label column lookups, since MaxColumns has been used
        ' only as a bound so far.
        MaxColumns = CellWriter.GetCount()
        _chartParams.LabelVar = SpecParser.ReadFirstValue(0, Items(2).Values(0))
        ReDim PrimaryFactors(1)
        CellWriter.ReadVariables(Items(2).Values(0), 0, 0, Sequence, PrimaryFactors)
        PrintWidth = 0
        ' PrintWidth starts at the label column's observation count and later grows to the largest
        ' count among all chart columns.
        If Sequence > 0 Then
            _chartParams.LabelVar = PrimaryFactors(1).Var.VarNo
            _chartParams.LabelVarFormat = PrimaryFactors(1).Var.Format
            _chartParams.LabelVarDataType = PrimaryFactors(1).Var.DataType
            PrintWidth = CellWriter.CountObservations(_chartParams.LabelVar, MaxColumns)
        End If
        _chartParams.PointLabelVar = SpecParser.ReadFirstValue(0, Items(228).Values(0))
        ReDim QuaternaryFactors(1)
        CellWriter.ReadVariables(Items(228).Values(0), 0, 0, Batch, QuaternaryFactors)
        ReportLines = 0
        If Batch > 0 Then
            _chartParams.PointLabelVar = QuaternaryFactors(1).Var.VarNo
            _chartParams.PointLabelVarFormat = QuaternaryFactors(1).Var.Format
            _chartParams.PointLabelVarDataType = QuaternaryFactors(1).Var.DataType
            ReportLines = CellWriter.CountObservations(_chartParams.PointLabelVar, MaxColumns)
        End If
        If _chartParams.InputType = 1 Then
            ' Reads every response column from setting 208 into AuxFactors and sets NumVars to
            ' their number. With none, the build stops at L4 before the report is reset.
            CellWriter.ReadVariables(Items(208).Values(0), 0, 0, _chartParams.NumVars, AuxFactors)
            If _chartParams.NumVars < 1 Then
                _errorMessage = Categories(37)
                GoTo L4
            End If
        End If
        Total = 2
        ReDim Groups(Total)
        ReDim IndexGrid(Total, 1)
        ' Parses the two column lists in settings 56 and 57 into Groups (entries per list) and
        ' IndexGrid (one row per list).
        CellWriter.ParseColumnList(1, Items(56).Values(0), Groups, IndexGrid)
        CellWriter.ParseColumnList(2, Items(57).Values(0), Groups, IndexGrid)
        ProgressReporter.DoEvents()
        Revision = SpecParser.ReadFirstValue(0, Items(56).Values(0))
        [Variant] = SpecParser.ReadFirstValue(0, Items(57).Values(0))
        LayerCount = 0
        ' LayerCount becomes 1 as soon as any entry in either list is positive. The inner Exit For
        ' and the check after it end both loops at the first hit.
        For LineCount = 1 To Total
            For SampleCount = 1 To Groups(LineCount)
                If IndexGrid(LineCount, SampleCount) > 0 Then
                    LayerCount = 1
                    Exit For
                End If
            Next
            If LayerCount = 1 Then
                Exit For
            End If
        Next
        Ordinals(1) = 0
        Ordinals(2) = 0
        ' The row-label column is appended to AuxFactors at NumVars + 1 and the point-label column
        ' at NumVars + 2. _labelVarIndex ends at the last slot used. When neither is set, it
        ' equals NumVars.
        If _chartParams.LabelVar > 0 Then
            CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.LabelVar, VarInfo)
            _labelVarIndex = _chartParams.NumVars + 1
            Ordinal = _labelVarIndex
            ReDim Preserve AuxFactors(_labelVarIndex)
            AuxFactors(_labelVarIndex) = PrimaryFactors(1)
        Else
            _labelVarIndex = _chartParams.NumVars
        End If
        If _chartParams.PointLabelVar > 0 Then
            ' VarInfo is overwritten here, so it ends up describing whichever label column was
            ' read last, which is the one at _labelVarIndex.
            CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.PointLabelVar, VarInfo)
            _labelVarIndex = _chartParams.NumVars + 2
            Reference = _labelVarIndex
            ReDim Preserve AuxFactors(_labelVarIndex)
            AuxFactors(_labelVarIndex) = QuaternaryFactors(1)
        End If
        ' Keys, Aliases and ValueEntries run from 0 to _labelVarIndex. Slot 0 holds the heading
        ' from Categories(3) with an empty alias.
        ReDim Keys(_labelVarIndex)
        ReDim Aliases(_labelVarIndex)
        Keys(0) = Categories(3)
        Aliases(0) = ""
        ReDim ValueEntries(_labelVarIndex)
        MinRows = 0
        RowCount = 0
        ' For every column, this builds its key text, copies its variable record, and tracks the
        ' highest VarNo in MinRows. It also widens PrintWidth to the largest observation count.
        ' For example, counts of 20 and 25 give 25.
        For PageNumber = 1 To _labelVarIndex
            Keys(PageNumber) = ColumnWriter.FormatFactor(AuxFactors(PageNumber), Harmonic, 0)
            ValueEntries(PageNumber) = AuxFactors(PageNumber).Var
            If MinRows < AuxFactors(PageNumber).Var.VarNo Then
                MinRows = AuxFactors(PageNumber).Var.VarNo
            End If
            ' RowCount is set to 1 when two neighbouring response columns differ in VarNo by more
            ' than 1. Columns 3, 4, 5 leave it at 0, while 3 and 5 set it.
            If PageNumber <= _chartParams.NumVars And PageNumber > 1 Then
                If Math.Abs(AuxFactors(PageNumber).Var.VarNo - AuxFactors(PageNumber - 1).Var.VarNo) > 1 Then
                    RowCount = 1
                End If
            End If
            SelectedIndex = CellWriter.CountObservations(AuxFactors(PageNumber).Var.VarNo, MaxColumns)
            If SelectedIndex > PrintWidth Then
                PrintWidth = SelectedIndex
            End If
            ProgressReporter.DoEvents()
        Next
        If _chartParams.InputType = 0 Then
            If _chartParams.SubgroupType = 0 Then
                PrintWidth = CellWriter.CountObservations(_chartParams.SubgroupVar, MaxColumns)
            Else
                PrintWidth = CellWriter.CountObservations(_chartParams.RespVar, MaxColumns)
            End If
        End If
        ' From here MaxColumns is the row count of the data, not CellWriter's count. The
        ' second-pass lookups below are capped by this smaller value.
        MaxColumns = PrintWidth
        ' A single response column is treated like a non-contiguous set, so its name is written in
        ' full.
        If _chartParams.NumVars = 1 Then
            RowCount = 1
        End If
        If _chartParams.InputType = 1 Then
            ' Non-contiguous columns are listed one by one with a separator string between them. A
            ' contiguous run is written as its first and last names joined by another table
            ' string.
            If RowCount = 1 Then
                For PageNumber = 1 To _chartParams.NumVars
                    Sheet &= AuxFactors(PageNumber).VarName
                    If PageNumber < _chartParams.NumVars Then
                        Sheet &= StringTable.GetString(37148)
                    End If
                Next
            Else
                Sheet = AuxFactors(1).VarName & StringTable.GetString(1743) & AuxFactors(_chartParams.NumVars).VarName
            End If
        End If
        ' The last entry, which is a label column when either label is set, is stored as text. It
        ' takes the label's display format only when that format is non-empty.
        If _chartParams.LabelVar > 0 Or _chartParams.PointLabelVar > 0 Then
            ValueEntries(_labelVarIndex).InternalType = FENBEFEN.Enums._InternalType.Text
            If Len(VarInfo.Format) > 0 Then
                ValueEntries(_labelVarIndex).Format = VarInfo.Format
                ValueEntries(_labelVarIndex).formatflag = 1
            End If
        End If
        ' Charting starts out covering rows 1 to NumRows.
        _chartParams.NumRows = MaxColumns
        _chartParams.RowStart = 1
        _chartParams.RowStop = _chartParams.NumRows
        ' Setting 45 equal to 1 gives 0, and any other value gives 2.
        IterationCount = CInt(Items(45).Values(0))
        If IterationCount = 1 Then
            IterationCount = 0
        Else
            IterationCount = 2
        End If
        ' The document is reset and its header filled before the first recalculation writes into
        ' it.
        ReportPrinter.ResetDocument(HeadingInfo)
        PrepareReport()
        FillReportHeader()
        Precision = 1
        RecalculateXbarCharts()
        ' RecalculateXbarCharts reports failure through _errorMessage. A non-empty message skips
        ' report generation and goes to the message box.
        If Len(_errorMessage) > 0 Then
            GoTo L4
        End If
        GenerateReport()
        Caption = ""
        ' Second pass. It repeats the row selection with settings 8, 9, 10 and 164, and filter
        ' settings 221 to 224 or 246 to 250, in place of the first-pass ones.
        _chartParams.CalcRows.Method = CInt(Items(8).Values(0))
        _chartParams.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(Items(9).Values(0)))
        _chartParams.CalcRows.LastRow = CInt(MathHelper.ReadDouble(Items(10).Values(0)))
        _chartParams.CalcRows.N = CInt(MathHelper.ReadDouble(Items(164).Values(0)))
        _chartParams.ChartRows.Method = CInt(Items(8).Values(0))
        _chartParams.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(Items(9).Values(0)))
        _chartParams.ChartRows.LastRow = CInt(MathHelper.ReadDouble(Items(10).Values(0)))
        _chartParams.ChartRows.N = CInt(MathHelper.ReadDouble(Items(164).Values(0)))
        If _chartParams.StageType = 0 Then
            If _chartParams.CalcRows.Method = 4 Then
                _chartParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, Items(221).Values(0))
                ReDim NestedFactors(1)
                CellWriter.ReadVariables(Items(221).Values(0), 0, 0, Chunk, NestedFactors)
                Rank = 0
                If Chunk > 0 Then
                    _chartParams.KeepRowsCalcOneVar = NestedFactors(1).Var.VarNo
                    _chartParams.KeepRowsCalcOneVarFormat = NestedFactors(1).Var.Format
                    _chartParams.KeepRowsCalcOneVarDataType = NestedFactors(1).Var.DataType
                    Rank = CellWriter.CountObservations(_chartParams.KeepRowsCalcOneVar, MaxColumns)
                End If
                _chartParams.KeepRowsCalcOneVal = CStr(Items(222).Values(0))
            End If
            If _chartParams.CalcRows.Method = 5 Then
                _chartParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, Items(223).Values(0))
                ReDim CrossFactors(1)
                CellWriter.ReadVariables(Items(223).Values(0), 0, 0, Tier, CrossFactors)
                Order = 0
                If Tier > 0 Then
                    _chartParams.RemoveRowsCalcOneVar = CrossFactors(1).Var.VarNo
                    _chartParams.RemoveRowsCalcOneVarFormat = CrossFactors(1).Var.Format
                    _chartParams.RemoveRowsCalcOneVarDataType = CrossFactors(1).Var.DataType
                    Order = CellWriter.CountObservations(_chartParams.RemoveRowsCalcOneVar, MaxColumns)
                End If
                _chartParams.RemoveRowsCalcOneVal = CStr(Items(224).Values(0))
            End If
            If _chartParams.InputType = 1 Then
                Select Case _chartParams.CalcRows.Method
                    Case 0
                    Case 1
                    Case 2
                    Case 3
                    Case 4
                        _chartParams.CalcRows.RowKeepMethod = 1
                        Caption = StringTable.GetString(920577) & Items(221).Values(0) & StringTable.GetString(920592) & Items(222).Values(0)
                    Case 5
                        _chartParams.CalcRows.RowKeepMethod = 1
                        Caption = StringTable.GetString(920577) & Items(223).Values(0) & StringTable.GetString(920609) & Items(224).Values(0)
                End Select
            Else
                Select Case _chartParams.CalcRows.Method
                    Case 0
                        Caption = StringTable.GetString(1082598)
                    Case 1
                        Caption = StringTable.GetString(1082643) & Items(9).Values(0) & StringTable.GetString(920361) & Items(10).Values(0)
                    Case 2
                        Caption = StringTable.GetString(1082700) & Items(164).Values(0) & StringTable.GetString(920730)
                    Case 3
                        Caption = StringTable.GetString(1082767) & Items(164).Values(0) & StringTable.GetString(920730)
                    Case 4
                        Caption = StringTable.GetString(920577) & Items(221).Values(0) & StringTable.GetString(920592) & Items(222).Values(0)
                    Case 5
                        Caption = StringTable.GetString(920577) & Items(223).Values(0) & StringTable.GetString(920609) & Items(224).Values(0)
                End Select
            End If
        Else
            ' The stage column is read again from setting 227, so both passes use the same stages.
            _chartParams.CalcRows.RowKeepMethod = CInt(Items(246).Values(0))
            If _chartParams.StagesSpecType = 0 Then
                _chartParams.StageVar = SpecParser.ReadFirstValue(0, Items(227).Values(0))
                ReDim FixedFactors(1)
                CellWriter.ReadVariables(Items(227).Values(0), 0, 0, Partition, FixedFactors)
                Margin = 0
                If Partition > 0 Then
                    _chartParams.StageVar = FixedFactors(1).Var.VarNo
                    _chartParams.StageVarFormat = FixedFactors(1).Var.Format
                    _chartParams.StageVarDataType = FixedFactors(1).Var.DataType
                    Margin = CellWriter.CountObservations(_chartParams.StageVar, MaxColumns)
                End If
                _chartParams.CalcRows.Method = 7
            Else
                _chartParams.CalcRows.Method = 6
            End If
            Caption = StringTable.GetString(1082832)
            If _chartParams.CalcRows.RowKeepMethod = 1 Then
                _chartParams.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, Items(247).Values(0))
                ReDim PooledFactors(1)
                CellWriter.ReadVariables(Items(247).Values(0), 0, 0, Lane, PooledFactors)
                Bucket = 0
                If Lane > 0 Then
                    _chartParams.KeepRowsCalcMultVar = PooledFactors(1).Var.VarNo
                    _chartParams.KeepRowsCalcMultVarFormat = PooledFactors(1).Var.Format
                    _chartParams.KeepRowsCalcMultVarDataType = PooledFactors(1).Var.DataType
                    Bucket = CellWriter.CountObservations(_chartParams.KeepRowsCalcMultVar, MaxColumns)
                End If
                _chartParams.KeepRowsCalcMultVal = CStr(Items(248).Values(0))
                Caption = StringTable.GetString(920577) & Items(247).Values(0) & StringTable.GetString(920592) & Items(248).Values(0)
            End If
            If _chartParams.CalcRows.RowKeepMethod = 2 Then
                _chartParams.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, Items(249).Values(0))
                ReDim WeightFactors(1)
                CellWriter.ReadVariables(Items(249).Values(0), 0, 0, RowOffset, WeightFactors)
                Bin = 0
                If RowOffset > 0 Then
                    _chartParams.RemoveRowsCalcMultVar = WeightFactors(1).Var.VarNo
                    _chartParams.RemoveRowsCalcMultVarFormat = WeightFactors(1).Var.Format
                    _chartParams.RemoveRowsCalcMultVarDataType = WeightFactors(1).Var.DataType
                    Bin = CellWriter.CountObservations(_chartParams.RemoveRowsCalcMultVar, MaxColumns)
                End If
                _chartParams.RemoveRowsCalcMultVal = CStr(Items(250).Values(0))
                Caption = StringTable.GetString(920577) & Items(249).Values(0) & StringTable.GetString(920609) & Items(250).Values(0)
            End If
        End If
        ' The second pass forces the fixed mean flag, EndIndex and Cycles to set values and
        ' switches Precision to 2, whatever the settings held.
        _chartParams.FixedMeanInt = 1
        EndIndex = 1
        Cycles = 3
        Precision = 2
        RecalculateXbarCharts()
        If Len(_errorMessage) > 0 Then GoTo L4
        ' Only the second pass runs RecalculateXbar between the chart recalculation and the
        ' report.
        RecalculateXbar()
        GenerateReport()
        ' Settings are written out only after both reports succeed.
        _panel.WriteProcSettingsReport(1, HeadingInfo)
' Normal completion and the error handler both end here, refreshing the page display before
' leaving.
L2:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
' Runtime error path. It shows the fatal-error dialog, and Resume L2 clears the error and still
' refreshes the display.
L3:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume L2
' Validation failure path. It shows _errorMessage and ends without refreshing the page display.
L4:
        Cursor.Current = Cursors.Default
        MsgBox(_errorMessage, MsgBoxStyle.OkOnly)
    End Sub

End Class
End Namespace
