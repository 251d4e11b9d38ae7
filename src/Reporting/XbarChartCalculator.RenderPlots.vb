' RenderPlots writes a note to the notes panel and then walks the chart flags in _parameters in a
' fixed order: X-bar, EWMA of X-bar, moving average, CUSUM, range, EWMA of range, and last the
' histograms. Before each chart it sets Quality, the index used into Faces when that chart is
' drawn. Histograms gather raw values from XbarPoints into 1-based arrays, either pooled or one
' per segment. DrawXbarPlot fills ten plot line series with raw points, subgroup means, limit
' bands, sigma bands, center, trend and spec lines, then passes them all to
' PlotDrawing.RenderPlot. The loop counters _segmentIndex, _rawIndex and _rowIndex are class
' fields shared across these methods.
Option Strict Off
Option Explicit On
Imports PlotDrawing = Reporting.DensityPlotTypes
Namespace Reporting
    Partial Friend NotInheritable Class XbarChartCalculator

        Private Sub RenderPlots()


            ' The note from _messages entry 46 goes into the notes box before any chart is drawn.
            NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(46))

            'begin the plots

            If _parameters.ShowXBARplot <> 0 Then
                ' The line charts use face 1 and the histogram uses face 2.
                Quality = 1
                DrawXbarPlot()
            End If

            If _parameters.ShowEwmaXbar <> 0 Then
                Quality = 1
                BuildEwmaChart()
            End If

            If _parameters.ShowMA <> 0 Then
                Quality = 1
                BuildMovingAverageChart()
            End If

            If _parameters.showCusum <> 0 Then
                Quality = 1
                PlotCusumChart()
            End If

            If _parameters.ShowRplot <> 0 Then
                Quality = 1
                DrawRangeChart()
            End If

            If _parameters.ShowEwmaR <> 0 Then
                Quality = 1
                DrawEwmaChart()
            End If

            If _parameters.ShowHistogram <> 0 Then
                Quality = 2

                ' A NumSegments of 0 or 1 gives one pooled histogram; any larger count gives one
                ' histogram per segment.
                Select Case _parameters.CalcRows.NumSegments

                    Case 0, 1
                        ' The capacity is NumVars times obscount. Because q is incremented before
                        ' each store, index 0 stays unused and values sit at 1 to q.
                        Dim yy(_parameters.NumVars * _parameters.obscount) As Double
                        Dim q As Integer = 0

                        For _segmentIndex = 1 To _parameters.obscount

                            ' Observations whose Segment is zero or negative are left out of the
                            ' pooled histogram.
                            If XbarPoints(_segmentIndex).Segment > 0 Then

                                For _rawIndex = 1 To XbarPoints(_segmentIndex).NumRawData

                                    q = q + 1
                                    yy(q) = XbarPoints(_segmentIndex).RawData(_rawIndex)

                                Next
                            End If
                        Next

                        ' Trimming to q makes the array length match the count passed with it.
                        ' With nothing collected, q is 0 and only the unused element 0 remains.
                        ReDim Preserve yy(q)

                        Dim Options As String = ""

                        ' The count q and the array yy travel together. The two leading values
                        ' come from result rows 20 and 21.
                        PlotRenderer.CreateHistogram(Options, _resultRows(20).Values(0), _resultRows(21).Values(0), _resultRows(20).ItemIndex, Faces(Quality), Keys, q, yy, "Variable Value", "", _panel)

                    Case Else


                        ' Segment numbers run from 1 and must match Segment exactly, so
                        ' negative-segment points are left out here as well.
                        For _rowIndex = 1 To _parameters.CalcRows.NumSegments

                            Dim yy(_parameters.NumVars * _parameters.obscount) As Double

                            If _parameters.InputType = 1 Then
                                ' InputType 1 takes precedence over StageType. For example, rFirst
                                ' 1 and RLast 25 give ", Range 1 to 25" followed by Title.
                                Description = ", Range " & CStr(_parameters.CalcRows.rFirst(_rowIndex)) & " to " & CStr(_parameters.CalcRows.RLast(_rowIndex)) & Title

                            ElseIf _parameters.StageType = 1 Then
                                Description = Title & ", Stage " & CStr(_rowIndex)
                            Else
                                Description = Title
                            End If

                            Dim q As Integer = 0

                            For _segmentIndex = 1 To _parameters.obscount

                                If XbarPoints(_segmentIndex).Segment = _rowIndex Then

                                    For _rawIndex = 1 To XbarPoints(_segmentIndex).NumRawData

                                        q = q + 1
                                        yy(q) = XbarPoints(_segmentIndex).RawData(_rawIndex)

                                    Next
                                End If
                            Next

                            ReDim Preserve yy(q)

                            Dim Options As String = ""

                            ' Description is appended to the axis label so each segment's
                            ' histogram can be told apart.
                            PlotRenderer.CreateHistogram(Options, _resultRows(20).Values(0), _resultRows(21).Values(0), _resultRows(20).ItemIndex, Faces(Quality), Keys, q, yy, "Variable Value" & Description, "", _panel)

                        Next

                End Select

            End If


        End Sub

        Private Sub DrawXbarPlot()

            ' Returning here also protects the later reads of XbarPoints(1) and
            ' XbarPoints(obscount).
            If _parameters.obscount < 1 Then Exit Sub

            Dim tup As Double
            Dim tlo As Double

            Try

                ' The series slots are used as follows: 0 for raw values, 1 for means, 2 for
                ' center, 3 for trend, 4 and 5 for primary and secondary limits, and 9 for spec
                ' lines. The sigma bands fill consecutive slots from PlotLineKind.Start.
                Dim pl(9) As PlotDrawing.QCPlotLineDataType

                For i As Integer = 0 To 9
                    pl(i).Initialize(1)
                Next

                Dim firstStyle As Integer = 64
                Dim secondStyle As Integer = 65

                ''''''''''' populate cht tree structure '''''''

                For _segmentIndex = 1 To _parameters.obscount
                    For j As Integer = 1 To XbarPoints(_segmentIndex).NumRawData
                        ' Every raw value is plotted at its observation's x position, so each
                        ' subgroup appears as a vertical column of points.
                        PlotDrawing.AddPlotPoint(_segmentIndex, XbarPoints(_segmentIndex).RawData(j), pl(0).Groups(1))
                    Next

                    If _parameters.PrimaryFlag = 0 Then
                        ' With PrimaryFlag 0, every mean is passed with the flag True. -1.7E+308
                        ' is the value this code passes where no value applies, as the spec lines
                        ' below also do.
                        PlotDrawing.AddXbarPoints(_segmentIndex, XbarPoints(_segmentIndex).xbar, -1.7E+308, -1.7E+308, True, pl(1).Groups(1), XbarPoints(_segmentIndex).Xruns, Names(_segmentIndex), Units(_segmentIndex))
                    Else
                        ' The flag is True when the mean lies outside the primary limits. For
                        ' example, limits 8 to 12 and a mean of 12.5 give True.
                        PlotDrawing.AddXbarPoints(_segmentIndex, XbarPoints(_segmentIndex).xbar, -1.7E+308, -1.7E+308, ((XbarPoints(_segmentIndex).xbar > XbarPoints(_segmentIndex).XPriLimits.Upper) Or (XbarPoints(_segmentIndex).xbar < XbarPoints(_segmentIndex).XPriLimits.Lower)), pl(1).Groups(1), XbarPoints(_segmentIndex).Xruns, Names(_segmentIndex), Units(_segmentIndex))
                    End If

                    If _parameters.PrimaryFlag <> 0 Then
                        PlotDrawing.AddPlotPoint(_segmentIndex, XbarPoints(_segmentIndex).XPriLimits.Lower, XbarPoints(_segmentIndex).XPriLimits.Upper, pl(4).Groups(1))
                    End If

                    If _parameters.SecondaryFlag <> 0 Then
                        PlotDrawing.AddPlotPoint(_segmentIndex, XbarPoints(_segmentIndex).XSecLimits.Lower, XbarPoints(_segmentIndex).XSecLimits.Upper, pl(5).Groups(1))
                    End If

                    Dim lineKind As PlotDrawing.PlotLineKind = PlotDrawing.PlotLineKind.Start

                    ' diff is one sigma unit, (upper minus center) divided by PrimaryMult. For
                    ' example, center 10, upper 13 and multiplier 3 give diff 1, so the bands are
                    ' 7 to 13, 8 to 12 and 9 to 11. A PrimaryMult of zero or less sets diff to 0,
                    ' and all three bands fall on the center.
                    For nstd As Integer = 3 To 1 Step -1

                        Dim diff As Double

                        If _parameters.PrimaryMult > 0 Then
                            ' Math.Abs lets negative segment numbers use the same center as their
                            ' positive counterpart.
                            diff = (XbarPoints(_segmentIndex).XPriLimits.Upper - _parameters.XCenter(Math.Abs(XbarPoints(_segmentIndex).Segment))) / _parameters.PrimaryMult
                        Else
                            diff = 0
                        End If

                        tup = _parameters.XCenter(Math.Abs(XbarPoints(_segmentIndex).Segment)) + diff * nstd

                        tlo = _parameters.XCenter(Math.Abs(XbarPoints(_segmentIndex).Segment)) + diff * -nstd

                        PlotDrawing.AddPlotPoint(_segmentIndex, tlo, tup, pl(lineKind).Groups(1))

                        ' Each pass moves to the next slot, so the 3, 2 and 1 bands land in three
                        ' adjacent series.
                        lineKind = CType(lineKind + 1, PlotDrawing.PlotLineKind)

                    Next

                    PlotDrawing.AddPlotPoint(_segmentIndex, _parameters.XCenter(Math.Abs(XbarPoints(_segmentIndex).Segment)), pl(2).Groups(1))
                Next

                ''''''''''''''span if no rational subgroups''''

                Dim xcen(2) As Double
                ' The trend line is intercept plus slope times observation number, evaluated at
                ' observation 1 and at obscount. For example, intercept 5, slope 0.1 and 20
                ' observations give 5.1 and 7.0.
                xcen(1) = _parameters.axbar(Math.Abs(XbarPoints(1).Segment)) + _parameters.bxbar(Math.Abs(XbarPoints(1).Segment))
                xcen(2) = _parameters.axbar(Math.Abs(XbarPoints(_parameters.obscount).Segment)) + _parameters.bxbar(Math.Abs(XbarPoints(_parameters.obscount).Segment)) * _parameters.obscount
                PlotDrawing.AddPlotPoint(1, xcen(1), pl(3).Groups(1))
                PlotDrawing.AddPlotPoint(_parameters.obscount, xcen(2), pl(3).Groups(1))

                'add spec lines
                Dim XSpec(3) As Double
                ' A spec value whose flag is off is passed as -1.7E+308.
                XSpec(1) = IIf(_parameters.TargetFlag <> 0, _parameters.Target, -1.7E+308)
                XSpec(2) = IIf(_parameters.LowerSpecFlag <> 0, _parameters.LowerSpec, -1.7E+308)
                XSpec(3) = IIf(_parameters.UpperSpecFlag <> 0, _parameters.UpperSpec, -1.7E+308)

                ' Plotting the spec values at the first and last observations stretches the spec
                ' lines across the whole chart.
                PlotDrawing.AddPlotPoint(1, XSpec(1), XSpec(2), XSpec(3), False, pl(9).Groups(1), 0, "")
                PlotDrawing.AddPlotPoint(_parameters.obscount, XSpec(1), XSpec(2), XSpec(3), False, pl(9).Groups(1), 0, "")

                Dim xopt As ScatterPlots.LabelSubstitutesType
                xopt.Y = "Variable Value"

                ' When a label variable is chosen, its name replaces "Observation" on the x axis.
                If _parameters.LabelVar > 0 Then
                    xopt.X = _labelNames(_labelVarIndex)
                Else
                    xopt.X = "Observation"
                End If

                xopt.T = xopt.Y & " (X-bar Plot)"
                xopt.G = "X-bar Charts"
                xopt.XVarDataType = _parameters.LabelVarDataType

                Dim lineStyle As DensityPlotTypes.PlotLineStyles = DensityPlotTypes.PlotLineStyles.Default2

                ' All ten series are handed over together, including any that received no points.
                PlotDrawing.RenderPlot(lineStyle, _parameters.obscount, pl, xopt, firstStyle, secondStyle, Faces(Quality), Keys, Steps, _chartTitle, _resultRows, _panel, 0)


            Catch ex As Exception
                ' Any exception stops the drawing and leaves _errorMessage as a space and a
                ' carriage return. The exception's own details are not kept.
                _errorMessage = " " & Chr(13)
            End Try

        End Sub

    End Class
End Namespace
