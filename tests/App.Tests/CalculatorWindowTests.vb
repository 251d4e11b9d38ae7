''' <summary>
''' The calculator windows that SeriesBuilder.OpenEntryForm shows for its fixed procedure ids:
''' values are typed into the window and its own button computes the result.
''' </summary>
Public Class CalculatorWindowTests

    ''' <summary>
    ''' Controls.Find with True also searches nested containers; the (0) index throws if no control
    ''' has the name and takes the first if several do.
    ''' </summary>
    Private Shared Function Box(ByVal f As Form, ByVal name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    <Fact>
    Public Sub OddsRatioWindowTurnsAnOddsRatioIntoTheSecondProportion()
        Using f As New FENBEFEN.OddsRatioFrm()
            ' Showing the form lets PerformClick fire, since a button raises Click only when it
            ' can be selected.
            f.Show()
            Box(f, "TextBox_P1").Text = "0.2"
            Box(f, "TextBox_OddsRatio").Text = "2.25"
            CType(Box(f, "Button_FromOddsRatio"), Button).PerformClick()
            ' Odds 0.2 / 0.8 = 0.25 times 2.25 gives 0.5625, so p2 = 0.5625 / 1.5625 = 0.36, risk
            ' ratio 0.36 / 0.2 = 1.8 and difference 0.16; the third argument is the number of
            ' decimal places compared.
            Assert.Equal(0.36, CDbl(Box(f, "TextBox_P2").Text), 6)
            Assert.Equal(1.8, CDbl(Box(f, "TextBox_RiskRatio").Text), 6)
            Assert.Equal(0.16, CDbl(Box(f, "TextBox_Difference").Text), 6)
        End Using
    End Sub

    <Fact>
    Public Sub SurvivalWindowTurnsAMedianIntoHazardAndSurvival()
        Using f As New FENBEFEN.SurviveFrm()
            f.Show()
            Box(f, "TextBox_Time").Text = "10"
            Box(f, "TextBox_Median").Text = "10"
            CType(Box(f, "Button_FromMedian"), Button).PerformClick()
            ' With a constant hazard, a median of 10 gives hazard ln 2 / 10 and survival exp(-ln
            ' 2) = 0.5 at time 10.
            Assert.Equal(Math.Log(2) / 10, CDbl(Box(f, "TextBox_Hazard").Text), 5)
            Assert.Equal(0.5, CDbl(Box(f, "TextBox_Survival").Text), 6)
        End Using
    End Sub

    <Fact>
    Public Sub SigmaWindowTurnsAConfidenceIntervalIntoSigma()
        ' sqrt(25) (8.255596 - 0) / (2 t(0.975, 24)) with t = 2.063899.
        Using f As New FENBEFEN.SigmaFrm()
            f.Show()
            Box(f, "TextBox_N").Text = "25"
            Box(f, "TextBox_Lower").Text = "0"
            Box(f, "TextBox_Upper").Text = "8.255596"
            Box(f, "TextBox_Confidence").Text = "0.95"
            CType(Box(f, "Button_FromInterval"), Button).PerformClick()
            Assert.Equal(10, CDbl(Box(f, "TextBox_Sigma").Text), 3)
        End Using
    End Sub

    <Fact>
    Public Sub ChiSquareWindowGivesEffectSizeAndTail()
        Using f As New FENBEFEN.ChiSquareFrm()
            f.Show()
            Box(f, "TextBox_ChiSquare").Text = "3.841459"
            Box(f, "TextBox_N").Text = "100"
            Box(f, "TextBox_Df").Text = "1"
            CType(Box(f, "Button_Calculate"), Button).PerformClick()
            ' w = sqrt(3.841459 / 100) = 0.196, and 3.841459 is the 0.95 quantile of chi-square on
            ' 1 df, so the upper tail is 0.05.
            Assert.Equal(0.196, CDbl(Box(f, "TextBox_W").Text), 3)
            Assert.Equal(0.05, CDbl(Box(f, "TextBox_P").Text), 5)
        End Using
    End Sub

End Class
