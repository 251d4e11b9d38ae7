' Draws the range (or standard deviation) chart and the EWMA chart from the per-observation values
' in XbarPoints, and computes tabular CUSUM sums into those same points. Both draw methods fill
' ten plot-line buffers per observation with the plotted statistic and its out-of-limit flag, the
' limit lines and the center line. They then set axis and title labels, pass everything to
' DensityPlotTypes.RenderPlot, and turn any exception into _errorMessage. ComputeCusum walks the
' observations once per row of Bins, keeps running upper and lower sums in the Velocity and
' Acceleration fields, and widens CusumMin and CusumMax to cover every stored sum.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartCalculator

    ''' <summary>
    ''' Plots Range when RangeChart is 0 and SD otherwise; with PrimaryFlag 0 every point gets the
    ''' flag True, otherwise the flag says whether the value lies outside Rprilimits.
    ''' </summary>
    Private Sub DrawRangeChart()
        ' The trend line below reads XbarPoints(1) and XbarPoints(obscount), so an empty set has
        ' to stop here.
        If _parameters.obscount < 1 Then
            Exit Sub
        End If
        Dim targetUsed As Double
        Dim lsub As ScatterPlots.LabelSubstitutesType
        Dim series1 As Integer
        Dim series2 As Integer
        Dim targetidx As DensityPlotTypes.PlotLineKind
        Dim targetLower As Double
        Dim targetUpper As Double
        Try
            ' The buffers are used as follows: points go to index 1, the center to 2, the trend to
            ' 3, primary limits to 4, secondary limits to 5, and the three bands to consecutive
            ' indices from PlotLineKind.Start.
            Dim elimit(9) As DensityPlotTypes.QCPlotLineDataType
            For k As Integer = 0 To 9
                elimit(k).Initialize(1)
            Next
            series1 = 80
            series2 = 81
            ' _segmentIndex is a class field, not a local, so it still holds obscount+1 after the
            ' loop.
            For _segmentIndex = 1 To _parameters.obscount
                If _parameters.RangeChart = 0 Then
                    If _parameters.PrimaryFlag = 0 Then
                        DensityPlotTypes.AddXbarPoints(_segmentIndex, XbarPoints(_segmentIndex).Range, -1.7E+308, -1.7E+308, True, elimit(1).Groups(1), _
                                                    XbarPoints(_segmentIndex).Rruns, Names(_segmentIndex), Units(_segmentIndex))
                    Else
                        DensityPlotTypes.AddXbarPoints(_segmentIndex, XbarPoints(_segmentIndex).Range, -1.7E+308, -1.7E+308, (XbarPoints(_segmentIndex).Range > XbarPoints(_segmentIndex).Rprilimits.Upper) Or (XbarPoints(_segmentIndex).Range < XbarPoints(_segmentIndex).Rprilimits.Lower), elimit(1).Groups(1), _
                                                    XbarPoints(_segmentIndex).Rruns, Names(_segmentIndex), Units(_segmentIndex))
                    End If
                Else
                    If _parameters.PrimaryFlag = 0 Then
                        DensityPlotTypes.AddXbarPoints(_segmentIndex, XbarPoints(_segmentIndex).SD, -1.7E+308, -1.7E+308, True, elimit(1).Groups(1), _
                                                    XbarPoints(_segmentIndex).Rruns, Names(_segmentIndex), Units(_segmentIndex))
                    Else
                        DensityPlotTypes.AddXbarPoints(_segmentIndex, XbarPoints(_segmentIndex).SD, -1.7E+308, -1.7E+308, (XbarPoints(_segmentIndex).SD > XbarPoints(_segmentIndex).Rprilimits.Upper) Or (XbarPoints(_segmentIndex).SD < XbarPoints(_segmentIndex).Rprilimits.Lower), elimit(1).Groups(1), _
                                                    XbarPoints(_segmentIndex).Rruns, Names(_segmentIndex), Units(_segmentIndex))
                    End If
                End If
                If _parameters.PrimaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(_segmentIndex, XbarPoints(_segmentIndex).Rprilimits.Lower, XbarPoints(_segmentIndex).Rprilimits.Upper, elimit(4).Groups(1))
                End If
                If _parameters.SecondaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(_segmentIndex, XbarPoints(_segmentIndex).RSecLimits.Lower, XbarPoints(_segmentIndex).RSecLimits.Upper, elimit(5).Groups(1))
                End If
                ' The bands are drawn at 3, 2 and 1 units from the center. For example, Upper=13,
                ' center=10 and PrimaryMult=3 give a unit of 1 and bands 7–13, 8–12 and 9–11.
                targetidx = DensityPlotTypes.PlotLineKind.Start
                For k As Integer = 3 To 1 Step -1
                    ' Without a positive multiplier the unit is 0, so all three bands collapse
                    ' onto the center line.
                    If _parameters.PrimaryMult > 0 Then
                        targetUsed = (XbarPoints(_segmentIndex).Rprilimits.Upper - _parameters.rcenter(XbarPoints(_segmentIndex).Segment)) / _parameters.PrimaryMult
                    Else
                        targetUsed = 0
                    End If
                    ' Both band edges are floored at 0, because a range or SD cannot be negative.
                    ' With a center of 2 and a unit of 1, the k=3 lower edge becomes 0 rather than
                    ' -1.
                    targetUpper = MathHelper.Max(_parameters.rcenter(XbarPoints(_segmentIndex).Segment) + targetUsed * k, 0)
                    targetLower = MathHelper.Max(_parameters.rcenter(XbarPoints(_segmentIndex).Segment) + targetUsed * (-k), 0)
                    DensityPlotTypes.AddPlotPoint(_segmentIndex, targetLower, targetUpper, elimit(targetidx).Groups(1))
                    targetidx = CType(targetidx + 1, DensityPlotTypes.PlotLineKind)
                Next
                DensityPlotTypes.AddPlotPoint(_segmentIndex, _parameters.rcenter(XbarPoints(_segmentIndex).Segment), elimit(2).Groups(1))
            Next
            ' A straight line arbar + brbar*x, drawn through only its two endpoints at x=1 and
            ' x=obscount. It uses the first observation's segment for the start and the last
            ' observation's segment for the end.
            Dim target2(2) As Double
            target2(1) = _parameters.arbar(XbarPoints(1).Segment) + _parameters.brbar(XbarPoints(1).Segment)
            target2(2) = _parameters.arbar(XbarPoints(_parameters.obscount).Segment) + _parameters.brbar(XbarPoints(_parameters.obscount).Segment) * _parameters.obscount
            DensityPlotTypes.AddPlotPoint(1, target2(1), elimit(3).Groups(1))
            DensityPlotTypes.AddPlotPoint(_parameters.obscount, target2(2), elimit(3).Groups(1))
            If _parameters.RangeChart = 0 Then
                lsub.Y = StringTable.GetString(987577)
            Else
                lsub.Y = StringTable.GetString(987602)
            End If
            If _parameters.LabelVar > 0 Then
                lsub.X = _labelNames(_labelVarIndex)

            Else
                lsub.X = StringTable.GetString(83639)
            End If
            lsub.T = lsub.Y & StringTable.GetString(223631)
            lsub.G = StringTable.GetString(24172)
            lsub.XVarDataType = _parameters.LabelVarDataType
            ' series1 and series2 (80/81 here, 84/85 for EWMA) are passed along with the buffers,
            ' and the drawing itself happens in RenderPlot.
            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Empty2, _parameters.obscount, elimit, lsub, series1, series2, _
             Faces(Quality), Keys, Steps, _chartTitle, _resultRows, _panel, 0)
        Catch ex As Exception
            _errorMessage = StringTable.GetString(987661)
        End Try

    End Sub

    Private Sub DrawEwmaChart()
        If _parameters.obscount < 1 Then
            Exit Sub
        End If
        Dim lsub As ScatterPlots.LabelSubstitutesType
        Dim series1 As Integer
        Dim series2 As Integer
        Try
            Dim elimit(9) As DensityPlotTypes.QCPlotLineDataType
            For k As Integer = 0 To 9
                elimit(k).Initialize(1)
            Next
            series1 = 84
            series2 = 85
            ' Same layout as the range chart, but only the points, the ErLimits band and the
            ' center line are filled; the buffers for the trend, the secondary limits and the
            ' sigma bands stay empty.
            For _segmentIndex = 1 To _parameters.obscount
                If _parameters.PrimaryFlag = 0 Then
                    DensityPlotTypes.AddXbarPoints(_segmentIndex, XbarPoints(_segmentIndex).EwmaRbar, -1.7E+308, -1.7E+308, True, elimit(1).Groups(1), _
                                                XbarPoints(_segmentIndex).Rruns, Names(_segmentIndex), Units(_segmentIndex))
                Else
                    ' With primary limits on, a point is flagged when EwmaRbar falls outside
                    ' ErLimits.
                    DensityPlotTypes.AddXbarPoints(_segmentIndex, XbarPoints(_segmentIndex).EwmaRbar, -1.7E+308, -1.7E+308, (XbarPoints(_segmentIndex).EwmaRbar > XbarPoints(_segmentIndex).ErLimits.Upper) Or (XbarPoints(_segmentIndex).EwmaRbar < XbarPoints(_segmentIndex).ErLimits.Lower), elimit(1).Groups(1), _
                                                XbarPoints(_segmentIndex).Rruns, Names(_segmentIndex), Units(_segmentIndex))
                End If
                If _parameters.PrimaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(_segmentIndex, XbarPoints(_segmentIndex).ErLimits.Lower, XbarPoints(_segmentIndex).ErLimits.Upper, elimit(4).Groups(1))
                End If

                DensityPlotTypes.AddPlotPoint(_segmentIndex, _parameters.rcenter(XbarPoints(_segmentIndex).Segment), elimit(2).Groups(1))

            Next
            If _parameters.RangeChart = 0 Then
                lsub.Y = StringTable.GetString(373661)
            Else
                lsub.Y = StringTable.GetString(987718)
            End If
            If _parameters.LabelVar > 0 Then
                lsub.X = _labelNames(_labelVarIndex)

            Else
                lsub.X = StringTable.GetString(83639)
            End If
            lsub.T = lsub.Y & StringTable.GetString(223631)
            lsub.G = StringTable.GetString(24172)
            lsub.XVarDataType = _parameters.LabelVarDataType
            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Secondary, _parameters.obscount, elimit, lsub, series1, series2, _
             Faces(Quality), Keys, Steps, _chartTitle, _resultRows, _panel, 0)
        Catch ex As Exception
            _errorMessage = StringTable.GetString(987739)
        End Try

    End Sub

    Private Sub ComputeCusum()
        ' The plotted CUSUM range starts at ±CusumH and only grows, through WidenRange, as sums
        ' exceed it.
        CusumMax = _parameters.CusumH
        CusumMin = (-_parameters.CusumH)

        For _rowIndex = 1 To Bins

            ' Because this uses And rather than AndAlso, both conditions are always evaluated.
            ' Rows with a non-positive XSigma are skipped, which also keeps the division below
            ' from dividing by zero.
            If _parameters.showCusum = 1 And _parameters.XSigma(_rowIndex) > 0 Then
                NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(120))
                ' The sums restart for each row, so observations of different rows never
                ' accumulate into each other.
                Velocity = 0
                Acceleration = 0
                For _segmentIndex = 1 To _parameters.obscount
                    ' Every 1000 observations, pending UI events are processed and the count is
                    ' appended to the notes.
                    If (_segmentIndex Mod 1000) = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & _segmentIndex)
                    End If
                    ' Segments are matched by absolute value, so an observation with a negative
                    ' segment number still counts toward its row.
                    If Math.Abs(XbarPoints(_segmentIndex).Segment) = _rowIndex Then
                        ' Observations with no data get the same -1.7E+308 value in both sums and
                        ' leave the running totals untouched.
                        If XbarPoints(_segmentIndex).Count = 0 Then
                            XbarPoints(_segmentIndex).Cusum.Upper = -1.7E+308
                            XbarPoints(_segmentIndex).Cusum.Lower = -1.7E+308
                        Else
                            ' The head start of CusumH/2 applies only when observation 1 belongs
                            ' to this row; later rows still start from 0.
                            If _segmentIndex = 1 Then
                                If _parameters.CuSumStart <> 0 Then
                                    Velocity = _parameters.CusumH / 2
                                    Acceleration = _parameters.CusumH / 2
                                End If
                            End If
                            ' The subgroup mean is standardized against this row's center and
                            ' sigma. The sums then grow by the excess over the allowance CuSumK.
                            ' For example, with K=0.5 and z values 1.5, 2 and 2, the upper sum
                            ' goes 1.0, 2.5, 4.0.
                            Mach = (XbarPoints(_segmentIndex).xbar - _parameters.XCenter(_rowIndex)) / _parameters.XSigma(_rowIndex)
                            Velocity = MathHelper.Max(0, Mach - _parameters.CuSumK + Velocity)
                            Acceleration = MathHelper.Max(0, -Mach - _parameters.CuSumK + Acceleration)
                            ' The sums are stored before the restart check, so a point that
                            ' crosses CusumH is recorded with its full value.
                            XbarPoints(_segmentIndex).Cusum.Upper = Velocity
                            XbarPoints(_segmentIndex).Cusum.Lower = -Acceleration

                            MathHelper.WidenRange(Velocity, CusumMin, CusumMax)
                            MathHelper.WidenRange(-Acceleration, CusumMin, CusumMax)

                            ' Restart only after strictly exceeding CusumH. With H=4, an upper sum
                            ' of 4.0 carries on, while 4.5 is reset to 0 (CuSumRestart 0) or to 2
                            ' (CuSumRestart 1). Any other restart value keeps accumulating.
                            If Velocity > _parameters.CusumH Then
                                If _parameters.CuSumRestart = 0 Then
                                    Velocity = 0
                                ElseIf _parameters.CuSumRestart = 1 Then
                                    Velocity = _parameters.CusumH / 2
                                End If
                            End If
                            If Acceleration > _parameters.CusumH Then
                                If _parameters.CuSumRestart = 0 Then
                                    Acceleration = 0
                                ElseIf _parameters.CuSumRestart = 1 Then
                                    Acceleration = _parameters.CusumH / 2
                                End If
                            End If
                        End If
                    End If
                Next
                ProgressReporter.DoEvents()
            End If
        Next
    End Sub


End Class
End Namespace
