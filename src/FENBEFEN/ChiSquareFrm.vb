Namespace FENBEFEN
''' <summary>
''' Procedure 138: the effect size of a chi-square statistic. From chi-square, the total count N
''' and the degrees of freedom it gives Cohen's w = sqrt(chi-square / N) and the upper-tail
''' probability of chi-square.
''' </summary>
Public Class ChiSquareFrm

    ''' <summary>Closing the window frees its place among the procedures held in memory.</summary>
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Reporting.ReportSettings.Procs(Reporting.FormKind.ChiSquareCalc).InMemory = 0
    End Sub

    Private Sub Button_Calculate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Calculate.Click
        Dim chiSquare, n, df As Double
        TextBox_W.Text = ""
        TextBox_P.Text = ""
        If Not (CalculatorFields.ReadValue(TextBox_ChiSquare.Text, chiSquare) And CalculatorFields.ReadValue(TextBox_N.Text, n) And _
            CalculatorFields.ReadValue(TextBox_Df.Text, df)) Then Exit Sub
        If chiSquare < 0 Or n <= 0 Or df <= 0 Then Exit Sub
        CalculatorFields.ShowValue(TextBox_W, Math.Sqrt(chiSquare / n))
        CalculatorFields.ShowValue(TextBox_P, 1 - Reporting.NormalDistribution.ChiSquareCdf(chiSquare, df))
    End Sub

End Class
End Namespace
