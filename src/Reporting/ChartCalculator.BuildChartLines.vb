' Builds the data for a control chart and hands it to the renderer. For every observation it adds
' raw points, the xbar point, optional primary and secondary limit pairs, three sigma bands and
' the center value, each to its own line in a ten-line array. It then picks the row range from the
' row-calculation method, draws a straight trend line across that range, adds the target and spec
' limits at both ends, sets the axis labels and renders. The observation count must be at least
' one, since Bars(1) and Bars(obscount) are read after the loop.
Namespace Reporting
    Partial Friend NotInheritable Class ChartCalculator

        Private Sub BuildChartLines()

            Dim sigmaStep As Double
            Dim firstCode As Integer
            Dim secondCode As Integer
            Dim labels As ScatterPlots.LabelSubstitutesType
            ' The early return keeps Bars(1) and Bars(obscount) from being read when there are no
            ' observations.
            If Parameters.obscount < 1 Then
                Return
            End If


            ' Indexes run from 0 to 9. Initialize(1) gives each line one group, and every point
            ' below goes into Groups(1).
            Dim plotLines(9) As DensityPlotTypes.QCPlotLineDataType
            Dim lowerLimit As Double
            Dim specValues() As Double
            Dim trendValues() As Double
            Dim upperLimit As Double
            Dim lineKind As DensityPlotTypes.PlotLineKind

            Dim lineIndex As Integer
            Try
                For lineIndex = 0 To 9
                    plotLines(lineIndex).Initialize(1)
                Next

                firstCode = 64
                secondCode = 65
                ' CurrentIndex, and below it SectionIndex and EndRow, are members of the class, so
                ' their last values stay set after this method returns.
                For CurrentIndex = 1 To Parameters.obscount
                    Dim rawIndex As Integer
                    Dim sigmaLevel As Integer
                    For rawIndex = 1 To Bars(CurrentIndex).NumRawData
                        DensityPlotTypes.AddPlotPoint(CurrentIndex, Bars(CurrentIndex).RawData(rawIndex),
                            plotLines(0).Groups(1))
                    Next
                    ' With no primary limits the flag argument is always True. Otherwise it is
                    ' True only when xbar lies outside the primary limits.
                    If Parameters.PrimaryFlag = 0 Then
                        DensityPlotTypes.AddXbarPoints(CurrentIndex, Bars(CurrentIndex).xbar,
                            -1.7E+308, -1.7E+308, True, plotLines(1).Groups(1), Bars(CurrentIndex).Xruns,
                            ColumnHeaders(CurrentIndex), Footers(CurrentIndex))
                    Else
                        DensityPlotTypes.AddXbarPoints(CurrentIndex, Bars(CurrentIndex).xbar,
                            -1.7E+308, -1.7E+308, (Bars(CurrentIndex).xbar >
                            Bars(CurrentIndex).XPriLimits.Upper) Or (Bars(CurrentIndex).xbar <
                            Bars(CurrentIndex).XPriLimits.Lower), plotLines(1).Groups(1), Bars(CurrentIndex).Xruns,
                            ColumnHeaders(CurrentIndex), Footers(CurrentIndex))
                    End If

                    If Parameters.PrimaryFlag <> 0 Then
                        DensityPlotTypes.AddPlotPoint(CurrentIndex,
                            Bars(CurrentIndex).XPriLimits.Lower, Bars(CurrentIndex).XPriLimits.Upper,
                            plotLines(4).Groups(1))
                    End If

                    If Parameters.SecondaryFlag <> 0 Then
                        DensityPlotTypes.AddPlotPoint(CurrentIndex,
                            Bars(CurrentIndex).XSecLimits.Lower, Bars(CurrentIndex).XSecLimits.Upper,
                            plotLines(5).Groups(1))
                    End If
                    ' lineKind starts at the Start member and is incremented once per band, so the
                    ' three bands go to three consecutive lines, widest first.
                    lineKind = DensityPlotTypes.PlotLineKind.Start
                    For sigmaLevel = 3 To 1 Step -1
                        ' The step is one sigma: the distance from the center to the primary upper
                        ' limit, divided by the multiplier. For example, an upper limit of 13, a
                        ' center of 10 and a multiplier of 3 give a step of 1, so the bands are 7
                        ' to 13, 8 to 12 and 9 to 11. A multiplier of zero or less makes the step
                        ' 0, and all bands collapse onto the center.
                        If Parameters.PrimaryMult > 0.0R Then
                            sigmaStep = (Bars(CurrentIndex).XPriLimits.Upper -
                                Parameters.XCenter(Math.Abs(Bars(CurrentIndex).Segment))) / Parameters.PrimaryMult
                        Else
                            sigmaStep = 0.0R
                        End If

                        upperLimit = Parameters.XCenter(Math.Abs(Bars(CurrentIndex).Segment)) + sigmaStep * sigmaLevel
                        lowerLimit = Parameters.XCenter(Math.Abs(Bars(CurrentIndex).Segment)) + sigmaStep * (-sigmaLevel)
                        DensityPlotTypes.AddPlotPoint(CurrentIndex, lowerLimit, upperLimit, plotLines(lineKind).Groups(1))
                        lineKind += 1
                    Next sigmaLevel

                    DensityPlotTypes.AddPlotPoint(CurrentIndex,
                        Parameters.XCenter(Math.Abs(Bars(CurrentIndex).Segment)), plotLines(2).Groups(1))
                Next


                ' Chooses the row range the trend line spans. Methods 0 and 2 give the same range,
                ' as do 4 and 5, and any other value leaves SectionIndex and EndRow as they were.
                Select Case Parameters.CalcRows.Method
                    Case 0
                        SectionIndex = 1
                        EndRow = Parameters.obscount
                    Case 1
                        SectionIndex = Parameters.ChartRows.FirstRow
                        EndRow = Parameters.ChartRows.LastRow
                    Case 2
                        SectionIndex = 1
                        EndRow = Parameters.obscount
                    Case 3
                        SectionIndex = Parameters.ChartRows.Last - Parameters.ChartRows.N + 1
                        EndRow = Parameters.ChartRows.Last
                    Case 4
                        SectionIndex = Bars(1).Row
                        EndRow = Bars(Parameters.obscount).Row
                    Case 5
                        SectionIndex = Bars(1).Row
                        EndRow = Bars(Parameters.obscount).Row
                End Select


                ReDim trendValues(2)
                ' The trend is a + b*row, using the first bar's segment at the start row and the
                ' last bar's segment at the end row. For example, a of 5, b of 0.5 and rows 1 to
                ' 20 give 5.5 and 15. The two values are plotted at x 1 and x obscount, not at the
                ' row numbers.
                trendValues(1) = Parameters.axbar(Math.Abs(Bars(1).Segment)) + Parameters.bxbar(Math.Abs(Bars(1).Segment)) * SectionIndex
                trendValues(2) = Parameters.axbar(Math.Abs(Bars(Parameters.obscount).Segment)) + Parameters.bxbar(Math.Abs(Bars(Parameters.obscount).Segment)) * EndRow
                DensityPlotTypes.AddPlotPoint(1.0R, trendValues(1), plotLines(3).Groups(1))
                DensityPlotTypes.AddPlotPoint(CDbl(Parameters.obscount), trendValues(2), plotLines(3).Groups(1))
                ReDim specValues(3)
                ' Each spec value whose flag is zero is replaced by -1.7E+308. The same three
                ' values are added at the first and last x, so they draw as flat lines.
                specValues(1) = If(Parameters.TargetFlag <> 0, Parameters.Target, -1.7E+308)
                specValues(2) = If(Parameters.LowerSpecFlag <> 0, Parameters.LowerSpec, -1.7E+308)
                specValues(3) = If(Parameters.UpperSpecFlag <> 0, Parameters.UpperSpec, -1.7E+308)
                DensityPlotTypes.AddPlotPoint(1.0R, specValues(1), specValues(2), specValues(3), False, plotLines(9).Groups(1), 0,
                    "")
                DensityPlotTypes.AddPlotPoint(CDbl(Parameters.obscount), specValues(1), specValues(2), specValues(3), False, plotLines(9).Groups(1), 0,
                    "")
                labels.Y = StringTable.GetString(987241)
                ' The X axis label is the label variable's field name when one is set, and
                ' otherwise a fixed string.
                If Parameters.LabelVar > 0 Then
                    labels.X = FieldNames(LabelVarIndex)
                Else
                    labels.X = StringTable.GetString(83639)
                End If

                labels.T = labels.Y + StringTable.GetString(223631)
                labels.G = StringTable.GetString(24172)
                labels.XVarDataType = Parameters.LabelVarDataType
                DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Default2, Parameters.obscount, plotLines, labels,
                    firstCode, secondCode, SegmentRows(GirderCount), ElementLabels, ResultCode, LabelFormat,
                    ResultItems, Panel, 0)

            Catch ex As Exception
                ' Any failure while building or rendering lands here. The partly built lines are
                ' local and are dropped, and only ErrorMessage records the failure.
                ErrorMessage = StringTable.GetString(987280)
            End Try
        End Sub


    End Class
End Namespace
