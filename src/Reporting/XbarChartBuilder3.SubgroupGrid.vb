' Turns the included data rows into a grid of subgroups for an X-bar chart: one grid row per
' subgroup, holding its response values and optional labels. ComputeSubgroupSizes must run first,
' because FillOutputGrid sizes CellValues from the RowCount2 and SubgroupSize values it leaves
' behind. Both passes walk _chartParams.First to Last through the shared RowCursor field. While
' filling, segment bounds held in _chartParams are converted from data-row numbers to subgroup
' indices: BackupAndResetSegments saves and clears them, then RecordRowInSegments rebuilds them
' row by row.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder3

    ''' <summary>
    ''' Rows 1 to RowCount2 are subgroups and columns 1 to SubgroupSize are response values. Column
    ''' SubgroupSize+1 holds the label and SubgroupSize+2 the point label. Index 0 in either
    ''' dimension is never written here.
    ''' </summary>
    Private CellValues As Object(,)

    ''' <summary>
    ''' Rows count only when FilterEngine.IsRowAllowed and CheckRowIncluded both return True.
    ''' FillOutputGrid repeats this rule, so both passes see the same rows.
    ''' </summary>
    Private Sub ComputeSubgroupSizes()
        'This procedure finds the subgroup size and the number of subgroups.

        Dim DataCount As Integer
        Dim DataValue As Object
        ' Longest run seen so far; it stays 0 when no row passes both checks, so SubgroupSize then
        ' becomes 0.
        Dim CountMax As Integer
        Dim DataValueHold As Object
        Dim ValueRow As DataTypes.ValueType


        'Go through the data and figure out the subgroup size.
        ValueRow.VarNo = _chartParams.SubgroupVar
        ' Subgroup values are only tested for emptiness and equality with the previous non-empty
        ' value.
        ValueRow.InternalType = FENBEFEN.Enums._InternalType.Text

        HeaderPending = True
        ' In automatic mode a subgroup is a run of consecutive equal non-empty values. For
        ' example, A,A,"",A,B,B,B,A gives runs of 3, 3 and 1, so RowCount2 is 3 and SubgroupSize
        ' is 3. A value that comes back later starts a new subgroup.
        If _chartParams.SubgroupType = FENBEFEN.Enums.SubgroupBy.Automatic Then
            _chartParams.SubgroupSize = 0
            For RowCursor = _chartParams.First To _chartParams.Last
                If FilterEngine.IsRowAllowed(RowCursor) Then
                    IsEnabled = CheckRowIncluded(RowCursor)
                    If IsEnabled Then

                        ' Until the first non-empty value appears, every row resets the counters,
                        ' so leading empty rows are ignored. If every included row is empty,
                        ' CountMax and RowCount2 both end at 1.
                        If HeaderPending Then
                            DataCount = 1
                            CountMax = 1
                            ValueRow.Row = RowCursor
                            DataValue = CellWriter.DataArrayValue(ValueRow)
                            DataValueHold = CellWriter.DataArrayValue(ValueRow)
                            'Count the number of observations in the first subgroup.
                            If DataValue <> "" Then
                                HeaderPending = False
                            End If

                            RowCount2 = 1
                        Else
                            ValueRow.Row = RowCursor
                            DataValue = CellWriter.DataArrayValue(ValueRow)
                            ' Empty values are skipped: they neither break the current run nor
                            ' replace the held value.
                            If DataValue <> "" Then
                                If DataValue = DataValueHold Then
                                    DataCount = DataCount + 1
                                    If DataCount > CountMax Then
                                        CountMax = DataCount
                                    End If
                                Else
                                    DataCount = 1
                                    RowCount2 = RowCount2 + 1
                                End If
                                DataValueHold = DataValue
                            End If

                        End If

                    End If
                End If
            Next RowCursor
            'Now we have found the largest subgroup.
            _chartParams.SubgroupSize = CountMax
        Else
            ' In fixed mode the position counter wraps after SubgroupSize. For example, size 5 and
            ' 12 included rows give RowCount2 = 3. Since RowCount2 starts at 1, zero rows still
            ' count as one subgroup.
            DataCount = 0
            RowCount2 = 1
            For RowCursor = _chartParams.First To _chartParams.Last
                If FilterEngine.IsRowAllowed(RowCursor) Then
                    IsEnabled = CheckRowIncluded(RowCursor)
                    If IsEnabled Then

                        DataCount = DataCount + 1
                        If DataCount > _chartParams.SubgroupSize Then
                            DataCount = 1
                            RowCount2 = RowCount2 + 1
                        End If
                    End If

                End If
            Next RowCursor
        End If
    End Sub

    ''' <summary>
    ''' Second pass over the same rows, using the same row rule as ComputeSubgroupSizes. It writes
    ''' response values into CellValues and rebuilds the segment bounds as subgroup indices.
    ''' </summary>
    Private Sub FillOutputGrid()

        Dim DataValue As Object
        Dim DataByRowRow As DataTypes.ValueType
        Dim Cell As Integer
        Dim i As Integer
        Dim j As Integer
        Dim LabelRow As DataTypes.ValueType
        Dim PointLabelRow As DataTypes.ValueType
        Dim DataValueHold As Object
        Dim SubgroupVarRow As DataTypes.ValueType

        If _chartParams.LabelVar > 0 Then
            CellValues = New Object(RowCount2, _chartParams.SubgroupSize + 1) {}
            LabelRow.VarNo = _chartParams.LabelVar
            LabelRow.InternalType = FENBEFEN.Enums._InternalType.Text
        End If
        ' When point labels are on, this wider allocation replaces the one above, so the label
        ' column SubgroupSize+1 still exists.
        If _chartParams.PointLabelVar > 0 Then
            CellValues = New Object(RowCount2, _chartParams.SubgroupSize + 2) {}
            PointLabelRow.VarNo = _chartParams.PointLabelVar
            PointLabelRow.InternalType = FENBEFEN.Enums._InternalType.Text
        End If

        If _chartParams.LabelVar <= 0 And _chartParams.PointLabelVar <= 0 Then
            CellValues = New Object(RowCount2, _chartParams.SubgroupSize) {}
        End If


        DataByRowRow.VarNo = _chartParams.RespVar
        DataByRowRow.InternalType = FENBEFEN.Enums._InternalType.Numeric
        SubgroupVarRow.VarNo = _chartParams.SubgroupVar
        SubgroupVarRow.InternalType = FENBEFEN.Enums._InternalType.Text

        ' ComputeSubgroupSizes leaves HeaderPending False, so it must be set again here.
        HeaderPending = True
        ' This must come before any RecordRowInSegments call, which reads the saved hold bounds
        ' and fills the cleared ones.
        BackupAndResetSegments()

        ColumnIndex = 0
        If _chartParams.SubgroupType = FENBEFEN.Enums.SubgroupBy.Automatic Then

            For RowCursor = _chartParams.First To _chartParams.Last
                If FilterEngine.IsRowAllowed(RowCursor) Then
                    IsEnabled = CheckRowIncluded(RowCursor)
                    If IsEnabled Then
                        ' Mirrors the header logic of ComputeSubgroupSizes. Rows before the first
                        ' non-empty subgroup value get no cell and are not recorded in segments.
                        If HeaderPending Then

                            'Find the first subgroup.
                            SubgroupVarRow.Row = RowCursor
                            DataByRowRow.Row = RowCursor
                            DataValue = CellWriter.DataArrayValue(SubgroupVarRow)
                            DataValueHold = CellWriter.DataArrayValue(SubgroupVarRow)
                            If DataValue <> "" Then
                                HeaderPending = False
                                'See if a subgroup label was specified.  Fill in the first one.
                                Cell = 1
                                i = 1


                                CellValues(Cell, i) = CellWriter.DataArrayValue(DataByRowRow)
                                RecordRowInSegments(Cell)

                                ' Labels come from the first row of each subgroup.
                                If _chartParams.LabelVar > 0 Then
                                    LabelRow.Row = RowCursor
                                    CellValues(Cell, _chartParams.SubgroupSize + 1) = CellWriter.DataArrayValue(LabelRow)
                                End If
                                If _chartParams.PointLabelVar > 0 Then
                                    PointLabelRow.Row = RowCursor
                                    CellValues(Cell, _chartParams.SubgroupSize + 2) = CellWriter.DataArrayValue(PointLabelRow)
                                End If
                            End If

                        Else
                            SubgroupVarRow.Row = RowCursor
                            DataByRowRow.Row = RowCursor
                            DataValue = CellWriter.DataArrayValue(SubgroupVarRow)

                            If DataValue <> "" Then
                                ' A repeated value goes to the next column. The first pass found
                                ' the longest run, so i never passes SubgroupSize.
                                If DataValue = DataValueHold Then
                                    i = i + 1
                                    CellValues(Cell, i) = CellWriter.DataArrayValue(DataByRowRow)
                                    RecordRowInSegments(Cell)
                                Else
                                    ' A shorter previous subgroup is padded with the missing-value
                                    ' marker. For example, with size 3 and two values stored,
                                    ' column 3 gets -1.7E+308.
                                    If i < _chartParams.SubgroupSize Then
                                        'Set the rest of the row in the array to the missing value -1.7e308
                                        For j = i + 1 To _chartParams.SubgroupSize
                                            CellValues(Cell, j) = -1.7E+308
                                        Next
                                        i = 1
                                        Cell = Cell + 1

                                        CellValues(Cell, i) = CellWriter.DataArrayValue(DataByRowRow)
                                        RecordRowInSegments(Cell)


                                    Else
                                        ' The previous subgroup is already full, so no padding is
                                        ' needed.
                                        i = 1
                                        Cell = Cell + 1

                                        CellValues(Cell, i) = CellWriter.DataArrayValue(DataByRowRow)
                                        RecordRowInSegments(Cell)

                                    End If
                                    If _chartParams.LabelVar > 0 Then
                                        LabelRow.Row = RowCursor
                                        CellValues(Cell, _chartParams.SubgroupSize + 1) = CellWriter.DataArrayValue(LabelRow)
                                    End If
                                    If _chartParams.PointLabelVar > 0 Then
                                        PointLabelRow.Row = RowCursor
                                        CellValues(Cell, _chartParams.SubgroupSize + 2) = CellWriter.DataArrayValue(PointLabelRow)
                                    End If
                                End If
                                ' Only non-empty values replace the held value, matching
                                ' ComputeSubgroupSizes.
                                DataValueHold = DataValue


                            Else
                                ' A row with an empty subgroup value has no cell, but its data row
                                ' still maps to the current subgroup for segment bounds.
                                RecordRowInSegments(Cell)

                            End If

                        End If
                    End If
                Else
                    ' Filtered-out rows map to the current subgroup. Before the first subgroup
                    ' Cell is still 0, which leaves rFirst at its unset value of 0.
                    RecordRowInSegments(Cell)

                End If
            Next RowCursor
        Else
            ' In fixed mode every SubgroupSize included rows form one subgroup, whatever their
            ' subgroup value.
            Cell = 1
            i = 0
            For RowCursor = _chartParams.First To _chartParams.Last
                If FilterEngine.IsRowAllowed(RowCursor) Then
                    IsEnabled = CheckRowIncluded(RowCursor)
                    If IsEnabled Then


                        i = i + 1

                        ' The very first included row supplies the labels for subgroup 1.
                        If Cell = 1 And i = 1 Then
                            If _chartParams.LabelVar > 0 Then
                                LabelRow.Row = RowCursor
                                CellValues(Cell, _chartParams.SubgroupSize + 1) = CellWriter.DataArrayValue(LabelRow)
                            End If
                            If _chartParams.PointLabelVar > 0 Then
                                PointLabelRow.Row = RowCursor
                                CellValues(Cell, _chartParams.SubgroupSize + 2) = CellWriter.DataArrayValue(PointLabelRow)
                            End If
                        End If

                        ' Wrapping to a new subgroup takes that subgroup's labels from its first
                        ' row.
                        If i > _chartParams.SubgroupSize Then
                            Cell = Cell + 1
                            i = 1
                            If _chartParams.LabelVar > 0 Then
                                LabelRow.Row = RowCursor
                                CellValues(Cell, _chartParams.SubgroupSize + 1) = CellWriter.DataArrayValue(LabelRow)
                            End If
                            If _chartParams.PointLabelVar > 0 Then
                                PointLabelRow.Row = RowCursor
                                CellValues(Cell, _chartParams.SubgroupSize + 2) = CellWriter.DataArrayValue(PointLabelRow)
                            End If
                        End If
                        DataByRowRow.Row = RowCursor
                        CellValues(Cell, i) = CellWriter.DataArrayValue(DataByRowRow)
                        RecordRowInSegments(Cell)

                    End If
                Else
                    'Just making the code more consistent.
                    RecordRowInSegments(Cell)
                End If
            Next RowCursor

            ' Pads the last subgroup. For example, size 5 and 12 rows leave i = 2, so columns 3 to
            ' 5 of subgroup 3 get -1.7E+308.
            If i < _chartParams.SubgroupSize Then
                For j = i + 1 To _chartParams.SubgroupSize
                    CellValues(Cell, j) = -1.7E+308
                    RecordRowInSegments(Cell)

                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Takes the data row from the shared RowCursor field and the subgroup index from Cell. For
    ''' each segment whose saved data-row range holds that row, rFirst becomes the first Cell seen
    ''' (0 means unset) and RLast the largest. For example, size 5 with data rows 1 to 20 all
    ''' included maps a segment over rows 10 to 19 to subgroups 2 to 4.
    ''' </summary>
    Private Sub RecordRowInSegments(ByVal Cell As Integer)
        Dim bCount As Integer

        For bCount = 1 To _chartParams.CalcRows.NumSegments

            If RowCursor >= _chartParams.CalcRows.rFirstHold(bCount) And RowCursor <= _chartParams.CalcRows.RLastHold(bCount) Then
                If _chartParams.CalcRows.rFirst(bCount) = 0 Then
                    _chartParams.CalcRows.rFirst(bCount) = Cell
                End If
                If Cell > _chartParams.CalcRows.RLast(bCount) Then
                    _chartParams.CalcRows.RLast(bCount) = Cell
                End If
            End If
        Next bCount

        ' ChartRows gets the same conversion as CalcRows.
        For bCount = 1 To _chartParams.ChartRows.NumSegments

            If RowCursor >= _chartParams.ChartRows.rFirstHold(bCount) And RowCursor <= _chartParams.ChartRows.RLastHold(bCount) Then
                If _chartParams.ChartRows.rFirst(bCount) = 0 Then
                    _chartParams.ChartRows.rFirst(bCount) = Cell
                End If
                If Cell > _chartParams.ChartRows.RLast(bCount) Then
                    _chartParams.ChartRows.RLast(bCount) = Cell
                End If
            End If
        Next bCount

    End Sub

    ''' <summary>
    ''' Copies the current segment bounds into the hold arrays, then replaces rFirst and RLast with
    ''' fresh zeroed arrays. The copy must come first, or the data-row bounds would be lost. A
    ''' second call would save subgroup indices rather than data rows.
    ''' </summary>
    Private Sub BackupAndResetSegments()
        Dim bCount As Integer

        ReDim _chartParams.CalcRows.rFirstHold(_chartParams.CalcRows.NumSegments)
        ReDim _chartParams.CalcRows.RLastHold(_chartParams.CalcRows.NumSegments)
        For bCount = 1 To _chartParams.CalcRows.NumSegments
            _chartParams.CalcRows.rFirstHold(bCount) = _chartParams.CalcRows.rFirst(bCount)
            _chartParams.CalcRows.RLastHold(bCount) = _chartParams.CalcRows.RLast(bCount)
        Next bCount

        ReDim _chartParams.ChartRows.rFirstHold(_chartParams.ChartRows.NumSegments)
        ReDim _chartParams.ChartRows.RLastHold(_chartParams.ChartRows.NumSegments)
        For bCount = 1 To _chartParams.ChartRows.NumSegments
            _chartParams.ChartRows.rFirstHold(bCount) = _chartParams.ChartRows.rFirst(bCount)
            _chartParams.ChartRows.RLastHold(bCount) = _chartParams.ChartRows.RLast(bCount)
        Next bCount


        ' ReDim without Preserve zero-fills, and RecordRowInSegments treats 0 as "not yet set".
        ReDim _chartParams.CalcRows.rFirst(_chartParams.CalcRows.NumSegments)
        ReDim _chartParams.CalcRows.RLast(_chartParams.CalcRows.NumSegments)

        ReDim _chartParams.ChartRows.rFirst(_chartParams.ChartRows.NumSegments)
        ReDim _chartParams.ChartRows.RLast(_chartParams.ChartRows.NumSegments)


    End Sub


End Class
End Namespace
