' Builds the capability part of a control-chart report for the current subgroup, writing
' everything through ReportPrinter into _heightData. The first section tabulates control limits,
' spec limits, z-values, out-of-spec percentages and capability indices already stored in
' _chartParams. The second section compares observed subgroup frequencies in seven classes with
' normal-distribution expected counts and merges classes until each expected count exceeds five.
' It then sums Pearson chi-square terms, turns the sum and its degrees of freedom into a p-value
' and compares it with _flangeThickness. Shared fields such as _cellValues, _sectionName and the
' running totals are reused from step to step, so the order of the steps matters.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2
    Private Sub BuildCapabilityReport()
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(139))
        _heightData.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_heightData)
        ReportPrinter.ApplyTabStops(_rulers(1), _heightData)
        ReportSettings.PageLayout.OutputWidth = 12
        ProgressReporter.DoEvents()
        ReportPrinter.ApplyFormatting(_heightData, 1, 1)
        _heightData.FirstSectionTitle = 1
        ReportPrinter.WriteSection(_captions(139) & _groupLabel, _captions(139) & _groupLabel, 0, _heightData)

        ReportPrinter.AddSectionEntry(126, 139, _rulerCount2, _sectionLists)

        ReportPrinter.ApplyTabStops(_rulers(3), _heightData)
        ReportPrinter.WriteCells(_captions(100), 0, _captions(7), 0, _captions(101), 0, _captions(8), 0, _heightData)
        ReportPrinter.ApplyFormatting(_heightData, 0, 0)

        ReportPrinter.ApplyTabStops(_rulers(3), _heightData)
        ReportPrinter.WriteCells(_captions(50), 0, _chartParams.cl3Lower(_currentSubgroup), _iterationLimit, _chartParams.Mean(_currentSubgroup), _iterationLimit, _chartParams.cl3upper(_currentSubgroup), _iterationLimit, _heightData)
        ReportPrinter.WriteCells(_captions(75), 0, _chartParams.cl4lower(_currentSubgroup), _iterationLimit, _chartParams.Mean(_currentSubgroup), _iterationLimit, _chartParams.cl4upper(_currentSubgroup), _iterationLimit, _heightData)
        ' ReDim without Preserve creates a fresh array whose elements are Nothing. Any spec limit
        ' whose flag is not -1 (the Visual Basic value of True) therefore prints as an empty cell.
        ReDim _cellValues(6)
        If (_chartParams.LowerSpecFlag = -1) Then
            _cellValues(1) = _chartParams.LowerSpec
        End If
        If (_chartParams.TargetFlag = -1) Then
            _cellValues(2) = _chartParams.Target
        End If
        If (_chartParams.UpperSpecFlag = -1) Then
            _cellValues(3) = _chartParams.UpperSpec
        End If
        ReportPrinter.WriteCells(_captions(40), 0, _cellValues(1), _iterationLimit, _cellValues(2), _iterationLimit, _cellValues(3), _iterationLimit, _heightData)
        ' The z-values, percentages and indices below are formatted to text before they are
        ' written. The middle cell of the percentage and cpk1/cpk2 rows is deliberately blank.
        ReportPrinter.WriteCells(_captions(41), 0, ValueFormatter.FormatValue(_chartParams.zlower(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, ValueFormatter.FormatValue(_chartParams.ztarget(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, ValueFormatter.FormatValue(_chartParams.zupper(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, _heightData)
        ReportPrinter.WriteCells(_captions(42), 0, ValueFormatter.FormatValue(_chartParams.PrcntLs(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, "", 0, ValueFormatter.FormatValue(_chartParams.PrcntUs(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, _heightData)
        ReportPrinter.WriteCells(_captions(43), 0, ValueFormatter.FormatValue(_chartParams.cpk1(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, "", 0, ValueFormatter.FormatValue(_chartParams.cpk2(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, _heightData)
        ReportPrinter.WriteCells(_captions(44), 0, ValueFormatter.FormatValue(_chartParams.cpLower(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, ValueFormatter.FormatValue(_chartParams.CP(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, ValueFormatter.FormatValue(_chartParams.cpUpper(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, _heightData)
        ReportPrinter.WriteCells(_captions(45), 0, ValueFormatter.FormatValue(_chartParams.cpkLower(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, ValueFormatter.FormatValue(_chartParams.cpk(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, ValueFormatter.FormatValue(_chartParams.cpkUpper(_currentSubgroup), StringTable.GetString(892374)), _iterationLimit, _heightData)
        _sectionName = _captions(38) & StringTable.GetString(567839) & Format(_chartParams.capcount(_currentSubgroup))
        ' When _iterationLimit is nonzero, sigma is narrowed to Single before Format, so fewer
        ' significant digits appear.
        If (_iterationLimit <> 0) Then
            _sectionName = _sectionName & StringTable.GetString(988196) & Format(CSng(_chartParams.Sigma(_currentSubgroup)))
        Else
            _sectionName = _sectionName & StringTable.GetString(988196) & Format(_chartParams.Sigma(_currentSubgroup))
        End If

        _sectionName = _sectionName & StringTable.GetString(198178) & _captions(102) & StringTable.GetString(567839) & ValueFormatter.FormatValue(_flangeThickness, StringTable.GetString(892374))
        ReportPrinter.WriteCells(_sectionName, 0, _heightData)

        ReportPrinter.WriteBlankLine(_heightData)
        ReportPrinter.WriteTitleBlock(_heightData)
        ReportSettings.PageLayout.OutputWidth = 15
        ReportPrinter.ApplyFormatting(_heightData, 1, 1)
        _heightData.FirstSectionTitle = 1
        ReportPrinter.WriteSection(StringTable.GetString(988219), StringTable.GetString(988219), 0, _heightData)

        ReportPrinter.AddSectionEntry(127, 103, _rulerCount2, _sectionLists)
        ReportPrinter.ApplyTabStops(_rulers(5), _heightData)
        _heightData.Underline = 0

        ReportPrinter.WriteRow(_captions(7), 0, _captions(8), 0, _captions(105), 0, _captions(107), 0, _captions(106), 0, _captions(105), 0, _captions(107), 0, _
            _captions(106), 0, _captions(109), 0, _heightData)
        _heightData.Underline = -1
        ReportPrinter.WriteRow(_captions(104), 0, _captions(104), 0, _captions(38), 0, _captions(38), 0, _captions(38), 0, _captions(108), 0, _captions(108), _
            0, _captions(108), 0, _captions(115), 0, _heightData)
        ReportPrinter.ApplyFormatting(_heightData, 0, 0)
        ReportPrinter.ApplyTabStops(_rulers(8), _heightData)

        ' These fields reset the accumulators. _webThickness holds the chi-square total and
        ' _nodeCount the number of closed classes. _scatterLeft and _scatterRight hold the
        ' expected and observed counts of the class being built, while _modulusY and
        ' _radiusGyration hold cumulative expected and observed counts. _breakCount2 tracks the
        ' tail state: 0 means still open, 1 means the tail is merged and 2 means done.
        _webThickness = 0
        _nodeCount = 0
        _scatterLeft = 0
        _scatterRight = 0
        _modulusY = 0
        _radiusGyration = 0
        _breakCount2 = 0

        ' With a count of zero, the table gets no rows and the chi-square total stays 0, so no
        ' division by capcount is reached.
        If (_chartParams.capcount(_currentSubgroup) > 0) Then
            For _blockIndex = 2 To 8
                ReDim _cellValues(9)

                If (_blockIndex = 2) Then
                    ' The lower tail covers everything below mean minus 2.5 sigma, and only its
                    ' upper bound (cell 2) is filled. For example, NormalCdf(-2.5) is about
                    ' 0.0062, so with capcount 100 the expected count is about 0.62.
                    _maxValue = -2.5 * _chartParams.Sigma(_currentSubgroup) + _chartParams.Mean(_currentSubgroup)
                    _lowerLimit = NormalDistribution.NormalCdf(-2.5)
                    _cellValues(2) = _maxValue
                ElseIf (_blockIndex = 8) Then
                    _maxValue = 2.5 * _chartParams.Sigma(_currentSubgroup) + _chartParams.Mean(_currentSubgroup)
                    _lowerLimit = 1.0 - NormalDistribution.NormalCdf(2.5)
                    _cellValues(1) = _maxValue
                Else
                    ' Middle classes lie between consecutive _blockHeights entries, given in sigma
                    ' units. The expected probability is the difference of the two CDF values. For
                    ' example, bounds of -2.5 and -1.5 give 0.0668 - 0.0062 = 0.0606. Both bounds
                    ' are then mapped to the measurement scale with mean + z*sigma.
                    _blockDepth = _blockHeights(_blockIndex - 1)
                    _blockLength = _blockHeights(_blockIndex)
                    _upperLimit = NormalDistribution.NormalCdf(_blockDepth)
                    _targetValue = NormalDistribution.NormalCdf(_blockLength)
                    _lowerLimit = _targetValue - _upperLimit
                    _maxValue = _blockDepth * _chartParams.Sigma(_currentSubgroup) + _chartParams.Mean(_currentSubgroup)
                    _stepValue = _blockLength * _chartParams.Sigma(_currentSubgroup) + _chartParams.Mean(_currentSubgroup)
                    _cellValues(1) = _maxValue
                    _cellValues(2) = _stepValue
                End If
                ' _stiffnessScale is this class's expected count. _shearAreaX is the cumulative
                ' expected fraction, which decides when the upper tail is folded in.
                _stiffnessScale = _lowerLimit * _chartParams.capcount(_currentSubgroup)
                _modulusY = _modulusY + _stiffnessScale
                _radiusGyration = _radiusGyration + _chartParams.Freq(_currentSubgroup, _blockIndex)
                _shearAreaX = _modulusY / _chartParams.capcount(_currentSubgroup)
                ' Counts add into the open class only until the tail has been merged.
                If (_breakCount2 = 0) Then
                    _scatterLeft = _scatterLeft + _stiffnessScale
                    _scatterRight = _scatterRight + _chartParams.Freq(_currentSubgroup, _blockIndex)
                End If
                ' Once the cumulative expected fraction passes 95%, all remaining expected and
                ' observed mass (capcount minus the cumulative totals) goes into the current
                ' class. The rest of the distribution is then scored as a single class.
                If (_shearAreaX > 0.95 And _breakCount2 = 0) Then
                    _scatterLeft = _scatterLeft + _chartParams.capcount(_currentSubgroup) - _modulusY
                    _scatterRight = _scatterRight + _chartParams.capcount(_currentSubgroup) - _radiusGyration
                    _breakCount2 = 1
                End If
                ' A class closes when its expected count exceeds 5 or the last block is reached,
                ' and its term is (O-E)^2/E. For example, O=8 and E=6.06 give 1.94^2/6.06, about
                ' 0.62. After the tail merge, closing sets the state to 2, so later rows get a
                ' term of 0 and form no class.
                If ((_scatterLeft > 5 Or _blockIndex = 8) And _breakCount2 < 2) Then
                    _nodeCount = _nodeCount + 1
                    _flangeWidth = (_scatterRight - _scatterLeft) * (_scatterRight - _scatterLeft) / _scatterLeft
                    _scatterLeft = 0
                    _scatterRight = 0
                    If (_breakCount2 = 1) Then _breakCount2 = 2
                Else
                    _flangeWidth = 0
                End If
                _webThickness = _webThickness + _flangeWidth
                ' The row cells hold the observed count, the expected count and their difference,
                ' then observed and expected percentages and their difference, and finally this
                ' row's chi-square term.
                _cellValues(3) = ValueFormatter.FormatValue(CDbl(_chartParams.Freq(_currentSubgroup, _blockIndex)), StringTable.GetString(907501))
                _cellValues(4) = ValueFormatter.FormatValue(_lowerLimit * _chartParams.capcount(_currentSubgroup), StringTable.GetString(907501))
                _totalLength = _chartParams.Freq(_currentSubgroup, _blockIndex) - _lowerLimit * _chartParams.capcount(_currentSubgroup)
                _cellValues(5) = ValueFormatter.FormatValue(_totalLength, StringTable.GetString(907501))
                _cellValues(6) = ValueFormatter.FormatValue(100.0 * _chartParams.Freq(_currentSubgroup, _blockIndex) / _chartParams.capcount(_currentSubgroup), StringTable.GetString(907501))
                _cellValues(7) = ValueFormatter.FormatValue(100.0 * _lowerLimit, StringTable.GetString(907501))
                _totalLength = 100.0 * _chartParams.Freq(_currentSubgroup, _blockIndex) / _chartParams.capcount(_currentSubgroup) - 100.0 * _lowerLimit
                _cellValues(8) = ValueFormatter.FormatValue(_totalLength, StringTable.GetString(907501))
                _cellValues(9) = ValueFormatter.FormatValue(_flangeWidth, StringTable.GetString(894086))
                ReportPrinter.WriteRow(_cellValues(1), _iterationLimit, _cellValues(2), _iterationLimit, _cellValues(3), _iterationLimit, _cellValues(4), _iterationLimit, _cellValues(5), _iterationLimit, _cellValues(6), _iterationLimit, _cellValues(7), _iterationLimit, _cellValues(8), _iterationLimit, _cellValues(9), _iterationLimit, _heightData)
            Next
        Else
            _webThickness = 0
            _flangeWidth = 0
        End If
        ProgressReporter.DoEvents()
        ' The totals row shows capcount as both observed and expected, with a difference of 0, 100
        ' for both percentage columns, and the accumulated chi-square in the last column.
        ReDim _cellValues(9)
        _cellValues(3) = ValueFormatter.FormatValue(_chartParams.capcount(_currentSubgroup), StringTable.GetString(907501))
        _cellValues(4) = ValueFormatter.FormatValue(_chartParams.capcount(_currentSubgroup), StringTable.GetString(907501))
        _cellValues(5) = ValueFormatter.FormatValue(0, StringTable.GetString(907501))
        _cellValues(6) = ValueFormatter.FormatValue(100, StringTable.GetString(907501))
        _cellValues(7) = ValueFormatter.FormatValue(100, StringTable.GetString(907501))
        _cellValues(8) = ValueFormatter.FormatValue(0, StringTable.GetString(907501))
        _cellValues(9) = ValueFormatter.FormatValue(_webThickness, StringTable.GetString(894086))
        ReportPrinter.WriteRow(_captions(48), 0, StringTable.GetString(50054), 0, _cellValues(3), _iterationLimit, _cellValues(4), _iterationLimit, _cellValues(5), _iterationLimit, _cellValues(6), _iterationLimit, _cellValues(7), _iterationLimit, _cellValues(8), _iterationLimit, _cellValues(9), _iterationLimit, _heightData)
        ReportPrinter.WriteBlankLine(_heightData)

        ' The degrees of freedom are the number of closed classes minus one. One more is
        ' subtracted when FixedMeanInt is 0 and another when _loadCaseCount is 0. For example, 5
        ' classes with both values 0 give 2.
        _segmentCount = _nodeCount - 1
        If (_chartParams.FixedMeanInt = 0) Then _segmentCount = _segmentCount - 1
        If (_loadCaseCount = 0) Then _segmentCount = _segmentCount - 1
        If (_segmentCount >= 1) Then
            ' The p-value is the upper tail of the chi-square distribution at the summed
            ' statistic. With fewer than one degree of freedom it is forced to 0, which selects
            ' the first verdict string whenever _flangeThickness is positive.
            _modulusX = 1.0 - NormalDistribution.ChiSquareCdf(_webThickness, _segmentCount)
        Else
            _modulusX = 0.0
        End If
        ' The verdict text is chosen by whether the p-value falls below _flangeThickness, then
        ' wrapped with the statistic and p-value into one line.
        If (_modulusX < _flangeThickness) Then
            _sectionName = StringTable.GetString(967627)
        Else
            _sectionName = StringTable.GetString(988304)
        End If
        _sectionName = StringTable.GetString(988329) & Format(_webThickness, StringTable.GetString(894086)) & StringTable.GetString(988388) & Format(_modulusX, StringTable.GetString(892374)) & StringTable.GetString(988421) & _sectionName & StringTable.GetString(198807)
        ReportPrinter.WriteCells(_sectionName, 0, _heightData)
        ' The same verdict pattern is repeated with _scatterSigma as the statistic and
        ' _scatterRatio as the value compared.
        If (_scatterRatio < _flangeThickness) Then
            _sectionName = StringTable.GetString(967627)
        Else
            _sectionName = StringTable.GetString(988304)
        End If
        _sectionName = StringTable.GetString(988478) & Format(_scatterSigma, StringTable.GetString(894086)) & StringTable.GetString(988388) & Format(_scatterRatio, StringTable.GetString(892374)) & StringTable.GetString(988421) & _sectionName & StringTable.GetString(198807)
        ReportPrinter.WriteCells(_sectionName, 0, _heightData)
        ' The same verdict pattern is repeated again with _sectionWidthA and _sectionWidthB.
        If (_sectionWidthB < _flangeThickness) Then
            _sectionName = StringTable.GetString(967627)
        Else
            _sectionName = StringTable.GetString(988304)
        End If
        _sectionName = StringTable.GetString(988541) & Format(_sectionWidthA, StringTable.GetString(894086)) & StringTable.GetString(988388) & Format(_sectionWidthB, StringTable.GetString(892374)) & StringTable.GetString(988421) & _sectionName & StringTable.GetString(198807)
        ReportPrinter.WriteCells(_sectionName, 0, _heightData)
        ' _sectionName is a shared field, so it is cleared here to keep this text from carrying
        ' into later output.
        _sectionName = ""
        ReportPrinter.WriteBlankLine(_heightData)
    End Sub

End Class
End Namespace
