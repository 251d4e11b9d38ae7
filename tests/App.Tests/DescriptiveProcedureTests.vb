Imports Reporting

''' <summary>
''' Stem-and-leaf plots, descriptive statistics and frequency tables run from their menu items on
''' typed data, against values worked by hand.
''' </summary>
Public Class DescriptiveProcedureTests

    ''' <summary>
    ''' 11 12 15 21 23 27 28 31 36: hinges 15 and 28 leave no outliers; 10 log10(9) gives 9 lines at
    ''' most, so the step is 5 (25 / 9 is 2.8): stems 1 2 3 twice, leaves 12 | 5 | 13 | 78 | 1 | 6.
    ''' </summary>
    <Fact>
    Public Sub StemAndLeafPlotSplitsEachStemInTwo()
        Dim rows()() As String = {({"11"}), ({"12"}), ({"15"}), ({"21"}), ({"23"}), ({"27"}), ({"28"}), ({"31"}), ({"36"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_319_StemLeaf0, 319, Sub(p) p.Textbox1(1).Text = "1")
        ReportRun.AssertShows(report, 78, 0)
        ReportRun.AssertShows(report, 13, 0)
    End Sub

    ''' <summary>
    ''' Left 11 12 23 and right 15 27 28 31: merged, the same scale as above (n 7, step 5 after
    ''' 10 log10(7) = 8 lines); the 2 stem's lower half holds the left 3 and its upper half the right 78.
    ''' </summary>
    <Fact>
    Public Sub BackToBackPlotPutsEachVariableOnItsSide()
        Dim rows()() As String = {({"11", "15"}), ({"12", "27"}), ({"23", "28"}), ({"", "31"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_320_StemLeafBB3, 320,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 21, 0)
        ReportRun.AssertShows(report, 78, 0)
    End Sub

End Class
