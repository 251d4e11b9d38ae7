' Reads a panel's option cells into the shared _lineStyle settings, checks them, builds the list
' of analysis variables, computes the tables, and writes the chosen report sections and plots.
' Every setting comes from a fixed index of the stored items array, always from Values(0). Most
' settings are copied straight into _lineStyle, which each later CrossProducts.WriteReport call
' receives together with the ruler, grid and header fields. Checks run in a fixed order, and the
' first failure sets _errorMessage and jumps to ShowMessage, so nothing after it is read. Runtime
' errors go to ErrorHandler instead, and ComputeTables must succeed before any section is written.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
Partial Friend NotInheritable Class CrossTabAnalyzer

    ''' <summary>
    ''' items becomes _sectionItems, form becomes _panel for the notes box and the settings report,
    ''' and status goes on to ValueTools.LoadLabels. items must reach index 164, the highest index
    ''' read here. A shorter array raises a runtime error, and only lines after the On Error
    ''' statement send that error to ErrorHandler.
    ''' </summary>
    Friend Sub BuildPanelReport(ByRef status As Int32, ByRef items As ReportTypes.CellRecord(), ByRef form As FENBEFEN.PanelFrm)
        _sectionItems = items
        _panel = form
        ' These set-up calls and the cursor change run before On Error is installed, so an error
        ' among them does not reach ErrorHandler.
        ReportPrinter.InitializeRuler(_heSettings.TitleRuler)
        FitArrayHelper.InitScatPlotInput(_scatPlotInput)
        PlotCanvas.InitLinePlot(_linePlotParams)
        FitArrayHelper.InitScatterPlots(1, _scatterPlots)
        ' The wait cursor is set back to Default on every exit path: Finish, ErrorHandler and
        ' ShowMessage.
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ' ReDim without Preserve gives _columnHeaders indices 0 to 2 and drops any earlier
        ' contents.
        ReDim _columnHeaders(2)

        ' From here on, a runtime error, such as CInt failing on a non-numeric cell, jumps to
        ' ErrorHandler, which shows a fatal-error notice and resumes at Finish.
        On Error GoTo ErrorHandler

        ValueTools.LoadLabels(status, _labels)
        ' A stored value of 1 maps to LabelMode 0, and any other value maps to 2. The result is
        ' passed to every GetFormat call for the variable names below.
        _lineStyle.LabelMode = CInt(_sectionItems(15).Values(0))
        If _lineStyle.LabelMode = 1 Then
            _lineStyle.LabelMode = 0
        Else
            _lineStyle.LabelMode = 2
        End If
        ' The limits of -1E100 and 1E100 leave the values effectively unbounded. A non-empty
        ' _errorMessage after the call means parsing failed, and the message gets a prefix.
        SpecParser.ParseDistributionSpec(CStr(_sectionItems(77).Values(0)), StringTable.GetString(199037), -1.0E+100, 1.0E+100, _lineStyle.SpecCount, _lineStyle.SpecValues, _errorMessage)
        If Len(_errorMessage) > 0 Then
            _errorMessage = StringTable.GetString(1249035) & _errorMessage
            GoTo ShowMessage
        End If

        'Variable labels
        _lineStyle.XName = ValueFormatter.GetFormat(_sectionItems(133).Values(0), _lineStyle.LabelMode)
        _lineStyle.YName = ValueFormatter.GetFormat(_sectionItems(134).Values(0), _lineStyle.LabelMode)
        _lineStyle.LName = ValueFormatter.GetFormat(_sectionItems(137).Values(0), _lineStyle.LabelMode)
        _lineStyle.CName = ValueFormatter.GetFormat(_sectionItems(13).Values(0), _lineStyle.LabelMode)
        _lineStyle.RName = ValueFormatter.GetFormat(_sectionItems(69).Values(0), _lineStyle.LabelMode)
        _lineStyle.PName = ValueFormatter.GetFormat(_sectionItems(75).Values(0), _lineStyle.LabelMode)
        _lineStyle.SName = ValueFormatter.GetFormat(_sectionItems(13).Values(0), _lineStyle.LabelMode)
        _lineStyle.TName = ValueFormatter.GetFormat(_sectionItems(70).Values(0), _lineStyle.LabelMode)
        _lineStyle.Option73 = CInt(MathHelper.ReadDouble(_sectionItems(73).Values(0)))
        ' The Math member to call is looked up by name at run time through late binding, with the
        ' item-74 value as its only argument. The result is converted to Int32 and later decides
        ' whether two extra cells follow the picture section.
        _lineStyle.Option74 = CInt(NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {_sectionItems(74).Values(0)}, Nothing, Nothing, Nothing))
        ' These flags are each tested only for nonzero. Each one enables one model section below,
        ' which is written only when ObsCount exceeds 1. Options 151, 152, 156 and 157 also enable
        ' the limit reads that follow.
        _lineStyle.Option149 = CInt(_sectionItems(149).Values(0))
        _lineStyle.Option163 = CInt(_sectionItems(163).Values(0))
        _lineStyle.Option150 = CInt(_sectionItems(150).Values(0))
        _lineStyle.Option151 = CInt(_sectionItems(151).Values(0))
        _lineStyle.Option152 = CInt(_sectionItems(152).Values(0))
        _lineStyle.Option154 = CInt(_sectionItems(154).Values(0))
        _lineStyle.Option164 = CInt(_sectionItems(164).Values(0))
        _lineStyle.Option155 = CInt(_sectionItems(155).Values(0))
        _lineStyle.Option156 = CInt(_sectionItems(156).Values(0))
        _lineStyle.Option157 = CInt(_sectionItems(157).Values(0))

        'Confidence levels
        ReadBoundedValue(_sectionItems(71).Values(0), 0, 1, 0, 100, _lineStyle.Alpha, _confidenceReadErrors)
        _lineStyle.Alpha = (100 - _lineStyle.Alpha) / 100
        ' The test level is kept between 0 and 0.5, which keeps 1 - 2 * TestAlpha in the two-sided
        ' label at zero or above.
        ReadBoundedValue(_sectionItems(72).Values(0), 0, 1, 0, 0.5, _lineStyle.TestAlpha, _readErrors)
        ' _confidenceReadErrors and _readErrors serve as error counts for the two reads, so a positive sum
        ' means either value was out of range.
        If _confidenceReadErrors + _readErrors > 0 Then
            _errorMessage = StringTable.GetString(1247886)
            GoTo ShowMessage
        End If
        ' LimitA's upper bound is read from 0 to 1, and its lower bound is set further down as its
        ' negative, so 0.2 gives the interval -0.2 to 0.2.
        ReadBoundedValue(_sectionItems(76).Values(0), 0, 1, 0, 1, _lineStyle.LimitA.UpBound, _readErrors)
        If _readErrors > 0 Then
            _errorMessage = StringTable.GetString(1009452)
            GoTo ShowMessage
        End If
        ' When Option151 is on, LimitB gets two separate bounds: a lower bound from -1 to 0 and an
        ' upper bound from 0 to 1.
        If _lineStyle.Option151 <> 0 Then
            ReadBoundedValue(_sectionItems(76).Values(0), 0, 0, -1, 0, _lineStyle.LimitB.LowBound, _readErrors)
            If _readErrors > 0 Then
                _errorMessage = StringTable.GetString(1278714)
                GoTo ShowMessage
            End If
            ReadBoundedValue(_sectionItems(161).Values(0), 0, 0, 0, 1, _lineStyle.LimitB.UpBound, _readErrors)
            If _readErrors > 0 Then
                _errorMessage = StringTable.GetString(1278813)
                GoTo ShowMessage
            End If
        End If
        ' LimitC takes a single value from -1 to 1 and mirrors it, so 0.3 gives the interval -0.3
        ' to 0.3.
        If _lineStyle.Option152 <> 0 Then
            ReadBoundedValue(_sectionItems(158).Values(0), 0, 0, -1, 1, _lineStyle.LimitC.UpBound, _readErrors)
            If _readErrors > 0 Then
                _errorMessage = StringTable.GetString(1278910)
                GoTo ShowMessage
            End If
            _lineStyle.LimitC.LowBound = -_lineStyle.LimitC.UpBound
        End If
        ' LimitD follows the same two-read pattern as LimitB, with items 159 and 162, and reuses
        ' LimitB's two error strings.
        If _lineStyle.Option156 <> 0 Then
            ReadBoundedValue(_sectionItems(159).Values(0), 0, 0, -1, 0, _lineStyle.LimitD.LowBound, _readErrors)
            If _readErrors > 0 Then
                _errorMessage = StringTable.GetString(1278714)
                GoTo ShowMessage
            End If
            ReadBoundedValue(_sectionItems(162).Values(0), 0, 0, 0, 1, _lineStyle.LimitD.UpBound, _readErrors)
            If _readErrors > 0 Then
                _errorMessage = StringTable.GetString(1278813)
                GoTo ShowMessage
            End If
        End If
        ' LimitE mirrors one value in the same way as LimitC and reuses LimitC's error string.
        If _lineStyle.Option157 <> 0 Then
            ReadBoundedValue(_sectionItems(160).Values(0), 0, 1, -1, 1, _lineStyle.LimitE.UpBound, _readErrors)
            If _readErrors > 0 Then
                _errorMessage = StringTable.GetString(1278910)
                GoTo ShowMessage
            End If
            _lineStyle.LimitE.LowBound = -_lineStyle.LimitE.UpBound
        End If

        'Labels for the output
        _lineStyle.AlphaZ = Math.Abs(NormalDistribution.ComputeNormalQuantile(_lineStyle.Alpha / 2))
        ' The percentage is rebuilt from Alpha, so an input of 95 shows 100 * (1 - 0.05) = 95
        ' ahead of the suffix string.
        _lineStyle.ConfidenceLabel = ValueFormatter.FormatValue(100 * (1 - _lineStyle.Alpha), _lineStyle.YName) & StringTable.GetString(29085)
        _lineStyle.ConfidenceLabel2 = ValueFormatter.FormatValue(100 * (1 - _lineStyle.Alpha), _lineStyle.YName) & StringTable.GetString(29085)
        _lineStyle.TestAlphaText = CStr(_lineStyle.TestAlpha)
        ' With TestAlpha 0.05, the two-sided label shows 100 * (1 - 0.1) = 90 and the one-sided
        ' label shows 100 * (1 - 0.05) = 95.
        _lineStyle.TwoSidedLabel = ValueFormatter.FormatValue(100 * (1 - 2 * _lineStyle.TestAlpha), _lineStyle.YName) & StringTable.GetString(29085)
        _lineStyle.OneSidedLabel = ValueFormatter.FormatValue(100 * (1 - _lineStyle.TestAlpha), _lineStyle.YName) & StringTable.GetString(29085)
        ' Every limit gets the same one-tailed level TestAlpha and the same absolute quantile,
        ' unlike AlphaZ, which uses half of Alpha. LimitA is also made symmetric here.
        _lineStyle.LimitA.LowBound = -_lineStyle.LimitA.UpBound
        _lineStyle.LimitA.Alpha = _lineStyle.TestAlpha
        _lineStyle.LimitA.Z = Math.Abs(NormalDistribution.ComputeNormalQuantile(_lineStyle.TestAlpha))
        _lineStyle.LimitB.Alpha = _lineStyle.TestAlpha
        _lineStyle.LimitB.Z = Math.Abs(NormalDistribution.ComputeNormalQuantile(_lineStyle.TestAlpha))
        _lineStyle.LimitD.Alpha = _lineStyle.TestAlpha
        _lineStyle.LimitD.Z = Math.Abs(NormalDistribution.ComputeNormalQuantile(_lineStyle.TestAlpha))
        _lineStyle.LimitC.Alpha = _lineStyle.TestAlpha
        _lineStyle.LimitC.Z = Math.Abs(NormalDistribution.ComputeNormalQuantile(_lineStyle.TestAlpha))
        _lineStyle.LimitE.Alpha = _lineStyle.TestAlpha
        _lineStyle.LimitE.Z = Math.Abs(NormalDistribution.ComputeNormalQuantile(_lineStyle.TestAlpha))

        'Probability range
        ReadBoundedValue(_sectionItems(84).Values(0), 1, 1, 0, 1, _lineStyle.LowerProb, _confidenceReadErrors)
        ReadBoundedValue(_sectionItems(85).Values(0), 1, 1, 0, 1, _lineStyle.UpperProb, _readErrors)
        If _confidenceReadErrors + _readErrors > 0 Then
            _errorMessage = StringTable.GetString(1248011)
            GoTo ShowMessage
        End If
        ' Equal bounds are rejected too, which keeps ProbRange positive for the LogRatio step
        ' below.
        If _lineStyle.LowerProb >= _lineStyle.UpperProb Then
            _errorMessage = StringTable.GetString(1248090)
            GoTo ShowMessage
        End If
        ' The ends 0 and 1 get fixed values of -7 and 7 instead of a ComputeNormalQuantile call,
        ' so the full range 0 to 1 gives LowerZ -7 and UpperZ 7.
        If _lineStyle.LowerProb <= 0 Then
            _lineStyle.LowerZ = -7
        Else
            _lineStyle.LowerZ = NormalDistribution.ComputeNormalQuantile(_lineStyle.LowerProb)
        End If
        If _lineStyle.UpperProb >= 1 Then
            _lineStyle.UpperZ = 7
        Else
            _lineStyle.UpperZ = NormalDistribution.ComputeNormalQuantile(_lineStyle.UpperProb)
        End If
        _lineStyle.ProbRange = _lineStyle.UpperProb - _lineStyle.LowerProb
        If _lineStyle.ProbRange > 0 Then
            ' With midpoint m = (UpperProb + LowerProb) / 2, the ratio reduces to (1 + m) / (1 -
            ' m). For 0.1 to 0.9, ProbRange is 0.8, m is 0.5, the temporary is 0.4, and LogRatio =
            ' ln(1.2 / 0.4) = ln 3, about 1.099.
            _lineStyle.LogRatio = _lineStyle.ProbRange * (_lineStyle.UpperProb + _lineStyle.LowerProb) / 2
            _lineStyle.LogRatio = Math.Log((_lineStyle.ProbRange + _lineStyle.LogRatio) / (_lineStyle.ProbRange - _lineStyle.LogRatio))
        End If
        _lineStyle.Option4 = CInt(_sectionItems(4).Values(0))
        _lineStyle.Option138 = CInt(_sectionItems(138).Values(0))

        'Titles
        _headerText = CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {_sectionItems(2).Values(0)}, Nothing, Nothing, Nothing))
        ' The count is stored minus one here and restored in SurvivorCount, so a value of 5 gives
        ' NumSurvivors 4 and SurvivorCount 5. CInt rounds the double result.
        _linePlotParams.NumSurvivors = CInt(MathHelper.ReadDouble(_sectionItems(8).Values(0)) - 1)
        _linePlotParams.ReportSubTitle = CStr(_sectionItems(20).Values(0))
        _lineStyle.Subtitle = _linePlotParams.ReportSubTitle
        _linePlotParams.PlotSubtitle = ""
        _lineStyle.SurvivorCount = _linePlotParams.NumSurvivors + 1
        ReadBoundedValue(_sectionItems(9).Values(0), 0, 1, 0, 1, _lineStyle.Plot.Scale, _readErrors)
        If _readErrors > 0 Then
            _errorMessage = StringTable.GetString(1248207)
            GoTo ShowMessage
        End If

        'Section options
        _sectionOption67 = SpecParser.ReadFirstValue(0, _sectionItems(67).Values(0))
        _sectionOption68 = SpecParser.ReadFirstValue(0, _sectionItems(68).Values(0))
        _sectionOption41 = SpecParser.ReadFirstValue(0, _sectionItems(41).Values(0))
        _sectionOption59 = SpecParser.ReadFirstValue(0, _sectionItems(59).Values(0))
        _sectionOption60 = SpecParser.ReadFirstValue(0, _sectionItems(60).Values(0))
        _sectionOption61 = SpecParser.ReadFirstValue(0, _sectionItems(61).Values(0))
        _sectionOption62 = SpecParser.ReadFirstValue(0, _sectionItems(62).Values(0))
        _sectionOption63 = SpecParser.ReadFirstValue(0, _sectionItems(63).Values(0))
        _sectionOption64 = SpecParser.ReadFirstValue(0, _sectionItems(64).Values(0))
        _sectionOption65 = SpecParser.ReadFirstValue(0, _sectionItems(65).Values(0))
        _sectionOption66 = SpecParser.ReadFirstValue(0, _sectionItems(66).Values(0))
        _sectionOption141 = SpecParser.ReadFirstValue(0, _sectionItems(141).Values(0))
        _sectionOption142 = SpecParser.ReadFirstValue(0, _sectionItems(142).Values(0))
        _sectionOption143 = SpecParser.ReadFirstValue(0, _sectionItems(143).Values(0))
        _sectionOption144 = SpecParser.ReadFirstValue(0, _sectionItems(144).Values(0))
        _sectionOption145 = SpecParser.ReadFirstValue(0, _sectionItems(145).Values(0))
        ' The sixteen section flags are added up, and the value list in item 78 is parsed only
        ' when the total is positive. With every flag at 0, the parse is skipped and ValueCount is
        ' not assigned in this call.
        _chosenSectionCount = _sectionOption68 + _sectionOption41 + _sectionOption59 + _sectionOption60 + _sectionOption61 + _sectionOption67 + _sectionOption63 + _sectionOption64 + _sectionOption62 + _sectionOption65 + _sectionOption66 + _sectionOption141 + _sectionOption142 + _sectionOption143 + _sectionOption144 + _sectionOption145
        If _chosenSectionCount > 0 Then
            SpecParser.ParseDistributionSpec(CStr(_sectionItems(78).Values(0)), StringTable.GetString(199037), -1.0E+100, 1.0E+100, _lineStyle.ValueCount, _lineStyle.ValueList, _errorMessage)
            If Len(_errorMessage) > 0 Then
                _errorMessage = StringTable.GetString(1248298) & _errorMessage
                GoTo ShowMessage
            End If
        End If

        'Report options
        _lineStyle.Option17 = CInt(_sectionItems(17).Values(0))
        _lineStyle.Option10 = CInt(_sectionItems(10).Values(0))
        _lineStyle.Option18 = CInt(_sectionItems(18).Values(0))
        _lineStyle.Option12 = CInt(_sectionItems(12).Values(0))
        _lineStyle.Option80 = CInt(_sectionItems(80).Values(0))
        _lineStyle.Option81 = CInt(_sectionItems(81).Values(0))
        _lineStyle.Option16 = CInt(_sectionItems(16).Values(0))
        _lineStyle.Option19 = CInt(_sectionItems(19).Values(0))
        _lineStyle.Option82 = CInt(_sectionItems(82).Values(0))
        _lineStyle.Option83 = CInt(_sectionItems(83).Values(0))
        _lineStyle.Option14 = CInt(_sectionItems(14).Values(0))
        _lineStyle.Option110 = CInt(_sectionItems(110).Values(0))
        _lineStyle.Option111 = CInt(_sectionItems(111).Values(0))
        _lineStyle.Option112 = CInt(_sectionItems(112).Values(0))
        _lineStyle.Option113 = CInt(_sectionItems(113).Values(0))
        _lineStyle.Option114 = CInt(_sectionItems(114).Values(0))
        _lineStyle.Option115 = CInt(_sectionItems(115).Values(0))
        _lineStyle.Option116 = CInt(_sectionItems(116).Values(0))
        _lineStyle.Option117 = CInt(_sectionItems(117).Values(0))
        _lineStyle.Option119 = CInt(_sectionItems(119).Values(0))
        _lineStyle.Option120 = CInt(_sectionItems(120).Values(0))
        _lineStyle.Option121 = CInt(_sectionItems(121).Values(0))
        _lineStyle.Option122 = CInt(_sectionItems(122).Values(0))
        _lineStyle.Option123 = CInt(_sectionItems(123).Values(0))
        _lineStyle.Option124 = CInt(_sectionItems(124).Values(0))
        _lineStyle.ReportOption19 = CInt(_sectionItems(19).Values(0))
        _lineStyle.Option131 = CInt(_sectionItems(131).Values(0))

        ' Options 117, 123 and 124 set the means, bands and lines flags on Plot to 1 or 0. When a
        ' flag is on, the matching size is read from 0 to 1.
        If _lineStyle.Option117 <> 0 Then
            _lineStyle.Plot.ShowMeans = 1
            ReadBoundedValue(_sectionItems(9).Values(0), 0, 1, 0, 1, _lineStyle.Plot.MeanSize, _readErrors)
        Else
            _lineStyle.Plot.ShowMeans = 0
        End If
        If _lineStyle.Option123 <> 0 Then
            _lineStyle.Plot.ShowBands = 1
            ReadBoundedValue(_sectionItems(135).Values(0), 0, 1, 0, 1, _lineStyle.Plot.BandSize, _readErrors)
        Else
            _lineStyle.Plot.ShowBands = 0
        End If
        If _lineStyle.Option124 <> 0 Then
            _lineStyle.Plot.ShowLines = 1
            ReadBoundedValue(_sectionItems(125).Values(0), 0, 1, 0, 1, _lineStyle.Plot.LineSize, _readErrors)
            ' Option118 chooses where the line values come from. A value of 0 reads four numbers
            ' between 0 and 1E100 from items 126 to 129, and any other value parses a list from
            ' item 11.
            _lineStyle.Option118 = CInt(_sectionItems(118).Values(0))
            If _lineStyle.Option118 = 0 Then
                ReadBoundedValue(_sectionItems(126).Values(0), 0, 1, 0, 1.0E+100, _lineStyle.Value126, _readErrors)
                ReadBoundedValue(_sectionItems(127).Values(0), 0, 1, 0, 1.0E+100, _lineStyle.Value127, _readErrors)
                ReadBoundedValue(_sectionItems(128).Values(0), 0, 1, 0, 1.0E+100, _lineStyle.Value128, _readErrors)
                ReadBoundedValue(_sectionItems(129).Values(0), 0, 1, 0, 1.0E+100, _lineStyle.Value129, _readErrors)
                ' The first and last of the four values must differ by at least 1E-8, so 2 and
                ' 2.000000001 are rejected.
                If Math.Abs(_lineStyle.Value129 - _lineStyle.Value126) < 0.00000001 Then
                    _errorMessage = StringTable.GetString(1249096)
                    GoTo ShowMessage
                End If
            Else
                SpecParser.ParseDistributionSpec(CStr(_sectionItems(11).Values(0)), StringTable.GetString(425072), -1.0E+100, 1.0E+100, _lineStyle.ListCount, _lineStyle.ListValues, _errorMessage)
                If Len(_errorMessage) > 0 Then
                    _errorMessage = StringTable.GetString(1247837) & _errorMessage
                    GoTo ShowMessage
                End If
            End If
            ' Option136 is read only when lines are on, and it is tested only inside the Option124
            ' branch, before section 113 is written.
            _lineStyle.Option136 = CInt(_sectionItems(136).Values(0))
        Else
            _lineStyle.Plot.ShowLines = 0
        End If
        ' The bitwise Or of the two Int32 flags is nonzero when either flag is nonzero, so item
        ' 139 is read whenever section 114 or 115 may be written.
        If (_lineStyle.ReportOption19 Or _lineStyle.Option131) <> 0 Then
            ReadBoundedValue(_sectionItems(139).Values(0), 0, 1, 0, 1, _lineStyle.Value139, _readErrors)
        End If

        'Set up the variables.
        _lineStyle.XFactors = New Factors.FactorType(1) {}
        CellWriter.ReadVariables(_sectionItems(1).Values(0), 0, 0, _lineStyle.XCount, _lineStyle.XFactors)
        If _lineStyle.XCount <> 1 Then
            _errorMessage = StringTable.GetString(1249155)
            GoTo ShowMessage
        End If
        _lineStyle.XFactors(1).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
        ' Exactly one grouping variable is accepted, which lets GroupIndex be fixed at 2 below.
        CellWriter.ReadVariables(_sectionItems(3).Values(0), 0, 0, _lineStyle.GroupCount, _lineStyle.GroupFactors)
        If _lineStyle.GroupCount <> 1 Then
            _errorMessage = StringTable.GetString(1279007)
            GoTo ShowMessage
        End If
        If _lineStyle.GroupCount = 1 Then
            _lineStyle.WeightFactors = New Factors.FactorType(1) {}
            CellWriter.ReadVariables(_sectionItems(5).Values(0), 0, 0, _lineStyle.WeightCount, _lineStyle.WeightFactors)
            ' A count above 1 is cut to 1, so only WeightFactors(1) goes into the factor list.
            If _lineStyle.WeightCount >= 1 Then
                _lineStyle.WeightCount = 1
                _lineStyle.WeightFactors(1).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            End If
        Else
            _lineStyle.WeightCount = 0
        End If
        CellWriter.ReadVariables(_sectionItems(6).Values(0), 0, 0, _lineStyle.LabelCount, _lineStyle.LabelFactors)
        ' At most one label variable is accepted. Zero is allowed and leaves LabelIndex at 0.
        If _lineStyle.LabelCount > 1 Then
            _errorMessage = StringTable.GetString(1249347)
            GoTo ShowMessage
        End If
        ' The total sizes AllFactors, and FactorCount is then restarted at 1 and reused as the
        ' fill position. With one weight and one label, the total is 4: X at 1, group at 2, weight
        ' at 3 and label at 4. Slot 0 is left empty, and an index of 0 in WeightIndex or
        ' LabelIndex means that variable is absent.
        _lineStyle.FactorCount = _lineStyle.LabelCount + _lineStyle.XCount + _lineStyle.GroupCount + _lineStyle.WeightCount
        ReDim _lineStyle.AllFactors(_lineStyle.FactorCount)
        _lineStyle.FactorCount = 1
        _lineStyle.XIndex = 1
        _lineStyle.GroupIndex = 2
        _lineStyle.WeightIndex = 0
        _lineStyle.LabelIndex = 0
        _lineStyle.AllFactors(_lineStyle.FactorCount) = CType(_lineStyle.XFactors(1).Clone(), Factors.FactorType)
        _lineStyle.XVarName = _lineStyle.XFactors(1).VarName

        ' GroupCount is 1 at this point, so the loop runs once and places the group at position 2.
        For _loopIndex = 1 To _lineStyle.GroupCount
            _lineStyle.FactorCount += 1
            _lineStyle.AllFactors(_lineStyle.FactorCount) = CType(_lineStyle.GroupFactors(_loopIndex).Clone(), Factors.FactorType)
        Next
        If _lineStyle.WeightCount > 0 Then
            _lineStyle.FactorCount += 1
            _lineStyle.WeightIndex = _lineStyle.FactorCount
            _lineStyle.AllFactors(_lineStyle.FactorCount) = CType(_lineStyle.WeightFactors(1).Clone(), Factors.FactorType)
        End If
        If _lineStyle.LabelCount > 0 Then
            _lineStyle.FactorCount += 1
            _lineStyle.LabelIndex = _lineStyle.FactorCount
            _lineStyle.AllFactors(_lineStyle.FactorCount) = CType(_lineStyle.LabelFactors(1).Clone(), Factors.FactorType)
        End If
        ' Both arrays are sized to match AllFactors, with one entry per factor position from 1
        ' upward.
        ReDim _rowHeaders(_lineStyle.FactorCount)
        ReDim _values(_lineStyle.FactorCount)

        'Set the maximum variable number to read.
        _maxVarNo = 0
        ' Each factor gets a row header formatted with Option14 and a Clone of its variable value.
        ' The largest VarNo found sizes _cachedObjects below, so every factor's VarNo is a valid
        ' index into it.
        For _loopIndex = 1 To _lineStyle.FactorCount
            _rowHeaders(_loopIndex) = ColumnWriter.FormatFactor(_lineStyle.AllFactors(_loopIndex), _lineStyle.Option14, 0)
            _values(_loopIndex) = CType(_lineStyle.AllFactors(_loopIndex).Var.Clone(), DataTypes.ValueType)
            If _maxVarNo < _lineStyle.AllFactors(_loopIndex).Var.VarNo Then
                _maxVarNo = _lineStyle.AllFactors(_loopIndex).Var.VarNo
            End If
        Next

        ' _pictureCount starts at 0 here and later decides whether the picture section is written,
        ' so it is zeroed before DrawPlots can run.
        _pictureCount = 0
        ReportPrinter.ResetDocument(_heSettings)
        InitializeTables()
        ' These fields are set after the tables are initialized and before ComputeTables runs.
        ' Plot.Alpha carries the converted tail probability, not the percentage that was entered.
        _lineStyle.Plot.Alpha = _lineStyle.Alpha
        _lineStyle.RowCount = CellWriter.GetCount()
        ReDim _cachedObjects(_maxVarNo)
        ComputeTables()
        ' ComputeTables reports failure through _errorMessage, which stops the run before any
        ' section is written.
        If Len(_errorMessage) > 0 Then
            GoTo ShowMessage
        End If

        'Write the reports.
        CrossProducts.WriteReport(11, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        ProgressReporter.DoEvents()
        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1248552))
        If _lineStyle.Option110 > 0 Then
            CrossProducts.WriteReport(100, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        If _lineStyle.Option111 > 0 Then
            CrossProducts.WriteReport(101, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        If _lineStyle.Option112 > 0 Then
            CrossProducts.WriteReport(102, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        If _lineStyle.Option113 > 0 Then
            CrossProducts.WriteReport(103, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        If _lineStyle.Option114 > 0 Then
            CrossProducts.WriteReport(104, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        If _lineStyle.Option115 > 0 Then
            CrossProducts.WriteReport(105, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        If _lineStyle.Option116 > 0 Then
            CrossProducts.WriteReport(106, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        ' Option117 also set Plot.ShowMeans above, so this one flag controls both the means
        ' setting and section 107.
        If _lineStyle.Option117 > 0 Then
            CrossProducts.WriteReport(107, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        If _lineStyle.Option119 > 0 Then
            CrossProducts.WriteReport(108, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        If _lineStyle.Option120 > 0 Then
            CrossProducts.WriteReport(109, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        If _lineStyle.Option122 > 0 Then
            CrossProducts.WriteReport(110, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        If _lineStyle.Option123 > 0 Then
            CrossProducts.WriteReport(111, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        If _lineStyle.Option124 > 0 Then
            CrossProducts.WriteReport(112, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
            If _lineStyle.Option136 <> 0 Then
                CrossProducts.WriteReport(113, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
            End If
        End If
        If _lineStyle.ReportOption19 > 0 Then
            CrossProducts.WriteReport(114, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        If _lineStyle.Option131 > 0 Then
            CrossProducts.WriteReport(115, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
        End If
        ' The model sections need ObsCount above 1. With one observation or none, all of them are
        ' skipped even if their options are on.
        If _lineStyle.ObsCount > 1 Then
            If _lineStyle.Option149 <> 0 Then
                CrossProducts.WriteReport(3, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
            End If
            If _lineStyle.Option163 <> 0 Then
                CrossProducts.WriteReport(5, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
            End If
            If _lineStyle.Option150 <> 0 Then
                CrossProducts.WriteReport(4, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
            End If
            If _lineStyle.Option151 <> 0 Then
                CrossProducts.WriteReport(6, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
            End If
            If _lineStyle.Option152 <> 0 Then
                CrossProducts.WriteReport(7, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
            End If
            If _lineStyle.Option154 <> 0 Then
                CrossProducts.WriteReport(17, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
            End If
            If _lineStyle.Option164 <> 0 Then
                CrossProducts.WriteReport(19, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
            End If
            If _lineStyle.Option155 <> 0 Then
                CrossProducts.WriteReport(18, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
            End If
            If _lineStyle.Option156 <> 0 Then
                CrossProducts.WriteReport(20, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
            End If
            If _lineStyle.Option157 <> 0 Then
                CrossProducts.WriteReport(21, _lineStyle, _rulerItems, _gridCells, _headerText, _heSettings, _rulers)
            End If
        End If
        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(809633))
        If _lineStyle.Option16 <> 0 Then
            DrawPlots()
        End If
        ' The picture section is written only if at least one picture was counted. The two extra
        ' cells after it depend on the late-bound Option74 value.
        If _pictureCount > 0 Then
            _heSettings.PictureSizeFlag = 1
            _heSettings.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(_pictureCount, StringTable.GetString(842708), 11, 11, 3, _columnHeaders, _markerStyle, _labels, _rulers, _sectionLists, _heSettings)
            If _lineStyle.Option74 <> 0 Then
                ReportPrinter.WriteCells(StringTable.GetString(1249446), 0, _heSettings)
                ReportPrinter.WriteCells(StringTable.GetString(1249668), 0, _heSettings)
            End If
        End If
        ' These closing steps run only on the success path. Both the message exit and the error
        ' exit skip them.
        ReportPrinter.ReserveSectionSlots(0, _markerStyle, _sectionLists, _labels)
        _panel.WriteProcSettingsReport(1, _heSettings)
        FinishReport()
' Finish is reached after success and also through Resume from ErrorHandler, so the page display
' is refreshed in both cases.
Finish:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
ErrorHandler:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ' Resume Finish clears the error state and continues at Finish, so a runtime error still
        ' ends with the cursor reset and the page refreshed.
        Resume Finish
ShowMessage:
        ' Checks that fail arrive here with _errorMessage set. The message box is shown and the
        ' method ends without passing through Finish, so RefreshPageDisplay is not called on this
        ' path.
        Cursor.Current = Cursors.Default
        MsgBox(_errorMessage, MsgBoxStyle.OkOnly, Nothing)
    End Sub
End Class
End Namespace
