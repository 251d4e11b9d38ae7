Namespace Reporting
Partial Friend NotInheritable Class ChartLayout

    ''' <summary>The rulers the report's tables use (slots 1 to 11).</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(_rulers, 11)
    End Sub

    ''' <summary>
    ''' The cell of the model table for the levels in Ends (0 for a factor the term leaves out),
    ''' numbered as ComputeEffects numbers PlotValues and Marks.
    ''' </summary>
    Private Function EffectCell() As Integer
        Dim cell As Integer
        TableBuilder.ComputeWeightedSumOfModel(_options, Ends, IndexMap, cell)
        Return cell
    End Function

    ''' <summary>
    ''' The means of each active term's level combinations (and the grand mean), with their
    ''' counts, as ComputeEffects leaves them in PlotValues and Marks.
    ''' </summary>
    Private Sub WriteFolds()
        Dim letters As String, combos As Integer, rest As Integer, factorNo As Integer
        Dim levelText As String, cell As Integer
        HeSettings.FirstSectionTitle = 1
        HeSettings.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(HeSettings)
        ReportPrinter.ApplyTabStops(_rulers(7), HeSettings)
        ReportPrinter.ApplyFormatting(HeSettings, 1, 1)
        ReportPrinter.WriteSection("Means", "Means", 0, HeSettings)
        ReportPrinter.ApplyFormatting(HeSettings, 1, 0)
        ReportPrinter.WriteCells("Term", 0, "Level", 0, "Count", 0, "Mean", 0, HeSettings)
        ReportPrinter.ApplyFormatting(HeSettings, 0, 0)
        ReportPrinter.WriteCells(ColumnWriter.FormatFactor(Effects(Tally), Batch, 0), 0, "", 0, _options.TotalCount, 0, ValueFormatter.FormatValue(PlotValues(0), StringTable.GetString(894086)), 0, HeSettings)
        For [End] = 1 To _options.NumTerms
            If IsActive([End]) <> 1 Then Continue For
            letters = LabelTable([End], 0)
            combos = 1
            For CharIndex = 1 To Len(letters)
                combos *= LevelCounts(Asc(Mid(letters, CharIndex, 1)) - 64)
            Next CharIndex
            For Code = 0 To combos - 1
                ReDim Ends(_options.NumFactors)
                rest = Code
                levelText = ""
                For CharIndex = 1 To Len(letters)
                    factorNo = Asc(Mid(letters, CharIndex, 1)) - 64
                    Ends(factorNo) = rest Mod LevelCounts(factorNo) + 1
                    rest \= LevelCounts(factorNo)
                    levelText = levelText & IIf(CharIndex > 1, ",", "") & CStr(Dataset(factorNo, Ends(factorNo)))
                Next CharIndex
                cell = EffectCell()
                If Marks(cell) > 0 Then
                    ReportPrinter.WriteCells(letters, 0, levelText, 0, Marks(cell), 0, ValueFormatter.FormatValue(PlotValues(cell), StringTable.GetString(894086)), 0, HeSettings)
                End If
            Next Code
        Next [End]
        ReportPrinter.WriteBlankLine(HeSettings)
    End Sub

    ''' <summary>
    ''' Plots the means of term [End]: a main effect over the levels of its factor (into Aliases),
    ''' a two-way term with the factor at letter Height across and the one at letter LevelI as
    ''' lines (into Descriptions), as the model predicts them in PlotValues.
    ''' </summary>
    Private Sub PlotEffect()
        Dim letters As String = LabelTable([End], 0)
        Dim across As Integer = Asc(Mid(letters, Height, 1)) - 64
        Dim lines As Integer = Asc(Mid(letters, LevelI, 1)) - 64
        Dim responseName As String = ColumnWriter.FormatFactor(Effects(Tally), Batch, 0)
        Dim acrossName As String = ColumnWriter.FormatFactor(_factors(across), Batch, 0)
        Dim settings As String = ""
        Dim acrossNames(LevelCounts(across)) As String
        For Column = 1 To LevelCounts(across)
            acrossNames(Column) = CStr(Dataset(across, Column))
        Next Column
        ReDim Ends(_options.NumFactors)
        If Len(letters) = 1 Then
            Dim means(LevelCounts(across)) As Double
            For Column = 1 To LevelCounts(across)
                Ends(across) = Column
                means(Column) = PlotValues(EffectCell())
            Next Column
            ReportWriter4.WriteMeanPlot(LevelCounts(across), means, acrossNames, acrossName, responseName, StringTable.GetString(892546) & responseName, "", BoxPlotInput)
            ReportWriter4.ShowPlotForm(49, 2, LevelCounts(across), BoxPlotInput, LinesDrawn, Aliases, settings, 0, Panel, False)
        Else
            Dim lineNames(LevelCounts(lines)) As String
            Dim table(LevelCounts(across), LevelCounts(lines)) As Double
            For Row2 = 1 To LevelCounts(lines)
                lineNames(Row2) = CStr(Dataset(lines, Row2))
                For Column = 1 To LevelCounts(across)
                    Ends(across) = Column
                    Ends(lines) = Row2
                    table(Column, Row2) = PlotValues(EffectCell())
                Next Column
            Next Row2
            ReportWriter4.WriteInteractionPlot(LevelCounts(across), LevelCounts(lines), table, acrossNames, lineNames, acrossName, responseName, ColumnWriter.FormatFactor(_factors(lines), Batch, 0), StringTable.GetString(892546) & responseName, "", BoxPlotInput)
            ReportWriter4.ShowPlotForm(50, 2, LevelCounts(across) * LevelCounts(lines), BoxPlotInput, Passes, Descriptions, settings, 0, Panel, False)
        End If
    End Sub

    ''' <summary>
    ''' Stores each used row's fitted cell mean, and its residual in the next column, from column
    ''' CellInfo.StoreFlag on.
    ''' </summary>
    Private Sub StoreResults()
        For Axis = Grid To Tick
            If LevelCodes(Axis) > 0 Then
                Visible = LevelCodes(Axis)
                TableBuilder.DecomposeValueByRadix(Visible, _options, LevelCounts, Ends)
                Scale = PlotValues(EffectCell())
                CellWriter.WriteNumber(Scale, Axis, CellInfo.StoreFlag)
                CellWriter.WriteNumber(Means(Axis) - Scale, Axis, CellInfo.StoreFlag + 1)
            End If
        Next Axis
    End Sub

End Class
End Namespace
