' Builds three control charts for a run of subgroups: a moving-average chart with raw points, a
' CUSUM chart and a range or standard-deviation chart. Each method follows the same path: it exits
' when there are no subgroups, gives each of ten plot lines one group, and fills them from
' SubgroupRows 1 to QcParams.obscount and from QcParams. It then labels the axes from StringTable
' and hands everything to DensityPlotTypes.RenderPlot with its own statistic number. They share
' CurrentRow, QcParams, SubgroupRows and Names, and any exception is reported only by setting
' Caption.
Namespace Reporting
Partial Friend NotInheritable Class CapabilityCalculator

    Private Sub DrawXbarChart()
        ' SubgroupRows(1) and SubgroupRows(obscount) are read below, so at least one subgroup is
        ' required.
        If QcParams.obscount < 1 Then Exit Sub
        Dim PlotLines(9) As DensityPlotTypes.QCPlotLineDataType
        Dim DataNum, StatNum As Integer, pType As ScatterPlots.LabelSubstitutesType
        Dim TempTarget() As Double, i As Integer
        Try
            For i = 0 To 9
                PlotLines(i).Initialize(1)
            Next i
            ' DataNum is always the statistic number plus one (72 and 73 here), and both go to
            ' RenderPlot together.
            StatNum = 72
            DataNum = StatNum + 1
            ' CurrentRow is not declared in this method, so this loop writes a variable shared
            ' with the rest of the class.
            For CurrentRow = 1 To QcParams.obscount
                Dim j As Integer
                For j = 1 To SubgroupRows(CurrentRow).NumRawData
                    DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).RawData(j), PlotLines(0).Groups(1))
                Next j
                ' With no primary limits, every moving-average point is passed True for its
                ' out-of-limit flag. Otherwise it is flagged only when it lies outside its own
                ' row's MaLimits. The -1.7E+308 arguments fill the limit slots.
                If QcParams.PrimaryFlag = 0 Then
                    DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).MA, -1.7E+308, -1.7E+308, True, PlotLines(1).Groups(1), SubgroupRows(CurrentRow).Xruns, Names(CurrentRow))
                Else
                    DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).MA, -1.7E+308, -1.7E+308, (SubgroupRows(CurrentRow).MA > SubgroupRows(CurrentRow).MaLimits.Upper Or SubgroupRows(CurrentRow).MA < SubgroupRows(CurrentRow).MaLimits.Lower), PlotLines(1).Groups(1), SubgroupRows(CurrentRow).Xruns, Names(CurrentRow))
                End If
                If QcParams.PrimaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).MaLimits.Lower, SubgroupRows(CurrentRow).MaLimits.Upper, PlotLines(4).Groups(1))
                End If
            Next CurrentRow
            ' The center line is a two-point segment from the first to the last subgroup, each end
            ' taking the center of its own row's segment.
            DensityPlotTypes.AddPlotPoint(1, QcParams.XCenter(SubgroupRows(1).Segment), PlotLines(2).Groups(1))
            DensityPlotTypes.AddPlotPoint(QcParams.obscount, QcParams.XCenter(SubgroupRows(QcParams.obscount).Segment), PlotLines(2).Groups(1))

            ReDim TempTarget(3)
            ' A spec or target whose flag is zero is passed as -1.7E+308, the same value used for
            ' unset limits above.
            TempTarget(1) = If(QcParams.TargetFlag <> 0, QcParams.Target, -1.7E+308)
            TempTarget(2) = If(QcParams.LowerSpecFlag <> 0, QcParams.LowerSpec, -1.7E+308)
            TempTarget(3) = If(QcParams.UpperSpecFlag <> 0, QcParams.UpperSpec, -1.7E+308)
            DensityPlotTypes.AddPlotPoint(1, TempTarget(1), TempTarget(2), TempTarget(3), False, PlotLines(9).Groups(1), 0, "")
            DensityPlotTypes.AddPlotPoint(QcParams.obscount, TempTarget(1), TempTarget(2), TempTarget(3), False, PlotLines(9).Groups(1), 0, "")
            pType.Y = StringTable.GetString(1337423)
            If QcParams.LabelVar > 0 Then
                pType.X = Aliases(LabelVarIndex)
            Else
                pType.X = StringTable.GetString(553675)
            End If
            pType.T = pType.Y & StringTable.GetString(223631)
            pType.G = StringTable.GetString(24172)
            pType.XVarDataType = QcParams.LabelVarDataType
            ' Any failure while filling or rendering is caught, and only the caption shows it.
            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.MovingAverage, QcParams.obscount, PlotLines, pType, StatNum, DataNum, ColumnIndices(ColumnIndex), Columns, Batch, LabelText, ChartSeries, Panel, 0)
        Catch ex As Exception
            Caption = StringTable.GetString(1337462)
        End Try
    End Sub

    Private Sub BuildCusumChart()
        If QcParams.obscount < 1 Then Exit Sub
        Dim PlotLines(9) As DensityPlotTypes.QCPlotLineDataType
        Dim DataNum, StatNum As Integer, pType As ScatterPlots.LabelSubstitutesType
        Dim lecusum As Boolean, gecusum As Boolean, i As Integer
        Try
            For i = 0 To 9
                PlotLines(i).Initialize(1)
            Next i
            StatNum = 76
            DataNum = StatNum + 1
            For CurrentRow = 1 To QcParams.obscount
                ' A side is flagged when its sum leaves the band -CusumH to +CusumH in either
                ' direction. Or evaluates both comparisons.
                lecusum = SubgroupRows(CurrentRow).Cusum.Lower > QcParams.CusumH Or SubgroupRows(CurrentRow).Cusum.Lower < -QcParams.CusumH
                gecusum = SubgroupRows(CurrentRow).Cusum.Upper > QcParams.CusumH Or SubgroupRows(CurrentRow).Cusum.Upper < -QcParams.CusumH
                DensityPlotTypes.AddCusumPoint(CurrentRow, SubgroupRows(CurrentRow).Cusum.Lower, SubgroupRows(CurrentRow).Cusum.Upper, lecusum, gecusum, PlotLines(1).Groups(1), Names(CurrentRow))
            Next CurrentRow
            ' The decision limits ±CusumH form one band from the first to the last subgroup.
            DensityPlotTypes.AddPlotPoint(1, -QcParams.CusumH, QcParams.CusumH, PlotLines(4).Groups(1))
            DensityPlotTypes.AddPlotPoint(QcParams.obscount, -QcParams.CusumH, QcParams.CusumH, PlotLines(4).Groups(1))
            ' The y range is padded by one unit past each limit, so with CusumH = 5 the axis spans
            ' -6 to 6.
            PlotLines(4).Groups(1).YMinMax.Min = -QcParams.CusumH - 1
            PlotLines(4).Groups(1).YMinMax.Max = QcParams.CusumH + 1
            pType.Y = StringTable.GetString(880046)
            If QcParams.LabelVar > 0 Then
                pType.X = Aliases(LabelVarIndex)
            Else
                pType.X = StringTable.GetString(553675)
            End If
            pType.T = pType.Y & StringTable.GetString(223631)
            pType.G = StringTable.GetString(24172)
            pType.XVarDataType = QcParams.LabelVarDataType
            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Cusum, QcParams.obscount, PlotLines, pType, StatNum, DataNum, ColumnIndices(ColumnIndex), Columns, Batch, LabelText, ChartSeries, Panel, 0)
        Catch ex As Exception
            Caption = StringTable.GetString(1337156)
        End Try
    End Sub

    Private Sub DrawRangeChart()
        If QcParams.obscount < 1 Then Exit Sub
        Dim PlotLines(9) As DensityPlotTypes.QCPlotLineDataType, TempPlot(1) As Double
        Dim DataNum, StatNum, RangeMult As Integer, r As Double = 0,
         pType As ScatterPlots.LabelSubstitutesType, temp(2) As Double,
         TypeOne As DensityPlotTypes.PlotLineKind, i As Integer
        Try
            For i = 0 To 9
                PlotLines(i).Initialize(1)
            Next i
            StatNum = 80
            DataNum = StatNum + 1
            For CurrentRow = 1 To QcParams.obscount
                ' RangeChart = 0 plots each subgroup's Range, and any other value plots its SD.
                ' Both use Rprilimits and Rruns, so those limits must match whichever statistic is
                ' chosen.
                If QcParams.RangeChart = 0 Then
                    If QcParams.PrimaryFlag = 0 Then
                        DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).Range, -1.7E+308, -1.7E+308, True, PlotLines(1).Groups(1), SubgroupRows(CurrentRow).Rruns, Names(CurrentRow))
                    Else
                        DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).Range, -1.7E+308, -1.7E+308, (SubgroupRows(CurrentRow).Range > SubgroupRows(CurrentRow).Rprilimits.Upper Or SubgroupRows(CurrentRow).Range < SubgroupRows(CurrentRow).Rprilimits.Lower), PlotLines(1).Groups(1), SubgroupRows(CurrentRow).Rruns, Names(CurrentRow))
                    End If
                Else
                    If QcParams.PrimaryFlag = 0 Then
                        DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).SD, -1.7E+308, -1.7E+308, True, PlotLines(1).Groups(1), SubgroupRows(CurrentRow).Rruns, Names(CurrentRow))
                    Else
                        DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).SD, -1.7E+308, -1.7E+308, (SubgroupRows(CurrentRow).SD > SubgroupRows(CurrentRow).Rprilimits.Upper Or SubgroupRows(CurrentRow).SD < SubgroupRows(CurrentRow).Rprilimits.Lower), PlotLines(1).Groups(1), SubgroupRows(CurrentRow).Rruns, Names(CurrentRow))
                    End If
                End If
                If QcParams.PrimaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).Rprilimits.Lower, SubgroupRows(CurrentRow).Rprilimits.Upper, PlotLines(4).Groups(1))
                End If
                If QcParams.SecondaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).RSecLimits.Lower, SubgroupRows(CurrentRow).RSecLimits.Upper, PlotLines(5).Groups(1))
                End If
                ' Three nested bands are added per row, at 3, 2 and 1 times r, into three
                ' consecutive plot lines starting at PlotLineKind.Start.
                TypeOne = DensityPlotTypes.PlotLineKind.Start
                For RangeMult = 3 To 1 Step -1
                    ' r is the width of one multiple: the distance from center to the primary
                    ' upper limit divided by PrimaryMult, or zero if PrimaryMult is not positive.
                    ' For example, center 2, upper 5 and PrimaryMult 3 give r = 1. The bands are
                    ' then 0..5 (the lower end is clamped from -1), 0..4 and 1..3.
                    If QcParams.PrimaryMult > 0 Then r = (SubgroupRows(CurrentRow).Rprilimits.Upper - QcParams.rcenter(SubgroupRows(CurrentRow).Segment)) / QcParams.PrimaryMult Else r = 0
                    ' Both band edges are clamped at zero because a range or SD cannot be
                    ' negative.
                    TempPlot(1) = MathHelper.Max(QcParams.rcenter(SubgroupRows(CurrentRow).Segment) + r * RangeMult, 0)
                    TempPlot(0) = MathHelper.Max(QcParams.rcenter(SubgroupRows(CurrentRow).Segment) + r * (-RangeMult), 0)
                    DensityPlotTypes.AddPlotPoint(CurrentRow, TempPlot(0), TempPlot(1), PlotLines(TypeOne).Groups(1))
                    TypeOne = CType(CInt(TypeOne) + 1, DensityPlotTypes.PlotLineKind)
                Next RangeMult
            Next CurrentRow
            DensityPlotTypes.AddPlotPoint(1, QcParams.rcenter(SubgroupRows(1).Segment), PlotLines(2).Groups(1))
            DensityPlotTypes.AddPlotPoint(QcParams.obscount, QcParams.rcenter(SubgroupRows(QcParams.obscount).Segment), PlotLines(2).Groups(1))

            ' arbar and brbar give a straight line arbar + brbar*x, drawn at x = 1 and at x =
            ' obscount. Each end uses the coefficients of its own row's segment.
            temp(1) = QcParams.arbar(SubgroupRows(1).Segment) + QcParams.brbar(SubgroupRows(1).Segment)
            temp(2) = QcParams.arbar(SubgroupRows(QcParams.obscount).Segment) + QcParams.brbar(SubgroupRows(QcParams.obscount).Segment) * QcParams.obscount
            DensityPlotTypes.AddPlotPoint(1, temp(1), PlotLines(3).Groups(1))
            DensityPlotTypes.AddPlotPoint(QcParams.obscount, temp(2), PlotLines(3).Groups(1))
            If QcParams.RangeChart = 0 Then
                pType.Y = StringTable.GetString(373436)
            Else
                pType.Y = StringTable.GetString(843224)
            End If
            If QcParams.LabelVar > 0 Then
                pType.X = Aliases(LabelVarIndex)
            Else
                pType.X = StringTable.GetString(553675)
            End If
            pType.T = pType.Y & StringTable.GetString(223631)
            pType.G = StringTable.GetString(24172)
            pType.XVarDataType = QcParams.LabelVarDataType
            ' The same label rules as the other charts apply. Only the y label changes with
            ' RangeChart.
            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Empty2, QcParams.obscount, PlotLines, pType, StatNum, DataNum, ColumnIndices(ColumnIndex), Columns, Batch, LabelText, ChartSeries, Panel, 0)
        Catch ex As Exception
            Caption = StringTable.GetString(987661)
        End Try
    End Sub

End Class
End Namespace
