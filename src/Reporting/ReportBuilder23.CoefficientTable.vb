' Writes a Cox-model coefficient table with one row per active covariate. Each row holds the
' coefficient, its confidence limits, and their exponentials. Column headers are written whenever
' the per-page line counter is zero, and that counter is reset when the page limit is reached.
' Exponentials are capped so that very large values print as a fixed string.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder23

    Private Sub BuildPage()
        ReportSettings.PageLayout.OutputWidth = 7 + _coxModel.NumActiveXs

        _linesOnPage = 0

        ReportPrinter.AddSectionEntry(7, 7, _sectionCount, _sections)

        ' Any value at or above log(10000), which is about 9.21, is treated as overflowing. Its
        ' exponential is replaced by 10000, and that sentinel is tested for below.
        _logCutoff = Math.Log(10000)
        _header.FirstSectionTitle = 1
        For _currentX = 1 To _coxModel.NumActiveXs
            ' A zero count means this row starts a new page, so the title, the section heading and
            ' the three-line column header are written first.
            If _linesOnPage = 0 Then
                _header.TitleRuler = _rulers(1)

                ReportPrinter.WriteTitleBlock(_header)
                ProgressReporter.DoEvents()

                ReportPrinter.ApplyTabStops(_rulers(1), _header)
                ReportPrinter.ApplyFormatting(_header, 1, 1)

                ReportPrinter.WriteSectionTitle(StringTable.GetString(13254), 0, _header)

                ReportPrinter.WriteBlankLine(_header)

                ReportPrinter.ApplyTabStops(_rulers(5), _header)

                ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(416322) + _analysis.ConfidenceText + StringTable.GetString(29085), 0, StringTable.GetString(416393) + _analysis.ConfidenceText + StringTable.GetString(29085), 0, StringTable.GetString(884549), 0, StringTable.GetString(416322), 0, StringTable.GetString(416393), 0, _header)
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, StringTable.GetString(824648), 0, _analysis.ConfidenceText + StringTable.GetString(912713), 0, _analysis.ConfidenceText + StringTable.GetString(912713), 0, _header)
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(949562), 0, StringTable.GetString(960044), 0, StringTable.GetString(960044), 0, StringTable.GetString(960031), 0, StringTable.GetString(960065), 0, StringTable.GetString(960065), 0, _header)
                ReportPrinter.ApplyFormatting(_header, 0, 0)
            End If
            _linesOnPage = _linesOnPage + 1
            ' Cells 1 through 7 are used; index 0 stays empty.
            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(2606) & CStr(_currentX) & StringTable.GetString(50054) & _analysis.DataSet.df(_coxModel.XDNum(_currentX)).Label
            _rowValues(2) = ValueFormatter.FormatValue(_coxModel.B(_currentX), _labels(1))
            ' Taking the absolute value keeps Sqrt from returning NaN if the variance diagonal is
            ' negative.
            _standardError = Math.Sqrt(Math.Abs(_coxModel.Var(_currentX, _currentX)))
            ' This is a Wald interval: B ± z·SE. For example, B = 0.5 and variance 0.04 give SE
            ' 0.2, and with z = 1.96 the limits are 0.108 and 0.892.
            _lowerLimit = _coxModel.B(_currentX) - _analysis.ZValue * _standardError
            ' Despite its name, _stdError holds the upper confidence limit here.
            _stdError = _coxModel.B(_currentX) + _analysis.ZValue * _standardError
            _rowValues(3) = ValueFormatter.FormatValue(_lowerLimit, _labels(1))
            _rowValues(4) = ValueFormatter.FormatValue(_stdError, _labels(1))
            ' Each exponential is computed only below the cutoff. In the example above, the values
            ' are about 1.649, 1.114 and 2.440.
            If _coxModel.B(_currentX) < _logCutoff Then
                _expEstimate = Math.Exp(_coxModel.B(_currentX))
            Else
                _expEstimate = 10000
            End If
            If _lowerLimit < _logCutoff Then
                ' Despite its name, _confidenceWidth holds the exponential of the lower limit.
                _confidenceWidth = Math.Exp(_lowerLimit)
            Else
                _confidenceWidth = 10000
            End If
            If _stdError < _logCutoff Then
                _expUpper = Math.Exp(_stdError)
            Else
                _expUpper = 10000
            End If
            ' A value equal to the 10000 sentinel can only come from the cap, because the computed
            ' branches stay below 10000. Such a value prints as the fixed overflow string.
            If _expEstimate = 10000 Then
                _rowValues(5) = StringTable.GetString(951562)
            Else
                _rowValues(5) = ValueFormatter.FormatValue(_expEstimate, _labels(7))
            End If
            If _confidenceWidth = 10000 Then
                _rowValues(6) = StringTable.GetString(951562)
            Else
                _rowValues(6) = ValueFormatter.FormatValue(_confidenceWidth, _labels(7))
            End If
            If _expUpper = 10000 Then
                _rowValues(7) = StringTable.GetString(951562)
            Else
                _rowValues(7) = ValueFormatter.FormatValue(_expUpper, _labels(7))
            End If
            ' An over-long label gets a line of its own, and the numeric row follows with an empty
            ' first cell.
            If Len(_rowValues(1)) > _analysis.MaxLabelLength Then
                ReportPrinter.WriteCells(_rowValues(1), 0, _header)
                ReportPrinter.WriteRow("", 0, _rowValues(2), _numberFormat, _rowValues(3), _numberFormat, _rowValues(4), _numberFormat, _rowValues(5), _numberFormat, _rowValues(6), _numberFormat, _rowValues(7), _numberFormat, _header)
            Else
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _numberFormat, _rowValues(3), _numberFormat, _rowValues(4), _numberFormat, _rowValues(5), _numberFormat, _rowValues(6), _numberFormat, _rowValues(7), _numberFormat, _header)
            End If
            ' Resetting the counter to zero makes the next iteration write a fresh header.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _currentX = _coxModel.NumActiveXs Then
                _linesOnPage = 0
            End If
        Next
        ' Runs once after all covariate rows are written.
        ReportPrinter.WriteSectionBreaks(_header)
    End Sub
End Class
End Namespace
