' Stand-ins for the procedure classes that the run switch (FENBEFEN.PanelFrm.RunProcedure) names
' and the first commit does not hold, then for the entry methods of the classes it holds without
' the entry (their panel reading and data loading are not in the first commit either). Each entry
' throws NotImplementedException naming its procedure until the class is written.
Namespace Reporting

    ''' <summary>Procedure 29.</summary>
    Friend NotInheritable Class CodeTableReport
        Friend Sub BuildTable(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (CodeTableReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 30.</summary>
    Friend NotInheritable Class PowerReport2
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PowerReport2) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 31.</summary>
    Friend NotInheritable Class PowerReport3
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PowerReport3) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 32.</summary>
    Friend NotInheritable Class GoodnessOfFitReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (GoodnessOfFitReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 33. As a namespace member it is found before the unused structure
    ''' PatternCatalog.ReportData, which the run switch used to reach.</summary>
    Friend NotInheritable Class ReportData
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportData) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 54.</summary>
    Friend NotInheritable Class PlotReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PlotReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 61.</summary>
    Friend NotInheritable Class RulerBuilder
        Friend Sub BuildRulers(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (RulerBuilder) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 96.</summary>
    Friend NotInheritable Class BreakReportBuilder
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (BreakReportBuilder) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 99.</summary>
    Friend NotInheritable Class PooledZReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PooledZReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 104.</summary>
    Friend NotInheritable Class ReportBuilder29
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder29) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 105.</summary>
    Friend NotInheritable Class ReportBuilder7
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder7) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 136.</summary>
    Friend NotInheritable Class SalesComparisonCalculator
        Friend Sub GenerateReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SalesComparisonCalculator) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 300.</summary>
    Friend NotInheritable Class BoxCoxScatterReport
        Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (BoxCoxScatterReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 301.</summary>
    Friend NotInheritable Class BoxCoxAnalysis
        Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (BoxCoxAnalysis) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 302.</summary>
    Friend NotInheritable Class BoxCoxReport
        Friend Sub RunBoxCoxAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (BoxCoxReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 86: the class is here, its entry is not.</summary>
    Partial Class SampleBuffer
        Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SampleBuffer) is not in this build")
        End Sub
    End Class

End Namespace
