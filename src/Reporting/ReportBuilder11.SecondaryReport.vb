' Writes two tables of per-row regression figures into the report through ReportPrinter, and each
' also adds a note to the notes panel. Both routines follow the same sequence: add a note, set the
' output width, reset `_lineCount`, register a section, build a column ruler from two parallel
' spacing arrays, then loop over the rows. Column headings are written whenever `_lineCount` is
' zero, and section breaks close each page or the final row. Both share the fields `_lineCount`,
' `_rowIndex`, `_rowIndex2`, `_rowValues` and `_header`, so they must not run interleaved. The
' first table divides sums of squares by `SSTotal`; the second prints the raw sums and
' correlations.
Option Strict Off
Option Explicit On
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder11

        ''' <summary>
        ''' Produces the table of proportions, where every numeric cell uses format 2.
        ''' </summary>
        Private Sub BuildSecondaryReport()
            ' Starts empty and is filled from the spacing arrays, then used for the column
            ' headings and data cells, while the title uses `_rulers(1)`.
            Dim ruler As ReportTypes.RulerType = Nothing
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(865285))
            ReportSettings.PageLayout.OutputWidth = 8 + Offset
            _lineCount = 0
            ' Registers this table as an entry in `_sections` at `_sectionIndex` before any text
            ' is written for it.
            ReportPrinter.AddSectionEntry(30, 5, _sectionIndex, _sections)

            _header.FirstSectionTitle = 1
            ' Both arrays have nine slots, 0 to 8, and each index pairs a format value with a
            ' spacing weight. Indexes 2 to 6 take `FmtV(2)`, matching the `Fmt(2)` used for data
            ' cells 2 to 6 below.
            Dim SmallVals(8) As Integer
            Dim LargeVals(8) As Double
            SmallVals(0) = 0
            SmallVals(1) = _regressionResult.FmtV(0)
            SmallVals(2) = _regressionResult.FmtV(2)
            SmallVals(3) = _regressionResult.FmtV(2)
            SmallVals(4) = _regressionResult.FmtV(2)
            SmallVals(5) = _regressionResult.FmtV(2)
            SmallVals(6) = _regressionResult.FmtV(2)
            SmallVals(7) = _regressionResult.FmtV(0)
            SmallVals(8) = _regressionResult.FmtV(0)
            LargeVals(0) = 0
            LargeVals(1) = 0.5
            LargeVals(2) = 2
            LargeVals(3) = 1
            LargeVals(4) = 1
            LargeVals(5) = 1
            LargeVals(6) = 1
            LargeVals(7) = 0.7
            LargeVals(8) = 0.7
            ReportPrinter.BuildRulerFromSpacing(ruler, _zeroIndex, LargeVals, SmallVals)
            ' `_rowIndex2` is a field used as the loop counter, so the page-break test can compare
            ' it with `NAX`. When `NAX` is below 1, nothing is written, not even headings.
            For _rowIndex2 = 1 To _regressionResult.NAX
                _rowIndex = _regressionResult.i(_rowIndex2)
                ' True on the first row and again after each break resets the counter, so every
                ' page repeats its title and headings.
                If _lineCount = 0 Then
                    _header.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_header)
                    ReportPrinter.ApplyTabStops(_rulers(1), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1163431), 0, _header)
                    ' Switches from the title ruler to the table's own ruler so the heading rows
                    ' line up with the data cells.
                    ReportPrinter.ApplyTabStops(ruler, _header)
                    ' Five heading rows of six columns each, stacked so that each column's caption
                    ' spans several lines.
                    ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(340985), 0, StringTable.GetString(1163477), 0, StringTable.GetString(50054), 0, "", 0, "", 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(1163500), 0, StringTable.GetString(1163523), 0, StringTable.GetString(1163550), 0, StringTable.GetString(650404), 0, StringTable.GetString(1163573), 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(1163594), 0, StringTable.GetString(863256), 0, StringTable.GetString(1163617), 0, StringTable.GetString(1163638), 0, StringTable.GetString(1163659), 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(1163682), 0, StringTable.GetString(1163709), 0, StringTable.GetString(1163730), 0, StringTable.GetString(1163749), 0, StringTable.GetString(1163762), 0, StringTable.GetString(1163777), 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(1163792), 0, StringTable.GetString(1163819), 0, StringTable.GetString(1163842), 0, StringTable.GetString(830514), 0, StringTable.GetString(831695), 0, StringTable.GetString(1163853), 0, _header)
                    ' Turns off the formatting switched on for the title and headings before the
                    ' data rows.
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If
                _lineCount = _lineCount + 1
                ' Re-created for each row, so no value from the previous row carries over. Slot 0
                ' stays unused because `WriteCellRow` is told there are six cells.
                ReDim _rowValues(6)
                _rowValues(1) = _regressionResult.Mdl.XLab(_rowIndex)
                _rowValues(2) = ValueFormatter.FormatValue(_regressionResult.Mat.Sqr2(_rowIndex), _regressionResult.Fmt(2))
                ' When `SSTotal` is zero or negative, cells 3 and 4 stay blank instead of dividing
                ' by it. For example, `IncSeqSS` of 12 with `SSTotal` of 48 shows 0.25.
                If _regressionResult.SSTotal > 0 Then
                    _rowValues(3) = ValueFormatter.FormatValue(_regressionResult.Mat.IncSeqSS(_rowIndex) / _regressionResult.SSTotal, _regressionResult.Fmt(2))
                    _rowValues(4) = ValueFormatter.FormatValue(_regressionResult.Mat.LastSS(_rowIndex) / _regressionResult.SSTotal, _regressionResult.Fmt(2))
                End If
                _rowValues(5) = ValueFormatter.FormatValue(_regressionResult.Mat.Smpr2(_rowIndex), _regressionResult.Fmt(2))
                ' Squaring drops the sign, so a partial correlation of -0.6 prints as 0.36.
                _rowValues(6) = ValueFormatter.FormatValue(_regressionResult.Mat.PartialCorr(_rowIndex) ^ 2, _regressionResult.Fmt(2))
                ReportPrinter.WriteCellRow(6, _regressionResult.SkipChars, _rowValues, _zeroIndex, _header)
                ' Breaks when the current page reaches the limit or on the last row. Resetting
                ' `_lineCount` makes the next row write its headings again.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _regressionResult.NAX Then
                    _lineCount = 0
                    ReportPrinter.WriteSectionBreaks(_header)
                    ReportPrinter.InsertPageBreakIfNeeded(_header)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Produces the table of raw sums of squares and unsquared correlations, using format 6 for
        ''' sums and format 2 for correlations.
        ''' </summary>
        Private Sub BuildReport()
            Dim ruler As ReportTypes.RulerType = Nothing
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1163874))
            ReportSettings.PageLayout.OutputWidth = 8 + Offset
            _lineCount = 0
            ' Registers a different section entry than the proportions table, using the same index
            ' and list.
            ReportPrinter.AddSectionEntry(34, 63, _sectionIndex, _sections)

            _header.FirstSectionTitle = 1
            Dim SmallVals1(8) As Integer
            Dim LargeVals1(8) As Double
            SmallVals1(0) = 0
            SmallVals1(1) = _regressionResult.FmtV(0)
            SmallVals1(2) = _regressionResult.FmtV(6)
            SmallVals1(3) = _regressionResult.FmtV(6)
            SmallVals1(4) = _regressionResult.FmtV(6)
            SmallVals1(5) = _regressionResult.FmtV(2)
            SmallVals1(6) = _regressionResult.FmtV(2)
            SmallVals1(7) = _regressionResult.FmtV(0)
            SmallVals1(8) = _regressionResult.FmtV(0)
            LargeVals1(0) = 0
            LargeVals1(1) = 0.5
            LargeVals1(2) = 2
            LargeVals1(3) = 1
            ' Columns 4 to 6 get narrower weights than in the proportions table. Indexes 2 to 4
            ' take `FmtV(6)`, matching the `Fmt(6)` sum cells.
            LargeVals1(4) = 0.9
            LargeVals1(5) = 0.85
            LargeVals1(6) = 0.85
            LargeVals1(7) = 0.7
            LargeVals1(8) = 0.7
            ReportPrinter.BuildRulerFromSpacing(ruler, _zeroIndex, LargeVals1, SmallVals1)
            For _rowIndex2 = 1 To _regressionResult.NAX
                _rowIndex = _regressionResult.i(_rowIndex2)
                If _lineCount = 0 Then
                    _header.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_header)
                    ReportPrinter.ApplyTabStops(_rulers(1), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(865367), 0, _header)
                    ' Unlike the proportions table, a blank line separates the title from the
                    ' three heading rows.
                    ReportPrinter.WriteBlankLine(_header)
                    ReportPrinter.ApplyTabStops(ruler, _header)
                    ReportPrinter.WriteRow("", 0, StringTable.GetString(821234), 0, StringTable.GetString(821283), 0, StringTable.GetString(329283), 0, "", 0, "", 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(799926), 0, StringTable.GetString(799926), 0, StringTable.GetString(799926), 0, StringTable.GetString(733815), 0, StringTable.GetString(803284), 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(799939), 0, StringTable.GetString(799939), 0, StringTable.GetString(799939), 0, StringTable.GetString(201047), 0, StringTable.GetString(201047), 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If
                _lineCount = _lineCount + 1
                ReDim _rowValues(6)
                _rowValues(1) = _regressionResult.Mdl.XLab(_rowIndex)
                ' Scales the `Sqr2` fraction back to a sum of squares with no guard on `SSTotal`.
                ' For example, 0.25 × 48 gives 12, and a zero total prints 0.
                _rowValues(2) = ValueFormatter.FormatValue(_regressionResult.Mat.Sqr2(_rowIndex) * _regressionResult.SSTotal, _regressionResult.Fmt(6))
                _rowValues(3) = ValueFormatter.FormatValue(_regressionResult.Mat.IncSeqSS(_rowIndex), _regressionResult.Fmt(6))
                _rowValues(4) = ValueFormatter.FormatValue(_regressionResult.Mat.LastSS(_rowIndex), _regressionResult.Fmt(6))
                ' Correlations keep their sign here, whereas the proportions table squares the
                ' partial correlation.
                _rowValues(5) = ValueFormatter.FormatValue(_regressionResult.Mat.SimpleCorr(_rowIndex), _regressionResult.Fmt(2))
                _rowValues(6) = ValueFormatter.FormatValue(_regressionResult.Mat.PartialCorr(_rowIndex), _regressionResult.Fmt(2))
                ReportPrinter.WriteCellRow(6, _regressionResult.SkipChars, _rowValues, _zeroIndex, _header)
                ' Same break rule as the proportions table: the next row, if there is one, repeats
                ' the title and headings.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _regressionResult.NAX Then
                    _lineCount = 0
                    ReportPrinter.WriteSectionBreaks(_header)
                    ReportPrinter.InsertPageBreakIfNeeded(_header)
                End If
            Next
        End Sub
    End Class
End Namespace
