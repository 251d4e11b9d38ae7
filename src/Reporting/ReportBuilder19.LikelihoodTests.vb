' Builds the likelihood-ratio chi-square table by walking a term index from 0 to NumTerms + 1, so
' the report gets one overall-model row, one row per term and one closing full-model row. Each row
' is built in the shared _rowValues array and then printed through ReportPrinter. The _linesOnPage
' counter controls paging: at zero it prints the title block and column headers. Once the page
' limit is reached it resets to zero, which forces a new header block before the next row.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder19

    '     *****************************************************************
    '     *** Compute the likelihood chi-square tests.
    Private Sub WriteReport()

        '     Set the width of reports.
        ReportPrinter.AddSectionEntry(36, 36, _activeSections, _sections)

        '     MAKE SURE THAT THERE IS ENOUGH SPACE FOR THE RULERS ON THIS REPORT
        '     FIRST RULER ON THIS REPORT IS FOR THE LINES FOR EACH TERM
        '     (ONE LINE FOR EACH TERM)

        ReportSettings.PageLayout.OutputWidth = 7 + _analysisData.DataSet.NumTerms

        ' Set up column headers
        _linesOnPage = 0
        _document.FirstSectionTitle = 1
        ' Index 0 is the overall test, 1 to NumTerms are the terms read from Terms(), and NumTerms
        ' + 1 is the closing full-model row.
        For _termIndex = 0 To _analysisData.DataSet.NumTerms + 1
            If _linesOnPage = 0 Then
                _document.TitleRuler = _rulers(13)
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(13), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(654051), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959378), 0, "", 0, "", 0, _document)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959395), 0, "", 0, "", 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(950907), 0, "", 0, StringTable.GetString(950943), 0, StringTable.GetString(950567), 0, StringTable.GetString(799954), 0, "", 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(960394), 0, StringTable.GetString(799963), 0, "", 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If
            _linesOnPage = _linesOnPage + 1
            ' ReDim empties the row each pass, so values from an earlier row never carry over;
            ' slot 6 is never filled and prints blank.
            ReDim _rowValues(6)
            If _termIndex = 0 Then
                _dfValue = _model.NumActiveXs
                _rowValues(1) = StringTable.GetString(951013)
                _rowValues(2) = _dfValue
                _rowValues(3) = ValueFormatter.FormatValue(-2 * _analysisData.LogLikeNull, _formatStrings(6))
                ' The chi-square is twice the gap between the full and null log likelihoods, e.g.
                ' -100 and -120 give 40, tested on NumActiveXs degrees of freedom.
                _chiSquare = 2 * Abs(_analysisData.LogLikeFull - _analysisData.LogLikeNull)
                ' The p-value is the upper tail, one minus the chi-square CDF.
                _pValue2 = 1 - NormalDistribution.ChiSquareCdf(_chiSquare, _dfValue)
                _rowValues(4) = ValueFormatter.FormatValue(_chiSquare, _formatStrings(3))
                _rowValues(5) = ValueFormatter.FormatValue(_pValue2, _formatStrings(5))
            ElseIf _termIndex = _analysisData.DataSet.NumTerms + 1 Then
                _rowValues(1) = StringTable.GetString(951032)
                _dfValue = _model.NumActiveXs
                _rowValues(2) = _dfValue
                ' The closing row shows only the degrees of freedom and -2 times the full log
                ' likelihood, so its chi-square and p-value cells stay empty.
                _rowValues(3) = ValueFormatter.FormatValue(-2 * _analysisData.LogLikeFull, _formatStrings(6))
            Else
                _dfValue = _analysisData.DataSet.Terms(_termIndex).NumDF
                _rowValues(1) = _analysisData.DataSet.Terms(_termIndex).NameCase
                _rowValues(2) = _dfValue
                _rowValues(3) = ValueFormatter.FormatValue(-2 * _analysisData.DataSet.Terms(_termIndex).LogLike, _formatStrings(6))
                ' Each term's statistic compares that term's log likelihood with the full model's.
                _chiSquare = 2 * Abs(_analysisData.DataSet.Terms(_termIndex).LogLike - _analysisData.LogLikeFull)
                _pValue2 = 1 - NormalDistribution.ChiSquareCdf(_chiSquare, _dfValue)
                _rowValues(4) = ValueFormatter.FormatValue(_chiSquare, _formatStrings(3))
                _rowValues(5) = ValueFormatter.FormatValue(_pValue2, _formatStrings(5))
            End If

            ' A label longer than NameLen goes on its own line, and its numbers follow on the next
            ' row with an empty first cell.
            If Len(_rowValues(1)) > _analysisData.NameLen Then
                ReportPrinter.WriteCells(_rowValues(1), 0, _document)
                ReportPrinter.WriteRow("", 0, _rowValues(2), 0, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _document)
            Else
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _document)
            End If

            ' The counter resets only while term rows remain, so the last term and closing row
            ' never start a fresh page. With PageLimit 3, the row at index 2 resets it and index 3
            ' reprints the headers.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit And _termIndex < _analysisData.DataSet.NumTerms Then _linesOnPage = 0
        Next

        ReportPrinter.WriteBlankLine(_document)
        ' After the loop, _rowValues(1) is reused to print a trailing note line.
        _rowValues(1) = StringTable.GetString(951055)
        ReportPrinter.WriteCells(_rowValues(1), 0, _document)
        ReportPrinter.WriteSectionBreaks(_document)

    End Sub
End Class
End Namespace
