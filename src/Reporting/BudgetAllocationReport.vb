Namespace Reporting
''' <summary>
''' Procedure 184: time calculations, the time from the date or time in the start variable (cell
''' 1) to the one in the end variable (cell 2) of each row the filter allows, in the unit of cell
''' 3 (0 days, 1 hours, 2 minutes, 3 seconds, 4 weeks, 5 years of 365.25 days), stored in the
''' variable of cell 4 where one is named. The report: each row's times (check box 6) and their
''' count, mean, least and greatest (7), in the decimals of cell 5.
''' </summary>
Friend NotInheritable Class BudgetAllocationReport

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel, id As Integer = procedureId
        PlotTableReport.Run(Sub() Elapsed(id, settings, owner))
    End Sub

    Private Sub Elapsed(ByVal procedureId As Integer, ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim start As Factors.FactorType = PlotGroups.Column(cells(1).Values(0))
        Dim finish As Factors.FactorType = PlotGroups.Column(cells(2).Values(0))
        If start.Var.VarNo < 1 OrElse finish.Var.VarNo < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim perDay() As Double = {1, 24, 1440, 86400, 1 / 7, 1 / 365.25}
        Dim unit As Integer = Math.Max(0, Math.Min(5, CInt(MathHelper.ReadDouble(cells(3).Values(0)))))
        Dim store As Factors.FactorType = PlotGroups.Column(cells(4).Values(0))
        Dim valueFormat As String = ValueFormatter.GetFormat(cells(5).Values(0), 0)
        start.Var.InternalType = FENBEFEN.Enums._InternalType.Date
        finish.Var.InternalType = FENBEFEN.Enums._InternalType.Date
        Dim rows As New List(Of Object()), times As New List(Of Double)
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            start.Var.Row = row
            finish.Var.Row = row
            Dim a As Double = CDbl(CellWriter.GetValue(start.Var)), b As Double = CDbl(CellWriter.GetValue(finish.Var))
            If start.Var.IsMissing OrElse finish.Var.IsMissing Then Continue For
            Dim time As Double = (b - a) * perDay(unit)
            times.Add(time)
            rows.Add({row, DateTime.FromOADate(a).ToString(), DateTime.FromOADate(b).ToString(), ValueFormatter.FormatValue(time, valueFormat)})
            If store.Var.VarNo > 0 Then CellWriter.SetValue(time, row, store.Var.VarNo)
        Next
        Dim texts() As String = Nothing
        ValueTools.LoadLabels(procedureId, texts)
        Dim report As New PlotTableReport()
        If CInt(MathHelper.ReadDouble(cells(6).Values(0))) <> 0 Then report.WriteTable(texts(1), "Times", {"Row", "Start", "End", "Time"}, rows)
        If CInt(MathHelper.ReadDouble(cells(7).Values(0))) <> 0 AndAlso times.Count > 0 Then
            report.WriteTable(texts(1), "Summary", {"Count", "Mean", "Least", "Greatest"},
                New List(Of Object()) From {New Object() {times.Count, ValueFormatter.FormatValue(times.Average(), valueFormat), ValueFormatter.FormatValue(times.Min(), valueFormat), ValueFormatter.FormatValue(times.Max(), valueFormat)}})
        End If
        report.Finish(panel)
    End Sub

End Class
End Namespace
