' Writes two per-coefficient report tables into the shared _document: one with estimate, standard
' error, statistic, probability and a marker, and one with estimate, standard error and a
' symmetric lower and upper bound. Both methods follow the same steps: append a note, set the
' output width, register a section, build a ruler from column widths and spacings, then loop over
' PlotColumn from _options.Mdl.NoInt to _options.NAX. The counter _linesOnPage decides when a
' heading block is written: zero means a fresh page, and it is set back to zero after each section
' break.
Namespace Reporting

    Partial Friend NotInheritable Class BoxPlotDataBuilder

        ''' <summary>
        ''' Cell buffer for the current row, rebuilt for each row; slot 0 is never assigned, so data
        ''' cells start at index 1.
        ''' </summary>
        Private _rowValues As Object()

        ''' <summary>
        ''' Writes the main table, with six data cells per row including a marker set from the
        ''' probability.
        ''' </summary>
        Private Sub WriteMainTable()

            ' Per-column format widths taken from _options.FmtV. They are paired with
            ' TabLocations1 when the ruler is built, so both arrays need the same nine entries.
            Dim varAry(8) As Integer
            Dim Tabs As ReportTypes.RulerType
            Dim Heading As String

            'Write notes
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(899252))

            'Write report
            ReportSettings.PageLayout.OutputWidth = 8 + Dimension

            ' Starting at zero makes the first pass of the loop write the heading block.
            _linesOnPage = 0
            ' The main table sets df from DFe before any rows are written; the alternate table
            ' leaves df as it is.
            _options.df = _options.DFe
            ReportPrinter.AddSectionEntry(145, 13, SectionCount, _sections)
            Title = ""

            _document.FirstSectionTitle = 1
            varAry(0) = 0
            varAry(1) = _options.FmtV(0)
            varAry(2) = _options.FmtV(1)
            varAry(3) = _options.FmtV(10)
            varAry(4) = _options.FmtV(12)
            varAry(5) = _options.FmtV(8)
            varAry(6) = _options.FmtV(0)
            varAry(7) = _options.FmtV(0)
            varAry(8) = _options.FmtV(8)
            ' Column spacings, matched to varAry by index; entry 0 is the left margin.
            Dim TabLocations1() As Double = New Double() {0.0, 0.5, 2.5, 0.8, 0.9, 0.8, 0.8, 0.7, 0.7}
            ' Fills Tabs and _rowCounter, which the heading rows and every WriteCellRow call below
            ' then use.
            ReportPrinter.BuildRulerFromSpacing(Tabs, _rowCounter, TabLocations1, varAry)
            For PlotColumn = _options.Mdl.NoInt To _options.NAX
                ' _options.i maps the display position to the index of a coefficient. All Mat and
                ' XLab lookups below use that index, not PlotColumn.
                CurrentCase = _options.i(PlotColumn)
                ' The heading block is written only at the top of a page: it sets the title ruler,
                ' writes the title, then writes three header rows with the table's own Tabs.
                If _linesOnPage = 0 Then
                    _document.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_document)
                    ReportPrinter.ApplyTabStops(_rulers(1), _document)
                    With _document
                        ReportPrinter.ApplyFormatting(_document, 1, 1)
                        Heading = StringTable.GetString(899317)
                        ReportPrinter.WriteSectionTitle(Heading, 0, _document)
                        ReportPrinter.WriteBlankLine(_document)
                        ReportPrinter.ApplyTabStops(Tabs, _document)
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(584088), 0, StringTable.GetString(128886), 0, StringTable.GetString(899368), 0, "", 0, "", 0, _document)
                        ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(899391), 0, "", 0, StringTable.GetString(796544), 0, _document)
                        ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(899426), 0, StringTable.GetString(817308), 0, StringTable.GetString(898812) & _options.AlphaTestsStr & StringTable.GetString(898819), 0, _document)
                        ReportPrinter.ApplyFormatting(_document, 0, 0)
                    End With
                End If
                _linesOnPage = _linesOnPage + 1
                _probMarker = ""
                ' When TvBeta holds the -1.7E+308 value, the marker stays empty. Otherwise TpBeta
                ' is compared with AlphaTests. For example, with AlphaTests 0.05, a TpBeta of 0.03
                ' picks the first string and 0.2 picks the second.
                If _options.Mat.TvBeta(CurrentCase) <> -1.7E+308 Then
                    If _options.Mat.TpBeta(CurrentCase) <= _options.AlphaTests Then _probMarker = StringTable.GetString(199614) Else _probMarker = StringTable.GetString(199621)
                End If
                ' This gives seven slots for six data cells, matching the count of 6 passed to
                ' WriteCellRow.
                _rowValues = New Object(6) {}
                _rowValues(1) = _options.Mdl.XLab(CurrentCase)
                _rowValues(2) = ValueFormatter.FormatValue(_options.Mat.Beta(CurrentCase), _options.Fmt(1))
                _rowValues(3) = ValueFormatter.FormatValue(_options.Mat.SeBeta(CurrentCase), _options.Fmt(10))
                _rowValues(4) = ValueFormatter.FormatValue(_options.Mat.TvBeta(CurrentCase), _options.Fmt(12))
                _rowValues(5) = ValueFormatter.FormatValue(_options.Mat.TpBeta(CurrentCase), _options.Fmt(8))
                _rowValues(6) = _probMarker
                ReportPrinter.WriteCellRow(6, _options.SkipChars, _rowValues, _rowCounter, _document)
                ' A section ends either when the page limit is reached or after the last
                ' coefficient. Setting _linesOnPage back to zero makes the next row start with a
                ' new heading block.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or PlotColumn = _options.NAX Then
                    ReportPrinter.WriteSectionBreaks(_document)
                    _linesOnPage = 0
                    ReportPrinter.InsertPageBreakIfNeeded(_document)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Writes the alternate table, with five data cells per row: label, estimate, standard
        ''' error and two bounds.
        ''' </summary>
        Private Sub WriteAlternateTable()

            Dim varAry(8) As Integer
            Dim Tabs As ReportTypes.RulerType
            Dim Heading As String

            'Write notes
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(899447))

            'Write report
            ReportSettings.PageLayout.OutputWidth = 7 + Dimension

            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(146, 3, SectionCount, _sections)
            _document.FirstSectionTitle = 1
            varAry(0) = 0
            varAry(1) = _options.FmtV(0)
            varAry(2) = _options.FmtV(1)
            varAry(3) = _options.FmtV(10)
            varAry(4) = _options.FmtV(1)
            varAry(5) = _options.FmtV(1)
            varAry(6) = _options.FmtV(0)
            varAry(7) = _options.FmtV(0)
            varAry(8) = _options.FmtV(0)
            ' Spacings for the alternate layout, matched by index to the widths in varAry above.
            Dim TabLocations2() As Double = New Double() {0.0, 0.5, 2.5, 0.8, 1.0, 1.0, 1.1, 0.6, 0.7}
            ReportPrinter.BuildRulerFromSpacing(Tabs, _rowCounter, TabLocations2, varAry)
            For PlotColumn = _options.Mdl.NoInt To _options.NAX
                CurrentCase = _options.i(PlotColumn)
                If _linesOnPage = 0 Then
                    _document.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_document)
                    ReportPrinter.ApplyTabStops(_rulers(1), _document)
                    With _document
                        ReportPrinter.ApplyFormatting(_document, 1, 1)
                        Heading = StringTable.GetString(899538)
                        ReportPrinter.WriteSectionTitle(Heading, 0, _document)
                        ReportPrinter.ApplyTabStops(Tabs, _document)
                        ReportPrinter.ApplyFormatting(_document, 1, 0)
                        ReportPrinter.WriteBlankLine(_document)
                        ' The first header row adds _options.ConfLevelStr to the captions of the
                        ' two bound columns.
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(584088), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) & _options.ConfLevelStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & _options.ConfLevelStr & StringTable.GetString(29085), 0, _document)
                        ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, _document)
                        ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(899615), 0, StringTable.GetString(899615), 0, _document)
                        ReportPrinter.ApplyFormatting(_document, 0, 0)
                    End With
                End If
                _linesOnPage = _linesOnPage + 1
                ' Six slots hold five data cells; slot 0 stays unset.
                _rowValues = New Object(5) {}
                _rowValues(1) = _options.Mdl.XLab(CurrentCase)
                _rowValues(2) = ValueFormatter.FormatValue(_options.Mat.Beta(CurrentCase), _options.Fmt(1))
                _rowValues(3) = ValueFormatter.FormatValue(_options.Mat.SeBeta(CurrentCase), _options.Fmt(10))
                ' Bounds are computed only when the standard error is positive; otherwise cells 4
                ' and 5 stay Nothing. Example: with Beta 2.0, SeBeta 0.5 and TTValue 2.0, the
                ' bounds are 2.0 − 1.0 = 1.0 and 2.0 + 1.0 = 3.0.
                If _options.Mat.SeBeta(CurrentCase) > 0 Then
                    _rowValues(4) = ValueFormatter.FormatValue(_options.Mat.Beta(CurrentCase) - _options.TTValue * _options.Mat.SeBeta(CurrentCase), _options.Fmt(1))
                    _rowValues(5) = ValueFormatter.FormatValue(_options.Mat.Beta(CurrentCase) + _options.TTValue * _options.Mat.SeBeta(CurrentCase), _options.Fmt(1))
                End If
                ReportPrinter.WriteCellRow(5, _options.SkipChars, _rowValues, _rowCounter, _document)
                ' Unlike the main table, a footer is written here before the section break: a
                ' blank line, then a line with TTValue formatted by Fmt(12).
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or PlotColumn = _options.NAX Then
                    _linesOnPage = 0
                    ReportPrinter.WriteBlankLine(_document)
                    ReportPrinter.WriteCells(StringTable.GetString(899630) & ValueFormatter.FormatValue(_options.TTValue, _options.Fmt(12)) & StringTable.GetString(198807), _rowCounter, _document)
                    ReportPrinter.WriteSectionBreaks(_document)
                    ReportPrinter.InsertPageBreakIfNeeded(_document)
                End If
            Next

        End Sub

    End Class
End Namespace
