' For each jj from 1 to _model.Ken, writes one first-stage table. Each page of the table opens
' with a title and a three-line column header. One row follows for each of the Kex plus Kiv
' regressors, showing BetaStg1, SbStg1, their ratio and a two-sided t p-value. Every page closes
' with footer notes, and the table's last page also gets the R2stg1 line. _linesOnPage is shared
' with the paging test and decides when a new header is printed.
Namespace Reporting
Partial Friend NotInheritable Class TwoStageRegression
    Private Sub WriteFirstStage()
        Dim jj As Integer
        Dim temp As Double
        Dim temp1 As Double
        Dim dfe() As Double
        Dim st As ReportTypes.RulerType
        Dim i As Integer
        ' Resetting _linesOnPage at the top of each pass makes every table start with a fresh
        ' header.
        For jj = 1 To _model.Ken
            ' Example: Kz = 3 gives width 10, or 12 when _showDetails is nonzero.
            ReportSettings.PageLayout.OutputWidth = 7 + _model.Kz
            If _showDetails <> 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 2
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(146, 3, _rulerPosition, _sectionLists)
            _report.FirstSectionTitle = 1
            For i = 1 To _model.Kex + _model.Kiv
                ' The header is rewritten whenever the counter is zero, which happens at the start
                ' of each table and after a page fills.
                If _linesOnPage = 0 Then
                    Dim C2(8) As Double
                    C2(0) = 0
                    C2(1) = 0.5
                    C2(2) = 1
                    C2(3) = 2
                    C2(4) = 1.3
                    C2(5) = 1
                    C2(6) = 1
                    C2(7) = 0.6
                    C2(8) = 0.4
                    ' These proportions go to ApplyRulerPreset, which fills st with the tab stops
                    ' used for the column rows below.
                    dfe = C2
                    ReportPrinter.ApplyRulerPreset(2, dfe, st)
                    _report.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_report)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), _report)
                    ReportPrinter.ApplyFormatting(_report, 1, 1)
                    ' The title label index 1 + Kex + jj lies past the Kex labels, which start at
                    ' index 2.
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1334784) + _model.Collab(1 + _model.Kex + jj), 0, _report)
                    ReportPrinter.WriteBlankLine(_report)
                    ReportPrinter.ApplyTabStops(st, _report)
                    ReportPrinter.ApplyFormatting(_report, 1, 1)
                    ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(913449), 0, StringTable.GetString(951361), 0, StringTable.GetString(128886), 0, StringTable.GetString(894855), 0, _report)
                    ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(913449), 0, StringTable.GetString(821983), 0, StringTable.GetString(951429), 0, StringTable.GetString(955391), 0, StringTable.GetString(894855), 0, _report)
                    ReportPrinter.WriteRow(StringTable.GetString(487539), 0, StringTable.GetString(340341), 0, StringTable.GetString(1334885), 0, StringTable.GetString(1334910), 0, StringTable.GetString(1334925), 0, StringTable.GetString(1334940), 0, _report)
                    ReportPrinter.ApplyFormatting(_report, 0, 0)
                End If
                _linesOnPage = _linesOnPage + 1
                ' ReDim clears every cell for each row, so columns 5 and 6 stay empty when SbStg1
                ' is not positive.
                ReDim _rowValues(6)
                ' Labels skip the Ken block. For example, with Kex = 2 and Ken = 1, row i = 3
                ' reads Collab(5).
                If i <= _model.Kex Then
                    _rowValues(1) = StringTable.GetString(1333871)
                    _rowValues(2) = _model.Collab(i + 1)
                Else
                    _rowValues(1) = StringTable.GetString(1333911)
                    _rowValues(2) = _model.Collab(i + _model.Ken + 1)
                End If
                _rowValues(3) = ValueFormatter.FormatValue(_model.BetaStg1(i, jj), _formatStrings(3))
                _rowValues(4) = ValueFormatter.FormatValue(_model.SbStg1(i, jj), _formatStrings(4))
                ' A non-positive SbStg1 skips the division, so no ratio or p-value is printed.
                If _model.SbStg1(i, jj) > 0 Then
                    temp1 = _model.BetaStg1(i, jj) / _model.SbStg1(i, jj)
                    _rowValues(5) = ValueFormatter.FormatValue(temp1, _formatStrings(5))
                    ' A ratio of -2.5 uses 2.5, and the upper-tail area is doubled with
                    ' DFEstg1(jj) degrees of freedom.
                    temp = 2 * (1 - NormalDistribution.TCdf(Math.Abs(temp1), _model.DFEstg1(jj)))
                    _rowValues(6) = ValueFormatter.FormatValue(temp, _formatStrings(6))
                End If
                ReportPrinter.WriteRow(_rowValues(1), _printDecimals, _rowValues(2), _printDecimals, _rowValues(3), _printDecimals, _rowValues(4), _printDecimals, _rowValues(5), _printDecimals, _rowValues(6), _printDecimals, _report)
                ' A page block closes when the page limit is reached or on the last row, and only
                ' the last row adds the R2stg1 line.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or i = _model.Kex + _model.Kiv Then
                    _linesOnPage = 0
                    If i = _model.Kex + _model.Kiv Then
                        ReportPrinter.WriteBlankLine(_report)
                        ReportPrinter.WriteCells(StringTable.GetString(650404), 0, ValueFormatter.FormatValue(_model.R2stg1(jj), _formatStrings(8)), 0, _report)
                    End If
                    ReportPrinter.WriteBlankLine(_report)
                    WriteFooterNotes()
                    ReportPrinter.WriteBlankLine(_report)
                End If
            Next
        Next
    End Sub
End Class
End Namespace
