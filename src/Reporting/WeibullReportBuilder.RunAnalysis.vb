' Builds a Weibull analysis report from a panel's settings array: it reads the options into the
' shared data set and fields, loads the data, fits the model for each group and writes report
' sections and plots. The settings drive it in one of two modes. A single estimation method can be
' chosen, which gets the full report and plots. Otherwise every flagged method is fitted per group
' and gets a failure section each. The fields set here feed the other members of the partial class
' (InitializeRulers, LoadInputs, the writers and plot builders), so the order of the steps
' matters. Setting errors end the run with a message box, and runtime errors end it through the
' fatal-error path.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
Partial Friend NotInheritable Class WeibullReportBuilder
#Region "Methods"

    ''' <summary>
    ''' Every value is read from specs by fixed index through element zero of Values, so each index
    ''' used below must be present in the array. procedureId only selects the label set loaded into
    ''' _labels.
    ''' </summary>
    Friend Sub RunAnalysis( _
        ByRef procedureId As Integer, _
        ByRef specs As ReportTypes.CellRecord(), _
        ByRef form As FENBEFEN.PanelFrm _
    )
        ' Later members of the class use these two fields, so they must be set before anything
        ' else runs.
        _plotSpecs = specs
        _panelForm = form
        ReportPrinter.InitializeRuler(_heSection.TitleRuler)
        PlotCanvas.ResetLinePlotParms(_linePlotParms)
        ' _maxIndex sizes every per-method array, so index 1 to 8 is the estimation method number
        ' used throughout.
        _maxIndex = 8
        ReDim _activeFlags(_maxIndex)
        ReDim _rowCells(6)
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ReDim _covariateNames(2)
        ' From here on, any runtime error jumps to L1. Errors raised by the setup calls above are
        ' not routed there.
        On Error GoTo L1
        ' _labels supplies the error texts (22, 23) and the progress notes (33, 46, 53) used
        ' further down.
        ValueTools.LoadLabels(procedureId, _labels)
        _limitCounter = 0
        _mleStorageRow = 0
        _boundsStorageRow = 0
        _variableCount = 0
        _iterationCount = 0

        'Percentiles
        _dataSet.PercentileCount = StringSplitter.ParseNumberList(1, CStr(_plotSpecs(10).Values(0)), _dataSet.Percentiles, 1.0E-300, 100)
        ' Percent values are turned into fractions, e.g. a list of "10 50" gives 0.1 and 0.5. The
        ' parse is bounded by 1.0E-300 and 100, and it returns the count that limits this loop.
        For _rowIndex2 = 1 To _dataSet.PercentileCount
            _dataSet.Percentiles(_rowIndex2) = _dataSet.Percentiles(_rowIndex2) / 100
        Next

        'Probabilities
        _dataSet.ProbabilityCount = StringSplitter.ParseNumberList(1, CStr(_plotSpecs(35).Values(0)), _dataSet.Probabilities, 1.0E-300, 100)
        ' No more than four probabilities are kept. A fifth parsed value stays in the array but is
        ' past the count.
        If _dataSet.ProbabilityCount > 4 Then
            _dataSet.ProbabilityCount = 4
        End If
        For _rowIndex2 = 1 To _dataSet.ProbabilityCount
            _dataSet.Probabilities(_rowIndex2) = _dataSet.Probabilities(_rowIndex2) / 100
        Next

        'Estimation methods to run
        _activeFlags(1) = CInt(_plotSpecs(178).Values(0))
        _activeFlags(2) = CInt(_plotSpecs(179).Values(0))
        _activeFlags(3) = CInt(_plotSpecs(180).Values(0))
        _activeFlags(4) = CInt(_plotSpecs(174).Values(0))
        _activeFlags(5) = CInt(_plotSpecs(175).Values(0))
        _activeFlags(6) = CInt(_plotSpecs(177).Values(0))
        _activeFlags(7) = CInt(_plotSpecs(176).Values(0))
        _activeFlags(8) = CInt(_plotSpecs(181).Values(0))

        ' Spec 160 picks one method and maps it to a different method number. For example, choice
        ' 1 runs method 4 and choice 5 runs method 1. Choices 1 to 4 and 8 use one title string,
        ' and choices 5 to 7 use another.
        _currentRow = CInt(_plotSpecs(160).Values(0))
        Select Case _currentRow
            Case 1
                _rowCount = 0
                _dataSet.EstimationMethod = 4
                _reportTitle = StringTable.GetString(105128)
            Case 2
                _rowCount = 0
                _dataSet.EstimationMethod = 5
                _reportTitle = StringTable.GetString(105128)
            Case 3
                _rowCount = 0
                _dataSet.EstimationMethod = 7
                _reportTitle = StringTable.GetString(105128)
            Case 4
                _rowCount = 0
                _dataSet.EstimationMethod = 6
                _reportTitle = StringTable.GetString(105128)
            Case 5
                _rowCount = 0
                _dataSet.EstimationMethod = 1
                _reportTitle = StringTable.GetString(25297)
            Case 6
                _rowCount = 0
                _dataSet.EstimationMethod = 2
                _reportTitle = StringTable.GetString(25297)
            Case 7
                _rowCount = 0
                _dataSet.EstimationMethod = 3
                _reportTitle = StringTable.GetString(25297)
            Case 8
                _rowCount = 0
                _dataSet.EstimationMethod = 8
                _reportTitle = StringTable.GetString(105128)
            Case Else
                ' Any other value sets _rowCount to 1. That selects the branch that fits every
                ' method flagged in _activeFlags, and EstimationMethod is left for that loop to
                ' set.
                _rowCount = 1
        End Select

        'Titles
        SpecParser.ApplyDistTitle("", _bottomTitle, StringTable.GetString(1019000))
        SpecParser.ApplyDistTitle("", _distTitleMain, StringTable.GetString(215447))
        SpecParser.ApplyDistTitle("", _topTitle, StringTable.GetString(912552))
        SpecParser.ApplyDistTitle("", _distTitleLeft, StringTable.GetString(216072))
        SpecParser.ApplyDistTitle("", _distTitleBottom, StringTable.GetString(216592))
        SpecParser.ApplyDistTitle("", _headerTitle, StringTable.GetString(1019025))

        _dataSet.PlotSymbol = CInt(_plotSpecs(36).Values(0))
        _dataSet.SymbolSize = MathHelper.ReadDouble(_plotSpecs(37).Values(0))
        ' Spec 36 feeds both PlotSymbol and SymbolIndex, so the two always start out equal.
        _dataSet.SymbolIndex = CInt(_plotSpecs(36).Values(0))
        _dataSet.SortOption = CInt(_plotSpecs(20).Values(0))
        _dataSet.DataOption = CInt(_plotSpecs(6).Values(0))
        ' The spec value is lowered by one. For example, a setting of 101 gives 100 survival grid
        ' points, which later sets the step of the survival time grid.
        _linePlotParms.NumSurvivors = CInt(MathHelper.ReadDouble(_plotSpecs(17).Values(0)) - 1)
        ValueFormatter.ReadFormat(18, _plotSpecs, _dataSet.ValueFormat)
        ValueFormatter.ReadFormat(173, _plotSpecs, _numberFormat)

        'Axis limits
        _headerText = Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {_plotSpecs(171).Values(0)}, Nothing, Nothing, Nothing)))
        If InStr(_headerText, StringTable.GetString(567952)) > 0 Then
            _dataSet.LowerAxisLimit = 0
        ElseIf IsNumeric(_headerText) Then
            _dataSet.LowerAxisLimit = CDbl(_headerText)
        End If
        _headerText = Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {_plotSpecs(153).Values(0)}, Nothing, Nothing, Nothing)))
        If InStr(_headerText, StringTable.GetString(567952)) > 0 Then
            _dataSet.UpperAxisLimit = 0
        ElseIf IsNumeric(_headerText) Then
            _dataSet.UpperAxisLimit = CDbl(_headerText)
        End If

        ' A non-numeric starting value falls back to 1.
        If IsNumeric(_plotSpecs(152).Values(0)) Then
            _dataSet.StartingValue = CDbl(_plotSpecs(152).Values(0))
        Else
            _dataSet.StartingValue = 1
        End If

        ' Out-of-range tolerances are replaced. For example, 0 or 0.5 both become 0.00001, while
        ' 0.001 is kept.
        _dataSet.ConvergenceTolerance = MathHelper.ReadDouble(_plotSpecs(154).Values(0))
        If _dataSet.ConvergenceTolerance <= 0 Then
            _dataSet.ConvergenceTolerance = 0.00001
        ElseIf _dataSet.ConvergenceTolerance > 0.1 Then
            _dataSet.ConvergenceTolerance = 0.00001
        End If
        ' Step size is kept in (0, 1]. For example, -1 becomes 0.5, 1.5 becomes 0.4 and 0.8 is
        ' kept.
        _dataSet.StepSize = MathHelper.ReadDouble(_plotSpecs(162).Values(0))
        If _dataSet.StepSize <= 0 Then
            _dataSet.StepSize = 0.5
        ElseIf _dataSet.StepSize > 1 Then
            _dataSet.StepSize = 0.4
        End If

        _dataSet.StopRows = CInt(MathHelper.ReadDouble(_plotSpecs(166).Values(0))) 'stoprows
        _dataSet.Spread = MathHelper.ReadDouble(_plotSpecs(168).Values(0)) 'cdrspread
        _dataSet.RankOption = CInt(MathHelper.ReadDouble(_plotSpecs(167).Values(0))) 'ircp
        _dataSet.ShapeStart = MathHelper.ReadDouble(_plotSpecs(170).Values(0))
        _dataSet.ScaleStart = MathHelper.ReadDouble(_plotSpecs(169).Values(0))

        _dataSet.NoteText1 = Trim(CStr(_plotSpecs(156).Values(0)))
        _dataSet.NoteText2 = Trim(CStr(_plotSpecs(157).Values(0)))
        _dataSet.NoteText3 = Trim(CStr(_plotSpecs(158).Values(0)))
        _dataSet.NoteText4 = Trim(CStr(_plotSpecs(159).Values(0)))
        _dataSet.DigitCount = CInt(MathHelper.ReadDouble(_plotSpecs(161).Values(0)))
        _dataSet.FirstData = MathHelper.ReadDouble(_plotSpecs(2).Values(0)) 'firstdata
        _dataSet.CalcRows = MathHelper.ReadDouble(_plotSpecs(13).Values(0)) 'calcrows

        _linePlotParms.PlotSubtitle = "" 'Set the subtitle for Survival Table/Plot
        _dataSet.RowLimit = CInt(MathHelper.ReadDouble(_plotSpecs(12).Values(0)))
        ' The spec value is added to before conversion, so a stored 2 gives 3 plot columns.
        _dataSet.PlotColumns = CInt(_plotSpecs(69).Values(0) + 1)
        _dataSet.ReportRows = CInt(_plotSpecs(15).Values(0))

        'Report and plot choices
        _numberColumn = CInt(_plotSpecs(9).Values(0))
        _indexColumn = CInt(_plotSpecs(225).Values(0))
        _scaleColumn = CInt(_plotSpecs(34).Values(0))
        _pageWidth = CInt(_plotSpecs(66).Values(0))
        _rowSpacing = CInt(_plotSpecs(68).Values(0))
        _labelColumn = CInt(_plotSpecs(59).Values(0))
        _hasFooter = CInt(_plotSpecs(60).Values(0))
        _valueColumn = CInt(_plotSpecs(61).Values(0))
        _depthColumn = CInt(_plotSpecs(62).Values(0))
        _pageHeight = CInt(_plotSpecs(33).Values(0))
        ' _shapeColumn works as a flag: any nonzero sum of the two settings becomes 1. For
        ' example, 1 plus 0 gives 1, and 0 plus 0 stays 0.
        _shapeColumn = _pageHeight + _depthColumn
        If _shapeColumn <> 0 Then
            _shapeColumn = 1
        End If
        _outputFlags = CInt(_plotSpecs(24).Values(0))
        _sectionIndex = CInt(_plotSpecs(25).Values(0))
        _widthColumn = CInt(_plotSpecs(70).Values(0))
        _heightColumn = CInt(_plotSpecs(21).Values(0))
        _thresholdColumn = CInt(_plotSpecs(64).Values(0))
        _includeLowerBound = CInt(_plotSpecs(65).Values(0))
        _includeUpperBound = CInt(_plotSpecs(172).Values(0))
        ' DisplayLevel is the result of a Math member, named by a string-table entry and called by
        ' late binding, applied to spec 26.
        _dataSet.DisplayLevel = CInt(NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {_plotSpecs(26).Values(0)}, Nothing, Nothing, Nothing))
        _scatPlotMakeAlt.TrendLine = CInt(_plotSpecs(126).Values(0))
        _scatPlotMakeAlt.ResidLine = CInt(_plotSpecs(127).Values(0))
        _exportCount = CInt(_plotSpecs(16).Values(0))
        ' These two iteration limits are fixed here and are not taken from the specs.
        _dataSet.Epsilon = 0.0000001
        _dataSet.MaxSteps = 50

        'Threshold
        _dataSet.ThresholdText = Trim(CStr(_plotSpecs(7).Values(0)))
        _rowLabels = New String(1) {}
        ' The threshold text is split into words, and the word count picks the case. One word can
        ' be the keyword (mode 2, start 0) or a number (mode 0 for zero, 1 otherwise). Two words
        ' must be the keyword followed by a number (mode 2 with that start). Anything else is an
        ' error.
        _rowIndex2 = StringSplitter.SplitWords(_dataSet.ThresholdText, _rowLabels)
        Select Case _rowIndex2
            Case 1
                If UCase(_dataSet.ThresholdText) = StringTable.GetString(1019052) Then
                    _dataSet.ThresholdMode = 2
                    _dataSet.ThresholdStart = 0
                ElseIf IsNumeric(_dataSet.ThresholdText) Then
                    _dataSet.ThresholdValue = MathHelper.ParseValue(_dataSet.ThresholdText)
                    If _dataSet.ThresholdValue = 0 Then
                        _dataSet.ThresholdMode = 0
                    Else
                        _dataSet.ThresholdMode = 1
                    End If
                Else
                    ' Each invalid threshold form sets label 23 as the message and ends the run at
                    ' L2.
                    _errorMessage = _labels(23)
                    GoTo L2
                End If
            Case 2
                If UCase(_rowLabels(1)) = StringTable.GetString(1019052) Then
                    _dataSet.ThresholdMode = 2
                    If IsNumeric(_rowLabels(2)) Then
                        _dataSet.ThresholdStart = MathHelper.ParseValue(_rowLabels(2))
                    Else
                        _errorMessage = _labels(23)
                        GoTo L2
                    End If
                Else
                    _errorMessage = _labels(23)
                    GoTo L2
                End If
            Case Else
                _errorMessage = _labels(23)
                GoTo L2
        End Select

        _dataSet.Alpha = MathHelper.ReadDouble(_plotSpecs(8).Values(0))
        ' Alpha gives both the confidence percentage and the two-sided z value. For example, alpha
        ' 0.05 gives 95 for the title prefix and the normal quantile at 0.975, which is about
        ' 1.96.
        _titlePrefix = Format(100 * (1 - _dataSet.Alpha), StringTable.GetString(896495))
        _dataSet.ZValue = NormalDistribution.ComputeNormalQuantile(1 - _dataSet.Alpha / 2)

        ' Spec 19 is turned into a two-way code: 1 becomes 0, and any other value becomes 2.
        _columnIndex2 = CInt(_plotSpecs(19).Values(0))
        If _columnIndex2 = 1 Then
            _columnIndex2 = 0
        Else
            _columnIndex2 = 2
        End If

        'Time variable
        ReDim _riskFactorTypes(1)
        ReDim _covariateTypes(4)
        _dataSet.NumVariables = 0
        ' ReadVariables raises NumVariables by the number of variables found in spec 1. If none is
        ' found, the run stops with label 22.
        CellWriter.ReadVariables(_plotSpecs(1).Values(0), 0, 0, _dataSet.NumVariables, _riskFactorTypes)
        If _dataSet.NumVariables = 0 Then
            _errorMessage = _labels(22)
            GoTo L2
        End If
        ' A clone is stored, so the later ReDim of _riskFactorTypes for the next variable does not
        ' touch this entry.
        _covariateTypes(1) = CType(_riskFactorTypes(1).Clone(), Factors.FactorType)

        'Second time variable
        _timeIndex = 0
        ReDim _riskFactorTypes(1)
        CellWriter.ReadVariables(_plotSpecs(4).Values(0), 0, 0, _timeIndex, _riskFactorTypes)
        If _timeIndex > 0 Then
            _dataSet.NumVariables += 1
            ' The second time variable is marked TextOrNumeric before its clone is stored and
            ' resolved, and StartTimeIndex records its position in the list.
            _riskFactorTypes(1).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            _covariateTypes(_dataSet.NumVariables) = CType(_riskFactorTypes(1).Clone(), Factors.FactorType)
            _riskFactorVarNo = _riskFactorTypes(1).Var.VarNo
            ColumnWriter.ResolveVariable(_covariateTypes(_dataSet.NumVariables))
            _dataSet.StartTimeIndex = _dataSet.NumVariables
        Else
            ' With no second time variable, each of the two plot-choice pairs is folded onto one
            ' member. If either of _sectionIndex or _outputFlags is 1, _sectionIndex becomes 1 and
            ' _outputFlags 0. _heightColumn and _widthColumn are handled the same way.
            If _sectionIndex = 1 Or _outputFlags = 1 Then
                _sectionIndex = 1
                _outputFlags = 0
            End If
            If _heightColumn = 1 Or _widthColumn = 1 Then
                _heightColumn = 1
                _widthColumn = 0
            End If
            _dataSet.StartTimeIndex = 0
            _riskFactorVarNo = 0
        End If

        'Group variable
        _timeIndex = 0
        ReDim _riskFactorTypes(1)
        CellWriter.ReadVariables(_plotSpecs(3).Values(0), 0, 0, _timeIndex, _riskFactorTypes)
        If _timeIndex > 0 Then
            _dataSet.NumVariables += 1
            _covariateTypes(_dataSet.NumVariables) = CType(_riskFactorTypes(1).Clone(), Factors.FactorType)
            _dataSet.GroupVarNo = _riskFactorTypes(1).Var.VarNo
            ' _groupCount holds the group variable's position in the list, or 0 when there is no
            ' group variable.
            _groupCount = _dataSet.NumVariables
        Else
            _groupCount = 0
            _dataSet.GroupVarNo = 0
        End If

        'Censor variable
        _censorCount = 0
        Dim censorFactors(1) As Factors.FactorType
        CellWriter.ReadVariables(_plotSpecs(155).Values(0), 0, 0, _censorCount, censorFactors)
        If _censorCount > 0 Then
            _dataSet.NumVariables += 1
            ' The censor and strata entries grow the array with ReDim Preserve, so the entries
            ' added before them are kept.
            ReDim Preserve _covariateTypes(_dataSet.NumVariables)
            _covariateTypes(_dataSet.NumVariables) = CType(censorFactors(1).Clone(), Factors.FactorType)
            _dataSet.CensorVarNo = censorFactors(1).Var.VarNo
        Else
            _dataSet.CensorVarNo = 0
        End If

        'Strata variable
        _strataCount = 0
        ReDim _factorTypes(1)
        CellWriter.ReadVariables(_plotSpecs(5).Values(0), 0, 0, _strataCount, _factorTypes)
        If _strataCount > 0 Then
            _dataSet.NumVariables += 1
            ReDim Preserve _covariateTypes(_dataSet.NumVariables)
            _covariateTypes(_dataSet.NumVariables) = CType(_factorTypes(1).Clone(), Factors.FactorType)
            _dataSet.StrataVarNo = _factorTypes(1).Var.VarNo
        Else
            _dataSet.StrataVarNo = 0
        End If

        ' These arrays are sized from the final variable count, so they must come after all five
        ' variables are read.
        ReDim _unitNames(_dataSet.NumVariables)
        ReDim _valueTypes(_dataSet.NumVariables)
        _dataSet.MaxVarNo = 0
        For _rowIndex2 = 1 To _dataSet.NumVariables
            _unitNames(_rowIndex2) = ColumnWriter.FormatFactor(_covariateTypes(_rowIndex2), _exportCount, 0)
            _valueTypes(_rowIndex2) = _covariateTypes(_rowIndex2).Var
            ' Any variable whose VarNo matches the group variable gets the Text internal type.
            ' MaxVarNo ends up as the largest VarNo among the chosen variables.
            If _valueTypes(_rowIndex2).VarNo = _dataSet.GroupVarNo Then
                _valueTypes(_rowIndex2).InternalType = FENBEFEN.Enums._InternalType.Text
            End If
            If _dataSet.MaxVarNo < _covariateTypes(_rowIndex2).Var.VarNo Then
                _dataSet.MaxVarNo = _covariateTypes(_rowIndex2).Var.VarNo
            End If
        Next

        _eventCount = 0
        ' There are 26 column-list slots. Slots 1 to 12 come from specs 182 to 193, and slots 13
        ' to 26 from specs 226 to 239, because 213 + 13 = 226.
        _subjectCount = 26
        ReDim _counters(_subjectCount)
        ReDim _decimalPlaces(_subjectCount, 1)
        For _rowIndex2 = 1 To 12
            CellWriter.ParseColumnList(_rowIndex2, _plotSpecs(181 + _rowIndex2).Values(0), _counters, _decimalPlaces)
        Next
        For _rowIndex2 = 13 To 26
            CellWriter.ParseColumnList(_rowIndex2, _plotSpecs(213 + _rowIndex2).Values(0), _counters, _decimalPlaces)
        Next
        ' The slots are counted in five ranges: 1 to 6, 7 to 12, 13 to 20, 21 to 23 and 24 to 26.
        ' Each nonzero count switches on the matching report section below, alongside its own spec
        ' flag.
        _frequencyCount = ColumnIndexer.CountRange(1, 6, _counters, _decimalPlaces)
        _maxIterations = ColumnIndexer.CountRange(7, 12, _counters, _decimalPlaces)
        _hazardEnabled = ColumnIndexer.CountRange(13, 20, _counters, _decimalPlaces)
        _estimateColumnsChosen = ColumnIndexer.CountRange(21, 23, _counters, _decimalPlaces)
        _boundsColumnsChosen = ColumnIndexer.CountRange(24, 26, _counters, _decimalPlaces)

        ' The document is reset and the rulers and titles are set before LoadInputs, so sections
        ' added later start from an empty document.
        ReportPrinter.ResetDocument(_heSection)
        InitializeRulers()
        SetPlotTitles()
        ProgressReporter.DoEvents()
        ' LoadInputs reports problems through _errorMessage. Any nonempty text there stops the run
        ' with that message.
        LoadInputs()
        If Len(_errorMessage) > 0 Then
            GoTo L2
        End If
        ProgressReporter.DoEvents()
        ' A progress note is written to the panel's notes box once loading has succeeded.
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _labels(53))

        ' These grids are sized only after LoadInputs has run, from _dataSet.MaxRows. The first
        ' index is the method number (0 to 8), and the second is the rank count within that
        ' method.
        ReDim _cellGrid(_maxIndex, _dataSet.MaxRows)
        ReDim _tableGrid(_maxIndex, _dataSet.MaxRows)
        ReDim _groupCodes(_dataSet.MaxRows)
        ReDim _axisTicks(_dataSet.MaxRows)
        ReDim _rankCounts(_maxIndex)
        ' Per-method rank counts start at zero. Each plotted row found later adds one to its
        ' method's count.
        For _currentRow = 0 To _maxIndex
            _rankCounts(_currentRow) = 0
        Next

        If _rowCount = 0 Then
            'Single estimation method
            WeibullFunctions.SetTransformMode(_dataSet)
            ' Row 0 of the estimate matrix holds the report times, and rows 1 to NumGroups are
            ' filled by ComputeConfidenceBounds for each group.
            If _numberColumn <> 0 Or _indexColumn <> 0 Or _estimateColumnsChosen <> 0 Or _boundsColumnsChosen <> 0 Or _hazardEnabled <> 0 Then
                ReDim _estimateMatrix(_dataSet.NumGroups, _dataSet.NumTimes)
                ReDim _residualMatrix(_dataSet.NumGroups, _dataSet.NumTimes)
                ReDim _lowerMatrix(_dataSet.NumGroups, _dataSet.NumTimes)
                ReDim _designMatrix(_dataSet.NumGroups, _dataSet.NumTimes)
                For _groupIndex2 = 1 To _dataSet.NumTimes
                    _estimateMatrix(0, _groupIndex2) = _dataSet.Times(_groupIndex2)
                Next
            End If
            If _includeUpperBound <> 0 Or _includeLowerBound <> 0 Then
                ' Row 0 of _tableA holds an even grid from 0 to MaxTime. For example, MaxTime 50
                ' with 11 survivors gives a step of 5 and times 0, 5, up to 50. The loop adds the
                ' step before storing, which is why _lowerTime starts one step below zero.
                ReDim _tableA(_dataSet.NumGroups, _linePlotParms.NumSurvivors)
                ReDim _covarianceMatrix(_dataSet.NumGroups, _linePlotParms.NumSurvivors)
                ReDim _confidenceMatrix(_dataSet.NumGroups, _linePlotParms.NumSurvivors)
                ReDim _standardErrorMatrix(_dataSet.NumGroups, _linePlotParms.NumSurvivors)
                _survivalTimeStep = _dataSet.MaxTime / (_linePlotParms.NumSurvivors - 1.0)
                _lowerTime = -_survivalTimeStep
                _dataSet.MinTime = 0
                For _groupIndex2 = 1 To _linePlotParms.NumSurvivors
                    _lowerTime += _survivalTimeStep
                    _tableA(0, _groupIndex2) = _lowerTime
                Next
            End If
            ' _currentRow now holds the method number. It is the slot in the rank grids where this
            ' method's plotted rows go.
            _currentRow = _dataSet.EstimationMethod
            For _groupIndex = 1 To _dataSet.NumGroups
                _dataSet.GroupIndex = _groupIndex
                WeibullEstimators.SummarizeNonparametric(_dataSet, _weibullRows, _weibullRowsCopy)
                ' The three TMin values use -1.7E+308 to mean "no such rows". The earliest time
                ' starts at 1.7E+308 and takes the smallest real minimum among failure,
                ' left-censored and interval-censored rows.
                _earliestFailureTime = 1.7E+308
                With _dataSet.Groups(_groupIndex)
                    _failureRowCount = .NumFailCensorRows + .NumIntCensorRows + .NumLeftCensorRows
                    If .TMinFCensor <> -1.7E+308 Then
                        If .TMinFCensor < _earliestFailureTime Then
                            _earliestFailureTime = .TMinFCensor
                        End If
                    End If
                    If .TMinLCensor <> -1.7E+308 Then
                        If .TMinLCensor < _earliestFailureTime Then
                            _earliestFailureTime = .TMinLCensor
                        End If
                    End If
                    If .TMinICensor <> -1.7E+308 Then
                        If .TMinICensor < _earliestFailureTime Then
                            _earliestFailureTime = .TMinICensor
                        End If
                    End If
                    ' The threshold has to stay below the earliest failure. For example, a
                    ' threshold of 12 with the first failure at 10 becomes 9.99. If there are no
                    ' failure rows the earliest time stays at 1.7E+308, so the set threshold is
                    ' used.
                    If _dataSet.ThresholdValue >= _earliestFailureTime Then
                        .wPP.Threshold.Value = _earliestFailureTime * 0.999
                        .wMLE.Threshold.Value = _earliestFailureTime * 0.999
                    Else
                        .wPP.Threshold.Value = _dataSet.ThresholdValue
                        .wMLE.Threshold.Value = _dataSet.ThresholdValue
                    End If
                End With
                ' Groups without failure, interval or left-censored rows are not fitted and add
                ' nothing to the grids or the bounds.
                If _failureRowCount > 0 Then
                    WeibullCalculations.EstimateThreshold(_dataSet, _weibullRowsCopy, _panelForm)
                    ' Only rows with a nonzero censor code and a count of at least 1 are stored.
                    ' Their X and Y go into the method's grids, and the shared _groupCodes and
                    ' _axisTicks arrays, indexed by rank count, get the group number and row
                    ' count.
                    For _groupIndex2 = 1 To _dataSet.Groups(_groupIndex).N
                        With _weibullRowsCopy(_groupIndex2)
                            If .Censor <> 0 Then
                                If .Count >= 1 Then
                                    _rankCounts(_currentRow) += 1
                                    _cellGrid(_currentRow, _rankCounts(_currentRow)) = .X
                                    _tableGrid(_currentRow, _rankCounts(_currentRow)) = .Y
                                    _groupCodes(_rankCounts(_currentRow)) = _groupIndex
                                    _axisTicks(_rankCounts(_currentRow)) = .Count
                                End If
                            End If
                        End With
                    Next
                    ' Fitting follows threshold estimation on the same row copy, and the bounds
                    ' below use the fitted model, so these three calls must stay in this order.
                    WeibullFunctions.FitWeibullModel(_dataSet, _weibullRowsCopy, _panelForm)
                    If _numberColumn <> 0 Or _estimateColumnsChosen <> 0 Then
                        WeibullCalculations.ComputeConfidenceBounds(_dataSet.NumTimes, _estimateMatrix, _residualMatrix, _lowerMatrix, _designMatrix, _weibullRowsCopy, _dataSet)
                    End If
                    If _includeUpperBound <> 0 Then
                        ' The same bounds routine is run over the survival grid, filling rows of
                        ' _tableA and its companion matrices for this group.
                        WeibullCalculations.ComputeConfidenceBounds(_linePlotParms.NumSurvivors, _tableA, _covarianceMatrix, _confidenceMatrix, _standardErrorMatrix, _weibullRowsCopy, _dataSet)
                    End If
                End If
                ProgressReporter.DoEvents()
            Next
            ' Survival curves and the time table are built once, after every group has been
            ' fitted.
            ComputeSurvivalCurves()
            ProgressReporter.DoEvents()
            FillTimeTable()
            ProgressReporter.DoEvents()
            ' The page-break flag is cleared before the first section is added.
            ReportSettings.PageLayout.PageBreakFlag = 0
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _labels(33))
            ' Spec 66 is read again here, so the censor summary depends on the setting itself
            ' rather than on whatever _pageWidth holds after the steps above.
            _pageWidth = CInt(_plotSpecs(66).Values(0))
            ProgressReporter.DoEvents()
            ' Each group gets its sections in a fixed order. AddSectionEntry is always called just
            ' before the writer that fills that section, so the section list and the document
            ' content stay lined up.
            For _groupIndex = 1 To _dataSet.NumGroups
                _dataSet.GroupIndex = _groupIndex
                If _pageWidth <> 0 Then
                    ReportPrinter.AddSectionEntry(88, 88, _sectionCount, _sectionList)
                    WriteCensorSummary()
                End If
                If _labelColumn <> 0 Then
                    ReportPrinter.AddSectionEntry(2, 2, _sectionCount, _sectionList)
                    WriteReport()
                End If
                If _rowSpacing <> 0 Then
                    ReportPrinter.AddSectionEntry(83, 68, _sectionCount, _sectionList)
                    WriteWeibullSummary()
                End If
                If _hasFooter <> 0 Or _hazardEnabled <> 0 Then
                    ReportPrinter.AddSectionEntry(68, 68, _sectionCount, _sectionList)
                    BuildSurvivalTable()
                End If
                If _numberColumn <> 0 Or _estimateColumnsChosen <> 0 Then
                    ReportPrinter.AddSectionEntry(82, 82, _sectionCount, _sectionList)
                    WriteEstimatesAtTimes()
                End If
                If _indexColumn <> 0 Or _boundsColumnsChosen <> 0 Then
                    ReportPrinter.AddSectionEntry(82, 82, _sectionCount, _sectionList)
                    BuildReport()
                End If
                If _pageHeight <> 0 Then
                    ' BuildWeibullTable runs twice with different _noteCount values: 1 for the
                    ' table chosen by spec 33, and 0 for the one chosen by spec 62 or the first
                    ' column range.
                    _noteCount = 1
                    ReportPrinter.AddSectionEntry(72, 72, _sectionCount, _sectionList)
                    BuildWeibullTable()
                End If
                If _depthColumn <> 0 Or _frequencyCount <> 0 Then
                    _noteCount = 0
                    ReportPrinter.AddSectionEntry(71, 71, _sectionCount, _sectionList)
                    BuildWeibullTable()
                End If
                If _valueColumn <> 0 Or _maxIterations <> 0 Then
                    ReportPrinter.AddSectionEntry(69, 69, _sectionCount, _sectionList)
                    WritePercentileTable()
                End If
                If _scaleColumn <> 0 Then
                    ReportPrinter.AddSectionEntry(83, 83, _sectionCount, _sectionList)
                    FillReport()
                End If
            Next
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _labels(46))
            ' Line plots are built only when one of the two plot-choice fields is nonzero. The
            ' three flags then choose the probability, hazard and survival charts.
            If _outputFlags <> 0 Or _sectionIndex <> 0 Then
                If _thresholdColumn <> 0 Then
                    BuildLinePlots(PlotWriter.ChartState.ProbabilityPlot)
                End If
                If _includeLowerBound <> 0 Then
                    BuildLinePlots(PlotWriter.ChartState.HazardPlot)
                End If
                If _includeUpperBound <> 0 Then
                    BuildLinePlots(PlotWriter.ChartState.SurvivalPlot)
                End If
            End If
            ' Scatter plots are built per group, each after GroupIndex is set, while the simple
            ' scatter plot is built once for all groups.
            If _widthColumn <> 0 Then
                For _groupIndex = 1 To _dataSet.NumGroups
                    _dataSet.GroupIndex = _groupIndex
                    BuildScatterPlot()
                Next
            End If
            If _heightColumn <> 0 Then
                BuildSimpleScatterPlot()
            End If
            ConfigureRulers()
        Else
            'All selected estimation methods
            ReDim _censorValues(_dataSet.NumGroups, _maxIndex, 4)
            For _groupIndex = 1 To _dataSet.NumGroups
                _dataSet.GroupIndex = _groupIndex
                WeibullEstimators.SummarizeNonparametric(_dataSet, _weibullRows, _weibullRowsCopy)
                _earliestFailureTime = 1.7E+308
                With _dataSet.Groups(_groupIndex)
                    _failureRowCount = .NumFailCensorRows + .NumIntCensorRows + .NumLeftCensorRows
                    If .TMinFCensor <> -1.7E+308 Then
                        If .TMinFCensor < _earliestFailureTime Then
                            _earliestFailureTime = .TMinFCensor
                        End If
                    End If
                    If .TMinLCensor <> -1.7E+308 Then
                        If .TMinLCensor < _earliestFailureTime Then
                            _earliestFailureTime = .TMinLCensor
                        End If
                    End If
                    If .TMinICensor <> -1.7E+308 Then
                        If .TMinICensor < _earliestFailureTime Then
                            _earliestFailureTime = .TMinICensor
                        End If
                    End If
                    If _dataSet.ThresholdValue >= _earliestFailureTime Then
                        .wPP.Threshold.Value = _earliestFailureTime * 0.999
                        .wMLE.Threshold.Value = _earliestFailureTime * 0.999
                    Else
                        .wPP.Threshold.Value = _dataSet.ThresholdValue
                        .wMLE.Threshold.Value = _dataSet.ThresholdValue
                    End If
                End With
                If _failureRowCount > 0 Then
                    For _lastGroup = 1 To _maxIndex
                        ' The method order comes from a string-table entry. Each character is
                        ' parsed as a method number, and only methods whose flag is nonzero are
                        ' fitted. The transform mode and threshold are set again for every method
                        ' on the same row copy.
                        _currentRow = CInt(MathHelper.ParseValue(Mid(StringTable.GetString(1019065), _lastGroup, 1)))
                        If _activeFlags(_currentRow) <> 0 Then
                            _dataSet.EstimationMethod = _currentRow
                            WeibullFunctions.SetTransformMode(_dataSet)
                            WeibullCalculations.EstimateThreshold(_dataSet, _weibullRowsCopy, _panelForm)
                            For _groupIndex2 = 1 To _dataSet.Groups(_groupIndex).N
                                With _weibullRowsCopy(_groupIndex2)
                                    If .Censor <> 0 Then
                                        If .Count >= 1 Then
                                            ' Each method adds its plotted rows under its own slot
                                            ' in _cellGrid and _tableGrid. The shared _groupCodes
                                            ' and _axisTicks arrays are indexed only by the rank
                                            ' count.
                                            _rankCounts(_currentRow) += 1
                                            _cellGrid(_currentRow, _rankCounts(_currentRow)) = .X
                                            _tableGrid(_currentRow, _rankCounts(_currentRow)) = .Y
                                            _groupCodes(_rankCounts(_currentRow)) = _groupIndex
                                            _axisTicks(_rankCounts(_currentRow)) = .Count
                                        End If
                                    End If
                                End With
                            Next
                            WeibullFunctions.FitWeibullModel(_dataSet, _weibullRowsCopy, _panelForm)
                            _censorValues(_groupIndex, _currentRow, 0) = _dataSet.Groups(_groupIndex).LogLikelihood
                            _censorValues(_groupIndex, _currentRow, 1) = _dataSet.Groups(_groupIndex).wMLE.Shape.Value
                            _censorValues(_groupIndex, _currentRow, 2) = _dataSet.Groups(_groupIndex).wMLE.Scale.Value
                            _censorValues(_groupIndex, _currentRow, 4) = _dataSet.Groups(_groupIndex).wMLE.Threshold.Value
                            ' In this mode a scatter plot is built right after each method's fit,
                            ' while that method is still the current one.
                            If _widthColumn <> 0 Then
                                BuildScatterPlot()
                            End If
                        End If
                    Next
                End If
            Next
            ' The simple scatter plot is built once per flagged method, in the same string-table
            ' order, after all groups are fitted.
            If _heightColumn <> 0 Then
                For _lastGroup = 1 To _maxIndex
                    _currentRow = CInt(MathHelper.ParseValue(Mid(StringTable.GetString(1019065), _lastGroup, 1)))
                    If _activeFlags(_currentRow) <> 0 Then
                        _dataSet.EstimationMethod = _currentRow
                        BuildSimpleScatterPlot()
                    End If
                Next
            End If
            ReportSettings.PageLayout.PageBreakFlag = 0
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _labels(33))
            _pageWidth = CInt(_plotSpecs(66).Values(0))
            ProgressReporter.DoEvents()
            ' All censor summaries are written first, then one failure section per group. Each
            ' section entry is added just before its writer runs.
            For _groupIndex = 1 To _dataSet.NumGroups
                _dataSet.GroupIndex = _groupIndex
                If _pageWidth <> 0 Then
                    ReportPrinter.AddSectionEntry(88, 88, _sectionCount, _sectionList)
                    WriteCensorSummary()
                End If
            Next
            For _groupIndex = 1 To _dataSet.NumGroups
                _dataSet.GroupIndex = _groupIndex
                ReportPrinter.AddSectionEntry(15, 15, _sectionCount, _sectionList)
                WriteFailureSection()
            Next
            ConfigureRulers()
        End If
        ProgressReporter.DoEvents()
        ' Section slots are reserved from the finished section list, and then the settings report
        ' is written into the same document.
        ReportPrinter.ReserveSectionSlots(0, _sectionCount, _sectionList, _labels)
        _panelForm.WriteProcSettingsReport(1, _heSection)
' Both a normal run and the runtime-error path end here, so the page display is refreshed and the
' cursor reset either way.
L0:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
L1:
        Cursor.Current = Cursors.Default
        ' The fatal-error display is shown, and Resume L0 clears the error state and continues at
        ' the refresh step.
        StringSplitter.ShowFatalError()
        Resume L0
' Setting or data problems arrive here with the message in _errorMessage. The sub ends after the
' message without refreshing the page display.
L2:
        Cursor.Current = Cursors.Default
        MsgBox(_errorMessage, MsgBoxStyle.OkOnly)
    End Sub

#End Region

End Class
End Namespace
