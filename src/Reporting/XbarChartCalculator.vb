' Reads the chart settings held in the panel's cell records, turns each variable specification
' into a variable number, format, data type and observation count, and then builds and writes two
' control charts in turn. Control runs from resetting shared state, through parsing settings into
' _parameters and choosing the row selection and title, to resolving the data and label variables
' that size the row range. The charts are built by the parameterless BuildXbarChart, with Priority
' set to 1 and then 2 and the row selection reloaded from other cells between them. A set
' _errorMessage stops the run at ShowError, and any runtime error goes to ErrorExit.
Option Strict Off
Option Explicit On

Namespace Reporting
    Partial Friend NotInheritable Class XbarChartCalculator

        ''' <summary>
        ''' Keeps PanelArray and PanelForm in fields so the parameterless helpers it calls can reach
        ''' them. CStyle chooses which message set LoadMessages fills into _messages. Each
        ''' PanelArray index is a fixed setting whose value is read from Values(0).
        ''' </summary>
        Friend Sub BuildXbarChart(ByRef CStyle As Integer, ByRef PanelArray() As ReportTypes.CellRecord, ByRef PanelForm As FENBEFEN.PanelFrm)

            ' Arrays are reference types, so _resultRows refers to the caller's array rather than
            ' to a copy.
            _resultRows = PanelArray
            _panel = PanelForm
            ' Plot input, ruler, parameters, value slots and scatter plots are reset before any
            ' setting is read, so nothing from an earlier run carries into this one.
            Call FitArrayHelper.ResetPlotInput(PlotInput)
            Call ReportPrinter.InitializeRuler(HeadKind.TitleRuler)
            Call XbarLimitCalculator.ResetParameters(_parameters)
            ' New Object(6) gives seven slots, indices 0 through 6.
            Values = New Object(6) {}
            Call FitArrayHelper.ResetScatterPlots(1, ScatterPlots)

            ' The wait cursor is set back to Default on every exit path: SubExit, ErrorExit and
            ' ShowError.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ReportSettings.RulerCounter = 0

            ' ReDim discards earlier contents; Keys gets indices 0 to 2 and Labels gets indices 0
            ' to 1.
            ReDim Keys(2)
            ReDim Labels(1)

            ' From this point on, any runtime error jumps to ErrorExit.
            On Error GoTo ErrorExit

            Steps = 1
            _chartTitle = ""
            Call ValueTools.LoadMessages(CStyle, _messages)

            ' Some settings go straight through CInt and others through ReadDouble first. CInt
            ' rounds halves to the even integer, so a read value of 2.5 becomes 2 and 3.5 becomes
            ' 4.
            _parameters.RangeChart = CInt(_resultRows(14).Values(0))
            _parameters.showCusum = CInt(_resultRows(54).Values(0))
            _parameters.CusumH = MathHelper.ReadDouble(_resultRows(121).Values(0))
            _parameters.CuSumK = MathHelper.ReadDouble(_resultRows(122).Values(0))
            _parameters.CalcRows.rowList = CStr(_resultRows(166).Values(0))
            _parameters.CuSumRestart = CInt(MathHelper.ReadDouble(_resultRows(123).Values(0)))
            _parameters.CuSumStart = CInt(MathHelper.ReadDouble(_resultRows(251).Values(0)))
            _parameters.ShowLowerLimit = CInt(_resultRows(165).Values(0))
            _parameters.shownormal = CInt(_resultRows(125).Values(0))
            _parameters.normalcount = CInt(MathHelper.ReadDouble(_resultRows(126).Values(0)))
            _parameters.showHistoSpecs = CInt(_resultRows(203).Values(0))
            ' CalcRows and ChartRows are filled from the same cells 4, 5, 6 and 163, so the first
            ' chart uses the same row selection for its calculations and for its plot.
            _parameters.CalcRows.Method = CInt(_resultRows(4).Values(0))
            _parameters.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(_resultRows(5).Values(0)))
            _parameters.CalcRows.LastRow = CInt(MathHelper.ReadDouble(_resultRows(6).Values(0)))
            _parameters.CalcRows.N = CInt(MathHelper.ReadDouble(_resultRows(163).Values(0)))
            _parameters.ChartRows.Method = CInt(_resultRows(4).Values(0))
            _parameters.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(_resultRows(5).Values(0)))
            _parameters.ChartRows.LastRow = CInt(MathHelper.ReadDouble(_resultRows(6).Values(0)))
            _parameters.ChartRows.N = CInt(MathHelper.ReadDouble(_resultRows(163).Values(0)))
            _parameters.ReportSubTitle = CStr(_resultRows(42).Values(0))
            _parameters.PlotSubtitle = CStr(_resultRows(43).Values(0))
            Title = ""

            ' Elements is the row count that every CountObservations call below receives.
            Elements = CellWriter.GetCount()

            _parameters.InputType = CInt(_resultRows(207).Values(0))
            Path = ""

            ' InputType 0 takes one response variable from cell 208 together with a subgroup
            ' definition. InputType 1 instead takes its list of data variables from cell 1,
            ' further down.
            If _parameters.InputType = 0 Then
                ' ReadFirstValue supplies a starting RespVar. It is replaced only when
                ' ReadVariables resolves at least one variable (Holes > 0); otherwise it stays as
                ' read and PageNumber stays 0.
                _parameters.RespVar = SpecParser.ReadFirstValue(0, _resultRows(208).Values(0))
                ReDim ResistanceFactors(1)
                Call CellWriter.ReadVariables(_resultRows(208).Values(0), 0, 0, Holes, ResistanceFactors)

                PageNumber = 0

                If Holes > 0 Then

                    _parameters.RespVar = ResistanceFactors(1).Var.VarNo
                    _parameters.RespVarFormat = ResistanceFactors(1).Var.Format
                    _parameters.RespVarDataType = ResistanceFactors(1).Var.DataType

                    ' PageNumber holds the response variable's observation count, and Path holds
                    ' its name.
                    PageNumber = CellWriter.CountObservations(_parameters.RespVar, Elements)
                    Path = ResistanceFactors(1).VarName

                End If
                ' SubgroupType 0 reads the subgroup variable from cell 209. Any other value uses
                ' the fixed size in cell 211 instead.
                _parameters.SubgroupType = CInt(_resultRows(225).Values(0))
                If _parameters.SubgroupType = 0 Then
                    _parameters.SubgroupVar = SpecParser.ReadFirstValue(0, _resultRows(209).Values(0))
                    ReDim MomentFactors(1)
                    Call CellWriter.ReadVariables(_resultRows(209).Values(0), 0, 0, Ribs, MomentFactors)

                    Copies = 0

                    If Ribs > 0 Then

                        _parameters.SubgroupVar = MomentFactors(1).Var.VarNo
                        _parameters.SubgroupVarFormat = MomentFactors(1).Var.Format
                        _parameters.SubgroupVarDataType = MomentFactors(1).Var.DataType

                        Copies = CellWriter.CountObservations(_parameters.SubgroupVar, Elements)

                    End If

                Else
                    _parameters.SubgroupSize = CInt(_resultRows(211).Values(0))

                End If
            End If
            'Stage Variable Code
            _parameters.StageType = CInt(_resultRows(239).Values(0))
            ' StageType 0 means the row selection comes from the method in cell 4. Any other value
            ' takes the staged branch, which sets Method to 6 or 7.
            _parameters.StagesSpecType = CInt(_resultRows(240).Values(0))

            If _parameters.StageType = 0 Then
                ' Method 4 fills the KeepRowsCalcOne fields from cells 217 and 218. FirstRow is
                ' reused here to hold the matched variable's observation count, 0 when no variable
                ' resolves.
                If _parameters.CalcRows.Method = 4 Then
                    _parameters.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, _resultRows(217).Values(0))
                    ReDim DeadFactors(1)
                    Call CellWriter.ReadVariables(_resultRows(217).Values(0), 0, 0, Anchors, DeadFactors)

                    FirstRow = 0

                    If Anchors > 0 Then

                        _parameters.KeepRowsCalcOneVar = DeadFactors(1).Var.VarNo
                        _parameters.KeepRowsCalcOneVarFormat = DeadFactors(1).Var.Format
                        _parameters.KeepRowsCalcOneVarDataType = DeadFactors(1).Var.DataType

                        FirstRow = CellWriter.CountObservations(_parameters.KeepRowsCalcOneVar, Elements)

                    End If
                    _parameters.KeepRowsCalcOneVal = CStr(_resultRows(218).Values(0))

                End If

                ' Method 5 follows the same pattern for the RemoveRowsCalcOne fields, using cells
                ' 219 and 220, and LastRow holds the count.
                If _parameters.CalcRows.Method = 5 Then
                    _parameters.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, _resultRows(219).Values(0))
                    ReDim LiveFactors(1)
                    Call CellWriter.ReadVariables(_resultRows(219).Values(0), 0, 0, Piers, LiveFactors)

                    LastRow = 0

                    If Piers > 0 Then

                        _parameters.RemoveRowsCalcOneVar = LiveFactors(1).Var.VarNo
                        _parameters.RemoveRowsCalcOneVarFormat = LiveFactors(1).Var.Format
                        _parameters.RemoveRowsCalcOneVarDataType = LiveFactors(1).Var.DataType

                        LastRow = CellWriter.CountObservations(_parameters.RemoveRowsCalcOneVar, Elements)

                    End If
                    _parameters.RemoveRowsCalcOneVal = CStr(_resultRows(220).Values(0))

                End If

                ' With InputType 1, methods 0 to 3 leave Title empty and only methods 4 and 5
                ' build one. With InputType 0, each method 0 to 5 builds a title.
                If _parameters.InputType = 1 Then
                    Select Case (_parameters.CalcRows.Method)
                        Case 0, 1, 2, 3
                        Case 4
                            Title = StringTable.GetString(920577) & _resultRows(217).Values(0) & StringTable.GetString(920592) & _resultRows(218).Values(0)

                        Case 5
                            Title = StringTable.GetString(920577) & _resultRows(219).Values(0) & StringTable.GetString(920609) & _resultRows(220).Values(0)

                    End Select
                Else
                    Select Case (_parameters.CalcRows.Method)

                        Case 0
                            Title = StringTable.GetString(986919)

                        Case 1
                            ' For method 1, the text of string 986958 is followed by cell 5, then
                            ' string 920361, then cell 6. Cell values are joined as they are
                            ' stored, not as the converted FirstRow and LastRow.
                            Title = StringTable.GetString(986958) & _resultRows(5).Values(0) & StringTable.GetString(920361) & _resultRows(6).Values(0)

                        Case 2
                            Title = StringTable.GetString(987009) & _resultRows(163).Values(0) & StringTable.GetString(920730)

                        Case 3
                            Title = StringTable.GetString(987070) & _resultRows(163).Values(0) & StringTable.GetString(920730)

                        Case 4
                            Title = StringTable.GetString(920577) & _resultRows(217).Values(0) & StringTable.GetString(920592) & _resultRows(218).Values(0)

                        Case 5
                            Title = StringTable.GetString(920577) & _resultRows(219).Values(0) & StringTable.GetString(920609) & _resultRows(220).Values(0)

                    End Select
                End If
            Else
                ' Staged mode reads its row-keeping rule from cell 241. Method is overwritten with
                ' 7 when a stage variable from cell 227 is used, or with 6 otherwise, so the value
                ' read from cell 4 no longer applies.
                _parameters.CalcRows.RowKeepMethod = CInt(_resultRows(241).Values(0))
                If _parameters.StagesSpecType = 0 Then

                    _parameters.StageVar = SpecParser.ReadFirstValue(0, _resultRows(227).Values(0))
                    ReDim AxialFactors(1)
                    Call CellWriter.ReadVariables(_resultRows(227).Values(0), 0, 0, Hinges, AxialFactors)

                    LineWidth = 0

                    If Hinges > 0 Then

                        _parameters.StageVar = AxialFactors(1).Var.VarNo
                        _parameters.StageVarFormat = AxialFactors(1).Var.Format
                        _parameters.StageVarDataType = AxialFactors(1).Var.DataType

                        LineWidth = CellWriter.CountObservations(_parameters.StageVar, Elements)

                    End If
                    _parameters.CalcRows.Method = 7

                Else
                    _parameters.CalcRows.Method = 6
                End If
                ' The staged title set here is replaced again when RowKeepMethod is 1 or 2.
                Title = StringTable.GetString(987129)

                ' RowKeepMethod 1 fills the KeepRowsCalcMult fields from cells 242 and 243, and
                ' Flags receives the observation count.
                If _parameters.CalcRows.RowKeepMethod = 1 Then

                    _parameters.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, _resultRows(242).Values(0))
                    ReDim ThermalFactors(1)
                    Call CellWriter.ReadVariables(_resultRows(242).Values(0), 0, 0, Beams, ThermalFactors)

                    Flags = 0

                    If Beams > 0 Then

                        _parameters.KeepRowsCalcMultVar = ThermalFactors(1).Var.VarNo
                        _parameters.KeepRowsCalcMultVarFormat = ThermalFactors(1).Var.Format
                        _parameters.KeepRowsCalcMultVarDataType = ThermalFactors(1).Var.DataType

                        Flags = CellWriter.CountObservations(_parameters.KeepRowsCalcMultVar, Elements)

                    End If
                    _parameters.KeepRowsCalcMultVal = CStr(_resultRows(243).Values(0))

                    Title = StringTable.GetString(920577) & _resultRows(242).Values(0) & StringTable.GetString(920592) & _resultRows(243).Values(0)
                End If

                ' RowKeepMethod 2 fills the RemoveRowsCalcMult fields from cells 244 and 245, and
                ' Channels receives the observation count.
                If _parameters.CalcRows.RowKeepMethod = 2 Then

                    _parameters.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, _resultRows(244).Values(0))
                    ReDim CreepFactors(1)
                    Call CellWriter.ReadVariables(_resultRows(244).Values(0), 0, 0, Girders, CreepFactors)

                    Channels = 0

                    If Girders > 0 Then

                        _parameters.RemoveRowsCalcMultVar = CreepFactors(1).Var.VarNo
                        _parameters.RemoveRowsCalcMultVarFormat = CreepFactors(1).Var.Format
                        _parameters.RemoveRowsCalcMultVarDataType = CreepFactors(1).Var.DataType

                        Channels = CellWriter.CountObservations(_parameters.RemoveRowsCalcMultVar, Elements)

                    End If
                    _parameters.RemoveRowsCalcMultVal = CStr(_resultRows(245).Values(0))

                    Title = StringTable.GetString(920577) & _resultRows(244).Values(0) & StringTable.GetString(920609) & _resultRows(245).Values(0)
                End If

            End If

            _parameters.RSpecType = CInt(_resultRows(233).Values(0))
            _parameters.RValues = CStr(_resultRows(234).Values(0))

            ' A multiplier read as exactly 0 clears its flag. For example, cell 12 = 0 gives
            ' PrimaryFlag 0, while 3 leaves it at 1.
            _parameters.PrimaryMult = MathHelper.ReadDouble(_resultRows(12).Values(0))
            _parameters.SecondaryMult = MathHelper.ReadDouble(_resultRows(13).Values(0))

            _parameters.PrimaryFlag = 1
            _parameters.SecondaryFlag = 1

            If _parameters.PrimaryMult = 0 Then
                _parameters.PrimaryFlag = 0
            End If

            If _parameters.SecondaryMult = 0 Then
                _parameters.SecondaryFlag = 0
            End If

            Omega = MathHelper.ReadDouble(_resultRows(32).Values(0))
            SignificanceLevel = MathHelper.ReadDouble(_resultRows(19).Values(0))

            ' ParseSampleText writes both a flag and a value through its ByRef arguments, once
            ' each for the lower spec, the upper spec and the target.
            Call ControlChartRules.ParseSampleText(_resultRows(33).Values(0), _parameters.LowerSpecFlag, _parameters.LowerSpec)
            Call ControlChartRules.ParseSampleText(_resultRows(34).Values(0), _parameters.UpperSpecFlag, _parameters.UpperSpec)
            Call ControlChartRules.ParseSampleText(_resultRows(35).Values(0), _parameters.TargetFlag, _parameters.Target)

            Generation = CInt(_resultRows(15).Values(0))

            ' Without stages, one fixed mean comes from cells 36 to 38 and one fixed sigma from
            ' cells 40 to 41. With stages, ReadStageValues reads the same cells as group 1 (mean)
            ' and group 2 (sigma).
            If _parameters.StageType = 0 Then

                Call ChartCalculator.ReadFixedMean(36, 37, 38, _parameters.FixedMeanInt, _parameters.fixedxbar, _resultRows)
                Call ChartCalculator.ReadFixedSigma(Generation, 40, 41, Precision, _parameters.FixedSigma, _resultRows)

            Else

                Call ChartCalculator.ReadStageValues(1, 36, 37, 38, _parameters.FixedMeanInt, Spectrum, Elements, Iterations, _resultRows)
                Call ChartCalculator.ReadStageValues(2, Generation, 40, 41, Precision, Period, Elements, NodeTotal, _resultRows)

            End If
            ' Passes and Cycles hold the first chart's FixedMeanInt and Generation, because both
            ' are overwritten before the second chart is built.
            Passes = _parameters.FixedMeanInt

            Cycles = Generation

            ' _rawIndex is borrowed here as a decimal count. For example, 3 gives nine "#"
            ' characters, then string 248804, then "000". A count of 0 or less uses string 5586
            ' instead of the zeros.
            _rawIndex = CInt(MathHelper.ReadDouble(_resultRows(66).Values(0)))

            If _rawIndex > 0 Then
                _parameters.LabelFmt = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, _rawIndex)
            Else
                _parameters.LabelFmt = New String("#"c, 9) & StringTable.GetString(5586)
            End If

            ' This Cursor is a plain value set from cell 31: it is 0 only when the cell reads 0
            ' and 1 for any other value, negatives included.
            GroupTotal = CInt(MathHelper.ReadDouble(_resultRows(31).Values(0)))
            If GroupTotal = 0 Then
                Cursor = 0
            Else
                Cursor = 1
            End If

            ' These display switches are set to 1 whatever the cells hold.
            _parameters.ShowMean = 1
            _parameters.showtrend = 1
            _parameters.showIndData = 1
            _parameters.showspecs = 1
            _parameters.showzones = 1
            _parameters.UseRuns = 1
            _parameters.Showruns = 1
            _parameters.ShowEwmaXbar = CInt(_resultRows(51).Values(0))
            _parameters.ShowMA = CInt(_resultRows(53).Values(0))
            _parameters.MaWidth = CInt(MathHelper.ReadDouble(_resultRows(18).Values(0)))
            _parameters.ShowEwmaR = CInt(_resultRows(52).Values(0))
            _parameters.Ewma = MathHelper.ReadDouble(_resultRows(17).Values(0))
            Call ProgressReporter.DoEvents()

            ' The factor is computed only when either EWMA display is on. For example, Ewma 0.2
            ' gives 0.2 / 1.8 ≈ 0.1111.
            If _parameters.ShowEwmaXbar <> 0 Or _parameters.ShowEwmaR <> 0 Then
                _parameters.EwmaFactor = _parameters.Ewma / (2 - _parameters.Ewma)
            End If

            _parameters.showCap = CInt(_resultRows(47).Values(0))
            Span = CInt(_resultRows(48).Values(0))
            Extent = CInt(_resultRows(46).Values(0))
            _parameters.ShowXBARplot = CInt(_resultRows(49).Values(0))
            _parameters.ShowHistogram = CInt(_resultRows(55).Values(0))
            _parameters.ShowRplot = CInt(_resultRows(50).Values(0))
            _parameters.rowvarskip = CInt(MathHelper.ReadDouble(_resultRows(16).Values(0)))
            _parameters.showOOClabels = 1

            _rawIndex = 0
            ' _rawIndex counts the loop passes, so Spread is filled from index 1 with one entry
            ' for each value Cant takes.
            For Cant = -3.5 To 3.5
                _rawIndex = _rawIndex + 1
                Spread(_rawIndex) = Cant
            Next Cant

            ' Indices 2 to 25 are filled from fixed message offsets. Index 2 reads _messages(51)
            ' for Results and _messages(76) for Coefficients, and index 25 reads _messages(74) and
            ' _messages(99).
            For _rawIndex = 2 To 25
                Results(_rawIndex) = MathHelper.ParseValue(_messages(_rawIndex + 49))
            Next _rawIndex
            For _rawIndex = 2 To 25
                Coefficients(_rawIndex) = MathHelper.ParseValue(_messages(_rawIndex + 74))
            Next _rawIndex

            Beta = 6.28318530717958
            Attempts = CInt(_resultRows(44).Values(0))

            ' The row count is read again here before the label variables are measured against it.
            Elements = CellWriter.GetCount()

            ' The row-label variable comes from cell 2. PrintWidth starts as its observation
            ' count, or 0 when none resolves, and is raised below to the largest count among all
            ' variables.
            _parameters.LabelVar = SpecParser.ReadFirstValue(0, _resultRows(2).Values(0))
            ReDim LoadFactors(1)
            Call CellWriter.ReadVariables(_resultRows(2).Values(0), 0, 0, Lanes, LoadFactors)

            PrintWidth = 0

            If Lanes > 0 Then
                _parameters.LabelVar = LoadFactors(1).Var.VarNo
                _parameters.LabelVarFormat = LoadFactors(1).Var.Format
                _parameters.LabelVarDataType = LoadFactors(1).Var.DataType

                PrintWidth = CellWriter.CountObservations(_parameters.LabelVar, Elements)
            End If

            ' The point-label variable comes from cell 228, and its observation count goes to
            ' FontSize.
            _parameters.PointLabelVar = SpecParser.ReadFirstValue(0, _resultRows(228).Values(0))
            ReDim ShearFactors(1)
            Call CellWriter.ReadVariables(_resultRows(228).Values(0), 0, 0, Stiffeners, ShearFactors)

            FontSize = 0

            If Stiffeners > 0 Then
                _parameters.PointLabelVar = ShearFactors(1).Var.VarNo
                _parameters.PointLabelVarFormat = ShearFactors(1).Var.Format
                _parameters.PointLabelVarDataType = ShearFactors(1).Var.DataType

                FontSize = CellWriter.CountObservations(_parameters.PointLabelVar, Elements)
            End If

            ' With InputType 1, cell 1 must resolve to at least one variable. Otherwise message 37
            ' is shown and no chart is built.
            If _parameters.InputType = 1 Then
                Call CellWriter.ReadVariables(_resultRows(1).Values(0), 0, 0, _parameters.NumVars, ExtraFactors)

                If _parameters.NumVars < 1 Then
                    _errorMessage = _messages(37)
                    GoTo ShowError
                End If
            End If

            ' Two column lists are parsed, list 1 from cell 56 and list 2 from cell 57.
            ' ElementTypes(i) holds the entry count of list i, and Connectivity holds the entries.
            Revision = 2
            ReDim ElementTypes(Revision)

            ReDim Connectivity(Revision, 1)

            Call CellWriter.ParseColumnList(1, _resultRows(56).Values(0), ElementTypes, Connectivity)
            Call CellWriter.ParseColumnList(2, _resultRows(57).Values(0), ElementTypes, Connectivity)
            Call ProgressReporter.DoEvents()

            Sites = SpecParser.ReadFirstValue(0, _resultRows(56).Values(0))
            Tally = SpecParser.ReadFirstValue(0, _resultRows(57).Values(0))

            ' Partition becomes 1 as soon as any parsed entry in either list is positive. Exit For
            ' leaves only the Sweep loop, so the check after it is what ends the outer loop. For
            ' example, all zeros in list 1 and a 4 in list 2 set Partition while PointCount is 2.
            Partition = 0

            For PointCount = 1 To Revision
                For Sweep = 1 To ElementTypes(PointCount)
                    If Connectivity(PointCount, Sweep) > 0 Then
                        Partition = 1
                        Exit For
                    End If
                Next Sweep

                If Partition = 1 Then
                    Exit For
                End If
            Next PointCount

            Faces(1) = 0
            Faces(2) = 0

            ' Label variables are placed after the data variables. With NumVars = 3, the row label
            ' goes in slot 4 and the point label in slot 5, and _labelVarIndex ends at the highest
            ' slot used. VarInfo is overwritten by each GetVariableInfo call, so it keeps the last
            ' label variable queried.
            If _parameters.LabelVar > 0 Then

                Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _parameters.LabelVar, VarInfo)

                _labelVarIndex = _parameters.NumVars + 1
                ReDim Preserve ExtraFactors(_labelVarIndex)

                ExtraFactors(_labelVarIndex) = LoadFactors(1)

            Else
                _labelVarIndex = _parameters.NumVars
            End If

            If _parameters.PointLabelVar > 0 Then
                Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, _parameters.PointLabelVar, VarInfo)

                _labelVarIndex = _parameters.NumVars + 2
                ReDim Preserve ExtraFactors(_labelVarIndex)

                ExtraFactors(_labelVarIndex) = ShearFactors(1)

            End If

            ' The name arrays are sized to cover every slot. Slot 0 holds the heading from
            ' _messages(3) and an empty source.
            ReDim _labelNames(_labelVarIndex)
            ReDim Sources(_labelVarIndex)

            _labelNames(0) = _messages(3)
            Sources(0) = ""
            ReDim Entries(_labelVarIndex)

            Rows = 0
            RowCount = 0

            ' For each slot, this builds a display name, copies the variable record, tracks the
            ' highest variable number in Rows, and raises PrintWidth to the largest observation
            ' count.
            For _rawIndex = 1 To _labelVarIndex
                _labelNames(_rawIndex) = ColumnWriter.FormatFactor(ExtraFactors(_rawIndex), Attempts, 0)
                Entries(_rawIndex) = ExtraFactors(_rawIndex).Var

                If Rows < ExtraFactors(_rawIndex).Var.VarNo Then
                    Rows = ExtraFactors(_rawIndex).Var.VarNo
                End If

                ' Only data variables after the first are compared. Numbers 4, 5, 9 set RowCount
                ' to 1 because 9 - 5 > 1, while 4, 5, 6 leave it at 0.
                If _rawIndex <= _parameters.NumVars And _rawIndex > 1 Then
                    If Math.Abs(ExtraFactors(_rawIndex).Var.VarNo - ExtraFactors(_rawIndex - 1).Var.VarNo) > 1 Then
                        RowCount = 1
                    End If
                End If

                Decimals = CellWriter.CountObservations(ExtraFactors(_rawIndex).Var.VarNo, Elements)

                If Decimals > PrintWidth Then
                    PrintWidth = Decimals
                End If

                Call ProgressReporter.DoEvents()
            Next _rawIndex

            ' With InputType 0, the row count instead comes from the subgroup variable when
            ' SubgroupType is 0, or from the response variable otherwise. This replaces the
            ' maximum found above.
            If _parameters.InputType = 0 Then
                If _parameters.SubgroupType = 0 Then
                    PrintWidth = CellWriter.CountObservations(_parameters.SubgroupVar, Elements)
                Else
                    PrintWidth = CellWriter.CountObservations(_parameters.RespVar, Elements)
                End If
            End If

            Elements = PrintWidth

            ' A single variable is always named on its own, because RowCount = 1 makes the joining
            ' loop run once.
            If _parameters.NumVars = 1 Then
                RowCount = 1
            End If

            ' When RowCount is 1, every name is joined with string 37148. Otherwise only the first
            ' and last names appear, joined by string 1743. For example, variables 4, 5, 6 with
            ' NumVars 3 give the first name, string 1743 and the third name.
            If _parameters.InputType = 1 Then
                If RowCount = 1 Then
                    For _rawIndex = 1 To _parameters.NumVars
                        Path &= ExtraFactors(_rawIndex).VarName
                        If _rawIndex < _parameters.NumVars Then
                            Path &= StringTable.GetString(37148)
                        End If
                    Next _rawIndex
                Else
                    Path = ExtraFactors(1).VarName & StringTable.GetString(1743) & ExtraFactors(_parameters.NumVars).VarName
                End If
            End If

            ' The last slot is marked as text, and it takes the label variable's format only when
            ' VarInfo has a non-empty one.
            If _parameters.LabelVar > 0 Or _parameters.PointLabelVar > 0 Then
                Entries(_labelVarIndex).InternalType = FENBEFEN.Enums._InternalType.Text
                If Len(VarInfo.Format) > 0 Then
                    Entries(_labelVarIndex).Format = VarInfo.Format
                    Entries(_labelVarIndex).formatflag = 1
                End If
            End If

            ' The plotted row range runs from 1 to the row count settled above.
            _parameters.NumRows = Elements
            _parameters.RowStart = 1
            _parameters.RowStop = _parameters.NumRows

            ' Cell 45 equal to 1 gives StepIndex 0, and any other value gives 2.
            StepIndex = CInt(_resultRows(45).Values(0))
            If StepIndex = 1 Then
                StepIndex = 0
            Else
                StepIndex = 2
            End If

            ' The document is reset and the report and header are prepared once, before the first
            ' chart. Priority 1 marks the first parameterless build.
            Call ReportPrinter.ResetDocument(HeadKind)
            Call PrepareReport()
            Call PopulateHeader()
            Priority = 1
            Call BuildXbarChart()

            ' Each chart build is checked for an error message before its report page is written.
            If Len(_errorMessage) > 0 Then
                GoTo ShowError
            End If

            ' Title is cleared after the first page so the second chart's title starts empty.
            Call WriteChartReport()
            Title = ""

            ' The second chart reads its row selection from cells 8, 9, 10 and 164. The branches
            ' below mirror the first pass but use cells 221 to 224 and 246 to 250, while the stage
            ' variable still comes from cell 227.
            _parameters.CalcRows.Method = CInt(_resultRows(8).Values(0))
            _parameters.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(_resultRows(9).Values(0)))
            _parameters.CalcRows.LastRow = CInt(MathHelper.ReadDouble(_resultRows(10).Values(0)))
            _parameters.CalcRows.N = CInt(MathHelper.ReadDouble(_resultRows(164).Values(0)))
            _parameters.ChartRows.Method = CInt(_resultRows(8).Values(0))
            _parameters.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(_resultRows(9).Values(0)))
            _parameters.ChartRows.LastRow = CInt(MathHelper.ReadDouble(_resultRows(10).Values(0)))
            _parameters.ChartRows.N = CInt(MathHelper.ReadDouble(_resultRows(164).Values(0)))

            If _parameters.StageType = 0 Then
                If _parameters.CalcRows.Method = 4 Then
                    _parameters.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, _resultRows(221).Values(0))
                    ReDim DeadFactors(1)
                    Call CellWriter.ReadVariables(_resultRows(221).Values(0), 0, 0, Anchors, DeadFactors)

                    FirstRow = 0

                    If Anchors > 0 Then

                        _parameters.KeepRowsCalcOneVar = DeadFactors(1).Var.VarNo
                        _parameters.KeepRowsCalcOneVarFormat = DeadFactors(1).Var.Format
                        _parameters.KeepRowsCalcOneVarDataType = DeadFactors(1).Var.DataType

                        FirstRow = CellWriter.CountObservations(_parameters.KeepRowsCalcOneVar, Elements)

                    End If
                    _parameters.KeepRowsCalcOneVal = CStr(_resultRows(222).Values(0))

                End If

                If _parameters.CalcRows.Method = 5 Then
                    _parameters.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, _resultRows(223).Values(0))
                    ReDim LiveFactors(1)
                    Call CellWriter.ReadVariables(_resultRows(223).Values(0), 0, 0, Piers, LiveFactors)

                    LastRow = 0

                    If Piers > 0 Then

                        _parameters.RemoveRowsCalcOneVar = LiveFactors(1).Var.VarNo
                        _parameters.RemoveRowsCalcOneVarFormat = LiveFactors(1).Var.Format
                        _parameters.RemoveRowsCalcOneVarDataType = LiveFactors(1).Var.DataType

                        LastRow = CellWriter.CountObservations(_parameters.RemoveRowsCalcOneVar, Elements)

                    End If
                    _parameters.RemoveRowsCalcOneVal = CStr(_resultRows(224).Values(0))

                End If

                If _parameters.InputType = 1 Then
                    Select Case (_parameters.CalcRows.Method)
                        Case 0, 1, 2, 3
                        Case 4
                            Title = StringTable.GetString(920577) & _resultRows(221).Values(0) & StringTable.GetString(920592) & _resultRows(222).Values(0)

                        Case 5
                            Title = StringTable.GetString(920577) & _resultRows(223).Values(0) & StringTable.GetString(920609) & _resultRows(224).Values(0)

                    End Select
                Else
                    Select Case (_parameters.CalcRows.Method)

                        Case 0
                            Title = StringTable.GetString(986919)

                        Case 1
                            Title = StringTable.GetString(986958) & _resultRows(9).Values(0) & StringTable.GetString(920361) & _resultRows(10).Values(0)

                        Case 2
                            Title = StringTable.GetString(987009) & _resultRows(164).Values(0) & StringTable.GetString(920730)

                        Case 3
                            Title = StringTable.GetString(987070) & _resultRows(164).Values(0) & StringTable.GetString(920730)

                        Case 4
                            Title = StringTable.GetString(920577) & _resultRows(221).Values(0) & StringTable.GetString(920592) & _resultRows(222).Values(0)

                        Case 5
                            Title = StringTable.GetString(920577) & _resultRows(223).Values(0) & StringTable.GetString(920609) & _resultRows(224).Values(0)

                    End Select
                End If
            Else
                _parameters.CalcRows.RowKeepMethod = CInt(_resultRows(246).Values(0))
                If _parameters.StagesSpecType = 0 Then

                    _parameters.StageVar = SpecParser.ReadFirstValue(0, _resultRows(227).Values(0))
                    ReDim AxialFactors(1)
                    Call CellWriter.ReadVariables(_resultRows(227).Values(0), 0, 0, Hinges, AxialFactors)

                    LineWidth = 0

                    If Hinges > 0 Then

                        _parameters.StageVar = AxialFactors(1).Var.VarNo
                        _parameters.StageVarFormat = AxialFactors(1).Var.Format
                        _parameters.StageVarDataType = AxialFactors(1).Var.DataType

                        LineWidth = CellWriter.CountObservations(_parameters.StageVar, Elements)

                    End If
                    _parameters.CalcRows.Method = 7

                Else
                    _parameters.CalcRows.Method = 6
                End If
                Title = StringTable.GetString(987129)

                If _parameters.CalcRows.RowKeepMethod = 1 Then

                    _parameters.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, _resultRows(247).Values(0))
                    ReDim ThermalFactors(1)
                    Call CellWriter.ReadVariables(_resultRows(247).Values(0), 0, 0, Beams, ThermalFactors)

                    Flags = 0

                    If Beams > 0 Then

                        _parameters.KeepRowsCalcMultVar = ThermalFactors(1).Var.VarNo
                        _parameters.KeepRowsCalcMultVarFormat = ThermalFactors(1).Var.Format
                        _parameters.KeepRowsCalcMultVarDataType = ThermalFactors(1).Var.DataType

                        Flags = CellWriter.CountObservations(_parameters.KeepRowsCalcMultVar, Elements)

                    End If
                    _parameters.KeepRowsCalcMultVal = CStr(_resultRows(248).Values(0))

                    Title = StringTable.GetString(920577) & _resultRows(247).Values(0) & StringTable.GetString(920592) & _resultRows(248).Values(0)
                End If

                If _parameters.CalcRows.RowKeepMethod = 2 Then

                    _parameters.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, _resultRows(249).Values(0))
                    ReDim CreepFactors(1)
                    Call CellWriter.ReadVariables(_resultRows(249).Values(0), 0, 0, Girders, CreepFactors)

                    Channels = 0

                    If Girders > 0 Then

                        _parameters.RemoveRowsCalcMultVar = CreepFactors(1).Var.VarNo
                        _parameters.RemoveRowsCalcMultVarFormat = CreepFactors(1).Var.Format
                        _parameters.RemoveRowsCalcMultVarDataType = CreepFactors(1).Var.DataType

                        Channels = CellWriter.CountObservations(_parameters.RemoveRowsCalcMultVar, Elements)

                    End If
                    _parameters.RemoveRowsCalcMultVal = CStr(_resultRows(250).Values(0))

                    Title = StringTable.GetString(920577) & _resultRows(249).Values(0) & StringTable.GetString(920609) & _resultRows(250).Values(0)
                End If

            End If

            ' The second build uses FixedMeanInt 1, Precision 1 and Generation 3 whatever the
            ' cells hold, and Priority 2.
            _parameters.FixedMeanInt = 1
            Precision = 1
            Generation = 3
            Priority = 2
            Call BuildXbarChart()

            If Len(_errorMessage) > 0 Then
                GoTo ShowError
            End If

            ' FillBarValues runs only before the second page is written. The panel then adds its
            ' process-settings page.
            Call FillBarValues()
            Call WriteChartReport()
            Call _panel.WriteProcSettingsReport(1, HeadKind)

' Reached on success and through Resume from ErrorExit, so any pages already written are still
' refreshed.
SubExit:
            Call ReportPrinter.RefreshPageDisplay(True)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            Exit Sub

' Resume SubExit clears the error and carries on at SubExit, so the page refresh and cursor reset
' still happen after the fatal-error display.
ErrorExit:
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Call StringSplitter.ShowFatalError()
            Resume SubExit

' Reached when variables are missing or a build sets _errorMessage. Once the message box is
' closed, the method ends without refreshing the page display, and if the first build failed the
' second chart is never built.
ShowError:
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MsgBox(_errorMessage, MsgBoxStyle.OkOnly)

        End Sub

    End Class

End Namespace
