' Writes X-bar chart data to storage, builds the report header, computes control limits for each
' point, and counts the points that break chart rules. Each point's segment number, taken as an
' absolute value, picks its row in the sigma and centre-line tables. The loops share the field
' counters _segmentIndex and _rowIndex with state kept in _parameters and XbarPoints. Every long
' loop yields to the UI and logs progress once per 1000 points.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartCalculator

    ''' <summary>
    ''' Does nothing when Partition is 0. Otherwise it writes each point's mean to column 1 at the
    ''' point's own Row, and writes either its range (when RangeChart is 0) or its SD to column 2.
    ''' </summary>
    Private Sub FillBarValues()

        If Partition = 0 Then
            Exit Sub
        End If

        With _panel
            NoteWriter.AppendText(.RichTextBox_Notes, _messages(49))
        End With

        ' Set once before the loop, so every WriteStorageValue call below receives the same
        ' element type.
        ElementTypes(1) = 1

        For Repeats = 1 To _parameters.obscount
            ' Fires at points 1000, 2000 and so on, keeping the window responsive during large
            ' runs.
            If (Repeats Mod 1000) = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(Repeats))
            End If

            CellWriter.WriteStorageValue(XbarPoints(Repeats).xbar, 1, 1, XbarPoints(Repeats).Row, ElementTypes, Connectivity)

            If _parameters.RangeChart = 0 Then
                CellWriter.WriteStorageValue(XbarPoints(Repeats).Range, 2, 1, XbarPoints(Repeats).Row, ElementTypes, Connectivity)
            Else
                CellWriter.WriteStorageValue(XbarPoints(Repeats).SD, 2, 1, XbarPoints(Repeats).Row, ElementTypes, Connectivity)
            End If

        Next Repeats

    End Sub

    Private Sub PopulateHeader()

        HeadKind.Ptt.Title = _messages(1)
        HeadKind.Ptt.Line1a = _messages(20 - 1)
        HeadKind.Ptt.Line1b = Path

        ' The string comparison is true for any non-empty subtitle, so the second header line is
        ' filled only when a subtitle exists.
        If _parameters.ReportSubTitle > "" Then
            HeadKind.Ptt.Line2a = _messages(123 - 1)
            HeadKind.Ptt.Line2b = _parameters.ReportSubTitle
        End If

        HeadKind.Ptt.Line3a = ""
        HeadKind.Ptt.Line3b = ""
    End Sub

    ''' <summary>
    ''' Exits early when neither limit set is enabled. Each X limit is the mean ± multiplier ×
    ''' sigma/√n. For example, sigma 2 and count 4 give Damping 1, so with mean 10 and multiplier 3
    ''' the limits are 13 and 7.
    ''' </summary>
    Private Sub ComputeLimits()
        If _parameters.PrimaryFlag + _parameters.SecondaryFlag = 0 Then Return
        ' Near the Double extremes (±1.7E+308), Gradient and Momentum, and Sigma and Rho, are
        ' reset on every call before being passed to WidenRange.
        Gradient = -1.7E+308
        Momentum = -Gradient
        Sigma = -1.7E+308
        Rho = -Sigma

        For _segmentIndex = 1 To _parameters.obscount
            If (_segmentIndex Mod 1000) = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_segmentIndex))
            End If

            ' A segment value may be negative, and its absolute value selects the table row.
            _rowIndex = Math.Abs(XbarPoints(_segmentIndex).Segment)

            ' Points with no observations or segment 0 are skipped, and their limits keep whatever
            ' values they already held.
            If (XbarPoints(_segmentIndex).Count > 0) And (_rowIndex > 0) Then
                Damping = _sigmaTable(_rowIndex, Anchor) / Math.Sqrt(XbarPoints(_segmentIndex).Count)

                ' FixedMeanInt decides whether the centre line comes from column 1 or column 0 of
                ' Correlation.
                If _parameters.FixedMeanInt = 0 Then
                    _parameters.Mean(_rowIndex) = Correlation(_rowIndex, 1)
                Else
                    _parameters.Mean(_rowIndex) = Correlation(_rowIndex, 0)
                End If

                If _parameters.PrimaryFlag = 1 Then
                    Permeability = _parameters.PrimaryMult * Damping
                    XbarPoints(_segmentIndex).XPriLimits.Upper = _parameters.Mean(_rowIndex) + Permeability
                    XbarPoints(_segmentIndex).XPriLimits.Lower = _parameters.Mean(_rowIndex) - Permeability
                    ' X-chart limits go into the Momentum/Gradient pair, and R-chart limits
                    ' further down go into Rho/Sigma, so the two charts' bounds are kept apart.
                    MathHelper.WidenRange(XbarPoints(_segmentIndex).XPriLimits.Upper, Momentum, Gradient)
                    MathHelper.WidenRange(XbarPoints(_segmentIndex).XPriLimits.Lower, Momentum, Gradient)

                End If

                If _parameters.SecondaryFlag = 1 Then
                    Permeability = _parameters.SecondaryMult * Damping
                    XbarPoints(_segmentIndex).XSecLimits.Upper = _parameters.Mean(_rowIndex) + Permeability

                    XbarPoints(_segmentIndex).XSecLimits.Lower = _parameters.Mean(_rowIndex) - Permeability
                    MathHelper.WidenRange(XbarPoints(_segmentIndex).XSecLimits.Upper, Momentum, Gradient)
                    MathHelper.WidenRange(XbarPoints(_segmentIndex).XSecLimits.Lower, Momentum, Gradient)
                End If

                ' Range chart: the centre line comes from ControlLimitTable and the spread is d3 ×
                ' sigma. When the point has the full MaxCount, the precomputed d3mc is used
                ' instead of calling GetD3.
                If _parameters.RangeChart = 0 Then
                    _parameters.Mean(_rowIndex) = ControlLimitTable(_rowIndex, Anchor)

                    If XbarPoints(_segmentIndex).Count = _parameters.MaxCount Then
                        D3Factor = _parameters.d3mc
                    Else
                        D3Factor = NormalDistribution.GetD3(XbarPoints(_segmentIndex).Count, Results)
                    End If

                    Damping = D3Factor * _sigmaTable(_rowIndex, Anchor)
                Else

                    ' SD chart: the spread factor comes from the c4 constant for this count, or
                    ' from the precomputed f1mc when the count equals MaxCount.
                    If XbarPoints(_segmentIndex).Count = _parameters.MaxCount Then
                        Weight = _parameters.f1mc
                    Else
                        Load = NormalDistribution.GetC4(XbarPoints(_segmentIndex).Count)
                        Weight = NormalDistribution.GetF1(XbarPoints(_segmentIndex).Count, Load)
                    End If

                    _parameters.Mean(_rowIndex) = Jacobian(_rowIndex, Anchor)
                    Damping = Weight * _sigmaTable(_rowIndex, Anchor)
                End If

                If _parameters.PrimaryFlag = 1 Then
                    Permeability = _parameters.PrimaryMult * Damping
                    XbarPoints(_segmentIndex).Rprilimits.Upper = _parameters.Mean(_rowIndex) + Permeability

                    ' A range or SD cannot fall below zero, so a negative lower limit is clamped.
                    ' For example, mean 2 and Permeability 3 give limits 0 and 5.
                    If _parameters.Mean(_rowIndex) - Permeability < 0 Then
                        XbarPoints(_segmentIndex).Rprilimits.Lower = 0
                    Else
                        XbarPoints(_segmentIndex).Rprilimits.Lower = _parameters.Mean(_rowIndex) - Permeability
                    End If

                    MathHelper.WidenRange(XbarPoints(_segmentIndex).Rprilimits.Upper, Rho, Sigma)
                    MathHelper.WidenRange(XbarPoints(_segmentIndex).Rprilimits.Lower, Rho, Sigma)
                End If

                If _parameters.SecondaryFlag = 1 Then
                    Permeability = _parameters.SecondaryMult * Damping
                    XbarPoints(_segmentIndex).RSecLimits.Upper = _parameters.Mean(_rowIndex) + Permeability

                    If _parameters.Mean(_rowIndex) - Permeability < 0 Then
                        XbarPoints(_segmentIndex).RSecLimits.Lower = 0
                    Else
                        XbarPoints(_segmentIndex).RSecLimits.Lower = _parameters.Mean(_rowIndex) - Permeability
                    End If

                    MathHelper.WidenRange(XbarPoints(_segmentIndex).RSecLimits.Upper, Rho, Sigma)
                    MathHelper.WidenRange(XbarPoints(_segmentIndex).RSecLimits.Lower, Rho, Sigma)
                End If

            End If

        Next _segmentIndex

        ProgressReporter.DoEvents()
    End Sub


    ''' <summary>
    ''' Resets NumExceptions, then checks only rule 1, or rules 1 to 7 when UseRuns is set.
    ''' </summary>
    Private Sub CountRunExceptions()
        With _panel
            NoteWriter.AppendText(.RichTextBox_Notes, _messages(136))
        End With
        _parameters.NumExceptions = 0


        If _parameters.UseRuns = 0 Then
            Rank = 1
        Else
            Rank = 7
        End If


        ' Each pass over all points handles only one segment row, so the total work is Bins ×
        ' obscount iterations.
        For _rowIndex = 1 To Bins


            ' The EWMA and moving-average fields are cleared before each segment's pass, so values
            ' from one segment do not carry into the next.
            _parameters.EwmaFirstFlag = 0
            _parameters.Newma = 0
            _parameters.NewmaR = 0 : _parameters.Nma = 0

            For _segmentIndex = 1 To _parameters.obscount


                If (_segmentIndex Mod 1000) = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_segmentIndex))
                End If

                If _rowIndex = Math.Abs(XbarPoints(_segmentIndex).Segment) Then
                    ControlChartRules.ApplyChartRules(_rowIndex, _segmentIndex, Anchor, _parameters, Correlation, _sigmaTable, ControlLimitTable, Jacobian, XbarPoints, Routes, _panel)


                    ' Stores the index of the first rule whose Routes entry is non-zero. For
                    ' example, Routes(1)=0 and Routes(2)=5 store 2, in Xruns when ChartType is 1
                    ' and in Rruns otherwise.
                    For _rawIndex = 1 To Rank
                        If Routes(_rawIndex) <> 0 Then
                            If _parameters.ChartType = 1 Then
                                XbarPoints(_segmentIndex).Xruns = _rawIndex
                                Exit For
                            Else
                                XbarPoints(_segmentIndex).Rruns = _rawIndex
                                Exit For
                            End If
                        End If
                    Next _rawIndex

                    ' A point is counted once even if both Xruns and Rruns are set.
                    If XbarPoints(_segmentIndex).Xruns <> 0 Or XbarPoints(_segmentIndex).Rruns <> 0 Then _parameters.NumExceptions = _parameters.NumExceptions + 1

                End If

            Next

            ProgressReporter.DoEvents()

        Next

    End Sub
End Class
End Namespace
