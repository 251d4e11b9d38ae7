' Turns the filtered, included data rows into a grid of subgroups for a control chart, using two
' passes that must run in order. ComputeSubgroupSizes walks the rows to count the subgroups and
' find the largest one, grouping either by runs of equal values in the subgroup variable or by a
' fixed size. BuildSubgroupGrid then sizes CellGrid from those counts and repeats the same walk to
' fill it. While filling, it rewrites the segment ranges in Parameters.CalcRows and ChartRows from
' data row numbers into subgroup numbers. The row counter RowIndex is shared class state that
' UpdateSegmentBounds reads implicitly.
Namespace Reporting
    Partial Friend NotInheritable Class ControlChartBuilder

        ''' <summary>
        ''' Rows 1 to SubgroupRowCount are subgroups, and columns 1 to SubgroupSize hold their
        ''' responses; index 0 in both dimensions is left unused. When the label variables are set,
        ''' column SubgroupSize+1 holds the label and column SubgroupSize+2 holds the point label.
        ''' </summary>
        Private CellGrid As Object(,)

        ''' <summary>
        ''' Must run before BuildSubgroupGrid, which sizes CellGrid from the SubgroupRowCount and
        ''' Parameters.SubgroupSize set here. Both passes apply the same filter and inclusion tests,
        ''' so their counts agree.
        ''' </summary>
        Private Sub ComputeSubgroupSizes()
            Dim Nsize, SubgroupSize As Integer
            Dim SubgroupNumberHold, SubgroupRowHold As Object
            Dim FSubgroupVar As DataTypes.ValueType
            FSubgroupVar.VarNo = Parameters.SubgroupVar
            FSubgroupVar.InternalType = FENBEFEN.Enums._InternalType.Text
            UseTextLabels = True
            If Parameters.SubgroupType = 0 Then
                Parameters.SubgroupSize = 0
                For RowIndex = Parameters.First To Parameters.Last
                    If FilterEngine.IsRowAllowed(RowIndex) Then
                        IsValidRow = IsRowIncluded(RowIndex)
                        'Include the data
                        If IsValidRow Then
                            ' UseTextLabels works as a flag meaning no nonblank subgroup value has
                            ' been seen yet. Until one appears, each included row with a blank
                            ' value just restarts the counts.
                            If UseTextLabels Then
                                'First subgroup is special
                                Nsize = 1
                                SubgroupSize = 1
                                FSubgroupVar.Row = RowIndex
                                SubgroupRowHold = CellWriter.GetCellValue(FSubgroupVar)
                                SubgroupNumberHold = CellWriter.GetCellValue(FSubgroupVar)
                                If SubgroupRowHold <> "" Then UseTextLabels = False
                                SubgroupRowCount = 1
                            Else
                                'Not first subgroup
                                FSubgroupVar.Row = RowIndex
                                SubgroupRowHold = CellWriter.GetCellValue(FSubgroupVar)
                                If SubgroupRowHold <> "" Then
                                    ' A row with the same value as the previous nonblank row
                                    ' extends the current subgroup, and any change starts a new
                                    ' one, so grouping depends on row order. For values A, A, B,
                                    ' B, B, C this gives SubgroupRowCount 3 and SubgroupSize 3.
                                    If SubgroupRowHold = SubgroupNumberHold Then
                                        Nsize = Nsize + 1
                                        If Nsize > SubgroupSize Then
                                            SubgroupSize = Nsize
                                        End If
                                    Else
                                        Nsize = 1
                                        SubgroupRowCount = SubgroupRowCount + 1
                                    End If
                                    ' Rows with a blank value never reach this point, so they do
                                    ' not break a run.
                                    SubgroupNumberHold = SubgroupRowHold
                                End If
                            End If
                        End If
                    End If
                Next RowIndex
                ' In this mode the size found here replaces any size passed in.
                Parameters.SubgroupSize = SubgroupSize
            Else
                'Subgroup formed with subgroup size.  Count number of subgroups
                Nsize = 0
                SubgroupRowCount = 1
                For RowIndex = Parameters.First To Parameters.Last
                    If FilterEngine.IsRowAllowed(RowIndex) Then
                        IsValidRow = IsRowIncluded(RowIndex)
                        If IsValidRow Then
                            Nsize = Nsize + 1
                            If Nsize > Parameters.SubgroupSize Then
                                Nsize = 1
                                SubgroupRowCount = SubgroupRowCount + 1
                            End If
                        End If
                    End If
                Next RowIndex
            End If
        End Sub

        ''' <summary>
        ''' Nsize is the grid row (the subgroup index) and SubgroupNumber is the position within
        ''' that subgroup. Each included response is stored at CellGrid(Nsize, SubgroupNumber).
        ''' Unfilled positions that the code pads receive -1.7E+308 as the missing value.
        ''' </summary>
        Private Sub BuildSubgroupGrid()
            Dim Nsize, SubgroupNumber, SubgroupColumn As Integer
            Dim SubgroupNumberHold, SubgroupRowHold As Object
            Dim RY, tLabel, RPoint As DataTypes.ValueType
            'Prepare the array for the subgroup ID and response of interest.
            If Parameters.LabelVar > 0 Then
                CellGrid = New Object(SubgroupRowCount, Parameters.SubgroupSize + 1) {}
                tLabel.VarNo = Parameters.LabelVar
                tLabel.InternalType = FENBEFEN.Enums._InternalType.Text
            End If
            If Parameters.PointLabelVar > 0 Then
                ' When both label variables are set, this allocation replaces the one above, and
                ' its wider row still has the label column at SubgroupSize+1.
                CellGrid = New Object(SubgroupRowCount, Parameters.SubgroupSize + 2) {}
                RPoint.VarNo = Parameters.PointLabelVar
                RPoint.InternalType = FENBEFEN.Enums._InternalType.Text
            End If
            If Parameters.LabelVar <= 0 And Parameters.PointLabelVar <= 0 Then
                CellGrid = New Object(SubgroupRowCount, Parameters.SubgroupSize) {}
            End If
            'Get the Y-value variable
            RY.VarNo = Parameters.RespVar
            RY.InternalType = FENBEFEN.Enums._InternalType.Numeric
            Dim FSubgroupVar As DataTypes.ValueType
            FSubgroupVar.VarNo = Parameters.SubgroupVar
            FSubgroupVar.InternalType = FENBEFEN.Enums._InternalType.Text
            UseTextLabels = True
            ' Must come before the first UpdateSegmentBounds call, because it saves the original
            ' row ranges and clears the live ones.
            BackupSegmentBounds()
            SubgroupIndex = 0
            If Parameters.SubgroupType = 0 Then
                For RowIndex = Parameters.First To Parameters.Last
                    If FilterEngine.IsRowAllowed(RowIndex) Then
                        IsValidRow = IsRowIncluded(RowIndex)
                        'Include the data
                        If IsValidRow Then
                            ' This is the same flag as in ComputeSubgroupSizes. Included rows
                            ' before the first nonblank subgroup value are skipped without any
                            ' segment update.
                            If UseTextLabels Then
                                'First subgroup is special
                                FSubgroupVar.Row = RowIndex
                                RY.Row = RowIndex
                                SubgroupRowHold = CellWriter.GetCellValue(FSubgroupVar)
                                SubgroupNumberHold = CellWriter.GetCellValue(FSubgroupVar)
                                If SubgroupRowHold <> "" Then
                                    UseTextLabels = False
                                    Nsize = 1
                                    SubgroupNumber = 1
                                    ' The first nonblank row opens grid row 1 at position 1 and
                                    ' supplies that subgroup's labels.
                                    CellGrid(Nsize, SubgroupNumber) = CellWriter.GetCellValue(RY)
                                    Call UpdateSegmentBounds(Nsize)
                                    If Parameters.LabelVar > 0 Then
                                        tLabel.Row = RowIndex
                                        CellGrid(Nsize, Parameters.SubgroupSize + 1) = CellWriter.GetCellValue(tLabel)
                                    End If
                                    If Parameters.PointLabelVar > 0 Then
                                        RPoint.Row = RowIndex
                                        CellGrid(Nsize, Parameters.SubgroupSize + 2) = CellWriter.GetCellValue(RPoint)
                                    End If
                                End If
                            Else
                                FSubgroupVar.Row = RowIndex
                                RY.Row = RowIndex
                                SubgroupRowHold = CellWriter.GetCellValue(FSubgroupVar)
                                If SubgroupRowHold <> "" Then
                                    ' A repeated value moves to the next column of the current
                                    ' grid row. The indexes stay inside CellGrid because
                                    ' ComputeSubgroupSizes counted the same runs.
                                    If SubgroupRowHold = SubgroupNumberHold Then
                                        SubgroupNumber = SubgroupNumber + 1
                                        CellGrid(Nsize, SubgroupNumber) = CellWriter.GetCellValue(RY)
                                        Call UpdateSegmentBounds(Nsize)
                                    Else
                                        'Fill the rest of the subgroup with missing data
                                        If SubgroupNumber < Parameters.SubgroupSize Then
                                            ' Pads the finished subgroup's remaining columns
                                            ' before moving to the next grid row. With
                                            ' SubgroupSize 4 and a run of two, columns 3 and 4 get
                                            ' -1.7E+308.
                                            For SubgroupColumn = SubgroupNumber + 1 To Parameters.SubgroupSize
                                                CellGrid(Nsize, SubgroupColumn) = -1.7E+308
                                            Next SubgroupColumn
                                            SubgroupNumber = 1
                                            Nsize = Nsize + 1
                                            CellGrid(Nsize, SubgroupNumber) = CellWriter.GetCellValue(RY)
                                            Call UpdateSegmentBounds(Nsize)
                                        Else
                                            SubgroupNumber = 1
                                            Nsize = Nsize + 1
                                            CellGrid(Nsize, SubgroupNumber) = CellWriter.GetCellValue(RY)
                                            Call UpdateSegmentBounds(Nsize)
                                        End If
                                        ' Labels come from the first row of each new subgroup.
                                        If Parameters.LabelVar > 0 Then
                                            tLabel.Row = RowIndex
                                            CellGrid(Nsize, Parameters.SubgroupSize + 1) = CellWriter.GetCellValue(tLabel)
                                        End If
                                        If Parameters.PointLabelVar > 0 Then
                                            RPoint.Row = RowIndex
                                            CellGrid(Nsize, Parameters.SubgroupSize + 2) = CellWriter.GetCellValue(RPoint)
                                        End If
                                    End If
                                    ' Only nonblank values are held for comparison, so a blank row
                                    ' between two equal values keeps them in one subgroup.
                                    SubgroupNumberHold = SubgroupRowHold
                                Else
                                    ' A row with a blank subgroup value still maps to the current
                                    ' subgroup when segment bounds are computed.
                                    Call UpdateSegmentBounds(Nsize)
                                End If
                            End If
                        End If
                    Else
                        ' Rows rejected by the filter still record the current subgroup in the
                        ' segment bounds, while rows rejected by IsRowIncluded do not. Before the
                        ' first subgroup, Nsize is 0, which leaves the bounds unset.
                        Call UpdateSegmentBounds(Nsize)
                    End If
                Next RowIndex
            Else
                'Subgroup formed with subgroup size
                Nsize = 1
                ' SubgroupNumber is incremented before each use, so the first value lands in
                ' column 1.
                SubgroupNumber = 0
                For RowIndex = Parameters.First To Parameters.Last
                    If FilterEngine.IsRowAllowed(RowIndex) Then
                        IsValidRow = IsRowIncluded(RowIndex)
                        'Include the data
                        If IsValidRow Then
                            SubgroupNumber = SubgroupNumber + 1

                            'Add the label variable
                            If Nsize = 1 And SubgroupNumber = 1 Then
                                ' The first subgroup's labels are read here, because the rollover
                                ' branch below only runs for later subgroups.
                                If Parameters.LabelVar > 0 Then
                                    tLabel.Row = RowIndex
                                    CellGrid(Nsize, Parameters.SubgroupSize + 1) = CellWriter.GetCellValue(tLabel)
                                End If
                                If Parameters.PointLabelVar > 0 Then
                                    RPoint.Row = RowIndex
                                    CellGrid(Nsize, Parameters.SubgroupSize + 2) = CellWriter.GetCellValue(RPoint)
                                End If
                            End If
                            ' Rollover example: with SubgroupSize 4, the 5th included row sets
                            ' Nsize to 2 and SubgroupNumber to 1, and it supplies the labels for
                            ' grid row 2.
                            If SubgroupNumber > Parameters.SubgroupSize Then
                                Nsize = Nsize + 1
                                SubgroupNumber = 1
                                'Add the label variable
                                If Parameters.LabelVar > 0 Then
                                    tLabel.Row = RowIndex
                                    CellGrid(Nsize, Parameters.SubgroupSize + 1) = CellWriter.GetCellValue(tLabel)
                                End If
                                If Parameters.PointLabelVar > 0 Then
                                    RPoint.Row = RowIndex
                                    CellGrid(Nsize, Parameters.SubgroupSize + 2) = CellWriter.GetCellValue(RPoint)
                                End If
                            End If
                            RY.Row = RowIndex
                            CellGrid(Nsize, SubgroupNumber) = CellWriter.GetCellValue(RY)
                            Call UpdateSegmentBounds(Nsize)
                        End If
                    Else
                        ' As in the other mode, rows rejected by the filter still extend the
                        ' segment bounds to the current subgroup.
                        Call UpdateSegmentBounds(Nsize)
                    End If
                Next RowIndex
                'Fill out array with missing values
                If SubgroupNumber < Parameters.SubgroupSize Then
                    ' In this mode only the last subgroup can be short. With SubgroupSize 4 and 10
                    ' included rows, grid row 3 gets missing values in columns 3 and 4.
                    For SubgroupColumn = SubgroupNumber + 1 To Parameters.SubgroupSize
                        'Input missing value.
                        CellGrid(Nsize, SubgroupColumn) = -1.7E+308
                        ' RowIndex here keeps the value it had when the loop finished. These calls
                        ' therefore only affect segments whose saved range covers that value.
                        Call UpdateSegmentBounds(Nsize)
                    Next SubgroupColumn
                End If
            End If
        End Sub

        ''' <summary>
        ''' Saves each segment's first and last row into the Hold arrays, then reallocates rFirst
        ''' and RLast at the same length so UpdateSegmentBounds can refill them with subgroup
        ''' numbers. Slot 0 is not copied. A second call during one build would copy the already
        ''' converted values into the Hold arrays.
        ''' </summary>
        Private Sub BackupSegmentBounds()
            'Initialize the structures used to storing the earliest and latest
            'row for each segment
            ReDim Parameters.CalcRows.rFirstHold(Parameters.CalcRows.NumSegments)
            ReDim Parameters.CalcRows.RLastHold(Parameters.CalcRows.NumSegments)
            Dim Segment As Integer
            For Segment = 1 To Parameters.CalcRows.NumSegments
                Parameters.CalcRows.rFirstHold(Segment) = Parameters.CalcRows.rFirst(Segment)
                Parameters.CalcRows.RLastHold(Segment) = Parameters.CalcRows.RLast(Segment)
            Next Segment
            ReDim Parameters.ChartRows.rFirstHold(Parameters.ChartRows.NumSegments)
            ReDim Parameters.ChartRows.RLastHold(Parameters.ChartRows.NumSegments)
            For Segment = 1 To Parameters.ChartRows.NumSegments
                Parameters.ChartRows.rFirstHold(Segment) = Parameters.ChartRows.rFirst(Segment)
                Parameters.ChartRows.RLastHold(Segment) = Parameters.ChartRows.RLast(Segment)
            Next Segment
            ' ReDim without Preserve resets every element to its default value, and
            ' UpdateSegmentBounds reads 0 as unset.
            ReDim Parameters.CalcRows.rFirst(Parameters.CalcRows.NumSegments)
            ReDim Parameters.CalcRows.RLast(Parameters.CalcRows.NumSegments)
            ReDim Parameters.ChartRows.rFirst(Parameters.ChartRows.NumSegments)
            ReDim Parameters.ChartRows.RLast(Parameters.ChartRows.NumSegments)
        End Sub

        ''' <summary>
        ''' For the current RowIndex, every segment whose saved row range contains it widens its
        ''' bounds to include SubgroupNo. rFirst is taken from the first call that finds it unset,
        ''' and RLast only grows. Example: a segment saved as rows 10 to 25 whose rows fall in
        ''' subgroups 3 to 6 ends with rFirst 3 and RLast 6.
        ''' </summary>
        Private Sub UpdateSegmentBounds(ByVal SubgroupNo As Integer)
            Dim Segment As Integer
            For Segment = 1 To Parameters.CalcRows.NumSegments
                If RowIndex >= Parameters.CalcRows.rFirstHold(Segment) And RowIndex <= Parameters.CalcRows.RLastHold(Segment) Then
                    ' A SubgroupNo of 0 writes 0, so the segment stays unset until a later call.
                    If Parameters.CalcRows.rFirst(Segment) = 0 Then Parameters.CalcRows.rFirst(Segment) = SubgroupNo
                    If SubgroupNo > Parameters.CalcRows.RLast(Segment) Then Parameters.CalcRows.RLast(Segment) = SubgroupNo
                End If
            Next Segment
            For Segment = 1 To Parameters.ChartRows.NumSegments
                If RowIndex >= Parameters.ChartRows.rFirstHold(Segment) And RowIndex <= Parameters.ChartRows.RLastHold(Segment) Then
                    If Parameters.ChartRows.rFirst(Segment) = 0 Then Parameters.ChartRows.rFirst(Segment) = SubgroupNo
                    If SubgroupNo > Parameters.ChartRows.RLast(Segment) Then Parameters.ChartRows.RLast(Segment) = SubgroupNo
                End If
            Next Segment
        End Sub

    End Class
End Namespace
