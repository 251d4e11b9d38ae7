Namespace Reporting
Partial Module ForestPlot

    ''' <summary>
    ''' The missing-value mark: estimates, interval ends or a no-effect value equal to it are left
    ''' out of the axis range and are not drawn.
    ''' </summary>
    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' Draws the forest plot of rows 1 to input.SPL.NumRows into input.SPL.MetaFileName: one line
    ''' per row from the top, named by its Text, with its estimate Y as a square in the color of
    ''' its group (Grp1) on its interval YLow to YHigh, across the value axis titled Labels.Y. A
    ''' dashed line marks no effect: 1 for ratios, 0 for a risk difference. A legend names the
    ''' groups (GroupName) when there is more than one. The drawing is done before it returns.
    ''' </summary>
    Sub RunForestPlot(ByRef input As ForestPlotInStructure, ByRef plot As ForestPlotStructure, ByVal worker As System.ComponentModel.BackgroundWorker, ByRef data As ForestDataStructure, ByRef rows() As Integer)
        If input.XYData Is Nothing Then Exit Sub
        Dim sp As ScatterPlots.SpInParmsType = input.SPL
        ' XYData is used from index 1, so at most XYData.Length - 1 rows can be drawn. For
        ' example, five elements allow rows 1 to 4, even when NumRows says 6.
        Dim numRows As Integer = Math.Min(sp.NumRows, input.XYData.Length - 1)
        If numRows < 1 Then Exit Sub
        Dim noEffect As Double = Missing
        ' The subtype chooses where the no-effect line goes. Any other subtype leaves noEffect
        ' missing, so no dashed line is drawn.
        Select Case plot.PlotSubType
            Case FENBEFEN.Enums._ForestSubType.HazardRatios, FENBEFEN.Enums._ForestSubType.PropsOR, FENBEFEN.Enums._ForestSubType.PropsRR
                noEffect = 1
            Case FENBEFEN.Enums._ForestSubType.PropsRD
                noEffect = 0
        End Select
        Dim low As Double = Double.MaxValue, high As Double = -Double.MaxValue
        For i As Integer = 1 To numRows
            ' The no-effect value joins the range so the dashed line always falls inside the value
            ' axis, even when every interval lies on one side of it.
            For Each value As Double In {input.XYData(i).Y, input.XYData(i).YLow, input.XYData(i).YHigh, noEffect}
                If value = Missing Then Continue For
                low = Math.Min(low, value) : high = Math.Max(high, value)
            Next
        Next
        ' If no row has a usable value, low stays above high and nothing is drawn.
        If low > high Then Exit Sub

        ' The value axis runs across the plot, so it takes the Y title. The row axis gets no
        ' title. Both are set on the value sp.Clone returns.
        Dim axes As ScatterPlots.SpInParmsType = CType(sp.Clone, ScatterPlots.SpInParmsType)
        axes.Labels.X = sp.Labels.Y
        axes.Labels.Y = ""
        Dim chart As ScatterPlots.ScatterPlotType = PlotWriter2.NewPlot(axes, low, high, 0.5, numRows + 0.5)
        ' The ticks of the row axis are replaced by one tick per row, labelled with the row's
        ' Text. They are numbered so row 1 is at the top: with 3 rows, row 1 sits at 3 and row 3
        ' sits at 1.
        With chart.Axis(0).Ref
            .Minimum = 0.5
            .Maximum = numRows + 0.5
            .NMajor = numRows
            ReDim .XMajor(numRows)
            ReDim .RefLab(numRows)
            For i As Integer = 1 To numRows
                .XMajor(i) = numRows + 1 - i
                .RefLab(i) = input.XYData(i).Text
            Next
        End With
        Dim numGroups As Integer = Math.Max(sp.NumGroups, 1)
        Dim symbols As ScatterPlots.SymbolGroupsStructure = LegendDrawer.GroupSymbols(numGroups)
        For group As Integer = 1 To numGroups
            ' Every group is given shape number 1. Groups are then told apart by the rest of the
            ' symbol that GroupSymbols returns.
            symbols.Group(group).Shape.Value = 1
        Next

        Using metafile As Imaging.Metafile = AxisUtil.CreateMetafile(sp.MetaFileName)
            If metafile Is Nothing Then Exit Sub
            Using g As Graphics = Graphics.FromImage(metafile)
                PlotWriter2.DrawFrame(chart, numGroups, sp.GroupName, symbols, g)
                ' Axis(3) maps values across and Axis(0) maps row positions down. In both, a page
                ' coordinate is value * Slope + Intercept.
                Dim xAxis As ScatterPlots.AxisParmsType = chart.Axis(3), yAxis As ScatterPlots.AxisParmsType = chart.Axis(0)
                If noEffect <> Missing Then
                    Using pen As New Pen(Color.Gray, 1) With {.DashStyle = Drawing2D.DashStyle.Dash}
                        Dim x As Single = CSng(noEffect * xAxis.Slope + xAxis.Intercept)
                        g.DrawLine(pen, x, chart.Meta.AxisLoc(2), x, chart.Meta.AxisLoc(3))
                    End Using
                End If
                For i As Integer = 1 To numRows
                    With input.XYData(i)
                        ' A row with no estimate still keeps its slot and label but gets no mark.
                        If .Y = Missing Then Continue For
                        ' A group number below 1 is drawn as group 1.
                        Dim symbol As ScatterPlots.SymbolStructure = PlotShapeDrawer.GroupSymbol(Math.Max(.Grp1, 1), symbols)
                        Dim y As Single = CSng((numRows + 1 - i) * yAxis.Slope + yAxis.Intercept)
                        ' The interval line is drawn only when both ends are present, in the
                        ' group's fill color. The symbol is drawn after it, so it sits on top of
                        ' the line.
                        If .YLow <> Missing AndAlso .YHigh <> Missing Then
                            Using pen As New Pen(Color.FromArgb(symbol.Fill.Color), 1.5F)
                                g.DrawLine(pen, CSng(.YLow * xAxis.Slope + xAxis.Intercept), y, CSng(.YHigh * xAxis.Slope + xAxis.Intercept), y)
                            End Using
                        End If
                        PlotShapeDrawer.PlotSymbol(symbol, CSng(.Y * xAxis.Slope + xAxis.Intercept), y, g)
                    End With
                Next
                PlotWriter2.DrawGroupLegend(chart, sp.GroupName, symbols, g)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' This passes straight to RunForestPlot, so the drawing is finished when it returns.
    ''' </summary>
    Sub RunInBackground(ByRef input As ForestPlotInStructure, ByRef plot As ForestPlotStructure, ByVal worker As System.ComponentModel.BackgroundWorker, ByRef data As ForestDataStructure, ByRef rows() As Integer)
        RunForestPlot(input, plot, worker, data, rows)
    End Sub

    ''' <summary>
    ''' This is the same pass-through as RunInBackground.
    ''' </summary>
    Sub ForestPlot(ByRef input As ForestPlotInStructure, ByRef plot As ForestPlotStructure, ByVal worker As System.ComponentModel.BackgroundWorker, ByRef data As ForestDataStructure, ByRef rows() As Integer)
        RunForestPlot(input, plot, worker, data, rows)
    End Sub

End Module
End Namespace
