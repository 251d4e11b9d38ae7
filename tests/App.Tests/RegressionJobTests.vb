Imports Reporting

''' <summary>
''' Regression procedures run as a user runs them: data typed into the sheet, the panel opened
''' from the navigator's menu item, its fields set, Run, and the report read back against values
''' worked independently (python, exact fractions). Fields whose default text is hidden in the
''' string table are cleared; the plots stay on.
''' </summary>
Public Class RegressionJobTests

    Private Shared Sub ClearHidden(ByVal p As FENBEFEN.PanelFrm)
        For Each box In p.Textbox1.Where(Function(t) t IsNot Nothing AndAlso t.Text.StartsWith("['"))
            box.Text = ""
        Next
    End Sub

    ''' <summary>
    ''' Two-stage least squares (385) of C1 on C3 (exogenous) and C2 (endogenous) with C4 and C5
    ''' as instruments: (X'PzX)^-1 X'Pz y gives 0.925481 + 0.933091 C3 + 0.736958 C2.
    ''' </summary>
    <Fact>
    Public Sub TwoStageLeastSquaresWithTwoInstruments()
        Dim rows()() As String = {({"3", "1", "2", "1", "4"}), ({"5", "2", "1", "3", "2"}), ({"7", "3", "4", "2", "5"}), ({"6", "4", "3", "5", "1"}), ({"10", "5", "6", "4", "6"}), ({"12", "6", "5", "7", "3"}), ({"11", "7", "8", "6", "7"}), ({"15", "8", "7", "9", "2"}), ({"9", "2", "6", "3", "8"}), ({"4", "5", "2", "8", "1"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_385_TSLS1b, 385,
            Sub(p)
                ClearHidden(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "3"
                p.Textbox1(3).Text = "2"
                p.Textbox1(4).Text = "4 5"
            End Sub)
        ReportRun.AssertShows(report, 0.925481, 0.00005)
        ReportRun.AssertShows(report, 0.933091, 0.00005)
        ReportRun.AssertShows(report, 0.736958, 0.00005)
    End Sub

    ''' <summary>
    ''' The same fit with the row listing on and two rows past the last complete one: row 11 lacks
    ''' C1 and still lists its prediction 0.925481 + 0.933091 * 3 + 0.736958 * 2 = 5.198670; row 12
    ''' lacks C2, the last regressor, and is left out of the listing.
    ''' </summary>
    <Fact>
    Public Sub TwoStageListingPastTheLastCompleteRow()
        Dim rows()() As String = {({"3", "1", "2", "1", "4"}), ({"5", "2", "1", "3", "2"}), ({"7", "3", "4", "2", "5"}), ({"6", "4", "3", "5", "1"}), ({"10", "5", "6", "4", "6"}), ({"12", "6", "5", "7", "3"}), ({"11", "7", "8", "6", "7"}), ({"15", "8", "7", "9", "2"}), ({"9", "2", "6", "3", "8"}), ({"4", "5", "2", "8", "1"}), ({"", "2", "3", "4", "5"}), ({"8", "", "3", "4", "5"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_385_TSLS1b, 385,
            Sub(p)
                ClearHidden(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "3"
                p.Textbox1(3).Text = "2"
                p.Textbox1(4).Text = "4 5"
                p.Checkbox1(222).CheckState = CheckState.Checked
            End Sub)
        ReportRun.AssertShows(report, 5.19867, 0.0005)
        Assert.DoesNotMatch("\d{20}", report)
    End Sub

    ''' <summary>
    ''' Geometric regression (384) of C1 on a 0/1 group C2 (exposure and frequency columns of
    ''' ones): the fitted means are the group means 1.4 and 4, so the log likelihood is
    ''' sum(y ln mu - (y + 1) ln(1 + mu)) = -20.660380, the deviance against the saturated
    ''' -19.166548 is 2.987663, and the standard errors are sqrt(2.4 / 7) = 0.586 and
    ''' sqrt(2.4 / 7 + 0.25) = 0.770. An eleventh row of frequency 0 is read and not used: the run
    ''' summary shows 11 rows read and 10 used. Intercept-only log likelihood (mean 2.7) -21.590516,
    ''' so the fit statistics' pseudo R-squared is (LL - LL0) / (LLsat - LL0) = 0.383725. The
    ''' dispersion diagnostics: Pearson chi-square sum((y - mu)^2 / (mu + mu^2)) = 43/21 = 2.047619,
    ''' 0.255952 over its 10 - 2 df, and deviance / df 0.373458.
    ''' </summary>
    <Fact>
    Public Sub GeometricRegressionOfTwoGroups()
        Dim rows()() As String = {({"0", "0", "1", "1"}), ({"1", "0", "1", "1"}), ({"3", "0", "1", "1"}), ({"1", "0", "1", "1"}), ({"2", "0", "1", "1"}), ({"2", "1", "1", "1"}), ({"5", "1", "1", "1"}), ({"3", "1", "1", "1"}), ({"6", "1", "1", "1"}), ({"4", "1", "1", "1"}), ({"7", "1", "1", "0"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_384_GeoReg1, 384,
            Sub(p)
                ClearHidden(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "3"
                p.Textbox1(3).Text = "2"
                p.Textbox1(4).Text = "4"
                p.Combobox1(5).Text = "0.05"
                p.Combobox1(9).Text = "0.0001"
                p.Combobox1(10).Text = "100"
                p.Combobox1(12).Text = "5"
                p.Combobox1(17).Text = "1"
                p.Combobox1(18).Text = "0 1 2"
            End Sub)
        ReportRun.AssertShows(report, -20.66038, 0.005)
        ReportRun.AssertShows(report, 2.987663, 0.000001)
        ReportRun.AssertShows(report, 0.585540, 0.0005)
        ReportRun.AssertShows(report, 0.769972, 0.0005)
        Assert.Contains("Rows read" & StringTable.GetString(327389) & "11", report)
        Assert.Contains("Rows used" & StringTable.GetString(327389) & "10", report)
        Assert.Contains("Pseudo R-squared" & StringTable.GetString(327389) & "0.38", report)
        Assert.Contains("Pearson chi-square" & StringTable.GetString(327389) & "2.05", report)
        Assert.Contains("Pearson / df" & StringTable.GetString(327389) & "0.26", report)
        Assert.Contains("Deviance / df" & StringTable.GetString(327389) & "0.37", report)
    End Sub

    ''' <summary>
    ''' The same geometric regression chosen by forward selection (cell 11 at 1): C2 enters, and the
    ''' chosen model's pseudo R-squared is the fit's own (LL - LL0) / (LLsat - LL0) = 0.383725.
    ''' </summary>
    <Fact>
    Public Sub GeometricRegressionChosenByForwardSelection()
        Dim rows()() As String = {({"0", "0", "1", "1"}), ({"1", "0", "1", "1"}), ({"3", "0", "1", "1"}), ({"1", "0", "1", "1"}), ({"2", "0", "1", "1"}), ({"2", "1", "1", "1"}), ({"5", "1", "1", "1"}), ({"3", "1", "1", "1"}), ({"6", "1", "1", "1"}), ({"4", "1", "1", "1"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_384_GeoReg1, 384,
            Sub(p)
                ClearHidden(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "3"
                p.Textbox1(3).Text = "2"
                p.Textbox1(4).Text = "4"
                p.Combobox1(5).Text = "0.05"
                p.Combobox1(9).Text = "0.0001"
                p.Combobox1(10).Text = "100"
                p.Combobox1(12).Text = "5"
                p.Combobox1(17).Text = "1"
                p.Combobox1(18).Text = "0 1 2"
                p.ControlDefs(11).Values(0) = 1
            End Sub)
        Assert.Contains("Pseudo R-squared" & StringTable.GetString(327389) & "0.38", report)
    End Sub

    ''' <summary>
    ''' Fractional polynomial regression (394) of C1 on C2 where C1 = 1.7 + 2.3 sqrt(C2) +
    ''' 0.45 C2 exactly: the best of the 44 models is that pair of powers, with R-squared 1.
    ''' </summary>
    <Fact>
    Public Sub FractionalPolynomialFindsTheExactModel()
        Dim rows()() As String = {({"4.45", "1"}), ({"8.1", "4"}), ({"12.65", "9"}), ({"18.1", "16"}), ({"24.45", "25"}), ({"31.7", "36"}), ({"39.85", "49"}), ({"48.9", "64"}), ({"58.85", "81"}), ({"69.7", "100"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_394_FracPoly1b, 394,
            Sub(p)
                ClearHidden(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "2"
                p.Combobox1(46).Text = "0.0001"
                p.Textbox1(47).Text = "10"
                p.Textbox1(48).Text = "10"
                p.Textbox1(49).Text = "0"
                p.Combobox1(50).Text = "100"
                p.Combobox1(54).Text = "95"
            End Sub)
        ReportRun.AssertShows(report, 1.7, 0.00001)
        ReportRun.AssertShows(report, 2.3, 0.00001)
        ReportRun.AssertShows(report, 0.45, 0.00001)
    End Sub

End Class
