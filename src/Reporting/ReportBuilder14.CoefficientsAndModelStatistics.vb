' Writes two paged report tables for a fitted model: a coefficients table with confidence bounds
' and a per-variable statistics table. Both methods follow the same steps: append a note, set
' output width from _labelWidth, register a section entry, build a column ruler, then loop over
' positions mapped through _model.i. Heading rows are written whenever _linesOnPage is zero. The
' counter is reset at the page limit or on the last row, which forces the heading again. The
' methods share _document, _rowValues, _rowIndex, _rowIndex2 and _linesOnPage, so each resets
' _linesOnPage before its loop.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder14

        ''' <summary>
        ''' Writes one row per variable with its label, Beta, SeBeta and a confidence interval Beta
        ''' ± TTValue*SeBeta. A footer stating TTValue closes each page and the table.
        ''' </summary>
        Private Sub WriteCoefficients()
            Dim fmtIV() As Integer
            Dim xCol() As Double
            Dim ruler As ReportTypes.RulerType
            Dim colTitle As String
            '
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1165471))
            ReportSettings.PageLayout.OutputWidth = 7 + _labelWidth
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(146, 3, _sectionIndex, _sectionLists)
            _document.FirstSectionTitle = 1
            ' fmtIV and xCol are parallel nine-entry arrays; each position pairs a format value
            ' with a spacing factor, and both are passed to BuildRulerFromSpacing together with
            ' ruler, which ApplyTabStops later uses for the data rows.
            fmtIV = New Integer() {0, _model.FmtV(0), _model.FmtV(1), _model.FmtV(10), _model.FmtV(1), _model.FmtV(1), _model.FmtV(0), _model.FmtV(0), _model.FmtV(0)}
            xCol = New Double() {0, 0.5, 2.0, 1, 1.1, 1.1, 1.1, 0.6, 0.7}
            ReportPrinter.BuildRulerFromSpacing(ruler, DoubleSpaced, xCol, fmtIV)
            '
            For _rowIndex2 = _model.Mdl.NoInt To _model.NAX
                _rowIndex = _model.i(_rowIndex2)
                ' Heading block: title, section title, then three column-heading rows. The first
                ' heading row embeds ConfLevelStr in the bound headings.
                If _linesOnPage = 0 Then
                    _document.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_document)
                    ReportPrinter.ApplyTabStops(_rulers(1), _document)
                    ReportPrinter.ApplyFormatting(_document, 1, 1)
                    colTitle = StringTable.GetString(1165530)
                    ReportPrinter.WriteSectionTitle(colTitle, 0, _document)
                    ReportPrinter.ApplyTabStops(ruler, _document)
                    ReportPrinter.ApplyFormatting(_document, 1, 0)
                    ReportPrinter.WriteBlankLine(_document)
                    ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) & _model.ConfLevelStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & _model.ConfLevelStr & StringTable.GetString(29085), 0, "", 0, _document)
                    ReportPrinter.ApplyFormatting(_document, 1, 1)
                    ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, "", 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(899615), 0, StringTable.GetString(899615), 0, "", 0, _document)
                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If
                _linesOnPage += 1
                ' New Object(5) gives cells 0 to 5; cell 0 stays Nothing, and cells 4 and 5 stay
                ' Nothing unless the interval is computed below.
                _rowValues = New Object(5) {}
                _rowValues(1) = _model.Mdl.XLab(_rowIndex)
                _rowValues(2) = ValueFormatter.FormatValue(_model.Mat.Beta(_rowIndex), _model.Fmt(1))
                _rowValues(3) = ValueFormatter.FormatValue(_model.Mat.SeBeta(_rowIndex), _model.Fmt(10))
                ' Bounds are printed only for a positive standard error. For example, Beta 2.0,
                ' SeBeta 0.5 and TTValue 2.1 give 2.0 - 1.05 = 0.95 and 2.0 + 1.05 = 3.05.
                If _model.Mat.SeBeta(_rowIndex) > 0.0 Then
                    _rowValues(4) = ValueFormatter.FormatValue(_model.Mat.Beta(_rowIndex) - _model.TTValue * _model.Mat.SeBeta(_rowIndex), _model.Fmt(1))
                    _rowValues(5) = ValueFormatter.FormatValue(_model.Mat.Beta(_rowIndex) + _model.TTValue * _model.Mat.SeBeta(_rowIndex), _model.Fmt(1))
                End If
                ReportPrinter.WriteCellRow(5, _model.SkipChars, _rowValues, DoubleSpaced, _document)
                ' At the page limit or on the last row, the footer and section breaks are written;
                ' zeroing _linesOnPage makes the next row repeat the heading.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _model.NAX Then
                    _linesOnPage = 0
                    ReportPrinter.WriteBlankLine(_document)
                    ReportPrinter.WriteCells(StringTable.GetString(899630) & ValueFormatter.FormatValue(_model.TTValue, _model.Fmt(12)) & StringTable.GetString(198807), DoubleSpaced, _document)
                    ReportPrinter.WriteSectionBreaks(_document)
                    ReportPrinter.InsertPageBreakIfNeeded(_document)
                End If
            Next
            '
        End Sub
        '
        '
        Private Sub WriteModelStatistics()
            ' Writes a model row followed by one row per variable. Each variable row holds values
            ' derived from LastSS, TvBeta, TpBeta and vif.
            Dim fmtIV() As Integer
            Dim xCol() As Double
            Dim ruler As ReportTypes.RulerType
            '
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(865430))
            ReportSettings.PageLayout.OutputWidth = 7 + _labelWidth
            _linesOnPage = 0
            ' df = N - NAX - 1; with N = 50 and NAX = 4 this gives 45, and the mean square below
            ' divides by df + 1 = 46.
            _model.df = _model.N - _model.NAX - 1
            ReportPrinter.AddSectionEntry(147, 72, _sectionIndex, _sectionLists)
            _document.FirstSectionTitle = 1
            fmtIV = New Integer() {0, _model.FmtV(0), _model.FmtV(2), _model.FmtV(6), _model.FmtV(12), _model.FmtV(8), _model.FmtV(8), _model.FmtV(8), _model.FmtV(8)}
            xCol = New Double() {0, 0.5, 2.0, 1, 1.0, 1.0, 1.0, 0.5, 0.5}
            ReportPrinter.BuildRulerFromSpacing(ruler, DoubleSpaced, xCol, fmtIV)
            '
            For _rowIndex2 = 0 To _model.NAX
                _rowIndex = _model.i(_rowIndex2)
                If _linesOnPage = 0 Then
                    _document.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_document)
                    ReportPrinter.ApplyTabStops(_rulers(1), _document)
                    ReportPrinter.ApplyFormatting(_document, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(865430), 0, _document)
                    ReportPrinter.ApplyTabStops(ruler, _document)
                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(1113277), 0, _document)
                    ReportPrinter.WriteRow("", 0, StringTable.GetString(650404), 0, StringTable.GetString(838557), 0, StringTable.GetString(862744), 0, StringTable.GetString(899426), 0, StringTable.GetString(1165619), 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(1165642), 0, StringTable.GetString(1165642), 0, StringTable.GetString(1165642), 0, StringTable.GetString(799954), 0, StringTable.GetString(1165661), 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(799963), 0, StringTable.GetString(1165686), 0, _document)
                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If
                _linesOnPage += 1
                _rowValues = New Object(6) {}
                If _rowIndex = 0 Then
                    _rowValues(2) = ValueFormatter.FormatValue(_model.RSquare, _model.Fmt(2))
                    _rowValues(3) = ValueFormatter.FormatValue(_model.MSE, _model.Fmt(6))
                    _rowValues(1) = StringTable.GetString(862792)
                Else
                    _rowValues(1) = _model.Mdl.XLab(_rowIndex)
                    ' Cells 2 to 6 are only filled when CheckMissing returns 0 for LastSS. Otherwise
                    ' only the label is printed.
                    If MathHelper.CheckMissing(_model.Mat.LastSS(_rowIndex)) = 0 Then
                        ' Removes the variable's LastSS from SSModel and divides by SSTotal. With
                        ' SSModel 80, LastSS 10 and SSTotal 100 this gives 0.70.
                        _rowValues(2) = ValueFormatter.FormatValue((_model.SSModel - _model.Mat.LastSS(_rowIndex)) / _model.SSTotal, _model.Fmt(2))
                        ' Adds LastSS back to the residual SSTotal - SSModel and divides by df +
                        ' 1. With the numbers above, (100 - 80 + 10) / 46 ≈ 0.652.
                        _rowValues(3) = ValueFormatter.FormatValue((_model.SSTotal - _model.SSModel + _model.Mat.LastSS(_rowIndex)) / (_model.df + 1), _model.Fmt(6))
                        If _model.MSE > 0.0 Then
                            ' Computed only when MSE is positive, otherwise cell 4 stays blank.
                            ' With NAX = 4 and TvBeta = 2 the value is 3 + 4 = 7.
                            _rowValues(4) = ValueFormatter.FormatValue(_model.NAX - 1 + _model.Mat.TvBeta(_rowIndex) * _model.Mat.TvBeta(_rowIndex), _model.Fmt(12))
                        End If
                        _rowValues(5) = ValueFormatter.FormatValue(_model.Mat.TpBeta(_rowIndex), _model.Fmt(8))
                        ' The check on vif keeps 1 / vif from dividing by zero; a vif of 4 prints
                        ' 1 - 0.25 = 0.75.
                        If _model.Mat.vif(_rowIndex) > 0.0 Then
                            _rowValues(6) = ValueFormatter.FormatValue(1 - 1 / _model.Mat.vif(_rowIndex), _model.Fmt(8))
                        End If
                    End If
                End If
                ReportPrinter.WriteCellRow(6, _model.SkipChars, _rowValues, DoubleSpaced, _document)
                ' Unlike the coefficients table, no footer is written here. Section breaks are
                ' written once after the loop ends.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _model.NAX Then
                    _linesOnPage = 0
                    ReportPrinter.InsertPageBreakIfNeeded(_document)
                End If
            Next
            '
            ReportPrinter.WriteSectionBreaks(_document)
        End Sub
        '
    End Class
End Namespace
