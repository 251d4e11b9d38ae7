' Reads analysis settings from the cell records by fixed item positions, checks the damping and
' penalty inputs, and then runs the class's fitting stages in a set order: variable setup, term
' building, data preparation, the nonlinear fit, statistics and the report sections. After the
' fit, up to six optional plots are produced, each switched on by its own settings flag, and any
' that are produced are gathered into one picture section. The arguments are first stored in class
' fields, and every later step in this class reads them from there. A stage signals failure by
' leaving text in ErrorMessage, or in one case by a positive message index, and either one jumps
' to a message box. Runtime errors go to a fatal-error handler instead, and both paths restore the
' cursor and refresh the page.
Namespace Reporting
Partial Friend NotInheritable Class ModelFitter2

    ''' <summary>
    ''' The panel argument is stored as OwnerPanel, which is used as the owner of every plot and to
    ''' write the final settings report. The cell records are read only by fixed item numbers, from
    ''' 1 up to 129. The procedure id is used only to load the message texts into Messages.
    ''' </summary>
    Friend Sub BuildFitPlots(ByRef procedureId As Integer, ByRef cellRecords() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)

        Dim estimatePoints() As ScatterPlots.PlotArrayType
        Dim confidencePoints() As ScatterPlots.PlotArrayType
        Dim sortPos As Integer
        Dim rowIndex As Integer
        Dim sortOrder() As Integer
        Dim pointCount As Integer
        Dim position As Integer
        Dim sortedValues() As Double
        Dim sortedRow As Integer
        ' Every ScoreItems(n) read below goes through this field, so it must be set before
        ' anything else reads it.
        ScoreItems = cellRecords
        OwnerPanel = panel
        Call ReportPrinter.InitializeRuler(ReportWriter.TitleRuler)
        Call PlotRoutines.InitPlotParams(FitParameters.FPT)
        ' The plot count starts at zero and the name array is sized to index 0. Each plot call
        ' below receives both, and the picture section is written only if the count ends above
        ' zero.
        FitParameters.FPT.NumPlots = 0
        ReDim FitParameters.WmfName(FitParameters.FPT.NumPlots)
        ' The wait cursor is set before any work starts, and SubExit, ErrorSub and ErrorSub1 each
        ' put back Cursors.Default.
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        FitParameters.FPT.rt1 = 52
        Epsilon = 1.192093E-07
        ' In VB, ReDim gives an inclusive upper bound, so DisplayCount = 31 gives these arrays
        ' indices 0 through 31, which is 32 elements.
        ReDim TableCells(ReportSettings.SheetColumnCount)
        DisplayCount = 31
        ReDim TermLabels(DisplayCount)
        ReDim _lowerBounds(DisplayCount)
        ReDim FitParameters.FPT.Beta(DisplayCount)
        ReDim StartBeta(DisplayCount)
        ReDim FitParameters.FPT.FixedBound(DisplayCount)
        ReDim UpperBounds(DisplayCount)
        ReDim _lowerBounds(DisplayCount)
        ' InputLabels entries 1 to 18 are filled here, and they are later indexed by YTransNo.
        ' Entry 6 uses the same string id that is passed again to ResolveLabel below.
        InputLabels(1) = StringTable.GetString(924253)
        InputLabels(2) = StringTable.GetString(924268)
        InputLabels(3) = StringTable.GetString(924275)
        InputLabels(4) = StringTable.GetString(924294)
        InputLabels(5) = StringTable.GetString(924305)
        InputLabels(6) = StringTable.GetString(3922)
        InputLabels(7) = StringTable.GetString(935542)
        InputLabels(8) = StringTable.GetString(935549)
        InputLabels(9) = StringTable.GetString(935556)
        InputLabels(10) = StringTable.GetString(935563)
        InputLabels(11) = StringTable.GetString(935570)
        InputLabels(12) = StringTable.GetString(935583)
        InputLabels(13) = StringTable.GetString(935598)
        InputLabels(14) = StringTable.GetString(935611)
        InputLabels(15) = StringTable.GetString(935624)
        InputLabels(16) = StringTable.GetString(935637)
        InputLabels(17) = StringTable.GetString(935652)
        InputLabels(18) = StringTable.GetString(935667)
        ' Only statements from here on are trapped. A runtime error jumps to ErrorSub, which
        ' reports it and resumes at SubExit.
        On Error GoTo ErrorSub
        Call ValueTools.LoadProcedureText(procedureId, Messages)
        ' DoEvents is called between the long stages so the interface can handle pending messages
        ' while the analysis runs.
        Call ProgressReporter.DoEvents()

        '---------------------------------------------------------------------------
        'Get global variable values from Dialog Screen for computations
        '     and place into subroutine internal variables.
        '-------------------------------------------------------------
        SignFlag = ScoreItems(52).ParagraphValues(0)  'Title1 line is used in Specific Labels.
        ' A setting of 1 becomes OutputMode 0, and every other value becomes 2. For example, 1
        ' gives 0, while 0 or 3 give 2.
        OutputMode = ScoreItems(53).ParagraphValues(0)
        If OutputMode = 1 Then
            OutputMode = 0
        Else
            OutputMode = 2
        End If
        ModelIndex = SpecParser.ReadFirstValue(1, ScoreItems(1).ParagraphValues(0))
        FitParameters.FPT.LabY = CellWriter.GetVariableName(SignFlag, 0, 0, ModelIndex)
        ' The stored choice is shifted up by one so that it indexes InputLabels from 1. A stored 0
        ' picks entry 1, and a stored 5 gives 6, the value checked further down.
        FitParameters.FPT.YTransNo = ScoreItems(2).ParagraphValues(0) + 1
        FitParameters.FPT.LabTranY = ValueFormatter.ResolveLabel(0, InputLabels(FitParameters.FPT.YTransNo), StringTable.GetString(3922), FitParameters.FPT.LabY)
        ParamRowCount = SpecParser.ReadFirstValue(1, ScoreItems(3).ParagraphValues(0))
        FitParameters.FPT.LabX = CellWriter.GetVariableName(SignFlag, 0, 0, ParamRowCount)
        ' XTransNo is always 6, so every check below of the form "XTransNo = 6" keeps the data
        ' kind of column ParamRowCount.
        FitParameters.FPT.XTransNo = 6
        FitParameters.FPT.LabTranX = FitParameters.FPT.LabX
        ' Each of the ten terms reads three consecutive items, 3k+4, 3k+5 and 3k+6. Term 1 reads
        ' items 7, 8 and 9, and term 10 reads items 34, 35 and 36.
        For CurrentTerm = 1 To 10
            FitParameters.FPT.Inn(CurrentTerm) = ScoreItems(CurrentTerm * 3 + 4).ParagraphValues(0)
            FitParameters.FPT.Add(CurrentTerm) = MathHelper.ReadDouble(ScoreItems(CurrentTerm * 3 + 5).ParagraphValues(0))
            FitParameters.FPT.Mult(CurrentTerm) = MathHelper.ReadDouble(ScoreItems(CurrentTerm * 3 + 6).ParagraphValues(0))
        Next
        TermIndex = ScoreItems(4).ParagraphValues(0)
        FitParameters.FPT.Azero = MathHelper.ReadDouble(ScoreItems(51).ParagraphValues(0))
        Lambda = MathHelper.ReadDouble(ScoreItems(46).ParagraphValues(0))
        LambdaDecrease = MathHelper.ReadDouble(ScoreItems(47).ParagraphValues(0))
        LambdaIncrease = MathHelper.ReadDouble(ScoreItems(48).ParagraphValues(0))
        Penalty = MathHelper.ReadDouble(ScoreItems(49).ParagraphValues(0))
        ' The checks run in order, and only the first failure is reported, using message 578, 579,
        ' 580 or 581. Lambda and both of its factors must lie in [1e-9, 1000], and Penalty must
        ' lie in [0, 100]. For example, Lambda 0.5 with LambdaIncrease 2000 fails with message
        ' 579.
        If Lambda < 0.000000001 Or Lambda > 1000 Then
            ErrorMessage = ReportSettings.MessageTexts(578)
            GoTo ErrorSub1
        ElseIf LambdaIncrease < 0.000000001 Or LambdaIncrease > 1000 Then
            ErrorMessage = ReportSettings.MessageTexts(579)
            GoTo ErrorSub1
        ElseIf LambdaDecrease < 0.000000001 Or LambdaDecrease > 1000 Then
            ErrorMessage = ReportSettings.MessageTexts(580)
            GoTo ErrorSub1
        ElseIf Penalty < 0 Or Penalty > 100 Then
            ErrorMessage = ReportSettings.MessageTexts(581)
            GoTo ErrorSub1
        End If
        ' CInt rounds half to even, so a setting of 2.5 gives 2 retries and 3.5 gives 4.
        MaxRetries = CInt(MathHelper.ReadDouble(ScoreItems(50).ParagraphValues(0)))
        VerboseLevel = ScoreItems(56).ParagraphValues(0)
        LoopMaxA = ScoreItems(57).ParagraphValues(0)
        ReportLineCount = ScoreItems(58).ParagraphValues(0)
        Call ProgressReporter.DoEvents()

        '--------------------------------------------------------------------------
        FitParameters.FPT.Alpha = MathHelper.ReadDouble(ScoreItems(54).ParagraphValues(0))
        MaxRows = SpecParser.ReadFirstValue(0, ScoreItems(83).ParagraphValues(0))
        ParamsRemoved = SpecParser.ReadFirstValue(0, ScoreItems(84).ParagraphValues(0))
        ColumnCountB = SpecParser.ReadFirstValue(0, ScoreItems(85).ParagraphValues(0))
        SignalIndex = SpecParser.ReadFirstValue(0, ScoreItems(86).ParagraphValues(0))
        ' This sum is used only at the end, by ReserveSectionSlots. For example, counts of 2, 1, 0
        ' and 3 give 6.
        ColumnCountA = MaxRows + ParamsRemoved + ColumnCountB + SignalIndex 'Number of variable groupings
        ScaleIndex = ScoreItems(89).ParagraphValues(0) '1=Create X' Matrix from an Indicator Variable.
        CutoffIndex = ScoreItems(90).ParagraphValues(0) 'Plot single IV Linear Fit
        PrintRow = ScoreItems(59).ParagraphValues(0) 'Give Sub plot step size.
        PrintColumn = ScoreItems(60).ParagraphValues(0) 'Give Residual Sub plot step size.
        PageIndex = ScoreItems(87).ParagraphValues(0) 'Plot Estimates of each variable combination.
        AxisIndex = ScoreItems(88).ParagraphValues(0) 'Confidence plots
        '-----------------------------------------------------------------------

        FitParameters.FPT.NumFpts = CInt(MathHelper.ReadDouble(ScoreItems(55).ParagraphValues(0)))
        ' Zeroing these three flags removes the residual scatterplot, the confidence plot and the
        ' YValues probability plot below. The step, estimate and X" matrix plots are not affected.
        If FitParameters.FPT.YTransNo = 6 Then
            'No Linear Y Plots if Y is transformed with Linear Trans or SQR
            CutoffIndex = 0
            AxisIndex = 0
            PrintColumn = 0
        End If

        SampleCount = 0  'Zero as DATA step flag
        FitParameters.FPT.NumParms = 0
        ' ReDim without Preserve creates these arrays again with every element reset to zero
        ' before the setup stages run.
        ReDim FitParameters.FPT.Beta(DisplayCount)
        ReDim StartBeta(DisplayCount)
        ReDim FitParameters.FPT.FixedBound(DisplayCount)
        Call ProgressReporter.DoEvents()
        ' Each of these stages reports failure only through ErrorMessage, and a non-empty message
        ' stops the run before the next stage starts.
        Call InitializeVariables() 'Initialize_Parms_and_Roles()
        If Len(ErrorMessage) > 0 Then GoTo ErrorSub1
        Call ProgressReporter.DoEvents()
        Call BuildModelTerms() 'Get_IV_and_Set_Roles()
        If Len(ErrorMessage) > 0 Then GoTo ErrorSub1
        Call ProgressReporter.DoEvents()
        Call CurveFitRoutines.PrepareFitData(FitParameters.FPT, ValueTypes, TableCells, YValues, PrevBeta, CorrelationMatrix, XValues, YObserved, XData, HessianDiag, ScratchVector, ReportPage) 'Check_Calculations()
        Call ProgressReporter.DoEvents()
        ' PrepareFitData reports through ReportPage instead of ErrorMessage. A positive value is
        ' used as an index into Messages to get the error text, while zero or less lets the run
        ' continue.
        If ReportPage > 0 Then 'OK flag returned
            ErrorMessage = Messages(ReportPage)
            GoTo ErrorSub1
        End If
        Call ShiftParameters() 'Save_Analysis_Specifications()
        If Len(ErrorMessage) > 0 Then GoTo ErrorSub1 'Cancel Analysis

        ' The report document is reset only after every input check and preparation stage has
        ' passed.
        Call ReportPrinter.ResetDocument(ReportWriter) 'Initialize TextControl, Clean Error Strings, Misc. Tasks
        Call DefineRulers() 'Label Line 1-4
        Call ProgressReporter.DoEvents()
        ReportSettings.PageLayout.PageBreakFlag = -1
        ReportWriter.Ptt.Title = Messages(1)
        ReportWriter.Ptt.Line1a = Messages(16)
        ReportWriter.Ptt.Line1b = ReportSettings.Columns(ModelIndex)
        ' The iteration counter is cleared before the summary is written and before the fit runs.
        IterationCount = 0
        ReportWriter.FirstSectionTitle = 1
        Call WriteSummary()  'Initialize_Output_Table()
        Call ProgressReporter.DoEvents()

        InitialStep = 0 'Initialize Conduit Parms

        Call ApplyParameterBounds() 'Initialize_Transform_Parms()
        Call ProgressReporter.DoEvents()

        ' The statistics are computed only if the fit left ErrorMessage empty. From here on,
        ' ErrorMessage is no longer checked after each stage.
        Call RunNonlinearFit()  'Transform_IV_DV_to_Match_Plot_Scale()
        If Len(ErrorMessage) > 0 Then GoTo ErrorSub1
        Call ProgressReporter.DoEvents()
        Call CurveFitRoutines.ComputeStatisticsFromMatrix(FitParameters.FPT, RawCovariance, FitParameters.FPT.CorrInv, PriorSolution, JacobianColumn, FitParameters.FPT.FixedBound, GradientVector, Direction) 'Compute_Landing_Estimates()

        Call BuildEquationText() 'Get messages on convergence
        Call ProgressReporter.DoEvents()

        Call WriteResultsReport() 'Output_Iteration_Criteria()
        Call ProgressReporter.DoEvents()

        'Print parameter Estimates.
        Call WriteMatrixSection() 'Output_Parameter_Estimates()
        Call ProgressReporter.DoEvents()

        Call WriteFitReport() 'Output_Sector_and_Plot_of_Roles()
        Call ProgressReporter.DoEvents()

        Call ComputeSeriesValues() 'Output_Analysis_Details()
        Call ProgressReporter.DoEvents()
        Dim stepPlotItem As Integer
        Dim residualPlotItem As Integer
        ' The step plot takes its settings from item 124 and its edit flag from item 125. It
        ' passes HessianDiag and ScratchVector as the data pair, and its title is built as the Y
        ' label, a separator string and the X label.
        If PrintRow <> 0 Then '2D Step Plot
            stepPlotItem = 124
            FitParameters.FPT.FuncType = 1
            FitParameters.FPT.RoutineSet = 1
            FitParameters.GroupType = 1
            FitParameters.FPT.EditInteractive = ScoreItems(125).ParagraphValues(0)
            FitParameters.FPT.PlotSubType = ScoreItems(stepPlotItem).PlotSubType
            FitParameters.FPT.NumRows = FitParameters.FPT.NumObs
            FitParameters.FPT.Labels.X = FitParameters.FPT.LabX
            FitParameters.FPT.Labels.Y = FitParameters.FPT.LabY
            FitParameters.FPT.Labels.XVar = FitParameters.FPT.Labels.X
            FitParameters.FPT.Labels.YVar = FitParameters.FPT.Labels.Y
            FitParameters.FPT.Labels.T = FitParameters.FPT.Labels.Y + StringTable.GetString(560752) + FitParameters.FPT.Labels.X
            FitParameters.FPT.Labels.G = StringTable.GetString(26420)
            FitParameters.FPT.Labels.M = StringTable.GetString(567918) + FitParameters.FPT.Model
            FitParameters.FPT.Labels.XVarDataType = CellWriter.GetDataKind(ParamRowCount)
            FitParameters.FPT.Labels.YVarDataType = CellWriter.GetDataKind(ModelIndex)
            Call GroupUpdater.DoPlot(FitParameters, HessianDiag, ScratchVector, ScoreItems(stepPlotItem).ParagraphValues(0), OwnerPanel)
        End If
        Call ProgressReporter.DoEvents()
        ' The residual scatterplot uses items 68 and 69, the transformed Y label, and the data
        ' pair HessianDiag and XData.
        If PrintColumn <> 0 Then 'Residual Scatterplot Subfunctions

            residualPlotItem = 68
            FitParameters.FPT.FuncType = 2
            FitParameters.FPT.RoutineSet = 1
            FitParameters.GroupType = 1
            FitParameters.FPT.EditInteractive = ScoreItems(69).ParagraphValues(0)
            FitParameters.FPT.PlotSubType = ScoreItems(residualPlotItem).PlotSubType
            FitParameters.FPT.NumRows = FitParameters.FPT.NumObs
            FitParameters.FPT.Labels.X = FitParameters.FPT.LabX
            FitParameters.FPT.Labels.Y = FitParameters.FPT.LabTranY
            FitParameters.FPT.Labels.XVar = FitParameters.FPT.Labels.X
            FitParameters.FPT.Labels.YVar = FitParameters.FPT.Labels.Y
            FitParameters.FPT.Labels.T = FitParameters.FPT.Labels.Y + StringTable.GetString(560752) + FitParameters.FPT.Labels.X
            FitParameters.FPT.Labels.G = StringTable.GetString(26420)
            FitParameters.FPT.Labels.M = StringTable.GetString(567918) + FitParameters.FPT.Model
            ' A data kind is kept only when the transform number is 6, and otherwise 0 is cast to
            ' DataKind. Because XTransNo is always 6, the X kind is always kept.
            FitParameters.FPT.Labels.XVarDataType = CType(If(FitParameters.FPT.XTransNo = 6, CInt(CellWriter.GetDataKind(ParamRowCount)), 0), DataTypes.DataKind)
            FitParameters.FPT.Labels.YVarDataType = CType(If(FitParameters.FPT.YTransNo = 6, CInt(CellWriter.GetDataKind(ModelIndex)), 0), DataTypes.DataKind)
            Call GroupUpdater.DoPlot(FitParameters, HessianDiag, XData, ScoreItems(residualPlotItem).ParagraphValues(0), OwnerPanel)
        End If 'Residual Scatterplot Subfunction
        Call ProgressReporter.DoEvents()
        ' This plot builds its points directly and sends them to PlotWriter2, rather than going
        ' through GroupUpdater. Item 128 gives its settings and item 129 its edit flag.
        If PageIndex <> 0 Then 'Plot Estimates Subfunctions
            Dim estimatePlotItem As Integer
            estimatePlotItem = 128
            Dim estimateParms As ScatterPlots.SpInParmsType
            estimateParms.EditInteractive = ScoreItems(129).ParagraphValues(0)
            estimateParms.VariableLabels = ScoreItems(52).ParagraphValues(0)
            estimateParms.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            estimateParms.Overlay = 0
            estimateParms.PlotSubType = ScoreItems(estimatePlotItem).PlotSubType
            estimateParms.ShowRadiusPct = ScoreItems(estimatePlotItem).ShowRadiusPct
            estimateParms.ShowNoInt = ScoreItems(estimatePlotItem).ShowNoInt
            estimateParms.ShowAlpha = ScoreItems(estimatePlotItem).ShowAlpha
            estimateParms.NumGroups = 1
            ReDim estimateParms.GroupName(estimateParms.NumGroups)
            estimateParms.NumRows = FitParameters.FPT.NumObs
            estimateParms.Labels.X = FitParameters.FPT.LabX
            estimateParms.Labels.Y = StringTable.GetString(567891) + FitParameters.FPT.LabY
            estimateParms.Labels.XVar = estimateParms.Labels.X
            estimateParms.Labels.YVar = estimateParms.Labels.Y
            estimateParms.Labels.M = StringTable.GetString(567918) + FitParameters.FPT.Model
            estimateParms.Labels.T1 = ""
            estimateParms.Labels.T2 = ""
            estimateParms.Labels.G = ""
            estimateParms.Labels.GV = ""
            estimateParms.GroupName(1) = ""
            estimateParms.Labels.T = estimateParms.Labels.Y + StringTable.GetString(560752) + estimateParms.Labels.X
            estimateParms.Labels.XVarDataType = CellWriter.GetDataKind(ParamRowCount)
            estimateParms.Labels.YVarDataType = DataTypes.DataKind.Number
            ' The array is sized to NumObs, so indices 1 through NumObs fit even when every row is
            ' kept.
            ReDim estimatePoints(estimateParms.NumRows)
            Dim estimateCount As Integer
            Dim obs As Integer
            estimateCount = 0
            For obs = 1 To FitParameters.FPT.NumObs 'Reverse odd symmetric function to Conserve Math on Plot.
                ' A row is kept only if neither HessianDiag nor XValues holds -1.7E+308. For
                ' example, row 3 with HessianDiag 2.0 and XValues 0.4 becomes point (2.0, -0.4),
                ' with Row 3 and text "3".
                If HessianDiag(obs) <> -1.7E+308 Then
                    If XValues(obs) <> -1.7E+308 Then
                        estimateCount = estimateCount + 1
                        estimatePoints(estimateCount).X = HessianDiag(obs)
                        estimatePoints(estimateCount).Y = -XValues(obs)
                        estimatePoints(estimateCount).Group = 1
                        estimatePoints(estimateCount).F = 1
                        estimatePoints(estimateCount).W = 1
                        estimatePoints(estimateCount).Row = obs
                        estimatePoints(estimateCount).Text = obs.ToString
                    End If
                End If
            Next
            ' estimateCount counts only the kept rows, so the points are packed from index 1 with
            ' no gaps. NumRows is overwritten here so that WritePlot sees only the filled entries.
            estimateParms.NumRows = estimateCount
            estimateParms.OutMsg = StringTable.GetString(935682)
            Call PlotWriter2.WritePlot(estimateParms, estimatePoints, FitParameters.FPT.NumPlots, FitParameters.WmfName, ScoreItems(estimatePlotItem).ParagraphValues(0), OwnerPanel)
        End If 'Estimates Scatterplot Subfunction
        Call ProgressReporter.DoEvents()
        If AxisIndex <> 0 Then '2D Scatterplot of IV with confidence limits

            Dim confidencePlotItem As Integer
            ' The confidence plot uses items 72 and 73. Its X label is the transformed X label,
            ' and its Y data kind is fixed to Number.
            confidencePlotItem = 72
            Dim confidenceParms As ScatterPlots.SpInParmsType
            confidenceParms.EditInteractive = ScoreItems(73).ParagraphValues(0)
            confidenceParms.VariableLabels = ScoreItems(52).ParagraphValues(0)
            confidenceParms.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            confidenceParms.Overlay = 0
            confidenceParms.PlotSubType = ScoreItems(confidencePlotItem).PlotSubType
            confidenceParms.ShowRadiusPct = ScoreItems(confidencePlotItem).ShowRadiusPct
            confidenceParms.ShowNoInt = ScoreItems(confidencePlotItem).ShowNoInt
            confidenceParms.ShowAlpha = ScoreItems(confidencePlotItem).ShowAlpha
            confidenceParms.NumGroups = 1
            ReDim confidenceParms.GroupName(confidenceParms.NumGroups)
            confidenceParms.NumRows = FitParameters.FPT.NumObs
            confidenceParms.Labels.X = FitParameters.FPT.LabTranX
            confidenceParms.Labels.Y = StringTable.GetString(567891) + FitParameters.FPT.LabTranY
            confidenceParms.Labels.XVar = confidenceParms.Labels.X
            confidenceParms.Labels.YVar = confidenceParms.Labels.Y
            confidenceParms.Labels.M = StringTable.GetString(567918) + FitParameters.FPT.Model
            confidenceParms.Labels.T1 = ""
            confidenceParms.Labels.T2 = ""
            confidenceParms.Labels.G = ""
            confidenceParms.Labels.GV = ""
            confidenceParms.GroupName(1) = ""
            confidenceParms.Labels.T = confidenceParms.Labels.Y + StringTable.GetString(560752) + confidenceParms.Labels.X
            confidenceParms.Labels.XVarDataType = CType(If(FitParameters.FPT.XTransNo = 6, CInt(CellWriter.GetDataKind(ParamRowCount)), 0), DataTypes.DataKind)
            confidenceParms.Labels.YVarDataType = DataTypes.DataKind.Number
            ReDim confidencePoints(confidenceParms.NumRows)
            Dim confidenceCount As Integer
            Dim row As Integer
            confidenceCount = 0
            For row = 1 To FitParameters.FPT.NumObs
                ' This uses the estimate plot's row filter and also skips rows where a value of the
                ' plotted pair is missing. The plotted pair, however, is YObserved against YValues.
                If HessianDiag(row) <> -1.7E+308 Then
                    If XValues(row) <> -1.7E+308 AndAlso YObserved(row) <> -1.7E+308 AndAlso YValues(row) <> -1.7E+308 Then
                        confidenceCount = confidenceCount + 1
                        confidencePoints(confidenceCount).X = YObserved(row)
                        confidencePoints(confidenceCount).Y = YValues(row)
                        confidencePoints(confidenceCount).Group = 1
                        confidencePoints(confidenceCount).F = 1
                        confidencePoints(confidenceCount).W = 1
                        confidencePoints(confidenceCount).Row = row
                        confidencePoints(confidenceCount).Text = row.ToString
                    End If
                End If
            Next
            ' As with the estimate plot, only the packed, kept points are counted in NumRows.
            confidenceParms.NumRows = confidenceCount
            confidenceParms.OutMsg = StringTable.GetString(926014)
            Call PlotWriter2.WritePlot(confidenceParms, confidencePoints, FitParameters.FPT.NumPlots, FitParameters.WmfName, ScoreItems(confidencePlotItem).ParagraphValues(0), OwnerPanel)
        End If '2D CL Scatterplot of IV
        Call ProgressReporter.DoEvents()

        '-------------------------------------------------------------------------------------------------
        'Setup for X" Matrix Display
        'DataType = 1 for X" Matrix, DataType = 2 for Residuals
        If ScaleIndex <> 0 Then 'Print X" Matrix, Residuals
            ' YVar is temporarily set to ModelIndex while the probability plot is made, and it is
            ' put back from ReportIndex after the block. This restore happens whether or not a
            ' plot was created.
            FitParameters.FPT.DataType = 1
            FitParameters.FPT.InSp.Offset = 60
            ReportIndex = FitParameters.FPT.YVar 'Save variable
            FitParameters.FPT.YVar = ModelIndex
            ReDim sortOrder(FitParameters.FPT.NumObs)
            Call ArraySorter.RankIndices(FitParameters.FPT.NumObs, XValues, sortOrder)
            pointCount = 0
            ReDim sortedValues(FitParameters.FPT.NumObs)
            For position = 1 To FitParameters.FPT.NumObs 'Save data Row Numbers Sorted in descending order
                ' sortOrder is read from its last entry back to its first. With NumObs 4,
                ' positions 1 to 4 read sortOrder(4), (3), (2) and (1). If the ranks order the
                ' XValues 1, 3, 5 ascending, the stored list is -5, -3, -1, which is again
                ' ascending.
                sortedRow = sortOrder((FitParameters.FPT.NumObs - position) + 1)
                If XValues(sortedRow) <> -1.7E+308 Then 'Code Missing Y value
                    pointCount = pointCount + 1
                    sortedValues(pointCount) = -XValues(sortedRow)
                End If
            Next
            ' pointCount counts only the rows that are not missing, and the plot is made only when
            ' at least one value remains.
            If pointCount > 0 Then
                Call PlotRenderer.CreateProbPlot(ScoreItems(94), ScoreItems(95), SignFlag, FitParameters.FPT.NumPlots, FitParameters.WmfName, pointCount, sortedValues, Messages(FitParameters.FPT.rt1) + StringTable.GetString(50054) + FitParameters.FPT.LabY, OwnerPanel, 1, 0)
            End If
            FitParameters.FPT.YVar = ReportIndex 'Restore variable
        End If 'Save residuals for scatterplots and Print X" Matrix
        Call ProgressReporter.DoEvents()

        '-------------------------------------------------------------
        'Label and Plot Landing Estimates
        'Plot Landing Estimates vs. the IV(s).
        If CutoffIndex <> 0 Then 'Use only residuals in Scatterplots and Print Scatterplot
            ' This probability plot of YValues reads sortOrder forward and does not negate the
            ' values. It uses items 76 and 77, and its title ends with the transformed Y label.
            FitParameters.FPT.DataType = 2
            FitParameters.FPT.InSp.Offset = 60
            ReDim sortOrder(FitParameters.FPT.NumObs)
            Call ArraySorter.RankIndices(FitParameters.FPT.NumObs, YValues, sortOrder)
            position = 0
            ReDim sortedValues(FitParameters.FPT.NumObs)
            For sortPos = 1 To FitParameters.FPT.NumObs 'Save data Row Numbers in sort order
                rowIndex = sortOrder(sortPos)
                If YValues(rowIndex) <> -1.7E+308 Then
                    position = position + 1
                    sortedValues(position) = YValues(rowIndex)
                End If
            Next
            ' If every YValues entry is -1.7E+308, position stays at 0 and no plot is requested.
            If position > 0 Then
                Call PlotRenderer.CreateProbPlot(ScoreItems(76), ScoreItems(77), SignFlag, FitParameters.FPT.NumPlots, FitParameters.WmfName, position, sortedValues, Messages(FitParameters.FPT.rt1) + StringTable.GetString(50054) + FitParameters.FPT.LabTranY, OwnerPanel, 1, 0)
            End If
        End If 'Plot Residual in a Scatterplot

        Call ProgressReporter.DoEvents()
        ' NumPlots was set to zero at the start, so the picture section appears only if some plot
        ' step added to that count.
        If FitParameters.FPT.NumPlots > 0 Then
            'Write the graphs to the textcontrol
            ReportWriter.FirstSectionTitle = 1
            Call ReportPrinter.WritePictureSection(FitParameters.FPT.NumPlots, Messages(17), 17, 18, 8, FitParameters.WmfName, SectionCount, Messages, RulerTypes, Sections, ReportWriter) 'Plots
        End If
        Call ProgressReporter.DoEvents()
        ' ColumnCountA, the sum of the four grouping counts read earlier, is passed here to
        ' reserve the section slots.
        Call ReportPrinter.ReserveSectionSlots(ColumnCountA, SectionCount, Sections, Messages) 'Close_Macro()
        Call OwnerPanel.WriteProcSettingsReport(1, ReportWriter) 'Finish

' This is the single exit point. It is reached after normal completion, from ErrorSub through
' Resume, and from ErrorSub1 through GoTo.
SubExit:
        Call ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub

' Resume SubExit clears the active runtime error before the common exit runs.
ErrorSub:
        Cursor.Current = Cursors.Default
        Call StringSplitter.ShowFatalError()
        Resume SubExit

' This label is reached only by an explicit GoTo after a failed check or stage. Since no runtime
' error is active here, it uses GoTo rather than Resume.
ErrorSub1:
        Cursor.Current = Cursors.Default
        MsgBox(ErrorMessage)
        GoTo SubExit

    End Sub 'BuildFitPlots
End Class
End Namespace
