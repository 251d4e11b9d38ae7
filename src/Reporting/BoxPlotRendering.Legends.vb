Imports FENBEFEN.Enums

Namespace Reporting
Partial Module BoxPlotRendering

    ''' <summary>The dot plot's group entries: each group's name beside a square of its dots' color.</summary>
    Public Sub DrawDotPlotLegend(ByVal m As Integer, ByVal groupMax As Integer, ByVal dots As ScatterPlots.SymbolGroupsStructure, ByVal names() As String, ByRef legend As ScatterPlots.LegendType, ByRef g As Graphics)
        ' The symbols' colors are turned into fill groups, so the legend squares take each
        ' symbol's fill color and fill transparency.
        Dim fills As ScatterPlots.FillGroupsStructure = SymbolFills(dots)
        DrawGroupLegend(m, _FormType.DotPlotFrm1, 0, groupMax, fills, fills, names, legend, g)
    End Sub

    ''' <summary>
    ''' The error bars' group entries: each group's name beside a square of its bar's fill, or of
    ''' its mean symbol's color when the bars are not filled.
    ''' </summary>
    Public Sub DrawErrorBarLegend(ByVal m As Integer, ByVal form As _FormType, ByVal groupMax As Integer, ByVal errBar As ErrorBarStructure, ByVal names() As String, ByRef legend As ScatterPlots.LegendType, ByRef g As Graphics)
        Dim fills As ScatterPlots.FillGroupsStructure = If(errBar.ShowFill <> 0, errBar.Fill, SymbolFills(errBar.Sym))
        DrawGroupLegend(m, form, 0, groupMax, fills, fills, names, legend, g)
    End Sub

    Private Function SymbolFills(ByVal symbols As ScatterPlots.SymbolGroupsStructure) As ScatterPlots.FillGroupsStructure
        Dim fills As ScatterPlots.FillGroupsStructure
        fills.FormatSource = symbols.FormatSource
        ' With no groups, only FormatSource is carried over and Group stays Nothing.
        If symbols.Group Is Nothing Then Return fills
        ReDim fills.Group(symbols.Group.Length - 1)
        For i As Integer = 0 To symbols.Group.Length - 1
            ' Clone is taken so the legend works on its own copy of each fill.
            fills.Group(i).Fill = CType(symbols.Group(i).Fill.Clone, ScatterPlots.FillStructure)
            fills.Group(i).Transparency = symbols.Group(i).FillTransparency
        Next
        Return fills
    End Function

    ''' <summary>
    ''' One pass (m) over the percentile plot's entries of the legend, shown while LegendBP is
    ''' active: for each drawn segment s, a square of its fill beside its percentile range (down to
    ''' the next drawn segment), or the text of LegendBP.Lab(s) when that is a custom label, under
    ''' the label's title when it has a custom one.
    ''' </summary>
    Public Sub DrawPercentileLegend(ByVal m As Integer, ByRef l As BoxPlotStructure, ByRef g As Graphics)
        If l.LegendBP.Active = 0 OrElse l.LegendBP.Lab Is Nothing OrElse l.PTile.Seg Is Nothing Then Exit Sub
        ' The loop bound is capped by NumSegments and by both arrays' upper bounds, so s stays in
        ' range for Seg and Lab. For example, NumSegments 15, Seg(0 To 15) and Lab(0 To 9) give
        ' last = 9.
        Dim last As Integer = Math.Min(Math.Min(l.PTile.NumSegments, l.PTile.Seg.Length - 1), l.LegendBP.Lab.Length - 1)
        ' Index 0 is skipped: Lab(0) serves only as the default font for labels without a custom
        ' font.
        For s As Integer = 1 To last
            If l.PTile.Seg(s).Active <> 1 OrElse l.LegendBP.Lab(s).Show = 0 Then Continue For
            Dim lower As Double = 0
            ' This finds the nearest active segment below s. If none is active, lower stays 0. For
            ' example, s's bound 100 and the next active bound 90 give "90 - 100".
            For below As Integer = s + 1 To l.PTile.NumSegments
                If l.PTile.Seg(below).Active = 1 Then
                    lower = l.PTile.Seg(below).UpperBoundary
                    Exit For
                End If
            Next
            Dim label As ScatterPlots.LegendLabelType = l.LegendBP.Lab(s)
            ' The chosen text line is cloned before its Text is replaced on the next line.
            Dim text As ScatterPlots.TextLineStructure = CType(If(label.CustomFont <> 0, label.TxT, l.LegendBP.Lab(0).TxT).Clone, ScatterPlots.TextLineStructure)
            text.Text = If(label.CustomLabel <> 0, label.TxT.Text, CStr(lower) & " - " & CStr(l.PTile.Seg(s).UpperBoundary))
            Dim textWidth, textHeight, titleWidth, titleHeight As Single
            PlotMath.MeasureText(text, textWidth, textHeight, g)
            ' Without a custom title, the title width and height stay 0, and pass 2 stores those
            ' zeros.
            If label.CustomTitle = 1 Then PlotMath.MeasureText(label.Title, titleWidth, titleHeight, g)
            ' SymbolSize is a percentage of the text height: height 12 and size 50 give a 6-unit
            ' square.
            Dim square As Single = textHeight * label.SymbolSize / 100.0F
            ' EntryId rises on every pass for each shown entry and is never reset here. Passes 2
            ' and 3 therefore reach their slots only if EntryId starts each pass from the same
            ' value.
            l.Legend.EntryId += 1
            ' Pass 1 counts entries and tracks the tallest text, pass 2 stores sizes, and pass 3
            ' draws. Any other m only advances EntryId.
            Select Case m
                Case 1
                    l.Legend.NumEntries += 1
                    l.Legend.MaxTHeight = Math.Max(l.Legend.MaxTHeight, textHeight)
                Case 2
                    ' The array grows with ten spare slots, so it is not resized for every entry.
                    If l.Legend.Entry.Length <= l.Legend.EntryId Then ReDim Preserve l.Legend.Entry(l.Legend.EntryId + 10)
                    With l.Legend.Entry(l.Legend.EntryId)
                        .Height = Math.Max(textHeight, square) + l.Legend.SpacingBefore + l.Legend.SpacingAfter
                        .WidthText = textWidth
                        .WidthSymbol = square
                        .TitleHeight = titleHeight
                        .TitleWidth = titleWidth
                    End With
                Case 3
                    ' Vert, HortSymbol, SymbolSpace and HortText are read here but never set in
                    ' this method.
                    With l.Legend.Entry(l.Legend.EntryId)
                        Dim left As Single = l.Legend.Left + l.Legend.MarginInside(0)
                        Dim top As Single = l.Legend.Top + l.Legend.MarginInside(2) + l.Legend.THeightTitle + l.Legend.SpacingBefore + .Vert
                        If label.CustomTitle = 1 Then
                            AxisUtil.DrawText(label.Title, titleWidth, titleHeight, CSng(left + .HortSymbol), top, 0, g)
                            ' A title pushes the square and range text down by the title's height.
                            top += titleHeight
                        End If
                        ' The square and the text are both centred vertically within the taller of
                        ' the two.
                        Dim rowHeight As Single = Math.Max(textHeight, square)
                        Dim centerX As Single = CSng(left + .HortSymbol + .SymbolSpace / 2)
                        Dim fill As ScatterPlots.FillGroupsStructure
                        ' The segment's fill group 1 is wrapped as a one-group structure for
                        ' FillRegion.
                        fill.Group = {PlotShapeDrawer.ExtractFillGroup(1, l.PTile.Seg(s).FillGroups)}
                        ' The square is centred on the symbol column; CInt rounds its edges to
                        ' whole units.
                        PlotShapeDrawer.FillRegion(fill.Group(0).Transparency, fill, CInt(centerX - square / 2), CInt(centerX + square / 2), CInt(top + (rowHeight - square) / 2), CInt(top + (rowHeight + square) / 2), g)
                        AxisUtil.DrawText(text, textWidth, textHeight, left + .HortText, top + (rowHeight - textHeight) / 2, 0, g)
                    End With
            End Select
        Next
    End Sub

End Module
End Namespace
