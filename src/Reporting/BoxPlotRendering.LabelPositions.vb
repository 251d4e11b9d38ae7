Namespace Reporting

Partial Module BoxPlotRendering

#Region "BoxPlot"


    ' Get y-coordinate of each label, etc.
    Public Sub BoxPlotLabs(ByRef d As BoxPlotStructure, ByRef e As Graphics)

        ' Declare local constants
        Dim k1 As Integer = 2
        ' k1 and k2 index the bottom and top entries of the Meta, PD and Legend margin arrays. The
        ' same values 2 and 3 select the bottom and top axes through iBottom and iBottomTitle.
        Dim k2 As Integer = 3

        Dim iLeft As Integer = 0
        Dim iLeftTitle As Integer = 1
        Dim iBottom As Integer = 2
        Dim iBottomTitle As Integer = 3
        ' iRight shares index 1 with iLeftTitle, and iRightTitle shares index 0 with iLeft. So
        ' d.Axis(iRight) and d.Axis(iLeftTitle) are one entry, and d.Axis(iLeft) and
        ' d.Axis(iRightTitle) are another.
        Dim iRight As Integer = 1
        Dim iRightTitle As Integer = 0

        ' Set whether the axis line will be visible
        d.Meta.iAxisActive(iBottom) = d.Axis(iBottom).Line.Active
        ' Index 3 is the top axis and index 1 the right axis here, reached through iBottomTitle
        ' and iLeftTitle.
        d.Meta.iAxisActive(iBottomTitle) = d.Axis(iBottomTitle).Line.Active
        d.Meta.iAxisActive(iLeft) = d.Axis(iLeft).Line.Active
        d.Meta.iAxisActive(iLeftTitle) = d.Axis(iLeftTitle).Line.Active

        ' (1) Process bottom axis and bottom title.

        ' Save plot top.
        d.Meta.iPlot(k1) = d.PD.Margin(k1)

        ' Start location of the bottom axis.
        d.Meta.AxisLoc(k1) = d.PD.Margin(k1)

        ' Get location of bottom title one.
        AxisUtil.BoxTitleLoc(d.Meta.AxisLoc(k1), d.Meta.Title1(k1), e, d.Labs.Title1(k1))

        ' Get location of bottom title two.
        AxisUtil.BoxTitleLoc(d.Meta.AxisLoc(k1), d.Meta.Title2(k1), e, d.Labs.Title2(k1))

        ' (2) Process legend.
        If d.Legend.ShowLegend <> 0 And d.Legend.Inside = 0 Then
            ' The bottom side is stacked from the outer margin toward the data: titles, legend,
            ' axis label, reference, ticks, axis line. Each step adds to AxisLoc(k1), so
            ' reordering these steps moves the elements. Outside legends take room on their own
            ' side: 0-2 and 13-14 below, 3-5 and 15-16 above, 6-8 with 13 and 15 on the left, 9-11
            ' with 14 and 16 on the right. Positions 13 to 16 take room on two sides, and 12 takes
            ' none.
            Select Case d.Legend.Position
                Case 0, 1, 2, 13, 14
                    'Add margin above legend.
                    d.Meta.AxisLoc(k1) += d.Legend.Margin(k1)

                    'Set top of legend.
                    d.Legend.Top = d.Meta.AxisLoc(k1)

                    'Add margin below legend.
                    d.Meta.AxisLoc(k1) += d.Legend.Height + d.Legend.Margin(k2)
            End Select
        End If

        ' Get location of bottom axis label.
        AxisUtil.BoxTitleLoc(d.Meta.AxisLoc(k1), d.Meta.AxisLabelLoc(k1), e, d.Axis(iBottom).Label)

        ' LayType picks which entry of the per-layout Rotation and Margin arrays applies.
        Dim cBottom As Integer = d.Axis(iBottom).Ref.Label.LayType
        If d.Axis(iBottom).Ref.Active Then

            ' Add bottom axis reference line.
            If d.Axis(iBottom).Ref.Label.Rotation(cBottom) = 0 Then
                d.Meta.AxisLoc(k1) += (d.Axis(iBottom).Ref.LabHeight)
            Else
                ' Only a rotated label is projected onto the vertical. At rotation 90 or -90, iR
                ' is 0, so the added space is LabWidth * 1 + LabHeight / 2 * 0 = LabWidth.
                Dim iR As Integer = 90 - Math.Abs(d.Axis(iBottom).Ref.Label.Rotation(cBottom))
                d.Meta.AxisLoc(k1) += (d.Axis(iBottom).Ref.LabWidth * RangeChecker.Cos(iR) + d.Axis(iBottom).Ref.LabHeight / 2 * RangeChecker.Sin(iR))
            End If

            ' Add bottom axis reference margins (above, left)
            d.Meta.AxisLoc(k1) += (d.Axis(iBottom).Ref.Label.MarginAbove(cBottom) + d.Axis(iBottom).Ref.Label.MarginBelow(cBottom))
        End If

        ' Get major tick length.
        Dim iMajorLength As Integer = RangeChecker.LengthRule(d.Axis(iBottom).TickMajor)

        ' Get minor tick length.
        Dim iMinorLength As Integer = RangeChecker.LengthRule(d.Axis(iBottom).TickMinor)

        ' Add length of tick.
        d.Meta.AxisLoc(k1) += MathHelper.Max(iMajorLength, iMinorLength, d.Axis(iBottom).DataTickLength)

        ' Consider the width of the axis line.
        If d.Axis(iBottom).Line.Active Then
            ' Only half the line width is counted on this side of AxisLineLoc.
            d.Meta.AxisLoc(k1) += d.Axis(iBottom).Line.Group(0).Style.Width / 2
        End If

        ' Set loc of the bottom axis.
        d.Meta.AxisLineLoc(k1) = d.Meta.AxisLoc(k1)

        ' Add margin from data to end of axis.
        d.Meta.AxisLoc(k1) += d.Meta.iExtend(k2)

        ' Get bottom of legend.
        cBottom = d.Legend.Label.LayType
        ' This reads AxisLoc(k1) after iExtend was added, so it must stay after the bottom stack
        ' is finished.
        d.Meta.LegendTop = d.Meta.AxisLoc(k1) + d.Legend.Label.MarginAbove(cBottom) + d.Legend.Label.MarginBelow(cBottom)
        d.Meta.LegendTop += AxisDrawer.Points(d.Legend.Label.Font.Size)

        ' Set location of top axis and top axis label.
        d.Meta.AxisLoc(k2) = d.Meta.AxisLoc(k1) + d.PD.DataHeight
        ' From here the top side is built outward from the data in mirror order: extend, axis
        ' line, ticks, reference, label, legend, titles. The top uses iExtend(k1) while the bottom
        ' used iExtend(k2), and the legend shifts further down rely on the same pairing.
        Dim iTop As Integer = d.Meta.AxisLoc(k2)

        ' Extend beyond data by margin below data.
        iTop += d.Meta.iExtend(k1)

        ' Set location of the top axis.
        d.Meta.AxisLineLoc(k2) = iTop

        ' Add width of the top axis line.
        If d.Axis(iBottomTitle).Line.Active Then
            ' iTop is Integer, so the Double half width is rounded to even. With width 1, 10 + 0.5
            ' gives 10, while 11 + 0.5 gives 12.
            iTop += d.Axis(iBottomTitle).Line.Group(0).Style.Width / 2
        End If

        ' Add length of ticks.
        iMajorLength = RangeChecker.LengthRule(d.Axis(iBottomTitle).TickMajor)
        iMinorLength = RangeChecker.LengthRule(d.Axis(iBottomTitle).TickMinor)
        iTop += MathHelper.Max(iMajorLength, iMinorLength, d.Axis(iBottomTitle).DataTickLength)

        If d.Axis(iBottomTitle).Ref.Active Then
            ' Add top axis reference line.
            cBottom = d.Axis(iBottomTitle).Ref.Label.LayType
            If d.Axis(iBottomTitle).Ref.Label.Rotation(cBottom) = 0 Then
                iTop = CInt(iTop + d.Axis(iBottomTitle).Ref.LabHeight)
            Else
                Dim iR As Integer = 90 - Math.Abs(d.Axis(iBottomTitle).Ref.Label.Rotation(cBottom))
                iTop += (d.Axis(iBottomTitle).Ref.LabWidth * RangeChecker.Cos(iR) + d.Axis(iBottomTitle).Ref.LabHeight / 2 * RangeChecker.Sin(iR))
            End If

            ' Add top axis reference margins (above, left)
            iTop += (d.Axis(iBottomTitle).Ref.Label.MarginAbove(cBottom) + d.Axis(iBottomTitle).Ref.Label.MarginBelow(cBottom))
        End If

        ' Get top axis label loc.
        AxisUtil.BoxTitleLoc(iTop, d.Meta.AxisLabelLoc(k2), e, d.Axis(iBottomTitle).Label)

        ' Add legend on top if necessary.
        If d.Legend.ShowLegend <> 0 And d.Legend.Inside = 0 Then
            Select Case d.Legend.Position
                Case 3, 4, 5, 15, 16
                    'Add margin above legend.
                    iTop += d.Legend.Margin(k1)

                    'Set top of legend.
                    d.Legend.Top = iTop

                    'Add margin below legend.
                    iTop += d.Legend.Height + d.Legend.Margin(k2)
            End Select
        End If

        ' Get top title loc for both lines.
        AxisUtil.BoxTitleLoc(iTop, d.Meta.Title1(k2), e, d.Labs.Title1(k2))
        AxisUtil.BoxTitleLoc(iTop, d.Meta.Title2(k2), e, d.Labs.Title2(k2))

        ' Set all the plot rectangularia.
        d.Meta.iPlot(k2) = iTop
        ' Bottom is the far end of the whole layout: the top stack plus the top margin.
        d.Meta.Bottom = iTop + d.PD.Margin(k2)

        ' (4) Process left axis and left title.

        ' Save plot left and set start loc for left axis.
        d.Meta.AxisLoc(iLeft) = d.PD.Margin(iLeft)
        ' iPlot(iLeft) is taken before the titles, legend and label are stacked, so the plot box
        ' starts at the margin.
        d.Meta.iPlot(iLeft) = d.Meta.AxisLoc(iLeft)

        ' Get left title1 loc.
        AxisUtil.BoxTitleLoc(d.Meta.AxisLoc(iLeft), d.Meta.Title1(iLeft), e, d.Labs.Title1(iLeft))

        ' Get left title2 loc.
        AxisUtil.BoxTitleLoc(d.Meta.AxisLoc(iLeft), d.Meta.Title2(iLeft), e, d.Labs.Title2(iLeft))

        ' Add left legend on left if necessary.
        If d.Legend.ShowLegend <> 0 And d.Legend.Inside = 0 Then
            Select Case d.Legend.Position
                Case 6, 7, 8, 13, 15
                    'Add margin to left of legend.
                    d.Meta.AxisLoc(iLeft) += d.Legend.Margin(iLeft)

                    'Set left of legend.
                    d.Legend.Left = d.Meta.AxisLoc(iLeft)

                    'Add margin to right of legend.
                    d.Meta.AxisLoc(iLeft) += d.Legend.Width + d.Legend.Margin(iRight)
            End Select
        End If

        ' Get left axis label loc.
        Dim cLoc As Integer
        ' An empty or inactive label takes no space and leaves AxisLabelLoc(iLeft) as it was.
        If Len(d.Axis(iLeft).Label.Text) > 0 And d.Axis(iLeft).Label.Active Then
            cLoc = d.Axis(iLeft).Label.LayType
            ' A label Rotation of 3 means vertical text, while reference label rotations are
            ' compared with angles such as 90 and 0.
            If d.Axis(iLeft).Label.Rotation(cLoc) = 3 Then
                Dim iHeight, iWidth As Integer
                PlotMath.BoxVerticalTextSize(d.Axis(iLeft).Label, iHeight, iWidth, e)
                d.Meta.AxisLoc(iLeft) += d.Axis(iLeft).Label.MarginAbove(cLoc)
                d.Meta.AxisLabelLoc(iLeft) = d.Meta.AxisLoc(iLeft)
                ' For vertical text, the measured height is the horizontal room the label takes.
                d.Meta.AxisLoc(iLeft) += (iHeight + d.Axis(iLeft).Label.MarginBelow(cLoc))
            Else
                AxisUtil.BoxTitleLoc(d.Meta.AxisLoc(iLeft), d.Meta.AxisLabelLoc(iLeft), e, d.Axis(iLeft).Label)
            End If
        End If

        ' Define a short name for easy reference.
        With d.Axis(iLeft)

            ' Get left reference line.
            Dim cLeft As Integer = d.Axis(iLeft).Ref.Label.LayType
            ' On the vertical axes the angle is used directly, not 90 minus it, because the
            ' horizontal extent is needed. The formula gives LabWidth at 0, matching that branch.
            ' At ±90 it would give only LabHeight / 2, which is why ±90 is handled apart with the
            ' full LabHeight.
            If .Ref.Active Then

                ' Add left axis reference line.
                If .Ref.Label.Rotation(cLeft) = 90 Then
                    d.Meta.AxisLoc(iLeft) += (.Ref.LabHeight)
                ElseIf .Ref.Label.Rotation(cLeft) = -90 Then
                    d.Meta.AxisLoc(iLeft) += (.Ref.LabHeight)
                ElseIf .Ref.Label.Rotation(cLeft) = 0 Then
                    d.Meta.AxisLoc(iLeft) += (.Ref.LabWidth)
                Else
                    Dim iR As Integer = Math.Abs(.Ref.Label.Rotation(cLeft))
                    d.Meta.AxisLoc(iLeft) += .Ref.LabWidth * RangeChecker.Cos(iR) + .Ref.LabHeight / 2 * RangeChecker.Sin(iR)
                End If

                ' Add left axis reference margins (above, left)
                d.Meta.AxisLoc(iLeft) += .Ref.Label.MarginAbove(cLeft) + .Ref.Label.MarginBelow(cLeft)
            End If
        End With

        ' Get major tick length.
        iMajorLength = RangeChecker.LengthRule(d.Axis(iLeft).TickMajor)

        ' Get minor tick length.
        iMinorLength = RangeChecker.LengthRule(d.Axis(iLeft).TickMinor)

        ' Add length of ticks.
        d.Meta.AxisLoc(iLeft) += MathHelper.Max(iMajorLength, iMinorLength, d.Axis(iLeft).DataTickLength)

        ' Consider the width of the axis line.
        If d.Axis(iLeft).Line.Active Then
            d.Meta.AxisLoc(iLeft) += d.Axis(iLeft).Line.Group(0).Style.Width / 2
        End If

        ' Set loc of the left axis.
        d.Meta.AxisLineLoc(iLeft) = d.Meta.AxisLoc(iLeft)

        ' Add margin from data to end of axis.
        d.Meta.AxisLoc(iLeft) += d.Meta.iExtend(iLeft)

        ' Set location of right axis and right axis label.
        d.Meta.AxisLoc(iRight) = d.Meta.AxisLoc(iLeft) + d.PD.DataWidth

        ' Extend beyond data by margin below data.
        Dim iRight1 As Integer
        ' AxisLoc(iRight) is the right data edge, DataWidth past the left data edge. The right
        ' stack grows outward from it (extend, axis line, ticks, reference, label, legend,
        ' titles), mirroring the left side.
        iRight1 = d.Meta.AxisLoc(iRight)
        iRight1 += d.Meta.iExtend(iRight)

        ' Set location of the right axis.
        d.Meta.AxisLineLoc(iRight) = iRight1

        ' Add width of the right axis line.
        iMajorLength = RangeChecker.LengthRule(d.Axis(iRight).TickMajor)
        iMinorLength = RangeChecker.LengthRule(d.Axis(iRight).TickMinor)
        iRight1 += MathHelper.Max(iMajorLength, iMinorLength, d.Axis(iRight).DataTickLength)
        If d.Axis(iRight).Line.Active Then
            iRight1 += d.Axis(iRight).Line.Group(0).Style.Width / 2
        End If

        ' Add right axis reference.
        With d.Axis(iRight)
            Dim cRight As Integer = d.Axis(iRight).Ref.Label.LayType
            If .Ref.Active Then

                ' Add right axis reference line.
                If .Ref.Label.Rotation(cRight) = 90 Then
                    iRight1 = CInt(iRight1 + .Ref.LabHeight)
                ElseIf .Ref.Label.Rotation(cRight) = -90 Then
                    iRight1 = CInt(iRight1 + .Ref.LabHeight)
                ElseIf .Ref.Label.Rotation(cRight) = 0 Then
                    iRight1 = CInt(iRight1 + .Ref.LabWidth)
                Else
                    Dim iR As Integer = Math.Abs(.Ref.Label.Rotation(cRight))
                    iRight1 += (.Ref.LabWidth * RangeChecker.Cos(iR) + .Ref.LabHeight / 2 * RangeChecker.Sin(iR))
                End If

                ' Add right axis reference margins (above, left)
                iRight1 += (.Ref.Label.MarginAbove(cRight) + .Ref.Label.MarginBelow(cRight))
            End If
        End With

        ' Get right axis label loc.
        If Len(d.Axis(iRight).Label.Text) > 0 And d.Axis(iRight).Label.Active Then
            Dim cRight As Integer = d.Axis(iRight).Label.LayType
            If d.Axis(iRight).Label.Rotation(cRight) = 3 Then
                Dim iHeight, iWidth As Integer
                PlotMath.BoxVerticalTextSize(d.Axis(iRight).Label, iHeight, iWidth, e)
                iRight1 += d.Axis(iRight).Label.MarginAbove(cRight)
                d.Meta.AxisLabelLoc(iRight) = iRight1
                iRight1 += (iHeight + d.Axis(iRight).Label.MarginBelow(cRight))
            Else
                AxisUtil.BoxTitleLoc(iRight1, d.Meta.AxisLabelLoc(iRight), e, d.Axis(iRight).Label)
            End If
        End If

        ' Add right legend if necessary.
        If d.Legend.ShowLegend <> 0 And d.Legend.Inside = 0 Then
            Select Case d.Legend.Position
                ' This uses the same margin order as the left legend: Margin(iLeft) before the
                ' legend, Margin(iRight) after it.
                Case 9, 10, 11, 14, 16
                    'Add margin to right of legend.
                    iRight1 += d.Legend.Margin(iLeft)

                    'Set right of legend.
                    d.Legend.Left = iRight1

                    'Add margin to left of legend.
                    iRight1 += d.Legend.Width + d.Legend.Margin(iRight)
            End Select
        End If

        ' Get right title1 loc.
        AxisUtil.BoxTitleLoc(iRight1, d.Meta.Title1(iRight), e, d.Labs.Title1(iRight))

        ' Get right title2 loc.
        AxisUtil.BoxTitleLoc(iRight1, d.Meta.Title2(iRight), e, d.Labs.Title2(iRight))


        ' Get shift of legend centers if necessary.
        If d.Legend.ShowLegend <> 0 Then
            ' Position 12 centres the legend on the data area. Example: data edges 100 and 300
            ' with a height of 50 give Top = 100 + (200 - 50) / 2 = 175. If the legend does not
            ' fit, it aligns with the low edge instead. An odd gap gives a .5 that CInt rounds to
            ' even.
            If d.Legend.Position = 12 Then
                Dim iV As Integer = Math.Abs(d.Meta.AxisLoc(k2) - d.Meta.AxisLoc(k1))
                If iV > d.Legend.Height Then
                    d.Legend.Top = CInt(d.Meta.AxisLoc(k1) + (iV - d.Legend.Height) / 2)
                Else
                    d.Legend.Top = d.Meta.AxisLoc(k1)
                End If

                Dim iH As Integer = Math.Abs(d.Meta.AxisLoc(iLeft) - d.Meta.AxisLoc(iRight))
                If iH > d.Legend.Width Then
                    d.Legend.Left = CInt(d.Meta.AxisLoc(iLeft) + (iH - d.Legend.Width) / 2)
                Else
                    d.Legend.Left = d.Meta.AxisLoc(iLeft)
                End If
            End If
        End If

        ' Look for legend in very special location.
        If d.Legend.ShowLegend Then
            ' For inside legends this sets only the coordinate across the edge, placing the legend
            ' a margin inside the data edge. The next Select sets the coordinate along the edge.
            If d.Legend.Inside = 1 Then
                Select Case d.Legend.Position
                    Case 9, 10, 11
                        d.Legend.Left = d.Meta.AxisLoc(iRight) - d.Legend.Width - d.Legend.Margin(iRight)
                    Case 0, 1, 2
                        d.Legend.Top = d.Meta.AxisLoc(k1) + d.Legend.Margin(k1)
                    Case 6, 7, 8
                        d.Legend.Left = d.Meta.AxisLoc(iLeft) + d.Legend.Margin(iLeft)
                    Case 3, 4, 5
                        d.Legend.Top = d.Meta.AxisLoc(k2) - d.Legend.Height - d.Legend.Margin(k2)
                End Select
            End If

            ' Look for legend adjusted for tick space.
            Select Case d.Legend.Position
                ' Along-edge placement: 6 and 9 align to the low data edge, 7 and 10 are centred,
                ' and 8 and 11 end at the high edge. Likewise 0 and 3 align left, 1 and 4 are
                ' centred, and 2 and 5 end at the right edge. Inside legends keep a margin from
                ' the edge, while 7, 10, 1 and 4 are centred either way.
                Case 6, 9
                    If d.Legend.Inside = 0 Then
                        d.Legend.Top = d.Meta.AxisLoc(k1)
                    Else
                        d.Legend.Top = d.Meta.AxisLoc(k1) + d.Legend.Margin(k1)
                    End If
                Case 7
                    Dim iV As Integer = Math.Abs(d.Meta.AxisLoc(k2) - d.Meta.AxisLoc(k1))
                    If iV > d.Legend.Height Then
                        d.Legend.Top = CInt(d.Meta.AxisLoc(k1) + (iV - d.Legend.Height) / 2)
                    Else
                        d.Legend.Top = d.Meta.AxisLoc(k1)
                    End If
                Case 10
                    Dim iV As Integer = Math.Abs(d.Meta.AxisLoc(k2) - d.Meta.AxisLoc(k1))
                    If iV > d.Legend.Height Then
                        d.Legend.Top = CInt(d.Meta.AxisLoc(k1) + (iV - d.Legend.Height) / 2)
                    Else
                        d.Legend.Top = d.Meta.AxisLoc(k1)
                    End If
                Case 8, 11
                    If d.Legend.Inside = 0 Then
                        Dim iV As Integer = Math.Abs(d.Meta.AxisLoc(k2) - d.Meta.AxisLoc(k1))
                        If iV > d.Legend.Height Then
                            ' AxisLoc(k1) + (iV - Height) equals AxisLoc(k2) - Height when k2 lies
                            ' above k1, so the legend's far side meets the high data edge.
                            d.Legend.Top = d.Meta.AxisLoc(k1) + (iV - d.Legend.Height)
                        Else
                            d.Legend.Top = d.Meta.AxisLoc(k1)
                        End If
                    Else
                        d.Legend.Top = d.Meta.AxisLoc(k2) - d.Legend.Height - d.Legend.Margin(k2)
                    End If
                Case 0, 3
                    If d.Legend.Inside = 0 Then
                        d.Legend.Left = d.Meta.AxisLoc(iLeft)
                    Else
                        d.Legend.Left = d.Meta.AxisLoc(iLeft) + d.Legend.Margin(iLeft)
                    End If
                Case 1, 4
                    Dim iH As Integer = Math.Abs(d.Meta.AxisLoc(iLeft) - d.Meta.AxisLoc(iRight))
                    If iH > d.Legend.Width Then
                        d.Legend.Left = CInt(d.Meta.AxisLoc(iLeft) + (iH - d.Legend.Width) / 2)
                    Else
                        d.Legend.Left = d.Meta.AxisLoc(iLeft)
                    End If
                Case 2, 5
                    If d.Legend.Inside = 0 Then
                        Dim iH As Integer = Math.Abs(d.Meta.AxisLoc(iLeft) - d.Meta.AxisLoc(iRight))
                        If iH > d.Legend.Width Then
                            d.Legend.Left = d.Meta.AxisLoc(iLeft) + (iH - d.Legend.Width)
                        Else
                            d.Legend.Left = d.Meta.AxisLoc(iLeft)
                        End If
                    Else
                        d.Legend.Left = d.Meta.AxisLoc(iRight) - d.Legend.Margin(iRight) - d.Legend.Width
                    End If
            End Select

            ' Adjust legend location for extend space of data.
            Select Case d.Legend.Inside
                ' Each data edge lies iExtend beyond its axis line, so removing iExtend here lines
                ' the legend up with the axis lines. Example for 0 and 3 outside: Left =
                ' AxisLoc(iLeft) = AxisLineLoc(iLeft) + iExtend(iLeft), and subtracting
                ' iExtend(iLeft) leaves AxisLineLoc(iLeft).
                Case 1
                    Select Case d.Legend.Position
                        Case 1
                            d.Legend.Top -= d.Meta.iExtend(k2)
                        Case 4
                            d.Legend.Top += d.Meta.iExtend(k1)
                        Case 10
                            d.Legend.Left += d.Meta.iExtend(iRight)
                        Case 7
                            d.Legend.Left -= d.Meta.iExtend(iLeft)
                        Case 0
                            d.Legend.Left -= d.Meta.iExtend(iLeft)
                            d.Legend.Top -= d.Meta.iExtend(k2)
                        Case 2
                            d.Legend.Top -= d.Meta.iExtend(k2)
                            d.Legend.Left += d.Meta.iExtend(iRight)
                        Case 3
                            d.Legend.Left -= d.Meta.iExtend(iLeft)
                            d.Legend.Top += d.Meta.iExtend(k1)
                        Case 5
                            d.Legend.Top += d.Meta.iExtend(k1)
                            d.Legend.Left += d.Meta.iExtend(iRight)
                    End Select
                Case 0
                    Select Case d.Legend.Position
                        Case 0, 3
                            d.Legend.Left -= d.Meta.iExtend(iLeft)
                        Case 2, 5
                            d.Legend.Left += d.Meta.iExtend(iRight)
                        Case 6, 9
                            d.Legend.Top -= d.Meta.iExtend(k2)
                        Case 8, 11
                            d.Legend.Top += d.Meta.iExtend(k1)
                    End Select
            End Select
        End If

        ' Get vertical position of horizontal left axis label.
        cLoc = d.Axis(iLeft).Label.LayType
        ' This must follow the vertical layout, since it reads the final AxisLoc(k1) and
        ' AxisLoc(k2). HortAlign 0, 1 and 2 centre the label on the low edge, the midpoint and the
        ' high edge, with iWidth as its extent along the axis. Example: edges 100 and 400, iWidth
        ' 60 and HortAlign 1 give 250 - 30 = 220.
        If d.Axis(iLeft).Label.Rotation(cLoc) = 3 Then 'Orientation = vertical.
            Dim iHeight, iWidth As Integer
            PlotMath.BoxVerticalTextSize(d.Axis(iLeft).Label, iHeight, iWidth, e)
            Select Case d.Axis(iLeft).Label.HortAlign(cLoc)
                Case 0
                    d.Axis(iLeft).Label.VertPosition(cLoc) = CInt(d.Meta.AxisLoc(k1) - iWidth / 2)
                Case 1
                    d.Axis(iLeft).Label.VertPosition(cLoc) = CInt((d.Meta.AxisLoc(k1) + d.Meta.AxisLoc(k2)) / 2 - iWidth / 2)
                Case 2
                    d.Axis(iLeft).Label.VertPosition(cLoc) = CInt(d.Meta.AxisLoc(k2) - iWidth / 2)
            End Select
        End If

        ' Get vertical position of horizontal right axis label.
        cLoc = d.Axis(iRight).Label.LayType
        If d.Axis(iRight).Label.Rotation(cLoc) = 3 Then 'Orientation = vertical.
            Dim iHeight, iWidth As Integer
            PlotMath.BoxVerticalTextSize(d.Axis(iRight).Label, iHeight, iWidth, e)
            Select Case d.Axis(iRight).Label.HortAlign(cLoc)
                Case 0
                    d.Axis(iRight).Label.VertPosition(cLoc) = CInt(d.Meta.AxisLoc(k1) - iWidth / 2)
                Case 1
                    d.Axis(iRight).Label.VertPosition(cLoc) = CInt((d.Meta.AxisLoc(k1) + d.Meta.AxisLoc(k2)) / 2 - iWidth / 2)
                Case 2
                    d.Axis(iRight).Label.VertPosition(cLoc) = CInt(d.Meta.AxisLoc(k2) - iWidth / 2)
            End Select
        End If

        ' Set end of this segment.
        d.Meta.RightEdge = iRight1 + d.PD.Margin(iRight)

        ' Save the plot right.
        d.Meta.iPlot(iRight) = iRight1

        ' If legend is defined by user shift it.
        d.Legend.Top -= d.Legend.ShiftV
        ' The user shift comes after all placement so it offsets the computed position. ShiftV is
        ' subtracted from Top while ShiftH is added to Left.
        d.Legend.Left += d.Legend.ShiftH

        ' Set the exact loc of each axis, the foot point for the grid lines.
        With d.Meta
            ' Each AxisExactLoc gets the axis's own line location first and the opposite one
            ' second. Left and right use the iX intercept and slope, bottom and top the iY ones.
            ' d.Axis(iRightTitle) is index 0, the same entry as d.Axis(iLeft).
            .AxisExactLoc(iLeft) = PlotMath.AxisExact(d.Axis(iRightTitle).CrossesAxis,
                                            d.Axis(iRightTitle).ScaleOpposite,
                                            d.Axis(iRightTitle).LogBaseIdOpposite,
                                            .AxisLineLoc(iLeft),
                                            .AxisLineLoc(iRight),
                                            .Intercept(.iX),
                                            .Slope(.iX))

            .AxisExactLoc(iRight) = PlotMath.AxisExact(d.Axis(iLeftTitle).CrossesAxis,
                                            d.Axis(iLeftTitle).ScaleOpposite,
                                            d.Axis(iLeftTitle).LogBaseIdOpposite,
                                            .AxisLineLoc(iRight),
                                            .AxisLineLoc(iLeft),
                                            .Intercept(.iX),
                                            .Slope(.iX))

            .AxisExactLoc(k1) = PlotMath.AxisExact(d.Axis(iBottom).CrossesAxis,
                                            d.Axis(iBottom).ScaleOpposite,
                                            d.Axis(iBottom).LogBaseIdOpposite,
                                            .AxisLineLoc(k1),
                                            .AxisLineLoc(k2),
                                            .Intercept(.iY),
                                            .Slope(.iY))

            .AxisExactLoc(k2) = PlotMath.AxisExact(d.Axis(iBottomTitle).CrossesAxis,
                                            d.Axis(iBottomTitle).ScaleOpposite,
                                            d.Axis(iBottomTitle).LogBaseIdOpposite,
                                            .AxisLineLoc(k2),
                                            .AxisLineLoc(k1),
                                            .Intercept(.iY),
                                            .Slope(.iY))
        End With
    End Sub

    ' Draw the legend with its fill, frame, text and objects.
    Public Sub DrawLegend(ByVal d As BoxPlotStructure, ByRef e As Graphics)

        Dim ll1 As Integer = d.Legend.Left

        ' Check whether the legend is shown.
        If d.Legend.ShowLegend <> 0 Then
            ' The rectangle spans Left to Left + Width and Top to Top + Height. Fill, frame, text
            ' and objects are drawn in that order, so each later part paints over the earlier
            ' ones.
            Dim ll2 As Integer = d.Legend.Left + d.Legend.Width
            Dim ll3 As Integer = d.Legend.Top + d.Legend.Height

            ' Add fill.
            If d.Legend.ShowFill Then Call PlotShapeDrawer.DrawRect(d.Legend.Transparency, d.Legend.Fill, ll1, ll2, d.Legend.Top, ll3, e)

            ' Add frame.
            If d.Legend.ShowFrame Then Call PlotShapeDrawer.BorderFull(d.Legend.Frame, ll1, ll2, d.Legend.Top, ll3, e)

            'Add legend text.
            LegendDrawer.PrintLegend(3, d.Legend, e)

            ' Write any legend objects.
            DrawFormLegend(3, d, e)
        End If
    End Sub

#End Region

End Module

End Namespace
