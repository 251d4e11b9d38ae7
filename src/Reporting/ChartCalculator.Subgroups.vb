' Groups the included data rows into subgroups and lays their response values out in a grid, one
' grid row per subgroup and one column per position, for charting. ComputeSubgroupSizes leaves the
' subgroup count in IterationLimit and, for grouping by runs of a column, the longest run in
' SubgroupSize. BuildChartData relies on both values to size CellGrid and then fills it. Along the
' way, ResetSegmentRows and RecordRowInSegments turn each CalcRows and ChartRows segment's
' data-row bounds into bounds in subgroup numbers. LayerTotal, FirstRowFlag and IncludeCurrent are
' class-level state shared by these methods.
Imports FENBEFEN.Enums

Namespace Reporting

Partial Friend NotInheritable Class ChartCalculator

    ''' <summary>
    ''' Counts subgroups into IterationLimit, counting only rows that pass both
    ''' FilterEngine.IsRowAllowed and CheckRowIncluded. With SubgroupType 0, a subgroup is a run of
    ''' consecutive rows with the same nonblank SubgroupVar text, and SubgroupSize becomes the
    ''' longest run. Otherwise the existing SubgroupSize is kept and rows are cut into blocks of
    ''' that size.
    ''' </summary>
    Private Sub ComputeSubgroupSizes()
        Dim GroupValue As Object
        Dim tGroupValue As Object
        Dim Counter As Integer
        Dim SubCtr2 As Integer
        ' label reads the subgroup column as text, and its Row is moved to each row before it is
        ' read.
        Dim label As New DataTypes.ValueType
        With Parameters
            label.VarNo = Parameters.SubgroupVar
            label.InternalType = _InternalType.Text

            FirstRowFlag = True
            If .SubgroupType = 0 Then
                .SubgroupSize = 0
                For LayerTotal = .First To .Last

                    If FilterEngine.IsRowAllowed(LayerTotal) Then

                        IncludeCurrent = CheckRowIncluded(LayerTotal)
                        If IncludeCurrent Then

                            ' Rows before the first nonblank group value keep FirstRowFlag set, so
                            ' each of them reinitializes the counters until a nonblank value
                            ' appears.
                            If FirstRowFlag Then
                                Counter = 1
                                SubCtr2 = 1
                                label.Row = LayerTotal
                                tGroupValue = CellWriter.GetValue(label)
                                GroupValue = CellWriter.GetValue(label)
                                If tGroupValue <> "" Then FirstRowFlag = False
                                IterationLimit = 1
                            Else

                                label.Row = LayerTotal
                                tGroupValue = CellWriter.GetValue(label)
                                ' Blank group values are skipped: they neither end the current run
                                ' nor replace GroupValue.
                                If tGroupValue <> "" Then

                                    ' Example: values A, A, B, B, B, C give IterationLimit 3 and
                                    ' SubCtr2 3, so SubgroupSize becomes 3.
                                    If tGroupValue = GroupValue Then

                                        Counter += 1
                                        If Counter > SubCtr2 Then SubCtr2 = Counter
                                    Else
                                        Counter = 1
                                        IterationLimit += 1
                                    End If
                                    GroupValue = tGroupValue
                                End If
                            End If
                        End If
                    End If
                Next
                ' With no included rows SubCtr2 stays 0, so SubgroupSize becomes 0 and
                ' IterationLimit keeps whatever value it had before.
                .SubgroupSize = SubCtr2
            Else

                ' Counter is the position within the current block, and passing SubgroupSize
                ' starts a new block. Example: SubgroupSize 5 and 12 included rows give
                ' IterationLimit 3, with 2 rows in the last block. Zero included rows still leave
                ' IterationLimit at 1.
                Counter = 0
                IterationLimit = 1

                For LayerTotal = .First To .Last

                    If FilterEngine.IsRowAllowed(LayerTotal) Then

                        IncludeCurrent = CheckRowIncluded(LayerTotal)
                        If IncludeCurrent Then

                            Counter = Counter + 1
                            If Counter > .SubgroupSize Then

                                Counter = 1
                                IterationLimit = IterationLimit + 1
                            End If
                        End If
                    End If
                Next
            End If
        End With
        Return
    End Sub

    ''' <summary>
    ''' Fills CellGrid using IterationLimit and SubgroupSize as ComputeSubgroupSizes left them.
    ''' Loops index from 1, so row 0 and column 0 stay unused. Positions a subgroup does not fill
    ''' receive -1.7E+308.
    ''' </summary>
    Private Sub BuildChartData()
        Dim Counter As Integer
        Dim label As New DataTypes.ValueType
        Dim Val1 As DataTypes.ValueType
        Dim GroupValue As Object
        Dim subi As Integer
        Dim tGroupValue As Object
        With Parameters
            ' Column SubgroupSize + 1 holds the LabelVar text and column SubgroupSize + 2 holds
            ' the PointLabelVar text, each read from the first row of a subgroup.
            If .LabelVar > 0 Then
                ReDim CellGrid(IterationLimit, .SubgroupSize + 1)
                label.VarNo = .LabelVar

                label.InternalType = _InternalType.Text
            End If
            Dim PointLabel As New DataTypes.ValueType
            If .PointLabelVar > 0 Then
                ' ReDim without Preserve replaces the grid allocated above, so with a point label
                ' the grid has two extra columns whether or not LabelVar is set.
                ReDim CellGrid(IterationLimit, .SubgroupSize + 2)
                PointLabel.VarNo = .PointLabelVar

                PointLabel.InternalType = _InternalType.Text
            End If

            If .LabelVar <= 0 And .PointLabelVar <= 0 Then
                ReDim CellGrid(IterationLimit, .SubgroupSize)
            End If
            Val1.VarNo = .RespVar
            Val1.InternalType = _InternalType.Numeric

            Dim VL As New DataTypes.ValueType
            VL.VarNo = Parameters.SubgroupVar
            VL.InternalType = _InternalType.Text

            ' ResetSegmentRows must run before any RecordRowInSegments call, so that the held
            ' data-row bounds exist and the subgroup bounds start at zero.
            FirstRowFlag = True
            ResetSegmentRows()
            MaterialCount = 0
            If Parameters.SubgroupType = 0 Then
                For LayerTotal = .First To .Last

                    If FilterEngine.IsRowAllowed(LayerTotal) Then

                        ' Rows that fail CheckRowIncluded are neither stored nor recorded in
                        ' segment bounds, in either branch.
                        IncludeCurrent = CheckRowIncluded(LayerTotal)
                        If IncludeCurrent Then

                            ' A first row with a blank group value stores nothing and is not
                            ' recorded, and the next included row tries again.
                            If FirstRowFlag Then
                                VL.Row = LayerTotal
                                Val1.Row = LayerTotal
                                GroupValue = CellWriter.GetValue(VL)
                                tGroupValue = CellWriter.GetValue(VL)
                                If GroupValue <> "" Then

                                    FirstRowFlag = False
                                    Counter = 1
                                    subi = 1
                                    CellGrid(Counter, subi) = CellWriter.GetValue(Val1)
                                    RecordRowInSegments(Counter)
                                    If .LabelVar > 0 Then
                                        label.Row = LayerTotal
                                        CellGrid(Counter, .SubgroupSize + 1) =
                                        CellWriter.GetValue(label)
                                    End If
                                    If .PointLabelVar > 0 Then
                                        PointLabel.Row = LayerTotal
                                        CellGrid(Counter, .SubgroupSize + 2) =
                                           CellWriter.GetValue(PointLabel)
                                    End If
                                End If
                            Else

                                VL.Row = LayerTotal
                                Val1.Row = LayerTotal
                                GroupValue = CellWriter.GetValue(VL)

                                If GroupValue <> "" Then

                                    ' tGroupValue holds the previous nonblank group value, so a
                                    ' change here closes the current subgroup and opens the next
                                    ' grid row.
                                    If GroupValue = tGroupValue Then

                                        subi = subi + 1

                                        CellGrid(Counter, subi) = CellWriter.GetValue(Val1)
                                        RecordRowInSegments(Counter)
                                    Else
                                        ' Example: with SubgroupSize 4 and a subgroup of 2 values,
                                        ' columns 3 and 4 get -1.7E+308 before Counter moves on. A
                                        ' full subgroup needs no padding.
                                        If subi < .SubgroupSize Then
                                            For subi = subi + 1 To .SubgroupSize
                                                CellGrid(Counter, subi) = -1.7E+308
                                            Next
                                            subi = 1
                                            Counter += 1

                                            CellGrid(Counter, subi) = CellWriter.GetValue(Val1)
                                            RecordRowInSegments(Counter)
                                        Else
                                            subi = 1
                                            Counter += 1

                                            CellGrid(Counter, subi) = CellWriter.GetValue(Val1)
                                            RecordRowInSegments(Counter)
                                        End If
                                        If .LabelVar > 0 Then
                                            label.Row = LayerTotal
                                            CellGrid(Counter, .SubgroupSize + 1) =
                                            CellWriter.GetValue(label)
                                        End If
                                        If .PointLabelVar > 0 Then
                                            PointLabel.Row = LayerTotal
                                            CellGrid(Counter, .SubgroupSize + 2) =
                                               CellWriter.GetValue(PointLabel)
                                        End If
                                    End If
                                    tGroupValue = GroupValue
                                Else
                                    ' Blank-group rows add no value but are still mapped to the
                                    ' current subgroup in the segment bounds.
                                    RecordRowInSegments(Counter)

                                End If
                            End If
                        End If
                    Else
                        ' Rows rejected by FilterEngine are mapped to the current subgroup as
                        ' well. Before the first subgroup Counter is 0, and RecordRowInSegments
                        ' ignores 0.
                        RecordRowInSegments(Counter)
                    End If
                Next
            Else
                ' In the fixed-size branch, subi counts positions within the current subgroup and
                ' starts at 0, so the first included row lands in column 1.
                Counter = 1
                subi = 0
                For LayerTotal = .First To .Last

                    If FilterEngine.IsRowAllowed(LayerTotal) Then

                        IncludeCurrent = CheckRowIncluded(LayerTotal)
                        If IncludeCurrent Then

                            subi = subi + 1
                            ' Labels for subgroup 1 come from its first row; later subgroups take
                            ' theirs when subi overflows below.
                            If Counter = 1 And subi = 1 Then
                                If .LabelVar > 0 Then
                                    label.Row = LayerTotal
                                    CellGrid(Counter, .SubgroupSize + 1) =
                                   CellWriter.GetValue(label)
                                End If
                                If .PointLabelVar > 0 Then
                                    PointLabel.Row = LayerTotal
                                    CellGrid(Counter, .SubgroupSize + 2) =
                                       CellWriter.GetValue(PointLabel)
                                End If
                            End If
                            ' Example with SubgroupSize 5: the sixth included row sets Counter to
                            ' 2 and subi to 1, becoming the first value of the second grid row.
                            If subi > .SubgroupSize Then
                                Counter = Counter + 1

                                subi = 1
                                If .LabelVar > 0 Then
                                    label.Row = LayerTotal
                                    CellGrid(Counter, .SubgroupSize + 1) =
                                    CellWriter.GetValue(label)
                                End If
                                If .PointLabelVar > 0 Then
                                    PointLabel.Row = LayerTotal
                                    CellGrid(Counter, .SubgroupSize + 2) =
                                       CellWriter.GetValue(PointLabel)
                                End If
                            End If


                            Val1.Row = LayerTotal
                            CellGrid(Counter, subi) = CellWriter.GetValue(Val1)
                            RecordRowInSegments(Counter)

                        End If
                    Else
                        RecordRowInSegments(Counter)

                    End If
                Next
                ' Only the final subgroup can be short here. After the loop LayerTotal is .Last +
                ' 1, so these RecordRowInSegments calls only affect segments whose held range
                ' contains that row.
                If subi < .SubgroupSize Then
                    For subi = subi + 1 To .SubgroupSize
                        CellGrid(Counter, subi) = -1.7E+308
                        RecordRowInSegments(Counter)

                    Next
                End If
            End If
        End With
        Return
    End Sub

    ''' <summary>
    ''' Saves each segment's current bounds into the Hold arrays, then uses ReDim to clear rFirst
    ''' and RLast to zero so they can be rebuilt as subgroup numbers. Arrays are sized to
    ''' NumSegments and used from index 1. A second call would copy the rebuilt subgroup bounds into
    ''' the Hold arrays.
    ''' </summary>
    Private Sub ResetSegmentRows()
        Dim ki As Integer
        ReDim Parameters.CalcRows.rFirstHold(Parameters.CalcRows.NumSegments)
        ReDim Parameters.CalcRows.RLastHold(Parameters.CalcRows.NumSegments)
        For ki = 1 To Parameters.CalcRows.NumSegments
            Parameters.CalcRows.rFirstHold(ki) = Parameters.CalcRows.rFirst(ki)
            Parameters.CalcRows.RLastHold(ki) = Parameters.CalcRows.RLast(ki)
        Next
        ReDim Parameters.ChartRows.rFirstHold(Parameters.ChartRows.NumSegments)
        ReDim Parameters.ChartRows.RLastHold(Parameters.ChartRows.NumSegments)
        For ki = 1 To Parameters.ChartRows.NumSegments
            Parameters.ChartRows.rFirstHold(ki) = Parameters.ChartRows.rFirst(ki)
            Parameters.ChartRows.RLastHold(ki) = Parameters.ChartRows.RLast(ki)
        Next
        ' These ReDims must follow the copies above, or the held bounds would be zeros.
        ReDim Parameters.CalcRows.rFirst(Parameters.CalcRows.NumSegments)
        ReDim Parameters.CalcRows.RLast(Parameters.CalcRows.NumSegments)
        ReDim Parameters.ChartRows.rFirst(Parameters.ChartRows.NumSegments)
        ReDim Parameters.ChartRows.RLast(Parameters.ChartRows.NumSegments)

        Return
    End Sub

    ''' <summary>
    ''' For every CalcRows and ChartRows segment whose held data-row range contains LayerTotal, maps
    ''' that row to subgroup jii. The first jii seen becomes rFirst and the largest becomes RLast,
    ''' so rFirst relies on jii never decreasing between calls. Example: a segment over data rows 1
    ''' to 10 with SubgroupSize 5 ends with rFirst 1 and RLast 2.
    ''' </summary>
    Private Sub RecordRowInSegments(ByVal jii As Integer)
        Dim ki As Integer
        For ki = 1 To Parameters.CalcRows.NumSegments

            If LayerTotal >= Parameters.CalcRows.rFirstHold(ki) And LayerTotal <= Parameters.CalcRows.RLastHold(ki) Then
                ' A jii of 0 leaves both bounds unchanged, since rFirst stays 0 and 0 never
                ' exceeds RLast.
                If Parameters.CalcRows.rFirst(ki) = 0 Then Parameters.CalcRows.rFirst(ki) = jii
                If jii > Parameters.CalcRows.RLast(ki) Then Parameters.CalcRows.RLast(ki) = jii
            End If
        Next
        ' ChartRows bounds are rebuilt by the same rule, independently of CalcRows.
        For ki = 1 To Parameters.ChartRows.NumSegments
            If LayerTotal >= Parameters.ChartRows.rFirstHold(ki) And LayerTotal <= Parameters.ChartRows.RLastHold(ki) Then
                If Parameters.ChartRows.rFirst(ki) = 0 Then Parameters.ChartRows.rFirst(ki) = jii
                If jii > Parameters.ChartRows.RLast(ki) Then Parameters.ChartRows.RLast(ki) = jii
            End If
        Next
        Return
    End Sub

End Class

End Namespace
