' Writes two report parts through the shared ReportPrinter and _header state: a paged table with
' one row per entry of _modelResults.PD, and a notes block holding an equation-like string built
' from the Beta coefficients. Each method first appends a heading to the notes text box, sets the
' output width and registers a section entry. It then calls the printer in a fixed order: title
' block, tab stops, formatting on, section title, formatting off, then content. The fields
' _rowIndex, _linesOnPage and _betaNote are class state that both methods overwrite.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder24

        Private Sub WriteDetailSection()
            Dim ruler As ReportTypes.RulerType
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1164936))
            ' Width grows with the step count, so 10 steps give an output width of 17.
            ReportSettings.PageLayout.OutputWidth = 7 + _modelResults.iPD
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(210, 210, _sectionIndex, _sectionLists)
            _header.FirstSectionTitle = 1

            ' The loop variable is the shared _rowIndex field, so WriteNotes must reassign it
            ' before use, which it does.
            For _rowIndex = 1 To _modelResults.iPD
                ' The heading block repeats whenever the counter is zero, which happens at the
                ' start and after each reset below.
                If _linesOnPage = 0 Then
                    _header.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_header)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, _header)
                    ' This local ruler is rebuilt on every page and gives seven tab positions for
                    ' the two heading rows and the data rows.
                    Call ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5R, 1.5R, 2.1R, 2.6R, 3.5R, 3.6R, 6.0R, 0, 1, 1, 1, 1, _
                                 0, 0)
                    ReportPrinter.ApplyTabStops(ruler, _header)
                    ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, _
                               "", 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, _
                               StringTable.GetString(650404), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If
                _linesOnPage = _linesOnPage + 1
                ' The array is cleared for each row, so columns 5 and 7 stay empty when their
                ' conditions below do not fill them.
                ReDim _rowValues(7)
                ' The step number is offset by Intercept, so with Intercept 1 the first row shows
                ' 0.
                _rowValues(1) = _rowIndex - _modelResults.Mdl.Intercept
                If _modelResults.PD(_rowIndex).Varin > 0 Then
                    _rowValues(6) = _modelResults.Mdl.Terms(_modelResults.PD(_rowIndex).Varin).NameCase
                    ' The row whose offset step is zero shows 0 in both count columns.
                    If _rowIndex - _modelResults.Mdl.Intercept = 0 Then
                        _rowValues(3) = CStr(0)
                        _rowValues(4) = CStr(0)
                    Else
                        _rowValues(3) = _modelResults.PD(_rowIndex).NumTerms
                        _rowValues(4) = _modelResults.PD(_rowIndex).MX
                    End If
                Else
                    ' When Varin is zero or negative, a fixed label is shown with count 1 and 0.
                    _rowValues(6) = StringTable.GetString(387269)
                    _rowValues(3) = 1 : _rowValues(4) = 0
                End If
                ' Action 1 leaves column 7 empty, and any other action names the VarOut term
                ' there.
                If _modelResults.PD(_rowIndex).Action = 1 Then
                    _rowValues(2) = StringTable.GetString(521946)
                Else
                    _rowValues(2) = StringTable.GetString(951267)
                    _rowValues(7) = _modelResults.Mdl.Terms(_modelResults.PD(_rowIndex).VarOut).NameCase
                End If
                ' The column 5 value is formatted only when SSTotal is positive and is left blank
                ' otherwise.
                If _modelResults.SSTotal > 0.0R Then
                    _rowValues(5) = ValueFormatter.FormatValue(_modelResults.PD(_rowIndex).R2, _modelResults.Fmt(2))
                End If
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DecimalPlaces, _rowValues(3), DecimalPlaces, _
                           _rowValues(4), DecimalPlaces, _rowValues(5), 0, _rowValues(6), DecimalPlaces, _
                           _rowValues(7), DecimalPlaces, _header)
                ' A full page or the last row writes a blank line and resets the counter, so the
                ' next row starts a fresh heading.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = _modelResults.iPD Then
                    _linesOnPage = 0 : ReportPrinter.WriteBlankLine(_header)
                End If
            Next
        End Sub

        Private Sub WriteNotes()
            Dim ruler As ReportTypes.RulerType
            Dim TStr As String
            _betaNote = ""
            ' Positions NoInt to NAX are mapped through i to coefficient indexes, so any index 0
            ' starts the string with its bare value.
            For LoopIndex = _modelResults.Mdl.NoInt To _modelResults.NAX
                _rowIndex = _modelResults.i(LoopIndex)
                If _rowIndex = 0 Then
                    _betaNote = CStr(_modelResults.Mat.Beta(_rowIndex))
                ElseIf Len(_betaNote) = 0 Then
                    _betaNote = _modelResults.Mat.Beta(_rowIndex).ToString() & StringTable.GetString(1082591) & _modelResults.Mdl.XLab(_rowIndex)
                ElseIf _modelResults.Mat.Beta(_rowIndex) >= 0.0R Then
                    _betaNote &= StringTable.GetString(339469) & _modelResults.Mat.Beta(_rowIndex).ToString() & StringTable.GetString(1082591) & _modelResults.Mdl.XLab(_rowIndex)
                Else
                    _betaNote &= StringTable.GetString(1743) & Math.Abs(_modelResults.Mat.Beta(_rowIndex)).ToString() & StringTable.GetString(1082591) & _modelResults.Mdl.XLab(_rowIndex)
                End If
            Next
            TStr = StringTable.GetString(650234)
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, TStr)
            ReportSettings.PageLayout.OutputWidth = 8
            ReportPrinter.AddSectionEntry(153, 173, _sectionIndex, _sectionLists)
            _header.FirstSectionTitle = 1
            _header.TitleRuler = _rulers(2)
            _linesOnPage = 0
            ' Both arrays hold nine slots, and slot 0 is a zero placeholder.
            Dim HeadPos(8) As Integer
            Dim LineWidths(8) As Double
            HeadPos(0) = 0
            HeadPos(1) = _modelResults.FmtV(0) : HeadPos(2) = _modelResults.FmtV(1) : HeadPos(3) = _modelResults.FmtV(10)
            HeadPos(4) = _modelResults.FmtV(2) : HeadPos(5) = _modelResults.FmtV(12) : HeadPos(6) = _modelResults.FmtV(8)
            HeadPos(7) = _modelResults.FmtV(0) : HeadPos(8) = _modelResults.FmtV(8)
            LineWidths(0) = 0.0# : LineWidths(1) = 0.5 : LineWidths(2) = 1.8
            LineWidths(3) = 0.9 : LineWidths(4) = 0.9 : LineWidths(5) = 0.8
            LineWidths(6) = 0.7 : LineWidths(7) = 0.6 : LineWidths(8) = 0.7

            Call ReportPrinter.BuildRulerFromSpacing(ruler, DecimalPlaces, LineWidths, HeadPos)
            ReportPrinter.WriteTitleBlock(_header)
            ReportPrinter.ApplyTabStops(_rulers(1), _header)
            ReportPrinter.ApplyFormatting(_header, 1, 1)
            ReportPrinter.WriteSectionTitle(TStr, 0, _header)
            ReportPrinter.ApplyFormatting(_header, 0, 0)
            ReportPrinter.WriteBlankLine(_header)
            ' The label at YPos heads the equation line.
            ReportPrinter.WriteCells(_modelResults.Mdl.VLab(_modelResults.YPos) & StringTable.GetString(512827), 0, _header)
            ReportPrinter.WriteCells(_betaNote, 0, _header)
            ReportPrinter.WriteSectionBreaks(_header)
            ' The note is cleared after it is written, so a later call starts empty.
            _betaNote = ""
        End Sub
    End Class
End Namespace
