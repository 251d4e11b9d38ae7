' Groups the usable observations of a chart's response column into subgroups and lays them out in
' a table with one row per subgroup. ComputeSubgroupSizes runs first. It counts the subgroups into
' _breakCount and, for variable-size subgrouping, sets SubgroupSize to the longest run.
' FillSubgroupTable then sizes _table from those two numbers and scans the same rows again to
' store responses and labels. During that fill, ResetSegmentHolds and RecordRow convert the
' CalcRows and ChartRows segment bounds from observation numbers into subgroup numbers. RecordRow
' reads the shared _currentRow counter rather than taking the row as an argument.
Namespace Reporting

    Partial Friend NotInheritable Class ControlChartCalculator2

        ''' <summary>
        ''' Set to zero at the start of FillSubgroupTable; nothing else in this file reads or
        ''' changes it.
        ''' </summary>
        Dim _emittedCount As Integer
        ''' <summary>
        ''' Holds the UsableRow result for the row being scanned and is overwritten on every row.
        ''' </summary>
        Dim _isFiltered As Boolean
        ''' <summary>
        ''' Number of subgroups found by ComputeSubgroupSizes. FillSubgroupTable uses it as the
        ''' upper row bound of _table, so both scans must form the same subgroups or the fill writes
        ''' past the last row.
        ''' </summary>
        Dim _breakCount As Integer
        ''' <summary>
        ''' Stays True in variable mode until the first usable row with a non-blank subgroup
        ''' identifier; both methods set it back to True at their start.
        ''' </summary>
        Dim _firstRow2 As Boolean
        ''' <summary>
        ''' Rows are subgroup numbers 1 to _breakCount, and columns 1 to SubgroupSize hold
        ''' responses. With labels, column SubgroupSize+1 is the group label, +2 the point label and
        ''' +3 the upper point label. Index 0 in either dimension is never written.
        ''' </summary>
        Dim _table As Object(,)
        ''' <summary>
        ''' Loop counter shared by both scans and read by RecordRow to decide which segments the
        ''' current row belongs to.
        ''' </summary>
        Dim _currentRow As Integer 'observation number

        ''' <summary>
        ''' Counts subgroups without storing data. In variable mode a subgroup ends whenever the
        ''' non-blank identifier differs from the previous non-blank one. For example, identifiers
        ''' A,A,B,B,B,A give three subgroups and a SubgroupSize of 3, while blank identifiers are
        ''' skipped without ending a run. In fixed mode every SubgroupSize usable rows form one
        ''' subgroup.
        ''' </summary>
        Private Sub ComputeSubgroupSizes()

            Dim K As Integer 'pattern size (subgroup size)
            Dim SGI As Object 'subgroup identifier
            Dim J As Integer 'largest subgroup size
            Dim LastSGI As Object
            Dim GetVar1 As DataTypes.ValueType

            ' The subgroup identifier is read as text, so identifiers are compared as strings.
            GetVar1.VarNo = _chartParams.SubgroupVar
            GetVar1.InternalType = FENBEFEN.Enums._InternalType.Text
            _firstRow2 = True

            If _chartParams.SubgroupType = QCSubgroupType.Variable Then
                'START: VARIABLE GROUP SIZE
                _chartParams.SubgroupSize = 0
                For _currentRow = _chartParams.First To _chartParams.Last
                    If FilterEngine.IsRowAllowed(_currentRow) Then
                        _isFiltered = UsableRow(_currentRow)
                        If _isFiltered Then

                            ' Until a non-blank identifier arrives, each usable row re-enters this
                            ' branch and restarts the counts, so leading blank identifiers are
                            ' ignored.
                            If _firstRow2 Then
                                K = 1
                                J = 1
                                GetVar1.Row = _currentRow
                                SGI = CellWriter.GetCell(GetVar1)
                                LastSGI = CellWriter.GetCell(GetVar1)
                                If SGI <> "" Then
                                    _firstRow2 = False
                                End If
                                _breakCount = 1
                            Else
                                'new subgroup

                                GetVar1.Row = _currentRow
                                SGI = CellWriter.GetCell(GetVar1)
                                If SGI <> "" Then
                                    ' Equal identifiers extend the current run, and J keeps the
                                    ' longest run seen, which becomes the variable-mode
                                    ' SubgroupSize.
                                    If SGI = LastSGI Then
                                        K = K + 1
                                        If K > J Then J = K
                                    Else
                                        K = 1
                                        _breakCount = _breakCount + 1
                                    End If

                                    LastSGI = SGI
                                End If
                            End If
                        End If
                    End If
                Next _currentRow

                ' If no usable row had a non-blank identifier, J stays 0 and SubgroupSize becomes
                ' 0.
                _chartParams.SubgroupSize = J
                'END: VARIABLE GROUP SIZE
            Else
                'START: SUBGROUP SIZE
                K = 0 'pattern size (subgroup size)
                ' Counting starts at one subgroup even before any row is seen.
                _breakCount = 1

                For _currentRow = _chartParams.First To _chartParams.Last
                    If FilterEngine.IsRowAllowed(_currentRow) Then
                        _isFiltered = UsableRow(_currentRow)
                        If _isFiltered Then

                            K = K + 1
                            ' With SubgroupSize 3 and seven usable rows, K runs 1,2,3,1,2,3,1 and
                            ' _breakCount ends at 3, so the last subgroup holds a single row.
                            If K > _chartParams.SubgroupSize Then
                                K = 1
                                _breakCount = _breakCount + 1
                            End If
                        End If
                    End If
                Next _currentRow
                'END: SUBGROUP SIZE
            End If

        End Sub
        'GROUP NUMBER, GROUP LABEL, CHART PT LABELS

        Private Sub FillSubgroupTable()
            ' Fills _table from the same rows ComputeSubgroupSizes scanned, which must run first
            ' to set _breakCount and SubgroupSize. Each subgroup takes its labels from its first
            ' row. Unfilled response columns of a closed subgroup get -1.7E+308 as the
            ' missing-value marker. Every placed row goes to RecordRow so that segment bounds end
            ' up as subgroup numbers.
            Dim SGI As Object
            Dim Resp As DataTypes.ValueType
            Dim KSGS As Integer 'subgroup number
            Dim J As Integer 'position within the subgroup
            Dim Z As Integer
            Dim LGL As DataTypes.ValueType
            Dim PLU As DataTypes.ValueType
            Dim PL As DataTypes.ValueType
            Dim PreviousSGI As Object
            Dim SGL As DataTypes.ValueType

            'FIND GROUP LABEL AND POINT LABEL COLUMNS

            If _chartParams.LabelVar > 0 Then
                ' VB array bounds are inclusive, so this gives rows 0 to _breakCount and columns 0
                ' to SubgroupSize+1.
                _table = New Object(_breakCount, _chartParams.SubgroupSize + 1) {}
                LGL.VarNo = _chartParams.LabelVar
                LGL.InternalType = FENBEFEN.Enums._InternalType.Text
            End If
            If (_chartParams.PointLabelVar > 0) Or (_chartParams.PointLabelUpperVar > 0) Then
                ' When any point label is requested, this allocation replaces the one above and
                ' still keeps the group label column at SubgroupSize+1.
                _table = New Object(_breakCount, _chartParams.SubgroupSize + 3) {}
                If _chartParams.PointLabelVar > 0 Then
                    PL.VarNo = _chartParams.PointLabelVar
                    PL.InternalType = FENBEFEN.Enums._InternalType.Text
                End If
                If _chartParams.PointLabelUpperVar > 0 Then
                    PLU.VarNo = _chartParams.PointLabelUpperVar
                    PLU.InternalType = FENBEFEN.Enums._InternalType.Text
                End If
            End If
            ' Without labels only response columns exist, which is why every label write below is
            ' guarded by the same conditions.
            If (_chartParams.LabelVar <= 0) And (_chartParams.PointLabelVar <= 0) And (_chartParams.PointLabelUpperVar <= 0) Then _table = New Object(_breakCount, _chartParams.SubgroupSize) {}

            Resp.VarNo = _chartParams.RespVar
            Resp.InternalType = FENBEFEN.Enums._InternalType.Numeric

            'SUBGROUP, SUBGROUP LABEL, CHART POINT LABEL

            SGL.VarNo = _chartParams.SubgroupVar 'Subgroup var
            SGL.InternalType = FENBEFEN.Enums._InternalType.Text
            _firstRow2 = True
            ' Must run before any RecordRow call. It saves the observation-number bounds and
            ' clears the live bounds to zero, which RecordRow treats as not yet set.
            ResetSegmentHolds()
            _emittedCount = 0
            If _chartParams.SubgroupType = QCSubgroupType.Variable Then
                'VARIABLE GROUP SIZE

                For _currentRow = _chartParams.First To _chartParams.Last
                    If FilterEngine.IsRowAllowed(_currentRow) Then
                        _isFiltered = UsableRow(_currentRow)
                        If _isFiltered Then

                            ' Leading rows with a blank identifier are neither stored nor recorded
                            ' here, because no subgroup has been opened yet.
                            If _firstRow2 Then

                                SGL.Row = _currentRow
                                Resp.Row = _currentRow
                                SGI = CellWriter.GetCell(SGL)
                                PreviousSGI = CellWriter.GetCell(SGL)
                                If SGI <> "" Then
                                    _firstRow2 = False
                                    KSGS = 1
                                    J = 1
                                    _table(KSGS, J) = CellWriter.GetCell(Resp)
                                    RecordRow(KSGS)
                                    If _chartParams.LabelVar > 0 Then
                                        LGL.Row = _currentRow
                                        _table(KSGS, _chartParams.SubgroupSize + 1) = CellWriter.GetCell(LGL)
                                    End If
                                    If _chartParams.PointLabelVar > 0 Then
                                        PL.Row = _currentRow
                                        _table(KSGS, _chartParams.SubgroupSize + 2) = CellWriter.GetCell(PL)
                                    End If
                                    If _chartParams.PointLabelUpperVar > 0 Then
                                        PLU.Row = _currentRow
                                        _table(KSGS, _chartParams.SubgroupSize + 3) = CellWriter.GetCell(PLU)
                                    End If
                                End If
                            Else

                                'NEW SUBGROUP
                                SGL.Row = _currentRow
                                Resp.Row = _currentRow
                                SGI = CellWriter.GetCell(SGL)
                                If SGI <> "" Then
                                    ' With the same identifier, the response goes into the next
                                    ' column of the current subgroup; J stays within SubgroupSize
                                    ' because that is the longest run ComputeSubgroupSizes found.
                                    If SGI = PreviousSGI Then
                                        J = J + 1
                                        _table(KSGS, J) = CellWriter.GetCell(Resp)
                                        RecordRow(KSGS)
                                    Else
                                        ' A changed identifier closes the current subgroup by
                                        ' padding its remaining columns. The row then starts
                                        ' subgroup KSGS+1 at column 1. For example, with
                                        ' SubgroupSize 3, a run of one value gets the marker in
                                        ' columns 2 and 3. Both branches open the new subgroup the
                                        ' same way.
                                        If J < _chartParams.SubgroupSize Then
                                            For Z = J + 1 To _chartParams.SubgroupSize
                                                _table(KSGS, Z) = -1.7E+308
                                            Next Z
                                            J = 1
                                            KSGS = KSGS + 1
                                            _table(KSGS, J) = CellWriter.GetCell(Resp)
                                            RecordRow(KSGS)
                                        Else
                                            J = 1
                                            KSGS = KSGS + 1
                                            _table(KSGS, J) = CellWriter.GetCell(Resp)
                                            RecordRow(KSGS)
                                        End If
                                        ' Labels are read only from the first row of each
                                        ' subgroup.
                                        If _chartParams.LabelVar > 0 Then
                                            LGL.Row = _currentRow
                                            _table(KSGS, _chartParams.SubgroupSize + 1) = CellWriter.GetCell(LGL)
                                        End If
                                        If _chartParams.PointLabelVar > 0 Then
                                            PL.Row = _currentRow
                                            _table(KSGS, _chartParams.SubgroupSize + 2) = CellWriter.GetCell(PL)
                                        End If
                                        If _chartParams.PointLabelUpperVar > 0 Then
                                            PLU.Row = _currentRow
                                            _table(KSGS, _chartParams.SubgroupSize + 3) = CellWriter.GetCell(PLU)
                                        End If
                                    End If

                                    ' Only non-blank identifiers update the comparison value, so a
                                    ' blank between two A rows does not split the run.
                                    PreviousSGI = SGI
                                Else
                                    ' A usable row with a blank identifier stores no value but
                                    ' still widens the current subgroup's segment bounds.
                                    RecordRow(KSGS)
                                End If
                            End If
                        End If
                    Else
                        ' Rows rejected by the filter are attributed to the current subgroup for
                        ' segment bounds. Before the first subgroup KSGS is 0, and RecordRow(0)
                        ' leaves every bound unchanged.
                        RecordRow(KSGS)
                    End If
                Next _currentRow

            Else


                'fixed subgroup size
                KSGS = 1
                J = 0
                For _currentRow = _chartParams.First To _chartParams.Last
                    If FilterEngine.IsRowAllowed(_currentRow) Then
                        _isFiltered = UsableRow(_currentRow)
                        If _isFiltered Then

                            J = J + 1
                            ' The first usable row opens subgroup 1, so its labels are read here;
                            ' later subgroups get theirs at the rollover below.
                            If KSGS = 1 And J = 1 Then
                                If _chartParams.LabelVar > 0 Then
                                    LGL.Row = _currentRow
                                    _table(KSGS, _chartParams.SubgroupSize + 1) = CellWriter.GetCell(LGL)
                                End If
                                If _chartParams.PointLabelVar > 0 Then
                                    PL.Row = _currentRow
                                    _table(KSGS, _chartParams.SubgroupSize + 2) = CellWriter.GetCell(PL)
                                End If
                                If _chartParams.PointLabelUpperVar > 0 Then
                                    PLU.Row = _currentRow
                                    _table(KSGS, _chartParams.SubgroupSize + 3) = CellWriter.GetCell(PLU)
                                End If
                            End If
                            ' Rollover: the (SubgroupSize+1)th row of a subgroup becomes row 1 of
                            ' the next. With SubgroupSize 3, usable rows 1-3 fill subgroup 1, rows
                            ' 4-6 fill subgroup 2 and row 7 fills subgroup 3.
                            If J > _chartParams.SubgroupSize Then
                                KSGS = KSGS + 1
                                J = 1
                                If _chartParams.LabelVar > 0 Then
                                    LGL.Row = _currentRow
                                    _table(KSGS, _chartParams.SubgroupSize + 1) = CellWriter.GetCell(LGL)
                                End If
                                If _chartParams.PointLabelVar > 0 Then
                                    PL.Row = _currentRow
                                    _table(KSGS, _chartParams.SubgroupSize + 2) = CellWriter.GetCell(PL)
                                End If
                                If _chartParams.PointLabelUpperVar > 0 Then
                                    PLU.Row = _currentRow
                                    _table(KSGS, _chartParams.SubgroupSize + 3) = CellWriter.GetCell(PLU)
                                End If
                            End If
                            Resp.Row = _currentRow
                            ' Stored after any rollover, so the response lands in the newly opened
                            ' subgroup.
                            _table(KSGS, J) = CellWriter.GetCell(Resp)
                            RecordRow(KSGS)
                        End If
                    Else
                        'Invalid data
                        RecordRow(KSGS)
                    End If
                Next _currentRow

                ' In fixed mode only the last subgroup can be short; in the seven-row example,
                ' columns 2 and 3 of subgroup 3 get the marker. If no row was usable, J is 0 and
                ' all of subgroup 1 is padded.
                If J < _chartParams.SubgroupSize Then
                    For Z = J + 1 To _chartParams.SubgroupSize  'FILL IN MISSING VALUES FOR THIS SUBGROUP
                        _table(KSGS, Z) = -1.7E+308
                        ' After the For loop ends, _currentRow is one past Last, so these calls
                        ' affect only segments whose held range includes that value.
                        RecordRow(KSGS)
                    Next Z
                End If
            End If

        End Sub
        ''' <summary>
        ''' Keeps each segment's observation-number bounds in the Hold arrays and empties the live
        ''' bounds, so RecordRow can rebuild them in subgroup numbers.
        ''' </summary>
        Private Sub ResetSegmentHolds()
            Dim I As Integer

            ' Hold arrays are sized to NumSegments; index 0 is unused, like in the loops below.
            ReDim _chartParams.CalcRows.rFirstHold(_chartParams.CalcRows.NumSegments)
            ReDim _chartParams.CalcRows.RLastHold(_chartParams.CalcRows.NumSegments)
            For I = 1 To _chartParams.CalcRows.NumSegments

                _chartParams.CalcRows.rFirstHold(I) = _chartParams.CalcRows.rFirst(I)
                _chartParams.CalcRows.RLastHold(I) = _chartParams.CalcRows.RLast(I)
            Next I
            ReDim _chartParams.ChartRows.rFirstHold(_chartParams.ChartRows.NumSegments)
            ReDim _chartParams.ChartRows.RLastHold(_chartParams.ChartRows.NumSegments)
            For I = 1 To _chartParams.ChartRows.NumSegments
                _chartParams.ChartRows.rFirstHold(I) = _chartParams.ChartRows.rFirst(I)
                _chartParams.ChartRows.RLastHold(I) = _chartParams.ChartRows.RLast(I)
            Next I


            ' ReDim without Preserve resets every element to 0, the unset value that RecordRow
            ' checks.
            ReDim _chartParams.CalcRows.rFirst(_chartParams.CalcRows.NumSegments)
            ReDim _chartParams.CalcRows.RLast(_chartParams.CalcRows.NumSegments)
            ReDim _chartParams.ChartRows.rFirst(_chartParams.ChartRows.NumSegments)
            ReDim _chartParams.ChartRows.RLast(_chartParams.ChartRows.NumSegments)

        End Sub
        ''' <summary>
        ''' Maps the observation in _currentRow to subgroup f for every segment whose held
        ''' observation range contains it. Since f never decreases during a scan, the first f seen
        ''' becomes the segment start and the largest becomes its end. For example, a segment
        ''' covering observations 10 to 20 whose rows fall in subgroups 4 to 7 gets rFirst 4 and
        ''' RLast 7.
        ''' </summary>
        Private Sub RecordRow(ByVal f As Integer)
            Dim i As Integer

            For i = 1 To _chartParams.CalcRows.NumSegments
                If _currentRow >= _chartParams.CalcRows.rFirstHold(i) And _currentRow <= _chartParams.CalcRows.RLastHold(i) Then
                    If _chartParams.CalcRows.rFirst(i) = 0 Then _chartParams.CalcRows.rFirst(i) = f
                    If f > _chartParams.CalcRows.RLast(i) Then _chartParams.CalcRows.RLast(i) = f
                End If
            Next

            ' ChartRows segments are remapped the same way, independently of CalcRows.
            For i = 1 To _chartParams.ChartRows.NumSegments
                If _currentRow >= _chartParams.ChartRows.rFirstHold(i) And _currentRow <= _chartParams.ChartRows.RLastHold(i) Then
                    If _chartParams.ChartRows.rFirst(i) = 0 Then _chartParams.ChartRows.rFirst(i) = f
                    If f > _chartParams.ChartRows.RLast(i) Then _chartParams.ChartRows.RLast(i) = f
                End If
            Next
        End Sub
    End Class

End Namespace
