' Builds the Weibull results table for the currently selected group from its fitted MLE
' parameters, writing one printed row and, optionally, one stored record per data point. For each
' point it shifts the value by a threshold and may log-transform it. It then turns the result into
' an upper-tail probability under the distribution chosen by P1DP, and asks
' WeibullCalculations.ComputeBoundsOnY for three more values from the MLE estimates and
' covariance. Printed values appear as computed or as their complement depending on _noteCount,
' and the heading block is written again whenever the shared _pageCounter wraps to zero. Many
' shared fields of the partial class (_dataSet, _heSection, _rulers, label arrays) are read
' throughout and must already be populated.
Namespace Reporting

Partial Friend NotInheritable Class WeibullReportBuilder

    'Weibull Plot
    Private Sub BuildWeibullTable()
        ' Zero forces the heading block to be written before the first printed row.
        _pageCounter = 0
        With _dataSet.Groups(_dataSet.GroupIndex)
            _mleCount = .wMLE.M
            ' Without an MLE fit there is nothing to tabulate, so nothing is printed or stored.
            If _mleCount = 0 Then Exit Sub
            ReportSettings.PageLayout.OutputWidth = 5 + _dataSet.P1DG
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _labels(85))
            ReDim _initialValues(_mleCount)
            _heSection.FirstSectionTitle = 1
            For _rowIndex2 = 1 To _dataSet.P1DG
                ' Clearing the cells for each row means a value skipped below leaves an empty cell
                ' instead of the previous row's text.
                ReDim _rowCells(5)

                'Find proportion
                _lowerCi = _dataSet.P1DX(_rowIndex2) - .wPP.Threshold.Value
                ' -1.7E+308 is the "no value" marker; every value is checked against it before it
                ' is printed or stored.
                _logLikelihood = -1.7E+308
                ' A value at or below the threshold cannot be logged, so its upper-tail
                ' probability is set to 1.
                If _lowerCi > 0 Then
                    ' P1DL picks the transform: 1 is the natural log, 2 is base 10 and anything
                    ' else leaves the value unchanged, so 100 becomes about 4.605, 2 or 100.
                    Select Case _dataSet.P1DL
                        Case 1
                            _inputValue = Math.Log(_lowerCi)
                        Case 2
                            _inputValue = MathHelper.CommonLog(_lowerCi)
                        Case Else
                            _inputValue = _lowerCi
                    End Select
                    If .wPP.Scale.Value > 0 Then
                        Select Case _dataSet.P1DP
                            ' Extreme-value case: dividing by 1/Shape multiplies by Shape, so with
                            ' Shape 2, Scale e and y 1.5 the residual is (1.5 - 1) * 2 = 1, and
                            ' the value is 1 minus ExtremeValueCdf(1).
                            Case 4, 8
                                If .wPP.Shape.Value <> 0 Then _inverseShape = 1 / .wPP.Shape.Value
                                If .wPP.Scale.Value <> 0 Then _logScale = Math.Log(Math.Abs(.wPP.Scale.Value))
                                _residualValue = (_inputValue - _logScale) / _inverseShape
                                _logLikelihood = 1 - NormalDistribution.ExtremeValueCdf(_residualValue)
                            Case 5
                                ' Here Shape acts as the location and Scale as the spread of the
                                ' standardized residual, the same pattern the normal and logistic
                                ' cases use.
                                _residualValue = (_inputValue - .wPP.Shape.Value) / .wPP.Scale.Value
                                _logLikelihood = 1 - NormalDistribution.ExtremeValueCdf(_residualValue)
                            Case 1, 2, 3
                                _residualValue = (_inputValue - .wPP.Shape.Value) / .wPP.Scale.Value
                                _logLikelihood = 1 - NormalDistribution.NormalCdf(_residualValue)
                            Case 6, 7
                                _residualValue = (_inputValue - .wPP.Shape.Value) / .wPP.Scale.Value
                                _logLikelihood = 1 - NormalDistribution.LogisticCdf(_residualValue)
                            ' Any other P1DP code gets 1 instead of a distribution tail.
                            Case Else
                                _logLikelihood = 1
                        End Select
                    Else
                        _logLikelihood = 1
                    End If
                Else
                    _logLikelihood = 1
                End If
                ' The bounds use the MLE fit's own threshold, which can differ from the one
                ' applied above, so the shifted value is recomputed.
                _lowerCi = _dataSet.P1DX(_rowIndex2) - .wMLE.Threshold.Value
                ' The final four arguments receive results; any that come back as -1.7E+308 are
                ' skipped in printing and storage.
                WeibullCalculations.ComputeBoundsOnY(1, _lowerCi, _dataSet.P1DL, _dataSet.P1DP, _mleCount, .wMLE.B(1, 1), .wMLE.B(1, 2), .wMLE.Vc, _cdfValue, _lowerConfidenceLimit, _failureProbability, _upperCi)
                If _shapeColumn <> 0 Then
                    _rowCells(1) = ValueFormatter.FormatValue(_dataSet.P1DX(_rowIndex2), _dataSet.P1MaxDec)
                    ' With _noteCount zero the values print as computed; otherwise each prints as
                    ' 1 minus the value, so 0.8 becomes 0.2, and the heading switches from label
                    ' 85 to 84 to match.
                    If _noteCount = 0 Then
                        If _logLikelihood <> -1.7E+308 Then _rowCells(2) = ValueFormatter.FormatValue(_logLikelihood, _numberFormat)
                        If _failureProbability <> -1.7E+308 Then _rowCells(3) = ValueFormatter.FormatValue(_failureProbability, _numberFormat)
                        If _lowerConfidenceLimit <> -1.7E+308 Then _rowCells(4) = ValueFormatter.FormatValue(_lowerConfidenceLimit, _numberFormat)
                        If _upperCi <> -1.7E+308 Then _rowCells(5) = ValueFormatter.FormatValue(_upperCi, _numberFormat)
                    Else
                        If _logLikelihood <> -1.7E+308 Then _rowCells(2) = ValueFormatter.FormatValue(1 - _logLikelihood, _numberFormat)
                        If _failureProbability <> -1.7E+308 Then _rowCells(3) = ValueFormatter.FormatValue(1 - _failureProbability, _numberFormat)
                        If _lowerConfidenceLimit <> -1.7E+308 Then _rowCells(4) = ValueFormatter.FormatValue(1 - _lowerConfidenceLimit, _numberFormat)
                        If _upperCi <> -1.7E+308 Then _rowCells(5) = ValueFormatter.FormatValue(1 - _upperCi, _numberFormat)
                    End If

                    ' A zero counter means either the first row or a wrapped page, so the heading
                    ' block goes out before this row.
                    If _pageCounter = 0 Then
                        _heSection.TitleRuler = _rulers(5)
                        ReportPrinter.WriteTitleBlock(_heSection)
                        ReportPrinter.ApplyTabStops(_rulers(1), _heSection)

                        ReportPrinter.ApplyFormatting(_heSection, 1, 1)
                        If _noteCount = 0 Then _headerText = _labels(85) Else _headerText = _labels(84)
                        ' With several groups the heading also names the unit and the group label,
                        ' so the tables for different groups can be told apart.
                        If _dataSet.NumGroups = 1 Then
                            _headerText = WeibullCalculations.GetDistributionName(_dataSet.P1DP) & StringTable.GetString(50054) + _headerText
                        Else
                            _headerText = WeibullCalculations.GetDistributionName(_dataSet.P1DP) & StringTable.GetString(50054) + _headerText + StringTable.GetString(912502) + _unitNames(_dataSet.P1DC) + StringTable.GetString(567839) + _groupLabels(_groupIndex)
                        End If
                        ' A nonzero MLE threshold is appended to the heading, formatted with the
                        ' data's decimal count.
                        If .wMLE.Threshold.Value <> 0 Then _
                            _headerText += StringTable.GetString(1019136) + ValueFormatter.FormatValue(.wMLE.Threshold.Value, _dataSet.P1MaxDec)
                        ReportPrinter.WriteSectionTitle(_headerText, 0, _heSection)
                        _headerText = ""
                        ReportPrinter.ApplyTabStops(_rulers(9), _heSection)
                        ' Column headings are five arrays of up to four lines, one array per
                        ' column, filled by SetTitleWords; the two branches differ only in passing
                        ' _distTitleMain or _topTitle.
                        _lineCount = 4
                        ReDim _groupTitles(_lineCount)
                        ReDim _groupLabels2(_lineCount)
                        ReDim _axisLabels(_lineCount)
                        ReDim _footerTexts(_lineCount)
                        ReDim _footnotes(_lineCount)
                        If _noteCount = 0 Then
                            WeibullCalculations.SetTitleWords(0, "", "", _bottomTitle, _groupTitles)
                            WeibullCalculations.SetTitleWords(3, StringTable.GetString(1019167), StringTable.GetString(879204), _distTitleMain, _groupLabels2)
                            WeibullCalculations.SetTitleWords(3, StringTable.GetString(1019186), StringTable.GetString(879204), _distTitleMain, _axisLabels)
                            WeibullCalculations.SetTitleWords(3, _titlePrefix & StringTable.GetString(912599), StringTable.GetString(1019203), _distTitleMain, _footerTexts)
                            WeibullCalculations.SetTitleWords(3, _titlePrefix & StringTable.GetString(912614), StringTable.GetString(1019203), _distTitleMain, _footnotes)
                        Else
                            WeibullCalculations.SetTitleWords(0, "", "", _bottomTitle, _groupTitles)
                            WeibullCalculations.SetTitleWords(3, StringTable.GetString(1019167), StringTable.GetString(879204), _topTitle, _groupLabels2)
                            WeibullCalculations.SetTitleWords(3, StringTable.GetString(1019186), StringTable.GetString(879204), _topTitle, _axisLabels)
                            WeibullCalculations.SetTitleWords(3, _titlePrefix & StringTable.GetString(912599), StringTable.GetString(1019203), _topTitle, _footerTexts)
                            WeibullCalculations.SetTitleWords(3, _titlePrefix & StringTable.GetString(912614), StringTable.GetString(1019203), _topTitle, _footnotes)
                        End If
                        For _titleLineIndex = 1 To _lineCount
                            ' Heading lines that are empty in all five columns are skipped, so
                            ' short headings add no blank lines.
                            If Len(_groupTitles(_titleLineIndex) & _groupLabels2(_titleLineIndex) & _axisLabels(_titleLineIndex) & _footerTexts(_titleLineIndex) & _footnotes(_titleLineIndex)) > 0 Then
                                ReportPrinter.WriteRow(_groupTitles(_titleLineIndex), 0, _groupLabels2(_titleLineIndex), 0, _axisLabels(_titleLineIndex), 0, _footerTexts(_titleLineIndex), 0, _footnotes(_titleLineIndex), 0, _heSection)
                            End If
                        Next _titleLineIndex
                        ReportPrinter.ApplyFormatting(_heSection, 0, 0)
                        ' After the heading the counter restarts from the current page value and
                        ' grows by one per row.
                        _pageCounter = ReportSettings.PageLayout.CurrentPage
                    End If
                    'Write results
                    ReportPrinter.WriteRow(_rowCells(1), _columnIndex2, _rowCells(2), _columnIndex2, _rowCells(3), _columnIndex2, _rowCells(4), _columnIndex2, _rowCells(5), _columnIndex2, _heSection)
                    _pageCounter += 1
                    ' Once it reaches PageLimit it drops to zero so the next printed row gets a
                    ' fresh heading; with CurrentPage 3 and PageLimit 50, that is after 47 rows.
                    If _pageCounter >= ReportSettings.PageLayout.PageLimit Then _pageCounter = 0
                End If

                'Store results as tables
                If _frequencyCount > 0 And _noteCount = 0 Then
                    ' Storage runs whether or not the table is printed, but only when
                    ' _frequencyCount is positive and values are not complemented; each point adds
                    ' one record with six columns.
                    _variableCount += 1
                    CellWriter.WriteStorageValue(_dataSet.P1DX(_rowIndex2), 1, 1, _variableCount, _counters, _decimalPlaces)
                    If _logLikelihood <> -1.7E+308 Then CellWriter.WriteStorageValue(_logLikelihood, 2, 1, _variableCount, _counters, _decimalPlaces)
                    If _failureProbability <> -1.7E+308 Then CellWriter.WriteStorageValue(_failureProbability, 3, 1, _variableCount, _counters, _decimalPlaces)
                    If _lowerConfidenceLimit <> -1.7E+308 Then CellWriter.WriteStorageValue(_lowerConfidenceLimit, 4, 1, _variableCount, _counters, _decimalPlaces)
                    If _upperCi <> -1.7E+308 Then CellWriter.WriteStorageValue(_upperCi, 5, 1, _variableCount, _counters, _decimalPlaces)
                    ' Column 6 holds the group's cell value, repeated on every record of the
                    ' group.
                    CellWriter.WriteStorageValue(_cellValues(_groupIndex), 6, 1, _variableCount, _counters, _decimalPlaces)
                End If

            Next _rowIndex2
        End With
        ' Ends the printed table with a blank line, only when the table is printed at all.
        If _shapeColumn <> 0 Then ReportPrinter.WriteBlankLine(_heSection)
    End Sub

End Class

End Namespace
