' Writes a model output sheet in two parts. First it appends a note to the notes box and prints a
' paged legend that gives each active series its name and column span. It then fills the sheet
' with one row per trial, taking each active series' values from the ObservationHistory record
' that the trial maps to. Last, it writes a square Hessian block when series 17 is active. What
' each series holds is decided only by its position in Data.Store.SV. FirstIndex, Width and
' TrialCount are reused as counters across these phases.
Namespace Reporting
    Partial Friend NotInheritable Class BestSubsetSelector

        Private Sub WriteModelSheet()
            Dim notesBox As RichTextBox
            ' Nothing is written, not even the note, when NumSVC is zero.
            If Data.Store.NumSVC <> 0 Then
                notesBox = ParentPanel.RichTextBox_Notes
                NoteWriter.AppendText(notesBox, StringTable.GetString(809692))
                ParentPanel.RichTextBox_Notes = notesBox
                ' _linesOnPage counts legend rows on the current page, and FirstIndex counts
                ' legend rows written so far; both must start at zero.
                _linesOnPage = 0
                FirstIndex = 0
                Report.FirstSectionTitle = 1
                For Width = 1 To Data.Store.NumSV
                    With Data.Store.SV(Width)
                        If .Active = 1 Then
                            ' A zero line count marks the start of a legend page, so header rows
                            ' come before the first row and again after each page break.
                            If _linesOnPage = 0 Then
                                BuildHeaderRows()
                            End If
                            ' ReDim without Preserve resets all three slots on every pass. A
                            ' single-column series therefore leaves slot 3 at its default instead
                            ' of carrying over the previous series' end column.
                            ReDim RawValues(3)
                            RawValues(1) = .Name
                            RawValues(2) = ReportSettings.Columns(.FCol)
                            ' Only a multi-column span gets an end column; for example, FCol 3 and
                            ' LCol 5 print the third and fifth entries of Columns.
                            If .LCol > .FCol Then
                                RawValues(3) = ReportSettings.Columns(.LCol)
                            End If
                            ReportPrinter.WriteCells(RawValues(1), 0, RawValues(2), 0, RawValues(3), 0, Report)
                            _linesOnPage = _linesOnPage + 1
                            FirstIndex = FirstIndex + 1
                            ' With PageLimit 40 and 60 rows, the count resets after row 40, so
                            ' headers are rebuilt before row 41. With exactly 40 rows, FirstIndex
                            ' 40 is not below NumSVC, so no new page is started.
                            If _linesOnPage >= ReportSettings.PageLayout.PageLimit And FirstIndex < Data.Store.NumSVC Then
                                _linesOnPage = 0
                            End If
                        End If
                    End With
                Next
                ' A closing line and a blank line separate the legend from the data rows.
                ReportPrinter.WriteCells(StringTable.GetString(895660), 0, Report)
                ReportPrinter.WriteBlankLine(Report)
                For TrialCount = 1 To Data.Summary.Total
                    ' ProgressReporter.DoEvents runs only on every 50th trial, which keeps its
                    ' cost low while still calling it during long loops.
                    If TrialCount Mod 50 = 0 Then
                        ProgressReporter.DoEvents()
                    End If
                    ' Each trial maps through Data.frequencies to an ObservationHistory record. A
                    ' value of zero or less skips the trial and leaves its row unwritten.
                    DisplayHeight = Data.frequencies(TrialCount)
                    If DisplayHeight > 0 Then
                        With ObservationHistory(DisplayHeight)
                            For Width = 1 To Data.Store.NumSV
                                If Data.Store.SV(Width).Active = 1 Then
                                    ' Every case writes into row TrialCount, starting at the
                                    ' series' FCol; with FCol 3 and NCols 2, values land in
                                    ' columns 3 and 4. Position 17 matches no case here and is
                                    ' written after the loop.
                                    Select Case Width
                                        Case 1
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                ' Xd is read past the intercept offset; with
                                                ' Intercept 1, column FCol takes Xd(2).
                                                CellWriter.WriteNumber(.Xd(FirstIndex + Data.ReportData.Intercept), TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 2
                                            ' A PredGroup of zero or less writes empty text
                                            ' instead of indexing the category table with it.
                                            If .PredGroup > 0 Then
                                                CellWriter.WriteCategory(Data.ReportData.Cat(0).C(.PredGroup), TrialCount, Data.Store.SV(Width).FCol)
                                            Else
                                                Dim emptyText As String = ""
                                                CellWriter.WriteText(emptyText, TrialCount, Data.Store.SV(Width).FCol)
                                            End If
                                        Case 3
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.Pred(FirstIndex).Value, TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 4
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.Pred(FirstIndex).Lower, TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 5
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.Pred(FirstIndex).Upper, TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 6
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.Score(FirstIndex).Value, TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 7
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.Score(FirstIndex).Lower, TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 8
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.Score(FirstIndex).Upper, TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 9
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.Resid(FirstIndex), TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 10
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                ' ResidD is a single value, so it is repeated in
                                                ' each of the series' NCols columns; ResidP does the
                                                ' same below.
                                                CellWriter.WriteNumber(.ResidD, TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 11
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.ResidP, TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 12
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.Hat(FirstIndex), TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 13
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.DFC(FirstIndex), TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 14
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.DFCBar(FirstIndex), TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 15
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.DFChi2(FirstIndex), TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                        Case 16
                                            For FirstIndex = 1 To Data.Store.SV(Width).NCols
                                                CellWriter.WriteNumber(.DFDev(FirstIndex), TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                                            Next
                                    End Select
                                End If
                            Next
                        End With
                    End If
                Next
                ' Position 17 is a ParameterCount by ParameterCount matrix rather than one row per
                ' trial, so it is written here on its own.
                Width = 17
                If Data.Store.SV(Width).NCols > 0 And Data.Store.SV(Width).Active = 1 Then
                    ' With ParameterCount 3 and FCol 10, the block covers rows 1 to 3 and columns
                    ' 10 to 12.
                    For TrialCount = 1 To Data.ParameterCount
                        For FirstIndex = 1 To Data.ParameterCount
                            CellWriter.WriteNumber(SubModel.Hessian(TrialCount, FirstIndex), TrialCount, Data.Store.SV(Width).FCol + FirstIndex - 1)
                        Next
                    Next
                End If
            End If
        End Sub

    End Class
End Namespace
