' Builds an X-bar control-chart report from a panel's cell records in two passes.
' ConfigureXbarChart copies many settings out of the record array into the shared _chartParams and
' other class fields. It resolves each variable-valued setting (response, subgroup, stage, row
' filters, labels) to a variable number, format and observation count, then sizes the column name
' and value arrays. It resets the document, builds rulers and the title block, and runs
' CalculateChartData and RenderReport with the first row selection. It then reloads the row
' selection from a second set of records, fixes a few modes and runs CalculateChartData,
' RecomputeSubgroupStats and RenderReport again before writing the settings report. The steps
' share state only through class fields, so their order matters; runtime errors end in a
' fatal-error message, while a stored _errorMessage ends in a message box.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2
    ''' <summary>
    ''' pd only selects the caption set loaded into _captions. pc and pf are kept in _chartFields
    ''' and _panelForm, so the later helper calls and the final settings report use the same record
    ''' array and form. Every setting is read from Values(0) of a record chosen by its index in pc,
    ''' so the array must reach at least index 252.
    ''' </summary>
    Friend Sub ConfigureXbarChart(
        ByRef pd As Integer,
        ByRef pc As ReportTypes.CellRecord(),
        ByRef pf As FENBEFEN.PanelFrm)

        _chartFields = pc
        _panelForm = pf
        ' Clears the scatter input, title ruler and chart parameters left from an earlier run,
        ' because every value below is written into these shared objects rather than fresh ones.
        FitArrayHelper.ResetData(_scatterInput)
        ReportPrinter.InitializeRuler(_heightData.TitleRuler)
        XbarLimitCalculator.ResetParameters(_chartParams)

        ' VB bounds are inclusive, so _cellValues gets indices 0 to 6, and _labelTexts and
        ' _secondaryLabels below get 0 to 2 and 0 to 1.
        ReDim _cellValues(6)
        Dim liHelp As Integer = 1
        FitArrayHelper.AllocatePlots(liHelp, _scatterPlots)
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The shared ruler counter starts at zero before SetReportRulers runs further down in this
        ' method.
        ReportSettings.RulerCounter = 0
        ReDim _labelTexts(2)
        ReDim _secondaryLabels(1)
        ' From here on any runtime error jumps to L3, which restores the cursor, shows the
        ' fatal-error message and resumes at L2 to refresh the page and leave. The resets above
        ' are outside this handler.
        On Error GoTo L3
        _blockTotal = 1
        _blockText = ""
        ' Later steps index _captions directly (3, 37, 51 to 74 and 76 to 99), so the loaded set
        ' has to reach at least index 99.
        ValueTools.LoadCaptions(pd, _captions)
        ' When record 15 is 1 the range chart setting is forced to 1 regardless of record 14.
        ' Record 15 is also copied into _displayMode further down.
        If _chartFields(15).Values(0) = 1 Then
            _chartParams.RangeChart = 1
        Else
            _chartParams.RangeChart = _chartFields(14).Values(0)
        End If

        _chartParams.showCusum = _chartFields(54).Values(0)
        ' Numeric settings go through MathHelper.ReadDouble, while flags and method codes are
        ' assigned from Values(0) directly and rely on VB's implicit conversion.
        _chartParams.CusumH = MathHelper.ReadDouble(_chartFields(121).Values(0))
        _chartParams.CuSumK = MathHelper.ReadDouble(_chartFields(122).Values(0))
        _chartParams.CalcRows.rowList = _chartFields(166).Values(0)
        _chartParams.CuSumRestart = MathHelper.ReadDouble(_chartFields(123).Values(0))
        _chartParams.CuSumStart = MathHelper.ReadDouble(_chartFields(251).Values(0))
        _chartParams.ShowLowerLimit = _chartFields(165).Values(0)
        _chartParams.shownormal = _chartFields(125).Values(0)
        _chartParams.normalcount = MathHelper.ReadDouble(_chartFields(126).Values(0))
        _chartParams.showHistoSpecs = _chartFields(203).Values(0)

        ' CalcRows and ChartRows start with identical row selections from records 4, 5, 6 and 163.
        ' The second pass below reloads both from records 8, 9, 10 and 164.
        _chartParams.CalcRows.Method = _chartFields(4).Values(0)
        _chartParams.CalcRows.FirstRow = MathHelper.ReadDouble(_chartFields(5).Values(0))
        _chartParams.CalcRows.LastRow = MathHelper.ReadDouble(_chartFields(6).Values(0))
        _chartParams.CalcRows.N = MathHelper.ReadDouble(_chartFields(163).Values(0))
        _chartParams.ChartRows.Method = _chartFields(4).Values(0)
        _chartParams.ChartRows.FirstRow = MathHelper.ReadDouble(_chartFields(5).Values(0))
        _chartParams.ChartRows.LastRow = MathHelper.ReadDouble(_chartFields(6).Values(0))
        _chartParams.ChartRows.N = MathHelper.ReadDouble(_chartFields(163).Values(0))

        _chartParams.ReportSubTitle = _chartFields(42).Values(0)
        _chartParams.PlotSubtitle = _chartFields(43).Values(0)
        ' _blankText starts empty and the Select blocks below overwrite it with a row-selection
        ' description. When InputType is 1 and the method is 0 to 3 it stays empty.
        _blankText = ""
        ' _checkCount is handed to each CountObservations call below. It is read again before the
        ' label variables and is finally replaced by the largest observation count.
        _checkCount = CellWriter.GetCount()

        _chartParams.InputType = _chartFields(207).Values(0)
        _blockCaption = ""

        ' Response and subgroup variables are only resolved on the InputType 0 path. The
        ' multi-variable path reads its columns from record 1 further down.
        If _chartParams.InputType = 0 Then
            ' ReadFirstValue gives a provisional variable number from the record text. When
            ' ReadVariables finds at least one variable, element 1's VarNo, Format and DataType
            ' replace it. The same pattern repeats for every variable-valued setting below.
            _chartParams.RespVar = SpecParser.ReadFirstValue(0, _chartFields(208).Values(0))
            ' The ReDim gives a fresh 0..1 array, so no factor from a previous call survives into
            ' this read.
            ReDim _secondaryFactors(1)
            CellWriter.ReadVariables(_chartFields(208).Values(0), 0, 0, _qcTotalCount, _secondaryFactors)
            ' _printColumnCount stays 0 unless a response variable is found.
            _printColumnCount = 0
            If _qcTotalCount > 0 Then
                _chartParams.RespVar = _secondaryFactors(1).Var.VarNo
                _chartParams.RespVarFormat = _secondaryFactors(1).Var.Format
                _chartParams.RespVarDataType = _secondaryFactors(1).Var.DataType
                _printColumnCount = CellWriter.CountObservations(_chartParams.RespVar, _checkCount)
                _blockCaption = _secondaryFactors(1).VarName
            End If

            ' SubgroupType 0 takes subgroups from a variable's values. Any other value uses the
            ' fixed size in record 211 instead.
            _chartParams.SubgroupType = _chartFields(225).Values(0)
            If _chartParams.SubgroupType = 0 Then
                _chartParams.SubgroupVar = SpecParser.ReadFirstValue(0, _chartFields(209).Values(0))
                ReDim _tertiaryFactors(1)
                CellWriter.ReadVariables(_chartFields(209).Values(0), 0, 0, _qcOkCount, _tertiaryFactors)
                _printRowCount = 0
                If _qcOkCount > 0 Then
                    _chartParams.SubgroupVar = _tertiaryFactors(1).Var.VarNo
                    _chartParams.SubgroupVarFormat = _tertiaryFactors(1).Var.Format
                    _chartParams.SubgroupVarDataType = _tertiaryFactors(1).Var.DataType
                    _printRowCount = CellWriter.CountObservations(_chartParams.SubgroupVar, _checkCount)
                End If
            Else
                _chartParams.SubgroupSize = _chartFields(211).Values(0)
            End If
        End If

        _chartParams.StageType = _chartFields(239).Values(0)
        _chartParams.StagesSpecType = _chartFields(240).Values(0)
        If _chartParams.StageType = 0 Then ' 0 is variable stage type
            ' Method 4 keeps and method 5 removes rows that match a value in one variable. Both
            ' blocks store the variable and its match value, and they differ only in the records
            ' and fields they use.
            If _chartParams.CalcRows.Method = 4 Then   '.KeepRows Then
                _chartParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, _chartFields(217).Values(0))
                ReDim _snowFactors(1)
                CellWriter.ReadVariables(_chartFields(217).Values(0), 0, 0, _qcNoteCount, _snowFactors)
                _subgroupSize = 0

                If _qcNoteCount > 0 Then
                    _chartParams.KeepRowsCalcOneVar = _snowFactors(1).Var.VarNo
                    _chartParams.KeepRowsCalcOneVarFormat = _snowFactors(1).Var.Format
                    _chartParams.KeepRowsCalcOneVarDataType = _snowFactors(1).Var.DataType
                    _subgroupSize = CellWriter.CountObservations(_chartParams.KeepRowsCalcOneVar, _checkCount)
                End If
                ' The match value from record 218 is stored even when record 217 named no
                ' variable.
                _chartParams.KeepRowsCalcOneVal = _chartFields(218).Values(0)
            End If
            If _chartParams.CalcRows.Method = 5 Then   '.RemoveRows Then
                _chartParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, _chartFields(219).Values(0))
                ReDim _thermalFactors(1)
                CellWriter.ReadVariables(_chartFields(219).Values(0), 0, 0, _qcExtraCount, _thermalFactors)
                _subgroupCount = 0

                If _qcExtraCount > 0 Then
                    _chartParams.RemoveRowsCalcOneVar = _thermalFactors(1).Var.VarNo
                    _chartParams.RemoveRowsCalcOneVarFormat = _thermalFactors(1).Var.Format
                    _chartParams.RemoveRowsCalcOneVarDataType = _thermalFactors(1).Var.DataType
                    _subgroupCount = CellWriter.CountObservations(_chartParams.RemoveRowsCalcOneVar, _checkCount)
                End If
                _chartParams.RemoveRowsCalcOneVal = _chartFields(220).Values(0)
            End If

            ' Multiple calibration with period used
            If _chartParams.InputType = 1 Then
                ' With several input variables, methods 0 to 3 leave _blankText empty and only the
                ' keep and remove filters get a description. Both of those cases also set
                ' RowKeepMethod to 1.
                Select Case _chartParams.CalcRows.Method
                    Case 0, 1, 2, 3
                    Case 4
                        _chartParams.CalcRows.RowKeepMethod = 1
                        ' Descriptions join string-table entries with the raw record text, here
                        ' the variable text of record 217 followed by the value text of record
                        ' 218.
                        _blankText = StringTable.GetString(920577) & _chartFields(217).Values(0) & StringTable.GetString(920592) & _chartFields(218).Values(0)
                    Case 5
                        _chartParams.CalcRows.RowKeepMethod = 1
                        _blankText = StringTable.GetString(920577) & _chartFields(219).Values(0) & StringTable.GetString(920609) & _chartFields(220).Values(0)
                End Select
            Else
                ' Single-variable input describes every method: 0 with a fixed entry, 1 with the
                ' first and last rows, 2 and 3 with the count from record 163, and 4 and 5 with a
                ' variable and value.
                Select Case _chartParams.CalcRows.Method
                    Case 0
                        _blankText = StringTable.GetString(986919)
                    Case 1
                        _blankText = StringTable.GetString(986958) & _chartFields(5).Values(0) & StringTable.GetString(920361) & _chartFields(6).Values(0)
                    Case 2
                        _blankText = StringTable.GetString(987009) & _chartFields(163).Values(0) & StringTable.GetString(920730)
                    Case 3
                        _blankText = StringTable.GetString(987070) & _chartFields(163).Values(0) & StringTable.GetString(920730)
                    Case 4
                        _blankText = StringTable.GetString(920577) & _chartFields(217).Values(0) & StringTable.GetString(920592) & _chartFields(218).Values(0)
                    Case 5
                        _blankText = StringTable.GetString(920577) & _chartFields(219).Values(0) & StringTable.GetString(920609) & _chartFields(220).Values(0)
                End Select
            End If
        Else
            ' Staged charts take the keep or remove choice from record 241 (1 keeps, 2 removes by
            ' value) rather than from the row method.
            _chartParams.CalcRows.RowKeepMethod = _chartFields(241).Values(0)
            If _chartParams.StagesSpecType = 0 Then  '.Variable Then
                _chartParams.StageVar = SpecParser.ReadFirstValue(0, _chartFields(227).Values(0))
                ReDim _seismicFactors(1)
                CellWriter.ReadVariables(_chartFields(227).Values(0), 0, 0, _qcFlagCount, _seismicFactors)
                _printDecimals = 0
                If _qcFlagCount > 0 Then
                    _chartParams.StageVar = _seismicFactors(1).Var.VarNo
                    _chartParams.StageVarFormat = _seismicFactors(1).Var.Format
                    _chartParams.StageVarDataType = _seismicFactors(1).Var.DataType
                    _printDecimals = CellWriter.CountObservations(_chartParams.StageVar, _checkCount)
                End If
                ' Method 7 is used when stages come from a variable and method 6 otherwise. Either
                ' one replaces the method read from record 4.
                _chartParams.CalcRows.Method = 7
            Else
                _chartParams.CalcRows.Method = 6
            End If

            ' The staged description is a fixed entry unless a keep or remove filter below
            ' replaces it.
            _blankText = StringTable.GetString(987129)
            If _chartParams.CalcRows.RowKeepMethod = 1 Then ' .KeepByVal Then
                _chartParams.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, _chartFields(242).Values(0))
                ReDim _bucklingFactors(1)
                CellWriter.ReadVariables(_chartFields(242).Values(0), 0, 0, _qcSpare3Count, _bucklingFactors)
                _sigmaCount = 0

                If _qcSpare3Count > 0 Then
                    _chartParams.KeepRowsCalcMultVar = _bucklingFactors(1).Var.VarNo
                    _chartParams.KeepRowsCalcMultVarFormat = _bucklingFactors(1).Var.Format
                    _chartParams.KeepRowsCalcMultVarDataType = _bucklingFactors(1).Var.DataType
                    _sigmaCount = CellWriter.CountObservations(_chartParams.KeepRowsCalcMultVar, _checkCount)
                End If
                _chartParams.KeepRowsCalcMultVal = _chartFields(243).Values(0)
                _blankText = StringTable.GetString(920577) & _chartFields(242).Values(0) & StringTable.GetString(920592) & _chartFields(243).Values(0)
            End If
            If _chartParams.CalcRows.RowKeepMethod = 2 Then ' .RemoveByVal Then
                _chartParams.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, _chartFields(244).Values(0))
                ReDim _vibrationFactors(1)
                CellWriter.ReadVariables(_chartFields(244).Values(0), 0, 0, _qcSpare4Count, _vibrationFactors)
                _cpkCount = 0
                If _qcSpare4Count > 0 Then
                    _chartParams.RemoveRowsCalcMultVar = _vibrationFactors(1).Var.VarNo
                    _chartParams.RemoveRowsCalcMultVarFormat = _vibrationFactors(1).Var.Format
                    _chartParams.RemoveRowsCalcMultVarDataType = _vibrationFactors(1).Var.DataType
                    _cpkCount = CellWriter.CountObservations(_chartParams.RemoveRowsCalcMultVar, _checkCount)
                End If
                _chartParams.RemoveRowsCalcMultVal = _chartFields(245).Values(0)
                _blankText = StringTable.GetString(920577) & _chartFields(244).Values(0) & StringTable.GetString(920609) & _chartFields(245).Values(0)
            End If
        End If

        _chartParams.RSpecType = _chartFields(233).Values(0)
        _chartParams.RValues = _chartFields(234).Values(0)
        _chartParams.PrimaryMult = MathHelper.ReadDouble(_chartFields(12).Values(0))
        _chartParams.SecondaryMult = MathHelper.ReadDouble(_chartFields(13).Values(0))

        ' Each flag starts at 1 and drops to 0 only when its multiplier is exactly 0. For example,
        ' record 12 = 3 leaves PrimaryFlag at 1, and record 13 = 0 gives SecondaryFlag 0.
        _chartParams.PrimaryFlag = 1
        _chartParams.SecondaryFlag = 1
        If _chartParams.PrimaryMult = 0 Then _chartParams.PrimaryFlag = 0
        If _chartParams.SecondaryMult = 0 Then _chartParams.SecondaryFlag = 0

        _dynamicAmplitude = MathHelper.ReadDouble(_chartFields(32).Values(0))
        _flangeThickness = MathHelper.ReadDouble(_chartFields(19).Values(0))

        ' ParseSampleText fills both a flag and a value for the lower spec, upper spec and target
        ' from records 33, 34 and 35.
        ControlChartRules.ParseSampleText(_chartFields(33).Values(0), _chartParams.LowerSpecFlag, _chartParams.LowerSpec)
        ControlChartRules.ParseSampleText(_chartFields(34).Values(0), _chartParams.UpperSpecFlag, _chartParams.UpperSpec)
        ControlChartRules.ParseSampleText(_chartFields(35).Values(0), _chartParams.TargetFlag, _chartParams.Target)

        ' _displayMode starts from record 15. It is handed to the sigma reader in the position
        ' where the mean reader gets record number 36.
        _displayMode = _chartFields(15).Values(0)
        ' Unstaged charts read one fixed mean and sigma into _chartParams. Staged charts read
        ' per-stage values into _bayWidths and _storyHeights, with _checkCount, _storyCount and
        ' _jointCount passed along.
        If _chartParams.StageType = 0 Then
            ChartCalculator.ReadFixedMean(36, 37, 38, _chartParams.FixedMeanInt, _chartParams.fixedxbar, _chartFields)
            Call ChartCalculator.ReadFixedSigma(_displayMode, 40, 41, _loadCaseCount, _chartParams.FixedSigma, _chartFields)
        Else
            Call ChartCalculator.ReadStageValues(1, 36, 37, 38, _chartParams.FixedMeanInt, _bayWidths, _checkCount, _storyCount, _chartFields)
            Call ChartCalculator.ReadStageValues(2, _displayMode, 40, 41, _loadCaseCount, _storyHeights, _checkCount, _jointCount, _chartFields)
        End If
        ' _memberCount and _groupCount keep the first-pass FixedMeanInt and _displayMode, because
        ' both are overwritten with fixed values before the second calculation.
        _memberCount = _chartParams.FixedMeanInt
        _groupCount = _displayMode

        ' _rawDataIndex is borrowed here as a decimal count and is reused as a loop index further
        ' down.
        _rawDataIndex = CInt(MathHelper.ReadDouble(_chartFields(66).Values(0)))

        ' LabelFmt is nine '#' characters, a string-table entry, then one '0' per decimal. For
        ' example, record 66 = 3 gives the nine '#', the entry and "000"; 0 or less uses a
        ' different entry with no zeros.
        If _rawDataIndex > 0 Then
            _chartParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, _rawDataIndex)
        Else
            _chartParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(5586)
        End If

        _filterStart = CInt(MathHelper.ReadDouble(_chartFields(31).Values(0)))

        ' _dynamicCount becomes 1 for any nonzero record 31, so both 5 and -1 give 1.
        If _filterStart = 0 Then '# data
            _dynamicCount = 0
        Else
            _dynamicCount = 1
        End If
        ' These display switches are always on for this chart. The EWMA, moving-average and plot
        ' switches are read from records below.
        _chartParams.ShowMean = 1
        _chartParams.showtrend = 1
        _chartParams.showIndData = 1
        _chartParams.showspecs = 1
        _chartParams.showzones = 1
        _chartParams.UseRuns = 1
        _chartParams.Showruns = 1
        _chartParams.ShowEwmaXbar = _chartFields(51).Values(0)

        _chartParams.ShowMA = _chartFields(53).Values(0)
        _chartParams.MaWidth = MathHelper.ReadDouble(_chartFields(18).Values(0))
        _chartParams.ShowEwmaR = _chartFields(52).Values(0)
        _chartParams.Ewma = MathHelper.ReadDouble(_chartFields(17).Values(0))
        ProgressReporter.DoEvents()
        ' EwmaFactor is only computed when either EWMA line is shown, as Ewma / (2 - Ewma). For
        ' example, Ewma 0.2 gives 0.2 / 1.8, about 0.1111.
        If (_chartParams.ShowEwmaXbar <> 0 Or _chartParams.ShowEwmaR <> 0) Then
            _chartParams.EwmaFactor = _chartParams.Ewma / (2.0R - _chartParams.Ewma)
        End If
        _chartParams.showCap = _chartFields(47).Values(0)
        _sectionListEnd = _chartFields(48).Values(0)
        _sectionListStart = _chartFields(46).Values(0)

        _chartParams.ShowXBARplot = _chartFields(49).Values(0)
        _chartParams.ShowHistogram = _chartFields(55).Values(0)
        _chartParams.ShowRplot = _chartFields(50).Values(0)
        _chartParams.rowvarskip = MathHelper.ReadDouble(_chartFields(16).Values(0))

        _chartParams.showOOClabels = 1

        _rawDataIndex = 0
        ' Stepping by 1 from -3.5 to 3.5 gives eight values, so _blockHeights(1) to (8) receive
        ' -3.5, -2.5, ... up to 3.5, and the array needs at least index 8.
        For _blockWidth = -3.5R To 3.5R
            _rawDataIndex = _rawDataIndex + 1
            _blockHeights(_rawDataIndex) = _blockWidth
        Next

        ' Indices 2 to 25 of _loadVector take captions 51 to 74, and the same indices of
        ' _lowerBoundBuffer take captions 76 to 99. Index 1 of each is not set here.
        For _rawDataIndex = 2 To 25
            _loadVector(_rawDataIndex) = MathHelper.ParseNumber(_captions(_rawDataIndex + 49))
        Next
        For _rawDataIndex = 2 To 25
            _lowerBoundBuffer(_rawDataIndex) = MathHelper.ParseNumber(_captions(_rawDataIndex + 74))
        Next
        _stdDevValue = 6.28318530717958
        _scatterIndexCount = _chartFields(44).Values(0)
        ' _checkCount is refreshed from CellWriter before the label variables are counted against
        ' it.
        _checkCount = CellWriter.GetCount()

        ' The label variable is resolved the same way. _printPageCount starts with its observation
        ' count and later becomes the maximum over all columns.
        _chartParams.LabelVar = SpecParser.ReadFirstValue(0, _chartFields(2).Values(0))
        ReDim _primaryFactors(1)
        CellWriter.ReadVariables(_chartFields(2).Values(0), 0, 0, _qcGroupCount, _primaryFactors)
        _printPageCount = 0
        If _qcGroupCount > 0 Then
            _chartParams.LabelVar = _primaryFactors(1).Var.VarNo
            _chartParams.LabelVarFormat = _primaryFactors(1).Var.Format
            _chartParams.LabelVarDataType = _primaryFactors(1).Var.DataType
            _printPageCount = CellWriter.CountObservations(_chartParams.LabelVar, _checkCount)
        End If

        ' The point-label variable (record 228) and its upper counterpart (record 252) are
        ' resolved like the others. Their counts go to _printWidth and _printHeight.
        _chartParams.PointLabelVar = SpecParser.ReadFirstValue(0, _chartFields(228).Values(0))
        ReDim _dynamicFactors(1)
        CellWriter.ReadVariables(_chartFields(228).Values(0), 0, 0, _qcFailCount, _dynamicFactors)
        _printWidth = 0
        If _qcFailCount > 0 Then
            _chartParams.PointLabelVar = _dynamicFactors(1).Var.VarNo
            _chartParams.PointLabelVarFormat = _dynamicFactors(1).Var.Format
            _chartParams.PointLabelVarDataType = _dynamicFactors(1).Var.DataType
            _printWidth = CellWriter.CountObservations(_chartParams.PointLabelVar, _checkCount)
        End If

        _chartParams.PointLabelUpperVar = SpecParser.ReadFirstValue(0, _chartFields(252).Values(0))
        ReDim _staticFactors(1)
        CellWriter.ReadVariables(_chartFields(252).Values(0), 0, 0, _qcWarnCount, _staticFactors)
        _printHeight = 0
        If _qcWarnCount > 0 Then
            _chartParams.PointLabelUpperVar = _staticFactors(1).Var.VarNo
            _chartParams.PointLabelUpperVarFormat = _staticFactors(1).Var.Format
            _chartParams.PointLabelUpperVarDataType = _staticFactors(1).Var.DataType
            _printHeight = CellWriter.CountObservations(_chartParams.PointLabelUpperVar, _checkCount)
        End If

        If _chartParams.InputType = 1 Then
            ' Multi-variable input lists its columns in record 1. NumVars receives how many were
            ' found, and _derivedFactors holds them from index 1.
            CellWriter.ReadVariables(_chartFields(1).Values(0), 0, 0, _chartParams.NumVars, _derivedFactors)
            ' With no variables, the caption 37 message is stored and control jumps to L4. L4
            ' restores the cursor and shows the message, but skips the page refresh at L2.
            If _chartParams.NumVars < 1 Then
                _errorMessage = _captions(37) ' "You must specify at least one variable"
                GoTo L4
            End If
        End If

        'get the number of Time series to be used for each time period
        _sortKey = 2
        ' Records 56 and 57 are parsed as lists 1 and 2. _groupIndices(k) then serves as the entry
        ' count of list k in _scatterIndexTable.
        ReDim _groupIndices(_sortKey)
        ReDim _scatterIndexTable(_sortKey, 1)
        CellWriter.ParseColumnList(1, _chartFields(56).Values(0), _groupIndices, _scatterIndexTable)
        CellWriter.ParseColumnList(2, _chartFields(57).Values(0), _groupIndices, _scatterIndexTable)
        ProgressReporter.DoEvents()

        'Set up the time period start and end
        _blockCount = SpecParser.ReadFirstValue(0, _chartFields(56).Values(0))
        _resultIndex = SpecParser.ReadFirstValue(0, _chartFields(57).Values(0))

        _scatterIndex = 0
        ' _scatterIndex becomes 1 as soon as any entry of either list is positive, and both loops
        ' stop. It stays 0 when every entry is 0 or less, or when both lists are empty.
        For _rulerCount = 1 To _sortKey
            For _plotSeriesCount = 1 To _groupIndices(_rulerCount)
                If _scatterIndexTable(_rulerCount, _plotSeriesCount) > 0 Then
                    _scatterIndex = 1
                    Exit For
                End If
            Next
            If _scatterIndex = 1 Then Exit For
        Next

        _chartNumbers(1) = 0
        _chartNumbers(2) = 0
        ' The label variable, when set, is appended after the data columns at NumVars + 1.
        ' _labelIndex ends as the last used slot of _derivedFactors.
        If _chartParams.LabelVar > 0 Then
            CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.LabelVar, _variableInfo)
            _labelIndex = _chartParams.NumVars + 1
            _blockStartIndex = _labelIndex
            ReDim Preserve _derivedFactors(_labelIndex)
            _derivedFactors(_labelIndex) = _primaryFactors(1)
        Else
            _labelIndex = _chartParams.NumVars
        End If
        ' Each GetVariableInfo call overwrites _variableInfo, so the last one read decides the
        ' format applied below. That is the upper point label if set, else the point label, else
        ' the label.
        If (_chartParams.PointLabelVar > 0 Or _chartParams.PointLabelUpperVar > 0) Then
            If (_chartParams.PointLabelVar > 0) Then
                CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.PointLabelVar, _variableInfo)
            End If
            If (_chartParams.PointLabelUpperVar > 0) Then
                CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.PointLabelUpperVar, _variableInfo)
            End If

            ' Point labels move the last slot to NumVars + 3, with _blockEndIndex one before it.
            ' For example, NumVars 4 gives _blockStartIndex 5 when a label variable exists,
            ' _blockEndIndex 6 and _blockFinalIndex 7. ReDim Preserve keeps the earlier factors,
            ' and slot 7 receives the point-label factor.
            _labelIndex = _chartParams.NumVars + 3
            _blockEndIndex = _labelIndex - 1

            _blockFinalIndex = _labelIndex
            ReDim Preserve _derivedFactors(_labelIndex)

            _derivedFactors(_labelIndex) = _dynamicFactors(1)
        End If

        ' Name and title arrays are sized to the last slot. Slot 0 holds the caption 3 header with
        ' an empty title.
        ReDim _blockNames(_labelIndex)
        ReDim _blockTitles(_labelIndex)
        _blockNames(0) = _captions(3)
        _blockTitles(0) = ""
        ReDim _primaryValues(_labelIndex)
        _loadPatternCount = 0
        _rowCount = 0
        ' For each slot the loop stores the formatted name and the Var, tracks the highest VarNo
        ' in _loadPatternCount, and keeps the largest observation count in _printPageCount.
        For _rawDataIndex = 1 To _labelIndex
            _blockNames(_rawDataIndex) = ColumnWriter.FormatFactor(_derivedFactors(_rawDataIndex), _scatterIndexCount, 0)
            _primaryValues(_rawDataIndex) = _derivedFactors(_rawDataIndex).Var
            If (_loadPatternCount < _derivedFactors(_rawDataIndex).Var.VarNo) Then _loadPatternCount = _derivedFactors(_rawDataIndex).Var.VarNo
            ' Among the data columns only, _rowCount becomes 1 when two neighbours differ in VarNo
            ' by more than 1. For example, 3, 4, 6 sets it, while 3, 4, 5 does not.
            If _rawDataIndex <= _chartParams.NumVars And _rawDataIndex > 1 Then
                If (Math.Abs((_derivedFactors(_rawDataIndex).Var.VarNo - _derivedFactors(_rawDataIndex - 1).Var.VarNo)) > 1) Then
                    _rowCount = 1
                End If
            End If
            _printFlag = CellWriter.CountObservations(_derivedFactors(_rawDataIndex).Var.VarNo, _checkCount)
            If _printFlag > _printPageCount Then _printPageCount = _printFlag
            ProgressReporter.DoEvents()
        Next
        ' Single-variable input takes its row count from the subgroup variable or the response
        ' variable, discarding the maximum found above.
        If _chartParams.InputType = 0 Then
            If _chartParams.SubgroupType = 0 Then
                _printPageCount = CellWriter.CountObservations(_chartParams.SubgroupVar, _checkCount)
            Else
                _printPageCount = CellWriter.CountObservations(_chartParams.RespVar, _checkCount)
            End If
        End If

        _checkCount = _printPageCount
        ' A single variable is treated like a non-contiguous set, so its caption is just its name.
        If (_chartParams.NumVars = 1) Then _rowCount = 1
        If _chartParams.InputType = 1 Then
            ' Non-contiguous columns are listed one by one, joined by entry 37148. Contiguous ones
            ' show only the first and last names joined by entry 1743, so columns 3, 4, 5 give the
            ' first name, the joiner and the third name.
            If _rowCount = 1 Then
                For _rawDataIndex = 1 To _chartParams.NumVars
                    _blockCaption = _blockCaption & _derivedFactors(_rawDataIndex).VarName
                    If _rawDataIndex < _chartParams.NumVars Then
                        _blockCaption = _blockCaption & StringTable.GetString(37148)
                    End If
                Next
            Else
                _blockCaption = _derivedFactors(1).VarName & StringTable.GetString(1743) & _derivedFactors(_chartParams.NumVars).VarName
            End If
        End If
        'so if label var or point label
        If (_chartParams.LabelVar > 0 Or _chartParams.PointLabelVar > 0) Then
            ' The last slot holds a label, so it is marked as text. It is given the resolved
            ' format only when that format is not empty.
            _primaryValues(_labelIndex).InternalType = FENBEFEN.Enums._InternalType.Text
            If (Len(_variableInfo.Format) > 0) Then
                _primaryValues(_labelIndex).Format = _variableInfo.Format
                _primaryValues(_labelIndex).formatflag = 1
            End If
        End If
        ' Rows run from 1 to the observation count found above, so a count of 0 gives RowStop 0.
        _chartParams.NumRows = _checkCount
        _chartParams.RowStart = 1
        _chartParams.RowStop = _chartParams.NumRows

        _iterationLimit = _chartFields(45).Values(0)
        ' Record 45 = 1 gives 0; any other value gives 2.
        If _iterationLimit = 1 Then _iterationLimit = 0 Else _iterationLimit = 2

        ' The document in _heightData is reset before rulers and the title block are built. The
        ' same document is handed to the settings report at the end.
        ReportPrinter.ResetDocument(_heightData)

        SetReportRulers()
        FillTitleBlock()
        ' _bayCount is 1 for this calculation and render, and is set to 2 before the second one.
        _bayCount = 1
        CalculateChartData()

        Cursor.Current = System.Windows.Forms.Cursors.Default

        ' CalculateChartData reports problems through _errorMessage. A non-empty message stops
        ' before this pass is rendered.
        If Len(_errorMessage) > 0 Then
            GoTo L4
        End If
        RenderReport()

        ' For the second pass, the row selection is reloaded from the alternate records (8, 9, 10,
        ' 164 and 221 to 224, or 246 to 250 when staged) and described again. All other settings
        ' keep their first-pass values.
        _blankText = ""

        _chartParams.CalcRows.Method = _chartFields(8).Values(0)
        _chartParams.CalcRows.FirstRow = MathHelper.ReadDouble(_chartFields(9).Values(0))
        _chartParams.CalcRows.LastRow = MathHelper.ReadDouble(_chartFields(10).Values(0))
        _chartParams.CalcRows.N = MathHelper.ReadDouble(_chartFields(164).Values(0))
        _chartParams.ChartRows.Method = _chartFields(8).Values(0)
        _chartParams.ChartRows.FirstRow = MathHelper.ReadDouble(_chartFields(9).Values(0))
        _chartParams.ChartRows.LastRow = MathHelper.ReadDouble(_chartFields(10).Values(0))
        _chartParams.ChartRows.N = MathHelper.ReadDouble(_chartFields(164).Values(0))

        If _chartParams.StageType = 0 Then
            If _chartParams.CalcRows.Method = 4 Then  '.KeepRows Then
                _chartParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, _chartFields(221).Values(0))
                ReDim _snowFactors(1)
                CellWriter.ReadVariables(_chartFields(221).Values(0), 0, 0, _qcNoteCount, _snowFactors)
                _subgroupSize = 0
                If _qcNoteCount > 0 Then
                    _chartParams.KeepRowsCalcOneVar = _snowFactors(1).Var.VarNo
                    _chartParams.KeepRowsCalcOneVarFormat = _snowFactors(1).Var.Format
                    _chartParams.KeepRowsCalcOneVarDataType = _snowFactors(1).Var.DataType
                    _subgroupSize = CellWriter.CountObservations(_chartParams.KeepRowsCalcOneVar, _checkCount)
                End If
                _chartParams.KeepRowsCalcOneVal = _chartFields(222).Values(0)
            End If

            If _chartParams.CalcRows.Method = 5 Then   '.RemoveRows Then
                _chartParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, _chartFields(223).Values(0))
                ReDim _thermalFactors(1)
                CellWriter.ReadVariables(_chartFields(223).Values(0), 0, 0, _qcExtraCount, _thermalFactors)
                _subgroupCount = 0
                If _qcExtraCount > 0 Then
                    _chartParams.RemoveRowsCalcOneVar = _thermalFactors(1).Var.VarNo
                    _chartParams.RemoveRowsCalcOneVarFormat = _thermalFactors(1).Var.Format
                    _chartParams.RemoveRowsCalcOneVarDataType = _thermalFactors(1).Var.DataType
                    _subgroupCount = CellWriter.CountObservations(_chartParams.RemoveRowsCalcOneVar, _checkCount)
                End If
                _chartParams.RemoveRowsCalcOneVal = _chartFields(224).Values(0)
            End If
            ' Multiple calibration with period used
            If _chartParams.InputType = 1 Then
                ' Unlike the first pass, these cases leave RowKeepMethod as it already was.
                Select Case _chartParams.CalcRows.Method
                    Case 0, 1, 2, 3
                    Case 4
                        _blankText = StringTable.GetString(920577) & _chartFields(221).Values(0) & StringTable.GetString(920592) & _chartFields(222).Values(0)
                    Case 5
                        _blankText = StringTable.GetString(920577) & _chartFields(223).Values(0) & StringTable.GetString(920609) & _chartFields(224).Values(0)
                End Select
            Else
                Select Case _chartParams.CalcRows.Method
                    Case 0
                        _blankText = StringTable.GetString(986919)
                    Case 1
                        _blankText = StringTable.GetString(986958) & _chartFields(9).Values(0) & StringTable.GetString(920361) & _chartFields(10).Values(0)
                    Case 2
                        _blankText = StringTable.GetString(987009) & _chartFields(164).Values(0) & StringTable.GetString(920730)
                    Case 3
                        _blankText = StringTable.GetString(987070) & _chartFields(164).Values(0) & StringTable.GetString(920730)
                    Case 4
                        _blankText = StringTable.GetString(920577) & _chartFields(221).Values(0) & StringTable.GetString(920592) & _chartFields(222).Values(0)
                    Case 5
                        _blankText = StringTable.GetString(920577) & _chartFields(223).Values(0) & StringTable.GetString(920609) & _chartFields(224).Values(0)
                End Select
            End If
        Else
            _chartParams.CalcRows.RowKeepMethod = _chartFields(246).Values(0)
            If (_chartParams.StagesSpecType = 0) Then  '.Variable Then
                ' The stage variable is read again from the same record 227 as in the first pass.
                _chartParams.StageVar = SpecParser.ReadFirstValue(0, _chartFields(227).Values(0))
                ReDim _seismicFactors(1)
                CellWriter.ReadVariables(_chartFields(227).Values(0), 0, 0, _qcFlagCount, _seismicFactors)
                _printDecimals = 0
                If _qcFlagCount > 0 Then
                    _chartParams.StageVar = _seismicFactors(1).Var.VarNo
                    _chartParams.StageVarFormat = _seismicFactors(1).Var.Format
                    _chartParams.StageVarDataType = _seismicFactors(1).Var.DataType
                    _printDecimals = CellWriter.CountObservations(_chartParams.StageVar, _checkCount)
                End If
                _chartParams.CalcRows.Method = 7
            Else
                _chartParams.CalcRows.Method = 6
            End If
            _blankText = StringTable.GetString(987129)
            If _chartParams.CalcRows.RowKeepMethod = 1 Then '.KeepByVal Then
                _chartParams.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, _chartFields(247).Values(0))
                ReDim _bucklingFactors(1)
                CellWriter.ReadVariables(_chartFields(247).Values(0), 0, 0, _qcSpare3Count, _bucklingFactors)
                _sigmaCount = 0
                If _qcSpare3Count > 0 Then
                    _chartParams.KeepRowsCalcMultVar = _bucklingFactors(1).Var.VarNo
                    _chartParams.KeepRowsCalcMultVarFormat = _bucklingFactors(1).Var.Format
                    _chartParams.KeepRowsCalcMultVarDataType = _bucklingFactors(1).Var.DataType
                    _sigmaCount = CellWriter.CountObservations(_chartParams.KeepRowsCalcMultVar, _checkCount)
                End If
                _chartParams.KeepRowsCalcMultVal = _chartFields(248).Values(0)
                _blankText = StringTable.GetString(920577) & _chartFields(247).Values(0) & StringTable.GetString(920592) & _chartFields(248).Values(0)
            End If
            If _chartParams.CalcRows.RowKeepMethod = 2 Then
                _chartParams.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, _chartFields(249).Values(0))
                ReDim _vibrationFactors(1)
                CellWriter.ReadVariables(_chartFields(249).Values(0), 0, 0, _qcSpare4Count, _vibrationFactors)
                _cpkCount = 0
                If _qcSpare4Count > 0 Then
                    _chartParams.RemoveRowsCalcMultVar = _vibrationFactors(1).Var.VarNo
                    _chartParams.RemoveRowsCalcMultVarFormat = _vibrationFactors(1).Var.Format
                    _chartParams.RemoveRowsCalcMultVarDataType = _vibrationFactors(1).Var.DataType
                    _cpkCount = CellWriter.CountObservations(_chartParams.RemoveRowsCalcMultVar, _checkCount)
                End If
                _chartParams.RemoveRowsCalcMultVal = _chartFields(250).Values(0)

                _blankText = StringTable.GetString(920577) & _chartFields(249).Values(0) & StringTable.GetString(920609) & _chartFields(250).Values(0)
            End If
        End If

        ' These are fixed values for the second calculation. The first-pass values were saved in
        ' _memberCount and _groupCount.
        _chartParams.FixedMeanInt = 1
        _loadCaseCount = 1
        _displayMode = 3
        _bayCount = 2

        CalculateChartData()
        If Len(_errorMessage) > 0 Then GoTo L4
        ' RecomputeSubgroupStats runs only in this pass, between the calculation and the render.
        RecomputeSubgroupStats()
        Call RenderReport()

        ' After both renders, the settings report is written through the panel form into the same
        ' document, and control then falls into L2.
        _panelForm.WriteProcSettingsReport(1, _heightData)
L2:
        ' The normal end and the error path through L3 both refresh the page display and restore
        ' the cursor here.
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

L3:
        Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()
        ' Resume clears the error and continues at L2, so the page is still refreshed after a
        ' failure.
        Resume L2

L4:
        Cursor.Current = System.Windows.Forms.Cursors.Default
        ' After the message the method reaches End Sub without refreshing the page.
        MsgBox(_errorMessage)

    End Sub
End Class
End Namespace
