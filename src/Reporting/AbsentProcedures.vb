' Stand-ins for the procedure classes that the run switch (FENBEFEN.PanelFrm.RunProcedure) names
' and the first commit does not hold, then for the entry methods of the classes it holds without
' the entry (their panel reading and data loading are not in the first commit either). Each entry
' throws NotImplementedException naming its procedure until the class is written.
Namespace Reporting

    ''' <summary>Procedure 1.</summary>
    Friend NotInheritable Class FactorialAnovaReport
        Friend Sub RenderChart(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (FactorialAnovaReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 3.</summary>
    Friend NotInheritable Class AlignmentTable
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (AlignmentTable) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 4.</summary>
    Friend NotInheritable Class ReportBuilder4
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder4) is not in this build")
        End Sub
    End Class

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

    ''' <summary>Procedure 11.</summary>
    Friend NotInheritable Class PowerReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PowerReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 18.</summary>
    Friend NotInheritable Class SignTestReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SignTestReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 19.</summary>
    Friend NotInheritable Class RankSumReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (RankSumReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 35.</summary>
    Friend NotInheritable Class RulerLayout
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (RulerLayout) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 36.</summary>
    Friend NotInheritable Class ForecastReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ForecastReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 37.</summary>
    Friend NotInheritable Class ReportBuilder15
        Friend Sub LoadChartInputs(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder15) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 38.</summary>
    Friend NotInheritable Class ChartBuilder3
        Friend Sub BuildChart(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ChartBuilder3) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 39.</summary>
    Friend NotInheritable Class ReportChartBuilder
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportChartBuilder) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 40.</summary>
    Friend NotInheritable Class PlotReport2
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PlotReport2) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 41.</summary>
    Friend NotInheritable Class PlotReport3
        Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PlotReport3) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 42.</summary>
    Friend NotInheritable Class PerformanceReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PerformanceReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 43.</summary>
    Friend NotInheritable Class SectionReportGenerator
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SectionReportGenerator) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 47.</summary>
    Friend NotInheritable Class ReportBuilder30
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder30) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedures 48, 53.</summary>
    Friend NotInheritable Class ReportBuilder10
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder10) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 50.</summary>
    Friend NotInheritable Class FitEngine
        Friend Sub RunFit(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (FitEngine) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 84.</summary>
    Friend NotInheritable Class ReportBuilder3
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder3) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 91.</summary>
    Friend NotInheritable Class EquivalenceReport2
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (EquivalenceReport2) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 92.</summary>
    Friend NotInheritable Class SurfacePlotDataLoader
        Friend Sub LoadPlotData(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SurfacePlotDataLoader) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 93.</summary>
    Friend NotInheritable Class ToleranceReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ToleranceReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 107.</summary>
    Friend NotInheritable Class VarianceReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (VarianceReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 108.</summary>
    Friend NotInheritable Class HotellingReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (HotellingReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 154.</summary>
    Friend NotInheritable Class ReportBuilder18
        Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder18) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 155.</summary>
    Friend NotInheritable Class T2Reporter
        Friend Sub Build(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (T2Reporter) is not in this build")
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

    ''' <summary>Procedure 184.</summary>
    Friend NotInheritable Class BudgetAllocationReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (BudgetAllocationReport) is not in this build")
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

    ''' <summary>Procedure 260.</summary>
    Friend NotInheritable Class OrdinalRegressionReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (OrdinalRegressionReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 282.</summary>
    Friend NotInheritable Class PieChartReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PieChartReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 287.</summary>
    Friend NotInheritable Class ReportBuilder28
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder28) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 298.</summary>
    Friend NotInheritable Class CrosstabBuilder
        Friend Sub BuildCrosstab(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (CrosstabBuilder) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 304.</summary>
    Friend NotInheritable Class ReportGenerator
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportGenerator) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedures 309, 310, 314, 315.</summary>
    Friend NotInheritable Class BoxPlotLabelledExporter
        Friend Sub BuildChart(ByVal formType As FENBEFEN.Enums._FormType, ByVal formOption As ReportWriter4.FormOption, ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (BoxPlotLabelledExporter) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedures 340, 341, 342, 343, 344, 345, 346, 347, 348.</summary>
    Friend NotInheritable Class PrecisionReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PrecisionReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 46: the class is here, its entry is not.</summary>
    Partial Class GridBuilder
        Friend Sub BuildGrid(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (GridBuilder) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 261: the class is here, its entry is not.</summary>
    Partial Class GroupTableBuilder
        Friend Sub BuildRosePlot(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (GroupTableBuilder) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 297: the class is here, its entry is not.</summary>
    Partial Class SectionModel
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SectionModel) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 299: the class is here, its entry is not.</summary>
    Partial Class FrameAnalysis
        Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (FrameAnalysis) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedures 427, 429, 430: the class is here, its entry is not.</summary>
    Partial Class BoxPlotDataBuilder
        Friend Sub BuildModel(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (BoxPlotDataBuilder) is not in this build")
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
