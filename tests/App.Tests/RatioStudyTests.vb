Imports System.Reflection
Imports Reporting

''' <summary>
''' The appraisal ratio study (procedure 370, AnalysisState2.BuildRatioReport): appraised values
''' (column 1) over sale prices (column 2), against statistics worked by hand.
''' </summary>
Public Class RatioStudyTests

    ''' <summary>
    ''' Ratios 0.8 0.9 0.95 1.05 1.2 (appraised 80 90 95 210 240 over 100 100 100 200 200): median
    ''' 0.95, absolute deviations 0.15 0.05 0 0.1 0.25 (COD 100 * 0.11 / 0.95), mean 0.98 and
    ''' weighted mean 715 / 700 (PRD 0.98 * 700 / 715, shown in percent).
    ''' </summary>
    <Fact>
    Public Sub MedianCodAndPrdOfTheSales()
        Dim report = Run({({"80", "100"}), ({"90", "100"}), ({"95", "100"}), ({"210", "200"}), ({"240", "200"})}, New AnalysisState2)
        ReportRun.AssertShows(report, 0.95, 0.0000001)
        ReportRun.AssertShows(report, 100 * 0.11 / 0.95, 0.0000001)
        ReportRun.AssertShows(report, 98.0 * 700 / 715, 0.0000001)
    End Sub

    ''' <summary>
    ''' Level 1 (column 3): ratios 0.8 0.9 1.0; level 2: 1.1 1.2 and 3.0, which the maximum ratio 2
    ''' sets aside. Level 2's median is 1.15; about the grand mean 1.0 the levels' sum of squares
    ''' is 3 * 0.1^2 + 2 * 0.15^2 = 0.075 on 1 df, within them 0.02 + 0.005 on 3 df: F = 9.
    ''' </summary>
    <Fact>
    Public Sub LevelsAndExcludedSales()
        Dim study As New AnalysisState2
        Dim report = Run({({"80", "100", "1"}), ({"90", "100", "1"}), ({"100", "100", "1"}), ({"110", "100", "2"}), ({"120", "100", "2"}), ({"300", "100", "2"})}, study, 12, "3", 128, 1, 10, "2", 70, 1, 71, 0.05, 30, 0.05)
        Dim removed = CType(GetType(AnalysisState2).GetField("RemovedValues", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(study), Factors.RemovedValueType())
        Assert.Equal(1, removed.Length - 1)
        Assert.Equal(6, removed(1).Row)
        ReportRun.AssertShows(report, 1.15, 0.0000001)
        ReportRun.AssertShows(report, 9, 0.0000001)
    End Sub

    ''' <summary>
    ''' Runs the study (one appraisal and one sale variable, ratios as fractions) with the ratio
    ''' statistics table on and the given cells set (cell 30 is also the power's level), and
    ''' returns its report.
    ''' </summary>
    Private Shared Function Run(ByVal rows()() As String, ByVal study As AnalysisState2, ParamArray settings() As Object) As String
        Dim cells = ReportRun.Cells(settings.Concat({15, 1, 5, 0, 2, "1", 3, "2", 27, 1, 132, 10, 134, 10}).ToArray())
        Return ReportRun.Report(rows, Sub(panel) study.BuildRatioReport(370, cells, panel))
    End Function

End Class
