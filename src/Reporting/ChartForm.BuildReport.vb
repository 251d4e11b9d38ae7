' Turns the panel's cell values into a report. BuildReport reads options, format codes, confidence
' and limit settings and factor variables from fixed cell indexes into _format and other shared
' fields, validating as it goes, then runs Calculate and writes the chosen sections, plots and a
' picture section. A validation failure sets _errorMessage and jumps to ShowMessage, which shows
' the text and ends before any section is written. Run-time errors after On Error jump to
' ErrorTrap, which reports a fatal error and resumes at ResumePoint. The order matters: _format
' must be filled before the factor list is built, and the factor list and _rowValues must exist
' before Calculate. Calculate must succeed before any WriteSection call, and each of those calls
' receives the shared _format, _seriesData and _gridCube.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting

    Partial Friend NotInheritable Class ChartForm

#Region "  Main Routine  "

        ''' <summary>
        ''' Builds the whole report from the panel cells. Any bad input ends at ShowMessage with the
        ''' text in _errorMessage, and run-time errors go to ErrorTrap.
        ''' </summary>
        Friend Sub BuildReport(ByRef mode As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)

            Dim lateArgs() As Object
            Dim copyBack() As Boolean
            Dim lateResult As Object

            ' The cell array and panel go into fields, so the rest of this routine and the methods
            ' it calls work through _cellStyles and _panelForm rather than the parameters.
            _cellStyles = cells
            _panelForm = panel
            ' These per-run resets come before the error handler is installed, so a failure here
            ' is not routed to ErrorTrap. The wait cursor set here is restored on every exit
            ' label.
            ReportPrinter.InitializeRuler(_headerSettings.TitleRuler)
            FitArrayHelper.InitializeInput(_scatterInput)
            PlotCanvas.InitializePlot(_linePlotParams)
            FitArrayHelper.AllocatePlots(1, _scatterPlots)
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            ' _columnNames gets slots 0 to 2 and is later passed to WritePictureSection.
            ReDim _columnNames(2)

            On Error GoTo ErrorTrap

            ValueTools.LoadLabels(mode, _labels)
            ' A stored 1 in cell 15 becomes label option 0 and any other value becomes 2. Every
            ' GetFormatCode call below takes this option, so it must be set first.
            _format.LabelOption = CInt(_cellStyles(15).Values(0))
            If _format.LabelOption = 1 Then
                _format.LabelOption = 0
            Else
                _format.LabelOption = 2
            End If

            ' A non-empty _errorMessage after parsing signals a parse error. It gets a prefix and is
            ' shown without building the report.
            SpecParser.ParseDistributionSpec(CStr(_cellStyles(77).Values(0)), StringTable.GetString(199037), -1.0E+100, 1.0E+100, _format.NullCount, _format.NullValues, _errorMessage)
            If Len(_errorMessage) > 0 Then
                _errorMessage = StringTable.GetString(1249035) & _errorMessage
                GoTo ShowMessage
            End If

            ' Each format code comes from its own cell plus the label option. CountFormat and
            ' SizeFormat both read cell 13, so they always receive the same code.
            _format.ValueFormat = ValueFormatter.GetFormatCode(_cellStyles(133).Values(0), _format.LabelOption)
            _format.PercentFormat = ValueFormatter.GetFormatCode(_cellStyles(134).Values(0), _format.LabelOption)
            _format.ProportionFormat = ValueFormatter.GetFormatCode(_cellStyles(137).Values(0), _format.LabelOption)
            _format.CountFormat = ValueFormatter.GetFormatCode(_cellStyles(13).Values(0), _format.LabelOption)
            _format.StatFormat = ValueFormatter.GetFormatCode(_cellStyles(69).Values(0), _format.LabelOption)
            _format.ProbFormat = ValueFormatter.GetFormatCode(_cellStyles(75).Values(0), _format.LabelOption)
            _format.SizeFormat = ValueFormatter.GetFormatCode(_cellStyles(13).Values(0), _format.LabelOption)
            _format.ZFormat = ValueFormatter.GetFormatCode(_cellStyles(70).Values(0), _format.LabelOption)
            ' CInt rounds half to even, so a stored 2.5 gives 2 decimals and 3.5 gives 4.
            _format.Decimals = CInt(MathHelper.ReadDouble(_cellStyles(73).Values(0)))

            ' A Math member named by the string table is called late-bound on cell 74. With
            ' copyBack set to True, the runtime reports whether the argument was changed through a
            ' ByRef parameter, and if so the new value is written back into the cell before the
            ' result is kept as ShowDefinitions.
            lateArgs = New Object() {_cellStyles(74).Values(0)}
            copyBack = New Boolean() {True}
            lateResult = NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), lateArgs, Nothing, Nothing, copyBack)
            If copyBack(0) Then
                _cellStyles(74).Values(0) = lateArgs(0)
            End If
            _format.ShowDefinitions = CInt(lateResult)

            ' Cell 71 holds the confidence level as a percentage from 0 to 100. A failed read
            ' raises _readErrors and stops the run.
            ReadBoundedValue(_cellStyles(71).Values(0), 0, 1, 0.0, 100.0, _format.Alpha, _readErrors)
            If _readErrors > 0 Then
                _errorMessage = StringTable.GetString(1247886)
                GoTo ShowMessage
            End If
            ' The percentage becomes a two-sided error rate: 95 gives (100 - 95) / 100 = 0.05.
            ' ZValue is the absolute quantile at 0.05 / 2 = 0.025, about 1.96 when
            ' ComputeNormalQuantile returns the standard normal quantile.
            _format.Alpha = (100.0 - _format.Alpha) / 100.0
            _format.ZValue = Math.Abs(NormalDistribution.ComputeNormalQuantile(_format.Alpha / 2.0))
            ' Both confidence strings turn the rate back into a percentage, so 0.05 shows as 95
            ' plus the same suffix string. The text uses PercentFormat, while the label uses a
            ' fixed format string from the table.
            _format.ConfidenceText = ValueFormatter.FormatValue(100.0 * (1.0 - _format.Alpha), _format.PercentFormat) & StringTable.GetString(29085)
            _format.ConfidenceLabel = StringTable.GetString(50054) & Format(100.0 * (1.0 - _format.Alpha), StringTable.GetString(896481)) & StringTable.GetString(29085)
            ' With TailAlpha 0.025 the tail label shows 2.5, the two-sided label 95 and the
            ' one-sided label 97.5.
            _format.TailAlphaLabel = StringTable.GetString(50054) & Format(100.0 * _format.TailAlpha, StringTable.GetString(896481)) & StringTable.GetString(29085)
            _format.TwoSidedLabel = StringTable.GetString(50054) & Format(100.0 * (1.0 - 2.0 * _format.TailAlpha), StringTable.GetString(896481)) & StringTable.GetString(29085)
            _format.OneSidedLabel = StringTable.GetString(50054) & Format(100.0 * (1.0 - _format.TailAlpha), StringTable.GetString(896481)) & StringTable.GetString(29085)
            ' The bounds are made symmetric about zero from UpBound and take their z from the
            ' one-tail rate TailAlpha, not from the two-sided Alpha above.
            _format.Bounds.LowBound = -_format.Bounds.UpBound
            _format.Bounds.Alpha = _format.TailAlpha
            _format.Bounds.Z = Math.Abs(NormalDistribution.ComputeNormalQuantile(_format.TailAlpha))

            ' Both limits must lie between 0 and 1.
            ReadBoundedValue(_cellStyles(84).Values(0), 1, 1, 0.0, 1.0, _format.LowerLimit, _readErrors)
            ReadBoundedValue(_cellStyles(85).Values(0), 1, 1, 0.0, 1.0, _format.UpperLimit, _otherReadErrors)
            ' _readErrors and _otherReadErrors act as error flags here, and any nonzero flag rejects the limits.
            ' The flag set while reading the confidence level is tested before it is overwritten.
            If _readErrors + _otherReadErrors > 0 Then
                _errorMessage = StringTable.GetString(1248011)
                GoTo ShowMessage
            End If
            ' Equal limits are rejected as well as reversed ones, so past this check LowerLimit is
            ' strictly below UpperLimit.
            If _format.LowerLimit >= _format.UpperLimit Then
                _errorMessage = StringTable.GetString(1248090)
                GoTo ShowMessage
            End If

            ' A limit of exactly 0 or 1 has an infinite normal quantile, so those ends are pinned
            ' at z = -7 and z = 7 instead of calling ComputeNormalQuantile.
            If _format.LowerLimit <= 0.0 Then
                _format.LowerZ = -7.0
            Else
                _format.LowerZ = NormalDistribution.ComputeNormalQuantile(_format.LowerLimit)
            End If
            If _format.UpperLimit >= 1.0 Then
                _format.UpperZ = 7.0
            Else
                _format.UpperZ = NormalDistribution.ComputeNormalQuantile(_format.UpperLimit)
            End If
            ' After the ordering check LimitWidth is positive, so this guard passes. Limits 0.2
            ' and 0.6 give width 0.4, a first LogRatio of 0.4 * 0.8 / 2 = 0.16, then Log(0.56 /
            ' 0.24), about 0.847. The denominator is width times (1 - midpoint), which stays
            ' positive because the midpoint is below 1 whenever lower < upper <= 1.
            _format.LimitWidth = _format.UpperLimit - _format.LowerLimit
            If _format.LimitWidth > 0.0 Then
                _format.LogRatio = _format.LimitWidth * (_format.UpperLimit + _format.LowerLimit) / 2.0
                _format.LogRatio = Math.Log((_format.LimitWidth + _format.LogRatio) / (_format.LimitWidth - _format.LogRatio))
            End If

            _format.SortOption = CInt(_cellStyles(4).Values(0))
            _format.DisplayOption = CInt(_cellStyles(138).Values(0))

            ' This is the same late-bound pattern as for cell 74, here calling a Strings member
            ' named by the string table on cell 2. The result becomes _fileName, which every
            ' WriteSection call receives.
            lateArgs = New Object() {_cellStyles(2).Values(0)}
            copyBack = New Boolean() {True}
            lateResult = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), lateArgs, Nothing, Nothing, copyBack)
            If copyBack(0) Then
                _cellStyles(2).Values(0) = lateArgs(0)
            End If
            _fileName = CStr(lateResult)

            ' Cell 8 holds the sample count. NumSurvivors stores one less and SampleCount adds it
            ' back, so a stored 5 gives NumSurvivors 4 and SampleCount 5.
            _linePlotParams.NumSurvivors = CInt(MathHelper.ReadDouble(_cellStyles(8).Values(0)) - 1.0)
            _linePlotParams.ReportSubTitle = CStr(_cellStyles(20).Values(0))
            _format.SubTitle = _linePlotParams.ReportSubTitle
            _linePlotParams.PlotSubtitle = ""
            _format.SampleCount = _linePlotParams.NumSurvivors + 1

            ' Cell 9 is read here as the chart proportion and read again into Chart.FirstValue
            ' when ShowReport8 is on.
            ReadBoundedValue(_cellStyles(9).Values(0), 0, 1, 0.0, 1.0, _format.Chart.Proportion, _otherReadErrors)
            If _otherReadErrors > 0 Then
                _errorMessage = StringTable.GetString(1248207)
                GoTo ShowMessage
            End If

            ' Each of these sixteen values comes from its own cell through ReadFirstValue. In this
            ' routine they matter only through their sum.
            _itemCount = SpecParser.ReadFirstValue(0, _cellStyles(67).Values(0))
            _valueCount = SpecParser.ReadFirstValue(0, _cellStyles(68).Values(0))
            _dataColumns = SpecParser.ReadFirstValue(0, _cellStyles(41).Values(0))
            _dataRows = SpecParser.ReadFirstValue(0, _cellStyles(59).Values(0))
            _precision = SpecParser.ReadFirstValue(0, _cellStyles(60).Values(0))
            _firstIndex = SpecParser.ReadFirstValue(0, _cellStyles(61).Values(0))
            _lastIndex = SpecParser.ReadFirstValue(0, _cellStyles(62).Values(0))
            _startIndex = SpecParser.ReadFirstValue(0, _cellStyles(63).Values(0))
            _endIndex = SpecParser.ReadFirstValue(0, _cellStyles(64).Values(0))
            _stepSize = SpecParser.ReadFirstValue(0, _cellStyles(65).Values(0))
            _offset = SpecParser.ReadFirstValue(0, _cellStyles(66).Values(0))
            _flags = SpecParser.ReadFirstValue(0, _cellStyles(141).Values(0))
            _mode = SpecParser.ReadFirstValue(0, _cellStyles(142).Values(0))
            _option = SpecParser.ReadFirstValue(0, _cellStyles(143).Values(0))
            _kind = SpecParser.ReadFirstValue(0, _cellStyles(144).Values(0))
            _code = SpecParser.ReadFirstValue(0, _cellStyles(145).Values(0))

            ' Only when the sum of the sixteen values is positive is the second null-value spec in
            ' cell 78 parsed, with the same bounds as cell 77 and its own message prefix. When all
            ' sixteen are 0, it is skipped.
            _sectionIndex = _valueCount + _dataColumns + _dataRows + _precision + _firstIndex + _itemCount + _startIndex + _endIndex + _lastIndex + _stepSize + _offset + _flags + _mode + _option + _kind + _code
            If _sectionIndex > 0 Then
                SpecParser.ParseDistributionSpec(CStr(_cellStyles(78).Values(0)), StringTable.GetString(199037), -1.0E+100, 1.0E+100, _format.SecondNullCount, _format.SecondNullValues, _errorMessage)
                If Len(_errorMessage) > 0 Then
                    _errorMessage = StringTable.GetString(1248298) & _errorMessage
                    GoTo ShowMessage
                End If
            End If

            ' These option fields are copied from their cells with CInt and not checked.
            ' ShowReport15 reads cell 19, the same cell as Option19.
            _format.Option17 = CInt(_cellStyles(17).Values(0))
            _format.Option10 = CInt(_cellStyles(10).Values(0))
            _format.Option18 = CInt(_cellStyles(18).Values(0))
            _format.Option12 = CInt(_cellStyles(12).Values(0))
            _format.Option80 = CInt(_cellStyles(80).Values(0))
            _format.Option81 = CInt(_cellStyles(81).Values(0))
            _format.ShowPlots = CInt(_cellStyles(16).Values(0))
            _format.Option19 = CInt(_cellStyles(19).Values(0))
            _format.Option82 = CInt(_cellStyles(82).Values(0))
            _format.Option83 = CInt(_cellStyles(83).Values(0))
            _format.NameFormat = CInt(_cellStyles(14).Values(0))
            _format.ShowReport1 = CInt(_cellStyles(110).Values(0))
            _format.ShowReport2 = CInt(_cellStyles(111).Values(0))
            _format.ShowReport3 = CInt(_cellStyles(112).Values(0))
            _format.ShowReport4 = CInt(_cellStyles(113).Values(0))
            _format.ShowReport5 = CInt(_cellStyles(114).Values(0))
            _format.ShowReport6 = CInt(_cellStyles(115).Values(0))
            _format.ShowReport7 = CInt(_cellStyles(116).Values(0))
            _format.ShowReport8 = CInt(_cellStyles(117).Values(0))
            _format.ShowReport9 = CInt(_cellStyles(119).Values(0))
            _format.ShowReport10 = CInt(_cellStyles(120).Values(0))
            _format.ShowExtra = CInt(_cellStyles(121).Values(0))
            _format.ShowReport11 = CInt(_cellStyles(122).Values(0))
            _format.ShowReport12 = CInt(_cellStyles(123).Values(0))
            _format.ShowReport13 = CInt(_cellStyles(124).Values(0))
            _format.ShowReport15 = CInt(_cellStyles(19).Values(0))
            _format.ShowReport16 = CInt(_cellStyles(131).Values(0))

            ' Turning on section 8, 12 or 13 also enables a chart series whose value is read from
            ' cell 9, 135 or 125. Each Show flag ends as 0 or 1 whatever the cell held.
            If _format.ShowReport8 <> 0 Then
                _format.Chart.ShowFirst = 1
                ReadBoundedValue(_cellStyles(9).Values(0), 0, 1, 0.0, 1.0, _format.Chart.FirstValue, _otherReadErrors)
            Else
                _format.Chart.ShowFirst = 0
            End If

            If _format.ShowReport12 <> 0 Then
                _format.Chart.ShowSecond = 1
                ReadBoundedValue(_cellStyles(135).Values(0), 0, 1, 0.0, 1.0, _format.Chart.SecondValue, _otherReadErrors)
            Else
                _format.Chart.ShowSecond = 0
            End If

            If _format.ShowReport13 <> 0 Then
                _format.Chart.ShowThird = 1
                ReadBoundedValue(_cellStyles(125).Values(0), 0, 1, 0.0, 1.0, _format.Chart.ThirdValue, _otherReadErrors)
                _format.ValueSource = CInt(_cellStyles(118).Values(0))
                ' ValueSource 0 reads four non-negative limits and stops the run when Limit1 and
                ' Limit4 differ by less than 1E-8 (for example, both 5). Any other source parses a
                ' value list from cell 11 instead, with its own message prefix.
                If _format.ValueSource = 0 Then
                    ReadBoundedValue(_cellStyles(126).Values(0), 0, 1, 0.0, 1.0E+100, _format.Limit1, _otherReadErrors)
                    ReadBoundedValue(_cellStyles(127).Values(0), 0, 1, 0.0, 1.0E+100, _format.Limit2, _otherReadErrors)
                    ReadBoundedValue(_cellStyles(128).Values(0), 0, 1, 0.0, 1.0E+100, _format.Limit3, _otherReadErrors)
                    ReadBoundedValue(_cellStyles(129).Values(0), 0, 1, 0.0, 1.0E+100, _format.Limit4, _otherReadErrors)
                    If Math.Abs(_format.Limit4 - _format.Limit1) < 0.00000001 Then
                        _errorMessage = StringTable.GetString(1249096)
                        GoTo ShowMessage
                    End If
                Else
                    SpecParser.ParseDistributionSpec(CStr(_cellStyles(11).Values(0)), StringTable.GetString(425072), -1.0E+100, 1.0E+100, _format.ListCount, _format.ListValues, _errorMessage)
                    If Len(_errorMessage) > 0 Then
                        _errorMessage = StringTable.GetString(1247837) & _errorMessage
                        GoTo ShowMessage
                    End If
                End If
                ' ShowReport14 is read only when section 13 is on, and it gates section 113,
                ' written right after section 112.
                _format.ShowReport14 = CInt(_cellStyles(136).Values(0))
            Else
                _format.Chart.ShowThird = 0
            End If

            ' Or on two integers is bitwise, so the weight in cell 139 is read when either flag is
            ' nonzero.
            If (_format.ShowReport15 Or _format.ShowReport16) <> 0 Then
                ReadBoundedValue(_cellStyles(139).Values(0), 0, 1, 0.0, 1.0, _format.Weight, _otherReadErrors)
            End If

            ' ResponseFactors is sized to hold slot 1 before reading. Exactly one response
            ' variable is required, so both zero and two stop the run.
            ReDim _format.ResponseFactors(1)
            CellWriter.ReadVariables(_cellStyles(1).Values(0), 0, 0, _format.ResponseCount, _format.ResponseFactors)
            If _format.ResponseCount <> 1 Then
                _errorMessage = StringTable.GetString(1249155)
                GoTo ShowMessage
            End If
            ' The type is set on the response record before it is cloned into AllFactors, so the
            ' combined list starts from the adjusted record.
            _format.ResponseFactors(1).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric

            CellWriter.ReadVariables(_cellStyles(3).Values(0), 0, 0, _format.GroupCount, _format.GroupFactors)
            If _format.GroupCount < 1 Then
                _errorMessage = StringTable.GetString(1249254)
                GoTo ShowMessage
            End If

            ' A second factor is read only when there is exactly one group. If several are listed,
            ' only the first is kept and SecondCount is clamped to 1. With two or more groups,
            ' SecondCount is 0.
            If _format.GroupCount = 1 Then
                ReDim _format.SecondFactors(1)
                CellWriter.ReadVariables(_cellStyles(5).Values(0), 0, 0, _format.SecondCount, _format.SecondFactors)
                If _format.SecondCount >= 1 Then
                    _format.SecondCount = 1
                    _format.SecondFactors(1).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                End If
            Else
                _format.SecondCount = 0
            End If

            ' Zero or one extra variable is accepted, and more stops the run.
            CellWriter.ReadVariables(_cellStyles(6).Values(0), 0, 0, _format.ExtraCount, _format.ExtraFactors)
            If _format.ExtraCount > 1 Then
                _errorMessage = StringTable.GetString(1249347)
                GoTo ShowMessage
            End If

            ' The sum only sizes AllFactors; FactorCount is then reused as a running position and
            ' ends equal to the sum again. The response sits at 1 and the groups start at 2,
            ' followed by the second and extra factors, whose indexes stay 0 when absent. Two
            ' groups plus one extra give size 4, with groups at 2 and 3, ExtraIndex 4 and
            ' SecondIndex 0.
            _format.FactorCount = _format.ExtraCount + _format.ResponseCount + _format.GroupCount + _format.SecondCount
            ReDim _format.AllFactors(_format.FactorCount)
            _format.FactorCount = 1
            _format.ResponseIndex = 1
            _format.GroupIndex = 2
            _format.SecondIndex = 0
            _format.ExtraIndex = 0
            _format.AllFactors(_format.FactorCount) = CType(_format.ResponseFactors(1).Clone(), Factors.FactorType)
            _format.ResponseName = _format.ResponseFactors(1).VarName

            For _loopIndex = 1 To _format.GroupCount
                _format.FactorCount = _format.FactorCount + 1
                _format.AllFactors(_format.FactorCount) = CType(_format.GroupFactors(_loopIndex).Clone(), Factors.FactorType)
            Next

            If _format.SecondCount > 0 Then
                _format.FactorCount = _format.FactorCount + 1
                _format.SecondIndex = _format.FactorCount
                _format.AllFactors(_format.FactorCount) = CType(_format.SecondFactors(1).Clone(), Factors.FactorType)
            End If

            If _format.ExtraCount > 0 Then
                _format.FactorCount = _format.FactorCount + 1
                _format.ExtraIndex = _format.FactorCount
                _format.AllFactors(_format.FactorCount) = CType(_format.ExtraFactors(1).Clone(), Factors.FactorType)
            End If

            ' _maxVarNo ends as the largest VarNo among all factors and sizes _rowValues below.
            ReDim _seriesNames(_format.FactorCount)
            ' _values and _seriesNames are indexed like AllFactors: each slot holds a clone of
            ' that factor's Var and its display name in the chosen name format.
            ReDim _values(_format.FactorCount)
            _maxVarNo = 0
            For _loopIndex = 1 To _format.FactorCount
                _seriesNames(_loopIndex) = ColumnWriter.FormatFactor(_format.AllFactors(_loopIndex), _format.NameFormat, 0)
                _values(_loopIndex) = CType(_format.AllFactors(_loopIndex).Var.Clone(), DataTypes.ValueType)
                If _maxVarNo < _format.AllFactors(_loopIndex).Var.VarNo Then
                    _maxVarNo = _format.AllFactors(_loopIndex).Var.VarNo
                End If
            Next

            ' _selectedIndex starts each run at 0. The picture section near the end is written
            ' only if it is positive by then.
            _selectedIndex = 0
            ReportPrinter.ResetDocument(_headerSettings)
            InitializeResults()
            _format.Chart.Alpha = _format.Alpha
            _format.RowCount = CellWriter.GetCount()
            ' _rowValues is indexed by VarNo, so it is sized by the largest VarNo found above
            ' rather than by the factor count.
            ReDim _rowValues(_maxVarNo)

            ' Calculate reports failure through _errorMessage. Every earlier check leaves it empty, so
            ' any text here comes from Calculate and stops the run before any section is written.
            Calculate()
            If Len(_errorMessage) > 0 Then
                GoTo ShowMessage
            End If

            ' Section 10 is always written once the calculation succeeds. The optional sections
            ' follow in fixed order, 100 to 115, each written only when its flag is positive.
            CrossProducts.WriteSection(10, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            ProgressReporter.DoEvents()
            ' The notes box gets one table message before the optional sections and another after
            ' them.
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1248552))

            If _format.ShowReport1 > 0 Then
                CrossProducts.WriteSection(100, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            If _format.ShowReport2 > 0 Then
                CrossProducts.WriteSection(101, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            If _format.ShowReport3 > 0 Then
                CrossProducts.WriteSection(102, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            If _format.ShowReport4 > 0 Then
                CrossProducts.WriteSection(103, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            If _format.ShowReport5 > 0 Then
                CrossProducts.WriteSection(104, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            If _format.ShowReport6 > 0 Then
                CrossProducts.WriteSection(105, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            If _format.ShowReport7 > 0 Then
                CrossProducts.WriteSection(106, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            If _format.ShowReport8 > 0 Then
                CrossProducts.WriteSection(107, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            If _format.ShowReport9 > 0 Then
                CrossProducts.WriteSection(108, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            If _format.ShowReport10 > 0 Then
                CrossProducts.WriteSection(109, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            If _format.ShowReport11 > 0 Then
                CrossProducts.WriteSection(110, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            If _format.ShowReport12 > 0 Then
                CrossProducts.WriteSection(111, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            ' Nesting keeps section 113 tied to section 112: it can appear only when section 13 is
            ' on, and always right after it.
            If _format.ShowReport13 > 0 Then
                CrossProducts.WriteSection(112, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
                If _format.ShowReport14 <> 0 Then
                    CrossProducts.WriteSection(113, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
                End If
            End If
            If _format.ShowReport15 > 0 Then
                CrossProducts.WriteSection(114, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If
            If _format.ShowReport16 > 0 Then
                CrossProducts.WriteSection(115, _format, _seriesData, _gridCube, _fileName, _headerSettings, _rulers)
            End If

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(809633))

            ' Plots depend on a nonzero ShowPlots, unlike the sections above, which need a
            ' positive flag.
            If _format.ShowPlots <> 0 Then
                WritePlots()
            End If

            ' The picture section sets two header flags first. When ShowDefinitions is nonzero,
            ' two definition texts are written after it.
            If _selectedIndex > 0 Then
                _headerSettings.PictureSizeFlag = 1
                _headerSettings.FirstSectionTitle = 1
                ReportPrinter.WritePictureSection(_selectedIndex, StringTable.GetString(842708), 11, 11, 3, _columnNames, _axisIndex, _labels, _rulers, _sectionLists, _headerSettings)
                If _format.ShowDefinitions <> 0 Then
                    ReportPrinter.WriteCells(StringTable.GetString(1249446), 0, _headerSettings)
                    ReportPrinter.WriteCells(StringTable.GetString(1249668), 0, _headerSettings)
                End If
            End If

            ' These closing steps run on every successful path, whether or not a picture section
            ' was written.
            ReportPrinter.ReserveSectionSlots(0, _axisIndex, _sectionLists, _labels)
            _panelForm.WriteProcSettingsReport(1, _headerSettings)
            FinishReport()

' Normal completion falls into ResumePoint, and ErrorTrap resumes here too, so both paths refresh
' the page display and restore the cursor.
ResumePoint:
            ReportPrinter.RefreshPageDisplay(True)
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Exit Sub

' Resume ResumePoint clears the pending error and then finishes like a successful run.
ErrorTrap:
            System.Windows.Forms.Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            Resume ResumePoint

' ShowMessage is reached only by GoTo, since the normal path leaves at Exit Sub. It restores the
' cursor and shows _errorMessage, then ends without refreshing the page display.
ShowMessage:
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MsgBox(_errorMessage)

        End Sub

#End Region

    End Class

End Namespace
