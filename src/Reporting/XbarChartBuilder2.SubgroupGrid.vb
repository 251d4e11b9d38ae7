' Turns a range of data rows into a grid of subgroups for an X-bar chart. CalculateSubgroupSizes
' must run first: it counts the subgroups into RowLimit and sets ChartParameters.SubgroupSize.
' BuildChartGrid then sizes ChartGrid from those two values and fills it by walking the same rows
' with the same filter, inclusion and blank-value rules. Subgroups come either from runs of equal
' values in a subgroup column or from consecutive blocks of a fixed size. While filling,
' BuildChartGrid calls BackupSegmentRows once and then UpdateSegmentRows per row, converting each
' segment's data-row bounds in CalcRows and ChartRows into subgroup-index bounds.
Option Strict Off
Option Explicit On

Imports FENBEFEN.Enums
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder2

    ''' <summary>
    ''' Both modes count only rows that pass FilterEngine.IsRowAllowed and UseThisRow.
    ''' BuildChartGrid uses these counts as its array bounds, so any change to the row tests here
    ''' must be made there as well.
    ''' </summary>
    Private Sub CalculateSubgroupSizes()

        '******************************************************************
        'CalculateSubgroupSizes counts the subgroups (RowLimit) and finds
        '   the subgroup size.  When the subgroups are given by a column,
        '   the size is the largest run of rows with the same subgroup value.
        'CurrentRow = data row subscript
        'j = largest subgroup size found
        '******************************************************************

        Dim i As DataTypes.ValueType
        Dim j As Integer
        Dim OldSubgroup As Object
        Dim OldValue As Object
        ' a is the length of the run or block currently being counted.
        Dim a As Integer

        ' The subgroup column is read with the Text internal type; only Row changes from one row
        ' to the next.
        i.VarNo = ChartParameters.SubgroupVar
        i.InternalType = _InternalType.Text

        IsFirstSubgroup = True

        ' SubgroupType 0 takes subgroups from the column in SubgroupVar; any other value uses
        ' fixed blocks of ChartParameters.SubgroupSize rows.
        If ChartParameters.SubgroupType = 0 Then

            '****
            'Subgroup based on column

            '****
            'Find maximum subgroup size
            ChartParameters.SubgroupSize = 0
            For CurrentRow = ChartParameters.First To ChartParameters.Last
                If FilterEngine.IsRowAllowed(CurrentRow) Then
                    '****
                    IsRowIncluded = UseThisRow(CurrentRow)
                    If IsRowIncluded Then
                        ' Leading rows with a blank subgroup value keep IsFirstSubgroup True, so
                        ' the run and RowLimit start again at the first non-blank value.
                        If IsFirstSubgroup Then
                            a = 1
                            j = 1
                            i.Row = CurrentRow
                            OldSubgroup = CellWriter.ReadValue(i)
                            OldValue = CellWriter.ReadValue(i)
                            If OldSubgroup <> "" Then IsFirstSubgroup = False
                            RowLimit = 1
                        Else
                            i.Row = CurrentRow
                            OldSubgroup = CellWriter.ReadValue(i)
                            ' Blank values are skipped without touching a or OldValue, so a run
                            ' continues across them, while a value that returns after a different
                            ' one starts a new subgroup. For example, A, A, blank, A, B, A gives
                            ' RowLimit 3 and SubgroupSize 3.
                            If OldSubgroup <> "" Then
                                If OldSubgroup = OldValue Then
                                    a = a + 1
                                    If a > j Then j = a
                                Else
                                    a = 1
                                    RowLimit = RowLimit + 1
                                End If
                                OldValue = OldSubgroup
                            End If
                        End If
                    End If
                End If
            Next CurrentRow
            ' If no row is included, j stays 0, so SubgroupSize becomes 0 and RowLimit keeps its
            ' earlier value.
            ChartParameters.SubgroupSize = j

        Else

            '****
            'Subgroup is constant size
            a = 0
            ' Here SubgroupSize is already set and only RowLimit is counted. With SubgroupSize 5
            ' and 12 included rows, a wraps after rows 5 and 10, giving RowLimit 3 (5, 5 and 2
            ' rows). RowLimit is 1 even when no row is included.
            RowLimit = 1
            For CurrentRow = ChartParameters.First To ChartParameters.Last
                If FilterEngine.IsRowAllowed(CurrentRow) Then
                    IsRowIncluded = UseThisRow(CurrentRow)
                    If IsRowIncluded Then
                        a = a + 1
                        If a > ChartParameters.SubgroupSize Then
                            a = 1
                            RowLimit = RowLimit + 1
                        End If
                    End If
                End If
            Next CurrentRow
        End If

    End Sub

    ''' <summary>
    ''' Row 0 and column 0 of ChartGrid are not used: subgroup i lives in row i, from 1 to RowLimit,
    ''' with its values in columns 1 to SubgroupSize.
    ''' </summary>
    Private Sub BuildChartGrid()

        '******************************************************************
        'BuildChartGrid reads the response values into the array ChartGrid,
        '   which has subscripts ChartGrid(subgroup subscript, value subscript).
        '   The label and the point label of each subgroup go into the
        '   columns after the last value.
        '******************************************************************

        Dim mTextValueType As DataTypes.ValueType
        Dim mtrVolNum As DataTypes.ValueType
        Dim ValueHold As Object
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        '****
        'Set up the array

        'reserve column for labels and column for point labels

        If ChartParameters.LabelVar > 0 Then
            ReDim ChartGrid(RowLimit, ChartParameters.SubgroupSize + 1)
            mtrVolNum.VarNo = ChartParameters.LabelVar
            mtrVolNum.InternalType = _InternalType.Text
        End If
        Dim mtrVolNume As DataTypes.ValueType
        If ChartParameters.PointLabelVar > 0 Then
            ' When a point label is kept, this ReDim replaces the earlier one and widens the array
            ' to SubgroupSize + 2, so the label column SubgroupSize + 1 exists whether or not
            ' LabelVar is set.
            ReDim ChartGrid(RowLimit, ChartParameters.SubgroupSize + 2)
            mtrVolNume.VarNo = ChartParameters.PointLabelVar
            mtrVolNume.InternalType = _InternalType.Text
        End If

        If ChartParameters.LabelVar <= 0 And ChartParameters.PointLabelVar <= 0 Then
            ReDim ChartGrid(RowLimit, ChartParameters.SubgroupSize)
        End If
        Dim mtrVoln As DataTypes.ValueType
        mtrVoln.VarNo = ChartParameters.RespVar
        mtrVoln.InternalType = _InternalType.Numeric

        Dim OldValue As Object
        mTextValueType.VarNo = ChartParameters.SubgroupVar
        mTextValueType.InternalType = _InternalType.Text

        IsFirstSubgroup = True

        ' This must run before any UpdateSegmentRows call. It saves the data-row segment bounds
        ' into the Hold arrays and zeroes rFirst and RLast, which are then refilled with subgroup
        ' indices.
        BackupSegmentRows()

        SubgroupIndex = 0

        'Put all the data values into the array ChartGrid()
        If ChartParameters.SubgroupType = 0 Then

            'First check for proper subgroup column
            For CurrentRow = ChartParameters.First To ChartParameters.Last
                If FilterEngine.IsRowAllowed(CurrentRow) Then
                    IsRowIncluded = UseThisRow(CurrentRow)
                    If IsRowIncluded Then
                        ' Subgroup 1 starts at the first included row with a non-blank subgroup
                        ' value; blank rows before it are skipped and not recorded in any segment.
                        If IsFirstSubgroup Then
                            mTextValueType.Row = CurrentRow
                            mtrVoln.Row = CurrentRow
                            ValueHold = CellWriter.ReadValue(mTextValueType) 'get name of new subgroup
                            OldValue = CellWriter.ReadValue(mTextValueType)
                            If ValueHold <> "" Then
                                IsFirstSubgroup = False
                                i = 1
                                j = 1
                                ChartGrid(i, j) = CellWriter.ReadValue(mtrVoln)
                                UpdateSegmentRows(i)
                                ' Labels and point labels are taken from the first row of each
                                ' subgroup.
                                If ChartParameters.LabelVar > 0 Then
                                    mtrVolNum.Row = CurrentRow
                                    ChartGrid(i, ChartParameters.SubgroupSize + 1) = CellWriter.ReadValue(mtrVolNum)
                                End If
                                If ChartParameters.PointLabelVar > 0 Then
                                    mtrVolNume.Row = CurrentRow
                                    ChartGrid(i, ChartParameters.SubgroupSize + 2) = CellWriter.ReadValue(mtrVolNume)
                                End If
                            End If
                        Else
                            mTextValueType.Row = CurrentRow
                            mtrVoln.Row = CurrentRow
                            ValueHold = CellWriter.ReadValue(mTextValueType) 'get name of new subgroup
                            If ValueHold <> "" Then 'subgroup name is not blank
                                ' CalculateSubgroupSizes measured the longest run with the same
                                ' blank and run rules, which keeps j within SubgroupSize and i
                                ' within RowLimit.
                                If ValueHold = OldValue Then 'same subgroup as the last row
                                    j = j + 1
                                    ChartGrid(i, j) = CellWriter.ReadValue(mtrVoln)
                                    UpdateSegmentRows(i)
                                Else

                                    ' A subgroup shorter than the largest one has its unused value
                                    ' slots filled with -1.7E+308 before the next subgroup starts
                                    ' at column 1. For example, with SubgroupSize 4 and a run of
                                    ' 2, columns 3 and 4 get -1.7E+308.
                                    If j < ChartParameters.SubgroupSize Then
                                        'Fill out rest of array
                                        For k = j + 1 To ChartParameters.SubgroupSize
                                            ChartGrid(i, k) = -1.7E+308
                                        Next k
                                        j = 1
                                        i = i + 1
                                        ChartGrid(i, j) = CellWriter.ReadValue(mtrVoln)
                                        UpdateSegmentRows(i)
                                    Else
                                        j = 1
                                        i = i + 1
                                        ChartGrid(i, j) = CellWriter.ReadValue(mtrVoln)
                                        UpdateSegmentRows(i)
                                    End If

                                    If ChartParameters.LabelVar > 0 Then
                                        mtrVolNum.Row = CurrentRow
                                        ChartGrid(i, ChartParameters.SubgroupSize + 1) = CellWriter.ReadValue(mtrVolNum)
                                    End If
                                    If ChartParameters.PointLabelVar > 0 Then
                                        mtrVolNume.Row = CurrentRow
                                        ChartGrid(i, ChartParameters.SubgroupSize + 2) = CellWriter.ReadValue(mtrVolNume)
                                    End If
                                End If
                                OldValue = ValueHold
                            Else  'Its a blank row
                                ' A blank subgroup value adds no data point but still records the
                                ' row's segment against the current subgroup. OldValue is kept, so
                                ' the run continues after it.
                                UpdateSegmentRows(i)
                            End If
                        End If
                    End If
                Else
                    ' Rows rejected by the filter still mark their segments against the current
                    ' subgroup. Before subgroup 1 exists, i is 0, and UpdateSegmentRows leaves
                    ' everything unchanged for 0.
                    UpdateSegmentRows(i)
                End If
            Next CurrentRow

        Else

            '****
            'Subgroup size is constant
            i = 1
            ' j counts the values in the current block; when it passes SubgroupSize, the row opens
            ' subgroup i + 1 at column 1. With SubgroupSize 3 and 7 included rows, the blocks hold
            ' 3, 3 and 1 values, so the loop ends with i = 3 and j = 1.
            j = 0
            For CurrentRow = ChartParameters.First To ChartParameters.Last
                If FilterEngine.IsRowAllowed(CurrentRow) Then
                    IsRowIncluded = UseThisRow(CurrentRow)
                    If IsRowIncluded Then
                        j = j + 1
                        ' Labels for the first subgroup are read here because the wrap test below
                        ' handles only later subgroups.
                        If i = 1 And j = 1 Then
                            If ChartParameters.LabelVar > 0 Then
                                mtrVolNum.Row = CurrentRow
                                ChartGrid(i, ChartParameters.SubgroupSize + 1) = CellWriter.ReadValue(mtrVolNum)
                            End If
                            If ChartParameters.PointLabelVar > 0 Then
                                mtrVolNume.Row = CurrentRow
                                ChartGrid(i, ChartParameters.SubgroupSize + 2) = CellWriter.ReadValue(mtrVolNume)
                            End If
                        End If
                        If j > ChartParameters.SubgroupSize Then
                            i = i + 1
                            j = 1
                            If ChartParameters.LabelVar > 0 Then
                                mtrVolNum.Row = CurrentRow
                                ChartGrid(i, ChartParameters.SubgroupSize + 1) = CellWriter.ReadValue(mtrVolNum)
                            End If
                            If ChartParameters.PointLabelVar > 0 Then
                                mtrVolNume.Row = CurrentRow
                                ChartGrid(i, ChartParameters.SubgroupSize + 2) = CellWriter.ReadValue(mtrVolNume)
                            End If
                        End If
                        mtrVoln.Row = CurrentRow
                        ChartGrid(i, j) = CellWriter.ReadValue(mtrVoln)
                        UpdateSegmentRows(i)
                    End If
                Else
                    UpdateSegmentRows(i)
                End If
            Next CurrentRow
            ' The last block is padded: in the example above, columns 2 and 3 of subgroup 3 get
            ' -1.7E+308. If no row is included, j is 0 and all of subgroup 1 is padded.
            If j < ChartParameters.SubgroupSize Then 'fill in last subgroup if incomplete
                For k = j + 1 To ChartParameters.SubgroupSize
                    ChartGrid(i, k) = -1.7E+308
                    UpdateSegmentRows(i)
                Next k
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Hold arrays keep the incoming first and last data rows of each segment. ReDim without
    ''' Preserve then clears rFirst and RLast to zero, the value UpdateSegmentRows treats as not yet
    ''' set. Index 0 of each array is unused.
    ''' </summary>
    Private Sub BackupSegmentRows()
        Dim i As Integer

        'Keep the current segment rows and start new ones

        ReDim ChartParameters.CalcRows.rFirstHold(ChartParameters.CalcRows.NumSegments)
        ReDim ChartParameters.CalcRows.RLastHold(ChartParameters.CalcRows.NumSegments)
        For i = 1 To ChartParameters.CalcRows.NumSegments
            ChartParameters.CalcRows.rFirstHold(i) = ChartParameters.CalcRows.rFirst(i)
            ChartParameters.CalcRows.RLastHold(i) = ChartParameters.CalcRows.RLast(i)
        Next i

        ReDim ChartParameters.ChartRows.rFirstHold(ChartParameters.ChartRows.NumSegments)
        ReDim ChartParameters.ChartRows.RLastHold(ChartParameters.ChartRows.NumSegments)
        For i = 1 To ChartParameters.ChartRows.NumSegments
            ChartParameters.ChartRows.rFirstHold(i) = ChartParameters.ChartRows.rFirst(i)
            ChartParameters.ChartRows.RLastHold(i) = ChartParameters.ChartRows.RLast(i)
        Next i

        'Setup Columns 1..NumSegments in CalcRows and ChartRows
        ReDim ChartParameters.CalcRows.rFirst(ChartParameters.CalcRows.NumSegments)
        ReDim ChartParameters.CalcRows.RLast(ChartParameters.CalcRows.NumSegments)

        ReDim ChartParameters.ChartRows.rFirst(ChartParameters.ChartRows.NumSegments)
        ReDim ChartParameters.ChartRows.RLast(ChartParameters.ChartRows.NumSegments)

    End Sub

    ''' <summary>
    ''' Converts a segment's data-row range into a subgroup range. A segment whose held rows include
    ''' CurrentRow takes ChartTime as its first subgroup if none is set yet, and widens its last
    ''' subgroup to the largest ChartTime seen. For example, a segment held as rows 1 to 10, with
    ''' fixed subgroups of 5 over included rows 1 to 10, ends with rFirst 1 and RLast 2.
    ''' </summary>
    Private Sub UpdateSegmentRows(ByVal ChartTime As Integer)
        Dim i As Integer

        'For each segment that holds the current row, record the first
        'and last subgroup (ChartTime) that falls in it
        For i = 1 To ChartParameters.CalcRows.NumSegments
            If CurrentRow >= ChartParameters.CalcRows.rFirstHold(i) And CurrentRow <= ChartParameters.CalcRows.RLastHold(i) Then
                ' A ChartTime of 0 changes nothing here or below, since 0 already means unset and
                ' RLast starts at 0.
                If ChartParameters.CalcRows.rFirst(i) = 0 Then ChartParameters.CalcRows.rFirst(i) = ChartTime
                If ChartTime > ChartParameters.CalcRows.RLast(i) Then ChartParameters.CalcRows.RLast(i) = ChartTime
            End If
        Next

        ' ChartRows segments are converted the same way as CalcRows, independently of them.
        For i = 1 To ChartParameters.ChartRows.NumSegments
            If CurrentRow >= ChartParameters.ChartRows.rFirstHold(i) And CurrentRow <= ChartParameters.ChartRows.RLastHold(i) Then
                If ChartParameters.ChartRows.rFirst(i) = 0 Then ChartParameters.ChartRows.rFirst(i) = ChartTime
                If ChartTime > ChartParameters.ChartRows.RLast(i) Then ChartParameters.ChartRows.RLast(i) = ChartTime
            End If
        Next
    End Sub

End Class
End Namespace
