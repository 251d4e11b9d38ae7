' Builds the bounds table for the current group from its MLE fit. For each variable it takes the
' estimate from row 0 of _estimateMatrix and computes three bound values with
' WeibullCalculations.ComputeThresholdLikelihoodBounds. When _indexColumn is nonzero, it prints a
' header block and then one row per variable through ReportPrinter. When _boundsColumnsChosen is
' nonzero, it also writes the same values to storage through CellWriter. The header is printed
' again whenever _pageCounter cycles back to zero.
Namespace Reporting
Partial Friend NotInheritable Class WeibullReportBuilder

#Region " Step 10: Format Results "
    Private Sub BuildReport()

        Dim J As Integer
        Dim Temp_Name As String
        Dim Col_Head_Name As String

        _pageCounter = 0
        _groupIndex = _dataSet.GroupIndex
        _heSection.FirstSectionTitle = 1
        With _dataSet.Groups(_groupIndex)
            _mleCount = .wMLE.M
            ' A group with no MLE result produces nothing, not even the note text.
            If _mleCount = 0 Then Return

            ' The output width grows with the variable count. For example, three variables give a
            ' width of 8.
            ReportSettings.PageLayout.OutputWidth = 5 + _dataSet.VariableCount

            With _panelForm
                Call NoteWriter.AppendText(.RichTextBox_Notes, _labels(82))
            End With

            For _rowIndex2 = 1 To _dataSet.VariableCount

                ' ReDim without Preserve clears all cells, so a row whose bounds are not computed
                ' cannot reuse the previous row's text.
                ReDim _rowCells(5)

                _currentSurvival = _estimateMatrix(0, _rowIndex2)
                _rowCells(1) = ValueFormatter.FormatValue(_estimateMatrix(0, _rowIndex2), _dataSet.ValueFormat)
                ' A scale of almost zero skips the bounds calculation, and all three results are
                ' set to the -1.7E+308 marker. That marker still reaches storage below.
                If Math.Abs(.wMLE.Scale.Value) > 1.0E-30 Then
                    Call WeibullCalculations.ComputeThresholdLikelihoodBounds(_currentSurvival, _cdfValue, _dataSet, _firstValue, _scaleParam, _shapeParam)
                    ' The bounds routine can return the same marker in _scaleParam. In that case
                    ' the row is not printed, but storage still receives the values.
                    If _scaleParam <> -1.7E+308 Then
                        _rowCells(2) = ValueFormatter.FormatValue(_scaleParam, _numberFormat)
                        _rowCells(3) = ValueFormatter.FormatValue(_firstValue, _numberFormat)
                        _rowCells(4) = ValueFormatter.FormatValue(_shapeParam, _numberFormat)
                        ' Printing depends on _indexColumn, while storage depends only on
                        ' _boundsColumnsChosen.
                        If _indexColumn <> 0 Then
                            ' A zero counter means the header block is due. This happens for the
                            ' first row and again after each reset below.
                            If _pageCounter = 0 Then
                                _heSection.TitleRuler = _rulers(5)
                                ReportPrinter.WriteTitleBlock(_heSection)
                                ReportPrinter.ApplyTabStops(_rulers(1), _heSection)
                                Call ReportPrinter.ApplyFormatting(_heSection, 1, 1)

                                'this SubTitle putS out main title, at first subtitle line
                                _headerText = _labels(82)

                                ' Weight mode 1 leaves the unit name and group label out of the
                                ' title.
                                If _dataSet.WeightMode = 1 Then
                                    _headerText = WeibullCalculations.GetDistributionName(_dataSet.DistributionType) & StringTable.GetString(50054) & _headerText
                                Else
                                    _headerText = WeibullCalculations.GetDistributionName(_dataSet.DistributionType) & StringTable.GetString(50054) & _headerText & StringTable.GetString(912502) & _unitNames(_dataSet.UnitIndex) & StringTable.GetString(567839) & _groupLabels(_groupIndex)
                                End If
                                ' The threshold is added to the title only when it is nonzero.
                                If (.wMLE.Threshold.Value <> 0) Then
                                    _headerText = _headerText & StringTable.GetString(1019136) & ValueFormatter.FormatValue(.wMLE.Threshold.Value, _dataSet.ValueFormat)
                                End If
                                ReportPrinter.WriteSectionTitle(_headerText, 0, _heSection)
                                _headerText = ""
                                ReportPrinter.ApplyTabStops(_rulers(9), _heSection)

                                _lineCount = 4
                                ReDim _groupTitles(_lineCount)
                                ReDim _groupLabels2(_lineCount)
                                ReDim _axisLabels(_lineCount)
                                ReDim _footerTexts(_lineCount)


                                ' J is set again before each call. The first two columns start at
                                ' 0, and the last two start at 3.
                                J = 0
                                Temp_Name = "" : Col_Head_Name = ""
                                WeibullCalculations.SetTitleWords(J, Temp_Name, Col_Head_Name, _bottomTitle, _groupTitles)
                                J = 0
                                Col_Head_Name = WeibullCalculations.GetDistributionName(_dataSet.DistributionType)
                                Temp_Name = ""
                                WeibullCalculations.SetTitleWords(J, Col_Head_Name, Temp_Name, _distTitleBottom, _groupLabels2)

                                J = 3
                                Col_Head_Name = _titlePrefix & StringTable.GetString(912599)
                                Temp_Name = StringTable.GetString(1019203)
                                WeibullCalculations.SetTitleWords(J, Col_Head_Name, Temp_Name, _distTitleBottom, _axisLabels)

                                J = 3
                                Col_Head_Name = _titlePrefix & StringTable.GetString(912614)
                                Temp_Name = StringTable.GetString(1019203)
                                Call WeibullCalculations.SetTitleWords(J, Col_Head_Name, Temp_Name, _distTitleBottom, _footerTexts)
                                For _titleLineIndex = 1 To _lineCount
                                    ' A header line is written only if at least one of its four
                                    ' column texts is not empty.
                                    If Len(_groupTitles(_titleLineIndex) & _groupLabels2(_titleLineIndex) & _axisLabels(_titleLineIndex) & _footerTexts(_titleLineIndex)) > 0 Then
                                        Call ReportPrinter.WriteCells(_groupTitles(_titleLineIndex), 0, _groupLabels2(_titleLineIndex), 0, _axisLabels(_titleLineIndex), 0, _footerTexts(_titleLineIndex), 0, _heSection)
                                    End If
                                Next _titleLineIndex

                                ReportPrinter.ApplyFormatting(_heSection, 0, 0)
                                ' The counter starts again from the current page value rather than
                                ' from zero.
                                _pageCounter = ReportSettings.PageLayout.CurrentPage
                            End If

                            ' All four cells use the same column setting.
                            Call ReportPrinter.WriteCells(_rowCells(1), _columnIndex2, _rowCells(2), _columnIndex2, _rowCells(3), _columnIndex2, _rowCells(4), _columnIndex2, _heSection)

                            _pageCounter = _pageCounter + 1
                            ' Example: with a PageLimit of 3 and a counter of 1 after the header,
                            ' the first row makes the counter 2. The next row makes it 3, which
                            ' resets it to 0, so the row after that prints the header again.
                            If _pageCounter >= ReportSettings.PageLayout.PageLimit Then _pageCounter = 0

                        End If

                    End If
                Else
                    _firstValue = -1.7E+308
                    _scaleParam = -1.7E+308
                    _shapeParam = -1.7E+308
                End If
                If _boundsColumnsChosen <> 0 Then

                    ' _boundsStorageRow is not reset in this method, so new rows follow whatever
                    ' row earlier writes left behind.
                    _boundsStorageRow = _boundsStorageRow + 1
                    ' The estimate goes to column 1 and the three bounds go to columns 24, 25 and
                    ' 26.
                    Call CellWriter.WriteStorageValue(_estimateMatrix(0, _rowIndex2), 1, 1, _boundsStorageRow, _counters, _decimalPlaces)

                    Call CellWriter.WriteStorageValue(_scaleParam, 24, 1, _boundsStorageRow, _counters, _decimalPlaces)


                    Call CellWriter.WriteStorageValue(_firstValue, 25, 1, _boundsStorageRow, _counters, _decimalPlaces)

                    Call CellWriter.WriteStorageValue(_shapeParam, 26, 1, _boundsStorageRow, _counters, _decimalPlaces)


                    ' Each row repeats the group's _cellValues entry in column 6.
                    Call CellWriter.WriteStorageValue(_cellValues(_groupIndex), 6, 1, _boundsStorageRow, _counters, _decimalPlaces)


                End If

            Next _rowIndex2

            ' A blank line ends the printed table, and it is added only when printing is enabled.
            If _indexColumn <> 0 Then
                Call ReportPrinter.WriteBlankLine(_heSection)
            End If
        End With

    End Sub
#End Region

End Class
End Namespace
