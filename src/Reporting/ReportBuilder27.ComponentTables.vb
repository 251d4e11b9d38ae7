' Writes two report tables through ReportPrinter, both built from Counts and the grand Total for
' indices 2 upward, which are printed as 1 upward. BuildDetailTable writes one table per index.
' Each table lists every point of the first group and then the second, with its mass, distance and
' coordinate and the metrics from Calculations.ComputeSlopeMetrics. BuildSummaryTable writes each
' index's share of Total with a running percentage and a text bar, and repeats its headings after
' page breaks. Both methods use the shared Header object and class fields as loop counters and
' scratch values.
Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder27

        ''' <summary>
        ''' Writes one table per index, from 2 up to the smaller of RowLimit and FirstGroupCount.
        ''' ComputeSectionBounds runs before _tableRowCount is read.
        ''' </summary>
        Private Sub BuildDetailTable()
            ComputeSectionBounds()
            ReportSettings.PageLayout.OutputWidth = _tableRowCount
            ' Caps the last index at the smaller limit. With RowLimit 4 and FirstGroupCount 6,
            ' indices 2 to 4 are printed, which gives three tables.
            If RowLimit < FirstGroupCount Then
                _axisIndex = RowLimit
            Else
                _axisIndex = FirstGroupCount
            End If
            _cellCount = 0
            _capacityValue = 0

            ' Index 1 is skipped. Each index is titled one less, so index 2 appears as 1 in its
            ' section heading.
            For _columnIndex = 2 To _axisIndex
                _columnTotal = 0
                ReDim _columnValues(_firstSetCount)
                For _rowIndex = 1 To _firstSetCount
                    If _layoutMode = 1 Then
                        _columnValues(_rowIndex) = PrimaryCoordinates(_rowIndex, _columnIndex)
                    Else
                        _columnValues(_rowIndex) = TertiaryCoordinates(_rowIndex, _columnIndex)
                    End If
                Next

                ' Reset for every index, so each table starts with its own title block.
                Header.FirstSectionTitle = 1
                ' Rows 1.._firstSetCount come from the first group and the rows above come from the
                ' second group. For example, with _firstSetCount = 5, row 7 reads the second group at
                ' SecondIndex = 2.
                For _rowIndex = 1 To _tableRowCount
                    ' The title block, section heading and column headings are written only before
                    ' the first row of each table.
                    If _rowIndex = 1 Then
                        Header.TitleRuler = _rulers(6)
                        Call ReportPrinter.WriteTitleBlock(Header)
                        Call ProgressReporter.DoEvents()
                        Call ReportPrinter.ApplyTabStops(_rulers(1), Header)
                        Call ReportPrinter.ApplyFormatting(Header, 1, 1)
                        Call ReportPrinter.WriteSectionTitle(ReportTexts(21) & StringTable.GetString(50054) & _groupName & StringTable.GetString(1743) & ReportTexts(42) & StringTable.GetString(50054) & CStr(_columnIndex - 1), 0, Header)
                        Call ReportPrinter.ApplyTabStops(_rulers(3), Header)
                        Call ReportPrinter.WriteRow(ReportTexts(23), 0, ReportTexts(24), 0, ReportTexts(25), 0, ReportTexts(26), 0, ReportTexts(22), 0, ReportTexts(27), 0, ReportTexts(28), 0, ReportTexts(29), 0, ReportTexts(30), 0, Header)
                        Call ReportPrinter.ApplyFormatting(Header, 0, 0)
                    End If

                    If _rowIndex <= _firstSetCount Then
                        ' When _layoutMode is 1, values come from the Primary and Secondary
                        ' arrays; any other value uses the Tertiary and Remaining arrays. Distance
                        ' and mass are taken from different sources in each mode.
                        If _layoutMode = 1 Then
                            _cellValue = PrimaryCoordinates(_rowIndex, _columnIndex)
                            _pointMass = _columnMeans(_rowIndex, 0)
                            _pointDistance = _rowErrors(_rowIndex)
                            _fileLabel = PrimaryLabels(_rowIndex)
                        Else
                            _cellValue = TertiaryCoordinates(_rowIndex, _columnIndex)
                            _pointDistance = _columnWeights(_rowIndex)
                            _pointMass = _columnMeans(0, _rowIndex)
                            _fileLabel = _rowLabels(_rowIndex)
                        End If
                        SecondIndex = _rowIndex
                    Else
                        SecondIndex = _rowIndex - _firstSetCount
                        If _layoutMode = 1 Then
                            _fileLabel = SecondaryLabels(SecondIndex)
                            _cellValue = SecondaryCoordinates(SecondIndex, _columnIndex)
                            ' Points of the second group get zero mass, so their column 9 below is
                            ' always 0.
                            _pointMass = 0
                            _pointDistance = _columnStdDevs(SecondIndex)
                        Else
                            _fileLabel = RemainingLabels(SecondIndex)
                            _cellValue = RemainingCoordinates(SecondIndex, _columnIndex)
                            _pointDistance = _columnWeights2(SecondIndex)
                            _pointMass = 0
                        End If
                    End If

                    ' Uses Counts and Total for the current index. The last four arguments are the
                    ' values shown in columns 3, 6, 7 and 8.
                    Call Calculations.ComputeSlopeMetrics(_pointMass, _pointDistance, _cellValue, Counts(_columnIndex), Total, _inertiaShare, _squaredCorrelation, _contribution, _angle)

                    _indexText = Trim(CStr(_rowIndex))
                    ' Element 0 stays unused, so element n holds column n.
                    ReDim _cachedValues(9)
                    _cachedValues(1) = _indexText & StringTable.GetString(50054) & _fileLabel
                    ' Columns 2 to 7 are multiplied by ScaleFactor and share UnitLabel. The angle
                    ' and column 9 use their own formats and are not scaled.
                    _cachedValues(2) = ValueFormatter.FormatValue(_pointMass * ScaleFactor, UnitLabel)
                    _cachedValues(3) = ValueFormatter.FormatValue(_inertiaShare * ScaleFactor, UnitLabel)
                    _cachedValues(4) = ValueFormatter.FormatValue(_pointDistance * ScaleFactor, UnitLabel)
                    _cachedValues(5) = ValueFormatter.FormatValue(_cellValue * ScaleFactor, UnitLabel)
                    _cachedValues(6) = ValueFormatter.FormatValue(_squaredCorrelation * ScaleFactor, UnitLabel)
                    _cachedValues(7) = ValueFormatter.FormatValue(_contribution * ScaleFactor, UnitLabel)
                    _cachedValues(8) = ValueFormatter.FormatValue(_angle, StringTable.GetString(907501))
                    ' Mass times squared coordinate: a mass of 0.2 with a coordinate of 1.5 gives
                    ' 0.45.
                    _cachedValues(9) = ValueFormatter.FormatValue(_pointMass * _cellValue * _cellValue, StringTable.GetString(892374))

                    ' Only the label cell uses alignment 0; every numeric cell uses
                    ' OrientationMode.
                    Call ReportPrinter.WriteRow(_cachedValues(1), 0, _cachedValues(2), OrientationMode, _cachedValues(3), OrientationMode, _cachedValues(4), OrientationMode, _cachedValues(5), OrientationMode, _cachedValues(6), OrientationMode, _cachedValues(7), OrientationMode, _cachedValues(8), OrientationMode, _cachedValues(9), OrientationMode, Header)

                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                        _capacityValue = 0
                    End If
                Next

                ' A footnote is written only when UnitMode is 1 or 2. Other values add nothing
                ' before the blank line that closes the table.
                Select Case UnitMode
                    Case 1
                        Call ReportPrinter.WriteCells(ReportTexts(15), 0, Header)
                    Case 2
                        Call ReportPrinter.WriteCells(ReportTexts(16), 0, Header)
                End Select
                Call ReportPrinter.WriteBlankLine(Header)
            Next
        End Sub

        ''' <summary>
        ''' Writes a single table with one row for each index from 2 to FirstGroupCount, after
        ''' appending a note line to the panel's notes box.
        ''' </summary>
        Private Sub BuildSummaryTable()
            With _panel
                Call NoteWriter.AppendText(.RichTextBox_Notes, ReportTexts(2))
            End With
            ReportSettings.PageLayout.OutputWidth = 6 + FirstGroupCount
            _cellCount = 0
            _cumulativePercent = 0
            Header.FirstSectionTitle = 1

            For _rowIndex = 2 To FirstGroupCount
                ' _cellCount counts the rows on the current page. It is 0 at the start and after
                ' each page break, and then the headings are written again.
                If _cellCount = 0 Then
                    Header.TitleRuler = _rulers(6)
                    Call ReportPrinter.WriteTitleBlock(Header)
                    Call ProgressReporter.DoEvents()
                    Call ReportPrinter.ApplyTabStops(_rulers(1), Header)
                    Call ReportPrinter.ApplyFormatting(Header, 1, 1)
                    Call ReportPrinter.WriteSectionTitle(ReportTexts(2), 0, Header)
                    Call ReportPrinter.ApplyTabStops(_rulers(9), Header)
                    Call ReportPrinter.WriteCells(ReportTexts(22), 0, "", 0, ReportTexts(5), 0, ReportTexts(6), 0, Header)
                    Call ReportPrinter.WriteRow(ReportTexts(54), 0, ReportTexts(4), 0, ReportTexts(7), 0, ReportTexts(7), 0, ReportTexts(9), 0, Header)
                    Call ReportPrinter.ApplyFormatting(Header, 0, 0)
                End If

                _cellCount += 1
                ' Counts are taken as absolute values, so the running percentage never decreases.
                ' With Total 50 and a count of -6, the row shows -6 and 12 percent, and 12 is
                ' added to the running total.
                _percentOfTotal = Math.Abs(Counts(_rowIndex)) / Total * 100
                _cumulativePercent += _percentOfTotal
                ' One bar mark per 1.5 percent, rounded by CInt. For example, 12 percent gives 8
                ' marks, while 0.6 percent gives CInt(0.4) = 0 and only the prefix string.
                _barLength = CInt(_percentOfTotal / 1.5)
                _rowLabel = Trim(CStr(_rowIndex - 1))

                If _barLength > 0 Then
                    _barText = StringTable.GetString(233995) & New String("I"c, _barLength)
                Else
                    _barText = StringTable.GetString(233995)
                End If

                Call ReportPrinter.WriteRow(_rowLabel, 0, ValueFormatter.FormatValue(Counts(_rowIndex), StringTable.GetString(892374)), OrientationMode, ValueFormatter.FormatValue(_percentOfTotal, StringTable.GetString(894086)), OrientationMode, ValueFormatter.FormatValue(_cumulativePercent, StringTable.GetString(894086)), OrientationMode, _barText, 0, Header)

                ' A break is inserted only when the page is full and more rows follow, so no break
                ' or repeated heading comes after the final row.
                If _cellCount = ReportSettings.PageLayout.PageLimit And _rowIndex < FirstGroupCount Then
                    _cellCount = 0
                    Call ReportPrinter.InsertPageBreakIfNeeded(Header)
                End If
            Next

            ' The closing line shows Total itself, not the sum of the listed counts. The section
            ' entry is added only after the whole table has been written.
            Call ReportPrinter.WriteCells(ReportTexts(8), 0, ValueFormatter.FormatValue(Total, StringTable.GetString(892374)), OrientationMode, Header)
            Call ReportPrinter.WriteBlankLine(Header)
            Call ReportPrinter.AddSectionEntry(2, 2, SectionCount, Sections)
        End Sub

    End Class

End Namespace
