' Writes a table with one row per active X variable. Each row holds the fitted coefficient, its
' standard error, the exponentiated coefficient, the variable's average, a z statistic, a p-value
' and a ratio built from the Wald chi-square. Column headers are written whenever the line counter
' is zero, so each page starts with titles. Working values live in class fields shared with the
' rest of the partial class.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder19

    Private Sub WriteSummaryReport()
        ' The table is 8 units wide plus one per active X, so 3 active Xs give a width of 11.
        ReportSettings.PageLayout.OutputWidth = 8 + _model.NumActiveXs
        _linesOnPage = 0
        ReportPrinter.AddSectionEntry(4, 4, _activeSections, _sections)
        If (_analysisData.NumZ = 0) Then
            _effectiveCount = _analysisData.NumData
        Else
            ' The Z term reduces to SumZ / MeanZ. For example, NumData 100, SumZ 50 and MeanZ 2.5
            ' give 100 + 20 = 120. When NumZ is 0, the first branch skips this term.
            _effectiveCount = _analysisData.NumData + _analysisData.SumZ / (_analysisData.NumZ * _analysisData.MeanZ) * _analysisData.NumZ
        End If

        _document.FirstSectionTitle = 1
        For _rowIndex2 = 1 To _model.NumActiveXs
            ' The counter is zero on the first row and after each page-limit reset, so the header
            ' block is written again at those points.
            If _linesOnPage = 0 Then
                _document.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_document)
                ProgressReporter.DoEvents()
                ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(609790), 0, _document)
                ReportPrinter.WriteBlankLine(_document)
                ReportPrinter.ApplyTabStops(_rulers(3), _document)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, "", 0, StringTable.GetString(884549), 0, "", 0, "", 0, StringTable.GetString(50054), 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(128886), 0, StringTable.GetString(824648), 0, "", 0, StringTable.GetString(960001), 0, StringTable.GetString(799954), 0, StringTable.GetString(824216), 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(949562), 0, StringTable.GetString(960010), 0, StringTable.GetString(960031), 0, StringTable.GetString(204463), 0, StringTable.GetString(797137), 0, StringTable.GetString(799963), 0, StringTable.GetString(650404), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If
            _linesOnPage = _linesOnPage + 1
            ' Indices 1 to 8 map to the eight columns, and index 0 is left unused.
            _rowValues = New Object(8) {}
            _rowValues(1) = StringTable.GetString(2606) & CStr(_rowIndex2) & StringTable.GetString(50054) & _analysisData.DataSet.df(_model.XDNum(_rowIndex2)).Label
            _rowValues(2) = ValueFormatter.FormatValue(_model.B(_rowIndex2), _formatStrings(1))
            ' Abs keeps a slightly negative variance diagonal from making Sqrt return NaN.
            _standardError = Math.Sqrt(Math.Abs(_model.Var(_rowIndex2, _rowIndex2)))
            _rowValues(3) = ValueFormatter.FormatValue(_standardError, _formatStrings(4))
            ' Clamping at ±700 keeps Exp within Double range. Very large coefficients map to a
            ' value near Double.MaxValue instead.
            If _model.B(_rowIndex2) < -700.0# Then
                _expValue = 0.0#
            ElseIf _model.B(_rowIndex2) < 700.0# Then
                _expValue = Math.Exp(_model.B(_rowIndex2))
            Else
                _expValue = 1.7E+308
            End If
            ' Values of 10000 or more print as a fixed string instead of a number.
            If (_expValue < 10000.0#) Then
                _rowValues(4) = ValueFormatter.FormatValue(_expValue, _formatStrings(7))
            Else
                _rowValues(4) = StringTable.GetString(951562)
            End If
            _rowValues(5) = ValueFormatter.FormatValue(_analysisData.AvgVal(_model.XDNum(_rowIndex2)), _formatStrings(12))
            ' With a zero standard error, cells 6 to 8 stay Nothing and print blank.
            If _standardError > 0.0# Then
                _zValue = _model.B(_rowIndex2) / _standardError
                _waldChiSquare = _zValue * _zValue
                ' For example, with z = 2 the chi-square is 4. An effective count of 120 and 3 Xs
                ' then give 4 / (117 + 4) ≈ 0.033.
                _rSquared = _waldChiSquare / (_effectiveCount - _model.NumActiveXs + _waldChiSquare)
                ' This is the upper tail of a 1-df chi-square at z², which equals the two-sided
                ' normal p-value. z = 2 gives about 0.0455.
                _pValue = 1 - NormalDistribution.ChiSquareCdf(_zValue * _zValue, 1.0#)

                _rowValues(6) = ValueFormatter.FormatValue(_zValue, _formatStrings(3))
                _rowValues(7) = ValueFormatter.FormatValue(_pValue, _formatStrings(5))
                _rowValues(8) = ValueFormatter.FormatValue(_rSquared, _formatStrings(13))
            End If
            ' A label longer than the limit gets its own line, and the numbers follow on a row
            ' with an empty first cell.
            If Len(_rowValues(1)) > _analysisData.MaxLabelLength Then
                ReportPrinter.WriteCells(_rowValues(1), 0, _document)
                ReportPrinter.WriteRow("", 0, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _rowValues(7), _columnGap, _rowValues(8), _columnGap, _document)
            Else
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _rowValues(7), _columnGap, _rowValues(8), _columnGap, _document)
            End If

            ' Resetting the counter makes the next iteration rewrite the header.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _model.NumActiveXs Then
                _linesOnPage = 0
            End If
        Next
        ' Closes the section after the last row.
        ReportPrinter.WriteSectionBreaks(_document)
    End Sub
End Class
End Namespace
