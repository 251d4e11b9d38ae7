' Drives one whole curve-fit report from the settings table passed in Records. Option rows are
' read into class fields and FitSettings, and the parameter layout is built from the trend flag
' and the parsed wave lengths. The fit then runs through BuildModelString, PrepareFitData,
' ShiftCoefficients, ApplyBounds, RunNonlinearFit and ComputeStatisticsFromMatrix in that order.
' Each optional text section and plot is produced only when its table row is nonzero, and all
' plots share the FitSettings.FPT.NumPlots counter and the FitSettings.WmfName list, which feed
' one closing picture section. Helpers report failure by leaving text in ErrorMessage, which sends
' control to a message box and then to the common exit.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
Partial Friend NotInheritable Class CurveFitter
#Region "Interface called by command buttons on panels"
    ''' <summary>
    ''' Records is kept in TableRows, so every later lookup reads the caller's array, each option
    ''' coming from ParagraphValues(0) of a fixed row. Some rows serve twice: row 53 feeds both
    ''' PrintMode and PlotFlag, and row 55 feeds both PlotCounter and NumFpts. FormMnu becomes
    ''' OwnerPanel, which receives the plots and the closing settings report.
    ''' </summary>
    Friend Sub BuildFitPlots(ByRef ProcedureNo As Integer, ByRef Records() As ReportTypes.CellRecord, ByRef FormMnu As FENBEFEN.PanelFrm)
        Dim PlotStatus As ReportTypes.PlotState
        Dim Coeff As ScatterPlots.SpInParmsType
        Dim PlotCoeff As ScatterPlots.SpInParmsType
        Dim Header As String
        Dim C, PlPtr, i, j As Integer
        Dim PA1() As ScatterPlots.PlotArrayType
        Dim PA() As ScatterPlots.PlotArrayType
        Dim Ranks() As Integer
        Dim RankCount, RankRow As Integer
        Dim RankVals() As Double
        Dim ResRanks() As Integer
        Dim ResCount, ResRow As Integer
        Dim ResVals() As Double

        TableRows = Records
        ' The trend flag is added straight into the parameter array sizes and is tested against 1
        ' when the trend parameter is added, so it is used as a 0 or 1 count.
        FitSettings.T.Trend = TableRows(40).ParagraphValues(0)
        With FitSettings.T
            ' The wave list text in row 41 first passes through a Strings function that is called
            ' late-bound by a name from the string table. It is then split into
            ' FitSettings.T.Wave, with the count returned as NumWaves. The loops below read Wave
            ' from 1 to NumWaves, and the ±1.7E+308 arguments are the accepted value range.
            .NumWaves = StringSplitter.ParseValues(0, CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {TableRows(41).ParagraphValues(0)}, Nothing, Nothing, Nothing)), FitSettings.T.Wave, -1.7E+308, 1.7E+308)
        End With
        PrintMode = TableRows(53).ParagraphValues(0)
        ' Row 53 is mapped to the mode passed to every GetFormatString call: 1 becomes 0 and any
        ' other value becomes 2.
        If PrintMode = 1 Then
            PrintMode = 0
        Else
            PrintMode = 2
        End If
        ' Twelve format strings are built from rows 11 through 22, all with the same PrintMode, so
        ' PrintMode must be settled before this block.
        Me.NumberFormat = ValueFormatter.GetFormatString(TableRows(11).ParagraphValues(0), PrintMode)
        Me.FormatLow = ValueFormatter.GetFormatString(TableRows(12).ParagraphValues(0), PrintMode)
        Me.FormatHigh = ValueFormatter.GetFormatString(TableRows(13).ParagraphValues(0), PrintMode)
        Me.FormatValueB = ValueFormatter.GetFormatString(TableRows(14).ParagraphValues(0), PrintMode)
        Me.FormatDiff = ValueFormatter.GetFormatString(TableRows(15).ParagraphValues(0), PrintMode)
        Me.FormatSpan = ValueFormatter.GetFormatString(TableRows(16).ParagraphValues(0), PrintMode)
        Me.RsqFormat = ValueFormatter.GetFormatString(TableRows(17).ParagraphValues(0), PrintMode)
        Me.PctFormat = ValueFormatter.GetFormatString(TableRows(18).ParagraphValues(0), PrintMode)
        Me.WaveLabel = ValueFormatter.GetFormatString(TableRows(19).ParagraphValues(0), PrintMode)
        Me.SsFormat = ValueFormatter.GetFormatString(TableRows(20).ParagraphValues(0), PrintMode)
        Me.MeanFormat = ValueFormatter.GetFormatString(TableRows(21).ParagraphValues(0), PrintMode)
        Me.PhaseLabel = ValueFormatter.GetFormatString(TableRows(22).ParagraphValues(0), PrintMode)


        OwnerPanel = FormMnu

        ReportPrinter.InitializeRuler(TableFormat.TitleRuler)

        ' Inn, Add and Mult get upper bound 2*NumWaves+Trend, enough for slots 1 to ParamTotal
        ' filled below. For example, NumWaves 2 and Trend 1 give bound 5, and ParamTotal ends at
        ' 5.
        FitSettings.FPT.Inn = New Integer(2 * FitSettings.T.NumWaves + FitSettings.T.Trend) {}
        FitSettings.FPT.Add = New Double(2 * FitSettings.T.NumWaves + FitSettings.T.Trend) {}
        FitSettings.FPT.Mult = New Double(2 * FitSettings.T.NumWaves + FitSettings.T.Trend) {}
        FitSettings.FPT.LabTranXs = New String(5) {}
        FitSettings.FPT.LabXs = New String(5) {}
        FitSettings.FPT.PPlotIndx = New Integer(5) {}
        FitSettings.FPT.Rplotindx = New Integer(5) {}
        FitSettings.FPT.SV = New String(4) {}
        FitSettings.FPT.Xtrans = New Integer(7) {}
        FitSettings.FPT.Xtransnos = New Integer(5) {}
        FitSettings.FPT.Ytrans = New Integer(7) {}
        FitArrayHelper.InitializeInSp(FitSettings.FPT.InSp)
        ' NumPlots starts at zero and WmfName at a single slot. Both are handed to every plot
        ' writer below and are read again by the closing picture section.
        FitSettings.FPT.NumPlots = 0
        FitSettings.WmfName = New String(FitSettings.FPT.NumPlots) {}
        ' The wait cursor set here is put back to Default on every exit path, including both error
        ' labels.
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        FitSettings.FPT.rt1 = 52
        Epsilon = 0.0000001192093
        CellValuesA = New Object(ReportSettings.SheetColumnCount) {}
        ' ColumnCount sizes the per-parameter arrays. With NumWaves 2 it is 8, which leaves room
        ' for ParamLabels up to index ParamTotal+1, at most 6 when Trend is 1.
        ColumnCount = 2 * FitSettings.T.NumWaves + 4
        TitleLines = New String(ColumnCount) {}
        ParamLabels = New String(ColumnCount) {}
        BoundLower = New Double(ColumnCount) {}
        FitSettings.FPT.Beta = New Double(ColumnCount) {}
        ParamStart = New Double(ColumnCount) {}
        FitSettings.FPT.FixedBound = New Integer(ColumnCount) {}
        UpperBound = New Double(ColumnCount) {}
        BoundLower = New Double(ColumnCount) {}
        ModelNames(1) = StringTable.GetString(924253)
        ModelNames(2) = StringTable.GetString(924268)
        ModelNames(3) = StringTable.GetString(924275)
        ModelNames(4) = StringTable.GetString(924294)
        ModelNames(5) = StringTable.GetString(924305)
        ModelNames(6) = StringTable.GetString(3922)
        ModelNames(7) = StringTable.GetString(935542)
        ModelNames(8) = StringTable.GetString(935549)
        ModelNames(9) = StringTable.GetString(935556)
        ModelNames(10) = StringTable.GetString(935563)
        ModelNames(11) = StringTable.GetString(935570)
        ModelNames(12) = StringTable.GetString(935583)
        ModelNames(13) = StringTable.GetString(935598)
        ModelNames(14) = StringTable.GetString(935611)
        ModelNames(15) = StringTable.GetString(935624)


        ' From here on, a runtime error jumps to ErrorRoutine1, which shows the fatal error dialog
        ' and resumes at ExitNow. Errors raised in the setup above are not routed to this handler.
        On Error GoTo ErrorRoutine1

        Call ValueTools.LoadSectionNames(ProcedureNo, SectionNames)
        ProgressReporter.DoEvents()

        'Output
        LastRow = TableRows(52).ParagraphValues(0)
        PlotStatus.LastRow = TableRows(52).ParagraphValues(0)

        'Analysis
        Me.SelectedIndex = SpecParser.ReadFirstValue(1, TableRows(1).ParagraphValues(0))
        ' SelectedIndex, the first value read from row 1, names the response variable. YTransNo is
        ' the row 2 value plus one, so it can index ModelNames, which is filled from index 1.
        FitSettings.FPT.LabY = CellWriter.GetVariableName(LastRow, 0, 0, SelectedIndex)
        FitSettings.FPT.YTransNo = TableRows(2).ParagraphValues(0) + 1
        FitSettings.FPT.LabTranY = ValueFormatter.ResolveLabel(0, ModelNames(FitSettings.FPT.YTransNo), StringTable.GetString(3922), FitSettings.FPT.LabY)

        ' TrendCode from row 3 picks the X variable. X is not transformed here: XTransNo is fixed
        ' at 6 and the transformed X label equals the plain one.
        Me.TrendCode = SpecParser.ReadFirstValue(1, TableRows(3).ParagraphValues(0))
        FitSettings.FPT.LabX = CellWriter.GetVariableName(LastRow, 0, 0, TrendCode)
        FitSettings.FPT.XTransNo = 6
        FitSettings.FPT.LabTranX = FitSettings.FPT.LabX
        ParamTotal = 0
        ' ParamLabels(1) holds a fixed label, so each parameter's label sits one slot above its
        ' index: the trend term at 2, then the wave terms.
        ParamLabels(1) = StringTable.GetString(387269)
        If FitSettings.T.Trend = 1 Then
            ParamTotal = ParamTotal + 1
            FitSettings.FPT.Inn(ParamTotal) = 6
            FitSettings.FPT.Add(ParamTotal) = 0
            FitSettings.FPT.Mult(ParamTotal) = 1
            ParamLabels(ParamTotal + 1) = StringTable.GetString(364700)
        End If
        ' Each wave length adds two parameters, with codes 13 and 14 and the same multiplier, 2π
        ' divided by that length; for a wave of 12 the multiplier is about 0.5236. A wave of 0
        ' gives an infinite multiplier, since Double division does not raise an error.
        For C = 1 To FitSettings.T.NumWaves
            ParamTotal = ParamTotal + 1
            FitSettings.FPT.Inn(ParamTotal) = 13
            FitSettings.FPT.Add(ParamTotal) = 0
            FitSettings.FPT.Mult(ParamTotal) = 6.28318530717958 / FitSettings.T.Wave(C)
            ParamLabels(ParamTotal + 1) = StringTable.GetString(1073693) + FitSettings.T.Wave(C).ToString + StringTable.GetString(36888)
            ParamTotal = ParamTotal + 1
            FitSettings.FPT.Inn(ParamTotal) = 14
            FitSettings.FPT.Add(ParamTotal) = 0
            FitSettings.FPT.Mult(ParamTotal) = 6.28318530717958 / FitSettings.T.Wave(C)
            ParamLabels(ParamTotal + 1) = StringTable.GetString(1073702) + FitSettings.T.Wave(C).ToString + StringTable.GetString(36888)
        Next
        FitMode = 0
        FitSettings.FPT.Azero = MathHelper.ReadDouble(TableRows(51).ParagraphValues(0))
        LambdaDamp = MathHelper.ReadDouble(TableRows(46).ParagraphValues(0))
        LambdaDown = MathHelper.ReadDouble(TableRows(47).ParagraphValues(0))
        LambdaUp = MathHelper.ReadDouble(TableRows(48).ParagraphValues(0))
        WeightSum = MathHelper.ReadDouble(TableRows(49).ParagraphValues(0))
        MaxIterations = CInt(MathHelper.ReadDouble(TableRows(50).ParagraphValues(0)))
        RestartFlag = 1
        LabelCount = TableRows(56).ParagraphValues(0)
        PlotCounter = TableRows(55).ParagraphValues(0)
        PlotLoop = TableRows(44).ParagraphValues(0)
        LabelIndex = TableRows(61).ParagraphValues(0)
        PlotFlag = TableRows(53).ParagraphValues(0)
        ColsA = TableRows(57).ParagraphValues(0)
        SeriesIndex = TableRows(58).ParagraphValues(0)
        ProgressReporter.DoEvents()

        ' Row 4 holds a percentage that is turned into the remaining fraction: 95 gives (100 - 95)
        ' / 100 = 0.05.
        FitSettings.FPT.Alpha = (100 - MathHelper.ReadDouble(TableRows(4).ParagraphValues(0))) / 100
        Me.CheckIndex = SpecParser.ReadFirstValue(0, TableRows(83).ParagraphValues(0))
        Me.SaveIndex = SpecParser.ReadFirstValue(0, TableRows(84).ParagraphValues(0))
        Me.FixedCount = SpecParser.ReadFirstValue(0, TableRows(85).ParagraphValues(0))
        Me.ResetIndex = SpecParser.ReadFirstValue(0, TableRows(86).ParagraphValues(0))
        ' BoundCount is the sum of the four values from rows 83 to 86. It is used only at the end,
        ' when ReserveSectionSlots is called.
        BoundCount = CheckIndex + SaveIndex + FixedCount + ResetIndex

        MinRows = TableRows(89).ParagraphValues(0)
        MaxRows = TableRows(90).ParagraphValues(0)
        ColsB = TableRows(59).ParagraphValues(0)
        ColsC = TableRows(60).ParagraphValues(0)
        FlagPlot = TableRows(87).ParagraphValues(0)
        SeriesCount = TableRows(88).ParagraphValues(0)
        FitSettings.FPT.NumFpts = CInt(MathHelper.ReadDouble(TableRows(55).ParagraphValues(0)))

        ' When YTransNo is 6 (row 2 value 5), the MaxRows, SeriesCount and ColsC outputs are
        ' turned off. This skips the probability plot of ObservedValues, the YValues plot and the
        ' FuncType 2 plot.
        If FitSettings.FPT.YTransNo = 6 Then
            MaxRows = 0
            SeriesCount = 0
            ColsC = 0
        End If

        ' Row 45 is parsed like the wave list, into FitSettings.XVals. When any values come back
        ' they are copied into FitSettings.BT with index 0 left unused; when none come back, BT is
        ' left untouched.
        FitSettings.NXVals = StringSplitter.ParseValues(0, CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {TableRows(45).ParagraphValues(0)}, Nothing, Nothing, Nothing)), FitSettings.XVals, -1.7E+308, 1.7E+308)

        If FitSettings.NXVals > 0 Then
            With FitSettings.BT
                .NXVals = FitSettings.NXVals
                .XVals = New Double(FitSettings.NXVals) {}
                For C = 1 To FitSettings.NXVals
                    .XVals(C) = FitSettings.XVals(C)
                Next
            End With
        End If

        RowCount = 0

        FitSettings.FPT.NumParms = 0

        FitSettings.FPT.Beta = New Double(ColumnCount) {}
        ParamStart = New Double(ColumnCount) {}
        FitSettings.FPT.FixedBound = New Integer(ColumnCount) {}

        CharCountA = 2
        ValueTypes = New DataTypes.ValueType(CharCountA) {}

        ValueTypes(1).VarNo = TrendCode
        ValueTypes(2).VarNo = SelectedIndex

        PrintWidth = CellWriter.GetCount()
        ' RowCounter ends as the largest CountObservations result over the response and both
        ' entries of ValueTypes (X, then Y), and becomes NumObs. A count below 2 stops the run
        ' with a message.
        RowCounter = CellWriter.CountObservations(SelectedIndex, PrintWidth)

        For LoopIndex = 1 To CharCountA
            SectionIndex = CellWriter.CountObservations(ValueTypes(LoopIndex).VarNo, PrintWidth)
            If SectionIndex > RowCounter Then RowCounter = SectionIndex
        Next

        MarkerIndex = 1

        RowMap = New Integer(MarkerIndex) {}
        MarkerIndex = 0
        RowMap(1) = TrendCode
        TrendCode = RowMap(1)
        FitSettings.FPT.LabX = ReportSettings.Columns(TrendCode)
        FitSettings.FPT.NumObs = RowCounter
        If FitSettings.FPT.NumObs < 2 Then
            ErrorMessage = StringTable.GetString(924684)
        End If
        ' Each step below signals failure by leaving text in ErrorMessage. ErrorSub shows that
        ' text and then goes to the common exit, so no later step runs.
        If Len(ErrorMessage) > 0 Then GoTo ErrorSub

        ProgressReporter.DoEvents()
        Call BuildModelString()
        If Len(ErrorMessage) > 0 Then GoTo ErrorSub

        ProgressReporter.DoEvents()
        ' PrepareFitData receives the data vectors that the plot blocks later read, among them
        ' ObservedValues, WeightVector, YValues, XVals and MeanVector. A positive StatusCode is
        ' used as an index into SectionNames to pick the message shown.
        Call CurveFitRoutines.PrepareFitData(FitSettings.FPT, ValueTypes, CellValuesA, ObservedValues, DeltaVector, HessianMatrix, WeightVector, YValues, XVals, MeanVector, VectorB, StatusCode)
        ProgressReporter.DoEvents()
        If StatusCode > 0 Then
            ErrorMessage = SectionNames(StatusCode)
            GoTo ErrorSub
        End If
        Call ShiftCoefficients()
        If Len(ErrorMessage) > 0 Then GoTo ErrorSub

        ' The document is reset and the rulers are set up before the title fields and tab stops
        ' are written.
        Call ReportPrinter.ResetDocument(TableFormat)

        Call InitializeRulers()

        ProgressReporter.DoEvents()
        'Output routine

        ReportSettings.PageLayout.PageBreakFlag = -1
        TableFormat.Ptt.Title = SectionNames(1)
        TableFormat.Ptt.Line1a = SectionNames(16)
        TableFormat.Ptt.Line1b = ReportSettings.Columns(SelectedIndex)

        IterationCounter = 0
        TableFormat.FirstSectionTitle = 1
        ReportSettings.PageLayout.OutputWidth = 20
        TableFormat.TitleRuler = RulerTypes(1)
        Call ReportPrinter.ApplyTabStops(RulerTypes(1), TableFormat)

        InitialStep = 0.0#
        ' InitialStep is zeroed just before ApplyBounds and RunNonlinearFit. The statistics call
        ' that follows runs only when the fit left ErrorMessage empty.
        Call ApplyBounds()
        ProgressReporter.DoEvents()
        Call RunNonlinearFit()
        If Len(ErrorMessage) > 0 Then GoTo ErrorSub
        ProgressReporter.DoEvents()

        Call CurveFitRoutines.ComputeStatisticsFromMatrix(FitSettings.FPT, CovarianceMatrix, FitSettings.FPT.CorrInv, GradientPrev, ScaledVector, FitSettings.FPT.FixedBound, GradientVector, DirectionVector)

        BuildEquationText()

        ProgressReporter.DoEvents()

        ' Each text section is written only when its option row is nonzero. They run in this fixed
        ' order, after BuildEquationText.
        If LabelCount <> 0 Then Call WriteFitStatistics()

        If PlotCounter <> 0 Then Call WriteParameterTable()

        If PlotFlag <> 0 Then Call WriteWaveTable()

        If PlotLoop <> 0 Then Call WriteNonlinearSummary()

        If LabelIndex <> 0 Then Call WriteResidualSummary()

        If ColsA <> 0 Then Call WriteMatrixPage()

        If SeriesIndex <> 0 Then Call WriteLinearSummary()

        ProgressReporter.DoEvents()
        ' ComputeRowDerivatives runs before all plot blocks, which read MeanVector, WeightVector,
        ' YValues and ObservedValues.
        Call ComputeRowDerivatives()
        ProgressReporter.DoEvents()
        ' Row 124 holds the options and row 125 the interactive flag for this FuncType 1 plot. It
        ' uses the untransformed Y label and passes MeanVector with VectorB.
        If ColsB <> 0 Then
            PlPtr = 124
            FitSettings.FPT.FuncType = 1
            FitSettings.FPT.RoutineSet = 1
            FitSettings.GroupType = 1
            FitSettings.FPT.EditInteractive = TableRows(125).ParagraphValues(0)
            FitSettings.FPT.PlotSubType = TableRows(PlPtr).PlotSubType
            FitSettings.FPT.NumRows = FitSettings.FPT.NumObs
            FitSettings.FPT.Labels.X = FitSettings.FPT.LabX
            FitSettings.FPT.Labels.Y = FitSettings.FPT.LabY
            FitSettings.FPT.Labels.XVar = FitSettings.FPT.Labels.X
            FitSettings.FPT.Labels.YVar = FitSettings.FPT.Labels.Y
            FitSettings.FPT.Labels.T = FitSettings.FPT.Labels.Y + StringTable.GetString(560752) + FitSettings.FPT.Labels.X


            FitSettings.FPT.Labels.G = StringTable.GetString(26420)

            ' The model label lists every wave length between a fixed prefix and suffix, with a
            ' separator only between entries. With waves 12 and 24 it reads prefix, 12, separator,
            ' 24, suffix. A different leading string is used when Trend is nonzero.
            Header = StringTable.GetString(1073711)
            For C = 1 To FitSettings.T.NumWaves
                Header = Header + FitSettings.T.Wave(C).ToString
                If C < FitSettings.T.NumWaves Then Header = Header + StringTable.GetString(50054)
            Next C
            Header = Header + StringTable.GetString(36888)
            If FitSettings.T.Trend = 0 Then
                FitSettings.FPT.Labels.M = StringTable.GetString(567918) + Header
            Else
                FitSettings.FPT.Labels.M = StringTable.GetString(1073738) + Header
            End If

            FitSettings.FPT.Labels.XVarDataType = CellWriter.GetDataKind(TrendCode)
            FitSettings.FPT.Labels.YVarDataType = CellWriter.GetDataKind(Me.SelectedIndex)

            With TableRows(PlPtr)
                Call GroupUpdater.DoPlot(FitSettings, MeanVector, VectorB, .ParagraphValues(0), OwnerPanel)
            End With
        End If
        ProgressReporter.DoEvents()

        ' Row 68, with its interactive flag from row 69, drives the FuncType 2 plot. It uses the
        ' transformed Y label and the model text, and passes XVals in place of VectorB. A
        ' variable's data kind is taken only when its transform code is 6; otherwise 0 is used.
        If ColsC <> 0 Then

            PlPtr = 68
            FitSettings.FPT.FuncType = 2
            FitSettings.FPT.RoutineSet = 1
            FitSettings.GroupType = 1
            FitSettings.FPT.EditInteractive = TableRows(69).ParagraphValues(0)
            FitSettings.FPT.PlotSubType = TableRows(PlPtr).PlotSubType
            FitSettings.FPT.NumRows = FitSettings.FPT.NumObs
            FitSettings.FPT.Labels.X = FitSettings.FPT.LabX
            FitSettings.FPT.Labels.Y = FitSettings.FPT.LabTranY
            FitSettings.FPT.Labels.XVar = FitSettings.FPT.Labels.X
            FitSettings.FPT.Labels.YVar = FitSettings.FPT.Labels.Y
            FitSettings.FPT.Labels.T = FitSettings.FPT.Labels.Y + StringTable.GetString(560752) + FitSettings.FPT.Labels.X
            FitSettings.FPT.Labels.G = StringTable.GetString(26420)
            FitSettings.FPT.Labels.M = StringTable.GetString(567918) + FitSettings.FPT.Model
            FitSettings.FPT.Labels.XVarDataType = CType(If(FitSettings.FPT.XTransNo = 6, CInt(CellWriter.GetDataKind(TrendCode)), 0), DataTypes.DataKind)
            FitSettings.FPT.Labels.YVarDataType = CType(If(FitSettings.FPT.YTransNo = 6, CInt(CellWriter.GetDataKind(Me.SelectedIndex)), 0), DataTypes.DataKind)



            With TableRows(PlPtr)
                Call GroupUpdater.DoPlot(FitSettings, MeanVector, XVals, .ParagraphValues(0), OwnerPanel)
            End With
        End If
        ProgressReporter.DoEvents()
        If FlagPlot <> 0 Then

            'Results
            PlPtr = 128
            ' Rows 128 and 129 drive this scatter plot. Its Y label is a fixed prefix plus the
            ' response label, and its Y data kind is always Number.
            Coeff.EditInteractive = TableRows(129).ParagraphValues(0)
            Coeff.VariableLabels = TableRows(52).ParagraphValues(0)
            Coeff.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            Coeff.Overlay = 0
            Coeff.PlotSubType = TableRows(PlPtr).PlotSubType
            Coeff.ShowRadiusPct = TableRows(PlPtr).ShowRadiusPct
            Coeff.ShowNoInt = TableRows(PlPtr).ShowNoInt
            Coeff.ShowAlpha = TableRows(PlPtr).ShowAlpha
            Coeff.NumGroups = 1
            ReDim Coeff.GroupName(Coeff.NumGroups)
            Coeff.NumRows = FitSettings.FPT.NumObs
            Coeff.Labels.X = FitSettings.FPT.LabX
            Coeff.Labels.Y = StringTable.GetString(567891) + FitSettings.FPT.LabY
            Coeff.Labels.XVar = Coeff.Labels.X
            Coeff.Labels.YVar = Coeff.Labels.Y
            Coeff.Labels.M = StringTable.GetString(567918) + FitSettings.FPT.Model
            Coeff.Labels.T1 = ""
            Coeff.Labels.T2 = ""
            Coeff.Labels.G = ""
            Coeff.Labels.GV = ""
            Coeff.GroupName(1) = ""
            Coeff.Labels.T = Coeff.Labels.Y + StringTable.GetString(560752) + Coeff.Labels.X
            Coeff.Labels.XVarDataType = CellWriter.GetDataKind(TrendCode)
            Coeff.Labels.YVarDataType = DataTypes.DataKind.Number
            ReDim PA1(Coeff.NumRows)

            ' Each observation where neither MeanVector nor WeightVector equals the -1.7E+308
            ' marker becomes one point, with MeanVector on X and the negated WeightVector on Y.
            ' NumRows is then cut to the number kept, for example 3 of 5 rows if two carry the
            ' marker, and Row keeps the original observation number.
            i = 0
            For C = 1 To FitSettings.FPT.NumObs
                If MeanVector(C) <> -1.7E+308 Then
                    If WeightVector(C) <> -1.7E+308 Then
                        i = i + 1
                        PA1(i).X = MeanVector(C)
                        PA1(i).Y = -WeightVector(C)
                        PA1(i).Group = 1
                        PA1(i).F = 1
                        PA1(i).W = 1
                        PA1(i).Row = C
                        PA1(i).Text = C.ToString
                    End If
                End If
            Next
            Coeff.NumRows = i
            Coeff.OutMsg = StringTable.GetString(935682)
            Call PlotWriter2.WritePlot(Coeff, PA1, FitSettings.FPT.NumPlots, FitSettings.WmfName, TableRows(PlPtr).ParagraphValues(0), OwnerPanel)
        End If

        ProgressReporter.DoEvents()
        If SeriesCount <> 0 Then

            'Results
            With PlotCoeff
                PlPtr = 72
                .EditInteractive = TableRows(73).ParagraphValues(0)
                .VariableLabels = TableRows(52).ParagraphValues(0)
                .Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
                .Overlay = 0
                .PlotSubType = TableRows(PlPtr).PlotSubType
                .ShowRadiusPct = TableRows(PlPtr).ShowRadiusPct
                .ShowNoInt = TableRows(PlPtr).ShowNoInt
                .ShowAlpha = TableRows(PlPtr).ShowAlpha
                .NumGroups = 1
                ReDim .GroupName(.NumGroups)
                .NumRows = FitSettings.FPT.NumObs
                .Labels.X = FitSettings.FPT.LabTranX
                .Labels.Y = StringTable.GetString(567891) + FitSettings.FPT.LabTranY
                .Labels.XVar = .Labels.X
                .Labels.YVar = .Labels.Y
                .Labels.M = StringTable.GetString(567918) + FitSettings.FPT.Model
                .Labels.T1 = ""
                .Labels.T2 = ""
                .Labels.G = ""
                .Labels.GV = ""
                .GroupName(1) = ""
                .Labels.T = .Labels.Y + StringTable.GetString(560752) + .Labels.X
                .Labels.XVarDataType = CType(If(FitSettings.FPT.XTransNo = 6, CInt(CellWriter.GetDataKind(TrendCode)), 0), DataTypes.DataKind)
                .Labels.YVarDataType = DataTypes.DataKind.Number
                ReDim PA(.NumRows)
                ' The same marker test on MeanVector and WeightVector decides which rows are kept,
                ' even though this plot draws YValues against ObservedValues. Both scatter plots
                ' therefore keep the same observations.
                j = 0
                For C = 1 To FitSettings.FPT.NumObs
                    If MeanVector(C) <> -1.7E+308 Then
                        If WeightVector(C) <> -1.7E+308 Then
                            j = j + 1
                            PA(j).X = YValues(C)
                            PA(j).Y = ObservedValues(C)
                            PA(j).Group = 1
                            PA(j).F = 1
                            PA(j).W = 1
                            PA(j).Row = C
                            PA(j).Text = C.ToString
                        End If
                    End If
                Next


                .NumRows = j

                .OutMsg = StringTable.GetString(926014)
                Call PlotWriter2.WritePlot(PlotCoeff, PA, FitSettings.FPT.NumPlots, FitSettings.WmfName, TableRows(PlPtr).ParagraphValues(0), OwnerPanel)
            End With
        End If

        ProgressReporter.DoEvents()
        If MinRows <> 0 Then
            FitSettings.FPT.DataType = 1
            FitSettings.FPT.InSp.Offset = 60
            ' FPT.YVar is parked in ExcludedCount, set to SelectedIndex for the probability plot,
            ' and restored afterwards. Ranks is read from its last slot back to its first,
            ' skipping marker values and negating the rest. The plot is drawn only if at least one
            ' value is kept.
            ExcludedCount = FitSettings.FPT.YVar
            FitSettings.FPT.YVar = SelectedIndex
            Ranks = New Integer(FitSettings.FPT.NumObs) {}
            ArraySorter.RankIndices(FitSettings.FPT.NumObs, WeightVector, Ranks)
            RankCount = 0
            RankVals = New Double(FitSettings.FPT.NumObs) {}
            For C = 1 To FitSettings.FPT.NumObs
                RankRow = Ranks(FitSettings.FPT.NumObs - C + 1)
                If WeightVector(RankRow) <> -1.7E+308 Then
                    RankCount = RankCount + 1
                    RankVals(RankCount) = -WeightVector(RankRow)
                End If
            Next
            If RankCount > 0 Then
                Call PlotRenderer.CreateProbPlot(TableRows(94), TableRows(95), LastRow, FitSettings.FPT.NumPlots, FitSettings.WmfName, RankCount, RankVals, SectionNames(FitSettings.FPT.rt1) + StringTable.GetString(50054) + FitSettings.FPT.LabY, OwnerPanel, 1, 0)
            End If
            FitSettings.FPT.YVar = ExcludedCount
        End If

        ProgressReporter.DoEvents()
        If MaxRows <> 0 Then
            FitSettings.FPT.DataType = 2
            FitSettings.FPT.InSp.Offset = 60
            ' Unlike the block above, ResRanks is read front to back and the values are not
            ' negated. Rows 76 and 77 supply this plot's options.
            ResRanks = New Integer(FitSettings.FPT.NumObs) {}
            ArraySorter.RankIndices(FitSettings.FPT.NumObs, ObservedValues, ResRanks)
            ResCount = 0
            ResVals = New Double(FitSettings.FPT.NumObs) {}
            For C = 1 To FitSettings.FPT.NumObs
                ResRow = ResRanks(C)
                If ObservedValues(ResRow) <> -1.7E+308 Then
                    ResCount = ResCount + 1
                    ResVals(ResCount) = ObservedValues(ResRow)
                End If
            Next
            If ResCount > 0 Then
                Call PlotRenderer.CreateProbPlot(TableRows(76), TableRows(77), LastRow, FitSettings.FPT.NumPlots, FitSettings.WmfName, ResCount, ResVals, SectionNames(FitSettings.FPT.rt1) + StringTable.GetString(50054) + FitSettings.FPT.LabTranY, OwnerPanel, 1, 0)
            End If
        End If

        ProgressReporter.DoEvents()
        ' The picture section is written only if the plot writers left NumPlots above zero.
        If FitSettings.FPT.NumPlots > 0 Then
            TableFormat.FirstSectionTitle = 1
            Call ReportPrinter.WritePictureSection(FitSettings.FPT.NumPlots, SectionNames(17), 17, 18, 8, FitSettings.WmfName, SectionRowCount, SectionNames, RulerTypes, SectionList, TableFormat)
        End If
        ProgressReporter.DoEvents()

        ' Section slots and the panel's settings report are written on the normal path only; both
        ' error paths jump past them to ExitNow.
        Call ReportPrinter.ReserveSectionSlots(BoundCount, SectionRowCount, SectionList, SectionNames)

        Call OwnerPanel.WriteProcSettingsReport(1, TableFormat)

ExitNow:
        ' ExitNow is shared by the normal and error paths. It refreshes the page display before
        ' restoring the cursor.
        Call ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub

ErrorRoutine1:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ' Resume ExitNow clears the active error before the shared exit runs.
        Resume ExitNow
ErrorSub:
        Cursor.Current = Cursors.Default
        MsgBox(ErrorMessage)
        GoTo ExitNow

    End Sub

#End Region

End Class
End Namespace
