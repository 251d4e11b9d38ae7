''' <summary>
''' The calculator windows that SeriesBuilder.OpenEntryForm shows for its fixed procedure ids:
''' values are typed into the window and its own button computes the result.
''' </summary>
Public Class CalculatorWindowTests

    Private Shared Function Box(ByVal f As Form, ByVal name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    <Fact>
    Public Sub OddsRatioWindowTurnsAnOddsRatioIntoTheSecondProportion()
        Using f As New FENBEFEN.OddsRatioFrm()
            f.Show()
            Box(f, "TextBox_P1").Text = "0.2"
            Box(f, "TextBox_OddsRatio").Text = "2.25"
            CType(Box(f, "Button_FromOddsRatio"), Button).PerformClick()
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
            Assert.Equal(Math.Log(2) / 10, CDbl(Box(f, "TextBox_Hazard").Text), 5)
            Assert.Equal(0.5, CDbl(Box(f, "TextBox_Survival").Text), 6)
        End Using
    End Sub

End Class
