' Builds an X-bar control chart report from saved dialog entries. BuildXbarChart copies settings
' from fixed positions of the entries array into _chartParams and other class fields. It resolves
' the analysis, label and point-label columns through CellWriter, then calls ComputeChartData
' twice: first with _keyIndex 1 and the row settings from entries 5–7 and 73, then with _keyIndex
' 2 and those from entries 9–11 and 74. Report sections are built after each pass. The other
' partial-class methods read these shared fields, so the fields must be set before each of those
' calls.
Namespace Reporting
Partial NotInheritable Class XbarChartBuilder5

    ''' <summary>
    ''' Every parameter is ByRef but is only stored or read. The entries and the form are kept in
    ''' _entryArray and _panelForm for the other partial-class methods, and procedureId selects the
    ''' strings loaded by InitializeStrings. Each setting comes from Values(0) of a fixed entry
    ''' index, so the index meanings must stay aligned with whatever fills the array.
    ''' </summary>
    Friend Sub BuildXbarChart(ByRef procedureId As Integer, ByRef entries() As ReportTypes.CellRecord, ByRef panelForm As FENBEFEN.PanelFrm)

        _entryArray = entries
        _panelForm = panelForm
        ' Plot info, the title ruler, the chart parameters and a single plot source are reset
        ' before anything is read, so values from an earlier report are not carried into this one.
        FitArrayHelper.InitializePlotInfo(_scatPlotInfo)
        ReportPrinter.InitializeRuler(_heInfo.TitleRuler)

        XbarLimitCalculator.InitializeParams(_chartParams)
        Dim sourceCount As Integer = 1
        FitArrayHelper.InitializePlotSources(sourceCount, _scatterPlots)

        ' The wait cursor set here is put back to Default on each exit path: at L2, in L3 and in
        ' L4.
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        _chartParams.Program = 1
        ReDim _namesA(2)
        ' Error trapping starts only here, so a runtime error in the lines above is not routed to
        ' L3. From here on, any runtime error jumps to L3.
        On Error GoTo L3
        _labelCount = 1
        _labelText = ""
        ValueTools.InitializeStrings(procedureId, _stringItems)

        ' ChartType is fixed at 0, so the X column branch further down (ChartType <> 2) always
        ' runs in this method.
        _chartParams.ChartType = 0

        ' In the first pass, entries 5, 6, 7 and 73 feed both CalcRows and ChartRows, so both
        ' start out identical.
        _chartParams.CalcRows.rowList = _entryArray(75).Values(0)
        _chartParams.CalcRows.Method = _entryArray(5).Values(0)
        _chartParams.CalcRows.FirstRow = MathHelper.ReadDouble(_entryArray(6).Values(0))
        _chartParams.CalcRows.LastRow = MathHelper.ReadDouble(_entryArray(7).Values(0))
        _chartParams.CalcRows.N = MathHelper.ReadDouble(_entryArray(73).Values(0))
        _chartParams.ChartRows.Method = _entryArray(5).Values(0)
        _chartParams.ChartRows.FirstRow = MathHelper.ReadDouble(_entryArray(6).Values(0))
        _chartParams.ChartRows.LastRow = MathHelper.ReadDouble(_entryArray(7).Values(0))
        _chartParams.ChartRows.N = MathHelper.ReadDouble(_entryArray(73).Values(0))
        _chartParams.ReportSubTitle = _entryArray(36).Values(0)
        _chartParams.PlotSubtitle = _entryArray(37).Values(0)

        _rowCount = CellWriter.GetCount()

        'Stage type
        _chartParams.StageType = _entryArray(239).Values(0)
        _chartParams.StagesSpecType = _entryArray(240).Values(0)

        ' StageType 0 means a single stage, where rows are filtered by the one-variable keep
        ' (Method 4) or remove (Method 5) entries. Any other value is staged: CalcRows.Method is
        ' overwritten with 7 when a stage variable is specified, or with 6 otherwise, while
        ' ChartRows.Method keeps the raw entry value.
        If _chartParams.StageType = 0 Then
            'One Variable
            If _chartParams.CalcRows.Method = 4 Then
                ' ReadFirstValue gives a provisional variable number from the spec text. It is
                ' replaced by the resolved VarNo only when ReadVariables finds at least one
                ' column; with no match the parsed value stays.
                _chartParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, _entryArray(217).Values(0))
                ' The collection is resized to hold slot 1 before ReadVariables fills it, and only
                ' element 1 is read afterwards.
                ReDim _factorCollectionA(1)
                CellWriter.ReadVariables(_entryArray(217).Values(0), 0, 0, _countI, _factorCollectionA)
                _countA = 0
                If _countI > 0 Then
                    _chartParams.KeepRowsCalcOneVar = _factorCollectionA(1).Var.VarNo
                    _chartParams.KeepRowsCalcOneVarFormat = _factorCollectionA(1).Var.Format
                    _chartParams.KeepRowsCalcOneVarDataType = _factorCollectionA(1).Var.DataType
                    ' _countA receives the observation count of the filter column and stays 0 when
                    ' no column was resolved.
                    _countA = CellWriter.CountObservations(_chartParams.KeepRowsCalcOneVar, _rowCount)
                End If
                _chartParams.KeepRowsCalcOneVal = _entryArray(218).Values(0)
            End If

            If _chartParams.CalcRows.Method = 5 Then
                _chartParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, _entryArray(219).Values(0))
                ReDim _factorCollectionB(1)
                CellWriter.ReadVariables(_entryArray(219).Values(0), 0, 0, _countJ, _factorCollectionB)
                _countB = 0
                If _countJ > 0 Then
                    _chartParams.RemoveRowsCalcOneVar = _factorCollectionB(1).Var.VarNo
                    _chartParams.RemoveRowsCalcOneVarFormat = _factorCollectionB(1).Var.Format
                    _chartParams.RemoveRowsCalcOneVarDataType = _factorCollectionB(1).Var.DataType
                    _countB = CellWriter.CountObservations(_chartParams.RemoveRowsCalcOneVar, _rowCount)
                End If
                _chartParams.RemoveRowsCalcOneVal = _entryArray(220).Values(0)
            End If

            ' Both filter methods set RowKeepMethod to 1. They build _selectedName from a prefix
            ' string, the variable text, a keep or remove connector string and the value text.
            ' Other methods leave _selectedName unchanged.
            Select Case _chartParams.CalcRows.Method
                Case 4
                    _chartParams.CalcRows.RowKeepMethod = 1
                    _selectedName = StringTable.GetString(920577) & _entryArray(217).Values(0) & StringTable.GetString(920592) & _entryArray(218).Values(0)
                Case 5
                    _chartParams.CalcRows.RowKeepMethod = 1
                    _selectedName = StringTable.GetString(920577) & _entryArray(219).Values(0) & StringTable.GetString(920609) & _entryArray(220).Values(0)
                Case Else
            End Select
        Else
            ' In staged mode the filter choice comes from entry 241. A value of 1 keeps rows by
            ' entries 242/243, 2 removes rows by entries 244/245, and any other value skips both
            ' blocks below.
            _chartParams.CalcRows.RowKeepMethod = _entryArray(241).Values(0)
            'One Variable
            If _chartParams.StagesSpecType = 0 Then
                _chartParams.StageVar = SpecParser.ReadFirstValue(0, _entryArray(227).Values(0))
                ReDim _factorCollectionI(1)
                CellWriter.ReadVariables(_entryArray(227).Values(0), 0, 0, _rowOffset, _factorCollectionI)
                _selectedIndex = 0
                If _rowOffset > 0 Then
                    _chartParams.StageVar = _factorCollectionI(1).Var.VarNo
                    _chartParams.StageVarFormat = _factorCollectionI(1).Var.Format
                    _chartParams.StageVarDataType = _factorCollectionI(1).Var.DataType
                    _selectedIndex = CellWriter.CountObservations(_chartParams.StageVar, _rowCount)
                End If
                _chartParams.CalcRows.Method = 7
            Else
                _chartParams.CalcRows.Method = 6
            End If

            ' The staged caption is set first and is replaced only if one of the keep or remove
            ' blocks below runs.
            _selectedName = StringTable.GetString(1175255)

            If _chartParams.CalcRows.RowKeepMethod = 1 Then
                _chartParams.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, _entryArray(242).Values(0))
                ReDim _factorCollectionE(1)
                CellWriter.ReadVariables(_entryArray(242).Values(0), 0, 0, _countM, _factorCollectionE)
                _countE = 0
                If _countM > 0 Then
                    _chartParams.KeepRowsCalcMultVar = _factorCollectionE(1).Var.VarNo
                    _chartParams.KeepRowsCalcMultVarFormat = _factorCollectionE(1).Var.Format
                    _chartParams.KeepRowsCalcMultVarDataType = _factorCollectionE(1).Var.DataType
                    _countE = CellWriter.CountObservations(_chartParams.KeepRowsCalcMultVar, _rowCount)
                End If
                _chartParams.KeepRowsCalcMultVal = _entryArray(243).Values(0)
                _selectedName = StringTable.GetString(920577) & _entryArray(242).Values(0) & StringTable.GetString(920592) & _entryArray(243).Values(0)
            End If

            If _chartParams.CalcRows.RowKeepMethod = 2 Then
                _chartParams.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, _entryArray(244).Values(0))
                ReDim _factorCollectionF(1)
                CellWriter.ReadVariables(_entryArray(244).Values(0), 0, 0, _countN, _factorCollectionF)
                _countF = 0
                If _countN > 0 Then
                    _chartParams.RemoveRowsCalcMultVar = _factorCollectionF(1).Var.VarNo
                    _chartParams.RemoveRowsCalcMultVarFormat = _factorCollectionF(1).Var.Format
                    _chartParams.RemoveRowsCalcMultVarDataType = _factorCollectionF(1).Var.DataType
                    _countF = CellWriter.CountObservations(_chartParams.RemoveRowsCalcMultVar, _rowCount)
                End If
                _chartParams.RemoveRowsCalcMultVal = _entryArray(245).Values(0)
                _selectedName = StringTable.GetString(920577) & _entryArray(244).Values(0) & StringTable.GetString(920609) & _entryArray(245).Values(0)
            End If
        End If

        ' A multiplier of exactly 0 turns its flag off, and any other value leaves the flag at 1.
        ' If entry 13 reads as 3 and entry 14 as 0, PrimaryFlag ends 1 and SecondaryFlag ends 0.
        _chartParams.PrimaryMult = MathHelper.ReadDouble(_entryArray(13).Values(0))
        _chartParams.SecondaryMult = MathHelper.ReadDouble(_entryArray(14).Values(0))

        _chartParams.PrimaryFlag = 1
        _chartParams.SecondaryFlag = 1
        If _chartParams.PrimaryMult = 0# Then _chartParams.PrimaryFlag = 0
        If _chartParams.SecondaryMult = 0# Then _chartParams.SecondaryFlag = 0

        _opacityValue = MathHelper.ReadDouble(_entryArray(30).Values(0))

        ' For each specification limit, ParseSampleText fills both a presence flag and a value:
        ' the lower limit from entry 31 and the upper from entry 32.
        ControlChartRules.ParseSampleText(_entryArray(31).Values(0), _chartParams.LowerSpecFlag, _chartParams.LowerSpec)
        ControlChartRules.ParseSampleText(_entryArray(32).Values(0), _chartParams.UpperSpecFlag, _chartParams.UpperSpec)

        '*************** GET COLUMN *****************
        ProgressReporter.DoEvents()

        ' Single-stage charts read one fixed mean from entries 33 to 35. Staged charts read fixed
        ' means per stage, starting at stage 1, into _valuesF. Either way FixedMeanInt comes back
        ' set.
        If _chartParams.StageType = 0 Then
            ChartCalculator.ReadFixedMean(33, 34, 35, _chartParams.FixedMeanInt, _chartParams.fixedxbar, _entryArray)
        Else
            Const firstStage As Short = 1
            ChartCalculator.ReadStageFixedMeans(firstStage, 33, 34, 35, _chartParams.FixedMeanInt, _valuesF, _
                                                _rowCount, _sortKeyA, _entryArray)
        End If
        ' _sortKeyB keeps the FixedMeanInt read here, because the second pass forces FixedMeanInt
        ' to 1 before recomputing.
        _sortKeyB = _chartParams.FixedMeanInt

        ' Entry 46 is the count of trailing "0" characters. A value of 2 gives "#########", then
        ' string 248804, then "00". Zero or less uses string 5586 after the nine "#" instead,
        ' which also keeps New String from receiving a negative count.
        _bandCount = MathHelper.ReadDouble(_entryArray(46).Values(0))
        If (_bandCount > 0) Then
            _chartParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, _bandCount)
        Else
            _chartParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(5586)
        End If
        _bandIndex = MathHelper.ReadDouble(_entryArray(29).Values(0))
        ' These display switches are turned on unconditionally; only ShowXBARplot below is taken
        ' from the entries.
        _chartParams.ShowMean = 1
        _chartParams.showtrend = 1
        _chartParams.showspecs = 1
        _chartParams.showzones = 1
        _chartParams.UseRuns = 1
        _chartParams.Showruns = 1
        _sectionCount = _entryArray(61).Values(0)
        _sectionIndex = _entryArray(40).Values(0)
        _chartParams.ShowXBARplot = _entryArray(62).Values(0)

        ' _bandCount is reused as a counter here. The loop stores -3.5, -2.5, …, 3.5 into
        ' _valuesE(1) through _valuesE(8), so _bandCount ends at 8 before ReadVariables overwrites
        ' it below.
        _bandCount = 0
        For _axisMaximum = -3.5 To 3.5 Step 1.0#
            _bandCount = _bandCount + 1
            _valuesE(_bandCount) = _axisMaximum
        Next

        _axisMinimum = 6.28318530717958
        ' _endIndex from entry 38 is passed to FormatFactor when column names are built. _factorsA
        ' starts with slots up to 3, and _factorsB with slot 1.
        _endIndex = _entryArray(38).Values(0)
        ReDim _factorsA(3)
        ReDim _factorsB(1)

        'Get the X Column
        _chartParams.NumVars = 0
        ' Each CountObservations call below takes the current _rowCount and replaces it, so the
        ' analysis columns determine the final NumRows.
        _rowCount = CellWriter.GetCount()
        ProgressReporter.DoEvents()
        ' Entry 1 supplies the first analysis column. When found, NumVars becomes 1 and its VarNo
        ' is kept in _columnCount. A zero _columnCount aborts through L4 with message 923228.
        If _chartParams.ChartType <> 2 Then
            CellWriter.ReadVariables(_entryArray(1).Values(0), 0, 0, _bandCount, _factorsB)
            If (_bandCount >= 1) Then
                _chartParams.NumVars = 1
                _factorsA(1) = _factorsB(1)
                _columnCount = _factorsA(1).Var.VarNo
                _rowCount = CellWriter.CountObservations(_columnCount, _rowCount)
                ProgressReporter.DoEvents()
            End If
            If (_columnCount = 0) Then
                _errorMessage = StringTable.GetString(923228)
                GoTo L4
            End If
        End If

        ' Entry 2 supplies the next analysis column, stored at index NumVars. A zero _dimensionSix
        ' aborts with message 923307. With a column from entry 1 as well, NumVars ends at 2.
        CellWriter.ReadVariables(_entryArray(2).Values(0), 0, 0, _bandCount, _factorsB)
        If (_bandCount >= 1) Then
            _chartParams.NumVars = _chartParams.NumVars + 1
            _factorsA(_chartParams.NumVars) = _factorsB(1)
            _dimensionSix = _factorsA(_chartParams.NumVars).Var.VarNo
            _rowCount = CellWriter.CountObservations(_dimensionSix, _rowCount)
            ProgressReporter.DoEvents()
        End If
        If (_dimensionSix = 0) Then
            _errorMessage = StringTable.GetString(923307)
            GoTo L4
        End If

        'Get the Label Column
        CellWriter.ReadVariables(_entryArray(3).Values(0), 0, 0, _dimensionFive, _factorsB)
        ' The label column's number, format and data type go into the LabelVar fields. Its count
        ' goes to _startIndex, leaving _rowCount untouched. _factorsB(1) still holds this label
        ' factor when it is copied into _factorsA below.
        If _dimensionFive > 0 Then
            _chartParams.LabelVar = _factorsB(1).Var.VarNo
            _chartParams.LabelVarFormat = _factorsB(1).Var.Format
            _chartParams.LabelVarDataType = _factorsB(1).Var.DataType
            _startIndex = CellWriter.CountObservations(_chartParams.LabelVar, _rowCount)
            ProgressReporter.DoEvents()
        End If

        ' Point labels follow the same provisional-then-resolved pattern. They use their own
        ' collection so the label factor in _factorsB is not overwritten.
        _chartParams.PointLabelVar = SpecParser.ReadFirstValue(0, _entryArray(228).Values(0))
        'Get the Label Column
        ReDim _factorCollectionJ(1)
        CellWriter.ReadVariables(_entryArray(228).Values(0), 0, 0, _sortKeyC, _factorCollectionJ)
        _sortKeyD = 0
        If _sortKeyC > 0 Then
            _chartParams.PointLabelVar = _factorCollectionJ(1).Var.VarNo
            _chartParams.PointLabelVarFormat = _factorCollectionJ(1).Var.Format
            _chartParams.PointLabelVarDataType = _factorCollectionJ(1).Var.DataType
            _sortKeyD = CellWriter.CountObservations(_chartParams.PointLabelVar, _rowCount)
        End If

        If _chartParams.NumVars < 1 Then
            _errorMessage = StringTable.GetString(809182)
            GoTo L4
        End If

        ' One hierarchy group is prepared. The loop below treats _orderArray(g) as the number of
        ' entries in row g of _matrixIndices, both filled by ParseColumnList from entry 72.
        _dimensionFour = 1
        ReDim _orderArray(_dimensionFour)
        ReDim _matrixIndices(_dimensionFour, 1)

        'Get variables in Hierarchy control
        CellWriter.ParseColumnList(1, _entryArray(72).Values(0), _orderArray, _matrixIndices)
        _dimensionThree = SpecParser.ReadFirstValue(0, _entryArray(72).Values(0))

        ' _dimensionTwo becomes 1 as soon as any hierarchy entry is positive, and both loops exit
        ' early. It stays 0 for an empty or all-zero list, and is passed to ReserveSectionSlots
        ' after each pass.
        _dimensionTwo = 0
        For _dimensionOne = 1 To _dimensionFour
            For _flagTen = 1 To _orderArray(_dimensionOne)
                If (_matrixIndices(_dimensionOne, _flagTen) > 0) Then
                    _dimensionTwo = 1
                    Exit For
                End If
            Next
            If _dimensionTwo = 1 Then Exit For
        Next

        ' The label column takes slot NumVars+1 and the point-label column takes slot NumVars+2,
        ' with _flagEight as the last slot used. With two analysis columns and both labels,
        ' _flagEight is 4, _cycleIndex is 3 and _cycleCount is 4. Without a label column the point
        ' label still goes to NumVars+2, and slot NumVars+1 is not filled here.
        _chartRowLimit = 0
        If _chartParams.LabelVar > 0 Then
            _flagEight = _chartParams.NumVars + 1
            _cycleIndex = _flagEight
            ReDim Preserve _factorsA(_flagEight)
            _factorsA(_flagEight) = _factorsB(1)
        Else
            _flagEight = _chartParams.NumVars
        End If

        If _chartParams.PointLabelVar > 0 Then
            CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _
                                       _chartParams.PointLabelVar, _varInfo)
            _flagEight = _chartParams.NumVars + 2
            _cycleCount = _flagEight
            ReDim Preserve _factorsA(_flagEight)
            _factorsA(_flagEight) = _factorCollectionJ(1)
        End If

        ' _namesB, _keysA and _valueItems are sized to _flagEight. Index 0 holds a fixed leading
        ' name and an empty key, and indices 1 to _flagEight mirror _factorsA.
        ReDim _namesB(_flagEight)
        ReDim _keysA(_flagEight)
        _namesB(0) = StringTable.GetString(878864)
        _keysA(0) = ""
        ReDim _valueItems(_flagEight)
        ' Get variables in the control
        _flagSeven = 0

        _flagSix = 0
        ' For each factor the loop stores its formatted name and variable record and tracks the
        ' highest VarNo in _flagSeven. It sets _flagSix to 1 when two neighbouring analysis
        ' columns are not adjacent: VarNo 3 then 5 differ by 2 and give 1, while 3 then 4 leave 0.
        ' Label slots beyond NumVars are not checked.
        For _bandCount = 1 To _flagEight
            _namesB(_bandCount) = ColumnWriter.FormatFactor(_factorsA(_bandCount), _endIndex, 0)
            _valueItems(_bandCount) = _factorsA(_bandCount).Var
            If (_flagSeven < _factorsA(_bandCount).Var.VarNo) Then _flagSeven = _factorsA(_bandCount).Var.VarNo
            If (_bandCount <= _chartParams.NumVars And _bandCount > 1) Then
                If (Math.Abs(_factorsA(_bandCount).Var.VarNo - _factorsA(_bandCount - 1).Var.VarNo) > 1) Then
                    _flagSix = 1
                End If
            End If
        Next

        '***** GET COLUMNS IN COMPLEX VARIABLES BUFFER ******
        ProgressReporter.DoEvents()

        ' Label and point-label records are forced to Text. A non-empty column format is copied
        ' and formatflag is set; otherwise the record keeps the format it came with.
        If _chartParams.LabelVar > 0 Then
            CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.LabelVar, _varInfo)
            _valueItems(_cycleIndex).InternalType = FENBEFEN.Enums._InternalType.Text
            If Len(_varInfo.Format) > 0 Then
                _valueItems(_cycleIndex).Format = _varInfo.Format
                _valueItems(_cycleIndex).formatflag = 1
            End If
        End If

        If _chartParams.PointLabelVar > 0 Then
            CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.PointLabelVar, _varInfo)
            _valueItems(_cycleCount).InternalType = FENBEFEN.Enums._InternalType.Text
            If Len(_varInfo.Format) > 0 Then
                _valueItems(_cycleCount).Format = _varInfo.Format
                _valueItems(_cycleCount).formatflag = 1
            End If
        End If

        '**********************************************
        _chartParams.NumRows = _rowCount
        ' NumRows takes the _rowCount produced by the last CountObservations on the analysis
        ' columns, and the chart covers rows 1 to NumRows.
        _chartParams.RowStart = 1
        _chartParams.RowStop = _chartParams.NumRows
        ' An entry 39 value of 1 maps to _flagFive 0, and any other value maps to 2.
        _flagFive = _entryArray(39).Values(0)
        If _flagFive = 1 Then
            _flagFive = 0
        Else
            _flagFive = 2
        End If
        ' The document, rulers and title are set up before the first ComputeChartData runs with
        ' _keyIndex 1. A non-empty _errorMessage afterwards stops at L4 before any sections are
        ' built.
        ReportPrinter.ResetDocument(_heInfo)
        InitRulers()
        SetReportTitle()
        _keyIndex = 1
        ComputeChartData()

        If Len(_errorMessage) > 0 Then GoTo L4

        ' _flagThree is set only before this first BuildReportSections; the second pass sets only
        ' _flagFour.
        _flagFour = 1
        _flagThree = 1
        BuildReportSections()
        ReportPrinter.ReserveSectionSlots(_dimensionTwo, _flagTwo, _sectionLists, _stringItems)

        ' The caption is cleared so that a second pass without row filtering does not reuse the
        ' first pass's text.
        _selectedName = ""
        'Get Rows
        _chartParams.CalcRows.Method = _entryArray(9).Values(0)
        _chartParams.CalcRows.FirstRow = MathHelper.ReadDouble(_entryArray(10).Values(0))
        _chartParams.CalcRows.LastRow = MathHelper.ReadDouble(_entryArray(11).Values(0))
        _chartParams.CalcRows.N = MathHelper.ReadDouble(_entryArray(74).Values(0))
        _chartParams.ChartRows.Method = _entryArray(9).Values(0)
        _chartParams.ChartRows.FirstRow = MathHelper.ReadDouble(_entryArray(10).Values(0))
        _chartParams.ChartRows.LastRow = MathHelper.ReadDouble(_entryArray(11).Values(0))
        _chartParams.ChartRows.N = MathHelper.ReadDouble(_entryArray(74).Values(0))

        ' Unlike the first pass, this single-stage branch does not set RowKeepMethod, so whatever
        ' the first pass left stays in _chartParams.
        If _chartParams.StageType = 0 Then
            'One Range
            If _chartParams.CalcRows.Method = 4 Then
                _chartParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, _entryArray(221).Values(0))
                ReDim _factorCollectionA(1)
                CellWriter.ReadVariables(_entryArray(221).Values(0), 0, 0, _countI, _factorCollectionA)
                _countA = 0
                If _countI > 0 Then
                    _chartParams.KeepRowsCalcOneVar = _factorCollectionA(1).Var.VarNo
                    _chartParams.KeepRowsCalcOneVarFormat = _factorCollectionA(1).Var.Format
                    _chartParams.KeepRowsCalcOneVarDataType = _factorCollectionA(1).Var.DataType
                    _countA = CellWriter.CountObservations(_chartParams.KeepRowsCalcOneVar, _rowCount)
                End If
                _chartParams.KeepRowsCalcOneVal = _entryArray(222).Values(0)
            End If

            If _chartParams.CalcRows.Method = 5 Then
                _chartParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, _entryArray(223).Values(0))
                ReDim _factorCollectionB(1)
                CellWriter.ReadVariables(_entryArray(223).Values(0), 0, 0, _countJ, _factorCollectionB)
                _countB = 0
                If _countJ > 0 Then
                    _chartParams.RemoveRowsCalcOneVar = _factorCollectionB(1).Var.VarNo
                    _chartParams.RemoveRowsCalcOneVarFormat = _factorCollectionB(1).Var.Format
                    _chartParams.RemoveRowsCalcOneVarDataType = _factorCollectionB(1).Var.DataType
                    _countB = CellWriter.CountObservations(_chartParams.RemoveRowsCalcOneVar, _rowCount)
                End If
                _chartParams.RemoveRowsCalcOneVal = _entryArray(224).Values(0)
            End If

            Select Case _chartParams.CalcRows.Method
                Case 4
                    _selectedName = StringTable.GetString(920577) & _entryArray(221).Values(0) & StringTable.GetString(920592) & _entryArray(222).Values(0)
                Case 5
                    _selectedName = StringTable.GetString(920577) & _entryArray(223).Values(0) & StringTable.GetString(920609) & _entryArray(224).Values(0)
                Case Else
            End Select
        Else
            ' The staged keep/remove choice now comes from entry 246. The stage variable is still
            ' read from entry 227, as in the first pass.
            _chartParams.CalcRows.RowKeepMethod = _entryArray(246).Values(0)

            'One Variable
            If _chartParams.StagesSpecType = 0 Then
                _chartParams.StageVar = SpecParser.ReadFirstValue(0, _entryArray(227).Values(0))
                ReDim _factorCollectionI(1)
                CellWriter.ReadVariables(_entryArray(227).Values(0), 0, 0, _rowOffset, _factorCollectionI)
                _selectedIndex = 0
                If _rowOffset > 0 Then
                    _chartParams.StageVar = _factorCollectionI(1).Var.VarNo
                    _chartParams.StageVarFormat = _factorCollectionI(1).Var.Format
                    _chartParams.StageVarDataType = _factorCollectionI(1).Var.DataType
                    _selectedIndex = CellWriter.CountObservations(_chartParams.StageVar, _rowCount)
                End If
                _chartParams.CalcRows.Method = 7
            Else
                _chartParams.CalcRows.Method = 6
            End If
            _selectedName = StringTable.GetString(1175255)
            If _chartParams.CalcRows.RowKeepMethod = 1 Then
                'Multiple Values
                _chartParams.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, _entryArray(247).Values(0))
                ReDim _factorCollectionE(1)
                CellWriter.ReadVariables(_entryArray(247).Values(0), 0, 0, _countM, _factorCollectionE)
                _countE = 0
                If _countM > 0 Then
                    _chartParams.KeepRowsCalcMultVar = _factorCollectionE(1).Var.VarNo
                    _chartParams.KeepRowsCalcMultVarFormat = _factorCollectionE(1).Var.Format
                    _chartParams.KeepRowsCalcMultVarDataType = _factorCollectionE(1).Var.DataType
                    _countE = CellWriter.CountObservations(_chartParams.KeepRowsCalcMultVar, _rowCount)
                End If
                _chartParams.KeepRowsCalcMultVal = _entryArray(248).Values(0)
                _selectedName = StringTable.GetString(920577) & _entryArray(247).Values(0) & StringTable.GetString(920592) & _entryArray(248).Values(0)
            End If

            If _chartParams.CalcRows.RowKeepMethod = 2 Then
                _chartParams.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, _entryArray(249).Values(0))
                ReDim _factorCollectionF(1)
                CellWriter.ReadVariables(_entryArray(249).Values(0), 0, 0, _countN, _factorCollectionF)
                _countF = 0
                If _countN > 0 Then
                    _chartParams.RemoveRowsCalcMultVar = _factorCollectionF(1).Var.VarNo
                    _chartParams.RemoveRowsCalcMultVarFormat = _factorCollectionF(1).Var.Format
                    _chartParams.RemoveRowsCalcMultVarDataType = _factorCollectionF(1).Var.DataType
                    _countF = CellWriter.CountObservations(_chartParams.RemoveRowsCalcMultVar, _rowCount)
                End If
                _chartParams.RemoveRowsCalcMultVal = _entryArray(250).Values(0)
                _selectedName = StringTable.GetString(920577) & _entryArray(249).Values(0) & StringTable.GetString(920609) & _entryArray(250).Values(0)
            End If
        End If

        ' FixedMeanInt is forced to 1 for the second pass; the value read from entries 33 to 35
        ' survives only in _sortKeyB.
        _chartParams.FixedMeanInt = 1

        ' The second computation uses _keyIndex 2. On success the X-bar values, notes and plot are
        ' refreshed and the sections are rebuilt before the settings report is written to the
        ' panel form.
        _keyIndex = 2
        ComputeChartData()

        If Len(_errorMessage) > 0 Then GoTo L4

        _flagFour = 1
        RefreshXbarValues()
        UpdateNotesAndPlot()
        BuildReportSections()
        ReportPrinter.ReserveSectionSlots(_dimensionTwo, _flagTwo, _sectionLists, _stringItems)
        ' WriteProcSettingsReport is reached only when both passes succeed.
        _panelForm.WriteProcSettingsReport(1, _heInfo)
' L2 is reached after success and after Resume from L3. It refreshes the page display and restores
' the cursor.
L2:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
' Resume L2 clears the error and continues at L2, so the page is still refreshed after a fatal
' error.
L3:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume L2
' Validation failures arrive here with _errorMessage set. This path shows the message and ends
' without the page refresh done at L2.
L4:
        Cursor.Current = Cursors.Default
        MsgBox(_errorMessage)

    End Sub

End Class
End Namespace
