Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder25

    ' The fit tables (per _reportMode) and the stored weights of the hybrid model, as its twin
    ' ScatterReportBuilder writes them (BuildSectionPlot, ComputeStatistics).

    ''' <summary>
    ''' Prints the table for the current _reportMode, one row per point, repeating the column header
    ''' after every full page. Nothing is printed, not even the trailing blank line, when the count
    ''' for that kind is zero.
    ''' </summary>
    Private Sub WriteFitTable()


        Select Case _reportMode
            Case Is = 0
                If _constantEnabled = 0 Then Exit Sub
            Case Is = 1
                If _linearEnabled = 0 Then Exit Sub
            Case Is = 2
                If _fitEnabled = 0 Then Exit Sub
        End Select

        ' Zero means the header is still owed, so the first pass through the loop always prints
        ' it.
        _sectionOpen = 0

        Call ReportPrinter.AddSectionEntry(4, 4, _cycleLimit, _sectionLists)
        _rowCount = 0


        _cell.FirstSectionTitle = 1

        For _sectionIndex = 1 To _settings.PointCount

            _rowCount = _rowCount + 1

            ' _sectionOpen goes back to 0 only when a row fills the page, so the header is
            ' reprinted before the next row.
            If _sectionOpen = 0 Then

                _sectionOpen = 1
                ' The width grows with the number of points; for example, 5 points gives 12 + 5 =
                ' 17.
                ReportSettings.PageLayout.OutputWidth = 12 + _settings.PointCount
                Call ProgressReporter.DoEvents()

                _cell.TitleRuler = _rulers(1)

                Call ReportPrinter.WriteTitleBlock(_cell)
                Call ReportPrinter.WriteBlankLine(_cell)

                Call ReportPrinter.ApplyTabStops(_rulers(1), _cell)
                Call ReportPrinter.ApplyFormatting(_cell, 1, 1)

                Select Case _reportMode
                    Case Is = 0
                        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(812042), 0, _cell)
                    Case Is = 1
                        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1078230), 0, _cell)
                    Case Else
                        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1078279), 0, _cell)
                End Select

                Call ReportPrinter.WriteBlankLine(_cell)


                Call ReportPrinter.ApplyFormatting(_cell, 0, 0)
                Call ReportPrinter.ApplyTabStops(_rulers(2), _cell)
                Call ReportPrinter.ApplyFormatting(_cell, 1, 1)
                ' _reportMode 2 has a two-column layout: point number and observed value.
                If _reportMode = 2 Then
                    Call ReportPrinter.WriteCells(StringTable.GetString(553675), 0, StringTable.GetString(568862), 0, _cell)

                    Call ReportPrinter.WriteCells(StringTable.GetString(808514), 0,
                                                  ReportSettings.Columns(_selectedSection), 0, _cell)
                Else

                    Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0,
                                              StringTable.GetString(804620), 0,
                                              StringTable.GetString(568862), 0,
                                              StringTable.GetString(1078352), 0,
                                              StringTable.GetString(1078385), 0,
                                              StringTable.GetString(804509), 0, _cell)

                    Call ReportPrinter.WriteRow(StringTable.GetString(808514), 0,
                                              ReportSettings.Columns(_selectedSection), 0,
                                              ReportSettings.Columns(_selectedSection), 0,
                                              StringTable.GetString(1078418), 0,
                                              StringTable.GetString(1078439), 0,
                                              StringTable.GetString(1078454), 0, _cell)
                End If

                Call ReportPrinter.ApplyFormatting(_cell, 0, 0)

            End If

            ' ReDim clears the previous row, so when no ratio is computed, vv 5 and 6 print
            ' empty instead of repeating old values. Index 0 is unused.
            ReDim _rowValues(6)

            _rowValues(1) = System.Math.Abs(_settings.PointNumbers(_sectionIndex))
            If _reportMode = 2 Then
                ' -1.7E+308 is used as a sentinel throughout. For _reportMode 2, a row is printed
                ' only when the expected value is the sentinel and the observed value is not.
                If _expectedValues(_sectionIndex) = -1.7E+308 And _observedValues(_sectionIndex) <> -1.7E+308 Then
                    _rowValues(2) = ValueFormatter.FormatValue(_observedValues(_sectionIndex), _formatNumeric)
                    Call ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), _showTotals, _cell)

                    ' Restarting the page count here makes the next row start a new header.
                    If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                        ReportSettings.PageLayout.CurrentPage = 1
                        _sectionOpen = 0
                    End If

                End If
            Else
                _rowValues(2) = ValueFormatter.FormatValue(_matrix(_settings.ReferenceIndex, _sectionIndex), _formatNumeric)
                _rowValues(3) = ValueFormatter.FormatValue(_observedValues(_sectionIndex), _formatNumeric)
                _rowValues(4) = ValueFormatter.FormatValue(_expectedValues(_sectionIndex), _formatNumeric)
                ' The sentinels and a zero reference value are excluded before the division, so
                ' the ratio is never taken against a zero divisor.
                If _expectedValues(_sectionIndex) <> -1.7E+308 And _observedValues(_sectionIndex) <> -1.7E+308 And _matrix(_settings.ReferenceIndex, _sectionIndex) <> 0 Then
                    ' The ratio is observed over reference, and the deviation is its distance from
                    ' 1 in percent. For example, 10.5 / 10 = 1.05 gives 5, which is shown when
                    ' _tolerancePercent is below 5.
                    _deviationPercent = _observedValues(_sectionIndex) / _matrix(_settings.ReferenceIndex, _sectionIndex)
                    _rowValues(5) = ValueFormatter.FormatValue(_deviationPercent, _formatFixed)
                    _rowValues(6) = ValueFormatter.FormatValue(System.Math.Abs(_deviationPercent - 1) * 100.0, _formatFixed)
                    ' _reportMode 0 lists every point, whatever its deviation.
                    If ((System.Math.Abs(_deviationPercent - 1) * 100.0 > _tolerancePercent) Or (_reportMode = 0)) Then
                        _showDeviation = 1
                    Else
                        _showDeviation = 0
                    End If
                Else
                    ' Without a ratio, a row still prints for _reportMode 0, with empty ratio and
                    ' deviation vv.
                    If (_reportMode = 0) Then
                        _showDeviation = 1
                    Else
                        _showDeviation = 0
                    End If
                    ' _deviationPercent is set to the sentinel so it carries no value from an earlier
                    ' point.
                    _deviationPercent = -1.7E+308
                End If


                If _showDeviation = 1 Then

                    Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _rowValues(4), _showTotals, _rowValues(5), _showTotals, _rowValues(6), _showTotals, _cell)
                    If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                        ReportSettings.PageLayout.CurrentPage = 1
                        _sectionOpen = 0
                    End If

                End If

            End If

        Next _sectionIndex

        Call ReportPrinter.WriteBlankLine(_cell)

    End Sub
    Private Sub AccumulateWeights()
        ' Nothing is written for any point unless _passCount is positive.
        If _passCount <= 0 Then Exit Sub

        ' Points run from 1 to PointCount; progress is yielded every 100th point.
        For _sectionIndex = 1 To _settings.PointCount
            'Show progress

            If (_sectionIndex Mod 100) = 0 Then ProgressReporter.DoEvents()

            ParameterOptimizer.PredictionParts(1, _sectionIndex, _settings, _matrix, _maxDeviation, _minDeviation)

            ' A column index of zero or below means that column is not written.
            If _minDeviationColumn > 0 Then
                CellWriter.WriteNumber(_minDeviation, Math.Abs(_settings.RowList(_sectionIndex)), _minDeviationColumn)
            End If

            If _maxDeviationColumn > 0 Then
                CellWriter.WriteNumber(_maxDeviation, Math.Abs(_settings.RowList(_sectionIndex)), _maxDeviationColumn)
            End If

            If _ratioColumn > 0 Then
                ' Either limit equal to -1.7E+308 leaves the ratio cell blank instead of dividing
                ' by it.
                If (_minDeviation = -1.7E+308) Or (_maxDeviation = -1.7E+308) Or (_minDeviation + _maxDeviation = 0) Then
                    CellWriter.WriteText("", Math.Abs(_settings.RowList(_sectionIndex)), _ratioColumn)
                Else
                    ' Ratio is upper over the sum, e.g. lower 2 and upper 6 give 6 / 8 = 0.75.
                    CellWriter.WriteNumber(_maxDeviation / (_minDeviation + _maxDeviation), Math.Abs(_settings.RowList(_sectionIndex)), _ratioColumn)
                End If
            End If

        Next _sectionIndex
    End Sub

End Class
End Namespace
