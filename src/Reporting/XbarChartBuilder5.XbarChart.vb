' Builds and renders an X-bar style control chart from the per-point `_xbarData` records, and can
' write the X-bar values back to storage and set the report title. `UpdateNotesAndPlot` appends a
' note and, when the plot is enabled, resets `_sampleCount` and calls `DrawXbarChart`.
' `DrawXbarChart` fills ten plot-line slots, `data(0)` to `data(9)`, with points, a centre line,
' limit bands, sigma-style zones, a trend line and spec limits. It then passes them to
' `DensityPlotTypes.RenderPlot`. The shared fields `_xbarIndex`, `_firstRow` and `_lagCount` are
' set here as side effects, and `_xbarIndex` ends at obscount + 1.
Namespace Reporting
    Partial Friend NotInheritable Class XbarChartBuilder5

#Region " ReportTemplate Code "

        Private Sub UpdateNotesAndPlot()
            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(809633))
            End With
            ' In a single-line If, both colon-separated statements run only when `ShowXBARplot` is
            ' true, so `_sampleCount` is left alone otherwise.
            If _chartParams.ShowXBARplot Then _sampleCount = 1 : DrawXbarChart()

        End Sub

        'This subroutine executes the final chart and plots it.
        Private Sub DrawXbarChart()
            Dim PlotNum As Integer
            Dim Row As Integer
            Dim Iflag As Integer
            Dim delx As Double
            Dim hi As Double
            Dim lo As Double
            Dim Mult As Integer
            Dim lineKind As DensityPlotTypes.PlotLineKind
            Dim TempLimitDouble() As Double
            Dim labelSubstitutes As ScatterPlots.LabelSubstitutesType
            Dim data() As DensityPlotTypes.QCPlotLineDataType

            ' With no observations nothing is drawn and `RenderPlot` is not called.
            If _chartParams.obscount < 1 Then Exit Sub
            Try
                ' Ten slots, indexes 0 to 9, each initialised with one group, so every slot has a
                ' `Groups(1)` that the code below can add to.
                ReDim data(9)
                For PlotNum = 0 To 9
                    data(PlotNum).Initialize(1)
                Next
                ' These two constants go unchanged to `RenderPlot` as its row and flag arguments.
                Row = 44
                Iflag = 45

                ' _xbarIndex is a field used as the loop counter, so after the loop it holds
                ' obscount + 1.
                For _xbarIndex = 1 To _chartParams.obscount
                    ' Slot 1 holds the plotted points: `xbar` when ChartType is 0, otherwise
                    ' `SSTotal`. The third argument is True for every point when PrimaryFlag is 0.
                    ' Otherwise it is True only when the value is strictly outside `XPriLimits`;
                    ' with upper 16, a value of 16 gives False.
                    If _chartParams.ChartType = 0 Then
                        If _chartParams.PrimaryFlag = 0 Then
                            DensityPlotTypes.AddXbarPoints(_xbarIndex, _xbarData(_xbarIndex).xbar, True, data(1).Groups(1), _xbarData(_xbarIndex).Xruns, _labelsA(_xbarIndex), "", _keysB(_xbarIndex))
                        Else
                            DensityPlotTypes.AddXbarPoints(_xbarIndex, _xbarData(_xbarIndex).xbar, _xbarData(_xbarIndex).xbar > _xbarData(_xbarIndex).XPriLimits.Upper Or _xbarData(_xbarIndex).xbar < _xbarData(_xbarIndex).XPriLimits.Lower, data(1).Groups(1), _xbarData(_xbarIndex).Xruns, _labelsA(_xbarIndex), "", _keysB(_xbarIndex))
                        End If
                    Else
                        If _chartParams.PrimaryFlag = 0 Then
                            DensityPlotTypes.AddXbarPoints(_xbarIndex, _xbarData(_xbarIndex).SSTotal, True, data(1).Groups(1), _xbarData(_xbarIndex).Xruns, _labelsA(_xbarIndex), "", _keysB(_xbarIndex))
                        Else
                            DensityPlotTypes.AddXbarPoints(_xbarIndex, _xbarData(_xbarIndex).SSTotal, _xbarData(_xbarIndex).SSTotal > _xbarData(_xbarIndex).XPriLimits.Upper Or _xbarData(_xbarIndex).SSTotal < _xbarData(_xbarIndex).XPriLimits.Lower, data(1).Groups(1), _xbarData(_xbarIndex).Xruns, _labelsA(_xbarIndex), "", _keysB(_xbarIndex))
                        End If
                    End If
                    ' Add the mean line segments.
                    If _chartParams.ChartType = 0 Then
                        DensityPlotTypes.AddPlotPoint(_xbarIndex, _matrixValues(_xbarData(_xbarIndex).Segment, _columnIndex), data(2).Groups(1))
                    Else
                        DensityPlotTypes.AddPlotPoint(_xbarIndex, _xbarData(_xbarIndex).EwmaRbar, data(2).Groups(1))
                    End If
                    ' A nonzero flag is treated as True. Primary limits then go to slot 4 and
                    ' secondary limits to slot 5 as lower/upper pairs.
                    If _chartParams.PrimaryFlag Then DensityPlotTypes.AddPlotPoint(_xbarIndex, _xbarData(_xbarIndex).XPriLimits.Lower, _xbarData(_xbarIndex).XPriLimits.Upper, data(4).Groups(1))
                    If _chartParams.SecondaryFlag Then DensityPlotTypes.AddPlotPoint(_xbarIndex, _xbarData(_xbarIndex).XSecLimits.Lower, _xbarData(_xbarIndex).XSecLimits.Upper, data(5).Groups(1))

                    ' Builds three nested zones in consecutive slots starting at
                    ' `PlotLineKind.Start`, widest first. `delx` is the distance from centre to
                    ' upper primary limit divided by `PrimaryMult`. With centre 10, upper 16 and
                    ' PrimaryMult 3, delx is 2, giving bands 4–16, 6–14 and 8–12.
                    lineKind = DensityPlotTypes.PlotLineKind.Start
                    For Mult = 3 To 1 Step -1
                        If _chartParams.ChartType = 0 Then
                            If _chartParams.PrimaryMult > 0 Then
                                delx = (_xbarData(_xbarIndex).XPriLimits.Upper - _matrixValues(_xbarData(_xbarIndex).Segment, _columnIndex)) / _chartParams.PrimaryMult
                            Else
                                delx = 0
                            End If
                            hi = _matrixValues(_xbarData(_xbarIndex).Segment, _columnIndex) + delx * Mult
                            lo = _matrixValues(_xbarData(_xbarIndex).Segment, _columnIndex) + delx * -Mult
                        Else
                            If _chartParams.PrimaryMult > 0 Then
                                delx = (_xbarData(_xbarIndex).XPriLimits.Upper - _xbarData(_xbarIndex).EwmaRbar) / _chartParams.PrimaryMult
                            Else
                                delx = 0
                            End If
                            hi = _xbarData(_xbarIndex).EwmaRbar + delx * Mult
                            lo = _xbarData(_xbarIndex).EwmaRbar + delx * -Mult
                        End If
                        DensityPlotTypes.AddPlotPoint(_xbarIndex, lo, hi, data(lineKind).Groups(1))
                        lineKind = CType(lineKind + 1, DensityPlotTypes.PlotLineKind)
                    Next
                Next

                ' Chooses the row range for the trend line: the full observation count, configured
                ' first/last rows, the last N rows, or the `Row` values of the first and last
                ' points. For Method 3 with Last 50 and N 20, the range is rows 31 to 50. Any
                ' other Method leaves `_firstRow` and `_lagCount` at their previous values.
                Select Case _chartParams.CalcRows.Method
                    Case 0
                        _firstRow = 1
                        _lagCount = _chartParams.obscount
                    Case 1
                        _firstRow = _chartParams.ChartRows.FirstRow
                        _lagCount = _chartParams.ChartRows.LastRow
                    Case 2
                        _firstRow = 1
                        _lagCount = _chartParams.obscount
                    Case 3
                        _firstRow = _chartParams.ChartRows.Last - _chartParams.ChartRows.N + 1
                        _lagCount = _chartParams.ChartRows.Last
                    Case 4
                        _firstRow = _xbarData(1).Row
                        _lagCount = _xbarData(_chartParams.obscount).Row
                    Case 5
                        _firstRow = _xbarData(1).Row
                        _lagCount = _xbarData(_chartParams.obscount).Row
                End Select

                ' Slot 3 is a straight line a + b·row, with a and b taken per segment (absolute
                ' value of `Segment`) of the first and last points. Only its two ends, at x = 1
                ' and x = obscount, are added; e.g. axbar 5, bxbar 0.1, `_firstRow` 1 gives 5.1.
                TempLimitDouble = New Double(2) {}
                TempLimitDouble(1) = _chartParams.axbar(Math.Abs(_xbarData(1).Segment)) + _chartParams.bxbar(Math.Abs(_xbarData(1).Segment)) * _firstRow
                TempLimitDouble(2) = _chartParams.axbar(Math.Abs(_xbarData(_chartParams.obscount).Segment)) + _chartParams.bxbar(Math.Abs(_xbarData(_chartParams.obscount).Segment)) * _lagCount

                DensityPlotTypes.AddPlotPoint(1, TempLimitDouble(1), data(3).Groups(1))
                DensityPlotTypes.AddPlotPoint(_chartParams.obscount, TempLimitDouble(2), data(3).Groups(1))

                ' Slot 9 holds spec limits as a constant band across the chart. Each side whose
                ' flag is zero gets -1.7E+308, near the most negative Double, in place of a spec
                ' value.
                TempLimitDouble = New Double(2) {}
                TempLimitDouble(1) = If(_chartParams.LowerSpecFlag <> 0, _chartParams.LowerSpec, -1.7E+308)
                TempLimitDouble(2) = If(_chartParams.UpperSpecFlag <> 0, _chartParams.UpperSpec, -1.7E+308)

                DensityPlotTypes.AddPlotPoint(1, TempLimitDouble(1), TempLimitDouble(2), data(9).Groups(1))
                DensityPlotTypes.AddPlotPoint(_chartParams.obscount, TempLimitDouble(1), TempLimitDouble(2), data(9).Groups(1))

                ' Setup the label substitutes for this chart
                Select Case _chartParams.ChartType
                    Case 0
                        labelSubstitutes.M = StringTable.GetString(198185)
                        labelSubstitutes.Y = StringTable.GetString(220365)
                    Case 1
                        labelSubstitutes.M = StringTable.GetString(374161)
                        labelSubstitutes.Y = StringTable.GetString(911284)
                    Case 2
                        labelSubstitutes.M = StringTable.GetString(2586)
                        labelSubstitutes.Y = StringTable.GetString(911305)
                    Case 3
                        labelSubstitutes.M = StringTable.GetString(42260)
                        labelSubstitutes.Y = StringTable.GetString(911320)
                End Select

                labelSubstitutes.T = labelSubstitutes.M & StringTable.GetString(223631)
                ' A positive `LabelVar` takes the x-axis label from `_namesB` at `_flagEight`;
                ' otherwise a fixed string is used.
                If (_chartParams.LabelVar > 0) Then
                    labelSubstitutes.X = _namesB(_flagEight)
                Else
                    labelSubstitutes.X = StringTable.GetString(553675)
                End If
                labelSubstitutes.G = StringTable.GetString(24172)
                labelSubstitutes.XVarDataType = _chartParams.LabelVarDataType

                DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.XbarR, _chartParams.obscount, data, _
                                    labelSubstitutes, Row, Iflag, _
                                    _chartRowLimit, _namesA, _
                                    _labelCount, _labelText, _
                                    _entryArray, _panelForm, 0)
            Catch ex As Exception
                ' Any failure while building or rendering is swallowed here, and only an error
                ' message is recorded for the caller to read.
                _errorMessage = StringTable.GetString(1182276)
            End Try
        End Sub

        Private Sub RefreshXbarValues()
            ' Nothing is written when `_dimensionTwo` is 0.
            If _dimensionTwo = 0 Then Exit Sub

            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(809692))
            End With
            ' Each point's `xbar` is written to storage at that point's own `Row`, using
            ' `_orderArray(1)` = 1 together with `_matrixIndices`. `_storedPoint` is a field used
            ' as the loop counter, so it ends at obscount + 1.
            _orderArray(1) = 1

            For _storedPoint = 1 To _chartParams.obscount
                ' Yielding every 500 points, and once more after the loop, keeps the UI responsive
                ' during long writes.
                If _storedPoint Mod 500 = 0 Then ProgressReporter.DoEvents()
                CellWriter.WriteStorageValue(_xbarData(_storedPoint).xbar, 1, 1, _xbarData(_storedPoint).Row, _orderArray, _matrixIndices)
            Next
            ProgressReporter.DoEvents()
        End Sub

        Private Sub SetReportTitle()
            _heInfo.Ptt.Title = StringTable.GetString(882292)
            ' The subtitle lines are filled only when `ReportSubTitle` compares greater than the
            ' empty string; otherwise `Line1a` and `Line1b` keep whatever they held before.
            If _chartParams.ReportSubTitle > "" Then
                _heInfo.Ptt.Line1a = StringTable.GetString(842272)
                _heInfo.Ptt.Line1b = _chartParams.ReportSubTitle
            End If
        End Sub

#End Region
    End Class
End Namespace
