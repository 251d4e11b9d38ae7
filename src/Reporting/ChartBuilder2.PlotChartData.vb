' Builds control-chart series, one subgroup per column, and passes them to
' DensityPlotTypes.RenderPlot. A single pass over columns 1 to obscount fills the per-column
' series: raw values, subgroup means, limit bands and the center. After that pass, two-point
' series for the fitted line and for the horizontal target and spec values are added once. XBars,
' ChartParams, HeaderNames, FooterNames and the other fields read here must be filled before the
' call. Any exception raised inside the Try becomes ErrorMessage instead of propagating.
Namespace Reporting
    Partial Friend NotInheritable Class ChartBuilder2

        Private Sub PlotChartData()
            Dim i As Integer
            Dim Irow As Integer
            Dim Iset As Integer


            ' With no observations nothing is built or rendered, and ErrorMessage is left as it
            ' was.
            If ChartParams.obscount >= 1 Then
                Dim PlotLineData(0 To 9) As DensityPlotTypes.QCPlotLineDataType
                Dim LowerSpecLine As Integer
                Dim UpperSpecLine As Integer
                Dim LabelSubst As ScatterPlots.LabelSubstitutesType
                Dim LineKind As DensityPlotTypes.PlotLineKind
                Dim UpperValue As Double
                Dim LowerValue As Double

                Dim Temp(0 To 4) As Double

                Try
                    For i = 0 To 9
                        ' Each of the ten series gets one group, and every point added below goes
                        ' into Groups(1).
                        PlotLineData(i).Initialize(1)
                    Next

                    LowerSpecLine = 64
                    UpperSpecLine = 65

                    For Column = 1 To ChartParams.obscount
                        For Iset = 1 To XBars(Column).NumRawData
                            ' Every raw value of the subgroup is plotted at x equal to its column,
                            ' which gives a vertical scatter for each column.
                            DensityPlotTypes.AddPlotPoint(CDbl(Column), XBars(Column).RawData(Iset), PlotLineData(0).Groups(1))
                        Next
                        ' The Boolean argument marks the mean point. Without primary limits every
                        ' mean is passed True. With primary limits only a mean above the upper or
                        ' below the lower primary limit is marked.
                        If ChartParams.PrimaryFlag = 0 Then
                            DensityPlotTypes.AddXbarPoints(CDbl(Column), XBars(Column).xbar, -1.7E+308, -1.7E+308, True, PlotLineData(1).Groups(1), XBars(Column).Xruns, HeaderNames(Column), FooterNames(Column))
                        Else
                            DensityPlotTypes.AddXbarPoints(CDbl(Column), XBars(Column).xbar, -1.7E+308, -1.7E+308, (XBars(Column).xbar > XBars(Column).XPriLimits.Upper) Or (XBars(Column).xbar < XBars(Column).XPriLimits.Lower), PlotLineData(1).Groups(1), XBars(Column).Xruns, HeaderNames(Column), FooterNames(Column))
                        End If
                        ' Primary and secondary limit pairs go into series 4 and 5 only when their
                        ' flags are nonzero, so those series stay empty otherwise.
                        If ChartParams.PrimaryFlag <> 0 Then
                            DensityPlotTypes.AddPlotPoint(CDbl(Column), XBars(Column).XPriLimits.Lower, XBars(Column).XPriLimits.Upper, PlotLineData(4).Groups(1))
                        End If
                        If (ChartParams.SecondaryFlag <> 0) Then
                            DensityPlotTypes.AddPlotPoint(CDbl(Column), XBars(Column).XSecLimits.Lower, XBars(Column).XSecLimits.Upper, PlotLineData(5).Groups(1))
                        End If


                        ' Draws three bands symmetric about the segment's center, outermost first,
                        ' each in its own series starting at PlotLineKind.Start. The step is the
                        ' distance from center to upper primary limit divided by PrimaryMult. For
                        ' example, upper 13, center 10 and PrimaryMult 3 give step 1 and bands
                        ' 7–13, 8–12, 9–11. A PrimaryMult of zero or less collapses every band
                        ' onto the center.
                        LineKind = DensityPlotTypes.PlotLineKind.Start
                        For Irow = 3 To 1 Step -1
                            If ChartParams.PrimaryMult > 0 Then
                                ' Segment is taken as an absolute value, so a negative Segment
                                ' reads the same XCenter entry as its positive counterpart.
                                Temp(0) = (XBars(Column).XPriLimits.Upper - ChartParams.XCenter(System.Math.Abs(XBars(Column).Segment))) / ChartParams.PrimaryMult
                            Else
                                Temp(0) = 0
                            End If
                            UpperValue = ChartParams.XCenter(System.Math.Abs(XBars(Column).Segment)) + Temp(0) * Irow
                            LowerValue = ChartParams.XCenter(System.Math.Abs(XBars(Column).Segment)) + Temp(0) * (-Irow)
                            DensityPlotTypes.AddPlotPoint(CDbl(Column), LowerValue, UpperValue, PlotLineData(LineKind).Groups(1))
                            LineKind = CType(LineKind + 1, DensityPlotTypes.PlotLineKind)
                        Next Irow

                        DensityPlotTypes.AddPlotPoint(Column, ChartParams.XCenter(System.Math.Abs(XBars(Column).Segment)), PlotLineData(2).Groups(1))

                    Next Column

                    ' Chooses the x inputs for the two ends of the fitted line according to
                    ' CalcRows.Method. Methods outside 0 to 5 leave GroupCount and Level
                    ' unchanged.
                    Select Case ChartParams.CalcRows.Method
                        Case 0, 2
                            GroupCount = 1
                            Level = ChartParams.obscount
                        Case 1
                            GroupCount = ChartParams.ChartRows.FirstRow
                            Level = ChartParams.ChartRows.LastRow

                        Case 3
                            GroupCount = ChartParams.ChartRows.Last - ChartParams.ChartRows.N + 1
                            Level = ChartParams.ChartRows.Last
                        Case 4
                            GroupCount = XBars(1).Row
                            Level = XBars(ChartParams.obscount).Row
                        Case 5
                            GroupCount = XBars(1).Row
                            Level = XBars(ChartParams.obscount).Row
                    End Select

                    ' Each end is axbar + bxbar·x, using the coefficients of the first and last
                    ' column's segments, and the ends are plotted at columns 1 and obscount. For
                    ' example, method 3 with Last 20 and N 5 gives x = 16 and 20. With axbar 2 and
                    ' bxbar 0.5 the ends are then 10 and 12.
                    Temp(1) = ChartParams.axbar(System.Math.Abs(XBars(1).Segment)) + ChartParams.bxbar(System.Math.Abs(XBars(1).Segment)) * GroupCount
                    Temp(2) = ChartParams.axbar(System.Math.Abs(XBars(ChartParams.obscount).Segment)) + ChartParams.bxbar(System.Math.Abs(XBars(ChartParams.obscount).Segment)) * Level
                    DensityPlotTypes.AddPlotPoint(1, Temp(1), PlotLineData(3).Groups(1))
                    DensityPlotTypes.AddPlotPoint(CDbl(ChartParams.obscount), Temp(2), PlotLineData(3).Groups(1))

                    'horizontal specs
                    If (ChartParams.TargetFlag <> 0) Then
                        Temp(1) = ChartParams.Target
                    Else
                        Temp(1) = -1.7E+308
                    End If
                    If (ChartParams.LowerSpecFlag <> 0) Then
                        Temp(2) = ChartParams.LowerSpec
                    Else
                        Temp(2) = -1.7E+308
                    End If
                    If (ChartParams.UpperSpecFlag <> 0) Then
                        Temp(3) = ChartParams.UpperSpec
                    Else
                        Temp(3) = -1.7E+308
                    End If

                    ' Target, lower and upper spec go in as one point at each end column, so each
                    ' becomes a horizontal line across the chart. A value whose flag is zero is
                    ' replaced by -1.7E+308, the same value passed for the mean's unused arguments
                    ' above.
                    DensityPlotTypes.AddPlotPoint(1, Temp(1), Temp(2), Temp(3), False, PlotLineData(9).Groups(1), 0, "")

                    DensityPlotTypes.AddPlotPoint(CDbl(ChartParams.obscount), Temp(1), Temp(2), Temp(3), False, PlotLineData(9).Groups(1), 0, "")

                    ' The y label and the title come from the string table. The x label is
                    ' Keys(LabelIndex) when LabelVar is above zero, and a fixed string otherwise.
                    With LabelSubst
                        .Y = StringTable.GetString(987241)
                        If ChartParams.LabelVar > 0 Then
                            .X = Keys(LabelIndex)
                        Else
                            .X = StringTable.GetString(83639)
                        End If

                        .T = .Y + StringTable.GetString(223631)
                        .G = StringTable.GetString(24172)

                        .XVarDataType = ChartParams.LabelVarDataType
                    End With

                    ' All ten series are passed together, with obscount as the number of columns.
                    DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Default2, ChartParams.obscount, PlotLineData, LabelSubst, LowerSpecLine, UpperSpecLine, Ranks(Cursor), Aliases, Checksum, OutputText, Records, Panel, 0)
                Catch ex As System.Exception
                    ' Any failure while building or rendering is reduced to a string-table
                    ' message, and the exception details are discarded.
                    ErrorMessage = StringTable.GetString(987280)
                End Try
            End If
        End Sub

    End Class
End Namespace
