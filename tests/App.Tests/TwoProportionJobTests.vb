Imports Reporting

''' <summary>
''' The variants of the two-proportion report (335 to 338) and of the paired-proportion report (349
''' to 351) run from the navigator's menu items on a typed two-by-two table: 95% limits, tests at
''' 0.05, the summary of the two proportions on and the charts off (their settings are hidden text).
''' </summary>
Public Class TwoProportionJobTests

    <Theory>
    <InlineData(335, 1187572)>
    <InlineData(336, 1187665)>
    <InlineData(337, 1187750)>
    <InlineData(338, 1187851)>
    Public Sub IndependentProportionsSummary(ByVal procedure As Integer, ByVal title As Integer)
        ' 12 of 40 and 22 of 45: 1 / |p1 - p2| = 5.294118, |p1 - p2| / p2 = 0.386364, p1 / p2 =
        ' 0.613636, odds ratio (12 x 23) / (28 x 22) = 0.448052.
        Dim report As String = Run(procedure, {1, 12, 2, 28, 3, 22, 4, 23})
        Assert.Contains(StringTable.GetString(title), report)
        ReportRun.AssertShows(report, 5.294118, 0.000001)
        ReportRun.AssertShows(report, 0.386364, 0.000001)
        ReportRun.AssertShows(report, 0.613636, 0.000001)
        ReportRun.AssertShows(report, 0.448052, 0.000001)
    End Sub

    <Theory>
    <InlineData(349, 1194204, New Double() {470, 0.1, 471, 0.1, 473, 1.25, 474, 1.25})>
    <InlineData(350, 1194309, New Double() {487, 0.1, 488, -0.1, 490, 1.25, 491, 0.8})>
    <InlineData(351, 1194089, New Double() {470, 0.1, 471, 0.1, 473, 1.25, 474, 1.25})>
    Public Sub PairedProportionsSummary(ByVal procedure As Integer, ByVal title As Integer, ByVal margins() As Double)
        ' Pairs 40, 12 / 5, 43 of 100: p1 0.52, p2 0.45; 1 / (p1 - p2) = 14.285714, (p1 - p2) / p2
        ' = 0.155556, p1 / p2 = 1.155556, odds ratio 12 / 5. The margins' default texts are hidden.
        Dim report As String = Run(procedure, New Double() {1, 40, 2, 12, 3, 5, 4, 43}.Concat(margins).ToArray())
        Assert.Contains(StringTable.GetString(title), report)
        ReportRun.AssertShows(report, 0.52, 0.000001)
        ReportRun.AssertShows(report, 14.285714, 0.000001)
        ReportRun.AssertShows(report, 0.155556, 0.000001)
        ReportRun.AssertShows(report, 1.155556, 0.000001)
        ReportRun.AssertShows(report, 2.4, 0.000001)
    End Sub

    ''' <summary>Opens the procedure's panel from the navigator, sets its cells (index, value pairs) and runs it.</summary>
    Private Shared Function Run(ByVal procedure As Integer, ByVal cells() As Double) As String
        Return MultivariateTests.RunFromNavigator(New String()() {}, Function(n) Item(n, procedure), procedure,
            Sub(p)
                Dim settings = New Double() {5, 95, 6, 0.05, 220, 1, 268, 0, 269, 0}.Concat(cells).ToArray()
                For k As Integer = 0 To settings.Length - 1 Step 2
                    p.ControlDefs(CInt(settings(k))).Values(0) = settings(k + 1)
                Next
            End Sub)
    End Function

    Private Shared Function Item(ByVal n As FENBEFEN.PassForm, ByVal procedure As Integer) As ToolStripMenuItem
        Select Case procedure
            Case 335 : Return n.P_335_Prop2NI
            Case 336 : Return n.P_336_Prop2Sup
            Case 337 : Return n.P_337_Prop2TwoSided
            Case 338 : Return n.P_338_Prop2Eq
            Case 349 : Return n.P_349_CpropSup
            Case 350 : Return n.P_350_CPropEQ
            Case Else : Return n.P_351_CPropNI
        End Select
    End Function

End Class
