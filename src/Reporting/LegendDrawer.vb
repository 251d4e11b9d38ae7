Namespace Reporting
''' <summary>
''' Plot legends. A legend is built in three passes over its entries (EntryId counts them in
''' each pass): pass 1 counts and measures them, pass 2 stores the size of each in Entry(EntryId),
''' and after the layout (AdjustForLegend) pass 3 draws each at its place. A legend has a title
''' (Label, Label2), entries in columns (a NewColumn flag adds one) and margins inside
''' (MarginInside: left, right, top, bottom). The pie chart also labels its slices with their
''' names, values or percents.
''' </summary>
Module LegendDrawer

    Private Const Missing As Double = -1.7E+308

#Region "Passes"

    ''' <summary>
    ''' Starts the passes of a legend of numGroups groups. It is shown when active, and when it is
    ''' shown only for several groups, when there are several or lines to show.
    ''' </summary>
    Sub InitLegend(ByVal numGroups As Integer, ByVal showLines As Boolean, ByRef legend As ScatterPlots.LegendType)
        legend.NumGroups = numGroups
        legend.ShowLegend = If(legend.Active <> 0 AndAlso (legend.ActiveOnlyIfMultiGroups = 0 OrElse numGroups > 1 OrElse showLines), 1, 0)
        legend.NumEntries = 0
        legend.EntryId = 0
        legend.NumColumns = 1
        legend.VertPosition = 0
        legend.HortPosition = 0
        legend.MaxTHeight = 0
        legend.MaxBoxHeight = 0
        legend.THeightTitle = 0
        If legend.MarginInside Is Nothing Then ReDim legend.MarginInside(3)
        If legend.Margin Is Nothing Then ReDim legend.Margin(3)
        ReDim legend.Entry(10)
    End Sub

    Sub InitializeLegend(ByVal numGroups As Integer, ByRef legend As ScatterPlots.LegendType)
        InitLegend(numGroups, False, legend)
    End Sub

    Sub StartLegend(ByVal numGroups As Integer, ByRef legend As ScatterPlots.LegendType)
        InitLegend(numGroups, False, legend)
    End Sub

    ''' <summary>
    ''' Measures the legend title (Label over Label2): THeightTitle takes its height, and the
    ''' legend is at least as wide as the title until the layout.
    ''' </summary>
    Sub SetupLegend(ByVal pass As Integer, ByRef legend As ScatterPlots.LegendType, ByRef g As Graphics)
        legend.THeightTitle = 0
        legend.Width = 0
        For Each title As ScatterPlots.TextLineStructure In {legend.Label, legend.Label2}
            If title.Active = 0 OrElse Len(title.Text) = 0 OrElse title.MarginAbove Is Nothing Then Continue For
            Dim width, height As Single
            PlotMath.MeasureText(title, width, height, g)
            legend.THeightTitle += CInt(height) + title.MarginAbove(title.LayType) + title.MarginBelow(title.LayType)
            legend.Width = Math.Max(legend.Width, CInt(width))
        Next
    End Sub

    Sub MeasureLegendTitle(ByVal pass As Integer, ByRef legend As ScatterPlots.LegendType, ByRef g As Graphics)
        SetupLegend(pass, legend, g)
    End Sub

    ''' <summary>
    ''' In pass 1, an entry whose NewColumn flag is set starts a new column, unless it is the
    ''' legend's first entry.
    ''' </summary>
    Sub CheckNewColumn(ByVal index As Integer, ByVal newColumn As Integer, ByRef legend As ScatterPlots.LegendType)
        If newColumn <> 0 AndAlso legend.NumEntries > 0 Then legend.NumColumns += 1
    End Sub

    Sub AddNewColumn(ByVal index As Integer, ByVal newColumn As Integer, ByRef legend As ScatterPlots.LegendType)
        CheckNewColumn(index, newColumn, legend)
    End Sub

    Sub NewColumnLegend(ByVal index As Integer, ByVal newColumn As Integer, ByRef legend As ScatterPlots.LegendType)
        CheckNewColumn(index, newColumn, legend)
    End Sub

    ''' <summary>
    ''' Lays out the entries measured in pass 2 and sizes the legend. Entries fill NumColumns
    ''' columns top down (rows left to right in Orientation 1), more when a column would be taller
    ''' than the data area beside a side or inside legend; each entry has its symbol column
    ''' (SymbolSpace wide) then its text.
    ''' </summary>
    Sub AdjustForLegend(ByVal dataWidth As Integer, ByVal dataHeight As Integer, ByRef legend As ScatterPlots.LegendType)
        Dim count As Integer = legend.NumEntries
        If legend.Entry Is Nothing OrElse legend.Entry.Length <= count Then ReDim Preserve legend.Entry(count + 10)
        If legend.MarginInside Is Nothing Then ReDim legend.MarginInside(3)
        Dim gap As Integer = If(legend.MarginInsideBetweenSymText > 0, legend.MarginInsideBetweenSymText, 4)
        Dim columnGap As Integer = If(legend.MarginInsideBetweenColumns > 0, legend.MarginInsideBetweenColumns, 8)
        Dim symbolSpace As Double = 0
        Dim totalHeight As Double = 0
        For id As Integer = 1 To count
            symbolSpace = Math.Max(symbolSpace, legend.Entry(id).WidthSymbol)
            totalHeight += legend.Entry(id).Height + legend.Entry(id).TitleHeight
        Next
        Dim groups As Integer = Math.Max(1, Math.Min(legend.NumColumns, Math.Max(count, 1)))
        Dim onSide As Boolean = legend.Inside <> 0 OrElse (legend.Position >= 6 AndAlso legend.Position <= 11)
        If legend.Orientation = 0 AndAlso onSide AndAlso dataHeight > 0 Then
            groups = Math.Max(groups, CInt(Math.Ceiling(totalHeight / dataHeight)))
        End If
        groups = Math.Min(groups, Math.Max(count, 1))
        Dim perGroup As Integer = CInt(Math.Ceiling(count / groups))

        Dim x As Double = 0, y As Double = 0, widest As Double = 0, tallest As Double = 0
        For first As Integer = 1 To count Step Math.Max(perGroup, 1)
            Dim last As Integer = Math.Min(first + perGroup - 1, count)
            Dim textWidth As Double = 0, maxHeight As Double = 0, maxTitle As Double = 0, maxTitleWidth As Double = 0
            For id As Integer = first To last
                textWidth = Math.Max(textWidth, legend.Entry(id).WidthText)
                maxHeight = Math.Max(maxHeight, legend.Entry(id).Height)
                maxTitle = Math.Max(maxTitle, legend.Entry(id).TitleHeight)
                maxTitleWidth = Math.Max(maxTitleWidth, legend.Entry(id).TitleWidth)
            Next
            Dim entryWidth As Double = Math.Max(symbolSpace + gap + textWidth, maxTitleWidth)
            Dim position As Double = 0
            For id As Integer = first To last
                With legend.Entry(id)
                    .SymbolSpace = CInt(symbolSpace)
                    .WidthEntry = entryWidth
                    .MaxHeight = maxHeight
                    .MaxTitleHeight = CInt(maxTitle)
                    If legend.Orientation = 1 Then
                        .HortSymbol = position
                        .HortText = CInt(position + symbolSpace + gap)
                        .Vert = CInt(y)
                        position += entryWidth + columnGap
                    Else
                        .HortSymbol = x
                        .HortText = CInt(x + symbolSpace + gap)
                        .Vert = CInt(position)
                        position += .Height + .TitleHeight
                    End If
                End With
            Next
            If legend.Orientation = 1 Then
                widest = Math.Max(widest, position - columnGap)
                y += maxHeight + maxTitle
                tallest = y
            Else
                x += entryWidth + columnGap
                widest = x - columnGap
                tallest = Math.Max(tallest, position)
            End If
        Next
        legend.Width = CInt(Math.Max(legend.Width, widest) + legend.MarginInside(0) + legend.MarginInside(1))
        legend.Height = CInt(tallest + legend.THeightTitle + legend.SpacingBefore + legend.MarginInside(2) + legend.MarginInside(3))
    End Sub

    Sub CalculateLegendParmsType(ByVal dataWidth As Integer, ByVal dataHeight As Integer, ByRef legend As ScatterPlots.LegendType)
        AdjustForLegend(dataWidth, dataHeight, legend)
    End Sub

    Sub LayOutLegend(ByVal dataWidth As Integer, ByVal dataHeight As Integer, ByRef legend As ScatterPlots.LegendType)
        AdjustForLegend(dataWidth, dataHeight, legend)
    End Sub

    ''' <summary>Writes the legend title lines, centred at the top of the legend.</summary>
    Sub PrintLegend(ByVal pass As Integer, ByVal legend As ScatterPlots.LegendType, ByRef g As Graphics)
        Dim top As Single = legend.Top + If(legend.MarginInside Is Nothing, 0, legend.MarginInside(2))
        For Each title As ScatterPlots.TextLineStructure In {legend.Label, legend.Label2}
            If title.Active = 0 OrElse Len(title.Text) = 0 OrElse title.MarginAbove Is Nothing Then Continue For
            Dim width, height As Single
            PlotMath.MeasureText(title, width, height, g)
            top += title.MarginAbove(title.LayType)
            AxisUtil.DrawText(title, width, height, legend.Left + (legend.Width - width) / 2, top, 0, g)
            top += height + title.MarginBelow(title.LayType)
        Next
    End Sub

#End Region

#Region "Group entries"

    ''' <summary>One symbol per group, a shape and color each, for plots without symbol settings.</summary>
    Function GroupSymbols(ByVal numGroups As Integer) As ScatterPlots.SymbolGroupsStructure
        Dim colors() As Color = {Color.Blue, Color.Red, Color.Green, Color.DarkOrange, Color.Purple, Color.Teal, Color.Brown, Color.Black}
        Dim symbols As ScatterPlots.SymbolGroupsStructure
        symbols.Defaults(1, FENBEFEN.Enums._ObjectNumType.Group, FENBEFEN.Enums._ObjectFormatSource.Group, 0, Color.Blue, 100, 0, 400, 100)
        For group As Integer = 1 To symbols.Group.Length - 1
            symbols.Group(group).Initialize((group - 1) Mod 8, colors((group - 1) Mod colors.Length))
        Next
        Return symbols
    End Function

    ''' <summary>
    ''' One pass over the legend entries of groups 1 to NumGroups (at most MaxLegendRows): each is
    ''' its name beside the group's symbol or, with no symbols given, a square of its fill.
    ''' </summary>
    Friend Sub GroupEntries(ByVal pass As Integer, ByRef legend As ScatterPlots.LegendType, ByVal names() As String, ByVal symbols As ScatterPlots.SymbolGroupsStructure, ByVal fills As ScatterPlots.FillGroupsStructure, ByRef g As Graphics)
        Dim text As ScatterPlots.TextLineStructure
        If legend.GLab IsNot Nothing AndAlso legend.GLab(0).TxT.HortAlign IsNot Nothing Then
            text = CType(legend.GLab(0).TxT.Clone, ScatterPlots.TextLineStructure)
        Else
            text.Initialize()
        End If
        legend.EntryId = 0
        For group As Integer = 1 To Math.Min(legend.NumGroups, ReportSettings.MaxLegendRows)
            text.Text = If(names IsNot Nothing AndAlso group < names.Length, names(group), CStr(group))
            Dim textWidth, textHeight As Single
            PlotMath.MeasureText(text, textWidth, textHeight, g)
            Dim symbol As ScatterPlots.SymbolStructure
            Dim swatch As Single
            If symbols.Group IsNot Nothing Then
                symbol = PlotShapeDrawer.GroupSymbol(group, symbols)
                swatch = PlotWriter2.CalcSymbolWidth(symbol, g)
            Else
                swatch = textHeight
            End If
            legend.EntryId += 1
            Select Case pass
                Case 1
                    legend.NumEntries += 1
                    legend.MaxTHeight = Math.Max(legend.MaxTHeight, textHeight)
                Case 2
                    If legend.Entry.Length <= legend.EntryId Then ReDim Preserve legend.Entry(legend.EntryId + 10)
                    With legend.Entry(legend.EntryId)
                        .Height = Math.Max(textHeight, swatch) + legend.SpacingBefore + legend.SpacingAfter
                        .WidthText = textWidth
                        .WidthSymbol = swatch
                        .TitleHeight = 0
                        .TitleWidth = 0
                    End With
                Case 3
                    With legend.Entry(legend.EntryId)
                        Dim left As Single = legend.Left + legend.MarginInside(0)
                        Dim top As Single = legend.Top + legend.MarginInside(2) + legend.THeightTitle + legend.SpacingBefore + .Vert
                        Dim rowHeight As Single = CSng(Math.Max(textHeight, swatch))
                        Dim centerX As Single = CSng(left + .HortSymbol + .SymbolSpace / 2)
                        If symbols.Group IsNot Nothing Then
                            PlotShapeDrawer.PlotSymbol(symbol, centerX, top + rowHeight / 2, g)
                        ElseIf fills.Group IsNot Nothing Then
                            Dim square As Integer = CInt(swatch)
                            PlotShapeDrawer.FillRegion(fills.Group(0).Transparency, SingleFill(PlotShapeDrawer.ExtractFillGroup(group, fills)), CInt(centerX - square / 2), CInt(centerX + square / 2), CInt(top + (rowHeight - square) / 2), CInt(top + (rowHeight + square) / 2), g)
                        End If
                        AxisUtil.DrawText(text, textWidth, textHeight, left + .HortText, top + (rowHeight - textHeight) / 2, 0, g)
                    End With
            End Select
        Next
    End Sub

    ''' <summary>A fill set holding one fill.</summary>
    Private Function SingleFill(ByVal fill As ScatterPlots.FillFormatStructure) As ScatterPlots.FillGroupsStructure
        Dim fills As ScatterPlots.FillGroupsStructure
        fills.Group = {fill}
        Return fills
    End Function

    ''' <summary>One pass over the slice entries of a pie chart legend: slice names beside their fills.</summary>
    Sub BuildLegendEntries(ByVal pass As Integer, ByRef chart As ScatterPlots.PieChartType, ByRef g As Graphics)
        GroupEntries(pass, chart.Legend, chart.SliceText, Nothing, chart.SliceFill, g)
    End Sub

    ''' <summary>One pass over the group entries of a rose plot legend: group names beside their symbols.</summary>
    Sub BuildRoseLegendEntries(ByVal pass As Integer, ByRef plot As ScatterPlots.RosePlotType, ByRef g As Graphics)
        Dim names(plot.PD.NumGroups) As String
        For group As Integer = 1 To plot.PD.NumGroups
            If plot.Symbols.Group IsNot Nothing AndAlso group < plot.Symbols.Group.Length Then names(group) = plot.Symbols.Group(group).Text
        Next
        GroupEntries(pass, plot.Legend, names, plot.Symbols, Nothing, g)
    End Sub

    ''' <summary>Draws a legend: its fill, frame, title and entries.</summary>
    Private Sub DrawGroupLegend(ByRef legend As ScatterPlots.LegendType, ByVal names() As String, ByVal symbols As ScatterPlots.SymbolGroupsStructure, ByVal fills As ScatterPlots.FillGroupsStructure, ByRef g As Graphics)
        Dim right As Integer = legend.Left + legend.Width
        Dim bottom As Integer = legend.Top + legend.Height
        If legend.ShowFill <> 0 Then PlotShapeDrawer.FillRegion(legend.Transparency, legend.Fill, legend.Left, right, legend.Top, bottom, g)
        If legend.ShowFrame <> 0 Then PlotShapeDrawer.DrawFrame(legend.Frame, legend.Left, right, legend.Top, bottom, g)
        PrintLegend(3, legend, g)
        GroupEntries(3, legend, names, symbols, fills, g)
    End Sub

    Sub DrawLegend(ByRef chart As ScatterPlots.PieChartType, ByRef g As Graphics)
        DrawGroupLegend(chart.Legend, chart.SliceText, Nothing, chart.SliceFill, g)
    End Sub

    Sub DrawRoseLegend(ByRef plot As ScatterPlots.RosePlotType, ByRef g As Graphics)
        Dim names(plot.PD.NumGroups) As String
        For group As Integer = 1 To plot.PD.NumGroups
            If plot.Symbols.Group IsNot Nothing AndAlso group < plot.Symbols.Group.Length Then names(group) = plot.Symbols.Group(group).Text
        Next
        DrawGroupLegend(plot.Legend, names, plot.Symbols, Nothing, g)
    End Sub

    ''' <summary>
    ''' Writes the legend of a device plot beside its data area: the legend title, then one line
    ''' per group of its symbol and name.
    ''' </summary>
    Sub DrawLegend(ByVal device As Integer, ByRef plot As ScatterPlots.ScatterPlotType, ByVal symbols() As ScatterPlots.SymType)
        If symbols Is Nothing Then Exit Sub
        Dim font As Integer
        AxisDrawer.CreateFont(plot.Legend.Label.Font, font)
        Dim lineHeight As Integer = Math.Max(CInt(AxisDrawer.Points(plot.Legend.Label.Font.Size) * 15 * 1.5), 1)
        Dim x As Integer = plot.Meta.AxisLoc(1) + lineHeight
        Dim y As Integer = plot.Meta.AxisLoc(2)
        If Len(plot.Legend.Label.Text) > 0 Then
            AxisDrawer.DrawText(device, plot.Legend.Label.Text, x, y, plot.Legend.Label.Color, 0, font, 0, 0)
            y += lineHeight
        End If
        For group As Integer = 1 To Math.Min(plot.Legend.NumGroups, symbols.Length - 1)
            PlotMath.DrawSymbol(device, x + lineHeight \ 2, y + lineHeight \ 2, symbols(group), 60)
            AxisDrawer.DrawText(device, symbols(group).Text, x + lineHeight * 2, y, plot.Legend.Label.Color, 0, font, 0, 0)
            y += lineHeight
        Next
    End Sub

#End Region

#Region "Pie slice labels"

    ''' <summary>The value (sum of absolute Y) of each slice of a pie chart and their total.</summary>
    Private Function SliceValues(ByVal data() As ScatterPlots.PieArrayType, ByVal chart As ScatterPlots.PieChartType, ByRef total As Double) As Double()
        Dim values(Math.Max(chart.PD.NumGroups, 1)) As Double
        total = 0
        For row As Integer = 1 To Math.Min(chart.PD.N, data.Length - 1)
            Dim group As Integer = Math.Max(Math.Abs(CInt(data(row).Group)), 1)
            If group >= values.Length OrElse data(row).Y = Missing Then Continue For
            values(group) += Math.Abs(data(row).Y)
            total += Math.Abs(data(row).Y)
        Next
        Return values
    End Function

    ''' <summary>The label text of each slice: its name (kind 0), its value (1) or its percent (2).</summary>
    Private Function SliceLabel(ByVal kind As Integer, ByVal group As Integer, ByVal values() As Double, ByVal total As Double, ByVal chart As ScatterPlots.PieChartType) As String
        Select Case kind
            Case 0 : Return If(chart.SliceText IsNot Nothing AndAlso group < chart.SliceText.Length, chart.SliceText(group), "")
            Case 1 : Return Format(values(group), "G6")
            Case Else : Return If(total > 0, Format(100 * values(group) / total, "0.0") & "%", "")
        End Select
    End Function

    ''' <summary>
    ''' One pass over the slice labels of a kind: pass 1 counts the slices, pass 2 keeps the width
    ''' of each label in Entry.
    ''' </summary>
    Private Sub BuildSliceLabels(ByVal kind As Integer, ByVal data() As ScatterPlots.PieArrayType, ByVal pass As Integer, ByRef labels As ScatterPlots.LegendLabelsType, ByVal chart As ScatterPlots.PieChartType, ByRef g As Graphics)
        Dim total As Double
        Dim values() As Double = SliceValues(data, chart, total)
        If pass = 1 Then
            labels.NumEntries = values.Length - 1
            Exit Sub
        End If
        If labels.Entry Is Nothing OrElse labels.Entry.Length < values.Length Then ReDim labels.Entry(values.Length + 10)
        Dim text As ScatterPlots.TextLineStructure
        text.Initialize()
        For group As Integer = 1 To values.Length - 1
            text.Text = SliceLabel(kind, group, values, total, chart)
            Dim width, height As Single
            PlotMath.MeasureText(text, width, height, g)
            labels.Entry(group) = width
        Next
    End Sub

    Sub BuildLabelsOut(ByVal data() As ScatterPlots.PieArrayType, ByVal pass As Integer, ByRef chart As ScatterPlots.PieChartType, ByRef g As Graphics)
        BuildSliceLabels(0, data, pass, chart.LegendLabelsOut, chart, g)
    End Sub

    Sub BuildLabelsValues(ByVal data() As ScatterPlots.PieArrayType, ByVal pass As Integer, ByRef chart As ScatterPlots.PieChartType, ByRef g As Graphics)
        BuildSliceLabels(1, data, pass, chart.LegendLabelsValues, chart, g)
    End Sub

    Sub BuildLabelsPercents(ByVal data() As ScatterPlots.PieArrayType, ByVal pass As Integer, ByRef chart As ScatterPlots.PieChartType, ByRef g As Graphics)
        BuildSliceLabels(2, data, pass, chart.LegendLabelsPercents, chart, g)
    End Sub

    ''' <summary>
    ''' Writes a label of a kind beside each slice, at its middle angle a tenth outside the pie
    ''' (names), at two thirds of its radius (values) or at its middle (percents). The slices run
    ''' as PieChartRenderer draws them, from StartAngle in SliceDirection.
    ''' </summary>
    Private Sub DrawSliceLabels(ByVal kind As Integer, ByVal data() As ScatterPlots.PieArrayType, ByVal chart As ScatterPlots.PieChartType, ByRef g As Graphics)
        Dim total As Double
        Dim values() As Double = SliceValues(data, chart, total)
        If total <= 0 OrElse chart.Meta.AxisLoc Is Nothing Then Exit Sub
        Dim centerX As Single = (chart.Meta.AxisLoc(0) + chart.Meta.AxisLoc(1)) / 2.0F
        Dim centerY As Single = (chart.Meta.AxisLoc(2) + chart.Meta.AxisLoc(3)) / 2.0F
        Dim radius As Single = Math.Min(Math.Abs(chart.Meta.AxisLoc(1) - chart.Meta.AxisLoc(0)), Math.Abs(chart.Meta.AxisLoc(3) - chart.Meta.AxisLoc(2))) / 2.0F
        Dim distance As Single = radius * If(kind = 0, 1.1F, If(kind = 1, 0.67F, 0.4F))
        Dim text As ScatterPlots.TextLineStructure
        text.Initialize()
        Dim angle As Double = 360 - chart.PD.StartAngle
        For group As Integer = 1 To values.Length - 1
            Dim sweep As Double = 360 * values(group) / total
            Dim middle As Double = If(chart.PD.SliceDirection = 0, angle + sweep / 2, 2 * (360 - chart.PD.StartAngle) - angle - sweep / 2)
            angle += sweep
            text.Text = SliceLabel(kind, group, values, total, chart)
            Dim width, height As Single
            PlotMath.MeasureText(text, width, height, g)
            Dim x As Single = centerX + distance * CSng(Math.Cos(middle * Math.PI / 180))
            Dim y As Single = centerY + distance * CSng(Math.Sin(middle * Math.PI / 180))
            If kind = 0 AndAlso x < centerX Then x -= width Else If kind <> 0 Then x -= width / 2
            AxisUtil.DrawText(text, width, height, x, y - height / 2, 0, g)
        Next
    End Sub

    Sub DrawLabelsOut(ByVal data() As ScatterPlots.PieArrayType, ByVal chart As ScatterPlots.PieChartType, ByRef g As Graphics)
        DrawSliceLabels(0, data, chart, g)
    End Sub

    Sub DrawLabelsValues(ByVal data() As ScatterPlots.PieArrayType, ByVal chart As ScatterPlots.PieChartType, ByRef g As Graphics)
        DrawSliceLabels(1, data, chart, g)
    End Sub

    Sub DrawLabelsPercents(ByVal data() As ScatterPlots.PieArrayType, ByVal chart As ScatterPlots.PieChartType, ByRef g As Graphics)
        DrawSliceLabels(2, data, chart, g)
    End Sub

#End Region

End Module
End Namespace
