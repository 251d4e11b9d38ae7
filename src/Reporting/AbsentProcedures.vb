' Stand-ins for the procedure classes that the run switch (FENBEFEN.PanelFrm.RunProcedure) names
' and the first commit does not hold, then for the entry methods of the classes it holds without
' the entry (their panel reading and data loading are not in the first commit either). Each entry
' throws NotImplementedException naming its procedure until the class is written.
Namespace Reporting

    ''' <summary>Procedure 6.</summary>
    Friend NotInheritable Class DendrogramBuilder
        Friend Sub BuildClusterPlot(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (DendrogramBuilder) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 7.</summary>
    Friend NotInheritable Class ClusterAnalysis
        Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ClusterAnalysis) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 8.</summary>
    Friend NotInheritable Class ReportBuilder17
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder17) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 9.</summary>
    Friend NotInheritable Class ProportionTestReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ProportionTestReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 10.</summary>
    Friend NotInheritable Class SplineSolver
        Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SplineSolver) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 18.</summary>
    Friend NotInheritable Class SignTestReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SignTestReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 177.</summary>
    Friend NotInheritable Class FitReportBuilder
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (FitReportBuilder) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 182.</summary>
    Friend NotInheritable Class CrossOverReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (CrossOverReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 202.</summary>
    Friend NotInheritable Class DistanceReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (DistanceReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 203.</summary>
    Friend NotInheritable Class QuasiLikelihoodReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (QuasiLikelihoodReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 282.</summary>
    Friend NotInheritable Class PieChartReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PieChartReport) is not in this build")
        End Sub
    End Class

    ' The mixed models' classes stay out of the build (StaysOut, see README): their model setup,
    ' covariance parsing, search and report sections are not in the first commit.

    ''' <summary>Procedure 201: the class stays out.</summary>
    Friend NotInheritable Class LinkageBatchRunner
        Friend Sub RunBatch(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (LinkageBatchRunner) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 288: the class stays out.</summary>
    Friend NotInheritable Class LinkageRunner
        Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (LinkageRunner) is not in this build")
        End Sub
    End Class

End Namespace
