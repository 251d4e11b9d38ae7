' Writes the maximum likelihood estimates of the current Weibull group as a table with one row per
' data item, and can also copy the same values into storage columns. It reads the group index from
' the data set and stops at once when that group has no MLE results. Otherwise it walks items 1 to
' ItemCount. Rows whose estimate holds the -1.7E+308 marker are left out of the printed table and
' export no residual or lower value. A title block is printed before the first printed row and
' again each time the row counter wraps at the page limit. The estimate, design, residual and
' lower matrices are shared fields of the partial class and must already hold data for this group.
Namespace Reporting
Partial Friend NotInheritable Class WeibullReportBuilder

    ''' <summary>
    ''' Per-group values indexed by the group index; the current group's entry goes to storage
    ''' column 6 on every item row, so every row of one call exports the same value.
    ''' </summary>
    Private _cellValues As Object()

#Region " Code "

    ' *******************************************************************
    Private Sub WriteEstimatesAtTimes()

        _groupIndex = _dataSet.GroupIndex

        ' Zero means the title block is still due, so it is printed before the next printed row.
        _pageCounter = 0
        Dim groups As PoissonModels.WeibullGroupType() = _dataSet.Groups
        With groups(_groupIndex)

            _mleCount = .wMLE.M
            ' A group with no MLE results produces no notes, no table and no export.
            If (_mleCount = 0) Then Return

            ' ***************************************************
            ' Print Results
            ' ***************************************************

            ReportSettings.PageLayout.OutputWidth = 5 + _dataSet.ItemCount

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _labels(82))

            _heSection.FirstSectionTitle = 1
            For _rowIndex2 = 1 To _dataSet.ItemCount

                ' Slots 1 to 5 hold the five printed columns and slot 0 is unused; rebuilding the
                ' array for each item keeps cells 4 and 5 empty when the estimate is the marker
                ' value.
                ReDim _rowCells(5)
                _rowCells(1) = ValueFormatter.FormatValue(_estimateMatrix(0, _rowIndex2), _dataSet.ValueFormat)
                _rowCells(2) = ValueFormatter.FormatValue(_estimateMatrix(_groupIndex, _rowIndex2), _numberFormat)
                _rowCells(3) = ValueFormatter.FormatValue(_designMatrix(_groupIndex, _rowIndex2), _numberFormat)

                ' -1.7E+308 marks an item with no estimate; such rows are never printed, because
                ' the print step sits inside this test.
                If _estimateMatrix(_groupIndex, _rowIndex2) <> -1.7E+308 Then
                    _rowCells(4) = ValueFormatter.FormatValue(_residualMatrix(_groupIndex, _rowIndex2), _numberFormat)
                    _rowCells(5) = ValueFormatter.FormatValue(_lowerMatrix(_groupIndex, _rowIndex2), _numberFormat)

                    If (_numberColumn <> 0) Then

                        If (_pageCounter = 0) Then

                            ' **************************
                            ' Set the page title
                            ' **************************
                            _heSection.TitleRuler = _rulers(5)
                            ReportPrinter.WriteTitleBlock(_heSection)

                            ' **************************
                            ' Print the starting information
                            ' **************************
                            ReportPrinter.ApplyTabStops(_rulers(1), _heSection)
                            ReportPrinter.ApplyFormatting(_heSection, 1, 1)

                            _headerText = _labels(82)
                            If (_dataSet.GroupCount = 1) Then
                                _headerText = StringTable.GetString(1019275) & _headerText
                            Else
                                ' With more than one group, the header also names the unit and the
                                ' group label, so each group's table can be told apart.
                                _headerText = StringTable.GetString(1019275) & _headerText & StringTable.GetString(912502) & _unitNames(_dataSet.UnitIndex) & StringTable.GetString(567839) & _groupLabels(_groupIndex)
                            End If

                            ' The threshold is appended only when it is nonzero.
                            If (.wMLE.Threshold.Value <> 0) Then _headerText &= StringTable.GetString(1019136) & ValueFormatter.FormatValue(.wMLE.Threshold.Value, _dataSet.ValueFormat)

                            ReportPrinter.WriteSectionTitle(_headerText, 0, _heSection)
                            _headerText = ""

                            ReportPrinter.ApplyTabStops(_rulers(9), _heSection)

                            _lineCount = 4
                            ReDim _groupTitles(_lineCount)
                            ReDim _groupLabels2(_lineCount)
                            ReDim _axisLabels(_lineCount)
                            ReDim _footerTexts(_lineCount)
                            ReDim _footnotes(_lineCount)

                            WeibullCalculations.SetTitleWords(0, "", "", _bottomTitle, _groupTitles)
                            WeibullCalculations.SetTitleWords(0, StringTable.GetString(201493), "", _distTitleBottom, _groupLabels2)
                            WeibullCalculations.SetTitleWords(0, StringTable.GetString(1019306), "", _distTitleBottom, _axisLabels)
                            WeibullCalculations.SetTitleWords(3, _titlePrefix + StringTable.GetString(912599), StringTable.GetString(1019203), _distTitleBottom, _footerTexts)
                            WeibullCalculations.SetTitleWords(3, _titlePrefix + StringTable.GetString(912614), StringTable.GetString(1019203), _distTitleBottom, _footnotes)

                            For _titleLineIndex = 1 To _lineCount
                                ' A title line is printed only when at least one of its five
                                ' columns has text, so empty lines leave no gap.
                                If (Len(_groupTitles(_titleLineIndex) & _groupLabels2(_titleLineIndex) & _axisLabels(_titleLineIndex) & _footerTexts(_titleLineIndex) & _footnotes(_titleLineIndex)) > 0) Then ReportPrinter.WriteRow(_groupTitles(_titleLineIndex), 0, _groupLabels2(_titleLineIndex), 0, _axisLabels(_titleLineIndex), 0, _footerTexts(_titleLineIndex), 0, _footnotes(_titleLineIndex), 0, _heSection)
                            Next _titleLineIndex
                            ReportPrinter.ApplyFormatting(_heSection, 0, 0)

                            ' The counter starts from the current page number and then counts
                            ' printed rows. For example, with CurrentPage 1 and PageLimit 5 it
                            ' goes 1, then 2 to 5 over four rows, wraps to 0, and the fifth row
                            ' gets a fresh title block.
                            _pageCounter = ReportSettings.PageLayout.CurrentPage
                        End If
                        ReportPrinter.WriteRow(_rowCells(1), _columnIndex2, _rowCells(2), _columnIndex2, _rowCells(3), _columnIndex2, _rowCells(4), _columnIndex2, _rowCells(5), _columnIndex2, _heSection)
                        _pageCounter = _pageCounter + 1
                        If (_pageCounter >= ReportSettings.PageLayout.PageLimit) Then
                            _pageCounter = 0
                        End If
                    End If
                End If


                ' Export runs even when nothing is printed. _mleStorageRow is never reset here, so
                ' each item row takes the next export row, continuing after earlier calls.
                If (_estimateColumnsChosen <> 0) Then
                    _mleStorageRow = _mleStorageRow + 1
                    CellWriter.WriteStorageValue(_estimateMatrix(0, _rowIndex2), 1, 1, _mleStorageRow, _counters, _decimalPlaces)
                    CellWriter.WriteStorageValue(_estimateMatrix(_groupIndex, _rowIndex2), 21, 1, _mleStorageRow, _counters, _decimalPlaces)

                    ' Residual and lower values are exported only for real estimates, so columns
                    ' 22 and 23 stay unwritten for marker rows while columns 1, 21 and 6 are still
                    ' filled.
                    If (_estimateMatrix(_groupIndex, _rowIndex2) <> -1.7E+308) Then CellWriter.WriteStorageValue(_residualMatrix(_groupIndex, _rowIndex2), 22, 1, _mleStorageRow, _counters, _decimalPlaces)
                    If (_estimateMatrix(_groupIndex, _rowIndex2) <> -1.7E+308) Then CellWriter.WriteStorageValue(_lowerMatrix(_groupIndex, _rowIndex2), 23, 1, _mleStorageRow, _counters, _decimalPlaces)

                    CellWriter.WriteStorageValue(_cellValues(_groupIndex), 6, 1, _mleStorageRow, _counters, _decimalPlaces)
                End If
            Next _rowIndex2

            If (_numberColumn <> 0) Then
                ' A single blank line closes the table, and only when printing is enabled.
                ReportPrinter.WriteBlankLine(_heSection)
            End If

        End With

    End Sub

#End Region

End Class
End Namespace
