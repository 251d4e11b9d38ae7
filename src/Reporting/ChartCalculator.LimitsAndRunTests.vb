' Computes per-observation control limits and run-rule flags for X-bar and R (or alternative
' dispersion) charts, segment by segment. RecalculateLimits fills the primary and secondary limit
' pairs on each bar and passes every limit to WidenRange against two pairs of extreme-seeded
' bounds, one pair for X limits and one for R limits. CalculateRunTests then walks the bars once
' per segment, calling ControlChartRules.ApplyChartRules and recording the first triggered rule
' per observation. Both methods share Parameters.Mean, which RecalculateLimits overwrites per
' segment, and both yield to the UI every 1000 observations.
Namespace Reporting
    Partial Friend NotInheritable Class ChartCalculator


        Private Sub RecalculateLimits()

            ' Nothing is computed when the primary and secondary flags sum to zero, so existing
            ' bar limits stay as they were.
            If Parameters.PrimaryFlag + Parameters.SecondaryFlag = 0 Then Exit Sub

            ' Each bound pair starts at opposite extremes of the Double range; ToleranceLimit and
            ' ConvergenceRatio go with X limits into WidenRange.
            ToleranceLimit = -1.7E+308
            ConvergenceRatio = -ToleranceLimit

            ' CoreRadius and OuterRadius are the matching pair for the R limits.
            CoreRadius = -1.7E+308
            OuterRadius = -CoreRadius

            For CurrentIndex = 1 To Parameters.obscount
                If CurrentIndex Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CurrentIndex)
                End If
                ' The segment number is taken without its sign; segment zero or an empty bar is
                ' skipped below.
                LayoutRows = System.Math.Abs(Bars(CurrentIndex).Segment)

                ' ResultScale is the segment sigma divided by the square root of the subgroup
                ' size, e.g. sigma 2 and Count 4 give 1.
                If (Bars(CurrentIndex).Count > 0) And (LayoutRows > 0) Then

                    ' prepare to draw Shewhart chart with center lines & limits
                    ResultScale = SigmaFactorTable(LayoutRows, ColumnIndex) / System.Math.Sqrt(Bars(CurrentIndex).Count)
                    ' The X center comes from column 1 or column 0 of StiffnessInverse, depending
                    ' on FixedMeanInt.
                    If Parameters.FixedMeanInt = 0 Then
                        Parameters.Mean(LayoutRows) = StiffnessInverse(LayoutRows, 1)
                    Else
                        Parameters.Mean(LayoutRows) = StiffnessInverse(LayoutRows, 0)
                    End If

                    'Compute X-bar chart control limits
                    If Parameters.PrimaryFlag = 1 Then

                        ' With PrimaryMult 3, mean 10 and ResultScale 1, the limits are 13 and 7.
                        ShearCentre = Parameters.PrimaryMult * ResultScale
                        ' store X-chart limits for chart later
                        Bars(CurrentIndex).XPriLimits.Upper = Parameters.Mean(LayoutRows) + ShearCentre
                        Bars(CurrentIndex).XPriLimits.Lower = Parameters.Mean(LayoutRows) - ShearCentre

                        MathHelper.WidenRange(Bars(CurrentIndex).XPriLimits.Upper, ConvergenceRatio, ToleranceLimit)
                        MathHelper.WidenRange(Bars(CurrentIndex).XPriLimits.Lower, ConvergenceRatio, ToleranceLimit)
                    End If

                    If Parameters.SecondaryFlag = 1 Then
                        ShearCentre = Parameters.SecondaryMult * ResultScale

                        Bars(CurrentIndex).XSecLimits.Upper = Parameters.Mean(LayoutRows) + ShearCentre
                        Bars(CurrentIndex).XSecLimits.Lower = Parameters.Mean(LayoutRows) - ShearCentre

                        MathHelper.WidenRange(Bars(CurrentIndex).XSecLimits.Upper, ConvergenceRatio, ToleranceLimit)
                        MathHelper.WidenRange(Bars(CurrentIndex).XSecLimits.Lower, ConvergenceRatio, ToleranceLimit)
                    End If

                    ' Parameters.Mean is overwritten here with the dispersion-chart center, so
                    ' after this point it no longer holds the X center for this segment.
                    If Parameters.RangeChart = 0 Then

                        Parameters.Mean(LayoutRows) = CenterTable(LayoutRows, ColumnIndex)
                        ' When the subgroup has the full MaxCount size, the stored d3mc factor is
                        ' used instead of computing D3 for this size.
                        If Bars(CurrentIndex).Count = Parameters.MaxCount Then
                            Stiffness = Parameters.d3mc
                        Else
                            Stiffness = NormalDistribution.GetD3(Bars(CurrentIndex).Count, LowerFactorArray)
                        End If
                        ResultScale = Stiffness * SigmaFactorTable(LayoutRows, ColumnIndex)
                    Else
                        ' For the alternative dispersion chart, the stored f1mc factor is used at
                        ' MaxCount, and otherwise F1 is derived from C4 for the actual subgroup
                        ' size.
                        If Bars(CurrentIndex).Count = Parameters.MaxCount Then
                            Curvature = Parameters.f1mc
                        Else
                            PlateThickness = NormalDistribution.GetC4(Bars(CurrentIndex).Count)
                            Curvature = NormalDistribution.GetF1(Bars(CurrentIndex).Count, PlateThickness)
                        End If
                        Parameters.Mean(LayoutRows) = CenterTableAlt(LayoutRows, ColumnIndex)

                        ResultScale = Curvature * SigmaFactorTable(LayoutRows, ColumnIndex)
                    End If


                    ' do R-chart limits

                    If Parameters.PrimaryFlag = 1 Then


                        ShearCentre = Parameters.PrimaryMult * ResultScale
                        Bars(CurrentIndex).Rprilimits.Upper = Parameters.Mean(LayoutRows) + ShearCentre
                        ' A dispersion limit cannot be negative, so the lower limit is clamped:
                        ' mean 2 with ShearCentre 3 gives limits 5 and 0.
                        If Parameters.Mean(LayoutRows) - ShearCentre < 0.0 Then
                            Bars(CurrentIndex).Rprilimits.Lower = 0.0
                        Else
                            Bars(CurrentIndex).Rprilimits.Lower = Parameters.Mean(LayoutRows) - ShearCentre
                        End If

                        ' R limits widen their own bound pair, kept apart from the X bounds.
                        MathHelper.WidenRange(Bars(CurrentIndex).Rprilimits.Upper, OuterRadius, CoreRadius)
                        MathHelper.WidenRange(Bars(CurrentIndex).Rprilimits.Lower, OuterRadius, CoreRadius)

                    End If


                    If Parameters.SecondaryFlag = 1 Then


                        ShearCentre = Parameters.SecondaryMult * ResultScale
                        Bars(CurrentIndex).RSecLimits.Upper = Parameters.Mean(LayoutRows) + ShearCentre
                        If Parameters.Mean(LayoutRows) - ShearCentre < 0.0 Then
                            Bars(CurrentIndex).RSecLimits.Lower = 0.0
                        Else
                            Bars(CurrentIndex).RSecLimits.Lower = Parameters.Mean(LayoutRows) - ShearCentre
                        End If

                        MathHelper.WidenRange(Bars(CurrentIndex).RSecLimits.Upper, OuterRadius, CoreRadius)
                        MathHelper.WidenRange(Bars(CurrentIndex).RSecLimits.Lower, OuterRadius, CoreRadius)

                    End If

                End If
            Next
            ProgressReporter.DoEvents()
        End Sub

        ' This procedure checks for Out of Control Action Run Rules for
        ' the XBAR-R charts.

        Private Sub CalculateRunTests()

            ' Flags each observation with the first triggered run rule and counts how many
            ' observations carry an X or R run flag.
            NoteWriter.AppendText(Panel.RichTextBox_Notes, WarningMessages(136))
            Parameters.NumExceptions = 0

            ' Setup the number of runs to check
            If Parameters.UseRuns = 0 Then
                ' SectionRows sets how many rule slots in ReinforcementIndices are examined: only
                ' the first, or all seven when runs are enabled.
                SectionRows = 1
            Else
                SectionRows = 7
            End If

            ' init
            For LayoutRows = 1 To BraceCount
                ' The EWMA and moving-average state is reset at the start of every segment, so
                ' running statistics never carry across segments.
                Parameters.EwmaFirstFlag = 0
                Parameters.Newma = 0
                Parameters.NewmaR = 0
                Parameters.Nma = 0

                ' All observations are scanned once per segment, so progress notes repeat for each
                ' segment.
                For CurrentIndex = 1 To Parameters.obscount

                    ' inform of module progress
                    If CurrentIndex Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CurrentIndex)
                    End If


                    If LayoutRows = System.Math.Abs(Bars(CurrentIndex).Segment) Then     ' process series for segment 'LayoutRows' only
                        Call ControlChartRules.ApplyChartRules(LayoutRows, CurrentIndex, ColumnIndex, Parameters, StiffnessInverse, SigmaFactorTable, CenterTable, CenterTableAlt, Bars, ReinforcementIndices, Panel)

                        ' The lowest-numbered nonzero rule slot wins, and Exit For stops the scan
                        ' there. ChartType 1 records it as an X run; any other type records it as
                        ' an R run.
                        For RowCount = 1 To SectionRows
                            If ReinforcementIndices(RowCount) <> 0 Then
                                If Parameters.ChartType = 1 Then
                                    Bars(CurrentIndex).Xruns = RowCount
                                    Exit For
                                Else
                                    Bars(CurrentIndex).Rruns = RowCount
                                    Exit For
                                End If
                            End If
                        Next

                        ' An observation is counted when either run field is nonzero, whichever
                        ' chart set it.
                        If Bars(CurrentIndex).Xruns <> 0 Or Bars(CurrentIndex).Rruns <> 0 Then
                            Parameters.NumExceptions = Parameters.NumExceptions + 1
                        End If

                    End If
                Next
                ProgressReporter.DoEvents()
            Next

        End Sub

    End Class
End Namespace
