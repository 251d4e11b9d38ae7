' Reads a chart's settings from numbered cell records into the shared Parameters object and this
' builder's fields, then runs two chart passes. Each setting comes from ParagraphValues(0) of a
' fixed slot. The first pass takes its row selection from slots 4–6 and 163, plus the keep/remove
' slots 217–220 or 241–245. It then calls BuildChart, FillXbarValues and GenerateReport. The
' second pass reloads the row selection from slots 8–10, 164, 221–224 and 246–250, forces fixed
' mean, sigma and stage values, and calls BuildChart and GenerateReport again. Runtime errors go
' to L3; a nonempty _errorMessage goes to Continue4, which shows a message box.
Namespace Reporting
    Partial Friend NotInheritable Class ControlChartBuilder
        ''' <summary>
        ''' gAs is kept as _annotations and read only by slot index. frmAnal is kept as _panel,
        ''' which is used only at the end to write the settings report. saveControl is handed to
        ''' ValueTools.LoadLabels, which fills Captions.
        ''' </summary>
        Friend Sub ConfigureChartFromParameters(ByRef saveControl As Integer, ByRef gAs() As ReportTypes.CellRecord, ByRef frmAnal As FENBEFEN.PanelFrm)

            ' The highest slot read below is 251, so gAs must reach that index. A shorter array
            ' raises an error at the first out-of-range read, and by then the handler at L3 is
            ' active.
            _annotations = gAs
            _panel = frmAnal
            FitArrayHelper.ResetPlot(_plotInput)
            ReportPrinter.InitializeRuler(Document.TitleRuler)
            XbarLimitCalculator.InitParameters(Parameters)
            ' New Object(6) gives seven elements, indexes 0 to 6; the other two arrays get three
            ' and two elements.
            _rawValues = New Object(6) {}
            FitArrayHelper.ResetSpecs(1, _scatterPlotSpecs)
            ' The wait cursor is set before the error handler exists. Every exit below sets
            ' Cursors.Default back: the success path through L2, L3 then L2, and Continue4.
            Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            _labelTexts = New String(2) {}
            _sectionNames = New String(1) {}
            ' From here on, any runtime error jumps to L3. Parameters fields already assigned by
            ' then keep their values, since nothing below rolls them back.
            On Error GoTo L3

            '================================
            'get histogram and analysis rules
            '================================
            _outputCount = 1
            _description = ""
            ' Must run before any Captions read below. This method later uses Captions(3),
            ' Captions(37), Captions(51) to Captions(74) and Captions(76) to Captions(99).
            ValueTools.LoadLabels(saveControl, Captions)

            '===============================
            'get Analysis specific variables
            '===============================
            Parameters.RangeChart = 1
            ' Flag slots go straight through CInt, while numeric slots go through
            ' MathHelper.ReadDouble first. CInt rounds a Double to the nearest integer with ties
            ' to even, so a read value of 2.5 becomes 2 and 3.5 becomes 4.
            Parameters.showCusum = CInt(_annotations(54).ParagraphValues(0))
            Parameters.CusumH = MathHelper.ReadDouble(_annotations(121).ParagraphValues(0))
            Parameters.CuSumK = MathHelper.ReadDouble(_annotations(122).ParagraphValues(0))
            Parameters.CalcRows.rowList = CStr(_annotations(166).ParagraphValues(0))
            Parameters.CuSumRestart = CInt(MathHelper.ReadDouble(_annotations(123).ParagraphValues(0)))
            Parameters.CuSumStart = CInt(MathHelper.ReadDouble(_annotations(251).ParagraphValues(0)))
            Parameters.ShowLowerLimit = CInt(_annotations(165).ParagraphValues(0))
            Parameters.shownormal = CInt(_annotations(125).ParagraphValues(0))
            Parameters.normalcount = CInt(MathHelper.ReadDouble(_annotations(126).ParagraphValues(0)))
            Parameters.showHistoSpecs = CInt(_annotations(203).ParagraphValues(0))

            ' CalcRows and ChartRows are loaded from the same four slots, so they start identical.
            ' The multiple-stages branch later changes only CalcRows (Method to 6 or 7, and
            ' RowKeepMethod), so ChartRows.Method keeps slot 4's value.
            Parameters.CalcRows.Method = CInt(_annotations(4).ParagraphValues(0))
            Parameters.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(_annotations(5).ParagraphValues(0)))
            Parameters.CalcRows.LastRow = CInt(MathHelper.ReadDouble(_annotations(6).ParagraphValues(0)))
            Parameters.CalcRows.N = CInt(MathHelper.ReadDouble(_annotations(163).ParagraphValues(0)))

            Parameters.ChartRows.Method = CInt(_annotations(4).ParagraphValues(0))
            Parameters.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(_annotations(5).ParagraphValues(0)))
            Parameters.ChartRows.LastRow = CInt(MathHelper.ReadDouble(_annotations(6).ParagraphValues(0)))
            Parameters.ChartRows.N = CInt(MathHelper.ReadDouble(_annotations(163).ParagraphValues(0)))

            Parameters.ReportSubTitle = CStr(_annotations(42).ParagraphValues(0))
            Parameters.PlotSubtitle = CStr(_annotations(43).ParagraphValues(0))


            '====================================
            'Get cusum specific variables
            '====================================
            _unitSystem = ""
            ' _numRows holds the sheet count and is the bound passed to CountObservations. It
            ' is re-read before the label variables and later replaced by the observation count.
            _numRows = CellWriter.GetCount()
            Parameters.InputType = CInt(_annotations(207).ParagraphValues(0))
            _edgeCount = 0
            _statusMessage = ""
            ' Every variable lookup in this method follows one pattern. ReadFirstValue supplies a
            ' fallback number, and ReDim (1) makes room for the first factor. ReadVariables fills
            ' the count and the factors from index 1. The fallback is replaced by factor 1's
            ' VarNo, format and data type only when the count is above zero.
            If Parameters.InputType = 0 Then
                Parameters.RespVar = SpecParser.ReadFirstValue(0, _annotations(208).ParagraphValues(0))
                ReDim _responseFactors(1)
                CellWriter.ReadVariables(_annotations(208).ParagraphValues(0), 0, 0, _responseVarCount, _responseFactors)
                _responseRowCount = 0
                ' When the slot names no variable, RespVar keeps the value from ReadFirstValue and
                ' _responseRowCount stays 0.
                If _responseVarCount > 0 Then
                    Parameters.RespVar = _responseFactors(1).Var.VarNo
                    Parameters.RespVarFormat = _responseFactors(1).Var.Format
                    Parameters.RespVarDataType = _responseFactors(1).Var.DataType
                    ' At this point _numRows is still the sheet count from GetCount, so it bounds
                    ' these observation counts.
                    _responseRowCount = CellWriter.CountObservations(Parameters.RespVar, _numRows)
                    _statusMessage = _responseFactors(1).VarName
                End If
                ' SubgroupType 0 takes subgroups from the column named in slot 209. Any other
                ' value takes a fixed subgroup size from slot 211 instead, and no subgroup column
                ' is read.
                Parameters.SubgroupType = CInt(_annotations(225).ParagraphValues(0))
                If Parameters.SubgroupType = 0 Then
                    Parameters.SubgroupVar = SpecParser.ReadFirstValue(0, _annotations(209).ParagraphValues(0))
                    ReDim _subgroupFactors(1)
                    CellWriter.ReadVariables(_annotations(209).ParagraphValues(0), 0, 0, _subgroupVarCount, _subgroupFactors)
                    _subgroupRowCount = 0
                    If _subgroupVarCount > 0 Then
                        Parameters.SubgroupVar = _subgroupFactors(1).Var.VarNo
                        Parameters.SubgroupVarFormat = _subgroupFactors(1).Var.Format
                        Parameters.SubgroupVarDataType = _subgroupFactors(1).Var.DataType
                        _subgroupRowCount = CellWriter.CountObservations(Parameters.SubgroupVar, _numRows)
                    End If
                Else
                    Parameters.SubgroupSize = CInt(_annotations(211).ParagraphValues(0))
                    ' Only the fixed-size path with size 1 sets _edgeCount. That flag later moves
                    ' the input to multiple-column handling and reads the response columns from
                    ' slot 208 instead of slot 1.
                    If Parameters.SubgroupSize = 1 Then
                        _edgeCount = 1
                    End If

                End If

            End If

            ' Trace: InputType 0, SubgroupType 1 and SubgroupSize 1 give _edgeCount 1. InputType
            ' then becomes 1 and the response name stored in _statusMessage is dropped. The status
            ' text is rebuilt later from the column list.
            If _edgeCount = 1 Then
                Parameters.InputType = 1
                _statusMessage = ""
            End If
            '=================================
            'Get Calc row method and stage info
            '=================================
            Parameters.StageType = CInt(_annotations(239).ParagraphValues(0))
            Parameters.StagesSpecType = CInt(_annotations(240).ParagraphValues(0))
            If Parameters.StageType = 0 Then 'Calc rows method
                ' Method 4 reads a keep column from slot 217 and a keep value from slot 218.
                ' Method 5 reads a remove column from slot 219 and a value from slot 220. Other
                ' methods read neither.
                If Parameters.CalcRows.Method = 4 Then
                    Parameters.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, _annotations(217).ParagraphValues(0))
                    ReDim _keepRowsOneFactors(1)
                    CellWriter.ReadVariables(_annotations(217).ParagraphValues(0), 0, 0, _keepRowsOneVarCount, _keepRowsOneFactors)
                    _keepRowsOneCount = 0
                    If _keepRowsOneVarCount > 0 Then
                        Parameters.KeepRowsCalcOneVar = _keepRowsOneFactors(1).Var.VarNo
                        Parameters.KeepRowsCalcOneVarFormat = _keepRowsOneFactors(1).Var.Format
                        Parameters.KeepRowsCalcOneVarDataType = _keepRowsOneFactors(1).Var.DataType
                        _keepRowsOneCount = CellWriter.CountObservations(Parameters.KeepRowsCalcOneVar, _numRows)
                    End If
                    Parameters.KeepRowsCalcOneVal = CStr(_annotations(218).ParagraphValues(0))
                End If
                If Parameters.CalcRows.Method = 5 Then
                    Parameters.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, _annotations(219).ParagraphValues(0))
                    ReDim _removeRowsOneFactors(1)
                    CellWriter.ReadVariables(_annotations(219).ParagraphValues(0), 0, 0, _removeRowsOneVarCount, _removeRowsOneFactors)
                    _removeRowsOneCount = 0
                    If _removeRowsOneVarCount > 0 Then
                        Parameters.RemoveRowsCalcOneVar = _removeRowsOneFactors(1).Var.VarNo
                        Parameters.RemoveRowsCalcOneVarFormat = _removeRowsOneFactors(1).Var.Format
                        Parameters.RemoveRowsCalcOneVarDataType = _removeRowsOneFactors(1).Var.DataType
                        _removeRowsOneCount = CellWriter.CountObservations(Parameters.RemoveRowsCalcOneVar, _numRows)
                    End If
                    Parameters.RemoveRowsCalcOneVal = CStr(_annotations(220).ParagraphValues(0))
                End If
                ' In the description strings, the fixed pieces come from StringTable by id. The
                ' slot text is inserted verbatim, not the resolved variable number.
                If Parameters.InputType = 1 Then 'Multiple columns
                    Select Case Parameters.CalcRows.Method
                        Case 0, 1, 2, 3 'nop
                        ' For multiple-column input, both method 4 and method 5 set RowKeepMethod
                        ' to 1.
                        Case 4
                            Parameters.CalcRows.RowKeepMethod = 1
                            _unitSystem = StringTable.GetString(920577) & _annotations(217).ParagraphValues(0) & _
                                          StringTable.GetString(920592) & _annotations(218).ParagraphValues(0)
                            ' removing
                        Case 5
                            Parameters.CalcRows.RowKeepMethod = 1
                            _unitSystem = StringTable.GetString(920577) & _annotations(219).ParagraphValues(0) & _
                                          StringTable.GetString(920609) & _annotations(220).ParagraphValues(0)
                    End Select
                Else ' single column
                    Select Case Parameters.CalcRows.Method
                        'chart sections ===============
                        Case 0
                            _unitSystem = StringTable.GetString(986919)
                        Case 1
                            _unitSystem = StringTable.GetString(986958) & _annotations(5).ParagraphValues(0) & _
                                          StringTable.GetString(920361) & _annotations(6).ParagraphValues(0)
                        Case 2
                            _unitSystem = StringTable.GetString(987009) & _annotations(163).ParagraphValues(0) & _
                                          StringTable.GetString(920730)
                        Case 3
                            _unitSystem = StringTable.GetString(987070) & _annotations(163).ParagraphValues(0) & _
                                          StringTable.GetString(920730)
                            'keep sections ===============
                        Case 4
                            _unitSystem = StringTable.GetString(920577) & _annotations(217).ParagraphValues(0) & _
                                          StringTable.GetString(920592) & _annotations(218).ParagraphValues(0)
                            ' removing
                        Case 5
                            _unitSystem = StringTable.GetString(920577) & _annotations(219).ParagraphValues(0) & _
                                          StringTable.GetString(920609) & _annotations(220).ParagraphValues(0)
                    End Select
                End If
            Else 'multiple stages method
                ' The trailing comment gives the meaning of slot 241: 0 none, 1 keep, 2 remove.
                ' Any other value reads no keep or remove column and leaves the default stage text
                ' from below.
                Parameters.CalcRows.RowKeepMethod = CInt(_annotations(241).ParagraphValues(0)) '0 = nop, 1 = keep, 2 = remove
                ' StagesSpecType 0 reads a stage column from slot 227 and sets the calc method to
                ' 7. Any other value sets method 6 and reads no stage column.
                If Parameters.StagesSpecType = 0 Then
                    Parameters.StageVar = SpecParser.ReadFirstValue(0, _annotations(227).ParagraphValues(0))
                    ReDim _stageFactors(1)
                    CellWriter.ReadVariables(_annotations(227).ParagraphValues(0), 0, 0, _stageVarCount, _stageFactors)
                    _stageRowCount = 0
                    If _stageVarCount > 0 Then
                        Parameters.StageVar = _stageFactors(1).Var.VarNo
                        Parameters.StageVarFormat = _stageFactors(1).Var.Format
                        Parameters.StageVarDataType = _stageFactors(1).Var.DataType
                        _stageRowCount = CellWriter.CountObservations(Parameters.StageVar, _numRows)
                    End If
                    Parameters.CalcRows.Method = 7
                Else
                    Parameters.CalcRows.Method = 6
                End If
                ' This default text stays only when RowKeepMethod is neither 1 nor 2; the keep and
                ' remove blocks overwrite it.
                _unitSystem = StringTable.GetString(987129)
                If Parameters.CalcRows.RowKeepMethod = 1 Then 'keep
                    Parameters.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, _annotations(242).ParagraphValues(0))
                    ReDim _keepRowsMultFactors(1)
                    CellWriter.ReadVariables(_annotations(242).ParagraphValues(0), 0, 0, _keepRowsMultVarCount, _keepRowsMultFactors)
                    _keepRowsMultCount = 0
                    If _keepRowsMultVarCount > 0 Then
                        Parameters.KeepRowsCalcMultVar = _keepRowsMultFactors(1).Var.VarNo
                        Parameters.KeepRowsCalcMultVarFormat = _keepRowsMultFactors(1).Var.Format
                        Parameters.KeepRowsCalcMultVarDataType = _keepRowsMultFactors(1).Var.DataType
                        _keepRowsMultCount = CellWriter.CountObservations(Parameters.KeepRowsCalcMultVar, _numRows)
                    End If
                    Parameters.KeepRowsCalcMultVal = CStr(_annotations(243).ParagraphValues(0))
                    _unitSystem = StringTable.GetString(920577) & _annotations(242).ParagraphValues(0) & _
                                  StringTable.GetString(920592) & _annotations(243).ParagraphValues(0)
                End If
                If Parameters.CalcRows.RowKeepMethod = 2 Then 'remove
                    Parameters.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, _annotations(244).ParagraphValues(0))
                    ReDim _removeRowsMultFactors(1)
                    CellWriter.ReadVariables(_annotations(244).ParagraphValues(0), 0, 0, _removeRowsMultVarCount, _removeRowsMultFactors)
                    _removeRowsMultCount = 0
                    If _removeRowsMultVarCount > 0 Then
                        Parameters.RemoveRowsCalcMultVar = _removeRowsMultFactors(1).Var.VarNo
                        Parameters.RemoveRowsCalcMultVarFormat = _removeRowsMultFactors(1).Var.Format
                        Parameters.RemoveRowsCalcMultVarDataType = _removeRowsMultFactors(1).Var.DataType
                        _removeRowsMultCount = CellWriter.CountObservations(Parameters.RemoveRowsCalcMultVar, _numRows)
                    End If
                    Parameters.RemoveRowsCalcMultVal = CStr(_annotations(245).ParagraphValues(0))
                    _unitSystem = StringTable.GetString(920577) & _annotations(244).ParagraphValues(0) & _
                                  StringTable.GetString(920609) & _annotations(245).ParagraphValues(0)
                End If
            End If

            'graphics specifications
            Parameters.RSpecType = CInt(_annotations(233).ParagraphValues(0))
            Parameters.RValues = CStr(_annotations(234).ParagraphValues(0))
            Parameters.PrimaryMult = MathHelper.ReadDouble(_annotations(12).ParagraphValues(0))
            Parameters.SecondaryMult = MathHelper.ReadDouble(_annotations(13).ParagraphValues(0))
            Parameters.PrimaryFlag = 1
            Parameters.SecondaryFlag = 1
            ' Each flag is 0 only when its multiplier is exactly zero. For example, PrimaryMult 3
            ' and SecondaryMult 0 give PrimaryFlag 1 and SecondaryFlag 0. A tiny nonzero value
            ' such as 0.0001 still gives flag 1.
            If Parameters.PrimaryMult = 0 Then Parameters.PrimaryFlag = 0
            If Parameters.SecondaryMult = 0 Then Parameters.SecondaryFlag = 0

            'group spec section
            _groundwaterLevel = MathHelper.ReadDouble(_annotations(32).ParagraphValues(0))
            _deadLoad = MathHelper.ReadDouble(_annotations(19).ParagraphValues(0))

            ' Each call gets one slot's text (33, 34 or 35) together with the matching flag and
            ' value pair of Parameters.
            ControlChartRules.ParseSampleText(_annotations(33).ParagraphValues(0), Parameters.LowerSpecFlag, Parameters.LowerSpec)
            ControlChartRules.ParseSampleText(_annotations(34).ParagraphValues(0), Parameters.UpperSpecFlag, Parameters.UpperSpec)
            ControlChartRules.ParseSampleText(_annotations(35).ParagraphValues(0), Parameters.TargetFlag, Parameters.Target)

            '=============================
            'Get mean, sigma, and lcl, ucl
            '=============================
            Stage = CInt(_annotations(15).ParagraphValues(0))
            If Parameters.StageType = 0 Then
                ChartCalculator.ReadFixedMean(36, 37, 38, Parameters.FixedMeanInt, Parameters.fixedxbar, _annotations)
                ChartCalculator.ReadFixedSigma(Stage, 40, 41, _passCount, Parameters.FixedSigma, _annotations)
            Else
                ChartCalculator.ReadStageValues(1, 36, 37, 38, Parameters.FixedMeanInt, _upperBounds, _numRows, _sampleCount, _annotations)
                ChartCalculator.ReadStageValues(2, Stage, 40, 41, _passCount, _lowerBounds, _numRows, _outputIndex, _annotations)
            End If
            ' These copies keep the first-pass FixedMeanInt and Stage, because both are
            ' overwritten just before the second BuildChart.
            _printIndex = Parameters.FixedMeanInt
            _reportIndex = Stage
            ' _rowCount is reused here to hold the decimal count from slot 66; the loops further
            ' down reuse it again as a counter.
            _rowCount = CInt(MathHelper.ReadDouble(_annotations(66).ParagraphValues(0))) 'number of decimals
            ' For example, 3 decimals give nine '#' characters, then table string 248804, then
            ' "000". A count of 0 or below gives nine '#' characters followed by table string
            ' 5586, with no run of zeros.
            If (_rowCount > 0) Then
                Parameters.LabelFmt = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, _rowCount)
            Else
                Parameters.LabelFmt = New String("#"c, 9) & StringTable.GetString(5586)
            End If

            'get runs info
            _maxColumns = CInt(MathHelper.ReadDouble(_annotations(31).ParagraphValues(0)))
            ' Any nonzero slot 31 value, negative included, gives _pileCount 1.
            If _maxColumns = 0 Then
                _pileCount = 0
            Else
                _pileCount = 1
            End If

            ' These display switches are forced to 1 on every run; no slot is read for them.
            Parameters.ShowMean = 1
            Parameters.showtrend = 1
            Parameters.showIndData = 1
            Parameters.showspecs = 1
            Parameters.showzones = 1
            Parameters.UseRuns = 1
            Parameters.Showruns = 1

            'get ewma info
            Parameters.ShowEwmaXbar = CInt(_annotations(51).ParagraphValues(0))
            Parameters.ShowMA = CInt(_annotations(53).ParagraphValues(0))
            Parameters.MaWidth = CInt(MathHelper.ReadDouble(_annotations(18).ParagraphValues(0)))
            Parameters.ShowEwmaR = CInt(_annotations(52).ParagraphValues(0))
            Parameters.Ewma = MathHelper.ReadDouble(_annotations(17).ParagraphValues(0))
            ProgressReporter.DoEvents()
            ' EwmaFactor is Ewma/(2−Ewma). For example, Ewma 0.2 gives 0.2/1.8 ≈ 0.1111, and Ewma
            ' 1 gives 1. When both EWMA flags are zero the factor is not assigned and keeps
            ' whatever value it already had.
            If ((Parameters.ShowEwmaXbar <> 0) Or (Parameters.ShowEwmaR <> 0)) Then
                Parameters.EwmaFactor = Parameters.Ewma / (2 - Parameters.Ewma)
            End If

            'get cpk info
            Parameters.showCap = CInt(_annotations(47).ParagraphValues(0))
            ' Slots 48 and 46 are stored as plain integers without passing through ReadDouble.
            _shearStepCount = CInt(_annotations(48).ParagraphValues(0))
            _bendingStepCount = CInt(_annotations(46).ParagraphValues(0))

            'get misc info
            Parameters.ShowXBARplot = CInt(_annotations(49).ParagraphValues(0))
            Parameters.ShowHistogram = CInt(_annotations(55).ParagraphValues(0))
            Parameters.ShowRplot = CInt(_annotations(50).ParagraphValues(0))
            Parameters.rowvarskip = CInt(MathHelper.ReadDouble(_annotations(16).ParagraphValues(0)))
            Parameters.showOOClabels = 1

            ' The counter restarts at 0, so the first value is stored at index 1. With a
            ' floating-point loop variable, the loop stores eight values, -3.5 to 3.5 one apart,
            ' at indexes 1 to 8.
            _rowCount = 0
            For _nodalMass = -3.5 To 3.5
                _rowCount = _rowCount + 1
                _nodalDisplacements(_rowCount) = _nodalMass
            Next

            ' The caption index is the buffer index plus 49: index 2 reads Captions(51) and index
            ' 25 reads Captions(74). Indexes 0 and 1 are not written here.
            For _rowCount = 2 To 25
                LowerBoundBuffer(_rowCount) = MathHelper.ReadNumber(Captions(_rowCount + 49))
            Next
            ' The offset here is 74: index 2 reads Captions(76) and index 25 reads Captions(99).
            For _rowCount = 2 To 25
                LowerLimitBuffer(_rowCount) = MathHelper.ReadNumber(Captions(_rowCount + 74))
            Next

            _stdDeviation = 6.28318530717958
            ' _nameOption is passed to ColumnWriter.FormatFactor when each column's axis label is
            ' built below.
            _nameOption = CInt(_annotations(44).ParagraphValues(0))

            '================================
            'get the label variables
            '================================
            _numRows = CellWriter.GetCount()
            Parameters.LabelVar = SpecParser.ReadFirstValue(0, _annotations(2).ParagraphValues(0))
            ReDim _labelFactors(1)
            CellWriter.ReadVariables(_annotations(2).ParagraphValues(0), 0, 0, _labelVarCount, _labelFactors)
            _maxRowCount = 0
            If _labelVarCount > 0 Then
                Parameters.LabelVar = _labelFactors(1).Var.VarNo
                Parameters.LabelVarFormat = _labelFactors(1).Var.Format
                Parameters.LabelVarDataType = _labelFactors(1).Var.DataType
                _maxRowCount = CellWriter.CountObservations(Parameters.LabelVar, _numRows)
            End If
            'point labels
            Parameters.PointLabelVar = SpecParser.ReadFirstValue(0, _annotations(228).ParagraphValues(0))
            ReDim _pointLabelFactors(1)
            CellWriter.ReadVariables(_annotations(228).ParagraphValues(0), 0, 0, _pointLabelVarCount, _pointLabelFactors)
            _pointLabelRowCount = 0
            If _pointLabelVarCount > 0 Then
                Parameters.PointLabelVar = _pointLabelFactors(1).Var.VarNo
                Parameters.PointLabelVarFormat = _pointLabelFactors(1).Var.Format
                Parameters.PointLabelVarDataType = _pointLabelFactors(1).Var.DataType
                _pointLabelRowCount = CellWriter.CountObservations(Parameters.PointLabelVar, _numRows)
            End If
            '=====================
            ' get response variable
            '=====================
            If Parameters.InputType = 1 Then
                If _edgeCount = 1 Then
                    CellWriter.ReadVariables(_annotations(208).ParagraphValues(0), 0, 0, Parameters.NumVars, _responseColumnFactors)
                Else
                    CellWriter.ReadVariables(_annotations(1).ParagraphValues(0), 0, 0, Parameters.NumVars, _responseColumnFactors)
                End If
                If Parameters.NumVars < 1 Then
                    _errorMessage = Captions(37)
                    GoTo Continue4
                End If
            End If

            '==========================
            'create a by variable array
            '==========================
            _wrapWidth = 2
            ReDim _cellIndices(_wrapWidth)
            ReDim _gridIndices(_wrapWidth, 1)

            CellWriter.ParseColumnList(1, _annotations(56).ParagraphValues(0), _cellIndices, _gridIndices)
            CellWriter.ParseColumnList(2, _annotations(57).ParagraphValues(0), _cellIndices, _gridIndices)
            ProgressReporter.DoEvents()
            _loadStepCount = SpecParser.ReadFirstValue(0, _annotations(56).ParagraphValues(0))
            _solverIterations = SpecParser.ReadFirstValue(0, _annotations(57).ParagraphValues(0))

            ' _gridRowCount becomes 1 as soon as any parsed grid index in either position is
            ' positive. The inner Exit For ends that row's scan and the outer check stops the
            ' rest. A count of 0 skips the inner loop. Example: _cellIndices(2)=2 with
            ' _gridIndices(2,2)=5 gives 1.
            _gridRowCount = 0
            For _columnCount = 1 To _wrapWidth
                For _startIndex = 1 To _cellIndices(_columnCount)
                    If _gridIndices(_columnCount, _startIndex) > 0 Then
                        _gridRowCount = 1
                        Exit For
                    End If
                Next
                If _gridRowCount = 1 Then Exit For
            Next
            _labelPositions(1) = 0
            _labelPositions(2) = 0

            '==================================
            'load the variables from the sheet
            ' label variables are
            ' added at the end of the array
            '==================================
            If Parameters.LabelVar > 0 Then
                ' _variableInfo is overwritten when a point label is also present, so the format
                ' applied further down then comes from the point-label column.
                CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, Parameters.LabelVar, _variableInfo)
                _labelVarIndex = Parameters.NumVars + 1
                _sequenceNumber = _labelVarIndex
                ReDim Preserve _responseColumnFactors(_labelVarIndex)
                _responseColumnFactors(_labelVarIndex) = _labelFactors(1)
            Else
                _labelVarIndex = Parameters.NumVars
            End If
            If Parameters.PointLabelVar > 0 Then
                CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, Parameters.PointLabelVar, _variableInfo)
                _labelVarIndex = Parameters.NumVars + 2
                _mode = _labelVarIndex
                ReDim Preserve _responseColumnFactors(_labelVarIndex)
                _responseColumnFactors(_labelVarIndex) = _pointLabelFactors(1)
            End If

            '=================================
            'set up the column 1 variable names
            '=================================
            ReDim _axisLabels(_labelVarIndex), _inputHeaders(_labelVarIndex)
            _axisLabels(0) = Captions(3)
            _inputHeaders(0) = ""
            ReDim _valueEntries(_labelVarIndex)
            _columnIndex = 0
            _listColumnsByName = 0
            ' This loop tracks three things. _columnIndex becomes the highest column number.
            ' _listColumnsByName becomes 1 if any two neighbouring response columns are more than one
            ' column apart. _maxRowCount becomes the largest observation count.
            For _rowCount = 1 To _labelVarIndex
                _axisLabels(_rowCount) = ColumnWriter.FormatFactor(_responseColumnFactors(_rowCount), _nameOption, 0)
                'fill in the value entry with the column's variable
                _valueEntries(_rowCount) = _responseColumnFactors(_rowCount).Var
                If _columnIndex < _responseColumnFactors(_rowCount).Var.VarNo Then _columnIndex = _responseColumnFactors(_rowCount).Var.VarNo
                ' Only response columns are compared here; the appended label columns are
                ' excluded. Example: VarNo values 2, 3, 4 keep the flag at 0, while 2, 3, 6 set it
                ' to 1.
                If _rowCount <= Parameters.NumVars And _rowCount > 1 Then
                    If Math.Abs(_responseColumnFactors(_rowCount).Var.VarNo - _responseColumnFactors(_rowCount - 1).Var.VarNo) > 1 Then _listColumnsByName = 1
                End If
                _columnRowCount = CellWriter.CountObservations(_responseColumnFactors(_rowCount).Var.VarNo, _numRows)
                If _columnRowCount > _maxRowCount Then _maxRowCount = _columnRowCount

                ProgressReporter.DoEvents()
            Next
            ' For single-column input, the row count comes only from the subgroup column
            ' (SubgroupType 0) or else from the response column. This replaces the maximum found
            ' by the loop.
            If Parameters.InputType = 0 Then
                If Parameters.SubgroupType = 0 Then
                    _maxRowCount = CellWriter.CountObservations(Parameters.SubgroupVar, _numRows)
                Else
                    _maxRowCount = CellWriter.CountObservations(Parameters.RespVar, _numRows)
                End If
            End If
            ' From here on, _numRows is the observation count, so the second pass's
            ' CountObservations calls use it as their bound.
            _numRows = _maxRowCount
            If Parameters.NumVars = 1 Then _listColumnsByName = 1
            ' Example: three contiguous columns give "first name", table string 1743, then "third
            ' name". Listed columns are joined with table string 37148, with no separator after
            ' the last. NumVars 1 forces the list form, which gives just one name.
            If Parameters.InputType = 1 Then
                If _listColumnsByName = 1 Then
                    'multiple columns
                    For _rowCount = 1 To Parameters.NumVars
                        _statusMessage = _statusMessage & _responseColumnFactors(_rowCount).VarName
                        If _rowCount < Parameters.NumVars Then _statusMessage = _statusMessage & StringTable.GetString(37148)
                    Next
                Else
                    _statusMessage = _responseColumnFactors(1).VarName & StringTable.GetString(1743) & _
                                     _responseColumnFactors(Parameters.NumVars).VarName
                End If
            End If

            ' The text type and format are set only on the last appended column. The format is
            ' copied only when it is nonempty, and formatflag marks that it was.
            If (Parameters.LabelVar > 0) Or (Parameters.PointLabelVar > 0) Then
                _valueEntries(_labelVarIndex).InternalType = FENBEFEN.Enums._InternalType.Text
                If Len(_variableInfo.Format) > 0 Then
                    _valueEntries(_labelVarIndex).Format = _variableInfo.Format
                    _valueEntries(_labelVarIndex).formatflag = 1
                End If
            End If

            'set up rows and row start stop count
            Parameters.NumRows = _numRows
            Parameters.RowStart = 1
            Parameters.RowStop = Parameters.NumRows

            ' Slot 45 value 1 maps to Alignment 0; every other value, 0 included, maps to 2.
            Alignment = CInt(_annotations(45).ParagraphValues(0))
            If Alignment = 1 Then
                Alignment = 0
            Else
                Alignment = 2
            End If

            ' The document, rulers and header are prepared once, before the first BuildChart, and
            ' both passes write into the same Document.
            ReportPrinter.ResetDocument(Document)
            InitializeRulers()
            SetReportHeader()

            _iterationCount = 1
            BuildChart()
            'just stop with a message
            If Len(_errorMessage) > 0 Then GoTo Continue4

            FillXbarValues()
            GenerateReport()
            ' The second pass starts here. The row selection is reloaded from slots 8, 9, 10 and
            ' 164 instead of 4, 5, 6 and 163, and _unitSystem is cleared for the same reason as
            ' before.
            _unitSystem = ""
            Parameters.CalcRows.Method = CInt(_annotations(8).ParagraphValues(0))
            Parameters.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(_annotations(9).ParagraphValues(0)))
            Parameters.CalcRows.LastRow = CInt(MathHelper.ReadDouble(_annotations(10).ParagraphValues(0)))
            Parameters.CalcRows.N = CInt(MathHelper.ReadDouble(_annotations(164).ParagraphValues(0)))

            Parameters.ChartRows.Method = CInt(_annotations(8).ParagraphValues(0))
            Parameters.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(_annotations(9).ParagraphValues(0)))
            Parameters.ChartRows.LastRow = CInt(MathHelper.ReadDouble(_annotations(10).ParagraphValues(0)))
            Parameters.ChartRows.N = CInt(MathHelper.ReadDouble(_annotations(164).ParagraphValues(0)))
            ' These branches mirror the first pass but read the keep/remove slots 221 to 224. For
            ' multiple-column input, methods 4 and 5 do not assign RowKeepMethod here, so it keeps
            ' the value left by the first pass.
            If Parameters.StageType = 0 Then 'Calc rows method
                If Parameters.CalcRows.Method = 4 Then
                    Parameters.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, _annotations(221).ParagraphValues(0))
                    ReDim _keepRowsOneFactors(1)
                    CellWriter.ReadVariables(_annotations(221).ParagraphValues(0), 0, 0, _keepRowsOneVarCount, _keepRowsOneFactors)
                    _keepRowsOneCount = 0
                    If _keepRowsOneVarCount > 0 Then
                        Parameters.KeepRowsCalcOneVar = _keepRowsOneFactors(1).Var.VarNo
                        Parameters.KeepRowsCalcOneVarFormat = _keepRowsOneFactors(1).Var.Format
                        Parameters.KeepRowsCalcOneVarDataType = _keepRowsOneFactors(1).Var.DataType
                        _keepRowsOneCount = CellWriter.CountObservations(Parameters.KeepRowsCalcOneVar, _numRows)
                    End If
                    Parameters.KeepRowsCalcOneVal = CStr(_annotations(222).ParagraphValues(0))
                End If
                If Parameters.CalcRows.Method = 5 Then
                    Parameters.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, _annotations(223).ParagraphValues(0))
                    ReDim _removeRowsOneFactors(1)
                    CellWriter.ReadVariables(_annotations(223).ParagraphValues(0), 0, 0, _removeRowsOneVarCount, _removeRowsOneFactors)
                    _removeRowsOneCount = 0
                    If _removeRowsOneVarCount > 0 Then
                        Parameters.RemoveRowsCalcOneVar = _removeRowsOneFactors(1).Var.VarNo
                        Parameters.RemoveRowsCalcOneVarFormat = _removeRowsOneFactors(1).Var.Format
                        Parameters.RemoveRowsCalcOneVarDataType = _removeRowsOneFactors(1).Var.DataType
                        _removeRowsOneCount = CellWriter.CountObservations(Parameters.RemoveRowsCalcOneVar, _numRows)
                    End If
                    Parameters.RemoveRowsCalcOneVal = CStr(_annotations(224).ParagraphValues(0))
                End If
                If Parameters.InputType = 1 Then 'Multiple columns
                    Select Case Parameters.CalcRows.Method
                        Case 0, 1, 2, 3 'nop
                        Case 4
                            _unitSystem = StringTable.GetString(920577) & _annotations(221).ParagraphValues(0) & _
                                          StringTable.GetString(920592) & _annotations(222).ParagraphValues(0)
                            ' removing
                        Case 5
                            _unitSystem = StringTable.GetString(920577) & _annotations(223).ParagraphValues(0) & _
                                          StringTable.GetString(920609) & _annotations(224).ParagraphValues(0)
                    End Select
                Else ' single column
                    Select Case Parameters.CalcRows.Method
                        'chart sections ===============
                        Case 0
                            _unitSystem = StringTable.GetString(986919)
                        Case 1
                            _unitSystem = StringTable.GetString(986958) & _annotations(9).ParagraphValues(0) & _
                                          StringTable.GetString(920361) & _annotations(10).ParagraphValues(0)
                        Case 2
                            _unitSystem = StringTable.GetString(987009) & _annotations(164).ParagraphValues(0) & _
                                          StringTable.GetString(920730)
                        Case 3
                            _unitSystem = StringTable.GetString(987070) & _annotations(164).ParagraphValues(0) & _
                                          StringTable.GetString(920730)
                            'keep sections ===============
                        Case 4
                            _unitSystem = StringTable.GetString(920577) & _annotations(221).ParagraphValues(0) & _
                                          StringTable.GetString(920592) & _annotations(222).ParagraphValues(0)
                            ' removing
                        Case 5
                            _unitSystem = StringTable.GetString(920577) & _annotations(223).ParagraphValues(0) & _
                                          StringTable.GetString(920609) & _annotations(224).ParagraphValues(0)
                    End Select
                End If 'single column
            Else 'multiple stages
                ' Slots 246 to 250 take the place of 241 to 245. The stage column is read again
                ' from the same slot 227, but is now bounded by the observation count.
                Parameters.CalcRows.RowKeepMethod = CInt(_annotations(246).ParagraphValues(0)) '0 = nop, 1 = keep, 2 = remove
                If Parameters.StagesSpecType = 0 Then
                    Parameters.StageVar = SpecParser.ReadFirstValue(0, _annotations(227).ParagraphValues(0))
                    ReDim _stageFactors(1)
                    CellWriter.ReadVariables(_annotations(227).ParagraphValues(0), 0, 0, _stageVarCount, _stageFactors)
                    _stageRowCount = 0
                    If _stageVarCount > 0 Then
                        Parameters.StageVar = _stageFactors(1).Var.VarNo
                        Parameters.StageVarFormat = _stageFactors(1).Var.Format
                        Parameters.StageVarDataType = _stageFactors(1).Var.DataType
                        _stageRowCount = CellWriter.CountObservations(Parameters.StageVar, _numRows)
                    End If
                    Parameters.CalcRows.Method = 7
                Else
                    Parameters.CalcRows.Method = 6
                End If
                _unitSystem = StringTable.GetString(987129)
                If Parameters.CalcRows.RowKeepMethod = 1 Then 'keep
                    Parameters.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, _annotations(247).ParagraphValues(0))
                    ReDim _keepRowsMultFactors(1)
                    CellWriter.ReadVariables(_annotations(247).ParagraphValues(0), 0, 0, _keepRowsMultVarCount, _keepRowsMultFactors)
                    _keepRowsMultCount = 0
                    If _keepRowsMultVarCount > 0 Then
                        Parameters.KeepRowsCalcMultVar = _keepRowsMultFactors(1).Var.VarNo
                        Parameters.KeepRowsCalcMultVarFormat = _keepRowsMultFactors(1).Var.Format
                        Parameters.KeepRowsCalcMultVarDataType = _keepRowsMultFactors(1).Var.DataType
                        _keepRowsMultCount = CellWriter.CountObservations(Parameters.KeepRowsCalcMultVar, _numRows)
                    End If
                    Parameters.KeepRowsCalcMultVal = CStr(_annotations(248).ParagraphValues(0))
                    _unitSystem = StringTable.GetString(920577) & _annotations(247).ParagraphValues(0) & _
                                  StringTable.GetString(920592) & _annotations(248).ParagraphValues(0)
                End If
                If Parameters.CalcRows.RowKeepMethod = 2 Then 'remove
                    Parameters.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, _annotations(249).ParagraphValues(0))
                    ReDim _removeRowsMultFactors(1)
                    CellWriter.ReadVariables(_annotations(249).ParagraphValues(0), 0, 0, _removeRowsMultVarCount, _removeRowsMultFactors)
                    _removeRowsMultCount = 0
                    If _removeRowsMultVarCount > 0 Then
                        Parameters.RemoveRowsCalcMultVar = _removeRowsMultFactors(1).Var.VarNo
                        Parameters.RemoveRowsCalcMultVarFormat = _removeRowsMultFactors(1).Var.Format
                        Parameters.RemoveRowsCalcMultVarDataType = _removeRowsMultFactors(1).Var.DataType
                        _removeRowsMultCount = CellWriter.CountObservations(Parameters.RemoveRowsCalcMultVar, _numRows)
                    End If
                    Parameters.RemoveRowsCalcMultVal = CStr(_annotations(250).ParagraphValues(0))
                    _unitSystem = StringTable.GetString(920577) & _annotations(249).ParagraphValues(0) & _
                                  StringTable.GetString(920609) & _annotations(250).ParagraphValues(0)
                End If
            End If 'multiple stages method

            ' Before the second BuildChart, these four values are fixed regardless of the slots.
            ' The first-pass FixedMeanInt and Stage survive only in _printIndex and _reportIndex.
            Parameters.FixedMeanInt = 1
            _passCount = 1
            Stage = 3
            _iterationCount = 2
            BuildChart()
            If Len(_errorMessage) > 0 Then GoTo Continue4
            GenerateReport()
            ' The settings report is written only when both passes finish without an error
            ' message.
            _panel.WriteProcSettingsReport(1, Document)
' The success path falls through to here, and so does the error path, through Resume L2.
L2:
            ReportPrinter.RefreshPageDisplay(True)
            Cursor.Current = Cursors.Default
            Exit Sub

' Resume L2 clears the error state and continues at L2, so the page display is still refreshed
' after a fatal error.
L3:
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            Resume L2

' This label is reached when no response column is found, or when either BuildChart call sets
' _errorMessage. A first-pass report already generated stays in Document. RefreshPageDisplay is
' not called on this path.
Continue4:
            Cursor.Current = Cursors.Default
            MsgBox(_errorMessage)
        End Sub

    End Class
End Namespace
