' Reads an estimation setup from a fixed-position array of cell records, checks the search
' settings, and turns each filled spec entry into bounded parameters (betas), with the spec in
' record 1 added as the last one. It then loads the allowed data rows into `_matrix`, expands
' code-based variables into individual terms, and has `ParameterOptimizer` fit, optionally search,
' and evaluate every row. Per-row ratios feed four statistics blocks, and two formula strings are
' built with each term's fitted value substituted in. All results live in class fields
' (`_settings`, `_matrix`, `_parameters`, the text fields), which the `Write*` report methods
' called at the end read. Validation failures go to `EndRtn` to show a message, runtime errors go
' to `ErrR`, and both finish at `ClnExit`.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder25

    ''' <summary>
    ''' Stores `vv` and `RENLEVOFrm` in `_formats` and `_panel` for the `Write*` methods and passes
    ''' `TestArea` only to `LoadLabels`. Every setting is read as `ParagraphValues(0)` of a fixed
    ''' record index, up to index 437.
    ''' </summary>
    Friend Sub RunEstimation( _
        ByRef TestArea As Integer, _
        ByRef vv As ReportTypes.CellRecord(), _
        ByRef RENLEVOFrm As FENBEFEN.PanelFrm)

        Dim dbv() As Double

        ' `_formats` is only indexed from here on. A record index past its end raises an error
        ' after `On Error` is set, so control goes to `ErrR`.
        _formats = vv
        _panel = RENLEVOFrm
        Call ReportPrinter.InitializeRuler(_cell.TitleRuler)
        Call FitArrayHelper.ClearScatter(_scatterInput)
        Call FitArrayHelper.ResizePlots(0, _scatterPlots)
        ' Clears the per-run buffers. `_parameters` gets four slots (0 to 3), which the statistics
        ' step fills later.
        ReDim _valueCells(ReportSettings.SheetColumnCount)
        ReDim _valueSettings(ReportSettings.SheetColumnCount)
        ReDim _parameters(3)
        ReDim _valueNames(1)
        ReDim _sectionLists(1)
        ReDim _rulers(15)

        ' Every exit label (`ClnExit`, `ErrR`, `EndRtn`) sets the cursor back to default, so the
        ' wait cursor never outlives the call.
        Cursor.Current = Cursors.WaitCursor

        ReportSettings.RulerCounter = 0
        _settings.Tolerance = 1.192093E-07
        ' `MaxGroup` 14 gives group slots 0 to 14, so group names come from records 386 to 400.
        _settings.MaxGroup = 14
        _settings.LevelCount = 4
        ' Errors raised before this point, in the resets above, are not caught by `ErrR`.
        On Error GoTo ErrR

        Call ValueTools.LoadLabels(TestArea, _sectionNames)

        ReDim _settings.GroupNames(_settings.MaxGroup)
        For _fillIndex = 0 To _settings.MaxGroup
            _settings.GroupNames(_fillIndex) = CStr(_formats(386 + _fillIndex).ParagraphValues(0))
        Next

        ' The flag is remapped before use: a stored 1 becomes 0 and any other value becomes 2. The
        ' result is the second argument of all three `GetFormat` calls.
        _showTotals = CInt(_formats(353).ParagraphValues(0))
        If _showTotals = 1 Then
            _showTotals = 0
        Else
            _showTotals = 2
        End If
        _settings.TypeLabel0 = CStr(_formats(366).ParagraphValues(0))
        _settings.TypeLabel1 = CStr(_formats(367).ParagraphValues(0))
        _settings.TypeLabel2 = CStr(_formats(368).ParagraphValues(0))
        _selectedSection = SpecParser.ReadFirstValue(1, _formats(1).ParagraphValues(0))
        _formatFixed = ValueFormatter.GetFormat(_formats(352).ParagraphValues(0), _showTotals)
        _formatNumeric = ValueFormatter.GetFormat(_formats(354).ParagraphValues(0), _showTotals)
        _betaFormat = ValueFormatter.GetFormat(_formats(437).ParagraphValues(0), _showTotals)

        _coefficient = CDbl(_formats(351).ParagraphValues(0))
        ' The percentage is kept as a fraction, so 95 becomes 0.95. Criterion types 4 and 7
        ' multiply it back by 100 to show it in their title and short label.
        _settings.PercentValue = MathHelper.ReadDouble(_formats(412).ParagraphValues(0)) / 100.0

        _settings.CriterionType = CInt(_formats(409).ParagraphValues(0))

        ' Each criterion type from 0 to 7 sets three display strings. Any other value leaves the
        ' three fields as they already were.
        Select Case _settings.CriterionType
            Case 0
                _settings.CriterionTitle = StringTable.GetString(1079745)
                _settings.CriterionLabel = StringTable.GetString(571417)
                _settings.CriterionShort = StringTable.GetString(1079814)
            Case 1
                _settings.CriterionTitle = StringTable.GetString(1079857)
                _settings.CriterionLabel = StringTable.GetString(1076709)
                _settings.CriterionShort = StringTable.GetString(1076662)
            Case 2
                _settings.CriterionTitle = StringTable.GetString(1079922)
                _settings.CriterionLabel = StringTable.GetString(1076765)
                _settings.CriterionShort = StringTable.GetString(1076718)
            Case 3
                _settings.CriterionTitle = StringTable.GetString(1079987)
                _settings.CriterionLabel = StringTable.GetString(1076823)
                _settings.CriterionShort = StringTable.GetString(1076778)
            Case 4
                _settings.CriterionTitle = StringTable.GetString(1080050) & CStr(_settings.PercentValue * 100.0) & StringTable.GetString(1076836)
                _settings.CriterionLabel = StringTable.GetString(1076895)
                _settings.CriterionShort = CStr(_settings.PercentValue * 100.0) & StringTable.GetString(1076836)
            Case 5
                _settings.CriterionTitle = StringTable.GetString(1080069)
                _settings.CriterionLabel = StringTable.GetString(1076935)
                _settings.CriterionShort = StringTable.GetString(1076904)
            Case 6
                _settings.CriterionTitle = StringTable.GetString(1080118)
                _settings.CriterionLabel = StringTable.GetString(1076971)
                _settings.CriterionShort = StringTable.GetString(1076942)
            Case 7
                _settings.CriterionTitle = StringTable.GetString(1080050) & CStr(_settings.PercentValue * 100.0) & StringTable.GetString(1076978)
                _settings.CriterionLabel = StringTable.GetString(1077021)
                _settings.CriterionShort = CStr(_settings.PercentValue * 100.0) & StringTable.GetString(1076978)
        End Select

        Call RandomSource.SetSeed(_formats(381).ParagraphValues(0), _randomSeed)

        ' Criterion types 1 to 4 take their cut value from record 410. Type 0, types 5 to 7 and
        ' any other value use record 411.
        Select Case _settings.CriterionType
            Case 1, 2, 3, 4
                _settings.CutValue = MathHelper.ReadDouble(_formats(410).ParagraphValues(0))
            Case Else
                _settings.CutValue = MathHelper.ReadDouble(_formats(411).ParagraphValues(0))
        End Select

        _settings.MaxRestarts = CInt(MathHelper.ReadDouble(_formats(403).ParagraphValues(0)))
        _settings.Convergence = MathHelper.ReadDouble(_formats(405).ParagraphValues(0))

        _settings.MaxCycles = CInt(MathHelper.ReadDouble(_formats(404).ParagraphValues(0)))
        _settings.LowerValue = MathHelper.ReadDouble(_formats(407).ParagraphValues(0))
        _settings.UpperValue = MathHelper.ReadDouble(_formats(406).ParagraphValues(0))

        _settings.SearchWidth = MathHelper.ReadDouble(_formats(346).ParagraphValues(0))
        _settings.WidthFactor = MathHelper.ReadDouble(_formats(347).ParagraphValues(0))

        _settings.MinWidth = MathHelper.ReadDouble(_formats(348).ParagraphValues(0))
        _settings.MaxPercent = MathHelper.ReadDouble(_formats(349).ParagraphValues(0))

        ' `SearchWidth`, `MinWidth` and `WidthFactor` must lie in [1e-9, 1000] and `MaxPercent` in
        ' [0, 100]. Only the first failing check picks the message, and the run stops before any
        ' data is read.
        If _settings.SearchWidth < 0.000000001 Or _settings.SearchWidth > 1000.0 Then
            _outputPath = ReportSettings.MessageTexts(578)
            GoTo EndRtn
        ElseIf _settings.MinWidth < 0.000000001 Or _settings.MinWidth > 1000.0 Then
            _outputPath = ReportSettings.MessageTexts(579)
            GoTo EndRtn
        ElseIf _settings.WidthFactor < 0.000000001 Or _settings.WidthFactor > 1000.0 Then
            _outputPath = ReportSettings.MessageTexts(580)
            GoTo EndRtn
        ElseIf _settings.MaxPercent < 0.0 Or _settings.MaxPercent > 100.0 Then
            _outputPath = ReportSettings.MessageTexts(581)
            GoTo EndRtn
        End If

        _settings.MaxEvaluations = CInt(MathHelper.ReadDouble(_formats(350).ParagraphValues(0)))
        _settings.MaxSteps = CInt(MathHelper.ReadDouble(_formats(369).ParagraphValues(0)))

        _resultCount = CInt(_formats(361).ParagraphValues(0))
        _cellCount = CInt(_formats(355).ParagraphValues(0))
        _settings.ShowDetail = CInt(_formats(356).ParagraphValues(0))

        _sectionCount = CInt(_formats(357).ParagraphValues(0))
        _columnStride = CInt(_formats(358).ParagraphValues(0))
        _sheetVersion = CInt(_formats(435).ParagraphValues(0))
        _optionCount = CInt(_formats(359).ParagraphValues(0))
        _rowStride = CInt(_formats(436).ParagraphValues(0))

        _constantEnabled = CInt(_formats(362).ParagraphValues(0))
        _linearEnabled = CInt(_formats(364).ParagraphValues(0))
        _fitEnabled = CInt(_formats(363).ParagraphValues(0))
        _tolerancePercent = MathHelper.ReadDouble(_formats(365).ParagraphValues(0))

        _maxDeviationColumn = SpecParser.ReadFirstValue(0, _formats(382).ParagraphValues(0))
        _minDeviationColumn = SpecParser.ReadFirstValue(0, _formats(383).ParagraphValues(0))
        _ratioColumn = SpecParser.ReadFirstValue(0, _formats(384).ParagraphValues(0))

        ' The three values read just above are added together. The sum is used only as the first
        ' argument of `ReserveSectionSlots` at the end.
        _passCount = _maxDeviationColumn + _minDeviationColumn + _ratioColumn

        ' `_fitOrder` serves as the growable capacity of `Betas` while the specs are read. It
        ' starts at 30 and grows in steps of 20.
        _fitOrder = 30
        ReDim _settings.Betas(_fitOrder + 1)

        _dataLength = 0
        ' Walks 86 spec entries (records 3, 7, … 343), each spanning four records: index−1 is the
        ' group, index is the variable spec, index+1 is the type and index+2 is the range label.
        ' Entries with blank spec text are skipped.
        For _formatIndex = 3 To 343 Step 4
            _groupName = Trim(CStr(_formats(_formatIndex).ParagraphValues(0)))
            If Len(_groupName) > 0 Then
                _groupCount = CInt(_formats(_formatIndex - 1).ParagraphValues(0))
                _sampleCount = CInt(_formats(_formatIndex + 1).ParagraphValues(0))
                ' Type 1 specs are parsed by `BuildFactors` and all other types by
                ' `ReadVariables`. Both fill `_factorCount` and the 1-based `_factors`.
                If _sampleCount = 1 Then
                    Call SpecParser.BuildFactors(_formats(_formatIndex).ParagraphValues(0), 0, 0, _factorCount, _factors)
                Else
                    Call CellWriter.ReadVariables(_formats(_formatIndex).ParagraphValues(0), 0, 0, _factorCount, _factors)
                End If
                _seriesLabel = Trim(CStr(_formats(_formatIndex + 2).ParagraphValues(0)))
                ' A range label equal to this one StringTable entry is swapped for the default
                ' label of its type, taken from records 366 to 368.
                If UCase(_seriesLabel) = StringTable.GetString(1077028) Then
                    Select Case _sampleCount
                        Case 0
                            _seriesLabel = _settings.TypeLabel0
                        Case 1
                            _seriesLabel = _settings.TypeLabel1
                        Case Else
                            _seriesLabel = _settings.TypeLabel2
                    End Select
                End If

                ' The label must split into exactly three parts, read as `_headers(1)` lower
                ' bound, `(2)` start value and `(3)` upper bound. Any other count sets
                ' `_pointCount` to 15, and `EndRtn` then reports the label itself.
                _seriesCount = StringSplitter.SplitList(_seriesLabel, _headers)

                If _seriesCount <> 3 Then
                    _pointCount = 15
                    GoTo EndRtn
                End If
                ' Each bound may be one of two StringTable words, mapped to −1e9 or +1e9. Any
                ' other text is parsed as a number.
                If _headers(1) = StringTable.GetString(935489) Then
                    _lowerBound = -1000000000.0
                ElseIf _headers(1) = StringTable.GetString(2606) Then
                    _lowerBound = 1000000000.0
                Else
                    _lowerBound = MathHelper.ParseDouble(_headers(1))
                End If
                If _headers(3) = StringTable.GetString(935489) Then
                    _upperBound = -1000000000.0
                ElseIf _headers(3) = StringTable.GetString(2606) Then
                    _upperBound = 1000000000.0
                Else
                    _upperBound = MathHelper.ParseDouble(_headers(3))
                End If

                _startValue = MathHelper.ParseDouble(_headers(2))

                ' Reversed bounds are swapped. A start value outside them is replaced by the
                ' midpoint, so bounds 0 and 10 with start 15 give a start of 5.
                If _lowerBound > _upperBound Then
                    Call MathHelper.SwapElements(_upperBound, _lowerBound)
                End If
                If _startValue < _lowerBound Or _startValue > _upperBound Then
                    _startValue = (_upperBound + _lowerBound) / 2.0
                End If

                ' Grows capacity until it exceeds the needed count. For example, with 28 betas
                ' plus 5 new factors (33), capacity goes 30 → 50, and `Betas` is then kept with
                ' size 51.
                If _dataLength + _factorCount > _fitOrder Then
                    Do
                        _fitOrder = _fitOrder + 20
                    Loop While _fitOrder <= _dataLength + _factorCount
                    ReDim Preserve _settings.Betas(_fitOrder + 1)
                End If

                ' One beta is added per factor. All betas from one entry share its group, type,
                ' bounds and start value. `BetaName` carries the running beta number, so names
                ' stay unique across entries.
                For _rowIndex = 1 To _factorCount
                    _dataLength = _dataLength + 1
                    With _settings.Betas(_dataLength)
                        .Group = _groupCount
                        .Type = _sampleCount
                        .BetaName = StringTable.GetString(2606) & CStr(_dataLength)
                        .XVar = CType(_factors(_rowIndex).Clone(), Factors.FactorType)

                        ' The bounds come from _lowerBound and _upperBound, and the start value from
                        ' _startValue. Beta and StartValue begin equal.
                        .LowerBound = _lowerBound
                        .Beta = _startValue
                        .StartValue = _startValue
                        .UpperBound = _upperBound

                        ' The display name is the group's name from record 386+Group plus a suffix
                        ' chosen by type. `NameComp` keeps the bare group name.
                        .Name = Trim(CStr(_formats(386 + .Group).ParagraphValues(0))) & StringTable.GetString(50054)
                        .NameComp = Trim(CStr(_formats(386 + .Group).ParagraphValues(0)))
                        Select Case .Type
                            Case 0
                                .Name = .Name & StringTable.GetString(808356)
                                .NameType = StringTable.GetString(1080165)
                            Case 1
                                .Name = .Name & StringTable.GetString(1077045)
                                .NameType = StringTable.GetString(1080186)
                            Case Else
                                .Name = .Name & StringTable.GetString(942393)
                                .NameType = StringTable.GetString(1080213)
                        End Select

                        .FixedBound = 1.0
                    End With
                Next

            End If
        Next

        ' From here `_fitOrder` and `BetaCount` both hold the number of spec betas. With no filled
        ' entries, the run stops with a message.
        _fitOrder = _dataLength
        _settings.BetaCount = _dataLength
        If _dataLength = 0 Then
            _outputPath = StringTable.GetString(1077058)
            GoTo EndRtn
        End If

        ' The spec in record 1 is parsed, and its first factor becomes one extra beta at position
        ' `BetaCount`+1. That last beta supplies the matrix column used below for `_scaleFactor`,
        ' the ratios and the row-kept test. Only its `XVar` is set here.
        Call CellWriter.ReadVariables(_formats(1).ParagraphValues(0), 0, 0, _factorCount, _factors)

        _settings.BetaCount = _settings.BetaCount + 1

        _settings.Betas(_settings.BetaCount).XVar = CType(_factors(1).Clone(), Factors.FactorType)

        ReDim dbv(_settings.RowCount)
        ' `_lineCount` is passed to `CountObservations` for each variable.
        _lineCount = CellWriter.GetCount()
        ReDim _valueSettings(_settings.BetaCount)

        _settings.RowCount = 0
        ' `RowCount` becomes the largest observation count among all betas, including the last.
        ' Type 1 variables are also set to `Fixed` = 2, prepared, and marked `TextOrNumeric` in
        ' `_valueSettings` before any record is read.
        For _fillIndex = 1 To _settings.BetaCount
            With _settings.Betas(_fillIndex)
                _valueSettings(_fillIndex).VarNo = .XVar.Var.VarNo
                If .Type = 1 Then
                    .XVar.Fixed = 2
                    Call CellWriter.PrepareFactor(.XVar)
                    _valueSettings(_fillIndex).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                End If
                _observationCount = CellWriter.CountObservations(.XVar.Var.VarNo, _lineCount)

                If _observationCount > _settings.RowCount Then
                    _settings.RowCount = _observationCount
                End If
            End With
        Next

        Call ProgressReporter.DoEvents()
        ' There must be more rows than betas before any data is read. The same test is repeated
        ' after filtering.
        If _settings.RowCount <= _settings.BetaCount Then
            _outputPath = StringTable.GetString(1077121)
            GoTo EndRtn
        End If

        ' The matrix is indexed (beta, kept row), so each kept record fills one column across all
        ' betas.
        ReDim _matrix(_settings.BetaCount, _settings.RowCount)
        ReDim _expectedValues(_settings.RowCount)
        ReDim _observedValues(_settings.RowCount)
        ReDim _settings.RowList(_settings.RowCount)
        _linePosition = 0

        _scaleFactor = 0.0
        ' `_sectionIndex` is the source record number. `_linePosition` counts kept rows and is the
        ' matrix column written to. `DoEvents` runs every 100 records.
        For _sectionIndex = 1 To _settings.RowCount

            If _sectionIndex Mod 100 = 0 Then
                Call ProgressReporter.DoEvents()
            End If

            ' ReadRecord sets _missingCount. Complete records (0) are kept. Records with only the
            ' last variable missing (1) are also kept for prediction, but their row number is
            ' stored negated in RowList, and they add nothing to _scaleFactor.
            If FilterEngine.IsRowAllowed(_sectionIndex) Then
                Call CellWriter.ReadRecord(_sectionIndex, _settings.BetaCount, _valueSettings, _valueCells, _missingCount)
                If _missingCount = 0 Then
                    _linePosition = _linePosition + 1
                    _settings.RowList(_linePosition) = _sectionIndex

                    For _fillIndex = 1 To _settings.BetaCount
                        With _settings.Betas(_fillIndex)
                            If .Type = 1 Then
                                ' For type 1 variables, the matrix first holds the code index
                                ' returned in _codeIndex. It is replaced by the CIS value further
                                ' down, after PrepareCodes has run.
                                Call LogLinearModelHelpers.AddUniqueObject(_valueCells(.XVar.Var.VarNo), _
                                    .XVar.Var.DataType, .XVar.NumCs, .XVar.C, _codeIndex)
                                ' The code index stays in the matrix only until the `CIS`
                                ' replacement loop further down.
                                _matrix(_fillIndex, _linePosition) = _codeIndex
                            Else
                                _matrix(_fillIndex, _linePosition) = CDbl(_valueCells(.XVar.Var.VarNo))
                            End If
                        End With
                    Next
                    ' Only complete rows add the square of their last-column value. Rows whose
                    ' last variable is missing never reach this sum.
                    _scaleFactor += _matrix(_settings.BetaCount, _linePosition) * _matrix(_settings.BetaCount, _linePosition)
                ElseIf _missingCount = 1 And _valueSettings(_settings.BetaCount).IsMissing Then
                    _linePosition = _linePosition + 1
                    _settings.RowList(_linePosition) = -_sectionIndex

                    For _fillIndex = 1 To _settings.BetaCount
                        With _settings.Betas(_fillIndex)
                            If .Type = 1 Then
                                Call LogLinearModelHelpers.AddUniqueObject(_valueCells(.XVar.Var.VarNo), _
                                    .XVar.Var.DataType, .XVar.NumCs, .XVar.C, _codeIndex)
                                _matrix(_fillIndex, _linePosition) = _codeIndex
                            Else
                                _matrix(_fillIndex, _linePosition) = CDbl(_valueCells(.XVar.Var.VarNo))
                            End If
                        End With
                    Next
                End If
            End If

        Next
        Call ProgressReporter.DoEvents()

        ' After filtering, the kept rows must still outnumber the betas, or the run stops with a
        ' message.
        If _linePosition <= _settings.BetaCount Then
            _outputPath = StringTable.GetString(1077421)
            GoTo EndRtn
        End If

        ' `RowCount` is narrowed to the number of kept rows. All later loops stop at this count,
        ' so matrix columns past it are never read.
        If _linePosition < _settings.RowCount Then
            ReDim Preserve _matrix(_settings.BetaCount, _settings.RowCount)
            ReDim Preserve _settings.RowList(_settings.RowCount)
            _settings.RowCount = _linePosition
        End If

        ' Counts the model terms. A type 1 variable with `C_Type` 4 gives one term, and any other
        ' type 1 variable gives `NumCs`−1. Every other beta except the last gives one. For
        ' example, a type 1 variable with 4 codes (not `C_Type` 4) adds 3 terms.
        _settings.TermCount = 0
        For _fillIndex = 1 To _settings.BetaCount
            With _settings.Betas(_fillIndex)
                If .Type = 1 Then
                    ' `PrepareCodes` must run before `NumCs`, `C_Type` and `CIS` are read here and
                    ' in the next two loops.
                    Call ParameterOptimizer.PrepareCodes(.XVar)
                    If .XVar.C_Type = 4 Then
                        _settings.TermCount = _settings.TermCount + 1
                    Else
                        _settings.TermCount = _settings.TermCount + (.XVar.NumCs - 1)
                    End If
                ElseIf _fillIndex < _settings.BetaCount Then
                    _settings.TermCount = _settings.TermCount + 1
                End If
            End With
        Next

        ' Each stored code index is replaced by the `CIS` entry at that index, for every kept row.
        For _fillIndex = 1 To _settings.BetaCount
            With _settings.Betas(_fillIndex)
                If .Type = 1 Then
                    For _dataRow = 1 To _settings.RowCount
                        _matrix(_fillIndex, _dataRow) = .XVar.CIS(CInt(_matrix(_fillIndex, _dataRow)))
                    Next
                End If
            End With
        Next

        ' Builds `Terms` in the order the terms were counted. The last beta is excluded. Each term
        ' is a clone of its beta with `VIndex` pointing back to it and `BetaName` renumbered by
        ' term position, so term placeholders differ from beta names.
        ReDim _settings.Terms(_settings.TermCount)
        _dataLength = 0
        For _fillIndex = 1 To _settings.BetaCount - 1
            If _settings.Betas(_fillIndex).Type = 1 Then
                ' A `C_Type` 4 variable yields one term for its reference code (`Discrete` =
                ' `RefIndex`). The code text is appended to the variable name, in one of two forms
                ' depending on whether it is numeric.
                If _settings.Betas(_fillIndex).XVar.C_Type = 4 Then
                    _dataLength = _dataLength + 1
                    With _settings.Terms(_dataLength)
                        _settings.Terms(_dataLength) = CType(_settings.Betas(_fillIndex).Clone(), SectionVariable.FBBetaType)
                        .Discrete = .XVar.RefIndex
                        .VIndex = _fillIndex
                        _headerText = CStr(.XVar.C(.XVar.RefIndex))
                        If IsNumeric(_headerText) Then
                            .XVar.VarName = .XVar.VarName & StringTable.GetString(231553) & _headerText
                        Else
                            .XVar.VarName = .XVar.VarName & StringTable.GetString(1077787) & _headerText & StringTable.GetString(428182)
                        End If
                        .BetaName = StringTable.GetString(2606) & CStr(_dataLength)
                    End With
                Else
                    ' Any other type 1 variable yields one term per non-reference code. With codes
                    ' A, B, C and `RefIndex` 1, there are terms for B and C with `Discrete` values
                    ' 2 and 3.
                    For _rowIndex = 1 To _settings.Betas(_fillIndex).XVar.NumCs
                        If _rowIndex <> _settings.Betas(_fillIndex).XVar.RefIndex Then
                            _dataLength = _dataLength + 1
                            With _settings.Terms(_dataLength)
                                _settings.Terms(_dataLength) = CType(_settings.Betas(_fillIndex).Clone(), SectionVariable.FBBetaType)
                                .Discrete = _rowIndex
                                .VIndex = _fillIndex
                                _headerText = CStr(.XVar.C(_rowIndex))
                                If IsNumeric(_headerText) Then
                                    .XVar.VarName = .XVar.VarName & StringTable.GetString(231553) & _headerText
                                Else
                                    .XVar.VarName = .XVar.VarName & StringTable.GetString(1077787) & _headerText & StringTable.GetString(428182)
                                End If
                                .BetaName = StringTable.GetString(2606) & CStr(_dataLength)
                            End With
                        End If
                    Next
                End If
            Else
                _dataLength = _dataLength + 1
                _settings.Terms(_dataLength) = CType(_settings.Betas(_fillIndex).Clone(), SectionVariable.FBBetaType)
                With _settings.Terms(_dataLength)
                    .VIndex = _fillIndex
                    .BetaName = StringTable.GetString(2606) & CStr(_dataLength)
                End With
            End If
        Next

        Call ProgressReporter.DoEvents()

        ' The report document is reset and its title lines set before fitting. The second line
        ' names the column picked by record 1.
        Call ReportPrinter.ResetDocument(_cell)
        Call InitializeRulers()
        _cell.Ptt.Title = StringTable.GetString(1080232)
        _cell.Ptt.Line1a = StringTable.GetString(1080295)
        _cell.Ptt.Line1b = ReportSettings.Columns(_selectedSection)
        ReportSettings.PageLayout.PageBreakFlag = -1

        ' `FitParameters` fills `_factorValues`, `_labels` and `_commentText`. A non-empty
        ' `ErrorMessage` ends the run through `EndRtn` with that text.
        Call ParameterOptimizer.FitParameters(_settings, _panel, _matrix, _factorValues, _labels, _commentText)
        If Len(_settings.ErrorMessage) > 0 Then
            _outputPath = _settings.ErrorMessage
            GoTo EndRtn
        End If

        ' Criterion type 0 takes `SelectedValue` straight from `_factorValues` at `SelectedIndex`.
        ' Any other type runs `RunAnnealingSearch` instead.
        If _settings.CriterionType > 0 Then
            Call ParameterOptimizer.RunAnnealingSearch(_settings, _panel, _matrix, _iterations, _values)
        Else
            _settings.SelectedValue = _factorValues(_settings.SelectedIndex)
        End If

        For _sectionIndex = 1 To _settings.RowCount
            If _sectionIndex Mod 100 = 0 Then
                Call ProgressReporter.DoEvents()
            End If
            ' Each kept row is evaluated once. The results are written into the matching slots of
            ' `_observedValues` and `_expectedValues`.
            Call ParameterOptimizer.EvaluateRow(1, _sectionIndex, _settings, _matrix, _
                _observedValues(_sectionIndex), _expectedValues(_sectionIndex))
        Next

        For _fillIndex = 0 To 3
            ReDim _parameters(_fillIndex).Data(_settings.RowCount)
        Next

        _colCount = 0
        For _dataRow = 1 To _settings.RowCount
            ' A row is used only if neither its expected value nor its last-column value is
            ' −1.7E+308. The ratio is the observed value over the last-column value, and slot 3
            ' holds its distance from 1 in percent. For example, 55 over 50 gives 1.1 and 10; a
            ' last-column value of 0 gives ratio 0 and 100.
            If _expectedValues(_dataRow) <> -1.7E+308 And _matrix(_settings.BetaCount, _dataRow) <> -1.7E+308 Then
                _colCount = _colCount + 1
                If _matrix(_settings.BetaCount, _dataRow) <> 0.0 Then
                    _deviationPercent = _observedValues(_dataRow) / _matrix(_settings.BetaCount, _dataRow)
                Else
                    _deviationPercent = 0.0
                End If
                _parameters(0).Data(_colCount) = _matrix(_settings.BetaCount, _dataRow)
                _parameters(1).Data(_colCount) = _observedValues(_dataRow)
                _parameters(2).Data(_colCount) = _deviationPercent
                _parameters(3).Data(_colCount) = Math.Abs(_deviationPercent - 1.0) * 100.0
            End If
        Next

        ' Statistics are computed only when at least two rows qualify. Otherwise the four `Count`
        ' fields are left as they were.
        If _colCount >= 2 Then
            For _fillIndex = 0 To 3
                _parameters(_fillIndex).Count = _colCount
                Call ParameterOptimizer.ComputeStats(_parameters(_fillIndex))
            Next
        End If

        ' The first formula text is built per group. Every slot starts as the same StringTable
        ' entry, which serves as the "nothing yet" value in the comparisons below.
        ReDim _headers(_settings.MaxGroup)
        ReDim _footers(_settings.MaxGroup)
        ReDim _rowLabels(_settings.MaxGroup)
        ReDim _columnOrder(_settings.MaxGroup)
        _authorName = StringTable.GetString(926959)

        For _fillIndex = 0 To _settings.MaxGroup
            _headers(_fillIndex) = StringTable.GetString(926959)
            _footers(_fillIndex) = StringTable.GetString(926959)
            _rowLabels(_fillIndex) = StringTable.GetString(926959)
        Next

        ' Each term adds its name and bracketed placeholder to its group's text. Types 2 and 1 go
        ' into `_footers` (modes 1 and 2), and type 0 goes into `_rowLabels` (mode 3).
        ' `_columnOrder` marks the groups that received a term.
        For _fillIndex = 1 To _settings.TermCount
            With _settings.Terms(_fillIndex)
                _columnOrder(.Group) = 1
                _headerText = Trim(.XVar.VarName)
                _notes = StringTable.GetString(37189) & .BetaName & StringTable.GetString(36888)
                Call ValueFormatter.TrimText(_notes, StringTable.GetString(50054))
                Select Case .Type
                    Case 2
                        Call ParameterOptimizer.AddTermText(1, _footers(.Group), _headerText, _notes)
                    Case 1
                        Call ParameterOptimizer.AddTermText(2, _footers(.Group), _headerText, _notes)
                    Case 0
                        Call ParameterOptimizer.AddTermText(3, _rowLabels(.Group), _headerText, _notes)
                End Select
            End With
        Next

        ' Mode 0 merges each group's two parts into `_headers` for that group.
        For _fillIndex = 0 To _settings.MaxGroup
            Call ParameterOptimizer.AddTermText(0, _footers(_fillIndex), _rowLabels(_fillIndex), _headers(_fillIndex))
        Next

        ' Non-empty groups 1 to `MaxGroup` are joined in order, wrapping the first differently
        ' from the rest. Group 0, if non-empty, is then placed in front.
        For _fillIndex = 1 To _settings.MaxGroup
            If _headers(_fillIndex) <> StringTable.GetString(926959) Then
                If _authorName = StringTable.GetString(926959) Then
                    _authorName = StringTable.GetString(37189) & _headers(_fillIndex) & StringTable.GetString(36888)
                Else
                    _authorName = _authorName & StringTable.GetString(924461) & _headers(_fillIndex) & StringTable.GetString(36888)
                End If
            End If
        Next

        If _headers(0) <> StringTable.GetString(926959) Then
            If _authorName = StringTable.GetString(926959) Then
                _authorName = _headers(0)
            Else
                _authorName = _headers(0) & StringTable.GetString(560969) & _authorName & StringTable.GetString(36888)
            End If
        End If
        _unitText = _authorName

        ' Each term's BetaName placeholder is replaced by its fitted Beta. The plain CStr form
        ' goes here, and the form using _betaFormat goes into _dateText below.
        For _fillIndex = 1 To _settings.TermCount
            With _settings.Terms(_fillIndex)
                ' The term's fitted `Beta` is turned into text with `CStr`, wrapped the same way
                ' as its placeholder, and substituted for it.
                _labelText = StringTable.GetString(37189) & CStr(.Beta) & StringTable.GetString(36888)
                _notes = StringTable.GetString(37189) & .BetaName & StringTable.GetString(36888)
                _unitText = ValueFormatter.ResolveLabel(0, _unitText, _notes, _labelText)
            End With
        Next

        ' A second formula text is built with `AddTermLabel` and its own joining strings. It goes
        ' through the same steps as the first and ends in `_dateText`.
        ReDim _columnLabels(_settings.MaxGroup)
        ReDim _rowNames(_settings.MaxGroup)
        ReDim _columnNames(_settings.MaxGroup)
        ReDim _sectionOrder(_settings.MaxGroup)
        _versionText = StringTable.GetString(926959)

        For _fillIndex = 0 To _settings.MaxGroup
            _columnLabels(_fillIndex) = StringTable.GetString(926959)
            _rowNames(_fillIndex) = StringTable.GetString(926959)
            _columnNames(_fillIndex) = StringTable.GetString(926959)
        Next

        For _fillIndex = 1 To _settings.TermCount
            With _settings.Terms(_fillIndex)
                _sectionOrder(.Group) = 1
                _footerText = Trim(.XVar.VarName)
                _sourceName = StringTable.GetString(37189) & .BetaName & StringTable.GetString(36888)
                Call ValueFormatter.TrimText(_sourceName, StringTable.GetString(50054))
                Select Case .Type
                    Case 2
                        Call ParameterOptimizer.AddTermLabel(1, _rowNames(.Group), _footerText, _sourceName)
                    Case 1
                        Call ParameterOptimizer.AddTermLabel(2, _rowNames(.Group), _footerText, _sourceName)
                    Case 0
                        Call ParameterOptimizer.AddTermLabel(3, _columnNames(.Group), _footerText, _sourceName)
                End Select
            End With
        Next

        For _fillIndex = 0 To _settings.MaxGroup
            Call ParameterOptimizer.AddTermLabel(0, _rowNames(_fillIndex), _columnNames(_fillIndex), _columnLabels(_fillIndex))
        Next

        For _fillIndex = 1 To _settings.MaxGroup
            If _columnLabels(_fillIndex) <> StringTable.GetString(926959) Then
                If _versionText = StringTable.GetString(926959) Then
                    _versionText = StringTable.GetString(37189) & _columnLabels(_fillIndex) & StringTable.GetString(36888)
                Else
                    _versionText = _versionText & StringTable.GetString(1080330) & _columnLabels(_fillIndex) & StringTable.GetString(36888)
                End If
            End If
        Next

        If _columnLabels(0) <> StringTable.GetString(926959) Then
            If _versionText = StringTable.GetString(926959) Then
                _versionText = _columnLabels(0)
            Else
                _versionText = _columnLabels(0) & StringTable.GetString(1080339) & _versionText & StringTable.GetString(36888)
            End If
        End If
        _dateText = _versionText

        For _fillIndex = 1 To _settings.TermCount
            With _settings.Terms(_fillIndex)
                ' Here each `Beta` is formatted with `_betaFormat` (from record 437) before
                ' substitution, unlike the `CStr` form used for `_unitText`.
                _labelCode = StringTable.GetString(37189) & ValueFormatter.FormatValue(.Beta, _betaFormat) & StringTable.GetString(36888)
                _sourceName = StringTable.GetString(37189) & .BetaName & StringTable.GetString(36888)
                _dateText = ValueFormatter.ResolveLabel(0, _dateText, _sourceName, _labelCode)
            End With
        Next

        ' `GroupList` names only the groups that received at least one term. Group 0 comes first
        ' with no separator, the first later group gets the opening string and each following one
        ' a separator, and a closing string ends the list.
        If _columnOrder(0) = 1 Then
            _settings.GroupList = _settings.GroupNames(0)
        Else
            _settings.GroupList = ""
        End If

        _formatFirstColumn = StringTable.GetString(37189)

        For _fillIndex = 1 To _settings.MaxGroup
            If _columnOrder(_fillIndex) = 1 Then
                _settings.GroupList = _settings.GroupList & _formatFirstColumn & _settings.GroupNames(_fillIndex)
                _formatFirstColumn = StringTable.GetString(339469)
            End If
        Next

        _settings.GroupList = _settings.GroupList & StringTable.GetString(36888)

        ' Each optional report section is written only when its setting read near the top is
        ' non-zero (or 1 for the detail rows).
        If _cellCount <> 0 Then
            Call WriteSummarySheet()
        End If

        If _settings.ShowDetail = 1 Then
            Call WriteDetailRows()
        End If

        ' Stepped rows need record 357 to be exactly 1 and a positive `StepCount`, which is not
        ' set in this method.
        If _sectionCount = 1 And _settings.StepCount > 0 Then
            Call WriteSteppedRows()
        End If

        If _columnStride <> 0 Then
            Call WriteBetaTable()
        End If

        If _sheetVersion <> 0 Then
            Call WriteRuleTable()
        End If

        If _rowStride <> 0 Then
            Call WriteSummaryA()
        End If

        If _optionCount <> 0 Then
            Call WriteSummaryB()
        End If

        ' The residuals and the fit table are always written. The fit table is written three times
        ' with `_reportMode` 2, 0 and 1 in that order, and the mode is left at 1.
        Call WriteResiduals()
        _reportMode = 2
        Call WriteFitTable()
        _reportMode = 0
        Call WriteFitTable()
        _reportMode = 1
        Call WriteFitTable()

        Call AccumulateWeights()

        Call ProgressReporter.DoEvents()

        ' Reserves section slots using `_passCount` and the section lists and names loaded at the
        ' start by `LoadLabels`.
        Call ReportPrinter.ReserveSectionSlots(_passCount, _cycleLimit, _sectionLists, _sectionNames)

        Call _panel.WriteProcSettingsReport(1, _cell)
' Common exit for every path: the page display is refreshed and the cursor restored, even when the
' run ended early.
ClnExit:
        Call ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
' Any runtime error after `On Error` lands here. `Resume ClnExit` clears the error state before
' the common exit.
ErrR:
        Cursor.Current = Cursors.Default
        Call StringSplitter.ShowFatalError()
        Resume ClnExit
' `_pointCount` 15 marks the failed range-label split, which is reported together with the label.
' Every other early stop shows the text stored in `_outputPath`.
EndRtn:
        Cursor.Current = Cursors.Default
        If _pointCount = 15 Then
            MsgBox(StringTable.GetString(1077841) & _seriesLabel, MsgBoxStyle.OkOnly)
        Else
            MsgBox(_outputPath, MsgBoxStyle.OkOnly)
        End If
        GoTo ClnExit

    End Sub
End Class
End Namespace
