' Reads a chart's settings from fixed slots of a record array, resolves the variables those
' settings name against the current data, and then produces two report sections from the same
' shared state. The first pass uses one group of row-selection slots and the fixed mean and sigma
' settings as entered. The second pass reads a second group of row-selection slots, forces a fixed
' mean, one section and chart type 3, and also calls UpdateXbarStats. Both passes run
' ComputeXbarStatistics and then GenerateReport, which work from the ChartParams fields and arrays
' filled here. A runtime error or a non-empty ErrorMessage ends the run early.
Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder2
    ''' <summary>
    ''' Works through the settings strictly top to bottom, because later steps read fields that
    ''' earlier steps set, for example Order, NumVars and LabelIndex. The wait cursor set below is
    ''' restored on every exit path: the normal finish, the runtime error handler and the
    ''' message-box error label.
    ''' </summary>
    Friend Sub BuildChart(ByRef procId As Integer, _
                          ByRef varRecords() As ReportTypes.CellRecord, _
                          ByRef panelForm As FENBEFEN.PanelFrm)
        ' Kept in class fields so that later code in this class, including the parameterless
        ' routines called below, can reach the records and the panel.
        Records = varRecords
        Panel = panelForm
        ' Resets the scatter input, ruler, chart parameters and plot set before any setting is
        ' read, so each run starts from freshly initialized structures.
        FitArrayHelper.InitializeInput(ScatterInput)
        ReportPrinter.InitializeRuler(HeKind.TitleRuler)
        XbarLimitCalculator.InitializeParams(ChartParams)
        ' Payloads gets indices 0 to 6. Aliases and Tags below are sized the same way, to 0..2 and
        ' 0..1.
        ReDim Payloads(6)
        FitArrayHelper.InitializePlots(1, ScatterPlots)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        'Default SKIP variables to FALSE
        ReportSettings.RulerCounter = 0
        ReDim Aliases(2)
        ReDim Tags(1)

        ' From here on, any runtime error jumps to ErrorHandler1, which restores the cursor, shows
        ' a fatal-error message and resumes at FinishRun1. Errors raised in the setup lines above
        ' this point are outside this handler.
        On Error GoTo ErrorHandler1

        Checksum = 1

        OutputText = ""
        ' Descriptions is loaded for this procId. It later supplies the caption of the first key
        ' column, the error text for an empty variable list, and the Weights and Coordinates
        ' tables, so it must be filled before those reads.
        ValueTools.LoadDescriptions(procId, Descriptions)

        ' Each setting comes from a fixed slot of Records and always uses element 0 of stvalue.
        ' Numeric text goes through MathHelper.ReadDouble before CInt, while switch-like slots are
        ' converted with CInt directly.
        ChartParams.RangeChart = 1
        ChartParams.showCusum = CInt(Me.Records(54).stvalue(0))
        ChartParams.CusumH = MathHelper.ReadDouble(Records(121).stvalue(0))
        ChartParams.CuSumK = MathHelper.ReadDouble(Records(122).stvalue(0))
        ChartParams.CalcRows.rowList = CStr(Me.Records(166).stvalue(0))
        ChartParams.CuSumRestart = CInt(MathHelper.ReadDouble(Records(123).stvalue(0)))
        ChartParams.CuSumStart = CInt(MathHelper.ReadDouble(Records(251).stvalue(0)))
        ChartParams.ShowLowerLimit = CInt(Me.Records(165).stvalue(0))
        ChartParams.shownormal = CInt(Me.Records(125).stvalue(0))
        ChartParams.normalcount = CInt(MathHelper.ReadDouble(Records(126).stvalue(0)))
        ChartParams.showHistoSpecs = CInt(Me.Records(203).stvalue(0))

        ' For the first pass, CalcRows and ChartRows get identical values from the same four slots
        ' (4, 5, 6 and 163). The second pass later overwrites both from slots 8, 9, 10 and 164.
        ChartParams.CalcRows.Method = CInt(Me.Records(4).stvalue(0))
        ChartParams.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(Records(5).stvalue(0)))
        ChartParams.CalcRows.LastRow = CInt(MathHelper.ReadDouble(Records(6).stvalue(0)))
        ChartParams.CalcRows.N = CInt(MathHelper.ReadDouble(Records(163).stvalue(0)))

        ChartParams.ChartRows.Method = CInt(Me.Records(4).stvalue(0))
        ChartParams.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(Records(5).stvalue(0)))
        ChartParams.ChartRows.LastRow = CInt(MathHelper.ReadDouble(Records(6).stvalue(0)))
        ChartParams.ChartRows.N = CInt(MathHelper.ReadDouble(Records(163).stvalue(0)))

        ChartParams.ReportSubTitle = CStr(Me.Records(42).stvalue(0))
        ChartParams.PlotSubtitle = CStr(Me.Records(43).stvalue(0))
        ' Label starts empty. When no branch below assigns it (InputType 1 with method 0 to 3),
        ' the first report carries no row-selection caption.
        Label = ""
        ' Order starts as CellWriter's current count and is passed to every CountObservations call
        ' below. It is later replaced by the largest observation count found.
        Order = CellWriter.GetCount()

        ChartParams.InputType = CInt(Me.Records(207).stvalue(0))
        ' Cycles becomes 1 only when InputType is 0 and subgroups have a fixed size of 1. That
        ' case is then switched to InputType 1, and its variable list is read from slot 208
        ' instead of slot 1.
        Cycles = 0
        Comment = ""
        'Set RespVar and dependent variables
        If ChartParams.InputType = 0 Then
            ' Every variable setting below follows the same pattern. ReadFirstValue gives a
            ' provisional variable number from the spec text, and ReadVariables parses the same
            ' text into a one-based factor array plus a count. Only when the count is positive
            ' does the parsed factor override the number, supply format and data type, and trigger
            ' an observation count. With a count of zero, the provisional number stays and the
            ' counter (Style here) stays 0.
            With ChartParams : .RespVar = SpecParser.ReadFirstValue(0, Records(208).stvalue(0)) : End With
            ReDim FactorsSecondary(1)
            CellWriter.ReadVariables(Records(208).stvalue(0), 0, 0, Tier, FactorsSecondary)
            Style = 0
            If Tier > 0 Then
                ChartParams.RespVar = FactorsSecondary(1).Var.VarNo
                ChartParams.RespVarFormat = FactorsSecondary(1).Var.Format
                ChartParams.RespVarDataType = FactorsSecondary(1).Var.DataType
                Style = CellWriter.CountObservations(ChartParams.RespVar, Order)
                Comment = FactorsSecondary(1).VarName
            End If
            ' SubgroupType 0 takes the subgroup variable from slot 209. Any other value takes a
            ' fixed subgroup size from slot 211 instead.
            ChartParams.SubgroupType = CInt(Me.Records(225).stvalue(0))
            If ChartParams.SubgroupType = 0 Then
                With ChartParams : .SubgroupVar = SpecParser.ReadFirstValue(0, Records(209).stvalue(0)) : End With
                ReDim FactorsTertiary(1)
                CellWriter.ReadVariables(Records(209).stvalue(0), 0, 0, Cell, FactorsTertiary)
                [Variant] = 0
                If Cell > 0 Then
                    ChartParams.SubgroupVar = FactorsTertiary(1).Var.VarNo
                    ChartParams.SubgroupVarFormat = FactorsTertiary(1).Var.Format
                    ChartParams.SubgroupVarDataType = FactorsTertiary(1).Var.DataType
                    [Variant] = CellWriter.CountObservations(ChartParams.SubgroupVar, Order)
                End If
            Else
                ChartParams.SubgroupSize = CInt(Me.Records(211).stvalue(0))
                If ChartParams.SubgroupSize = 1 Then Cycles = 1
            End If
        End If

        If Cycles = 1 Then ChartParams.InputType = 1

        ' StageType 0 keeps the row method read from slot 4. Any other value replaces it with 7
        ' (stage variable from slot 227) or 6 (StagesSpecType nonzero), and filtering then follows
        ' RowKeepMethod from slot 241.
        ChartParams.StageType = CInt(Me.Records(239).stvalue(0))
        ChartParams.StagesSpecType = CInt(Me.Records(240).stvalue(0))
        If ChartParams.StageType = 0 Then
            ' Method 4 resolves the variable and value in slots 217 and 218 into the
            ' KeepRowsCalcOne fields. Method 5 does the same from slots 219 and 220 into the
            ' RemoveRowsCalcOne fields.
            If ChartParams.CalcRows.Method = 4 Then
                With ChartParams : .KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, Records(217).stvalue(0)) : End With
                ReDim FactorsSeventh(1)
                CellWriter.ReadVariables(Records(217).stvalue(0), 0, 0, Frame, FactorsSeventh)
                Flags = 0
                If Frame > 0 Then
                    ChartParams.KeepRowsCalcOneVar = FactorsSeventh(1).Var.VarNo
                    ChartParams.KeepRowsCalcOneVarFormat = FactorsSeventh(1).Var.Format
                    ChartParams.KeepRowsCalcOneVarDataType = FactorsSeventh(1).Var.DataType
                    Flags = CellWriter.CountObservations(ChartParams.KeepRowsCalcOneVar, Order)
                End If
                ChartParams.KeepRowsCalcOneVal = CStr(Records(218).stvalue(0))
            End If
            If ChartParams.CalcRows.Method = 5 Then
                With ChartParams : .RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, Records(219).stvalue(0)) : End With
                ReDim FactorsEighth(1)
                CellWriter.ReadVariables(Records(219).stvalue(0), 0, 0, Section, FactorsEighth)
                Priority = 0
                If Section > 0 Then
                    ChartParams.RemoveRowsCalcOneVar = FactorsEighth(1).Var.VarNo
                    ChartParams.RemoveRowsCalcOneVarFormat = FactorsEighth(1).Var.Format
                    ChartParams.RemoveRowsCalcOneVarDataType = FactorsEighth(1).Var.DataType
                    Priority = CellWriter.CountObservations(ChartParams.RemoveRowsCalcOneVar, Order)
                End If
                ChartParams.RemoveRowsCalcOneVal = CStr(Records(220).stvalue(0))
            End If
            ' For InputType 1, methods 0 to 3 add no caption and leave RowKeepMethod alone.
            ' Methods 4 and 5 both set RowKeepMethod to 1 and build a caption from the variable
            ' and value text. For other input types, each method from 0 to 5 gets a caption, and
            ' values outside that range leave Label empty.
            If ChartParams.InputType = 1 Then
                Select Case ChartParams.CalcRows.Method
                    Case 0, 1, 2, 3
                    Case 4
                        ChartParams.CalcRows.RowKeepMethod = 1
                        Label = StringTable.GetString(920577) & Records(217).stvalue(0) & StringTable.GetString(920592) & Records(218).stvalue(0)
                    Case 5
                        ChartParams.CalcRows.RowKeepMethod = 1
                        Label = StringTable.GetString(920577) & Records(219).stvalue(0) & StringTable.GetString(920609) & Records(220).stvalue(0)
                End Select
            Else
                Select Case ChartParams.CalcRows.Method
                    Case 0
                        Label = StringTable.GetString(986919)
                    Case 1
                        ' With slot 5 holding "10" and slot 6 holding "50", the caption is the
                        ' first string-table text, then "10", then the second text, then "50".
                        ' Methods 2 and 3 embed the count text from slot 163 in the same way.
                        Label = StringTable.GetString(986958) & Records(5).stvalue(0) & StringTable.GetString(920361) & Records(6).stvalue(0)
                    Case 2
                        Label = StringTable.GetString(987009) & Records(163).stvalue(0) & StringTable.GetString(920730)
                    Case 3
                        Label = StringTable.GetString(987070) & Records(163).stvalue(0) & StringTable.GetString(920730)
                    Case 4
                        Label = StringTable.GetString(920577) & Records(217).stvalue(0) & StringTable.GetString(920592) & Records(218).stvalue(0)
                    Case 5
                        Label = StringTable.GetString(920577) & Records(219).stvalue(0) & StringTable.GetString(920609) & Records(220).stvalue(0)
                End Select
            End If
        Else
            ' RowKeepMethod 1 reads a variable/value pair from slots 242 and 243, and 2 reads one
            ' from slots 244 and 245. Any other value applies neither and leaves the generic stage
            ' caption.
            ChartParams.CalcRows.RowKeepMethod = CInt(Me.Records(241).stvalue(0))
            If ChartParams.StagesSpecType = 0 Then
                With ChartParams : .StageVar = SpecParser.ReadFirstValue(0, Records(227).stvalue(0)) : End With
                ReDim FactorsFifth(1)
                CellWriter.ReadVariables(Records(227).stvalue(0), 0, 0, Bin, FactorsFifth)
                Group = 0
                If Bin > 0 Then
                    ChartParams.StageVar = FactorsFifth(1).Var.VarNo
                    ChartParams.StageVarFormat = FactorsFifth(1).Var.Format
                    ChartParams.StageVarDataType = FactorsFifth(1).Var.DataType
                    Group = CellWriter.CountObservations(ChartParams.StageVar, Order)
                End If
                ChartParams.CalcRows.Method = 7
            Else
                ChartParams.CalcRows.Method = 6
            End If
            ' This is the generic caption for staged runs. It is replaced below only when
            ' RowKeepMethod is 1 or 2.
            Label = StringTable.GetString(987129)
            If ChartParams.CalcRows.RowKeepMethod = 1 Then
                With ChartParams : .KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, Records(242).stvalue(0)) : End With
                ReDim FactorsEleventh(1)
                CellWriter.ReadVariables(Records(242).stvalue(0), 0, 0, Gauge, FactorsEleventh)
                Retries = 0
                If Gauge > 0 Then
                    ChartParams.KeepRowsCalcMultVar = FactorsEleventh(1).Var.VarNo
                    ChartParams.KeepRowsCalcMultVarFormat = FactorsEleventh(1).Var.Format
                    ChartParams.KeepRowsCalcMultVarDataType = FactorsEleventh(1).Var.DataType
                    Retries = CellWriter.CountObservations(ChartParams.KeepRowsCalcMultVar, Order)
                End If
                ChartParams.KeepRowsCalcMultVal = CStr(Records(243).stvalue(0))
                Label = StringTable.GetString(920577) & Records(242).stvalue(0) & StringTable.GetString(920592) & Records(243).stvalue(0)
            End If
            If ChartParams.CalcRows.RowKeepMethod = 2 Then
                With ChartParams : .RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, Records(244).stvalue(0)) : End With
                ReDim FactorsTwelfth(1)
                CellWriter.ReadVariables(Records(244).stvalue(0), 0, 0, Quota, FactorsTwelfth)
                Timeout = 0
                If Quota > 0 Then
                    ChartParams.RemoveRowsCalcMultVar = FactorsTwelfth(1).Var.VarNo
                    ChartParams.RemoveRowsCalcMultVarFormat = FactorsTwelfth(1).Var.Format
                    ChartParams.RemoveRowsCalcMultVarDataType = FactorsTwelfth(1).Var.DataType
                    Timeout = CellWriter.CountObservations(ChartParams.RemoveRowsCalcMultVar, Order)
                End If
                ChartParams.RemoveRowsCalcMultVal = CStr(Records(245).stvalue(0))
                Label = StringTable.GetString(920577) & Records(244).stvalue(0) & StringTable.GetString(920609) & Records(245).stvalue(0)
            End If
        End If

        With ChartParams
            .RSpecType = CInt(Me.Records(233).stvalue(0))
            .RValues = CStr(Me.Records(234).stvalue(0))
            .PrimaryMult = MathHelper.ReadDouble(Records(12).stvalue(0))
            .SecondaryMult = MathHelper.ReadDouble(Records(13).stvalue(0))

            ' Each multiplier has a flag that is 1 unless the multiplier reads as exactly 0. For
            ' example, slot 12 holding "3" gives PrimaryMult 3 and PrimaryFlag 1, while "0" gives
            ' flag 0.
            .PrimaryFlag = 1
            .SecondaryFlag = 1
            If .PrimaryMult = 0 Then .PrimaryFlag = 0
            If .SecondaryMult = 0 Then .SecondaryFlag = 0
        End With

        Tension = MathHelper.ReadDouble(Records(32).stvalue(0))
        Limit = MathHelper.ReadDouble(Records(19).stvalue(0))

        ' Lower spec, upper spec and target are each parsed from their own slot into a paired flag
        ' and value.
        ControlChartRules.ParseSampleText(Records(33).stvalue(0), ChartParams.LowerSpecFlag, ChartParams.LowerSpec)
        ControlChartRules.ParseSampleText(Records(34).stvalue(0), ChartParams.UpperSpecFlag, ChartParams.UpperSpec)
        ControlChartRules.ParseSampleText(Records(35).stvalue(0), ChartParams.TargetFlag, ChartParams.Target)
        ChartType = CInt(Me.Records(15).stvalue(0))
        ' Without stages, the fixed mean and sigma are single values read from slots 36 to 38 and
        ' 40 to 41. With stages, the same slots feed ReadStageValues, which also receives Order
        ' and fills Samples/Readings and Total/Remaining.
        If ChartParams.StageType = 0 Then
            ChartCalculator.ReadFixedMean(36, 37, 38, ChartParams.FixedMeanInt, ChartParams.fixedxbar, Records)
            ChartCalculator.ReadFixedSigma(ChartType, 40, 41, SectionCount, ChartParams.FixedSigma, Records)
        Else
            ChartCalculator.ReadStageValues(1, 36, 37, 38, ChartParams.FixedMeanInt, Samples, Order, Total, Records)
            ChartCalculator.ReadStageValues(2, ChartType, 40, 41, SectionCount, Readings, Order, Remaining, Records)
        End If
        ' Marker and Code keep the first-pass fixed-mean setting and chart type, because the
        ' second pass overwrites FixedMeanInt and ChartType.
        Marker = ChartParams.FixedMeanInt
        Code = ChartType
        ' Slot 66 sets how many zeros end the label format. A value of 2 gives nine '#'
        ' characters, a string-table piece, then "00". Zero or a negative value uses a different
        ' fixed suffix with no zeros appended.
        Index1 = CInt(MathHelper.ReadDouble(Records(66).stvalue(0)))
        If Index1 > 0 Then
            ChartParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, Index1)
        Else
            ChartParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(5586)
        End If
        ' Sweep is a 0/1 switch: it is 0 only when slot 31 reads as 0, and 1 for any other value,
        ' negatives included.
        Bound = CInt(MathHelper.ReadDouble(Records(31).stvalue(0)))

        If Bound = 0 Then
            Sweep = 0
        Else
            Sweep = 1
        End If

        ' These display switches are always on here. Only the EWMA, moving-average, capability,
        ' histogram and plot selections come from the records.
        ChartParams.ShowMean = 1
        ChartParams.showtrend = 1
        ChartParams.showIndData = 1
        ChartParams.showspecs = 1
        ChartParams.showzones = 1
        ChartParams.UseRuns = 1
        ChartParams.Showruns = 1
        ChartParams.ShowEwmaXbar = CInt(Me.Records(51).stvalue(0))
        ChartParams.ShowMA = CInt(Me.Records(53).stvalue(0))
        ChartParams.MaWidth = CInt(MathHelper.ReadDouble(Records(18).stvalue(0)))
        ChartParams.ShowEwmaR = CInt(Me.Records(52).stvalue(0))
        ChartParams.Ewma = MathHelper.ReadDouble(Records(17).stvalue(0))
        ' Lets the form repaint and handle pending messages during the long setup.
        ProgressReporter.DoEvents()
        ' EwmaFactor is computed only when either EWMA display is on. For example, Ewma 0.2 gives
        ' 0.2 / 1.8 ≈ 0.111. Otherwise it is not assigned here.
        If ChartParams.ShowEwmaXbar <> 0 Or ChartParams.ShowEwmaR <> 0 Then
            ChartParams.EwmaFactor = ChartParams.Ewma / (2 - ChartParams.Ewma)
        End If

        ChartParams.showCap = CInt(Me.Records(47).stvalue(0))
        Decks = CInt(Me.Records(48).stvalue(0))
        Panels = CInt(Me.Records(46).stvalue(0))

        ChartParams.ShowXBARplot = CInt(Me.Records(49).stvalue(0))
        ChartParams.ShowHistogram = CInt(Me.Records(55).stvalue(0))
        ChartParams.ShowRplot = CInt(Me.Records(50).stvalue(0))

        ChartParams.rowvarskip = CInt(MathHelper.ReadDouble(Records(16).stvalue(0)))

        ChartParams.showOOClabels = 1
        Index1 = 0
        ' Fills Basis from index 1 with successive loop values, stepping by one from -3.5 toward
        ' 3.5. Index1 ends as the number of values written and is reused right after.
        For Leak = -3.5 To 3.5
            Index1 = Index1 + 1
            Basis(Index1) = Leak
        Next Leak
        ' Both tables use indices 2 to 25. Weights reads Descriptions 51 to 74 and Coordinates
        ' reads Descriptions 76 to 99, so Descriptions must reach index 99.
        For Index1 = 2 To 25
            Weights(Index1) = MathHelper.ReadNumber(Descriptions(Index1 + 49))
        Next Index1
        For Index1 = 2 To 25
            Coordinates(Index1) = MathHelper.ReadNumber(Descriptions(Index1 + 74))
        Next Index1
        Sigma = 6.28318530717958

        ' Tag is passed to FormatFactor below when each column key is built.
        Tag = CInt(Me.Records(44).stvalue(0))
        ' Order is refreshed from CellWriter before the label variables are counted.
        Order = CellWriter.GetCount()
        ' Mode starts as the label variable's observation count, or 0 when none resolves, and is
        ' raised later to the largest count among all columns.
        With ChartParams : .LabelVar = SpecParser.ReadFirstValue(0, Records(2).stvalue(0)) : End With
        ReDim FactorsPrimary(1)
        CellWriter.ReadVariables(Records(2).stvalue(0), 0, 0, Shift, FactorsPrimary)
        Mode = 0
        If Shift > 0 Then
            ChartParams.LabelVar = FactorsPrimary(1).Var.VarNo
            ChartParams.LabelVarFormat = FactorsPrimary(1).Var.Format
            ChartParams.LabelVarDataType = FactorsPrimary(1).Var.DataType
            Mode = CellWriter.CountObservations(ChartParams.LabelVar, Order)
        End If

        With ChartParams : .PointLabelVar = SpecParser.ReadFirstValue(0, Records(228).stvalue(0)) : End With
        ReDim FactorsFourth(1)
        CellWriter.ReadVariables(Records(228).stvalue(0), 0, 0, Position, FactorsFourth)
        Kind = 0
        If Position > 0 Then
            ChartParams.PointLabelVar = FactorsFourth(1).Var.VarNo
            ChartParams.PointLabelVarFormat = FactorsFourth(1).Var.Format
            ChartParams.PointLabelVarDataType = FactorsFourth(1).Var.DataType
            Kind = CellWriter.CountObservations(ChartParams.PointLabelVar, Order)
        End If

        ' Only InputType 1 needs an explicit variable list. An empty list sets ErrorMessage from
        ' Descriptions(37) and ends with a message box instead of building a report.
        If ChartParams.InputType = 1 Then
            If Cycles = 1 Then
                CellWriter.ReadVariables(Records(208).stvalue(0), 0, 0, ChartParams.NumVars, FactorsExtra)
            Else
                CellWriter.ReadVariables(Records(1).stvalue(0), 0, 0, ChartParams.NumVars, FactorsExtra)
            End If
            If ChartParams.NumVars < 1 Then
                ErrorMessage = Descriptions(37)
                GoTo EH_Label1
            End If
        End If

        ' Two column lists (slots 56 and 57) are parsed into Choices and Indices, with Choices(k)
        ' bounding the entries scanned for list k. Hops becomes 1 as soon as any entry in either
        ' list is positive, and both loops exit at that point. It stays 0 when every entry is zero
        ' or the lists are empty.
        Mark = 2
        ReDim Choices(Mark)
        ReDim Indices(Mark, 1)
        CellWriter.ParseColumnList(1, Records(56).stvalue(0), Choices, Indices)
        CellWriter.ParseColumnList(2, Records(57).stvalue(0), Choices, Indices)
        ProgressReporter.DoEvents()
        Generation = SpecParser.ReadFirstValue(0, Records(56).stvalue(0))
        Revision = SpecParser.ReadFirstValue(0, Records(57).stvalue(0))
        Hops = 0
        For DisplayMode = 1 To Mark
            For Iteration = 1 To Choices(DisplayMode)
                If Indices(DisplayMode, Iteration) > 0 Then
                    Hops = 1
                    Exit For
                End If
            Next Iteration
            If Hops = 1 Then Exit For
        Next DisplayMode
        Ranks(1) = 0
        Ranks(2) = 0
        ' Label variables are appended after the data variables in FactorsExtra. With NumVars 3, a
        ' label variable goes to slot 4, a point-label variable goes to slot 5, and LabelIndex
        ' ends at 5. A point-label variable always takes slot NumVars + 2. Mirror and Lookup keep
        ' those slot numbers.
        If ChartParams.LabelVar > 0 Then
            CellWriter.GetVarInfo(ImportModels.ChartColumnCodes.FormatDefinition, ChartParams.LabelVar, VarInfo)
            LabelIndex = ChartParams.NumVars + 1
            Mirror = LabelIndex
            ReDim Preserve FactorsExtra(LabelIndex)
            FactorsExtra(LabelIndex) = FactorsPrimary(1)
        Else
            LabelIndex = ChartParams.NumVars
        End If

        If ChartParams.PointLabelVar > 0 Then
            ' When both label kinds are present, this call overwrites VarInfo, so the format
            ' applied below comes from the point-label variable.
            CellWriter.GetVarInfo(ImportModels.ChartColumnCodes.FormatDefinition, ChartParams.PointLabelVar, VarInfo)
            LabelIndex = ChartParams.NumVars + 2
            Lookup = LabelIndex
            ReDim Preserve FactorsExtra(LabelIndex)
            FactorsExtra(LabelIndex) = FactorsFourth(1)
        End If
        ' Keys, Headers and Entries share indices 0 to LabelIndex. Index 0 is the row-label
        ' column, captioned from Descriptions(3) with an empty header.
        ReDim Keys(LabelIndex)
        ReDim Headers(LabelIndex)
        Keys(0) = Descriptions(3)
        Headers(0) = ""
        ReDim Entries(LabelIndex)
        Tally = 0
        RowIndex = 0
        ' For each column, this builds the key text, copies the variable, keeps the highest
        ' variable number in Tally and raises Mode to the largest observation count. RowIndex
        ' becomes 1 when two neighbouring data variables, not the label slots, differ in number by
        ' more than one. For example, 4, 5, 6 leaves it 0, while 4, 7 sets it.
        For Index1 = 1 To LabelIndex
            Keys(Index1) = ColumnWriter.FormatFactor(FactorsExtra(Index1), Tag, 0)
            Entries(Index1) = FactorsExtra(Index1).Var
            If Tally < FactorsExtra(Index1).Var.VarNo Then Tally = FactorsExtra(Index1).Var.VarNo
            If Index1 <= ChartParams.NumVars And Index1 > 1 Then
                If Math.Abs(FactorsExtra(Index1).Var.VarNo - FactorsExtra(Index1 - 1).Var.VarNo) > 1 Then RowIndex = 1
            End If
            Phase = CellWriter.CountObservations(FactorsExtra(Index1).Var.VarNo, Order)
            If Phase > Mode Then Mode = Phase
            ProgressReporter.DoEvents()
        Next Index1
        ' For InputType 0, the row count comes from the subgroup variable or, with fixed-size
        ' subgroups, from the response variable. It replaces the maximum found above.
        If ChartParams.InputType = 0 Then
            If ChartParams.SubgroupType = 0 Then
                Mode = CellWriter.CountObservations(ChartParams.SubgroupVar, Order)
            Else
                Mode = CellWriter.CountObservations(ChartParams.RespVar, Order)
            End If
        End If
        ' Order now holds the row count that sets NumRows, RowStart and RowStop below.
        Order = Mode
        ' RowIndex 1 makes the caption list every variable name joined by a separator. RowIndex 0
        ' shows only the first name, a separator text and the last name, as for variable numbers 4
        ' to 6.
        If ChartParams.NumVars = 1 Then RowIndex = 1
        If ChartParams.InputType = 1 Then
            If RowIndex = 1 Then
                Comment = ""
                For Index1 = 1 To ChartParams.NumVars
                    Comment = Comment & FactorsExtra(Index1).VarName
                    If Index1 < ChartParams.NumVars Then Comment = Comment & StringTable.GetString(37148)
                Next Index1
            Else
                Comment = FactorsExtra(1).VarName & StringTable.GetString(1743) & FactorsExtra(ChartParams.NumVars).VarName
            End If
        End If
        ' The last entry is marked as text. When VarInfo carries a format, the entry takes that
        ' format and formatflag is set to 1.
        If ChartParams.LabelVar > 0 Or ChartParams.PointLabelVar > 0 Then
            Entries(LabelIndex).InternalType = FENBEFEN.Enums._InternalType.Text
            If Len(VarInfo.Format) > 0 Then
                Entries(LabelIndex).Format = VarInfo.Format
                Entries(LabelIndex).formatflag = 1
            End If
        End If
        ChartParams.NumRows = Order
        ChartParams.RowStart = 1
        ChartParams.RowStop = ChartParams.NumRows
        ' Slot 45 holding 1 maps to PointCount 0; any other value maps to 2.
        PointCount = CInt(Me.Records(45).stvalue(0))
        If PointCount = 1 Then
            PointCount = 0
        Else
            PointCount = 2
        End If

        ' The document is reset and titled once. Both passes then write into it, and the settings
        ' report is appended last.
        ReportPrinter.ResetDocument(HeKind)

        SetReportRulers()
        FillReportTitles()
        ' Sequence is 1 for the first pass and set to 2 for the second.
        Sequence = 1

        ' ComputeXbarStatistics reports problems through ErrorMessage rather than raising an
        ' error, so the message is checked after each call.
        ComputeXbarStatistics()
        If Len(ErrorMessage) > 0 Then GoTo EH_Label1

        GenerateReport()

        ' Label is cleared so the second pass builds its own caption from the second group of
        ' row-selection slots.
        Label = ""

        'Determine which rows to use in chart
        ChartParams.CalcRows.Method = CInt(Me.Records(8).stvalue(0))
        ' The second pass repeats the first pass's row-selection logic with its own slots. It uses
        ' 8, 9, 10 and 164 for the window, 221 to 224 for unstaged keep/remove, and 246 to 250 for
        ' staged keep/remove. Slot 227 for the stage variable is read by both passes.
        ChartParams.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(Records(9).stvalue(0)))
        ChartParams.CalcRows.LastRow = CInt(MathHelper.ReadDouble(Records(10).stvalue(0)))
        ChartParams.CalcRows.N = CInt(MathHelper.ReadDouble(Records(164).stvalue(0)))

        ChartParams.ChartRows.Method = CInt(Me.Records(8).stvalue(0))
        ChartParams.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(Records(9).stvalue(0)))
        ChartParams.ChartRows.LastRow = CInt(MathHelper.ReadDouble(Records(10).stvalue(0)))
        ChartParams.ChartRows.N = CInt(MathHelper.ReadDouble(Records(164).stvalue(0)))

        If ChartParams.StageType = 0 Then
            If ChartParams.CalcRows.Method = 4 Then
                With ChartParams
                    .KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, Records(221).stvalue(0))
                End With
                ReDim FactorsSeventh(1)
                CellWriter.ReadVariables(Records(221).stvalue(0), 0, 0, Frame, FactorsSeventh)
                Flags = 0
                If Frame > 0 Then
                    ChartParams.KeepRowsCalcOneVar = FactorsSeventh(1).Var.VarNo
                    ChartParams.KeepRowsCalcOneVarFormat = FactorsSeventh(1).Var.Format
                    ChartParams.KeepRowsCalcOneVarDataType = FactorsSeventh(1).Var.DataType
                    Flags = CellWriter.CountObservations(ChartParams.KeepRowsCalcOneVar, Order)
                End If
                ChartParams.KeepRowsCalcOneVal = CStr(Records(222).stvalue(0))
            End If
            If ChartParams.CalcRows.Method = 5 Then
                With ChartParams
                    .RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, Records(223).stvalue(0))
                End With
                ReDim FactorsEighth(1)
                CellWriter.ReadVariables(Records(223).stvalue(0), 0, 0, Section, FactorsEighth)
                Priority = 0
                If Section > 0 Then
                    ChartParams.RemoveRowsCalcOneVar = FactorsEighth(1).Var.VarNo
                    ChartParams.RemoveRowsCalcOneVarFormat = FactorsEighth(1).Var.Format
                    ChartParams.RemoveRowsCalcOneVarDataType = FactorsEighth(1).Var.DataType
                    Priority = CellWriter.CountObservations(ChartParams.RemoveRowsCalcOneVar, Order)
                End If
                ChartParams.RemoveRowsCalcOneVal = CStr(Records(224).stvalue(0))
            End If
            If ChartParams.InputType = 1 Then
                Select Case ChartParams.CalcRows.Method
                    Case 0, 1, 2, 3
                    Case 4
                        ChartParams.CalcRows.RowKeepMethod = 1
                        Label = StringTable.GetString(920577) & Records(221).stvalue(0) & StringTable.GetString(920592) & Records(222).stvalue(0)
                    Case 5
                        ChartParams.CalcRows.RowKeepMethod = 1
                        Label = StringTable.GetString(920577) & Records(223).stvalue(0) & StringTable.GetString(920609) & Records(224).stvalue(0)
                End Select
            Else
                Select Case ChartParams.CalcRows.Method
                    Case 0
                        Label = StringTable.GetString(986919)
                    Case 1
                        Label = StringTable.GetString(986958) & Records(9).stvalue(0) & StringTable.GetString(920361) & Records(10).stvalue(0)
                    Case 2
                        Label = StringTable.GetString(987009) & Records(164).stvalue(0) & StringTable.GetString(920730)
                    Case 3
                        Label = StringTable.GetString(987070) & Records(164).stvalue(0) & StringTable.GetString(920730)
                    Case 4
                        Label = StringTable.GetString(920577) & Records(221).stvalue(0) & StringTable.GetString(920592) & Records(222).stvalue(0)
                    Case 5
                        Label = StringTable.GetString(920577) & Records(223).stvalue(0) & StringTable.GetString(920609) & Records(224).stvalue(0)
                End Select
            End If
        Else
            ChartParams.CalcRows.RowKeepMethod = CInt(Me.Records(246).stvalue(0))
            If ChartParams.StagesSpecType = 0 Then
                With ChartParams : .StageVar = SpecParser.ReadFirstValue(0, Records(227).stvalue(0)) : End With
                ReDim FactorsFifth(1)
                CellWriter.ReadVariables(Records(227).stvalue(0), 0, 0, Bin, FactorsFifth)
                Group = 0
                If Bin > 0 Then
                    ChartParams.StageVar = FactorsFifth(1).Var.VarNo
                    ChartParams.StageVarFormat = FactorsFifth(1).Var.Format
                    ChartParams.StageVarDataType = FactorsFifth(1).Var.DataType
                    Group = CellWriter.CountObservations(ChartParams.StageVar, Order)
                End If
                ChartParams.CalcRows.Method = 7
            Else
                ChartParams.CalcRows.Method = 6
            End If
            Label = StringTable.GetString(987129)
            If ChartParams.CalcRows.RowKeepMethod = 1 Then
                With ChartParams : .KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, Records(247).stvalue(0)) : End With
                ReDim FactorsEleventh(1)
                CellWriter.ReadVariables(Records(247).stvalue(0), 0, 0, Gauge, FactorsEleventh)
                Retries = 0
                If Gauge > 0 Then
                    ChartParams.KeepRowsCalcMultVar = FactorsEleventh(1).Var.VarNo
                    ChartParams.KeepRowsCalcMultVarFormat = FactorsEleventh(1).Var.Format
                    ChartParams.KeepRowsCalcMultVarDataType = FactorsEleventh(1).Var.DataType
                    Retries = CellWriter.CountObservations(ChartParams.KeepRowsCalcMultVar, Order)
                End If
                ChartParams.KeepRowsCalcMultVal = CStr(Records(248).stvalue(0))
                Label = StringTable.GetString(920577) & Records(247).stvalue(0) & StringTable.GetString(920592) & Records(248).stvalue(0)
            End If
            If ChartParams.CalcRows.RowKeepMethod = 2 Then
                With ChartParams : .RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, Records(249).stvalue(0)) : End With
                ReDim FactorsTwelfth(1)
                CellWriter.ReadVariables(Records(249).stvalue(0), 0, 0, Quota, FactorsTwelfth)
                Timeout = 0
                If Quota > 0 Then
                    ChartParams.RemoveRowsCalcMultVar = FactorsTwelfth(1).Var.VarNo
                    ChartParams.RemoveRowsCalcMultVarFormat = FactorsTwelfth(1).Var.Format
                    ChartParams.RemoveRowsCalcMultVarDataType = FactorsTwelfth(1).Var.DataType
                    Timeout = CellWriter.CountObservations(ChartParams.RemoveRowsCalcMultVar, Order)
                End If
                ChartParams.RemoveRowsCalcMultVal = CStr(Records(250).stvalue(0))
                Label = StringTable.GetString(920577) & Records(249).stvalue(0) & StringTable.GetString(920609) & Records(250).stvalue(0)
            End If
        End If

        ' The second pass forces FixedMeanInt 1, one section and chart type 3, whatever the
        ' records hold. The first-pass values remain in Marker and Code.
        ChartParams.FixedMeanInt = 1
        SectionCount = 1
        ChartType = 3
        Sequence = 2
        ComputeXbarStatistics()
        If Len(ErrorMessage) > 0 Then GoTo EH_Label1
        ' Unlike the first pass, UpdateXbarStats runs between computing and generating.
        UpdateXbarStats()
        GenerateReport()
        Panel.WriteProcSettingsReport(1, HeKind)

' Normal completion and the runtime error handler both end here: the page display is refreshed and
' the cursor restored.
FinishRun1:
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub
ErrorHandler1:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ' Resume clears the error state and continues at FinishRun1, so a failure still refreshes
        ' the page display.
        Resume FinishRun1

' Reached on an empty variable list or a non-empty ErrorMessage. It restores the cursor, shows the
' message text in an OK-only box, and then the Sub ends.
EH_Label1:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        'General type of error, just display them.
        MsgBox(ErrorMessage, MsgBoxStyle.OkOnly)
    End Sub

End Class
End Namespace
