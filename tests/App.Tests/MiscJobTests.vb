Imports Reporting

''' <summary>
''' Assorted procedures run as a user runs them: data typed into the sheet, the panel opened from
''' the navigator's menu item, its fields set (hidden default texts replaced), Run, and the report
''' read back against values worked independently (python3 / by hand).
''' </summary>
Public Class MiscJobTests

    ''' <summary>Every text box and combo box still showing a hidden default text is cleared.</summary>
    Private Shared Sub ClearHidden(ByVal p As FENBEFEN.PanelFrm)
        For Each box As Control In p.Textbox1.Cast(Of Control).Concat(p.Combobox1.Cast(Of Control))
            If box IsNot Nothing AndAlso box.Text.StartsWith("['") Then box.Text = ""
        Next
    End Sub

    ''' <summary>
    ''' Runs test (334) of 3 8 1 9 4 7 2 6 5 10 about its mean 5.5: ten runs of five above and five
    ''' below, exact chance of ten or more 2/C(10,5) = 0.007937 (two-sided 0.015873); normal mean
    ''' 6, variance 20/9, z 2.683282; nine runs up and down of ten values, as many or more in
    ''' 2 * 50521 of the 10! orders (0.027844). Run details: expected runs 6, up and down
    ''' (2 * 10 - 1) / 3 = 6.333333; 10 runs beside 9 up and down, 4 of them down; every run is
    ''' one long, so the run-length tables' row 1 holds 5 above, 5 below (10) and 5 up, 4 down (9).
    ''' </summary>
    <Fact>
    Public Sub RunsAboveAndBelowTheMeanAndUpAndDown()
        Dim rows()() As String = {({"3"}), ({"8"}), ({"1"}), ({"9"}), ({"4"}), ({"7"}), ({"2"}), ({"6"}), ({"5"}), ({"10"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_334_RunsAnalysis_1, 334,
            Sub(p)
                p.Textbox1(2).Text = "1"
                p.Checkbox1(9).CheckState = CheckState.Checked
                p.Checkbox1(10).CheckState = CheckState.Checked
            End Sub)
        ReportRun.AssertShows(report, 0.007937, 0.000001)
        ReportRun.AssertShows(report, 0.015873, 0.000001)
        ReportRun.AssertShows(report, 2.683282, 0.000001)
        ReportRun.AssertShows(report, 0.027844, 0.000001)
        Dim cell = StringTable.GetString(327389)
        Assert.Contains(StringTable.GetString(1285634) & cell & "6" & cell & StringTable.GetString(1285634) & cell & "6.33333333333333", report)
        Assert.Contains(StringTable.GetString(1285798) & cell & "10" & cell & StringTable.GetString(1285798) & cell & "9", report)
        Assert.Contains(StringTable.GetString(1286055) & cell & StringTable.GetString(198178) & "4", report)
        Assert.Contains(vbTab & "1" & vbTab & "5" & vbTab & "5" & vbTab & "10" & vbTab, report)
        Assert.Contains(vbTab & "1" & vbTab & "5" & vbTab & "4" & vbTab & "9" & vbTab, report)
    End Sub

    ''' <summary>
    ''' Runs test (334) of three categories, 1 3 3 2 2 2 2 (counts 1, 2 and 4): the largest count is
    ''' at most the others' sum plus one, so every value can start a run (2 3 2 3 2 1 2), at most 7.
    ''' </summary>
    <Fact>
    Public Sub RunsOfSeveralCategoriesMaximum()
        Dim rows()() As String = {({"1"}), ({"3"}), ({"3"}), ({"2"}), ({"2"}), ({"2"}), ({"2"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_334_RunsAnalysis_1, 334,
            Sub(p)
                p.Textbox1(1).Text = "2"
                p.Textbox1(2).Text = "1"
                p.Checkbox1(9).CheckState = CheckState.Checked
            End Sub)
        Assert.Contains(StringTable.GetString(1286227) & vbTab & "7" & vbTab, report)
    End Sub

    ''' <summary>
    ''' Two-means group sequential design (400), two-sided at 0.05 with the O'Brien-Fleming
    ''' boundary c / sqrt(t) at two equally spaced looks: c 1.977431 solved with the bivariate
    ''' normal (correlation sqrt 0.5, scipy), so nominal levels 2 (1 - Phi(c / sqrt 0.5)) 0.005166
    ''' and 2 (1 - Phi(c)) 0.047993; maximum information 1 / (1/8 + 1/8) = 4 for 8 a group with
    ''' sigma 1. Looks of the data in C3, groups in C2, values in C1.
    ''' </summary>
    <Fact>
    Public Sub TwoMeansGroupSequentialBounds()
        Dim rows()() As String = {({"5", "1", "1"}), ({"7", "1", "1"}), ({"6", "1", "1"}), ({"8", "1", "1"}), ({"3", "2", "1"}), ({"4", "2", "1"}), ({"5", "2", "1"}), ({"2", "2", "1"}),
                                  ({"9", "1", "2"}), ({"6", "1", "2"}), ({"7", "1", "2"}), ({"8", "1", "2"}), ({"4", "2", "2"}), ({"3", "2", "2"}), ({"5", "2", "2"}), ({"6", "2", "2"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_400_TTest2GS_1, 400,
            Sub(p)
                ClearHidden(p)
                p.Textbox1(63).Text = "1"
                p.Textbox1(126).Text = "2"
                p.Textbox1(121).Text = "3"
                p.Combobox1(54).Text = "2"
                p.Combobox1(70).Text = "0.05"
                p.Textbox1(69).Text = "2"
                p.Textbox1(114).Text = "1"
                p.Textbox1(115).Text = "1"
                p.Textbox1(116).Text = "8"
                p.Textbox1(117).Text = "8"
                ' The design and boundary lists' items are hidden: two-sided design, O'Brien-Fleming.
                p.ControlDefs(41).Values(0) = 1
                p.ControlDefs(85).Values(0) = 1
            End Sub)
        ReportRun.AssertShows(report, 0.005166, 0.000001)
        ReportRun.AssertShows(report, 0.047993, 0.000001)
        ReportRun.AssertShows(report, 4, 0.000001)
    End Sub

    ''' <summary>
    ''' Reference intervals (356) of C1 on C2 with the single linear model: the mean by least
    ''' squares, 1.013333 + 2.00303 x (t 6.6318 and 81.3388 on 8 df), and the spread model, the
    ''' absolute residuals times sqrt(pi / 2) on x, 0.1323702 + 0.01786174 x (t 2.0631, 1.7274),
    ''' worked with numpy. The plots are switched off (a metafile cannot be read back here). The
    ''' analysis of variance (sums of squares to four decimals, by exact fractions): mean 1447.209,
    ''' model 1778.20976, model about the mean 331.00076, residual 0.40024, total 1778.61; the
    ''' high-precision equation starts from the intercept 1.0133333333; the 2.5 and 97.5
    ''' percentiles at x 2 and 8 are the mean -+ 1.959964 times the spread model there (0.1680937,
    ''' 0.2752642): 4.689936 5.348852 and 16.498068 17.577084. R-squared of the mean model 0.99879227,
    ''' of the spread model 0.27165655.
    ''' </summary>
    <Fact>
    Public Sub ReferenceIntervalModelsOnX()
        Dim rows()() As String = {({"3.1", "1"}), ({"4.9", "2"}), ({"7.2", "3"}), ({"8.8", "4"}), ({"11.1", "5"}), ({"13.2", "6"}), ({"14.7", "7"}), ({"17.3", "8"}), ({"18.8", "9"}), ({"21.2", "10"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_356_RefInt, 356,
            Sub(p)
                ClearHidden(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "2"
                ' The model list's items are hidden: one model, its terms as the panel checks them.
                p.ControlDefs(45).Values(0) = 1
                p.Combobox1(46).Text = "0.001"
                p.Textbox1(47).Text = "10"
                p.Textbox1(48).Text = "0.1"
                p.Textbox1(49).Text = "0"
                p.Combobox1(50).Text = "100"
                p.Combobox1(51).Text = "0"
                p.Combobox1(66).Text = "2.5 97.5"
                p.Combobox1(67).Text = "2 8"
                p.Combobox1(35).Text = "2.5"
                p.Combobox1(36).Text = "97.5"
                For Each box As Integer In {59, 60, 107, 90, 87, 88, 89, 91}
                    p.Checkbox1(box).CheckState = CheckState.Unchecked
                Next
                ' The analysis of variance and the high-precision equation; four decimals for the
                ' sums of squares (the format lists' items are hidden).
                p.Checkbox1(61).CheckState = CheckState.Checked
                p.Checkbox1(62).CheckState = CheckState.Checked
                p.ControlDefs(100).Values(0) = 4
                p.ControlDefs(104).Values(0) = 4
            End Sub)
        ReportRun.AssertShows(report, 1.013333, 0.000001)
        ReportRun.AssertShows(report, 2.00303, 0.000001)
        ReportRun.AssertShows(report, 81.3388, 0.0001)
        ReportRun.AssertShows(report, 0.1323702, 0.0000001)
        ReportRun.AssertShows(report, 0.01786174, 0.00000001)
        ReportRun.AssertShows(report, 2.0631, 0.0001)
        For Each value As Double In {1447.209, 1778.2098, 331.0008, 0.4002, 1778.61}
            ReportRun.AssertShows(report, value, 0.00005)
        Next
        ReportRun.AssertShows(report, 1.0133333333, 0.0000000001)
        ReportRun.AssertShows(report, 0.99879227, 0.000000005)
        ReportRun.AssertShows(report, 0.27165655, 0.000000005)
        For Each value As Double In {4.689936, 5.348852, 16.498068, 17.577084}
            ReportRun.AssertShows(report, value, 0.000005)
        Next
    End Sub

    ''' <summary>
    ''' Assignment (365) of three rows to the cost columns C1 to C3 (14 11 13 / 12 10 15 / 13 12 12),
    ''' least cost: row 1 to C2, row 2 to C1, row 3 to C3, total 11 + 12 + 12 = 35 (the other five
    ''' orders cost 36 to 41, by hand).
    ''' </summary>
    <Fact>
    Public Sub AssignmentOfLeastCost()
        Dim rows()() As String = {({"14", "11", "13"}), ({"12", "10", "15"}), ({"13", "12", "12"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_365_Assign, 365, Sub(p) p.Textbox1(1).Text = "1 2 3")
        ReportRun.AssertShows(report, 35, 0)
    End Sub

End Class
