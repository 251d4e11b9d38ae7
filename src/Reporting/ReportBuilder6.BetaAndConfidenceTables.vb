' Writes three tables for a regression report, all sharing the class's paging state (_linesOnPage,
' _termIndex, _rowValues, _header). Each writer appends a note string to the notes box, sets the
' output width, registers a section entry and then loops over rows. In that loop it builds a
' header whenever _linesOnPage is zero, formats up to six cells, writes them, and resets the
' counter with a page break once the page limit is reached. The first two tables have one row per
' index from 0 to Rob.iter - 1, and the third has one row per model term.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder6

        Private Sub WriteMaxChangeTable()
            Call NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1165136))

            'Compute Values
            ReportSettings.PageLayout.OutputWidth = 7 + _regressionModel.Rob.iter
            _linesOnPage = 0
            Call ReportPrinter.AddSectionEntry(8, 3, _sectionIndex, _sectionList)
            _header.FirstSectionTitle = 1

            ' When Rob.iter is 0 the body never runs, so no header is built and, with _linesOnPage
            ' still 0, no trailing blank line is written.
            For _termIndex = 0 To _regressionModel.Rob.iter - 1

                ' A header is built at the section start and again after every page break, because
                ' the break resets _linesOnPage to 0.
                If _linesOnPage = 0 Then
                    Call RegressionEngine2.BuildReportHeader(21, 0, _header, _rulers, _labels2, _regressionModel)

                End If
                _linesOnPage = _linesOnPage + 1
                'Place Values
                ReDim _rowValues(6)
                _rowValues(1) = _termIndex
                _rowValues(2) = ValueFormatter.FormatValue(_regressionModel.Rob.MaxChange(_termIndex), _regressionModel.FmtT)
                _rowValues(3) = ValueFormatter.FormatValue(_regressionModel.Rob.R25(_termIndex), _regressionModel.FmtY)
                _rowValues(4) = ValueFormatter.FormatValue(_regressionModel.Rob.R50(_termIndex), _regressionModel.FmtY)
                _rowValues(5) = ValueFormatter.FormatValue(_regressionModel.Rob.R75(_termIndex), _regressionModel.FmtY)
                _rowValues(6) = ValueFormatter.FormatValue(_regressionModel.Rob.R100(_termIndex), _regressionModel.FmtY)
                ' Each of the six cells is passed together with _defaultIndex.
                Call ReportPrinter.WriteRow(_rowValues(1), _defaultIndex, _rowValues(2), _defaultIndex, _rowValues(3), _defaultIndex, _rowValues(4), _defaultIndex, _rowValues(5), _defaultIndex, _rowValues(6), _defaultIndex, _header)

                'If page is full then send current page & head a new

                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _termIndex = _regressionModel.Rob.iter Then

                    ' Resetting the counter here makes the next row start a new page with a fresh
                    ' header.
                    _linesOnPage = 0
                    Call ReportPrinter.InsertPageBreakIfNeeded(_header)
                End If
            Next _termIndex
            If _linesOnPage <> 0 Then
                ' Closes a partly filled last page with a blank line.
                Call ReportPrinter.WriteBlankLine(_header)
            End If
        End Sub

        Private Sub WriteBetaTable()
            Dim i25 As Integer
            Call NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1166762))

            'Compute Values
            ReportSettings.PageLayout.OutputWidth = 7 + _regressionModel.Rob.iter
            _linesOnPage = 0
            Call ReportPrinter.AddSectionEntry(4, 3, _sectionIndex, _sectionList)
            _header.FirstSectionTitle = 1

            For _termIndex = 0 To _regressionModel.Rob.iter - 1

                If _linesOnPage = 0 Then
                    Call RegressionEngine2.BuildReportHeader(20, 0, _header, _rulers, _labels2, _regressionModel)
                End If
                _linesOnPage = _linesOnPage + 1

                'Place Values
                ReDim _rowValues(6)
                _rowValues(1) = _termIndex
                _rowValues(2) = ValueFormatter.FormatValue(_regressionModel.Rob.MaxChange(_termIndex), _regressionModel.FmtT)
                ' Counts one extra column for the intercept unless NoInt is 1.
                If _regressionModel.Mdl.NoInt = 1 Then
                    i25 = 0
                Else
                    i25 = 1 'intercept
                End If

                ' Columns 1 to 4 land in cells 3 to 6, and any later columns are skipped by the
                ' check below.
                For _columnIndex = 1 To _regressionModel.NAX + i25

                    _labelOffset = _regressionModel.i(_columnIndex)
                    If _columnIndex <= 4 Then
                        ' The Beta column index shifts with NoInt: with NoInt = 0 and a label
                        ' offset of 1, it reads column 0; with NoInt = 1 it reads column 1.
                        _rowValues(_columnIndex + 2) = ValueFormatter.FormatValue(_regressionModel.Rob.Beta(_termIndex, _labelOffset - 1 + _regressionModel.Mdl.NoInt), _regressionModel.FmtBeta)
                    End If
                Next _columnIndex
                Call ReportPrinter.WriteRow(_rowValues(1), _defaultIndex, _rowValues(2), _defaultIndex, _rowValues(3), _defaultIndex, _rowValues(4), _defaultIndex, _rowValues(5), _defaultIndex, _rowValues(6), _defaultIndex, _header)
                'If page is full then send current page & head a new

                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _termIndex = _regressionModel.Rob.iter Then
                    ' As in the max-change table, a full page forces a new header on the next row.
                    _linesOnPage = 0
                    Call ReportPrinter.InsertPageBreakIfNeeded(_header)
                End If
            Next _termIndex
            If _linesOnPage <> 0 Then
                Call ReportPrinter.WriteBlankLine(_header)
            End If

        End Sub

        Private Sub BuildConfidenceSection()
            Call NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1165471))

            'Compute Values
            ReportSettings.PageLayout.OutputWidth = CInt(7 + _regressionModel.MC * 1.5)
            _linesOnPage = 0
            Call ReportPrinter.AddSectionEntry(146, 3, _sectionIndex, _sectionList)
            _header.FirstSectionTitle = 1

            ' Runs from NoInt through NAX inclusive, and each position is mapped through i to the
            ' term used for labels and matrix lookups.
            For _alphaIndex = _regressionModel.Mdl.NoInt To _regressionModel.NAX
                _termIndex = _regressionModel.i(_alphaIndex)
                If _linesOnPage = 0 Then
                    Call RegressionEngine2.BuildReportHeader(6, 0, _header, _rulers, _labels2, _regressionModel)
                End If
                _linesOnPage = _linesOnPage + 1
                'Place Values
                ReDim _rowValues(6)
                _rowValues(1) = _regressionModel.Mdl.XLab(_termIndex)
                _rowValues(2) = ValueFormatter.FormatValue(_regressionModel.Mat.Beta(_termIndex), _regressionModel.FmtBeta)
                _rowValues(3) = ValueFormatter.FormatValue(_regressionModel.Mat.SeBeta(_termIndex), _regressionModel.FmtBeta)

                ' The interval cells stay empty when SeBeta is zero or negative; otherwise they
                ' hold Beta ± TTValue·SeBeta, so Beta 2.0, SeBeta 0.5 and TTValue 2.0 give 1.0 and
                ' 3.0.
                If _regressionModel.Mat.SeBeta(_termIndex) > 0.0 Then

                    _rowValues(4) = ValueFormatter.FormatValue(_regressionModel.Mat.Beta(_termIndex) - _regressionModel.TTValue * _regressionModel.Mat.SeBeta(_termIndex), _regressionModel.FmtBeta)
                    _rowValues(5) = ValueFormatter.FormatValue(_regressionModel.Mat.Beta(_termIndex) + _regressionModel.TTValue * _regressionModel.Mat.SeBeta(_termIndex), _regressionModel.FmtBeta)
                End If
                _rowValues(6) = ValueFormatter.FormatValue(_regressionModel.Mat.StdBeta(_termIndex), _regressionModel.FmtBeta)


                ' Writes all six cells in one call, with SkipChars taken from the model.
                Call ReportPrinter.WriteCellRow(6, _regressionModel.SkipChars, _rowValues, _defaultIndex, _header)

                'If page is full then send current page & head a new

                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _alphaIndex = _regressionModel.NAX Then
                    _linesOnPage = 0
                    ' The footer shows the TTValue used for the interval bounds and is written on
                    ' each full page and after the last term. Because of that, this section needs
                    ' no trailing blank line after the loop.
                    Call ReportPrinter.WriteCells(StringTable.GetString(899630) & ValueFormatter.FormatValue(_regressionModel.TTValue, _regressionModel.FmtT) & StringTable.GetString(198807), _defaultIndex, _header)
                    Call ReportPrinter.WriteBlankLine(_header)
                    Call ReportPrinter.InsertPageBreakIfNeeded(_header)
                End If
            Next _alphaIndex
        End Sub

    End Class
End Namespace
