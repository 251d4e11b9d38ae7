Namespace Reporting

    Partial Friend NotInheritable Class ChartBuilder2

        '*************************************************************************************
        Private Sub ComputeControlLimits()
            '** ComputeControlLimits()**
            'Purpose:   Compute the process limits of the X-bar and the s or R charts.
            'Logic:     Some of the global variables that are used to create output contain 
            '           low and high values of the limits.  These are initialized so that 
            '           they will be replaced regardless of the values that occur.
            'Note:      Used exit (EXIT SUB) to abort this routine.
            '***

            'If all limit lines are off, calculations need not be done.
            If ChartParams.PrimaryFlag + ChartParams.SecondaryFlag = 0 Then Exit Sub

            'Set global variables Tilt and Roll to very small and very large 
            'numbers, respectively, so that they will be replaced by the actual limits.  
            'Set variables Stretch and Shrink similarly for Sd range charts. 
            'Then go through each subgroup and set Tilt and Roll (and Stretch and Shrink) to
            'the extreme limits of all subgroups.
            Tilt = -1.7E+308
            ' Roll starts at +1.7E+308 and Tilt at -1.7E+308, so the first real limit replaces
            ' both. Roll tracks the lowest X-bar limit and Tilt the highest.
            Roll = -Tilt
            Stretch = -1.7E+308
            Shrink = -Stretch
            For Column = 1 To ChartParams.obscount
                ' Every 1000 subgroups, yield to the UI and write the count reached to the notes.
                If Column Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & Column)
                End If
                ' Segment may be stored negative, so its absolute value gives the series index. A
                ' zero index skips the subgroup through the test below.
                SampleIndex = Math.Abs(XBars(Column).Segment)
                'Find the mean, standard error of the mean, and Process limits for the data.
                If XBars(Column).Count > 0 And SampleIndex > 0 Then
                    'Find standard error of the mean
                    Quotient = Plane(SampleIndex, Cluster) / Math.Sqrt(XBars(Column).Count)
                    'Set the mean for the current data group.  
                    If ChartParams.FixedMeanInt = 0 Then
                        'Generate the mean and standard error unless the mean has been specified.
                        ChartParams.Mean(SampleIndex) = _meanTable(SampleIndex, 1)
                    Else
                        'The user specified the mean
                        ChartParams.Mean(SampleIndex) = _meanTable(SampleIndex, 0)
                    End If
                    'Compute the primary and secondary limits
                    'Generate primary 
                    If ChartParams.PrimaryFlag = 1 Then
                        'Compute the distance from the mean to the process limits
                        Stroke = ChartParams.PrimaryMult * Quotient
                        'Store the process limits
                        XBars(Column).XPriLimits.Upper = ChartParams.Mean(SampleIndex) + Stroke
                        XBars(Column).XPriLimits.Lower = ChartParams.Mean(SampleIndex) - Stroke
                        'Compare the current limits to the min and max values of the limits chosen
                        'so far.  If the current limits are outside this range, readjust the range limits.
                        MathHelper.WidenRange(XBars(Column).XPriLimits.Upper, Roll, Tilt)
                        MathHelper.WidenRange(XBars(Column).XPriLimits.Lower, Roll, Tilt)
                    End If
                    'Generate secondary.  Process limits similar to primary.
                    If ChartParams.SecondaryFlag = 1 Then
                        ' This reuses the standard error from the primary block. For example,
                        ' Plane 2.0 with Count 4 gives Quotient 1.0, so SecondaryMult 2 puts the
                        ' limits at Mean ± 2.
                        Stroke = ChartParams.SecondaryMult * Quotient
                        XBars(Column).XSecLimits.Upper = ChartParams.Mean(SampleIndex) + Stroke
                        XBars(Column).XSecLimits.Lower = ChartParams.Mean(SampleIndex) - Stroke
                        MathHelper.WidenRange(XBars(Column).XSecLimits.Upper, Roll, Tilt)
                        MathHelper.WidenRange(XBars(Column).XSecLimits.Lower, Roll, Tilt)
                    End If

                    'Set the mean for the current data group (for sd range chart) 
                    If ChartParams.RangeChart = 0 Then
                        'S chart
                        ChartParams.Mean(SampleIndex) = Matrix(SampleIndex, Cluster)
                        ' A subgroup of the full MaxCount size uses the precomputed d3mc. Other
                        ' sizes get a factor computed for their own count.
                        If XBars(Column).Count = ChartParams.MaxCount Then
                            Resistance = ChartParams.d3mc
                        Else
                            Resistance = NormalDistribution.GetD3(XBars(Column).Count, Weights)
                        End If
                        ' From here Quotient holds the spread distance, not the standard error.
                        ' Both X-bar blocks above must run before this line.
                        Quotient = Resistance * Plane(SampleIndex, Cluster)
                    Else
                        'R chart
                        If XBars(Column).Count = ChartParams.MaxCount Then
                            ' As with the S chart, a full-size subgroup reuses the precomputed
                            ' f1mc.
                            MaxValue = ChartParams.f1mc
                        Else
                            Shear = NormalDistribution.GetC4(XBars(Column).Count)
                            MaxValue = NormalDistribution.GetF1(XBars(Column).Count, Shear)
                        End If
                        ' Mean(SampleIndex) is overwritten with the spread center line. After this
                        ' routine it no longer holds the X-bar mean.
                        ChartParams.Mean(SampleIndex) = Grid(SampleIndex, Cluster)
                        Quotient = MaxValue * Plane(SampleIndex, Cluster)
                    End If


                    If ChartParams.PrimaryFlag = 1 Then
                        'Compute the distance from the mean to the process limits
                        Stroke = ChartParams.PrimaryMult * Quotient
                        XBars(Column).Rprilimits.Upper = ChartParams.Mean(SampleIndex) + Stroke
                        ' A standard deviation or range cannot be negative, so the lower limit is
                        ' floored at zero. Mean 2.0 with Stroke 3.0 gives 0, not -1.
                        If ChartParams.Mean(SampleIndex) - Stroke < 0.0# Then
                            XBars(Column).Rprilimits.Lower = 0.0#
                        Else
                            XBars(Column).Rprilimits.Lower = ChartParams.Mean(SampleIndex) - Stroke
                        End If
                        's - meant to get Sd range 
                        MathHelper.WidenRange(XBars(Column).Rprilimits.Upper, Shrink, Stretch)
                        ' Shrink and Stretch track the spread-chart extremes in the same way Roll
                        ' and Tilt track the X-bar extremes.
                        MathHelper.WidenRange(XBars(Column).Rprilimits.Lower, Shrink, Stretch)
                    End If

                    If ChartParams.SecondaryFlag = 1 Then
                        'Compute the distance from the mean to the process limits
                        Stroke = ChartParams.SecondaryMult * Quotient
                        XBars(Column).RSecLimits.Upper = ChartParams.Mean(SampleIndex) + Stroke
                        ' The secondary lower limit gets the same zero floor as the primary.
                        If ChartParams.Mean(SampleIndex) - Stroke < 0.0# Then
                            XBars(Column).RSecLimits.Lower = 0.0#
                        Else
                            XBars(Column).RSecLimits.Lower = ChartParams.Mean(SampleIndex) - Stroke
                        End If
                        's - meant to get Sd range
                        MathHelper.WidenRange(XBars(Column).RSecLimits.Upper, Shrink, Stretch)
                        MathHelper.WidenRange(XBars(Column).RSecLimits.Lower, Shrink, Stretch)
                    End If
                End If
            Next
            ' One last yield covers the remainder after the final multiple of 1000.
            ProgressReporter.DoEvents()
        End Sub
        '*************************************************************************************************
        Private Sub CountExceptions()
            '** CountExceptions()**
            'Purpose:   This subroutine find all of the subgroups that produce a control chart exception.
            'Logic:     The control chart exceptions that are found are: 1) 7 consecutive observations 
            '           above or below a run of observations, 2) 2 - of - 3 averages beyond the second 
            '           sigma limits, 3) 1 out of 15 consecutive averages beyond the first sigma limits, 
            '           4) Exceeding the three sigma limits, and 5) Loss of control over a one sigma distance.
            '***

            'State Notes
            NoteWriter.AppendText(Panel.RichTextBox_Notes, Descriptions(136))

            'Reset number of exceptions
            ChartParams.NumExceptions = 0

            'Use the maximum number of samples since a sample can have a run older than the desired
            'number of recent values presented to the user.
            If ChartParams.UseRuns = 0 Then
                ' With runs off, only the first Routes entry is checked. Otherwise entries 1
                ' through 7 are checked.
                Sample = 1
            Else
                Sample = 7
            End If

            'Loop through each series
            For SampleIndex = 1 To Anchor

                'Reset per-series information.
                ChartParams.EwmaFirstFlag = 0
                ' The moving-average state is cleared per series so that one series' history does
                ' not carry into the next.
                ChartParams.Newma = 0
                ChartParams.NewmaR = 0
                ChartParams.Nma = 0

                ' Every subgroup is scanned once per series, so the work grows with Anchor times
                ' obscount.
                For Column = 1 To ChartParams.obscount
                    If Column Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & Column)
                    End If

                    'If this subgroup belongs to the current series, then find the mean, standard 
                    'error of the mean, Process limits, column specifying which of the 6 tests failed
                    'for each series.
                    If SampleIndex = Math.Abs(XBars(Column).Segment) Then

                        'Find runs and zone exceptions (set variables only if Changed <> 0)
                        ControlChartRules.ApplyChartRules(SampleIndex, Column, Cluster, ChartParams, _meanTable, Plane, Matrix, Grid, XBars, Routes, Panel)

                        'Look for a run. Find out exactly for how many observations the run held.
                        For Index1 = 1 To Sample
                            ' A nonzero Routes entry counts as set. The first set index is
                            ' recorded, and Exit For stops the search there.
                            If Routes(Index1) Then
                                If ChartParams.ChartType = 1 Then
                                    ' ChartType 1 records the run on the X-bar field, and any
                                    ' other type records it on the spread field.
                                    XBars(Column).Xruns = Index1
                                Else
                                    XBars(Column).Rruns = Index1
                                End If
                                Exit For
                            End If
                        Next

                        ' A subgroup counts once even if both its X-bar and spread run fields are
                        ' set.
                        If XBars(Column).Xruns <> 0 Or XBars(Column).Rruns <> 0 Then
                            ChartParams.NumExceptions = ChartParams.NumExceptions + 1
                        End If
                    End If
                Next
                ProgressReporter.DoEvents()
            Next
        End Sub

    End Class
End Namespace
