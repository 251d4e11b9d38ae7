Namespace Reporting
''' <summary>Procedure 317: the two-sample t test for equivalence (MarginTTests).</summary>
Friend NotInheritable Class RateReport
    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        MarginTTests.Run(procedureId, cells, panel, MarginTTests.Design.TwoSample, MarginTTests.Hypothesis.Equivalence)
    End Sub
End Class
End Namespace
