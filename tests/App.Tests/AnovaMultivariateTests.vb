Imports Reporting

''' <summary>
''' The analyses of variance, discriminant, principal components and Hotelling procedures run
''' from their menu items on typed data, against values worked by hand.
''' </summary>
Public Class AnovaMultivariateTests

    ''' <summary>
    ''' Discriminant analysis (46) of three groups of four on two variables, group means (2, 2),
    ''' (4, 4), (6, 6): W = 6 I, B = 32 J, so W^-1 B has the eigenvalue 64 / 6 = 10.666667 (the
    ''' other 0), canonical correlation sqrt(64 / 70) = 0.956183, Wilks' lambda 6 / 70 = 0.085714
    ''' and Bartlett's chi-square -(11 - 5 / 2) ln(0.085714) = 20.882254; classification function of
    ''' group 2 with S = W / 9: 6 x1 + 6 x2 - 24; the first case (1, 2) scores 3, -6, -27, so its
    ''' posterior probabilities are 99.98766% and 0.012339% (equal priors).
    ''' </summary>
    <Fact>
    Public Sub DiscriminantAnalysis()
        Dim rows()() As String = {({"1", "1", "2"}), ({"1", "2", "1"}), ({"1", "3", "2"}), ({"1", "2", "3"}), ({"2", "3", "4"}), ({"2", "4", "3"}), ({"2", "5", "4"}), ({"2", "4", "5"}), ({"3", "5", "6"}), ({"3", "6", "5"}), ({"3", "7", "6"}), ({"3", "6", "7"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_046_Discrim_3, 46,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "2 3"
                For Each box As Integer In {21, 27, 32}
                    p.Checkbox1(box).CheckState = CheckState.Checked
                Next
            End Sub)
        ReportRun.AssertShows(report, 10.666667, 0.000001)
        ReportRun.AssertShows(report, 0.956183, 0.000001)
        ReportRun.AssertShows(report, 0.085714, 0.000001)
        ReportRun.AssertShows(report, 20.882254, 0.000001)
        ReportRun.AssertShows(report, -24, 0.000001)
        ReportRun.AssertShows(report, 99.98766, 0.00001)
        ReportRun.AssertShows(report, 0.012339, 0.000001)
    End Sub

End Class
