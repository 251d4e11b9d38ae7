' Reads analysis settings and variable lists from the panel's option cells into the shared
' _analysis state, builds the model's variable table, then fits and reports one regression for
' each response variable. Each fitting step reads and writes _analysis and signals failure through
' FormError, which is checked after every step and sends control to a message-box exit. Option
' flags recorded in _analysis.Oh are restored at the end, except when the run stops on a form
' error or only outputs the model string.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
Partial Friend NotInheritable Class RegressionReport2
    ''' <summary>
    ''' routineId is used only to pick the message texts loaded into _messageTexts; options and
    ''' panel are stored in fields so the rest of the class works on the same arrays and form.
    ''' </summary>
    Friend Sub BuildModel(ByRef routineId As Integer, ByRef options() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)

        Dim myRoutine As Integer = 286
        _optionItems = options
        _panelForm = panel
        ReportPrinter.InitializeRuler(_printTarget.TitleRuler)
        FitArrayHelper.ResetInput(_scatterInputB)
        FitArrayHelper.ResetInput(_scatterInputA)
        ' Section, header and footer arrays are re-created on each call, so results from a
        ' previous run do not carry over.
        ReDim _sectionList(1)
        FitArrayHelper.ResizeArray(3, _scatterPlots)
        ReDim _headerTexts(4)
        ReDim _footerTexts(4)
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ' From here on, any runtime error jumps to L1, which shows a fatal error and then resumes
        ' at L0 so the option restore still runs.
        On Error GoTo L1
        ValueTools.LoadMessages(routineId, _messageTexts)
        RowPredictor.ApplyRowFlags(_analysis, _optionItems)
        With _analysis
            .SSMaxVars = _
            CInt(MathHelper.ReadDouble(_optionItems(112).Value(0)))
            .ShowAOVD = CInt(_optionItems(288).Value(0))
            ' Codes 1 and 2 select SSType 1 and 2 with Hierarchical on, codes 3 and 4 select the
            ' same types with Hierarchical off, and any other value sets both to 0.
            Select Case _optionItems(111).Value(0)
                Case 1
                    .SSType = _
                    1
                    .Hierarchical = 1
                Case 2
                    .SSType = _
                    2
                    .Hierarchical = 1
                Case 3
                    .SSType = _
                    1
                    .Hierarchical = 0
                Case 4
                    .SSType = _
                    2
                    .Hierarchical = 0
                Case Else
                    .SSType = _
                    0
                    .Hierarchical = 0
            End Select
            ' Option 211 equal to 1 becomes format argument 0; any other value becomes 2. The same
            ' argument is used for every Fmt string below.
            _zeroIndex = CInt(_optionItems(211).Value(0))
            If _zeroIndex = 1 Then
                _zeroIndex = 0
            Else
                _zeroIndex = 2
            End If
            .FmtCorr = ValueFormatter.GetFormat(_optionItems(250).Value(0), _zeroIndex)
            .FmtMean = ValueFormatter.GetFormat(_optionItems(249).Value(0), _zeroIndex)
            .FmtBeta = ValueFormatter.GetFormat(_optionItems(251).Value(0), _zeroIndex)
            .FmtT = ValueFormatter.GetFormat(_optionItems(252).Value(0), _zeroIndex)
            .FmtPr = ValueFormatter.GetFormat(_optionItems(253).Value(0), _zeroIndex)
            .FmtMS = ValueFormatter.GetFormat(_optionItems(254).Value(0), _zeroIndex)
            .FmtY = ValueFormatter.GetFormat(_optionItems(259).Value(0), _zeroIndex)
            With .Rob
                .Active = 0
            End With
            With .CO
                .Active = 1
                ' Abs keeps the convergence threshold and the iteration cap non-negative even if
                ' the cell holds a negative number.
                .MinBetaChange = System.Math.Abs(MathHelper.ReadDouble(_optionItems(53).Value(0)))
                .MaxIters = CInt(System.Math.Abs(MathHelper.ReadDouble(_optionItems(54).Value(0))))
            End With
            .AlphaTests = MathHelper.ReadDouble(_optionItems(207).Value(0))
            .AlphaAssumptions = MathHelper.ReadDouble(_optionItems(100).Value(0))
            ' Percentages come from the alphas, e.g. AlphaTests 0.05 gives 95 for the confidence
            ' level and 5 for the test level.
            .ConfLevelStr = Format(100 * (1 - .AlphaTests), StringTable.GetString(896481))
            .AlphaTestsStr = Format(100 * .AlphaTests, StringTable.GetString(896481))
            .AlphaAssumptionsStr = Format(100 * .AlphaAssumptions, StringTable.GetString(896481))
            ' When the last two characters of a formatted percentage equal a given table string,
            ' it is reformatted with a second format string; the test-level and confidence strings
            ' are always switched together.
            If Right(.ConfLevelStr, 2) = StringTable.GetString(896490) Then
                .AlphaTestsStr = Format(100 * .AlphaTests, StringTable.GetString(896495))
                .ConfLevelStr = Format(100 * (1 - .AlphaTests), StringTable.GetString(896495))
            End If
            If Right(.AlphaAssumptionsStr, 2) = StringTable.GetString(896490) Then
                .AlphaAssumptionsStr = Format(100 * .AlphaAssumptions, StringTable.GetString(896495))
            End If
            With .BT
                .Active = 0
            End With
            .SkipChars = CInt(MathHelper.ReadDouble(_optionItems(248).Value(0)))
            _pageNumber = CInt(_optionItems(210).Value(0))
            ' A run needs at least one response variable; with none, FormError is set and control
            ' goes to L2.
            Call CellWriter.ReadVariables(_optionItems(204).Value(0), 0, 0, .NumYVars, .YVars)
            If .NumYVars < 1 Then
                .FormError = StringTable.GetString(1162778)
                GoTo L2
            End If
            Call CellWriter.ReadVariables(_optionItems(205).Value(0), 0, 0, .NumNXVars, .XVars)
            _sectionIndex = CInt(_optionItems(314).Value(0))
            _columnCount = CInt(_optionItems(315).Value(0))
            Call SpecParser.BuildFactors(_optionItems(247).Value(0), _sectionIndex, _columnCount, .NumCXVars, .CVars)
            .Mdl.NumXVars = .NumNXVars + .NumCXVars
            Dim args As Object() = New Object() {_optionItems(208).Value(0)}
            Dim copyBack As Boolean() = New Boolean() {True}
            ' The late-bound System.Math call receives the option 208 value by reference; copyBack
            ' lets any change it makes to the argument be written back to the cell.
            .Mdl.Intercept = CInt(1 - NewLateBinding.LateGet(Nothing, GetType(System.Math), StringTable.GetString(180515), args, Nothing, Nothing, copyBack))
            If copyBack(0) Then _optionItems(208).Value(0) = args(0)
            ' Numeric and category predictors together must number at least one.
            If .Mdl.NumXVars < 1 Then
                .FormError = StringTable.GetString(831706)
                GoTo L2
            End If
            .Mdl.NoInt = 0
            .NumFVars = 0
            'Assert NumFVars = 0 or 1
            .Mdl.Intercept = System.Math.Abs(1 - .Mdl.NoInt)
            .YPos = .NumNXVars + .NumCXVars + 1 'Position for Y Variable
            .NumVars = .NumNXVars + .NumCXVars + 1 + .NumFVars  'Total # Var
            'Expand the Model information to include all the variables by adding
            '.. to NumXVars the number of "Y " and "F" variables involved.  However,
            '.. the "FVars" are the unique numbers of frequency variables in FVars,
            '.. whereas we may have only one frequency variable but it can be
            '.. treated as FVars(1) or FVars(2) for any FOR loop.  So set NumFVars
            '.. to 0 or 1.
            '-----------------------------------
            If .NumFVars > 1 Then .NumFVars = 1
            .FreqPos = 0   'Keep for now
            ' Vars is laid out as numeric predictors first, then category predictors, then Y, then
            ' the optional frequency variable. Example: 2 numeric and 1 category give positions
            ' 1–2 numeric, 3 category and Y at YPos 4, with NumVars 4.
            ReDim .Mdl.Vars(.NumVars)
            _innerIndex = 0
            For _currentIndex = 1 To .NumNXVars
                _innerIndex = _innerIndex + 1
                ' Fixed records the role of each slot: 1 for numeric predictors and Y, 2 for
                ' category predictors, 4 for the frequency variable.
                .Mdl.Vars(_innerIndex) = .XVars(_currentIndex).Clone
                .Mdl.Vars(_innerIndex).Fixed = 1  'Fixed variable
            Next _currentIndex
            For _currentIndex = 1 To .NumCXVars
                _innerIndex = _innerIndex + 1
                .Mdl.Vars(_innerIndex) = .CVars(_currentIndex).Clone
                .Mdl.Vars(_innerIndex).Fixed = 2  'Incl. category variable
            Next _currentIndex
            _innerIndex = _innerIndex + 1
            .Mdl.Vars(_innerIndex) = .YVars(1).Clone
            .Mdl.Vars(_innerIndex).Fixed = 1
            If .NumFVars > 0 Then
                _innerIndex = _innerIndex + 1
                .Mdl.Vars(_innerIndex) = .FVars(1).Clone
                .Mdl.Vars(_innerIndex).Fixed = 4
            End If
            _maxLag = .Mdl.NumXVars + 1
            'Prepare for Category variables (# is .NumCXVars)
            '-----------------------------------------------------
            For _currentIndex = 1 To .NumCXVars
                ' Category predictors sit just after the numeric ones, at NumNXVars + 1 onward.
                CellWriter.InitCategoryFactor(.Mdl.Vars(.NumNXVars + _currentIndex))
            Next _currentIndex
            ' Index 0 of VLab gets a fixed table label; indices 1..NumVars get variable labels
            ' below.
            .Mdl.VLab = New String(.NumVars) {}
            .Mdl.VLab(0) = StringTable.GetString(387269)
            .Vt = New DataTypes.ValueType(.NumVars) {}
            .MaxColUsed = 0
            For _currentIndex = 1 To .NumVars
                .Mdl.VLab(_currentIndex) = ColumnWriter.FormatFactor(.Mdl.Vars(_currentIndex), _pageNumber, 0)
                .Vt(_currentIndex) = .Mdl.Vars(_currentIndex).Var.Clone
                If _currentIndex > .NumNXVars And _currentIndex <= .Mdl.NumXVars + .NumCXVars Then
                    .Vt(_currentIndex).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                End If
                ' MaxColUsed ends as the highest column number among all model variables; it is
                ' updated again for each Y in the loop below.
                If .MaxColUsed < .Mdl.Vars(_currentIndex).Var.VarNo Then .MaxColUsed = .Mdl.Vars(_currentIndex).Var.VarNo
            Next _currentIndex
            .Mdl.MaxOrder = CInt(_optionItems(243).Value(0))
            ' MaxOrder 0 to 4 builds a default model; any other value takes the model text from
            ' option 245 and the order from option 244.
            Select Case .Mdl.MaxOrder
                Case 0, 1, 2, 3, 4
                    Call ModelInitializer.BuildDefaultModel(.Mdl)
                Case Else
                    .Mdl.InModel = _optionItems(245).Value(0)
                    .Mdl.MaxOrder = _
                    CInt(MathHelper.ReadDouble(_optionItems(244).Value(0)))
            End Select
            Call LogLinearModelHelpers.ExpandModelString(.Mdl)
            If Len(.Mdl.FormError) > 0 Then .FormError = .Mdl.FormError : GoTo L2
            ' When option 246 is 1, only the expanded model text is written back to option 245 and
            ' the panel, and the method returns without fitting and without the restore at L0.
            If _optionItems(246).Value(0) = 1 Then  'output model
                _optionItems(245).Value(0) = .Mdl.OutModel
                Call TableBuilder.SetPanelText(245, .Mdl.OutModel, _panelForm)
                Cursor.Current = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If
            .NumRows.Total = _
            CellWriter.GetCount()
            Call ReportPrinter.ResetDocument(_printTarget)
            Call RegressionEngine2.LoadRulerTable(_rulers)
            ' Each pass swaps the next response variable into slot YPos and reuses the predictor
            ' layout built above.
            For _lineIndex = 1 To .NumYVars 'Repeat each of the regressions below
                '-------------------
                .YNum = _lineIndex
                ' An error string left from the previous pass is moved into FormError and cleared
                ' before stopping.
                If Len(.S.ErrStr) > 0 Then .FormError = .S.ErrStr : .S.ErrStr = "" : GoTo L2
                .Mdl.VLab(.YPos) = ColumnWriter.FormatFactor(.YVars(.YNum), _pageNumber, 0)
                .Mdl.Vars(.YPos) = .YVars(.YNum).Clone
                .Mdl.Vars(.YPos).Fixed = 1
                .Vt(.YPos) = .YVars(.YNum).Var.Clone
                If .MaxColUsed < .YVars(.YNum).Var.VarNo Then _
                .MaxColUsed = .YVars(.YNum).Var.VarNo
                .ZWarn = 0
                .Warning = ""
                With _panelForm
                    Call NoteWriter.AppendText(.RichTextBox_Notes, _messageTexts(143))
                End With
                ' The steps below run in a fixed order, each needing the state left by the one
                ' before; a FormError from any of them stops the run at L2.
                Call RegressionEngine2.LoadDataRows(_analysis, _panelForm)
                If Len(.FormError) > 0 Then GoTo L2
                Call ModelUtilities2.AssignFactorLabels(.Mdl.NoInt, .YPos, .NumNXVars, .Mdl)
                .FormError = .Mdl.FormError
                If Len(.FormError) > 0 Then GoTo L2
                Call ModelUtilities2.BuildContrastMatrices(.NumNXVars, .NumCXVars, .Mdl)
                .FormError = .Mdl.FormError
                If Len(.FormError) > 0 Then GoTo L2
                Call RegressionSolver.DropRedundantTerms(_analysis, _panelForm)
                If Len(.FormError) > 0 Then GoTo L2
                Call RowPredictor.FitCochraneOrcutt(_analysis, _panelForm)
                If Len(.FormError) > 0 Then GoTo L2
                Call RowPredictor.BuildCorrelationMatrix(_analysis, _panelForm)
                If Len(.FormError) > 0 Then GoTo L2
                Call RegressionEngine2.PrepareNormalEquations(_analysis, _panelForm)
                If .ErrorSpec = 0 Then
                    ' With fewer usable rows N than NAX1 only a message is shown and no solution
                    ' is computed; BuiltFlag and ErrorSpec then decide below whether plots and the
                    ' report are produced.
                    If .N < .NAX1 Then
                        MsgBox(ReportSettings.MessageTexts(447))
                    Else
                        Call RegressionSolver.BuildSubModel(_analysis, _subModel, _panelForm)
                        ' The sub-model gets its own clone of Mdl, so later changes to
                        ' _analysis.Mdl do not alter it.
                        _subModel.Mdl = .Mdl.Clone
                        Call RegressionSolver.CountSubModelCoefficients(_analysis, _subModel)
                        Call RegressionEngine2.SweepAndSolve(_analysis)
                        Call RegressionEngine2.ComputeFitStatistics(_analysis, _panelForm)
                        ' The intercept and its standard error are divided by 1 − Rho; Rho of 1 is
                        ' skipped because it would divide by zero. Example: Rho 0.6 and Beta(0)
                        ' 0.8 give 2.
                        If .CO.Rho <> 1 Then
                            .Mat.Beta(0) = .Mat.Beta(0) / (1 - .CO.Rho)
                            .Mat.SeBeta(0) = .Mat.SeBeta(0) / (1 - .CO.Rho)
                        End If
                    End If
                End If
                If Len(.FormError) > 0 Then GoTo L2
                With _panelForm
                    Call NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(897219))
                End With
                _sectionCount = 0
                ' Residuals, plots and the report section are produced only for a built model with
                ' no specification error.
                If .BuiltFlag = 1 And .ErrorSpec = 0 Then
                    Call RegressionEngine2.InitSpecification(_analysis, _messageTexts, _optionItems)
                    Call ComputeResiduals()
                    If Len(.FormError) > 0 Then GoTo L2
                    Call ProgressReporter.DoEvents()
                    If _optionItems(232).Value(0) <> 0 Then
                        Dim Txt = StringTable.GetString(897462) & _
                        .Mdl.VLab(.YPos)
                        Dim NNstr = StringTable.GetString(567891) & _
                        .Mdl.VLab(.YPos)
                        Call PlotRenderer.CreateHistogram("", _optionItems(21).Value(0), _
                        CInt(_optionItems(2).Value(0)), _optionItems(21).ItemCount, _
                        _sectionCount, _headerTexts, .NumNoMissResid, .A.Resid, Txt, NNstr, _
                        _panelForm)
                        Call ProgressReporter.DoEvents()
                    End If
                    If _optionItems(231).Value(0) <> 0 Then
                        Dim ResidStr = StringTable.GetString(567891) & _
                        .Mdl.VLab(.YPos)
                        Call PlotRenderer.CreateProbPlot(_optionItems(91), _optionItems(42), _pageNumber, _
                        _sectionCount, _headerTexts, .NumNoMissResid, .A.Resid, ResidStr, _panelForm, _
                        1, 0)
                    End If
                    If _optionItems(157).Value(0) <> 0 Then
                        ' These plots are made once per predictor, indexing predictors through
                        ' .i(1..NAX).
                        For _betaIndex = 1 To .NAX
                            Call BuildScatterPlot(.i(_betaIndex), 8, 101, _
                            62, 210)
                        Next _betaIndex
                    End If
                    If _optionItems(239).Value(0) <> 0 Then
                        Call BuildScatterPlot(0, _
                        1, 81, 162, 210)
                    End If
                    If _optionItems(235).Value(0) <> 0 Then
                        Call BuildScatterPlot(0, _
                        2, 121, 142, 210)
                    End If
                    If _optionItems(233).Value(0) <> 0 Then
                        Call BuildScatterPlot(0, _
                        4, 202, 333, 210)
                    End If
                    If _optionItems(234).Value(0) <> 0 Then
                        For _betaIndex = 1 To .NAX
                            Call BuildScatterPlot(.i(_betaIndex), 5, _
                            87, 88, 210)
                        Next _betaIndex
                    End If
                    Call ProgressReporter.DoEvents()
                    Call BuildReportHeader()
                    ' A page break is forced between responses but not after the last one, and the
                    ' page counter restarts for the next report.
                    If _lineIndex < .NumYVars Then
                        ReportSettings.PageLayout.PageBreakFlag = -1
                        Call ReportPrinter.InsertPageBreakIfNeeded(_printTarget)
                        ReportSettings.PageLayout.CurrentPage = 0
                        Call ProgressReporter.DoEvents()
                    End If
                End If
            Next _lineIndex
            ' After all responses, section slots are reserved and the settings report is written;
            ' control then falls through to L0.
            Call ReportPrinter.ReserveSectionSlots(_plotCount, _sectionNumber, _sectionList, _messageTexts)
            _panelForm.WriteProcSettingsReport(1, _printTarget)
        End With
L0:
        ' Option flags listed in Oh are restored here. A negative entry sets option |index| to 0,
        ' and a positive one sets that option to 1. This runs after success and after a fatal
        ' error, but not after a form error (L2). An entry not yet noted (a run stopped before
        ' they were) is 0 and has nothing to restore.
        For _currentIndex = 1 To _analysis.NOh
            _innerIndex = _analysis.Oh(_currentIndex)
            If _innerIndex < 0 Then
                _optionItems(System.Math.Abs(_innerIndex)).Value(0) = 0
            ElseIf _innerIndex > 0 Then
                _optionItems(_innerIndex).Value(0) = 1
            End If
        Next _currentIndex
        ' Runs on both the success and the fatal-error path, so the page display and cursor are
        ' always reset there.
        Call ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
        '
        'Handle errors
L1:     Cursor.Current = System.Windows.Forms.Cursors.Default
        ' Resume L0 clears the error state and continues at the restore loop, so a runtime error
        ' still restores the options.
        Call StringSplitter.ShowFatalError()
        Resume L0
' A form error ends the method here after its message, without the page refresh done at L0.
L2:     Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(_analysis.FormError)
    End Sub
End Class
End Namespace
