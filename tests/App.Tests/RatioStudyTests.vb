''' <summary>
''' The appraisal ratio study (procedure 370) run from its menu item: appraised values (column 1)
''' over sale prices (column 2), against statistics worked by hand.
''' </summary>
Public Class RatioStudyTests

    ''' <summary>
    ''' Ratios 0.8 0.9 0.95 1.05 1.2 (appraised 80 90 95 210 240 over 100 100 100 200 200): median
    ''' 0.95, absolute deviations 0.15 0.05 0 0.1 0.25 (COD 100 * 0.11 / 0.95), mean 0.98 and
    ''' weighted mean 715 / 700 (PRD 0.98 * 700 / 715, shown in percent).
    ''' </summary>
    <Fact>
    Public Sub MedianCodAndPrdOfTheSales()
        Dim report = Run({({"80", "100"}), ({"90", "100"}), ({"95", "100"}), ({"210", "200"}), ({"240", "200"})}, Sub(p) Return)
        ReportRun.AssertShows(report, 0.95, 0.0000001)
        ReportRun.AssertShows(report, 100 * 0.11 / 0.95, 0.0000001)
        ReportRun.AssertShows(report, 98.0 * 700 / 715, 0.0000001)
    End Sub

    ''' <summary>
    ''' Level 1 (column 3): ratios 0.8 0.9 1.0; level 2: 1.1 1.2 and 3.0, which the maximum ratio 2
    ''' sets aside (with it the median would be 1.2). Level 2's median is 1.15; about the grand mean
    ''' 1.0 the levels' sum of squares is 3 * 0.1^2 + 2 * 0.15^2 = 0.075 on 1 df, within them 0.02 +
    ''' 0.005 on 3 df: F = 9.
    ''' </summary>
    <Fact>
    Public Sub LevelsAndExcludedSales()
        Dim report = Run({({"80", "100", "1"}), ({"90", "100", "1"}), ({"100", "100", "1"}), ({"110", "100", "2"}), ({"120", "100", "2"}), ({"300", "100", "2"})},
            Sub(p)
                p.Textbox1(12).Text = "3"
                p.Checkbox1(128).CheckState = CheckState.Checked
                p.Textbox1(10).Text = "2"
                p.Checkbox1(70).CheckState = CheckState.Checked
            End Sub)
        ReportRun.AssertShows(report, 1.15, 0.0000001)
        ReportRun.AssertShows(report, 9, 0.0000001)
    End Sub

    ''' <summary>
    ''' Level 1: ratios 1.0 1.0; level 2: 0.9 0.9. No level has a spread, so the weighted test of
    ''' equal means has no weights: it shows no statistic (not NaN) and no verdict.
    ''' </summary>
    <Fact>
    Public Sub LevelsWithoutSpread()
        Dim report = Run({({"100", "100", "1"}), ({"100", "100", "1"}), ({"90", "100", "2"}), ({"90", "100", "2"})},
            Sub(p)
                p.Textbox1(12).Text = "3"
                p.Checkbox1(70).CheckState = CheckState.Checked
            End Sub)
        Assert.DoesNotContain("NaN", report)
        Assert.DoesNotContain(Reporting.StringTable.GetString(1299888), report)
    End Sub

    ''' <summary>
    ''' Runs the study from its menu item on the appraisal (column 1) and sale (column 2) variables,
    ''' as the panel starts (ratios as fractions, the ratio statistics table within 10 percent of the
    ''' median), setup setting the further fields, and returns its report.
    ''' </summary>
    Private Shared Function Run(ByVal rows()() As String, ByVal setup As Action(Of FENBEFEN.PanelFrm)) As String
        Return MultivariateTests.RunFromNavigator(rows, Function(n) n.P_370_AppRatios1a, 370,
            Sub(p)
                p.Textbox1(2).Text = "1"
                p.Textbox1(3).Text = "2"
                setup(p)
            End Sub)
    End Function

End Class
