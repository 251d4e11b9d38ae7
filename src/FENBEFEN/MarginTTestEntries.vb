Imports Reporting

Namespace FENBEFEN

''' <summary>Procedure 312: the paired t test for equivalence (MarginTTests).</summary>
Friend NotInheritable Class TTestPairedEq
    Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        MarginTTests.Run(procedureId, cells, panel, MarginTTests.Design.Paired, MarginTTests.Hypothesis.Equivalence)
    End Sub
End Class

''' <summary>Procedure 313: the paired t test for non-inferiority (MarginTTests).</summary>
Friend NotInheritable Class TTestPairedNI
    Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        MarginTTests.Run(procedureId, cells, panel, MarginTTests.Design.Paired, MarginTTests.Hypothesis.NonInferiority)
    End Sub
End Class

''' <summary>Procedure 410: the paired t test for superiority (MarginTTests).</summary>
Friend NotInheritable Class TTestPairedSup
    Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        MarginTTests.Run(procedureId, cells, panel, MarginTTests.Design.Paired, MarginTTests.Hypothesis.Superiority)
    End Sub
End Class

''' <summary>Procedure 411: the one-sample t test for non-inferiority (MarginTTests).</summary>
Friend NotInheritable Class TTest1NI
    Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        MarginTTests.Run(procedureId, cells, panel, MarginTTests.Design.OneSample, MarginTTests.Hypothesis.NonInferiority)
    End Sub
End Class

''' <summary>Procedure 412: the one-sample t test for superiority (MarginTTests).</summary>
Friend NotInheritable Class TTest1Sup
    Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        MarginTTests.Run(procedureId, cells, panel, MarginTTests.Design.OneSample, MarginTTests.Hypothesis.Superiority)
    End Sub
End Class

''' <summary>Procedure 413: the one-sample t test for equivalence (MarginTTests).</summary>
Friend NotInheritable Class TTest1Eq
    Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        MarginTTests.Run(procedureId, cells, panel, MarginTTests.Design.OneSample, MarginTTests.Hypothesis.Equivalence)
    End Sub
End Class

End Namespace
