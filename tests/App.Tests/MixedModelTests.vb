Imports Reporting

''' <summary>
''' The mixed models run as a user runs them: data typed into the sheet, the panel opened from the
''' navigator's menu item, its fields set, Run, and the report read back against values worked
''' independently.
''' </summary>
Public Class MixedModelTests

    ''' <summary>
    ''' Repeated measures (202) of six subjects in two groups at three times, compound symmetry by
    ''' restricted maximum likelihood. In this balanced design the estimates are the split-plot
    ''' analysis of variance's (by hand): error mean square 0.555556 and subjects' 7.555556, so the
    ''' variance is 0.555556 + (7.555556 - 0.555556) / 3 = 2.888889 and the correlation 0.807692;
    ''' the groups' F is 20.055556 / 7.555556 = 2.654412, the times' 13.555556 / 0.555556 = 24.4 and
    ''' the interaction's 3.555556 / 0.555556 = 6.4.
    ''' </summary>
    <Fact>
    Public Sub RepeatedMeasuresCompoundSymmetry()
        Dim report = MultivariateTests.RunFromNavigator(RepeatedRows(), Function(n) n.P_202_MixModRM, 202,
            Sub(p)
                p.Textbox1(1).Text = "4"
                p.Textbox1(2).Text = "1"
                p.Textbox1(3).Text = "3"
                p.Textbox1(4).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 2.888889, 0.00001)
        ReportRun.AssertShows(report, 0.807692, 0.00001)
        ReportRun.AssertShows(report, 2.6544, 0.0001)
        ReportRun.AssertShows(report, 24.4, 0.0001)
        ReportRun.AssertShows(report, 6.4, 0.0001)
    End Sub

    ''' <summary>Six subjects (column 1) in groups A and B (column 2) at times 1 to 3 (column 3), the response in column 4.</summary>
    Private Shared Function RepeatedRows() As String()()
        Dim values()() As Integer = {({10, 12, 15}), ({8, 11, 13}), ({11, 14, 14}), ({9, 9, 10}), ({12, 11, 13}), ({7, 8, 10})}
        Dim rows As New List(Of String())
        For s As Integer = 0 To 5
            For t As Integer = 0 To 2
                rows.Add({CStr(s + 1), If(s < 3, "A", "B"), CStr(t + 1), CStr(values(s)(t))})
            Next
        Next
        Return rows.ToArray()
    End Function

    ''' <summary>
    ''' Random coefficients (203) of eight subjects in two groups over times 0 to 3, by restricted
    ''' maximum likelihood: the same likelihood maximized by Nelder-Mead in an independent script
    ''' gives -2 log likelihood 100.470970, intercept variance 5.395451, slope variance 0.187450,
    ''' their covariance 0.250867, residual variance 0.421375 and the time slope 1.28.
    ''' </summary>
    <Fact>
    Public Sub RandomCoefficientsIntercepts()
        Dim values()() As Double = {({9.5, 12.5, 13.3, 14.9}), ({13.8, 15.4, 16.7, 17.0}), ({10.9, 11.4, 11.3, 11.7}), ({6.6, 7.4, 8.6, 8.5}),
                                    ({10.4, 11.4, 13.8, 14.8}), ({8.0, 10.7, 9.3, 12.3}), ({11.0, 12.9, 15.1, 16.0}), ({8.1, 10.5, 11.7, 14.7})}
        Dim rows As New List(Of String())
        For s As Integer = 0 To 7
            For t As Integer = 0 To 3
                rows.Add({CStr(s + 1), If(s < 4, "A", "B"), CStr(t), values(s)(t).ToString(Globalization.CultureInfo.InvariantCulture)})
            Next
        Next
        Dim report = MultivariateTests.RunFromNavigator(rows.ToArray(), Function(n) n.P_203_MixModRC_1, 203,
            Sub(p)
                p.Textbox1(1).Text = "4"
                p.Textbox1(2).Text = "1"
                p.Textbox1(3).Text = "3"
                p.Textbox1(4).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 100.47097, 0.00001)
        ReportRun.AssertShows(report, 5.395451, 0.00001)
        ReportRun.AssertShows(report, 0.18745, 0.00001)
        ReportRun.AssertShows(report, 0.250867, 0.00001)
        ReportRun.AssertShows(report, 0.421375, 0.00001)
        ReportRun.AssertShows(report, 1.28, 0.00001)
    End Sub

    ''' <summary>
    ''' The general mixed model (288) of the six subjects' responses (without the groups and
    ''' times) with a random intercept a subject (the expression of field 175): by restricted
    ''' maximum likelihood the one-way analysis of variance's estimates of this balanced design (by
    ''' hand), residual variance 3.222222 (the within mean square) and intercept variance
    ''' (10.055556 - 3.222222) / 3 = 2.277778. Fields 201 and 259 hold hidden numbers and are typed;
    ''' the variable fields the run does not use are cleared of their placeholder texts.
    ''' </summary>
    <Fact>
    Public Sub GeneralModelRandomIntercept()
        Dim report = MultivariateTests.RunFromNavigator(RepeatedRows(), Function(n) n.P_288_MixModGen, 288,
            Sub(p)
                p.Textbox1(1).Text = "4"
                p.Textbox1(11).Text = "1"
                p.Textbox1(175).Text = "1"
                For Each k As Integer In {2, 3, 5, 6, 9, 20, 177, 208}
                    p.Textbox1(k).Text = ""
                Next
                p.Combobox1(201).Text = "1"
                p.Combobox1(259).Text = "1"
            End Sub)
        ReportRun.AssertShows(report, 3.222222, 0.00001)
        ReportRun.AssertShows(report, 2.277778, 0.00001)
    End Sub

    ''' <summary>
    ''' The mixed model without repeated measures (201), each row its own subject: groups A, B, C
    ''' (column 1, a factor row) and the covariate of column 2 (a covariate row) for the response of
    ''' column 3, by restricted maximum likelihood, which here is the analysis of covariance (by
    ''' hand): the pooled within-group slope Sxy / Sxx = 23 / 14 = 1.642857, the residual sum of
    ''' squares 0.778571 over 8 degrees of freedom, variance 0.097321; the group intercepts less
    ''' their mean 1.440476 are 0.202381 (A), 1.038095 (B), -1.240476 (C); the covariate's F
    ''' (23^2 / 14) / 0.097321 = 776.513761 and the groups' 54.358060 (from the residual sum of
    ''' squares of the covariate alone).
    ''' </summary>
    <Fact>
    Public Sub NoRepeatedMeasuresCovariance()
        Dim x() As Integer = {1, 2, 3, 4, 2, 3, 5, 6, 1, 3, 4, 6}
        Dim y() As String = {"3.1", "4.9", "6.2", "8.8", "6.0", "7.1", "10.9", "12.2", "2.0", "5.1", "6.8", "9.9"}
        Dim rows As String()() = Enumerable.Range(0, 12).Select(Function(i) {"ABC".Substring(i \ 4, 1), CStr(x(i)), y(i)}).ToArray()
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_201_MixModNoRM, 201,
            Sub(p)
                p.Textbox1(1).Text = "3"
                p.Textbox1(130).Text = "1"
                p.Textbox1(28).Text = "1"
                p.Textbox1(148).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 1.642857, 0.000001)
        ReportRun.AssertShows(report, 0.097321, 0.000001)
        ReportRun.AssertShows(report, 1.440476, 0.000001)
        ReportRun.AssertShows(report, 1.038095, 0.000001)
        ReportRun.AssertShows(report, -1.240476, 0.000001)
        ReportRun.AssertShows(report, 776.5138, 0.0001)
        ReportRun.AssertShows(report, 54.3581, 0.0001)
    End Sub

End Class
