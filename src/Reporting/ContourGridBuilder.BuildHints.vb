' Builds the ordered list of term names in SeriesNames, then checks each two-index name against
' GridValues and counts in ZoneIndices how often each listed name is derived from another. Names
' come in a fixed order: Depth channel names, then single-index names by rising degree, then
' two-index names grouped by degree pair from (1,1) up to (3,3). Work passes through class fields:
' SourceName is set before each parameterless ContainsLabel call and EndIndex is read after it,
' while LayerIndex and DepthCount are read after each MapSectionIndex call. Depth, OffsetEnd,
' VoxelCounts and GridValues must be filled first. On success GridValues is cleared; a failed
' check leaves a message in OffsetStart and returns early with GridValues untouched.
Namespace Reporting
 Partial Friend NotInheritable Class ContourGridBuilder

    Private Sub BuildHints() 'Order the contrasts
        ' Slots 1 to 130 are filled and slot 0 stays unused, because RowIndex is incremented
        ' before each store; the total number of names built below must stay within 130.
        ReDim SeriesNames(130)
        RowIndex = 0
        If Depth > 0 Then
            For Channel = 1 To Depth
                RowIndex += 1
                ' Each channel name is a fixed prefix followed by Format(Channel); for example,
                ' Depth 2 gives two names ending in 1 and 2.
                SeriesNames(RowIndex) = StringTable.GetString(352848) & Format(Channel)
            Next Channel
        End If
        ' Chr(48 + n) yields a single digit character only for n from 1 to 9, so each index stays
        ' one character in these names only while OffsetEnd is at most 9.
        For Justification = 1 To OffsetEnd
            RowIndex += 1
            SeriesNames(RowIndex) = Chr(48 + (Justification)) & StringTable.GetString(5768)
        Next Justification

        For Justification = 1 To OffsetEnd
            ' VoxelCounts(j, j, 1) is compared as the degree of index j: a value of 3 adds j in
            ' both this pass and the next, so every second-degree name precedes every third-degree
            ' name.
            If VoxelCounts(Justification, Justification, 1) >= 2 Then
                RowIndex += 1
                SeriesNames(RowIndex) = Chr(48 + Justification) & StringTable.GetString(5819)
            End If
        Next Justification
        For Justification = 1 To OffsetEnd
            If VoxelCounts(Justification, Justification, 1) >= 3 Then
                RowIndex += 1
                SeriesNames(RowIndex) = Chr(48 + (Justification)) & StringTable.GetString(5839)
            End If
        Next Justification

        ' With both degrees at 1 the name is symmetric, so Orientation starts at Justification and
        ' only j < o pairs are visited, each writing the lower digit first.
        For Justification = 1 To OffsetEnd
            For Orientation = Justification To OffsetEnd
                If Justification <> Orientation Then
                    ' Slot 0 of VoxelCounts(j, o, ...) gives how many entries follow in slots 1
                    ' onward; zero skips the pair.
                    MergeMode = VoxelCounts(Justification, Orientation, 0)
                    For ColumnIndex = 1 To MergeMode
                        ' LayerIndex and DepthCount are read right after this call as the degrees
                        ' for Justification and Orientation in this entry.
                        MapSectionIndex(VoxelCounts(Justification, Orientation, ColumnIndex), LayerIndex, DepthCount)
                        If LayerIndex >= 1 And DepthCount >= 1 Then
                            ' The name depends only on the two indices, not on ColumnIndex, so
                            ' every qualifying entry of a pair builds the same string; whether it
                            ' is appended again rests only on EndIndex after ContainsLabel.
                            SourceName = Chr(48 + Justification) & StringTable.GetString(28070) & Chr(48 + Orientation) & StringTable.GetString(28070)
                            ContainsLabel()
                            If EndIndex = 0 Then
                                RowIndex += 1
                                SeriesNames(RowIndex) = SourceName
                            End If
                        End If
                    Next ColumnIndex
                End If
            Next Orientation
        Next Justification

        ' Called once after each group of passes, so long runs over many pairs are broken at these
        ' points.
        ProgressReporter.DoEvents()

        ' Mixed degrees are not symmetric, so all ordered pairs are visited and the smaller index
        ' is always written first with its own suffix: GetString(28070) follows a degree-1 index,
        ' 20296 a degree-2 index and 20302 a degree-3 index. Example: Justification 3, Orientation
        ' 1, LayerIndex 1, DepthCount 2 takes the Else branch and builds digit 1 with the degree-2
        ' suffix, then digit 3 with the degree-1 suffix.
        For Justification = 1 To OffsetEnd
            For Orientation = 1 To OffsetEnd
                If Justification <> Orientation Then
                    MergeMode = VoxelCounts(Justification, Orientation, 0)
                    For ColumnIndex = 1 To MergeMode
                        MapSectionIndex(VoxelCounts(Justification, Orientation, ColumnIndex), LayerIndex, DepthCount)
                        If LayerIndex >= 1 And DepthCount >= 2 Then
                            If Justification < Orientation Then
                                SourceName = Chr(48 + Justification) & StringTable.GetString(28070) & Chr(48 + Orientation) & StringTable.GetString(20296)
                            Else
                                SourceName = Chr(48 + Orientation) & StringTable.GetString(20296) & Chr(48 + Justification) & StringTable.GetString(28070)
                            End If
                            ContainsLabel()
                            If EndIndex = 0 Then
                                RowIndex += 1
                                SeriesNames(RowIndex) = SourceName
                            End If
                        End If
                        ' The same entry can also qualify the other way round, with degree 2 on
                        ' Justification and 1 on Orientation, so both checks run for every entry.
                        If LayerIndex >= 2 And DepthCount >= 1 Then
                            If Justification < Orientation Then
                                SourceName = Chr(48 + Justification) & StringTable.GetString(20296) & Chr(48 + Orientation) & StringTable.GetString(28070)
                            Else
                                SourceName = Chr(48 + Orientation) & StringTable.GetString(28070) & Chr(48 + Justification) & StringTable.GetString(20296)
                            End If
                            ContainsLabel()
                            If EndIndex = 0 Then
                                RowIndex += 1
                                SeriesNames(RowIndex) = SourceName
                            End If
                        End If
                    Next ColumnIndex
                End If
            Next Orientation
        Next Justification

        ' The (2,2) case is symmetric again, so only j < o is visited.
        For Justification = 1 To OffsetEnd
            For Orientation = Justification To OffsetEnd
                If Justification <> Orientation Then
                    MergeMode = VoxelCounts(Justification, Orientation, 0)
                    For ColumnIndex = 1 To MergeMode
                        MapSectionIndex(VoxelCounts(Justification, Orientation, ColumnIndex), LayerIndex, DepthCount)
                        If LayerIndex >= 2 And DepthCount >= 2 Then
                            SourceName = Chr(48 + Justification) & StringTable.GetString(20296) & Chr(48 + Orientation) & StringTable.GetString(20296)
                            ContainsLabel()
                            If EndIndex = 0 Then
                                RowIndex += 1
                                SeriesNames(RowIndex) = SourceName
                            End If
                        End If
                    Next ColumnIndex
                End If
            Next Orientation
        Next Justification
        ProgressReporter.DoEvents()

        ' Passes run in rising total degree, with (2,2) ahead of (1,3), so the list order is
        ' (1,1), (1,2), (2,2), (1,3), (2,3), (3,3).
        For Justification = 1 To OffsetEnd
            For Orientation = 1 To OffsetEnd
                If Justification <> Orientation Then
                    MergeMode = VoxelCounts(Justification, Orientation, 0)
                    For ColumnIndex = 1 To MergeMode
                        MapSectionIndex(VoxelCounts(Justification, Orientation, ColumnIndex), LayerIndex, DepthCount)
                        If LayerIndex >= 1 And DepthCount >= 3 Then
                            If Justification < Orientation Then
                                SourceName = Chr(48 + Justification) & StringTable.GetString(28070) & Chr(48 + Orientation) & StringTable.GetString(20302)
                            Else
                                SourceName = Chr(48 + Orientation) & StringTable.GetString(20302) & Chr(48 + Justification) & StringTable.GetString(28070)
                            End If
                            ContainsLabel()
                            If EndIndex = 0 Then
                                RowIndex += 1
                                SeriesNames(RowIndex) = SourceName
                            End If
                        End If
                        If LayerIndex >= 3 And DepthCount >= 1 Then
                            If Justification < Orientation Then
                                SourceName = Chr(48 + Justification) & StringTable.GetString(20302) & Chr(48 + Orientation) & StringTable.GetString(28070)
                            Else
                                SourceName = Chr(48 + Orientation) & StringTable.GetString(28070) & Chr(48 + Justification) & StringTable.GetString(20302)
                            End If
                            ContainsLabel()
                            If EndIndex = 0 Then
                                RowIndex += 1
                                SeriesNames(RowIndex) = SourceName
                            End If
                        End If
                    Next ColumnIndex
                End If
            Next Orientation
        Next Justification
        ProgressReporter.DoEvents()

        For Justification = 1 To OffsetEnd
            For Orientation = 1 To OffsetEnd
                If Justification <> Orientation Then
                    MergeMode = VoxelCounts(Justification, Orientation, 0)
                    For ColumnIndex = 1 To MergeMode
                        MapSectionIndex(VoxelCounts(Justification, Orientation, ColumnIndex), LayerIndex, DepthCount)
                        If LayerIndex >= 2 And DepthCount >= 3 Then
                            If Justification < Orientation Then
                                SourceName = Chr(48 + Justification) & StringTable.GetString(20296) & Chr(48 + Orientation) & StringTable.GetString(20302)
                            Else
                                SourceName = Chr(48 + Orientation) & StringTable.GetString(20302) & Chr(48 + Justification) & StringTable.GetString(20296)
                            End If
                            ContainsLabel()
                            If EndIndex = 0 Then
                                RowIndex += 1
                                SeriesNames(RowIndex) = SourceName
                            End If
                        End If
                        If LayerIndex >= 3 And DepthCount >= 2 Then
                            If Justification < Orientation Then
                                SourceName = Chr(48 + Justification) & StringTable.GetString(20302) & Chr(48 + Orientation) & StringTable.GetString(20296)
                            Else
                                SourceName = Chr(48 + Orientation) & StringTable.GetString(20296) & Chr(48 + Justification) & StringTable.GetString(20302)
                            End If
                            ContainsLabel()
                            If EndIndex = 0 Then
                                RowIndex += 1
                                SeriesNames(RowIndex) = SourceName
                            End If
                        End If
                    Next ColumnIndex
                End If
            Next Orientation
        Next Justification
        For Justification = 1 To OffsetEnd
            For Orientation = Justification To OffsetEnd
                If Justification <> Orientation Then
                    MergeMode = VoxelCounts(Justification, Orientation, 0)
                    For ColumnIndex = 1 To MergeMode
                        MapSectionIndex(VoxelCounts(Justification, Orientation, ColumnIndex), LayerIndex, DepthCount)
                        If LayerIndex >= 3 And DepthCount >= 3 Then
                            SourceName = Chr(48 + Justification) & StringTable.GetString(20302) & Chr(48 + Orientation) & StringTable.GetString(20302)
                            ContainsLabel()
                            If EndIndex = 0 Then
                                RowIndex += 1
                                SeriesNames(RowIndex) = SourceName
                            End If
                        End If
                    Next ColumnIndex
                End If
            Next Orientation
        Next Justification
        ProgressReporter.DoEvents()
        ' FillStyle fixes the number of names, and ZoneIndices is resized without Preserve, so its
        ' counts start fresh at the same positions as SeriesNames.
        FillStyle = RowIndex
        ReDim ZoneIndices(FillStyle + 1)
        For Anchor = 1 To FillStyle
            SourceName = SeriesNames(Anchor)
            ' Only four-character names are processed: characters 1 and 3 are the two index
            ' digits, and characters 2 and 4 are the suffixes written after them, which Val turns
            ' into LevelCount and ItemCount.
            If Len(SourceName) = 4 Then
                DescriptionText = Mid(SourceName, 1, 1)
                UnitLabel = Mid(SourceName, 3, 1)
                FormatString = Mid(SourceName, 2, 1)
                HeaderText = Mid(SourceName, 4, 1)
                LevelCount = Val(FormatString)
                ItemCount = Val(HeaderText)
                Justification = Val(DescriptionText)
                Orientation = Val(UnitLabel)
                ' GridValues(j, 0) must be at least the parsed value plus one for each index.
                ' Otherwise OffsetStart gets a message naming the index as a letter (Chr(64 + j),
                ' so index 1 gives A), together with GridValues(j, 0) and one less, and the method
                ' stops.
                If GridValues(Justification, 0) < LevelCount + 1 Then
                    OffsetStart = ReportSettings.MessageTexts(450) _
                    & StringTable.GetString(50054) & Chr(64 + Justification) & StringTable.GetString(1283415) & GridValues(Justification, 0) & StringTable.GetString(1283434) & GridValues(Justification, 0) - 1 & StringTable.GetString(198807)
                    ' Returning here skips the tallies for the remaining names and the final reset
                    ' of GridValues.
                    Exit Sub
                ElseIf Orientation > 0 And GridValues(Orientation, 0) < ItemCount + 1 Then
                    OffsetStart = ReportSettings.MessageTexts(450) _
                    & StringTable.GetString(50054) & Chr(64 + Orientation) & StringTable.GetString(1283415) & GridValues(Orientation, 0) & StringTable.GetString(1283434) & GridValues(Orientation, 0) - 1 & StringTable.GetString(198807)
                    Exit Sub
                Else
                    ' SeriesLabel is the name with its fourth character lowered by one character
                    ' code, so a fourth character 3 becomes 2; GroupLabel below does the same to
                    ' the second character.
                    SeriesLabel = DescriptionText & FormatString & UnitLabel & Chr(Asc(HeaderText) - 1)
                    ' When the lowered character equals GetString(5586), the label becomes the
                    ' other index's two characters followed by GetString(1283525).
                    If Mid(SeriesLabel, 4, 1) = StringTable.GetString(5586) Then
                        SeriesLabel = Mid(SeriesLabel, 1, 2) & StringTable.GetString(1283525)
                    End If
                    GroupLabel = DescriptionText & Chr(Asc(FormatString) - 1) & UnitLabel & HeaderText
                    If Mid(GroupLabel, 2, 1) = StringTable.GetString(5586) Then
                        GroupLabel = Mid(GroupLabel, 3, 2) & StringTable.GetString(1283525)
                    End If
                    ' LevelCount and ItemCount are reused from here on as found flags for
                    ' SeriesLabel and GroupLabel.
                    LevelCount = 0
                    ItemCount = 0
                    For StartIndex = 1 To FillStyle
                        ' Each match adds one to ZoneIndices at the matching position, so
                        ' ZoneIndices(k) ends up counting how many four-character names derive
                        ' SeriesNames(k).
                        If SeriesLabel = SeriesNames(StartIndex) Then
                            LevelCount = 1
                            ZoneIndices(StartIndex) = ZoneIndices(StartIndex) + 1
                        End If
                        If GroupLabel = SeriesNames(StartIndex) Then
                            ZoneIndices(StartIndex) = ZoneIndices(StartIndex) + 1
                            ItemCount = 1
                        End If
                        ' The scan stops once both labels are found; a label that is never found
                        ' adds nothing.
                        If LevelCount + ItemCount = 2 Then Exit For
                    Next StartIndex
                End If
            End If
        Next Anchor
        ' This point is reached only when every four-character name passed the check, and
        ' GridValues is shrunk to one element, so its earlier contents are gone afterwards.
        ReDim GridValues(0, 0)

    End Sub

End Class
End Namespace
