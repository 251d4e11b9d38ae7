' Reads the run's settings from the cell records passed in, checks them, loads the data columns,
' fills a row-by-group cell grid, and then writes a chosen set of reference-interval tables into a
' report shown on the given panel. Nearly every value is kept in class fields set here, such as
' percentile levels, tail limits, formats and write flags, so the table writers called near the
' end rely on this method having run first. Control leaves by one of four routes. The normal path
' ends at Exit_Routine. A runtime error goes through ErrorHandler. A rejected setting jumps to
' ShowError with its message in _formatPattern. A zero macro count returns straight away.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ReferenceIntervals

    Friend Sub ComputeReferenceIntervals(ByRef ResultsDoc As Integer, ByRef VariableNameList() As ReportTypes.CellRecord, ByRef Pnl As PanelFrm)

        Dim SecondRowCount As Integer
        _cellTypes = VariableNameList
        _outputPanel = Pnl

        Call ReportPrinter.InitializeRuler(_report.TitleRuler)
        Dim Items() As String
        Dim PartCount As Integer
        Dim ThirdValue As Object
        Dim SecondValue As Object
        Dim LimitValue As Double
        Dim HalfPercentile As Double
        Dim TempPercentile As Double
        Dim Seed As Single = 0
        ' The random source is reset with a fixed seed of zero on every call, before any data is
        ' read.
        Call RandomSource.Reset(Seed)

        ReportSettings.RulerCounter = 0
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0

        ' From here on, any runtime error goes to ErrorHandler, which restores the cursor and
        ' resumes at Exit_Routine. This includes an index past the end of _cellTypes or a failed
        ' CInt conversion.
        On Error GoTo ErrorHandler

        'Get the variable positions in the database.
        InitializeLabels()

        'Get the parameters.
        _maxWidth = CInt(_cellTypes(26).ParagraphValues(0))
        _factorIndex = CInt(_cellTypes(11).ParagraphValues(0))
        _iterationCount = CInt(_cellTypes(9).ParagraphValues(0))

        ' A stored 1 maps to 0 and any other value maps to 2. The result is the second argument to
        ' every GetFormat call below, so it must be settled before the formats are read.
        If _iterationCount = 1 Then
            _iterationCount = 0
        Else
            _iterationCount = 2
        End If

        _componentCount = CInt(_cellTypes(60).ParagraphValues(0))
        _madDivisor = MathHelper.CheckDbl(_cellTypes(53).ParagraphValues(0), 0.6745)
        _firstValue = MathHelper.CheckDbl(_cellTypes(50).ParagraphValues(0), 3.7)
        _tuningFixed = CInt(_cellTypes(58).ParagraphValues(0))
        _convergenceTolerance = MathHelper.CheckDbl(_cellTypes(51).ParagraphValues(0), 205.4)
        _robustTolerance = MathHelper.CheckDbl(_cellTypes(55).ParagraphValues(0), 0.001)
        _robustMaxIterations = CInt(_cellTypes(56).ParagraphValues(0))
        _bootstrapEnabled = CInt(_cellTypes(59).ParagraphValues(0))

        'Get the formats.
        _intervalFormat = ValueFormatter.GetFormat(_cellTypes(12).ParagraphValues(0), _iterationCount)
        _percentFormat = ValueFormatter.GetFormat(_cellTypes(13).ParagraphValues(0), _iterationCount)
        _decimalFormat = ValueFormatter.GetFormat(_cellTypes(14).ParagraphValues(0), _iterationCount)
        _headerText = ValueFormatter.GetFormat(_cellTypes(43).ParagraphValues(0), _iterationCount)
        _limitFormat = ValueFormatter.GetFormat(_cellTypes(44).ParagraphValues(0), _iterationCount)
        _numberFormat = ValueFormatter.GetFormat(_cellTypes(45).ParagraphValues(0), _iterationCount)
        _alphaFormat = ValueFormatter.GetFormat(_cellTypes(47).ParagraphValues(0), _iterationCount)
        _numberFormat2 = ValueFormatter.GetFormat(_cellTypes(48).ParagraphValues(0), _iterationCount)
        _medianFormat = ValueFormatter.GetFormat(_cellTypes(42).ParagraphValues(0), _iterationCount)

        'Get the data columns.
        Call CellWriter.ReadColumns(_cellTypes(1).ParagraphValues(0), _cellTypes(5).ParagraphValues(0), _cellTypes(4).ParagraphValues(0), _rowCount, _factors2)
        ' A zero or negative row count stops the run before any report state is reset.
        If _rowCount <= 0 Then
            _formatPattern = StringTable.GetString(1244394)
            GoTo ShowError
        End If

        ' _mode2 becomes 1 when either the cell 4 value is positive or the cell 5 value converts
        ' to a nonzero number. Only then is _dataSetName built below.
        _mode2 = 0
        If _cellTypes(4).ParagraphValues(0) > 0 Then
            _mode2 = 1
        End If

        If MathHelper.ToNumber(_cellTypes(5).ParagraphValues(0)) <> 0 Then
            _mode2 = 1
        End If

        ' This second read uses the same column source as the first. It passes empty strings in
        ' place of the cell 5 and cell 4 values and fills _secondaryFactors.
        SecondValue = ""
        ThirdValue = ""
        Call CellWriter.ReadColumns(_cellTypes(1).ParagraphValues(0), SecondValue, ThirdValue, SecondRowCount, _secondaryFactors)

        If _mode2 = 1 Then
            LimitValue = 0
            ' A non-numeric cell 5 value leaves LimitValue at 0 rather than raising a conversion
            ' error.
            If IsNumeric(_cellTypes(5).ParagraphValues(0)) Then
                LimitValue = MathHelper.ToNumber(_cellTypes(5).ParagraphValues(0))
            End If
            _dataSetName = CellWriter.GetVariableName(-1, LimitValue, _cellTypes(4).ParagraphValues(0), 1)
        End If

        _valueInfo.VarNo = SpecParser.ReadFirstValue(0, _cellTypes(3).ParagraphValues(0))

        ' Slots 0 to 9 are allocated. Slots 2 to 8 get fixed levels here, the tail cases below
        ' fill slots 1 and 9, and slot 0 stays 0.
        _percentileLevels = New Double(9) {}
        _percentileLevels(2) = 0.05
        _percentileLevels(3) = 0.1
        _percentileLevels(4) = 0.25
        _percentileLevels(5) = 0.5
        _percentileLevels(6) = 0.75
        _percentileLevels(7) = 0.9
        _percentileLevels(8) = 0.95

        'Get the value list.
        _tailType = CInt(_cellTypes(46).ParagraphValues(0))
        ' Any tail type other than 0, 1 or 2 leaves slots 1 and 9 at 0 and the tail values unset.
        Select Case _tailType
            Case 0
                ' When cell 36 is 0, both limits come from one coverage percent. For example, 95
                ' gives HalfPercentile (100-95)/2 = 2.5, so the limits are 2.5 and 97.5. These
                ' become 0.025 and 0.975 after the division by 100, and _gammaValue becomes 0.95.
                Select Case _cellTypes(36).ParagraphValues(0)
                    Case 0
                        TempPercentile = MathHelper.CheckDbl(_cellTypes(37).ParagraphValues(0), 0)
                        ' Coverage must lie strictly between 0 and 100, because 0 or 100 would put
                        ' both limits at the same end.
                        If TempPercentile <= 0 Or TempPercentile >= 100 Then
                            _formatPattern = StringTable.GetString(1244483)
                            GoTo ShowError
                        End If
                        HalfPercentile = (100 - TempPercentile) / 2
                        _alphaValue = HalfPercentile
                        _betaValue = 100 - HalfPercentile
                    Case Else
                        _alphaValue = MathHelper.CheckDbl(_cellTypes(32).ParagraphValues(0), 0)
                        If Not (_alphaValue > 0 And _alphaValue < 100) Then
                            _alphaValue = 0.025
                        End If
                        _betaValue = MathHelper.CheckDbl(_cellTypes(33).ParagraphValues(0), 0)
                        If Not (_betaValue > 0 And _betaValue < 100) Then
                            _betaValue = 0.025
                        End If
                End Select
                ' The width is formatted while it is still a percent, before the three values are
                ' scaled to fractions. So _sourceName shows 95 rather than 0.95.
                _gammaValue = _betaValue - _alphaValue
                _sourceName = ValueFormatter.FormatValue(_gammaValue, _numberFormat2)

                _gammaValue /= 100
                _alphaValue /= 100
                _betaValue /= 100

                _percentileLevels(1) = _alphaValue
                _percentileLevels(9) = _betaValue
            Case 1
                ' Only the upper limit is read here. For example, 90 gives _gammaValue and
                ' _betaValue of 0.9, while _alphaValue is the fixed 0.025.
                _betaValue = MathHelper.CheckDbl(_cellTypes(63).ParagraphValues(0), 0)
                If Not (_betaValue > 0 And _betaValue < 100) Then
                    _betaValue = 0.025
                End If
                _alphaValue = 0.025
                _gammaValue = _betaValue
                _sourceName = ValueFormatter.FormatValue(_gammaValue, _numberFormat2)

                _gammaValue /= 100
                _betaValue /= 100
                _percentileLevels(1) = _alphaValue
                _percentileLevels(9) = _betaValue
            Case 2
                ' _sourceName and _gammaValue come from the raw cell 61 value before its range
                ' check. For example, 5 gives _gammaValue (100-5)/100 = 0.95 and _alphaValue 0.05,
                ' with the upper level fixed at 0.975.
                _alphaValue = MathHelper.CheckDbl(_cellTypes(61).ParagraphValues(0), 0)

                _sourceName = ValueFormatter.FormatValue(_alphaValue, _numberFormat2)

                _betaValue = 0.975
                _gammaValue = 100 - _alphaValue
                _gammaValue /= 100
                If Not (_alphaValue > 0 And _alphaValue < 100) Then
                    _alphaValue = 0.025
                End If
                _alphaValue /= 100
                _percentileLevels(1) = _alphaValue
                _percentileLevels(9) = _betaValue
        End Select

        ' The stored choice is shifted by one before it indexes the split list, so a stored 0
        ' selects Items(1).
        _rankValue = CInt(_cellTypes(31).ParagraphValues(0) + 1)
        Items = New String(1) {}
        PartCount = StringSplitter.SplitText(ReportSettings.ChoiceLists(89), StringTable.GetString(76846), Items)
        _commentText = Items(_rankValue)
        ' Array.Clear blanks the entries but keeps the array's length.
        Array.Clear(Items, 0, Items.Length)

        'Get the report options.
        _rightCount = CInt(_cellTypes(10).ParagraphValues(0))
        _writeSummary = CInt(_cellTypes(15).ParagraphValues(0))
        _writeNormalLimits = CInt(_cellTypes(49).ParagraphValues(0))
        _writePercentiles = CInt(_cellTypes(16).ParagraphValues(0))
        _writeParametric = CInt(_cellTypes(20).ParagraphValues(0))
        _writeRobust = CInt(_cellTypes(21).ParagraphValues(0))
        _writeNonparametric = CInt(_cellTypes(17).ParagraphValues(0))
        _tableWidth = CInt(_cellTypes(18).ParagraphValues(0))
        _marginBottom = CInt(_cellTypes(19).ParagraphValues(0))

        ' When CellWriter returns no count, the method returns at once without passing
        ' Exit_Routine or ShowError, so it restores the cursor itself.
        _pointSpec.MacroCount = CellWriter.GetCount()
        If _pointSpec.MacroCount <= 0 Then
            Cursor.Current = Cursors.Default
            MsgBox(ReportSettings.MessageTexts(559), MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        _dimensionCount = 1
        _parameterCount = _pointSpec.MacroCount
        _meanValue = 0.05

        _confidenceAlpha = MathHelper.CheckDbl(_cellTypes(39).ParagraphValues(0), 0)
        ' This uses the same strictly-between rule as coverage. The value is formatted as a
        ' percent first and then turned into its complement, so 95 gives _confidenceAlpha 1 - 0.95
        ' = 0.05.
        If _confidenceAlpha <= 0 Or _confidenceAlpha >= 100 Then
            _formatPattern = StringTable.GetString(1244580)
            GoTo ShowError
        End If
        _alphaText = ValueFormatter.FormatValue(_confidenceAlpha, _alphaFormat)

        _confidenceAlpha = 1 - _confidenceAlpha / 100

        Call NoteWriter.AppendText(_outputPanel.RichTextBox_Notes, ReportSettings.MessageTexts(65))

        ' Report and page state are reset only after every check above has passed, so an early
        ' exit happens before any reset.
        Call ReportPrinter.ResetDocument(_report)

        Call InitializeRulers()

        _maxIterations = 6

        ' _lowerWeights gets indices 0 to _maxIterations, which is seven slots for the value 6.
        ReDim _lowerWeights(_maxIterations)
        ReportSettings.PageLayout.CurrentPage = 0
        Call ReportPrinter.ResetPageTitle(_report.Ptt)

        'Get the break variables.
        _breakParameter.MaxBreaks = 5
        _factors(1).Varin = SpecParser.ReadFirstValue(0, _cellTypes(2).ParagraphValues(0))
        Call ColumnWriter.SetupBreaks(_breakParameter, _factors, _cellMatrix, False, False, 0)

        _pictureCount = 0
        ' With no break variables there is one group, and each row is stored in column 1 only.
        ' With breaks, columns 0 to NumBreaks are filled, matching the grid's upper bound of
        ' _intervalCount. The loops run on the _rowIndex and _columnIndex fields themselves,
        ' because StoreCell takes no arguments.
        If _breakParameter.NumVars = 0 Then
            _intervalCount = 1
            _columnIndex = 1
            ReDim _cells(_rowCount, _intervalCount)
            For _rowIndex = 1 To _rowCount
                StoreCell()
            Next
        Else
            _intervalCount = _breakParameter.NumBreaks
            ReDim _cells(_rowCount, _intervalCount)
            For _rowIndex = 1 To _rowCount
                For _columnIndex = 0 To _breakParameter.NumBreaks
                    StoreCell()
                Next
            Next
        End If

        ApplyTitles()

        If _writeSummary <> 0 Then
            BuildReport()
        End If

        If _writeNormalLimits <> 0 Then
            WriteNormalLimitsTable()
        End If

        If _writePercentiles <> 0 Then
            WritePercentilesTable()
        End If

        'Now, write the distribution specific text.
        Select Case _tailType
            Case 0 'Both tails.
                If _writeParametric <> 0 Then
                    WriteTwoSidedParametricIntervals(0)
                    WriteTwoSidedParametricIntervals(1)
                End If
                If _writeNonparametric <> 0 Then
                    WriteTwoSidedNonparametricIntervals(0)
                    WriteTwoSidedNonparametricIntervals(1)
                End If
                If _writeRobust <> 0 Then
                    WriteTwoSidedRobustIntervals(0)
                    WriteTwoSidedRobustIntervals(1)
                End If
            Case 1, 2 'One sided.
                If _writeParametric <> 0 Then
                    WriteOneSidedParametricIntervals(0)
                    WriteOneSidedParametricIntervals(1)
                End If
                If _writeNonparametric <> 0 Then
                    WriteOneSidedNonparametricIntervals(0)
                    WriteOneSidedNonparametricIntervals(1)
                End If
                If _writeRobust <> 0 Then
                    WriteOneSidedRobustIntervals(0)
                    WriteOneSidedRobustIntervals(1)
                End If
        End Select

        Call DistributionEstimators.BuildMessage(123, 1, _footerText, _titles, "", "", _report)

        _levelCount = 0
        ' The picture section is written only when _pictureCount, set to 0 before the grid was
        ' built, has been raised by the steps in between.
        If _pictureCount > 0 Then
            _report.FirstSectionTitle = 1
            Call ReportPrinter.WritePictureSection(_pictureCount, _footerText, 123, 122, 7, _gridLabels, _sectionCount, _titles, _rulers, _sectionLists, _report)
        End If

        Call ReportPrinter.ReserveSectionSlots(0, _sectionCount, _sectionLists, _titles)
        Call _outputPanel.WriteProcSettingsReport(1, _report)

' The normal path and ErrorHandler both end here, refreshing the page display and restoring the
' default cursor.
Exit_Routine:
        Call ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub

ErrorHandler:
        Cursor.Current = Cursors.Default
        Call StringSplitter.ShowFatalError()
        Resume Exit_Routine

' A rejected setting lands here and shows the message chosen before the jump. This path does not
' refresh the page display and ends by falling through to End Sub.
ShowError:
        Cursor.Current = Cursors.Default
        MsgBox(_formatPattern, MsgBoxStyle.OkOnly)

    End Sub
End Class
End Namespace
