Namespace Reporting
''' <summary>
''' The box plot renderer's names for the shared plot drawing (see PlotShapeDrawer, AxisDrawer
''' and PieChartRenderer), and the line and symbol styles of its legend entries.
''' </summary>
Module LineStyles

    ''' <summary>The size of the tick labels of an axis, at least minimumWidth wide.</summary>
    Sub ActuallyCalculateAxisText(ByRef axis As ScatterPlots.AxisParmsType, ByRef g As Graphics, ByVal minimumWidth As Double)
        Dim widest As String = ""
        AxisDrawer.MeasureAxis(axis, widest, g)
        axis.Ref.LabWidth = Math.Max(axis.Ref.LabWidth, minimumWidth)
    End Sub

    Sub DrawBoxBackground(ByVal transparency As Double, ByVal fills As ScatterPlots.FillGroupsStructure, ByVal x1 As Integer, ByVal x2 As Integer, ByVal y1 As Integer, ByVal y2 As Integer, ByRef g As Graphics)
        PlotShapeDrawer.FillRegion(transparency, fills, x1, x2, y1, y2, g)
    End Sub

    Sub DrawOutline(ByVal frame As ScatterPlots.LineGroupsStructure, ByVal x1 As Integer, ByVal x2 As Integer, ByVal y1 As Integer, ByVal y2 As Integer, ByRef g As Graphics)
        PlotShapeDrawer.DrawFrame(frame, x1, x2, y1, y2, g)
    End Sub

    Sub DrawExtraLines(ByVal direction As Integer, ByVal meta As ScatterPlots.MetaType, ByVal numLines As Integer, ByVal lines() As ScatterPlots.ExtraLineStructure, ByVal addEnds() As ScatterPlots.LineAddEndsType, ByVal verticalAxis As ScatterPlots.AxisParmsType, ByVal horizontalAxis As ScatterPlots.AxisParmsType, ByRef g As Graphics)
        PieChartRenderer.DrawExtraLines(direction, meta, numLines, lines, addEnds, verticalAxis, horizontalAxis, g)
    End Sub

    Sub DrawConnectSub(ByVal kind As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal line As ScatterPlots.LineGroupsStructure, ByRef g As Graphics)
        PlotShapeDrawer.DrawLegendLine(kind, x1, y1, x2, y2, line, g)
    End Sub

    Sub DrawSymbolBoxPlot(ByVal symbol As ScatterPlots.SymbolStructure, ByVal x As Single, ByVal y As Single, ByRef g As Graphics)
        PlotShapeDrawer.PlotSymbol(symbol, x, y, g)
    End Sub

    Function GetSymInfoBoxPlot(ByVal group As Integer, ByVal symbols As ScatterPlots.SymbolGroupsStructure) As ScatterPlots.SymbolStructure
        Return PlotShapeDrawer.GroupSymbol(group, symbols)
    End Function

    ''' <summary>
    ''' The line style of a group; a line set styled by group takes the group's color from the
    ''' fills of the boxes it joins.
    ''' </summary>
    Function GetLineInfoBoxPlotFP(ByVal group As Integer, ByVal lines As ScatterPlots.LineGroupsStructure, ByVal fills As ScatterPlots.FillGroupsStructure) As ScatterPlots.LineStructure
        Dim line As ScatterPlots.LineStructure = PlotShapeDrawer.GroupLine(group, lines)
        If lines.FormatSource = FENBEFEN.Enums._ObjectFormatSource.Group AndAlso fills.Group IsNot Nothing Then line.Fill = PlotShapeDrawer.ExtractFillGroup(group, fills).Fill
        Return line
    End Function

    ''' <summary>The same, with the color taken from the symbols the line joins.</summary>
    Function GetLineInfoBoxPlotFP(ByVal group As Integer, ByVal lines As ScatterPlots.LineGroupsStructure, ByVal symbols As ScatterPlots.SymbolGroupsStructure) As ScatterPlots.LineStructure
        Dim line As ScatterPlots.LineStructure = PlotShapeDrawer.GroupLine(group, lines)
        If lines.FormatSource = FENBEFEN.Enums._ObjectFormatSource.Group AndAlso symbols.Group IsNot Nothing Then line.Fill = GetSymInfoBoxPlot(group, symbols).Fill
        Return line
    End Function

End Module
End Namespace
