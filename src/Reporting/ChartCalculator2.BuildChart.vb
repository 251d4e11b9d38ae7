' Builds attribute control chart data by scanning the union of the calculation and chart row
' ranges and keeping each allowed row whose count and size values are usable. Each kept row
' becomes a Subgroups entry tagged with its segment, while per-segment sums feed the centre value
' and the limits in LimitTable. A second pass then sets each subgroup's plotted value and limits
' through XbarLimitCalculator2, with the chart type choosing the formula. Optional passes record
' per-segment row spans, store the centre values for later runs, and append segment break
' positions to ChartTitle.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class ChartCalculator2
	
	Private Sub BuildChart()
		
		
		Dim currseg, obsrow, semin As Integer
        With Parameters
            ControlChartRules.SetRowRange(.RowStop, .CalcRows)
            ControlChartRules.SetRowRange(.RowStop, .ChartRows)

            ' First and Last span the outer ends of both row ranges, so rows that appear only on
            ' the chart are still read.
            .First = .CalcRows.First
            .Last = .CalcRows.Last
            If (.ChartRows.Last > .Last) Then .Last = .ChartRows.Last
            If (.ChartRows.First < .First) Then .First = .ChartRows.First

            ' FirstVisible holds the segment count and sizes every per-segment array below;
            ' segment indices run from 1 to this value.
            FirstVisible = .CalcRows.NumSegments

            ' An empty or single-row span sets an error caption and returns before any array is
            ' allocated.
            If ((.Last <= .First)) Then
                Caption = StringTable.GetString(923376) : Exit Sub
            End If
            ReDim .dsum(FirstVisible)
            ReDim .nSum(FirstVisible)
            ReDim .Count(FirstVisible)
            ReDim .axbar(FirstVisible)
            ReDim .bxbar(FirstVisible)
            ReDim LimitTable(FirstVisible, 2)
            ReDim Samples(FirstVisible)
            ReDim .pBarLow(FirstVisible)
            ReDim .pBarUp(FirstVisible)
            ReDim XValues(.NumVars)

            ' Each pair starts at opposite extremes, so the first value handed to
            ' MathHelper.WidenRange lies inside it; the pairs track subgroup sizes, ratios and
            ' counts.
            Margin = 1.7E+308
            Spacing = -1.7E+308
            Padding = Margin
            Gap = Spacing

            UpperBound = 1.7E+308
            LowerBound = -1.7E+308

            With Parameters
                NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(798081))
                ' Ratios is only reallocated when Priority is 1, since that is the only pass that
                ' writes it back at the end.
                If (Priority = 1) Then
                    ReDim Ratios(FirstVisible)
                End If
                ReDim Rows(SeriesCount)
                .obscount = 0
                ' These arrays are sized for the whole row span and trimmed to the kept-row count
                ' after the scan.
                ReDim Subgroups(.Last)
                ReDim Labels(.Last)
                ReDim Aliases(.Last)

                ' ProgressReporter.DoEvents runs every 100 rows so a long scan does not block the
                ' UI.
                For ColorIndex = .First To .Last
                    If (ColorIndex Mod 100 = 0) Then ProgressReporter.DoEvents()
                    If (FilterEngine.IsRowAllowed(ColorIndex)) Then
                        IsEnabled = ControlChartRules.KeepsRow(ColorIndex, Parameters)
                        If (IsEnabled) Then
                            ' ReadRecord fills Rows with the record's values and leaves in
                            ' SortOrder a count that must be zero for the row to be kept.
                            CellWriter.ReadRecord(ColorIndex, GroupCount, Values, Rows, SortOrder)
                            ' A missing label or point-label value is taken off that count, so a
                            ' row is never dropped just for lacking a label.
                            If (SortOrder <> 0) Then
                                If (.LabelVar > 0) Then
                                    If (Values(Group).IsMissing) Then SortOrder = SortOrder - 1
                                End If
                                If (.PointLabelVar > 0) Then
                                    If (Values(Level).IsMissing) Then SortOrder = SortOrder - 1
                                End If
                            End If
                            ' WidthFactor is the count and HeightFactor the subgroup size; when
                            ' either column is not set its value stays 0, and a negative value
                            ' rejects the row.
                            If (SortOrder = 0) Then
                                WidthFactor = 0.0#
                                HeightFactor = 0.0#
                                If (StepCount > 0) Then WidthFactor = CDbl(Rows(StepCount))
                                If (Width > 0) Then HeightFactor = CDbl(Rows(Width))
                                If (WidthFactor < 0.0#) Then SortOrder = 1
                                If (HeightFactor < 0.0#) Then SortOrder = 1

                                ' Chart type 2 has no separate size, so the size equals the count,
                                ' with 1 used when the count is 0.
                                If (.ChartType = 2) Then
                                    HeightFactor = WidthFactor
                                    If (HeightFactor = 0.0#) Then HeightFactor = 1.0#
                                End If
                                ' Except for type 3, a count larger than its subgroup size rejects
                                ' the row, e.g. count 7 with size 5.
                                If (.ChartType <> 3) Then
                                    If (HeightFactor < WidthFactor) Then SortOrder = 1
                                End If
                            End If
                            If (SortOrder = 0) Then

                                .obscount = .obscount + 1
                                Subgroups(.obscount).Row = ColorIndex
                                Subgroups(.obscount).Segment = -1 'this initializes since not computed yet
                                ' Later segments override earlier ones, so the last segment
                                ' starting at or before the row wins: with segments 1-50 and
                                ' 51-100, row 70 gets 2 and row 120 gets -2. A row before every
                                ' segment keeps -1.
                                For ViewTop = 1 To .CalcRows.NumSegments
                                    If (.CalcRows.rFirst(ViewTop) <= ColorIndex) Then
                                        If (ColorIndex <= .CalcRows.RLast(ViewTop)) Then
                                            Subgroups(.obscount).Segment = ViewTop
                                        Else
                                            'give negative to indicate holding out
                                            Subgroups(.obscount).Segment = -ViewTop
                                        End If
                                    End If
                                Next
                                PageIndex = Subgroups(.obscount).Segment
                                ' For a count of 3 in a size of 20, xbar is 0.15, while Ewmaxbar
                                ' keeps the raw count 3.
                                Subgroups(.obscount).xbar = WidthFactor / HeightFactor
                                Subgroups(.obscount).Range = HeightFactor
                                Subgroups(.obscount).Ewmaxbar = WidthFactor
                                ' Only rows inside a segment add to its sums; held-out rows are
                                ' still plotted but do not move the centre line.
                                If (PageIndex > 0) Then
                                    .dsum(PageIndex) = .dsum(PageIndex) + WidthFactor
                                    .nSum(PageIndex) = .nSum(PageIndex) + HeightFactor
                                    .Count(PageIndex) = .Count(PageIndex) + 1
                                End If
                                MathHelper.WidenRange(HeightFactor, Margin, Spacing)
                                MathHelper.WidenRange(Subgroups(.obscount).xbar, Padding, Gap)
                                MathHelper.WidenRange(WidthFactor, UpperBound, LowerBound)

                                ' The label falls back to the row number as text when no label
                                ' column is set or its value is empty.
                                If (.LabelVar > 0) Then
                                    BreakLabel = CStr(Rows(.LabelVar))
                                    If (BreakLabel > "") Then
                                        Labels(.obscount) = BreakLabel
                                    Else
                                        Labels(.obscount) = Format(ColorIndex, "")
                                    End If
                                Else
                                    Labels(.obscount) = Format(ColorIndex, "")
                                End If

                                If (.PointLabelVar > 0) Then
                                    BreakLabel = CStr(Rows(.PointLabelVar))
                                    If (BreakLabel > "") Then
                                        Aliases(.obscount) = BreakLabel
                                    Else
                                        Aliases(.obscount) = ""
                                    End If
                                Else
                                    Aliases(.obscount) = ""
                                End If


                            End If

                        End If

                    End If

                Next ColorIndex
                ProgressReporter.DoEvents()
                ' Trims Subgroups to the rows actually kept, so later loops can run from 1 to
                ' obscount.
                ReDim Preserve Subgroups(.obscount)
                For PageIndex = 1 To FirstVisible
                    ' A segment with no kept rows or a zero total size sets an error caption and
                    ' stops, leaving later segments without limits.
                    If (.nSum(PageIndex) <= 0.0# Or .Count(PageIndex) < 1) Then
                        Caption = StringTable.GetString(842168) : Exit Sub
                    Else
                        ' Column 0 holds a fixed centre value: 0 when none is fixed, else the
                        ' single stored value, the per-segment thresholds or the stored ratios.
                        If (.FixedMeanInt = 0) Then
                            LimitTable(PageIndex, 0) = 0.0#
                        ElseIf (.StageType = 0) Then
                            LimitTable(PageIndex, 0) = .fixedxbar
                        ElseIf (Priority = 1) Then
                            LimitTable(PageIndex, 0) = Thresholds(PageIndex)
                        Else
                            LimitTable(PageIndex, 0) = Ratios(PageIndex)
                        End If
                        ' Column 1 is the pooled ratio (total count over total size) with the
                        ' average subgroup size in Samples; for type 2 it is the mean count per
                        ' subgroup.
                        If (.ChartType <> 2) Then
                            LimitTable(PageIndex, 1) = .dsum(PageIndex) / .nSum(PageIndex)
                            LimitTable(PageIndex, 2) = LimitTable(PageIndex, 1)
                            Samples(PageIndex) = .nSum(PageIndex) / .Count(PageIndex)
                        Else
                            LimitTable(PageIndex, 1) = .dsum(PageIndex) / .Count(PageIndex)
                            LimitTable(PageIndex, 2) = LimitTable(PageIndex, 1)
                            Samples(PageIndex) = LimitTable(PageIndex, 1)
                        End If
                    End If

                    ' The fixed value in column 0 is used only when it is valid: strictly between
                    ' 0 and 1 for types 0 and 1, above 0 otherwise. Else BreakCount picks the
                    ' estimate in column 1, so a fixed value of 0 always falls back to the
                    ' estimate.
                    BreakOffset = LimitTable(PageIndex, 0)
                    If ((.ChartType <= 1)) Then
                        If ((BreakOffset > 0.0#) And (BreakOffset < 1.0#)) Then
                            BreakCount = 0
                        Else
                            BreakCount = 1
                        End If
                    Else
                        If ((BreakOffset > 0.0#)) Then
                            BreakCount = 0
                        Else
                            BreakCount = 1
                        End If
                    End If

                    ' Phase is the binomial spread sqrt(p(1-p)) for types 0 and 1 and the Poisson
                    ' spread sqrt(c) otherwise; for p = 0.1 it is 0.3.
                    If ((.ChartType <= 1)) Then
                        Phase = System.Math.Sqrt(LimitTable(PageIndex, BreakCount) * (1.0# - LimitTable(PageIndex, BreakCount)))
                    Else
                        Phase = System.Math.Sqrt(LimitTable(PageIndex, BreakCount))
                    End If
                    ' The min/max trackers are reset per segment, so each segment's extremes are
                    ' collected on their own.
                    Frequency = 1.7E+308
                    Amplitude = -1.7E+308

                    .pBarLow(PageIndex) = 1.7E+308
                    .pBarUp(PageIndex) = -1.7E+308


                    For DisplayMode = 1 To .obscount
                        If (DisplayMode Mod 100 = 0) Then ProgressReporter.DoEvents()
                        ' Abs includes held-out rows of this segment, so they are plotted against
                        ' its limits.
                        If (System.Math.Abs(Subgroups(DisplayMode).Segment) = PageIndex) Then
                            HeightFactor = Subgroups(DisplayMode).Range
                            PlotScale = LimitTable(PageIndex, BreakCount)


                            ' The cases follow the p, np, c and u chart formulas; with p = 0.1 and
                            ' size 25, type 0 gets a spread of 0.3 / 5 = 0.06.
                            Select Case .ChartType
                                Case 0
                                    Subgroups(DisplayMode).SSTotal = Subgroups(DisplayMode).xbar
                                    Threshold = Phase / System.Math.Sqrt(HeightFactor)
                                    XbarLimitCalculator2.UpdateControlLimits(PlotScale, Threshold, DisplayMode, PageIndex, Parameters, Subgroups, Frequency, Amplitude)
                                    Subgroups(DisplayMode).Rprilimits.Upper = .UpperSpec
                                    Subgroups(DisplayMode).Rprilimits.Lower = .LowerSpec
                                Case 1
                                    ' For type 1 the centre and spread are scaled to counts, e.g.
                                    ' 0.1 × 25 = 2.5 and 0.3 × 5 = 1.5, and the spec limits are
                                    ' scaled to counts as well.
                                    PlotScale = PlotScale * HeightFactor
                                    Subgroups(DisplayMode).SSTotal = Subgroups(DisplayMode).Ewmaxbar
                                    Threshold = Phase * System.Math.Sqrt(HeightFactor)
                                    XbarLimitCalculator2.UpdateControlLimits(PlotScale, Threshold, DisplayMode, PageIndex, Parameters, Subgroups, Frequency, Amplitude)
                                    Subgroups(DisplayMode).Rprilimits.Upper = .UpperSpec * HeightFactor
                                    Subgroups(DisplayMode).Rprilimits.Lower = .LowerSpec * HeightFactor
                                Case 2
                                    Subgroups(DisplayMode).SSTotal = Subgroups(DisplayMode).Ewmaxbar
                                    Threshold = Phase
                                    XbarLimitCalculator2.UpdateControlLimits(PlotScale, Threshold, DisplayMode, PageIndex, Parameters, Subgroups, Frequency, Amplitude)
                                    Subgroups(DisplayMode).Rprilimits.Upper = .UpperSpec
                                    Subgroups(DisplayMode).Rprilimits.Lower = .LowerSpec
                                Case 3
                                    ' Type 3 plots the count per unit of size and scales its
                                    ' spread by 1/sqrt(size), as type 0 does.
                                    Subgroups(DisplayMode).SSTotal = Subgroups(DisplayMode).Ewmaxbar / Subgroups(DisplayMode).Range
                                    Threshold = Phase / System.Math.Sqrt(HeightFactor)
                                    XbarLimitCalculator2.UpdateControlLimits(PlotScale, Threshold, DisplayMode, PageIndex, Parameters, Subgroups, Frequency, Amplitude)
                                    Subgroups(DisplayMode).Rprilimits.Upper = .UpperSpec
                                    Subgroups(DisplayMode).Rprilimits.Lower = .LowerSpec
                            End Select
                        End If
                    Next

                    ProgressReporter.DoEvents()
                    ' A lower value below zero is raised to 0, because counts and proportions
                    ' cannot be negative.
                    If (.pBarLow(PageIndex) < 0.0#) Then .pBarLow(PageIndex) = 0.0#

                    ' When showtrend is 1, a regression line is fitted per segment, with its
                    ' outputs written into axbar and bxbar.
                    If (.showtrend = 1) Then ControlChartRules.FitSegmentRegression(PageIndex, .obscount, 99, .RangeChart, Subgroups, .axbar(PageIndex), .bxbar(PageIndex), Panel)
                Next PageIndex
                ' When CursorY is set, Bins and Ticks gather the lowest and highest row number per
                ' segment; Bins starts at Last so that any kept row lowers it.
                If (CursorY <> 0) Then
                    ReDim Bins(FirstVisible)
                    For PageIndex = 1 To FirstVisible
                        Bins(PageIndex) = .Last
                    Next
                    ReDim Ticks(FirstVisible)
                    For DisplayMode = 1 To .obscount
                        PageIndex = System.Math.Abs(Subgroups(DisplayMode).Segment)
                        If (PageIndex > 0) Then
                            ColorIndex = Subgroups(DisplayMode).Row
                            If (ColorIndex > Ticks(PageIndex)) Then Ticks(PageIndex) = ColorIndex
                            If (ColorIndex < Bins(PageIndex)) Then Bins(PageIndex) = ColorIndex
                        End If

                    Next
                End If

                ' Stores the centre values for later use: the estimate when none was fixed,
                ' otherwise the fixed value. With StageType 0 the single fixedxbar is overwritten
                ' per segment, so it ends with the last segment's value.
                If (Priority = 1) Then
                    For PageIndex = 1 To FirstVisible
                        If (.FixedMeanInt = 0) Then
                            If (.StageType = 0) Then
                                .fixedxbar = LimitTable(PageIndex, 1)
                            Else
                                Ratios(PageIndex) = LimitTable(PageIndex, 1)
                            End If
                        Else
                            If (.StageType = 0) Then
                                .fixedxbar = LimitTable(PageIndex, 0)
                            Else
                                Ratios(PageIndex) = LimitTable(PageIndex, 0)
                            End If
                        End If
                    Next PageIndex
                End If
                ' Each change of segment appends the number of the last observation before it:
                ' segments 1,1,1,2,2 append 3. A change of sign for held-out rows counts as a
                ' change too.
                If (Priority = 2) Then 'write ranges
                    If (FirstVisible > 1) Then
                        currseg = Subgroups(1).Segment
                        For obsrow = 1 To .obscount
                            If (Subgroups(obsrow).Segment <> currseg) Then
                                semin = obsrow - 1
                                ChartTitle = ChartTitle & StringTable.GetString(50054) & semin.ToString & StringTable.GetString(920824)
                                currseg = Subgroups(obsrow).Segment
                            End If
                        Next
                    Else
                        ' With only one segment there are no breaks to list, so the title text is
                        ' cleared.
                        ChartTitle = ""
                    End If
                End If
            End With
        End With
	End Sub
End Class
End Namespace
