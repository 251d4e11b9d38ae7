Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Procedure 319: the stem-and-leaf plot of each variable of the panel (cell 1), its values
''' repeated by a frequency variable where one is named (cell 2), drawn by
''' StemLeafPlot.BuildStemLeafPlot with the panel's line width, fence multiplier, number of stems,
''' leaf step, stem style and order (cells 3 to 8).
''' </summary>
Friend NotInheritable Class StemLeafClass

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim plot As Factors.PlotState
        Dim values() As Double = Nothing
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
        If count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim frequency As Integer = SpecParser.ReadFirstValue(0, CStr(cells(2).Values(0)))
        plot.LineWidth = CInt(MathHelper.ReadDouble(cells(3).Values(0)))
        plot.FenceMultiplier = MathHelper.ReadDouble(cells(4).Values(0))
        plot.IntervalCount = CInt(MathHelper.ReadDouble(cells(5).Values(0)))
        plot.ScaleIndex = CInt(MathHelper.ReadDouble(cells(6).Values(0)))
        plot.StemStyle = CInt(MathHelper.ReadDouble(cells(7).Values(0)))
        plot.ReverseOrder = CInt(cells(8).Values(0))

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ' Depth and stem right-aligned, the leaves left-aligned after the stem.
        ReportPrinter.SetRulerSixTabStops(Rulers(3), 13, 0.5, 1.5, 2.5, 2.75, 0, 0, 0, 0, 1, 1, 0, 0, 0, 0)
        For v As Integer = 1 To count
            Dim n As Integer = ReadValues(variables(v).Var.VarNo, frequency, values)
            ArraySorter.Sort(n, values)
            plot.UnitName = ProcedureSteps.VariableName(variables(v).Var.VarNo)
            StemLeafPlot.BuildStemLeafPlot(n, values, plot)

            ProcedureSteps.NextPage(v, HeData)
            ProcedureSteps.WriteTitle(Labels(1), plot.UnitName, "", HeData, Rulers)
            ReportPrinter.ApplyTabStops(Rulers(3), HeData)
            ProcedureSteps.WriteHeading(New Object() {"Depth", "Stem", "Leaves"}, HeData)
            If plot.OutlierCounts(0) > 0 Then ProcedureSteps.WriteCells(New Object() {plot.OutlierCounts(0), "Low", plot.OutlierValues(0)}, HeData)
            For k As Integer = 1 To plot.RowCount
                ProcedureSteps.WriteCells(New Object() {plot.Rows(k).Depth, plot.Rows(k).Stem, plot.Rows(k).Leaves}, HeData)
            Next k
            If plot.OutlierCounts(1) > 0 Then ProcedureSteps.WriteCells(New Object() {plot.OutlierCounts(1), "High", plot.OutlierValues(1)}, HeData)
            ReportPrinter.WriteBlankLine(HeData)
            ReportPrinter.WriteCells("Stem unit", 0, plot.StemUnit, 0, "Leaf unit", 0, plot.LeafUnit, 0, HeData)
            ReportPrinter.WriteCells(plot.ScaleDescription, 0, HeData)
            ReportPrinter.WriteSectionBreaks(HeData)
        Next v
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>
    ''' The variable's values, each repeated as often as the frequency variable says in its row
    ''' (DistributionEstimators.ExpandFrequencies) where one is named. Returns their number.
    ''' </summary>
    Friend Shared Function ReadValues(ByVal varNo As Integer, ByVal frequency As Integer, ByRef values() As Double) As Integer
        If frequency < 1 Then Return ProcedureSteps.ReadSample(varNo, values)
        Dim data() As Double = Nothing
        Dim counts() As Double = Nothing
        Dim n As Integer = ProcedureSteps.ReadPairs(varNo, frequency, data, counts)
        Dim total As Double = 0
        For k As Integer = 1 To n
            counts(k) = Math.Max(0, Math.Round(counts(k)))
            total += counts(k)
        Next k
        Dim expanded As Integer = 0
        Dim done As Integer = 0
        ReDim values(0)
        DistributionEstimators.ExpandFrequencies(n, total, expanded, 0, data, counts, values, done)
        Return expanded
    End Function

End Class
End Namespace
