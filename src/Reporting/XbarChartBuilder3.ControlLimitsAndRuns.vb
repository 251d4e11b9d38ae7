' Computes per-subgroup control limits and rule violations for X-bar charts paired with a spread
' chart, which is either standard deviation or range, working entirely on class-level state.
' CalculateControlLimits walks every subgroup and fills the primary and secondary limit pairs of
' each BarTypes entry, widening two separate sets of running extremes as it goes. CalculateRuns
' visits subgroups section by section, has ControlChartRules.ApplyChartRules fill SlopeIndexes,
' and records the first triggered rule. Both methods use _subgroupIndex, FirstSection and
' ColumnCursor as fields, so ColumnCursor and the tables must already be set.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder3
    Private Sub CalculateControlLimits()
        'This sub calculates the control limits for average
        'and standard deviation or R charts and range charts
        If _chartParams.PrimaryFlag +
                _chartParams.SecondaryFlag = 0 Then
            ' The flags are summed, so when neither the primary nor the secondary chart is
            ' requested no limits are computed.
            Exit Sub
        End If
        ' The extremes start at opposite ends of the Double range, so any real limit passed to
        ' WidenRange can replace them.
        FirstTableValue = -1.7E+308
        SecondTableValue = -FirstTableValue
        FirstLoad = -1.7E+308
        SecondLoad = -FirstLoad
        For _subgroupIndex = 1 To _chartParams.obscount
            ' Every 1000 subgroups the UI is pumped and the current index is appended to the
            ' notes, so long runs keep responding.
            If _subgroupIndex Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, (StringTable.GetString(570922)) & (_subgroupIndex))
            End If
            ' The sign of Segment is ignored; a section of 0, or a subgroup with Count 0, is
            ' skipped entirely.
            FirstSection = System.Math.Abs(BarTypes(_subgroupIndex).Segment)
            If BarTypes(_subgroupIndex).Count > 0 And
                            FirstSection > 0 Then
                ' This is the standard error of the subgroup mean, for example 2 / Sqrt(4) = 1 for
                ' a Count of 4.
                ScatterOffset = FirstMatrix(FirstSection, ColumnCursor) /
                        System.Math.Sqrt(BarTypes(_subgroupIndex).Count)
                ' FixedMeanInt = 0 takes the centre from column 1 of SecondTable, and any other
                ' value takes it from column 0.
                If _chartParams.FixedMeanInt = 0 Then
                    _chartParams.Mean(FirstSection) = SecondTable(FirstSection, 1)
                Else
                    _chartParams.Mean(FirstSection) = SecondTable(FirstSection, 0)
                End If
                'Setup the control limits for the xbar charts
                If _chartParams.PrimaryFlag = 1 Then
                    ' The limits are Mean ± multiplier × standard error; with Mean 10, PrimaryMult
                    ' 3 and a standard error of 1 they are 13 and 7.
                    FirstSlope = _chartParams.PrimaryMult * ScatterOffset
                    BarTypes(_subgroupIndex).XPriLimits.Upper = _chartParams.Mean(FirstSection) + FirstSlope
                    BarTypes(_subgroupIndex).XPriLimits.Lower = _chartParams.Mean(FirstSection) - FirstSlope
                    ' The X chart limits widen FirstTableValue and SecondTableValue, while the
                    ' spread chart limits further down use FirstLoad and SecondLoad, so the two
                    ' charts keep separate extremes.
                    MathHelper.WidenRange(BarTypes(_subgroupIndex).XPriLimits.Upper, SecondTableValue, FirstTableValue)
                    MathHelper.WidenRange(BarTypes(_subgroupIndex).XPriLimits.Lower, SecondTableValue, FirstTableValue)
                End If
                If _chartParams.SecondaryFlag = 1 Then
                    FirstSlope = _chartParams.SecondaryMult * ScatterOffset
                    BarTypes(_subgroupIndex).XSecLimits.Upper = _chartParams.Mean(FirstSection) + FirstSlope
                    BarTypes(_subgroupIndex).XSecLimits.Lower = _chartParams.Mean(FirstSection) - FirstSlope
                    MathHelper.WidenRange(BarTypes(_subgroupIndex).XSecLimits.Upper, SecondTableValue, FirstTableValue)
                    MathHelper.WidenRange(BarTypes(_subgroupIndex).XSecLimits.Lower, SecondTableValue, FirstTableValue)
                End If
                'Adjust means for Range mode
                If _chartParams.RangeChart = 0 Then
                    'Standard deviation mode with unbiasing
                    _chartParams.Mean(FirstSection) = CenterTable(FirstSection, ColumnCursor)
                    ' Mean(FirstSection) has just been replaced by the CenterTable value, so the X
                    ' limits above must be set before this point; a full-size subgroup reuses the
                    ' precomputed d3mc.
                    If BarTypes(_subgroupIndex).Count = _chartParams.MaxCount Then
                        CorrelationValue = _chartParams.d3mc
                    Else
                        CorrelationValue = NormalDistribution.GetD3(BarTypes(_subgroupIndex).Count, SpreadTable)
                    End If
                    ' ScatterOffset is reused here and now holds the spread chart's sigma,
                    ' replacing the standard error.
                    ScatterOffset = CorrelationValue * FirstMatrix(FirstSection, ColumnCursor)
                Else
                    'Range mode
                    If BarTypes(_subgroupIndex).Count = _chartParams.MaxCount Then
                        ShiftValue = _chartParams.f1mc
                    Else
                        ' Smaller subgroups derive their factor from GetC4, which is then passed
                        ' to GetF1, while a subgroup with Count equal to MaxCount uses f1mc.
                        CenterSpreadA = NormalDistribution.GetC4(BarTypes(_subgroupIndex).Count)
                        ShiftValue = NormalDistribution.GetF1(BarTypes(_subgroupIndex).Count, CenterSpreadA)
                    End If
                    _chartParams.Mean(FirstSection) = MeanTable(FirstSection, ColumnCursor)
                    ScatterOffset = ShiftValue * FirstMatrix(FirstSection, ColumnCursor)
                End If
                'For Primary R chart set up control limits
                If _chartParams.PrimaryFlag = 1 Then
                    FirstSlope = _chartParams.PrimaryMult * ScatterOffset
                    BarTypes(_subgroupIndex).Rprilimits.Upper =
                            _chartParams.Mean(FirstSection) + FirstSlope
                    ' Spread limits cannot go below zero; with Mean 2 and FirstSlope 3 the lower
                    ' limit becomes 0, not -1.
                    If _chartParams.Mean(FirstSection) - FirstSlope < 0 Then
                        BarTypes(_subgroupIndex).Rprilimits.Lower = 0
                    Else
                        BarTypes(_subgroupIndex).Rprilimits.Lower =
                            _chartParams.Mean(FirstSection) - FirstSlope
                    End If
                    MathHelper.WidenRange(BarTypes(_subgroupIndex).Rprilimits.Upper, SecondLoad, FirstLoad)
                    MathHelper.WidenRange(BarTypes(_subgroupIndex).Rprilimits.Lower, SecondLoad, FirstLoad)
                End If
                'For Secondary R chart, set up control limits
                If _chartParams.SecondaryFlag = 1 Then
                    FirstSlope = _chartParams.SecondaryMult * ScatterOffset
                    BarTypes(_subgroupIndex).RSecLimits.Upper =
                        _chartParams.Mean(FirstSection) + FirstSlope
                    If _chartParams.Mean(FirstSection) - FirstSlope < 0 Then
                        BarTypes(_subgroupIndex).RSecLimits.Lower = 0
                    Else
                        BarTypes(_subgroupIndex).RSecLimits.Lower =
                                _chartParams.Mean(FirstSection) - FirstSlope
                    End If
                    MathHelper.WidenRange(BarTypes(_subgroupIndex).RSecLimits.Upper, SecondLoad, FirstLoad)
                    MathHelper.WidenRange(BarTypes(_subgroupIndex).RSecLimits.Lower, SecondLoad, FirstLoad)
                End If
            End If
        Next
        ' This gives the UI one final refresh after the loop, since the periodic refresh only
        ' happens at multiples of 1000.
        ProgressReporter.DoEvents()
    End Sub

    Private Sub CalculateRuns()
        'Calculate runs for X-Bar and R charts 
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, LabelTexts(136))
        ' The exception count is shared across all sections and counts each subgroup that carries
        ' any run flag.
        _chartParams.NumExceptions = 0
        If _chartParams.UseRuns = 0 Then
            ' With runs disabled only rule 1 is checked; otherwise rules 1 through 7 are checked.
            SecondRow = 1
        Else
            SecondRow = 7
        End If
        For FirstSection = 1 To SecondStage
            ' The EWMA and moving-average counters are reset for each section, so rule state does
            ' not carry over from one section to the next.
            _chartParams.EwmaFirstFlag = 0
            _chartParams.Newma = 0
            _chartParams.NewmaR = 0
            _chartParams.Nma = 0
            For _subgroupIndex = 1 To _chartParams.obscount
                If _subgroupIndex Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, (StringTable.GetString(570922)) & (_subgroupIndex))
                End If
                ' Each section pass rescans every subgroup but processes only those whose absolute
                ' Segment matches, and it keeps them in subgroup order.
                If FirstSection = System.Math.Abs(BarTypes(_subgroupIndex).Segment) Then
                    ControlChartRules.ApplyChartRules(FirstSection, _subgroupIndex, ColumnCursor, _chartParams, SecondTable,
                                FirstMatrix, CenterTable, MeanTable, BarTypes, SlopeIndexes, _panelForm)
                    For RunCount = 1 To SecondRow
                        ' The lowest-numbered nonzero rule wins; if SlopeIndexes(3) and
                        ' SlopeIndexes(5) are both set, the run value stored is 3.
                        If SlopeIndexes(RunCount) <> 0 Then
                            ' ChartType 1 records the rule on the X chart, and any other value
                            ' records it on the spread chart.
                            If _chartParams.ChartType = 1 Then
                                BarTypes(_subgroupIndex).Xruns = RunCount
                            Else
                                BarTypes(_subgroupIndex).Rruns = RunCount
                            End If
                            Exit For
                        End If
                    Next
                    If BarTypes(_subgroupIndex).Xruns <> 0 Or BarTypes(_subgroupIndex).Rruns <> 0 Then
                        _chartParams.NumExceptions = _chartParams.NumExceptions + 1
                    End If
                End If
            Next
            ProgressReporter.DoEvents()
        Next
    End Sub
End Class
End Namespace
