' Draws a chart legend in passes chosen by m: pass 1 measures and counts entries, pass 2 records
' each entry's size in Leg.Entry, and pass 3 paints lines and text. DrawFormLegend walks
' Legend.EntryOrder and sends each slot to a group, general, line or symbol legend drawer.
' Legend.EntryId is a running index shared by all of them, so each drawn entry finds its own
' layout slot. Combo forms are handled by briefly rewriting l.Formtype and l.Box.NumSections to
' one plot type, re-entering DrawFormLegend with InComboLegend set, then restoring both fields.
' Passes 2 and 3 of DrawLegendEntries reuse sizes that pass 1 stored on each label, and
' Leg.VertPosition and Leg.MaxBoxHeight carry over between entries and passes.
Imports FENBEFEN.Enums
Imports System.Math
Namespace Reporting
Partial Module BoxPlotRendering

    ' Set while the combo legend re-enters DrawFormLegend, so the nested call keeps the
    ' running EntryId and draws only the group part.
    Private InComboLegend As Boolean


    ''' <summary>
    ''' Draws every legend section of l in the order given by l.Legend.EntryOrder for pass m; l is
    ''' ByRef, so the combo branches change the caller's structure until they restore it.
    ''' </summary>
    Public Sub DrawFormLegend(ByVal m As Integer, ByRef l As BoxPlotStructure, ByRef mm As System.Drawing.Graphics)

        ' EntryId restarts only on the outer call; the nested combo call must go on counting from
        ' the entries already numbered.
        If Not InComboLegend Then l.Legend.EntryId = 0

        ' The loop bound is inclusive, so EntryOrder holds NumEntryOrder + 1 slots.
        For Order As Integer = 0 To l.Legend.NumEntryOrder
            ' Inside the combo re-entry only the group slot (0) runs, so line, symbol and general
            ' entries are not drawn twice.
            If InComboLegend AndAlso l.Legend.EntryOrder(Order) <> 0 Then Continue For
            Select Case l.Legend.EntryOrder(Order)
                Case 0
                    ' Slot 0 picks the group legend that suits the form type; each Frm1/Frm2 pair
                    ' differs only in whether group 1 or group 2 counts and names are passed.
                    Select Case l.Formtype
                        Case _FormType.BoxPlotFrm1
                            Dim Side As Integer
                            ' With no sections both fill arguments come from Side(0); otherwise
                            ' the second fill comes from Side(1).
                            If l.Box.NumSections = 0 Then
                                Side = 0
                            Else : Side = 1
                            End If
                            Call DrawGroupLegend(m, l.Formtype, l.Box.NumSections, l.BD.NumGrp1s, l.Box.Side(0).BoxFill, l.Box.Side(Side).BoxFill, l.BD.Grp1Name, l.Legend, mm)
                        Case _FormType.BoxPlotFrm2
                            Dim Side As Integer
                            If l.Box.NumSections = 0 Then
                                Side = 0
                            Else : Side = 1
                            End If
                            Call DrawGroupLegend(m, l.Formtype, l.Box.NumSections, l.BD.NumGrp2s, l.Box.Side(0).BoxFill, l.Box.Side(Side).BoxFill, l.BD.Grp2Name, l.Legend, mm)

                        Case _FormType.DensityPlotFrm1
                            ' Density and histogram forms have one fill, so it is passed as both
                            ' the first and the second fill.
                            Call DrawGroupLegend(m, l.Formtype, l.Box.NumSections, l.BD.NumGrp1s, l.Density.Fill, l.Density.Fill, l.BD.Grp1Name, l.Legend, mm)
                        Case _FormType.DensityPlotFrm2
                            Call DrawGroupLegend(m, l.Formtype, l.Box.NumSections, l.BD.NumGrp2s, l.Density.Fill, l.Density.Fill, l.BD.Grp2Name, l.Legend, mm)

                        Case _FormType.DotPlotFrm1
                            ' Dot plots and error bars have their own legend drawers, which take
                            ' the whole plot settings rather than a pair of fills.
                            Call DrawDotPlotLegend(m, l.BD.NumGrp1s, l.DotPlot, l.BD.Grp1Name, l.Legend, mm)
                        Case _FormType.DotPlotFrm2
                            Call DrawDotPlotLegend(m, l.BD.NumGrp2s, l.DotPlot, l.BD.Grp2Name, l.Legend, mm)
                        Case _FormType.ErrorBarFrm1
                            Call DrawErrorBarLegend(m, l.Formtype, l.BD.NumGrp1s, l.ErrBar, l.BD.Grp1Name, l.Legend, mm)
                        Case _FormType.ErrorBarFrm2
                            Call DrawErrorBarLegend(m, l.Formtype, l.BD.NumGrp2s, l.ErrBar, l.BD.Grp2Name, l.Legend, mm)
                        Case _FormType.HistogramFrm1
                            Call DrawGroupLegend(m, l.Formtype, l.Box.NumSections, l.BD.NumGrp1s, l.HP.Histo.Fill, l.HP.Histo.Fill, l.BD.Grp1Name, l.Legend, mm)
                        Case _FormType.HistogramFrm2
                            Call DrawGroupLegend(m, l.Formtype, l.Box.NumSections, l.BD.NumGrp2s, l.HP.Histo.Fill, l.HP.Histo.Fill, l.BD.Grp2Name, l.Legend, mm)
                        Case _FormType.PercentileFrm1
                            ' Percentile forms draw a group legend coloured from Seg(1).FillGroups
                            ' and then add the percentile legend itself.
                            Call DrawGroupLegend(m, l.Formtype, l.Box.NumSections, l.BD.NumGrp1s, l.PTile.Seg(1).FillGroups, l.PTile.Seg(1).FillGroups, l.BD.Grp1Name, l.Legend, mm)
                            Call DrawPercentileLegend(m, l, mm)
                        Case _FormType.PercentileFrm2
                            Call DrawGroupLegend(m, l.Formtype, l.Box.NumSections, l.BD.NumGrp2s, l.PTile.Seg(1).FillGroups, l.PTile.Seg(1).FillGroups, l.BD.Grp2Name, l.Legend, mm)
                            Call DrawPercentileLegend(m, l, mm)

                        Case _FormType.ComboFrm1
                            Dim i2 As Integer
                            ' NumSections is saved because the percentile and fallback branches
                            ' zero it for the nested call.
                            i2 = l.Box.NumSections
                            ' The first visible plot type in this fixed priority decides the
                            ' legend style. A visible percentile plot maps to a box plot with no
                            ' sections, and if nothing is shown it falls back to a plain box plot.
                            If l.PTile.ShowPercentilePlot = 1 Then
                                l.Formtype = _FormType.BoxPlotFrm1
                                l.Box.NumSections = 0
                            ElseIf l.Box.ShowBoxPlot = 1 Then
                                l.Formtype = _FormType.BoxPlotFrm1
                            ElseIf l.Density.ShowDensity = 1 Then
                                l.Formtype = _FormType.DensityPlotFrm1
                            ElseIf l.Box.ShowDotPlot = 1 Then
                                l.Formtype = _FormType.DotPlotFrm1
                            ElseIf l.ErrBar.ShowErrorBar = 1 Then
                                l.Formtype = _FormType.ErrorBarFrm1
                            ElseIf l.HP.Active = 1 Then
                                l.Formtype = _FormType.HistogramFrm1
                            Else
                                l.Formtype = _FormType.BoxPlotFrm1
                                l.Box.NumSections = 0
                            End If

                            ' The Finally clears the flag even if the nested draw throws, so later
                            ' calls are not stuck in combo mode.
                            InComboLegend = True
                            Try
                                Call DrawFormLegend(m, l, mm)
                            Finally
                                InComboLegend = False
                            End Try

                            ' Put back the combo form type and section count so later passes and
                            ' callers see the original settings.
                            l.Formtype = _FormType.ComboFrm1
                            l.Box.NumSections = i2

                        Case _FormType.ComboFrm2
                            Dim i2 As Integer
                            i2 = l.Box.NumSections

                            If l.PTile.ShowPercentilePlot = 1 Then
                                l.Formtype = _FormType.BoxPlotFrm2
                                l.Box.NumSections = 0
                            ElseIf l.Box.ShowBoxPlot = 1 Then
                                l.Formtype = _FormType.BoxPlotFrm2
                            ElseIf l.Density.ShowDensity = 1 Then
                                l.Formtype = _FormType.DensityPlotFrm2
                            ElseIf l.Box.ShowDotPlot = 1 Then
                                l.Formtype = _FormType.DotPlotFrm2
                            ElseIf l.ErrBar.ShowErrorBar = 1 Then
                                l.Formtype = _FormType.ErrorBarFrm2
                            ElseIf l.HP.Active = 1 Then
                                l.Formtype = _FormType.HistogramFrm2
                            Else
                                l.Formtype = _FormType.BoxPlotFrm2
                                l.Box.NumSections = 0
                            End If
                            InComboLegend = True
                            Try
                                Call DrawFormLegend(m, l, mm)
                            Finally
                                InComboLegend = False
                            End Try

                            l.Formtype = _FormType.ComboFrm2
                            l.Box.NumSections = i2
                    End Select

                Case 1
                    Call DrawLegend(m, l, mm)
                Case 2
                    ' Slot 2 lists the plot's lines and extra lines, with line count l.NumLines
                    ' marking where extra lines begin.
                    Call DrawLegendEntries(m, l.NumLines, l.Legend, l.ExtraLines, l.Line, mm)
                Case 3
                    Call DrawSymbolLegend(m, l, mm)
            End Select
        Next
    End Sub

    Public Sub DrawLegendEntries(ByVal m As Integer, ByRef Num As Integer, ByRef Leg As ScatterPlots.LegendType, ByRef eLine() As ScatterPlots.ExtraLineStructure, ByRef Lin() As ScatterPlots.ActiveLineStructure, ByRef mm As System.Drawing.Graphics)

        Dim GrpCnt As Integer
        Dim i As Integer                  'counter
        Dim j As Integer                  'counter

        Dim MaxVertSpace As Single
        Dim IsActive As Integer
        Dim GetHeight As Single, GetSize As Single, Dif As Single
        Dim GetWidthText As Single
        Dim MaxSymbolHeight As Single
        Dim MaxEntry As Integer
        Dim HortPos As Single

        Dim LineWidth As Integer
        Dim SymbolXStart As Integer,
        SymbolXEnd As Integer
        Dim SymbolYStart As Integer
        Dim SymbolYEnd As Integer
        Dim CenterSymbol As Integer

        Dim PosX As Single
        Dim PosY As Integer
        Dim TitleHeight As Single
        Dim TitleWidth As Single
        Dim GotLine As ScatterPlots.LineGroupsStructure
        Dim T9 As ScatterPlots.TextLineStructure
        Dim T As ScatterPlots.TextLineStructure
        Dim ExtraSpace As Single
        Dim AddBoarderExtraSpace As Single

        T.Initialize()
        T9.Initialize()

        ' Labels start at 1; index 0 holds the shared defaults read below.
        For i = 1 To Leg.NumVLab
            GrpCnt = 0
            With Leg.VLab(i)

                'Determines if line is active
                IsActive = 0
                ' A regular line counts only when Active is set and all four endpoints pass
                ' IsNumeric, since Numeric multiplies Active to 0 otherwise; extra lines use their
                ' Active flag alone.
                If i <= Num Then
                    Dim Numeric As Integer = 0
                    If IsNumeric(Lin(i).X1) And IsNumeric(Lin(i).X2) And IsNumeric(Lin(i).Y1) And IsNumeric(Lin(i).Y2) Then
                        Numeric = 1
                    End If
                    IsActive = Lin(i).Active * Numeric
                Else
                    IsActive = eLine(i - Num).Active
                End If

                ' Hidden or inactive entries jump past the EntryId increment, so they take no slot
                ' in Leg.Entry.
                If .Show = 0 Or IsActive = 0 Then GoTo NextRecord


                ' Column breaks are decided only in the measuring pass.
                If m = 1 Then
                    Call LegendDrawer.CheckNewColumn(GrpCnt, Leg.VLab(i).NewColumn, Leg)
                End If
                If .CustomTitle = 1 Then T9 = CType(.Title.Clone(), ScatterPlots.TextLineStructure)
                ' The sample line is a clone, because its width and group are overwritten below
                ' for the legend.
                If i <= Num Then GotLine = CType(Lin(i).Line.Clone(), ScatterPlots.LineGroupsStructure) Else GotLine = CType(eLine(i - Num).Line.Clone(), ScatterPlots.LineGroupsStructure)

                ' Without a custom font the text starts from the default label text. Colour source
                ' 1 instead takes the line's first group fill colour and transparency, so the
                ' label matches its line.
                If .CustomFont = 0 Then
                    T = CType(Leg.VLab(0).TxT.Clone(), ScatterPlots.TextLineStructure)
                    Select Case Leg.VLabColorSource
                        Case 0
                            T.Color = Leg.VLab(0).TxT.Color
                        Case 1
                            T.Color = AxisDrawer.GetFillColor(GotLine.Group(0).Fill)
                            T.Transparency = GotLine.Group(0).Transparency
                    End Select
                Else
                    T = CType(.TxT.Clone(), ScatterPlots.TextLineStructure)
                End If

                ' Layout comes from the default or the label's own text; the vertical alignment
                ' for the chosen layout type is then forced to 0.
                If .CustomLayout = 0 Then
                    AxisDrawer.CopyTextLayout(Leg.VLab(0).TxT, T)
                Else
                    AxisDrawer.CopyTextLayout(.TxT, T)
                End If
                j = T.LayType
                T.VertAlign(j) = 0

                ' The label text is always the entry's own, whatever font and layout it borrowed.
                T.Text = Leg.VLab(i).TxT.Text

                ' Each shown entry takes the next slot number, continuing from entries drawn
                ' earlier in the same legend.
                Leg.EntryId = Leg.EntryId + 1

                Select Case m
                    Case 1
                        ' Pass 1 measures title and text and stores the sizes on the label; passes
                        ' 2 and 3 read them back instead of measuring again. Leg.MaxTHeight keeps
                        ' the tallest label text.
                        Leg.NumEntries = Leg.NumEntries + 1
                        If .CustomTitle = 1 Then
                            PlotMath.MeasureText(T9, .TitleWidth, .TitleHeight, mm)
                        Else
                            .TitleWidth = 0
                            .TitleHeight = 0
                        End If
                        TitleHeight = .TitleHeight
                        TitleWidth = .TitleWidth
                        PlotMath.MeasureText(T, .TWidth, .THeight, mm)

                        If .THeight > Leg.MaxTHeight Then Leg.MaxTHeight = .THeight
                        GetWidthText = .TWidth

                        GetHeight = .THeight

                        ' Sample line length is the default unless the label has its own.
                        If Leg.VLab(i).CustomLength = 0 Then
                            .LineLength = Leg.VLab(0).Length
                        Else : .LineLength = Leg.VLab(i).Length
                        End If

                        ' Width precedence, lowest first: the line's own style, then the default
                        ' width when VLabWidthSource = 1, then the label's custom width.
                        .LineWidth = GotLine.Group(0).Style.Width
                        If Leg.VLabWidthSource = 1 Then
                            .LineWidth = Leg.VLab(0).Width

                        End If
                        If Leg.VLab(i).CustomWidth = 1 Then
                            .LineWidth = Leg.VLab(i).Width

                        End If
                        GotLine.Grp = 0

                    Case 2
                        GetWidthText = .TWidth
                        GetHeight = .THeight
                        TitleHeight = .TitleHeight
                        TitleWidth = .TitleWidth
                        GotLine.Group(0).Style.Width = CInt(.LineWidth)

                    Case 3
                        GetWidthText = .TWidth
                        GetHeight = .THeight
                        TitleHeight = .TitleHeight
                        TitleWidth = .TitleWidth

                        GotLine.Grp = 0
                End Select

                ' Row height is the larger of text height and 1.2 × line width, e.g. text 14 and
                ' width 20 give 24. With VertSpacingType 0, passes 2 and 3 use the shared
                ' MaxBoxHeight instead, so every row is equally tall.
                ExtraSpace = 1.2
                Select Case Leg.VertSpacingType
                    Case 0
                        Select Case m
                            Case 1
                                GetSize = MathHelper.Max(GetHeight, (.LineWidth * ExtraSpace))
                            Case 2, 3
                                GetSize = Leg.MaxBoxHeight
                        End Select
                    Case 1
                        GetSize = MathHelper.Max(GetHeight, (.LineWidth * ExtraSpace))
                End Select

                ' Grows the entry table ahead of EntryId with 10 spare slots; e.g. an 11-slot
                ' table (bound 10) is grown to bound 21 once EntryId reaches 11.
                If Leg.Entry Is Nothing Then ReDim Leg.Entry(10)
                MaxEntry = Leg.Entry.Count - 1
                If MaxEntry < 0 Then MaxEntry = 0
                If MaxEntry < Leg.EntryId Then ReDim Preserve Leg.Entry(Leg.EntryId + 10)

                Select Case m
                    Case 1
                        If Leg.VLab(i).ShowVertSpace Then Leg.Entry(Leg.EntryId).VerticalSpace = Leg.VLab(i).VerticalSpace
                    Case 2
                        ' Pass 2 stores the entry's titles, text width and sample length (as
                        ' WidthSymbol). Height first holds the starting VertPosition and becomes
                        ' the real height at the end of the loop body.
                        MaxVertSpace = .LineLength
                        With Leg.Entry(Leg.EntryId)
                            .Height = Leg.VertPosition
                            .TitleHeight = TitleHeight
                            .TitleWidth = TitleWidth
                            .WidthText = GetWidthText
                            .WidthSymbol = MaxVertSpace
                            If Leg.VLab(i).ShowVertSpace Then .VerticalSpace = Leg.VLab(i).VerticalSpace
                        End With

                    Case 3
                        ' LineWidth here holds the sample line's length in pixels; the stroke
                        ' width goes into the style.
                        LineWidth = CInt(.LineLength)
                        GotLine.Group(0).Style.Width = CInt(.LineWidth)

                        ' In orientation 1 the row uses the entry's MaxHeight, so entries side by
                        ' side share a height; otherwise the entry's own row size is used.
                        If Leg.Orientation = 1 Then
                            MaxSymbolHeight = Leg.Entry(Leg.EntryId).MaxHeight
                        Else : MaxSymbolHeight = GetSize
                        End If

                        ' Top of the entry: legend top, inside margin index 2, legend title
                        ' height, spacing before, and the entry's Vert offset from layout.
                        SymbolYStart = Leg.Top + (Leg.MarginInside(2)) + Leg.THeightTitle + Leg.SpacingBefore + Leg.Entry(Leg.EntryId).Vert

                        ' A custom title is drawn over the entry's full width; in vertical
                        ' orientation it pushes the sample line down by its height.
                        If Leg.VLab(i).CustomTitle = 1 Then
                            TitleWidth = Leg.Entry(Leg.EntryId).WidthEntry
                            PosX = Leg.Left + Leg.MarginInside(0) + Leg.Entry(Leg.EntryId).HortSymbol
                            AxisUtil.DrawText(T9, TitleWidth, TitleHeight, CInt(PosX), SymbolYStart, 1, mm)
                            If Leg.Orientation = 0 Then SymbolYStart = CInt(SymbolYStart + TitleHeight)
                        End If
                        ' In orientation 1 every entry drops by the row's largest title height, so
                        ' lines in one row line up whether or not each has a title.
                        If Leg.Orientation = 1 Then SymbolYStart = SymbolYStart + Leg.Entry(Leg.EntryId).MaxTitleHeight

                        ' The sample is a flat line at half the symbol height, since both y
                        ' arguments are equal.
                        SymbolYEnd = CInt(SymbolYStart + MaxSymbolHeight / 2)
                        CenterSymbol = SymbolYEnd

                        SymbolXStart = CInt(Leg.Left + Leg.MarginInside(0) + Leg.Entry(Leg.EntryId).HortSymbol)
                        ' Centres the line in its symbol column, e.g. SymbolSpace 40 and length 30
                        ' move it 5 pixels right.
                        SymbolXStart = CInt(SymbolXStart + (Leg.Entry(Leg.EntryId).SymbolSpace - LineWidth) / 2)

                        SymbolXEnd = SymbolXStart + LineWidth

                        Call PlotShapeDrawer.DrawLegendLine(0, SymbolXStart, SymbolYEnd, SymbolXEnd, CenterSymbol, GotLine, mm)
                        PosX = Leg.Left + Leg.MarginInside(0) + Leg.Entry(Leg.EntryId).HortText

                        ' Text shorter than the tallest label moves right by 15% of the height
                        ' gap, e.g. heights 10 against 20 add 1.5 pixels.
                        If GetHeight < Leg.MaxTHeight Then
                            AddBoarderExtraSpace = Abs(Leg.MaxTHeight - GetHeight)
                            PosX = CSng(PosX + (AddBoarderExtraSpace * 0.15))
                        End If
                        ' PosY adds half the gap between symbol and text height, then half the gap
                        ' between row size and text height when the text is shorter. With both 24
                        ' and text 14 it ends 10 below the entry top.
                        PosY = CInt(SymbolYStart + Abs(MaxSymbolHeight - GetHeight) / 2)

                        If GetHeight < MaxSymbolHeight Then
                            Dif = Abs(GetSize - GetHeight)
                            PosY = CInt(PosY + (Dif * 0.5))
                        End If

                        AxisUtil.DrawText(T, GetWidthText, GetSize, CInt(PosX), PosY, 1, mm)

                End Select


                ' Advance the running position by the same row size as above, then the spacing
                ' before and after; in vertical orientation the label's extra space is added too.
                Select Case Leg.VertSpacingType
                    Case 0
                        Select Case m
                            Case 1
                                Leg.VertPosition = CInt(Leg.VertPosition + GetSize)
                            Case 2, 3
                                Leg.VertPosition = CInt(Leg.VertPosition + Leg.MaxBoxHeight)
                        End Select
                    Case 1
                        Leg.VertPosition = CInt(Leg.VertPosition + GetSize)
                End Select

                'Add in Spacing between Labels
                Leg.VertPosition = Leg.VertPosition + (Leg.SpacingBefore + Leg.SpacingAfter)

                If Leg.Orientation = 0 AndAlso Leg.VLab(i).ShowVertSpace Then
                    Leg.VertPosition = Leg.VertPosition + Leg.VLab(i).VerticalSpace
                End If

                Select Case m
                    Case 1
                        ' Passes 1 and 2 keep the tallest row size, which pass 3 uses for uniform
                        ' spacing under VertSpacingType 0.
                        If GetSize > Leg.MaxBoxHeight Then Leg.MaxBoxHeight = GetSize
                        HortPos = Leg.HortPosition + GetWidthText
                    Case 2
                        ' Turn the start position saved above into the entry's height, including
                        ' spacing and any extra vertical space.
                        Leg.Entry(Leg.EntryId).Height = Leg.VertPosition - Leg.Entry(Leg.EntryId).Height
                        If GetSize > Leg.MaxBoxHeight Then Leg.MaxBoxHeight = GetSize
                        HortPos = Leg.HortPosition + GetWidthText
                    Case 3
                End Select
            End With
NextRecord:

        Next

    End Sub
End Module
End Namespace
