' Splits the filtered rows of a panel into two sets and summarizes one of them. Rows that pass the
' filter and MatchesCriteria become labeled DataTypes entries. The other filtered rows that
' ObservationBuilder.IsRowWithinLimits accepts become Items entries that carry labels, Months,
' SalePrice and running sums of their X and XSim values. After the scan the method requires at
' least one DataTypes entry and at least two Items entries, and it may compact row labels. It then
' turns the sums into per-column means, sample standard deviations and percentage coefficients of
' variation. A failed check sets _errorMessage and returns early, so the later statistics are not
' computed.
Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder21

        Private Sub BuildComparisonGroups()

            ' _valueBuffer is sized to _maxVarNo so each variable number read by
            ' CellWriter.ReadRecord has a slot; ReDim without Preserve also drops values left from
            ' an earlier build.
            ReDim _valueBuffer(_maxVarNo)

            ' _digitsPrecision and _sortOrder are handed to CollectValidObservations together with
            ' DataTypes and Items, which are dimensioned to 10 and 50 here.
            _digitsPrecision = 10

            _sortOrder = 50

            ReDim Items(_sortOrder)

            ReDim DataTypes(_digitsPrecision)

            ' After the scan, LabelCount shows whether any criteria row was kept, and _groupIndex
            ' is used as the number of Items entries for the statistics.
            LabelCount = 0

            _groupIndex = 0

            ' Order tracking is only set up when _nodeCount is nonzero; both index lists are sized
            ' to the row count because each kept row is added to at most one of them.
            If _nodeCount <> 0 Then
                ReDim _originalIndices(_panelIndex)
                _loadStepCount = 0
                ReDim _appendedIndices(_panelIndex)
                _appendedCount = 0
            End If

            For RowIndex = 1 To _panelIndex

                ' Every 50th row (50, 100, ...) appends a progress note ending with the row number
                ' to the notes box.
                If RowIndex Mod 50 = 0 Then NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(949045) & RowIndex)

                If FilterEngine.IsRowAllowed(RowIndex) Then

                    ' All later reads for this row come from _valueBuffer, filled here from the
                    ' record.
                    CellWriter.ReadRecord(RowIndex, _valueCount, _valueItems, _valueBuffer, _pageCapacity)

                    ' A nonzero result sends the row to the DataTypes set; any other filtered row
                    ' falls to the Items path below.
                    If MatchesCriteria(RowIndex, _selectionMode, _valueBuffer, _leftComponent, _helpText, _flagBits, _noteTable, _matrixTable, _modelName, _gridRows, _secondaryLabelGrid, _secondaryValueGrid, _gridOriginRow, _headComponent, _bottomComponent) <> 0 Then

                        ' _gridOriginColumn is 1 on this path and 0 on the Items path, and it is
                        ' passed to CollectValidObservations along with the chosen set.
                        _gridOriginColumn = 1

                        ObservationBuilder.CollectValidObservations(ColumnBase, _adjustmentRules, DateXSimIndex, Records, _valueBuffer, LabelCount, _digitsPrecision, DataTypes, _colorIndex, UseDateColumn, _gridOriginColumn)

                        ' The entry is only filled in when _colorIndex is still zero after
                        ' collecting.
                        If _colorIndex = 0 Then

                            With DataTypes(LabelCount)

                                .Row = RowIndex

                                ReDim .Label(ColumnOffset)


                                ' Label(0) is the value at CurrentRecord.ValueIndex as text,
                                ' falling back to the row number when no index is set or the
                                ' numeric value equals the -1.7E+308 sentinel; for row 7 with a
                                ' sentinel the label is "7".
                                If CurrentRecord.ValueIndex > 0 Then

                                    If IsNumeric(_valueBuffer(CurrentRecord.ValueIndex)) Then

                                        If _valueBuffer(CurrentRecord.ValueIndex) <> -1.7E+308 Then

                                            .Label(0) = CStr(_valueBuffer(CurrentRecord.ValueIndex))

                                        Else

                                            .Label(0) = Trim(CStr(RowIndex))

                                        End If

                                    Else

                                        .Label(0) = CStr(_valueBuffer(CurrentRecord.ValueIndex))

                                    End If

                                Else

                                    .Label(0) = Trim(CStr(RowIndex))

                                End If


                                ' Labels 1 to ColumnOffset come from _frontComponents; a sentinel
                                ' value leaves that label unset rather than falling back to the
                                ' row number.
                                For ColumnIndex = 1 To ColumnOffset

                                    If IsNumeric(_valueBuffer(_frontComponents(ColumnIndex).ValueIndex)) Then

                                        If _valueBuffer(_frontComponents(ColumnIndex).ValueIndex) <> -1.7E+308 Then

                                            .Label(ColumnIndex) = CStr(_valueBuffer(_frontComponents(ColumnIndex).ValueIndex))
                                        End If

                                    Else

                                        .Label(ColumnIndex) = CStr(_valueBuffer(_frontComponents(ColumnIndex).ValueIndex))

                                    End If

                                Next ColumnIndex

                            End With
                        End If

                    Else

                        _gridOriginColumn = 0

                        ' The cell value is read into _tolerance only when partitions or section
                        ' rows are in use, and it is then passed to IsRowWithinLimits.
                        If _partitionCount <> 0 Or _sectionRowCount <> 0 Then
                            _currentValue.Row = RowIndex
                            _tolerance = CDbl(CellWriter.ReadValue(_currentValue))
                        End If

                        If ObservationBuilder.IsRowWithinLimits(_tableRows, _backComponents, _valueBuffer, _partitionCount, _sectionRowCount, _meanValue, _deviation, _tolerance) <> 0 Then

                            ObservationBuilder.CollectValidObservations(ColumnBase, _adjustmentRules, DateXSimIndex, Records, _valueBuffer, _groupIndex, _sortOrder, Items, _colorIndex, UseDateColumn, _gridOriginColumn)

                            ' A non-numeric summary value raises _colorIndex, which keeps the row
                            ' out of Items; a numeric one becomes the SalePrice set below.
                            If IsNumeric(_valueBuffer(SummaryRecord.ValueIndex)) Then
                                _maxStress = CDbl(_valueBuffer(SummaryRecord.ValueIndex))
                            Else
                                _colorIndex = _colorIndex + 1
                            End If

                            If _colorIndex = 0 Then

                                With Items(_groupIndex)

                                    .Row = RowIndex

                                    ReDim .Label(ColumnOffset)


                                    If CurrentRecord.ValueIndex > 0 Then

                                        If IsNumeric(_valueBuffer(CurrentRecord.ValueIndex)) Then

                                            If _valueBuffer(CurrentRecord.ValueIndex) <> -1.7E+308 Then

                                                .Label(0) = CStr(_valueBuffer(CurrentRecord.ValueIndex))

                                            Else

                                                .Label(0) = Trim(CStr(RowIndex))

                                            End If

                                        Else

                                            .Label(0) = CStr(_valueBuffer(CurrentRecord.ValueIndex))

                                        End If

                                    Else

                                        .Label(0) = Trim(CStr(RowIndex))

                                    End If


                                    For ColumnIndex = 1 To ColumnOffset

                                        If IsNumeric(_valueBuffer(_frontComponents(ColumnIndex).ValueIndex)) Then

                                            If _valueBuffer(_frontComponents(ColumnIndex).ValueIndex) <> -1.7E+308 Then
                                                .Label(ColumnIndex) = CStr(_valueBuffer(_frontComponents(ColumnIndex).ValueIndex))

                                            End If

                                        Else

                                            .Label(ColumnIndex) = CStr(_valueBuffer(_frontComponents(ColumnIndex).ValueIndex))

                                        End If

                                    Next ColumnIndex

                                    ' This read overwrites the _tolerance that was used for the
                                    ' limits check above.
                                    If TitleEnabled = 1 Then
                                        _currentValue.Row = RowIndex
                                        _tolerance = CDbl(CellWriter.ReadValue(_currentValue))
                                        ' Days is written only for a present, nonzero,
                                        ' non-sentinel value while _timeAdjustmentRate is nonzero;
                                        ' otherwise it keeps its earlier value.
                                        If Not _currentValue.IsMissing AndAlso _timeAdjustmentRate <> 0 And _tolerance <> 0 And _tolerance <> -1.7E+308 Then
                                            .Days = _tolerance
                                        End If
                                    End If

                                    ' Months combines _stressLimit times 12 with _maxY, rounded by
                                    ' CInt; for 2.5 and 3 it is 33.
                                    .Months = CInt(_stressLimit * 12 + _maxY)

                                    .SalePrice = _maxStress

                                    ' The X and XSim values of each kept row are summed per
                                    ' column, and the sums are divided into means after the scan.
                                    For ColumnIndex = 1 To ColumnBase
                                        _adjustmentRules(ColumnIndex).NumericValues = _adjustmentRules(ColumnIndex).NumericValues + .X(ColumnIndex)
                                    Next ColumnIndex

                                    For ColumnIndex = 1 To DateXSimIndex
                                        Records(ColumnIndex).NumericValues = Records(ColumnIndex).NumericValues + .XSim(ColumnIndex)
                                    Next ColumnIndex

                                    ' MatchAndLabelOrder decides whether this Items index joins
                                    ' _originalIndices or _appendedIndices; both lists are 1-based
                                    ' and counted by _loadStepCount and _appendedCount.
                                    If _nodeCount <> 0 Then
                                        If MatchAndLabelOrder(RowIndex, _nodeCount, _valueBuffer, _rightComponent, _authorName, _passIndex, _codeTable, _weightTable, _fileComment, _paneIndex, _labelGrid, _valueGrid, _elementTypeCode, _tailComponent, _primaryComponent, _groupIndex, Items) <> 0 Then
                                            _loadStepCount = _loadStepCount + 1
                                            _originalIndices(_loadStepCount) = _groupIndex
                                        Else
                                            _appendedCount = _appendedCount + 1
                                            _appendedIndices(_appendedCount) = _groupIndex
                                        End If
                                    End If

                                End With
                            End If

                        End If

                    End If

                End If

            Next RowIndex


            ' With order tracking on, at least one row must have matched, or the build stops with
            ' an error.
            If _nodeCount <> 0 AndAlso _loadStepCount < 1 Then
                _errorMessage = StringTable.GetString(1289350)
                Exit Sub
            End If


            ' Only when _nodeCount is 2 are the non-empty _rowLabels packed from index 1 into
            ' _columnLabels, scanning up to _paneIndex or _spanIndex depending on
            ' _elementTypeCode; ReDim Preserve then trims the array, so labels "a", "", "b" give
            ' _columnLabels(1)="a", (2)="b" and an upper bound of 2.
            If _nodeCount = 2 Then
                _labelCount = 0
                If _elementTypeCode = 0 Then
                    ReDim _columnLabels(_paneIndex)
                    For ColumnIndex = 1 To _paneIndex
                        If _rowLabels(ColumnIndex) <> "" Then
                            _labelCount = _labelCount + 1
                            _columnLabels(_labelCount) = _rowLabels(ColumnIndex)
                        End If
                    Next ColumnIndex
                    ReDim Preserve _columnLabels(_labelCount)
                Else
                    ReDim _columnLabels(_spanIndex)
                    For ColumnIndex = 1 To _spanIndex
                        If _rowLabels(ColumnIndex) <> "" Then
                            _labelCount = _labelCount + 1
                            _columnLabels(_labelCount) = _rowLabels(ColumnIndex)
                        End If
                    Next ColumnIndex
                    ReDim Preserve _columnLabels(_labelCount)

                End If
            End If


            ' The build stops with an error when no row was kept in the DataTypes set.
            If LabelCount = 0 Then
                _errorMessage = StringTable.GetString(949072)
                Exit Sub
            End If


            'compute the mean

            If _groupIndex <= 1 Then

                ' At least two Items are needed because the standard deviation below divides by
                ' _observationCount - 1.
                _errorMessage = StringTable.GetString(949177)

                Exit Sub
            End If

            _observationCount = _groupIndex

            ' Dividing each sum by the Items count leaves the mean of that X column in
            ' NumericValues.
            For ColumnIndex = 1 To ColumnBase

                _adjustmentRules(ColumnIndex).NumericValues = _adjustmentRules(ColumnIndex).NumericValues / _observationCount

            Next ColumnIndex

            ' The squared deviation of each entry from its column mean is added to TotalValues.
            For RowIndex = 1 To _groupIndex

                For ColumnIndex = 1 To ColumnBase

                    _baseLoad = Items(RowIndex).X(ColumnIndex) - _adjustmentRules(ColumnIndex).NumericValues

                    _adjustmentRules(ColumnIndex).TotalValues = _adjustmentRules(ColumnIndex).TotalValues + _baseLoad * _baseLoad

                Next ColumnIndex

            Next RowIndex


            For ColumnIndex = 1 To ColumnBase

                With _adjustmentRules(ColumnIndex)

                    ' TotalValues becomes the sample standard deviation and ThirdRowValues the
                    ' coefficient of variation in percent, which is skipped when the mean is zero;
                    ' X values 2, 4, 6 give mean 4, squared deviations summing to 8, standard
                    ' deviation 2 and 50 percent.
                    .TotalValues = Math.Sqrt(Math.Abs(.TotalValues / (_observationCount - 1)))

                    If .NumericValues <> 0 Then .ThirdRowValues = .TotalValues / .NumericValues * 100

                End With

            Next ColumnIndex

            _observationCount = _groupIndex

            ' The same mean, deviation and percentage steps repeat for the XSim columns in
            ' Records, using the same Items count.
            For ColumnIndex = 1 To DateXSimIndex

                Records(ColumnIndex).NumericValues = Records(ColumnIndex).NumericValues / _observationCount

            Next ColumnIndex


            For RowIndex = 1 To _groupIndex

                For ColumnIndex = 1 To DateXSimIndex

                    _baseLoad = Items(RowIndex).XSim(ColumnIndex) - Records(ColumnIndex).NumericValues

                    Records(ColumnIndex).TotalValues = Records(ColumnIndex).TotalValues + _baseLoad * _baseLoad

                Next ColumnIndex

            Next RowIndex


            For ColumnIndex = 1 To DateXSimIndex

                With Records(ColumnIndex)

                    .TotalValues = Math.Sqrt(Math.Abs(.TotalValues / (_observationCount - 1)))

                    If .NumericValues <> 0 Then .ThirdRowValues = .TotalValues / .NumericValues * 100

                End With

            Next ColumnIndex

        End Sub

    End Class

End Namespace
