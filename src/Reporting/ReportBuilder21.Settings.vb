' Reads a report's saved options from _sectionItems, where each option is the first paragraph
' value of a numbered item, and turns them into the builder's fields. It checks numeric limits,
' chooses format strings from the string table, and builds component, record and adjustment-rule
' arrays. Each chosen variable is also passed to ObservationBuilder.AddVariableDescriptor, which
' fills the shared _valueItems array. Several steps rely on fields set earlier in the same method,
' such as _panelIndex, _componentCount and _valueCount. A failed check or parse stores a message
' in _errorMessage and stops, so later fields keep their earlier values.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder21

    ''' <summary>
    ''' Loads and checks this report's saved options. On any failure it puts a message in
    ''' _errorMessage and returns early, so fields after that point keep their earlier values. The
    ''' Len checks below treat any text in _errorMessage as an error, so it must be empty on entry.
    ''' </summary>
    Private Sub LoadReportSettings()

        ' _reportMonth is read first because a value of 3 requires a positive mass per length.
        ' Zero or a negative value stops loading with an error before any other option is read.
        _reportMonth = _sectionItems(97).ParagraphValues(0)

        If _reportMonth = (3) Then
            _massPerLength = MathHelper.ReadDouble(_sectionItems(314).ParagraphValues(0))
            If (_massPerLength) <= (0.0) Then
                _errorMessage = StringTable.GetString(1288861)
                Exit Sub
            End If
        Else
            BaseValue = (3.0)
        End If
        ' These options are copied without checks. Later steps use _componentCount for every
        ' variable name, and _elementSpacing, _stageIndex, _lastRow, _timeStep, _iterationLimit
        ' and _sectionIndex to choose branches.
        _componentCount = _sectionItems(337).ParagraphValues(0)
        RowCount2 = _sectionItems(83).ParagraphValues(0)
        _compCount = _sectionItems(86).ParagraphValues(0)
        _elementSpacing = _sectionItems(87).ParagraphValues(0)
        _stageIndex = _sectionItems(88).ParagraphValues(0)
        _segmentCount = _sectionItems(89).ParagraphValues(0)
        _selectedRow = _sectionItems(301).ParagraphValues(0)
        _solverMode = _sectionItems(302).ParagraphValues(0)
        _lastRow = _sectionItems(90).ParagraphValues(0)
        DistanceUnitIndex = _sectionItems(91).ParagraphValues(0)
        _firstRow = _sectionItems(92).ParagraphValues(0)
        FirstColumnIndex = _sectionItems(93).ParagraphValues(0)
        ValueColumnIndex = _sectionItems(333).ParagraphValues(0)
        LabelColumnIndex = _sectionItems(334).ParagraphValues(0)
        PercentUnitIndex = _sectionItems(335).ParagraphValues(0)
        HasNote = _sectionItems(315).ParagraphValues(0)
        _iterationLimit = _sectionItems(94).ParagraphValues(0)
        _timeStep = _sectionItems(95).ParagraphValues(0)
        IsAlternateLayout = _sectionItems(96).ParagraphValues(0)
        _convergenceCode = _sectionItems(321).ParagraphValues(0)
        _sectionIndex = _sectionItems(320).ParagraphValues(0)
        _unitScale = _sectionItems(339).ParagraphValues(0)
        _rowSpan = _sectionItems(342).ParagraphValues(0)
        _cellIndex = _sectionItems(345).ParagraphValues(0)
        ' _sectionIndex chooses a pair of date format and export note strings. Any value other
        ' than 0, 1 or 2, such as -1 or 5, falls to the last pair.
        Select Case _sectionIndex
            Case 0
                DateFormat = StringTable.GetString(564753)
                ExportNote = StringTable.GetString(1289021)
            Case 1
                DateFormat = StringTable.GetString(565091)
                ExportNote = StringTable.GetString(1289038)
            Case 2
                DateFormat = StringTable.GetString(564783)
                ExportNote = StringTable.GetString(567989)
            Case Else
                DateFormat = StringTable.GetString(565104)
                ExportNote = StringTable.GetString(568010)
        End Select
        ' When ReportMode is 2, the stored base value must be positive or loading stops. Every
        ' other mode sets BaseValue to 3.0. ReportMode is read again below, where mode 1
        ' suppresses the optional date column.
        ReportMode = _sectionItems(312).ParagraphValues(0)
        If (ReportMode = 2) Then
            BaseValue = MathHelper.ReadDouble(_sectionItems(313).ParagraphValues(0))
            If (BaseValue) <= (0.0) Then
                _errorMessage = StringTable.GetString(1289055)
                Exit Sub
            End If
        Else
            BaseValue = (3.0)
        End If
        If (IsAlternateLayout = 0) Then
            EmptyText = ""
        Else
            EmptyText = StringTable.GetString(902895)
        End If
        ' PriceFormat depends on two options. _lastRow picks one of three cases (0, 1, or anything
        ' else), and _timeStep chooses between the ReportSettings name and a table string. For
        ' example, _lastRow = 1 with _timeStep = 0 gives ReportSettings.FormatNames(1).
        Select Case _lastRow
            Case 0
                If (_timeStep = 0) Then
                    PriceFormat = ReportSettings.FormatNames(0)
                Else
                    PriceFormat = StringTable.GetString(948027)
                End If
            Case 1
                If (_timeStep = 0) Then
                    PriceFormat = ReportSettings.FormatNames(1)
                Else
                    PriceFormat = StringTable.GetString(948058)
                End If
            Case Else
                If (_timeStep = 0) Then
                    PriceFormat = ReportSettings.FormatNames(2)
                Else
                    PriceFormat = StringTable.GetString(948093)
                End If
        End Select
        ' The prefix is added only after the format is chosen, so it applies to whichever of the
        ' six formats was picked.
        If (_iterationLimit = 1) Then
            PriceFormat = StringTable.GetString(423381) + PriceFormat
        End If
        ' _panelIndex must be set here because both CountObservations calls below take it as an
        ' argument.
        _panelIndex = CellWriter.GetCount()
        ' These counters are reset before the first AddVariableDescriptor call, because every call
        ' below passes them by position and builds on their current values.
        _maxVarNo = (1)
        _valueCount = (0)
        _valueCapacity = (50)
        ' The descriptor array holds 51 entries, indices 0 to 50, and _valueCapacity passes that
        ' capacity along with each descriptor added.
        ReDim _valueItems(_valueCapacity)

        _selectionMode = _sectionItems(130).ParagraphValues(0)
        ' Mode 0 adds a descriptor for the left component and records the resulting _valueCount in
        ' _leftIndex. Mode 1 sets up the head component without a descriptor. Any other mode
        ' parses criteria text instead.
        Select Case _selectionMode
            Case 0
                RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems(1).ParagraphValues(0))
                _leftComponent.VarNo = RecordIndex
                _leftComponent.Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
                ObservationBuilder.AddVariableDescriptor(_valueCount, RecordIndex, _valueCapacity, _maxVarNo, (2), _valueItems)
                _leftIndex = _valueCount
            Case 1
                RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems(127).ParagraphValues(0))
                _headComponent.VarNo = RecordIndex
                _headComponent.Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
                _gridOriginRow = _sectionItems(126).ParagraphValues(0)
                ' A grid origin of 0 reads the grid from legacy criteria text. Any other value
                ' uses a bottom component, and _cellStyle holds its observation count for the
                ' current panel.
                If (_gridOriginRow = 0) Then
                    _modelName = Trim$(_sectionItems(129).ParagraphValues(0))
                    ObservationBuilder.ParseCriteriaLegacy(_modelName, _gridRows, _secondaryLabelGrid, _secondaryValueGrid, _errorMessage)
                    If (Len(_errorMessage) > 0) Then
                        Exit Sub
                    End If
                Else
                    RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems(128).ParagraphValues(0))
                    _bottomComponent.VarNo = RecordIndex
                    _bottomComponent.Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
                    _cellStyle = CellWriter.CountObservations(RecordIndex, _panelIndex)
                End If
            Case Else
                _helpText = Trim$(_sectionItems(131).ParagraphValues(0))
                ObservationBuilder.ParseCriteriaLegacy(_helpText, _flagBits, _noteTable, _matrixTable, _errorMessage)
                If (Len(_errorMessage) > 0) Then
                    Exit Sub
                End If
        End Select
        ' Unlike the loops below, the summary and current records are passed to
        ' AddVariableDescriptor without a check that RecordIndex is positive.
        RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems(23).ParagraphValues(0))
        SummaryRecord.ValueIndex = RecordIndex
        SummaryRecord.Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
        ObservationBuilder.AddVariableDescriptor(_valueCount, RecordIndex, _valueCapacity, _maxVarNo, (2), _valueItems)
        RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems(82).ParagraphValues(0))
        CurrentRecord.ValueIndex = RecordIndex
        CurrentRecord.Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
        ObservationBuilder.AddVariableDescriptor(_valueCount, RecordIndex, _valueCapacity, _maxVarNo, (2), _valueItems)
        ' Footer options are read only when _elementSpacing is nonzero and the current record's
        ' variable is positive. A FooterRowEnd of 0 skips the other three footer reads.
        If ((_elementSpacing <> 0) AndAlso (CurrentRecord.ValueIndex > 0)) Then
            FooterRowEnd = _sectionItems(322).ParagraphValues(0)
            If Not (FooterRowEnd = 0) Then
                FooterColumnEnd = _sectionItems(323).ParagraphValues(0)
                DistanceIndex = _sectionItems(325).ParagraphValues(0)
                _columnSpan = _sectionItems(324).ParagraphValues(0)
            End If
        End If
        ' Style options follow the same pattern as the footer options, this time gated by
        ' _stageIndex and SecondStyleIndex.
        If ((_stageIndex <> 0) AndAlso (CurrentRecord.ValueIndex > 0)) Then
            SecondStyleIndex = _sectionItems(326).ParagraphValues(0)
            If Not (SecondStyleIndex = 0) Then
                ThirdStyleIndex = _sectionItems(327).ParagraphValues(0)
                SecondLabelIndex = _sectionItems(328).ParagraphValues(0)
                FirstStyleIndex = _sectionItems(330).ParagraphValues(0)
                _lineIndex = _sectionItems(329).ParagraphValues(0)
            End If
        End If
        ReDim _backComponents(9)
        _tableRows = (0)
        ' Each slot uses two items, an even item for the variable and the next odd item for its
        ' criteria text. ColumnIndex 1 reads items 2 and 3, and ColumnIndex 9 reads items 18 and
        ' 19. Slots with no positive variable are skipped, so _tableRows counts only the filled
        ' slots, which run from index 1 up.
        For ColumnIndex = 1 To 9
            RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems(ColumnIndex + ColumnIndex).ParagraphValues(0))
            If (RecordIndex > 0) Then
                ObservationBuilder.AddVariableDescriptor(_valueCount, RecordIndex, _valueCapacity, _maxVarNo, (2), _valueItems)
                _tableRows = _tableRows + (1)
                _backComponents(_tableRows).VarNo = RecordIndex
                _valueCount = _valueCount + 1
                _backComponents(_tableRows).Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
                _backComponents(_tableRows).Spec = Trim$(_sectionItems(ColumnIndex + ColumnIndex + (1)).ParagraphValues(0))
                ' The spec parse fills that component's criteria count, labels and values. Any
                ' parse error stops loading.
                ObservationBuilder.ParseCriteria(_backComponents(_tableRows).Spec, _backComponents(_tableRows).CriteriaCount, _backComponents(_tableRows).CriteriaLabels, _backComponents(_tableRows).CriteriaValues, _errorMessage)
                If Len(_errorMessage) > 0 Then Exit Sub
            End If
        Next ColumnIndex
        RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems(20).ParagraphValues(0))
        _tertiaryComponent.VarNo = RecordIndex
        _tertiaryComponent.Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
        ObservationBuilder.AddVariableDescriptor(_valueCount, RecordIndex, _valueCapacity, _maxVarNo, (2), _valueItems)
        ' This marks the descriptor at the current _valueCount as a date. It depends on _valueCount not
        ' moving between the call above and this line.
        _valueItems(_valueCount).InternalType = FENBEFEN.Enums._InternalType.Date
        ' _currentValue reads the same item 20 as the tertiary component and is typed as a date.
        ' If its variable is not positive, the else branch clears the partition, section-row and
        ' title flags.
        _currentValue.VarNo = SpecParser.ReadFirstValue(0, _sectionItems(20).ParagraphValues(0))
        _currentValue.InternalType = FENBEFEN.Enums._InternalType.Date
        ' UseDateColumn starts at 0, so the extra date record below is added only when a valid
        ' _minX has been read and ReportMode is not 1.
        UseDateColumn = (0)
        If (_currentValue.VarNo > 0) Then
            _maxRecord = _sectionItems(121).ParagraphValues(0)
            _lastUpdateStamp = _sectionItems(123).ParagraphValues(0)
            'Start Date
            If (_maxRecord = 1) Then
                _weightFactor = CDbl(_sectionItems(122).ParagraphValues(0))
                ' These option values are OLE Automation date serial numbers. A limit counts as
                ' set only when it is not zero and lies in the range DateTime.FromOADate supports.
                If _weightFactor <> 0 AndAlso _weightFactor > -657435.0 AndAlso _weightFactor < 2958466.0 Then
                    _partitionCount = (1)
                    _meanValue = _weightFactor
                End If
            End If
            'End Date
            If (_lastUpdateStamp = 1) Then
                _temperature = CDbl(_sectionItems(124).ParagraphValues(0))
                If _temperature <> 0 AndAlso _temperature > -657435.0 AndAlso _temperature < 2958466.0 Then
                    _sectionRowCount = (1)
                    _deviation = _temperature
                End If
            End If
            _minX = CDbl(_sectionItems(24).ParagraphValues(0))
            ' Unlike the two limits, _minX is accepted even when it is zero, as long as it lies in
            ' range. Out-of-range values set DateValue to 0.0 and leave UseDateColumn at 0.
            If _minX > -657435.0 AndAlso _minX < 2958466.0 Then
                DateValue = _minX
                If Not (ReportMode = 1) Then
                    UseDateColumn = _sectionItems(317).ParagraphValues(0)
                End If
            Else
                DateValue = (0.0)
            End If
            TitleEnabled = _sectionItems(119).ParagraphValues(0)
            ' The title stays enabled only when the adjustment rate is nonzero and _minX is in
            ' range. Otherwise TitleEnabled is set back to 0.
            If (TitleEnabled = 1) Then
                _timeAdjustmentRate = MathHelper.ReadDouble(_sectionItems(22).ParagraphValues(0))
                If Not (_timeAdjustmentRate = 0.0) Then
                    If _minX > -657435.0 AndAlso _minX < 2958466.0 Then
                        DateValue = _minX
                    Else
                        TitleEnabled = (0)
                    End If
                Else
                    TitleEnabled = (0)
                End If
            End If
        Else
            _partitionCount = (0)
            _sectionRowCount = (0)
            TitleEnabled = (0)
        End If
        ' Records has 19 slots, and slot 0 is never written because the index is raised before
        ' each write. Up to 17 loop entries plus one date entry reach at most index 18.
        ReDim Records(18)
        DateXSimIndex = (0)
        _weightSum = (0.0)
        ' Each slot reads a variable from item 23 + 2 * ColumnIndex and a weight from the next
        ' item. ColumnIndex 1 reads items 25 and 26, and ColumnIndex 17 reads items 57 and 58.
        For ColumnIndex = 1 To 17
            RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems((23) + ColumnIndex + ColumnIndex).ParagraphValues(0))
            If (RecordIndex > 0) Then
                ObservationBuilder.AddVariableDescriptor(_valueCount, RecordIndex, _valueCapacity, _maxVarNo, (2), _valueItems)
                DateXSimIndex = DateXSimIndex + (1)
                Records(DateXSimIndex).VarNo = RecordIndex
                Records(DateXSimIndex).Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
                FooterLine = Trim$(_sectionItems((24) + ColumnIndex + ColumnIndex).ParagraphValues(0))
                If IsNumeric(FooterLine) Then
                    ' Negative weights count by size and non-numeric text counts as 0. For
                    ' example, "-2" and "3" give weights 2 and 3, and _weightSum becomes 5.
                    Records(DateXSimIndex).Weight = Math.Abs(CDbl(FooterLine))
                Else
                    Records(DateXSimIndex).Weight = (0.0)
                End If
                _weightSum = _weightSum + Math.Abs(Records(DateXSimIndex).Weight)
            End If
        Next ColumnIndex
        ' The date column reuses the item 20 variable as one more record. Its weight comes from
        ' item 318 and is added to _weightSum the same way as the loop weights.
        If (UseDateColumn <> 0) Then
            RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems(20).ParagraphValues(0))
            If (RecordIndex > 0) Then
                ObservationBuilder.AddVariableDescriptor(_valueCount, RecordIndex, _valueCapacity, _maxVarNo, (2), _valueItems)
                DateXSimIndex = DateXSimIndex + (1)
                Records(DateXSimIndex).VarNo = RecordIndex
                Records(DateXSimIndex).Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
                FooterLine = Trim$(_sectionItems(318).ParagraphValues(0))
                If IsNumeric(FooterLine) Then
                    Records(DateXSimIndex).Weight = Math.Abs(CDbl(FooterLine))
                Else
                    Records(DateXSimIndex).Weight = (0.0)
                End If
                _weightSum = _weightSum + Math.Abs(Records(DateXSimIndex).Weight)
            End If
        End If
        ' Loading stops here unless at least one weighted record was found, either in the loop or
        ' as the date column.
        If (DateXSimIndex = 0) Then
            _errorMessage = StringTable.GetString(1289152)
            Exit Sub
        End If
        _nodeCount = _sectionItems(304).ParagraphValues(0)
        ' _nodeCount works like the selection mode above. In case 1 the right component adds a
        ' descriptor and records _rightIndex, and in case 2 _rowLabels is sized by either the
        ' parsed legacy criteria count or the observation count of the primary component.
        Select Case _nodeCount
            Case 0
                _tableCompCount = _sectionItems(84).ParagraphValues(0)
            Case 1
                RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems(305).ParagraphValues(0))
                _rightComponent.VarNo = RecordIndex
                _rightComponent.Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
                ObservationBuilder.AddVariableDescriptor(_valueCount, RecordIndex, _valueCapacity, _maxVarNo, (2), _valueItems)
                _rightIndex = _valueCount
            Case 2
                RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems(306).ParagraphValues(0))
                _tailComponent.VarNo = RecordIndex
                _tailComponent.Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
                _elementTypeCode = _sectionItems(307).ParagraphValues(0)
                If (_elementTypeCode = 0) Then
                    _fileComment = Trim$(_sectionItems(308).ParagraphValues(0))
                    ObservationBuilder.ParseCriteriaLegacy(_fileComment, _paneIndex, _labelGrid, _valueGrid, _errorMessage)
                    If (Len(_errorMessage) > 0) Then
                        Exit Sub
                    End If
                    ReDim _rowLabels(_paneIndex)
                Else
                    RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems(309).ParagraphValues(0))
                    _primaryComponent.VarNo = RecordIndex
                    _primaryComponent.Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
                    _spanIndex = CellWriter.CountObservations(RecordIndex, _panelIndex)
                    ReDim _rowLabels(_spanIndex)
                End If
            Case Else
                _authorName = Trim$(_sectionItems(310).ParagraphValues(0))
                ObservationBuilder.ParseCriteriaLegacy(_authorName, _passIndex, _codeTable, _weightTable, _errorMessage)
                If (Len(_errorMessage) > 0) Then
                    Exit Sub
                End If
        End Select
        ReDim _adjustmentRules(40)
        ColumnBase = (0)
        ' Each rule reads its variable from item 199 + 2 * ColumnIndex and its text from the next
        ' item. ColumnIndex 1 reads items 201 and 202, and ColumnIndex 40 reads items 279 and 280.
        ' Filled rules are packed from index 1 up in ColumnBase.
        For ColumnIndex = 1 To 40
            RecordIndex = SpecParser.ReadFirstValue(0, _sectionItems((199) + ColumnIndex + ColumnIndex).ParagraphValues(0))
            If (RecordIndex > 0) Then
                FooterLine = Trim$(_sectionItems((200) + ColumnIndex + ColumnIndex).ParagraphValues(0))
                ' The text is passed through TrimText with one table string and then searched for
                ' a second table string. When the second string is absent, the rule takes a
                ' numeric value and a step size from item 399 + 2 * ColumnIndex (401 for the first
                ' slot). When it is present, IsList is set to 1 and no step size is read.
                ValueFormatter.TrimText(FooterLine, StringTable.GetString(423381))
                If (InStr(FooterLine, StringTable.GetString(29085)) = 0) Then
                    ObservationBuilder.AddVariableDescriptor(_valueCount, RecordIndex, _valueCapacity, _maxVarNo, (2), _valueItems)
                    ColumnBase = ColumnBase + (1)
                    _adjustmentRules(ColumnBase).VarNo = RecordIndex
                    _adjustmentRules(ColumnBase).Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
                    If IsNumeric(FooterLine) Then
                        _adjustmentRules(ColumnBase).Value = CDbl(FooterLine)
                        _adjustmentRules(ColumnBase).IsList = (0)
                    Else
                        _adjustmentRules(ColumnBase).Value = (0.0)
                    End If
                    _adjustmentRules(ColumnBase).StepSize = _sectionItems((399) + ColumnIndex + ColumnIndex).ParagraphValues(0)
                Else
                    ValueFormatter.TrimText(FooterLine, StringTable.GetString(29085))
                    ObservationBuilder.AddVariableDescriptor(_valueCount, RecordIndex, _valueCapacity, _maxVarNo, (2), _valueItems)
                    ColumnBase = ColumnBase + (1)
                    _adjustmentRules(ColumnBase).VarNo = RecordIndex
                    _adjustmentRules(ColumnBase).Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
                    _adjustmentRules(ColumnBase).IsList = (1)
                    If IsNumeric(FooterLine) Then
                        _adjustmentRules(ColumnBase).Value = CDbl(FooterLine)
                    Else
                        _adjustmentRules(ColumnBase).Value = (0.0)
                    End If
                End If
            End If
        Next ColumnIndex
        ' At least one adjustment rule is required, and with none loading stops before the front
        ' components and the last four values are read.
        If (ColumnBase = 0) Then
            _errorMessage = StringTable.GetString(1289251)
            Exit Sub
        End If
        ' ParseIndexList sets ColumnOffset and fills _indexBuffer, and entries 1 to ColumnOffset
        ' become front components. When ColumnOffset is 0, _frontComponents is not resized and
        ' keeps its earlier contents.
        SpecParser.ParseIndexList(0, _sectionItems(81).ParagraphValues(0), ReportSettings.SheetColumnCount, ColumnOffset, _indexBuffer, False, "")
        If (ColumnOffset > 0) Then
            ReDim _frontComponents(ColumnOffset)
            For ColumnIndex = (1) To ColumnOffset
                RecordIndex = _indexBuffer(ColumnIndex)
                ObservationBuilder.AddVariableDescriptor(_valueCount, RecordIndex, _valueCapacity, _maxVarNo, (2), _valueItems)
                _frontComponents(ColumnIndex).ValueIndex = RecordIndex
                _frontComponents(ColumnIndex).Label = CellWriter.GetVariableName(_componentCount, 0, 0, RecordIndex)
            Next ColumnIndex
        End If
        ' These four values are read only after every earlier check has passed, so an early exit
        ' leaves them unchanged.
        _pageRange = SpecParser.ReadFirstValue(0, _sectionItems(349).ParagraphValues(0))
        _storageColumn = SpecParser.ReadFirstValue(0, _sectionItems(350).ParagraphValues(0))
        _printIndex = SpecParser.ReadFirstValue(0, _sectionItems(351).ParagraphValues(0))
        _reportSummaryRows = SpecParser.ReadFirstValue(0, _sectionItems(352).ParagraphValues(0))
    End Sub

End Class
End Namespace
