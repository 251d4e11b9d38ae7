' Groups the usable rows of a data range into subgroups for an X-bar chart and lays their response
' values out in Grid, one grid row per subgroup. CalcSubgroupSize runs first to count the
' subgroups in Iteration. When subgroups come from a variable, it also finds the largest subgroup
' size. BuildSubgroupMatrix then sizes Grid from those numbers and fills it using the same row
' tests, so both must see the same First, Last, filter and IsDataOK results. While filling,
' AddCalcRows and StoreChartRows turn the CalcRows and ChartRows segments from data-row ranges
' into subgroup-index ranges, with the shared field Tag carrying the current data row into
' StoreChartRows.
Namespace Reporting

    Friend NotInheritable Partial Class XbarChartCalculator

        ''' <summary>
        ''' Sets Iteration to the number of subgroups. With SubgroupType 0, a subgroup is a run of
        ''' consecutive usable rows sharing one non-empty SubgroupVar value, and SubgroupSize
        ''' becomes the longest run. For example, IDs A, A, B, B, B, A give three subgroups of size
        ''' 3, because the second A run is not adjacent to the first. Otherwise SubgroupSize is
        ''' taken as given and rows are dealt out in blocks of that size.
        ''' </summary>
        Private Sub CalcSubgroupSize()
            'VARIABLES
            Dim CurSubgroupSize, MaxSubgroupSize As Integer
            Dim CurSubgroupID, ThisSubgroupID As Object
            Dim SubgroupCell As New DataTypes.ValueType

            SubgroupCell.VarNo = _parameters.SubgroupVar
            SubgroupCell.InternalType = FENBEFEN.Enums._InternalType.Text
            ' IsValid stays True until the first row with a non-empty subgroup ID is seen, and
            ' while it is True each usable row restarts the counters.
            IsValid = True
            If (_parameters.SubgroupType = 0) Then
                _parameters.SubgroupSize = 0
                For Tag = _parameters.First To _parameters.Last
                    If (FilterEngine.IsRowAllowed(Tag)) Then
                        IsConverged = IsDataOK(Tag)
                        If (IsConverged) Then
                            If (IsValid) Then
                                CurSubgroupSize = 1
                                MaxSubgroupSize = 1
                                SubgroupCell.Row = Tag
                                CurSubgroupID = CellWriter.RetrieveCell(SubgroupCell)
                                ' Both reads take the same cell, so the current and previous IDs
                                ' start equal and the next row with this ID extends the run.
                                ThisSubgroupID = CellWriter.RetrieveCell(SubgroupCell)
                                If (CurSubgroupID <> "") Then
                                    IsValid = False
                                End If
                                Iteration = 1
                            Else
                                SubgroupCell.Row = Tag
                                CurSubgroupID = CellWriter.RetrieveCell(SubgroupCell)
                                ' Rows with an empty ID are skipped without ending the run, so A,
                                ' empty, A counts as one subgroup of two.
                                If (CurSubgroupID <> "") Then
                                    If (CurSubgroupID = ThisSubgroupID) Then
                                        CurSubgroupSize = CurSubgroupSize + 1
                                        If (CurSubgroupSize > MaxSubgroupSize) Then
                                            MaxSubgroupSize = CurSubgroupSize
                                        End If
                                    Else
                                        ' A different ID starts a new subgroup of one; the length
                                        ' of the run just ended is already held in
                                        ' MaxSubgroupSize.
                                        CurSubgroupSize = 1
                                        Iteration = Iteration + 1
                                    End If
                                    ThisSubgroupID = CurSubgroupID
                                End If
                            End If
                        End If
                    End If
                Next Tag
                ' If no usable row had a non-empty ID, MaxSubgroupSize is still 0 and so is
                ' SubgroupSize.
                _parameters.SubgroupSize = MaxSubgroupSize
            Else
                ' Iteration counts the block in progress, so it starts at 1 even before any row is
                ' read; with SubgroupSize 5 and 12 usable rows it ends at 3 (blocks of 5, 5 and
                ' 2).
                CurSubgroupSize = 0
                Iteration = 1
                For Tag = _parameters.First To _parameters.Last
                    If (FilterEngine.IsRowAllowed(Tag)) Then
                        IsConverged = IsDataOK(Tag)
                        If (IsConverged) Then
                            CurSubgroupSize = CurSubgroupSize + 1
                            ' The row that would be number SubgroupSize+1 in a block becomes the
                            ' first row of the next block.
                            If (CurSubgroupSize > _parameters.SubgroupSize) Then
                                CurSubgroupSize = 1
                                Iteration = Iteration + 1
                            End If
                        End If
                    End If
                Next Tag
            End If
        End Sub

        ''' <summary>
        ''' Fills Grid(subgroup, position) with response values, with subgroups numbered from 1 and
        ''' grouped by the same rules as CalcSubgroupSize. Column SubgroupSize+1 holds the label and
        ''' column SubgroupSize+2 the point label, both taken from a subgroup's first row. Unfilled
        ''' positions receive -1.7E+308, the value marked as points with no data. Each row is also
        ''' passed to StoreChartRows so the segment ranges end up in subgroup indices.
        ''' </summary>
        Private Sub BuildSubgroupMatrix()
            'VARIABLES
            Dim ThisSubgroupSize, SavedSubgroupCount As Integer, SubgroupID As Object
            Dim i As Integer, ResponseCell As New DataTypes.ValueType
            Dim LabelCell As New DataTypes.ValueType, PointLabelCell As New DataTypes.ValueType

            ' Each ReDim discards the previous Grid, so the point-label ReDim must come after the
            ' label one. With both variables set, the wider SubgroupSize+2 layout is the one that
            ' remains, and it holds both label columns.
            If _parameters.LabelVar > 0 Then
                ReDim Grid(Iteration, _parameters.SubgroupSize + 1)
                LabelCell.VarNo = _parameters.LabelVar
                LabelCell.InternalType = FENBEFEN.Enums._InternalType.Text
            End If
            If _parameters.PointLabelVar > 0 Then
                ReDim Grid(Iteration, _parameters.SubgroupSize + 2)
                PointLabelCell.VarNo = _parameters.PointLabelVar
                PointLabelCell.InternalType = FENBEFEN.Enums._InternalType.Text
            End If
            ' Without either label variable, only response columns 1 to SubgroupSize are used;
            ' column 0 and grid row 0 are never written here.
            If _parameters.LabelVar <= 0 And _parameters.PointLabelVar <= 0 Then
                ReDim Grid(Iteration, _parameters.SubgroupSize)
            End If
            ResponseCell.VarNo = _parameters.RespVar
            ResponseCell.InternalType = FENBEFEN.Enums._InternalType.Numeric
            Dim SavedSubgroupID As Object, SGCell As New DataTypes.ValueType
            SGCell.VarNo = _parameters.SubgroupVar
            SGCell.InternalType = FENBEFEN.Enums._InternalType.Text
            IsValid = True
            ' Must run before the first StoreChartRows call. It saves the original segment bounds
            ' and clears rFirst and RLast so they can be refilled with subgroup indices.
            AddCalcRows()

            Mode = 0
            If _parameters.SubgroupType = 0 Then
                For Tag = _parameters.First To _parameters.Last
                    If FilterEngine.IsRowAllowed(Tag) Then
                        IsConverged = IsDataOK(Tag)
                        If IsConverged Then
                            If IsValid Then
                                SGCell.Row = Tag
                                ResponseCell.Row = Tag
                                SubgroupID = CellWriter.RetrieveCell(SGCell)
                                SavedSubgroupID = CellWriter.RetrieveCell(SGCell)
                                ' A leading row with an empty ID is dropped entirely, not even
                                ' mapped by StoreChartRows, and IsValid stays True so the next row
                                ' is tried as the start.
                                If SubgroupID <> "" Then
                                    IsValid = False
                                    SavedSubgroupCount = 1
                                    ThisSubgroupSize = 1
                                    Grid(SavedSubgroupCount, ThisSubgroupSize) = CellWriter.RetrieveCell(ResponseCell)
                                    StoreChartRows(SavedSubgroupCount)
                                    If _parameters.LabelVar > 0 Then
                                        LabelCell.Row = Tag
                                        Grid(SavedSubgroupCount, _parameters.SubgroupSize + 1) = CellWriter.RetrieveCell(LabelCell)
                                    End If
                                    If _parameters.PointLabelVar > 0 Then
                                        PointLabelCell.Row = Tag
                                        Grid(SavedSubgroupCount, _parameters.SubgroupSize + 2) = CellWriter.RetrieveCell(PointLabelCell)
                                    End If
                                End If
                            Else
                                SGCell.Row = Tag
                                ResponseCell.Row = Tag
                                SubgroupID = CellWriter.RetrieveCell(SGCell)
                                If SubgroupID <> "" Then
                                    ' There is no bound check here. ThisSubgroupSize stays within
                                    ' SubgroupSize only because CalcSubgroupSize measured the
                                    ' longest run over the same rows.
                                    If SubgroupID = SavedSubgroupID Then
                                        ThisSubgroupSize = ThisSubgroupSize + 1
                                        Grid(SavedSubgroupCount, ThisSubgroupSize) = CellWriter.RetrieveCell(ResponseCell)
                                        StoreChartRows(SavedSubgroupCount)
                                    Else
                                        ' Pads the finished subgroup's remaining positions before
                                        ' moving on. For example, with SubgroupSize 4 and a run of
                                        ' 2, positions 3 and 4 get the no-data value. Both
                                        ' branches then start the next subgroup the same way.
                                        If ThisSubgroupSize < _parameters.SubgroupSize Then
                                            'POINTS WITH NO DATA
                                            For i = (ThisSubgroupSize + 1) To _parameters.SubgroupSize
                                                Grid(SavedSubgroupCount, i) = -1.7E+308
                                            Next i
                                            ThisSubgroupSize = 1
                                            SavedSubgroupCount = SavedSubgroupCount + 1
                                            Grid(SavedSubgroupCount, ThisSubgroupSize) = CellWriter.RetrieveCell(ResponseCell)
                                            StoreChartRows(SavedSubgroupCount)
                                        Else                   'FIRST RECORD IN NEW SUBGROUP
                                            ThisSubgroupSize = 1
                                            SavedSubgroupCount = SavedSubgroupCount + 1
                                            Grid(SavedSubgroupCount, ThisSubgroupSize) = CellWriter.RetrieveCell(ResponseCell)
                                            StoreChartRows(SavedSubgroupCount)
                                        End If
                                        ' Labels are read only when a subgroup starts, so they
                                        ' always come from its first row.
                                        If _parameters.LabelVar > 0 Then
                                            LabelCell.Row = Tag
                                            Grid(SavedSubgroupCount, _parameters.SubgroupSize + 1) = CellWriter.RetrieveCell(LabelCell)
                                        End If
                                        If _parameters.PointLabelVar > 0 Then
                                            PointLabelCell.Row = Tag
                                            Grid(SavedSubgroupCount, _parameters.SubgroupSize + 2) = CellWriter.RetrieveCell(PointLabelCell)
                                        End If
                                    End If
                                    SavedSubgroupID = SubgroupID
                                Else
                                    ' A row with an empty ID adds no value but is still mapped to
                                    ' the subgroup in progress, so segment ranges stay continuous.
                                    StoreChartRows(SavedSubgroupCount)
                                End If
                            End If
                        End If
                    Else
                        ' Filtered-out rows are mapped too, while rows failing IsDataOK are not.
                        ' Before the first subgroup, SavedSubgroupCount is 0, which StoreChartRows
                        ' treats as unset.
                        StoreChartRows(SavedSubgroupCount)
                    End If
                Next Tag
            Else
                ' In fixed-size blocks, the subgroup index starts at 1 and the position at 0,
                ' matching the Iteration count from CalcSubgroupSize.
                SavedSubgroupCount = 1
                ThisSubgroupSize = 0
                For Tag = _parameters.First To _parameters.Last
                    If FilterEngine.IsRowAllowed(Tag) Then
                        IsConverged = IsDataOK(Tag)
                        If IsConverged Then
                            ThisSubgroupSize = ThisSubgroupSize + 1
                            ' The first usable row sets the labels of subgroup 1; later subgroups
                            ' get theirs where a block rolls over below.
                            If SavedSubgroupCount = 1 And ThisSubgroupSize = 1 Then
                                If _parameters.LabelVar > 0 Then
                                    LabelCell.Row = Tag
                                    Grid(SavedSubgroupCount, _parameters.SubgroupSize + 1) = CellWriter.RetrieveCell(LabelCell)
                                End If
                                If _parameters.PointLabelVar > 0 Then
                                    PointLabelCell.Row = Tag
                                    Grid(SavedSubgroupCount, _parameters.SubgroupSize + 2) = CellWriter.RetrieveCell(PointLabelCell)
                                End If
                            End If
                            ' With SubgroupSize 4, the fifth usable row moves to subgroup 2 at
                            ' position 1 and supplies that subgroup's labels.
                            If ThisSubgroupSize > _parameters.SubgroupSize Then
                                SavedSubgroupCount = SavedSubgroupCount + 1
                                ThisSubgroupSize = 1
                                If _parameters.LabelVar > 0 Then
                                    LabelCell.Row = Tag
                                    Grid(SavedSubgroupCount, _parameters.SubgroupSize + 1) = CellWriter.RetrieveCell(LabelCell)
                                End If
                                If _parameters.PointLabelVar > 0 Then
                                    PointLabelCell.Row = Tag
                                    Grid(SavedSubgroupCount, _parameters.SubgroupSize + 2) = CellWriter.RetrieveCell(PointLabelCell)
                                End If
                            End If
                            ResponseCell.Row = Tag
                            Grid(SavedSubgroupCount, ThisSubgroupSize) = CellWriter.RetrieveCell(ResponseCell)
                            StoreChartRows(SavedSubgroupCount)
                        End If
                    Else
                        StoreChartRows(SavedSubgroupCount)
                    End If
                Next Tag
                ' Only the last block can be short, so only it is padded. With SubgroupSize 4 and
                ' 10 usable rows, subgroup 3 holds two values and positions 3 and 4 get the
                ' no-data value.
                If ThisSubgroupSize < _parameters.SubgroupSize Then
                    For i = (ThisSubgroupSize + 1) To _parameters.SubgroupSize
                        Grid(SavedSubgroupCount, i) = -1.7E+308
                        StoreChartRows(SavedSubgroupCount)
                    Next i
                End If
            End If
        End Sub


        ''' <summary>
        ''' Copies each CalcRows and ChartRows segment's original first and last data row into the
        ''' Hold arrays, then replaces rFirst and RLast with fresh arrays of the same length. A 0 in
        ''' rFirst marks a segment whose first subgroup is not yet known. Segments are indexed from
        ''' 1, so element 0 is never used.
        ''' </summary>
        Private Sub AddCalcRows()
            ReDim _parameters.CalcRows.rFirstHold(_parameters.CalcRows.NumSegments)
            ReDim _parameters.CalcRows.RLastHold(_parameters.CalcRows.NumSegments)
            Dim i As Integer
            For i = 1 To _parameters.CalcRows.NumSegments
                _parameters.CalcRows.rFirstHold(i) = _parameters.CalcRows.rFirst(i)
                _parameters.CalcRows.RLastHold(i) = _parameters.CalcRows.RLast(i)
            Next i
            ReDim _parameters.ChartRows.rFirstHold(_parameters.ChartRows.NumSegments)
            ReDim _parameters.ChartRows.RLastHold(_parameters.ChartRows.NumSegments)
            For i = 1 To _parameters.ChartRows.NumSegments
                _parameters.ChartRows.rFirstHold(i) = _parameters.ChartRows.rFirst(i)
                _parameters.ChartRows.RLastHold(i) = _parameters.ChartRows.RLast(i)
            Next i

            ReDim _parameters.CalcRows.rFirst(_parameters.CalcRows.NumSegments)
            ReDim _parameters.CalcRows.RLast(_parameters.CalcRows.NumSegments)

            ReDim _parameters.ChartRows.rFirst(_parameters.ChartRows.NumSegments)
            ReDim _parameters.ChartRows.RLast(_parameters.ChartRows.NumSegments)
        End Sub


        ''' <summary>
        ''' Maps the current data row Tag onto subgroup indices. For every segment whose saved
        ''' data-row range contains Tag, rFirst takes the first subgroup index seen and RLast the
        ''' largest. For example, a segment holding rows 5 to 12, with SubgroupSize 4 and every row
        ''' from 1 usable, ends with rFirst 2 and RLast 3. A segment that no row maps into keeps 0
        ''' in both.
        ''' </summary>
        Private Sub StoreChartRows(ByVal SavedSubgroupCount As Integer)
            Dim i As Integer
            For i = 1 To _parameters.CalcRows.NumSegments
                If Tag >= _parameters.CalcRows.rFirstHold(i) And Tag <= _parameters.CalcRows.RLastHold(i) Then
                    ' Because 0 means unset, a call with SavedSubgroupCount 0 leaves rFirst free
                    ' for the first real subgroup.
                    If _parameters.CalcRows.rFirst(i) = 0 Then
                        _parameters.CalcRows.rFirst(i) = SavedSubgroupCount
                    End If
                    If SavedSubgroupCount > _parameters.CalcRows.RLast(i) Then
                        _parameters.CalcRows.RLast(i) = SavedSubgroupCount
                    End If
                End If
            Next i
            ' The ChartRows segments are mapped the same way, independently of the CalcRows
            ' segments.
            For i = 1 To _parameters.ChartRows.NumSegments
                If Tag >= _parameters.ChartRows.rFirstHold(i) And Tag <= _parameters.ChartRows.RLastHold(i) Then
                    If _parameters.ChartRows.rFirst(i) = 0 Then
                        _parameters.ChartRows.rFirst(i) = SavedSubgroupCount
                    End If
                    If SavedSubgroupCount > _parameters.ChartRows.RLast(i) Then
                        _parameters.ChartRows.RLast(i) = SavedSubgroupCount
                    End If
                End If
            Next i
        End Sub

    End Class ' of XbarChartCalculator

End Namespace
