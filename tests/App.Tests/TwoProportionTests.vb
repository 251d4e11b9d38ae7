Imports Reporting

''' <summary>
''' The two-proportion (332) and paired-proportion (339) reports of a two-by-two table typed into
''' their panels, opened from the navigator's menu items, against values worked by hand; the charts
''' off.
''' </summary>
Public Class TwoProportionTests

    ''' <summary>The value the report prints beside the summary row labelled by string id label.</summary>
    Private Shared Function Row(ByVal report As String, ByVal label As Integer) As Double
        Return CDbl(Rows(report, label)(0)(1))
    End Function

    ''' <summary>The cells of every report row labelled by string id label, in report order.</summary>
    Private Shared Function Rows(ByVal report As String, ByVal label As Integer) As String()()
        Return report.Split(New String() {StringTable.GetString(327846)}, StringSplitOptions.None).
            Select(Function(r) r.Split(New String() {StringTable.GetString(327389)}, StringSplitOptions.None)).
            Where(Function(r) r(0) = StringTable.GetString(label)).ToArray()
    End Function

    ''' <summary>Asserts the row's cells from cell first on, to six decimals, and the text of the cell after them when given.</summary>
    Private Shared Sub AssertCells(ByVal row() As String, ByVal first As Integer, ByVal decision As Integer, ParamArray expected() As Double)
        For k As Integer = 0 To expected.Length - 1
            Assert.Equal(expected(k), CDbl(row(first + k)), 6)
        Next
        If decision <> 0 Then Assert.Equal(StringTable.GetString(decision), row(first + expected.Length))
    End Sub

    ''' <summary>
    ''' Opens the panel from its menu item, types the four counts and the drop-down texts (cell,
    ''' text, ...), checks the boxes given, unchecks the charts' and runs it.
    ''' </summary>
    Private Shared Function Run(ByVal item As Func(Of FENBEFEN.PassForm, ToolStripMenuItem), ByVal id As Integer, ByVal counts() As String, ByVal checks() As Integer, ParamArray combos() As Object) As String
        Return MultivariateTests.RunFromNavigator(New String()() {}, item, id,
            Sub(p)
                For k As Integer = 1 To 4
                    p.Textbox1(k).Text = counts(k - 1)
                Next
                For k As Integer = 0 To combos.Length - 1 Step 2
                    p.Combobox1(CInt(combos(k))).Text = CStr(combos(k + 1))
                Next
                For Each k In checks
                    p.Checkbox1(k).CheckState = CheckState.Checked
                Next
                p.Checkbox1(268).CheckState = CheckState.Unchecked : p.Checkbox1(269).CheckState = CheckState.Unchecked
            End Sub)
    End Function

    ''' <summary>
    ''' 30 of 50 and 15 of 50 (332) at 95% and the typed test level 0.003: p1 0.6, p2 0.3, their
    ''' difference 0.3, ratio 2 and odds ratio 30 x 35 / (20 x 15) = 3.5; the difference's Wald
    ''' limits 0.3 -/+ 1.959964 x 0.094868 = 0.114061, 0.485939, with the correction (1/50 + 1/50) / 2
    ''' 0.094061, 0.505939; the odds ratio's logit limits exp(ln 3.5 -/+ 1.959964 x 0.422577) =
    ''' 1.528867, 8.012469; the Wald z 3.162278 (p 0.001565), the corrected z 2.951459 (0.003163),
    ''' the score z 0.3 / sqrt(0.45 x 0.55 x (2 / 50) x 100 / 99) = 3 (0.0027), Pearson's
    ''' chi-square 9.090909 (0.002569), Yates' 7.919192 (0.004891), the likelihood ratio 9.240166
    ''' (0.002368), Fisher's two-sided p 0.004635 and mid-p 0.003772, those at most 0.003 rejected
    ''' (199614), the others not (199621). 18 of 42 and 29 of 38 at level 0.0025: the correction
    ''' moves the difference -0.334586 toward 0, z -3.008145 (0.002628), not rejected.
    ''' </summary>
    <Fact>
    Public Sub TwoProportionsTestsAndLimitsOfTypedCounts()
        ' The summary (220), interval rows 7, 6 and 72 and test rows 11-16, 19 and 21.
        Dim report = Run(Function(n) n.P_332_Prop2, 332, {"30", "20", "15", "35"}, {220, 159, 158, 245, 167, 168, 169, 170, 171, 172, 175, 177}, 5, "95", 6, "0.003")
        Assert.Equal(0.6, Row(report, 1187195), 9)
        Assert.Equal(0.3, Row(report, 1187242), 9)
        Assert.Equal(0.3, Row(report, 1187289), 9)
        Assert.Equal(2, Row(report, 1187500), 9)
        Assert.Equal(3.5, Row(report, 1187539), 9)
        AssertCells(Rows(report, 730975)(0), 3, 0, 0.3, 0.114061, 0.485939)
        AssertCells(Rows(report, 1197407)(0), 3, 0, 0.3, 0.094061, 0.505939)
        AssertCells(Rows(report, 733722)(0), 3, 0, 3.5, 1.528867, 8.012469)
        AssertCells(Rows(report, 730975)(1), 1, 199614, 0.6, 0.3, 0.3, 3.162278, 0.001565)
        AssertCells(Rows(report, 1197407)(1), 4, 199621, 2.951459, 0.003163)
        AssertCells(Rows(report, 1205458)(0), 4, 199614, 9.090909, 0.002569)
        AssertCells(Rows(report, 1205489)(0), 4, 199621, 7.919192, 0.004891)
        AssertCells(Rows(report, 731595)(0), 4, 199614, 3, 0.0027)
        AssertCells(Rows(report, 731626)(0), 4, 199614, 9.240166, 0.002368)
        AssertCells(Rows(report, 1205530)(0), 5, 199621, 0.004635)
        AssertCells(Rows(report, 1205602)(0), 5, 199621, 0.003772)
        report = Run(Function(n) n.P_332_Prop2, 332, {"18", "24", "29", "9"}, {168}, 5, "95", 6, "0.0025")
        AssertCells(Rows(report, 1197407)(1), 4, 199621, -3.008145, 0.002628)
    End Sub

    ''' <summary>
    ''' Pairs 30, 10 / 5, 55 of 100 (339) at 95% and level 0.05: p1 (30 + 10) / 100, p2 (30 + 5) /
    ''' 100, their difference 0.05 with Wald limits 0.05 -/+ 1.959964 sqrt(15 - 5^2 / 100) / 100 =
    ''' -0.025274, 0.125274, the odds ratio 10 / 5, and McNemar's z 5 / sqrt(15) = 1.290994 with
    ''' two-sided p 0.196706, not rejected (199621).
    ''' </summary>
    <Fact>
    Public Sub PairedProportionsDifferenceAndTestOfTypedCounts()
        ' The summary (220), the difference's Wald row (463) and the first test row (476); the
        ' margins' default texts (470, 473) are hidden.
        Dim report = Run(Function(n) n.P_339_McNemar, 339, {"30", "10", "5", "55"}, {220, 463, 476}, 5, "95", 6, "0.05", 470, "0", 473, "1")
        Assert.Equal(0.4, Row(report, 1193897), 9)
        Assert.Equal(0.35, Row(report, 1193950), 9)
        Assert.Equal(0.05, Row(report, 1187289), 9)
        Assert.Equal(2, Row(report, 1187539), 9)
        AssertCells(Rows(report, 730975)(0), 1, 0, 0.4, 0.35, 0.05, -0.025274, 0.125274)
        AssertCells(Rows(report, 1194675)(0), 1, 199621, 0.4, 0.35, 0.05, 1.290994, 0.196706)
    End Sub

End Class
