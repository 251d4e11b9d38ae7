' Builds two control charts and related report parts from the per-observation statistics in
' ChartStatistics, indexed 1 to ChartParameters.obscount. The charts are an Xbar-style chart and a
' range or standard deviation chart. Each chart routine fills slots of a ten-entry label array:
' slot 0 holds raw data, 1 the plotted statistic, 2 the segment center, 4 the limit band and 9 the
' specification lines. It then hands the array to DensityPlotTypes.RenderPlot.
' ChartParameters.RangeChart picks between range and standard deviation both in the second chart's
' axis title and in the cell values written by FillSubgroupStats.
Namespace Reporting
    Partial Friend NotInheritable Class XbarChartBuilder2

        Private Sub PlotXbarChart()

            ' With no observations nothing is plotted and no error message is set.
            If ChartParameters.obscount < 1 Then Exit Sub

            Dim intCntr As Integer
            Dim n As Integer
            Dim d As Integer
            Dim e As Integer
            Dim g As ScatterPlots.LabelSubstitutesType
            Dim Labels(9) As DensityPlotTypes.QCPlotLineDataType
            Try

                For intCntr = 0 To 9
                    ' Every slot is initialized, including unused ones, because RenderPlot
                    ' receives the whole array.
                    Labels(intCntr).Initialize(1)
                Next intCntr

                d = 68
                e = 69
                ' PointIndex is a class-level counter, not a local, so its value after the loop
                ' stays visible to the other members of the class.
                For PointIndex = 1 To ChartParameters.obscount
                    ' Each raw reading of the subgroup is plotted at the same x, so a subgroup of
                    ' five gives five points stacked at its index.
                    For n = 1 To ChartStatistics(PointIndex).NumRawData
                        DensityPlotTypes.AddPlotPoint(PointIndex, ChartStatistics(PointIndex).RawData(n), Labels(0).Groups(1))
                    Next n
                    ' When PrimaryFlag is zero, the flag argument is passed as True for every
                    ' point and no limit band is added below. Otherwise the flag is True only when
                    ' Ewmaxbar lies outside ExLimits.
                    If ChartParameters.PrimaryFlag = 0 Then
                        DensityPlotTypes.AddXbarPoints(PointIndex, ChartStatistics(PointIndex).Ewmaxbar, -1.7E+308, -1.7E+308, True, Labels(1).Groups(1), ChartStatistics(PointIndex).Xruns, RunLabels(PointIndex), SegmentLabels(PointIndex))
                    Else
                        'Check for a bad point.
                        DensityPlotTypes.AddXbarPoints(PointIndex, ChartStatistics(PointIndex).Ewmaxbar, -1.7E+308, -1.7E+308, ChartStatistics(PointIndex).Ewmaxbar > ChartStatistics(PointIndex).ExLimits.Upper Or ChartStatistics(PointIndex).Ewmaxbar < ChartStatistics(PointIndex).ExLimits.Lower, Labels(1).Groups(1), ChartStatistics(PointIndex).Xruns, RunLabels(PointIndex), SegmentLabels(PointIndex))
                    End If
                    ' The lower and upper limits are stored together as one two-value point per
                    ' observation.
                    If ChartParameters.PrimaryFlag <> 0 Then DensityPlotTypes.AddPlotPoint(PointIndex, ChartStatistics(PointIndex).ExLimits.Lower, ChartStatistics(PointIndex).ExLimits.Upper, Labels(4).Groups(1))
                    ' The center is looked up by the absolute segment number, so Segment -2 and
                    ' Segment 2 both read XCenter(2).
                    DensityPlotTypes.AddPlotPoint(PointIndex, ChartParameters.XCenter(Math.Abs(ChartStatistics(PointIndex).Segment)), Labels(2).Groups(1))

                Next PointIndex

                'Make the arrays for the specification lines.
                Dim dblLines(3) As Double
                ' A flag of zero puts -1.7E+308 in place of the value; index 0 of dblLines is left
                ' unused.
                dblLines(1) = If(ChartParameters.TargetFlag <> 0, ChartParameters.Target, -1.7E+308)
                dblLines(2) = If(ChartParameters.LowerSpecFlag <> 0, ChartParameters.LowerSpec, -1.7E+308)
                dblLines(3) = If(ChartParameters.UpperSpecFlag <> 0, ChartParameters.UpperSpec, -1.7E+308)
                'Set the values for the specification lines.
                DensityPlotTypes.AddPlotPoint(1, dblLines(1), dblLines(2), dblLines(3), False, Labels(9).Groups(1), 0, "")
                ' Each of the three spec values is added at x = 1 and again at x = obscount,
                ' giving two endpoints per line. With one observation, both endpoints fall at x =
                ' 1.
                DensityPlotTypes.AddPlotPoint(ChartParameters.obscount, dblLines(1), dblLines(2), dblLines(3), False, Labels(9).Groups(1), 0, "")

                g.Y = StringTable.GetString(879988)

                ' A positive LabelVar takes the x-axis title from the selected label text;
                ' otherwise a fixed string is used.
                If ChartParameters.LabelVar > 0 Then
                    g.X = LabelTexts(LabelIndex)

                Else
                    g.X = StringTable.GetString(83639)
                End If
                ' The chart title is the y title plus a fixed suffix, so it follows any change to
                ' g.Y.
                g.T = g.Y + StringTable.GetString(223631)
                g.G = StringTable.GetString(24172)
                g.XVarDataType = ChartParameters.LabelVarDataType
                DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Primary, ChartParameters.obscount, Labels, g, d, e, GroupIndexes(ColumnIndex2), AxisLabels, SummaryRowCount, ChartTitle, ChartRecords, ChartPanel, 0)
                Exit Sub

            Catch ex As Exception
                ' Any exception in building or rendering is swallowed here, and callers see it
                ' only through ErrorMessage.
                ErrorMessage = StringTable.GetString(1068294)
            End Try


        End Sub

        Private Sub PlotRBarChart()

            If ChartParameters.obscount < 1 Then Exit Sub

            Dim intCntr As Integer
            Dim d As Integer
            Dim e As Integer
            Dim g As ScatterPlots.LabelSubstitutesType
            Dim Labels(9) As DensityPlotTypes.QCPlotLineDataType
            Try

                For intCntr = 0 To 9
                    Labels(intCntr).Initialize(1)
                Next intCntr

                d = 84
                e = 85
                ' The same per-point scheme as PlotXbarChart is used, but with EwmaRbar, ErLimits,
                ' Rruns and rcenter. No raw-data points or specification lines are added.
                For PointIndex = 1 To ChartParameters.obscount
                    If ChartParameters.PrimaryFlag = 0 Then
                        DensityPlotTypes.AddXbarPoints(PointIndex, ChartStatistics(PointIndex).EwmaRbar, -1.7E+308, -1.7E+308, True, Labels(1).Groups(1), ChartStatistics(PointIndex).Rruns, RunLabels(PointIndex), SegmentLabels(PointIndex))

                    Else
                        'Check for a bad point.
                        DensityPlotTypes.AddXbarPoints(PointIndex, ChartStatistics(PointIndex).EwmaRbar, -1.7E+308, -1.7E+308, ChartStatistics(PointIndex).EwmaRbar > ChartStatistics(PointIndex).ErLimits.Upper Or ChartStatistics(PointIndex).EwmaRbar < ChartStatistics(PointIndex).ErLimits.Lower, Labels(1).Groups(1), ChartStatistics(PointIndex).Rruns, RunLabels(PointIndex), SegmentLabels(PointIndex))
                    End If
                    If ChartParameters.PrimaryFlag <> 0 Then DensityPlotTypes.AddPlotPoint(PointIndex, ChartStatistics(PointIndex).ErLimits.Lower, ChartStatistics(PointIndex).ErLimits.Upper, Labels(4).Groups(1))
                    DensityPlotTypes.AddPlotPoint(PointIndex, ChartParameters.rcenter(Math.Abs(ChartStatistics(PointIndex).Segment)), Labels(2).Groups(1))

                Next PointIndex


                With g
                    ' RangeChart zero selects one y title and any other value selects the
                    ' alternative. This matches FillSubgroupStats, which writes Range for zero and
                    ' SD otherwise.
                    If ChartParameters.RangeChart = 0 Then
                        .Y = StringTable.GetString(373661)
                    Else
                        .Y = StringTable.GetString(987718)
                    End If
                    If ChartParameters.LabelVar > 0 Then
                        .X = LabelTexts(LabelIndex)
                    Else
                        .X = StringTable.GetString(83639)
                    End If
                    .T = .Y + StringTable.GetString(223631)
                    .G = StringTable.GetString(24172)
                    .XVarDataType = ChartParameters.LabelVarDataType
                End With

                DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Secondary, ChartParameters.obscount, Labels, g, d, e, GroupIndexes(ColumnIndex2), AxisLabels, SummaryRowCount, ChartTitle, ChartRecords, ChartPanel, 0)


                Exit Sub
            Catch ex As Exception
                ErrorMessage = StringTable.GetString(987739)


            End Try

        End Sub

        Private Sub FillSubgroupStats()

            ' A _lastPage of zero means no subgroup values are written at all.
            If _lastPage = 0 Then Exit Sub

            NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, _columnHeaders(49))
            ' Only the first rank entry is set; the same array is passed to every cell write
            ' below.
            _rankList(1) = 1

            'Loop through all observations filling the subgroup values.
            For _observationIndex = 1 To ChartParameters.obscount
                ' Progress is reported every 1000 observations, at 1000, 2000 and so on. DoEvents
                ' lets pending UI messages run during long loops.
                If _observationIndex Mod 1000 = 0 Then
                    'Tell the user what point we are currently working on.
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, StringTable.GetString(570922) & _observationIndex)
                End If
                ' The subgroup mean goes to column 1 and the spread measure to column 2, both at
                ' the statistic's own Row rather than at the loop index.
                CellWriter.WriteStorageValue(ChartStatistics(_observationIndex).xbar, 1, 1, ChartStatistics(_observationIndex).Row, _rankList, _plotCellIndex)
                If ChartParameters.RangeChart = 0 Then
                    CellWriter.WriteStorageValue(ChartStatistics(_observationIndex).Range, 2, 1, ChartStatistics(_observationIndex).Row, _rankList, _plotCellIndex)
                Else
                    CellWriter.WriteStorageValue(ChartStatistics(_observationIndex).SD, 2, 1, ChartStatistics(_observationIndex).Row, _rankList, _plotCellIndex)
                End If
            Next _observationIndex

        End Sub

        Private Sub SetReportTitles()

            With _header.Ptt
                'Update the title.
                .Title = _columnHeaders(1)
                .Line1a = _columnHeaders(19)
                .Line1b = _doseNote
                ' Only a non-empty subtitle fills Line2a and Line2b; otherwise they keep whatever
                ' they held before.
                If ChartParameters.ReportSubTitle > "" Then
                    .Line2a = _columnHeaders(122)
                    .Line2b = ChartParameters.ReportSubTitle
                End If
                ' The third header line is always cleared.
                .Line3a = ""
                .Line3b = ""
            End With

        End Sub

    End Class
End Namespace
