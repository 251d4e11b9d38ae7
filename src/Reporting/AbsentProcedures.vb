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

    ''' <summary>Procedure 63.</summary>
    Friend NotInheritable Class ChartBuilder5
        Friend Sub RenderReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ChartBuilder5) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedures 74, 76, 79, 82, 88, 110, 111, 112, 113, 114, 115, 116, 117, 176, 391, 392.</summary>
    Friend NotInheritable Class AnovaReport
        Friend Sub RunAnalysis(ByVal formType As FENBEFEN.Enums._FormType, ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (AnovaReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 75.</summary>
    Friend NotInheritable Class ContourPlotter
        Friend Sub PlotContour(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ContourPlotter) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 78.</summary>
    Friend NotInheritable Class TrendTestReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (TrendTestReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 81.</summary>
    Friend NotInheritable Class RankReportWriter
        Friend Sub WriteReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (RankReportWriter) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 83.</summary>
    Friend NotInheritable Class ScatterPlotReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ScatterPlotReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 84.</summary>
    Friend NotInheritable Class ReportBuilder3
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder3) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedures 87, 109, 118, 119.</summary>
    Friend NotInheritable Class BoxPlotExporter
        Friend Sub BuildBoxPlot(ByVal formType As FENBEFEN.Enums._FormType, ByVal formOption As ReportWriter4.FormOption, ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (BoxPlotExporter) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 89.</summary>
    Friend NotInheritable Class EquivalenceReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (EquivalenceReport) is not in this build")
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

    ''' <summary>Procedure 100.</summary>
    Friend NotInheritable Class WeibullReport
        Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (WeibullReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 101.</summary>
    Friend NotInheritable Class WeibullReportBuilder2
        Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (WeibullReportBuilder2) is not in this build")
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

    ''' <summary>Procedure 106.</summary>
    Friend NotInheritable Class LowerLimitReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (LowerLimitReport) is not in this build")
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

    ''' <summary>Procedure 120.</summary>
    Friend NotInheritable Class MosaicPlotData
        Friend Sub Generate(ByVal formType As FENBEFEN.Enums._FormType, ByVal formOption As ReportWriter4.FormOption, ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (MosaicPlotData) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 136.</summary>
    Friend NotInheritable Class SalesComparisonCalculator
        Friend Sub GenerateReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SalesComparisonCalculator) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 147.</summary>
    Friend NotInheritable Class ReportBuilder
        Friend Sub GenerateReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 150.</summary>
    Friend NotInheritable Class SurvivalReportBuilder
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SurvivalReportBuilder) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 151.</summary>
    Friend NotInheritable Class ReportWriter2
        Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportWriter2) is not in this build")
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

    ''' <summary>Procedure 181.</summary>
    Friend NotInheritable Class PlotDataBuilder2
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PlotDataBuilder2) is not in this build")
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

    ''' <summary>Procedure 186.</summary>
    Friend NotInheritable Class ReportBuilder2
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ReportBuilder2) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 187.</summary>
    Friend NotInheritable Class XbarReportWriter
        Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (XbarReportWriter) is not in this build")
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

    ''' <summary>Procedure 262.</summary>
    Friend NotInheritable Class SurvivalTableBuilder
        Friend Sub LoadSurvivalReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SurvivalTableBuilder) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 263.</summary>
    Friend NotInheritable Class SurvivalReportWriter
        Friend Sub WriteReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SurvivalReportWriter) is not in this build")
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

    ''' <summary>Procedure 333.</summary>
    Friend NotInheritable Class ProportionColumnReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ProportionColumnReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedures 340, 341, 342, 343, 344, 345, 346, 347, 348.</summary>
    Friend NotInheritable Class PrecisionReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PrecisionReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 375.</summary>
    Friend NotInheritable Class PowerCalculator
        Friend Sub Calculate(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PowerCalculator) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 376.</summary>
    Friend NotInheritable Class InflatedPoissonReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (InflatedPoissonReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedures 387, 388.</summary>
    Friend NotInheritable Class CoincidenceReport
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (CoincidenceReport) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 46: the class is here, its entry is not.</summary>
    Partial Class GridBuilder
        Friend Sub BuildGrid(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (GridBuilder) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 86: the class is here, its entry is not.</summary>
    Partial Class SampleBuffer
        Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (SampleBuffer) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 180: the class is here, its entry is not.</summary>
    Partial Class PlotBuilder
        Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (PlotBuilder) is not in this build")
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
