' Writes the results section of a report in three stages: a paged summary table of the active SV
' entries, then each observation's values into output cells, then an optional square Hessian
' block. The summary goes through FillSummaryHeader and ReportPrinter, while the cell values go
' through CellWriter. Each cell is addressed by an observation row and by a column counted from
' the entry's FCol. Class fields such as _precisionDigits, _chartRows and _obsIndex serve as loop
' counters in every stage, so after the call they hold whatever the last loop left in them.
Namespace Reporting


Partial Friend NotInheritable Class ReportBuilder12



    Private Sub WriteResults()

        ' Nothing is written, not even the note, when NumSVC is zero; the paging test below also
        ' compares the running row count with NumSVC.
        If _dataSet.SubRes.NumSVC = 0 Then Return

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(809692))

        ' Both counters start at zero, so the first active entry triggers FillSummaryHeader.
        ' _linesOnPage counts rows on the current page, and _chartRows counts all summary rows
        ' written.
        _linesOnPage = 0
        _chartRows = 0
        _report.FirstSectionTitle = 1
        ' Here _precisionDigits is the SV entry number; entries whose Active is not 1 produce no
        ' summary row and do not advance either counter.
        For _precisionDigits = 1 To _dataSet.SubRes.NumSV
            With _dataSet.SubRes.SV(_precisionDigits)
                If .Active <> 1 Then Continue For
                If _linesOnPage = 0 Then FillSummaryHeader()
                ' A fresh four-slot array is built for each row, and slot 0 is never used. Slot 3
                ' stays Nothing unless LCol is greater than FCol, so a one-column entry passes
                ' Nothing as its third value.
                _rowValues = New Object(3) {}
                _rowValues(1) = .Name
                _rowValues(2) = ReportSettings.Columns(.FCol)
                If .LCol > .FCol Then _rowValues(3) = ReportSettings.Columns(.LCol)
                ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _report)
                _linesOnPage += 1
                _chartRows += 1
                ' With PageLimit 20 and NumSVC 25, the 20th row resets _linesOnPage and the 21st
                ' row gets a new header. With NumSVC 20, no reset happens, so no header follows
                ' the last row.
                If _linesOnPage >= ReportSettings.PageLayout.PageLimit And _chartRows < _dataSet.SubRes.NumSVC Then _
                   _linesOnPage = 0
            End With
        Next _precisionDigits
        ReportPrinter.WriteCells(StringTable.GetString(895660), 0, _report)
        ReportPrinter.WriteBlankLine(_report)
        For _obsIndex = 1 To _dataSet.Summary.Total
            ' Every 50th observation yields to pending events through ProgressReporter.DoEvents,
            ' keeping the interface responsive during long loops.
            If _obsIndex Mod 50 = 0 Then ProgressReporter.DoEvents()
            ' frequencies maps output row _obsIndex to an index into _observations. Zero or
            ' negative values skip the row, so none of its cells are written.
            _columnWidth = _dataSet.frequencies(_obsIndex)
            If _columnWidth <= 0 Then Continue For
            With _observations(_columnWidth)
                For _precisionDigits = 1 To _dataSet.SubRes.NumSV
                    If _dataSet.SubRes.SV(_precisionDigits).Active <> 1 Then Continue For
                    ' The entry number selects which observation field fills that entry's columns.
                    ' The column is FCol + _chartRows - 1, so FCol 5 with NCols 3 writes columns
                    ' 5, 6 and 7.
                    Select Case _precisionDigits
                        Case 1
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                ' Xd is read with an offset of ReportData.Intercept: with
                                ' Intercept 1 and NCols 2 this writes Xd(2) and Xd(3), never
                                ' Xd(1).
                                CellWriter.WriteNumber(.Xd(_chartRows + _dataSet.ReportData.Intercept),
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 2
                            ' A positive PredGroup indexes the codes of Cat(0). Otherwise an empty
                            ' string is written, so the cell is still set for this row.
                            If .PredGroup > 0 Then
                                CellWriter.AddCode(_dataSet.ReportData.Cat(0).C(.PredGroup),
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol)

                            Else
                                Dim tempStr As String = ""
                                CellWriter.AddString(tempStr, _obsIndex, _
                                    _dataSet.SubRes.SV(_precisionDigits).FCol)
                            End If
                        Case 3
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.Pred(_chartRows).Value,
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 4
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.Pred(_chartRows).Lower,
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 5
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.Pred(_chartRows).Upper,
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 6
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.Score(_chartRows).Value,
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 7
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.Score(_chartRows).Lower,
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 8
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.Score(_chartRows).Upper,
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 9
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.Resid(_chartRows),
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 10
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                ' ResidD is one value, so each of the entry's NCols columns gets
                                ' the same number; case 11 does the same with ResidP.
                                CellWriter.WriteNumber(.ResidD,
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 11
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.ResidP,
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 12
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.Hat(_chartRows),
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next

                        Case 13
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.DFC(_chartRows),
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 14
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.DFCBar(_chartRows),
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 15
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.DFChi2(_chartRows),
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next
                        Case 16
                            For _chartRows = 1 To _dataSet.SubRes.SV(_precisionDigits).NCols
                                CellWriter.WriteNumber(.DFDev(_chartRows),
                                    _obsIndex, _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                            Next

                        ' Entry numbers above 16 write nothing per observation; entry 17 is
                        ' written once after this loop.
                        Case Else
                    End Select
                Next _precisionDigits
            End With
        Next _obsIndex

        ' Entry 17 is chosen by number, so SV must have an element 17 even when NumSV is smaller.
        ' It is written only when it has columns and is active.
        _precisionDigits = 17
        If _dataSet.SubRes.SV(_precisionDigits).NCols > 0 And _dataSet.SubRes.SV(_precisionDigits).Active = 1 Then
            For _obsIndex = 1 To _dataSet.NumSVR
                For _chartRows = 1 To _dataSet.NumSVR

                    ' Hessian(i, j) goes to output row i and column FCol + j - 1, so NumSVR 3
                    ' fills rows 1 to 3 across three columns starting at FCol, independent of the
                    ' observation rows above.
                    CellWriter.WriteNumber(_subModel.Hessian(_obsIndex, _chartRows), _obsIndex, _
                            _dataSet.SubRes.SV(_precisionDigits).FCol + _chartRows - 1)
                Next _chartRows
            Next _obsIndex
        End If

    End Sub


End Class

End Namespace
