' Builds a control chart report from an array of setting records, using shared class fields for
' all state. The settings are copied into the shared Parameters object and other fields of this
' partial class. Each variable named in a spec string is resolved to its number, format and data
' type, and its observations are counted. The method then sets the analysis row count and the name
' list. It runs two compute-and-plot passes. The first uses one row selection with the fixed
' center and sigma values read from the settings. The second reads another row selection, forces
' fixed-value settings, and also calls ComputeXbarValues before a settings report is written.
Namespace Reporting
    Partial Friend NotInheritable Class ChartCalculator

        ''' <summary>
        ''' Because d, e and g are kept in shared fields or passed on, later methods of this class
        ''' read ResultItems and Panel instead of taking them as arguments. Each
        ''' ResultItems(n).Values(0) holds one setting, so the record array must reach at least
        ''' index 251.
        ''' </summary>
        Friend Sub BuildControlChart(ByRef d As Integer, ByRef e() As ReportTypes.CellRecord, ByRef g As FENBEFEN.PanelFrm)
            Dim j As Integer

            'Store inputs in global variables.
            ResultItems = e
            Panel = g
            FitArrayHelper.InitPlotInput(PlotInput)
            'get the titles for this procedure
            ReportPrinter.InitializeRuler(SectionElement.TitleRuler)
            XbarLimitCalculator.InitParameters(Parameters)
            ' CellValues gets 7 slots (0 to 6), ElementLabels 3 and NodeLabels 2, because these
            ' are VB upper bounds, not counts.
            CellValues = New Object(6) {}
            j = 1
            ' j is passed ByRef, so it is set to 1 just before this call and reused later as a
            ' scratch index that is reset to 0 before each SpecParser.ReadFirstValue.
            FitArrayHelper.InitScatterPlots(j, ScatterPlots)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            'Get the titles and strings
            ElementLabels = New String(2) {}
            NodeLabels = New String(1) {}
            ' The error trap is installed only here, so a failure in the initialisation calls
            ' above is not routed to ErrorHandler and the wait cursor is not reset by it.
            On Error GoTo ErrorHandler
            'Initialize error flag
            ResultCode = 1
            LabelFormat = ""
            'Get Variable titles
            ValueTools.LoadMessages(d, WarningMessages)
            'Initialize variables
            Parameters.RangeChart = 0
            'Options Specification
            Parameters.showCusum = CInt(ResultItems(54).Values(0))
            Parameters.CusumH = MathHelper.ReadDouble(ResultItems(121).Values(0))
            Parameters.CuSumK = MathHelper.ReadDouble(ResultItems(122).Values(0))
            'Rows to Analyze Specification
            Parameters.CalcRows.rowList = CStr(ResultItems(166).Values(0))
            Parameters.CuSumRestart = CInt(MathHelper.ReadDouble(ResultItems(123).Values(0)))
            Parameters.CuSumStart = CInt(MathHelper.ReadDouble(ResultItems(251).Values(0)))
            Parameters.ShowLowerLimit = CInt(ResultItems(165).Values(0))
            Parameters.shownormal = CInt(ResultItems(125).Values(0))
            Parameters.normalcount = CInt(MathHelper.ReadDouble(ResultItems(126).Values(0)))
            Parameters.showHistoSpecs = CInt(ResultItems(203).Values(0))
            ' CalcRows and ChartRows start from the same row-selection settings (4, 5, 6, 163).
            ' The second pass near the end reloads both from settings 8, 9, 10 and 164.
            Parameters.CalcRows.Method = CInt(ResultItems(4).Values(0))
            Parameters.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(ResultItems(5).Values(0)))
            Parameters.CalcRows.LastRow = CInt(MathHelper.ReadDouble(ResultItems(6).Values(0)))
            Parameters.CalcRows.N = CInt(MathHelper.ReadDouble(ResultItems(163).Values(0)))
            Parameters.ChartRows.Method = CInt(ResultItems(4).Values(0))
            Parameters.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(ResultItems(5).Values(0)))
            Parameters.ChartRows.LastRow = CInt(MathHelper.ReadDouble(ResultItems(6).Values(0)))
            Parameters.ChartRows.N = CInt(MathHelper.ReadDouble(ResultItems(163).Values(0)))
            'Report Options Specification
            Parameters.ReportSubTitle = CStr(ResultItems(42).Values(0))
            Parameters.PlotSubtitle = CStr(ResultItems(43).Values(0))
            'Variables
            OutputFormat = ""
            ' LayerIndex first holds the dataset count passed to every CountObservations call. It
            ' is overwritten further down with the number of rows to analyse.
            LayerIndex = CellWriter.GetCount()
            Parameters.InputType = CInt(ResultItems(207).Values(0))
            IntegrationPoints = 0
            RunTag = ""
            If Parameters.InputType = 0 Then
                j = 0
                ' The resolving pattern used here appears throughout the method. ReadFirstValue
                ' gives a first variable number from the spec text, and ReadVariables fills slot 1
                ' of the array and returns the count. Only when the count is above 0 is the number
                ' replaced by the resolved one and its format, data type and observation count
                ' filled in. With a count of 0, the ReadFirstValue result stays and the
                ' observation count stays 0.
                Parameters.RespVar = SpecParser.ReadFirstValue(j, ResultItems(208).Values(0))
                ReDim SecondaryFactors(1)
                CellWriter.ReadVariables(ResultItems(208).Values(0), 0, 0, HingeCount, SecondaryFactors)
                PrintLines = 0
                If HingeCount > 0 Then
                    Parameters.RespVar = SecondaryFactors(1).Var.VarNo
                    Parameters.RespVarFormat = SecondaryFactors(1).Var.Format
                    Parameters.RespVarDataType = SecondaryFactors(1).Var.DataType
                    PrintLines = CellWriter.CountObservations(Parameters.RespVar, LayerIndex)
                    ' RunTag receives the response variable name here. It may be rebuilt further
                    ' down from the combined variable list.
                    RunTag = SecondaryFactors(1).VarName
                End If
                Parameters.SubgroupType = CInt(ResultItems(225).Values(0))
                If Parameters.SubgroupType = 0 Then
                    j = 0
                    Parameters.SubgroupVar = SpecParser.ReadFirstValue(j, ResultItems(209).Values(0))
                    ReDim TertiaryFactors(1)
                    CellWriter.ReadVariables(ResultItems(209).Values(0), 0, 0, JointCount, TertiaryFactors)
                    PrintColumns = 0
                    If JointCount > 0 Then
                        Parameters.SubgroupVar = TertiaryFactors(1).Var.VarNo
                        Parameters.SubgroupVarFormat = TertiaryFactors(1).Var.Format
                        Parameters.SubgroupVarDataType = TertiaryFactors(1).Var.DataType
                        PrintColumns = CellWriter.CountObservations(Parameters.SubgroupVar, LayerIndex)
                    End If
                Else 'Else This is a constant subgroup
                    ' For a constant subgroup size of 1, IntegrationPoints is set to 1. Because of
                    ' that, the input type is then switched to individual data and the response
                    ' spec (setting 208) is read as the variable list.
                    Parameters.SubgroupSize = CInt(ResultItems(211).Values(0))
                    If Parameters.SubgroupSize = 1 Then 'Then Subgroup size is 1
                        IntegrationPoints = 1
                    End If
                End If
            End If
            If IntegrationPoints = 1 Then 'Then REQUEST INDIVIDUAL DATA
                Parameters.InputType = 1
            End If
            'Stages Specification
            Parameters.StageType = CInt(ResultItems(239).Values(0))
            Parameters.StagesSpecType = CInt(ResultItems(240).Values(0))
            ' Stage type 0 reads the single-chart keep/remove row filters. Any other stage type
            ' reads a stage variable and the multi-stage keep/remove filters, and forces the row
            ' method to 6 or 7.
            If Parameters.StageType = 0 Then
                If Parameters.CalcRows.Method = 4 Then 'Then Specified rows of stages
                    j = 0
                    Parameters.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(j, ResultItems(217).Values(0))
                    ReDim StrengthFactors(1)
                    CellWriter.ReadVariables(ResultItems(217).Values(0), 0, 0, SolverIterations, StrengthFactors)
                    ReinforcementCount = 0
                    If SolverIterations > 0 Then
                        Parameters.KeepRowsCalcOneVar = StrengthFactors(1).Var.VarNo
                        Parameters.KeepRowsCalcOneVarFormat = StrengthFactors(1).Var.Format
                        Parameters.KeepRowsCalcOneVarDataType = StrengthFactors(1).Var.DataType
                        ReinforcementCount = CellWriter.CountObservations(Parameters.KeepRowsCalcOneVar, LayerIndex)
                    End If
                    Parameters.KeepRowsCalcOneVal = CStr(ResultItems(218).Values(0))
                End If
                If Parameters.CalcRows.Method = 5 Then 'Then Specified rows of stages
                    j = 0
                    Parameters.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(j, ResultItems(219).Values(0))
                    ReDim ExtremeFactors(1)
                    CellWriter.ReadVariables(ResultItems(219).Values(0), 0, 0, ConvergenceCode, ExtremeFactors)
                    BarCount = 0
                    If ConvergenceCode > 0 Then
                        Parameters.RemoveRowsCalcOneVar = ExtremeFactors(1).Var.VarNo
                        Parameters.RemoveRowsCalcOneVarFormat = ExtremeFactors(1).Var.Format
                        Parameters.RemoveRowsCalcOneVarDataType = ExtremeFactors(1).Var.DataType
                        BarCount = CellWriter.CountObservations(Parameters.RemoveRowsCalcOneVar, LayerIndex)
                    End If
                    Parameters.RemoveRowsCalcOneVal = CStr(ResultItems(220).Values(0))
                End If
                ' In individual-data mode, methods 0 to 3 leave OutputFormat empty. Methods 4 and
                ' 5 also set RowKeepMethod to 1 for both the keep and the remove filter.
                If Parameters.InputType = 1 Then 'Then REQUEST INDIVIDUAL DATA
                    Select Case Parameters.CalcRows.Method
                        Case 0, 1, 2, 3
                        Case 4
                            Parameters.CalcRows.RowKeepMethod = 1
                            OutputFormat = StringTable.GetString(920577) & ResultItems(217).Values(0) & StringTable.GetString(920592) & ResultItems(218).Values(0)
                        Case 5
                            Parameters.CalcRows.RowKeepMethod = 1
                            OutputFormat = StringTable.GetString(920577) & ResultItems(219).Values(0) & StringTable.GetString(920609) & ResultItems(220).Values(0)
                    End Select
                Else 'Else Do not REQUEST INDIVIDUAL DATA
                    ' OutputFormat is built from table strings plus the raw setting text. For
                    ' example, method 1 joins the first-row setting (5) and the last-row setting
                    ' (6) between fixed strings.
                    Select Case Parameters.CalcRows.Method
                        Case 0
                            OutputFormat = StringTable.GetString(986919)
                        Case 1
                            OutputFormat = StringTable.GetString(986958) & ResultItems(5).Values(0) & StringTable.GetString(920361) & ResultItems(6).Values(0)
                        Case 2
                            OutputFormat = StringTable.GetString(987009) & ResultItems(163).Values(0) & StringTable.GetString(920730)

                        Case 3
                            OutputFormat = StringTable.GetString(987070) & ResultItems(163).Values(0) & StringTable.GetString(920730)

                        Case 4
                            OutputFormat = StringTable.GetString(920577) & ResultItems(217).Values(0) & StringTable.GetString(920592) & ResultItems(218).Values(0)
                        Case 5
                            OutputFormat = StringTable.GetString(920577) & ResultItems(219).Values(0) & StringTable.GetString(920609) & ResultItems(220).Values(0)
                    End Select
                End If
            Else
                ' The row keep method is read before the method is overwritten with 6 or 7.
                ' OutputFormat is set to a fixed string first and is replaced only when
                ' RowKeepMethod is 1 or 2.
                Parameters.CalcRows.RowKeepMethod = CInt(ResultItems(241).Values(0))
                If Parameters.StagesSpecType = 0 Then 'Then Named variable
                    j = 0
                    Parameters.StageVar = SpecParser.ReadFirstValue(j, ResultItems(227).Values(0))
                    ReDim LoadFactors(1)
                    CellWriter.ReadVariables(ResultItems(227).Values(0), 0, 0, DofCount, LoadFactors)
                    TotalPages = 0
                    If DofCount > 0 Then
                        Parameters.StageVar = LoadFactors(1).Var.VarNo
                        Parameters.StageVarFormat = LoadFactors(1).Var.Format
                        Parameters.StageVarDataType = LoadFactors(1).Var.DataType
                        TotalPages = CellWriter.CountObservations(Parameters.StageVar, LayerIndex)
                    End If
                    Parameters.CalcRows.Method = 7
                Else
                    Parameters.CalcRows.Method = 6
                End If
                OutputFormat = StringTable.GetString(987129)
                ' RowKeepMethod 1 and 2 are tested one after the other, not as Else branches. Each
                ' fills its own Parameters fields, and the later match decides OutputFormat.
                If Parameters.CalcRows.RowKeepMethod = 1 Then 'Then Include rows, numeric variable
                    'Add variable to calcrows object
                    j = 0
                    Parameters.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(j, ResultItems(242).Values(0))
                    ReDim ThermalFactors(1)
                    CellWriter.ReadVariables(ResultItems(242).Values(0), 0, 0, ErrorCount, ThermalFactors)
                    AnchorCount = 0
                    If ErrorCount > 0 Then
                        Parameters.KeepRowsCalcMultVar = ThermalFactors(1).Var.VarNo
                        Parameters.KeepRowsCalcMultVarFormat = ThermalFactors(1).Var.Format
                        Parameters.KeepRowsCalcMultVarDataType = ThermalFactors(1).Var.DataType
                        AnchorCount = CellWriter.CountObservations(Parameters.KeepRowsCalcMultVar, LayerIndex)
                    End If
                    Parameters.KeepRowsCalcMultVal = CStr(ResultItems(243).Values(0))
                    OutputFormat = StringTable.GetString(920577) & ResultItems(242).Values(0) & StringTable.GetString(920592) & ResultItems(243).Values(0)
                End If
                If Parameters.CalcRows.RowKeepMethod = 2 Then 'Then Exclude rows, numeric variable
                    'Add variable to calcrows object
                    j = 0
                    Parameters.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(j, ResultItems(244).Values(0))
                    ReDim CreepFactors(1)
                    CellWriter.ReadVariables(ResultItems(244).Values(0), 0, 0, InfoCount, CreepFactors)
                    HookCount = 0
                    If InfoCount > 0 Then
                        Parameters.RemoveRowsCalcMultVar = CreepFactors(1).Var.VarNo
                        Parameters.RemoveRowsCalcMultVarFormat = CreepFactors(1).Var.Format
                        Parameters.RemoveRowsCalcMultVarDataType = CreepFactors(1).Var.DataType
                        HookCount = CellWriter.CountObservations(Parameters.RemoveRowsCalcMultVar, LayerIndex)
                    End If
                    Parameters.RemoveRowsCalcMultVal = CStr(ResultItems(245).Values(0))
                    OutputFormat = StringTable.GetString(920577) & ResultItems(244).Values(0) & StringTable.GetString(920609) & ResultItems(245).Values(0)
                End If
            End If
            'Zones spec
            Parameters.RSpecType = CInt(ResultItems(233).Values(0))
            Parameters.RValues = CStr(ResultItems(234).Values(0))
            Parameters.PrimaryMult = MathHelper.ReadDouble(ResultItems(12).Values(0))
            Parameters.SecondaryMult = MathHelper.ReadDouble(ResultItems(13).Values(0))
            'Initialize flags for ZSpec option
            Parameters.PrimaryFlag = 1
            Parameters.SecondaryFlag = 1
            ' A multiplier of exactly 0.0 turns its flag off. Any nonzero value, negative ones
            ' included, leaves the flag at 1.
            If Parameters.PrimaryMult = 0.0 Then
                Parameters.PrimaryFlag = 0
            End If
            If Parameters.SecondaryMult = 0.0 Then
                Parameters.SecondaryFlag = 0
            End If

            WallFriction = MathHelper.ReadDouble(ResultItems(32).Values(0))
            ShearForce = MathHelper.ReadDouble(ResultItems(19).Values(0))

            ' ParseSampleText returns a presence flag and a numeric value for the lower spec, the
            ' upper spec and the target, each taken from the setting's text.
            ControlChartRules.ParseSampleText(ResultItems(33).Values(0), Parameters.LowerSpecFlag, Parameters.LowerSpec)
            ControlChartRules.ParseSampleText(ResultItems(34).Values(0), Parameters.UpperSpecFlag, Parameters.UpperSpec)
            ControlChartRules.ParseSampleText(ResultItems(35).Values(0), Parameters.TargetFlag, Parameters.Target)
            ' A positive count gets one added (for example 2 becomes 3), while 0 or a negative
            ' value passes through unchanged into the sigma reader and LineCount.
            AxialCount = CInt(ResultItems(15).Values(0))

            If AxialCount > 0 Then
                AxialCount = AxialCount + 1 : End If

            ' With stage type 0, ReadFixedMean and ReadFixedSigma fill single fixed values.
            ' Otherwise ReadStageValues fills per-stage arrays, Xcoordinates for the mean and
            ' Ycoordinates for sigma, from the same setting indices.
            If Parameters.StageType = 0 Then 'Then Constant xbar, constant sigma
                ChartCalculator.ReadFixedMean(36, 37, 38, Parameters.FixedMeanInt, Parameters.fixedxbar, ResultItems)
                ChartCalculator.ReadFixedSigma(AxialCount, 40, 41, MemberIndex, Parameters.FixedSigma, ResultItems)
            Else 'Else Constant xbar, computed sigma
                ChartCalculator.ReadStageValues(1, 36, 37, 38, Parameters.FixedMeanInt, Xcoordinates, LayerIndex, HeaderRows, ResultItems)
                ChartCalculator.ReadStageValues(2, AxialCount, 40, 41, MemberIndex, Ycoordinates, LayerIndex, FooterRows, ResultItems)
            End If

            ' ColumnWidth and LineCount keep the first-pass mean flag and sigma count, because
            ' both source fields are overwritten before the second pass.
            ColumnWidth = Parameters.FixedMeanInt
            LineCount = AxialCount
            'Get Label Format
            RowCount = CInt(MathHelper.ReadDouble(ResultItems(66).Values(0)))
            If RowCount > 0 Then
                ' Nine "#" digits are followed by a table string and RowCount zeros. For example,
                ' RowCount 3 gives nine "#", that string, then "000". RowCount 0 or less uses a
                ' separate table string instead.
                Parameters.LabelFmt = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, RowCount)
            Else
                Parameters.LabelFmt = New String("#"c, 9) & StringTable.GetString(5586)
            End If

            FilterIndex = CInt(MathHelper.ReadDouble(ResultItems(31).Values(0)))
            ' Only 0 turns rule checking off. Any other value, negative ones included, sets
            ' RoughnessCode to 1.
            If FilterIndex = 0 Then 'Then Do not Use Rules for detection of Out-Of-Control signals
                RoughnessCode = 0
            Else 'Else Use Rules for detecting out-of-control signals.
                RoughnessCode = 1
            End If

            'Initialize variables for plots/tables
            Parameters.ShowMean = 1
            Parameters.showtrend = 1
            Parameters.showIndData = 1
            Parameters.showspecs = 1 'Normally showspecs is set to 0.  Qcxbar's showspecs is different
            Parameters.showzones = 1
            Parameters.UseRuns = 1
            Parameters.Showruns = 1
            Parameters.ShowEwmaXbar = CInt(ResultItems(51).Values(0))
            Parameters.ShowMA = CInt(ResultItems(53).Values(0))
            Parameters.MaWidth = CInt(MathHelper.ReadDouble(ResultItems(18).Values(0)))
            Parameters.ShowEwmaR = CInt(ResultItems(52).Values(0))
            Parameters.Ewma = MathHelper.ReadDouble(ResultItems(17).Values(0))

            ProgressReporter.DoEvents()

            ' EwmaFactor is computed only when an EWMA plot is requested. For example, Ewma 0.2
            ' gives 0.2 / 1.8 ≈ 0.1111. An Ewma of 2.0 would divide by zero.
            If (Parameters.ShowEwmaXbar <> 0) Or (Parameters.ShowEwmaR <> 0) Then Parameters.EwmaFactor = Parameters.Ewma / (2.0 - Parameters.Ewma)

            Parameters.showCap = CInt(ResultItems(47).Values(0))
            LayoutSpacing = CInt(ResultItems(48).Values(0))
            LayoutColumns = CInt(ResultItems(46).Values(0))
            Parameters.ShowXBARplot = CInt(ResultItems(49).Values(0))
            Parameters.ShowHistogram = CInt(ResultItems(55).Values(0))
            Parameters.ShowRplot = CInt(ResultItems(50).Values(0))
            Parameters.rowvarskip = CInt(MathHelper.ReadDouble(ResultItems(16).Values(0)))
            Parameters.showOOClabels = 1
            'Initialize K array
            RowCount = 0
            ' The Double loop variable stores -3.5, -2.5, … 3.5 in DeflectionProfile(1) to (8), so
            ' RowCount ends at 8 before it is reused.
            For AxialRatio = -3.5 To 3.5 Step 1
                RowCount = RowCount + 1
                DeflectionProfile(RowCount) = AxialRatio
            Next AxialRatio
            ' Slots 2 to 25 are filled from WarningMessages 51 to 74, and the next loop fills
            ' LowerBoundCoeffs from entries 76 to 99. Slots 0 and 1 are not set here.
            For RowCount = 2 To 25
                LowerFactorArray(RowCount) = MathHelper.ParseNumber(WarningMessages(RowCount + 49))
            Next
            For RowCount = 2 To 25
                LowerBoundCoeffs(RowCount) = MathHelper.ParseNumber(WarningMessages(RowCount + 74))
            Next
            ' ResultTotal holds 2π.
            ResultTotal = 2 * 3.1415926535897900000#
            'Get labelvar info.
            GeometryCode = CInt(ResultItems(44).Values(0))
            ' The dataset count is read again before the label variables are resolved, because
            ' CountObservations still needs it as its second argument.
            LayerIndex = CellWriter.GetCount()
            j = 0
            Parameters.LabelVar = SpecParser.ReadFirstValue(j, ResultItems(2).Values(0))
            ReDim PrimaryFactors(1)
            ' PrintPage starts as the label variable's observation count and then grows to the
            ' largest count among the analysed variables in the loop below.
            CellWriter.ReadVariables(ResultItems(2).Values(0), 0, 0, FrameCount, PrimaryFactors)
            PrintPage = 0
            If FrameCount > 0 Then
                Parameters.LabelVar = PrimaryFactors(1).Var.VarNo
                Parameters.LabelVarFormat = PrimaryFactors(1).Var.Format
                Parameters.LabelVarDataType = PrimaryFactors(1).Var.DataType
                PrintPage = CellWriter.CountObservations(Parameters.LabelVar, LayerIndex)
            End If
            j = 0
            Parameters.PointLabelVar = SpecParser.ReadFirstValue(j, ResultItems(228).Values(0))
            ReDim ResistanceFactors(1)
            CellWriter.ReadVariables(ResultItems(228).Values(0), 0, 0, RestraintCount, ResistanceFactors)
            DisplayCount = 0
            If RestraintCount > 0 Then
                Parameters.PointLabelVar = ResistanceFactors(1).Var.VarNo
                Parameters.PointLabelVarFormat = ResistanceFactors(1).Var.Format
                Parameters.PointLabelVarDataType = ResistanceFactors(1).Var.DataType
                DisplayCount = CellWriter.CountObservations(Parameters.PointLabelVar, LayerIndex)
            End If
            ' Setting 208 (the response spec) is read when a size-1 subgroup forced individual
            ' mode, and setting 1 otherwise. NumVars below 1 ends the method with message 37
            ' before any report work is done.
            If Parameters.InputType = 1 Then 'Then REQUEST INDIVIDUAL DATA
                If IntegrationPoints = 1 Then 'Then Subgroup size is one
                    CellWriter.ReadVariables(ResultItems(208).Values(0), 0, 0, Parameters.NumVars, CombinedFactors)
                Else 'Else More than subgroup size of one
                    CellWriter.ReadVariables(ResultItems(1).Values(0), 0, 0, Parameters.NumVars, CombinedFactors)
                End If
                If Parameters.NumVars < 1 Then 'Then No variable was assigned to this matrix.
                    ErrorMessage = WarningMessages(37)
                    GoTo ExitProc
                End If
            End If
            'Read In data
            SelectedRow = 2
            ReDim StatusCodes(SelectedRow)
            ReDim PlotGridIndices(SelectedRow, 1)

            ' StatusCodes receives, for each of the two column lists (settings 56 and 57), the
            ' number of entries parsed. PlotGridIndices receives the parsed values themselves.
            CellWriter.ParseColumnList(1, ResultItems(56).Values(0), StatusCodes, PlotGridIndices)
            CellWriter.ParseColumnList(2, ResultItems(57).Values(0), StatusCodes, PlotGridIndices)
            ProgressReporter.DoEvents()
            MatrixOrder = SpecParser.ReadFirstValue(0, ResultItems(56).Values(0))
            ZoneCount = SpecParser.ReadFirstValue(0, ResultItems(57).Values(0))
            ' PlotStep becomes 1 as soon as any parsed grid index in either list is positive. Both
            ' loops stop at that first hit.
            PlotStep = 0
            For ColumnCount = 1 To SelectedRow
                For GridSize = 1 To StatusCodes(ColumnCount)
                    If PlotGridIndices(ColumnCount, GridSize) > 0 Then
                        PlotStep = 1 : Exit For : End If
                Next
                If PlotStep = 1 Then Exit For
            Next
            SegmentRows(1) = 0 : SegmentRows(2) = 0
            ' The label variable is appended after the analysed variables, at NumVars + 1. A
            ' point-label variable goes at NumVars + 2, so with 3 variables and both labels,
            ' LabelVarIndex is 5.
            If Parameters.LabelVar > 0 Then
                CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, Parameters.LabelVar, VariableInfo)
                LabelVarIndex = Parameters.NumVars + 1
                GroupTotal = LabelVarIndex
                ReDim Preserve CombinedFactors(LabelVarIndex)
                CombinedFactors(LabelVarIndex) = PrimaryFactors(1)
            Else 'Else There are no variable labels in the dataset.
                LabelVarIndex = Parameters.NumVars
            End If
            If Parameters.PointLabelVar > 0 Then
                ' VariableInfo is overwritten here when a point-label variable exists, so the
                ' format applied to the last ID column further down comes from whichever lookup
                ' ran last.
                CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, Parameters.PointLabelVar, VariableInfo)
                LabelVarIndex = Parameters.NumVars + 2
                RecordCount = LabelVarIndex
                ReDim Preserve CombinedFactors(LabelVarIndex)
                CombinedFactors(LabelVarIndex) = ResistanceFactors(1)
            End If
            ' Slot 0 of FieldNames holds message 3, and slots 1 to LabelVarIndex hold formatted
            ' variable names, so both name arrays line up with ValueEntries.
            ReDim FieldNames(LabelVarIndex) : ReDim ParamNames(LabelVarIndex)
            FieldNames(0) = WarningMessages(3)
            ParamNames(0) = ""
            ReDim ValueEntries(LabelVarIndex)
            BarDiameterIndex = 0
            NodeCount = 0
            ' The loop does three jobs. It tracks the highest variable number in BarDiameterIndex,
            ' and sets NodeCount to 1 when two neighbouring analysed variables differ by more than
            ' one (for example 4 then 7). It also raises PrintPage to the largest observation
            ' count found.
            For RowCount = 1 To LabelVarIndex 'Create string vectors to store variable names and storage locations.
                FieldNames(RowCount) = ColumnWriter.FormatFactor(CombinedFactors(RowCount), GeometryCode, 0)
                ValueEntries(RowCount) = CombinedFactors(RowCount).Var
                If BarDiameterIndex < CombinedFactors(RowCount).Var.VarNo Then BarDiameterIndex = CombinedFactors(RowCount).Var.VarNo
                If (RowCount <= Parameters.NumVars) And (RowCount > 1) Then
                    If Math.Abs(CombinedFactors(RowCount).Var.VarNo - CombinedFactors(RowCount - 1).Var.VarNo) > 1 Then NodeCount = 1
                End If
                SectionCode = CellWriter.CountObservations(CombinedFactors(RowCount).Var.VarNo, LayerIndex)
                If SectionCode > PrintPage Then PrintPage = SectionCode
                ProgressReporter.DoEvents()
            Next RowCount
            ' For grouped input, the row count comes from the subgroup variable when subgroups are
            ' defined by a variable, and from the response variable otherwise. This replaces the
            ' maximum found in the loop.
            If Parameters.InputType = 0 Then 'Then NOT request individual data
                If Parameters.SubgroupType = 0 Then 'Then Variable defines subgroups
                    PrintPage = CellWriter.CountObservations(Parameters.SubgroupVar, LayerIndex)
                Else 'Else Constant subgroup size; subgroup size variable not specified
                    PrintPage = CellWriter.CountObservations(Parameters.RespVar, LayerIndex)
                End If
            End If
            ' From here on LayerIndex means rows to analyse, not the dataset count.
            LayerIndex = PrintPage

            ' A single variable is treated like a non-contiguous list, so its name is listed on
            ' its own instead of as a range.
            If Parameters.NumVars = 1 Then NodeCount = 1
            If Parameters.InputType = 1 Then 'Then REQUEST INDIVIDUAL DATA
                ' Non-contiguous variables are listed name by name, joined by a separator string
                ' with none after the last. Contiguous ones, such as 4, 5, 6, are shown as first
                ' name, range string, last name.
                If NodeCount = 1 Then '    Make variable list
                    RunTag = ""
                    For RowCount = 1 To Parameters.NumVars
                        ' If a size-1 subgroup switched the input type, RunTag may already hold
                        ' the response name from the earlier read, so it is cleared before this
                        ' list is built.
                        RunTag = RunTag + CombinedFactors(RowCount).VarName
                        If RowCount < Parameters.NumVars Then RunTag = RunTag & StringTable.GetString(37148)
                    Next
                Else
                    RunTag = CombinedFactors(1).VarName & StringTable.GetString(1743) & CombinedFactors(Parameters.NumVars).VarName
                End If
            End If
            ' The last slot, whether it holds the label or the point-label variable, is marked as
            ' text. A stored display format is applied only when the looked-up format is
            ' non-empty.
            If (Parameters.LabelVar > 0) Or (Parameters.PointLabelVar > 0) Then 'Then there is an ID variable.
                ValueEntries(LabelVarIndex).InternalType = FENBEFEN.Enums._InternalType.Text
                If Len(VariableInfo.Format) > 0 Then
                    ValueEntries(LabelVarIndex).Format = VariableInfo.Format : ValueEntries(LabelVarIndex).formatflag = 1 : End If
            End If
            'Initialize number of rows to be analyzed.
            Parameters.NumRows = LayerIndex
            Parameters.RowStart = 1
            Parameters.RowStop = Parameters.NumRows
            ' A setting of 1 maps to 0. Every other value, 0 included, maps to 2.
            IterationCount = CInt(ResultItems(45).Values(0))
            If IterationCount = 1 Then 'Use X as the KSigma option X bar variable.
                IterationCount = 0
            Else 'Else Use m as the KSigma option R variable
                IterationCount = 2
            End If
            ' The document is reset and the header filled before the first ComputeChart, which
            ' runs with CombinationCount 1. An ErrorMessage set by either compute pass skips the
            ' rest and shows the message.
            ReportPrinter.ResetDocument(SectionElement)
            PrepareReport()
            FillReportHeader()
            CombinationCount = 1 'Calculated chart values can be saved
            ComputeChart()
            If Len(ErrorMessage) > 0 Then GoTo ExitProc
            BuildPlots()
            ' OutputFormat is cleared after the first plots so that the second pass can build its
            ' own row-selection text.
            OutputFormat = ""
            'Get calcrows info before starting the stages loop
            Parameters.CalcRows.Method = CInt(ResultItems(8).Values(0))
            Parameters.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(ResultItems(9).Values(0)))
            Parameters.CalcRows.LastRow = CInt(MathHelper.ReadDouble(ResultItems(10).Values(0)))
            Parameters.CalcRows.N = CInt(MathHelper.ReadDouble(ResultItems(164).Values(0)))
            Parameters.ChartRows.Method = CInt(ResultItems(8).Values(0))
            Parameters.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(ResultItems(9).Values(0)))
            Parameters.ChartRows.LastRow = CInt(MathHelper.ReadDouble(ResultItems(10).Values(0)))
            Parameters.ChartRows.N = CInt(MathHelper.ReadDouble(ResultItems(164).Values(0)))
            If Parameters.StageType = 0 Then 'Then CONSTANT XBAR, CONSTANT SIGMA
                If Parameters.CalcRows.Method = 4 Then 'Then Specified rows of stages
                    j = 0
                    Parameters.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(j, ResultItems(221).Values(0))
                    ReDim StrengthFactors(1)
                    CellWriter.ReadVariables(ResultItems(221).Values(0), 0, 0, SolverIterations, StrengthFactors)
                    ReinforcementCount = 0
                    If SolverIterations > 0 Then
                        Parameters.KeepRowsCalcOneVar = StrengthFactors(1).Var.VarNo
                        Parameters.KeepRowsCalcOneVarFormat = StrengthFactors(1).Var.Format
                        Parameters.KeepRowsCalcOneVarDataType = StrengthFactors(1).Var.DataType
                        ReinforcementCount = CellWriter.CountObservations(Parameters.KeepRowsCalcOneVar, LayerIndex)
                    End If
                    Parameters.KeepRowsCalcOneVal = CStr(ResultItems(222).Values(0))
                End If
                If Parameters.CalcRows.Method = 5 Then 'Then Specified rows of stages
                    j = 0
                    Parameters.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(j, ResultItems(223).Values(0))
                    ReDim ExtremeFactors(1)
                    CellWriter.ReadVariables(ResultItems(223).Values(0), 0, 0, ConvergenceCode, ExtremeFactors)
                    BarCount = 0
                    If ConvergenceCode > 0 Then
                        Parameters.RemoveRowsCalcOneVar = ExtremeFactors(1).Var.VarNo
                        Parameters.RemoveRowsCalcOneVarFormat = ExtremeFactors(1).Var.Format
                        Parameters.RemoveRowsCalcOneVarDataType = ExtremeFactors(1).Var.DataType
                        BarCount = CellWriter.CountObservations(Parameters.RemoveRowsCalcOneVar, LayerIndex)
                    End If
                    Parameters.RemoveRowsCalcOneVal = CStr(ResultItems(224).Values(0))
                End If
                If Parameters.InputType = 1 Then 'Then REQUEST INDIVIDUAL DATA
                    Select Case Parameters.CalcRows.Method
                        Case 0, 1, 2, 3
                        Case 4
                            Parameters.CalcRows.RowKeepMethod = 1
                            OutputFormat = StringTable.GetString(920577) & ResultItems(221).Values(0) & StringTable.GetString(920592) & ResultItems(222).Values(0)
                        Case 5
                            Parameters.CalcRows.RowKeepMethod = 1
                            OutputFormat = StringTable.GetString(920577) & ResultItems(223).Values(0) & StringTable.GetString(920609) & ResultItems(224).Values(0)
                    End Select
                Else 'Else Do not REQUEST INDIVIDUAL DATA
                    Select Case Parameters.CalcRows.Method
                        Case 0
                            OutputFormat = StringTable.GetString(986919)
                        Case 1
                            OutputFormat = StringTable.GetString(986958) & ResultItems(9).Values(0) & StringTable.GetString(920361) & ResultItems(10).Values(0)

                        Case 2
                            OutputFormat = StringTable.GetString(987009) & ResultItems(164).Values(0) & StringTable.GetString(920730)

                        Case 3
                            OutputFormat = StringTable.GetString(987070) & ResultItems(164).Values(0) & StringTable.GetString(920730)

                        Case 4
                            OutputFormat = StringTable.GetString(920577) & ResultItems(221).Values(0) & StringTable.GetString(920592) & ResultItems(222).Values(0)
                        Case 5
                            OutputFormat = StringTable.GetString(920577) & ResultItems(223).Values(0) & StringTable.GetString(920609) & ResultItems(224).Values(0)
                    End Select
                End If 'END REQUEST INDIVIDUAL DATA
            Else 'Else CALCULATED CENTER LINE AND/OR LIMITS
                Parameters.CalcRows.RowKeepMethod = CInt(ResultItems(246).Values(0))
                If Parameters.StagesSpecType = 0 Then 'Then Named variable
                    j = 0
                    Parameters.StageVar = SpecParser.ReadFirstValue(j, ResultItems(227).Values(0))
                    ReDim LoadFactors(1)
                    CellWriter.ReadVariables(ResultItems(227).Values(0), 0, 0, DofCount, LoadFactors)
                    TotalPages = 0
                    If DofCount > 0 Then
                        Parameters.StageVar = LoadFactors(1).Var.VarNo
                        Parameters.StageVarFormat = LoadFactors(1).Var.Format
                        Parameters.StageVarDataType = LoadFactors(1).Var.DataType
                        TotalPages = CellWriter.CountObservations(Parameters.StageVar, LayerIndex)
                    End If
                    Parameters.CalcRows.Method = 7
                Else
                    Parameters.CalcRows.Method = 6
                End If
                OutputFormat = StringTable.GetString(987129)
                If Parameters.CalcRows.RowKeepMethod = 1 Then 'Then Include rows, numeric variable
                    'Add variable to calcrows object
                    j = 0
                    Parameters.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(j, ResultItems(247).Values(0))
                    ReDim ThermalFactors(1)
                    CellWriter.ReadVariables(ResultItems(247).Values(0), 0, 0, ErrorCount, ThermalFactors)
                    AnchorCount = 0
                    If ErrorCount > 0 Then
                        Parameters.KeepRowsCalcMultVar = ThermalFactors(1).Var.VarNo
                        Parameters.KeepRowsCalcMultVarFormat = ThermalFactors(1).Var.Format
                        Parameters.KeepRowsCalcMultVarDataType = ThermalFactors(1).Var.DataType
                        AnchorCount = CellWriter.CountObservations(Parameters.KeepRowsCalcMultVar, LayerIndex)
                    End If
                    Parameters.KeepRowsCalcMultVal = CStr(ResultItems(248).Values(0))
                    OutputFormat = StringTable.GetString(920577) & ResultItems(247).Values(0) & StringTable.GetString(920592) & ResultItems(248).Values(0)
                End If
                If Parameters.CalcRows.RowKeepMethod = 2 Then 'Then Exclude rows, numeric variable
                    'Add variable to calcrows object
                    j = 0
                    Parameters.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(j, ResultItems(249).Values(0))
                    ReDim CreepFactors(1)
                    CellWriter.ReadVariables(ResultItems(249).Values(0), 0, 0, InfoCount, CreepFactors)
                    HookCount = 0
                    If InfoCount > 0 Then
                        Parameters.RemoveRowsCalcMultVar = CreepFactors(1).Var.VarNo
                        Parameters.RemoveRowsCalcMultVarFormat = CreepFactors(1).Var.Format
                        Parameters.RemoveRowsCalcMultVarDataType = CreepFactors(1).Var.DataType
                        HookCount = CellWriter.CountObservations(Parameters.RemoveRowsCalcMultVar, LayerIndex)
                    End If
                    Parameters.RemoveRowsCalcMultVal = CStr(ResultItems(250).Values(0))
                    OutputFormat = StringTable.GetString(920577) & ResultItems(249).Values(0) & StringTable.GetString(920609) & ResultItems(250).Values(0)
                End If
            End If
            ' Before the second compute, the mean flag is forced to 1, the sigma field to 1 and
            ' the count to 3. CombinationCount 2 tells ComputeChart which pass is running.
            Parameters.FixedMeanInt = 1
            MemberIndex = 1
            AxialCount = 3
            CombinationCount = 2
            ComputeChart()
            If Len(ErrorMessage) > 0 Then GoTo ExitProc
            ' ComputeXbarValues runs only in the second pass, after ComputeChart succeeds and
            ' before the final plots.
            ComputeXbarValues()
            BuildPlots()
            ' The procedure settings are written to the panel only after both passes complete
            ' without an ErrorMessage.
            Panel.WriteProcSettingsReport(1, SectionElement)
' The normal end and the error handler both refresh the page display and restore the default
' cursor.
end_it:
            ReportPrinter.RefreshPageDisplay(True)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub

ErrorHandler:
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            StringSplitter.ShowFatalError()
            ' After a fatal error is shown, Resume jumps to end_it, so the display refresh and
            ' cursor reset still run.
            Resume end_it

' This path restores the cursor and shows ErrorMessage, then leaves through End Sub without
' reaching end_it, so the page display is not refreshed.
ExitProc:
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MsgBox(ErrorMessage)

        End Sub

    End Class
End Namespace
