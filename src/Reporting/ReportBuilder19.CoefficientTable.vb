' Writes a paged table with one row per active regressor. Each row holds a label, the coefficient
' estimate with lower and upper confidence bounds, and the exponentiated estimate and bounds. The
' standard error comes from the diagonal of the model's variance matrix, and the bounds are
' symmetric around the estimate using the analysis data's z multiplier. Exponentiated values are
' capped at 10000 and shown as a fixed string when capped. Column headers are printed again
' whenever the per-page line counter is zero, which happens on the first row and after each page
' limit.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder19

    Private Sub BuildReport()

        ' The width grows with the number of active regressors, so 3 regressors give a width of
        ' 10.
        ReportSettings.PageLayout.OutputWidth = 7 + _
                    _model.NumActiveXs

        _linesOnPage = 0

        Dim pValue As Double

        ReportPrinter.AddSectionEntry( _
                    7, 7, _activeSections, _sections)


        ' ln(10000) is about 9.21. Log values at or above it are never passed to Exp, so no
        ' exponentiated result exceeds 10000.
        _logCap = Math.Log(10000.0)

        _document.FirstSectionTitle = 1

        For _rowIndex2 = 1 To _
                    _model.NumActiveXs

            ' A zero counter starts a new page. It writes the title block, the section title and
            ' three header rows, and it resets formatting before the data rows.
            If _linesOnPage = 0 Then

                _document.TitleRuler = _rulers(1)

                ReportPrinter.WriteTitleBlock(_document)

                ProgressReporter.DoEvents()

                ReportPrinter.ApplyTabStops(_rulers(1), _
                    _document)

                ReportPrinter.ApplyFormatting( _
                    _document, 1, 1)

                ReportPrinter.WriteSectionTitle(StringTable.GetString(13254), 0, _document)

                ReportPrinter.WriteBlankLine(_document)

                ReportPrinter.ApplyTabStops(_rulers(5), _
                    _document)

                'titles ready tabular listing of the results
                ReportPrinter.WriteRow("", _
                    0, StringTable.GetString(201726), 0, StringTable.GetString(416322) & _analysisData.ConfidenceLabel & StringTable.GetString(29085), _
                    0, StringTable.GetString(416393) & _analysisData.ConfidenceLabel & StringTable.GetString(29085), _
                    0, StringTable.GetString(884549), 0, StringTable.GetString(416322), 0, StringTable.GetString(416393), 0, _document)

                ReportPrinter.WriteRow( _
                    StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, StringTable.GetString(824648), 0, _analysisData.ConfidenceLabel & StringTable.GetString(912713), _
                        0, _analysisData.ConfidenceLabel & StringTable.GetString(912713), 0, _document)

                ReportPrinter.WriteRow( _
                    StringTable.GetString(340341), 0, StringTable.GetString(949562), 0, StringTable.GetString(960044), 0, StringTable.GetString(960044), 0, StringTable.GetString(960031), 0, StringTable.GetString(960065), 0, StringTable.GetString(960065), 0, _document)

                ReportPrinter.ApplyFormatting( _
                    _document, 0, 0)
            End If

            ' Counts data rows on the current page so the counter can be compared with PageLimit
            ' below.
            _linesOnPage = _linesOnPage + 1

            'preallocate
            ReDim _
                _rowValues(7)

            'the parameter label is set into first value for the output
            _rowValues(1) = StringTable.GetString(2606) & _
                CStr(_rowIndex2) & StringTable.GetString(50054) & _
                    _analysisData.DataSet.df( _
                    _model.XDNum(_rowIndex2)).Label

            ' Log-scale values use the first format string. The exponentiated columns use the
            ' seventh.
            _rowValues(2) = _
                ValueFormatter.FormatValue( _
                            _model.B(_rowIndex2), _
                                _formatStrings(1))

            'compute standard error of estimates
            _standardError = _
                Math.Sqrt(Math.Abs(_model.Var( _
                    _rowIndex2, _
                        _rowIndex2)))

            ' The bounds are B ± z·SE on the log scale. With B = 0.5, SE = 0.2 and z = 1.96 they
            ' are 0.108 and 0.892. Taking Abs of the variance above keeps Sqrt from returning NaN
            ' when a diagonal entry is negative.
            _lowerLog = _
                _model.B(_rowIndex2) - _
                    _analysisData.ZMultiplier * _
                        _standardError

            _upperLog = _
                _model.B(_rowIndex2) + _
                    _analysisData.ZMultiplier * _
                        _standardError

            'show the information
            _rowValues(3) = _
                ValueFormatter.FormatValue( _
                            _lowerLog, _
                                _formatStrings(1))
            _rowValues(4) = _
                ValueFormatter.FormatValue( _
                            _upperLog, _
                                _formatStrings(1))

            pValue = _
                    1.0 - NormalDistribution.NormalCdf( _
                    ((_model.B(_rowIndex2) - _
                        Math.Log(_hypothesizedRatio)) / _standardError))

            ' Below the cap, B = 0.5 gives 1.6487. At or above it, the exact literal 10000.0 is
            ' stored so the equality tests below can detect the capped case.
            If _model.B(_rowIndex2) < _
                      _logCap Then
                _expValue = _
                            Math.Exp(_model.B(_rowIndex2))
            Else
                _expValue = 10000.0
            End If

            ' The bounds are capped independently. A row can show a numeric lower ratio next to a
            ' capped upper ratio.
            If _lowerLog < _logCap Then
                _lowerRatio = _
                            Math.Exp(_lowerLog)
            Else
                _lowerRatio = 10000.0
            End If

            If _upperLog < _logCap Then
                _upperRatio = _
                            Math.Exp(_upperLog)
            Else
                _upperRatio = 10000.0
            End If

            ' A capped value prints the fixed string instead of a number, so the ratio columns
            ' never print 10000 itself from the cap.
            If _expValue = 10000.0 Then
                _rowValues(5) = _
                            StringTable.GetString(951562)
            Else
                _rowValues(5) = _
                    ValueFormatter.FormatValue( _
                                _expValue, _
                                    _formatStrings(7))
            End If

            If _lowerRatio = 10000.0 Then
                _rowValues(6) = _
                            StringTable.GetString(951562)
            Else
                _rowValues(6) = _
                    ValueFormatter.FormatValue( _
                                _lowerRatio, _
                                    _formatStrings(7))
            End If

            If _upperRatio = 10000.0 Then
                _rowValues(7) = _
                            StringTable.GetString(951562)
            Else
                _rowValues(7) = _
                    ValueFormatter.FormatValue( _
                                _upperRatio, _
                                    _formatStrings(7))
            End If

            ' A label longer than LabelWidth gets its own line. The numbers then follow on a
            ' second row with an empty first cell, which keeps the columns aligned.
            If Len(_rowValues(1)) > _analysisData.LabelWidth Then
                ReportPrinter.WriteCells( _
                    _rowValues(1), 0, _document)

                ReportPrinter.WriteRow( _
                    "", 0, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _rowValues(7), _columnGap, _document)

            Else
                ReportPrinter.WriteRow( _
                    _rowValues(1), 0, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _rowValues(7), _columnGap, _document)

            End If
            ' Resetting at PageLimit makes the next row reprint the headers. Resetting on the last
            ' row leaves the counter at zero after the loop.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _
                _rowIndex2 = _model.NumActiveXs Then
                _linesOnPage = 0
            End If

        Next _rowIndex2

        ' Runs once after all rows, closing the section that was registered before the loop.
        ReportPrinter.WriteSectionBreaks(_document)

    End Sub
End Class
End Namespace
