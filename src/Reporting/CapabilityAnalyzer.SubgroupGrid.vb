' Builds the grid of subgroups used by the capability analysis. It takes the rows from First to
' Last that pass both the filter and the inclusion check, and splits them either by runs of equal
' values in the subgroup variable or by a fixed count. ComputeSubgroupSizes must run first,
' because it sets Records and SubgroupSize, and BuildGrid uses those to size Grid before filling
' it with response values and optional labels. While filling, BuildGrid converts each segment's
' row range into a range of subgroup indices: HoldSegmentRows saves and clears the bounds, and
' RecordRowSegment widens them as rows are placed. The shared fields Seed, IsValid and IsLocked
' carry the loop state between these methods.
Namespace Reporting
Partial Friend NotInheritable Class CapabilityAnalyzer
    ''' <summary>
    ''' Walks the rows once without storing anything, to find how many subgroups there are and how
    ''' many slots the widest one needs.
    ''' </summary>
    Private Sub ComputeSubgroupSizes()

        ' Counts subgroups and calculates subgroup size
        ' Stores calculated subgroup size in _chartParams.SubgroupSize
        ' Stores subgroup count in Records

        Dim runCount As Integer
        Dim groupValue As Object
        Dim maxRun As Integer
        Dim previousValue As Object

        Dim groupCell As New DataTypes.ValueType

        groupCell.VarNo = _chartParams.SubgroupVar
        groupCell.InternalType = FENBEFEN.Enums._InternalType.Text
        ' IsValid works as a flag meaning the first usable row has not been seen yet. It stays
        ' True until an included row has a non-blank subgroup value, so leading rows with blank
        ' values are skipped and the next row sets the counters up again.
        IsValid = True
        ' SubgroupType 0 means subgroups are runs of consecutive equal values; any other value
        ' keeps the preset SubgroupSize and only counts the subgroups.
        If _chartParams.SubgroupType = 0 Then
            _chartParams.SubgroupSize = 0
            For Seed = _chartParams.First To _chartParams.Last
                If FilterEngine.IsRowAllowed(Seed) Then
                    IsLocked = IsRowIncluded(Seed)
                    If IsLocked = True Then
                        If IsValid = True Then
                            runCount = 1
                            maxRun = 1
                            groupCell.Row = Seed
                            groupValue = CellWriter.ReadValue(groupCell)
                            previousValue = CellWriter.ReadValue(groupCell)
                            If groupValue <> "" Then
                                IsValid = False
                            End If
                            Records = 1
                        Else
                            ' We're past the first variable
                            groupCell.Row = Seed
                            groupValue = CellWriter.ReadValue(groupCell)
                            ' Blank subgroup values are skipped without ending the run, because
                            ' previousValue is left unchanged, so A, blank, A counts as one run of
                            ' two.
                            If groupValue <> "" Then
                                ' not missing..
                                If groupValue = previousValue Then
                                    runCount = runCount + 1
                                    If runCount > maxRun Then maxRun = runCount
                                Else
                                    runCount = 1
                                    ' A change of value always starts a new subgroup, even if that
                                    ' value appeared earlier: A, A, B, B, B, A gives Records 3 and
                                    ' maxRun 3.
                                    Records = Records + 1
                                End If
                                previousValue = groupValue

                            End If
                        End If
                    End If ' inrange
                End If ' row allowed
            Next
            ' The subgroup size is the longest run, so Grid gets one column per slot of the
            ' longest subgroup, and shorter subgroups are padded in BuildGrid.
            _chartParams.SubgroupSize = maxRun
        Else
            ' fixed subgroup size
            runCount = 0
            ' Records starts at 1 here even when no row is included, so Grid always has at least
            ' one subgroup row.
            Records = 1
            For Seed = _chartParams.First To _chartParams.Last
                If FilterEngine.IsRowAllowed(Seed) Then
                    IsLocked = IsRowIncluded(Seed)
                    If IsLocked = True Then
                        runCount = runCount + 1
                        ' Worked example: with SubgroupSize 3 and seven included rows, the counts
                        ' go 1, 2, 3; the fourth row resets to 1 (Records 2) and the seventh
                        ' resets again (Records 3). That is 7 divided by 3, rounded up.
                        If runCount > _chartParams.SubgroupSize Then
                            runCount = 1
                            Records = Records + 1
                        End If
                    End If ' auto in range
                End If ' row allowed
            Next
        End If ' subgroup type
    End Sub
    ''' <summary>
    ''' Depends on ComputeSubgroupSizes having run with the same filter and inclusion state. This
    ''' walk must produce no more than Records subgroups and never put more than SubgroupSize values
    ''' in one, or the Grid indices go out of range.
    ''' </summary>
    Private Sub BuildGrid()
        Dim fillIndex As Integer
        Dim groupValue As Object
        Dim groupIndex As Integer
        Dim itemIndex As Integer
        Dim responseCell As New DataTypes.ValueType
        Dim labelCell As New DataTypes.ValueType
        Dim pointLabelCell As New DataTypes.ValueType

        '   Store group data to Grid (array of values rows groups)
        If _chartParams.LabelVar > 0 Then
            ' Each ReDim discards earlier contents. When both label variables are set, the second
            ' ReDim replaces this one, and the label sits at column SubgroupSize + 1 and the point
            ' label at SubgroupSize + 2. Index 0 in either dimension is never written; subgroups
            ' and slots start at 1.
            ReDim Grid(Records, _chartParams.SubgroupSize + 1)
            labelCell.VarNo = _chartParams.LabelVar
            labelCell.InternalType = FENBEFEN.Enums._InternalType.Text
        End If
        If _chartParams.PointLabelVar > 0 Then
            ReDim Grid(Records, _chartParams.SubgroupSize + 2)
            pointLabelCell.VarNo = _chartParams.PointLabelVar
            pointLabelCell.InternalType = FENBEFEN.Enums._InternalType.Text
        End If
        If _chartParams.LabelVar <= 0 And _chartParams.PointLabelVar <= 0 Then
            ReDim Grid(Records, _chartParams.SubgroupSize)
        End If

        responseCell.VarNo = _chartParams.RespVar ' storing Resp in col 1
        responseCell.InternalType = FENBEFEN.Enums._InternalType.Numeric
        Dim previousValue As Object

        Dim groupCell As New DataTypes.ValueType
        groupCell.VarNo = _chartParams.SubgroupVar
        groupCell.InternalType = FENBEFEN.Enums._InternalType.Text
        IsValid = True
        ' Must run before any RecordRowSegment call. It keeps the row-number bounds in the Hold
        ' arrays and zeroes the live bounds so they can be rebuilt as subgroup indices.
        HoldSegmentRows()
        Quantity = 0
        If _chartParams.SubgroupType = 0 Then
            For Seed = _chartParams.First To _chartParams.Last
                If FilterEngine.IsRowAllowed(Seed) Then
                    ' first row to be calculated.
                    IsLocked = IsRowIncluded(Seed)
                    If IsLocked = True Then
                        ' Same first-row logic as in ComputeSubgroupSizes: included rows with
                        ' blank group values before the first non-blank one store nothing and
                        ' leave the segment bounds untouched.
                        If IsValid = True Then
                            groupCell.Row = Seed
                            responseCell.Row = Seed
                            groupValue = CellWriter.ReadValue(groupCell)
                            previousValue = CellWriter.ReadValue(groupCell)
                            If groupValue <> "" Then
                                IsValid = False
                                groupIndex = 1
                                itemIndex = 1
                                Grid(groupIndex, itemIndex) = CellWriter.ReadValue(responseCell) ' store calculated data
                                RecordRowSegment(groupIndex)
                                If _chartParams.LabelVar > 0 Then
                                    labelCell.Row = Seed
                                    Grid(groupIndex, _chartParams.SubgroupSize + 1) = CellWriter.ReadValue(labelCell)
                                End If
                                If _chartParams.PointLabelVar > 0 Then
                                    pointLabelCell.Row = Seed
                                    Grid(groupIndex, _chartParams.SubgroupSize + 2) = CellWriter.ReadValue(pointLabelCell)
                                End If
                            End If  ' groupValue <> ""
                        Else
                            groupCell.Row = Seed
                            responseCell.Row = Seed
                            groupValue = CellWriter.ReadValue(groupCell)
                            If groupValue <> "" Then
                                If groupValue = previousValue Then
                                    itemIndex = itemIndex + 1
                                    Grid(groupIndex, itemIndex) = CellWriter.ReadValue(responseCell) ' store calculated data
                                    RecordRowSegment(groupIndex)
                                Else ' new sg
                                    ' Worked example: with SubgroupSize 3 and values A, A, B,
                                    ' itemIndex is 2 when B arrives. Slot 3 of subgroup 1 gets
                                    ' -1.7E+308 as padding, then B goes into slot 1 of subgroup 2.
                                    If itemIndex < _chartParams.SubgroupSize Then ' fill out short sg
                                        For fillIndex = itemIndex + 1 To _chartParams.SubgroupSize
                                            Grid(groupIndex, fillIndex) = -1.7E+308
                                        Next
                                        itemIndex = 1
                                        groupIndex = groupIndex + 1
                                        Grid(groupIndex, itemIndex) = CellWriter.ReadValue(responseCell) ' store calculated data
                                        RecordRowSegment(groupIndex)
                                    Else ' full sg
                                        itemIndex = 1
                                        groupIndex = groupIndex + 1
                                        Grid(groupIndex, itemIndex) = CellWriter.ReadValue(responseCell) ' store calculated data
                                        RecordRowSegment(groupIndex)
                                    End If
                                    ' Label columns are written only when a subgroup starts, so
                                    ' each subgroup's labels come from its first row.
                                    If _chartParams.LabelVar > 0 Then
                                        labelCell.Row = Seed
                                        Grid(groupIndex, _chartParams.SubgroupSize + 1) = CellWriter.ReadValue(labelCell)
                                    End If
                                    If _chartParams.PointLabelVar > 0 Then
                                        pointLabelCell.Row = Seed
                                        Grid(groupIndex, _chartParams.SubgroupSize + 2) = CellWriter.ReadValue(pointLabelCell)
                                    End If
                                End If ' groupValue = previousValue
                                previousValue = groupValue ' new grouping var value

                            Else  ' groupValue = ""
                                ' Rows with a blank subgroup value store no data but still count
                                ' toward the current subgroup's segment range.
                                RecordRowSegment(groupIndex)
                            End If

                        End If
                    End If ' auto range
                Else ' if any label var is ""
                    ' Rows rejected by the filter are also mapped to the current subgroup index.
                    ' Before the first subgroup that index is 0, which leaves rFirst at its unset
                    ' value of 0.
                    RecordRowSegment(groupIndex)
                End If ' row allowed
            Next
        Else ' fixed subgroup size
            groupIndex = 1
            itemIndex = 0
            For Seed = _chartParams.First To _chartParams.Last
                If FilterEngine.IsRowAllowed(Seed) Then
                    ' first row to be calculated.
                    IsLocked = IsRowIncluded(Seed)
                    If IsLocked = True Then
                        itemIndex = itemIndex + 1
                        ' The first subgroup is never reached by the overflow branch below, so its
                        ' labels are written here from the first included row.
                        If groupIndex = 1 And itemIndex = 1 Then ' first in group 
                            If _chartParams.LabelVar > 0 Then
                                labelCell.Row = Seed
                                Grid(groupIndex, _chartParams.SubgroupSize + 1) = CellWriter.ReadValue(labelCell)
                            End If
                            If _chartParams.PointLabelVar > 0 Then
                                pointLabelCell.Row = Seed
                                Grid(groupIndex, _chartParams.SubgroupSize + 2) = CellWriter.ReadValue(pointLabelCell)
                            End If
                        End If
                        ' Worked example: with SubgroupSize 4, ten included rows fill subgroups 1
                        ' and 2 completely and slots 1 to 2 of subgroup 3.
                        If itemIndex > _chartParams.SubgroupSize Then
                            groupIndex = groupIndex + 1
                            itemIndex = 1
                            If _chartParams.LabelVar > 0 Then
                                labelCell.Row = Seed
                                Grid(groupIndex, _chartParams.SubgroupSize + 1) = CellWriter.ReadValue(labelCell)
                            End If
                            If _chartParams.PointLabelVar > 0 Then
                                pointLabelCell.Row = Seed
                                Grid(groupIndex, _chartParams.SubgroupSize + 2) = CellWriter.ReadValue(pointLabelCell)
                            End If
                        End If

                        responseCell.Row = Seed
                        Grid(groupIndex, itemIndex) = CellWriter.ReadValue(responseCell) ' store calculated data

                        RecordRowSegment(groupIndex)
                    End If ' auto in range
                Else ' if any label var is ""
                    RecordRowSegment(groupIndex)
                End If ' row allowed
            Next
            ' fill out short sg
            If itemIndex < _chartParams.SubgroupSize Then
                ' Only the last subgroup can be short in fixed mode, so only it is padded with
                ' -1.7E+308. With no included rows at all, every slot of subgroup 1 is padded.
                For fillIndex = itemIndex + 1 To _chartParams.SubgroupSize
                    Grid(groupIndex, fillIndex) = -1.7E+308
                    ' After the For loop Seed holds Last + 1, so these calls update only segments
                    ' whose held row range contains that row.
                    RecordRowSegment(groupIndex)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps a copy of the calculation and chart segment bounds, then clears the live bounds so
    ''' RecordRowSegment can refill them with subgroup indices.
    ''' </summary>
    Private Sub HoldSegmentRows()
        Dim segment As Integer
        ' Segments are numbered from 1, so each array gets NumSegments + 1 entries and index 0
        ' goes unused.
        ReDim _chartParams.CalcRows.rFirstHold(_chartParams.CalcRows.NumSegments)
        ReDim _chartParams.CalcRows.RLastHold(_chartParams.CalcRows.NumSegments)
        For segment = 1 To _chartParams.CalcRows.NumSegments
            _chartParams.CalcRows.rFirstHold(segment) = _chartParams.CalcRows.rFirst(segment)
            _chartParams.CalcRows.RLastHold(segment) = _chartParams.CalcRows.RLast(segment)
        Next
        ReDim _chartParams.ChartRows.rFirstHold(_chartParams.ChartRows.NumSegments)
        ReDim _chartParams.ChartRows.RLastHold(_chartParams.ChartRows.NumSegments)
        For segment = 1 To _chartParams.ChartRows.NumSegments
            _chartParams.ChartRows.rFirstHold(segment) = _chartParams.ChartRows.rFirst(segment)
            _chartParams.ChartRows.RLastHold(segment) = _chartParams.ChartRows.RLast(segment)
        Next

        ' ReDim without Preserve fills with zeros, and a 0 in rFirst is the marker
        ' RecordRowSegment checks to mean that no subgroup has been recorded for the segment yet.
        ReDim _chartParams.CalcRows.rFirst(_chartParams.CalcRows.NumSegments)
        ReDim _chartParams.CalcRows.RLast(_chartParams.CalcRows.NumSegments)
        ReDim _chartParams.ChartRows.rFirst(_chartParams.ChartRows.NumSegments)
        ReDim _chartParams.ChartRows.RLast(_chartParams.ChartRows.NumSegments)
    End Sub

    ''' <summary>
    ''' Maps the current row, read from the shared Seed field rather than a parameter, to groupIndex
    ''' for every segment whose held row range contains it. rFirst keeps the first index recorded
    ''' and RLast the largest. Example: a segment held as rows 10 to 25, with row 10 in subgroup 3
    ''' and row 25 in subgroup 7, ends up as 3 to 7. Ranges may overlap, so one row can update
    ''' several segments.
    ''' </summary>
    Private Sub RecordRowSegment(ByVal groupIndex As Integer)
        Dim segment As Integer
        For segment = 1 To _chartParams.CalcRows.NumSegments
            If Seed >= _chartParams.CalcRows.rFirstHold(segment) And Seed <= _chartParams.CalcRows.RLastHold(segment) Then
                If _chartParams.CalcRows.rFirst(segment) = 0 Then
                    _chartParams.CalcRows.rFirst(segment) = groupIndex
                End If
                If groupIndex > _chartParams.CalcRows.RLast(segment) Then
                    _chartParams.CalcRows.RLast(segment) = groupIndex
                End If
            End If
        Next
        ' Chart-row segments are mapped the same way but kept separate from calculation-row
        ' segments, since the two sets of bounds can differ.
        For segment = 1 To _chartParams.ChartRows.NumSegments
            If Seed >= _chartParams.ChartRows.rFirstHold(segment) And Seed <= _chartParams.ChartRows.RLastHold(segment) Then
                If _chartParams.ChartRows.rFirst(segment) = 0 Then
                    _chartParams.ChartRows.rFirst(segment) = groupIndex
                End If
                If groupIndex > _chartParams.ChartRows.RLast(segment) Then
                    _chartParams.ChartRows.RLast(segment) = groupIndex
                End If
            End If
        Next
    End Sub

End Class
End Namespace
