' Builds a symmetric table of section codes for up to six lettered items from a packed code list,
' checks each item's level against the sections its pairs require, and prints a paged four-column
' report. BuildGrid unpacks BinIndices into VoxelCounts, then validates, leaving a lettered
' message in OffsetStart and stopping at the first failing pair. WriteRows walks the rows, calling
' WriteHeader at the top of each page and leaving cells blank where a value is missing. Counters
' such as Anchor, SampleEnd and the loop variables are shared class fields, so these methods
' should not run interleaved.
Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder

    Private Sub BuildGrid()
        ' Anchor walks BinIndices in row-major order over the upper triangle of a 6 by 6 grid, 21
        ' positions in all.
        Anchor = 0
        ' ReDim clears every slot, so pairs with no code from this call end with a count of zero.
        ' Slot 0 holds how many values a pair has, and slots 1 to 3 hold the values.
        ReDim VoxelCounts(6, 6, 3)
        For Justification = 1 To 6
            For Orientation = Justification To 6
                ' Anchor advances even for pairs beyond OffsetEnd, so the packed layout is fixed
                ' whatever OffsetEnd is. For example, pair (2,3) always reads BinIndices(8), after
                ' six entries for row 1 and one for (2,2).
                Anchor = Anchor + 1
                If Justification <= OffsetEnd And Orientation <= OffsetEnd Then
                    If Justification = Orientation Then
                        ' A diagonal entry stores the item's own code as its single value, so the
                        ' second loop checks it against itself.
                        VoxelCounts(Justification, Justification, 1) = BinIndices(Anchor)
                        VoxelCounts(Justification, Justification, 0) = 1
                    Else
                        ' Each code from 1 to 19 expands to a fixed list of one to three values.
                        ' Any other code leaves the pair at zero and the check below skips it. The
                        ' count is mirrored into (Orientation, Justification), but the values are
                        ' written only to the upper-triangle slot, the only one the second loop
                        ' reads.
                        Select Case BinIndices(Anchor)
                            Case 1
                                VoxelCounts(Justification, Orientation, 0) = 1
                                VoxelCounts(Orientation, Justification, 0) = 1
                                VoxelCounts(Justification, Orientation, 1) = 1
                            Case 2
                                VoxelCounts(Justification, Orientation, 0) = 1
                                VoxelCounts(Orientation, Justification, 0) = 1
                                VoxelCounts(Justification, Orientation, 1) = 2
                            Case 3
                                VoxelCounts(Justification, Orientation, 0) = 1
                                VoxelCounts(Orientation, Justification, 0) = 1
                                VoxelCounts(Justification, Orientation, 1) = 3
                            Case 4
                                VoxelCounts(Justification, Orientation, 0) = 2
                                VoxelCounts(Orientation, Justification, 0) = 2
                                VoxelCounts(Justification, Orientation, 1) = 2
                                VoxelCounts(Justification, Orientation, 2) = 3
                            Case 5
                                VoxelCounts(Justification, Orientation, 0) = 1
                                VoxelCounts(Orientation, Justification, 0) = 1
                                VoxelCounts(Justification, Orientation, 1) = 4
                            Case 6
                                VoxelCounts(Justification, Orientation, 0) = 1
                                VoxelCounts(Orientation, Justification, 0) = 1
                                VoxelCounts(Justification, Orientation, 1) = 5
                            Case 7
                                VoxelCounts(Justification, Orientation, 0) = 2
                                VoxelCounts(Orientation, Justification, 0) = 2
                                VoxelCounts(Justification, Orientation, 1) = 3
                                VoxelCounts(Justification, Orientation, 2) = 5
                            Case 8
                                VoxelCounts(Justification, Orientation, 0) = 2
                                VoxelCounts(Orientation, Justification, 0) = 2
                                VoxelCounts(Justification, Orientation, 1) = 4
                                VoxelCounts(Justification, Orientation, 2) = 5
                            Case 9
                                VoxelCounts(Justification, Orientation, 0) = 1
                                VoxelCounts(Orientation, Justification, 0) = 1
                                VoxelCounts(Justification, Orientation, 1) = 6
                            Case 10
                                VoxelCounts(Justification, Orientation, 0) = 2
                                VoxelCounts(Orientation, Justification, 0) = 2
                                VoxelCounts(Justification, Orientation, 1) = 2
                                VoxelCounts(Justification, Orientation, 2) = 6
                            Case 11
                                VoxelCounts(Justification, Orientation, 0) = 2
                                VoxelCounts(Orientation, Justification, 0) = 2
                                VoxelCounts(Justification, Orientation, 1) = 4
                                VoxelCounts(Justification, Orientation, 2) = 6
                            Case 12
                                VoxelCounts(Justification, Orientation, 0) = 2
                                VoxelCounts(Orientation, Justification, 0) = 2
                                VoxelCounts(Justification, Orientation, 1) = 5
                                VoxelCounts(Justification, Orientation, 2) = 6
                            Case 13
                                VoxelCounts(Justification, Orientation, 0) = 3
                                VoxelCounts(Orientation, Justification, 0) = 3
                                VoxelCounts(Justification, Orientation, 1) = 4
                                VoxelCounts(Justification, Orientation, 2) = 5
                                VoxelCounts(Justification, Orientation, 3) = 6
                            Case 14
                                VoxelCounts(Justification, Orientation, 0) = 1
                                VoxelCounts(Orientation, Justification, 0) = 1
                                VoxelCounts(Justification, Orientation, 1) = 7
                            Case 15
                                VoxelCounts(Justification, Orientation, 0) = 2
                                VoxelCounts(Orientation, Justification, 0) = 2
                                VoxelCounts(Justification, Orientation, 1) = 6
                                VoxelCounts(Justification, Orientation, 2) = 7
                            Case 16
                                VoxelCounts(Justification, Orientation, 0) = 1
                                VoxelCounts(Orientation, Justification, 0) = 1
                                VoxelCounts(Justification, Orientation, 1) = 8
                            Case 17
                                VoxelCounts(Justification, Orientation, 0) = 2
                                VoxelCounts(Orientation, Justification, 0) = 2
                                VoxelCounts(Justification, Orientation, 1) = 5
                                VoxelCounts(Justification, Orientation, 2) = 8
                            Case 18
                                VoxelCounts(Justification, Orientation, 0) = 2
                                VoxelCounts(Orientation, Justification, 0) = 2
                                VoxelCounts(Justification, Orientation, 1) = 7
                                VoxelCounts(Justification, Orientation, 2) = 8
                            Case 19
                                VoxelCounts(Justification, Orientation, 0) = 1
                                VoxelCounts(Orientation, Justification, 0) = 1
                                VoxelCounts(Justification, Orientation, 1) = 9
                        End Select
                    End If
                End If
            Next
        Next
        ' Only pairs inside OffsetEnd are checked, with Justification at most Orientation,
        ' matching the slots filled above.
        For Justification = 1 To OffsetEnd
            For Orientation = Justification To OffsetEnd
                ' LayerIndex and DepthCount are the diagonal codes of the pair's two items, and
                ' MergeMode is how many values the pair lists.
                LayerIndex = VoxelCounts(Justification, Justification, 1)
                DepthCount = VoxelCounts(Orientation, Orientation, 1)
                MergeMode = VoxelCounts(Justification, Orientation, 0)
                For ColumnIndex = 1 To MergeMode
                    ' ShowLegend and ShowGrid are compared right after this call, so the checks
                    ' depend on MapSectionIndex setting them for the current value.
                    MapSectionIndex(VoxelCounts(Justification, Orientation, ColumnIndex), ShowLegend, ShowGrid)
                    ' When an item's own code is below what a listed value needs, the message
                    ' names the item by letter, where Chr(64 + n) turns 1 into A and 3 into C. The
                    ' sub then exits, so only the first failure is reported.
                    If LayerIndex < ShowLegend Then
                        OffsetStart = _messages(26) & StringTable.GetString(50054) & Chr(64 + Justification) & _messages(27)
                        Exit Sub
                    End If
                    If DepthCount < ShowGrid Then
                        ' Same check for the second item of the pair. For a diagonal pair both
                        ' checks test the same item.
                        OffsetStart = _messages(26) & StringTable.GetString(50054) & Chr(64 + Orientation) & _messages(27)
                        Exit Sub
                    End If
                Next
            Next
        Next
    End Sub

    Private Sub WriteHeader()
        ' The title ruler and title block go first because the tab stops and cell writes that
        ' follow format against HeSeriesData.
        HeSeriesData.TitleRuler = Rulers(6)
        ReportPrinter.WriteTitleBlock(HeSeriesData)
        ReportPrinter.ApplyTabStops(Rulers(1), HeSeriesData)
        ' Lets queued UI events run while the header is being printed.
        ProgressReporter.DoEvents()
        ' The heading lines are written with formatting switched on, and it is switched back off
        ' at the end so data rows print plain.
        ReportPrinter.ApplyFormatting(HeSeriesData, 1, 1)
        ReportPrinter.WriteCells(_messages(82), 0, HeSeriesData)
        ' Ruler 13 gets the column layout used by the heading row below and by every data row in
        ' WriteRows.
        ReportPrinter.SetRulerSixTabStops(Rulers(13), 4, 0.5, 2, 3.4, 4.8, 6, 0, 0, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(Rulers(13), HeSeriesData)
        ' The four heading texts sit in the same order as the four cells written per row in
        ' WriteRows.
        ReportPrinter.WriteCells(_messages(83), 0, TitleLines(Pivot), 0, _messages(84), 0, _messages(85), 0, HeSeriesData)
        ReportPrinter.ApplyFormatting(HeSeriesData, 0, 0)
    End Sub

    Private Sub WriteRows()
        ' A row count above ReportSettings.MaxRows skips the whole section, including its section
        ' entry.
        If PaperHeight > ReportSettings.MaxRows Then
            Exit Sub
        End If
        ' The output width is four more than the row count.
        ReportSettings.PageLayout.OutputWidth = 4 + PaperHeight
        ' SampleEnd counts rows on the current page and starts at zero, so the first row triggers
        ' the header.
        SampleEnd = 0
        ReportPrinter.AddSectionEntry(89, 82, SecondaryOffset, Sections)
        For Iteration = 1 To PaperHeight
            ' Every 1000 rows the UI is pumped and the row number is appended to the notes box as
            ' progress.
            If Iteration Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(PanelForm.RichTextBox_Notes, StringTable.GetString(1283672) & CStr(Iteration))
            End If
            SampleEnd = SampleEnd + 1
            ' A header is written whenever SampleEnd returns to 1, which is the first row and each
            ' row after a reset. With a PageLimit of 50, rows 1, 51 and 101 get headers.
            If SampleEnd = 1 Then
                WriteHeader()
            End If
            ' A fresh array for each row keeps an earlier row's text from showing in a cell left
            ' unset below.
            ReDim CellPayloads(4)
            CellPayloads(1) = Format(ShapeCodes(Iteration), "")
            ' -1.7E+308 marks a missing value, and its cell stays empty rather than being
            ' formatted.
            If TargetValues(Iteration) <> -1.7E+308 Then
                CellPayloads(2) = ValueFormatter.FormatValue(TargetValues(Iteration), TargetFileName)
            End If
            If ReferenceValues(Iteration) <> -1.7E+308 Then
                CellPayloads(3) = ValueFormatter.FormatValue(ReferenceValues(Iteration), TargetFileName)
            End If
            If ScaledValues(Iteration) <> -1.7E+308 Then
                CellPayloads(4) = ValueFormatter.FormatValue(ScaledValues(Iteration), TargetFileName)
            End If
            ReportPrinter.WriteCells(CellPayloads(1), 0, CellPayloads(2), Attempts, CellPayloads(3), Attempts, CellPayloads(4), Attempts, HeSeriesData)
            ' Resetting at PageLimit makes the next row start a new header block.
            If SampleEnd >= ReportSettings.PageLayout.PageLimit Then
                SampleEnd = 0
            End If
        Next
        ' A blank line separates this section from whatever is printed next.
        ReportPrinter.WriteBlankLine(HeSeriesData)
    End Sub
End Class
End Namespace
