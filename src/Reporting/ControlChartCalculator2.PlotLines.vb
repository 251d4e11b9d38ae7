' Draws two charts of group variability from the per-group points: one plots each group's range or
' standard deviation with its limits, sigma-zone lines and a fitted average line, and the other
' plots an EWMA of that statistic against its own limits. Each method fills a ten-slot array of
' line series, with points in slot 1, centre line in slot 2, average line in slot 3, primary
' limits in slot 4 and secondary limits in slot 5. It then sets the axis labels and passes
' everything to RenderPlot. Both read _chartParams and the 1-based _xbarPoints, _pointLabels and
' _columnNames arrays, and both use the _currentIndex field as their loop counter. Errors are not
' rethrown; they are reported only through _errorMessage.
Imports PlotDrawing = Reporting.DensityPlotTypes
Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2

#Region "Red Dot EwmaC Chart Plot"
    ''' <summary>
    ''' Plots the range, or the standard deviation when RangeChart is not No, for groups 1 to
    ''' obscount, then adds the zone lines and a straight average line between the first and last
    ''' chart rows.
    ''' </summary>
    Private Sub BuildXbarPlotLines()
        ' Besides skipping an empty chart, this guard keeps the later _xbarPoints(1) and
        ' _xbarPoints(obscount) lookups in range.
        If _chartParams.obscount < 1 Then Exit Sub

        Try
            ' Red Dot EwmaC Chart line and text on the top
            Dim QCPlotData(9) As PlotDrawing.QCPlotLineDataType
            ' Every series below is written only to Groups(1), so each slot needs just one group.
            For i = 0 To 9
                QCPlotData(i).Initialize(1)
            Next i
            ' These row and column values are passed unchanged to RenderPlot; the EWMA chart
            ' passes 84 and 85 instead.
            Dim dotlrow As Integer = 80
            Dim dotlColNo As Integer = 81
            Dim sigmaStep As Double
            Dim upperLine As Double
            Dim lowerLine As Double
            Dim lineKind As PlotDrawing.PlotLineKind
            ' Because _currentIndex is a field, it is left at obscount + 1 once the loop ends.
            For _currentIndex = 1 To _chartParams.obscount
                If (_chartParams.RangeChart = ChartModels.RangeChartTypes.No) Then
                    If _chartParams.PrimaryFlag = ChartModels.PrimaryFlagTypes.No Then
                        ' Without primary limits, the fifth argument is True for every point.
                        PlotDrawing.AddXbarPoints(_currentIndex, _xbarPoints(_currentIndex).Range, -1.7E+308, -1.7E+308, True, QCPlotData(1).Groups(1),
                                        _xbarPoints(_currentIndex).Rruns, _pointLabels(_currentIndex), _columnNames(_currentIndex))
                    Else
                        ' With primary limits, the flag is True only when the range lies strictly
                        ' outside Rprilimits. For example, with limits 0 to 4, a range of 5 gives
                        ' True and a range of exactly 4 gives False.
                        PlotDrawing.AddXbarPoints(_currentIndex, _xbarPoints(_currentIndex).Range, -1.7E+308, -1.7E+308,
                                        _xbarPoints(_currentIndex).Range > _xbarPoints(_currentIndex).Rprilimits.Upper Or _xbarPoints(_currentIndex).Range < _xbarPoints(_currentIndex).Rprilimits.Lower,
                                        QCPlotData(1).Groups(1),
                                        _xbarPoints(_currentIndex).Rruns, _pointLabels(_currentIndex), _columnNames(_currentIndex))
                    End If
                Else
                    If _chartParams.PrimaryFlag = ChartModels.PrimaryFlagTypes.No Then
                        ' The standard deviation is also tested against Rprilimits, the same
                        ' limits the range branch uses.
                        PlotDrawing.AddXbarPoints(_currentIndex, _xbarPoints(_currentIndex).SD, -1.7E+308, -1.7E+308, True, QCPlotData(1).Groups(1),
                                        _xbarPoints(_currentIndex).Rruns, _pointLabels(_currentIndex), _columnNames(_currentIndex))
                    Else
                        PlotDrawing.AddXbarPoints(_currentIndex, _xbarPoints(_currentIndex).SD, -1.7E+308, -1.7E+308,
                                        _xbarPoints(_currentIndex).SD > _xbarPoints(_currentIndex).Rprilimits.Upper Or _xbarPoints(_currentIndex).SD < _xbarPoints(_currentIndex).Rprilimits.Lower,
                                        QCPlotData(1).Groups(1),
                                        _xbarPoints(_currentIndex).Rruns, _pointLabels(_currentIndex), _columnNames(_currentIndex))
                    End If
                End If

                ' Prepare data for plots
                If (_chartParams.PrimaryFlag <> ChartModels.PrimaryFlagTypes.No) Then
                    ' Slot 4 gets the primary limit band only when primary limits are enabled, and
                    ' slot 5 gets the secondary band only when secondary limits are enabled.
                    PlotDrawing.AddPlotPoint(_currentIndex, _xbarPoints(_currentIndex).Rprilimits.Lower, _xbarPoints(_currentIndex).Rprilimits.Upper, QCPlotData(4).Groups(1))
                End If
                If (_chartParams.SecondaryFlag <> ChartModels.SecondaryFlagTypes.No) Then
                    PlotDrawing.AddPlotPoint(_currentIndex, _xbarPoints(_currentIndex).RSecLimits.Lower, _xbarPoints(_currentIndex).RSecLimits.Upper, QCPlotData(5).Groups(1))
                End If

                ' Sigma zone lines
                lineKind = PlotDrawing.PlotLineKind.Start
                ' Each zone step is the distance from the centre to the primary upper limit
                ' divided by PrimaryMult. For example, centre 2, upper limit 8 and multiplier 3
                ' give a step of 2. The lines for k = 3, 2, 1 then sit at 8/-4, 6/-2 and 4/0
                ' before MathHelper.Max with 0 is applied, and they fill three consecutive slots
                ' starting at PlotLineKind.Start.
                For k = 3 To 1 Step -1
                    If _chartParams.PrimaryMult > 0 Then
                        ' The centre is looked up by the absolute value of Segment, so a negative
                        ' segment number reads the same rcenter entry as its positive form.
                        sigmaStep = (_xbarPoints(_currentIndex).Rprilimits.Upper - _chartParams.rcenter(Math.Abs(_xbarPoints(_currentIndex).Segment))) / _chartParams.PrimaryMult
                    Else
                        ' When PrimaryMult is zero or negative, the step is zero and all three
                        ' zone lines fall on the centre value.
                        sigmaStep = 0
                    End If
                    upperLine = MathHelper.Max(_chartParams.rcenter(Math.Abs(_xbarPoints(_currentIndex).Segment)) + sigmaStep * k, 0)
                    lowerLine = MathHelper.Max(_chartParams.rcenter(Math.Abs(_xbarPoints(_currentIndex).Segment)) + sigmaStep * -k, 0)
                    PlotDrawing.AddPlotPoint(_currentIndex, lowerLine, upperLine, QCPlotData(lineKind).Groups(1))
                    lineKind += 1
                Next k

                PlotDrawing.AddPlotPoint(_currentIndex, _chartParams.rcenter(Math.Abs(_xbarPoints(_currentIndex).Segment)), QCPlotData(2).Groups(1))
            Next
            ' Picks the rows at which the average line is evaluated. For LastNRows with Last = 50
            ' and N = 10, the rows run from 41 to 50. A method not listed here leaves _firstRow
            ' and _lastRow unchanged.
            Select Case _chartParams.CalcRows.Method
                Case ChartModels.CalcRowsTypes.FirstAndLastRow
                    _firstRow = 1
                    _lastRow = _chartParams.obscount
                Case ChartModels.CalcRowsTypes.SpecifiedStartEndRows
                    _firstRow = _chartParams.ChartRows.FirstRow
                    _lastRow = _chartParams.ChartRows.LastRow
                Case ChartModels.CalcRowsTypes.AllRows
                    _firstRow = 1
                    _lastRow = _chartParams.obscount
                Case ChartModels.CalcRowsTypes.LastNRows
                    _firstRow = _chartParams.ChartRows.Last - _chartParams.ChartRows.N + 1
                    _lastRow = _chartParams.ChartRows.Last
                Case ChartModels.CalcRowsTypes.SelectedRowsFromGrid
                    ' For grid selections, the rows come from the first and last plotted points.
                    _firstRow = _xbarPoints(1).Row
                    _lastRow = _xbarPoints(_chartParams.obscount).Row
                Case ChartModels.CalcRowsTypes.SelectedColumnFromGrid
                    _firstRow = _xbarPoints(1).Row
                    _lastRow = _xbarPoints(_chartParams.obscount).Row
            End Select
            ' Average line
            Dim h(2) As Double
            ' The average line is arbar + brbar × row, using the first point's segment at
            ' _firstRow and the last point's segment at _lastRow. For example, arbar 1.0, brbar
            ' 0.1 and row 41 give 5.1.
            h(1) = _chartParams.arbar(Math.Abs(_xbarPoints(1).Segment)) + _chartParams.brbar(Math.Abs(_xbarPoints(1).Segment)) * _firstRow
            h(2) = _chartParams.arbar(Math.Abs(_xbarPoints(_chartParams.obscount).Segment)) + _chartParams.brbar(Math.Abs(_xbarPoints(_chartParams.obscount).Segment)) * _lastRow

            ' The line is drawn between x positions 1 and obscount, even though its heights were
            ' computed from row numbers.
            PlotDrawing.AddPlotPoint(1, h(1), QCPlotData(3).Groups(1))
            PlotDrawing.AddPlotPoint(_chartParams.obscount, h(2), QCPlotData(3).Groups(1))

            'Label Substitutes

            Dim Labels As ScatterPlots.LabelSubstitutesType
            If (_chartParams.RangeChart = ChartModels.RangeChartTypes.No) Then
                Labels.Y = "Group Range" ' y axis title
            Else
                Labels.Y = "Group Standard Deviation" ' y axis title
            End If

            ' A label variable replaces the default x-axis title with the name of the block at
            ' _labelIndex.
            If (_chartParams.LabelVar > 0) Then
                Labels.X = _blockNames(_labelIndex) ' x axis title
            Else
                Labels.X = "Group Number"
            End If
            Labels.T = Labels.Y + " vs "
            Labels.G = "Calculated from the data."  ' footnote string
            Labels.XVarDataType = _chartParams.LabelVarDataType


            ' Plot Red Dot Plot and add text
            PlotDrawing.RenderPlot(PlotDrawing.PlotLineStyles.Empty2, _chartParams.obscount, QCPlotData, Labels, dotlrow, dotlColNo,
                                   _chartNumbers(_chartCount), _labelTexts, _blockTotal, _blockText, _chartFields, _panelForm, 0)

        Catch ex As Exception
            ' The exception is swallowed, so callers learn of a failure only by checking
            ' _errorMessage.
            _errorMessage = "An error occurred while generating the points for the red dot EwmaC chart."
        End Try

    End Sub
#End Region
#Region "Red dot chart of EWMA control chart of group variability"
    ''' <summary>
    ''' Plots each group's EwmaRbar against ErLimits, with the centre line and primary band only.
    ''' Slots 3 and 5 and the zone slots are left as initialised, and the plot is rendered with the
    ''' Secondary line style.
    ''' </summary>
    Private Sub BuildEwmaPlotLines()
        If _chartParams.obscount < 1 Then Exit Sub

        Try
            ' Red Dot EwmaC Chart line and text on the top
            Dim QCPlotData(9) As PlotDrawing.QCPlotLineDataType
            For i = 0 To 9
                QCPlotData(i).Initialize(1)
            Next i
            Dim dotlrow As Integer = 84
            Dim dotlColNo As Integer = 85
            For _currentIndex = 1 To _chartParams.obscount
                If _chartParams.PrimaryFlag = ChartModels.PrimaryFlagTypes.No Then
                    ' As in the first chart, the flag is True for every point when primary limits
                    ' are off. Otherwise it is True only when EwmaRbar is strictly outside
                    ' ErLimits.
                    PlotDrawing.AddXbarPoints(_currentIndex, _xbarPoints(_currentIndex).EwmaRbar, -1.7E+308, -1.7E+308, True, QCPlotData(1).Groups(1),
                                    _xbarPoints(_currentIndex).Rruns, _pointLabels(_currentIndex), _columnNames(_currentIndex))
                Else
                    PlotDrawing.AddXbarPoints(_currentIndex, _xbarPoints(_currentIndex).EwmaRbar, -1.7E+308, -1.7E+308,
                                            _xbarPoints(_currentIndex).EwmaRbar > _xbarPoints(_currentIndex).ErLimits.Upper Or _xbarPoints(_currentIndex).EwmaRbar < _xbarPoints(_currentIndex).ErLimits.Lower,
                                            QCPlotData(1).Groups(1),
                                            _xbarPoints(_currentIndex).Rruns, _pointLabels(_currentIndex), _columnNames(_currentIndex))
                End If
                ' Prepare data for plots
                If (_chartParams.PrimaryFlag <> ChartModels.PrimaryFlagTypes.No) Then
                    ' Here slot 4 holds the EWMA limits (ErLimits) instead of Rprilimits.
                    PlotDrawing.AddPlotPoint(_currentIndex, _xbarPoints(_currentIndex).ErLimits.Lower, _xbarPoints(_currentIndex).ErLimits.Upper, QCPlotData(4).Groups(1))
                End If
                ' The centre line uses the same segment-indexed rcenter as the range chart.
                PlotDrawing.AddPlotPoint(_currentIndex, _chartParams.rcenter(Math.Abs(_xbarPoints(_currentIndex).Segment)), QCPlotData(2).Groups(1))
            Next

            'Label Substitutes

            Dim Labels As ScatterPlots.LabelSubstitutesType
            ' The axis titles follow the same rules as in BuildXbarPlotLines.
            If (_chartParams.RangeChart = ChartModels.RangeChartTypes.No) Then
                Labels.Y = "Group Range" ' y axis title
            Else
                Labels.Y = "Group Standard Deviation" ' y axis title
            End If

            If (_chartParams.LabelVar > 0) Then
                Labels.X = _blockNames(_labelIndex) ' x axis title
            Else
                Labels.X = "Group Number"
            End If
            Labels.T = Labels.Y + " vs "
            Labels.G = "Calculated from the data."  ' footnote string
            Labels.XVarDataType = _chartParams.LabelVarDataType


            ' Plot Red Dot Plot and add text
            PlotDrawing.RenderPlot(PlotDrawing.PlotLineStyles.Secondary, _chartParams.obscount, QCPlotData, Labels, dotlrow, dotlColNo,
                                   _chartNumbers(_chartCount), _labelTexts, _blockTotal, _blockText, _chartFields, _panelForm, 0)

        Catch ex As Exception
            ' The failure message is identical to the first chart's, so _errorMessage does not
            ' show which of the two charts failed.
            _errorMessage = "An error occurred while generating the points for the red dot EwmaC chart."
        End Try

    End Sub

#End Region
End Class
End Namespace
