' Runs a coordinate-wise pattern search over the first OffsetEnd entries of LowerBounds2, starting
' from the values in UpperBounds2. ParseCodeTable first scans SeriesNames into BinIndices, and
' RunPatternSearch copies the slots picked by PageIndices into RankValues, which decides which
' coordinates EvaluateStep may move. EvaluateStep probes each coordinate by +BinWidth and then,
' through TryAcceptCandidate, by -BinWidth. A probe is kept only when PanY, read after
' RecordRestart, drops below ZoomFactor. RecordRestart calls ComputeSum and counts evaluations in
' BinOffset, which Damping caps.
Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder


    ''' <summary>
    ''' Walks the 21 pairs with Justification &lt;= Orientation up to 6, numbering them by Anchor in
    ''' the order (1,1),(1,2)..(1,6),(2,2)...; pairs with an index above OffsetEnd keep a zero slot.
    ''' For each pair only the first SeriesNames entry with a zero ZoneIndices value is used.
    ''' </summary>
    Private Sub ParseCodeTable()
        Anchor = 0
        ReDim BinIndices(21)
        For Justification = 1 To 6
            For Orientation = Justification To 6
                Anchor += 1
                If Justification <= OffsetEnd And Orientation <= OffsetEnd Then
                    DescriptionText = Chr(48 + Justification)
                    UnitLabel = Chr(48 + Orientation)
                    If Justification = Orientation Then
                        For Bank = 1 To SortMode
                            If ZoneIndices(Bank) = 0 Then
                                ' For a diagonal pair the slot takes the digit in the second
                                ' character of the first entry whose first character is the index
                                ' digit and whose third character equals the StringTable entry.
                                If Mid(SeriesNames(Bank), 1, 1) = DescriptionText And Mid(SeriesNames(Bank), 3, 1) = StringTable.GetString(5586) Then
                                    BinIndices(Anchor) = Val(Mid(SeriesNames(Bank), 2, 1))
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        For Bank = 1 To SortMode
                            If ZoneIndices(Bank) = 0 Then
                                If Mid(SeriesNames(Bank), 1, 1) = DescriptionText And Mid(SeriesNames(Bank), 3, 1) = UnitLabel Then
                                    SplitCount = Val(Mid(SeriesNames(Bank), 2, 1))
                                    IndexStart = Val(Mid(SeriesNames(Bank), 4, 1))
                                    ' The slots reached through PageIndices are only ever raised,
                                    ' so they keep the largest digit seen for that index across
                                    ' all its pairs.
                                    If BinIndices(PageIndices(Justification)) < SplitCount Then
                                        BinIndices(PageIndices(Justification)) = SplitCount
                                    End If
                                    If BinIndices(PageIndices(Orientation)) < IndexStart Then
                                        BinIndices(PageIndices(Orientation)) = IndexStart
                                    End If
                                    ' Digits 1 to 3 map to Seed 1 to 9, e.g. SplitCount 2 and
                                    ' IndexStart 3 give MergeMode 23 and Seed 7; any other pair
                                    ' gives 0 and leaves the slot unchanged.
                                    MergeMode = 10 * SplitCount + IndexStart
                                    Select Case MergeMode
                                        Case 11
                                            Seed = 1
                                        Case 12
                                            Seed = 2
                                        Case 21
                                            Seed = 3
                                        Case 22
                                            Seed = 4
                                        Case 13
                                            Seed = 5
                                        Case 31
                                            Seed = 6
                                        Case 23
                                            Seed = 7
                                        Case 32
                                            Seed = 8
                                        Case 33
                                            Seed = 9
                                        Case Else
                                            Seed = 0
                                    End Select
                                    If Seed > 0 Then
                                        ' Seed is appended as a decimal digit, so a slot holding 0
                                        ' becomes 7.
                                        BinIndices(Anchor) = BinIndices(Anchor) * 10 + Seed
                                    End If
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        Next
        ProgressReporter.DoEvents()

    End Sub


    Private Sub RunPatternSearch()


        ' When Description is 2 no search runs and LowerBounds2 is left untouched.
        If Description = 2 Then Exit Sub

        ParseCodeTable()

        ReDim RankValues(OffsetEnd)
        For Bank = 1 To OffsetEnd
            RankValues(Bank) = BinIndices(PageIndices(Bank))
        Next Bank

        ReDim LowerBounds2(OffsetEnd)
        ReDim MinimaValues(OffsetEnd)
        ' Gamma is NormalizedValues(0) plus the dot product of the UpperBounds2 entries after
        ' OffsetEnd with NormalizedValues(1..Depth).
        Gamma = NormalizedValues(0)
        If Depth > 0 Then
            For Bank = 1 To Depth
                Gamma = Gamma + UpperBounds2(OffsetEnd + Bank) * NormalizedValues(Bank)
            Next
        End If
        For Bank = 1 To OffsetEnd
            LowerBounds2(Bank) = UpperBounds2(Bank)
        Next
        BinOffset = 0
        BinWidth = 1
        ' ClipMax shrinks the step tenfold on each failure; ClipMin is the offset used to test
        ' whether a step is too small to change a value.
        ClipMax = 0.1
        ClipMin = 10.0#
        For Rank = 1 To OffsetEnd
            MinimaValues(Rank) = LowerBounds2(Rank)
        Next

        RecordRestart()
        ProgressReporter.DoEvents()
        PanX = PanY
        ZoomFactor = PanY
        Iterations = 0
        SampleEnd = 0
        Do
            EvaluateStep()
            ProgressReporter.DoEvents()
            ' Every coordinate either skipped or with both steps negligible gives 2 * OffsetEnd;
            ' otherwise the pass failed if ZoomFactor did not fall below PanX, the value at the
            ' pass's start.
            If ChannelIndex = OffsetEnd + OffsetEnd Or ZoomFactor >= PanX Then
                SampleStart = 0
                For Rank = 1 To OffsetEnd
                    If LowerBounds2(Rank) <> MinimaValues(Rank) Then
                        SampleStart = 1
                        Exit For
                    End If
                Next
                ' A failed pass away from the base point first returns to the base; only a failed
                ' pass at the base shrinks BinWidth, and the run stops once steps no longer change
                ' any coordinate.
                If SampleStart = 1 Then
                    For Rank = 1 To OffsetEnd
                        LowerBounds2(Rank) = MinimaValues(Rank)
                    Next
                Else
                    BinWidth = BinWidth * ClipMax
                    If ChannelIndex >= OffsetEnd + OffsetEnd Then
                        Iterations = 1
                    End If
                End If
            Else
                PanX = ZoomFactor
                For Rank = 1 To OffsetEnd
                    ' Pattern move: each coordinate jumps to twice the new point minus the old
                    ' base, e.g. base 1.0 and point 1.5 give 2.0, and 1.5 becomes the new base.
                    ScaleX = LowerBounds2(Rank) + LowerBounds2(Rank) - MinimaValues(Rank)
                    MinimaValues(Rank) = LowerBounds2(Rank)
                    LowerBounds2(Rank) = ScaleX
                Next
            End If
            SampleEnd = SampleEnd + 1
            If SampleEnd = 5 Then SampleEnd = 0
        Loop Until Iterations = 1 Or BinOffset > Damping
        ComputeSum()

    End Sub

    Private Sub EvaluateStep()
        ChannelIndex = 0
        For Rank = 1 To OffsetEnd
            ' And binds tighter than Or, so a coordinate is skipped when its rank is 0, is 1 with
            ' Mass, or exceeds 2 with BlockSize; a skip counts as two failed directions.
            If RankValues(Rank) = 0 Or RankValues(Rank) = 1 And Mass Or RankValues(Rank) > 2 And BlockSize Then
                ChannelIndex = ChannelIndex + 2
            Else
                ScaleX = LowerBounds2(Rank)
                LowerBounds2(Rank) = ScaleX + BinWidth
                ' If adding the step leaves the value unchanged even after adding 10, the probe
                ' counts as failed without an evaluation.
                If LowerBounds2(Rank) + ClipMin = ScaleX + ClipMin Then
                    ChannelIndex = ChannelIndex + 1
                    TryAcceptCandidate()
                Else
                    RecordRestart()
                    If PanY < ZoomFactor Then
                        ZoomFactor = PanY
                    Else
                        TryAcceptCandidate()
                    End If
                End If

            End If
        Next
    End Sub

    Private Sub TryAcceptCandidate()
        ' Coordinate falls back to its value before the probe unless the downward step lowers
        ' PanY.
        LowerBounds2(Rank) = ScaleX - BinWidth
        If LowerBounds2(Rank) + ClipMin = ScaleX + ClipMin Then
            ChannelIndex = ChannelIndex + 1
            LowerBounds2(Rank) = ScaleX
        Else
            RecordRestart()
            If PanY < ZoomFactor Then
                ZoomFactor = PanY

            Else
                LowerBounds2(Rank) = ScaleX

            End If
        End If
    End Sub

    Private Sub RecordRestart()
        ComputeSum()
        BinOffset = BinOffset + 1
    End Sub


End Class
End Namespace
