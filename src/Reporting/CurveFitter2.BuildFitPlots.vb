' Reads fit settings from fixed-position parameter records, checks the damping and tolerance
' values, and loads the data. It then runs a nonlinear curve fit, writes the report sections, and
' may draw up to six plots before adding a picture section. Helper methods in the class share
' state through class-level fields set here: ParamRecords, Panel, FitType, the data arrays and
' ErrorMessage. So these fields must be assigned before any helper runs. A helper signals failure
' by setting ErrorMessage, which is checked after each call, and every exit path restores the
' default cursor.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class CurveFitter2
#Region "clsMLR"

#Region "Declarations"

    ''' <summary>
    ''' Records becomes ParamRecords for the helpers, Frm becomes Panel and is handed to every plot
    ''' writer, and LastMode is passed only to LoadLabels.
    ''' </summary>
    Friend Sub BuildFitPlots(ByRef LastMode As Integer, ByRef Records() As ReportTypes.CellRecord, ByRef Frm As FENBEFEN.PanelFrm)

        Dim sp, sp2 As ScatterPlots.SpInParmsType
        Dim ParmNo1, ParmNo2, ParmNo3, NumRows As Integer
        Dim PlotData() As ScatterPlots.PlotArrayType
        Dim row, ParmNo4, icount As Integer
        Dim PlotData2() As ScatterPlots.PlotArrayType
        Dim row2 As Integer
        Dim indx() As Integer
        Dim t As Integer
        Dim Diff() As Double
        Dim index, i As Integer
        Dim indx2() As Integer
        Dim t2 As Integer
        Dim Diff2() As Double
        Dim index2, i2 As Integer

        ' Arrays are reference types, so the helpers read the same record array the caller passed
        ' in.
        ParamRecords = Records
        Panel = Frm

        ReportPrinter.InitializeRuler(Report.TitleRuler)
        PlotRoutines.InitPlotParams(FitType.FPT)
        FitType.FPT.NumPlots = 0
        ' With NumPlots at zero, this empties the plot name list; both NumPlots and WmfName are
        ' then passed to every plot writer.
        ReDim FitType.WmfName(FitType.FPT.NumPlots)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ReportSettings.RulerCounter = 0

        FitType.FPT.rt1 = 52

        ConvergenceTol = 0.0000001192093

        ' SignCount is 11, so the coefficient arrays below hold indices 0 to 11.
        ReDim ResultRows(ReportSettings.SheetColumnCount)
        ReDim ValueSet(ReportSettings.SheetColumnCount)
        SignCount = 11
        ReDim RowLabels(SignCount)
        ReDim PreviousBeta(SignCount)
        ReDim FitType.FPT.Beta(SignCount)
        ReDim StartBeta(SignCount)
        ReDim FitType.FPT.FixedBound(SignCount)
        ReDim UpperTrial(SignCount)
        ReDim PreviousBeta(SignCount)
        ' Descriptions is indexed by the transformation numbers read below, each being the stored
        ' record value plus one. A stored 0 picks Descriptions(1) and a stored 5 picks
        ' Descriptions(6), which is the same string passed as the third argument to ResolveLabel.
        Descriptions(1) = StringTable.GetString(924253)
        Descriptions(2) = StringTable.GetString(924268)
        Descriptions(3) = StringTable.GetString(924275)
        Descriptions(4) = StringTable.GetString(924294)
        Descriptions(5) = StringTable.GetString(924305)
        Descriptions(6) = StringTable.GetString(3922)
        Descriptions(7) = StringTable.GetString(924320)

        ' Only runtime errors raised from here on jump to BadStuff; the setup statements above are
        ' not covered by this handler.
        On Error GoTo BadStuff

        ' Check for Data and Get Data
        ValueTools.LoadLabels(LastMode, Messages)
        ' A stored value of 1 becomes FormatMode 0, and every other value becomes 2.
        FormatMode = CInt(ParamRecords(53).ParagraphValues(0))
        If FormatMode = 1 Then
            FormatMode = 0
        Else
            FormatMode = 2
        End If

        ' Get the Y labels and transformation
        LabelIndex = SpecParser.ReadFirstValue(1, ParamRecords(1).ParagraphValues(0))
        Decimals = CInt(ParamRecords(52).ParagraphValues(0))

        With FitType.FPT
            .LabY = CellWriter.GetVariableName(Decimals, 0, 0, LabelIndex)
            ' The stored zero-based choice is shifted by one so it lines up with the 1-based
            ' Descriptions array.
            .YTransNo = CInt(ParamRecords(2).ParagraphValues(0) + 1) 'Y Transformation Number
            .LabTranY = ValueFormatter.ResolveLabel(0, Descriptions(.YTransNo), StringTable.GetString(3922), .LabY)
        End With

        ' Get the X labels and transformation
        ParamLow = SpecParser.ReadFirstValue(1, ParamRecords(3).ParagraphValues(0))

        With FitType.FPT
            .LabX = CellWriter.GetVariableName(Decimals, 0, 0, ParamLow)
            .XTransNo = CInt(ParamRecords(4).ParagraphValues(0) + 1) 'X Transformation Number
            .LabTranX = ValueFormatter.ResolveLabel(0, Descriptions(.XTransNo), StringTable.GetString(3922), .LabX)
        End With

        FitType.Bias = CInt(ParamRecords(5).ParagraphValues(0))
        FitType.FPT.Azero = MathHelper.ReadDouble(ParamRecords(6).ParagraphValues(0))

        DampingFactor = MathHelper.ReadDouble(ParamRecords(46).ParagraphValues(0))
        DampingIncrease = MathHelper.ReadDouble(ParamRecords(47).ParagraphValues(0))
        DampingDecrease = MathHelper.ReadDouble(ParamRecords(48).ParagraphValues(0))
        Epsilon = MathHelper.ReadDouble(ParamRecords(49).ParagraphValues(0))

        ' Each damping value must lie between 1E-9 and 1000, and Epsilon between 0 and 100. The
        ' first value out of range shows its own message and skips the fit entirely.
        If DampingFactor < 0.000000001 Or DampingFactor > 1000 Then
            ErrorMessage = ReportSettings.MessageTexts(578)
            GoTo ShowMsg
        End If
        If DampingDecrease < 0.000000001 Or DampingDecrease > 1000 Then
            ErrorMessage = ReportSettings.MessageTexts(579)
            GoTo ShowMsg
        End If
        If DampingIncrease < 0.000000001 Or DampingIncrease > 1000 Then
            ErrorMessage = ReportSettings.MessageTexts(580)
            GoTo ShowMsg
        End If
        If Epsilon < 0 Or Epsilon > 100 Then
            ErrorMessage = ReportSettings.MessageTexts(581)
            GoTo ShowMsg
        End If

        MaxRetries = CInt(MathHelper.ReadDouble(ParamRecords(50).ParagraphValues(0)))
        VerboseLevel = CInt(ParamRecords(56).ParagraphValues(0))
        TitleRow = CInt(ParamRecords(57).ParagraphValues(0))
        PageWidth = CInt(ParamRecords(58).ParagraphValues(0))

        ProgressReporter.DoEvents()

        FitType.FPT.Alpha = MathHelper.ReadDouble(ParamRecords(54).ParagraphValues(0))
        MaxLabels = SpecParser.ReadFirstValue(0, ParamRecords(83).ParagraphValues(0))
        TermIndex = SpecParser.ReadFirstValue(0, ParamRecords(84).ParagraphValues(0))
        ParamsTotal = SpecParser.ReadFirstValue(0, ParamRecords(85).ParagraphValues(0))
        ExtraCount = SpecParser.ReadFirstValue(0, ParamRecords(86).ParagraphValues(0))

        ' This total is used only at the end, where it sizes the reserved report sections.
        SignificantCount = MaxLabels + TermIndex + ParamsTotal + ExtraCount

        Column2 = CInt(ParamRecords(89).ParagraphValues(0))
        PlotRows = CInt(ParamRecords(90).ParagraphValues(0))

        Status = CInt(ParamRecords(59).ParagraphValues(0))
        LeftMargin = CInt(ParamRecords(60).ParagraphValues(0))
        PlotColumns = CInt(ParamRecords(87).ParagraphValues(0))
        LineCount = CInt(ParamRecords(88).ParagraphValues(0))

        FitType.FPT.NumFpts = CInt(MathHelper.ReadDouble(ParamRecords(55).ParagraphValues(0)))

        ' Transformation number 6 turns off the three outputs drawn on the transformed scale: the
        ' LeftMargin fit plot, the LineCount residual plot and the PlotRows probability plot.
        If (FitType.FPT.YTransNo = 6) Then
            PlotRows = 0
            LineCount = 0
            LeftMargin = 0
        End If

        ' Counters and coefficient arrays are cleared again right before LoadData fills them, so
        ' no values survive from the earlier sizing.
        Column = 0
        FitType.FPT.NumParms = 0
        ReDim FitType.FPT.Beta(SignCount)
        ReDim StartBeta(SignCount)
        ReDim FitType.FPT.FixedBound(SignCount)

        LoadData()
        If Len(ErrorMessage) > 0 Then GoTo ShowMsg

        BuildModelLabels()
        If Len(ErrorMessage) > 0 Then GoTo ShowMsg

        ' PrepareFitData fills the working arrays that the plots below read. A nonzero
        ' IterationCount is used as an index into Messages to choose the error text.
        CurveFitRoutines.PrepareFitData(FitType.FPT, ValueSet, ResultRows, PrevY, Scratch, Terms, PrevX, Observed, Xs, BetaCopy, Offsets, IterationCount)

        If IterationCount > 0 Then
            ErrorMessage = Messages(IterationCount)
            GoTo ShowMsg
        End If

        Fit()
        If Len(ErrorMessage) > 0 Then GoTo ShowMsg

        ProgressReporter.DoEvents()

        ' The report document is reset only after the fit has succeeded, so an earlier failure
        ' leaves the existing document untouched.
        ReportPrinter.ResetDocument(Report)
        InitRulers()
        ReportSettings.PageLayout.PageBreakFlag = -1
        Report.Ptt.Title = Messages(1)
        Report.Ptt.Line1a = Messages(16)
        Report.Ptt.Line1b = ReportSettings.Columns(LabelIndex)
        IterationNumber = 0
        Report.FirstSectionTitle = 1

        WriteParameters()
        ProgressReporter.DoEvents()

        ' InitialStep is zeroed before ApplyParameterBounds and RunNonlinearFit use it.
        InitialStep = 0
        ApplyParameterBounds()
        ProgressReporter.DoEvents()

        RunNonlinearFit()
        If Len(ErrorMessage) > 0 Then GoTo ShowMsg
        ProgressReporter.DoEvents()

        ' Statistics must come after RunNonlinearFit and before BuildExpressionText and the report
        ' writers, which print them.
        CurveFitRoutines.ComputeStatisticsFromMatrix(FitType.FPT, DesignMatrix, FitType.FPT.CorrInv, Delta, JacobianRow, FitType.FPT.FixedBound, Hessian, Direction)
        BuildExpressionText()
        ProgressReporter.DoEvents()

        WriteReport()
        ProgressReporter.DoEvents()

        WriteMatrixSection()
        ProgressReporter.DoEvents()

        WriteHeader()
        ProgressReporter.DoEvents()

        ProcessObservations()
        ProgressReporter.DoEvents()

        ' Fit plot in original units, using BetaCopy and Offsets as its data. Record 34 supplies
        ' the plot settings and record 35 the interactive flag.
        If Status <> 0 Then
            ParmNo1 = 34
            FitType.FPT.FuncType = 1
            FitType.FPT.RoutineSet = 2
            FitType.GroupType = 1
            FitType.FPT.EditInteractive = CInt(ParamRecords(35).ParagraphValues(0))
            FitType.FPT.PlotSubType = ParamRecords(ParmNo1).PlotSubType
            FitType.FPT.NumRows = FitType.FPT.NumObs

            With FitType.FPT.Labels
                .X = FitType.FPT.LabX
                .Y = FitType.FPT.LabY
                .XVar = .X
                .YVar = .Y
                .T = .Y & StringTable.GetString(560752) & .X
                .G = StringTable.GetString(26420)
                .M = StringTable.GetString(567918) & FitType.FPT.Model
                .XVarDataType = CellWriter.GetDataType(ParamLow)
                .YVarDataType = CellWriter.GetDataType(LabelIndex)
            End With

            GroupUpdater.PlotFitResults(FitType, BetaCopy, Offsets, ParamRecords(ParmNo1).ParagraphValues(0), Panel)
        End If

        ProgressReporter.DoEvents()

        ' Same fit plot on the transformed scale, using Observed and Xs. The axis data types are
        ' kept only when the transformation is number 6 and are otherwise set to 0.
        If LeftMargin <> 0 Then
            FitType.FPT.FuncType = 2
            ParmNo2 = 68
            FitType.FPT.RoutineSet = 2
            FitType.GroupType = 1
            FitType.FPT.EditInteractive = CInt(ParamRecords(69).ParagraphValues(0))
            FitType.FPT.PlotSubType = ParamRecords(ParmNo2).PlotSubType
            FitType.FPT.NumRows = FitType.FPT.NumObs

            With FitType.FPT.Labels
                .X = FitType.FPT.LabTranX
                .Y = FitType.FPT.LabTranY
                .XVar = .X
                .YVar = .Y
                .T = .Y & StringTable.GetString(560752) & .X
                .G = StringTable.GetString(26420)
                .M = StringTable.GetString(567918) & FitType.FPT.Model
                .XVarDataType = If(FitType.FPT.XTransNo = 6, CellWriter.GetDataType(ParamLow), 0)
                .YVarDataType = If(FitType.FPT.YTransNo = 6, CellWriter.GetDataType(LabelIndex), 0)
            End With

            GroupUpdater.PlotFitResults(FitType, Observed, Xs, ParamRecords(ParmNo2).ParagraphValues(0), Panel)
        End If

        ProgressReporter.DoEvents()

        ' Scatter of BetaCopy against the negated PrevX. It uses record 38 for settings and record
        ' 39 for the interactive flag.
        If PlotColumns <> 0 Then
            ParmNo3 = 38
            sp.EditInteractive = CInt(ParamRecords(39).ParagraphValues(0))
            sp.VariableLabels = CInt(ParamRecords(52).ParagraphValues(0))
            sp.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            sp.Overlay = 0
            sp.PlotSubType = ParamRecords(ParmNo3).PlotSubType
            sp.ShowRadiusPct = ParamRecords(ParmNo3).ShowRadiusPct
            sp.ShowNoInt = ParamRecords(ParmNo3).ShowNoInt
            sp.ShowAlpha = ParamRecords(ParmNo3).ShowAlpha
            sp.NumGroups = 1
            ' NumGroups is 1, so GroupName holds indices 0 and 1, and only index 1 is filled
            ' below.
            ReDim sp.GroupName(sp.NumGroups)
            sp.NumRows = FitType.FPT.NumObs

            With sp.Labels
                .X = FitType.FPT.LabX
                .Y = StringTable.GetString(567891) & FitType.FPT.LabY
                .XVar = .X
                .YVar = .Y
                .M = StringTable.GetString(567918) & FitType.FPT.Model
                .T1 = ""
                .T2 = ""
                .G = ""
                .GV = ""
            End With
            sp.GroupName(1) = ""
            With sp.Labels
                .T = .Y & StringTable.GetString(560752) & .X
                .XVarDataType = CellWriter.GetDataType(ParamLow)
                .YVarDataType = DataTypes.DataKind.Number
            End With

            ' PlotData is sized for every observation, but only the first NumRows entries are
            ' filled; index 0 is left unused.
            ReDim PlotData(sp.NumRows)
            NumRows = 0
            ' Rows where either value equals -1.7E+308 are skipped, and the rest are packed
            ' together. With NumObs 5 and row 3 skipped, NumRows ends at 4 and PlotData(3).Row is
            ' 4, so Row keeps the original observation number.
            For row = 1 To FitType.FPT.NumObs
                If BetaCopy(row) <> -1.7E+308 Then
                    If PrevX(row) <> -1.7E+308 Then
                        NumRows = NumRows + 1
                        With PlotData(NumRows)
                            .X = BetaCopy(row)
                            .Y = -PrevX(row)
                            .Group = 1
                            .F = 1
                            .W = 1
                            .Row = row
                            .Text = row.ToString()
                        End With
                    End If
                End If
            Next
            ' NumRows is cut back to the packed count so the writer ignores the unused tail of
            ' PlotData.
            sp.NumRows = NumRows
            sp.OutMsg = StringTable.GetString(925969)

            PlotWriter2.WritePlot(sp, PlotData, FitType.FPT.NumPlots, FitType.WmfName, ParamRecords(ParmNo3).ParagraphValues(0), Panel)
        End If

        ProgressReporter.DoEvents()

        ' Transformed-scale counterpart of the scatter above: Observed against PrevY, with PrevY
        ' not negated, and settings from records 72 and 73.
        If LineCount <> 0 Then
            ParmNo4 = 72
            sp2.EditInteractive = CInt(ParamRecords(73).ParagraphValues(0))
            sp2.VariableLabels = CInt(ParamRecords(52).ParagraphValues(0))
            sp2.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            sp2.Overlay = 0
            sp2.PlotSubType = ParamRecords(ParmNo4).PlotSubType
            sp2.ShowRadiusPct = ParamRecords(ParmNo4).ShowRadiusPct
            sp2.ShowNoInt = ParamRecords(ParmNo4).ShowNoInt
            sp2.ShowAlpha = ParamRecords(ParmNo4).ShowAlpha
            sp2.NumGroups = 1
            ReDim sp2.GroupName(sp2.NumGroups)
            sp2.NumRows = FitType.FPT.NumObs

            With sp2.Labels
                .X = FitType.FPT.LabTranX
                .Y = StringTable.GetString(567891) & FitType.FPT.LabTranY
                .XVar = .X
                .YVar = .Y
                .M = StringTable.GetString(567918) & FitType.FPT.Model
                .T1 = ""
                .T2 = ""
                .G = ""
                .GV = ""
            End With
            sp2.GroupName(1) = ""
            With sp2.Labels
                .T = .Y & StringTable.GetString(560752) & .X
                .XVarDataType = If(FitType.FPT.XTransNo = 6, CellWriter.GetDataType(ParamLow), 0)
                .YVarDataType = DataTypes.DataKind.Number
            End With

            ' The same packing rule applies: icount counts only the rows where neither value is
            ' -1.7E+308.
            ReDim PlotData2(sp2.NumRows)
            icount = 0
            For row2 = 1 To FitType.FPT.NumObs
                If Observed(row2) <> -1.7E+308 Then
                    If PrevY(row2) <> -1.7E+308 Then
                        icount = icount + 1
                        PlotData2(icount).X = Observed(row2)
                        PlotData2(icount).Y = PrevY(row2)
                        PlotData2(icount).Group = 1
                        PlotData2(icount).F = 1
                        PlotData2(icount).W = 1
                        PlotData2(icount).Row = row2
                        PlotData2(icount).Text = row2.ToString()
                    End If
                End If
            Next
            sp2.NumRows = icount
            sp2.OutMsg = StringTable.GetString(926014)

            PlotWriter2.WritePlot(sp2, PlotData2, FitType.FPT.NumPlots, FitType.WmfName, ParamRecords(ParmNo4).ParagraphValues(0), Panel)
        End If

        ProgressReporter.DoEvents()

        ' Probability plot of the negated PrevX values. YVar is swapped to LabelIndex for the
        ' renderer's use and restored from PrintIndex afterwards.
        If Column2 <> 0 Then
            FitType.FPT.DataType = 1
            FitType.FPT.InSp.Offset = 60

            PrintIndex = FitType.FPT.YVar
            FitType.FPT.YVar = LabelIndex

            ReDim indx(FitType.FPT.NumObs)
            ' RankIndices fills indx with observation numbers in ranked order for PrevX.
            ArraySorter.RankIndices(FitType.FPT.NumObs, PrevX, indx)

            t = 0
            ReDim Diff(FitType.FPT.NumObs)
            For i = 1 To FitType.FPT.NumObs
                ' The ranks are read from last to first, and each value is negated. If indx lists
                ' PrevX in ascending order, the values -1, 2, 5 become Diff = -5, -2, 1, which is
                ' still ascending.
                index = indx(FitType.FPT.NumObs - i + 1)
                If (PrevX(index) <> -1.7E+308) Then
                    t = t + 1
                    Diff(t) = -PrevX(index)
                End If
            Next
            ' The plot is drawn only if at least one value is not the -1.7E+308 marker; t is the
            ' count of values kept.
            If t > 0 Then
                PlotRenderer.CreateProbPlot(ParamRecords(64), ParamRecords(65), Decimals, FitType.FPT.NumPlots, FitType.WmfName, t, Diff, Messages(FitType.FPT.rt1) & StringTable.GetString(50054) & FitType.FPT.LabY, Panel, 1, 0)
            End If
            FitType.FPT.YVar = PrintIndex
        End If

        ProgressReporter.DoEvents()

        ' Probability plot of PrevY. The ranks are taken in forward order with no negation, and
        ' YVar is not swapped.
        If PlotRows <> 0 Then
            FitType.FPT.DataType = 2
            FitType.FPT.InSp.Offset = 60

            ReDim indx2(FitType.FPT.NumObs)
            ArraySorter.RankIndices(FitType.FPT.NumObs, PrevY, indx2)

            t2 = 0
            ReDim Diff2(FitType.FPT.NumObs)
            For i2 = 1 To FitType.FPT.NumObs
                index2 = indx2(i2)
                If (PrevY(index2) <> -1.7E+308) Then
                    t2 = t2 + 1
                    Diff2(t2) = PrevY(index2)
                End If
            Next
            If t2 > 0 Then
                PlotRenderer.CreateProbPlot(ParamRecords(76), ParamRecords(77), Decimals, FitType.FPT.NumPlots, FitType.WmfName, t2, Diff2, Messages(FitType.FPT.rt1) & StringTable.GetString(50054) & FitType.FPT.LabTranY, Panel, 1, 0)
            End If
        End If

        ProgressReporter.DoEvents()

        ' The picture section is written only when the plot writers have recorded at least one
        ' plot in NumPlots.
        If FitType.FPT.NumPlots > 0 Then
            Report.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(FitType.FPT.NumPlots, Messages(17), 17, 18, 8, FitType.WmfName, SectionTotal, Messages, Rulers, Sections, Report)
        End If

        ProgressReporter.DoEvents()

        ' Reserves report sections for the SignificantCount items computed from records 83 to 86.
        ReportPrinter.ReserveSectionSlots(SignificantCount, SectionTotal, Sections, Messages)

        Panel.WriteProcSettingsReport(1, Report)

' Common exit: every path refreshes the page display and restores the default cursor here.
SkipIt:
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
' Runtime errors reset the cursor and show the fatal error. Resume SkipIt then clears the error
' state before the common exit.
BadStuff:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()
        Resume SkipIt
' Validation and helper failures show ErrorMessage in a message box, then leave through the common
' exit.
ShowMsg:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(ErrorMessage)
        GoTo SkipIt

    End Sub

#End Region


#End Region

End Class
End Namespace
