Namespace Reporting
''' <summary>
''' Procedure 93: the data report, a listing of the panel's variables (cell 1) in the rows the
''' filter allows, each value as the data sheet shows it, eight variables to a table, under the
''' title typed in cell 2.
''' </summary>
Friend NotInheritable Class ToleranceReport

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() List(settings, owner))
    End Sub

    Private Sub List(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim variables() As Factors.FactorType = PlotTableReport.Variables(cells(1).Values(0), 1119044)
        If variables Is Nothing Then Exit Sub
        Dim report As New PlotTableReport()
        For first As Integer = 1 To variables.Length - 1 Step 8
            Dim part = Enumerable.Range(first, Math.Min(8, variables.Length - first)).ToList()
            Dim rows As New List(Of Object())
            For row As Integer = 1 To CellWriter.GetCount()
                If Not FilterEngine.IsRowAllowed(row) Then Continue For
                Dim line As New List(Of Object) From {row}
                For Each v As Integer In part
                    variables(v).Var.Row = row
                    variables(v).Var.InternalType = FENBEFEN.Enums._InternalType.Text
                    variables(v).Var.formatflag = 1
                    line.Add(CellWriter.GetValue(variables(v).Var))
                Next
                rows.Add(line.ToArray())
            Next
            report.WriteTable(CStr(If(cells(2).Values(0), "")), "", {"Row"}.Concat(part.Select(Function(v) ProcedureSteps.VariableName(variables(v).Var.VarNo))).ToArray(), rows)
        Next
        report.Finish(panel)
    End Sub

End Class
End Namespace
