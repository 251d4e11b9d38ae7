' Turns the saved option records of an x-bar chart procedure into chart parameters, then builds
' the chart twice into the results panel. Each option is read from value(0) of a fixed slot in
' ChartRecords. Variable specifications pass through SpecParser.ReadFirstValue,
' CellWriter.ReadVariables and CellWriter.CountObservations, which yield a variable number,
' format, data type and observation count. The first pass uses the first set of row-selection
' slots and the configured fixed mean and sigma. The second pass reloads row selection from
' another set of slots, forces the mean to be recalculated and adds FillSubgroupStats.
' ChartParameters and the class fields are shared state for the report helpers, so every setting
' is in place before PrepareReport and BuildXbarChart run.
Namespace Reporting
    Partial Friend NotInheritable Class XbarChartBuilder2
        ''' <summary>
        ''' procIndex only feeds ValueTools.LoadLabels. records and panel are kept in ChartRecords
        ''' and ChartPanel so that the helper methods called later read the same options and write
        ''' to the same results panel. Once error handling is armed, failures are shown to the user
        ''' here instead of being raised to the caller.
        ''' </summary>
        Friend Sub ApplyChartSettings(ByRef procIndex As Integer, ByRef records As ReportTypes.CellRecord(), ByRef panel As FENBEFEN.PanelFrm)
            Dim LL As Integer = 328

            ChartRecords = records
            ChartPanel = panel 'store pointer to results document
            FitArrayHelper.InitializeInput(_scatPlotInput) 'initialize local report variables
            ReportPrinter.InitializeRuler(_header.TitleRuler) 'create report title ruler
            XbarLimitCalculator.ResetParameters(ChartParameters) 'retrieve values for parms
            ' _rawValues gets indices 0 to 6. AxisLabels and _rowLabels below are likewise
            ' re-created at fixed small sizes, so each run starts from empty arrays.
            ReDim _rawValues(6)
            Dim plotIndex As Integer = 1
            FitArrayHelper.InitializePlots(plotIndex, _scatterPlots)

            ' The wait cursor set here is put back to the default at each of the three exit
            ' labels: Done, ERR1 and ERR2.
            Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0 'this object is global and is passed to done method
            ReDim AxisLabels(2)
            ReDim _rowLabels(1)

            'Get data values from frm dialog box and print values

            On Error GoTo ERR1
            ' Error handling is armed just above, so from here on any run-time error goes to ERR1,
            ' which shows a fatal-error message and resumes at Done.
            SummaryRowCount = 1 'cancel display if error encountered
            ChartTitle = ""
            ' LoadLabels fills _columnHeaders for this procedure. Later steps depend on its
            ' entries 3, 37, 51 to 74 and 76 to 99, so this call must come before them.
            ValueTools.LoadLabels(procIndex, _columnHeaders) 'initialize variables
            ' Numeric text that may hold fractions goes through MathHelper.ReadDouble before CInt.
            ' CInt rounds half to even, so a value read as 2.5 becomes 2 and 3.5 becomes 4.
            ChartParameters.RangeChart = CInt(ChartRecords(14).value(0))
            ChartParameters.showCusum = CInt(ChartRecords(54).value(0))
            ChartParameters.CusumH = MathHelper.ReadDouble(ChartRecords(121).value(0))
            ChartParameters.CuSumK = MathHelper.ReadDouble(ChartRecords(122).value(0))
            ChartParameters.CalcRows.rowList = CStr(ChartRecords(166).value(0))
            ChartParameters.CuSumRestart = CInt(MathHelper.ReadDouble(ChartRecords(123).value(0)))
            ChartParameters.CuSumStart = CInt(MathHelper.ReadDouble(ChartRecords(251).value(0)))
            ChartParameters.ShowLowerLimit = CInt(ChartRecords(165).value(0))
            ChartParameters.shownormal = CInt(ChartRecords(125).value(0))
            ChartParameters.normalcount = CInt(MathHelper.ReadDouble(ChartRecords(126).value(0)))
            ChartParameters.showHistoSpecs = CInt(ChartRecords(203).value(0))
            ' CalcRows and ChartRows are loaded from the same slots (4, 5, 6 and 163), so both
            ' start identical. The staged branch later changes only CalcRows.Method, to 6 or 7,
            ' while ChartRows.Method keeps the slot 4 value.
            ChartParameters.CalcRows.Method = CInt(ChartRecords(4).value(0))
            ChartParameters.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(ChartRecords(5).value(0)))
            ChartParameters.CalcRows.LastRow = CInt(MathHelper.ReadDouble(ChartRecords(6).value(0)))
            ChartParameters.CalcRows.N = CInt(MathHelper.ReadDouble(ChartRecords(163).value(0)))
            ChartParameters.ChartRows.Method = CInt(ChartRecords(4).value(0))
            ChartParameters.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(ChartRecords(5).value(0)))
            ChartParameters.ChartRows.LastRow = CInt(MathHelper.ReadDouble(ChartRecords(6).value(0)))
            ChartParameters.ChartRows.N = CInt(MathHelper.ReadDouble(ChartRecords(163).value(0)))
            ChartParameters.ReportSubTitle = CStr(ChartRecords(42).value(0))
            ChartParameters.PlotSubtitle = CStr(ChartRecords(43).value(0))
            _dataLabel = "" ' first part of filter line
            _sheetRowCount = CellWriter.GetCount() 'get maximum row index for input variables
            ' With InputType 0 the data come from one response variable (slot 208) plus either a
            ' subgroup variable or a fixed subgroup size. With InputType 1 they come from the
            ' variable list in slot 1, whose count becomes NumVars further down.
            ChartParameters.InputType = CInt(ChartRecords(207).value(0))
            _doseNote = "" 'varlist summary for the header
            If ChartParameters.InputType = 0 Then
                ' ReadFirstValue gives a provisional value. It is replaced by VarNo only when
                ' ReadVariables finds at least one variable. Otherwise the value stands and
                ' _responseRowCount stays 0.
                ChartParameters.RespVar = SpecParser.ReadFirstValue(0, ChartRecords(208).value(0))
                ' Each factor array is re-created with room for one entry before ReadVariables, so
                ' no variable from an earlier run is left in it. The same read-then-count pattern
                ' repeats for the subgroup, filter, stage, label and point-label variables, each
                ' with its own factor array and found-count field.
                ReDim _factorsB(1)
                CellWriter.ReadVariables(ChartRecords(208).value(0), 0, 0, _shiftCount, _factorsB)
                _responseRowCount = 0
                If _shiftCount > 0 Then
                    ChartParameters.RespVar = _factorsB(1).Var.VarNo
                    ChartParameters.RespVarFormat = _factorsB(1).Var.Format
                    ChartParameters.RespVarDataType = _factorsB(1).Var.DataType
                    ' CountObservations is bounded by _sheetRowCount, which at this point still
                    ' holds the full count returned by GetCount.
                    _responseRowCount = CellWriter.CountObservations(ChartParameters.RespVar, _sheetRowCount)
                    _doseNote = _factorsB(1).VarName 'varlist summary for header
                End If
                ' SubgroupType 0 takes subgroups from a variable in slot 209. Any other value uses
                ' the fixed SubgroupSize from slot 211 and leaves SubgroupVar untouched.
                ChartParameters.SubgroupType = CInt(ChartRecords(225).value(0))
                If ChartParameters.SubgroupType = 0 Then
                    ChartParameters.SubgroupVar = SpecParser.ReadFirstValue(0, ChartRecords(209).value(0))
                    ReDim _factorsC(1)
                    CellWriter.ReadVariables(ChartRecords(209).value(0), 0, 0, _dayIndex, _factorsC)
                    _subgroupRowCount = 0
                    If _dayIndex > 0 Then
                        ChartParameters.SubgroupVar = _factorsC(1).Var.VarNo
                        ChartParameters.SubgroupVarFormat = _factorsC(1).Var.Format
                        ChartParameters.SubgroupVarDataType = _factorsC(1).Var.DataType
                        _subgroupRowCount = CellWriter.CountObservations(ChartParameters.SubgroupVar, _sheetRowCount)
                    End If
                Else
                    ChartParameters.SubgroupSize = CInt(ChartRecords(211).value(0))
                End If
            End If
            ' StageType 0 gives a single unstaged chart, with optional one-variable filters for
            ' methods 4 and 5. Any other StageType reads a stage definition and multi-variable
            ' keep or remove filters instead.
            ChartParameters.StageType = CInt(ChartRecords(239).value(0))
            ChartParameters.StagesSpecType = CInt(ChartRecords(240).value(0))
            If ChartParameters.StageType = 0 Then
                ' Method 4 takes its filter variable from slot 217 and its value text from slot
                ' 218; method 5 below uses slots 219 and 220. For other methods these fields are
                ' not assigned here.
                If ChartParameters.CalcRows.Method = 4 Then
                    ChartParameters.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, ChartRecords(217).value(0))
                    ReDim _factorsG(1)
                    CellWriter.ReadVariables(ChartRecords(217).value(0), 0, 0, _periodCount, _factorsG)
                    _keepOneVarRowCount = 0
                    If _periodCount > 0 Then
                        ChartParameters.KeepRowsCalcOneVar = _factorsG(1).Var.VarNo
                        ChartParameters.KeepRowsCalcOneVarFormat = _factorsG(1).Var.Format
                        ChartParameters.KeepRowsCalcOneVarDataType = _factorsG(1).Var.DataType
                        _keepOneVarRowCount = CellWriter.CountObservations(ChartParameters.KeepRowsCalcOneVar, _sheetRowCount)
                    End If
                    ChartParameters.KeepRowsCalcOneVal = CStr(ChartRecords(218).value(0))
                End If
                If ChartParameters.CalcRows.Method = 5 Then
                    ChartParameters.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, ChartRecords(219).value(0))
                    ReDim _factorsH(1)
                    CellWriter.ReadVariables(ChartRecords(219).value(0), 0, 0, _cycleIndex, _factorsH)
                    _removeOneVarRowCount = 0
                    If _cycleIndex > 0 Then
                        ChartParameters.RemoveRowsCalcOneVar = _factorsH(1).Var.VarNo
                        ChartParameters.RemoveRowsCalcOneVarFormat = _factorsH(1).Var.Format
                        ChartParameters.RemoveRowsCalcOneVarDataType = _factorsH(1).Var.DataType
                        _removeOneVarRowCount = CellWriter.CountObservations(ChartParameters.RemoveRowsCalcOneVar, _sheetRowCount)
                    End If
                    ChartParameters.RemoveRowsCalcOneVal = CStr(ChartRecords(220).value(0))
                End If
                ' For InputType 1, methods 0 to 3 leave _dataLabel empty, and only methods 4 and 5
                ' build a label and set RowKeepMethod to 1. For any other InputType, each method
                ' from 0 to 5 gets a label, and RowKeepMethod is not set in this branch.
                If ChartParameters.InputType = 1 Then
                    Select Case ChartParameters.CalcRows.Method
                        Case 0, 1, 2, 3
                        Case 4
                            ChartParameters.CalcRows.RowKeepMethod = 1
                            ' The label joins fixed StringTable texts with the raw spec and value
                            ' text stored in the records.
                            _dataLabel = StringTable.GetString(920577) & ChartRecords(217).value(0) & StringTable.GetString(920592) & ChartRecords(218).value(0)
                        Case 5
                            ChartParameters.CalcRows.RowKeepMethod = 1
                            _dataLabel = StringTable.GetString(920577) & ChartRecords(219).value(0) & StringTable.GetString(920609) & ChartRecords(220).value(0)
                    End Select
                Else
                    Select Case ChartParameters.CalcRows.Method
                        Case 0
                            _dataLabel = StringTable.GetString(986919)
                        Case 1
                            ' Methods 1 to 3 put the row bounds (slots 5 and 6) or the count (slot
                            ' 163) into the label as raw record text, not as the rounded integers
                            ' stored in CalcRows.
                            _dataLabel = StringTable.GetString(986958) & ChartRecords(5).value(0) & StringTable.GetString(920361) & ChartRecords(6).value(0)
                        Case 2
                            _dataLabel = StringTable.GetString(987009) & ChartRecords(163).value(0) & StringTable.GetString(920730)
                        Case 3
                            _dataLabel = StringTable.GetString(987070) & ChartRecords(163).value(0) & StringTable.GetString(920730)
                        Case 4
                            _dataLabel = StringTable.GetString(920577) & ChartRecords(217).value(0) & StringTable.GetString(920592) & ChartRecords(218).value(0)
                        Case 5
                            _dataLabel = StringTable.GetString(920577) & ChartRecords(219).value(0) & StringTable.GetString(920609) & ChartRecords(220).value(0)
                    End Select
                End If
            Else
                ' For staged charts, RowKeepMethod comes straight from slot 241. A value of 1
                ' reads a keep filter from slots 242 and 243, 2 reads a remove filter from slots
                ' 244 and 245, and any other value adds no filter.
                ChartParameters.CalcRows.RowKeepMethod = CInt(ChartRecords(241).value(0))
                ' StagesSpecType 0 reads a stage variable from slot 227 and sets CalcRows.Method
                ' to 7. Any other value sets Method to 6 without reading a variable. Either way
                ' this overrides the method read from slot 4.
                If ChartParameters.StagesSpecType = 0 Then
                    ChartParameters.StageVar = SpecParser.ReadFirstValue(0, ChartRecords(227).value(0))
                    ReDim _factorsE(1)
                    CellWriter.ReadVariables(ChartRecords(227).value(0), 0, 0, _weekIndex, _factorsE)
                    _stageRowCount = 0
                    If _weekIndex > 0 Then
                        ChartParameters.StageVar = _factorsE(1).Var.VarNo
                        ChartParameters.StageVarFormat = _factorsE(1).Var.Format
                        ChartParameters.StageVarDataType = _factorsE(1).Var.DataType
                        _stageRowCount = CellWriter.CountObservations(ChartParameters.StageVar, _sheetRowCount)
                    End If
                    ChartParameters.CalcRows.Method = 7
                Else
                    ChartParameters.CalcRows.Method = 6
                End If
                ' This generic staged label is replaced below when a keep or remove filter is
                ' configured.
                _dataLabel = StringTable.GetString(987129)
                If ChartParameters.CalcRows.RowKeepMethod = 1 Then
                    ChartParameters.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, ChartRecords(242).value(0))
                    ReDim _factorsK(1)
                    CellWriter.ReadVariables(ChartRecords(242).value(0), 0, 0, _zoneCount, _factorsK)
                    _keepMultVarRowCount = 0
                    If _zoneCount > 0 Then
                        ChartParameters.KeepRowsCalcMultVar = _factorsK(1).Var.VarNo
                        ChartParameters.KeepRowsCalcMultVarFormat = _factorsK(1).Var.Format
                        ChartParameters.KeepRowsCalcMultVarDataType = _factorsK(1).Var.DataType
                        _keepMultVarRowCount = CellWriter.CountObservations(ChartParameters.KeepRowsCalcMultVar, _sheetRowCount)
                    End If
                    ChartParameters.KeepRowsCalcMultVal = CStr(ChartRecords(243).value(0))
                    _dataLabel = StringTable.GetString(920577) & ChartRecords(242).value(0) & StringTable.GetString(920592) & ChartRecords(243).value(0)
                End If
                If ChartParameters.CalcRows.RowKeepMethod = 2 Then
                    ChartParameters.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, ChartRecords(244).value(0))
                    ReDim _factorsL(1)
                    CellWriter.ReadVariables(ChartRecords(244).value(0), 0, 0, _spanIndex, _factorsL)
                    _removeMultVarRowCount = 0
                    If _spanIndex > 0 Then
                        ChartParameters.RemoveRowsCalcMultVar = _factorsL(1).Var.VarNo
                        ChartParameters.RemoveRowsCalcMultVarFormat = _factorsL(1).Var.Format
                        ChartParameters.RemoveRowsCalcMultVarDataType = _factorsL(1).Var.DataType
                        _removeMultVarRowCount = CellWriter.CountObservations(ChartParameters.RemoveRowsCalcMultVar, _sheetRowCount)
                    End If
                    ChartParameters.RemoveRowsCalcMultVal = CStr(ChartRecords(245).value(0))
                    _dataLabel = StringTable.GetString(920577) & ChartRecords(244).value(0) & StringTable.GetString(920609) & ChartRecords(245).value(0)
                End If
            End If

            ChartParameters.RSpecType = CInt(ChartRecords(233).value(0))
            ChartParameters.RValues = CStr(ChartRecords(234).value(0))
            ChartParameters.PrimaryMult = MathHelper.ReadDouble(ChartRecords(12).value(0))
            ChartParameters.SecondaryMult = MathHelper.ReadDouble(ChartRecords(13).value(0))
            ' Each flag starts at 1 and drops to 0 only when its multiplier reads as exactly 0.
            ' For example, slot 12 reading 3 keeps PrimaryFlag at 1, while reading 0 turns it off.
            ChartParameters.PrimaryFlag = 1
            ChartParameters.SecondaryFlag = 1
            If ChartParameters.PrimaryMult = 0 Then
                ChartParameters.PrimaryFlag = 0
            End If
            If ChartParameters.SecondaryMult = 0 Then
                ChartParameters.SecondaryFlag = 0
            End If
            _chiValue = MathHelper.ReadDouble(ChartRecords(32).value(0))
            _zoomLevel = MathHelper.ReadDouble(ChartRecords(19).value(0))
            ' ParseSampleText fills a flag and a value from each text slot. Slots 33, 34 and 35
            ' feed the lower spec, the upper spec and the target.
            ControlChartRules.ParseSampleText(ChartRecords(33).value(0), ChartParameters.LowerSpecFlag, ChartParameters.LowerSpec)
            ControlChartRules.ParseSampleText(ChartRecords(34).value(0), ChartParameters.UpperSpecFlag, ChartParameters.UpperSpec)
            ControlChartRules.ParseSampleText(ChartRecords(35).value(0), ChartParameters.TargetFlag, ChartParameters.Target)
            ' _mode is passed to the sigma readers below and is later forced to 3 for the second
            ' pass.
            _mode = CInt(ChartRecords(15).value(0))
            ' Without stages a single fixed mean and sigma are read. With stages, one set of
            ' values is read per stage, bounded by _sheetRowCount.
            If ChartParameters.StageType = 0 Then
                ' Fixed-mean slots 36 to 38 and sigma slots 40 and 41 are read straight into
                ' ChartParameters. _decimalPlaces is filled by the sigma reader alongside
                ' FixedSigma.
                ChartCalculator.GetFixedMean(36, 37, 38, ChartParameters.FixedMeanInt, ChartParameters.fixedxbar, ChartRecords)
                ChartCalculator.GetFixedSigma(_mode, 40, 41, _decimalPlaces, ChartParameters.FixedSigma, ChartRecords)
            Else
                ChartCalculator.ReadStageValues(1, 36, 37, 38, ChartParameters.FixedMeanInt, _bandValues, _sheetRowCount, _stageMeanCount, ChartRecords)
                ChartCalculator.ReadStageValues(2, _mode, 40, 41, _decimalPlaces, _bandWeights, _sheetRowCount, _stageSigmaCount, ChartRecords)
            End If
            _savedFixedMean = ChartParameters.FixedMeanInt
            _savedMode = _mode
            ' Here _pageWidth is the number of decimals for LabelFmt. For example, 3 gives nine
            ' '#' characters, then StringTable text 248804, then "000". A value of 0 or less uses
            ' StringTable text 5586 and adds no zeros. The field is reused as a loop counter from
            ' the dose-bin loop on, so this value does not survive past the format step.
            _pageWidth = CInt(MathHelper.ReadDouble(ChartRecords(66).value(0)))
            If _pageWidth > 0 Then
                ChartParameters.LabelFmt = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, _pageWidth)
            Else
                ChartParameters.LabelFmt = New String("#"c, 9) & StringTable.GetString(5586)
            End If
            ' _dfTotal is 0 only when slot 31 reads as 0. Any other value, negative ones included,
            ' gives 1.
            _maxIndex = CInt(MathHelper.ReadDouble(ChartRecords(31).value(0)))
            If _maxIndex = 0 Then
                _dfTotal = 0
            Else
                _dfTotal = 1
            End If
            ' These display switches are set to 1 unconditionally and do not come from the
            ' records.
            ChartParameters.ShowMean = 1
            ChartParameters.showtrend = 1
            ChartParameters.showIndData = 1
            ChartParameters.showspecs = 1
            ChartParameters.showzones = 1
            ChartParameters.UseRuns = 1
            ChartParameters.Showruns = 1
            ChartParameters.ShowEwmaXbar = CInt(ChartRecords(51).value(0))
            ChartParameters.ShowMA = CInt(ChartRecords(53).value(0))
            ' MaWidth and Ewma are read even when their plots are switched off.
            ChartParameters.MaWidth = CInt(MathHelper.ReadDouble(ChartRecords(18).value(0)))
            ChartParameters.ShowEwmaR = CInt(ChartRecords(52).value(0))
            ChartParameters.Ewma = MathHelper.ReadDouble(ChartRecords(17).value(0))
            ProgressReporter.DoEvents()
            ' EwmaFactor is computed only when an EWMA plot is requested. For example, Ewma 0.2
            ' gives 0.2 / 1.8, about 0.111. When neither plot is on, EwmaFactor is not assigned
            ' here.
            If ChartParameters.ShowEwmaXbar <> 0 Or ChartParameters.ShowEwmaR <> 0 Then
                ChartParameters.EwmaFactor = ChartParameters.Ewma / (2 - ChartParameters.Ewma)
            End If
            ChartParameters.showCap = CInt(ChartRecords(47).value(0))
            _rPlotEnabled = CInt(ChartRecords(48).value(0))
            _sectionEnd = CInt(ChartRecords(46).value(0))
            ChartParameters.ShowXBARplot = CInt(ChartRecords(49).value(0))
            ChartParameters.ShowHistogram = CInt(ChartRecords(55).value(0))
            ChartParameters.ShowRplot = CInt(ChartRecords(50).value(0))
            ChartParameters.rowvarskip = CInt(MathHelper.ReadDouble(ChartRecords(16).value(0)))
            ChartParameters.showOOClabels = 1
            ' _pageWidth is reset to count loop steps. With a floating-point _doseMax, the loop
            ' steps by 1 through -3.5, -2.5 and so on up to 3.5, so _doseBins(1) to _doseBins(8)
            ' receive those eight values and _pageWidth ends at 8.
            _pageWidth = 0
            For _doseMax = -3.5 To 3.5
                _pageWidth = _pageWidth + 1
                _doseBins(_pageWidth) = _doseMax
            Next
            ' Fills CountTable(2..25) from _columnHeaders(51..74) and CountWeights(2..25) from
            ' _columnHeaders(76..99). These entries are loaded by LoadLabels.
            For _pageWidth = 2 To 25
                CountTable(_pageWidth) = MathHelper.ParseValue(_columnHeaders(_pageWidth + 49))
            Next
            For _pageWidth = 2 To 25
                CountWeights(_pageWidth) = MathHelper.ParseValue(_columnHeaders(_pageWidth + 74))
            Next
            _intervalHeight = 6.28318530717958
            ' _plotSeriesIndex from slot 44 is passed to FormatFactor when the column label texts
            ' are built.
            _plotSeriesIndex = CInt(ChartRecords(44).value(0))
            ' Resets _sheetRowCount to the full row count before counting the label variables'
            ' observations.
            _sheetRowCount = CellWriter.GetCount()
            ' The label variable comes from slot 2. _dataRowCount starts as its observation count,
            ' or 0 if no variable is found.
            ChartParameters.LabelVar = SpecParser.ReadFirstValue(0, ChartRecords(2).value(0))
            ReDim _factorsA(1)
            CellWriter.ReadVariables(ChartRecords(2).value(0), 0, 0, _stageIndex, _factorsA)
            _dataRowCount = 0
            If _stageIndex > 0 Then
                ChartParameters.LabelVar = _factorsA(1).Var.VarNo
                ChartParameters.LabelVarFormat = _factorsA(1).Var.Format
                ChartParameters.LabelVarDataType = _factorsA(1).Var.DataType
                _dataRowCount = CellWriter.CountObservations(ChartParameters.LabelVar, _sheetRowCount)
            End If
            ' The point-label variable from slot 228 follows the same pattern, with _dayCount as
            ' its found count.
            ChartParameters.PointLabelVar = SpecParser.ReadFirstValue(0, ChartRecords(228).value(0))
            ReDim _factorsD(1)
            CellWriter.ReadVariables(ChartRecords(228).value(0), 0, 0, _dayCount, _factorsD)
            _pointLabelRowCount = 0
            If _dayCount > 0 Then
                ChartParameters.PointLabelVar = _factorsD(1).Var.VarNo
                ChartParameters.PointLabelVarFormat = _factorsD(1).Var.Format
                ChartParameters.PointLabelVarDataType = _factorsD(1).Var.DataType
                _pointLabelRowCount = CellWriter.CountObservations(ChartParameters.PointLabelVar, _sheetRowCount)
            End If
            ' Only InputType 1 reads the variable list from slot 1 into _factorsO and NumVars.
            ' With fewer than one variable, the run stops at ERR2 with message _columnHeaders(37)
            ' before anything is built.
            If ChartParameters.InputType = 1 Then
                CellWriter.ReadVariables(ChartRecords(1).value(0), 0, 0, ChartParameters.NumVars, _factorsO)
                If ChartParameters.NumVars < 1 Then
                    ErrorMessage = _columnHeaders(37)
                    GoTo ERR2
                End If
            End If
            ' Two column lists, from slots 56 and 57, are parsed into row 1 and row 2 of _rankList
            ' and _plotCellIndex. _limitCount must stay 2 to match the two ParseColumnList calls
            ' and the scan below.
            _limitCount = 2
            ReDim _rankList(_limitCount)
            ReDim _plotCellIndex(_limitCount, 1)
            CellWriter.ParseColumnList(1, ChartRecords(56).value(0), _rankList, _plotCellIndex)
            CellWriter.ParseColumnList(2, ChartRecords(57).value(0), _rankList, _plotCellIndex)
            ProgressReporter.DoEvents()
            ' _matrixSize and _bandCount take only the first value of the same two column-list
            ' texts.
            _matrixSize = SpecParser.ReadFirstValue(0, ChartRecords(56).value(0))
            _bandCount = SpecParser.ReadFirstValue(0, ChartRecords(57).value(0))
            ' _lastPage becomes 1 at the first entry with a positive cell index in either list.
            ' The inner Exit For ends the scan of that list, and the check after it leaves the
            ' outer loop. With no such entry, _lastPage stays 0.
            _lastPage = 0
            For _pageHeight = 1 To _limitCount
                For _fontSize = 1 To _rankList(_pageHeight)
                    If _plotCellIndex(_pageHeight, _fontSize) > 0 Then
                        _lastPage = 1
                        Exit For
                    End If
                Next
                If _lastPage = 1 Then
                    Exit For
                End If
            Next
            GroupIndexes(1) = 0
            GroupIndexes(2) = 0
            ' Optional label columns are appended after the data variables: the label variable at
            ' NumVars + 1 and the point-label variable at NumVars + 2. For example, with NumVars 3
            ' and both set, _factorsO grows to index 5, LabelIndex ends at 5, and _doseRun and
            ' _doseStep hold 4 and 5. ReDim Preserve keeps the data-variable entries.
            If ChartParameters.LabelVar > 0 Then
                CellWriter.LookupVariable(ImportModels.ChartColumnCodes.FormatDefinition, ChartParameters.LabelVar, _varInfo)
                LabelIndex = ChartParameters.NumVars + 1
                _doseRun = LabelIndex
                ReDim Preserve _factorsO(LabelIndex)
                _factorsO(LabelIndex) = _factorsA(1)
            Else
                LabelIndex = ChartParameters.NumVars
            End If
            ' When both label variables are set, this lookup replaces the _varInfo from the label
            ' variable, so the format applied to _valueTypesA(LabelIndex) below comes from the
            ' point-label variable.
            If ChartParameters.PointLabelVar > 0 Then
                CellWriter.LookupVariable(ImportModels.ChartColumnCodes.FormatDefinition, ChartParameters.PointLabelVar, _varInfo)
                LabelIndex = ChartParameters.NumVars + 2
                _doseStep = LabelIndex
                ReDim Preserve _factorsO(LabelIndex)
                _factorsO(LabelIndex) = _factorsD(1)
            End If
            ' LabelTexts and _doseUnits are sized to LabelIndex. Slot 0 holds header text, and
            ' slots 1 to LabelIndex hold one entry per data or label column.
            ReDim LabelTexts(LabelIndex)
            ReDim _doseUnits(LabelIndex)
            LabelTexts(0) = _columnHeaders(3)
            _doseUnits(0) = ""
            ReDim _valueTypesA(LabelIndex)
            _maxVarNo = 0
            _rowCount = 0
            ' For each column this builds its display text and value type and tracks the highest
            ' VarNo. It also flags non-adjacent data variables: _rowCount becomes 1 when two
            ' consecutive data variables' VarNo differ by more than 1, as with 4 then 7 but not 4
            ' then 5. Label slots above NumVars are left out of that check.
            For _pageWidth = 1 To LabelIndex
                LabelTexts(_pageWidth) = ColumnWriter.FormatFactor(_factorsO(_pageWidth), _plotSeriesIndex, 0)
                _valueTypesA(_pageWidth) = _factorsO(_pageWidth).Var
                ' _maxVarNo ends as the highest VarNo among all factor slots.
                If _maxVarNo < _factorsO(_pageWidth).Var.VarNo Then
                    _maxVarNo = _factorsO(_pageWidth).Var.VarNo
                End If
                If _pageWidth <= ChartParameters.NumVars And _pageWidth > 1 Then
                    If Math.Abs(_factorsO(_pageWidth).Var.VarNo - _factorsO(_pageWidth - 1).Var.VarNo) > 1 Then
                        _rowCount = 1
                    End If
                End If
                ' _dataRowCount starts at the label-variable count and grows to the largest
                ' observation count over all factor slots.
                _factorRowCount = CellWriter.CountObservations(_factorsO(_pageWidth).Var.VarNo, _sheetRowCount)
                If _factorRowCount > _dataRowCount Then
                    _dataRowCount = _factorRowCount
                End If
                ProgressReporter.DoEvents()
            Next
            ' For InputType 0, the row count is replaced outright by the observation count of the
            ' subgroup variable, or of the response variable when subgroups have a fixed size.
            ' This discards the maximum found in the loop.
            If ChartParameters.InputType = 0 Then
                If ChartParameters.SubgroupType = 0 Then
                    _dataRowCount = CellWriter.CountObservations(ChartParameters.SubgroupVar, _sheetRowCount)
                Else
                    _dataRowCount = CellWriter.CountObservations(ChartParameters.RespVar, _sheetRowCount)
                End If
            End If
            ' From here on, _sheetRowCount is the data row count, not the sheet total. The
            ' second-pass filter variables below are counted against this smaller bound.
            _sheetRowCount = _dataRowCount
            ' A single data variable always takes the listed-names form of the header summary.
            If ChartParameters.NumVars = 1 Then
                _rowCount = 1
            End If
            ' _doseNote lists every name, joined by StringTable text 37148, when the variables are
            ' not adjacent or there is only one. Otherwise it shows just the first and last names
            ' joined by text 1743; for example, VarNos 4, 5 and 6 give the first-and-last form.
            ' The response-variable name set earlier applies only to InputType 0.
            If ChartParameters.InputType = 1 Then
                If _rowCount = 1 Then
                    For _pageWidth = 1 To ChartParameters.NumVars
                        _doseNote &= _factorsO(_pageWidth).VarName
                        If _pageWidth < ChartParameters.NumVars Then
                            _doseNote &= StringTable.GetString(37148)
                        End If
                    Next
                Else
                    _doseNote = _factorsO(1).VarName & StringTable.GetString(1743) & _factorsO(ChartParameters.NumVars).VarName
                End If
            End If
            ' Only the top slot, LabelIndex, is marked as text. It takes the looked-up format only
            ' when that format is non-empty.
            If ChartParameters.LabelVar > 0 Or ChartParameters.PointLabelVar > 0 Then
                _valueTypesA(LabelIndex).InternalType = FENBEFEN.Enums._InternalType.Text
                If Len(_varInfo.Format) > 0 Then
                    _valueTypesA(LabelIndex).Format = _varInfo.Format
                    _valueTypesA(LabelIndex).formatflag = 1
                End If
            End If
            ' Both passes use rows 1 through the data row count.
            ChartParameters.NumRows = _sheetRowCount
            ChartParameters.RowStart = 1
            ChartParameters.RowStop = ChartParameters.NumRows
            ' Slot 45 equal to 1 gives _iterationCount 0; any other value gives 2.
            _iterationCount = CInt(ChartRecords(45).value(0))
            If _iterationCount = 1 Then
                _iterationCount = 0
            Else
                _iterationCount = 2
            End If
            ' The document is reset, and the report is prepared and titled once. Both passes then
            ' write into the same document.
            ReportPrinter.ResetDocument(_header)
            PrepareReport()
            SetReportTitles()
            ' _bandIndex is 1 for the first pass and 2 for the second. A non-empty ErrorMessage
            ' after the build skips all output and goes to ERR2.
            _bandIndex = 1
            BuildXbarChart()
            If Len(ErrorMessage) > 0 Then
                GoTo ERR2
            End If
            ' The first-pass sections are written before the row selection is reloaded for the
            ' second pass.
            WriteChartSections()
            ' _dataLabel is cleared so that InputType 1 with methods 0 to 3, which set no label,
            ' does not carry the first-pass label into the second pass.
            _dataLabel = ""
            ' The second pass reads its row selection from slots 8, 9, 10 and 164 instead of 4, 5,
            ' 6 and 163. As before, the values are copied into both CalcRows and ChartRows.
            ChartParameters.CalcRows.Method = CInt(ChartRecords(8).value(0))
            ChartParameters.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(ChartRecords(9).value(0)))
            ChartParameters.CalcRows.LastRow = CInt(MathHelper.ReadDouble(ChartRecords(10).value(0)))
            ChartParameters.CalcRows.N = CInt(MathHelper.ReadDouble(ChartRecords(164).value(0)))
            ChartParameters.ChartRows.Method = CInt(ChartRecords(8).value(0))
            ChartParameters.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(ChartRecords(9).value(0)))
            ChartParameters.ChartRows.LastRow = CInt(MathHelper.ReadDouble(ChartRecords(10).value(0)))
            ChartParameters.ChartRows.N = CInt(MathHelper.ReadDouble(ChartRecords(164).value(0)))
            If ChartParameters.StageType = 0 Then
                ' The second-pass one-variable filters come from slots 221 to 224 instead of 217
                ' to 220. Otherwise this mirrors the first-pass block.
                If ChartParameters.CalcRows.Method = 4 Then
                    ChartParameters.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, ChartRecords(221).value(0))
                    ReDim _factorsG(1)
                    CellWriter.ReadVariables(ChartRecords(221).value(0), 0, 0, _periodCount, _factorsG)
                    _keepOneVarRowCount = 0
                    If _periodCount > 0 Then
                        ChartParameters.KeepRowsCalcOneVar = _factorsG(1).Var.VarNo
                        ChartParameters.KeepRowsCalcOneVarFormat = _factorsG(1).Var.Format
                        ChartParameters.KeepRowsCalcOneVarDataType = _factorsG(1).Var.DataType
                        _keepOneVarRowCount = CellWriter.CountObservations(ChartParameters.KeepRowsCalcOneVar, _sheetRowCount)
                    End If
                    ChartParameters.KeepRowsCalcOneVal = CStr(ChartRecords(222).value(0))
                End If
                If ChartParameters.CalcRows.Method = 5 Then
                    ChartParameters.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, ChartRecords(223).value(0))
                    ReDim _factorsH(1)
                    CellWriter.ReadVariables(ChartRecords(223).value(0), 0, 0, _cycleIndex, _factorsH)
                    _removeOneVarRowCount = 0
                    If _cycleIndex > 0 Then
                        ChartParameters.RemoveRowsCalcOneVar = _factorsH(1).Var.VarNo
                        ChartParameters.RemoveRowsCalcOneVarFormat = _factorsH(1).Var.Format
                        ChartParameters.RemoveRowsCalcOneVarDataType = _factorsH(1).Var.DataType
                        _removeOneVarRowCount = CellWriter.CountObservations(ChartParameters.RemoveRowsCalcOneVar, _sheetRowCount)
                    End If
                    ChartParameters.RemoveRowsCalcOneVal = CStr(ChartRecords(224).value(0))
                End If
                ' In this branch methods 4 and 5 both set RowKeepMethod to 1.
                If ChartParameters.InputType = 1 Then
                    Select Case ChartParameters.CalcRows.Method
                        Case 0, 1, 2, 3
                        Case 4
                            ChartParameters.CalcRows.RowKeepMethod = 1
                            _dataLabel = StringTable.GetString(920577) & ChartRecords(221).value(0) & StringTable.GetString(920592) & ChartRecords(222).value(0)
                        Case 5
                            ChartParameters.CalcRows.RowKeepMethod = 1
                            _dataLabel = StringTable.GetString(920577) & ChartRecords(223).value(0) & StringTable.GetString(920609) & ChartRecords(224).value(0)
                    End Select
                Else
                    Select Case ChartParameters.CalcRows.Method
                        Case 0
                            _dataLabel = StringTable.GetString(986919)
                        Case 1
                            _dataLabel = StringTable.GetString(986958) & ChartRecords(9).value(0) & StringTable.GetString(920361) & ChartRecords(10).value(0)
                        Case 2
                            _dataLabel = StringTable.GetString(987009) & ChartRecords(164).value(0) & StringTable.GetString(920730)
                        Case 3
                            _dataLabel = StringTable.GetString(987070) & ChartRecords(164).value(0) & StringTable.GetString(920730)
                        Case 4
                            _dataLabel = StringTable.GetString(920577) & ChartRecords(221).value(0) & StringTable.GetString(920592) & ChartRecords(222).value(0)
                        Case 5
                            _dataLabel = StringTable.GetString(920577) & ChartRecords(223).value(0) & StringTable.GetString(920609) & ChartRecords(224).value(0)
                    End Select
                End If
            Else
                ' For the staged second pass, RowKeepMethod comes from slot 246 and the
                ' multi-variable filters from slots 247 to 250. The stage variable is read again
                ' from slot 227, the same slot the first pass used.
                ChartParameters.CalcRows.RowKeepMethod = CInt(ChartRecords(246).value(0))
                If ChartParameters.StagesSpecType = 0 Then
                    ChartParameters.StageVar = SpecParser.ReadFirstValue(0, ChartRecords(227).value(0))
                    ReDim _factorsE(1)
                    CellWriter.ReadVariables(ChartRecords(227).value(0), 0, 0, _weekIndex, _factorsE)
                    _stageRowCount = 0
                    If _weekIndex > 0 Then
                        ChartParameters.StageVar = _factorsE(1).Var.VarNo
                        ChartParameters.StageVarFormat = _factorsE(1).Var.Format
                        ChartParameters.StageVarDataType = _factorsE(1).Var.DataType
                        _stageRowCount = CellWriter.CountObservations(ChartParameters.StageVar, _sheetRowCount)
                    End If
                    ChartParameters.CalcRows.Method = 7
                Else
                    ChartParameters.CalcRows.Method = 6
                End If
                _dataLabel = StringTable.GetString(987129)
                If ChartParameters.CalcRows.RowKeepMethod = 1 Then
                    ChartParameters.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, ChartRecords(247).value(0))
                    ReDim _factorsK(1)
                    CellWriter.ReadVariables(ChartRecords(247).value(0), 0, 0, _zoneCount, _factorsK)
                    _keepMultVarRowCount = 0
                    If _zoneCount > 0 Then
                        ChartParameters.KeepRowsCalcMultVar = _factorsK(1).Var.VarNo
                        ChartParameters.KeepRowsCalcMultVarFormat = _factorsK(1).Var.Format
                        ChartParameters.KeepRowsCalcMultVarDataType = _factorsK(1).Var.DataType
                        _keepMultVarRowCount = CellWriter.CountObservations(ChartParameters.KeepRowsCalcMultVar, _sheetRowCount)
                    End If
                    ChartParameters.KeepRowsCalcMultVal = CStr(ChartRecords(248).value(0))
                    _dataLabel = StringTable.GetString(920577) & ChartRecords(247).value(0) & StringTable.GetString(920592) & ChartRecords(248).value(0)
                End If
                If ChartParameters.CalcRows.RowKeepMethod = 2 Then
                    ChartParameters.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, ChartRecords(249).value(0))
                    ReDim _factorsL(1)
                    CellWriter.ReadVariables(ChartRecords(249).value(0), 0, 0, _spanIndex, _factorsL)
                    _removeMultVarRowCount = 0
                    If _spanIndex > 0 Then
                        ChartParameters.RemoveRowsCalcMultVar = _factorsL(1).Var.VarNo
                        ChartParameters.RemoveRowsCalcMultVarFormat = _factorsL(1).Var.Format
                        ChartParameters.RemoveRowsCalcMultVarDataType = _factorsL(1).Var.DataType
                        _removeMultVarRowCount = CellWriter.CountObservations(ChartParameters.RemoveRowsCalcMultVar, _sheetRowCount)
                    End If
                    ChartParameters.RemoveRowsCalcMultVal = CStr(ChartRecords(250).value(0))
                    _dataLabel = StringTable.GetString(920577) & ChartRecords(249).value(0) & StringTable.GetString(920609) & ChartRecords(250).value(0)
                End If
            End If
            ' The second pass always recalculates the mean and uses a fixed _decimalPlaces of 1
            ' and _mode of 3. _savedFixedMean and _savedMode still hold the first-pass values of
            ' FixedMeanInt and _mode.
            ChartParameters.FixedMeanInt = 1 'always calculate when creating a phase 2 for look at current process
            _decimalPlaces = 1
            _mode = 3
            _bandIndex = 2
            ' As after the first build, a non-empty ErrorMessage jumps to ERR2. By that point the
            ' first pass's sections have already been written.
            BuildXbarChart()
            If Len(ErrorMessage) > 0 Then
                GoTo ERR2
            End If
            ' FillSubgroupStats runs only after the second build and before its sections are
            ' written.
            FillSubgroupStats()
            WriteChartSections()

            ' The settings report is written only when both passes succeed; the ERR2 path never
            ' reaches it.
            ChartPanel.WriteProcSettingsReport(1, _header)

Done:
            ' Done is reached after a successful run and from ERR1 through Resume Done, so the
            ' page display is refreshed in both cases.
            ReportPrinter.RefreshPageDisplay(True) 'pass flag if this was final report
            Cursor.Current = Cursors.Default
            Exit Sub

' ERR1 handles run-time errors. The cursor is restored, ShowFatalError reports the error, and
' Resume Done clears the error state and continues at Done.
ERR1:
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError() ' process error
            Resume Done
' ERR2 is entered by GoTo for a problem held in ErrorMessage, not by a run-time error, so no
' Resume is used. After the message box the method ends without passing through Done, so
' RefreshPageDisplay is not called on this path.
ERR2:
            Cursor.Current = Cursors.Default
            MsgBox(ErrorMessage)

        End Sub
    End Class
End Namespace
