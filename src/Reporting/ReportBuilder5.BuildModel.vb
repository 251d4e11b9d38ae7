Imports FENBEFEN.Enums

Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder5

        ''' <summary>
        ''' The multiple regression run (procedures 157, 158, 159, 373 and 382): the panel's cells
        ''' read into the model and each response fitted as its twin ReportBuilder6.BuildModel does
        ''' it, then this class's residual diagnostics, plots and sections. Fmt(n) and FmtV(n), the
        ''' format and decimals of each kind of value the sections print, come from the format cell
        ''' ReportBuilder6 reads for that value (beta, correlation, mean, mean square, t, probability
        ''' or response).
        ''' </summary>
        Friend Sub BuildModel(ByRef procedureNumber As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            ' Index 0 is a placeholder. The loop below reads entries 1 to 14, so Fmt(k) and
            ' FmtV(k) both come from cell formatCells(k); for example, k 6 reads cell 254, the
            ' format used for sums of squares and mean squares in the ANOVA table.
            Dim formatCells() As Integer = {0, 251, 250, 250, 250, 249, 254, 252, 253, 249, 251, 259, 252, 252, 259}
            ' Plots as ReportBuilder6 draws them: switch cell, kind, option cell, edit cell, one a predictor.
            Dim plots(,) As Integer = {{157, 8, 273, 274, 1}, {239, 1, 284, 285, 0}, {235, 2, 341, 342, 0}, {236, 3, 295, 296, 0}, {233, 4, 303, 304, 0}, {234, 5, 108, 109, 1}, {237, 6, 357, 358, 1}, {238, 7, 24, 25, 1}}
            Dim labelChoice, y, k, p As Integer

            ' The array is stored by reference, so the later write to cells(245) is also seen
            ' through _dataRows.
            _dataRows = cells
            _panelForm = panel
            ReportPrinter.InitializeRuler(_header.TitleRuler)
            _sectionLists = New ReportTypes.SectionListType(1) {}
            _outputLabels = New String(4) {}
            Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            ' From here on, any runtime error jumps to L1. That handler shows the fatal error and
            ' resumes at L0, which restores the cursor and refreshes the page display.
            On Error GoTo L1
            ValueTools.LoadLabels(procedureNumber, _captions)
            ParseRowTable(_model, _dataRows)

            With _model
                .SSMaxVars = MathHelper.ReadDouble(cells(112).Values(0))
                ' Choices 1 to 4: SSType 1, 2, 1, 2, hierarchical for 1 and 2; others sequential.
                Select Case cells(111).Values(0)
                    Case 1, 2, 3, 4
                        ' Mod binds tighter than subtraction. So choice 1 gives 2 - 1 = 1, choice
                        ' 2 gives 2 - 0 = 2, choice 3 gives 1 and choice 4 gives 2.
                        .SSType = 2 - cells(111).Values(0) Mod 2
                        .Hierarchical = If(cells(111).Values(0) <= 2, 1, 0)
                End Select
                ' Both arrays run from 0 to 14, and slot 0 is never set.
                ReDim .Fmt(14), .FmtV(14)
                For k = 1 To 14
                    ' The second argument to GetFormat is 0 when cell 211 holds 1, and 2
                    ' otherwise.
                    .Fmt(k) = ValueFormatter.GetFormat(cells(formatCells(k)).Values(0), If(cells(211).Values(0) = 1, 0, 2))
                    ' Val takes the leading number of the cell's text, and CInt rounds it to whole
                    ' decimals.
                    .FmtV(k) = CInt(Val(cells(formatCells(k)).Values(0)))
                Next

                .Rob.Active = Math.Abs(cells(203).Values(0))
                ' Robust fitting is allowed only with sequential sums of squares (SSType 0),
                ' because the robust iterations run only in that branch below. Any other
                ' combination stops at L2 with a message.
                If .SSType <> 0 And .Rob.Active <> 0 Then .FormError = StringTable.GetString(1162665) : GoTo L2
                If .Rob.Active <> 0 Then
                    ' The choice maps in crossed order: choice 1 gives RType 2 with C from cell
                    ' 48, choice 2 gives RType 1 with C from cell 50, and any other choice gives
                    ' RType 0 with C from cell 44.
                    Select Case cells(43).Values(0)
                        Case 1 : .Rob.RType = 2 : .Rob.C = MathHelper.ReadDouble(cells(48).Values(0))
                        Case 2 : .Rob.RType = 1 : .Rob.C = MathHelper.ReadDouble(cells(50).Values(0))
                        Case Else : .Rob.RType = 0 : .Rob.C = MathHelper.ReadDouble(cells(44).Values(0))
                    End Select
                    .Rob.Cs = MathHelper.ReadDouble(cells(52).Values(0))
                    ' A zero or negative entry falls back to 0.6745.
                    If .Rob.Cs <= 0 Then .Rob.Cs = 0.6745
                    ' Abs makes negative entries for the weight cut and beta change count as their
                    ' positive size.
                    .Rob.WCut = Math.Abs(MathHelper.ReadDouble(cells(51).Values(0)))
                    .Rob.MinBetaChng = Math.Abs(MathHelper.ReadDouble(cells(45).Values(0)))
                    .Rob.MaxIters = CInt(MathHelper.ReadDouble(cells(46).Values(0)))
                End If

                .AlphaTests = MathHelper.ReadDouble(cells(207).Values(0))
                .AlphaAssumptions = MathHelper.ReadDouble(cells(100).Values(0))
                ' For example, AlphaTests 0.05 gives ConfLevel 0.95 and the texts "95" and "5" in
                ' the stored format.
                .ConfLevel = 1 - .AlphaTests
                .ConfLevelStr = Format(100 * (1 - .AlphaTests), StringTable.GetString(896481))
                .AlphaTestsStr = Format(100 * .AlphaTests, StringTable.GetString(896481))
                .AlphaAssumptionsStr = Format(100 * .AlphaAssumptions, StringTable.GetString(896481))
                ' When the confidence text ends in the stored two-character string, both the
                ' confidence and test texts are redone with a second stored format. The
                ' assumptions text is checked separately on the next line.
                If Right(.ConfLevelStr, 2) = StringTable.GetString(896490) Then
                    .AlphaTestsStr = Format(100 * .AlphaTests, StringTable.GetString(896495))
                    .ConfLevelStr = Format(100 * (1 - .AlphaTests), StringTable.GetString(896495))
                End If
                If Right(.AlphaAssumptionsStr, 2) = StringTable.GetString(896490) Then .AlphaAssumptionsStr = Format(100 * .AlphaAssumptions, StringTable.GetString(896495))

                ' Because Abs is applied, a cell value of -1 also passes the check against 1.
                .BT.Active = Math.Abs(cells(201).Values(0))
                If .BT.Active = 1 Then
                    ' Azero is the smaller of the global Epsilon and 1E-20.
                    .BT.Azero = Math.Min(ReportSettings.Epsilon, 0.00000000000000000001)
                    .BT.Nb = CInt(MathHelper.ReadDouble(cells(158).Values(0)))
                    .BT.Redos = CInt(MathHelper.ReadDouble(cells(159).Values(0)))
                    .BT.Percentiles = CInt(cells(137).Values(0) + 1)
                    .BT.CL_Type = CInt(cells(138).Values(0))
                    ' The alpha list in cell 160 is parsed into BT.Alpha, and the count it returns
                    ' is stored in NAlphas. WriteBootstrapLimits uses that count to size its
                    ' percentage array and its lines per entry.
                    .BT.NAlphas = StringSplitter.ParseNumberList(0, CStr(cells(160).Values(0)), .BT.Alpha, 0.5, 0.99999999)
                    ' Parsing the list can set FormError, which stops the run here.
                    If .FormError > "" Then GoTo L2
                End If
                .SkipChars = CInt(MathHelper.ReadDouble(cells(248).Values(0)))
                labelChoice = CInt(cells(210).Values(0))

                ' The model's variables: numeric predictors, categorical ones, the response at YPos,
                ' then the frequency variable, if any.
                CellWriter.ReadVariables(cells(204).Values(0), 0, 0, .NumYVars, .YVars)
                ' With no response variable, there is nothing to fit.
                If .NumYVars < 1 Then .FormError = StringTable.GetString(1162778) : GoTo L2
                CellWriter.ReadVariables(cells(205).Values(0), 0, 0, .NumNXVars, .XVars)
                SpecParser.BuildFactors(cells(247).Values(0), CInt(cells(314).Values(0)), CInt(cells(315).Values(0)), .NumCXVars, .CVars)
                .Mdl.NumXVars = .NumNXVars + .NumCXVars
                If .Mdl.NumXVars < 1 Then .FormError = StringTable.GetString(831706) : GoTo L2
                CellWriter.ReadVariables(cells(206).Values(0), 0, 0, .NumFVars, .FVars)
                ' Only the first frequency variable is kept, even if several are listed.
                .NumFVars = Math.Min(.NumFVars, 1)
                .Mdl.NoInt = CInt(cells(208).Values(0))
                ' With NoInt 0 this gives 1, and with NoInt 1 it gives |1 - 1| = 0.
                .Mdl.Intercept = Math.Abs(1 - .Mdl.NoInt)
                ' Worked layout: two numeric and one categorical predictor plus a frequency
                ' variable give NumXVars 3, YPos 4, NumVars 5 and FreqPos 5.
                .YPos = .Mdl.NumXVars + 1
                .NumVars = .YPos + .NumFVars
                If .NumFVars > 0 Then .FreqPos = .NumVars : .FreqColumn = .FVars(1).Var.VarNo
                ' All three arrays run from 0 to NumVars, and VLab(0) takes the intercept label
                ' below.
                ReDim .Mdl.Vars(.NumVars), .Mdl.VLab(.NumVars), .Vt(.NumVars)
                For k = 1 To .NumNXVars
                    .Mdl.Vars(k) = CType(.XVars(k).Clone(), Factors.FactorType)
                    ' The Fixed codes set here are 1 for numeric predictors and the response, 2
                    ' for categorical predictors and 4 for the frequency variable.
                    .Mdl.Vars(k).Fixed = 1
                Next
                For k = 1 To .NumCXVars
                    .Mdl.Vars(.NumNXVars + k) = CType(.CVars(k).Clone(), Factors.FactorType)
                    .Mdl.Vars(.NumNXVars + k).Fixed = 2
                    CellWriter.PrepareFactor(.Mdl.Vars(.NumNXVars + k))
                Next
                .Mdl.Vars(.YPos) = CType(.YVars(1).Clone(), Factors.FactorType)
                .Mdl.Vars(.YPos).Fixed = 1
                If .NumFVars > 0 Then
                    .Mdl.Vars(.FreqPos) = CType(.FVars(1).Clone(), Factors.FactorType)
                    .Mdl.Vars(.FreqPos).Fixed = 4
                End If
                .Mdl.VLab(0) = StringTable.GetString(387269)
                For k = 1 To .NumVars
                    .Mdl.VLab(k) = ColumnWriter.FormatFactor(.Mdl.Vars(k), labelChoice, 0)
                    .Vt(k) = CType(.Mdl.Vars(k).Var.Clone(), DataTypes.ValueType)
                    ' Positions NumNXVars + 1 to NumXVars are the categorical predictors, so only
                    ' they get the text-or-numeric type.
                    If k > .NumNXVars And k <= .Mdl.NumXVars Then .Vt(k).InternalType = _InternalType.TextOrNumeric
                    .MaxColUsed = Math.Max(.MaxColUsed, .Mdl.Vars(k).Var.VarNo)
                Next

                ' Orders 0 to 4 get the default model; any other takes the model text of cell 245.
                .Mdl.MaxOrder = CInt(cells(243).Values(0))
                If .Mdl.MaxOrder >= 0 And .Mdl.MaxOrder <= 4 Then
                    ModelInitializer.BuildDefaultModel(.Mdl)
                Else
                    .Mdl.InModel = cells(245).Values(0)
                    ' In this branch, MaxOrder is overwritten with the number in cell 244.
                    .Mdl.MaxOrder = MathHelper.ReadDouble(cells(244).Values(0))
                End If
                ' Expansion can set Mdl.FormError, which is checked right after.
                LogLinearModelHelpers.ExpandModelString(.Mdl)
                If Len(.Mdl.FormError) > 0 Then .FormError = .Mdl.FormError : GoTo L2
                ' Cell 246 asks only for the expanded model, written back to the panel.
                If cells(246).Values(0) = 1 Then
                    cells(245).Values(0) = .Mdl.OutModel
                    TableBuilder.SetPanelText(245, .Mdl.OutModel, _panelForm)
                    Cursor.Current = Cursors.Default
                    ' This exit comes before any data is read or the document is reset, so no
                    ' report is produced.
                    Exit Sub
                End If

                .NumRows.Total = CellWriter.GetCount()
                ' The document is reset once, before the response loop, so every response's
                ' sections go into one document.
                ReportPrinter.ResetDocument(_header)
                RegressionEngine2.LoadRulerTable(_rulers)

                ' Only the YPos slot changes per response: its label, factor and value type. The
                ' predictors and model terms built above are reused.
                For y = 1 To .NumYVars
                    .YNum = y
                    .Mdl.VLab(.YPos) = ColumnWriter.FormatFactor(.YVars(y), labelChoice, 0)
                    .Mdl.Vars(.YPos) = CType(.YVars(y).Clone(), Factors.FactorType)
                    .Vt(.YPos) = CType(.YVars(y).Var.Clone(), DataTypes.ValueType)
                    .MaxColUsed = Math.Max(.MaxColUsed, .YVars(y).Var.VarNo)
                    ' Warnings are cleared so one response's warnings do not carry into the next.
                    .ZWarn = 0
                    .Warning = ""
                    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(143))

                    ' Rows are loaded again for each response, because the response column at YPos
                    ' changes.
                    RegressionEngine2.LoadDataRows(_model, _panelForm)
                    If Len(.FormError) > 0 Or Len(.Mdl.FormError) > 0 Then GoTo L2
                    ModelUtilities2.AssignFactorLabels(.Mdl.NoInt, .YPos, .NumNXVars, .Mdl)
                    If Len(.Mdl.FormError) = 0 Then ModelUtilities2.BuildContrastMatrices(.NumNXVars, .NumCXVars, .Mdl)
                    If Len(.Mdl.FormError) > 0 Then GoTo L2
                    RegressionSolver.DropRedundantTerms(_model, _panelForm)
                    If Len(.FormError) > 0 Then GoTo L2

                    If .SSType = 0 Then
                        ' Sequential sums of squares; the robust iterations run only here.
                        If .Rob.Active <> 0 Then RegressionEngine2.RunRobustIterations(_model, _panelForm)
                        RegressionEngine2.InitializeWorkspace(_model, _panelForm)
                        If Len(.FormError) = 0 Then RegressionEngine2.BuildCorrelations(_model, _panelForm)
                        If Len(.FormError) > 0 Then GoTo L2
                        RegressionEngine2.PrepareNormalEquations(_model, _panelForm)
                        ' With no error specification and fewer cases than NAX1, a message is
                        ' shown and the fitting steps are skipped, but the loop still goes on.
                        If .ErrorSpec = 0 And .N < .NAX1 Then
                            MsgBox(ReportSettings.MessageTexts(447))
                        ElseIf .ErrorSpec = 0 Then
                            RegressionSolver.FitSubModel(_model, _subModel, _panelForm)
                            ' The submodel gets a clone of the full model after FitSubModel, and
                            ' its coefficients are counted from that clone.
                            _subModel.Mdl = CType(.Mdl.Clone(), CategoryModels.MdlModelType)
                            RegressionSolver.CountSubModelCoefficients(_model, _subModel)
                            RegressionEngine2.SweepAndSolve(_model)
                            RegressionEngine2.ComputeFitStatistics(_model, _panelForm)
                        End If
                    Else
                        ' Hierarchical selection of the terms, fitted on the selected submodel.
                        RegressionSolver.RunStepwiseSelection(_model, _subModel, _panelForm)
                        If Len(.FormError) > 0 Then GoTo L2
                        If .ErrorSpec = 0 And .N < _subModel.NumActiveXs Then
                            MsgBox(ReportSettings.MessageTexts(447))
                        ElseIf .ErrorSpec = 0 Then
                            ' The two SwapModelTerms calls bracket FitSubModel. SweepAndSolve and
                            ' ComputeFitStatistics then run on _model after the second call.
                            RegressionSolver.SwapModelTerms(_model, _subModel)
                            RegressionSolver.FitSubModel(_model, _subModel, _panelForm)
                            RegressionSolver.SwapModelTerms(_model, _subModel)
                            RegressionEngine2.SweepAndSolve(_model)
                            RegressionEngine2.ComputeFitStatistics(_model, _panelForm)
                        End If
                    End If
                    If Len(.FormError) > 0 Then GoTo L2
                    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(897219))

                    ' Diagnostics, plots and sections are produced only for a built model with
                    ' ErrorSpec 0.
                    If .BuiltFlag = 1 And .ErrorSpec = 0 Then
                        RegressionEngine2.InitSpecification(_model, _captions, _dataRows)
                        ComputeDiagnostics()
                        If Len(.FormError) > 0 Then GoTo L2
                        ' _lastColumn restarts at 0 for each response before the histogram,
                        ' probability plot and other plots use it.
                        _lastColumn = 0
                        If cells(232).Values(0) <> 0 Then PlotRenderer.CreateHistogram("", cells(84).Values(0), cells(85).Values(0), cells(84).SelectedIndex, _lastColumn, _outputLabels, .NumNoMissResid, .A.Resid, StringTable.GetString(897462) & .Mdl.VLab(.YPos), StringTable.GetString(567891) & .Mdl.VLab(.YPos), _panelForm)
                        If cells(231).Values(0) <> 0 Then PlotRenderer.CreateProbPlot(cells(88), cells(89), labelChoice, _lastColumn, _outputLabels, .NumNoMissResid, .A.Resid, StringTable.GetString(567891) & .Mdl.VLab(.YPos), _panelForm, 1, 0)
                        For p = 0 To plots.GetUpperBound(0)
                            If cells(plots(p, 0)).Values(0) <> 0 Then
                                ' When the row's last column is 1, there is one plot per
                                ' predictor, passed through .i(k); for example, NAX 3 gives three
                                ' plots. Otherwise there is one plot with index 0.
                                For k = 1 To If(plots(p, 4) = 1, .NAX, 1)
                                    BuildPlotOutput(If(plots(p, 4) = 1, .i(k), 0), plots(p, 1), plots(p, 2), plots(p, 3), 210)
                                Next
                            End If
                        Next
                        PopulatePanelText()
                        ' The robust extras run only when robust fitting is on and their own
                        ' switch cells are set.
                        If .Rob.Active <> 0 And cells(116).Values(0) <> 0 Then BuildSecondReport()
                        If .Rob.Active <> 0 And cells(119).Values(0) <> 0 Then FillRobustnessTable()
                        ' Each further response starts on a new page.
                        If y < .NumYVars Then
                            ' CurrentPage is reset after the forced break, so the page-fit checks
                            ' for the next response start from an empty page.
                            ReportSettings.PageLayout.PageBreakFlag = -1
                            ReportPrinter.InsertPageBreakIfNeeded(_header)
                            ReportSettings.PageLayout.CurrentPage = 0
                        End If
                        ProgressReporter.DoEvents()
                    End If
                Next
            End With

            ' This runs once, after all responses are written.
            ReportPrinter.ReserveSectionSlots(_endIndex, _sectionCount, _sectionLists, _captions)
            _panelForm.WriteProcSettingsReport(1, _header)

' This shared exit is reached either after a normal finish or by Resume from L1.
L0:
            ReportPrinter.RefreshPageDisplay(True)
            Cursor.Current = Cursors.Default
            Exit Sub
L1:
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ' Resume clears the error state and continues at L0.
            Resume L0
' Form errors land here, and the most specific message wins: the model's FormError first, then the
' model-term FormError, then a general text. This path ends without the page refresh at L0.
L2:
            Cursor.Current = Cursors.Default
            If Len(_model.FormError) > 0 Then
                MsgBox(_model.FormError)
            ElseIf Len(_model.Mdl.FormError) > 0 Then
                MsgBox(_model.Mdl.FormError)
            Else
                MsgBox(StringTable.GetString(897720))
            End If
        End Sub

    End Class
End Namespace
