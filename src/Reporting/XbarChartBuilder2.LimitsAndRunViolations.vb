' Computes X-bar control limits and the plot's value range for each chart row, marks points that
' break control rules, and writes the limits section of the report. CalculateLimits fills the
' per-row center, sigma and limit arrays in ChartParameters and widens the shared
' _globalMin/_globalMax range. CountRunViolations walks every point, matches it to its row by
' segment, and records the first rule it breaks. BuildReport prints the center line and sigma
' values for the row held in the shared ChartIndex field. All three read ChartParameters, the mean
' and sigma tables, and ColumnIndex, which picks the sigma column.
Option Strict Off
Option Explicit On

Namespace Reporting

    Partial Friend NotInheritable Class XbarChartBuilder2
#Region "DIMs"
#End Region
#Region "Utility Subs"
        ''' <summary>
        ''' For each row, the center comes from MeanAdjustTable: column 0 for a fixed mean, column 1
        ''' otherwise. The sigma of the mean is SigmaFactorTable at ColumnIndex divided by
        ''' sqrt(MaxCount).
        ''' </summary>
        Private Sub CalculateLimits()
            ' Spec limits widen the plot range only when specs are shown. The upper flag must be
            ' exactly -1 (True), while any nonzero lower flag counts.
            If ChartParameters.showspecs = 1 Then
                If ChartParameters.UpperSpecFlag = -1 Then
                    MathHelper.WidenRange(ChartParameters.UpperSpec, _globalMin, _globalMax)
                End If
                If ChartParameters.LowerSpecFlag Then MathHelper.WidenRange(ChartParameters.LowerSpec, _globalMin, _globalMax)
            End If

            _fStatistic = Math.Sqrt(ChartParameters.MaxCount)
            For ChartIndex = 1 To RowCount
                If ChartParameters.FixedMeanInt Then
                    CenterValue = MeanAdjustTable(ChartIndex, 0)
                Else
                    CenterValue = MeanAdjustTable(ChartIndex, 1)
                End If
                ChartParameters.XCenter(ChartIndex) = CenterValue
                ChartParameters.XSigma(ChartIndex) = SigmaFactorTable(ChartIndex, ColumnIndex) / _fStatistic
                If ChartParameters.PrimaryMult Then
                    ChartParameters.xbarUp(ChartIndex) = CenterValue + ChartParameters.PrimaryMult * ChartParameters.XSigma(ChartIndex)
                    ChartParameters.xbarLow(ChartIndex) = CenterValue - ChartParameters.PrimaryMult * ChartParameters.XSigma(ChartIndex)

                    ' The plot range uses the row's smallest subgroup count instead of MaxCount,
                    ' so it covers the widest limits any subgroup can have. With sigma 2, MaxCount
                    ' 4, mincount 1 and multiplier 3, XSigma is 1 and the limits are center ± 3,
                    ' but the range is widened to center ± 6.
                    _limitOffset = ChartParameters.PrimaryMult * SigmaFactorTable(ChartIndex, ColumnIndex) / Math.Sqrt(ChartParameters.mincount(ChartIndex))
                    If _globalMax < CenterValue + _limitOffset Then _globalMax = CenterValue + _limitOffset
                    If _globalMin > CenterValue - _limitOffset Then _globalMin = CenterValue - _limitOffset

                End If
                ' Secondary limits go into single fields that each row overwrites, so after the
                ' loop they hold the last row's values. They still widen the range by the same
                ' mincount rule.
                If ChartParameters.SecondaryFlag Then
                    _secondaryUpper = CenterValue + ChartParameters.SecondaryMult * ChartParameters.XSigma(ChartIndex)
                    _secondaryLower = CenterValue - ChartParameters.SecondaryMult * ChartParameters.XSigma(ChartIndex)
                    _limitOffset = ChartParameters.SecondaryMult * SigmaFactorTable(ChartIndex, ColumnIndex) / Math.Sqrt(ChartParameters.mincount(ChartIndex))
                    If _globalMax < CenterValue + _limitOffset Then _globalMax = CenterValue + _limitOffset
                    If _globalMin > CenterValue - _limitOffset Then _globalMin = CenterValue - _limitOffset
                End If
                ' Fits this row's segment regression into axbar/bxbar after its limits are set.
                ControlChartRules.FitSegmentRegression(ChartIndex, ChartParameters.obscount, ChartParameters.ChartType, ChartParameters.RangeChart, ChartStatistics, ChartParameters.axbar(ChartIndex), ChartParameters.bxbar(ChartIndex), ChartPanel)
            Next ChartIndex
        End Sub

        ''' <summary>
        ''' Counts points that break a control rule and records on each point the first rule it
        ''' broke.
        ''' </summary>
        Private Sub CountRunViolations()
            NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, _columnHeaders(136))

            ChartParameters.NumExceptions = 0
            ' With runs off, only rule slot 1 is checked; with runs on, slots 1 through 7 are
            ' checked.
            If ChartParameters.UseRuns = 0 Then
                _rulerIndex = 1
            Else
                _rulerIndex = 7
            End If
            For ChartIndex = 1 To RowCount
                ' Moving-average and EWMA state is cleared for each row, so one row's smoothing
                ' does not carry into the next.
                ChartParameters.EwmaFirstFlag = 0
                ChartParameters.Newma = 0
                ChartParameters.NewmaR = 0
                ChartParameters.Nma = 0
                For PointIndex = 1 To ChartParameters.obscount
                    ' Every 1000 points, the UI is pumped and a progress note is appended, so long
                    ' series stay responsive.
                    If PointIndex Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, StringTable.GetString(570922) & PointIndex)
                    End If
                    ' A point belongs to a row by the absolute value of its segment number, so
                    ' negative segment numbers match too. Points of other rows are skipped on this
                    ' pass.
                    If ChartIndex = Math.Abs(ChartStatistics(PointIndex).Segment) Then
                        ControlChartRules.ApplyChartRules(ChartIndex, PointIndex, ColumnIndex, ChartParameters, MeanAdjustTable, SigmaFactorTable, MeanTable, AlternateMeanTable, ChartStatistics, _plotLabelIndex, ChartPanel)

                        ' ApplyChartRules fills _plotLabelIndex. The lowest-numbered nonzero slot
                        ' wins, and its slot number, not its value, is stored. ChartType 1 writes
                        ' Xruns; any other type writes Rruns.
                        For _pageWidth = 1 To _rulerIndex
                            If _plotLabelIndex(_pageWidth) <> 0 Then
                                If ChartParameters.ChartType = 1 Then
                                    ChartStatistics(PointIndex).Xruns = _pageWidth
                                Else
                                    ChartStatistics(PointIndex).Rruns = _pageWidth
                                End If
                                Exit For
                            End If
                        Next _pageWidth
                        ' A point counts once, by either run field. NumExceptions is reset once
                        ' before the loop and adds up over all charts.
                        If ChartStatistics(PointIndex).Xruns <> 0 Or ChartStatistics(PointIndex).Rruns <> 0 Then ChartParameters.NumExceptions += 1
                    End If

                Next PointIndex
                ProgressReporter.DoEvents()
            Next ChartIndex
        End Sub

        ''' <summary>
        ''' Writes the center-line and sigma section for the row in ChartIndex. It also places that
        ''' row's range or standard-deviation limits in _chartLowerLimit/_chartUpperLimit, with the
        ''' matching label.
        ''' </summary>
        Private Sub BuildReport()
            If ChartParameters.RangeChart = 0 Then
                _label = StringTable.GetString(373436)
                _chartLowerLimit = ChartParameters.rbarLow(ChartIndex)
                _chartUpperLimit = ChartParameters.rbarUp(ChartIndex)
            Else
                _label = StringTable.GetString(352839)
                _chartLowerLimit = ChartParameters.sbarLow(ChartIndex)
                _chartUpperLimit = ChartParameters.sbarUp(ChartIndex)
            End If
            ' A range or standard deviation can't be negative, so a negative lower limit is
            ' clamped to 0.
            If _chartLowerLimit < 0 Then
                _chartLowerLimit = 0
            End If

            ReportSettings.PageLayout.OutputWidth = 25
            NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, _columnHeaders(20))
            _header.TitleRuler = _rulers(6)
            ReportPrinter.WriteTitleBlock(_header)
            ReportPrinter.ApplyTabStops(_rulers(1), _header)
            ProgressReporter.DoEvents()
            ReportPrinter.ApplyFormatting(_header, 1, 1)
            _header.FirstSectionTitle = 1

            ReportPrinter.WriteSection(StringTable.GetString(1068349) & _labelPrefix, StringTable.GetString(1068349) & _labelPrefix, 0, _header)
            ReportPrinter.AddSectionEntry(124, 20, _sectionCount, _sectionList)
            ReportPrinter.ApplyTabStops(_rulers(2), _header)
            ReportPrinter.ApplyFormatting(_header, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(987847), 0, _countList(ChartIndex), _iterationCount, _header)
            ReportPrinter.WriteBlankLine(_header)

            ReportPrinter.ApplyTabStops(_rulers(10), _header)
            ReportPrinter.ApplyFormatting(_header, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(987886), 0, StringTable.GetString(340963), 0, _header)
            ReportPrinter.ApplyFormatting(_header, 0, 0)
            ' Same column choice as CalculateLimits, but here only the value 1 selects the fixed
            ' mean, while CalculateLimits accepts any nonzero value.
            If ChartParameters.FixedMeanInt = 1 Then
                ReportPrinter.WriteCells(StringTable.GetString(987939), 0, MeanAdjustTable(ChartIndex, 0), _iterationCount, _header)
            Else
                ReportPrinter.WriteCells(StringTable.GetString(987994), 0, MeanAdjustTable(ChartIndex, 1), _iterationCount, _header)
            End If
            ReportPrinter.WriteBlankLine(_header)

            ReportPrinter.ApplyTabStops(_rulers(11), _header)
            ReportPrinter.ApplyFormatting(_header, 1, 1)
            _header.FirstSectionTitle = 1
            ReportPrinter.WriteSection(StringTable.GetString(921032) & _labelPrefix, StringTable.GetString(921032) & _labelPrefix, 0, _header)
            ReportPrinter.AddSectionEntry(125, 25, _sectionCount, _sectionList)
            ReportPrinter.WriteBlankLine(_header)
            _header.Underline = -1
            ' Modes 2 and 3 print a single sigma from column 0. Other modes print a mean and sigma
            ' pair from the column that ColumnIndex selects.
            If _mode = 2 Or _mode = 3 Then
                ReportPrinter.ApplyFormatting(_header, 1, 1)
                ReportPrinter.WriteCells(StringTable.GetString(843224), 0, StringTable.GetString(923765), 0, _header)
                ReportPrinter.WriteCells(StringTable.GetString(921578), 0, StringTable.GetString(988118), 0, _header)
                ReportPrinter.ApplyFormatting(_header, 0, 0)
                ReportPrinter.WriteCells(StringTable.GetString(923765), 0, SigmaFactorTable(ChartIndex, 0), _iterationCount, _header)
            Else
                ReportPrinter.WriteCells(StringTable.GetString(988141), 0, "", 0, StringTable.GetString(844446), 0, _header)
                ' Column 2 reads MeanTable, while columns 3 and 1 read AlternateMeanTable. Any
                ' other ColumnIndex prints only the heading line, with no values.
                Select Case ColumnIndex
                    Case 2
                        ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(988174), 0, StringTable.GetString(843224), 0, _header)
                        ReportPrinter.ApplyFormatting(_header, 0, 0)
                        ReportPrinter.WriteCells(StringTable.GetString(921081), 0, MeanTable(ChartIndex, 2), _iterationCount, SigmaFactorTable(ChartIndex, 2), _iterationCount, _header)
                    Case 3
                        ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(988185), 0, StringTable.GetString(843224), 0, _header)
                        ReportPrinter.ApplyFormatting(_header, 0, 0)
                        ReportPrinter.WriteCells(StringTable.GetString(921110), 0, AlternateMeanTable(ChartIndex, 3), _iterationCount, SigmaFactorTable(ChartIndex, 3), _iterationCount, _header)
                    Case 1
                        ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(988185), 0, StringTable.GetString(843224), 0, _header)
                        ReportPrinter.ApplyFormatting(_header, 0, 0)
                        ReportPrinter.WriteCells(StringTable.GetString(921165), 0, AlternateMeanTable(ChartIndex, 1), _iterationCount, SigmaFactorTable(ChartIndex, 1), _iterationCount, _header)
                End Select
            End If

            ReportPrinter.WriteBlankLine(_header)
            ReportPrinter.WriteBlankLine(_header)
        End Sub
#End Region

    End Class
End Namespace
