' Writes a table with one row per active covariate of the model into `_document`. Each row shows
' the coefficient, its standard error, the exponentiated coefficient, the covariate's average
' value, a z statistic, its p-value and a ratio statistic. The class fields `_lineCount`,
' `_cellValues` and `_document` carry state across loop iterations. Header rows are written
' whenever `_lineCount` is zero, and `_lineCount` is reset after `PageLimit` rows.
Namespace Reporting
Partial Friend NotInheritable Class CoxReportBuilder

    Private Sub WriteRegressionCoefficients()

        ReportSettings.PageLayout.OutputWidth = 7 + _model.NumActiveXs
        _lineCount = 0
        ReportPrinter.AddSectionEntry(4, 4, _sectionCount, _sections)


        ' When `Freq` is nonzero, the two `Freq` factors cancel, giving SumT + SumT2/T1. For
        ' example, SumT=50, SumT2=20, T1=4 and Freq=2 give 50 + 20/8*2 = 55.
        If _analysis.Freq = 0 Then
            _adjustment = _analysis.SumT
        Else
            _adjustment = _analysis.SumT + _analysis.SumT2 / (_analysis.Freq * _analysis.T1) * _analysis.Freq
        End If

        _document.FirstSectionTitle = 1

        For _currentIndex = 1 To _model.NumActiveXs
            ' This is true before the first row and again after each reset at the bottom of the
            ' loop, so the headers repeat on every page.
            If _lineCount = 0 Then

                _document.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_document)
                ProgressReporter.DoEvents()

                ReportPrinter.ApplyTabStops(_rulers(1), _document)

                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(865809), 0, _document)
                ReportPrinter.ApplyTabStops(_rulers(3), _document)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, "", 0, StringTable.GetString(884549), 0, "", 0, "", 0, StringTable.GetString(50054), 0, _document)

                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(128886), 0, StringTable.GetString(824648), 0, "", 0, StringTable.GetString(960001), 0, StringTable.GetString(799954), 0, StringTable.GetString(824216), 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(949562), 0, StringTable.GetString(960010), 0, StringTable.GetString(960031), 0, StringTable.GetString(204463), 0, StringTable.GetString(797137), 0, StringTable.GetString(799963), 0, StringTable.GetString(836215), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If
            _lineCount = _lineCount + 1

            ' ReDim without Preserve gives fresh empty cells, so cells 6 to 8 stay blank rather
            ' than keeping the previous row's values when the standard error is zero.
            ReDim _cellValues(8)

            _cellValues(1) = StringTable.GetString(2606) & CStr(_currentIndex) & StringTable.GetString(50054) & _analysis.DataSet.df(_model.XDNum(_currentIndex)).Label
            _cellValues(2) = ValueFormatter.FormatValue(_model.B(_currentIndex), _labels(1))
            ' Abs keeps Sqrt from returning NaN if the diagonal variance is slightly negative.
            _standardError = Math.Sqrt(System.Math.Abs((_model.Var(_currentIndex, _currentIndex))))
            _cellValues(3) = ValueFormatter.FormatValue(_standardError, _labels(4))
            ' Clamping keeps Exp inside the Double range. For example, B=2 gives about 7.389, and
            ' B=800 gives 1.7E+308.
            If _model.B(_currentIndex) < -700 Then
                _expBase = 0
            ElseIf _model.B(_currentIndex) < 700 Then
                _expBase = Math.Exp(_model.B(_currentIndex))
            Else
                _expBase = 1.7E+308
            End If
            ' Values of 10000 or more are shown as a fixed string instead of a number.
            If _expBase < 10000 Then
                _cellValues(4) = ValueFormatter.FormatValue(_expBase, _labels(7))
            Else
                _cellValues(4) = StringTable.GetString(951562)
            End If

            _cellValues(5) = ValueFormatter.FormatValue(_analysis.AvgVal(_model.XDNum(_currentIndex)), _labels(12))
            ' A zero standard error would divide by zero, so the statistic cells are left empty.
            If _standardError > 0 Then
                _zValue = _model.B(_currentIndex) / _standardError
                _chiSquare2 = _zValue * _zValue

                ' For example, chi-square 4, adjustment 55 and 3 active covariates give
                ' 4/(55-3+4), about 0.071.
                _rSquared = _chiSquare2 / (_adjustment - _model.NumActiveXs + _chiSquare2)

                ' This is the upper tail of a one-degree chi-square on z squared. For example,
                ' z=1.96 gives about 0.05.
                _waldPValue = 1 - NormalDistribution.ChiSquareCdf(_zValue * _zValue, 1)
                _cellValues(6) = ValueFormatter.FormatValue(_zValue, _labels(3))

                _cellValues(7) = ValueFormatter.FormatValue(_waldPValue, _labels(5))
                _cellValues(8) = ValueFormatter.FormatValue(_rSquared, _labels(13))

            End If
            ' A label longer than a column is written on its own line, and the numbers follow in a
            ' row with an empty first cell.
            If Len(_cellValues(1)) > _analysis.NumCharPerCol Then
                ReportPrinter.WriteCells(_cellValues(1), 0, _document)
                ReportPrinter.WriteRow("", 0, _cellValues(2), _numberFormat, _cellValues(3), _numberFormat, _cellValues(4), _numberFormat, _cellValues(5), _numberFormat, _cellValues(6), _numberFormat, _cellValues(7), _numberFormat, _cellValues(8), _numberFormat, _document)
            Else
                ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), _numberFormat, _cellValues(3), _numberFormat, _cellValues(4), _numberFormat, _cellValues(5), _numberFormat, _cellValues(6), _numberFormat, _cellValues(7), _numberFormat, _cellValues(8), _numberFormat, _document)
            End If
            ' A blank line ends each page and the final row, and the zeroed count triggers new
            ' headers.
            If _lineCount = ReportSettings.PageLayout.PageLimit Or _currentIndex = _model.NumActiveXs Then
                _lineCount = 0
                ReportPrinter.WriteBlankLine(_document)
            End If

        Next _currentIndex
    End Sub

End Class
End Namespace
