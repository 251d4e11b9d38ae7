' Turns the rows from ChartParams.First to ChartParams.Last into a table of subgroups, with one
' table row per subgroup and one column per observation. It also restates segment boundaries as
' subgroup numbers instead of data rows. ChartParams.SubgroupType chooses what a subgroup is: a
' run of consecutive rows sharing the same subgroup text, or a fixed-size block of rows.
' ComputeSubgroupSizes walks the rows once to count subgroups into Quality and, for runs, the
' longest run into ChartParams.SubgroupSize. FillOutputTable sizes Table from those numbers and
' walks the same rows again to fill it. The class fields Pitch and IsLocked carry the current row
' and the "no subgroup started yet" state, and UpdateSegmentRows reads Pitch instead of taking the
' row as an argument.
Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder2



    '    // Calculate the number and length of each sample.

    Private Sub ComputeSubgroupSizes()

        ' In run mode TempSubSize is the length of the current run and SubgroupSize the longest
        ' run seen. In fixed mode only TempSubSize is used, as the position within the current
        ' block.
        Dim TempSubSize, SubgroupSize As Integer
        Dim GrpName, tempGrpName As Object
        Dim SubgroupValue As DataTypes.ValueType

        SubgroupValue.VarNo = ChartParams.SubgroupVar
        SubgroupValue.InternalType = FENBEFEN.Enums._InternalType.Text

        ' IsLocked stays True until the first row with non-blank subgroup text is found, and that
        ' row opens subgroup 1.
        IsLocked = True

        ' Run mode starts a new subgroup whenever the text differs from the previous non-blank
        ' text, so a value that recurs after another value forms a separate subgroup. For A, A, B,
        ' B, B, A this gives Quality 3 and SubgroupSize 3.
        If ChartParams.SubgroupType = 0 Then
            ChartParams.SubgroupSize = 0
            For Pitch = ChartParams.First To ChartParams.Last
                If FilterEngine.IsRowAllowed(Pitch) Then
                    IsEnabled = IsRowValid(Pitch)
                    If IsEnabled = True Then
                        If IsLocked = True Then
                            ' While still locked, each enabled row resets the counters, so
                            ' blank-named rows before the first named one are not counted.
                            TempSubSize = 1
                            SubgroupSize = 1

                            SubgroupValue.Row = Pitch
                            GrpName = CellWriter.ReadValue(SubgroupValue)
                            tempGrpName = CellWriter.ReadValue(SubgroupValue)

                            If GrpName <> "" Then
                                IsLocked = False
                            End If

                            Quality = 1
                        Else

                            SubgroupValue.Row = Pitch
                            GrpName = CellWriter.ReadValue(SubgroupValue)
                            ' A row with blank subgroup text is skipped without ending the current
                            ' run or changing tempGrpName.
                            If GrpName <> "" Then
                                If GrpName = tempGrpName Then
                                    TempSubSize += 1
                                    If TempSubSize > SubgroupSize Then SubgroupSize = TempSubSize
                                Else
                                    TempSubSize = 1
                                    Quality += 1
                                End If
                                tempGrpName = GrpName
                            End If
                        End If
                    End If
                End If
            Next Pitch
            ChartParams.SubgroupSize = SubgroupSize
        Else
            ' Fixed mode sets Quality to the enabled row count divided by
            ' ChartParams.SubgroupSize, rounded up, and never below 1. With 7 rows and size 3,
            ' TempSubSize wraps back to 1 at rows 4 and 7, giving Quality 3.
            TempSubSize = 0
            Quality = 1
            For Pitch = ChartParams.First To ChartParams.Last
                If FilterEngine.IsRowAllowed(Pitch) Then
                    IsEnabled = IsRowValid(Pitch)
                    If IsEnabled = True Then
                        TempSubSize += 1
                        If TempSubSize > ChartParams.SubgroupSize Then
                            TempSubSize = 1
                            Quality += 1
                        End If
                    End If
                End If
            Next Pitch
        End If

    End Sub

    Private Sub FillOutputTable()

        Dim GroupName, tempGrpName As Object
        Dim SubgroupValue As DataTypes.ValueType
        Dim SubgroupResponse As DataTypes.ValueType
        Dim LabelValue As DataTypes.ValueType
        Dim PointLabelValue As DataTypes.ValueType
        Dim Grp As Integer, Var As Integer, j As Integer

        ' Table is used from index 1 in both dimensions: first by subgroup, then by observation.
        ' Column SubgroupSize+1 holds the subgroup's label and SubgroupSize+2 its point label.
        ' When both label variables are set, the second ReDim replaces the first, so both columns
        ' exist. The sizes come from Quality and ChartParams.SubgroupSize, so this walk must
        ' produce no more subgroups or observations than ComputeSubgroupSizes counted.
        If ChartParams.LabelVar > 0 Then
            ReDim Table(Quality, ChartParams.SubgroupSize + 1)
            LabelValue.VarNo = ChartParams.LabelVar
            LabelValue.InternalType = FENBEFEN.Enums._InternalType.Text
        End If

        If ChartParams.PointLabelVar > 0 Then
            ReDim Table(Quality, ChartParams.SubgroupSize + 2)
            PointLabelValue.VarNo = ChartParams.PointLabelVar
            PointLabelValue.InternalType = FENBEFEN.Enums._InternalType.Text
        End If

        If ChartParams.LabelVar <= 0 And ChartParams.PointLabelVar <= 0 Then
            ReDim Table(Quality, ChartParams.SubgroupSize)
        End If

        SubgroupResponse.VarNo = ChartParams.RespVar
        SubgroupResponse.InternalType = FENBEFEN.Enums._InternalType.Numeric

        SubgroupValue.VarNo = ChartParams.SubgroupVar
        SubgroupValue.InternalType = FENBEFEN.Enums._InternalType.Text

        ' SaveSegmentHolds must run before any UpdateSegmentRows call. It keeps the original row
        ' ranges and zeroes rFirst and RLast, which UpdateSegmentRows treats as unset.
        IsLocked = True

        'set the sub segment variables
        SaveSegmentHolds()


        Version = 0


        ' Run mode groups rows exactly as ComputeSubgroupSizes does, and each subgroup's labels
        ' are read from its first row.
        If ChartParams.SubgroupType = 0 Then
            For Pitch = ChartParams.First To ChartParams.Last
                If FilterEngine.IsRowAllowed(Pitch) Then
                    IsEnabled = IsRowValid(Pitch)
                    If IsEnabled = True Then
                        If IsLocked = True Then
                            SubgroupValue.Row = Pitch
                            SubgroupResponse.Row = Pitch
                            GroupName = CellWriter.ReadValue(SubgroupValue)
                            tempGrpName = CellWriter.ReadValue(SubgroupValue)
                            If GroupName <> "" Then
                                IsLocked = False
                                Grp = 1
                                Var = 1

                                Table(Grp, Var) = CellWriter.ReadValue(SubgroupResponse)
                                UpdateSegmentRows(Grp)

                                If ChartParams.LabelVar > 0 Then
                                    LabelValue.Row = Pitch
                                    Table(Grp, ChartParams.SubgroupSize + 1) = CellWriter.ReadValue(LabelValue)
                                End If

                                If ChartParams.PointLabelVar > 0 Then
                                    PointLabelValue.Row = Pitch
                                    Table(Grp, ChartParams.SubgroupSize + 2) = CellWriter.ReadValue(PointLabelValue)

                                End If

                            End If

                        Else
                            SubgroupValue.Row = Pitch
                            SubgroupResponse.Row = Pitch
                            GroupName = CellWriter.ReadValue(SubgroupValue)
                            If GroupName <> "" Then
                                If GroupName = tempGrpName Then
                                    Var += 1
                                    Table(Grp, Var) = CellWriter.ReadValue(SubgroupResponse)
                                    UpdateSegmentRows(Grp)
                                Else
                                    'this part handels adding blanks to groups that have missing observations

                                    If Var < ChartParams.SubgroupSize Then
                                        'insert blanks here to fill the open slots
                                        For j = Var + 1 To ChartParams.SubgroupSize
                                            ' -1.7E+308 fills the unused slots of a subgroup
                                            ' shorter than SubgroupSize, standing for blanks. For
                                            ' example, with SubgroupSize 3 and a run of one row,
                                            ' slots 2 and 3 get this value before the next
                                            ' subgroup opens.
                                            Table(Grp, j) = -1.7E+308
                                        Next j
                                        Var = 1
                                        Grp += 1
                                        Table(Grp, Var) = CellWriter.ReadValue(SubgroupResponse)
                                        UpdateSegmentRows(Grp)
                                    Else
                                        Var = 1
                                        Grp += 1
                                        Table(Grp, Var) = CellWriter.ReadValue(SubgroupResponse)
                                        UpdateSegmentRows(Grp)

                                    End If

                                    If ChartParams.LabelVar > 0 Then
                                        'store label information here
                                        LabelValue.Row = Pitch
                                        Table(Grp, ChartParams.SubgroupSize + 1) = CellWriter.ReadValue(LabelValue)
                                    End If

                                    If ChartParams.PointLabelVar > 0 Then
                                        'store label information here
                                        PointLabelValue.Row = Pitch
                                        Table(Grp, ChartParams.SubgroupSize + 2) = CellWriter.ReadValue(PointLabelValue)

                                    End If

                                End If
                                tempGrpName = GroupName
                            Else
                                ' Rows with blank subgroup text are still assigned to the current
                                ' subgroup so segment boundaries falling on them stay covered. The
                                ' same holds for rows the filter rejects, but not for enabled rows
                                ' that fail IsRowValid.
                                UpdateSegmentRows(Grp)
                            End If
                        End If
                    End If
                Else
                    UpdateSegmentRows(Grp)
                End If
            Next Pitch


        Else

            ' In fixed mode Var is the slot within the current block, and once it passes
            ' SubgroupSize the row opens a new subgroup at slot 1. With size 3, rows 1 to 3 fill
            ' subgroup 1, rows 4 to 6 subgroup 2, and row 7 subgroup 3.
            Grp = 1
            Var = 0
            For Pitch = ChartParams.First To ChartParams.Last
                If FilterEngine.IsRowAllowed(Pitch) Then
                    IsEnabled = IsRowValid(Pitch)
                    If IsEnabled = True Then
                        Var += 1
                        'add label information here

                        If Grp = 1 And Var = 1 Then
                            If ChartParams.LabelVar > 0 Then
                                LabelValue.Row = Pitch
                                Table(Grp, ChartParams.SubgroupSize + 1) = CellWriter.ReadValue(LabelValue)
                            End If

                            If ChartParams.PointLabelVar > 0 Then
                                PointLabelValue.Row = Pitch
                                Table(Grp, ChartParams.SubgroupSize + 2) = CellWriter.ReadValue(PointLabelValue)
                            End If
                        End If


                        If Var > ChartParams.SubgroupSize Then
                            Grp += 1
                            Var = 1
                            'add label information here
                            If ChartParams.LabelVar > 0 Then
                                'Add additional group information here for the labels
                                LabelValue.Row = Pitch
                                Table(Grp, ChartParams.SubgroupSize + 1) = CellWriter.ReadValue(LabelValue)

                            End If

                            If ChartParams.PointLabelVar > 0 Then
                                PointLabelValue.Row = Pitch
                                Table(Grp, ChartParams.SubgroupSize + 2) = CellWriter.ReadValue(PointLabelValue)

                            End If
                        End If


                        SubgroupResponse.Row = Pitch
                        Table(Grp, Var) = CellWriter.ReadValue(SubgroupResponse)
                        UpdateSegmentRows(Grp)
                    End If
                Else
                    UpdateSegmentRows(Grp)
                End If
            Next Pitch

            'this part handels adding blanks to groups that have missing observations

            If Var < ChartParams.SubgroupSize Then
                'insert blanks here to fill the open slots
                For j = Var + 1 To ChartParams.SubgroupSize
                    ' After the loop only the last block can be short. With 7 rows and size 3, its
                    ' slots 2 and 3 are filled here.
                    Table(Grp, j) = -1.7E+308
                    ' Pitch here holds the value the For loop left, one past ChartParams.Last.
                    UpdateSegmentRows(Grp)
                Next j
            End If
        End If

    End Sub

    Private Sub SaveSegmentHolds()

        ' Copies each segment's original first and last data rows into the Hold arrays. It then
        ' ReDims rFirst and RLast, which without Preserve resets every entry to 0. Segments run
        ' from 1 to NumSegments, and index 0 is not used.
        ReDim ChartParams.CalcRows.rFirstHold(ChartParams.CalcRows.NumSegments)
        ReDim ChartParams.CalcRows.RLastHold(ChartParams.CalcRows.NumSegments)

        For i As Integer = 1 To ChartParams.CalcRows.NumSegments
            ChartParams.CalcRows.rFirstHold(i) = ChartParams.CalcRows.rFirst(i)
            ChartParams.CalcRows.RLastHold(i) = ChartParams.CalcRows.RLast(i)
        Next i

        ReDim ChartParams.ChartRows.rFirstHold(ChartParams.ChartRows.NumSegments)
        ReDim ChartParams.ChartRows.RLastHold(ChartParams.ChartRows.NumSegments)


        For i As Integer = 1 To ChartParams.ChartRows.NumSegments
            ChartParams.ChartRows.rFirstHold(i) = ChartParams.ChartRows.rFirst(i)
            ChartParams.ChartRows.RLastHold(i) = ChartParams.ChartRows.RLast(i)
        Next i

        ReDim ChartParams.CalcRows.rFirst(ChartParams.CalcRows.NumSegments)
        ReDim ChartParams.CalcRows.RLast(ChartParams.CalcRows.NumSegments)

        ReDim ChartParams.ChartRows.rFirst(ChartParams.ChartRows.NumSegments)
        ReDim ChartParams.ChartRows.RLast(ChartParams.ChartRows.NumSegments)

    End Sub


    Private Sub UpdateSegmentRows(ByVal grp As Integer)

        ' For each CalcRows and ChartRows segment whose held row range contains Pitch, rFirst
        ' takes the first subgroup number reported and RLast the largest. Rows arrive in ascending
        ' order, so take a segment covering rows 10 to 20, where rows 10 to 14 fall in subgroup 2
        ' and rows 15 to 20 in subgroup 3: it ends with rFirst 2 and RLast 3.
        For k As Integer = 1 To ChartParams.CalcRows.NumSegments
            If Pitch >= ChartParams.CalcRows.rFirstHold(k) And Pitch <= ChartParams.CalcRows.RLastHold(k) Then
                ' 0 marks an unset start, so a call with grp 0, made before the first subgroup
                ' opens, leaves it open for a later call.
                If ChartParams.CalcRows.rFirst(k) = 0 Then ChartParams.CalcRows.rFirst(k) = grp
                If grp > ChartParams.CalcRows.RLast(k) Then ChartParams.CalcRows.RLast(k) = grp
            End If
        Next k

        For k As Integer = 1 To ChartParams.ChartRows.NumSegments
            If Pitch >= ChartParams.ChartRows.rFirstHold(k) And Pitch <= ChartParams.ChartRows.RLastHold(k) Then
                If ChartParams.ChartRows.rFirst(k) = 0 Then ChartParams.ChartRows.rFirst(k) = grp
                If grp > ChartParams.ChartRows.RLast(k) Then ChartParams.ChartRows.RLast(k) = grp
            End If
        Next k
    End Sub


End Class
End Namespace
