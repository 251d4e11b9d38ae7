Imports Reporting

''' <summary>
''' The summaries of the two-proportion (332) and paired-proportion (339) reports of a typed
''' two-by-two table, run as their panels' Run does (their panels cannot be built: the chart
''' buttons' check box offset is a hidden number), against values worked by hand.
''' </summary>
Public Class TwoProportionTests

    ''' <summary>The value the report prints beside the summary row labelled by string id label.</summary>
    Private Shared Function Row(ByVal report As String, ByVal label As Integer) As Double
        Dim cells() As String = report.Split(New String() {StringTable.GetString(327846)}, StringSplitOptions.None).
            Select(Function(r) r.Split(New String() {StringTable.GetString(327389)}, StringSplitOptions.None)).
            First(Function(r) r(0) = StringTable.GetString(label))
        Return CDbl(cells(1))
    End Function

    <Fact>
    Public Sub TwoProportionsSummaryOfTypedCounts()
        ' 12 of 40 and 22 of 45: p1 0.3, p2 22/45, odds ratio (12 x 23) / (28 x 22).
        Dim cells = ReportRun.Cells(119, "40", 120, "12", 125, "45", 126, "22", 5, "95", 6, "0.05", 220, 1)
        Dim report As String = ReportRun.Report(New String()() {}, Sub(panel) Call New FENBEFEN.Prop2Inference2014().BuildCrossTab(332, cells, panel))
        Assert.Equal(0.3, Row(report, 1187195), 9)
        Assert.Equal(22 / 45, Row(report, 1187242), 9)
        Assert.Equal(22 / 45 - 0.3, Row(report, 1187289), 9)
        Assert.Equal(0.3 / (22 / 45), Row(report, 1187500), 9)
        Assert.Equal(276 / 616, Row(report, 1187539), 9)
    End Sub

    <Fact>
    Public Sub PairedProportionsSummaryOfTypedCounts()
        ' Pairs 40, 12 / 5, 43 of 100: p1 (40 + 12) / 100, p2 (40 + 5) / 100, odds ratio 12 / 5.
        Dim cells = ReportRun.Cells(1, "40", 2, "12", 3, "5", 4, "43", 5, "95", 6, "0.05", 473, "1", 220, 1)
        Dim report As String = ReportRun.Report(New String()() {}, Sub(panel) Call New FENBEFEN.Props2corr2014().BuildCrossTab(339, cells, panel))
        Assert.Equal(0.52, Row(report, 1193897), 9)
        Assert.Equal(0.45, Row(report, 1193950), 9)
        Assert.Equal(0.07, Row(report, 1187289), 9)
        Assert.Equal(2.4, Row(report, 1187539), 9)
    End Sub

End Class
