' Builds three control charts for the Xbar calculator from per-segment statistics already held in
' XbarPoints: an EWMA mean chart, a moving-average mean chart and a CUSUM chart. Each method walks
' segments 1 to obscount and feeds values into a ten-slot array of plot series. It then adds
' reference lines, fills the axis and title labels from the string table, and passes everything to
' DensityPlotTypes.RenderPlot with its own title and footer rows and line style. All three share
' the class field _segmentIndex as their loop variable and report failure only by setting
' _errorMessage. XbarPoints, Names, Units and _parameters must be populated before any of them is
' called.
Namespace Reporting
    Partial Friend NotInheritable Class XbarChartCalculator

#Region "EWMA Mean"
        ''' <summary>
        ''' Fills series 0 with raw observations, series 1 with the EWMA value, series 4 with the
        ''' EWMA limits, series 2 with the center line and series 9 with target and spec references.
        ''' </summary>
        Private Sub BuildEwmaChart()
            ' With no segments the method returns before the Try, so _errorMessage is left
            ' unchanged.
            If _parameters.obscount < 1 Then Exit Sub

            ' define output format
            Dim TitleRow As Integer = 68, FooterRow As Integer = 69

            Dim LS As ScatterPlots.LabelSubstitutesType
            Dim XbarPlt(9) As DensityPlotTypes.QCPlotLineDataType
            Dim i As Integer

            Try 'store statistics
                ' Every series gets one group, so the Groups(1) references below are valid,
                ' including for series that stay empty.
                For i = 0 To 9
                    XbarPlt(i).Initialize(1)
                Next

                ' Because _segmentIndex is a field, after this loop it holds obscount + 1 for any
                ' later reader.
                For _segmentIndex = 1 To _parameters.obscount
                    ' RawData is indexed from 1, and a segment with NumRawData of 0 adds no raw
                    ' points.
                    For i = 1 To XbarPoints(_segmentIndex).NumRawData
                        DensityPlotTypes.AddPlotPoint(_segmentIndex, XbarPoints(_segmentIndex).RawData(i), XbarPlt(0).Groups(1))
                    Next
                    'EWMA Mean
                    If _parameters.PrimaryFlag = 0 Then
                        ' With PrimaryFlag 0 no limits are used, so the flag argument is True for
                        ' every point.
                        DensityPlotTypes.AddXbarPoints(_segmentIndex, XbarPoints(_segmentIndex).Ewmaxbar, -1.7E+308, -1.7E+308, True, XbarPlt(1).Groups(1), XbarPoints(_segmentIndex).Xruns, Names(_segmentIndex), Units(_segmentIndex))
                    Else
                        ' A point is flagged when it lies outside ExLimits, e.g. Ewmaxbar 10.4
                        ' against limits 9.5 to 10.3 gives True.
                        DensityPlotTypes.AddXbarPoints(_segmentIndex, XbarPoints(_segmentIndex).Ewmaxbar, -1.7E+308, -1.7E+308, XbarPoints(_segmentIndex).Ewmaxbar > XbarPoints(_segmentIndex).ExLimits.Upper Or XbarPoints(_segmentIndex).Ewmaxbar < XbarPoints(_segmentIndex).ExLimits.Lower, XbarPlt(1).Groups(1), XbarPoints(_segmentIndex).Xruns, Names(_segmentIndex), Units(_segmentIndex))
                    End If
                    ' The limit band is drawn only when limits are in use.
                    If _parameters.PrimaryFlag <> 0 Then _
                       DensityPlotTypes.AddPlotPoint(_segmentIndex, XbarPoints(_segmentIndex).ExLimits.Lower, XbarPoints(_segmentIndex).ExLimits.Upper, XbarPlt(4).Groups(1))

                    ' The center value is looked up by the segment's Segment number, so segments
                    ' with the same Segment share one center.
                    DensityPlotTypes.AddPlotPoint(_segmentIndex, _parameters.XCenter(XbarPoints(_segmentIndex).Segment), XbarPlt(2).Groups(1))

                Next

                ' Index 0 is unused: 1 holds the target, 2 the lower spec and 3 the upper spec.
                Dim PlotLimits(3) As Double

                ' -1.7E+308 takes the place of any value whose flag is off.
                PlotLimits(1) = If(_parameters.TargetFlag <> 0, _parameters.Target, -1.7E+308)
                PlotLimits(2) = If(_parameters.LowerSpecFlag <> 0, _parameters.LowerSpec, -1.7E+308)
                PlotLimits(3) = If(_parameters.UpperSpecFlag <> 0, _parameters.UpperSpec, -1.7E+308)

                ' Two points at x = 1 and x = obscount stretch each reference line across the
                ' chart, and they coincide when obscount is 1.
                DensityPlotTypes.AddPlotPoint(1, PlotLimits(1), PlotLimits(2), PlotLimits(3), False, XbarPlt(9).Groups(1), 0, "")
                DensityPlotTypes.AddPlotPoint(_parameters.obscount, PlotLimits(1), PlotLimits(2), PlotLimits(3), False, XbarPlt(9).Groups(1), 0, "")

                LS.Y = StringTable.GetString(372723)
                If _parameters.LabelVar > 0 Then
                    ' When a label variable is chosen, its name becomes the X-axis title.
                    LS.X = _labelNames(_labelVarIndex)
                Else
                    LS.X = StringTable.GetString(83639)
                End If
                ' The chart title is the Y label followed by a fixed suffix.
                LS.T = LS.Y & StringTable.GetString(223631)

                LS.G = StringTable.GetString(24172)

                LS.XVarDataType = _parameters.LabelVarDataType

                ' Primary style and rows 68 and 69 set this chart apart from the other two.
                DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Primary, _parameters.obscount, XbarPlt, LS,
                                TitleRow, FooterRow, Faces(Quality), Keys, Steps, _chartTitle, _resultRows, _panel, 0)

            Catch ex As Exception
                ' Any exception ends the build, and only a message is recorded. Nothing is
                ' rethrown.
                _errorMessage = StringTable.GetString(987337)
            End Try
        End Sub
#End Region

#Region "Mean"
        ''' <summary>
        ''' Mirrors BuildEwmaChart step for step, but plots MA against MaLimits and renders with
        ''' Secondary style in rows 72 and 73.
        ''' </summary>
        Private Sub BuildMovingAverageChart()
            If _parameters.obscount < 1 Then Exit Sub

            ' define output format
            Dim TitleRow As Integer = 72, FooterRow As Integer = 73

            Dim LS As ScatterPlots.LabelSubstitutesType
            Dim XbarPlt(9) As DensityPlotTypes.QCPlotLineDataType
            Dim i As Integer

            Try 'store statistics
                For i = 0 To 9
                    XbarPlt(i).Initialize(1)
                Next

                For _segmentIndex = 1 To _parameters.obscount
                    For i = 1 To XbarPoints(_segmentIndex).NumRawData
                        DensityPlotTypes.AddPlotPoint(_segmentIndex, XbarPoints(_segmentIndex).RawData(i), XbarPlt(0).Groups(1))
                    Next
                    'Mean
                    If _parameters.PrimaryFlag = 0 Then
                        DensityPlotTypes.AddXbarPoints(_segmentIndex, XbarPoints(_segmentIndex).MA, -1.7E+308, -1.7E+308, True, XbarPlt(1).Groups(1), XbarPoints(_segmentIndex).Xruns, Names(_segmentIndex), Units(_segmentIndex))
                    Else
                        ' For example, an MA of 4.1 with MaLimits 4.2 to 5.0 is below Lower and is
                        ' flagged.
                        DensityPlotTypes.AddXbarPoints(_segmentIndex, XbarPoints(_segmentIndex).MA, -1.7E+308, -1.7E+308, XbarPoints(_segmentIndex).MA > XbarPoints(_segmentIndex).MaLimits.Upper Or XbarPoints(_segmentIndex).MA < XbarPoints(_segmentIndex).MaLimits.Lower, XbarPlt(1).Groups(1), XbarPoints(_segmentIndex).Xruns, Names(_segmentIndex), Units(_segmentIndex))
                    End If

                    If _parameters.PrimaryFlag <> 0 Then _
                       DensityPlotTypes.AddPlotPoint(_segmentIndex, XbarPoints(_segmentIndex).MaLimits.Lower, XbarPoints(_segmentIndex).MaLimits.Upper, XbarPlt(4).Groups(1))

                    DensityPlotTypes.AddPlotPoint(_segmentIndex, _parameters.XCenter(XbarPoints(_segmentIndex).Segment), XbarPlt(2).Groups(1))

                Next

                Dim PlotLimits(3) As Double

                ' The same sentinel rule applies here: a disabled target or spec becomes
                ' -1.7E+308.
                PlotLimits(1) = If(_parameters.TargetFlag <> 0, _parameters.Target, -1.7E+308)
                PlotLimits(2) = If(_parameters.LowerSpecFlag <> 0, _parameters.LowerSpec, -1.7E+308)
                PlotLimits(3) = If(_parameters.UpperSpecFlag <> 0, _parameters.UpperSpec, -1.7E+308)

                DensityPlotTypes.AddPlotPoint(1, PlotLimits(1), PlotLimits(2), PlotLimits(3), False, XbarPlt(9).Groups(1), 0, "")
                DensityPlotTypes.AddPlotPoint(_parameters.obscount, PlotLimits(1), PlotLimits(2), PlotLimits(3), False, XbarPlt(9).Groups(1), 0, "")

                LS.Y = StringTable.GetString(372927)
                If _parameters.LabelVar > 0 Then
                    LS.X = _labelNames(_labelVarIndex)
                Else
                    LS.X = StringTable.GetString(83639)
                End If
                LS.T = LS.Y & StringTable.GetString(223631)

                LS.G = StringTable.GetString(24172)

                LS.XVarDataType = _parameters.LabelVarDataType

                ' Only the style, the rows and the series values differ from the EWMA rendering.
                DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Secondary, _parameters.obscount, XbarPlt, LS,
                                TitleRow, FooterRow, Faces(Quality), Keys, Steps, _chartTitle, _resultRows, _panel, 0)

            Catch ex As Exception
                ' Uses a different message from the EWMA chart, so the two failures can be told
                ' apart.
                _errorMessage = StringTable.GetString(987404)
            End Try
        End Sub
#End Region

#Region "Cusum"
        ''' <summary>
        ''' Plots no raw data or center line. Series 1 carries both the lower and the upper
        ''' cumulative sums, and series 4 carries the symmetric decision band at plus and minus
        ''' CusumH.
        ''' </summary>
        Private Sub PlotCusumChart()
            If _parameters.obscount < 1 Then Exit Sub

            ' define output format
            Dim TitleRow As Integer = 76, FooterRow As Integer = 77

            Dim LS As ScatterPlots.LabelSubstitutesType
            Dim XbarPlt(9) As DensityPlotTypes.QCPlotLineDataType
            Dim LCusum, UCusum As Boolean
            Dim i As Integer

            Try 'store statistics
                For i = 0 To 9
                    XbarPlt(i).Initialize(1)
                Next
                For _segmentIndex = 1 To _parameters.obscount
                    ' A sum is flagged when it lies beyond CusumH in either direction. With CusumH
                    ' 5, a Lower of -6.2 is flagged, while exactly -5 or 5 is not.
                    LCusum = XbarPoints(_segmentIndex).Cusum.Lower > _parameters.CusumH Or XbarPoints(_segmentIndex).Cusum.Lower < -_parameters.CusumH
                    UCusum = XbarPoints(_segmentIndex).Cusum.Upper > _parameters.CusumH Or XbarPoints(_segmentIndex).Cusum.Upper < -_parameters.CusumH

                    DensityPlotTypes.AddCusumPoints(_segmentIndex, XbarPoints(_segmentIndex).Cusum.Lower, XbarPoints(_segmentIndex).Cusum.Upper, LCusum, UCusum, XbarPlt(1).Groups(1), Names(_segmentIndex), Units(_segmentIndex))

                Next

                ' The band runs from x = 1 to x = obscount, like the reference lines on the other
                ' charts.
                DensityPlotTypes.AddPlotPoint(1, -_parameters.CusumH, _parameters.CusumH, XbarPlt(4).Groups(1))
                DensityPlotTypes.AddPlotPoint(_parameters.obscount, -_parameters.CusumH, _parameters.CusumH, XbarPlt(4).Groups(1))

                ' Sets the band series' Y range to one unit beyond the band on each side, so
                ' CusumH 5 gives -6 to 6.
                XbarPlt(4).Groups(1).YMinMax.Min = -_parameters.CusumH - 1
                XbarPlt(4).Groups(1).YMinMax.Max = +_parameters.CusumH + 1

                LS.Y = StringTable.GetString(880046)
                If _parameters.LabelVar > 0 Then
                    LS.X = _labelNames(_labelVarIndex)
                Else
                    LS.X = StringTable.GetString(83639)
                End If
                LS.T = LS.Y & StringTable.GetString(223631)

                LS.G = StringTable.GetString(24172)

                LS.XVarDataType = _parameters.LabelVarDataType

                ' Tertiary style and rows 76 and 77 identify the CUSUM chart.
                DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Tertiary, _parameters.obscount, XbarPlt, LS,
                                TitleRow, FooterRow, Faces(Quality), Keys, Steps, _chartTitle, _resultRows, _panel, 0)

            Catch ex As Exception
                ' As with the other charts, failure is reported only through _errorMessage.
                _errorMessage = StringTable.GetString(1337156)
            End Try
        End Sub
#End Region
    End Class
End Namespace
