' Reads every setting for an X-bar control chart report from an array of dialog records, one fixed
' slot per setting and always its first paragraph value. It fills _chartParams and many class
' fields, then produces the report in two passes. Each pass calls CalculateXbarChart and
' BuildReport, and the second pass also calls ComputeSubgroupStatistics. Between the passes, the
' row-selection and stage-filter settings are read again from a second set of slots. The fixed
' mean and sigma switches are then reset to fixed values. A failed calculation shows a message
' box, and any other runtime error after the handler is installed shows the fatal-error dialog.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder
#Region "Methods"
    ''' <summary>
    ''' procNumber is used only to load _noteTexts. paramRows is indexed by fixed slot numbers
    ''' throughout, so it must be long enough to hold slot 251, the highest slot read. panel is used
    ''' only at the end, to write the settings report.
    ''' </summary>
    Friend Sub LoadChartParameters(ByRef procNumber As Integer, ByRef paramRows() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        ' Both arguments are kept in fields. Every later read, including the second pass, goes
        ' through _annotationItems.
        _annotationItems = paramRows : _panelForm = panel
        ' These resets run before On Error GoTo PassErr, so an error raised here is not caught by
        ' this method's handler.
        Call FitArrayHelper.ResetInput(_scatPlotIn)
        Call ReportPrinter.InitializeRuler(_heType.TitleRuler)
        Call XbarLimitCalculator.InitializeParameters(_chartParams)
        ' New Object(6) makes seven elements, indexed 0 through 6.
        _rawValues = New Object(6) {}
        Call FitArrayHelper.SetDimensions(1, _scatterPlots)
        ' The wait cursor is put back to the default on each exit path: ProcExit, PassErr and
        ' ProcErr.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ' These two arrays hold three and two elements, indices 0 to 2 and 0 to 1.
        _labelNamesA = New String(2) {}
        _labelNamesB = New String(1) {}
        ' From here on, any runtime error jumps to PassErr. PassErr shows the fatal-error dialog
        ' and resumes at ProcExit, so the page is still refreshed.
        On Error GoTo PassErr
        _annotationCount = 1
        _annotationText = ""
        ' _noteTexts is used further down for the percentile tables (entries 51–74 and 76–99), the
        ' missing-response message (37) and the first column heading (3).
        ValueTools.LoadLabels(procNumber, _noteTexts)   ' create parameter string
        ' Plain slots are assigned straight to typed fields and rely on implicit conversion under
        ' Option Strict Off. Numeric slots go through MathHelper.ReadDouble instead.
        _chartParams.RangeChart = _annotationItems(14).ParagraphValues(0)
        _chartParams.showCusum = _annotationItems(54).ParagraphValues(0)
        _chartParams.CusumH = MathHelper.ReadDouble(_annotationItems(121).ParagraphValues(0))
        _chartParams.CuSumK = MathHelper.ReadDouble(_annotationItems(122).ParagraphValues(0))
        _chartParams.CalcRows.rowList = _annotationItems(166).ParagraphValues(0)
        _chartParams.CuSumRestart = MathHelper.ReadDouble(_annotationItems(123).ParagraphValues(0))
        _chartParams.CuSumStart = MathHelper.ReadDouble(_annotationItems(251).ParagraphValues(0))

        _chartParams.ShowLowerLimit = _annotationItems(165).ParagraphValues(0)

        _chartParams.shownormal = _annotationItems(125).ParagraphValues(0)
        _chartParams.normalcount = MathHelper.ReadDouble(_annotationItems(126).ParagraphValues(0))
        _chartParams.showHistoSpecs = _annotationItems(203).ParagraphValues(0)

        ' CalcRows and ChartRows are loaded from the same slots 4, 5, 6 and 163. The stage branch
        ' below may later overwrite CalcRows.Method only, so ChartRows.Method keeps the slot-4
        ' value.
        _chartParams.CalcRows.Method = _annotationItems(4).ParagraphValues(0)
        _chartParams.CalcRows.FirstRow = MathHelper.ReadDouble(_annotationItems(5).ParagraphValues(0))
        _chartParams.CalcRows.LastRow = MathHelper.ReadDouble(_annotationItems(6).ParagraphValues(0))
        _chartParams.CalcRows.N = MathHelper.ReadDouble(_annotationItems(163).ParagraphValues(0))

        _chartParams.ChartRows.Method = _annotationItems(4).ParagraphValues(0)
        _chartParams.ChartRows.FirstRow = MathHelper.ReadDouble(_annotationItems(5).ParagraphValues(0))
        _chartParams.ChartRows.LastRow = MathHelper.ReadDouble(_annotationItems(6).ParagraphValues(0))
        _chartParams.ChartRows.N = MathHelper.ReadDouble(_annotationItems(163).ParagraphValues(0))
        _chartParams.ReportSubTitle = _annotationItems(42).ParagraphValues(0)
        _chartParams.PlotSubtitle = _annotationItems(43).ParagraphValues(0)
        ' get the number of rows in the dataset
        ' - the default method
        _sectionSuffix = ""
        ' _sectionId first holds the GetCount result and is passed to each CountObservations call
        ' below. At the end of the method it is replaced by the largest observation count.
        _sectionId = CellWriter.GetCount() ' number of rows in the sheet
        _chartParams.InputType = _annotationItems(207).ParagraphValues(0)
        ' - get the data
        _extraText = ""
        ' Input type 0 takes one response column plus either a subgroup column or a fixed subgroup
        ' size. Input type 1 instead reads a list of response columns from slot 1 further down.
        If _chartParams.InputType = 0 Then ' data organized in blocks by subgroup
            ' --- the response variable
            _chartParams.RespVar = SpecParser.ReadFirstValue(0, _annotationItems(208).ParagraphValues(0)) : _factorsB = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(208).ParagraphValues(0), 0, 0, _retryCount, _factorsB)

            _responseObsCount = 0
            ' _retryCount receives the number of variables ReadVariables found. With zero,
            ' _responseObsCount stays 0 and _extraText stays empty.
            If _retryCount > 0 Then
                ' only one variable
                _chartParams.RespVar = _factorsB(1).Var.VarNo
                _chartParams.RespVarFormat = _factorsB(1).Var.Format
                _chartParams.RespVarDataType = _factorsB(1).Var.DataType
                ' get the number of rows in the subgroup
                _responseObsCount = CellWriter.CountObservations(_chartParams.RespVar, _sectionId)
                ' get the group label
                _extraText = _factorsB(1).VarName
            End If

            ' Subgroup type 0 names a subgroup column. Any other value uses the fixed size in slot
            ' 211.
            _chartParams.SubgroupType = _annotationItems(225).ParagraphValues(0)
            If _chartParams.SubgroupType = 0 Then

                _chartParams.SubgroupVar = SpecParser.ReadFirstValue(0, _annotationItems(209).ParagraphValues(0)) : _factorsC = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(209).ParagraphValues(0), 0, 0, _timeoutSeconds, _factorsC)

                ' check if different number of values for each response variable
                _subgroupObsCount = 0
                If _timeoutSeconds > 0 Then
                    ' only one variable
                    _chartParams.SubgroupVar = _factorsC(1).Var.VarNo
                    _chartParams.SubgroupVarFormat = _factorsC(1).Var.Format
                    _chartParams.SubgroupVarDataType = _factorsC(1).Var.DataType
                    ' get the number of rows in the subgroup
                    _subgroupObsCount = CellWriter.CountObservations(_chartParams.SubgroupVar, _sectionId)
                End If
            Else
                ' A fixed subgroup size replaces the subgroup variable, so SubgroupVar and
                ' _subgroupObsCount are not set on this path.
                _chartParams.SubgroupSize = _annotationItems(211).ParagraphValues(0)
            End If

        End If

        ' get the stage information
        _chartParams.StageType = _annotationItems(239).ParagraphValues(0)
        ' StagesSpecType is read here but is only checked inside the staged branch, where 0 means
        ' the stages come from a column.
        _chartParams.StagesSpecType = _annotationItems(240).ParagraphValues(0)
        ' Stage type 0 means there are no stages, so the row filter comes from CalcRows.Method.
        ' Methods 4 and 5 each need a column and a value: keep-rows uses slots 217/218 and
        ' remove-rows uses slots 219/220.
        If _chartParams.StageType = 0 Then
            If _chartParams.CalcRows.Method = 4 Then
                _chartParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, _annotationItems(217).ParagraphValues(0)) : _factorsG = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(217).ParagraphValues(0), 0, 0, _bufferSize, _factorsG)

                _firstRow2 = 0
                ' When no variable is found, _firstRow2 stays 0 and KeepRowsCalcOneVar keeps
                ' whatever ReadFirstValue returned.
                If _bufferSize > 0 Then
                    ' only one variable
                    _chartParams.KeepRowsCalcOneVar = _factorsG(1).Var.VarNo
                    _chartParams.KeepRowsCalcOneVarFormat = _factorsG(1).Var.Format
                    _chartParams.KeepRowsCalcOneVarDataType = _factorsG(1).Var.DataType
                    ' get the number of rows in the subgroup
                    _firstRow2 = CellWriter.CountObservations(_chartParams.KeepRowsCalcOneVar, _sectionId)
                End If
                ' The comparison value is stored even when no variable was found.
                _chartParams.KeepRowsCalcOneVal = _annotationItems(218).ParagraphValues(0)
            End If
            If _chartParams.CalcRows.Method = 5 Then
                _chartParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, _annotationItems(219).ParagraphValues(0)) : _factorsH = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(219).ParagraphValues(0), 0, 0, _cacheSize, _factorsH)

                _lastRow = 0
                If _cacheSize > 0 Then
                    ' only one variable
                    _chartParams.RemoveRowsCalcOneVar = _factorsH(1).Var.VarNo
                    _chartParams.RemoveRowsCalcOneVarFormat = _factorsH(1).Var.Format
                    _chartParams.RemoveRowsCalcOneVarDataType = _factorsH(1).Var.DataType
                    ' get the number of rows in the subgroup
                    _lastRow = CellWriter.CountObservations(_chartParams.RemoveRowsCalcOneVar, _sectionId)
                End If
                _chartParams.RemoveRowsCalcOneVal = _annotationItems(220).ParagraphValues(0)
            End If
            ' For input type 1, methods 0 to 3 leave _sectionSuffix empty, as set earlier. Methods
            ' 4 and 5 both set RowKeepMethod to 1 and build the suffix from the column text and
            ' the comparison value.
            If _chartParams.InputType = 1 Then
                Select Case _chartParams.CalcRows.Method
                    Case 0, 1, 2, 3
                        ' do nothing
                    Case 4
                        _chartParams.CalcRows.RowKeepMethod = 1
                        _sectionSuffix = StringTable.GetString(920577) & _annotationItems(217).ParagraphValues(0) & StringTable.GetString(920592) & _annotationItems(218).ParagraphValues(0)
                    Case 5
                        _chartParams.CalcRows.RowKeepMethod = 1
                        _sectionSuffix = StringTable.GetString(920577) & _annotationItems(219).ParagraphValues(0) & StringTable.GetString(920609) & _annotationItems(220).ParagraphValues(0)
                End Select
            Else
                ' assign first and last rows or subgroup rows or stage computation rows
                Select Case _chartParams.CalcRows.Method
                    ' Each method's suffix is a fixed string, combined with the raw slot text for
                    ' that method. For example, method 1 joins the slot 5 and slot 6 texts around
                    ' a separator string.
                    Case 0
                        _sectionSuffix = StringTable.GetString(986919)
                    Case 1
                        _sectionSuffix = StringTable.GetString(986958) & _annotationItems(5).ParagraphValues(0) & StringTable.GetString(920361) & _annotationItems(6).ParagraphValues(0)
                    Case 2
                        _sectionSuffix = StringTable.GetString(987009) & _annotationItems(163).ParagraphValues(0) & StringTable.GetString(920730)
                    Case 3
                        _sectionSuffix = StringTable.GetString(987070) & _annotationItems(163).ParagraphValues(0) & StringTable.GetString(920730)
                    Case 4
                        _sectionSuffix = StringTable.GetString(920577) & _annotationItems(217).ParagraphValues(0) & StringTable.GetString(920592) & _annotationItems(218).ParagraphValues(0)
                    Case 5
                        _sectionSuffix = StringTable.GetString(920577) & _annotationItems(219).ParagraphValues(0) & StringTable.GetString(920609) & _annotationItems(220).ParagraphValues(0)
                End Select

            End If
        Else
            ' In the staged path the row filter comes from slot 241 as RowKeepMethod. Value 1
            ' keeps rows (slots 242/243) and value 2 removes rows (slots 244/245).
            _chartParams.CalcRows.RowKeepMethod = _annotationItems(241).ParagraphValues(0)
            If _chartParams.StagesSpecType = 0 Then
                _chartParams.StageVar = SpecParser.ReadFirstValue(0, _annotationItems(227).ParagraphValues(0)) : _factorsE = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(227).ParagraphValues(0), 0, 0, _batchSize, _factorsE)

                ' check if different number of values for each response variable
                _stageObsCount = 0
                If _batchSize > 0 Then
                    ' only one variable
                    _chartParams.StageVar = _factorsE(1).Var.VarNo
                    _chartParams.StageVarFormat = _factorsE(1).Var.Format
                    _chartParams.StageVarDataType = _factorsE(1).Var.DataType
                    ' get the number of rows in the subgroup
                    _stageObsCount = CellWriter.CountObservations(_chartParams.StageVar, _sectionId)
                End If
                ' CalcRows.Method is replaced here: 7 means stages come from a column and 6 means
                ' they do not. The slot-4 value read earlier no longer applies to CalcRows.
                _chartParams.CalcRows.Method = 7
            Else
                _chartParams.CalcRows.Method = 6
            End If

            ' This default suffix stays in place unless RowKeepMethod is 1 or 2, in which case one
            ' of the blocks below replaces it.
            _sectionSuffix = StringTable.GetString(987129) ' default values
            If _chartParams.CalcRows.RowKeepMethod = 1 Then
                _chartParams.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, _annotationItems(242).ParagraphValues(0)) : _factorsK = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(242).ParagraphValues(0), 0, 0, _warningCount, _factorsK)

                _keepRowsObsCount = 0
                If _warningCount > 0 Then
                    ' only one variable
                    _chartParams.KeepRowsCalcMultVar = _factorsK(1).Var.VarNo
                    _chartParams.KeepRowsCalcMultVarFormat = _factorsK(1).Var.Format
                    _chartParams.KeepRowsCalcMultVarDataType = _factorsK(1).Var.DataType
                    ' get the number of rows in the subgroup
                    _keepRowsObsCount = CellWriter.CountObservations(_chartParams.KeepRowsCalcMultVar, _sectionId)
                End If
                _chartParams.KeepRowsCalcMultVal = _annotationItems(243).ParagraphValues(0)
                _sectionSuffix = StringTable.GetString(920577) & _annotationItems(242).ParagraphValues(0) & StringTable.GetString(920592) & _annotationItems(243).ParagraphValues(0)
            End If
            If _chartParams.CalcRows.RowKeepMethod = 2 Then
                _chartParams.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, _annotationItems(244).ParagraphValues(0)) : _factorsL = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(244).ParagraphValues(0), 0, 0, _messageCount, _factorsL)

                _removeRowsObsCount = 0
                If _messageCount > 0 Then
                    ' only one variable
                    _chartParams.RemoveRowsCalcMultVar = _factorsL(1).Var.VarNo
                    _chartParams.RemoveRowsCalcMultVarFormat = _factorsL(1).Var.Format
                    _chartParams.RemoveRowsCalcMultVarDataType = _factorsL(1).Var.DataType
                    ' get the number of rows in the subgroup
                    _removeRowsObsCount = CellWriter.CountObservations(_chartParams.RemoveRowsCalcMultVar, _sectionId)
                End If
                _chartParams.RemoveRowsCalcMultVal = _annotationItems(245).ParagraphValues(0)
                _sectionSuffix = StringTable.GetString(920577) & _annotationItems(244).ParagraphValues(0) & StringTable.GetString(920609) & _annotationItems(245).ParagraphValues(0)
            End If
        End If

        _chartParams.RSpecType = _annotationItems(233).ParagraphValues(0)
        _chartParams.RValues = _annotationItems(234).ParagraphValues(0)
        ' get the parameters
        ' - the percent of the central control lines
        _chartParams.PrimaryMult = MathHelper.ReadDouble(_annotationItems(12).ParagraphValues(0))
        _chartParams.SecondaryMult = MathHelper.ReadDouble(_annotationItems(13).ParagraphValues(0))
        ' - assign the flags if the lines have to be shown
        _chartParams.PrimaryFlag = 1
        _chartParams.SecondaryFlag = 1
        If _chartParams.PrimaryMult = 0 Then _chartParams.PrimaryFlag = 0
        If _chartParams.SecondaryMult = 0 Then _chartParams.SecondaryFlag = 0
        ' get the user entered fixed specs and targets
        _sampleRate = MathHelper.ReadDouble(_annotationItems(32).ParagraphValues(0))
        _basePlateArea = MathHelper.ReadDouble(_annotationItems(19).ParagraphValues(0))
        ' - get the upper and lower specification
        Call ControlChartRules.ParseSampleText(_annotationItems(33).ParagraphValues(0), _chartParams.LowerSpecFlag, _chartParams.LowerSpec)
        Call ControlChartRules.ParseSampleText(_annotationItems(34).ParagraphValues(0), _chartParams.UpperSpecFlag, _chartParams.UpperSpec)
        Call ControlChartRules.ParseSampleText(_annotationItems(35).ParagraphValues(0), _chartParams.TargetFlag, _chartParams.Target)
        ' get the normal table key
        _axisCount = _annotationItems(15).ParagraphValues(0)
        ' get the fixed mean and sigma
        If _chartParams.StageType = 0 Then
            ' Without stages, a single fixed mean and a single fixed sigma are read. With stages,
            ' ReadStageValues is called with group 1 for the mean (filling _sectionDepths) and
            ' group 2 for the sigma (filling _sectionWidths), each bounded by _sectionId.
            Call ChartCalculator.GetFixedMean(36, 37, 38, _chartParams.FixedMeanInt, _chartParams.fixedxbar, _annotationItems)
            Call ChartCalculator.GetFixedSigma(_axisCount, 40, 41, _columnCount, _chartParams.FixedSigma, _annotationItems)
        Else
            Call ChartCalculator.ReadStageValues(1, 36, 37, 38, _chartParams.FixedMeanInt, _sectionDepths, _sectionId, _firstIndex, _annotationItems)
            Call ChartCalculator.ReadStageValues(2, _axisCount, 40, 41, _columnCount, _sectionWidths, _sectionId, _secondIndex, _annotationItems)
        End If
        ' get the fixed mean
        _thirdIndex = _chartParams.FixedMeanInt
        ' get the fixed sigma
        _fourthIndex = _axisCount
        ' get the number of decimals to display
        _panelIndex = MathHelper.ReadDouble(_annotationItems(66).ParagraphValues(0))
        ' The label format is nine '#' placeholders, a separator string, then one '0' per decimal
        ' place. For example, slot 66 = 3 gives "#########", the separator and "000". Zero or a
        ' negative value uses the other format string instead.
        If _panelIndex > 0 Then
            _chartParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, _panelIndex)
        Else
            _chartParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(5586)
        End If

        ' _sampleIndex is a 0/1 switch: 0 when the slot-31 number is 0, and 1 for any other value,
        ' including negatives.
        _selectionEnd = MathHelper.ReadDouble(_annotationItems(31).ParagraphValues(0))
        If _selectionEnd = 0 Then
            _sampleIndex = 0
        Else
            _sampleIndex = 1
        End If
        ' default other options
        _chartParams.ShowMean = 1
        _chartParams.showtrend = 1
        _chartParams.showIndData = 1
        _chartParams.showspecs = 1
        _chartParams.showzones = 1
        _chartParams.UseRuns = 1
        ' get the options from the dialog 
        _chartParams.Showruns = 1
        _chartParams.ShowEwmaXbar = _annotationItems(51).ParagraphValues(0)
        _chartParams.ShowMA = _annotationItems(53).ParagraphValues(0)
        _chartParams.MaWidth = MathHelper.ReadDouble(_annotationItems(18).ParagraphValues(0))
        _chartParams.ShowEwmaR = _annotationItems(52).ParagraphValues(0)
        _chartParams.Ewma = MathHelper.ReadDouble(_annotationItems(17).ParagraphValues(0))
        ' get the ewmaFactor in case they use it
        Call ProgressReporter.DoEvents()
        ' The EWMA factor is worked out only when an EWMA line is shown. For example, Ewma = 0.2
        ' gives 0.2 / 1.8 ≈ 0.111. Otherwise EwmaFactor keeps whatever value it already had.
        If _chartParams.ShowEwmaXbar <> 0 Or _chartParams.ShowEwmaR <> 0 Then
            _chartParams.EwmaFactor = _chartParams.Ewma / (2 - _chartParams.Ewma)
        End If
        _chartParams.showCap = _annotationItems(47).ParagraphValues(0)

        ' These two switches stay in class fields rather than in _chartParams, and are read
        ' elsewhere in the class.
        _emitSectionNotes = _annotationItems(48).ParagraphValues(0)
        _emitRowNotes = _annotationItems(46).ParagraphValues(0)
        _chartParams.ShowXBARplot = _annotationItems(49).ParagraphValues(0)
        _chartParams.ShowHistogram = _annotationItems(55).ParagraphValues(0)
        _chartParams.ShowRplot = _annotationItems(50).ParagraphValues(0)
        _chartParams.rowvarskip = MathHelper.ReadDouble(_annotationItems(16).ParagraphValues(0))
        _chartParams.showOOClabels = 1
        ' set the percentiles used to create the grid lines and reference lines
        _panelIndex = 0
        ' Counts from -3.5 to 3.5 in steps of one, storing each value in _extraCoefficients
        ' starting at index 1. With a fractional counter this gives eight entries, from -3.5
        ' through 3.5.
        For _extraLimit = -3.5 To 3.5
            _panelIndex = _panelIndex + 1 : _extraCoefficients(_panelIndex) = _extraLimit
        Next _extraLimit
        ' Entries 2 to 25 are filled from _noteTexts(51) to _noteTexts(74), an offset of 49. Entry
        ' 1 of LowerLimitValues is not set here.
        For _panelIndex = 2 To 25
            LowerLimitValues(_panelIndex) = MathHelper.StringToDouble(_noteTexts(_panelIndex + 49))
        Next _panelIndex
        ' The same indices 2 to 25 come from _noteTexts(76) to _noteTexts(99), an offset of 74.
        ' For example, index 2 reads entry 76.
        For _panelIndex = 2 To 25
            MinCountValues(_panelIndex) = MathHelper.StringToDouble(_noteTexts(_panelIndex + 74))
        Next _panelIndex
        _deviationValue = 6.28318530717958
        ' 2 * 3.14159265358979
        _axisIndex = _annotationItems(44).ParagraphValues(0)
        ' get the factor for each row of data
        _sectionId = CellWriter.GetCount()

        ' The row-label column is optional. _maxObsCount starts at 0 and becomes this column's
        ' count when a variable is found. The slot loop below then raises it to the largest count.
        _chartParams.LabelVar = SpecParser.ReadFirstValue(0, _annotationItems(2).ParagraphValues(0)) : _factorsA = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(2).ParagraphValues(0), 0, 0, _resolutionDpi, _factorsA)

        _maxObsCount = 0
        If _resolutionDpi > 0 Then
            ' only one variable
            _chartParams.LabelVar = _factorsA(1).Var.VarNo
            _chartParams.LabelVarFormat = _factorsA(1).Var.Format
            _chartParams.LabelVarDataType = _factorsA(1).Var.DataType
            ' get the number of rows in the subgroup
            _maxObsCount = CellWriter.CountObservations(_chartParams.LabelVar, _sectionId)
        End If

        ' The point-label column follows the same pattern. When found, it takes slot NumVars + 2
        ' in _factorsO below.
        _chartParams.PointLabelVar = SpecParser.ReadFirstValue(0, _annotationItems(228).ParagraphValues(0)) : _factorsD = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(228).ParagraphValues(0), 0, 0, _delayCount, _factorsD)

        _pointLabelObsCount = 0
        If _delayCount > 0 Then
            ' only one variable
            _chartParams.PointLabelVar = _factorsD(1).Var.VarNo
            _chartParams.PointLabelVarFormat = _factorsD(1).Var.Format
            _chartParams.PointLabelVarDataType = _factorsD(1).Var.DataType
            ' get the number of rows in the subgroup
            _pointLabelObsCount = CellWriter.CountObservations(_chartParams.PointLabelVar, _sectionId)
        End If

        ' Input type 1 reads every response column into _factorsO and sets NumVars. With no
        ' response column, the note text 37 becomes the error message and control jumps to
        ' ProcErr, skipping the page refresh in ProcExit.
        If _chartParams.InputType = 1 Then CellWriter.ReadVariables(_annotationItems(1).ParagraphValues(0), 0, 0, _chartParams.NumVars, _factorsO) : If _chartParams.NumVars < 1 Then _errorMessage = _noteTexts(37) : GoTo ProcErr ' need at least one response variable for calculations
        ' get the model for getting the ordered levels and orders vector to order the groups
        _maxRows = 2 : ReDim _cellIndices(_maxRows), _labelGrid(_maxRows, 1)
        CellWriter.ParseColumnList(1, _annotationItems(56).ParagraphValues(0), _cellIndices, _labelGrid)
        CellWriter.ParseColumnList(2, _annotationItems(57).ParagraphValues(0), _cellIndices, _labelGrid)
        Call ProgressReporter.DoEvents()
        ' These take only the first number from each ordering spec, independently of the parsed
        ' lists above.
        _dofCount = SpecParser.ReadFirstValue(0, _annotationItems(56).ParagraphValues(0))
        _seedValue = SpecParser.ReadFirstValue(0, _annotationItems(57).ParagraphValues(0))
        ' determine if need to order the groups
        _sectionTotal = 0
        ' _sectionTotal becomes 1 as soon as any parsed entry in either group is positive. The
        ' inner Exit For and the outer check together stop both loops at the first hit.
        For _sectionIndex = 1 To _maxRows
            For _layerCount = 1 To _cellIndices(_sectionIndex)
                If _labelGrid(_sectionIndex, _layerCount) > 0 Then _sectionTotal = 1 : Exit For
            Next _layerCount
            If _sectionTotal = 1 Then Exit For
        Next _sectionIndex

        _plotFlags(1) = 0 : _plotFlags(2) = 0
        ' The label column is appended after the response columns at index NumVars + 1. For
        ' example, with NumVars = 3 it sits at index 4, and _labelIndex becomes the last slot to
        ' describe.
        If _chartParams.LabelVar > 0 Then
            Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.LabelVar, _varInfo)
            _labelIndex = _chartParams.NumVars + 1
            _extraCount = _labelIndex
            ReDim Preserve _factorsO(_labelIndex) : _factorsO(_labelIndex) = _factorsA(1)
        Else
            _labelIndex = _chartParams.NumVars
        End If

        ' The point-label column always goes to NumVars + 2, even without a label column. In that
        ' case _labelIndex skips one slot, and _varInfo ends up holding this column's format.
        If _chartParams.PointLabelVar > 0 Then
            Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _chartParams.PointLabelVar, _varInfo)
            _labelIndex = _chartParams.NumVars + 2
            _extraTotal = _labelIndex
            ReDim Preserve _factorsO(_labelIndex) : _factorsO(_labelIndex) = _factorsD(1)
        End If

        ' get the variable descriptions
        ReDim _extraNamesA(_labelIndex), _extraNamesB(_labelIndex)
        ' Slot 0 holds a fixed heading and an empty second name. Slots 1 through _labelIndex get
        ' names built from _factorsO.
        _extraNamesA(0) = _noteTexts(3) : _extraNamesB(0) = ""
        ReDim _valueTypesA(_labelIndex)
        _startNodeId = 0 : _memberCount = 0
        ' Over all slots, _startNodeId ends as the highest column number and _maxObsCount as the
        ' largest observation count. _memberCount becomes 1 when two neighbouring response columns
        ' are more than one apart.
        For _panelIndex = 1 To _labelIndex
            _extraNamesA(_panelIndex) = ColumnWriter.FormatFactor(_factorsO(_panelIndex), _axisIndex, 0)
            _valueTypesA(_panelIndex) = _factorsO(_panelIndex).Var
            If _startNodeId < _factorsO(_panelIndex).Var.VarNo Then
                _startNodeId = _factorsO(_panelIndex).Var.VarNo
            End If
            ' Only neighbouring response columns are compared, never label slots. For example,
            ' columns 3, 4, 5 leave _memberCount at 0, while columns 3 and 5 differ by 2 and set
            ' it to 1.
            If _panelIndex <= _chartParams.NumVars And _panelIndex > 1 Then If Math.Abs(_factorsO(_panelIndex).Var.VarNo - _factorsO(_panelIndex - 1).Var.VarNo) > 1 Then _memberCount = 1
            ' Every slot, including label slots, can raise _maxObsCount, so the largest column
            ' sets the row count for input type 1.
            _printCount = CellWriter.CountObservations(_factorsO(_panelIndex).Var.VarNo, _sectionId)
            If _printCount > _maxObsCount Then _maxObsCount = _printCount
            ProgressReporter.DoEvents()
        Next _panelIndex

        ' get the subgroup name if there is no labelVar specified
        If _chartParams.InputType = 0 Then
            ' For input type 0, the count from the slot loop is replaced by the subgroup column's
            ' count, or by the response column's count when a fixed subgroup size is used.
            If _chartParams.SubgroupType = 0 Then
                _maxObsCount = CellWriter.CountObservations(_chartParams.SubgroupVar, _sectionId)
            Else
                _maxObsCount = CellWriter.CountObservations(_chartParams.RespVar, _sectionId)
            End If
        End If
        ' From here on, _sectionId is the chart's row count rather than the sheet count, and it
        ' becomes NumRows.
        _sectionId = _maxObsCount

        ' get the variable names from the XL array
        If _chartParams.NumVars = 1 Then _memberCount = 1
        ' When the columns are not one contiguous block, or there is only one, each name is listed
        ' with a separator between them. Otherwise only the first and last names are joined, for
        ' example "A" + separator + "C" for columns A, B, C.
        If _chartParams.InputType = 1 Then
            If _memberCount = 1 Then
                For _panelIndex = 1 To _chartParams.NumVars
                    _extraText = _extraText & _factorsO(_panelIndex).VarName : If _panelIndex < _chartParams.NumVars Then _extraText = _extraText & StringTable.GetString(37148)
                Next _panelIndex
            Else
                _extraText = _factorsO(1).VarName & StringTable.GetString(1743) & _factorsO(_chartParams.NumVars).VarName
            End If
        End If

        ' The last slot is marked as text. The format kept in _varInfo is copied only when it is
        ' non-empty, and that format comes from the most recent GetVariableInfo call.
        If _chartParams.LabelVar > 0 Or _chartParams.PointLabelVar > 0 Then
            _valueTypesA(_labelIndex).InternalType = FENBEFEN.Enums._InternalType.Text
            If Len(_varInfo.Format) > 0 Then
                _valueTypesA(_labelIndex).Format = _varInfo.Format ' 11.7.5 pass on format
                _valueTypesA(_labelIndex).formatflag = 1
            End If
        End If

        ' get the number of rows
        _chartParams.NumRows = _sectionId
        ' assign the rows
        _chartParams.RowStart = 1 : _chartParams.RowStop = _chartParams.NumRows
        ' Slot 45 is mapped to 0 decimal places when it is 1, and to 2 for any other value.
        _decimalPlaces = _annotationItems(45).ParagraphValues(0)
        If _decimalPlaces = 1 Then _decimalPlaces = 0 Else _decimalPlaces = 2
        ' First pass. The document, rulers and titles are set up once, and page index 1 marks this
        ' pass for CalculateXbarChart. A non-empty _errorMessage stops the run before anything is
        ' built.
        Call ReportPrinter.ResetDocument(_heType)
        Call InitializeRulers()
        Call SetReportTitles()
        _pageIndex = 1
        Call CalculateXbarChart()
        If Len(_errorMessage) > 0 Then GoTo ProcErr
        Call BuildReport()
        ' Second pass. The same row settings are read again, this time from slots 8, 9, 10 and 164
        ' instead of 4, 5, 6 and 163. The suffix is cleared so methods 0 to 3 under input type 1
        ' again leave it empty.
        _sectionSuffix = ""
        _chartParams.CalcRows.Method = _annotationItems(8).ParagraphValues(0)
        _chartParams.CalcRows.FirstRow = MathHelper.ReadDouble(_annotationItems(9).ParagraphValues(0))
        _chartParams.CalcRows.LastRow = MathHelper.ReadDouble(_annotationItems(10).ParagraphValues(0))
        _chartParams.CalcRows.N = MathHelper.ReadDouble(_annotationItems(164).ParagraphValues(0))

        _chartParams.ChartRows.Method = _annotationItems(8).ParagraphValues(0)
        _chartParams.ChartRows.FirstRow = MathHelper.ReadDouble(_annotationItems(9).ParagraphValues(0))
        _chartParams.ChartRows.LastRow = MathHelper.ReadDouble(_annotationItems(10).ParagraphValues(0))
        _chartParams.ChartRows.N = MathHelper.ReadDouble(_annotationItems(164).ParagraphValues(0))
        ' get the stage information
        If _chartParams.StageType = 0 Then
            ' This mirrors the first-pass filter but uses slots 221 to 224 for the keep and remove
            ' columns and values. The response, subgroup and label settings read earlier are kept
            ' unchanged.
            If _chartParams.CalcRows.Method = 4 Then
                _chartParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, _annotationItems(221).ParagraphValues(0)) : _factorsG = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(221).ParagraphValues(0), 0, 0, _bufferSize, _factorsG)

                _firstRow2 = 0
                If _bufferSize > 0 Then
                    ' only one variable
                    _chartParams.KeepRowsCalcOneVar = _factorsG(1).Var.VarNo
                    _chartParams.KeepRowsCalcOneVarFormat = _factorsG(1).Var.Format
                    _chartParams.KeepRowsCalcOneVarDataType = _factorsG(1).Var.DataType
                    ' get the number of rows in the subgroup
                    _firstRow2 = CellWriter.CountObservations(_chartParams.KeepRowsCalcOneVar, _sectionId)
                End If
                _chartParams.KeepRowsCalcOneVal = _annotationItems(222).ParagraphValues(0)
            End If
            If _chartParams.CalcRows.Method = 5 Then
                _chartParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, _annotationItems(223).ParagraphValues(0)) : _factorsH = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(223).ParagraphValues(0), 0, 0, _cacheSize, _factorsH)

                _lastRow = 0
                If _cacheSize > 0 Then
                    ' only one variable
                    _chartParams.RemoveRowsCalcOneVar = _factorsH(1).Var.VarNo
                    _chartParams.RemoveRowsCalcOneVarFormat = _factorsH(1).Var.Format
                    _chartParams.RemoveRowsCalcOneVarDataType = _factorsH(1).Var.DataType
                    ' get the number of rows in the subgroup
                    _lastRow = CellWriter.CountObservations(_chartParams.RemoveRowsCalcOneVar, _sectionId)
                End If
                _chartParams.RemoveRowsCalcOneVal = _annotationItems(224).ParagraphValues(0)
            End If
            ' The suffix logic is the same as in the first pass, applied to the second-pass slots.
            If _chartParams.InputType = 1 Then
                Select Case _chartParams.CalcRows.Method
                    Case 0, 1, 2, 3
                        ' do nothing
                    Case 4
                        _chartParams.CalcRows.RowKeepMethod = 1
                        _sectionSuffix = StringTable.GetString(920577) & _annotationItems(221).ParagraphValues(0) & StringTable.GetString(920592) & _annotationItems(222).ParagraphValues(0)
                    Case 5
                        _chartParams.CalcRows.RowKeepMethod = 1
                        _sectionSuffix = StringTable.GetString(920577) & _annotationItems(223).ParagraphValues(0) & StringTable.GetString(920609) & _annotationItems(224).ParagraphValues(0)
                End Select

            Else
                ' assign first and last rows or subgroup rows or stage computation rows
                Select Case _chartParams.CalcRows.Method
                    Case 0
                        _sectionSuffix = StringTable.GetString(986919)
                    Case 1
                        _sectionSuffix = StringTable.GetString(986958) & _annotationItems(9).ParagraphValues(0) & StringTable.GetString(920361) & _annotationItems(10).ParagraphValues(0)
                    Case 2
                        _sectionSuffix = StringTable.GetString(987009) & _annotationItems(164).ParagraphValues(0) & StringTable.GetString(920730)
                    Case 3
                        _sectionSuffix = StringTable.GetString(987070) & _annotationItems(164).ParagraphValues(0) & StringTable.GetString(920730)
                    Case 4
                        _sectionSuffix = StringTable.GetString(920577) & _annotationItems(221).ParagraphValues(0) & StringTable.GetString(920592) & _annotationItems(222).ParagraphValues(0)
                    Case 5
                        _sectionSuffix = StringTable.GetString(920577) & _annotationItems(223).ParagraphValues(0) & StringTable.GetString(920609) & _annotationItems(224).ParagraphValues(0)
                End Select

            End If
        Else
            ' The staged second pass reads RowKeepMethod from slot 246, with the keep pair at
            ' 247/248 and the remove pair at 249/250. The stage column still comes from slot 227,
            ' the same slot the first pass used.
            _chartParams.CalcRows.RowKeepMethod = _annotationItems(246).ParagraphValues(0)
            If _chartParams.StagesSpecType = 0 Then
                _chartParams.StageVar = SpecParser.ReadFirstValue(0, _annotationItems(227).ParagraphValues(0)) : _factorsE = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(227).ParagraphValues(0), 0, 0, _batchSize, _factorsE)

                ' check if different number of values for each response variable
                _stageObsCount = 0
                If _batchSize > 0 Then
                    ' only one variable
                    _chartParams.StageVar = _factorsE(1).Var.VarNo
                    _chartParams.StageVarFormat = _factorsE(1).Var.Format
                    _chartParams.StageVarDataType = _factorsE(1).Var.DataType
                    ' get the number of rows in the subgroup
                    _stageObsCount = CellWriter.CountObservations(_chartParams.StageVar, _sectionId)
                End If
                _chartParams.CalcRows.Method = 7
            Else
                _chartParams.CalcRows.Method = 6
            End If

            _sectionSuffix = StringTable.GetString(987129) ' default values
            If _chartParams.CalcRows.RowKeepMethod = 1 Then
                _chartParams.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, _annotationItems(247).ParagraphValues(0)) : _factorsK = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(247).ParagraphValues(0), 0, 0, _warningCount, _factorsK)

                _keepRowsObsCount = 0
                If _warningCount > 0 Then
                    ' only one variable
                    _chartParams.KeepRowsCalcMultVar = _factorsK(1).Var.VarNo
                    _chartParams.KeepRowsCalcMultVarFormat = _factorsK(1).Var.Format
                    _chartParams.KeepRowsCalcMultVarDataType = _factorsK(1).Var.DataType
                    ' get the number of rows in the subgroup
                    _keepRowsObsCount = CellWriter.CountObservations(_chartParams.KeepRowsCalcMultVar, _sectionId)
                End If
                _chartParams.KeepRowsCalcMultVal = _annotationItems(248).ParagraphValues(0)
                _sectionSuffix = StringTable.GetString(920577) & _annotationItems(247).ParagraphValues(0) & StringTable.GetString(920592) & _annotationItems(248).ParagraphValues(0)
            End If
            If _chartParams.CalcRows.RowKeepMethod = 2 Then
                _chartParams.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, _annotationItems(249).ParagraphValues(0)) : _factorsL = New Factors.FactorType(1) {} : CellWriter.ReadVariables(_annotationItems(249).ParagraphValues(0), 0, 0, _messageCount, _factorsL)

                _removeRowsObsCount = 0
                If _messageCount > 0 Then
                    ' only one variable
                    _chartParams.RemoveRowsCalcMultVar = _factorsL(1).Var.VarNo
                    _chartParams.RemoveRowsCalcMultVarFormat = _factorsL(1).Var.Format
                    _chartParams.RemoveRowsCalcMultVarDataType = _factorsL(1).Var.DataType
                    ' get the number of rows in the subgroup
                    _removeRowsObsCount = CellWriter.CountObservations(_chartParams.RemoveRowsCalcMultVar, _sectionId)
                End If
                _chartParams.RemoveRowsCalcMultVal = _annotationItems(250).ParagraphValues(0)
                _sectionSuffix = StringTable.GetString(920577) & _annotationItems(249).ParagraphValues(0) & StringTable.GetString(920609) & _annotationItems(250).ParagraphValues(0)
            End If
        End If

        ' Before the second calculation, the fixed-mean switch and _columnCount are set to 1 and
        ' _axisCount is set to 3, whatever the dialog said. The dialog's values remain only in
        ' _thirdIndex and _fourthIndex.
        _chartParams.FixedMeanInt = 1
        _columnCount = 1
        _axisCount = 3
        _pageIndex = 2
        Call CalculateXbarChart()
        If Len(_errorMessage) > 0 Then GoTo ProcErr
        ' Subgroup statistics are computed only in this second pass, between the calculation and
        ' the report build.
        Call ComputeSubgroupStatistics()
        Call BuildReport()

        ' The settings report is written only after both passes succeed. Control then falls
        ' through into ProcExit.
        Call _panelForm.WriteProcSettingsReport(1, _heType)
' The normal exit, also reached through Resume from PassErr. It refreshes the page display and
' restores the cursor.
ProcExit:
        Call ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub
' Catches runtime errors raised after On Error GoTo PassErr. It shows the generic fatal error
' instead of _errorMessage and then resumes at ProcExit.
PassErr:
        System.Windows.Forms.Cursor.Current = Cursors.Default : Call StringSplitter.ShowFatalError() : Resume ProcExit
' Reached only by GoTo, when there are no response columns or CalculateXbarChart sets
' _errorMessage. It shows that text and ends the method without the page refresh done in ProcExit.
ProcErr:
        System.Windows.Forms.Cursor.Current = Cursors.Default : MsgBox(_errorMessage)
    End Sub
#End Region
End Class
End Namespace
