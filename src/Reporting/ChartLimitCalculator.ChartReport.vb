' Builds the data for a subgroup chart and computes its control limits. GenerateChartReport fills
' line series with raw points, flagged moving-average points, limit bands, center lines and
' target/spec lines, then hands them to DensityPlotTypes.RenderPlot. UpdateXbarValues writes each
' subgroup's xbar and range or SD into plot cells. ComputeXbarLimits derives each subgroup's
' primary and secondary limits for the xbar and range/SD charts from matrix rows chosen by the
' subgroup's segment. SetReportTitles fills the title block. All of these share the Subgroups
' array, Parameters and the notes box on _panel.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ChartLimitCalculator


#Region " Class Fields "
#End Region

    ''' <summary>
    ''' Returns without drawing when there are no subgroups. Any exception while building or
    ''' rendering is caught, and only a looked-up message is left in _errorMessage, so callers must
    ''' check that field to see failures.
    ''' </summary>
    Private Sub GenerateChartReport()
        If Parameters.obscount < 1 Then
            Exit Sub
        End If

        Dim Row1, Row2 As Integer
        Dim Index As Integer

        Try
            ' Holds ten series, but only 0 (raw values), 1 (moving averages), 2 (center line), 4
            ' (MA limit band) and 9 (target/spec) are filled here. The rest keep their single
            ' initialized group and still go to RenderPlot.
            Dim LineData(9) As DensityPlotTypes.QCPlotLineDataType

            For Index = 0 To 9
                LineData(Index).Initialize(1)
            Next Index

            Row1 = 72
            Row2 = 73

            ' Subgroups, _headerNames and _footerNames are all indexed from 1 to obscount, so each
            ' must hold at least obscount + 1 entries.
            For SubgroupIndex = 1 To Parameters.obscount
                ' Every raw value is plotted at x = subgroup index, so a subgroup with 5 raw
                ' values puts 5 points in one vertical column.
                For j As Integer = 1 To Subgroups(SubgroupIndex).NumRawData
                    DensityPlotTypes.AddPlotPoint(SubgroupIndex, Subgroups(SubgroupIndex).RawData(j), LineData(0).Groups(1))
                Next

                ' With primary limits off, True is passed as the flag. Otherwise the flag is set
                ' when MA lies outside MaLimits; for example, MA 10.4 with limits 9 and 10 gives
                ' True. -1.7E+308 is the same marker used below for a disabled target or spec.
                If Parameters.PrimaryFlag = 0 Then
                    DensityPlotTypes.AddXbarPoints(SubgroupIndex, Subgroups(SubgroupIndex).MA, -1.7E+308, -1.7E+308, True,
                                           LineData(1).Groups(1), Subgroups(SubgroupIndex).Xruns,
                                           _headerNames(SubgroupIndex), _footerNames(SubgroupIndex))
                Else
                    DensityPlotTypes.AddXbarPoints(SubgroupIndex, Subgroups(SubgroupIndex).MA, -1.7E+308, -1.7E+308,
                                (Subgroups(SubgroupIndex).MA > Subgroups(SubgroupIndex).MaLimits.Upper) Or
                                (Subgroups(SubgroupIndex).MA < Subgroups(SubgroupIndex).MaLimits.Lower), LineData(1).Groups(1),
                                Subgroups(SubgroupIndex).Xruns, _headerNames(SubgroupIndex), _footerNames(SubgroupIndex))
                End If

                ' The MA limit band is drawn only when primary limits are enabled.
                If Parameters.PrimaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(SubgroupIndex, Subgroups(SubgroupIndex).MaLimits.Lower, Subgroups(SubgroupIndex).MaLimits.Upper,
                                           LineData(4).Groups(1))
                End If

                ' Segment is taken as an absolute value, so segments -3 and 3 share the same
                ' center value.
                DensityPlotTypes.AddPlotPoint(SubgroupIndex, Parameters.XCenter(Math.Abs(Subgroups(SubgroupIndex).Segment)), LineData(2).Groups(1))

            Next SubgroupIndex

            ' Element 0 is unused. Elements 1 to 3 hold target, lower spec and upper spec, and
            ' each disabled one gets the -1.7E+308 marker.
            Dim LineDataVal(3) As Double

            LineDataVal(1) = If(Parameters.TargetFlag <> 0, Parameters.Target, -1.7E+308)
            LineDataVal(2) = If(Parameters.LowerSpecFlag <> 0, Parameters.LowerSpec, -1.7E+308)
            LineDataVal(3) = If(Parameters.UpperSpecFlag <> 0, Parameters.UpperSpec, -1.7E+308)

            ' Points at the first and last subgroup span the chart with level lines. When obscount
            ' is 1, both points fall at x = 1.
            DensityPlotTypes.AddPlotPoint(1, LineDataVal(1), LineDataVal(2), LineDataVal(3), False,
                          LineData(9).Groups(1), 0, "")
            DensityPlotTypes.AddPlotPoint(Parameters.obscount, LineDataVal(1), LineDataVal(2), LineDataVal(3), False,
                          LineData(9).Groups(1), 0, "")

            Dim SegTextSubs As ScatterPlots.LabelSubstitutesType

            SegTextSubs.Y = StringTable.GetString(880057)

            ' A chosen label variable supplies the X caption from _extraLabelsA at _labelIndex;
            ' otherwise a fixed string is used.
            If Parameters.LabelVar > 0 Then
                SegTextSubs.X = _extraLabelsA(_labelIndex)
            Else
                SegTextSubs.X = StringTable.GetString(83639)
            End If

            ' The T caption is the Y caption with a further string appended.
            SegTextSubs.T = SegTextSubs.Y + StringTable.GetString(223631)
            SegTextSubs.G = StringTable.GetString(24172)
            SegTextSubs.XVarDataType = Parameters.LabelVarDataType

            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Individuals, Parameters.obscount, LineData,
                       SegTextSubs, Row1, Row2, _enabledIndices(_currentPass), _itemNames, _extraCount, _extraNote,
                       _cellTypes, _panel, 0)
        Catch ex As Exception
            _errorMessage = StringTable.GetString(1117027)
        End Try

    End Sub

    ''' <summary>
    ''' Writes xbar into column 1 and range or SD into column 2 at each subgroup's Row. It does
    ''' nothing when _plotRowCount is 0. The loop variable is the field _subgroupNumber, so that
    ''' field keeps obscount + 1 afterwards.
    ''' </summary>
    Private Sub UpdateXbarValues()

        If _plotRowCount = 0 Then
            Exit Sub
        End If
        NoteWriter.AppendText(_panel.RichTextBox_Notes, _labels(49))
        _optionLimits(1) = 1
        For _subgroupNumber = 1 To Parameters.obscount
            ' Every 1000 subgroups, pumps UI events and notes progress so long runs stay
            ' responsive.
            If (_subgroupNumber Mod 1000 = 0) Then
                ProgressReporter.DoEvents()

                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & _subgroupNumber)
            End If
            Call CellWriter.WriteStorageValue(Subgroups(_subgroupNumber).xbar, 1, 1, Subgroups(_subgroupNumber).Row, _optionLimits, _plotCells)
            ' A RangeChart value of 0 selects range; any other value selects standard deviation.
            If Parameters.RangeChart = 0 Then
                Call CellWriter.WriteStorageValue(Subgroups(_subgroupNumber).Range, 2, 1, Subgroups(_subgroupNumber).Row, _optionLimits, _plotCells)
            Else
                Call CellWriter.WriteStorageValue(Subgroups(_subgroupNumber).SD, 2, 1, Subgroups(_subgroupNumber).Row, _optionLimits, _plotCells)
            End If
        Next _subgroupNumber

    End Sub

#Region " Basic info to decide on type of chart "
    ''' <summary>
    ''' Line2 is set only for a non-empty subtitle; otherwise it keeps whatever it held before.
    ''' Line3 is always cleared.
    ''' </summary>
    Private Sub SetReportTitles()

        _heType.Ptt.Title = _labels(1)

        _heType.Ptt.Line1a = _labels(19)
        _heType.Ptt.Line1b = _extraTitle

        If Parameters.ReportSubTitle > "" Then
            _heType.Ptt.Line2a = _labels(122)
            _heType.Ptt.Line2b = Parameters.ReportSubTitle
        End If

        _heType.Ptt.Line3a = ""
        _heType.Ptt.Line3b = ""

    End Sub
#End Region

    ''' <summary>
    ''' Does nothing unless primary or secondary limits are on. Subgroups with zero count or segment
    ''' 0 get no limits.
    ''' </summary>
    Private Sub ComputeXbarLimits()

        If (Parameters.PrimaryFlag + Parameters.SecondaryFlag) = 0 Then Exit Sub

        ' The xbar pair and the range pair start at opposite extremes, -1.7E+308 and +1.7E+308,
        ' before every limit passes through MathHelper.WidenRange.
        PrimaryLimitLow = -1.7E+308
        ScratchValue = -PrimaryLimitLow
        PrimaryLimitBound = -1.7E+308
        SecondaryLimitBound = -PrimaryLimitBound

        For SubgroupIndex = 1 To Parameters.obscount
            If (SubgroupIndex Mod 1000 = 0) Then
                ProgressReporter.DoEvents()

                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & SubgroupIndex)
            End If
            Row = System.Math.Abs(Subgroups(SubgroupIndex).Segment)
            If Subgroups(SubgroupIndex).Count > 0 And Row > 0 Then
                ' Example: ScaleMatrix 2 and Count 4 give a SigmaFactor of 1. With PrimaryMult 3
                ' and Mean 10, the limits become 13 and 7.
                SigmaFactor = ScaleMatrix(Row, Column) / System.Math.Sqrt(Subgroups(SubgroupIndex).Count)
                ' FixedMeanInt picks column 1 or column 0 of MeanStdMatrix. Mean(Row) is
                ' overwritten again below, so after the loop it holds the range/SD center.
                If Parameters.FixedMeanInt = 0 Then
                    Parameters.Mean(Row) = MeanStdMatrix(Row, 1)
                Else
                    Parameters.Mean(Row) = MeanStdMatrix(Row, 0)
                End If
                If Parameters.PrimaryFlag = 1 Then
                    LimitOffset = Parameters.PrimaryMult * SigmaFactor
                    Subgroups(SubgroupIndex).XPriLimits.Upper = Parameters.Mean(Row) + LimitOffset
                    Subgroups(SubgroupIndex).XPriLimits.Lower = Parameters.Mean(Row) - LimitOffset
                    MathHelper.WidenRange(Subgroups(SubgroupIndex).XPriLimits.Upper, ScratchValue, PrimaryLimitLow)
                    MathHelper.WidenRange(Subgroups(SubgroupIndex).XPriLimits.Lower, ScratchValue, PrimaryLimitLow)
                End If
                If Parameters.SecondaryFlag = 1 Then
                    LimitOffset = Parameters.SecondaryMult * SigmaFactor
                    Subgroups(SubgroupIndex).XSecLimits.Upper = Parameters.Mean(Row) + LimitOffset
                    Subgroups(SubgroupIndex).XSecLimits.Lower = Parameters.Mean(Row) - LimitOffset
                    MathHelper.WidenRange(Subgroups(SubgroupIndex).XSecLimits.Upper, ScratchValue, PrimaryLimitLow)
                    MathHelper.WidenRange(Subgroups(SubgroupIndex).XSecLimits.Lower, ScratchValue, PrimaryLimitLow)
                End If
                ' For a range chart, the center comes from CenterMatrix and sigma from d3 times
                ' scale. The SD branch uses F1 built from c4. Both use a cached value when Count
                ' equals MaxCount.
                If Parameters.RangeChart = 0 Then
                    Parameters.Mean(Row) = CenterMatrix(Row, Column)
                    If Subgroups(SubgroupIndex).Count = Parameters.MaxCount Then
                        DistributionMean = Parameters.d3mc
                    Else
                        DistributionMean = NormalDistribution.D3(Subgroups(SubgroupIndex).Count, MinCountScale)
                    End If
                    SigmaFactor = DistributionMean * ScaleMatrix(Row, Column)
                Else
                    If Subgroups(SubgroupIndex).Count = Parameters.MaxCount Then
                        F1Mean = Parameters.f1mc
                    Else
                        AdjustedMeanRatio = NormalDistribution.GetC4(Subgroups(SubgroupIndex).Count)
                        F1Mean = NormalDistribution.GetF1(Subgroups(SubgroupIndex).Count, AdjustedMeanRatio)
                    End If
                    Parameters.Mean(Row) = MeanMatrix(Row, Column)
                    SigmaFactor = F1Mean * ScaleMatrix(Row, Column)
                End If
                If Parameters.PrimaryFlag = 1 Then
                    LimitOffset = Parameters.PrimaryMult * SigmaFactor
                    Subgroups(SubgroupIndex).Rprilimits.Upper = Parameters.Mean(Row) + LimitOffset
                    ' The lower limit is floored at 0 because range and SD cannot be negative. For
                    ' example, mean 2 with offset 3 gives lower 0 and upper 5.
                    If Parameters.Mean(Row) - LimitOffset < 0 Then
                        Subgroups(SubgroupIndex).Rprilimits.Lower = 0
                    Else
                        Subgroups(SubgroupIndex).Rprilimits.Lower = Parameters.Mean(Row) - LimitOffset
                    End If
                    MathHelper.WidenRange(Subgroups(SubgroupIndex).Rprilimits.Upper, SecondaryLimitBound, PrimaryLimitBound)
                    MathHelper.WidenRange(Subgroups(SubgroupIndex).Rprilimits.Lower, SecondaryLimitBound, PrimaryLimitBound)
                End If
                If Parameters.SecondaryFlag = 1 Then
                    LimitOffset = Parameters.SecondaryMult * SigmaFactor
                    Subgroups(SubgroupIndex).RSecLimits.Upper = Parameters.Mean(Row) + LimitOffset
                    If Parameters.Mean(Row) - LimitOffset < 0 Then
                        Subgroups(SubgroupIndex).RSecLimits.Lower = 0
                    Else
                        Subgroups(SubgroupIndex).RSecLimits.Lower = Parameters.Mean(Row) - LimitOffset
                    End If
                    MathHelper.WidenRange(Subgroups(SubgroupIndex).RSecLimits.Upper, SecondaryLimitBound, PrimaryLimitBound)
                    MathHelper.WidenRange(Subgroups(SubgroupIndex).RSecLimits.Lower, SecondaryLimitBound, PrimaryLimitBound)
                End If
            End If
        Next SubgroupIndex

        ' One last event pump after the loop, since the loop pumps only every 1000 subgroups.
        ProgressReporter.DoEvents()
    End Sub




End Class
End Namespace
