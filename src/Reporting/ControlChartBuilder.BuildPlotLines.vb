' Builds the line set for an X-bar control chart and hands it to DensityPlotTypes.RenderPlot in
' one call. BuildPlotLines reads Parameters and the per-observation XbarTypes entries and fills
' ten plot lines. The per-observation pass adds raw data, the subgroup mean, limit bands, sigma
' bands and the centre. It then adds a fitted trend, the target and spec lines, and axis labels
' before rendering. Any exception sets _errorMessage, and the chart is then not rendered.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder
#Region "   12 Classes New Set Qc Xbar Program"

    Private Sub BuildPlotLines()

        ' With no observations, nothing is built; this also guarantees that XbarTypes(1) and
        ' XbarTypes(obscount) exist for the trend step below.
        If Parameters.obscount < 1 Then Exit Sub
        Const FirstCode As Integer = 64, SecondCode As Integer = 65
        Try
            Dim lines(9) As DensityPlotTypes.QCPlotLineDataType
            Dim lineKind As DensityPlotTypes.PlotLineKind
            ' Each line gets one group, because every point below is added to Groups(1).
            For xx As Integer = 0 To 9
                lines(xx).Initialize(1)
            Next
            Dim sigmaWidth, upperLine As Double
            For _chartIndex = 1 To Parameters.obscount
                For s1 As Integer = 1 To XbarTypes(_chartIndex).NumRawData
                    DensityPlotTypes.AddPlotPoint(_chartIndex, XbarTypes(_chartIndex).RawData(s1), lines(0).Groups(1))
                Next
                ' With no primary limits, the flag passed for every mean is True; otherwise it is
                ' True only when the mean falls outside the primary limits.
                If Parameters.PrimaryFlag = 0 Then
                    DensityPlotTypes.AddXbarPoints(_chartIndex, _
                    XbarTypes(_chartIndex).xbar, -1.7E+308, -1.7E+308, True, lines(1).Groups(1), _
                    XbarTypes(_chartIndex).Xruns, _headerNames(_chartIndex), _
                    _footerNames(_chartIndex))
                Else
                    DensityPlotTypes.AddXbarPoints(_chartIndex, _
                    XbarTypes(_chartIndex).xbar, -1.7E+308, -1.7E+308, (XbarTypes(_chartIndex).xbar > XbarTypes(_chartIndex).XPriLimits.Upper Or XbarTypes(_chartIndex).xbar < XbarTypes(_chartIndex).XPriLimits.Lower), lines(1).Groups(1), _
                    XbarTypes(_chartIndex).Xruns, _headerNames(_chartIndex), _
                    _footerNames(_chartIndex))
                End If
                If Parameters.PrimaryFlag Then
                    DensityPlotTypes.AddPlotPoint(_chartIndex, XbarTypes(_chartIndex).XPriLimits.Lower, XbarTypes(_chartIndex).XPriLimits.Upper, lines(4).Groups(1))
                End If
                If Parameters.SecondaryFlag Then
                    DensityPlotTypes.AddPlotPoint(_chartIndex, XbarTypes(_chartIndex).XSecLimits.Lower, XbarTypes(_chartIndex).XSecLimits.Upper, lines(5).Groups(1))
                End If
                ' Each pass of the loop writes to a different line, starting at the index Start
                ' and moving up one each time, from the widest band to the narrowest.
                lineKind = DensityPlotTypes.PlotLineKind.Start
                For xorg As Integer = 3 To 1 Step -1
                    If Parameters.PrimaryMult > 0 Then
                        ' The distance from the centre to the primary upper limit, divided by
                        ' PrimaryMult, gives one sigma. With an upper limit of 13, a centre of 10
                        ' and a multiplier of 3, sigma is 1, so the bands run 7 to 13, 8 to 12 and
                        ' 9 to 11. A multiplier of zero or less collapses every band onto the
                        ' centre.
                        sigmaWidth = (XbarTypes(_chartIndex).XPriLimits.Upper - Parameters.XCenter(Math.Abs(XbarTypes(_chartIndex).Segment))) / Parameters.PrimaryMult
                    Else
                        sigmaWidth = 0
                    End If
                    upperLine = Parameters.XCenter(Math.Abs(XbarTypes(_chartIndex).Segment)) + sigmaWidth * xorg
                    Dim lowerLine As Double = Parameters.XCenter(Math.Abs(XbarTypes(_chartIndex).Segment)) + sigmaWidth * -xorg
                    DensityPlotTypes.AddPlotPoint(_chartIndex, lowerLine, upperLine, lines(lineKind).Groups(1))
                    lineKind += 1
                Next
                DensityPlotTypes.AddPlotPoint(_chartIndex, Parameters.XCenter(Math.Abs(XbarTypes(_chartIndex).Segment)), lines(2).Groups(1))
            Next

            ' Sets the row span used by the trend line; a Method outside 0 to 5 leaves _firstRow
            ' and _lastRow as they were.
            Select Case Parameters.CalcRows.Method
                Case 0
                    _firstRow = 1 : _lastRow = Parameters.obscount
                Case 1
                    _firstRow = Parameters.ChartRows.FirstRow : _lastRow = Parameters.ChartRows.LastRow
                Case 2
                    _firstRow = 1 : _lastRow = Parameters.obscount
                Case 3
                    ' A Last of 50 and an N of 10 give rows 41 to 50.
                    _firstRow = Parameters.ChartRows.Last - Parameters.ChartRows.N + 1 : _lastRow = Parameters.ChartRows.Last
                Case 4
                    _firstRow = XbarTypes(1).Row : _lastRow = XbarTypes(Parameters.obscount).Row
                Case 5
                    _firstRow = XbarTypes(1).Row : _lastRow = XbarTypes(Parameters.obscount).Row
            End Select
            Dim trendValues(2) As Double
            ' The trend value is axbar plus bxbar times the row, each taken for the segment of the
            ' first or last observation. With axbar 5 and bxbar 0.5, row 1 gives 5.5 and row 20
            ' gives 15.
            trendValues(1) = Parameters.axbar(Math.Abs(XbarTypes(1).Segment)) + Parameters.bxbar(Math.Abs(XbarTypes(1).Segment)) * _firstRow
            trendValues(2) = Parameters.axbar(Math.Abs(XbarTypes(Parameters.obscount).Segment)) + Parameters.bxbar(Math.Abs(XbarTypes(Parameters.obscount).Segment)) * _lastRow
            ' The trend is drawn as a straight segment from x = 1 to x = obscount.
            DensityPlotTypes.AddPlotPoint(1, trendValues(1), lines(3).Groups(1))
            DensityPlotTypes.AddPlotPoint(Parameters.obscount, trendValues(2), lines(3).Groups(1))


            Dim specValues(3) As Double
            ' A flag that is off puts -1.7E+308 in place of that value, the same filler the X-bar
            ' calls pass.
            specValues(1) = If(Parameters.TargetFlag, Parameters.Target, -1.7E+308)
            specValues(2) = If(Parameters.LowerSpecFlag, Parameters.LowerSpec, -1.7E+308)
            specValues(3) = If(Parameters.UpperSpecFlag, Parameters.UpperSpec, -1.7E+308)
            ' Two points with equal values at x = 1 and x = obscount make these level lines across
            ' the whole chart.
            DensityPlotTypes.AddPlotPoint(1, specValues(1), specValues(2), specValues(3), False, lines(9).Groups(1), 0, "")
            DensityPlotTypes.AddPlotPoint(CDbl(Parameters.obscount), specValues(1), specValues(2), specValues(3), False, lines(9).Groups(1), 0, "")

            Dim labels As New ScatterPlots.LabelSubstitutesType
            labels.Y = StringTable.GetString(987241)
            ' A label variable above zero takes its axis label from _axisLabels; otherwise the X
            ' label comes from the string table.
            If Parameters.LabelVar > 0 Then labels.X = _axisLabels(_labelVarIndex) Else labels.X = StringTable.GetString(83639)
            labels.T = labels.Y + StringTable.GetString(223631)
            labels.G = StringTable.GetString(24172)
            labels.XVarDataType = Parameters.LabelVarDataType

            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Default2, Parameters.obscount, lines, labels, FirstCode, SecondCode, _labelPositions(_chartWidth), _labelTexts, _outputCount, _description, _annotations, _panel, 0)
        Catch ex As Exception
            _errorMessage = StringTable.GetString(987280)
        End Try

    End Sub
#End Region
End Class
End Namespace
