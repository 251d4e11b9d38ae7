' Computes per-observation control limits for an X-bar chart and a companion range-type chart,
' then checks observations subgroup by subgroup for chart-rule hits. CalculateControlLimits writes
' primary and secondary limits onto each XbarTypes entry and passes every limit to WidenRange
' through two shared bound pairs. DetectRuns then calls ControlChartRules.ApplyChartRules for each
' observation and records the lowest flagged rule index. Both methods walk observations 1 to
' Parameters.obscount, map each one to a subgroup by the absolute value of its Segment, and yield
' to the UI with a progress note every 1000 observations.
Namespace Reporting

   Partial Friend NotInheritable Class ControlChartBuilder



      ''' <summary>
      ''' Fills XPriLimits, XSecLimits, Rprilimits and RSecLimits for every observation with a
      ''' positive count and subgroup, but only for the limit sets whose flag equals 1.
      ''' </summary>
      Private Sub CalculateControlLimits()
         'Calculates the control limits for each column
         If (Parameters.PrimaryFlag + Parameters.SecondaryFlag = 0) Then
            Exit Sub
         End If
         ' These running bounds start near opposite ends of the Double range, and every limit
         ' below is passed to WidenRange with them.
         _relaxationFactor = -1.7E+308                              'Upper Sec X lims
         ' The X-chart limits share the _stepSize/_relaxationFactor pair, and the R-chart limits
         ' share _rLowerExtreme/_bearingCapacity, so the bounds for the two charts are kept apart.
         _stepSize = -_relaxationFactor
         _bearingCapacity = -1.7E+308                            'Upper RChart lims
         _rLowerExtreme = -_bearingCapacity
         For _chartIndex = 1 To Parameters.obscount
            ' Every 1000th observation yields to the message loop and appends a progress count to
            ' the notes box.
            If (_chartIndex Mod 1000 = 0) Then
               ProgressReporter.DoEvents()
               NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & _chartIndex)
            End If

            CurrentSubgroup = Math.Abs(XbarTypes(_chartIndex).Segment)
            ' Observations with no members or a zero segment get no limits and keep whatever
            ' values they already had.
            If (XbarTypes(_chartIndex).Count <= 0) Or (CurrentSubgroup <= 0) Then Continue For
            ' Standard error of the subgroup mean: a scale of 2 with a count of 4 gives 2 /
            ' sqrt(4) = 1.
            _peakValue = Scales(CurrentSubgroup, ColumnIndex) / Math.Sqrt(XbarTypes(_chartIndex).Count)

            'We Use Mean Of Means and Change Making Limits To Grand Mean +- 3 Sigma
            If (Parameters.FixedMeanInt = 0) Then
               ' With FixedMeanInt at 0 the centre comes from column 1 of _centerLineTable,
               ' otherwise from column 0.
               Parameters.Mean(CurrentSubgroup) = _centerLineTable(CurrentSubgroup, 1)
            Else
               Parameters.Mean(CurrentSubgroup) = _centerLineTable(CurrentSubgroup, 0)
            End If
            If (Parameters.PrimaryFlag = 1) Then
               ' Limits are centre ± multiplier × standard error, so a mean of 10, a PrimaryMult
               ' of 3 and _peakValue of 1 give 13 and 7.
               _edgeLoad = Parameters.PrimaryMult * _peakValue
               XbarTypes(_chartIndex).XPriLimits.Upper = Parameters.Mean(CurrentSubgroup) + _edgeLoad
               XbarTypes(_chartIndex).XPriLimits.Lower = Parameters.Mean(CurrentSubgroup) - _edgeLoad
               MathHelper.WidenRange(XbarTypes(_chartIndex).XPriLimits.Upper, _stepSize, _relaxationFactor)
               MathHelper.WidenRange(XbarTypes(_chartIndex).XPriLimits.Lower, _stepSize, _relaxationFactor)
            End If
            If (Parameters.SecondaryFlag = 1) Then
               _edgeLoad = Parameters.SecondaryMult * _peakValue
               XbarTypes(_chartIndex).XSecLimits.Upper = Parameters.Mean(CurrentSubgroup) + _edgeLoad
               XbarTypes(_chartIndex).XSecLimits.Lower = Parameters.Mean(CurrentSubgroup) - _edgeLoad
               MathHelper.WidenRange(XbarTypes(_chartIndex).XSecLimits.Upper, _stepSize, _relaxationFactor)
               MathHelper.WidenRange(XbarTypes(_chartIndex).XSecLimits.Lower, _stepSize, _relaxationFactor)
            End If

            ' Parameters.Mean is overwritten here with the second chart's centre, so the X limits
            ' above must be computed first; after the loop, Mean holds the R centre of the last
            ' observation seen in each subgroup.
            If (Parameters.RangeChart = 0) Then
               Parameters.Mean(CurrentSubgroup) = CenterFactors(CurrentSubgroup, ColumnIndex)
               ' A full-size subgroup reuses the precomputed d3mc instead of calling GetD3 again.
               If (XbarTypes(_chartIndex).Count = Parameters.MaxCount) Then
                  _d3Value = Parameters.d3mc
               Else
                  _d3Value = NormalDistribution.GetD3(XbarTypes(_chartIndex).Count, LowerBoundBuffer)
               End If
               _peakValue = _d3Value * Scales(CurrentSubgroup, ColumnIndex)
            Else                                                         'Use Range Chart Centerline
               ' As above, f1mc replaces the GetC4/GetF1 pair when the count equals MaxCount.
               If (XbarTypes(_chartIndex).Count = Parameters.MaxCount) Then
                  UpperMeanError = Parameters.f1mc
               Else
                  MeanError = NormalDistribution.GetC4(XbarTypes(_chartIndex).Count)
                  UpperMeanError = NormalDistribution.GetF1(XbarTypes(_chartIndex).Count, MeanError)
               End If
               Parameters.Mean(CurrentSubgroup) = BottomValues(CurrentSubgroup, ColumnIndex)
               _peakValue = UpperMeanError * Scales(CurrentSubgroup, ColumnIndex)
            End If
            If (Parameters.PrimaryFlag = 1) Then
               _edgeLoad = Parameters.PrimaryMult * _peakValue
               XbarTypes(_chartIndex).Rprilimits.Upper = Parameters.Mean(CurrentSubgroup) + _edgeLoad
               ' The lower limit is clamped at zero: a centre of 2 with _edgeLoad 3 gives -1,
               ' which is stored as 0.
               If (Parameters.Mean(CurrentSubgroup) - _edgeLoad < 0) Then
                  XbarTypes(_chartIndex).Rprilimits.Lower = 0
               Else
                  XbarTypes(_chartIndex).Rprilimits.Lower = Parameters.Mean(CurrentSubgroup) - _edgeLoad
               End If
               MathHelper.WidenRange(XbarTypes(_chartIndex).Rprilimits.Upper, _rLowerExtreme, _bearingCapacity)
               MathHelper.WidenRange(XbarTypes(_chartIndex).Rprilimits.Lower, _rLowerExtreme, _bearingCapacity)
            End If
            If (Parameters.SecondaryFlag = 1) Then
               _edgeLoad = Parameters.SecondaryMult * _peakValue
               XbarTypes(_chartIndex).RSecLimits.Upper = Parameters.Mean(CurrentSubgroup) + _edgeLoad
               If (Parameters.Mean(CurrentSubgroup) - _edgeLoad < 0) Then
                  XbarTypes(_chartIndex).RSecLimits.Lower = 0
               Else
                  XbarTypes(_chartIndex).RSecLimits.Lower = Parameters.Mean(CurrentSubgroup) - _edgeLoad
               End If
               MathHelper.WidenRange(XbarTypes(_chartIndex).RSecLimits.Upper, _rLowerExtreme, _bearingCapacity)
               MathHelper.WidenRange(XbarTypes(_chartIndex).RSecLimits.Lower, _rLowerExtreme, _bearingCapacity)
            End If
         Next _chartIndex
         ' One last yield so the UI catches up after the final partial block of 1000.
         ProgressReporter.DoEvents()
      End Sub


      ''' <summary>
      ''' Resets NumExceptions, then tags each observation with the first rule index that
      ''' ApplyChartRules flagged in _edgeIndices.
      ''' </summary>
      Private Sub DetectRuns()
         NoteWriter.AppendText(_panel.RichTextBox_Notes, Captions(136))
         Parameters.NumExceptions = 0
         If (Parameters.UseRuns = 0) Then
            ' With runs off, only rule index 1 is checked; with runs on, indices 1 through 7 are
            ' checked.
            _sectionTypeCount = 1
         Else
            _sectionTypeCount = 7
         End If
         ' The rule counters are cleared at the start of each subgroup so that counts do not carry
         ' from one subgroup into the next.
         For CurrentSubgroup = 1 To SubgroupCount
            'Initialize Nelson Test counters
            Parameters.EwmaFirstFlag = 0 : Parameters.Newma = 0 : Parameters.NewmaR = 0 : Parameters.Nma = 0
            ' Each subgroup pass scans all observations and acts only on those whose segment
            ' matches, so the work grows with SubgroupCount × obscount.
            For _chartIndex = 1 To Parameters.obscount
               If (_chartIndex Mod 1000 = 0) Then
                  ProgressReporter.DoEvents()
                  NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & _chartIndex)
               End If
               If (CurrentSubgroup = Math.Abs(XbarTypes(_chartIndex).Segment)) Then
                  Call ControlChartRules.ApplyChartRules(CurrentSubgroup, _chartIndex, ColumnIndex, Parameters, _centerLineTable, Scales, CenterFactors, BottomValues, XbarTypes, _edgeIndices, _panel)
                  ' The lowest nonzero index wins: if entries 1 and 2 are 0 and entry 3 is 5, the
                  ' run value becomes 3. It goes to Xruns when ChartType is 1 and to Rruns
                  ' otherwise.
                  For _rowCount = 1 To _sectionTypeCount
                     If (_edgeIndices(_rowCount) <> 0) Then
                        If (Parameters.ChartType = 1) Then
                           XbarTypes(_chartIndex).Xruns = _rowCount
                           Exit For
                        Else
                           XbarTypes(_chartIndex).Rruns = _rowCount
                           Exit For
                        End If
                     End If
                  Next _rowCount
                  If (XbarTypes(_chartIndex).Rruns <> 0) Then Parameters.NumExceptions += 1
               End If
            Next _chartIndex
            ProgressReporter.DoEvents()
         Next CurrentSubgroup
      End Sub

   End Class
End Namespace
