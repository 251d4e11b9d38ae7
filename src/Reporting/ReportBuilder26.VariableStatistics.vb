' Analyses one variable for the report. In full mode it reads the variable's values through the
' row filter and computes the mean, median, mode and a chosen centre; it then codes each value as
' above or below that centre, and each step between consecutive values as up or down. In body and
' appendix modes it shows stored results instead. All results live in the shared _statistics
' fields. If no usable value is found, _errorMessage is set, and AnalyzeVariable stops before
' InitializeCounts and ComputeStatistic.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder26

        Private Sub AnalyzeVariable(ByVal varIndex As Integer)
            ' The position in _sectionStarts picks the data variable. Row reads and the row count
            ' below all use this number.
            _dataValue.VarNo = _sectionStarts(varIndex)
            _statistics.RowCount = CellWriter.CountObservations(_dataValue.VarNo, _rowCount)
            _statistics.VariableLabel = CellWriter.GetVariableName(_startColumn, 0.0, 0, _dataValue.VarNo)
            If _lineSpacing > 1 Then
                _reportName = StringTable.GetString(49370) + _statistics.VariableLabel + StringTable.GetString(36888)
            End If

            ' Any mode not listed falls straight through to ComputeStatistic. Only a full-mode
            ' error stops that call.
            Select Case _statistics.Mode
                Case ChartModels.ScaleMode.Full
                    ComputeStatistics(varIndex)
                    ' ComputeStatistics sets _errorMessage only when no non-missing value passed
                    ' the filter. Exiting here keeps InitializeCounts and ComputeStatistic from
                    ' running on empty arrays.
                    If _errorMessage <> "" Then
                        Exit Sub
                    End If
                    InitializeCounts()

                Case ChartModels.ScaleMode.Body, ChartModels.ScaleMode.Appendix
                    ShowStoredResults(varIndex)
            End Select

            ComputeStatistic()
        End Sub

        Private Sub ComputeStatistics(ByVal varIndex As Integer)
            Dim row As Integer
            Dim runLength As Integer
            Dim lastValue As Double
            Dim maxRun As Integer
            Dim sorted() As Double
            Dim index As Integer
            Dim obs As Integer
            Dim k As Integer
            ' Values, Signs, Directions and GroupCounts are filled from index 1, so index 0 stays
            ' unused.
            _statistics.Count = 0
            _statistics.Mean = 0.0
            _statistics.RowsUsed = 0
            ReDim _statistics.Values(_statistics.RowCount)
            _dataValue.InternalType = FENBEFEN.Enums._InternalType.Numeric
            ' Category 1 counts values above the centre and category 2 counts values below it.
            ' ReDim also resets both counts to zero.
            _statistics.CategoryCount = 2
            ReDim _statistics.GroupCounts(_statistics.CategoryCount)
            For row = 1 To _statistics.RowCount
                ' Every 1000 rows, the loop yields to the UI and appends a progress note with the
                ' current row number.
                If row Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(570922) + CStr(row))
                End If
                ' Rows rejected by the filter are not counted at all. Rows with missing values
                ' count in RowsUsed but not in Count, and they are not stored.
                If FilterEngine.IsRowAllowed(row) Then
                    _statistics.RowsUsed = _statistics.RowsUsed + 1
                    _dataValue.Row = row
                    _currentCell = CellWriter.ReadValue(_dataValue)
                    If Not _dataValue.IsMissing Then
                        _statistics.Count = _statistics.Count + 1
                        _statistics.Mean += _currentCell
                        _statistics.Values(_statistics.Count) = CDbl(_currentCell)
                    End If
                End If
            Next
            ReDim Preserve _statistics.Values(_statistics.Count)
            ProgressReporter.DoEvents()
            If _statistics.Count > 0 Then
                ReDim sorted(_statistics.Count)
                ' Sorting a copy keeps Values in row order, which the sign and direction loops
                ' below depend on.
                sorted = CType(_statistics.Values.Clone(), Double())
                ArraySorter.Sort(_statistics.Count, sorted)
                _statistics.Mean = _statistics.Mean / _statistics.Count
                _statistics.Median = Medians.PercentileValue(1, 0.5, _statistics.Count, sorted)
                ' This sentinel makes the first sorted value start a new run.
                lastValue = -1.7E+308
                For index = 1 To _statistics.Count
                    If sorted(index) <> lastValue Then
                        runLength = 1
                        lastValue = sorted(index)
                    Else
                        runLength = runLength + 1
                    End If
                    ' Using >= means that when two runs are equally long, the later (larger) value
                    ' wins. For example, sorted 1,2,2,3,3 gives a mode of 3. Because maxRun starts
                    ' at 0, the first value always sets a mode.
                    If runLength >= maxRun Then
                        maxRun = runLength
                        _statistics.ModeValue = lastValue
                    End If
                Next
                ReDim _statistics.Signs(_statistics.Count)
                Select Case _statistics.CenterChoice
                    Case ChartModels.CenterType.Mean
                        _statistics.CenterValue = _statistics.Mean
                        With _statistics
                            .CenterText = ValueFormatter.FormatValue(_statistics.Mean, _modeFormat)
                        End With

                    Case ChartModels.CenterType.Median
                        _statistics.CenterValue = _statistics.Median
                        With _statistics
                            .CenterText = ValueFormatter.FormatValue(_statistics.Median, _modeFormat)
                        End With

                    Case ChartModels.CenterType.Mode
                        _statistics.CenterValue = _statistics.ModeValue
                        With _statistics
                            .CenterText = ValueFormatter.FormatValue(_statistics.ModeValue, _modeFormat)
                        End With

                    ' A user-entered centre is shown with CStr instead of _modeFormat.
                    Case ChartModels.CenterType.UserValue
                        _statistics.CenterValue = _statistics.UserValue
                        _statistics.CenterText = CStr(_statistics.UserValue)
                End Select
                _statistics.TieCount = 0
                _statistics.DroppedCount = 0
                _statistics.TotalCount = 0
                ' Values are checked in row order. Each one that is kept appends sign 1 (above) or
                ' 2 (below) to Signs and adds to the matching GroupCounts entry. For example,
                ' values 5,3,4 with centre 4 and TieOption Previous give signs 1,2,2: the tie
                ' copies the sign before it. The result is TotalCount 3, GroupCounts(1)=1 and
                ' GroupCounts(2)=2.
                For obs = 1 To _statistics.Count
                    If _statistics.Values(obs) > _statistics.CenterValue Then
                        _statistics.TotalCount = _statistics.TotalCount + 1
                        _statistics.GroupCounts(1) = _statistics.GroupCounts(1) + 1
                        _statistics.Signs(_statistics.TotalCount) = 1
                    ElseIf _statistics.Values(obs) < _statistics.CenterValue Then
                        _statistics.TotalCount = _statistics.TotalCount + 1
                        _statistics.GroupCounts(2) = _statistics.GroupCounts(2) + 1
                        _statistics.Signs(_statistics.TotalCount) = 2
                    ElseIf _statistics.Values(obs) = _statistics.CenterValue Then
                        _statistics.TieCount = _statistics.TieCount + 1
                        Select Case _statistics.TieOption
                            Case ChartModels.TieHandling.Positive
                                _statistics.TotalCount = _statistics.TotalCount + 1
                                _statistics.GroupCounts(1) = _statistics.GroupCounts(1) + 1
                                _statistics.Signs(_statistics.TotalCount) = 1
                            Case ChartModels.TieHandling.Negative
                                _statistics.TotalCount = _statistics.TotalCount + 1
                                _statistics.GroupCounts(2) = _statistics.GroupCounts(2) + 1
                                _statistics.Signs(_statistics.TotalCount) = 2
                            Case ChartModels.TieHandling.Previous
                                ' A tie in first place has no earlier sign to copy, so it is
                                ' dropped. TieCount still includes it.
                                If _statistics.TotalCount > 0 Then
                                    _statistics.TotalCount = _statistics.TotalCount + 1
                                    _statistics.Signs(_statistics.TotalCount) = _statistics.Signs(_statistics.TotalCount - 1)
                                    _statistics.GroupCounts(_statistics.Signs(_statistics.TotalCount)) = _statistics.GroupCounts(_statistics.Signs(_statistics.TotalCount)) + 1
                                Else
                                    _statistics.DroppedCount = _statistics.DroppedCount + 1
                                End If
                            Case ChartModels.TieHandling.Ignore
                                _statistics.DroppedCount = _statistics.DroppedCount + 1
                        End Select
                    End If
                Next
                ReDim Preserve _statistics.Signs(_statistics.TotalCount)
                ' There are at most Count-1 steps between consecutive values. DirectionCount
                ' starts at 1, so DirectionCount-1 is the number of directions stored so far, and
                ' also the index of the latest one.
                ReDim _statistics.Directions(_statistics.Count - 1)
                _statistics.RunTieCount = 0
                _statistics.RunDroppedCount = 0
                _statistics.DirectionCount = 1
                ' This compares each value with the one before it in row order. Up is coded 1 and
                ' down is coded 2. For example, values 2,5,5,1 with RunTieOption Previous give
                ' Directions 1,1,2, and DirectionCount ends at 4.
                For k = 2 To _statistics.Count
                    If _statistics.Values(k) > _statistics.Values(k - 1) Then
                        _statistics.DirectionCount = _statistics.DirectionCount + 1
                        _statistics.Directions(_statistics.DirectionCount - 1) = 1
                    ElseIf _statistics.Values(k) < _statistics.Values(k - 1) Then
                        _statistics.DirectionCount = _statistics.DirectionCount + 1
                        _statistics.Directions(_statistics.DirectionCount - 1) = 2
                    ElseIf _statistics.Values(k) = _statistics.Values(k - 1) Then
                        _statistics.RunTieCount = _statistics.RunTieCount + 1
                        Select Case _statistics.RunTieOption
                            Case ChartModels.TieHandling.Positive
                                _statistics.DirectionCount = _statistics.DirectionCount + 1
                                _statistics.Directions(_statistics.DirectionCount - 1) = 1
                            Case ChartModels.TieHandling.Negative
                                _statistics.DirectionCount = _statistics.DirectionCount + 1
                                _statistics.Directions(_statistics.DirectionCount - 1) = 2
                            Case ChartModels.TieHandling.Previous
                                ' A value above 1 means at least one direction has already been
                                ' stored for a tie to copy.
                                If _statistics.DirectionCount > 1 Then
                                    _statistics.DirectionCount = _statistics.DirectionCount + 1
                                    _statistics.Directions(_statistics.DirectionCount - 1) = _statistics.Directions(_statistics.DirectionCount - 2)
                                Else
                                    _statistics.RunDroppedCount = _statistics.RunDroppedCount + 1
                                End If
                            Case ChartModels.TieHandling.Ignore
                                _statistics.RunDroppedCount = _statistics.RunDroppedCount + 1
                        End Select
                    End If
                Next
                ' Trims the array to the directions actually stored. Dropped ties leave unused
                ' slots that this removes.
                ReDim Preserve _statistics.Directions(_statistics.DirectionCount - 1)
            Else
                ' Reached only when Count is 0, meaning no non-missing value passed the filter.
                ' The message names the column, and AnalyzeVariable checks for it.
                _errorMessage = StringTable.GetString(1283862) + ValueFormatter.FormatLabel(ReportSettings.Columns(varIndex), False) + StringTable.GetString(1283901)
            End If
        End Sub
    End Class
End Namespace
