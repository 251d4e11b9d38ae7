' Marks which observations trip a control-chart rule, then writes one subgroup's X-bar section of
' the report. ProcessRuns walks every subgroup, and within it every observation whose absolute
' Segment equals that subgroup. For each one it has ControlChartRules fill _scatterCodes, stores
' the lowest tripped rule index in Xruns or Rruns, and counts exceptions. WriteXbarSection reads
' _currentSubgroup, _chartParams and the value arrays that this work shares. Each ApplyTabStops or
' ApplyFormatting call shapes the WriteCells output that follows it.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2

    Private _iterationLimit As Integer
    Private _chartTitle As String
    Private _lowerLimit3 As Double
    Private _rangeMean As Double
    ''' <summary>
    ''' Indexed by subgroup; its entry is written as the first value row of the section.
    ''' </summary>
    Private _rankIndices() As Integer
    ''' <summary>
    ''' Number of rule slots in _scatterCodes that ProcessRuns inspects.
    ''' </summary>
    Private _rulerSegments As Integer
    ''' <summary>
    ''' Refilled by ApplyChartRules for each observation; only slots 1 through _rulerSegments are
    ''' read.
    ''' </summary>
    Private _scatterCodes() As Integer
    ''' <summary>
    ''' A value of 2 or 3 selects the short single-value layout in WriteXbarSection.
    ''' </summary>
    Private _displayMode As Integer

    Private Sub ProcessRuns()

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(136))

        ' Cleared so the count reflects only this pass.
        _chartParams.NumExceptions = 0

        ' With runs rules off, only rule 1 is checked; otherwise rules 1 to 7 are.
        If _chartParams.UseRuns = 0 Then
            _rulerSegments = 1
        Else
            _rulerSegments = 7
        End If

        For _currentSubgroup = 1 To _segmentCount2

            ' These EWMA and moving-average accumulators are cleared at the start of each
            ' subgroup's pass.
            _chartParams.EwmaFirstFlag = 0
            _chartParams.Newma = 0
            _chartParams.NewmaR = 0
            _chartParams.Nma = 0

            For _currentIndex = 1 To _chartParams.obscount

                ' Every 1000 observations, the UI is allowed to refresh and the current index is
                ' appended as progress.
                If _currentIndex Mod 1000 = 0 Then

                    ProgressReporter.DoEvents()

                    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_currentIndex))

                End If

                ' The sign of Segment is ignored, so a point with Segment -3 is still handled in
                ' subgroup 3.
                If _currentSubgroup = Math.Abs(_xbarPoints(_currentIndex).Segment) Then
                    ControlChartRules.ApplyChartRules(_currentSubgroup, _currentIndex, _chartKind, _chartParams, _fixedMeanValues, _auxiliaryValues, _centerMatrix, _altCenterMatrix, _xbarPoints, _scatterCodes, _panelForm)

                    ' Exit For stops at the first nonzero code, so the lowest rule wins. Codes
                    ' 0,0,5,1 record 3.
                    For _rawDataIndex = 1 To _rulerSegments

                        If _scatterCodes(_rawDataIndex) <> 0 Then

                            ' The double negative means ChartType 1 records into Xruns; any other
                            ' type records into Rruns.
                            If Not _chartParams.ChartType <> 1 Then

                                _xbarPoints(_currentIndex).Xruns = _rawDataIndex

                            Else

                                _xbarPoints(_currentIndex).Rruns = _rawDataIndex

                            End If

                            Exit For
                        End If

                    Next

                    ' A point counts once even when both Xruns and Rruns are nonzero.
                    If _xbarPoints(_currentIndex).Xruns <> 0 Or _xbarPoints( _
            _currentIndex).Rruns <> 0 Then

                        _chartParams.NumExceptions = _chartParams.NumExceptions + 1
                    End If
                End If
            Next
            ProgressReporter.DoEvents()
        Next

    End Sub

    Private Sub WriteXbarSection()

        ' RangeChart 0 takes the R-bar limits; any other value takes the S-bar limits.
        If _chartParams.RangeChart = 0 Then
            _chartTitle = StringTable.GetString(373436)
            _lowerLimit3 = _chartParams.rbarLow(_currentSubgroup)
            _rangeMean = _chartParams.rbarUp(_currentSubgroup)

        Else
            _chartTitle = StringTable.GetString(352839)
            _lowerLimit3 = _chartParams.sbarLow(_currentSubgroup)
            _rangeMean = _chartParams.sbarUp(_currentSubgroup)
        End If

        ' A negative lower limit is raised to zero, so -0.4 becomes 0.
        If _lowerLimit3 < 0 Then _lowerLimit3 = 0
        ReportSettings.PageLayout.OutputWidth = 25

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(20))
        _heightData.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_heightData)
        ReportPrinter.ApplyTabStops(_rulers(1), _heightData)
        ProgressReporter.DoEvents()
        ReportPrinter.ApplyFormatting(_heightData, 1, 1)

        ' Set again before each WriteSection call; it is also reset at the second section title.
        _heightData.FirstSectionTitle = 1

        ReportPrinter.WriteSection(StringTable.GetString(987806) & _groupLabel, StringTable.GetString(987806) & _groupLabel, 0, _heightData)

        ' Registers this section in _sectionLists under the shared _rulerCount2 counter.
        ReportPrinter.AddSectionEntry(124, 20, _rulerCount2, _sectionLists)

        ReportPrinter.ApplyTabStops(_rulers(2), _heightData)

        ReportPrinter.ApplyFormatting(_heightData, 0, 0)

        ReportPrinter.WriteCells(StringTable.GetString(987847), 0, _rankIndices(_currentSubgroup), _iterationLimit, _heightData)

        ReportPrinter.WriteBlankLine(_heightData)

        ReportPrinter.ApplyTabStops(_rulers(10), _heightData)

        ReportPrinter.ApplyFormatting(_heightData, 1, 1)

        ReportPrinter.WriteCells(StringTable.GetString(987886), 0, StringTable.GetString(340963), 0, _heightData)

        ReportPrinter.ApplyFormatting(_heightData, 0, 0)

        ' FixedMeanInt 1 prints column 0 of _fixedMeanValues; any other value prints column 1.
        If _chartParams.FixedMeanInt = 1 Then
            ReportPrinter.WriteCells(StringTable.GetString(987939), 0, _fixedMeanValues(_currentSubgroup, 0), _iterationLimit, _heightData)
        Else
            ReportPrinter.WriteCells(StringTable.GetString(987994), 0, _fixedMeanValues(_currentSubgroup, 1), _iterationLimit, _heightData)
        End If

        ReportPrinter.WriteBlankLine(_heightData)

        ReportPrinter.ApplyTabStops(_rulers(11), _heightData)

        ReportPrinter.ApplyFormatting(_heightData, 1, 1)
        _heightData.FirstSectionTitle = 1

        ReportPrinter.WriteSection(StringTable.GetString(988063) & _groupLabel, StringTable.GetString(988063) & _groupLabel, 0, _heightData)

        ReportPrinter.AddSectionEntry(125, 25, _rulerCount2, _sectionLists)

        ReportPrinter.WriteBlankLine(_heightData)

        _heightData.Underline = -1

        ' Modes 2 and 3 print one auxiliary value. Other modes print a three-column row chosen by
        ' _chartKind, and a kind outside 1 to 3 leaves only the header row.
        If _displayMode = 2 Or _displayMode = 3 Then

            ReportPrinter.ApplyFormatting(_heightData, 1, 1)

            ReportPrinter.WriteCells(StringTable.GetString(843224), 0, StringTable.GetString(923765), 0, _heightData)

            ReportPrinter.WriteCells(StringTable.GetString(921578), 0, StringTable.GetString(988118), 0, _heightData)

            ReportPrinter.ApplyFormatting(_heightData, 0, 0)

            ReportPrinter.WriteCells(StringTable.GetString(923765), 0, _auxiliaryValues(_currentSubgroup, 0), _iterationLimit, _heightData)
        Else

            ReportPrinter.WriteCells(StringTable.GetString(988141), 0, "", 0, StringTable.GetString(844446), 0, _heightData)

            Select Case _chartKind

                Case 2

                    ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(988174), 0, StringTable.GetString(843224), 0, _heightData)

                    ReportPrinter.ApplyFormatting(_heightData, 0, 0)

                    ' Kind 2 takes its center value from _centerMatrix column 2. Kinds 1 and 3 use
                    ' _altCenterMatrix at their own column.
                    ReportPrinter.WriteCells(StringTable.GetString(921081), 0, _centerMatrix(_currentSubgroup, 2), _iterationLimit, _auxiliaryValues(_currentSubgroup, 2), _iterationLimit, _heightData)

                Case 3

                    ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(988185), 0, StringTable.GetString(843224), 0, _heightData)

                    ReportPrinter.ApplyFormatting(_heightData, 0, 0)

                    ReportPrinter.WriteCells(StringTable.GetString(921110), 0, _altCenterMatrix(_currentSubgroup, 3), _iterationLimit, _auxiliaryValues(_currentSubgroup, 3), _iterationLimit, _heightData)

                Case 1

                    ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(988185), 0, StringTable.GetString(843224), 0, _heightData)

                    ReportPrinter.ApplyFormatting(_heightData, 0, 0)

                    ReportPrinter.WriteCells(StringTable.GetString(921165), 0, _altCenterMatrix(_currentSubgroup, 1), _iterationLimit, _auxiliaryValues(_currentSubgroup, 1), _iterationLimit, _heightData)

            End Select

        End If

        ' Two blank lines close the section.
        ReportPrinter.WriteBlankLine(_heightData)
        ReportPrinter.WriteBlankLine(_heightData)

    End Sub

End Class
End Namespace
