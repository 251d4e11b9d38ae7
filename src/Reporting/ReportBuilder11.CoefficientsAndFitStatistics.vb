' Writes two regression report tables: a coefficient table with standard errors and confidence
' bounds, and a fit-statistics table with R-squared change, mean squares and per-predictor
' figures. Both methods follow the same sequence: append a notes title, reset _lineCount, register
' a section entry, build a column ruler, then loop over predictor positions, mapping each position
' through _regressionResult.i to a row index. Column headings are written whenever _lineCount is
' zero, which happens on the first row and after each page-limit or last-row reset. The loop
' counters, _rowValues and _header are fields shared across the partial class rather than locals.
Namespace Reporting
Friend NotInheritable Partial Class ReportBuilder11

    ''' <summary>
    ''' One row per predictor position from Mdl.NoInt through NAX, so a nonzero NoInt skips the
    ''' leading positions.
    ''' </summary>
    Private Sub WriteCoefficientTable()

        Dim groupTitle As String
        Dim TR As ReportTypes.RulerType
        Dim Acc() As Integer

        With _panel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1165471))   'Notes Title
        End With

        ReportSettings.PageLayout.OutputWidth = 7 + Offset
        _lineCount = 0

        'Output Title1
        ReportPrinter.AddSectionEntry(146, 3, _sectionIndex, _sections)
        _header.FirstSectionTitle = 1

        'Set Up Ruler
        Acc = New Integer() {0, _regressionResult.FmtV(0), _regressionResult.FmtV(1), _regressionResult.FmtV(10), _regressionResult.FmtV(1), _regressionResult.FmtV(1), _regressionResult.FmtV(0), _regressionResult.FmtV(0), _regressionResult.FmtV(0)}
        ReportPrinter.BuildRulerFromSpacing(TR, _zeroIndex, New Double() {0, 0.5, 2.1, 1.1, 1.1, 1.1, 1.1, 0.6, 0.7}, Acc)

        'Output Rows One At a Time
        For _rowIndex2 = _regressionResult.Mdl.NoInt To _regressionResult.NAX
            ' _rowIndex2 is the display position; i maps it to the index used for XLab, Beta and
            ' SeBeta.
            _rowIndex = _regressionResult.i(_rowIndex2)

            'Output Column Headings
            If _lineCount = 0 Then

                _header.TitleRuler = _rulers(2)

                ReportPrinter.WriteTitleBlock(_header)
                ReportPrinter.ApplyTabStops(_rulers(1), _header)
                ReportPrinter.ApplyFormatting(_header, 1, 1)

                groupTitle = StringTable.GetString(1165530)
                ReportPrinter.WriteSectionTitle(groupTitle, 0, _header)
                ReportPrinter.ApplyTabStops(TR, _header)
                ReportPrinter.ApplyFormatting(_header, 1, 0)
                ReportPrinter.WriteBlankLine(_header)

                'Column Headings
                ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) & _regressionResult.ConfLevelStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & _regressionResult.ConfLevelStr & StringTable.GetString(29085), 0, "", 0, _header)

                ReportPrinter.ApplyFormatting(_header, 1, 1)

                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, "", 0, _header)        'Title Heading for table
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(899615), 0, StringTable.GetString(899615), 0, "", 0, _header)        'Beginning Table ruler and headers

                ReportPrinter.ApplyFormatting(_header, 0, 0)
            End If

            _lineCount = _lineCount + 1

            'Output the Data
            ReDim _rowValues(5)

            _rowValues(1) = _regressionResult.Mdl.XLab(_rowIndex)
            _rowValues(2) = ValueFormatter.FormatValue(_regressionResult.Mat.Beta(_rowIndex), _regressionResult.Fmt(1))
            _rowValues(3) = ValueFormatter.FormatValue(_regressionResult.Mat.SeBeta(_rowIndex), _regressionResult.Fmt(10))

            ' Bounds are Beta ± TTValue·SeBeta, computed only for a positive standard error; for
            ' example, Beta 2.0, SeBeta 0.5 and TTValue 2.0 give 1.0 and 3.0.
            If _regressionResult.Mat.SeBeta(_rowIndex) > 0 Then
                _rowValues(4) = ValueFormatter.FormatValue(_regressionResult.Mat.Beta(_rowIndex) - _regressionResult.TTValue * _regressionResult.Mat.SeBeta(_rowIndex), _regressionResult.Fmt(1))
                _rowValues(5) = ValueFormatter.FormatValue(_regressionResult.Mat.Beta(_rowIndex) + _regressionResult.TTValue * _regressionResult.Mat.SeBeta(_rowIndex), _regressionResult.Fmt(1))
            End If

            ReportPrinter.WriteCellRow(5, _regressionResult.SkipChars, _rowValues, _zeroIndex, _header)

            'If this is the last row, output the ruler
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _regressionResult.NAX Then

                _lineCount = 0
                ReportPrinter.WriteBlankLine(_header)

                ' The footnote line reports the critical value TTValue used for the bounds,
                ' formatted with Fmt(12).
                ReportPrinter.WriteCells(StringTable.GetString(899630) & ValueFormatter.FormatValue(_regressionResult.TTValue, _regressionResult.Fmt(12)) & StringTable.GetString(198807), _zeroIndex, _header)

                ReportPrinter.WriteSectionBreaks(_header)
                ReportPrinter.InsertPageBreakIfNeeded(_header)
            End If

        Next _rowIndex2

    End Sub

    Private Sub WriteFitStatistics()

        Dim rw As ReportTypes.RulerType
        Dim Acc() As Integer

        With _panel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(865430))    'Notes Title
        End With

        ReportSettings.PageLayout.OutputWidth = 7 + Offset
        _lineCount = 0

        ' Residual degrees of freedom; for example, N = 50 and NAX = 3 give 46. The value is
        ' stored back on the result and used below as df + 1.
        _regressionResult.df = _regressionResult.N - _regressionResult.NAX - 1

        'Output Title1
        ReportPrinter.AddSectionEntry(147, 72, _sectionIndex, _sections)
        _header.FirstSectionTitle = 1

        'Set Up Ruler
        Acc = New Integer() {0, _regressionResult.FmtV(0), _regressionResult.FmtV(2), _regressionResult.FmtV(6), _regressionResult.FmtV(12), _regressionResult.FmtV(8), _regressionResult.FmtV(8), _regressionResult.FmtV(8), _regressionResult.FmtV(8)}
        ReportPrinter.BuildRulerFromSpacing(rw, _zeroIndex, New Double() {0, 0.5, 2.0, 1.0, 1.0, 1.0, 1.0, 0.5, 0.5}, Acc)

        'Output Rows One At a Time
        For _rowIndex2 = 0 To _regressionResult.NAX
            _rowIndex = _regressionResult.i(_rowIndex2)

            'Output Column Headings
            If _lineCount = 0 Then
                _header.TitleRuler = _rulers(2)
                ReportPrinter.WriteTitleBlock(_header)
                ReportPrinter.ApplyTabStops(_rulers(1), _header)
                ReportPrinter.ApplyFormatting(_header, 1, 1)

                ReportPrinter.WriteSectionTitle(StringTable.GetString(865430), 0, _header)
                ReportPrinter.ApplyTabStops(rw, _header)

                ' A spanning label over the last column only, written above the main heading rows.
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(1113277), 0, _header)

                'Table Title Heading
                ReportPrinter.WriteRow("", 0, StringTable.GetString(650404), 0, StringTable.GetString(838557), 0, StringTable.GetString(862744), 0, StringTable.GetString(899426), 0, StringTable.GetString(1165619), 0, _header)

                'Beginning Table ruler and Column headers
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(1165642), 0, StringTable.GetString(1165642), 0, StringTable.GetString(1165642), 0, StringTable.GetString(799954), 0, StringTable.GetString(1165661), 0, _header)

                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(799963), 0, StringTable.GetString(1165686), 0, _header)
                ReportPrinter.ApplyFormatting(_header, 0, 0)
            End If

            _lineCount = _lineCount + 1

            ' Clearing the array matters because later cells are filled conditionally.
            ReDim _rowValues(6)

            ' Index 0 shows the model-wide RSquare and MSE under a fixed label; other indexes show
            ' statistics for that predictor.
            If _rowIndex = 0 Then
                _rowValues(2) = ValueFormatter.FormatValue(_regressionResult.RSquare, _regressionResult.Fmt(2)) 'rsquared value
                _rowValues(3) = ValueFormatter.FormatValue(_regressionResult.MSE, _regressionResult.Fmt(6)) 'MSE value
                _rowValues(1) = StringTable.GetString(862792)
            Else
                _rowValues(1) = _regressionResult.Mdl.XLab(_rowIndex)

                ' The remaining cells are filled only when CheckMissing returns 0 for LastSS;
                ' otherwise the row shows just the label.
                If MathHelper.CheckMissing(_regressionResult.Mat.LastSS(_rowIndex)) = 0 Then
                    ' R-squared change is (SSModel − LastSS) / SSTotal; with SSModel 80, LastSS 60
                    ' and SSTotal 100, this gives 0.20.
                    _rowValues(2) = ValueFormatter.FormatValue((_regressionResult.SSModel - _regressionResult.Mat.LastSS(_rowIndex)) / _regressionResult.SSTotal, _regressionResult.Fmt(2)) 'R2 Change

                    ' With the same numbers and df 46, this gives (100 − 80 + 60) / 47 = 80 / 47 ≈
                    ' 1.70.
                    _rowValues(3) = ValueFormatter.FormatValue((_regressionResult.SSTotal - _regressionResult.SSModel + _regressionResult.Mat.LastSS(_rowIndex)) / (_regressionResult.df + 1), _regressionResult.Fmt(6))

                    If _regressionResult.MSE > 0 Then
                        ' Written only when MSE is positive; the value is NAX − 1 plus the squared
                        ' t value, so NAX 3 and t 2 give 6.
                        _rowValues(4) = ValueFormatter.FormatValue(_regressionResult.NAX - 1 + _regressionResult.Mat.TvBeta(_rowIndex) * _regressionResult.Mat.TvBeta(_rowIndex), _regressionResult.Fmt(12))
                    End If

                    _rowValues(5) = ValueFormatter.FormatValue(_regressionResult.Mat.TpBeta(_rowIndex), _regressionResult.Fmt(8))
                    ' The check keeps 1 − 1/vif away from division by zero; vif 4 gives 0.75.
                    If _regressionResult.Mat.vif(_rowIndex) > 0 Then
                        _rowValues(6) = ValueFormatter.FormatValue(1 - 1 / _regressionResult.Mat.vif(_rowIndex), _regressionResult.Fmt(8))
                    End If
                End If
            End If
            ReportPrinter.WriteCellRow(6, _regressionResult.SkipChars, _rowValues, _zeroIndex, _header)

            'If this is the last row, output the ruler
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _regressionResult.NAX Then

                _lineCount = 0

                ' Unlike the coefficient table, no blank line or footnote is written here, and
                ' section breaks are emitted once after the loop.
                ReportPrinter.InsertPageBreakIfNeeded(_header)
            End If

        Next _rowIndex2

        ' Section breaks close the whole fit table after the last row.
        ReportPrinter.WriteSectionBreaks(_header)
    End Sub

End Class
End Namespace
