Namespace FENBEFEN
''' <summary>
''' Procedure 144: converts between two proportions p1 and p2 and their odds ratio, risk ratio and
''' difference. With p1 given, the button beside any one of p2, OR, RR or p2 - p1 fills the others
''' from it.
''' </summary>
Public Class OddsRatioFrm

    ''' <summary>Closing the window frees its place among the procedures held in memory.</summary>
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Reporting.ReportSettings.Procs(Reporting.FormKind.OddsRatioCalc).InMemory = 0
    End Sub

    Private Sub Button_FromP2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_FromP2.Click
        Dim p1, p2 As Double
        If CalculatorFields.ReadValue(TextBox_P1.Text, p1) And CalculatorFields.ReadValue(TextBox_P2.Text, p2) Then ShowAll(p1, p2) Else ShowAll(0, 0)
    End Sub

    Private Sub Button_FromOddsRatio_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_FromOddsRatio.Click
        Dim p1, oddsRatio As Double
        ' p2 is the proportion whose odds are OR times the odds of p1.
        If CalculatorFields.ReadValue(TextBox_P1.Text, p1) And CalculatorFields.ReadValue(TextBox_OddsRatio.Text, oddsRatio) And oddsRatio > 0 Then
            ShowAll(p1, oddsRatio * p1 / (1 - p1 + oddsRatio * p1))
        Else
            ShowAll(0, 0)
        End If
    End Sub

    Private Sub Button_FromRiskRatio_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_FromRiskRatio.Click
        Dim p1, riskRatio As Double
        If CalculatorFields.ReadValue(TextBox_P1.Text, p1) And CalculatorFields.ReadValue(TextBox_RiskRatio.Text, riskRatio) Then ShowAll(p1, riskRatio * p1) Else ShowAll(0, 0)
    End Sub

    Private Sub Button_FromDifference_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_FromDifference.Click
        Dim p1, difference As Double
        If CalculatorFields.ReadValue(TextBox_P1.Text, p1) And CalculatorFields.ReadValue(TextBox_Difference.Text, difference) Then ShowAll(p1, p1 + difference) Else ShowAll(0, 0)
    End Sub

    ''' <summary>
    ''' Shows p2 and its comparisons with p1. Proportions outside the open interval (0, 1) leave
    ''' the results empty.
    ''' </summary>
    Private Sub ShowAll(ByVal p1 As Double, ByVal p2 As Double)
        If p1 <= 0 Or p1 >= 1 Or p2 <= 0 Or p2 >= 1 Then
            TextBox_P2.Text = ""
            TextBox_OddsRatio.Text = ""
            TextBox_RiskRatio.Text = ""
            TextBox_Difference.Text = ""
            Exit Sub
        End If
        CalculatorFields.ShowValue(TextBox_P2, p2)
        CalculatorFields.ShowValue(TextBox_OddsRatio, p2 * (1 - p1) / (p1 * (1 - p2)))
        CalculatorFields.ShowValue(TextBox_RiskRatio, p2 / p1)
        CalculatorFields.ShowValue(TextBox_Difference, p2 - p1)
    End Sub

End Class
End Namespace
