Namespace Reporting

''' <summary>
''' Box-Cox transformation of a single sample (procedure 300): the values of cell 1 about their
''' mean, by BoxCoxReport.Analyze.
''' </summary>
Friend NotInheritable Class BoxCoxScatterReport

    Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim y() As Double = Nothing
        Dim rows() As Integer = Nothing
        Dim yVar As Integer = SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0)))
        If yVar < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        ProcedureSteps.ReadSample(yVar, y, rows)
        BoxCoxReport.Analyze(procedureId, cells, panel, "", yVar, y.Skip(1).ToArray(), rows.Skip(1).ToArray(),
            Function(z) z.Sum(Function(v) (v - z.Average()) ^ 2))
    End Sub

End Class

End Namespace
