Imports FENBEFEN.Enums
Namespace Reporting
    Partial Friend NotInheritable Class BoxPlotDataBuilder

        ''' <summary>
        ''' Procedures 427 (GLM of fixed factors), 429 (one-way analysis of covariance) and 430
        ''' (two-group analysis of covariance): the panel's response (cell 204), covariates (205),
        ''' factors (247), frequency variable (206) and model (243 the terms, as the panel's model field
        ''' 30 shows them; 208 no intercept) fitted by the regression engine as its
        ''' multiple-regression twin (ReportBuilder5.BuildModel) fits them; the fitted model is
        ''' the one the term report reads (AltModel); then the residuals (ComputeResidualStatistics)
        ''' and the report sections the panel's switches choose (ComposePage).
        ''' </summary>
        Friend Sub BuildModel(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            ' Maps format slot k (1 to 14) to the cell holding its format. Slot 0 is never read,
            ' and several slots share a cell, e.g. slots 2 to 4 all read cell 250.
            Dim formatCells() As Integer = {0, 251, 250, 250, 250, 249, 254, 252, 253, 249, 251, 259, 252, 252, 259}
            Dim labelChoice, y, k As Integer
            ' These are stored in fields so other members of the class, such as BuildBoxPlotData
            ' reading Parameters(274) and _panel, can use them.
            Parameters = cells
            _panel = panel
            _reportKind = procedureId
            ReportPrinter.InitializeRuler(_document.TitleRuler)
            _sections = New ReportTypes.SectionListType(1) {}
            Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            ' Any runtime error jumps to L1. L1 restores the cursor, reports the error and resumes
            ' at L0, which refreshes the page display.
            On Error GoTo L1
            ValueTools.LoadLabels(procedureId, GroupNames)
            With _options
                ReDim .Fmt(14), .FmtV(14)
                For k = 1 To 14
                    ' The second argument is 0 when cell 211 holds 1, and 2 otherwise.
                    .Fmt(k) = ValueFormatter.GetFormat(cells(formatCells(k)).Values(0), If(cells(211).Values(0) = 1, 0, 2))
                    .FmtV(k) = CInt(Val(cells(formatCells(k)).Values(0)))
                Next
                .AlphaTests = MathHelper.ReadDouble(cells(207).Values(0))
                .AlphaAssumptions = MathHelper.ReadDouble(cells(100).Values(0))
                ' The confidence level is the complement of the test alpha: 0.05 gives 0.95, shown
                ' as 100 times that value.
                .ConfLevel = 1 - .AlphaTests
                .ConfLevelStr = Format(100 * (1 - .AlphaTests), StringTable.GetString(896481))
                .AlphaTestsStr = Format(100 * .AlphaTests, StringTable.GetString(896481))
                .AlphaAssumptionsStr = Format(100 * .AlphaAssumptions, StringTable.GetString(896481))
                labelChoice = CInt(cells(210).Values(0))
                CellWriter.ReadVariables(cells(204).Values(0), 0, 0, .NumYVars, .YVars)
                ' At least one response is required. Jumping to L2 shows FormError and skips the
                ' settings report.
                If .NumYVars < 1 Then .FormError = StringTable.GetString(1162778) : GoTo L2
                CellWriter.ReadVariables(cells(205).Values(0), 0, 0, .NumNXVars, .XVars)
                SpecParser.BuildFactors(cells(247).Values(0), CInt(cells(314).Values(0)), CInt(cells(315).Values(0)), .NumCXVars, .CVars)
                .Mdl.NumXVars = .NumNXVars + .NumCXVars
                ' Covariates and factors together make up the X variables, and there must be at
                ' least one of either.
                If .Mdl.NumXVars < 1 Then .FormError = StringTable.GetString(831706) : GoTo L2
                CellWriter.ReadVariables(cells(206).Values(0), 0, 0, .NumFVars, .FVars)
                ' Only the first frequency variable is kept, so NumFVars ends as 0 or 1.
                .NumFVars = Math.Min(.NumFVars, 1)
                .Mdl.NoInt = CInt(cells(208).Values(0))
                ' Intercept is 1 when NoInt is 0, and 0 when NoInt is 1.
                .Mdl.Intercept = Math.Abs(1 - .Mdl.NoInt)
                .YPos = .Mdl.NumXVars + 1
                ' The slot layout is covariates first, then factors, then the response at YPos,
                ' then the frequency variable last. For example, 2 covariates, 1 factor and a
                ' frequency variable put the response at 4 and the frequency at 5.
                .NumVars = .YPos + .NumFVars
                If .NumFVars > 0 Then .FreqPos = .NumVars : .FreqColumn = .FVars(1).Var.VarNo
                ReDim .Mdl.Vars(.NumVars), .Mdl.VLab(.NumVars), .Vt(.NumVars)
                For k = 1 To .NumNXVars
                    .Mdl.Vars(k) = CType(.XVars(k).Clone(), Factors.FactorType)
                    .Mdl.Vars(k).Fixed = 1
                Next
                For k = 1 To .NumCXVars
                    .Mdl.Vars(.NumNXVars + k) = CType(.CVars(k).Clone(), Factors.FactorType)
                    ' Fixed marks each slot's role: 1 for covariates and the response, 2 for
                    ' factors, 4 for the frequency variable.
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
                    ' Only the factor slots (after the covariates, up to NumXVars) are read as
                    ' text or numeric.
                    If k > .NumNXVars And k <= .Mdl.NumXVars Then .Vt(k).InternalType = _InternalType.TextOrNumeric
                    .MaxColUsed = Math.Max(.MaxColUsed, .Mdl.Vars(k).Var.VarNo)
                Next
                ' The terms as the panel's model field shows them (ModelBuilder2.SetupModelFromRows):
                ' 0-3 interactions up to two to four factors less one (0 main effects), 4 all, 5
                ' the model typed in cell 245 up to the order in 244.
                .Mdl.MaxOrder = Choose(CInt(cells(243).Values(0)) + 1, 1, 2, 3, 4, 0, 5)
                ' Values 0 to 4 of cell 243 give orders 1, 2, 3, 4 and 0, which all go to the
                ' default builder. Only value 5 takes the typed model, and its order then comes
                ' from cell 244 instead.
                If .Mdl.MaxOrder <= 4 Then
                    ModelInitializer.BuildDefaultModel(.Mdl)
                Else
                    .Mdl.InModel = CStr(cells(245).Values(0))
                    .Mdl.MaxOrder = CInt(MathHelper.ReadDouble(cells(244).Values(0)))
                End If
                ' Expansion errors are reported through Mdl.FormError, which L2 shows when
                ' FormError is empty.
                LogLinearModelHelpers.ExpandModelString(.Mdl)
                If Len(.Mdl.FormError) > 0 Then .FormError = .Mdl.FormError : GoTo L2
                .NumRows.Total = CellWriter.GetCount()
                ReportPrinter.ResetDocument(_document)
                RegressionEngine2.LoadRulerTable(_rulers)
                ' Each response refits the whole model. Its variable replaces the YPos slot while
                ' the X slots and the expanded terms carry over.
                For y = 1 To .NumYVars
                    .YNum = y
                    .Mdl.VLab(.YPos) = ColumnWriter.FormatFactor(.YVars(y), labelChoice, 0)
                    .Mdl.Vars(.YPos) = CType(.YVars(y).Clone(), Factors.FactorType)
                    .Vt(.YPos) = CType(.YVars(y).Var.Clone(), DataTypes.ValueType)
                    .MaxColUsed = Math.Max(.MaxColUsed, .YVars(y).Var.VarNo)
                    ' Warnings are reset so one response's messages do not appear in the next
                    ' report.
                    .ZWarn = 0
                    .Warning = ""
                    RegressionEngine2.LoadDataRows(_options, _panel)
                    If Len(.FormError) > 0 Or Len(.Mdl.FormError) > 0 Then GoTo L2
                    ModelUtilities2.AssignFactorLabels(.Mdl.NoInt, .YPos, .NumNXVars, .Mdl)
                    ' Contrast matrices are built only when label assignment raised no model
                    ' error.
                    If Len(.Mdl.FormError) = 0 Then ModelUtilities2.BuildContrastMatrices(.NumNXVars, .NumCXVars, .Mdl)
                    If Len(.Mdl.FormError) > 0 Then GoTo L2
                    RegressionSolver.DropRedundantTerms(_options, _panel)
                    If Len(.FormError) > 0 Then GoTo L2
                    RegressionEngine2.InitializeWorkspace(_options, _panel)
                    If Len(.FormError) = 0 Then RegressionEngine2.BuildCorrelations(_options, _panel)
                    If Len(.FormError) > 0 Then GoTo L2
                    RegressionEngine2.PrepareNormalEquations(_options, _panel)
                    ' With too few rows, the message is shown but the loop goes on. The later
                    ' BuiltFlag test decides whether this response is reported.
                    If .ErrorSpec = 0 And .N < .NAX1 Then
                        MsgBox(ReportSettings.MessageTexts(447))
                    ElseIf .ErrorSpec = 0 Then
                        RegressionSolver.FitSubModel(_options, SubModel, _panel)
                        ' SubModel takes a clone of the model after FitSubModel, so later changes
                        ' to .Mdl do not reach it.
                        SubModel.Mdl = CType(.Mdl.Clone(), CategoryModels.MdlModelType)
                        RegressionSolver.CountSubModelCoefficients(_options, SubModel)
                        RegressionEngine2.SweepAndSolve(_options)
                        RegressionEngine2.ComputeFitStatistics(_options, _panel)
                    End If
                    If Len(.FormError) > 0 Then GoTo L2
                    If .BuiltFlag = 1 And .ErrorSpec = 0 Then
                        RegressionEngine2.InitSpecification(_options, GroupNames, Parameters)
                        ComputeResidualStatistics()
                        If Len(.FormError) > 0 Then GoTo L2
                        ' AltModel is set from the current options before ComposePage builds the
                        ' sections.
                        AltModel = _options
                        ComposePage()
                        ' A page break goes between responses but not after the last one.
                        If y < .NumYVars Then
                            ReportSettings.PageLayout.PageBreakFlag = -1
                            ReportPrinter.InsertPageBreakIfNeeded(_document)
                            ReportSettings.PageLayout.CurrentPage = 0
                        End If
                        ProgressReporter.DoEvents()
                    End If
                Next
            End With
            ' The settings report is written only when the loop finishes. Both error paths bypass
            ' it.
            _panel.WriteProcSettingsReport(1, _document)
L0:
            ReportPrinter.RefreshPageDisplay(True)
            Cursor.Current = Cursors.Default
            Exit Sub
L1:
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            Resume L0
L2:
            Cursor.Current = Cursors.Default
            ' Shows the options' FormError if one is set, otherwise the model's FormError.
            MsgBox(If(Len(_options.FormError) > 0, _options.FormError, _options.Mdl.FormError))
        End Sub

    End Class
End Namespace
