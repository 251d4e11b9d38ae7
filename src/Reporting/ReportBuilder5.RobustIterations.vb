' Writes the robust-fitting and coefficient tables of a regression report into paged output
' through ReportPrinter. Each builder appends a note to the notes box, sets the output width and
' registers a section entry. It then loops over rows, writing the title block and column headings
' whenever _linesOnPage is zero, and fills _rowValues for each row before writing it. The fields
' _linesOnPage, _rowIndex, _rowValues, _header and _rulers are shared with ReportPrinter calls,
' and setting _linesOnPage back to zero is what makes the next row repeat the headings on a new
' page.
Namespace Reporting

    Friend NotInheritable Partial Class ReportBuilder5

        ''' <summary>
        ''' Writes one row per robust iteration, from 0 to Rob.iter - 1, showing MaxChange and the
        ''' R25, R50, R75 and R100 values; with Rob.iter at zero the loop is skipped and only the
        ''' note and section entry are written.
        ''' </summary>
        Private Sub FillRobustnessTable()
            Dim formats() As Integer
            Dim spacing() As Double
            Dim ruler As ReportTypes.RulerType

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1165136))
            ' The width grows with the iteration count, so 3 iterations give a width of 10.
            ReportSettings.PageLayout.OutputWidth = 7 + _model.Rob.iter
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(8, 3, _sectionCount, _sectionLists)
            _header.FirstSectionTitle = 1

            formats = New Integer() {0, _model.FmtV(0), _model.FmtV(12), _model.FmtV(14), _model.FmtV(14), _model.FmtV(14), _model.FmtV(14), _model.FmtV(0), _model.FmtV(0)}
            spacing = New Double() {0, 0.5, 2, 1, 1, 1.1, 1, 0.5, 0.5}
            ' This ruler sets the tab stops for the heading and data rows; it is applied on each
            ' page after the title block's ruler from _rulers(1).
            ReportPrinter.SetRulerSixTabStops(ruler, 7L, 0.5, 2, 2.25, 3.5, 4.75, 6, 7.25, 0, 1, 0, 0, 0, 0, 0)

            For _rowIndex = 0 To _model.Rob.iter - 1
                ' True before the first row and after every page reset, so each page starts with
                ' its own title and two heading lines.
                If _linesOnPage = 0 Then
                    _header.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_header)
                    ReportPrinter.ApplyTabStops(_rulers(1), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1165183), 0, _header)
                    ReportPrinter.ApplyTabStops(ruler, _header)
                    ReportPrinter.WriteCells(StringTable.GetString(841897), 0, StringTable.GetString(841908), 0, StringTable.GetString(1165246), 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(808514), 0, StringTable.GetString(1165410), 0, StringTable.GetString(1165433), 0, StringTable.GetString(1165442), 0, StringTable.GetString(1165451), 0, StringTable.GetString(1165460), 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If
                _linesOnPage += 1
                ' ReDim clears every slot on each row; index 0 is not used, and slots 1 to 6 match
                ' the six columns.
                ReDim _rowValues(6)
                ' Iterations are numbered from zero, as in the Rob arrays.
                _rowValues(1) = _rowIndex
                _rowValues(2) = ValueFormatter.FormatValue(_model.Rob.MaxChange(_rowIndex), _model.Fmt(12))
                _rowValues(3) = ValueFormatter.FormatValue(_model.Rob.R25(_rowIndex), _model.Fmt(14))
                _rowValues(4) = ValueFormatter.FormatValue(_model.Rob.R50(_rowIndex), _model.Fmt(14))
                _rowValues(5) = ValueFormatter.FormatValue(_model.Rob.R75(_rowIndex), _model.Fmt(14))
                _rowValues(6) = ValueFormatter.FormatValue(_model.Rob.R100(_rowIndex), _model.Fmt(14))
                ' Data cells pass _sectionNumber, while heading cells pass 0.
                ReportPrinter.WriteRow(_rowValues(1), _sectionNumber, _rowValues(2), _sectionNumber, _rowValues(3), _sectionNumber, _rowValues(4), _sectionNumber, _rowValues(5), _sectionNumber, _rowValues(6), _sectionNumber, _header)
                ' When the current page reaches PageLimit, the counter is reset so the next row
                ' reprints the headings, and then a page break is requested.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = _model.Rob.iter Then
                    _linesOnPage = 0
                    ReportPrinter.InsertPageBreakIfNeeded(_header)
                End If
            Next
            ' A blank line closes the table only when rows were written after the last page reset.
            If _linesOnPage <> 0 Then
                ReportPrinter.WriteBlankLine(_header)
            End If
        End Sub

        ''' <summary>
        ''' Writes one row per robust-fitting iteration: the iteration number, its largest change
        ''' and the first four coefficients of that iteration's fit (the intercept first when the
        ''' model has one).
        ''' </summary>
        Private Sub BuildSecondReport()
            Dim ruler As ReportTypes.RulerType
            Dim intercept, k As Integer

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1247438))
            ' The width here is one wider than in the robustness table, so 3 iterations give 11.
            ReportSettings.PageLayout.OutputWidth = 8 + _model.Rob.iter
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(4, 3, _sectionCount, _sectionLists)
            _header.FirstSectionTitle = 1
            ReportPrinter.SetRulerSixTabStops(ruler, 7L, 0.5, 2.1, 3.35, 4.6, 5.85, 7.1, 7.6, 0, 1, 1, 1, 1, 1, 1)
            ' The intercept adds one coefficient column, so NX = 2 gives 3 numbered columns with
            ' an intercept and 2 without, and any count is capped at 4.
            intercept = If(_model.Mdl.NoInt = 1, 0, 1)

            For _rowIndex = 0 To _model.Rob.iter - 1
                If _linesOnPage = 0 Then
                    _header.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_header)
                    ReportPrinter.ApplyTabStops(_rulers(1), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1247438), 0, _header)
                    ReportPrinter.WriteBlankLine(_header)
                    ReportPrinter.ApplyTabStops(ruler, _header)
                    ' The first four coefficients are headed by their numbers, from 0 with an
                    ' intercept and from 1 without.
                    ReDim _rowValues(4)
                    ' Heading slots past the column count stay unset, so fewer than four
                    ' coefficients leave the trailing headings blank.
                    For k = 1 To Math.Min(4, _model.NX + intercept)
                        _rowValues(k) = StringTable.GetString(1247503) & CStr(k - 1 + _model.Mdl.NoInt) & StringTable.GetString(36888)
                    Next
                    ReportPrinter.WriteCells("", 0, StringTable.GetString(1247236), 0, _header)
                    ReportPrinter.WriteCells(StringTable.GetString(1168057), 0, StringTable.GetString(1247259), 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(808574), 0, StringTable.GetString(821958), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If
                _linesOnPage += 1
                ' The array must be resized from the heading's 4 slots to 6, because column 1
                ' holds the iteration and column 2 the largest change.
                ReDim _rowValues(6)
                _rowValues(1) = _rowIndex
                _rowValues(2) = ValueFormatter.FormatValue(_model.Rob.MaxChange(_rowIndex), _model.Fmt(7))
                ' Each coefficient is read through _model.i, so with NoInt = 0 and i(1) = 1 the
                ' first column reads Beta column 0 of that iteration.
                For k = 1 To Math.Min(4, _model.NAX + intercept)
                    _rowValues(k + 2) = ValueFormatter.FormatValue(_model.Rob.Beta(_rowIndex, _model.i(k) - 1 + _model.Mdl.NoInt), _model.Fmt(1))
                Next
                ReportPrinter.WriteRow(_rowValues(1), _sectionNumber, _rowValues(2), _sectionNumber, _rowValues(3), _sectionNumber, _rowValues(4), _sectionNumber, _rowValues(5), _sectionNumber, _rowValues(6), _sectionNumber, _header)
                ' Only the page limit resets the counter here, so headings repeat only on a new
                ' page.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                    _linesOnPage = 0
                    ReportPrinter.InsertPageBreakIfNeeded(_header)
                End If
            Next
            ' Section breaks are written only if rows remain after the last page reset.
            If _linesOnPage <> 0 Then ReportPrinter.WriteSectionBreaks(_header)
        End Sub

        ''' <summary>
        ''' Has an empty body, so calling it changes no state.
        ''' </summary>
        Private Sub ClearState()
        End Sub

        ''' <summary>
        ''' Writes one row per model term with its label, estimate, standard error and confidence
        ''' bounds, computed as the estimate plus or minus TTValue times the standard error.
        ''' </summary>
        Private Sub BuildCoefficientReport()
            Dim formats() As Integer
            Dim spacing() As Double
            Dim ruler As ReportTypes.RulerType
            Dim title As String

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1165471))
            ' Unlike the robustness tables, the width depends on _baseOffset and not on the
            ' iteration count.
            ReportSettings.PageLayout.OutputWidth = 7 + _baseOffset
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(146, 3, _sectionCount, _sectionLists)
            _header.FirstSectionTitle = 1

            formats = New Integer() {0, _model.FmtV(0), _model.FmtV(1), _model.FmtV(10), _model.FmtV(1), _model.FmtV(1), _model.FmtV(0), _model.FmtV(0), _model.FmtV(0)}
            spacing = New Double() {0, 0.5, 2.3, 1, 1.1, 1.1, 1.1, 0.6, 0.7}
            ' This ruler is built from the spacing and format arrays, unlike the fixed tab stops
            ' in the robustness tables.
            ReportPrinter.BuildRulerFromSpacing(ruler, _sectionNumber, spacing, formats)

            ' The loop starts at NoInt, so index 0 is included only with an intercept, which gives
            ' NAX - NoInt + 1 rows; each position is mapped to a term index through _model.i.
            For _rowIndex2 = _model.Mdl.NoInt To _model.NAX
                _rowIndex = _model.i(_rowIndex2)
                If _linesOnPage = 0 Then
                    _header.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_header)
                    ReportPrinter.ApplyTabStops(_rulers(1), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    title = StringTable.GetString(1165530)
                    ReportPrinter.WriteSectionTitle(title, 0, _header)
                    ReportPrinter.ApplyTabStops(ruler, _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 0)
                    ReportPrinter.WriteBlankLine(_header)
                    ' The bound headings embed the confidence level string, so they follow the
                    ' model's chosen level.
                    ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) & _model.ConfLevelStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & _model.ConfLevelStr & StringTable.GetString(29085), 0, "", 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, "", 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(899615), 0, StringTable.GetString(899615), 0, "", 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If
                _linesOnPage += 1
                ' Five slots are used, and ReDim leaves the bounds empty unless they are computed
                ' below.
                ReDim _rowValues(5)
                _rowValues(1) = _model.Mdl.XLab(_rowIndex)
                _rowValues(2) = ValueFormatter.FormatValue(_model.Mat.Beta(_rowIndex), _model.Fmt(1))
                _rowValues(3) = ValueFormatter.FormatValue(_model.Mat.SeBeta(_rowIndex), _model.Fmt(10))
                ' Bounds are computed only for a positive standard error; for example, Beta 2.0,
                ' SE 0.5 and TTValue 2.0 give 1.0 and 3.0.
                If _model.Mat.SeBeta(_rowIndex) > 0 Then
                    _rowValues(4) = ValueFormatter.FormatValue(_model.Mat.Beta(_rowIndex) - _model.TTValue * _model.Mat.SeBeta(_rowIndex), _model.Fmt(1))
                    _rowValues(5) = ValueFormatter.FormatValue(_model.Mat.Beta(_rowIndex) + _model.TTValue * _model.Mat.SeBeta(_rowIndex), _model.Fmt(1))
                End If
                ' WriteCellRow writes the first five slots and is passed _model.SkipChars.
                ReportPrinter.WriteCellRow(5, _model.SkipChars, _rowValues, _sectionNumber, _header)
                ' At the page limit or after the last term, a footnote with the t value, section
                ' breaks and a page break are written, so the footnote ends every page of the
                ' table; resetting the counter makes any later row reprint the headings.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _model.NAX Then
                    _linesOnPage = 0
                    ReportPrinter.WriteBlankLine(_header)
                    ReportPrinter.WriteCells(StringTable.GetString(899630) & ValueFormatter.FormatValue(_model.TTValue, _model.Fmt(12)) & StringTable.GetString(198807), _sectionNumber, _header)
                    ReportPrinter.WriteSectionBreaks(_header)
                    ReportPrinter.InsertPageBreakIfNeeded(_header)
                End If
            Next
        End Sub

    End Class

End Namespace
