' Writes a table with one row per active X of the model: the coefficient, its confidence limits,
' and the exponentials of all three. Rows go to _document through ReportPrinter. A title block and
' three header rows are written whenever _lineCount is 0. _lineCount is reset after PageLimit rows
' or after the last row, so the headers repeat on each page. _currentIndex, _lineCount and the
' limit fields are class-level state that this loop overwrites on every row.
Namespace Reporting

Partial Friend NotInheritable Class CoxReportBuilder

    'Variables


    '---------------------------------------------------------
    Private Sub BuildReport()

    ReportSettings.PageLayout.OutputWidth = _model.NumActiveXs + 7
    _lineCount = 0

    Dim MJ As Integer = 7
    Dim IC As Integer = 7

    Call ReportPrinter.AddSectionEntry(MJ, IC, _sectionCount, _sections)

    ' Natural log of 10000, about 9.21. A coefficient or limit at or above it is capped at 10000
    ' instead of being passed to Math.Exp, so the exponent can never grow huge or infinite.
    _logThreshold = Math.Log(10000)


    _document.FirstSectionTitle = 1

    For _currentIndex = 1 To _model.NumActiveXs

        ' Headers are written only at the start of a page: _lineCount is 0 before the first row
        ' and again after each page break below.
        If _lineCount = 0 Then

            _document.TitleRuler = _rulers(1)

            Call ReportPrinter.WriteTitleBlock(_document)
            ProgressReporter.DoEvents()
            Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
            Call ReportPrinter.ApplyFormatting(_document, 1, 1)

            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(839506), 0, _document)
            Call ReportPrinter.ApplyTabStops(_rulers(5), _document)
            Call ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(416322) + _analysis.ConfidenceText + StringTable.GetString(29085), 0, StringTable.GetString(416393) + _analysis.ConfidenceText + StringTable.GetString(29085), 0, StringTable.GetString(884549), 0, StringTable.GetString(416322), 0, StringTable.GetString(416393), 0, _document)
            Call ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, StringTable.GetString(824648), 0, _analysis.ConfidenceText + StringTable.GetString(912713), 0, _analysis.ConfidenceText + StringTable.GetString(912713), 0, _document)
            Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(949562), 0, StringTable.GetString(960044), 0, StringTable.GetString(960044), 0, StringTable.GetString(960031), 0, StringTable.GetString(960065), 0, StringTable.GetString(960065), 0, _document)


            Call ReportPrinter.ApplyFormatting(_document, 0, 0)
        End If

        _lineCount = _lineCount + 1

        ' A fresh array for every row. Only indexes 1 to 7 are filled and index 0 is unused.
        ReDim _cellValues(7)
        _cellValues(1) = StringTable.GetString(2606) & CStr(_currentIndex) & StringTable.GetString(50054) & _analysis.DataSet.df(_model.XDNum(_currentIndex)).Label
        _cellValues(2) = ValueFormatter.FormatValue(_model.B(_currentIndex), _labels(1))

        ' Abs keeps a slightly negative variance diagonal from giving NaN in Sqrt.
        _standardError = Math.Sqrt(Math.Abs(_model.Var(_currentIndex, _currentIndex)))


        ' Example: B 0.5, standard error 0.2 and ZValue 1.96 give limits 0.108 and 0.892. Their
        ' exponentials below are about 1.65 for B, 1.11 and 2.44.
        _lowerLimit = _model.B(_currentIndex) - _analysis.ZValue * _standardError
        _upperLimit = _model.B(_currentIndex) + _analysis.ZValue * _standardError

        _cellValues(3) = ValueFormatter.FormatValue(_lowerLimit, _labels(1))
        _cellValues(4) = ValueFormatter.FormatValue(_upperLimit, _labels(1))

        If _model.B(_currentIndex) < _logThreshold Then
            _expBase = Math.Exp(_model.B(_currentIndex))
        Else
            _expBase = 10000
        End If
        If _lowerLimit < _logThreshold Then
            _expLower = Math.Exp(_lowerLimit)
        Else
            _expLower = 10000
        End If
        If _upperLimit < _logThreshold Then
            _expUpper = Math.Exp(_upperLimit)
        Else
            _expUpper = 10000
        End If

        ' Equality with 10000 picks out capped values, because Exp of anything below the threshold
        ' stays under 10000. Capped cells show a fixed string instead of a number.
        If _expBase = 10000 Then
            _cellValues(5) = StringTable.GetString(951562)
        Else
            _cellValues(5) = ValueFormatter.FormatValue(_expBase, _labels(7))
        End If

        If _expLower = 10000 Then
            _cellValues(6) = StringTable.GetString(951562)
        Else
            _cellValues(6) = ValueFormatter.FormatValue(_expLower, _labels(7))
        End If

        If _expUpper = 10000 Then
            _cellValues(7) = StringTable.GetString(951562)
        Else
            _cellValues(7) = ValueFormatter.FormatValue(_expUpper, _labels(7))
        End If

        ' A label longer than MaxLabelLength gets a line of its own, and the numbers follow on a
        ' row with an empty first cell.
        If Len(_cellValues(1)) > _analysis.MaxLabelLength Then 'Print longer strings

            Call ReportPrinter.WriteCells(_cellValues(1), 0, _document)
            Call ReportPrinter.WriteRow("", 0, _cellValues(2), _numberFormat, _cellValues(3), _numberFormat, _cellValues(4), _numberFormat, _cellValues(5), _numberFormat, _cellValues(6), _numberFormat, _cellValues(7), _numberFormat, _document)

        Else

            Call ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), _numberFormat, _cellValues(3), _numberFormat, _cellValues(4), _numberFormat, _cellValues(5), _numberFormat, _cellValues(6), _numberFormat, _cellValues(7), _numberFormat, _document)

        End If

        ' Ends the page after PageLimit rows or at the last X with a blank line. The reset count
        ' makes the next row rewrite the headers.
        If _lineCount = ReportSettings.PageLayout.PageLimit Or _currentIndex = _model.NumActiveXs Then
            _lineCount = 0
            Call ReportPrinter.WriteBlankLine(_document)
        End If

    Next _currentIndex


    End Sub

End Class

End Namespace
