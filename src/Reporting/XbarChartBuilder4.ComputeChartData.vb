' Builds the point and segment data for a ratio-style control chart from table rows.
' ComputeChartData scans the union of the calculation and chart row ranges and turns each usable
' row into a numerator/denominator point. It pools the points by calculation segment into center
' values kept in WeightGrid, derives a spread per segment, and passes each point to
' XbarLimitCalculator2.UpdateControlLimits. Optional trend fitting, first/last row tracking and
' write-back of centers follow. A problem is reported by loading a message into FormatString and
' jumping to Finish, which leaves the later arrays partly filled.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder4

    Private Sub ComputeChartData()
        ' Both row ranges are clipped to RowStop before their bounds are read, so First and Last
        ' below span the union of the two clipped ranges; e.g. calc 10–50 and chart 5–40 give
        ' First 5 and Last 50.
        ControlChartRules.SetRowRange(QcParams.RowStop, QcParams.CalcRows)
        ControlChartRules.SetRowRange(QcParams.RowStop, QcParams.ChartRows)
        QcParams.First = QcParams.CalcRows.First
        QcParams.Last = QcParams.CalcRows.Last
        If QcParams.ChartRows.Last > QcParams.Last Then
            QcParams.Last = QcParams.ChartRows.Last
        End If
        If QcParams.ChartRows.First < QcParams.First Then
            QcParams.First = QcParams.ChartRows.First
        End If
        ' PanelLeft is the calculation segment count and sizes every per-segment array below;
        ' chart-only segments get no center of their own.
        PanelLeft = QcParams.CalcRows.NumSegments
        ' A span of one row or less counts as no data, so a message replaces FormatString and all
        ' remaining work is skipped.
        If QcParams.Last <= QcParams.First Then
            FormatString = StringTable.GetString(923376)
            GoTo Finish
        End If
        ' Per-segment arrays are used from index 1 to PanelLeft; index 0 is allocated but not
        ' filled by this method.
        ReDim QcParams.dsum(PanelLeft)
        ReDim QcParams.nSum(PanelLeft)
        ReDim QcParams.Count(PanelLeft)
        ReDim QcParams.axbar(PanelLeft)
        ReDim QcParams.bxbar(PanelLeft)
        ReDim WeightGrid(PanelLeft, 2)
        ReDim Residuals(PanelLeft)
        ReDim QcParams.pBarLow(PanelLeft)
        ReDim QcParams.pBarUp(PanelLeft)
        ReDim Xs(QcParams.NumVars)
        ' Each low/high pair starts at the opposite extreme before the WidenRange calls below.
        Bias = 1.7E+308
        Weight = -1.7E+308
        Tolerance = Bias
        Ratio = Weight
        Offset = 1.7E+308
        Gain = -1.7E+308
        Dim i As Integer
        With Panel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(798081))
        End With
        ' Under Revision 1, Ordinates is recreated empty here, which is why the fixed center
        ' further down is read from Samples in that case.
        If Revision = 1 Then
            ReDim Ordinates(PanelLeft)
        End If
        ReDim Cells(SampleCount)
        QcParams.obscount = 0
        ' XBars, Headers and Units are sized for the worst case of one point per row up to Last,
        ' and points are stored from index 1 in row order.
        ReDim XBars(QcParams.Last)
        ReDim Headers(QcParams.Last)
        ReDim Units(QcParams.Last)
        For ColumnCount = QcParams.First To QcParams.Last
            ' Yields to the UI every 100 rows so long scans stay responsive.
            If ColumnCount Mod 100 = 0 Then ProgressReporter.DoEvents()
            If FilterEngine.IsRowAllowed(ColumnCount) Then
                IsDirty = RowHasData(ColumnCount)
                If IsDirty Then
                    ' A nonzero RowCount from the read marks the row as unusable; zero keeps it.
                    CellWriter.ReadRecord(ColumnCount, BinCount, Values, Cells, RowCount)
                    If RowCount Then
                        ' A missing label or point-label value is subtracted back out of RowCount,
                        ' so a missing label alone does not drop the row.
                        If QcParams.LabelVar > 0 Then
                            If Values(Span).IsMissing Then
                                RowCount -= 1
                            End If
                        End If
                        If QcParams.PointLabelVar > 0 Then
                            If Values(Index).IsMissing Then
                                RowCount -= 1
                            End If
                        End If
                    End If
                    ' The numerator is read from the Mode field and the denominator from the Flags
                    ' field; each stays 0 when its field index is 0.
                    If RowCount = 0 Then
                        StrokeRatio = 0.0#
                        FillRatio = 0.0#
                        If Mode > 0 Then
                            StrokeRatio = Cells(Mode)
                        End If
                        If Flags > 0 Then
                            FillRatio = Cells(Flags)
                        End If
                        If StrokeRatio < 0.0# Then
                            RowCount = 1
                        End If
                        ' A negative denominator is rejected, and so is a zero one except under
                        ' chart type 2, which replaces the denominator just below.
                        If FillRatio < 0.0# OrElse (FillRatio = 0.0# AndAlso QcParams.ChartType <> 2) Then
                            RowCount = 1
                        End If
                        ' Type 2 uses the count itself as the denominator, or 1 when the count is
                        ' 0, so the ratio stored below is 1 or 0 and never divides by zero.
                        If QcParams.ChartType = 2 Then
                            FillRatio = StrokeRatio
                            If FillRatio = 0.0# Then
                                FillRatio = 1.0#
                            End If
                        End If
                        ' Apart from type 3, a numerator larger than its denominator is rejected,
                        ' keeping ratios between 0 and 1; e.g. 7 of 5 is dropped.
                        If QcParams.ChartType <> 3 AndAlso FillRatio < StrokeRatio Then
                            RowCount = 1
                        End If
                    End If
                    If RowCount = 0 Then
                        QcParams.obscount += 1
                        XBars(QcParams.obscount).Row = ColumnCount
                        XBars(QcParams.obscount).Segment = -1
                        ' Segment ends as the last stage whose first row is at or before this row:
                        ' positive inside that stage, negated past its end, and -1 before every
                        ' stage. With stages 1–20 and 41–60, row 30 gets -1, row 45 gets 2 and row
                        ' 70 gets -2.
                        For Stage = 1 To QcParams.CalcRows.NumSegments
                            If QcParams.CalcRows.rFirst(Stage) <= ColumnCount Then
                                If ColumnCount <= QcParams.CalcRows.RLast(Stage) Then
                                    XBars(QcParams.obscount).Segment = Stage
                                Else
                                    XBars(QcParams.obscount).Segment = -Stage
                                End If
                            End If
                        Next
                        ColorIndex = XBars(QcParams.obscount).Segment
                        ' Each point keeps its ratio, denominator and numerator; the limit and
                        ' plotting steps below pick among these by chart type.
                        XBars(QcParams.obscount).xbar = StrokeRatio / FillRatio
                        XBars(QcParams.obscount).Range = FillRatio
                        XBars(QcParams.obscount).Ewmaxbar = StrokeRatio
                        ' Only points inside a stage feed its pooled sums, so points past a stage
                        ' are charted against it without moving its center.
                        If ColorIndex > 0 Then
                            QcParams.dsum(ColorIndex) += StrokeRatio
                            QcParams.nSum(ColorIndex) += FillRatio
                            QcParams.Count(ColorIndex) += 1
                        End If
                        MathHelper.WidenRange(FillRatio, Bias, Weight)
                        MathHelper.WidenRange(XBars(QcParams.obscount).xbar, Tolerance, Ratio)
                        MathHelper.WidenRange(StrokeRatio, Offset, Gain)
                        ' Headers fall back to the row number when no label field is set or its
                        ' text is empty; Units fall back to an empty string.
                        If QcParams.LabelVar > 0 Then
                            Caption = Cells(QcParams.LabelVar)
                            If Caption > "" Then
                                Headers(QcParams.obscount) = Caption
                            Else
                                Headers(QcParams.obscount) = Format(ColumnCount)
                            End If
                        Else
                            Headers(QcParams.obscount) = Format(ColumnCount)
                        End If
                        If QcParams.PointLabelVar > 0 Then
                            Caption = Cells(QcParams.PointLabelVar)
                            If Caption > "" Then
                                Units(QcParams.obscount) = Caption
                            Else
                                Units(QcParams.obscount) = ""
                            End If
                        Else
                            Units(QcParams.obscount) = ""
                        End If
                    End If
                End If
            End If
        Next
        ProgressReporter.DoEvents()
        ' Only XBars is trimmed to the kept points; Headers and Units keep their full size.
        ReDim Preserve XBars(QcParams.obscount)
        For ColorIndex = 1 To PanelLeft
            ' A segment with no kept points or a non-positive denominator total stops the whole
            ' computation, since its pooled center would divide by zero.
            If QcParams.nSum(ColorIndex) <= 0.0# Or QcParams.Count(ColorIndex) < 1 Then
                FormatString = StringTable.GetString(842168)
                GoTo Finish
            End If
            ' Column 0 holds the fixed center: 0 when none is set, the shared fixedxbar when
            ' StageType is 0, otherwise a per-segment value.
            If QcParams.FixedMeanInt = 0 Then
                WeightGrid(ColorIndex, 0) = 0.0#
            Else
                If QcParams.StageType = 0 Then
                    WeightGrid(ColorIndex, 0) = QcParams.fixedxbar
                Else
                    If Revision = 1 Then
                        WeightGrid(ColorIndex, 0) = Samples(ColorIndex)
                    Else
                        WeightGrid(ColorIndex, 0) = Ordinates(ColorIndex)
                    End If
                End If
            End If
            ' Column 1 is the pooled center; e.g. numerators 3, 4, 5 over denominators 50, 50, 100
            ' give 12/200 = 0.06, and Residuals gets the average denominator of about 66.7. Type 2
            ' instead averages the counts per point.
            If QcParams.ChartType <> 2 Then
                WeightGrid(ColorIndex, 1) = QcParams.dsum(ColorIndex) / QcParams.nSum(ColorIndex)
                WeightGrid(ColorIndex, 2) = WeightGrid(ColorIndex, 1)
                Residuals(ColorIndex) = QcParams.nSum(ColorIndex) / QcParams.Count(ColorIndex)
            Else
                WeightGrid(ColorIndex, 1) = QcParams.dsum(ColorIndex) / QcParams.Count(ColorIndex)
                WeightGrid(ColorIndex, 2) = WeightGrid(ColorIndex, 1)
                Residuals(ColorIndex) = WeightGrid(ColorIndex, 1)
            End If
            ' DecimalPlaces serves here as a WeightGrid column index, not a digit count: 0 picks
            ' the fixed center and 1 the pooled one. Types 0 and 1 accept a fixed value only
            ' strictly between 0 and 1, other types any positive value, so a zero fixed center
            ' falls back to the pooled value.
            Threshold = WeightGrid(ColorIndex, 0)
            If QcParams.ChartType <= 1 Then
                If Threshold > 0.0# And Threshold < 1.0# Then
                    DecimalPlaces = 0
                Else
                    DecimalPlaces = 1
                End If
            Else
                If Threshold > 0.0# Then
                    DecimalPlaces = 0
                Else
                    DecimalPlaces = 1
                End If
            End If
            ' StepValue is the per-unit spread, sqrt(p(1-p)) for types 0 and 1 and sqrt(c)
            ' otherwise; with p = 0.06 it is sqrt(0.0564) ≈ 0.2375.
            If QcParams.ChartType <= 1 Then
                StepValue = System.Math.Sqrt(WeightGrid(ColorIndex, DecimalPlaces) * (1.0# - WeightGrid(ColorIndex, DecimalPlaces)))
            Else
                StepValue = System.Math.Sqrt(WeightGrid(ColorIndex, DecimalPlaces))
            End If
            ' The limit trackers restart for each segment so one segment's extremes do not carry
            ' into the next.
            MaxValue = 1.7E+308
            MinValue = -1.7E+308
            QcParams.pBarLow(ColorIndex) = 1.7E+308
            QcParams.pBarUp(ColorIndex) = -1.7E+308
            For HoverIndex = 1 To QcParams.obscount
                If HoverIndex Mod 100 = 0 Then ProgressReporter.DoEvents()
                ' Matching on the absolute segment includes points that lie past the segment's
                ' end, so they are judged against this segment's center.
                If System.Math.Abs(XBars(HoverIndex).Segment) = ColorIndex Then
                    FillRatio = XBars(HoverIndex).Range
                    StdDeviation = WeightGrid(ColorIndex, DecimalPlaces)
                    ' Each type sets the plotted value in SSTotal and the spread passed on; e.g.
                    ' type 0 with a denominator of 50 gives 0.2375 / sqrt(50) ≈ 0.0336.
                    Select Case QcParams.ChartType
                        Case 0
                            XBars(HoverIndex).SSTotal = XBars(HoverIndex).xbar
                            MeanValue = StepValue / System.Math.Sqrt(FillRatio)
                            XbarLimitCalculator2.UpdateControlLimits(StdDeviation, MeanValue, HoverIndex, ColorIndex, QcParams, XBars, MaxValue, MinValue)
                            XBars(HoverIndex).Rprilimits.Upper = QcParams.UpperSpec
                            XBars(HoverIndex).Rprilimits.Lower = QcParams.LowerSpec
                        Case 1
                            ' Type 1 works in counts rather than ratios, so the center and both
                            ' spec limits are scaled by this point's denominator and the spread
                            ' grows with its square root.
                            StdDeviation *= FillRatio
                            XBars(HoverIndex).SSTotal = XBars(HoverIndex).Ewmaxbar
                            MeanValue = StepValue * System.Math.Sqrt(FillRatio)
                            XbarLimitCalculator2.UpdateControlLimits(StdDeviation, MeanValue, HoverIndex, ColorIndex, QcParams, XBars, MaxValue, MinValue)
                            XBars(HoverIndex).Rprilimits.Upper = QcParams.UpperSpec * FillRatio
                            XBars(HoverIndex).Rprilimits.Lower = QcParams.LowerSpec * FillRatio
                        Case 2
                            XBars(HoverIndex).SSTotal = XBars(HoverIndex).Ewmaxbar
                            MeanValue = StepValue
                            XbarLimitCalculator2.UpdateControlLimits(StdDeviation, MeanValue, HoverIndex, ColorIndex, QcParams, XBars, MaxValue, MinValue)
                            XBars(HoverIndex).Rprilimits.Upper = QcParams.UpperSpec
                            XBars(HoverIndex).Rprilimits.Lower = QcParams.LowerSpec
                        Case 3
                            ' Type 3 plots numerator per denominator, and its spread shrinks with
                            ' the denominator as in type 0 but without the (1-p) factor.
                            XBars(HoverIndex).SSTotal = XBars(HoverIndex).Ewmaxbar / XBars(HoverIndex).Range
                            MeanValue = StepValue / System.Math.Sqrt(FillRatio)
                            XbarLimitCalculator2.UpdateControlLimits(StdDeviation, MeanValue, HoverIndex, ColorIndex, QcParams, XBars, MaxValue, MinValue)
                            XBars(HoverIndex).Rprilimits.Upper = QcParams.UpperSpec
                            XBars(HoverIndex).Rprilimits.Lower = QcParams.LowerSpec
                    End Select
                End If
            Next
            ProgressReporter.DoEvents()
            ' A segment lower bound that ends below zero is floored at 0; kept numerators are
            ' never negative, so plotted values cannot go below it.
            If QcParams.pBarLow(ColorIndex) < 0.0# Then
                QcParams.pBarLow(ColorIndex) = 0.0#
            End If
            If QcParams.showtrend = 1 Then
                ' The trend fit runs per segment over the kept points and is given this segment's
                ' axbar and bxbar slots.
                ControlChartRules.FitSegmentRegression(ColorIndex, QcParams.obscount, 99, QcParams.RangeChart, XBars, QcParams.axbar(ColorIndex), QcParams.bxbar(ColorIndex), Panel)
            End If
        Next
        ' When Slot is set, Ranks and Ties collect the first and last table row of each segment's
        ' points, seeded with Last and 0 so any point narrows them; points past a stage count
        ' toward it.
        If Slot Then
            ReDim Ranks(PanelLeft)
            For ColorIndex = 1 To PanelLeft
                Ranks(ColorIndex) = QcParams.Last
            Next
            ReDim Ties(PanelLeft)
            For HoverIndex = 1 To QcParams.obscount
                ColorIndex = System.Math.Abs(XBars(HoverIndex).Segment)
                If ColorIndex > 0 Then
                    ColumnCount = XBars(HoverIndex).Row
                    If ColumnCount > Ties(ColorIndex) Then
                        Ties(ColorIndex) = ColumnCount
                    End If
                    If ColumnCount < Ranks(ColorIndex) Then
                        Ranks(ColorIndex) = ColumnCount
                    End If
                End If
            Next
        End If
        ' Revision 1 stores each segment's chosen center back, the pooled one when no fixed mean
        ' is set; with StageType 0 every segment writes the same fixedxbar, so the last segment's
        ' value remains.
        If Revision = 1 Then
            For ColorIndex = 1 To PanelLeft
                If QcParams.FixedMeanInt = 0 Then
                    If QcParams.StageType = 0 Then
                        QcParams.fixedxbar = WeightGrid(ColorIndex, 1)
                    Else
                        Ordinates(ColorIndex) = WeightGrid(ColorIndex, 1)
                    End If
                Else
                    If QcParams.StageType = 0 Then
                        QcParams.fixedxbar = WeightGrid(ColorIndex, 0)
                    Else
                        Ordinates(ColorIndex) = WeightGrid(ColorIndex, 0)
                    End If
                End If
            Next
        End If
        ' Revision 2 appends one text piece for each change of segment between consecutive points,
        ' quoting the point index before the change, not the table row; e.g. segments 1, 1, 2, 2,
        ' 3 give indices 2 and 4. With a single segment Path is cleared.
        If Revision = 2 Then
            If PanelLeft > 1 Then
                Dim currentSegment As Integer
                Dim lastRow As Integer
                currentSegment = XBars(1).Segment
                For i = 1 To QcParams.obscount
                    If XBars(i).Segment <> currentSegment Then
                        lastRow = i - 1
                        Path = Path & StringTable.GetString(50054) & lastRow.ToString & StringTable.GetString(920824)
                        currentSegment = XBars(i).Segment
                    End If
                Next i
            Else
                Path = ""
            End If
        End If
Finish:
    End Sub
End Class
End Namespace
