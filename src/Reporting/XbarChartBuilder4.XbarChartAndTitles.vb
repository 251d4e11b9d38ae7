' Builds the averages (xbar) chart for a QC report. UpdateNotesAndPlot adds a note and, when the
' xbar plot is switched on, calls DrawXbarChart. DrawXbarChart walks XBars from 1 to
' QcParams.obscount and fills several plot-line series: the points, the center line, the limit
' bands and the zones. It then adds a mean line and spec limits and passes everything to
' DensityPlotTypes.RenderPlot. ConvertXbarToDouble writes each xbar back into Matrix at its row,
' and SetReportTitles fills the report title fields.
Namespace Reporting
    Partial Friend NotInheritable Class XbarChartBuilder4

#Region "QC_OneVSrbar"

        Private Sub UpdateNotesAndPlot()
            NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(809633))
            ' On a single-line If, both GridStep = 1 and the DrawXbarChart call run only when
            ' ShowXBARplot is nonzero.
            If QcParams.ShowXBARplot <> 0 Then GridStep = 1 : DrawXbarChart()
        End Sub

        'Purpose: Sets up the plotting of the averages chart
        Private Sub DrawXbarChart()

            ' With no observations nothing is drawn; XBars, Headers and Units are read from index
            ' 1 up to obscount.
            If QcParams.obscount >= 1 Then 'Grab Values from XBars and QcParams and push them into local variables
                Try
                    ' Series slots used below: 1 for points, 2 for the center line, 3 for the mean
                    ' line, 4 and 5 for the primary and secondary limit bands, 9 for spec limits,
                    ' and three consecutive slots from PlotLineKind.Start for the zones.
                    Dim LPD(9) As DensityPlotTypes.QCPlotLineDataType, i As Integer
                    For i = 0 To 9
                        LPD(i).Initialize(1) 'PLT_INIT
                    Next i

                    Dim ColorStart As Integer, ColorEnd As Integer
                    ColorStart = 44 : ColorEnd = 45
                    'loop through rows and for each row put the row values
                    'into the plot series
                    Dim ZoneKind As DensityPlotTypes.PlotLineKind
                    For HoverIndex = 1 To QcParams.obscount
                        ' ChartType 0 plots each xbar; every other chart type plots SSTotal
                        ' instead.
                        If QcParams.ChartType = 0 Then
                            ' Without primary limits, every point is passed True. Otherwise the
                            ' flag is True only outside the limits, so Lower 2, Upper 10 and a
                            ' value of 11 gives True.
                            If QcParams.PrimaryFlag = 0 Then 'DoPrimary
                                Call DensityPlotTypes.AddXbarPoints(CDbl(HoverIndex), XBars(HoverIndex).xbar, True, LPD(1).Groups(1), XBars(HoverIndex).Xruns, Headers(HoverIndex), "", Units(HoverIndex))
                            Else 'DoPrimary
                                Call DensityPlotTypes.AddXbarPoints(CDbl(HoverIndex), XBars(HoverIndex).xbar, (XBars(HoverIndex).xbar > XBars(HoverIndex).XPriLimits.Upper) Or (XBars(HoverIndex).xbar < XBars(HoverIndex).XPriLimits.Lower), LPD(1).Groups(1), XBars(HoverIndex).Xruns, Headers(HoverIndex), "", Units(HoverIndex))
                            End If 'DoPrimary
                        Else
                            If QcParams.PrimaryFlag = 0 Then 'DoPrimary
                                Call DensityPlotTypes.AddXbarPoints(CDbl(HoverIndex), XBars(HoverIndex).SSTotal, True, LPD(1).Groups(1), XBars(HoverIndex).Xruns, Headers(HoverIndex), "", Units(HoverIndex))
                            Else 'DoPrimary
                                Call DensityPlotTypes.AddXbarPoints(CDbl(HoverIndex), XBars(HoverIndex).SSTotal, (XBars(HoverIndex).SSTotal > XBars(HoverIndex).XPriLimits.Upper) Or (XBars(HoverIndex).SSTotal < XBars(HoverIndex).XPriLimits.Lower), LPD(1).Groups(1), XBars(HoverIndex).Xruns, Headers(HoverIndex), "", Units(HoverIndex))
                            End If 'DoPrimary
                        End If
                        If QcParams.ChartType = 0 Then
                            ' The center line comes from WeightGrid for chart type 0 and from
                            ' EwmaRbar otherwise.
                            Call DensityPlotTypes.AddPlotPoint(HoverIndex, WeightGrid(XBars(HoverIndex).Segment, DecimalPlaces), LPD(2).Groups(1))
                        Else
                            Call DensityPlotTypes.AddPlotPoint(CDbl(HoverIndex), XBars(HoverIndex).EwmaRbar, LPD(2).Groups(1))
                        End If
                        If QcParams.PrimaryFlag <> 0 Then
                            Call DensityPlotTypes.AddPlotPoint(CDbl(HoverIndex), XBars(HoverIndex).XPriLimits.Lower, XBars(HoverIndex).XPriLimits.Upper, LPD(4).Groups(1))
                        End If
                        If QcParams.SecondaryFlag <> 0 Then
                            Call DensityPlotTypes.AddPlotPoint(CDbl(HoverIndex), XBars(HoverIndex).XSecLimits.Lower, XBars(HoverIndex).XSecLimits.Upper, LPD(5).Groups(1))
                        End If
                        'Zone C ascending
                        ZoneKind = DensityPlotTypes.PlotLineKind.Start
                        Dim k As Integer, MinVal As Double, MaxVal As Double, Offset As Double
                        ' Offset is one zone width, (Upper − center) / PrimaryMult. Passes k = 3,
                        ' 2, 1 give bands center ± 3, 2 and 1 times Offset in successive ZoneKind
                        ' slots. For example, center 50, Upper 56 and PrimaryMult 3 give Offset 2
                        ' and bands 44–56, 46–54 and 48–52. When PrimaryMult ≤ 0, every band
                        ' collapses onto the center.
                        For k = 3 To 1 Step -1
                            If QcParams.ChartType = 0 Then
                                If QcParams.PrimaryMult > 0 Then Offset = (XBars(HoverIndex).XPriLimits.Upper - WeightGrid(XBars(HoverIndex).Segment, DecimalPlaces)) / QcParams.PrimaryMult Else Offset = 0
                                MaxVal = WeightGrid(XBars(HoverIndex).Segment, DecimalPlaces) + Offset * CDbl(k)
                                MinVal = WeightGrid(XBars(HoverIndex).Segment, DecimalPlaces) + Offset * CDbl(-k)
                            Else
                                If QcParams.PrimaryMult > 0 Then Offset = (XBars(HoverIndex).XPriLimits.Upper - XBars(HoverIndex).EwmaRbar) / QcParams.PrimaryMult Else Offset = 0
                                MaxVal = XBars(HoverIndex).EwmaRbar + Offset * CDbl(k)
                                MinVal = XBars(HoverIndex).EwmaRbar + Offset * CDbl(-k)
                            End If
                            Call DensityPlotTypes.AddPlotPoint(CDbl(HoverIndex), MinVal, MaxVal, LPD(ZoneKind).Groups(1)) 'Plot Zones
                            ZoneKind = CType(ZoneKind + 1, DensityPlotTypes.PlotLineKind)
                        Next k
                        'Zone C ascending
                    Next HoverIndex
                    'Add the mean lines at the End (Don't mess with the Scale)
                    Select Case QcParams.CalcRows.Method
                        ' Cursor and Capacity become the first and last row that the mean line is
                        ' evaluated at. Methods 0 and 2 both use 1 to obscount, and any other
                        ' method keeps their earlier values.
                        Case 0
                            Cursor = 1 : Capacity = QcParams.obscount
                        Case 1 : Cursor = QcParams.ChartRows.FirstRow : Capacity = QcParams.ChartRows.LastRow
                        Case 2 : Cursor = 1 : Capacity = QcParams.obscount
                        Case 3 : Cursor = QcParams.ChartRows.Last - QcParams.ChartRows.N + 1 : Capacity = QcParams.ChartRows.Last
                        Case 4 : Cursor = XBars(1).Row : Capacity = XBars(QcParams.obscount).Row
                        Case 5 : Cursor = XBars(1).Row : Capacity = XBars(QcParams.obscount).Row
                    End Select
                    Dim MeanLine(2) As Double
                    ' Each end is intercept + slope × row, taken from the segment of the first and
                    ' last observation. For example, axbar 10, bxbar 0.5, Cursor 1 gives 10.5, and
                    ' Capacity 20 gives 20.
                    MeanLine(1) = QcParams.axbar(Math.Abs(XBars(1).Segment)) + QcParams.bxbar(Math.Abs(XBars(1).Segment)) * Cursor
                    MeanLine(2) = QcParams.axbar(Math.Abs(XBars(QcParams.obscount).Segment)) + QcParams.bxbar(Math.Abs(XBars(QcParams.obscount).Segment)) * Capacity
                    ' Only two points are added, at x = 1 and x = obscount, so the mean line is a
                    ' straight segment across the chart.
                    Call DensityPlotTypes.AddPlotPoint(1, MeanLine(1), LPD(3).Groups(1)) : Call DensityPlotTypes.AddPlotPoint(CDbl(QcParams.obscount), MeanLine(2), LPD(3).Groups(1))

                    Dim SLimits(2) As Double
                    ' When a spec flag is off, that limit is set to -1.7E+308 rather than the spec
                    ' value.
                    SLimits(1) = If(QcParams.LowerSpecFlag <> 0, QcParams.LowerSpec, -1.7E+308)
                    SLimits(2) = If(QcParams.UpperSpecFlag <> 0, QcParams.UpperSpec, -1.7E+308)
                    Call DensityPlotTypes.AddPlotPoint(1, SLimits(1), SLimits(2), LPD(9).Groups(1)) : Call DensityPlotTypes.AddPlotPoint(CDbl(QcParams.obscount), SLimits(1), SLimits(2), LPD(9).Groups(1))
                    Dim XLabel As ScatterPlots.LabelSubstitutesType       'Set up the X Axis Label to substitute M,Y,T, and G for the current Month,Year,Time, or Group. We will do the same for the Y axis.
                    ' ChartType picks the M and Y label strings; a chart type above 3 leaves them
                    ' unset.
                    Select Case QcParams.ChartType 'These start at 0
                        Case 0 : XLabel.M = StringTable.GetString(198185) : XLabel.Y = StringTable.GetString(220365)
                        Case 1 : XLabel.M = StringTable.GetString(374161) : XLabel.Y = StringTable.GetString(923481)
                        Case 2 : XLabel.M = StringTable.GetString(2586) : XLabel.Y = StringTable.GetString(911305)
                        Case 3 : XLabel.M = StringTable.GetString(42260) : XLabel.Y = StringTable.GetString(911320)
                    End Select
                    XLabel.T = XLabel.M & StringTable.GetString(223631)
                    ' With a label variable set, the X label is taken from Tags(BinCount).
                    If QcParams.LabelVar > 0 Then XLabel.X = Tags(BinCount) Else XLabel.X = StringTable.GetString(553675)
                    XLabel.G = StringTable.GetString(24172)
                    XLabel.XVarDataType = QcParams.LabelVarDataType

                    Call DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.XBar, QcParams.obscount, LPD, XLabel, ColorStart, ColorEnd, IterationCount, Labels, Anchor, Path, Entries, Panel, 0)
                Catch ex As Exception
                    ' Any exception while building or rendering is caught here, and only
                    ' FormatString is set, to a message string.
                    FormatString = StringTable.GetString(1175288)
                End Try
            End If
        End Sub
#End Region

        Private Sub ConvertXbarToDouble()
            ' When PageIndex is 0, nothing is written, not even the note.
            If PageIndex = 0 Then Exit Sub
            NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(809692))
            ' Lookup(1) is set once and the same array is passed to every write.
            Lookup(1) = 1
            For TickCount = 1 To QcParams.obscount
                ' Calls DoEvents every 500 rows; with 1200 rows that is at rows 500 and 1000, plus
                ' the final call after the loop.
                If TickCount Mod 500 = 0 Then ProgressReporter.DoEvents()
                ' Each xbar goes back to its own source row, XBars(TickCount).Row, not to
                ' TickCount.
                CellWriter.WriteStorageValue(XBars(TickCount).xbar, 1, 1, XBars(TickCount).Row, Lookup, Matrix)
            Next TickCount
            ProgressReporter.DoEvents()
        End Sub

        Private Sub SetReportTitles()
            HeSettings.Ptt.Title = StringTable.GetString(882321)
            ' The subtitle lines are set only when ReportSubTitle is non-empty; otherwise Line1a
            ' and Line1b keep their earlier values.
            If QcParams.ReportSubTitle > "" Then
                HeSettings.Ptt.Line1a = StringTable.GetString(842272)
                HeSettings.Ptt.Line1b = QcParams.ReportSubTitle
            End If
        End Sub

    End Class
End Namespace
