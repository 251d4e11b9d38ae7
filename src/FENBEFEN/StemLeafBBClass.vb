Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Procedure 320: the back-to-back stem-and-leaf plot of two variables (cells 1 and 2), the first
''' one's leaves to the left of the stems and the second one's to the right, drawn by
''' StemLeafPlot.BuildBackToBackPlot with the panel's line width, fence multiplier, number of
''' stems, leaf step, stem style and order (cells 3 to 8).
''' </summary>
Friend NotInheritable Class StemLeafBBClass

    ''' <summary>
    ''' Labels(1), loaded per procedure by ValueTools.LoadLabels, becomes the report title.
    ''' </summary>
    Private Labels() As String
    ''' <summary>
    ''' HeData and Rulers are the report state that ProcedureSteps.BeginReport prepares and that
    ''' every later write call takes; Rulers(3) holds the three-column tab stops.
    ''' </summary>
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    ''' <summary>
    ''' Reads the two variables and the plot settings, sorts each sample, merges them into one array
    ''' with a parallel groups array, builds the plot from that, and then writes it as one page of
    ''' rows. Any runtime error jumps to Failed.
    ''' </summary>
    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Dim plot As Factors.PlotState
        Dim first() As Double = Nothing
        Dim second() As Double = Nothing
        Dim values() As Double = Nothing
        Dim groups() As Integer = Nothing
        Dim n As Integer
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.RefreshNames()
        ' A result below 1 means the cell named no variable, so both sides are checked before any
        ' data is read.
        Dim left As Integer = SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0)))
        Dim right As Integer = SpecParser.ReadFirstValue(0, CStr(cells(2).Values(0)))
        If left < 1 Or right < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        ' Cells 3 to 7 are read as numbers and rounded to whole numbers by CInt, except the fence
        ' multiplier, which stays fractional.
        plot.LineWidth = CInt(MathHelper.ReadDouble(cells(3).Values(0)))
        plot.FenceMultiplier = MathHelper.ReadDouble(cells(4).Values(0))
        plot.IntervalCount = CInt(MathHelper.ReadDouble(cells(5).Values(0)))
        plot.ScaleIndex = CInt(MathHelper.ReadDouble(cells(6).Values(0)))
        plot.StemStyle = CInt(MathHelper.ReadDouble(cells(7).Values(0)))
        plot.ReverseOrder = CInt(cells(8).Values(0))

        ' Each call returns its sample's size; both samples are sorted before MergeSortedSamples
        ' combines them into n values.
        Dim leftCount As Integer = ProcedureSteps.ReadSample(left, first)
        Dim rightCount As Integer = ProcedureSteps.ReadSample(right, second)
        ArraySorter.Sort(leftCount, first)
        ArraySorter.Sort(rightCount, second)
        HypothesisTests.MergeSortedSamples(leftCount, first, rightCount, second, n, values, groups)
        StemLeafPlot.BuildBackToBackPlot(n, values, groups, plot)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ' The first variable's leaves end at the stem, read from the stem outwards; the second's
        ' start after it.
        ReportPrinter.SetRulerSixTabStops(Rulers(3), 13, 0.5, 3.5, 4.25, 4.5, 0, 0, 0, 0, 1, 1, 0, 0, 0, 0)
        ProcedureSteps.WriteTitle(Labels(1), ProcedureSteps.VariableName(left), ProcedureSteps.VariableName(right), HeData, Rulers)
        ReportPrinter.ApplyTabStops(Rulers(3), HeData)
        ProcedureSteps.WriteHeading(New Object() {ProcedureSteps.VariableName(left), "Stem", ProcedureSteps.VariableName(right)}, HeData)
        ' Index 0 of the outlier arrays is the low end and index 1 the high end, so the Low line
        ' appears only when either side has low outliers.
        If plot.LeftOutlierCounts(0) + plot.RightOutlierCounts(0) > 0 Then
            ProcedureSteps.WriteCells(New Object() {plot.LeftOutlierValues(0), "Low", plot.RightOutlierValues(0)}, HeData)
        End If
        For k As Integer = 1 To plot.RowCount
            ' StrReverse flips the left leaves, so left leaves "123" print as "321", with 1 next
            ' to the stem.
            ProcedureSteps.WriteCells(New Object() {StrReverse(plot.Rows(k).LeftLeaves), plot.Rows(k).Stem, plot.Rows(k).RightLeaves}, HeData)
        Next k
        If plot.LeftOutlierCounts(1) + plot.RightOutlierCounts(1) > 0 Then
            ProcedureSteps.WriteCells(New Object() {plot.LeftOutlierValues(1), "High", plot.RightOutlierValues(1)}, HeData)
        End If
        ReportPrinter.WriteBlankLine(HeData)
        ReportPrinter.WriteCells("Stem unit", 0, plot.StemUnit, 0, "Leaf unit", 0, plot.LeafUnit, 0, HeData)
        ReportPrinter.WriteCells(plot.ScaleDescription, 0, HeData)
        ReportPrinter.WriteSectionBreaks(HeData)
        ProcedureSteps.EndReport(panel, HeData)
        ' Exit Sub keeps a finished report from falling through into Failed.
        Exit Sub

' Restores the default cursor before the error message, then refreshes the page display.
Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
