' Builds an X-bar control chart report from a table of cell records addressed by fixed index,
' running the chart calculation twice. The records and panel go into class fields. Row selection,
' stage, limit, display and variable settings are then read into QcParams, and the chosen
' variables are turned into the Factors, Tags and Values arrays. ComputeChartData runs with
' Revision 1 on the row settings from entries 5, 6, 7 and 73, then with Revision 2 on those from
' entries 9, 10, 11 and 74. Report sections are built and slots reserved after each pass, and the
' second pass also converts the X-bar values, updates notes and plot, and writes the settings
' report. Validation failures jump to label 4 with text in FormatString, and runtime errors go
' through ErrorHandler to QuitTest.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder4

	''' <summary>
	''' Each setting is the text in an entry's ParagraphValues(0), picked by position in vv; the
	''' highest index read is 250, in the staged branch. plotMode is used only to load the label
	''' names.
	''' </summary>
	Friend Sub BuildXbarChart(ByRef plotMode As Integer, ByRef vv() As ReportTypes.CellRecord, ByRef activeFrm As FENBEFEN.PanelFrm)

		 ' Kept in class fields rather than passed on; the later calls such as ComputeChartData
		 ' take no arguments, so any input they share comes from class state like this.
		 Entries = vv
		 Panel = activeFrm

		 ' Clears the plot input, title ruler, QC parameters and scatter plots before anything is
		 ' read, so nothing from an earlier chart carries over; these run before On Error is set,
		 ' so a failure here reaches the caller.
		 FitArrayHelper.ResetPlotInput(PlotInput)
		 ReportPrinter.InitializeRuler(HeSettings.TitleRuler)
		 XbarLimitCalculator.ResetParameters(QcParams)
		 FitArrayHelper.InitializeScatterPlots(1, ScatterPlots)

		 ' Every exit path below (QuitTest, ErrorHandler and label 4) puts the default cursor
		 ' back.
		 System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		 ReportSettings.RulerCounter = 0
		 QcParams.Program = 1
		 ReDim Labels(2)

		On Error GoTo ErrorHandler
		 Anchor = 1

		Path = ""

		 ValueTools.LoadLabelNames(plotMode, Names)

        ' First-pass row selection: CalcRows and ChartRows get identical method, first row, last
        ' row and N values, so both ranges agree during the Revision 1 calculation.
        With QcParams
            .ChartType = 1

            .CalcRows.rowList = CStr(Entries(75).ParagraphValues(0))
            .CalcRows.Method = CInt(Entries(5).ParagraphValues(0))
            .CalcRows.FirstRow = CInt(MathHelper.ReadDouble(Entries(6).ParagraphValues(0)))
            .CalcRows.LastRow = CInt(MathHelper.ReadDouble(Entries(7).ParagraphValues(0)))
            .CalcRows.N = CInt(MathHelper.ReadDouble(Entries(73).ParagraphValues(0)))

            .ChartRows.Method = CInt(Entries(5).ParagraphValues(0))
            .ChartRows.FirstRow = CInt(MathHelper.ReadDouble(Entries(6).ParagraphValues(0)))
            .ChartRows.LastRow = CInt(MathHelper.ReadDouble(Entries(7).ParagraphValues(0)))
            .ChartRows.N = CInt(MathHelper.ReadDouble(Entries(73).ParagraphValues(0)))
            .ReportSubTitle = CStr(Entries(36).ParagraphValues(0))
            .PlotSubtitle = CStr(Entries(37).ParagraphValues(0))
            ' Level starts as the total row count and is passed into every CountObservations call;
            ' only the analysis variable lookups further down replace it with the returned count.
            Level = CellWriter.GetCount()

            .StageType = CInt(Entries(239).ParagraphValues(0))
            .StagesSpecType = CInt(Entries(240).ParagraphValues(0))

            ' StageType 0 uses one set of rows for all data; any other value switches to staged
            ' mode. In the unstaged case, Method 4 keeps and Method 5 removes rows by the value of
            ' one variable.
            If .StageType = 0 Then
                'All Stages
                If .CalcRows.Method = 4 Then
                    With QcParams
                        ' ReadFirstValue supplies a starting value from the entry text; if
                        ' ReadVariables finds at least one variable (Passes > 0), the first
                        ' match's number, format and type replace it. Step stays 0 when none is
                        ' found.
                        .KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, Entries(217).ParagraphValues(0))
                        ReDim FactorsC(1)
                        CellWriter.ReadVariables(Entries(217).ParagraphValues(0), 0, 0, Passes, FactorsC)
                        [Step] = 0
                        If Passes > 0 Then
                            .KeepRowsCalcOneVar = FactorsC(1).Var.VarNo
                            .KeepRowsCalcOneVarFormat = FactorsC(1).Var.Format
                            .KeepRowsCalcOneVarDataType = FactorsC(1).Var.DataType
                            [Step] = CellWriter.CountObservations(.KeepRowsCalcOneVar, Level)
                        End If
                        .KeepRowsCalcOneVal = CStr(Entries(218).ParagraphValues(0))
                    End With
                End If
                If .CalcRows.Method = 5 Then
                    With QcParams
                        ' Same lookup as for Method 4 but for removal, from entries 219 and 220;
                        ' Repeat stays 0 when no variable is found.
                        .RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, Entries(219).ParagraphValues(0))
                        ReDim FactorsD(1)
                        CellWriter.ReadVariables(Entries(219).ParagraphValues(0), 0, 0, Failures, FactorsD)

                        Repeat = 0
                        If Failures > 0 Then
                            .RemoveRowsCalcOneVar = FactorsD(1).Var.VarNo
                            .RemoveRowsCalcOneVarFormat = FactorsD(1).Var.Format
                            .RemoveRowsCalcOneVarDataType = FactorsD(1).Var.DataType
                            Repeat = CellWriter.CountObservations(.RemoveRowsCalcOneVar, Level)
                        End If

                        .RemoveRowsCalcOneVal = CStr(Entries(220).ParagraphValues(0))
                    End With
                End If

                ' Methods 0 to 3 need no extra setup. Methods 4 and 5 both set RowKeepMethod to 1
                ' and build the Locale text from the variable entry and value entry with a
                ' string-table joiner between them.
                Select Case .CalcRows.Method
                    Case 0
                    Case 1
                    Case 2
                    Case 3
                    Case 4
                        .CalcRows.RowKeepMethod = 1
                        Locale = StringTable.GetString(920577) & Entries(217).ParagraphValues(0) & StringTable.GetString(920592) & Entries(218).ParagraphValues(0)
                    Case 5
                        .CalcRows.RowKeepMethod = 1
                        Locale = StringTable.GetString(920577) & Entries(219).ParagraphValues(0) & StringTable.GetString(920609) & Entries(220).ParagraphValues(0)
                End Select
            Else
                'Staged
                .CalcRows.RowKeepMethod = CInt(Entries(241).ParagraphValues(0))
                    ' Staged mode takes RowKeepMethod from entry 241 (1 keeps, 2 removes rows by a
                    ' variable). StagesSpecType 0 reads a stage variable from entry 227 and
                    ' selects Method 7; any other value selects Method 6 with no stage variable.
                    If .StagesSpecType = 0 Then

                        .StageVar = SpecParser.ReadFirstValue(0, Entries(227).ParagraphValues(0))
                        ReDim FactorsK(1)
                        CellWriter.ReadVariables(Entries(227).ParagraphValues(0), 0, 0, Generation, FactorsK)
                        Tab = 0
                        If Generation > 0 Then
                            .StageVar = FactorsK(1).Var.VarNo
                            .StageVarFormat = FactorsK(1).Var.Format
                            .StageVarDataType = FactorsK(1).Var.DataType
                            Tab = CellWriter.CountObservations(.StageVar, Level)
                        End If
                        .CalcRows.Method = 7
                    Else
                        .CalcRows.Method = 6
                    End If

                    ' Default Locale text for staged mode; the keep or remove branches below
                    ' overwrite it with the filter description.
                    Locale = StringTable.GetString(1175255)
                    If .CalcRows.RowKeepMethod = 1 Then
                    ' Keep filter for staged mode from entries 242 and 243, with the same
                    ' fallback-then-override pattern as the single-variable filters; Retries holds
                    ' the observation count.
                    .KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, Entries(242).ParagraphValues(0))
                    ReDim FactorsG(1)
                    CellWriter.ReadVariables(Entries(242).ParagraphValues(0), 0, 0, Pending, FactorsG)
                    Retries = 0
                    If Pending > 0 Then
                        .KeepRowsCalcMultVar = FactorsG(1).Var.VarNo
                            .KeepRowsCalcMultVarFormat = FactorsG(1).Var.Format
                            .KeepRowsCalcMultVarDataType = FactorsG(1).Var.DataType
                            Retries = CellWriter.CountObservations(.KeepRowsCalcMultVar, Level)
                        End If

                      .KeepRowsCalcMultVal = CStr(Entries(243).ParagraphValues(0))
                      Locale = StringTable.GetString(920577) & Entries(242).ParagraphValues(0) & StringTable.GetString(920592) & Entries(243).ParagraphValues(0)
                    End If

                    If .CalcRows.RowKeepMethod = 2 Then
                    ' Remove filter for staged mode from entries 244 and 245; Errors holds the
                    ' observation count, or 0 when no variable is found.
                    .RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, Entries(244).ParagraphValues(0))
                    ReDim FactorsH(1)
                    CellWriter.ReadVariables(Entries(244).ParagraphValues(0), 0, 0, Completed, FactorsH)
                    Errors = 0
                    If Completed > 0 Then
                        .RemoveRowsCalcMultVar = FactorsH(1).Var.VarNo
                            .RemoveRowsCalcMultVarFormat = FactorsH(1).Var.Format
                            .RemoveRowsCalcMultVarDataType = FactorsH(1).Var.DataType
                            Errors = CellWriter.CountObservations(.RemoveRowsCalcMultVar, Level)
                        End If

                        .RemoveRowsCalcMultVal = CStr(Entries(245).ParagraphValues(0))
                        Locale = StringTable.GetString(920577) & Entries(244).ParagraphValues(0) & StringTable.GetString(920609) & Entries(245).ParagraphValues(0)

                    End If


            End If

            ' A zero multiplier turns its flag off. For example, entry 13 reading 3 and entry 14
            ' reading 0 give PrimaryFlag 1 and SecondaryFlag 0.
            .PrimaryMult = MathHelper.ReadDouble(Entries(13).ParagraphValues(0))
            .SecondaryMult = MathHelper.ReadDouble(Entries(14).ParagraphValues(0))
            .PrimaryFlag = 1
            .SecondaryFlag = 1
            If .PrimaryMult = 0 Then .PrimaryFlag = 0
            If .SecondaryMult = 0 Then .SecondaryFlag = 0

            Scale = MathHelper.ReadDouble(Entries(30).ParagraphValues(0))

            ' ParseSampleText fills a presence flag and a value for each spec limit, lower from
            ' entry 31 and upper from entry 32.
            ControlChartRules.ParseSampleText(Entries(31).ParagraphValues(0), .LowerSpecFlag, .LowerSpec)
            ControlChartRules.ParseSampleText(Entries(32).ParagraphValues(0), .UpperSpecFlag, .UpperSpec)
        End With
        ' Lets pending window messages run during the long build so the form keeps repainting.
        ProgressReporter.DoEvents()

        ' Without stages, entries 33 to 35 give one fixed mean into fixedxbar; with stages,
        ' ReadStageValues fills Samples instead. Budget keeps the FixedMeanInt read here, because
        ' the second pass overwrites it.
        If QcParams.StageType = 0 Then
            ChartCalculator.ReadFixedMean(33, 34, 35, QcParams.FixedMeanInt, QcParams.fixedxbar, Entries)
        Else
            ChartCalculator.ReadStageValues(1, 33, 34, 35, QcParams.FixedMeanInt, Samples, Level, Seed, Entries)
        End If
        Budget = QcParams.FixedMeanInt

        ' Entry 46 sets the number of decimals in the label format: 2 gives nine "#" then ".00",
        ' and 0 or less gives nine "#" then a bare point.
        Stage = CInt(MathHelper.ReadDouble(Entries(46).ParagraphValues(0)))
        If Stage > 0 Then
            QcParams.LabelFmt = New String("#", 9) & "." & New String("0", Stage)
        Else
            QcParams.LabelFmt = New String("#", 9) & "."
        End If

        Channel = CInt(MathHelper.ReadDouble(Entries(29).ParagraphValues(0)))

        ' The mean, trend, spec, zone and run options are forced on; only ShowXBARplot is taken
        ' from the settings (entry 62).
        With QcParams
            .ShowMean = 1
            .showtrend = 1
            .showspecs = 1
            .showzones = 1

            .UseRuns = 1
            .Showruns = 1

            Slot = CInt(Entries(61).ParagraphValues(0))
            Priority = CInt(Entries(40).ParagraphValues(0))

            .ShowXBARplot = CInt(Entries(62).ParagraphValues(0))

        End With

        ' Fills Means from index 1 with loop values one apart, from -3.5 up to 3.5. Stage is only
        ' a running index here and is reused for other counts below.
        Stage = 0
        For Beta = -3.5 To 3.5
            Stage = Stage + 1
            Means(Stage) = Beta
        Next
        ' Alpha holds 2π.
        Alpha = 6.28318530717958
        ' Order is the display option passed to FormatFactor when building the column tags.
        Order = CInt(Entries(38).ParagraphValues(0))

        ' Factors collects the chart columns in order: analysis variables first, then the optional
        ' label and point-label variables appended by ReDim Preserve.
        ReDim Factors(3)
        ReDim FactorsB(1)

        QcParams.NumVars = 0
        Level = CellWriter.GetCount()
        ProgressReporter.DoEvents()

        ' ChartType was set to 1 at the start of the settings block, so the first analysis
        ' variable from entry 1 is read here; Stage receives the number of variables found.
        If QcParams.ChartType <> 2 Then
            CellWriter.ReadVariables(Entries(1).ParagraphValues(0), 0, 0, Stage, FactorsB)
            If Stage >= 1 Then
                QcParams.NumVars = 1
                Factors(1) = FactorsB(1)
                Flags = Factors(1).Var.VarNo
                Level = CellWriter.CountObservations(Flags, Level)
                ProgressReporter.DoEvents()
            End If
            ' A zero variable number ends the build: the message is stored and shown at label 4,
            ' and nothing is computed.
            If Flags = 0 Then
                FormatString = StringTable.GetString(923228)
                GoTo 4
            End If
        End If

        ' The second analysis variable from entry 2 goes into the next free slot: slot 2 if the
        ' first was found, else slot 1.
        CellWriter.ReadVariables(Entries(2).ParagraphValues(0), 0, 0, Stage, FactorsB)
        If Stage >= 1 Then
            QcParams.NumVars = QcParams.NumVars + 1
            Factors(QcParams.NumVars) = FactorsB(1)
            Mode = Factors(QcParams.NumVars).Var.VarNo
            Level = CellWriter.CountObservations(Mode, Level)
            ProgressReporter.DoEvents()
        End If
        If Mode = 0 Then
            FormatString = StringTable.GetString(923307)
            GoTo 4
        End If

        ' Optional category label variable from entry 3. FactorsB is not refilled after this, so
        ' FactorsB(1) still holds this variable when it is appended to Factors below.
        CellWriter.ReadVariables(Entries(3).ParagraphValues(0), 0, 0, Precision, FactorsB)
        If Precision > 0 Then
            QcParams.LabelVar = FactorsB(1).Var.VarNo
            QcParams.LabelVarFormat = FactorsB(1).Var.Format
            QcParams.LabelVarDataType = FactorsB(1).Var.DataType
            Depth = CellWriter.CountObservations(QcParams.LabelVar, Level)
            ProgressReporter.DoEvents()
        End If

        ' Optional point-label variable from entry 228, kept in FactorsL so it survives later
        ' reads into FactorsB.
        QcParams.PointLabelVar = SpecParser.ReadFirstValue(0, Entries(228).ParagraphValues(0))
        ReDim FactorsL(1)
        CellWriter.ReadVariables(Entries(228).ParagraphValues(0), 0, 0, Limit, FactorsL)
        StartIndex = 0
        If Limit > 0 Then
            QcParams.PointLabelVar = FactorsL(1).Var.VarNo
            QcParams.PointLabelVarFormat = FactorsL(1).Var.Format
            QcParams.PointLabelVarDataType = FactorsL(1).Var.DataType
            StartIndex = CellWriter.CountObservations(QcParams.PointLabelVar, Level)
        End If

        ' With no analysis variable there is nothing to chart, so the build stops with a message.
        If QcParams.NumVars < 1 Then
            FormatString = StringTable.GetString(809182)
            GoTo 4
        End If

        ' One column group: ParseColumnList fills Lookup with the item count and Matrix with the
        ' column numbers parsed from entry 72.
        FontSize = 1
        ReDim Lookup(FontSize)
        ReDim Matrix(FontSize, 1)
        CellWriter.ParseColumnList(1, Entries(72).ParagraphValues(0), Lookup, Matrix)
        PageSize = SpecParser.ReadFirstValue(0, Entries(72).ParagraphValues(0))

        ' PageIndex becomes 1 as soon as any parsed column number is positive; both loops exit on
        ' the first hit. It is passed to ReserveSectionSlots later.
        PageIndex = 0
        For GroupCount = 1 To FontSize
            For ItemCount = 1 To Lookup(GroupCount)
                If Matrix(GroupCount, ItemCount) > 0 Then
                    PageIndex = 1
                    Exit For
                End If
            Next
            If PageIndex = 1 Then Exit For
        Next

        IterationCount = 0
        ' Extra columns follow the analysis variables. With NumVars 2, the label variable goes to
        ' slot 3 (Span) and the point-label variable to slot 4 (Index).
        If QcParams.LabelVar > 0 Then
            BinCount = QcParams.NumVars + 1
            Span = BinCount
            ReDim Preserve Factors(BinCount)
            Factors(BinCount) = FactorsB(1)
        Else
            BinCount = QcParams.NumVars
        End If

        If QcParams.PointLabelVar > 0 Then
            CellWriter.GetVarInfo(ImportModels.ChartColumnCodes.FormatDefinition, QcParams.PointLabelVar, VariableInfo)
            BinCount = QcParams.NumVars + 2
            Index = BinCount
            ReDim Preserve Factors(BinCount)
            Factors(BinCount) = FactorsL(1)
        End If

        ' Slot 0 of Tags holds a fixed header from the string table; slots 1 to BinCount describe
        ' each column.
        ReDim Tags(BinCount)
        ReDim Captions(BinCount)
        Tags(0) = StringTable.GetString(878864)
        Captions(0) = ""
        ReDim Values(BinCount)

        SampleCount = 0
        LegendY = 0
        ' SampleCount ends as the largest variable number used. LegendY becomes 1 when two
        ' neighbouring analysis variables are not adjacent columns: numbers 3 and 7 differ by 4
        ' and set it, while 3 and 4 do not.
        For Stage = 1 To BinCount
            Tags(Stage) = ColumnWriter.FormatFactor(Factors(Stage), Order, 0)
            Values(Stage) = Factors(Stage).Var

            If SampleCount < Factors(Stage).Var.VarNo Then SampleCount = Factors(Stage).Var.VarNo
            If Stage <= QcParams.NumVars And Stage > 1 Then
                If Math.Abs(Factors(Stage).Var.VarNo - Factors(Stage - 1).Var.VarNo) > 1 Then LegendY = 1
            End If

        Next

        ProgressReporter.DoEvents()

        ' Label columns are marked as text, and they take the variable's stored format only when
        ' that format is not empty.
        If QcParams.LabelVar > 0 Then
            CellWriter.GetVarInfo(ImportModels.ChartColumnCodes.FormatDefinition, QcParams.LabelVar, VariableInfo)
            Values(Span).InternalType = FENBEFEN.Enums._InternalType.Text
            If Len(VariableInfo.Format) > 0 Then
                Values(Span).Format = VariableInfo.Format
                Values(Span).formatflag = 1
            End If
        End If

        If QcParams.PointLabelVar > 0 Then
            CellWriter.GetVarInfo(ImportModels.ChartColumnCodes.FormatDefinition, QcParams.PointLabelVar, VariableInfo)
            Values(Index).InternalType = FENBEFEN.Enums._InternalType.Text
            If Len(VariableInfo.Format) > 0 Then
                Values(Index).Format = VariableInfo.Format
                Values(Index).formatflag = 1
            End If
        End If

        ' The chart covers rows 1 to Level, the count left by the last analysis-variable lookup.
        QcParams.NumRows = Level
        QcParams.RowStart = 1
        QcParams.RowStop = QcParams.NumRows

        ' Entry 39 reading 1 gives LegendX 0; any other value gives 2.
        LegendX = CInt(Entries(39).ParagraphValues(0))
        If LegendX = 1 Then
            LegendX = 0
        Else
            LegendX = 2
        End If

        ' The document is reset and the report and titles are set up before the first calculation,
        ' so its output has a fresh report to go into.
        ReportPrinter.ResetDocument(HeSettings)
        InitializeReport()
        SetReportTitles()

        ' First pass, using the row settings read above.
        Revision = 1
        ComputeChartData()
        ' ComputeChartData reports a failure through FormatString; any text there stops the build
        ' at label 4.
        If Len(FormatString) > 0 Then GoTo 4

        PanelHeight = 1
        PanelWidth = 1
        BuildReportSections()
        ReportPrinter.ReserveSectionSlots(PageIndex, PanelTop, Sections, Names)

        ' Second pass: Locale is cleared and the row selection and filters are read again, from
        ' entries 9, 10, 11 and 74, 221 to 224, and 246 to 250, using the same patterns as the
        ' first pass.
        Locale = ""
        With QcParams
            .CalcRows.Method = CInt(Entries(9).ParagraphValues(0))
            .CalcRows.FirstRow = CInt(MathHelper.ReadDouble(Entries(10).ParagraphValues(0)))
            .CalcRows.LastRow = CInt(MathHelper.ReadDouble(Entries(11).ParagraphValues(0)))
            .CalcRows.N = CInt(MathHelper.ReadDouble(Entries(74).ParagraphValues(0)))

            .ChartRows.Method = CInt(Entries(9).ParagraphValues(0))
            .ChartRows.FirstRow = CInt(MathHelper.ReadDouble(Entries(10).ParagraphValues(0)))
            .ChartRows.LastRow = CInt(MathHelper.ReadDouble(Entries(11).ParagraphValues(0)))
            .ChartRows.N = CInt(MathHelper.ReadDouble(Entries(74).ParagraphValues(0)))

            If .StageType = 0 Then
                'All Stages
                If .CalcRows.Method = 4 Then
                    .KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, Entries(221).ParagraphValues(0))
                    ReDim FactorsC(1)
                    CellWriter.ReadVariables(Entries(221).ParagraphValues(0), 0, 0, Passes, FactorsC)
                    [Step] = 0
                    If Passes > 0 Then
                        .KeepRowsCalcOneVar = FactorsC(1).Var.VarNo
                        .KeepRowsCalcOneVarFormat = FactorsC(1).Var.Format
                        .KeepRowsCalcOneVarDataType = FactorsC(1).Var.DataType
                        [Step] = CellWriter.CountObservations(.KeepRowsCalcOneVar, Level)
                    End If
                    .KeepRowsCalcOneVal = CStr(Entries(222).ParagraphValues(0))
                End If
                If .CalcRows.Method = 5 Then
                    .RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, Entries(223).ParagraphValues(0))
                    ReDim FactorsD(1)
                    CellWriter.ReadVariables(Entries(223).ParagraphValues(0), 0, 0, Failures, FactorsD)
                    Repeat = 0
                    If Failures > 0 Then
                        .RemoveRowsCalcOneVar = FactorsD(1).Var.VarNo
                        .RemoveRowsCalcOneVarFormat = FactorsD(1).Var.Format
                        .RemoveRowsCalcOneVarDataType = FactorsD(1).Var.DataType
                        Repeat = CellWriter.CountObservations(.RemoveRowsCalcOneVar, Level)
                    End If
                    .RemoveRowsCalcOneVal = CStr(Entries(224).ParagraphValues(0))
                End If

                Select Case .CalcRows.Method
                    Case 0
                    Case 1
                    Case 2
                    Case 3
                    Case 4
                        Locale = StringTable.GetString(920577) & Entries(221).ParagraphValues(0) & StringTable.GetString(920592) & Entries(222).ParagraphValues(0)
                    Case 5
                        Locale = StringTable.GetString(920577) & Entries(223).ParagraphValues(0) & StringTable.GetString(920609) & Entries(224).ParagraphValues(0)
                End Select
            Else
                'Staged
                .CalcRows.RowKeepMethod = CInt(Entries(246).ParagraphValues(0))
                If .StagesSpecType = 0 Then
                    .StageVar = SpecParser.ReadFirstValue(0, Entries(227).ParagraphValues(0))
                    ReDim FactorsK(1)
                    CellWriter.ReadVariables(Entries(227).ParagraphValues(0), 0, 0, Generation, FactorsK)
                    Tab = 0
                    If Generation > 0 Then
                        .StageVar = FactorsK(1).Var.VarNo
                        .StageVarFormat = FactorsK(1).Var.Format
                        .StageVarDataType = FactorsK(1).Var.DataType
                        Tab = CellWriter.CountObservations(.StageVar, Level)
                    End If
                    .CalcRows.Method = 7
                Else
                    .CalcRows.Method = 6
                End If

                Locale = StringTable.GetString(1175255)
                If .CalcRows.RowKeepMethod = 1 Then
                    .KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, Entries(247).ParagraphValues(0))
                    ReDim FactorsG(1)
                    CellWriter.ReadVariables(Entries(247).ParagraphValues(0), 0, 0, Pending, FactorsG)
                    Retries = 0
                    If Pending > 0 Then
                        .KeepRowsCalcMultVar = FactorsG(1).Var.VarNo
                        .KeepRowsCalcMultVarFormat = FactorsG(1).Var.Format
                        .KeepRowsCalcMultVarDataType = FactorsG(1).Var.DataType
                        Retries = CellWriter.CountObservations(.KeepRowsCalcMultVar, Level)
                    End If
                    .KeepRowsCalcMultVal = CStr(Entries(248).ParagraphValues(0))
                    Locale = StringTable.GetString(920577) & Entries(247).ParagraphValues(0) & StringTable.GetString(920592) & Entries(248).ParagraphValues(0)
                End If

                If .CalcRows.RowKeepMethod = 2 Then
                    .RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, Entries(249).ParagraphValues(0))
                    ReDim FactorsH(1)
                    CellWriter.ReadVariables(Entries(249).ParagraphValues(0), 0, 0, Completed, FactorsH)
                    Errors = 0
                    If Completed > 0 Then
                        .RemoveRowsCalcMultVar = FactorsH(1).Var.VarNo
                        .RemoveRowsCalcMultVarFormat = FactorsH(1).Var.Format
                        .RemoveRowsCalcMultVarDataType = FactorsH(1).Var.DataType
                        Errors = CellWriter.CountObservations(.RemoveRowsCalcMultVar, Level)
                    End If
                    .RemoveRowsCalcMultVal = CStr(Entries(250).ParagraphValues(0))
                    Locale = StringTable.GetString(920577) & Entries(249).ParagraphValues(0) & StringTable.GetString(920609) & Entries(250).ParagraphValues(0)
                End If
            End If

            ' FixedMeanInt is set to 1 for the second pass, whatever entries 33 to 35 gave; the
            ' first-pass value survives only in Budget.
            .FixedMeanInt = 1
        End With

        ' Second pass; it is followed by the same FormatString check.
        Revision = 2
        ComputeChartData()
        If Len(FormatString) > 0 Then GoTo 4

        PanelHeight = 1
        ' X-bar values are converted, then notes and plot updated, before the sections are rebuilt
        ' and slots reserved again for the final layout.
        ConvertXbarToDouble()
        UpdateNotesAndPlot()
        BuildReportSections()
        ReportPrinter.ReserveSectionSlots(PageIndex, PanelTop, Sections, Names)
        Panel.WriteProcSettingsReport(1, HeSettings)

' Shared end for normal completion and for recovered errors: the page display is refreshed and the
' cursor restored.
QuitTest:

        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

ErrorHandler:  'Error Trapping

        ' The cursor is restored before the fatal-error dialog, and Resume QuitTest clears the
        ' error and still refreshes the page.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()

        Resume QuitTest

4:
        ' Exit for validation failures: it shows the stored message and then falls through to End
        ' Sub without refreshing the page display.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(FormatString)

    End Sub

End Class
End Namespace
