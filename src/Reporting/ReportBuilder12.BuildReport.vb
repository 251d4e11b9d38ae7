' Writes the opening of a report: the title block, a line in the panel form's notes box, a section
' title chosen by the data set's model type, and then the column header rows for that model type.
' Each header block follows the same order: ApplyTabStops with one of the _rulers entries sets the
' column layout, then the shared _raw arrays are filled with one slot per column. WriteRow then
' emits one header line per array, and ApplyFormatting(_report, 0, 0) closes the block. The loops
' use class fields (_rowCount, _replicateCount) as counters. _firstBlockGroup, _lastBlockGroup,
' _firstBlockX, _lastBlockX and _sortOrder must already be set before this runs.
Option Strict Off
Option Explicit On

Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder12
        Private Sub BuildReport()

            ' _rulers(6) is stored on the report before WriteTitleBlock is called, so it is
            ' already in place during that call; afterwards the tab stops switch to _rulers(1) and
            ' formatting uses 1, 1, unlike the 0, 0 applied after each header block below.
            _report.TitleRuler = _rulers(6)
            ReportPrinter.WriteTitleBlock(_report)
            ReportPrinter.ApplyTabStops(_rulers(1), _report)
            Call ReportPrinter.ApplyFormatting(_report, 1, 1)

            With _panelForm
                ' This text is appended to the form's RichTextBox_Notes rather than written into
                ' _report.
                Call NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(831158))
            End With

            ' Only the listed model types write a section title; for any other value, such as 11
            ' to 13, no title line is written, and the header Select below has no branch for them
            ' either.
            Select Case _dataSet.ModelType
                Case 1
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(866611), 0, _report)
                Case 2
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(609880), 0, _report)
                Case 3
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(866662), 0, _report)
                Case 4
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(866753), 0, _report)
                Case 5
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(866818), 0, _report)
                Case 6
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(866889), 0, _report)
                Case 7
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1109014), 0, _report)
                Case 8
                    ' For models 8–10 the title names the response variable and the category of
                    ' Categories(0) selected by _sortOrder.
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1109047) & _dataSet.ReportData.VLab(_dataSet.ResponseIndex) & StringTable.GetString(567839) & _dataSet.ReportData.Cat(0).C(_sortOrder), 0, _report)
                Case 9
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1109086) & _dataSet.ReportData.VLab(_dataSet.ResponseIndex) & StringTable.GetString(567839) & _dataSet.ReportData.Cat(0).C(_sortOrder), 0, _report)
                Case 10
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1109153) & _dataSet.ReportData.VLab(_dataSet.ResponseIndex) & StringTable.GetString(567839) & _dataSet.ReportData.Cat(0).C(_sortOrder), 0, _report)

                Case 14
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1109218), 0, _report)
                Case 15
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1109263), 0, _report)
                Case 16
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1109340), 0, _report)
            End Select

            ' Each branch sets its own ruler and sizes the arrays for the columns it writes: six
            ' cells per row for models 1 to 3, seven for 4 to 6 and 14 to 16, and eight for 7 to
            ' 10, always counting from index 1.
            Select Case _dataSet.ModelType
                Case 1, 2, 3
                    Call ReportPrinter.ApplyTabStops(_rulers(5), _report)
                    ' New Object(6) has slots 0 to 6, but only 1 to 4 are read below. When
                    ' GroupCount is not 2, they stay Nothing, so the headings built from
                    ' ConfidenceText and their sub-rows are not filled.
                    _rawWeights = New Object(6) {}
                    If _dataSet.GroupCount = 2 Then
                        _rawWeights(1) = StringTable.GetString(416322) & _dataSet.ConfidenceText & StringTable.GetString(29085)
                        _rawWeights(2) = StringTable.GetString(416393) & _dataSet.ConfidenceText & StringTable.GetString(29085)
                        _rawWeights(3) = StringTable.GetString(840363)
                        _rawWeights(4) = StringTable.GetString(823061)
                    End If
                    ' Three header rows of six cells are written, and each cell is followed by a 0
                    ' argument.
                    Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(844446), 0, _rawWeights(1), 0, _rawWeights(2), 0, _report)
                    ' Columns 5 and 6 share _rawWeights(3) on this row and _rawWeights(4) on the
                    ' next, so the two ConfidenceText columns carry identical sub-headings.
                    Call ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(844446), 0, _dataSet.ReportData.VLab(_dataSet.ResponseIndex), 0, _rawWeights(3), 0, _rawWeights(3), 0, _report)
                    Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _dataSet.ReportData.VLab(_dataSet.ResponseIndex), 0, _dataSet.ReportData.VLab(_dataSet.ResponseIndex), 0, StringTable.GetString(351974), 0, _rawWeights(4), 0, _rawWeights(4), 0, _report)

                    Call ReportPrinter.ApplyFormatting(_report, 0, 0)
                Case 4, 5, 6, 14, 15, 16
                    Call ReportPrinter.ApplyTabStops(_rulers(9), _report)
                    ' ReDim without Preserve clears all four arrays. Any slot this branch does not
                    ' assign, such as columns 1 and 2 of the notes and label rows, is Nothing
                    ' rather than a value left from an earlier call.
                    ReDim _rawNotes(7), _rawLabels(7), _rawWeights(7), _rawCodes(7)
                    _rawCodes(1) = StringTable.GetString(553675)
                    _rawWeights(2) = StringTable.GetString(804620)
                    _rawCodes(2) = _dataSet.ReportData.VLab(_dataSet.ResponseIndex)
                    ' Starting at 2 puts the first category in column 3. With an upper bound of 7,
                    ' _firstBlockGroup.._lastBlockGroup may span at most five values. For example, 1..5
                    ' fills columns 3..7, while a sixth value would index 8 and throw.
                    _replicateCount = 2
                    ' Example: with _firstBlockGroup 2 and _lastBlockGroup 4, _replicateCount goes
                    ' 3, 4, 5, so columns 3 to 5 get Cat(0).C(2), C(3) and C(4), and columns 6 and
                    ' 7 stay empty. If the first bound exceeds the last, the loop does not run and
                    ' columns 3 to 7 are all empty.
                    For _rowCount = _firstBlockGroup To _lastBlockGroup
                        _replicateCount = _replicateCount + 1
                        _rawNotes(_replicateCount) = ""
                        ' In this branch the model type is one of 4, 5, 6, 14, 15 or 16, so the
                        ' test sends 4 to 6 to the first pair of headings and 14 to 16 to the
                        ' second.
                        If _dataSet.ModelType < 10 Then
                            _rawLabels(_replicateCount) = StringTable.GetString(844446)
                            _rawWeights(_replicateCount) = StringTable.GetString(1109435)
                        Else
                            _rawLabels(_replicateCount) = StringTable.GetString(57007)
                            _rawWeights(_replicateCount) = StringTable.GetString(1113973)
                        End If
                        _rawCodes(_replicateCount) = _dataSet.ReportData.Cat(0).C(_rowCount)
                    Next _rowCount

                    ' Four header rows are written in array order (notes, labels, weights, codes),
                    ' seven cells each. The notes row holds only empty strings and Nothing.
                    Call ReportPrinter.WriteRow(_rawNotes(1), 0, _rawNotes(2), 0, _rawNotes(3), 0, _rawNotes(4), 0, _rawNotes(5), 0, _rawNotes(6), 0, _rawNotes(7), 0, _report)
                    Call ReportPrinter.WriteRow(_rawLabels(1), 0, _rawLabels(2), 0, _rawLabels(3), 0, _rawLabels(4), 0, _rawLabels(5), 0, _rawLabels(6), 0, _rawLabels(7), 0, _report)
                    Call ReportPrinter.WriteRow(_rawWeights(1), 0, _rawWeights(2), 0, _rawWeights(3), 0, _rawWeights(4), 0, _rawWeights(5), 0, _rawWeights(6), 0, _rawWeights(7), 0, _report)
                    Call ReportPrinter.WriteRow(_rawCodes(1), 0, _rawCodes(2), 0, _rawCodes(3), 0, _rawCodes(4), 0, _rawCodes(5), 0, _rawCodes(6), 0, _rawCodes(7), 0, _report)
                    Call ReportPrinter.ApplyFormatting(_report, 0, 0)

                Case 7
                    Call ReportPrinter.ApplyTabStops(_rulers(10), _report)
                    ' Eight columns are laid out with _rulers(10), but only the weights and codes
                    ' rows are written, so the notes and labels arrays are cleared without being
                    ' used. Fixed headings land in columns 1, 2, 3, 5 and 7, while columns 4, 6
                    ' and 8 stay empty.
                    ReDim _rawNotes(8), _rawLabels(8), _rawWeights(8), _rawCodes(8)
                    _rawCodes(1) = StringTable.GetString(553675)
                    _rawWeights(2) = StringTable.GetString(804620)
                    _rawCodes(2) = _dataSet.ReportData.VLab(_dataSet.ResponseIndex)
                    _rawWeights(3) = StringTable.GetString(803074)
                    _rawCodes(3) = StringTable.GetString(57007)
                    _rawWeights(5) = StringTable.GetString(950567)
                    _rawCodes(5) = StringTable.GetString(57007)
                    _rawWeights(7) = StringTable.GetString(81903)
                    _rawCodes(7) = StringTable.GetString(864486)
                    Call ReportPrinter.WriteRow(_rawWeights(1), 0, _rawWeights(2), 0, _rawWeights(3), 0, _rawWeights(4), 0, _rawWeights(5), 0, _rawWeights(6), 0, _rawWeights(7), 0, _rawWeights(8), 0, _report)
                    Call ReportPrinter.WriteRow(_rawCodes(1), 0, _rawCodes(2), 0, _rawCodes(3), 0, _rawCodes(4), 0, _rawCodes(5), 0, _rawCodes(6), 0, _rawCodes(7), 0, _rawCodes(8), 0, _report)
                    Call ReportPrinter.ApplyFormatting(_report, 0, 0)
                Case 8
                    ' This uses the same eight-column ruler and first two columns as model 7, but
                    ' columns 3, 5 and 7 come from the loop below. Notes and labels are filled in
                    ' the loop, yet only the weights and codes rows are written.
                    Call ReportPrinter.ApplyTabStops(_rulers(10), _report)
                    ReDim _rawNotes(8), _rawLabels(8), _rawWeights(8), _rawCodes(8)
                    _rawCodes(1) = StringTable.GetString(553675)
                    _rawWeights(2) = StringTable.GetString(804620)
                    _rawCodes(2) = _dataSet.ReportData.VLab(_dataSet.ResponseIndex)
                    ' Starting at 1 and stepping by 2 puts items in columns 3, 5 and 7. With an
                    ' upper bound of 8, the range _firstBlockX.._lastBlockX may hold at most three
                    ' values, because a fourth would index 9 and raise IndexOutOfRangeException.
                    _replicateCount = 1
                    ' Example: _firstBlockX 4 and _lastBlockX 5 make _replicateCount 3 then 5,
                    ' filling columns 3 and 5 and leaving column 7 empty.
                    For _rowCount = _firstBlockX To _lastBlockX
                        _replicateCount = _replicateCount + 2
                        _rawNotes(_replicateCount) = ""
                        _rawLabels(_replicateCount) = ""
                        _rawWeights(_replicateCount) = StringTable.GetString(1109475)
                        ' Each column is named after the df entry at
                        ' _subModel.ActiveIndex(_rowCount). Its Label is used when it is at most
                        ' 10 characters; otherwise a prefix string plus a number is used. Because
                        ' - binds tighter than &, the index minus Intercept is computed first and
                        ' then appended, so ActiveIndex 5 with Intercept 1 gives the prefix
                        ' followed by 4.
                        If Len(_dataSet.ReportData.df(_subModel.ActiveIndex(_rowCount)).Label) <= 10 Then
                            _rawCodes(_replicateCount) = _dataSet.ReportData.df(_subModel.ActiveIndex(_rowCount)).Label
                        Else
                            _rawCodes(_replicateCount) = StringTable.GetString(2606) & _subModel.ActiveIndex(_rowCount) - _dataSet.ReportData.Intercept
                        End If
                    Next _rowCount
                    Call ReportPrinter.WriteRow(_rawWeights(1), 0, _rawWeights(2), 0, _rawWeights(3), 0, _rawWeights(4), 0, _rawWeights(5), 0, _rawWeights(6), 0, _rawWeights(7), 0, _rawWeights(8), 0, _report)
                    Call ReportPrinter.WriteRow(_rawCodes(1), 0, _rawCodes(2), 0, _rawCodes(3), 0, _rawCodes(4), 0, _rawCodes(5), 0, _rawCodes(6), 0, _rawCodes(7), 0, _rawCodes(8), 0, _report)
                    Call ReportPrinter.ApplyFormatting(_report, 0, 0)
                Case 9

                    Call ReportPrinter.ApplyTabStops(_rulers(10), _report)
                    ' Unlike models 7 and 8, _rawNotes is not resized here, and three rows
                    ' (labels, weights, codes) are written. Columns 5 and 7 share the same label
                    ' and weight strings and differ only in their code row.
                    ReDim _rawLabels(8), _rawWeights(8), _rawCodes(8)
                    _rawCodes(1) = StringTable.GetString(553675)
                    _rawWeights(2) = StringTable.GetString(804620)
                    _rawCodes(2) = _dataSet.ReportData.VLab(_dataSet.ResponseIndex)
                    _rawWeights(3) = StringTable.GetString(863917)
                    _rawCodes(3) = StringTable.GetString(863924)
                    _rawLabels(5) = StringTable.GetString(1109488)
                    _rawWeights(5) = StringTable.GetString(807881)
                    _rawCodes(5) = StringTable.GetString(1006224)
                    _rawLabels(7) = StringTable.GetString(1109488)
                    _rawWeights(7) = StringTable.GetString(807881)
                    _rawCodes(7) = StringTable.GetString(1109501)
                    Call ReportPrinter.WriteRow(_rawLabels(1), 0, _rawLabels(2), 0, _rawLabels(3), 0, _rawLabels(4), 0, _rawLabels(5), 0, _rawLabels(6), 0, _rawLabels(7), 0, _rawLabels(8), 0, _report)
                    Call ReportPrinter.WriteRow(_rawWeights(1), 0, _rawWeights(2), 0, _rawWeights(3), 0, _rawWeights(4), 0, _rawWeights(5), 0, _rawWeights(6), 0, _rawWeights(7), 0, _rawWeights(8), 0, _report)
                    Call ReportPrinter.WriteRow(_rawCodes(1), 0, _rawCodes(2), 0, _rawCodes(3), 0, _rawCodes(4), 0, _rawCodes(5), 0, _rawCodes(6), 0, _rawCodes(7), 0, _rawCodes(8), 0, _report)
                    Call ReportPrinter.ApplyFormatting(_report, 0, 0)

                Case 10
                    ' This keeps the same fixed layout as model 9: ruler 10, three rows, and
                    ' headings in columns 1, 2, 3, 5 and 7. Columns 5 and 7 hold different
                    ' strings, and only their weight strings are shared.
                    Call ReportPrinter.ApplyTabStops(_rulers(10), _report)
                    ReDim _rawLabels(8), _rawWeights(8), _rawCodes(8)
                    _rawCodes(1) = StringTable.GetString(553675)
                    _rawWeights(2) = StringTable.GetString(804620)
                    _rawCodes(2) = _dataSet.ReportData.VLab(_dataSet.ResponseIndex)
                    _rawWeights(3) = StringTable.GetString(863917)
                    _rawCodes(3) = StringTable.GetString(863924)
                    _rawLabels(5) = StringTable.GetString(950567)
                    _rawWeights(5) = StringTable.GetString(247822)
                    _rawCodes(5) = StringTable.GetString(1109514)
                    _rawLabels(7) = StringTable.GetString(362985)
                    _rawWeights(7) = StringTable.GetString(247822)
                    _rawCodes(7) = StringTable.GetString(1109529)
                    Call ReportPrinter.WriteRow(_rawLabels(1), 0, _rawLabels(2), 0, _rawLabels(3), 0, _rawLabels(4), 0, _rawLabels(5), 0, _rawLabels(6), 0, _rawLabels(7), 0, _rawLabels(8), 0, _report)
                    Call ReportPrinter.WriteRow(_rawWeights(1), 0, _rawWeights(2), 0, _rawWeights(3), 0, _rawWeights(4), 0, _rawWeights(5), 0, _rawWeights(6), 0, _rawWeights(7), 0, _rawWeights(8), 0, _report)
                    Call ReportPrinter.WriteRow(_rawCodes(1), 0, _rawCodes(2), 0, _rawCodes(3), 0, _rawCodes(4), 0, _rawCodes(5), 0, _rawCodes(6), 0, _rawCodes(7), 0, _rawCodes(8), 0, _report)
                    Call ReportPrinter.ApplyFormatting(_report, 0, 0)

            End Select
        End Sub
    End Class
End Namespace
