' Writes two report sections from the fitted model and the stepwise analysis. WritePoissonReport
' prints one table row per step from 0 to MaxStep, and BuildLabelText assembles the fitted
' equation from the coefficients and variable labels and then prints it above fixed text lines.
' Both methods use the shared _currentX field as their loop counter and print through the shared
' _header and _rulers.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder23

    Private Sub WritePoissonReport()
        ' The table is sized as 7 plus the active-predictor count.
        ReportSettings.PageLayout.OutputWidth = 7 + _coxModel.NumActiveXs
        _linesOnPage = 0
        Call ReportPrinter.AddSectionEntry(6, 6, _sectionCount, _sections)
        _previousLogLike = 0
        _header.FirstSectionTitle = 1
        For _currentX = 0 To _analysis.MaxStep
            ' _linesOnPage is zero on the first pass and after each page reset, so the title block
            ' and the two column-heading rows are reprinted at the top of each page.
            If _linesOnPage = 0 Then
                _header.TitleRuler = _rulers(1)
                Call ReportPrinter.WriteTitleBlock(_header)
                Call ProgressReporter.DoEvents()
                Call ReportPrinter.ApplyTabStops(_rulers(1), _header)
                Call ReportPrinter.ApplyFormatting(_header, 1, 1)
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, _header)
                Call ReportPrinter.WriteBlankLine(_header)
                Call ReportPrinter.ApplyTabStops(_rulers(8), _header)
                Call ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(840588), 0, _
                    StringTable.GetString(843027), 0, StringTable.GetString(650404), 0, _
                    StringTable.GetString(650404), 0, _header)
                Call ReportPrinter.WriteRow(StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, _
                    StringTable.GetString(843034), 0, StringTable.GetString(340963), 0, _
                    StringTable.GetString(247822), 0, _header)
                Call ReportPrinter.ApplyFormatting(_header, 0, 0)
            End If
            _linesOnPage = _linesOnPage + 1
            ' Re-creating the array clears the previous row. Only indices 1 to 5 are used.
            ReDim _rowValues(7)
            _rowValues(1) = _currentX
            ' Step 0 is the baseline row: zero predictors, LogLike0, and a derived value of 0.
            If _currentX = 0 Then
                _rowValues(3) = ValueFormatter.FormatValue(_analysis.LogLike0, _labels(6))
                _probability = 0
                _rowValues(2) = _currentX
            Else
                _rowValues(2) = _stepwiseSummaries(_currentX).NumXs
                _rowValues(3) = ValueFormatter.FormatValue(_stepwiseSummaries(_currentX).LogLike, _labels(6))
                If _analysis.LogLike0 < _stepwiseSummaries(_currentX).LogLike Then
                    ' With n = NumRows + NumExtraRows = 100, LogLike0 = -50 and LogLike = -40, the
                    ' value is 1 - exp(0.02 * -10) = 1 - 0.8187, which is about 0.1813. A step
                    ' whose log-likelihood does not exceed LogLike0 gets 0.
                    _probability = 1 - Math.Exp(2 / (_analysis.NumRows + _analysis.NumExtraRows) * _
                        (_analysis.LogLike0 - _stepwiseSummaries(_currentX).LogLike))
                Else
                    _probability = 0
                End If
            End If
            _rowValues(4) = ValueFormatter.FormatValue(_probability, _labels(13))
            ' _previousLogLike holds the previous row's derived value, not a log-likelihood, so
            ' this column is the change from the prior step. Step 0 therefore shows 0.
            _rowValues(5) = ValueFormatter.FormatValue(_probability - _previousLogLike, _labels(13))
            _previousLogLike = _probability
            Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _numberFormat, _rowValues(3), _numberFormat, _
                _rowValues(4), _numberFormat, _rowValues(5), _numberFormat, _header)
            ' Resetting at the page limit forces a fresh header on the next row. The reset on the
            ' last step leaves the counter at zero.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _currentX = _analysis.MaxStep Then
                _linesOnPage = 0
            End If
        Next _currentX
        Call ReportPrinter.WriteSectionBreaks(_header)
    End Sub

    Private Sub BuildLabelText()
        _modelEquation = ""
        ' The equation is built from the first predictor to the last, in the coefficient order
        ' NumActiveXs defines.
        For _currentX = 1 To _coxModel.NumActiveXs
            If Len(_modelEquation) = 0 Then
                _modelEquation = Trim(CStr(_coxModel.B(_currentX))) & StringTable.GetString(193246) & _
                    _analysis.DataSet.df(_coxModel.XDNum(_currentX)).Label
            Else
                ' Negative coefficients already carry a minus sign from CStr, so the extra
                ' separator is added only for zero or positive values after the first term.
                If _coxModel.B(_currentX) >= 0 Then
                    _modelEquation = _modelEquation & StringTable.GetString(959485)
                End If
                _modelEquation = _modelEquation & StringTable.GetString(50054) & Trim(CStr(_coxModel.B(_currentX))) & _
                    StringTable.GetString(193246) & _analysis.DataSet.df(_coxModel.XDNum(_currentX)).Label
            End If
        Next _currentX
        ' This section has a fixed width of 7, whatever the predictor count.
        ReportSettings.PageLayout.OutputWidth = 7
        _header.TitleRuler = _rulers(4)
        Call ReportPrinter.WriteTitleBlock(_header)
        Call ReportPrinter.ApplyTabStops(_rulers(1), _header)
        Call ReportPrinter.ApplyFormatting(_header, 1, 1)
        _header.FirstSectionTitle = 1
        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(867446), 0, _header)
        Call ReportPrinter.WriteBlankLine(_header)
        Call ReportPrinter.ApplyFormatting(_header, 0, 0)
        ' The finished equation is wrapped in a prefix and a suffix before it is printed as a
        ' single cell.
        _modelEquation = StringTable.GetString(959490) & _modelEquation & StringTable.GetString(561758)
        Call ReportPrinter.WriteCells(_modelEquation, 0, _header)
        Call ReportPrinter.WriteBlankLine(_header)
        Call ReportPrinter.WriteCells(StringTable.GetString(959501), 0, _header)
        Call ReportPrinter.WriteCells(StringTable.GetString(959542), 0, _header)
        Call ReportPrinter.WriteCells(StringTable.GetString(959754), 0, _header)
        Call ReportPrinter.WriteCells(StringTable.GetString(959952), 0, _header)
        Call ReportPrinter.WriteSectionBreaks(_header)
        ' The field is cleared so that the text does not carry over into a later call.
        _modelEquation = ""
    End Sub
End Class
End Namespace
