' Reads a chart's settings from a numbered cell array into the shared Parameters structure and
' many class fields, resolves the data variables those cells name, and then builds and prints the
' chart report in two passes. The first pass uses row selection and filter cells from one group,
' keeps the limit options as read, and runs BuildChartData then BuildReport. The second pass
' re-reads row selection from a second group of cells, forces fixed mean, sort and mode settings,
' and runs BuildChartData, UpdateXbarValues and BuildReport. Results are left in class fields such
' as _factorsO, _labelIndex, _baseTitle, _buildPass and _errorMessage for the build and report
' steps. A run-time error goes to a fatal-error handler, and a non-empty _errorMessage ends in a
' message box.
Namespace Reporting
Partial Friend NotInheritable Class ChartLimitCalculator
    ''' <summary>
    ''' Each setting is found at a fixed index into cells and read from Values(0). Numeric settings
    ''' go through MathHelper.ReadDouble and, where an integer is needed, through CInt, which rounds
    ''' to the nearest even integer on a tie: 2.5 gives 2 and 3.5 gives 4. The array reference is
    ''' kept in _cellTypes and the panel in _panel, so the rest of the class reads the caller's
    ''' array and writes to the caller's panel.
    ''' </summary>
    Friend Sub LoadChartParameters(ByRef procIndex As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        ' Tells ReadStageLimits which group to read. Kind 1 is used with cells 36 to 38, the same
        ' cells the unstaged path passes to ReadFixedMean. Kind 2 is used with _chartMode and
        ' cells 40 and 41, as ReadFixedSigma gets them.
        Dim limitKind As Integer

        _cellTypes = cells
        _panel = panel
        ' Scatter input, the title ruler and Parameters are reset before any cell is read, so
        ' every setting assigned below starts from the reset values.
        FitArrayHelper.ClearScatterInput(_scatPlotInput)
        ReportPrinter.InitializeRuler(_heType.TitleRuler)
        XbarLimitCalculator.ResetParameters(Parameters)
        With Parameters
            ' ReDim takes the upper bound, so _cellValues gets indexes 0 to 6, _itemNames gets 0
            ' to 2 and _itemLabels gets 0 to 1.
            ReDim _cellValues(6)
            FitArrayHelper.InitScatterPlots(1, _scatterPlots)
            ' The wait cursor is put back to the default on every exit path: at L2 after normal
            ' completion, in the L3 handler, and at L4.
            Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            ReDim _itemNames(2), _itemLabels(1)
            ' From here on any run-time error jumps to L3. The resets above run without this
            ' handler.
            On Error GoTo L3
            _extraCount = 1
            _extraNote = ""
            ValueTools.LoadLabels(procIndex, _labels)
            .RangeChart = _cellTypes(14).Values(0)
            .showCusum = _cellTypes(54).Values(0)
            .CusumH = MathHelper.ReadDouble(_cellTypes(121).Values(0))
            .CuSumK = MathHelper.ReadDouble(_cellTypes(122).Values(0))
            .CalcRows.rowList = _cellTypes(166).Values(0)
            .CuSumRestart = CInt(MathHelper.ReadDouble(_cellTypes(123).Values(0)))
            .CuSumStart = CInt(MathHelper.ReadDouble(_cellTypes(251).Values(0)))
            .ShowLowerLimit = _cellTypes(165).Values(0)
            .shownormal = _cellTypes(125).Values(0)
            .normalcount = CInt(MathHelper.ReadDouble(_cellTypes(126).Values(0)))
            .showHistoSpecs = _cellTypes(203).Values(0)
            ' CalcRows and ChartRows are filled from the same cells 4, 5, 6 and 163, so both row
            ' selections start out identical for the first pass. The second pass refills both from
            ' cells 8, 9, 10 and 164.
            .CalcRows.Method = _cellTypes(4).Values(0)
            .CalcRows.FirstRow = CInt(MathHelper.ReadDouble(_cellTypes(5).Values(0)))
            .CalcRows.LastRow = CInt(MathHelper.ReadDouble(_cellTypes(6).Values(0)))
            .CalcRows.N = CInt(MathHelper.ReadDouble(_cellTypes(163).Values(0)))
            .ChartRows.Method = _cellTypes(4).Values(0)
            .ChartRows.FirstRow = CInt(MathHelper.ReadDouble(_cellTypes(5).Values(0)))
            .ChartRows.LastRow = CInt(MathHelper.ReadDouble(_cellTypes(6).Values(0)))
            .ChartRows.N = CInt(MathHelper.ReadDouble(_cellTypes(163).Values(0)))
            .ReportSubTitle = _cellTypes(42).Values(0)
            .PlotSubtitle = _cellTypes(43).Values(0)
            _baseTitle = ""
            ' _lastRow is the data set's row count at this point and bounds every
            ' CountObservations call. It keeps that role until it is replaced by the largest
            ' observation count further down.
            _lastRow = CellWriter.GetCount()
            .InputType = _cellTypes(207).Values(0)
            _extraTitle = ""
            ' InputType 0 reads one response variable from cell 208. It then reads either a
            ' subgroup variable (SubgroupType 0, cell 209) or a fixed subgroup size (cell 211).
            ' InputType 1 skips all of this and reads a list of variables from cell 1 later.
            If (.InputType = 0) Then
                ' The parsed first value stays as RespVar when ReadVariables resolves no variable.
                ' In that case _responseObservationCount stays 0. The same pattern holds for the subgroup,
                ' filter, stage, label and point-label variables below.
                .RespVar = SpecParser.ReadFirstValue(0, _cellTypes(208).Values(0))
                ReDim _factorsB(1)
                Call CellWriter.ReadVariables(_cellTypes(208).Values(0), 0, 0, _tableCount, _factorsB)
                _responseObservationCount = 0
                If (_tableCount > 0) Then
                    ' Only _factorsB(1), the first resolved entry, is used, even if the cell names
                    ' more than one variable.
                    .RespVar = _factorsB(1).Var.VarNo
                    .RespVarFormat = _factorsB(1).Var.Format
                    .RespVarDataType = _factorsB(1).Var.DataType
                    _responseObservationCount = CellWriter.CountObservations(.RespVar, _lastRow)
                    _extraTitle = _factorsB(1).VarName
                End If
                .SubgroupType = _cellTypes(225).Values(0)
                If (.SubgroupType = 0) Then
                    .SubgroupVar = SpecParser.ReadFirstValue(0, _cellTypes(209).Values(0))
                    ReDim _factorsC(1)
                    Call CellWriter.ReadVariables(_cellTypes(209).Values(0), 0, 0, _tableIndex, _factorsC)
                    _chartType = 0
                    If (_tableIndex > 0) Then
                        .SubgroupVar = _factorsC(1).Var.VarNo
                        .SubgroupVarFormat = _factorsC(1).Var.Format
                        .SubgroupVarDataType = _factorsC(1).Var.DataType
                        ' _chartType takes the subgroup variable's observation count, and it stays
                        ' 0 when no subgroup variable resolves.
                        _chartType = CellWriter.CountObservations(.SubgroupVar, _lastRow)
                    End If
                Else
                    .SubgroupSize = _cellTypes(211).Values(0)
                End If ' SubGrouptype 0 variable, 1 size
            End If

            ' StageType 0 keeps the method read from cell 4 and only adds filter data for methods
            ' 4 and 5. Any other StageType overwrites the method with 7 or 6 and takes the filter
            ' choice from cell 241 instead.
            .StageType = _cellTypes(239).Values(0)
            .StagesSpecType = _cellTypes(240).Values(0)
            If (.StageType = 0) Then
                ' Method 4 resolves a variable from cell 217 and reads its value text from cell
                ' 218. Method 5, below, does the same with cells 219 and 220. The other methods
                ' read no filter variable.
                If (.CalcRows.Method = 4) Then
                    .KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, _cellTypes(217).Values(0))
                    ReDim _factorsG(1)
                    Call CellWriter.ReadVariables(_cellTypes(217).Values(0), _
                    0, 0, _dimensionOffset, _factorsG)
                    _keepRowsCalcOneCount = 0
                    If (_dimensionOffset) > 0 Then
                        .KeepRowsCalcOneVar = _factorsG(1).Var.VarNo
                        .KeepRowsCalcOneVarFormat = _factorsG(1).Var.Format
                        .KeepRowsCalcOneVarDataType = _factorsG(1).Var.DataType
                        _keepRowsCalcOneCount = CellWriter.CountObservations(.KeepRowsCalcOneVar, _lastRow)
                    End If
                    .KeepRowsCalcOneVal = _cellTypes(218).Values(0)
                End If
                If (.CalcRows.Method = 5) Then
                    .RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, _cellTypes(219).Values(0))
                    ReDim _factorsH(1)
                    Call CellWriter.ReadVariables(_cellTypes(219).Values(0), _
                    0, 0, _dimensionStep, _factorsH)
                    _removeRowsCalcOneCount = 0
                    If (_dimensionStep) > 0 Then
                        .RemoveRowsCalcOneVar = _factorsH(1).Var.VarNo
                        .RemoveRowsCalcOneVarFormat = _factorsH(1).Var.Format
                        .RemoveRowsCalcOneVarDataType = _factorsH(1).Var.DataType
                        _removeRowsCalcOneCount = CellWriter.CountObservations(.RemoveRowsCalcOneVar, _lastRow)
                    End If
                    .RemoveRowsCalcOneVal = _cellTypes(220).Values(0)
                End If
                ' With InputType 1, only methods 4 and 5 get a title, and both set RowKeepMethod
                ' to 1; methods 0 to 3 leave _baseTitle empty. With InputType 0, each method from
                ' 0 to 5 builds a title, and any other value leaves it empty.
                If (.InputType = 1) Then
                    Select Case (.CalcRows.Method)
                        Case 4
                            .CalcRows.RowKeepMethod = 1
                            _baseTitle = StringTable.GetString(920577) & _cellTypes(217).Values(0) & StringTable.GetString(920592) & _cellTypes(218).Values(0)
                        Case 5
                            ' keep rows with values of a variable not in an array
                            .CalcRows.RowKeepMethod = 1
                            _baseTitle = StringTable.GetString(920577) & _cellTypes(219).Values(0) & StringTable.GetString(920609) & _cellTypes(220).Values(0)
                    End Select
                Else
                    Select Case (.CalcRows.Method)
                        Case 0 'Last row X
                            _baseTitle = StringTable.GetString(986919)
                        Case 1 'First to Last row X
                            ' Titles splice raw cell text between looked-up strings. For example,
                            ' cells 5 and 6 holding 10 and 40 give string 986958, then 10, then
                            ' string 920361, then 40.
                            _baseTitle = StringTable.GetString(986958) & _cellTypes(5).Values(0) & StringTable.GetString(920361) & _cellTypes(6).Values(0)
                        Case 2  '2D vector
                            _baseTitle = StringTable.GetString(987009) & _cellTypes(163).Values(0) & StringTable.GetString(920730)
                        Case 3  'Last N  rows
                            _baseTitle = StringTable.GetString(987070) & _cellTypes(163).Values(0) & StringTable.GetString(920730)
                        Case 4	 ' include rows xxx.xx numbers
                            _baseTitle = StringTable.GetString(920577) & _cellTypes(217).Values(0) & StringTable.GetString(920592) & _cellTypes(218).Values(0)
                        Case 5	 ' remove rows xxx.xxx numbers
                            _baseTitle = StringTable.GetString(920577) & _cellTypes(219).Values(0) & StringTable.GetString(920609) & _cellTypes(220).Values(0)
                    End Select ' calcrows method
                End If
            Else
                ' different subgroups
                .CalcRows.RowKeepMethod = _cellTypes(241).Values(0)
                ' StagesSpecType 0 resolves a stage variable from cell 227 and sets method 7. Any
                ' other value sets method 6 and reads no stage variable.
                If (.StagesSpecType = 0) Then
                    .StageVar = SpecParser.ReadFirstValue(0, _cellTypes(227).Values(0))
                    ReDim _factorsE(1)
                    Call CellWriter.ReadVariables(_cellTypes(227).Values(0), 0, 0, _dimensionSize, _factorsE)
                    _stageObservationCount = 0
                    If (_dimensionSize > 0) Then
                        .StageVar = _factorsE(1).Var.VarNo
                        .StageVarFormat = _factorsE(1).Var.Format
                        .StageVarDataType = _factorsE(1).Var.DataType
                        _stageObservationCount = CellWriter.CountObservations(.StageVar, _lastRow)
                    End If
                    .CalcRows.Method = 7
                Else
                    .CalcRows.Method = 6
                End If
                ' This generic staged title stays unless RowKeepMethod 1 or 2 replaces it with a
                ' filter title built from cells 242 and 243 or from cells 244 and 245.
                _baseTitle = StringTable.GetString(987129)
                If (.CalcRows.RowKeepMethod = 1) Then
                    .KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, _cellTypes(242).Values(0))
                    ReDim _factorsK(1)
                    Call CellWriter.ReadVariables(_cellTypes(242).Values(0), _
                    0, 0, _dimensionHeight, _factorsK)
                    _keepRowsCalcMultCount = 0
                    If (_dimensionHeight) > 0 Then
                        .KeepRowsCalcMultVar = _factorsK(1).Var.VarNo
                        .KeepRowsCalcMultVarFormat = _factorsK(1).Var.Format
                        .KeepRowsCalcMultVarDataType = _factorsK(1).Var.DataType
                        _keepRowsCalcMultCount = CellWriter.CountObservations(.KeepRowsCalcMultVar, _lastRow)
                    End If
                    .KeepRowsCalcMultVal = _cellTypes(243).Values(0)
                    _baseTitle = StringTable.GetString(920577) & _cellTypes(242).Values(0) & StringTable.GetString(920592) & _cellTypes(243).Values(0)
                End If
                If (.CalcRows.RowKeepMethod = 2) Then
                    .RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, _cellTypes(244).Values(0))
                    ReDim _factorsL(1)
                    Call CellWriter.ReadVariables(_cellTypes(244).Values(0), _
                    0, 0, _dimensionDepth, _factorsL)
                    _removeRowsCalcMultCount = 0
                    If (_dimensionDepth) > 0 Then
                        .RemoveRowsCalcMultVar = _factorsL(1).Var.VarNo
                        .RemoveRowsCalcMultVarFormat = _factorsL(1).Var.Format
                        .RemoveRowsCalcMultVarDataType = _factorsL(1).Var.DataType
                        _removeRowsCalcMultCount = CellWriter.CountObservations(.RemoveRowsCalcMultVar, _lastRow)
                    End If
                    .RemoveRowsCalcMultVal = _cellTypes(245).Values(0)
                    _baseTitle = StringTable.GetString(920577) & _cellTypes(244).Values(0) & StringTable.GetString(920609) & _cellTypes(245).Values(0)
                End If
            End If

            .RSpecType = _cellTypes(233).Values(0)
            .RValues = _cellTypes(234).Values(0)
            .PrimaryMult = MathHelper.ReadDouble(_cellTypes(12).Values(0))
            .SecondaryMult = MathHelper.ReadDouble(_cellTypes(13).Values(0))
            .PrimaryFlag = 1
            .SecondaryFlag = 1
            ' Each flag starts at 1 and drops to 0 only when its multiplier reads as exactly 0.
            ' For example, cell 12 reading 3 and cell 13 reading 0 give PrimaryFlag 1 and
            ' SecondaryFlag 0.
            If (.PrimaryMult = 0.0#) Then .PrimaryFlag = 0
            If (.SecondaryMult = 0.0#) Then .SecondaryFlag = 0
            'xbar chart description
            _learningRate = MathHelper.ReadDouble(_cellTypes(32).Values(0))
            _scaleFactor = MathHelper.ReadDouble(_cellTypes(19).Values(0))
            ' Each ParseSampleText call fills a flag and value pair from its cell: cell 33 for
            ' LowerSpec, cell 34 for UpperSpec and cell 35 for Target.
            Call ControlChartRules.ParseSampleText(_cellTypes(33).Values(0), .LowerSpecFlag, .LowerSpec)
            Call ControlChartRules.ParseSampleText(_cellTypes(34).Values(0), .UpperSpecFlag, .UpperSpec)
            Call ControlChartRules.ParseSampleText(_cellTypes(35).Values(0), .TargetFlag, .Target)
            _chartMode = _cellTypes(15).Values(0)
            ' Unstaged charts read a single fixed mean and a single fixed sigma. Staged charts
            ' instead read per-stage values into _sampleValues and _weightValues, bounded by
            ' _lastRow, with _startIndex and _endIndex filled alongside.
            If (.StageType = 0) Then
                Call ChartCalculator.ReadFixedMean(36, 37, 38, .FixedMeanInt, .fixedxbar, _cellTypes)
                Call ChartCalculator.ReadFixedSigma(_chartMode, 40, 41, _sortOrder, .FixedSigma, _cellTypes)
            Else
                limitKind = 1
                Call ChartCalculator.ReadStageLimits(limitKind, 36, 37, 38, .FixedMeanInt, _sampleValues, _lastRow, _startIndex, _cellTypes)
                limitKind = 2
                Call ChartCalculator.ReadStageLimits(limitKind, _chartMode, 40, 41, _sortOrder, _weightValues, _lastRow, _endIndex, _cellTypes)
            End If
            ' These copies keep the first-pass FixedMeanInt and _chartMode. The second pass
            ' overwrites those two settings but leaves these copies untouched.
            _stepCount = .FixedMeanInt
            _totalCount = _chartMode
            _seriesCount = CInt(MathHelper.ReadDouble(_cellTypes(66).Values(0)))
            If (_seriesCount > 0) Then
                ' Cell 66 gives the number of zeros. With 3, the format is nine '#' characters,
                ' then string 248804, then "000". With 0 or less, it is nine '#' characters
                ' followed by string 5586.
                .LabelFmt = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, _seriesCount)
            Else
                .LabelFmt = New String("#"c, 9) & StringTable.GetString(5586)
            End If

            _optionIndex = CInt(MathHelper.ReadDouble(_cellTypes(31).Values(0)))
            ' _epochCount acts as a 0/1 switch. It is 0 only when cell 31 reads 0, and 1 for every
            ' other value, including negative ones.
            If (_optionIndex = 0) Then
                _epochCount = 0
            Else
                _epochCount = 1
            End If
            ' These display switches are set to 1 unconditionally. Only the EWMA, moving-average,
            ' capability and plot switches that follow come from cells.
            .ShowMean = 1
            .showtrend = 1
            .showIndData = 1
            .showspecs = 1
            .showzones = 1
            .UseRuns = 1
            .Showruns = 1
            .ShowEwmaXbar = _cellTypes(51).Values(0)
            .ShowMA = _cellTypes(53).Values(0)
            .MaWidth = CInt(MathHelper.ReadDouble(_cellTypes(18).Values(0)))
            .ShowEwmaR = _cellTypes(52).Values(0)
            .Ewma = MathHelper.ReadDouble(_cellTypes(17).Values(0))
            ProgressReporter.DoEvents()
            ' EwmaFactor is computed only when either EWMA line is shown; otherwise it keeps the
            ' value left by ResetParameters. For example, Ewma 0.2 gives 0.2 / 1.8, about 0.111.
            If (.ShowEwmaXbar <> 0 Or .ShowEwmaR <> 0) Then .EwmaFactor = .Ewma / (2.0# - .Ewma)
            .showCap = _cellTypes(47).Values(0)
            _secondPassMarker = _cellTypes(48).Values(0)
            _firstPassMarker = _cellTypes(46).Values(0)
            .ShowXBARplot = _cellTypes(49).Values(0)
            .ShowHistogram = _cellTypes(55).Values(0)
            .ShowRplot = _cellTypes(50).Values(0)
            .rowvarskip = CInt(MathHelper.ReadDouble(_cellTypes(16).Values(0)))
            .showOOClabels = 1
            _seriesCount = 0
            ' The loop fills _extraTerms(1) to _extraTerms(8) with -3.5, -2.5 and so on up to 3.5.
            ' After the eighth pass the bias is 4.5, which ends the loop, and _seriesCount stays
            ' at 8 until the For loops below reuse it.
            _extraBias = -3.5
            Do
                _seriesCount = _seriesCount + 1
                _extraTerms(_seriesCount) = _extraBias
                _extraBias = _extraBias + 1
            Loop Until _extraBias > 3.5
            ' Both loops read numbers from the label table. Indexes 2 to 25 of MinCountScale come
            ' from _labels(51) to _labels(74). The same indexes of MinCountWeights come from
            ' _labels(76) to _labels(99).
            For _seriesCount = 2 To 25
                MinCountScale(_seriesCount) = MathHelper.StringToDouble(_labels(_seriesCount + 49))
            Next _seriesCount
            For _seriesCount = 2 To 25
                MinCountWeights(_seriesCount) = MathHelper.StringToDouble(_labels(_seriesCount + 74))
            Next _seriesCount

            _meanHigh = 6.28318530717958
            _plotLevel = _cellTypes(44).Values(0)

            ' 1. Label
            _lastRow = CellWriter.GetCount()
            .LabelVar = SpecParser.ReadFirstValue(0, _cellTypes(2).Values(0))
            ReDim _factorsA(1)
            Call CellWriter.ReadVariables(_cellTypes(2).Values(0), 0, 0, _pivotIndex, _factorsA)
            ' _maxObservationCount starts as the label variable's count, or 0 when no label
            ' variable resolves. The loop further down raises it if any slot has more
            ' observations.
            _maxObservationCount = 0
            If (_pivotIndex > 0) Then
                .LabelVar = _factorsA(1).Var.VarNo
                .LabelVarFormat = _factorsA(1).Var.Format
                .LabelVarDataType = _factorsA(1).Var.DataType
                _maxObservationCount = CellWriter.CountObservations(.LabelVar, _lastRow)
            End If

            ' for point label variable
            .PointLabelVar = SpecParser.ReadFirstValue(0, _cellTypes(228).Values(0))
            ReDim _factorsD(1)
            Call CellWriter.ReadVariables(_cellTypes(228).Values(0), 0, 0, _dimensionCount, _factorsD)
            _pointLabelObservationCount = 0
            If (_dimensionCount > 0) Then
                .PointLabelVar = _factorsD(1).Var.VarNo
                .PointLabelVarFormat = _factorsD(1).Var.Format
                .PointLabelVarDataType = _factorsD(1).Var.DataType
                _pointLabelObservationCount = CellWriter.CountObservations(.PointLabelVar, _lastRow)
            End If

            ' 2. Variable(s)
            If (.InputType = 1) Then
                ' For InputType 1, the variables listed in cell 1 become _factorsO(1) to
                ' _factorsO(NumVars). If none resolves, the method jumps to L4 with message
                ' _labels(37) and no report is built.
                Call CellWriter.ReadVariables(_cellTypes(1).Values(0), 0, 0, .NumVars, _factorsO)
                If (.NumVars < 1) Then
                    _errorMessage = _labels(37)
                    GoTo L4
                End If
            End If
            _optionTotal = 2
            ReDim _optionLimits(_optionTotal)
            ReDim _plotCells(_optionTotal, 1)
            ' ParseColumnList fills option lists 1 and 2 from cells 56 and 57. _optionLimits(n)
            ' bounds how many entries of row n in _plotCells are scanned below, and both arrays
            ' run from 0 to 2 on the list index.
            Call CellWriter.ParseColumnList(1, _cellTypes(56).Values(0), _optionLimits, _plotCells)
            Call CellWriter.ParseColumnList(2, _cellTypes(57).Values(0), _optionLimits, _plotCells)
            ProgressReporter.DoEvents()

            _transformSize = SpecParser.ReadFirstValue(0, _cellTypes(56).Values(0))
            _cycleCount = SpecParser.ReadFirstValue(0, _cellTypes(57).Values(0))
            _plotRowCount = 0
            ' _plotRowCount becomes 1 as soon as any entry in either list is above 0. The inner
            ' Exit For leaves only the current list, so the outer test is what stops the second
            ' list from being scanned.
            For _dataOffset = 1 To _optionTotal
                For _iterationCount = 1 To _optionLimits(_dataOffset)
                    If _plotCells(_dataOffset, _iterationCount) > 0 Then
                        _plotRowCount = 1 : Exit For
                    End If
                Next _iterationCount

                If (_plotRowCount = 1) Then Exit For
            Next _dataOffset
            'make sure color pointer, pattern pointer, size pointer are zero
            _enabledIndices(1) = 0 : _enabledIndices(2) = 0

            ' With 3 variables, a label variable goes to slot 4 and a point-label variable to slot
            ' 5. _labelIndex ends as the highest slot used, so with only a point label it is 5 and
            ' slot 4 holds no label factor.
            If (.LabelVar > 0) Then
                Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, .LabelVar, _varInfo)
                _labelIndex = .NumVars + 1
                _extraIndex = _labelIndex
                ReDim Preserve _factorsO(_labelIndex)
                _factorsO(_labelIndex) = _factorsA(1)
            Else
                _labelIndex = .NumVars
            End If

            ' When both label kinds exist, _varInfo is fetched twice and keeps the point-label
            ' variable's info. That matches the slot that _labelIndex points to afterwards.
            If (.PointLabelVar > 0) Then
                Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, .PointLabelVar, _varInfo)
                _labelIndex = .NumVars + 2
                _extraSlot = _labelIndex
                ReDim Preserve _factorsO(_labelIndex)
                _factorsO(_labelIndex) = _factorsD(1)
            End If

            ' Index 0 of both label arrays is a header entry taken from _labels(3). Indexes 1 to
            ' _labelIndex mirror _factorsO.
            ReDim _extraLabelsA(_labelIndex), _extraLabelsB(_labelIndex)
            _extraLabelsA(0) = _labels(3)
            _extraLabelsB(0) = ""
            ReDim _valueEntries(_labelIndex)
            _largestVariableNumber = 0
            _listEveryVariableName = 0
            ' One pass computes three things: _largestVariableNumber as the largest variable number,
            ' _listEveryVariableName = 1 when any two neighbouring selected variables are more than one number
            ' apart, and _maxObservationCount as the largest observation count. For example, variables 3,
            ' 4, 5 leave _listEveryVariableName at 0, while 3 and 7 set it to 1.
            For _seriesCount = 1 To _labelIndex
                _extraLabelsA(_seriesCount) = ColumnWriter.FormatFactor(_factorsO(_seriesCount), _plotLevel, 0)
                _valueEntries(_seriesCount) = _factorsO(_seriesCount).Var
                If (_largestVariableNumber < _factorsO(_seriesCount).Var.VarNo) Then
                    _largestVariableNumber = _factorsO(_seriesCount).Var.VarNo
                End If
                If (_seriesCount <= .NumVars) And (_seriesCount > 1) Then
                    If (Math.Abs(_factorsO(_seriesCount).Var.VarNo - _factorsO(_seriesCount - 1).Var.VarNo) > 1) Then
                        _listEveryVariableName = 1
                    End If
                End If
                ' The label and point-label slots are counted here too, so their observation
                ' counts can also raise the maximum.
                _observationCount = CellWriter.CountObservations(_factorsO(_seriesCount).Var.VarNo, _lastRow)
                If _observationCount > _maxObservationCount Then _maxObservationCount = _observationCount
                ProgressReporter.DoEvents()
            Next _seriesCount

            ' For InputType 0, the maximum from the loop is discarded. The row count becomes the
            ' subgroup variable's observation count when a subgroup variable is used, and the
            ' response variable's count otherwise.
            If (.InputType = 0) Then
                If (.SubgroupType = 0) Then
                    _maxObservationCount = CellWriter.CountObservations(.SubgroupVar, _lastRow)
                Else
                    _maxObservationCount = CellWriter.CountObservations(.RespVar, _lastRow)
                End If
            End If

            ' NumRows, RowStart and RowStop all derive from this count. For example, 50
            ' observations give rows 1 to 50.
            _lastRow = _maxObservationCount
            ' With a single variable, the name list is always used, which yields just that one
            ' name.
            If (.NumVars = 1) Then _listEveryVariableName = 1
            ' Variables 3, 4 and 5 give the first name, then string 1743, then the last name.
            ' Variables 3 and 7 list every name, separated by string 37148. Either way the text is
            ' appended to the empty _extraTitle.
            If (.InputType = 1) Then
                If (_listEveryVariableName = 1) Then
                    For _seriesCount = 1 To .NumVars
                        _extraTitle = _extraTitle & _factorsO(_seriesCount).VarName
                        If (_seriesCount < .NumVars) Then
                            _extraTitle = _extraTitle & StringTable.GetString(37148)
                        End If
                    Next _seriesCount
                Else
                    _extraTitle = _factorsO(1).VarName & StringTable.GetString(1743) & _factorsO(.NumVars).VarName
                End If
            End If

            If (.LabelVar > 0 Or .PointLabelVar > 0) Then
                ' The last label slot is marked as text. When the fetched info carries a format,
                ' that format is copied and formatflag is set to 1.
                _valueEntries(_labelIndex).InternalType = FENBEFEN.Enums._InternalType.Text
                If Len(_varInfo.Format) > 0 Then
                    _valueEntries(_labelIndex).Format = _varInfo.Format
                    _valueEntries(_labelIndex).formatflag = 1
                End If
            End If
            .NumRows = _lastRow
            .RowStart = 1 : .RowStop = .NumRows
            _decimals = _cellTypes(45).Values(0)
            ' Cell 45 reading 1 gives 0 decimals. Any other value gives 2.
            If (_decimals = 1) Then _decimals = 0 Else _decimals = 2
            ' The document is reset before layout and titles. BuildChartData must run before
            ' BuildReport, and a non-empty _errorMessage after BuildChartData skips the report and
            ' goes to L4.
            ReportPrinter.ResetDocument(_heType)
            PrepareReportLayout()
            SetReportTitles()
            _buildPass = 1
            BuildChartData()
            If (Len(_errorMessage) > 0) Then GoTo L4
            BuildReport()

            _baseTitle = ""
            ' For the second pass, row selection is re-read from cells 8, 9, 10 and 164, and the
            ' filter cells move to 221 to 224 and 246 to 250. The stage variable comes again from
            ' cell 227. _lastRow now holds the largest observation count rather than the data set
            ' size, so the counts below use that bound.
            .CalcRows.Method = _cellTypes(8).Values(0)
            .CalcRows.FirstRow = CInt(MathHelper.ReadDouble(_cellTypes(9).Values(0)))
            .CalcRows.LastRow = CInt(MathHelper.ReadDouble(_cellTypes(10).Values(0)))
            .CalcRows.N = CInt(MathHelper.ReadDouble(_cellTypes(164).Values(0)))
            .ChartRows.Method = _cellTypes(8).Values(0)
            .ChartRows.FirstRow = CInt(MathHelper.ReadDouble(_cellTypes(9).Values(0)))
            .ChartRows.LastRow = CInt(MathHelper.ReadDouble(_cellTypes(10).Values(0)))
            .ChartRows.N = CInt(MathHelper.ReadDouble(_cellTypes(164).Values(0)))
            If (.StageType = 0) Then
                If (.CalcRows.Method = 4) Then
                    .KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, _cellTypes(221).Values(0))
                    ReDim _factorsG(1)
                    Call CellWriter.ReadVariables(_cellTypes(221).Values(0), _
                    0, 0, _dimensionOffset, _factorsG)
                    _keepRowsCalcOneCount = 0
                    If (_dimensionOffset) > 0 Then
                        .KeepRowsCalcOneVar = _factorsG(1).Var.VarNo
                        .KeepRowsCalcOneVarFormat = _factorsG(1).Var.Format
                        .KeepRowsCalcOneVarDataType = _factorsG(1).Var.DataType
                        _keepRowsCalcOneCount = CellWriter.CountObservations(.KeepRowsCalcOneVar, _lastRow)
                    End If
                    .KeepRowsCalcOneVal = _cellTypes(222).Values(0)
                End If
                If (.CalcRows.Method = 5) Then
                    .RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, _cellTypes(223).Values(0))
                    ReDim _factorsH(1)
                    Call CellWriter.ReadVariables(_cellTypes(223).Values(0), _
                    0, 0, _dimensionStep, _factorsH)
                    _removeRowsCalcOneCount = 0
                    If (_dimensionStep) > 0 Then
                        .RemoveRowsCalcOneVar = _factorsH(1).Var.VarNo
                        .RemoveRowsCalcOneVarFormat = _factorsH(1).Var.Format
                        .RemoveRowsCalcOneVarDataType = _factorsH(1).Var.DataType
                        _removeRowsCalcOneCount = CellWriter.CountObservations(.RemoveRowsCalcOneVar, _lastRow)
                    End If
                    .RemoveRowsCalcOneVal = _cellTypes(224).Values(0)
                End If
                ' Unlike the first pass, these cases do not set RowKeepMethod, so it keeps
                ' whatever value it had after the first pass.
                If (.InputType = 1) Then
                    Select Case (.CalcRows.Method)
                        Case 4
                            ' keep rows with values of a variable in an array
                            _baseTitle = StringTable.GetString(920577) & _cellTypes(221).Values(0) & StringTable.GetString(920592) & _cellTypes(222).Values(0)
                        Case 5
                            ' keep rows with values of a variable not in an array
                            _baseTitle = StringTable.GetString(920577) & _cellTypes(223).Values(0) & StringTable.GetString(920609) & _cellTypes(224).Values(0)
                    End Select
                Else
                    Select Case (.CalcRows.Method)
                        Case 0 'Last row X
                            _baseTitle = StringTable.GetString(986919)
                        Case 1 'First to Last row X
                            _baseTitle = StringTable.GetString(986958) & _cellTypes(9).Values(0) & StringTable.GetString(920361) & _cellTypes(10).Values(0)
                        Case 2  '2D vector
                            _baseTitle = StringTable.GetString(987009) & _cellTypes(164).Values(0) & StringTable.GetString(920730)
                        Case 3  'Last N  rows
                            _baseTitle = StringTable.GetString(987070) & _cellTypes(164).Values(0) & StringTable.GetString(920730)
                        Case 4	 ' include rows xxx.xx numbers
                            _baseTitle = StringTable.GetString(920577) & _cellTypes(221).Values(0) & StringTable.GetString(920592) & _cellTypes(222).Values(0)
                        Case 5	 ' remove rows xxx.xxx numbers
                            _baseTitle = StringTable.GetString(920577) & _cellTypes(223).Values(0) & StringTable.GetString(920609) & _cellTypes(224).Values(0)
                    End Select
                End If
            Else
                ' As in the first pass, a staged chart overwrites the method with 7 or 6. Here the
                ' filter choice comes from cell 246.
                .CalcRows.RowKeepMethod = _cellTypes(246).Values(0)
                If (.StagesSpecType = 0) Then
                    .StageVar = SpecParser.ReadFirstValue(0, _cellTypes(227).Values(0))
                    ReDim _factorsE(1)
                    Call CellWriter.ReadVariables(_cellTypes(227).Values(0), 0, 0, _dimensionSize, _factorsE)
                    _stageObservationCount = 0
                    If (_dimensionSize > 0) Then
                        .StageVar = _factorsE(1).Var.VarNo
                        .StageVarFormat = _factorsE(1).Var.Format
                        .StageVarDataType = _factorsE(1).Var.DataType
                        _stageObservationCount = CellWriter.CountObservations(.StageVar, _lastRow)
                    End If
                    .CalcRows.Method = 7
                Else
                    .CalcRows.Method = 6
                End If
                _baseTitle = StringTable.GetString(987129)
                If (.CalcRows.RowKeepMethod = 1) Then
                    .KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, _cellTypes(247).Values(0))
                    ReDim _factorsK(1)
                    Call CellWriter.ReadVariables(_cellTypes(247).Values(0), _
                    0, 0, _dimensionHeight, _factorsK)
                    _keepRowsCalcMultCount = 0
                    If (_dimensionHeight) > 0 Then
                        .KeepRowsCalcMultVar = _factorsK(1).Var.VarNo
                        .KeepRowsCalcMultVarFormat = _factorsK(1).Var.Format
                        .KeepRowsCalcMultVarDataType = _factorsK(1).Var.DataType
                        _keepRowsCalcMultCount = CellWriter.CountObservations(.KeepRowsCalcMultVar, _lastRow)
                    End If
                    .KeepRowsCalcMultVal = _cellTypes(248).Values(0)
                    _baseTitle = StringTable.GetString(920577) & _cellTypes(247).Values(0) & StringTable.GetString(920592) & _cellTypes(248).Values(0)
                End If
                If (.CalcRows.RowKeepMethod = 2) Then
                    .RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, _cellTypes(249).Values(0))
                    ReDim _factorsL(1)
                    Call CellWriter.ReadVariables(_cellTypes(249).Values(0), _
                    0, 0, _dimensionDepth, _factorsL)
                    _removeRowsCalcMultCount = 0
                    If (_dimensionDepth) > 0 Then
                        .RemoveRowsCalcMultVar = _factorsL(1).Var.VarNo
                        .RemoveRowsCalcMultVarFormat = _factorsL(1).Var.Format
                        .RemoveRowsCalcMultVarDataType = _factorsL(1).Var.DataType
                        _removeRowsCalcMultCount = CellWriter.CountObservations(.RemoveRowsCalcMultVar, _lastRow)
                    End If
                    .RemoveRowsCalcMultVal = _cellTypes(250).Values(0)
                    _baseTitle = StringTable.GetString(920577) & _cellTypes(249).Values(0) & StringTable.GetString(920609) & _cellTypes(250).Values(0)
                End If
            End If

            ' The second pass always uses a fixed mean setting of 1, sort order 1, chart mode 3
            ' and build pass 2, whatever the options said. UpdateXbarValues must run after
            ' BuildChartData and before BuildReport so the report prints the updated values.
            .FixedMeanInt = 1
            _sortOrder = 1
            _chartMode = 3
            _buildPass = 2
            BuildChartData()
            If (Len(_errorMessage) > 0) Then GoTo L4
            UpdateXbarValues()
            BuildReport()
            ' WriteProcSettingsReport is called once, after both passes, with the same document
            ' _heType.
            Call _panel.WriteProcSettingsReport(1, _heType)
        End With

' Normal completion and the L3 handler both end here: the page display is refreshed and the cursor
' is reset.
L2:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
' The handler restores the cursor, shows the fatal error and resumes at L2. Resume clears the
' error state, so the Sub then exits normally.
L3:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume L2

        '=================== if no variables ==============
L4:
        ' This path shows _errorMessage and leaves the Sub without passing through L2, so the page
        ' display is not refreshed here.
        Cursor.Current = Cursors.Default
        MsgBox(_errorMessage)
    End Sub
End Class
End Namespace
