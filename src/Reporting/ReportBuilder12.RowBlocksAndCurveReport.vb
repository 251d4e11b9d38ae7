' Drives report output by looping over groups and setting shared class fields before each write.
' Three drivers fill the block fields and call WriteInfluenceDiagnostics: one covers groups five
' at a time, one covers single groups, and one covers the active X variables three at a time
' within each group. The two drivers that work on one group skip the reference group. WriteAllRows
' sets _rowIndex to each group in turn, and BuildCurveReport reads it to tabulate counts and rates
' per cutoff. BuildCurveReport reprints the header after each page break and ends with an area
' total.
Namespace Reporting

Partial Friend NotInheritable Class ReportBuilder12

    '==============================================================================
    ' Groups are reported in blocks of five.
    '==============================================================================
    Private Sub ProcessInBlocks()

        _groupBlockSize = 5

        ' _sortOrder steps by the block size, so with 12 groups the blocks are 1–5, 6–10 and then
        ' 11–12, where the last block is clipped by the check below.
        For _sortOrder = 1 To _dataSet.GroupCount Step _groupBlockSize

            _firstBlockGroup = _sortOrder
            _lastBlockGroup = _firstBlockGroup + _groupBlockSize - 1
            If _lastBlockGroup > _dataSet.GroupCount Then
                _lastBlockGroup = _dataSet.GroupCount
            End If

            WriteInfluenceDiagnostics()

        Next

    End Sub

    Private Sub ProcessSkippingExcluded()

        For _sortOrder = 1 To _dataSet.GroupCount

            ' The reference group gets no diagnostics of its own.
            If _sortOrder <> _dataSet.ReferenceGroup Then
                _firstBlockGroup = _sortOrder
                _lastBlockGroup = _sortOrder
                WriteInfluenceDiagnostics()
            End If

        Next

    End Sub

    '==============================================================================
    ' Active X variables are reported in blocks of three for each group.
    '==============================================================================
    Private Sub ProcessActiveXBlocks()

        _xBlockSize = 3

        For _sortOrder = 1 To _dataSet.GroupCount

            If _sortOrder <> _dataSet.ReferenceGroup Then

                ' With seven active X variables, the blocks are 1–3, 4–6 and 7–7.
                For _xBlockStart = 1 To _subModel.NumActiveXs Step _xBlockSize

                    _firstBlockX = _xBlockStart
                    _lastBlockX = _firstBlockX + _xBlockSize - 1
                    If _lastBlockX > _subModel.NumActiveXs Then
                        _lastBlockX = _subModel.NumActiveXs
                    End If

                    WriteInfluenceDiagnostics()

                Next

            End If

        Next

    End Sub

    Private Sub WriteAllRows()

        ' BuildCurveReport and WriteReportHeader both read _rowIndex to choose the group, so it
        ' must be set before either of them is called.
        For _rowIndex = 1 To _dataSet.GroupCount

            BuildCurveReport()

        Next

    End Sub

    Private Sub WriteReportHeader()

        ReportPrinter.WriteTitleBlock(_report)
        ReportPrinter.ApplyTabStops(_rulers(1), _report)
        ReportPrinter.ApplyFormatting(_report, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(16), _report)
        ' The section title ends with the current group's category label, indexed by _rowIndex.
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1109546) & _dataSet.ReportData.Cat(0).C(_rowIndex), 0, _report)
        ReportPrinter.WriteBlankLine(_report)

        ReportPrinter.WriteRow(StringTable.GetString(799954), 0, StringTable.GetString(1109589), 0, StringTable.GetString(1109602), 0, StringTable.GetString(1109615), 0, StringTable.GetString(1109628), 0, StringTable.GetString(1109641), 0, StringTable.GetString(1109664), 0, StringTable.GetString(1109641), 0, StringTable.GetString(220365), 0, "", 0, _report)
        ReportPrinter.WriteRow(StringTable.GetString(1109687), 0, StringTable.GetString(2626), 0, StringTable.GetString(2606), 0, StringTable.GetString(2586), 0, StringTable.GetString(2549), 0, StringTable.GetString(1109700), 0, StringTable.GetString(1109715), 0, StringTable.GetString(1109730), 0, StringTable.GetString(836910), 0, "", 0, _report)

        ReportPrinter.ApplyFormatting(_report, 0, 0)

    End Sub

    '==============================================================================
    ' One row per cutoff value for the current group, followed by the
    ' area under the curve (trapezoidal rule).
    '==============================================================================
    Private Sub BuildCurveReport()

        ' The output width grows with the number of cutoffs.
        ReportSettings.PageLayout.OutputWidth = 4 + _dataSet.CutoffCount
        _report.TitleRuler = _rulers(4)
        ' _meanDifference and _aic hold the previous curve point as (1 − specificity,
        ' sensitivity). They start at (1,1), and _alpha accumulates the area.
        _isRendered = 0
        _meanDifference = 1
        _aic = 1
        _alpha = 0
        _report.FirstSectionTitle = 1

        For _currentIndex = 1 To _dataSet.CutoffCount

            ' The header is written before the first row and again after each page break, because
            ' the break resets _isRendered.
            If _isRendered = 0 Then
                WriteReportHeader()
            End If
            _isRendered = 1

            With _resultRecord

                .TruePositive = _dataSet.CutoffCounts(1, _rowIndex, _currentIndex)
                .FalsePositive = _dataSet.CutoffCounts(0, _rowIndex, _currentIndex)
                ' False negatives are this group's weight minus its true positives. True negatives
                ' are what remains of the Weights(0) total.
                .FalseNegative = _dataSet.Weights(_rowIndex) - .TruePositive
                .TrueNegative = _dataSet.Weights(0) - .TruePositive - .FalsePositive - .FalseNegative

                CrossProducts.ComputeRates(_resultRecord)

                _poissonRate = .TruePositive + .TrueNegative + .FalseNegative + .FalsePositive
                ' If the four cells sum to zero, the rate stays 0 and no division happens.
                If _poissonRate > 0 Then
                    _poissonRate = (.TruePositive + .FalsePositive) / _poissonRate
                End If

                ' A negative rate gives a row marked with the large negative value and leaves the
                ' area and the previous point unchanged.
                If .Specificity >= 0 And .Sensitivity >= 0 Then
                    _currentY = .Specificity + .Sensitivity
                    _bic = .Sensitivity
                    _currentRate = 1 - .Specificity
                    If _bic > _aic Then
                        ' Both branches compute |Δx| times (min(y) + |Δy|/2), which equals |Δx|
                        ' times the mean of the two heights. For example, from (1,1) to
                        ' sensitivity 0.8 and specificity 0.4 the point is x = 0.6, so the slice
                        ' is 0.4 × (0.1 + 0.8) = 0.36.
                        _alpha += Math.Abs(_meanDifference - _currentRate) * (Math.Abs(_aic - _bic) / 2 + _aic)
                    Else
                        _alpha += Math.Abs(_meanDifference - _currentRate) * (Math.Abs(_aic - _bic) / 2 + _bic)
                    End If
                    _aic = _bic
                    _meanDifference = _currentRate
                Else
                    _currentY = -1.7E+308
                End If

            End With

            ReportPrinter.WriteRow(ValueFormatter.FormatValue(_dataSet.Cutoffs(_currentIndex), YFormat), DoubleFlag, _resultRecord.TruePositive, DoubleFlag, _resultRecord.TrueNegative, DoubleFlag, _resultRecord.FalseNegative, DoubleFlag, _resultRecord.FalsePositive, DoubleFlag, ValueFormatter.FormatValue(_resultRecord.Sensitivity, YFormat), DoubleFlag, ValueFormatter.FormatValue(_resultRecord.Specificity, YFormat), DoubleFlag, ValueFormatter.FormatValue(_currentY, YFormat), DoubleFlag, ValueFormatter.FormatValue(_poissonRate, YFormat), DoubleFlag, "", DoubleFlag, _report)

            ' The break is only flagged while more cutoffs remain, so the last row never forces an
            ' empty page.
            If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit And _currentIndex < _dataSet.CutoffCount Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                _isRendered = 0
            End If

        Next

        ' The accumulated area follows the last cutoff row.
        ReportPrinter.WriteCells(StringTable.GetString(1109755) & ValueFormatter.FormatValue(_alpha, YFormat), 0, _report)
        ReportPrinter.WriteSectionBreaks(_report)

    End Sub

End Class
End Namespace
