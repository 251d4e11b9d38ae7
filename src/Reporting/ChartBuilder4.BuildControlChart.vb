' Builds a two-pass control chart report for a panel from a settings record array. It reads
' row-selection, stage, specification and display options from fixed slots of specs into the
' shared QcParams and other class fields, and resolves the value, label and point-label variables
' through CellWriter. It then runs ComputeChartData and DrawCharts with the first row-selection
' settings. Next it reloads row selection from a second group of slots, forces a fixed mean,
' stores Xbar values and draws again, then writes the settings report. All state passes through
' class fields, so the helper calls depend on the assignments made before them.
Imports FENBEFEN

Namespace Reporting
    Partial Friend NotInheritable Class ChartBuilder4

        ''' <summary>
        ''' Settings are read by fixed index up to 250, so specs must have at least 251 elements. i
        ''' only selects the label texts loaded by LoadLabelTexts, and jjj becomes ParentPanel,
        ''' which receives the settings report at the end.
        ''' </summary>
        Friend Sub BuildControlChart(ByRef i As Integer, ByRef specs() As ReportTypes.CellRecord, ByRef jjj As PanelFrm)
            ' These are stored in class fields because ComputeChartData, DrawCharts and the other
            ' helpers read SeriesSettings and ParentPanel rather than taking parameters.
            SeriesSettings = specs
            ParentPanel = jjj
            FitArrayHelper.ResetInput(ScatterInput)
            ReportPrinter.InitializeRuler(HeaderInfo.TitleRuler)
            XbarLimitCalculator.ResetParameters(QcParams)
            FitArrayHelper.ResizeItems(1, ScatterPlotItems)
            ' The wait cursor is restored on every exit path: ProcExit, ErrHandler and Error1 each
            ' set Cursors.Default.
            Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            QcParams.Program = 1
            TitleLabels = New String(2) {}
            ' The handler is armed only from this point, so an error raised by the resets above is
            ' not routed to ErrHandler.
            On Error GoTo ErrHandler
            ActiveCount = 1
            StatusText = ""

            ValueTools.LoadLabelTexts(i, LabelTexts)
            ' Default from QC
            QcParams.ChartType = 3
            ' get section parameters
            QcParams.CalcRows.rowList = CStr(SeriesSettings(75).ParagraphValues(0))
            ' In the first pass, calculation rows and chart rows come from the same slots 5, 6, 7
            ' and 73. The second pass later reloads both from slots 9, 10, 11 and 74.
            QcParams.CalcRows.Method = CInt(SeriesSettings(5).ParagraphValues(0))
            QcParams.CalcRows.FirstRow = MathHelper.ReadDouble(SeriesSettings(6).ParagraphValues(0))
            QcParams.CalcRows.LastRow = MathHelper.ReadDouble(SeriesSettings(7).ParagraphValues(0))
            QcParams.CalcRows.N = MathHelper.ReadDouble(SeriesSettings(73).ParagraphValues(0))
            QcParams.ChartRows.Method = CInt(SeriesSettings(5).ParagraphValues(0))
            QcParams.ChartRows.FirstRow = MathHelper.ReadDouble(SeriesSettings(6).ParagraphValues(0))
            QcParams.ChartRows.LastRow = MathHelper.ReadDouble(SeriesSettings(7).ParagraphValues(0))
            QcParams.ChartRows.N = MathHelper.ReadDouble(SeriesSettings(73).ParagraphValues(0))
            QcParams.ReportSubTitle = CStr(SeriesSettings(36).ParagraphValues(0))
            QcParams.PlotSubtitle = CStr(SeriesSettings(37).ParagraphValues(0))
            '*** StartData
            EndRow = CellWriter.GetCount()
            QcParams.StageType = CInt(SeriesSettings(239).ParagraphValues(0))
            QcParams.StagesSpecType = CInt(SeriesSettings(240).ParagraphValues(0))
            ' StageType 0 means no stages, and rows are filtered with the single-variable keep
            ' (method 4) or remove (method 5) settings. Any other StageType takes the staged
            ' branch, where Method is overwritten with 6 or 7.
            If QcParams.StageType = 0 Then
                If QcParams.CalcRows.Method = 4 Then
                    ' ReadFirstValue gives a provisional variable number. It is replaced by the
                    ' parsed factor's VarNo only when ReadVariables reports at least one variable;
                    ' otherwise RunCount stays 0. The same pattern repeats for each
                    ' single-variable setting below.
                    QcParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, SeriesSettings(217).ParagraphValues(0))
                    FactorSetC = New Factors.FactorType(1) {}
                    CellWriter.ReadVariables(SeriesSettings(217).ParagraphValues(0), 0, 0, ShiftCount, FactorSetC)
                    RunCount = 0
                    If ShiftCount > 0 Then
                        QcParams.KeepRowsCalcOneVar = FactorSetC(1).Var.VarNo
                        QcParams.KeepRowsCalcOneVarFormat = FactorSetC(1).Var.Format
                        QcParams.KeepRowsCalcOneVarDataType = FactorSetC(1).Var.DataType
                        RunCount = CellWriter.CountObservations(QcParams.KeepRowsCalcOneVar, EndRow)
                    End If
                    QcParams.KeepRowsCalcOneVal = CStr(SeriesSettings(218).ParagraphValues(0))
                End If
                If QcParams.CalcRows.Method = 5 Then
                    QcParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, SeriesSettings(219).ParagraphValues(0))
                    FactorSetD = New Factors.FactorType(1) {}
                    CellWriter.ReadVariables(SeriesSettings(219).ParagraphValues(0), 0, 0, LoopCount, FactorSetD)
                    StepCount = 0
                    If LoopCount > 0 Then
                        QcParams.RemoveRowsCalcOneVar = FactorSetD(1).Var.VarNo
                        QcParams.RemoveRowsCalcOneVarFormat = FactorSetD(1).Var.Format
                        QcParams.RemoveRowsCalcOneVarDataType = FactorSetD(1).Var.DataType
                        StepCount = CellWriter.CountObservations(QcParams.RemoveRowsCalcOneVar, EndRow)
                    End If
                    QcParams.RemoveRowsCalcOneVal = CStr(SeriesSettings(220).ParagraphValues(0))
                End If
                ' Methods 0 to 3 leave ExportPath unchanged. Methods 4 and 5 build it by
                ' concatenating a fixed text, the variable setting, a keep or remove connector
                ' text and the value setting.
                Select Case QcParams.CalcRows.Method
                    Case 0 ' do nothing
                    Case 1 ' do nothing
                    Case 2 'do nothing
                    Case 3 'do nothing
                    Case 4 ' keep rows
                        QcParams.CalcRows.RowKeepMethod = 1
                        ExportPath = CStr(StringTable.GetString(920577) & SeriesSettings(217).ParagraphValues(0) & StringTable.GetString(920592) & SeriesSettings(218).ParagraphValues(0))
                    Case 5 ' remove rows
                        QcParams.CalcRows.RowKeepMethod = 1
                        ExportPath = CStr(StringTable.GetString(920577) & SeriesSettings(219).ParagraphValues(0) & StringTable.GetString(920609) & SeriesSettings(220).ParagraphValues(0))

                End Select
            Else
                ' In the staged branch, the keep/remove choice comes from slot 241. A value of 1
                ' reads the keep settings 242/243, 2 reads the remove settings 244/245, and any
                ' other value leaves ExportPath at the default text set below.
                QcParams.CalcRows.RowKeepMethod = CInt(SeriesSettings(241).ParagraphValues(0))

                ' StagesSpecType 0 names a single stage variable in slot 227 and selects method 7.
                ' Any other value selects method 6 without reading a variable here.
                If QcParams.StagesSpecType = 0 Then
                    ' read one variable specification
                    QcParams.StageVar = SpecParser.ReadFirstValue(0, SeriesSettings(227).ParagraphValues(0))
                    FactorSetK = New Factors.FactorType(1) {}
                    CellWriter.ReadVariables(SeriesSettings(227).ParagraphValues(0), 0, 0, BlockIndex, FactorSetK)
                    LegendPosition = 0
                    If BlockIndex > 0 Then
                        QcParams.StageVar = FactorSetK(1).Var.VarNo
                        QcParams.StageVarFormat = FactorSetK(1).Var.Format
                        QcParams.StageVarDataType = FactorSetK(1).Var.DataType
                        LegendPosition = CellWriter.CountObservations(QcParams.StageVar, EndRow)
                    End If
                    ' Method 7 replaces the method value read from slot 5.
                    QcParams.CalcRows.Method = 7 ' Stage rows

                Else ' multiple variables define the stages
                    QcParams.CalcRows.Method = 6
                End If

                ' This is the default text, overwritten below when RowKeepMethod is 1 or 2.
                ExportPath = StringTable.GetString(1175255)

                If QcParams.CalcRows.RowKeepMethod = 1 Then
                    QcParams.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, SeriesSettings(242).ParagraphValues(0))
                    FactorSetG = New Factors.FactorType(1) {}
                    CellWriter.ReadVariables(SeriesSettings(242).ParagraphValues(0), 0, 0, MarkCount, FactorSetG)
                    TrialCount = 0
                    If MarkCount > 0 Then
                        QcParams.KeepRowsCalcMultVar = FactorSetG(1).Var.VarNo
                        QcParams.KeepRowsCalcMultVarFormat = FactorSetG(1).Var.Format
                        QcParams.KeepRowsCalcMultVarDataType = FactorSetG(1).Var.DataType
                        TrialCount = CellWriter.CountObservations(QcParams.KeepRowsCalcMultVar, EndRow)
                    End If
                    QcParams.KeepRowsCalcMultVal = CStr(SeriesSettings(243).ParagraphValues(0))
                    ExportPath = CStr(StringTable.GetString(920577) & SeriesSettings(242).ParagraphValues(0) & StringTable.GetString(920592) & SeriesSettings(243).ParagraphValues(0))
                End If
                If QcParams.CalcRows.RowKeepMethod = 2 Then

                    QcParams.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, SeriesSettings(244).ParagraphValues(0))
                    FactorSetH = New Factors.FactorType(1) {}
                    CellWriter.ReadVariables(SeriesSettings(244).ParagraphValues(0), 0, 0, NodeCount, FactorSetH)
                    PassCount = 0
                    If NodeCount > 0 Then
                        QcParams.RemoveRowsCalcMultVar = FactorSetH(1).Var.VarNo
                        QcParams.RemoveRowsCalcMultVarFormat = FactorSetH(1).Var.Format
                        QcParams.RemoveRowsCalcMultVarDataType = FactorSetH(1).Var.DataType
                        PassCount = CellWriter.CountObservations(QcParams.RemoveRowsCalcMultVar, EndRow)
                    End If
                    QcParams.RemoveRowsCalcMultVal = CStr(SeriesSettings(245).ParagraphValues(0))
                    ExportPath = CStr(StringTable.GetString(920577) & SeriesSettings(244).ParagraphValues(0) & StringTable.GetString(920609) & SeriesSettings(245).ParagraphValues(0))

                End If
            End If

            QcParams.PrimaryMult = MathHelper.ReadDouble(SeriesSettings(13).ParagraphValues(0))
            QcParams.SecondaryMult = MathHelper.ReadDouble(SeriesSettings(14).ParagraphValues(0))
            QcParams.PrimaryFlag = 1
            QcParams.SecondaryFlag = 1
            ' A zero multiplier clears its flag. For example, slot 13 = 0 gives PrimaryFlag 0,
            ' while a nonzero slot 14 keeps SecondaryFlag at 1.
            If QcParams.PrimaryMult = 0 Then QcParams.PrimaryFlag = 0
            If QcParams.SecondaryMult = 0 Then QcParams.SecondaryFlag = 0
            RulerLength = MathHelper.ReadDouble(SeriesSettings(30).ParagraphValues(0))
            ' ParseSampleText fills each flag and limit through ByRef arguments, the lower one
            ' from slot 31 and the upper one from slot 32.
            ControlChartRules.ParseSampleText(SeriesSettings(31).ParagraphValues(0), QcParams.LowerSpecFlag, QcParams.LowerSpec)
            ControlChartRules.ParseSampleText(SeriesSettings(32).ParagraphValues(0), QcParams.UpperSpecFlag, QcParams.UpperSpec)
            ProgressReporter.DoEvents()
            ' read fixed mean
            If QcParams.StageType = 0 Then
                ' Unstaged charts read one fixed mean from slots 33-35, while staged charts read
                ' per-stage means into BlockValues using EndRow and BlockSize. Both calls set
                ' QcParams.FixedMeanInt, which is copied to BlockOffset next.
                ChartCalculator.ReadFixedMean(33, 34, 35, QcParams.FixedMeanInt, QcParams.fixedxbar, SeriesSettings)
            Else
                ChartCalculator.ReadStageMeans(1, 33, 34, 35, QcParams.FixedMeanInt, BlockValues, EndRow, BlockSize, SeriesSettings)
            End If

            ' Saves the first-pass flag before it is forced to 1 for the second pass.
            BlockOffset = QcParams.FixedMeanInt
            StyleIndex = CInt(MathHelper.ReadDouble(SeriesSettings(46).ParagraphValues(0)))
            If StyleIndex > 0 Then
                ' Slot 46 sets the count of trailing zeros. For example, 3 gives nine '#'
                ' characters, a fixed text and "000"; a value of zero or less uses a different
                ' fixed suffix text instead.
                QcParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, StyleIndex)
            Else
                QcParams.LabelFmt = New String("#"c, 9) & StringTable.GetString(5586)
            End If
            ColorIndex = CInt(MathHelper.ReadDouble(SeriesSettings(29).ParagraphValues(0)))
            ' These display options are switched on unconditionally; of this group, only
            ' ShowXBARplot comes from settings.
            QcParams.ShowMean = 1
            QcParams.showtrend = 1

            QcParams.showspecs = 1
            QcParams.showzones = 1
            QcParams.UseRuns = 1
            QcParams.Showruns = 1
            PanelIndex = SeriesSettings(61).ParagraphValues(0)
            SeriesIndex = SeriesSettings(40).ParagraphValues(0)

            QcParams.ShowXBARplot = SeriesSettings(62).ParagraphValues(0)

            'create z values
            StyleIndex = 0
            ' Fills ProbabilityValues(1..8) with -3.5, -2.5, ..., 3.5. The loop stores the value
            ' before adding 1 and stops only once it exceeds 3.5, so 3.5 itself is stored.
            ' StyleIndex is reused here as the counter.
            RulerOffsetY = -3.5
            Do
                StyleIndex += 1
                ProbabilityValues(StyleIndex) = RulerOffsetY
                RulerOffsetY = RulerOffsetY + 1
            Loop Until RulerOffsetY > 3.5
            RulerOffsetX = 6.28318530717958

            ' EndColumn is passed to FormatFactor when the axis labels are built.
            EndColumn = CInt(SeriesSettings(38).ParagraphValues(0))
            ' Slot arrays are 1-based. FactorSetA holds the value variables in slots 1-2 and is
            ' grown later for the label variables.
            FactorSetA = New Factors.FactorType(3) {}
            FactorSetB = New Factors.FactorType(1) {}

            QcParams.NumVars = 0
            EndRow = CellWriter.GetCount()
            ' read rows with code from specar if schart type is <> 2
            ProgressReporter.DoEvents()
            ' ChartType was set to 3 earlier in this method, which leads into reading the first
            ' value variable from slot 1.
            If QcParams.ChartType <> 2 Then
                CellWriter.ReadVariables(SeriesSettings(1).ParagraphValues(0), 0, 0, StyleIndex, FactorSetB)
                If StyleIndex >= 1 Then
                    QcParams.NumVars = 1
                    FactorSetA(1) = FactorSetB(1)
                    StartRow = FactorSetA(1).Var.VarNo
                    EndRow = CellWriter.CountObservations(StartRow, EndRow)
                    ProgressReporter.DoEvents()
                End If
                ' A zero variable number aborts with a message through Error1.
                If StartRow = 0 Then
                    FormatText = StringTable.GetString(923228)
                    GoTo Error1
                End If

            End If
            'this is the only variable for individudal x bar charts
            CellWriter.ReadVariables(SeriesSettings(2).ParagraphValues(0), 0, 0, StyleIndex, FactorSetB)
            ' Slot 2 gives the next value variable, appended after any slot-1 variable. A zero
            ' ClipIndex aborts below.
            If StyleIndex >= 1 Then
                QcParams.NumVars = QcParams.NumVars + 1
                FactorSetA(QcParams.NumVars) = FactorSetB(1)
                ClipIndex = FactorSetA(QcParams.NumVars).Var.VarNo
                EndRow = CellWriter.CountObservations(ClipIndex, EndRow)
                ProgressReporter.DoEvents()
            End If
            If ClipIndex = 0 Then
                FormatText = StringTable.GetString(1335412)
                GoTo Error1
            End If
            ' Slot 3 names an optional label variable. ViewportIndex counts the parsed variables,
            ' and StartColumn gets the variable's observation count.
            CellWriter.ReadVariables(SeriesSettings(3).ParagraphValues(0), 0, 0, ViewportIndex, FactorSetB)
            If ViewportIndex > 0 Then
                QcParams.LabelVar = FactorSetB(1).Var.VarNo
                QcParams.LabelVarFormat = FactorSetB(1).Var.Format
                QcParams.LabelVarDataType = FactorSetB(1).Var.DataType
                StartColumn = CellWriter.CountObservations(QcParams.LabelVar, EndRow)
                ProgressReporter.DoEvents()
            End If

            ' Slot 228 names an optional point-label variable, read with the same
            ' provisional-then-parsed pattern.
            QcParams.PointLabelVar = SpecParser.ReadFirstValue(0, SeriesSettings(228).ParagraphValues(0))
            FactorSetL = New Factors.FactorType(1) {}
            CellWriter.ReadVariables(SeriesSettings(228).ParagraphValues(0), 0, 0, RepeatCount, FactorSetL)
            RepeatIndex = 0
            If RepeatCount > 0 Then
                QcParams.PointLabelVar = FactorSetL(1).Var.VarNo
                QcParams.PointLabelVarFormat = FactorSetL(1).Var.Format
                QcParams.PointLabelVarDataType = FactorSetL(1).Var.DataType
                RepeatIndex = CellWriter.CountObservations(QcParams.PointLabelVar, EndRow)
            End If

            ' At least one value variable must have been resolved.
            If QcParams.NumVars < 1 Then
                FormatText = StringTable.GetString(809182)
                GoTo Error1
            End If
            ' A CursorIndex of 1 sizes the arrays for a single column-list entry parsed from slot
            ' 72.
            CursorIndex = 1
            PointIndexes = New Integer(CursorIndex) {}
            GridCounts = New Integer(CursorIndex, 1) {}
            CellWriter.ParseColumnList(1, SeriesSettings(72).ParagraphValues(0), PointIndexes, GridCounts)
            PenWidth = SpecParser.ReadFirstValue(0, SeriesSettings(72).ParagraphValues(0))
            ' FontSize becomes 1 when any GridCounts entry parsed from slot 72 is positive. The
            ' inner Exit For leaves only the inner loop, so the check after it exits the outer
            ' loop too. FontSize is passed later to ReserveSectionSlots.
            FontSize = 0
            For LineWidth = 1 To CursorIndex
                For MarkerSize = 1 To PointIndexes(LineWidth)
                    If GridCounts(LineWidth, MarkerSize) > 0 Then
                        FontSize = 1
                        Exit For
                    End If

                Next MarkerSize
                If FontSize = 1 Then Exit For
            Next LineWidth


            ZeroLineIndex = 0

            ' Label variables are appended after the value variables: the label variable at
            ' NumVars+1 and the point-label variable at NumVars+2. For example, NumVars 2 with
            ' both present gives slots 3 and 4 and a HighlightIndex of 4. ExtraCount and
            ' ExtraIndex keep those slot numbers for the format step below.
            If QcParams.LabelVar > 0 Then
                HighlightIndex = QcParams.NumVars + 1
                ExtraCount = HighlightIndex
                ReDim Preserve FactorSetA(HighlightIndex)
                FactorSetA(HighlightIndex) = FactorSetB(1)
            Else
                HighlightIndex = QcParams.NumVars
            End If
            If QcParams.PointLabelVar > 0 Then
                CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, QcParams.PointLabelVar, VariableInfo)
                HighlightIndex = QcParams.NumVars + 2
                ExtraIndex = HighlightIndex
                ReDim Preserve FactorSetA(HighlightIndex)
                FactorSetA(HighlightIndex) = FactorSetL(1)
            End If

            ' Index 0 of AxisLabels holds a fixed text and NoteLabels(0) is empty; slots
            ' 1..HighlightIndex mirror FactorSetA.
            AxisLabels = New String(HighlightIndex) {}
            NoteLabels = New String(HighlightIndex) {}
            AxisLabels(0) = StringTable.GetString(878864)
            NoteLabels(0) = ""

            ValueItems = New DataTypes.ValueType(HighlightIndex) {}

            SeriesCount = 0
            LegendItems = 0

            ' SeriesCount ends as the largest VarNo across all slots.
            For StyleIndex = 1 To HighlightIndex
                AxisLabels(StyleIndex) = ColumnWriter.FormatFactor(FactorSetA(StyleIndex), EndColumn, 0)
                ValueItems(StyleIndex) = FactorSetA(StyleIndex).Var
                If SeriesCount < FactorSetA(StyleIndex).Var.VarNo Then
                    SeriesCount = FactorSetA(StyleIndex).Var.VarNo
                End If

                ' LegendItems becomes 1 when two consecutive value variables are not adjacent, for
                ' example VarNo 3 followed by 5. The NumVars bound excludes the label slots from
                ' this check.
                If StyleIndex <= QcParams.NumVars And StyleIndex > 1 Then
                    If Math.Abs(FactorSetA(StyleIndex).Var.VarNo - FactorSetA(StyleIndex - 1).Var.VarNo) > 1 Then
                        LegendItems = 1
                    End If
                End If

            Next StyleIndex

            ProgressReporter.DoEvents()
            ' Label columns are forced to text type, and they take the variable's stored format
            ' when it is non-empty.
            If QcParams.LabelVar > 0 Then
                CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, QcParams.LabelVar, VariableInfo)
                ValueItems(ExtraCount).InternalType = FENBEFEN.Enums._InternalType.Text
                If Len(VariableInfo.Format) > 0 Then
                    ValueItems(ExtraCount).Format = VariableInfo.Format
                    ValueItems(ExtraCount).formatflag = 1
                End If
            End If

            If QcParams.PointLabelVar > 0 Then
                CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, QcParams.PointLabelVar, VariableInfo)
                ValueItems(ExtraIndex).InternalType = FENBEFEN.Enums._InternalType.Text
                If Len(VariableInfo.Format) > 0 Then
                    ValueItems(ExtraIndex).Format = VariableInfo.Format
                    ValueItems(ExtraIndex).formatflag = 1
                End If
            End If
            ' The chart spans rows 1 to EndRow, the count from the last CountObservations call
            ' that assigned EndRow.
            QcParams.NumRows = EndRow
            QcParams.RowStart = 1
            QcParams.RowStop = QcParams.NumRows


            ' A slot-39 value of 1 maps to 0; any other value, including 0, maps to 2.
            GridColumns = CInt(SeriesSettings(39).ParagraphValues(0)) 'specar group
            If GridColumns = 1 Then
                GridColumns = 0
            Else
                GridColumns = 2
            End If

            ' The document and rulers are reset once, so both passes print into the same document.
            ReportPrinter.ResetDocument(HeaderInfo)
            InitializeRulers()


            SetReportTitles()
            ' ItemIndex is 1 here and 2 before the second ComputeChartData call. ComputeChartData
            ' signals problems through FormatText, and any text there skips drawing and shows the
            ' message.
            ItemIndex = 1
            ComputeChartData()
            If Len(FormatText) > 0 Then GoTo Error1
            GridRows = 1
            PointCountZ = 1
            DrawCharts()
            ReportPrinter.ReserveSectionSlots(FontSize, PointCountY, SectionItems, LabelTexts)
            ' initialize these values
            ExportPath = ""
            ' keep or remove rows is always static say on chart type 1, 2 or 3
            QcParams.CalcRows.Method = CInt(SeriesSettings(9).ParagraphValues(0))
            QcParams.CalcRows.FirstRow = MathHelper.ReadDouble(SeriesSettings(10).ParagraphValues(0))
            QcParams.CalcRows.LastRow = MathHelper.ReadDouble(SeriesSettings(11).ParagraphValues(0))
            QcParams.CalcRows.N = MathHelper.ReadDouble(SeriesSettings(74).ParagraphValues(0))
            ' get chart rows
            QcParams.ChartRows.Method = CInt(SeriesSettings(9).ParagraphValues(0))
            QcParams.ChartRows.FirstRow = MathHelper.ReadDouble(SeriesSettings(10).ParagraphValues(0))
            QcParams.ChartRows.LastRow = MathHelper.ReadDouble(SeriesSettings(11).ParagraphValues(0))
            QcParams.ChartRows.N = MathHelper.ReadDouble(SeriesSettings(74).ParagraphValues(0))
            If QcParams.StageType = 0 Then
                If QcParams.CalcRows.Method = 4 Then
                    QcParams.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, SeriesSettings(221).ParagraphValues(0))
                    FactorSetC = New Factors.FactorType(1) {}
                    CellWriter.ReadVariables(SeriesSettings(221).ParagraphValues(0), 0, 0, ShiftCount, FactorSetC)
                    RunCount = 0
                    If ShiftCount > 0 Then
                        QcParams.KeepRowsCalcOneVar = FactorSetC(1).Var.VarNo
                        QcParams.KeepRowsCalcOneVarFormat = FactorSetC(1).Var.Format
                        QcParams.KeepRowsCalcOneVarDataType = FactorSetC(1).Var.DataType
                        RunCount = CellWriter.CountObservations(QcParams.KeepRowsCalcOneVar, EndRow)
                    End If
                    QcParams.KeepRowsCalcOneVal = CStr(SeriesSettings(222).ParagraphValues(0))
                End If
                If QcParams.CalcRows.Method = 5 Then
                    QcParams.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, SeriesSettings(223).ParagraphValues(0))
                    FactorSetD = New Factors.FactorType(1) {}
                    CellWriter.ReadVariables(SeriesSettings(223).ParagraphValues(0), 0, 0, LoopCount, FactorSetD)
                    StepCount = 0
                    If LoopCount > 0 Then
                        QcParams.RemoveRowsCalcOneVar = FactorSetD(1).Var.VarNo
                        QcParams.RemoveRowsCalcOneVarFormat = FactorSetD(1).Var.Format
                        QcParams.RemoveRowsCalcOneVarDataType = FactorSetD(1).Var.DataType
                        StepCount = CellWriter.CountObservations(QcParams.RemoveRowsCalcOneVar, EndRow)
                    End If
                    QcParams.RemoveRowsCalcOneVal = CStr(SeriesSettings(224).ParagraphValues(0))
                End If
                Select Case QcParams.CalcRows.Method
                    Case 0 ' do nothing
                    Case 1 ' do nothing
                    Case 2 'do nothing
                    Case 3 'do nothing
                    Case 4 ' keep rows
                        ExportPath = CStr(StringTable.GetString(920577) & SeriesSettings(221).ParagraphValues(0) & StringTable.GetString(920592) & SeriesSettings(222).ParagraphValues(0))
                    Case 5 ' remove rows
                        ExportPath = CStr(StringTable.GetString(920577) & SeriesSettings(223).ParagraphValues(0) & StringTable.GetString(920609) & SeriesSettings(224).ParagraphValues(0))

                End Select
            Else
                QcParams.CalcRows.RowKeepMethod = CInt(SeriesSettings(246).ParagraphValues(0))

                If QcParams.StagesSpecType = 0 Then
                    ' read one variable specification
                    QcParams.StageVar = SpecParser.ReadFirstValue(0, SeriesSettings(227).ParagraphValues(0))
                    FactorSetK = New Factors.FactorType(1) {}
                    CellWriter.ReadVariables(SeriesSettings(227).ParagraphValues(0), 0, 0, BlockIndex, FactorSetK)
                    LegendPosition = 0
                    If BlockIndex > 0 Then
                        QcParams.StageVar = FactorSetK(1).Var.VarNo
                        QcParams.StageVarFormat = FactorSetK(1).Var.Format
                        QcParams.StageVarDataType = FactorSetK(1).Var.DataType
                        LegendPosition = CellWriter.CountObservations(QcParams.StageVar, EndRow)
                    End If
                    QcParams.CalcRows.Method = 7 ' Stage rows

                Else ' multiple variables define the stages
                    QcParams.CalcRows.Method = 6
                End If

                ExportPath = StringTable.GetString(1175255)

                If QcParams.CalcRows.RowKeepMethod = 1 Then
                    QcParams.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, SeriesSettings(247).ParagraphValues(0))
                    FactorSetG = New Factors.FactorType(1) {}
                    CellWriter.ReadVariables(SeriesSettings(247).ParagraphValues(0), 0, 0, MarkCount, FactorSetG)
                    TrialCount = 0
                    If MarkCount > 0 Then
                        QcParams.KeepRowsCalcMultVar = FactorSetG(1).Var.VarNo
                        QcParams.KeepRowsCalcMultVarFormat = FactorSetG(1).Var.Format
                        QcParams.KeepRowsCalcMultVarDataType = FactorSetG(1).Var.DataType
                        TrialCount = CellWriter.CountObservations(QcParams.KeepRowsCalcMultVar, EndRow)
                    End If
                    QcParams.KeepRowsCalcMultVal = CStr(SeriesSettings(248).ParagraphValues(0))
                    ExportPath = CStr(StringTable.GetString(920577) & SeriesSettings(247).ParagraphValues(0) & StringTable.GetString(920592) & SeriesSettings(248).ParagraphValues(0))
                End If

                If QcParams.CalcRows.RowKeepMethod = 2 Then

                    QcParams.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, SeriesSettings(249).ParagraphValues(0))
                    FactorSetH = New Factors.FactorType(1) {}
                    CellWriter.ReadVariables(SeriesSettings(249).ParagraphValues(0), 0, 0, NodeCount, FactorSetH)
                    PassCount = 0
                    If NodeCount > 0 Then
                        QcParams.RemoveRowsCalcMultVar = FactorSetH(1).Var.VarNo
                        QcParams.RemoveRowsCalcMultVarFormat = FactorSetH(1).Var.Format
                        QcParams.RemoveRowsCalcMultVarDataType = FactorSetH(1).Var.DataType
                        PassCount = CellWriter.CountObservations(QcParams.RemoveRowsCalcMultVar, EndRow)
                    End If
                    QcParams.RemoveRowsCalcMultVal = CStr(SeriesSettings(250).ParagraphValues(0))
                    ExportPath = CStr(StringTable.GetString(920577) & SeriesSettings(249).ParagraphValues(0) & StringTable.GetString(920609) & SeriesSettings(250).ParagraphValues(0))

                End If
            End If
            ' indiv charts use static mean
            QcParams.FixedMeanInt = 1
            ' FixedMeanInt was forced to 1 just above, replacing the value read from slots 33-35,
            ' which is still held in BlockOffset.
            ItemIndex = 2
            ComputeChartData()
            If Len(FormatText) > 0 Then GoTo Error1
            GridRows = 1

            ' Only the second pass stores the Xbar values in the sheet before drawing; the first
            ' pass draws straight from ComputeChartData.
            StoreXbarValues()
            ' In this pass, DrawSecondPassChart runs before DrawCharts. The settings report goes
            ' to ParentPanel only after both passes complete.
            DrawSecondPassChart()
            DrawCharts()
            ReportPrinter.ReserveSectionSlots(FontSize, PointCountY, SectionItems, LabelTexts)
            ParentPanel.WriteProcSettingsReport(1, HeaderInfo)
' Reached by falling through on success and by Resume from ErrHandler. Both routes refresh the
' page display and restore the cursor.
ProcExit:
            ReportPrinter.RefreshPageDisplay(True)
            Cursor.Current = Cursors.Default
            Exit Sub
' Any runtime error after On Error shows a fatal error message, then resumes at ProcExit.
ErrHandler:
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            Resume ProcExit
' Validation failures arrive here with FormatText set. The cursor is restored and the message
' shown, and the sub ends without the page refresh done at ProcExit.
Error1:
            Cursor.Current = Cursors.Default
            MsgBox(FormatText)
        End Sub

    End Class
End Namespace
