Imports Reporting

''' <summary>
''' The distribution functions: lower tails and their inverses against published table values, and
''' the noncentral, range, order-statistic and two-sample rules worked by hand.
''' </summary>
Public Class DistributionTests

    Private Shared Function Box(ByVal f As Form, ByVal name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    <Fact>
    Public Sub ProbabilityWindowGivesTailsAndQuantiles()
        Using f As New FENBEFEN.ProbCalcFrm()
            f.Show()
            CType(Box(f, "ComboBox_Distribution"), ComboBox).SelectedIndex = 1
            Box(f, "TextBox_Df1").Text = "10"
            Box(f, "TextBox_X").Text = "2.228139"
            CType(Box(f, "Button_Probability"), Button).PerformClick()
            Assert.Equal(0.975, CDbl(Box(f, "TextBox_Lower").Text), 5)
            Assert.Equal(0.025, CDbl(Box(f, "TextBox_Upper").Text), 5)
            Box(f, "TextBox_P").Text = "0.975"
            CType(Box(f, "Button_Quantile"), Button).PerformClick()
            Assert.Equal(2.22814, CDbl(Box(f, "TextBox_Quantile").Text), 5)
        End Using
    End Sub

    <Fact>
    Public Sub QuantilesMatchTables()
        Assert.Equal(-1.959964, NormalDistribution.ComputeNormalQuantile(0.025), 5)
        Assert.Equal(2.228139, NormalDistribution.TQuantile(0.975, 10), 5)
        Assert.Equal(18.30704, NormalDistribution.ChiSquareQuantile(0.95, 10), 4)
        Assert.Equal(3.098391, NormalDistribution.FInverse(0.95, 3, 20), 5)
        Assert.Equal(3.877, NormalDistribution.RangeQuantile(0.95, 3, 10), 2)
    End Sub

    <Fact>
    Public Sub TailsInvertTheQuantiles()
        Assert.Equal(0.95, NormalDistribution.ChiSquareCdf(3.841459, 1), 6)
        Assert.Equal(0.975, NormalDistribution.TCdf(2.228139, 10), 6)
        Assert.Equal(0.95, NormalDistribution.FCdf(3.098391, 3, 20), 6)
        Assert.Equal(0.95, NormalDistribution.RangeProbability(3.877, 3, 10), 3)
    End Sub

    <Fact>
    Public Sub NoncentralRules()
        ' P(T' <= 0) = Phi(-delta), and F(1, df, lambda) is the square of t(df, sqrt(lambda)).
        Assert.Equal(NormalDistribution.NormalCdf(-1.5), NormalDistribution.NoncentralTCdf(0, 7, 1.5), 9)
        Dim viaT As Double = NormalDistribution.NoncentralTCdf(2, 12, 1.3) - NormalDistribution.NoncentralTCdf(-2, 12, 1.3)
        Assert.Equal(viaT, NormalDistribution.NoncentralFProb(4, 1, 12, 1.69), 6)
        ' With no effect the power of the test is its level.
        Assert.Equal(0.05, NormalDistribution.TTestPower(0, 0, 15, 0.05), 6)
        Assert.Equal(0.05, NormalDistribution.ComputePower(0, 2, 30, 33, 0.05), 6)
    End Sub

    <Fact>
    Public Sub MedianLimitsFromBinomialTails()
        ' n = 10: P(B <= 1) = 11/1024 is under 0.025 and P(B <= 2) = 56/1024 is not.
        Dim lower, upper, actual As Double
        NormalDistribution.MedianConfidenceLimits(10, 0.5, 0.05, lower, upper, actual)
        Assert.Equal(2.0, lower)
        Assert.Equal(9.0, upper)
        Assert.Equal(22.0 / 1024, actual, 9)
        ' Five values cannot bound the median at 95%: both ranks come back 0.
        NormalDistribution.MedianConfidenceLimits(5, 0.5, 0.05, lower, upper, actual)
        Assert.Equal(0.0, lower)
        Assert.Equal(0.0, upper)
    End Sub

    <Fact>
    Public Sub TwoSampleSmirnovExact()
        ' Samples of 3 and 3 reach D = 1 only when one lies wholly below the other: 2 of 20 orders.
        Assert.Equal(0.1, NormalDistribution.KolmogorovSmirnovProb(3, 3, 1), 9)
        Assert.Equal(1.0, NormalDistribution.KolmogorovSmirnovProb(3, 3, 0), 9)
    End Sub

    <Fact>
    Public Sub ShapiroWilkForThreeValues()
        ' For n = 3, W = (a'x)^2 / SS = 4.5 / (42/9) and p = 6/pi (asin sqrt W - pi/3).
        Dim w, p As Double, status As Integer
        Sampler.ComputeWilkProb(3, {0, 1, 2, 4}, w, p, status)
        Assert.Equal(0, status)
        Assert.Equal(27.0 / 28, w, 9)
        Assert.Equal(0.636887, p, 5)
    End Sub

End Class
