' Turns the option values stored in the cell array into a regression setup, then fits and reports
' one analysis for each Y variable. Options are read first: sum-of-squares type, robust
' estimation, alphas, bootstrapping, variables and model order. Each Y is then loaded, fitted by
' either the sequential or the stepwise path, and, if the fit was built, given residual
' diagnostics, plots and a title. All working state lives in class fields such as
' _regressionModel, _mrSubModel and _dataBlocks, which the other members of this partial class
' (RunResidualDiagnostics, BuildInfluencePlot, BuildTitle) read. Checked errors jump to L2, which
' shows a message, while runtime errors go through L1 to L0, which restores the options noted in
' Oh.
Imports FENBEFEN.Enums

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder6
    ''' <summary>
    ''' Because arrays are reference types, cells is shared with the caller, so the writes to slot
    ''' 245 and the restore loop at L0 change the caller's own option values.
    ''' </summary>
    Friend Sub BuildModel(ByRef procedureNumber As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim plotTitle As String
        Dim plotSubtitle As String
        Dim probPlotTitle As String

        ' _dataBlocks is indexed by fixed slot numbers, and only element 0 of each slot's Values
        ' is read, except for SelectedIndex at the histogram call.
        _dataBlocks = cells
        _panel = panel
        ReportPrinter.InitializeRuler(_header.TitleRuler)

        ' Redim , choices
        _sectionList = New ReportTypes.SectionListType(1) {}
        ' Fresh arrays with indices 0 to 4 are made on every call, so no labels or categories
        ' carry over from a previous run.
        _labels = New String(4) {}
        _categories = New String(4) {}

        'Get set up
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ' Only statements after this line are trapped; from here on an unexpected error goes to
        ' L1, which resumes at L0 so the noted options are still restored.
        On Error GoTo L1
        ' _labels2 is filled here and used later for the progress note (index 143), for
        ' InitSpecification and for the table of contents.
        ValueTools.LoadLabels(procedureNumber, _labels2)


        'Reset the variables to their default values.
        RowPredictor.LoadRowFlags(_regressionModel, _dataBlocks)

        'Maximum variables to store data for
        _regressionModel.SSMaxVars = MathHelper.ReadDouble(_dataBlocks(112).Values(0))

        'Should AOVD be shown?
        _regressionModel.ShowAOVD = CInt(_dataBlocks(288).Values(0))

        'Type of sum of squares
        Select Case _dataBlocks(111).Values(0)
            ' Slot 111 maps 1 to SSType 1 hierarchical, 2 to SSType 2 hierarchical, 3 to SSType 1
            ' flat and 4 to SSType 2 flat; any other value gives SSType 0, which selects the
            ' sequential path in the Y loop.
            Case 1
                _regressionModel.SSType = 1
                _regressionModel.Hierarchical = 1
            Case 2
                _regressionModel.SSType = 2
                _regressionModel.Hierarchical = 1
            Case 3
                _regressionModel.SSType = 1
                _regressionModel.Hierarchical = 0
            Case 4
                _regressionModel.SSType = 2
                _regressionModel.Hierarchical = 0
            Case Else
                _regressionModel.SSType = 0
                _regressionModel.Hierarchical = 0
        End Select

        ' A slot value of 1 gives format index 0; any other value, including 0, gives index 2, and
        ' that index is the default for all seven formats below.
        _defaultIndex = CInt(_dataBlocks(211).Values(0))
        If _defaultIndex = 1 Then
            _defaultIndex = 0
        Else
            _defaultIndex = 2
        End If
        With _regressionModel
            .FmtCorr = ValueFormatter.GetFormat(_dataBlocks(250).Values(0), _defaultIndex)
            .FmtMean = ValueFormatter.GetFormat(_dataBlocks(249).Values(0), _defaultIndex)
            .FmtBeta = ValueFormatter.GetFormat(_dataBlocks(251).Values(0), _defaultIndex)
            .FmtT = ValueFormatter.GetFormat(_dataBlocks(252).Values(0), _defaultIndex)
            .FmtPr = ValueFormatter.GetFormat(_dataBlocks(253).Values(0), _defaultIndex)
            .FmtMS = ValueFormatter.GetFormat(_dataBlocks(254).Values(0), _defaultIndex)
            .FmtY = ValueFormatter.GetFormat(_dataBlocks(259).Values(0), _defaultIndex)
        End With

        'Robust Estimation Options
        _regressionModel.Rob.Active = Math.Abs(_dataBlocks(203).Values(0))


        'Let's do some checks
        If _regressionModel.SSType <> 0 And _regressionModel.Rob.Active <> 0 Then
            ' Robust estimation is accepted only with SSType 0, so any of the four hierarchical or
            ' flat choices combined with a non-zero robust flag stops here. Math.Abs above turns a
            ' stored -1 into 1.
            _regressionModel.FormError = StringTable.GetString(1162665)
            GoTo L2
        End If

        ' The robust settings are read only when robust estimation is on; otherwise the Rob fields
        ' keep whatever LoadRowFlags or earlier runs left.
        If _regressionModel.Rob.Active <> 0 Then
            'Robust Options
            Select Case _dataBlocks(43).Values(0)
                ' Slot 43 picks the robust type and where its tuning constant comes from: 0 gives
                ' RType 0 from slot 44, 1 gives RType 2 from slot 48, 2 gives RType 1 from slot
                ' 50, and anything else falls back to the first case.
                Case 0
                    _regressionModel.Rob.RType = 0
                    _regressionModel.Rob.C = MathHelper.ReadDouble(_dataBlocks(44).Values(0))
                Case 1
                    _regressionModel.Rob.RType = 2
                    _regressionModel.Rob.C = MathHelper.ReadDouble(_dataBlocks(48).Values(0))
                Case 2
                    _regressionModel.Rob.RType = 1
                    _regressionModel.Rob.C = MathHelper.ReadDouble(_dataBlocks(50).Values(0))
                Case Else
                    _regressionModel.Rob.RType = 0
                    _regressionModel.Rob.C = MathHelper.ReadDouble(_dataBlocks(44).Values(0))
            End Select
            _regressionModel.Rob.Cs = MathHelper.ReadDouble(_dataBlocks(52).Values(0))
            ' A zero or negative entry is replaced by 0.6745, so Cs is always positive after this
            ' line.
            If _regressionModel.Rob.Cs <= 0 Then _regressionModel.Rob.Cs = 0.6745
            ' Abs makes a negative entry act as its magnitude, so -0.1 is used as 0.1.
            _regressionModel.Rob.WCut = System.Math.Abs(MathHelper.ReadDouble(_dataBlocks(51).Values(0)))
            _regressionModel.Rob.MinBetaChng = System.Math.Abs(MathHelper.ReadDouble(_dataBlocks(45).Values(0)))
            ' CInt rounds halves to even, so an entry of 2.5 gives 2 iterations and 3.5 gives 4.
            _regressionModel.Rob.MaxIters = CInt(MathHelper.ReadDouble(_dataBlocks(46).Values(0)))
        End If


        'What are alpha, 1-alpha, and their labels?
        _regressionModel.AlphaTests = MathHelper.ReadDouble(_dataBlocks(207).Values(0))
        _regressionModel.AlphaAssumptions = MathHelper.ReadDouble(_dataBlocks(100).Values(0))
        ' For example, an AlphaTests of 0.05 gives a ConfLevel of 0.95, and the strings below
        ' format 95 and 5.
        _regressionModel.ConfLevel = 1 - _regressionModel.AlphaTests

        ' All three percent strings are first built with one table format; the checks below
        ' rebuild them with a second format when their last two characters equal a given table
        ' string.
        _regressionModel.ConfLevelStr = Format(100 * (1 - _regressionModel.AlphaTests), StringTable.GetString(896481))
        _regressionModel.AlphaTestsStr = Format(100 * _regressionModel.AlphaTests, StringTable.GetString(896481))
        _regressionModel.AlphaAssumptionsStr = Format(100 * _regressionModel.AlphaAssumptions, StringTable.GetString(896481))
        ' The confidence and test-alpha strings are switched together, because both derive from
        ' AlphaTests; the assumptions string is checked on its own below.
        If Right(_regressionModel.ConfLevelStr, 2) = StringTable.GetString(896490) Then
            _regressionModel.AlphaTestsStr = Format(100 * _regressionModel.AlphaTests, StringTable.GetString(896495))
            _regressionModel.ConfLevelStr = Format(100 * (1 - _regressionModel.AlphaTests), StringTable.GetString(896495))
        End If
        If Right(_regressionModel.AlphaAssumptionsStr, 2) = StringTable.GetString(896490) Then
            _regressionModel.AlphaAssumptionsStr = Format(100 * _regressionModel.AlphaAssumptions, StringTable.GetString(896495))
        End If

        'What type of bootstrapping should we do if any?
        _regressionModel.BT.Active = Math.Abs(_dataBlocks(201).Values(0))
        ' Bootstrapping is set up only when the absolute slot value is exactly 1.
        If _regressionModel.BT.Active = 1 Then
            ' Azero is the smaller of Epsilon and 1e-20, so a larger Epsilon is capped at 1e-20.
            _regressionModel.BT.Azero = ReportSettings.Epsilon
            If _regressionModel.BT.Azero > 0.00000000000000000001 Then
                _regressionModel.BT.Azero = 0.00000000000000000001
            End If
            _regressionModel.BT.Nb = CInt(MathHelper.ReadDouble(_dataBlocks(158).Values(0)))
            _regressionModel.BT.Redos = CInt(MathHelper.ReadDouble(_dataBlocks(159).Values(0)))
            ' The stored value is one more than the slot value, so a slot value of 0 gives
            ' Percentiles = 1.
            _regressionModel.BT.Percentiles = CInt(_dataBlocks(137).Values(0) + 1)
            _regressionModel.BT.CL_Type = CInt(_dataBlocks(138).Values(0)) ''0 = percentile, 1=BC,2=BCA
            _regressionModel.BT.NoInt = CInt(_dataBlocks(208).Values(0))
            ' Parses the number list in slot 160 into BT.Alpha, passing 0.5 and 0.99999999 as the
            ' bounds, and returns the count as NAlphas.
            _regressionModel.BT.NAlphas = StringSplitter.ParseNumberList(0, CStr(_dataBlocks(160).Values(0)), _regressionModel.BT.Alpha, 0.5, 0.99999999)
            ' In VB a string compares greater than "" whenever it is non-empty, so any FormError
            ' text set so far ends the run through L2.
            If _regressionModel.FormError > "" Then GoTo L2
        End If

        '--------------------------------------------------------------------------
        'More Checks

        'How many characters in labels
        _regressionModel.SkipChars = CInt(MathHelper.ReadDouble(_dataBlocks(248).Values(0)))

        _precision = CInt(_dataBlocks(210).Values(0))


        ' Fills NumYVars and YVars from the variable list in slot 204; the loop below runs once
        ' per Y, so at least one is required.
        CellWriter.ReadVariables(_dataBlocks(204).Values(0), 0, 0, _regressionModel.NumYVars, _regressionModel.YVars)

        If _regressionModel.NumYVars < 1 Then
            _regressionModel.FormError = StringTable.GetString(1162778)
            GoTo L2
        End If
        ' The continuous X list comes from slot 205, and the categorical factors come from slot
        ' 247, built with the grid and tick counts.
        CellWriter.ReadVariables(_dataBlocks(205).Values(0), 0, 0, _regressionModel.NumNXVars, _regressionModel.XVars)

        _gridCount = CInt(_dataBlocks(314).Values(0))
        _tickCount = CInt(_dataBlocks(315).Values(0))
        SpecParser.BuildFactors(_dataBlocks(247).Values(0), _gridCount, _tickCount, _regressionModel.NumCXVars, _regressionModel.CVars)

        ' The total number of X terms, continuous plus categorical, must be at least 1 for the
        ' check below to pass.
        _regressionModel.Mdl.NumXVars = _regressionModel.NumNXVars + _regressionModel.NumCXVars

        ' This intercept value is overwritten at the NoInt line below, which reads the same slot
        ' 208.
        _regressionModel.Mdl.Intercept = 1 - Math.Abs(_dataBlocks(208).Values(0))
        If (_regressionModel.Mdl.NumXVars < 1) Then
            _regressionModel.FormError = StringTable.GetString(831706)
            GoTo L2
        End If
        ' Frequency variables are read from slot 206; more than one is clamped to one below.
        CellWriter.ReadVariables(_dataBlocks(206).Values(0), 0, 0, _regressionModel.NumFVars, _regressionModel.FVars)

        _regressionModel.Mdl.NoInt = CInt(_dataBlocks(208).Values(0))
        ' For example, slot 208 = 0 gives NoInt 0 and Intercept 1, and slot 208 = 1 gives
        ' Intercept 0.
        _regressionModel.Mdl.Intercept = Math.Abs(1 - _regressionModel.Mdl.NoInt)
        ' Mdl.Vars is laid out as continuous X's, then categorical X's, then Y at YPos, then an
        ' optional frequency column. For example, 2 continuous, 1 categorical and a frequency
        ' variable give YPos 4, NumVars 5 and FreqPos 5.
        _regressionModel.YPos = _regressionModel.NumNXVars + _regressionModel.NumCXVars + 1
        ' Math.Min counts at most one frequency column even before NumFVars is clamped on the next
        ' lines.
        _regressionModel.NumVars = _regressionModel.NumNXVars + _regressionModel.NumCXVars + 1 + Math.Min(_regressionModel.NumFVars, 1)
        'In this procedure NumFVars is either 0 or 1.
        If (_regressionModel.NumFVars > 1) Then
            _regressionModel.NumFVars = 1
        End If
        If _regressionModel.NumFVars > 0 Then
            _regressionModel.FreqPos = _regressionModel.NumVars
            ' FVars is used from index 1, matching the 1-based loops below.
            _regressionModel.FreqColumn = _regressionModel.FVars(1).Var.VarNo
        Else
            _regressionModel.FreqPos = 0
        End If

        ' The upper bound is NumVars, and entries 1 to NumVars are filled; index 0 of Vars is
        ' never set here.
        ReDim _regressionModel.Mdl.Vars(_regressionModel.NumVars)

        'Generate terms for variables


        _labelOffset = 0
        For _termIndex = 1 To _regressionModel.NumNXVars
            _labelOffset = _labelOffset + 1
            ' Each continuous X gets Fixed = 1 in Mdl.Vars, and the categorical and frequency
            ' entries below get 2 and 4.
            _regressionModel.Mdl.Vars(_labelOffset) = CType(_regressionModel.XVars(_termIndex).Clone(), Factors.FactorType)
            _regressionModel.Mdl.Vars(_labelOffset).Fixed = 1 'continuous
        Next _termIndex

        For _termIndex = 1 To _regressionModel.NumCXVars
            _labelOffset = _labelOffset + 1
            _regressionModel.Mdl.Vars(_labelOffset) = CType(_regressionModel.CVars(_termIndex).Clone(), Factors.FactorType)
            _regressionModel.Mdl.Vars(_labelOffset).Fixed = 2 'categorical
        Next _termIndex

        'for y value
        _labelOffset = _labelOffset + 1
        ' The Y slot starts with the first Y; the loop below overwrites it for every Y, including
        ' the first.
        _regressionModel.Mdl.Vars(_labelOffset) = CType(_regressionModel.YVars(1).Clone(), Factors.FactorType)
        _regressionModel.Mdl.Vars(_labelOffset).Fixed = 1 'continuous

        If _regressionModel.NumFVars > 0 Then
            _labelOffset = _labelOffset + 1
            _regressionModel.Mdl.Vars(_labelOffset) = CType(_regressionModel.FVars(1).Clone(), Factors.FactorType)
            _regressionModel.Mdl.Vars(_labelOffset).Fixed = 4 'freq
        End If


        'we need to save the first row where intercept will be inserted
        _rowHeight = _regressionModel.Mdl.NumXVars + 1
        'Make categorical SATGen option global
        For _termIndex = 1 To _regressionModel.NumCXVars
            ' The categorical entries sit at positions NumNXVars + 1 through NumNXVars +
            ' NumCXVars, so this offset reaches only those.
            CellWriter.PrepareFactor(_regressionModel.Mdl.Vars(_regressionModel.NumNXVars + _termIndex))
        Next _termIndex

        ' VLab and Vt share the indexing of Mdl.Vars; VLab(0) takes a fixed table string, and the
        ' loop fills 1 to NumVars.
        ReDim _regressionModel.Mdl.VLab(_regressionModel.NumVars)
        _regressionModel.Mdl.VLab(0) = StringTable.GetString(387269)
        ReDim _regressionModel.Vt(_regressionModel.NumVars)
        _regressionModel.MaxColUsed = 0
        For _termIndex = 1 To _regressionModel.NumVars
            _regressionModel.Mdl.VLab(_termIndex) = ColumnWriter.FormatFactor(_regressionModel.Mdl.Vars(_termIndex), _precision, 0)
            _regressionModel.Vt(_termIndex) = CType(_regressionModel.Mdl.Vars(_termIndex).Var.Clone(), DataTypes.ValueType)
            ' Only positions after the continuous X's and up to NumXVars are categorical, so only
            ' those get TextOrNumeric in Vt.
            If (_termIndex > _regressionModel.NumNXVars) And (_termIndex <= _regressionModel.Mdl.NumXVars) Then
                _regressionModel.Vt(_termIndex).InternalType = _InternalType.TextOrNumeric
            End If

            ' MaxColUsed ends up as the highest VarNo among all model columns; it is raised again
            ' for each Y inside the loop.
            If _regressionModel.MaxColUsed < _regressionModel.Mdl.Vars(_termIndex).Var.VarNo Then
                _regressionModel.MaxColUsed = _regressionModel.Mdl.Vars(_termIndex).Var.VarNo
            End If
        Next _termIndex

        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(897070))

        _regressionModel.Mdl.MaxOrder = CInt(_dataBlocks(243).Values(0))
        ' A max order of 0 to 4 builds the default model, while any other value takes the model
        ' text from slot 245 and the order from slot 244.
        Select Case _regressionModel.Mdl.MaxOrder
            Case 0, 1, 2, 3, 4
                ModelInitializer.BuildDefaultModel(_regressionModel.Mdl)
            Case Else
                _regressionModel.Mdl.InModel = _dataBlocks(245).Values(0)
                _regressionModel.Mdl.MaxOrder = MathHelper.ReadDouble(_dataBlocks(244).Values(0))
        End Select

        ' Expanding the model string may set Mdl.FormError, which is moved into FormError and
        ' shown at L2.
        LogLinearModelHelpers.ExpandModelString(_regressionModel.Mdl)
        If Len(_regressionModel.Mdl.FormError) > 0 Then
            _regressionModel.FormError = _regressionModel.Mdl.FormError
            GoTo L2
        End If

        ' When slot 246 is 1, only the expanded model text is wanted. It is written back into slot
        ' 245 and onto the panel, and the sub exits before any analysis and without running the L0
        ' restore loop.
        If _dataBlocks(246).Values(0) = 1 Then
            _dataBlocks(245).Values(0) = _regressionModel.Mdl.OutModel
            TableBuilder.SetPanelText(245, _regressionModel.Mdl.OutModel, _panel)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If

        'Count Rows in Data Table
        _regressionModel.NumRows.Total = CellWriter.GetCount()

        'Create window
        ReportPrinter.ResetDocument(_header)

        'Set up individual analysis
        RegressionEngine2.LoadRulerTable(_rulers)


        'Analyze each Y variable.
        For _yIndex = 1 To _regressionModel.NumYVars
            ' YNum is read by the engine routines to find the current Y.
            _regressionModel.YNum = _yIndex
            ' An error string left in S is moved into FormError and cleared before leaving, so it
            ' is reported once and not seen again on the next run.
            If Len(_regressionModel.S.ErrStr) > 0 Then
                _regressionModel.FormError = _regressionModel.S.ErrStr
                _regressionModel.S.ErrStr = ""
                GoTo L2
            End If

            ' The label, model entry and value type at YPos are replaced with the current Y, so
            ' the single Y slot serves each Y in turn.
            _regressionModel.Mdl.VLab(_regressionModel.YPos) = ColumnWriter.FormatFactor(_regressionModel.YVars(_regressionModel.YNum), _precision, 0)
            _regressionModel.Mdl.Vars(_regressionModel.YPos) = CType(_regressionModel.YVars(_regressionModel.YNum).Clone(), Factors.FactorType)
            _regressionModel.Vt(_regressionModel.YPos) = CType(_regressionModel.YVars(_regressionModel.YNum).Var.Clone(), DataTypes.ValueType)
            If _regressionModel.MaxColUsed < _regressionModel.YVars(_regressionModel.YNum).Var.VarNo Then
                _regressionModel.MaxColUsed = _regressionModel.YVars(_regressionModel.YNum).Var.VarNo
            End If

            ' The warnings are cleared for each Y, so messages from one Y don't appear in the next
            ' Y's output.
            _regressionModel.ZWarn = 0
            _regressionModel.Warning = ""
            NoteWriter.AppendText(_panel.RichTextBox_Notes, _labels2(143))

            ' Loading can fail through either the model's or the formula's error field, so both
            ' are checked.
            RegressionEngine2.LoadDataRows(_regressionModel, _panel)
            If Len(_regressionModel.FormError) > 0 Then
                GoTo L2
            End If
            If Len(_regressionModel.Mdl.FormError) > 0 Then
                GoTo L2
            End If

            'Create the ANOVA Source Names
            ModelUtilities2.AssignFactorLabels(_regressionModel.Mdl.NoInt, _regressionModel.YPos, _regressionModel.NumNXVars, _regressionModel.Mdl)
            If Len(_regressionModel.Mdl.FormError) > 0 Then
                GoTo L2
            End If
            ' The contrast matrices are built from the counts of continuous and categorical X's,
            ' after the factor labels exist.
            ModelUtilities2.BuildContrastMatrices(_regressionModel.NumNXVars, _regressionModel.NumCXVars, _regressionModel.Mdl)
            If Len(_regressionModel.Mdl.FormError) > 0 Then
                GoTo L2
            End If

            'drop redundant and sort
            RegressionSolver.DropRedundantTerms(_regressionModel, _panel)
            If Len(_regressionModel.FormError) > 0 Then GoTo L2

            If _regressionModel.SSType = 0 Then 'use sequential ss
                ' On the sequential path, robust iterations run only when robust estimation is
                ' active; they must come before the workspace is set up.
                If _regressionModel.Rob.Active = 0 Then
                Else
                    RegressionEngine2.RunRobustIterations(_regressionModel, _panel)
                End If
                ' The order matters: workspace, then correlations, then normal equations, and each
                ' step needs the results of the one before.
                RegressionEngine2.InitializeWorkspace(_regressionModel, _panel)
                If Len(_regressionModel.FormError) > 0 Then GoTo L2

                RegressionEngine2.BuildCorrelations(_regressionModel, _panel)
                If Len(_regressionModel.FormError) > 0 Then GoTo L2

                RegressionEngine2.PrepareNormalEquations(_regressionModel, _panel)
                ' An ErrorSpec of 0 means the data and assumptions passed their checks.
                If _regressionModel.ErrorSpec = 0 Then 'don't run if invalid assumptions or data are specified
                    ' With fewer usable rows than NAX1 the fit is skipped after a message, but the
                    ' Y loop goes on; BuiltFlag then decides whether output follows.
                    If _regressionModel.N < _regressionModel.NAX1 Then
                        MsgBox(ReportSettings.MessageTexts(447))
                    Else
                        RegressionSolver.FitSubModel(_regressionModel, _mrSubModel, _panel)
                        With _mrSubModel
                            ' The model is cloned into the sub-model after it is fitted and before
                            ' its coefficients are counted.
                            .Mdl = CType(_regressionModel.Mdl.Clone(), CategoryModels.MdlModelType)
                        End With
                        RegressionSolver.CountSubModelCoefficients(_regressionModel, _mrSubModel)
                        RegressionEngine2.SweepAndSolve(_regressionModel)

                        RegressionEngine2.ComputeFitStatistics(_regressionModel, _panel)
                    End If
                End If
            Else 'use hierarchical regression
                'Generate reduced subset submodel
                RegressionSolver.RunStepwiseSelection(_regressionModel, _mrSubModel, _panel)
                If Len(_regressionModel.FormError) > 0 Then GoTo L2

                If _regressionModel.ErrorSpec = 0 Then ' don't run if invalid assumptions or data are specified
                    ' On the stepwise path, the row count is compared with the sub-model's number
                    ' of active X's instead of NAX1.
                    If _regressionModel.N < _mrSubModel.NumActiveXs Then
                        MsgBox(ReportSettings.MessageTexts(447))
                    Else
                        ' SwapModelTerms is called before and after FitSubModel, so the sub-model
                        ' is fitted with the swapped terms and the main model is put back before
                        ' sweeping.
                        RegressionSolver.SwapModelTerms(_regressionModel, _mrSubModel)
                        RegressionSolver.FitSubModel(_regressionModel, _mrSubModel, _panel)
                        RegressionSolver.SwapModelTerms(_regressionModel, _mrSubModel)
                        RegressionEngine2.SweepAndSolve(_regressionModel)

                        RegressionEngine2.ComputeFitStatistics(_regressionModel, _panel)
                    End If
                End If
            End If
            If Len(_regressionModel.FormError) > 0 Then
                GoTo L2
            End If

            '----------------------
            'Done with analyses
            '----------------------

            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(897219))

            ' The picture counter is passed to every plot call below and is reset for each Y.
            _pictureCount = 0

            ' Output is made only when the fit was built and passed its checks; otherwise this Y
            ' gives no plots, no title and no page break.
            If _regressionModel.BuiltFlag = 1 And _regressionModel.ErrorSpec = 0 Then

                RegressionEngine2.InitSpecification(_regressionModel, _labels2, _dataBlocks)


                RunResidualDiagnostics()
                If (Len(_regressionModel.FormError) > 0) Then GoTo L2

                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(897219))

                ' Slot 232 enables the residual histogram and slot 231 the probability plot; both
                ' use the NumNoMissResid residuals in A.Resid.
                If _dataBlocks(232).Values(0) <> 0 Then
                    plotTitle = StringTable.GetString(897462) & _regressionModel.Mdl.VLab(_regressionModel.YPos)
                    plotSubtitle = StringTable.GetString(567891) & _regressionModel.Mdl.VLab(_regressionModel.YPos)
                    PlotRenderer.CreateHistogram("", _dataBlocks(84).Values(0), _dataBlocks(85).Values(0), _dataBlocks(84).SelectedIndex, _pictureCount, _labels, _regressionModel.NumNoMissResid, _regressionModel.A.Resid, plotTitle, plotSubtitle, _panel)
                    ProgressReporter.DoEvents()
                End If
                If _dataBlocks(231).Values(0) <> 0 Then
                    probPlotTitle = StringTable.GetString(567891) & _regressionModel.Mdl.VLab(_regressionModel.YPos)
                    PlotRenderer.CreateProbPlot(_dataBlocks(88), _dataBlocks(89), _precision, _pictureCount, _labels, _regressionModel.NumNoMissResid, _regressionModel.A.Resid, probPlotTitle, _panel, 1, 0)
                End If
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1069939))

                ' Each enabled option slot gives one BuildInfluencePlot call, except kinds 8, 5, 6
                ' and 7, which run once for each X term from 1 to NAX and take the term index from
                ' i.
                If _dataBlocks(157).Values(0) <> 0 Then
                    For _alphaIndex = 1 To _regressionModel.NAX
                        BuildInfluencePlot(_regressionModel.i(_alphaIndex), 8, 273, 274, 210)
                    Next _alphaIndex
                End If

                If _dataBlocks(239).Values(0) <> 0 Then
                    BuildInfluencePlot(0, 1, 284, 285, 210)
                End If

                If _dataBlocks(235).Values(0) <> 0 Then
                    BuildInfluencePlot(0, 2, 341, 342, 210)
                End If

                If _dataBlocks(236).Values(0) <> 0 Then
                    BuildInfluencePlot(0, 3, 295, 296, 210)
                End If

                If _dataBlocks(233).Values(0) <> 0 Then
                    BuildInfluencePlot(0, 4, 303, 304, 210)
                End If

                If _dataBlocks(234).Values(0) <> 0 Then
                    For _alphaIndex = 1 To _regressionModel.NAX
                        BuildInfluencePlot(_regressionModel.i(_alphaIndex), 5, 108, 109, 210)
                    Next _alphaIndex
                End If

                If _dataBlocks(237).Values(0) <> 0 Then
                    For _alphaIndex = 1 To _regressionModel.NAX
                        BuildInfluencePlot(_regressionModel.i(_alphaIndex), 6, 357, 358, 210)
                    Next _alphaIndex
                End If

                If _dataBlocks(238).Values(0) <> 0 Then
                    For _alphaIndex = 1 To _regressionModel.NAX
                        BuildInfluencePlot(_regressionModel.i(_alphaIndex), 7, 24, 25, 210)
                    Next _alphaIndex
                End If

                ProgressReporter.DoEvents()



                ' The title is built after all plots for this Y.
                BuildTitle()


                'If multiple y's then start a new page
                If _yIndex < _regressionModel.NumYVars Then
                    ' A page break is forced only between Y's, so none is added after the last
                    ' one, and the page counter restarts for the next Y.
                    ReportSettings.PageLayout.PageBreakFlag = -1
                    ReportPrinter.InsertPageBreakIfNeeded(_header)
                    ReportSettings.PageLayout.CurrentPage = 0
                End If
                ProgressReporter.DoEvents()
            End If
        Next _yIndex

        'Add the table of contents to the top of the output.
        ReportPrinter.ReserveSectionSlots(_endIndex, _sectionIndex, _sectionList, _labels2)
        _panel.WriteProcSettingsReport(1, _header)

' L0 is reached after a normal finish or by Resume from L1; the error path at L2 does not come
' here.
L0:
        'Restore Options Choices Before Exit
        ' An option not yet noted (a run stopped before LoadRowFlags noted them) is 0 and has
        ' nothing to restore.
        For _termIndex = 1 To _regressionModel.NOh
            ' Each Oh entry is signed. A negative value sets slot |value| back to 0, a positive
            ' value sets that slot to 1, and 0 is skipped; for example, -57 sets slot 57 to 0.
            _labelOffset = _regressionModel.Oh(_termIndex)
            If _labelOffset < 0 Then
                _dataBlocks(Math.Abs(_labelOffset)).Values(0) = 0
            ElseIf _labelOffset > 0 Then
                _dataBlocks(_labelOffset).Values(0) = 1
            End If
        Next _termIndex

        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
' L1 resets the cursor and shows the fatal error. Resume L0 clears the error state and goes on to
' the option restore and page refresh.
L1:

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()

        Resume L0

' L2 shows the first non-empty message among FormError and Mdl.FormError, or else a general table
' message, and then ends the sub.
L2:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        If Len(_regressionModel.FormError) > 0 Then
            MsgBox(_regressionModel.FormError)
        ElseIf Len(_regressionModel.Mdl.FormError) > 0 Then
            MsgBox(_regressionModel.Mdl.FormError)
        Else
            MsgBox(StringTable.GetString(897720))
        End If
    End Sub

End Class
End Namespace
