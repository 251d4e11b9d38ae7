' Splits the rows from First to Last into subgroups for a control chart, then fills a grid of
' response values with one row per subgroup. A subgroup is either a run of consecutive rows that
' share the same SubgroupVar value (SubgroupType 0) or a fixed count of SubgroupSize rows.
' ComputeSubgroups sets _qcLevel, the number of subgroups, and in mode 0 also SubgroupSize, and
' BuildSubgroupGrid sizes _gridValues from both. BuildSubgroupGrid also rewrites the CalcRows and
' ChartRows segment bounds from row numbers into subgroup indexes, through ResetSegmentRows and
' then UpdateSegmentRanges. The field _batchSize serves as the loop row, and UpdateSegmentRanges
' reads it as the current row.
Namespace Reporting
    Partial Friend NotInheritable Class ChartLimitCalculator

        ''' <summary>
        ''' Counting pass only: it reads no response values and only sets _qcLevel, plus
        ''' SubgroupSize in mode 0. A row counts only if FilterEngine allows it and IsRowIncluded
        ''' accepts it.
        ''' </summary>
        Private Sub ComputeSubgroups()
            Dim SubgroupValue, FirstValue As Object
            Dim SubgroupCount, SubgroupSize As Integer
            Dim oValueType As DataTypes.ValueType
            oValueType.VarNo = Parameters.SubgroupVar
            oValueType.InternalType = FENBEFEN.Enums._InternalType.Text
            ' Until a row with a non-empty subgroup value is seen, each included row restarts the
            ' counters.
            _awaitingFirstValue = True
            ' Mode 0 example: included values A, A, B, B, B, A form runs of 2, 3 and 1, which
            ' gives _qcLevel = 3 and SubgroupSize = 3, the longest run.
            If Parameters.SubgroupType = 0 Then 'Method by Row Number
                Parameters.SubgroupSize = 0
                For _batchSize = Parameters.First To Parameters.Last
                    If FilterEngine.IsRowAllowed(_batchSize) Then
                        _isEnabled = IsRowIncluded(_batchSize)
                        If _isEnabled Then
                            If _awaitingFirstValue Then
                                SubgroupCount = 1
                                SubgroupSize = 1
                                oValueType.Row = _batchSize
                                SubgroupValue = CellWriter.GetValue(oValueType)
                                FirstValue = CellWriter.GetValue(oValueType)
                                If SubgroupValue <> "" Then _awaitingFirstValue = False
                                ' In mode 0, _qcLevel is set only here, so if no row is included
                                ' it keeps whatever value it had before this call.
                                _qcLevel = 1
                            Else
                                oValueType.Row = _batchSize
                                SubgroupValue = CellWriter.GetValue(oValueType)
                                ' A row with an empty subgroup value is skipped without ending the
                                ' current run, and FirstValue stays unchanged.
                                If SubgroupValue <> "" Then
                                    ' The comparison is with the previous non-empty value, not the
                                    ' first value of the group, so A, B, A counts as three
                                    ' separate subgroups.
                                    If SubgroupValue = FirstValue Then
                                        SubgroupCount = SubgroupCount + 1
                                        If SubgroupCount > SubgroupSize Then SubgroupSize = SubgroupCount
                                    Else
                                        SubgroupCount = 1
                                        _qcLevel = _qcLevel + 1
                                    End If
                                    FirstValue = SubgroupValue
                                End If
                            End If
                        End If
                    End If
                Next _batchSize
                ' SubgroupSize becomes the longest run, so shorter subgroups leave unused cells
                ' that BuildSubgroupGrid pads.
                Parameters.SubgroupSize = SubgroupSize
            Else 'otherwise code is for group size
                ' Fixed-size example: 7 included rows with SubgroupSize 3 give counts 1, 2, 3,
                ' then 1, 2, 3, then 1, so _qcLevel = 3. With no included rows, _qcLevel stays 1.
                SubgroupCount = 0
                _qcLevel = 1
                For _batchSize = Parameters.First To Parameters.Last
                    If FilterEngine.IsRowAllowed(_batchSize) Then
                        _isEnabled = IsRowIncluded(_batchSize)
                        If _isEnabled Then
                            SubgroupCount = SubgroupCount + 1
                            If SubgroupCount > Parameters.SubgroupSize Then
                                SubgroupCount = 1
                                _qcLevel = _qcLevel + 1
                            End If
                        End If
                    End If
                Next _batchSize
            End If

        End Sub

        ''' <summary>
        ''' Fills _gridValues(subgroup, position) with RespVar values in the same order and with the
        ''' same row tests as ComputeSubgroups, so it relies on the _qcLevel and SubgroupSize values
        ''' that pass produced.
        ''' </summary>
        Private Sub BuildSubgroupGrid()
            Dim SubgroupValue As Object
            Dim oSingletonValueType As DataTypes.ValueType
            Dim GraphIndex, SubgroupCount, J10 As Integer
            Dim LabelValueType As DataTypes.ValueType
            If Parameters.LabelVar > 0 Then
                ' Column SubgroupSize + 1 holds the subgroup label.
                ReDim _gridValues(_qcLevel, Parameters.SubgroupSize + 1)
                LabelValueType.VarNo = Parameters.LabelVar
                LabelValueType.InternalType = FENBEFEN.Enums._InternalType.Text
            End If
            Dim PointLabelValueType As DataTypes.ValueType
            If Parameters.PointLabelVar > 0 Then
                ' This replaces the ReDim above, so when both label variables are set there are
                ' two extra columns: +1 for the label and +2 for the point label.
                ReDim _gridValues(_qcLevel, Parameters.SubgroupSize + 2)
                PointLabelValueType.VarNo = Parameters.PointLabelVar
                PointLabelValueType.InternalType = FENBEFEN.Enums._InternalType.Text
            End If
            If Parameters.LabelVar <= 0 And Parameters.PointLabelVar <= 0 Then
                ReDim _gridValues(_qcLevel, Parameters.SubgroupSize)
            End If
            oSingletonValueType.VarNo = Parameters.RespVar
            oSingletonValueType.InternalType = FENBEFEN.Enums._InternalType.Numeric
            Dim FirstValue As Object
            Dim oSingletonSGValueType As DataTypes.ValueType
            oSingletonSGValueType.VarNo = Parameters.SubgroupVar
            oSingletonSGValueType.InternalType = FENBEFEN.Enums._InternalType.Text
            _awaitingFirstValue = True
            ' Must run before any UpdateSegmentRanges call, because that method reads the Hold
            ' arrays saved here and fills the freshly zeroed rFirst and RLast.
            ResetSegmentRows()
            _groupCount = 0
            If Parameters.SubgroupType = 0 Then 'Method by Row Number
                For _batchSize = Parameters.First To Parameters.Last
                    If FilterEngine.IsRowAllowed(_batchSize) Then
                        _isEnabled = IsRowIncluded(_batchSize)
                        If _isEnabled Then
                            If _awaitingFirstValue Then
                                oSingletonSGValueType.Row = _batchSize
                                oSingletonValueType.Row = _batchSize
                                SubgroupValue = CellWriter.GetValue(oSingletonSGValueType)
                                FirstValue = CellWriter.GetValue(oSingletonSGValueType)
                                ' A subgroup opens only at the first non-empty subgroup value, and
                                ' its label and point label are read from that row.
                                If SubgroupValue <> "" Then
                                    _awaitingFirstValue = False
                                    GraphIndex = 1 'start a new set of groups
                                    SubgroupCount = 1
                                    _gridValues(GraphIndex, SubgroupCount) = CellWriter.GetValue(oSingletonValueType)
                                    UpdateSegmentRanges(GraphIndex)
                                    If Parameters.LabelVar > 0 Then
                                        LabelValueType.Row = _batchSize
                                        _gridValues(GraphIndex, Parameters.SubgroupSize + 1) = CellWriter.GetValue(LabelValueType)
                                    End If
                                    If Parameters.PointLabelVar > 0 Then
                                        PointLabelValueType.Row = _batchSize
                                        _gridValues(GraphIndex, Parameters.SubgroupSize + 2) = CellWriter.GetValue(PointLabelValueType)
                                    End If
                                End If
                            Else
                                oSingletonSGValueType.Row = _batchSize
                                oSingletonValueType.Row = _batchSize
                                SubgroupValue = CellWriter.GetValue(oSingletonSGValueType)
                                If SubgroupValue <> "" Then
                                    If SubgroupValue = FirstValue Then
                                        SubgroupCount = SubgroupCount + 1
                                        _gridValues(GraphIndex, SubgroupCount) = CellWriter.GetValue(oSingletonValueType)
                                        UpdateSegmentRanges(GraphIndex)
                                    Else
                                        ' A subgroup shorter than SubgroupSize has its empty
                                        ' positions filled with -1.7E+308 before the next subgroup
                                        ' starts.
                                        If SubgroupCount < Parameters.SubgroupSize Then 'fill in the rest with dummy values
                                            For J10 = SubgroupCount + 1 To Parameters.SubgroupSize
                                                _gridValues(GraphIndex, J10) = -1.7E+308
                                            Next
                                            SubgroupCount = 1
                                            GraphIndex = GraphIndex + 1
                                            _gridValues(GraphIndex, SubgroupCount) = CellWriter.GetValue(oSingletonValueType)
                                            UpdateSegmentRanges(GraphIndex)
                                        Else
                                            SubgroupCount = 1
                                            GraphIndex = GraphIndex + 1
                                            _gridValues(GraphIndex, SubgroupCount) = CellWriter.GetValue(oSingletonValueType)
                                            UpdateSegmentRanges(GraphIndex)
                                        End If
                                        ' Labels are taken from the first row of each new
                                        ' subgroup.
                                        If Parameters.LabelVar > 0 Then
                                            LabelValueType.Row = _batchSize
                                            _gridValues(GraphIndex, Parameters.SubgroupSize + 1) = CellWriter.GetValue(LabelValueType)
                                        End If
                                        If Parameters.PointLabelVar > 0 Then
                                            PointLabelValueType.Row = _batchSize
                                            _gridValues(GraphIndex, Parameters.SubgroupSize + 2) = CellWriter.GetValue(PointLabelValueType)
                                        End If
                                    End If
                                    ' The new value becomes the reference that the next row is
                                    ' compared with.
                                    FirstValue = SubgroupValue
                                Else
                                    ' A row with an empty subgroup value still counts toward the
                                    ' segment range of the current subgroup.
                                    UpdateSegmentRanges(GraphIndex)
                                End If
                            End If
                        End If
                    Else
                        ' Rows rejected by the filter are also credited to the current subgroup.
                        ' Before the first subgroup, GraphIndex is 0, and UpdateSegmentRanges(0)
                        ' leaves rFirst and RLast at 0.
                        UpdateSegmentRanges(GraphIndex)
                    End If
                Next _batchSize
            Else 'otherwise code is for group size
                GraphIndex = 1
                SubgroupCount = 0
                For _batchSize = Parameters.First To Parameters.Last
                    If FilterEngine.IsRowAllowed(_batchSize) Then
                        _isEnabled = IsRowIncluded(_batchSize)
                        If _isEnabled Then
                            SubgroupCount = SubgroupCount + 1
                            ' The first subgroup's labels come from the first included row, and
                            ' later subgroups take theirs from the row that opens them.
                            If GraphIndex = 1 And SubgroupCount = 1 Then
                                If Parameters.LabelVar > 0 Then
                                    LabelValueType.Row = _batchSize
                                    _gridValues(GraphIndex, Parameters.SubgroupSize + 1) = CellWriter.GetValue(LabelValueType)
                                End If
                                If Parameters.PointLabelVar > 0 Then
                                    PointLabelValueType.Row = _batchSize
                                    _gridValues(GraphIndex, Parameters.SubgroupSize + 2) = CellWriter.GetValue(PointLabelValueType)
                                End If
                            End If
                            ' The count reaches SubgroupSize + 1 only on the row that starts the
                            ' next subgroup. That row then becomes position 1 of it.
                            If SubgroupCount > Parameters.SubgroupSize Then
                                GraphIndex = GraphIndex + 1
                                SubgroupCount = 1
                                If Parameters.LabelVar > 0 Then
                                    LabelValueType.Row = _batchSize
                                    _gridValues(GraphIndex, Parameters.SubgroupSize + 1) = CellWriter.GetValue(LabelValueType)
                                End If
                                If Parameters.PointLabelVar > 0 Then
                                    PointLabelValueType.Row = _batchSize
                                    _gridValues(GraphIndex, Parameters.SubgroupSize + 2) = CellWriter.GetValue(PointLabelValueType)
                                End If
                            End If
                            oSingletonValueType.Row = _batchSize
                            _gridValues(GraphIndex, SubgroupCount) = CellWriter.GetValue(oSingletonValueType)
                            Call UpdateSegmentRanges(GraphIndex)
                        End If
                    Else
                        UpdateSegmentRanges(GraphIndex)
                    End If
                Next _batchSize
                ' Pads the final subgroup, the only one in this mode that can be short, with the
                ' same placeholder value.
                If SubgroupCount < Parameters.SubgroupSize Then
                    For J10 = SubgroupCount + 1 To Parameters.SubgroupSize 'fill in the rest with dummy values
                        _gridValues(GraphIndex, J10) = -1.7E+308
                        Call UpdateSegmentRanges(GraphIndex)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Saves the current segment bounds (row numbers) into the Hold arrays, then clears the
        ''' live bounds so UpdateSegmentRanges can refill them with subgroup indexes. Index 0 of
        ''' each array is never used.
        ''' </summary>
        Private Sub ResetSegmentRows()
            Dim I12, J12 As Integer
            ' The copy has to come before the ReDim below, because that ReDim has no Preserve and
            ' would otherwise wipe the row numbers.
            ReDim Parameters.CalcRows.rFirstHold(Parameters.CalcRows.NumSegments), Parameters.CalcRows.RLastHold(Parameters.CalcRows.NumSegments)
            For I12 = 1 To Parameters.CalcRows.NumSegments
                Parameters.CalcRows.rFirstHold(I12) = Parameters.CalcRows.rFirst(I12)
                Parameters.CalcRows.RLastHold(I12) = Parameters.CalcRows.RLast(I12)
            Next
            ReDim Parameters.ChartRows.rFirstHold(Parameters.ChartRows.NumSegments), Parameters.ChartRows.RLastHold(Parameters.ChartRows.NumSegments)
            For J12 = 1 To Parameters.ChartRows.NumSegments
                Parameters.ChartRows.rFirstHold(J12) = Parameters.ChartRows.rFirst(J12)
                Parameters.ChartRows.RLastHold(J12) = Parameters.ChartRows.RLast(J12)
            Next
            ' Without Preserve, every rFirst and RLast becomes 0, which UpdateSegmentRanges reads
            ' as "no subgroup recorded yet".
            ReDim Parameters.CalcRows.rFirst(Parameters.CalcRows.NumSegments), Parameters.CalcRows.RLast(Parameters.CalcRows.NumSegments)
            ReDim Parameters.ChartRows.rFirst(Parameters.ChartRows.NumSegments), Parameters.ChartRows.RLast(Parameters.ChartRows.NumSegments)
        End Sub

        ''' <summary>
        ''' For each CalcRows and ChartRows segment whose saved row range contains the current row
        ''' _batchSize, this records subgroup index K12 as the segment's first subgroup if none is
        ''' set yet, and raises its last subgroup to K12. Example: a segment holding rows 10–20,
        ''' where rows 10–12 fall in subgroup 4 and the rest in subgroups 5 and 6, ends with rFirst
        ''' = 4 and RLast = 6.
        ''' </summary>
        Private Sub UpdateSegmentRanges(ByVal K12 As Integer)
            Dim I7 As Integer

            For I7 = 1 To Parameters.CalcRows.NumSegments
                If _batchSize >= Parameters.CalcRows.rFirstHold(I7) And _batchSize <= Parameters.CalcRows.RLastHold(I7) Then
                    ' Zero means unset, so the first subgroup that reaches the segment wins.
                    ' Subgroup indexes rise as rows advance, which makes that the lowest one.
                    If Parameters.CalcRows.rFirst(I7) = 0 Then Parameters.CalcRows.rFirst(I7) = K12
                    If K12 > Parameters.CalcRows.RLast(I7) Then Parameters.CalcRows.RLast(I7) = K12
                End If
            Next
            For I7 = 1 To Parameters.ChartRows.NumSegments
                If _batchSize >= Parameters.ChartRows.rFirstHold(I7) And _batchSize <= Parameters.ChartRows.RLastHold(I7) Then
                    If Parameters.ChartRows.rFirst(I7) = 0 Then Parameters.ChartRows.rFirst(I7) = K12
                    If K12 > Parameters.ChartRows.RLast(I7) Then Parameters.ChartRows.RLast(I7) = K12
                End If
            Next
        End Sub

    End Class
End Namespace
