Namespace FENBEFEN
''' <summary>
''' Procedure 72: probabilities and quantiles of the normal (z), t, chi-square and F
''' distributions. From x it gives the lower and upper tail probabilities; from a lower-tail
''' probability p the quantile x(p). t and chi-square take df1, F takes df1 and df2.
''' </summary>
Public Class ProbCalcFrm

    ''' <summary>Closing the window frees its place among the procedures held in memory.</summary>
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Reporting.ReportSettings.Procs(Reporting.FormKind.ProbabilityCalc).InMemory = 0
    End Sub

    Private Sub ProbCalcFrm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ComboBox_Distribution.SelectedIndex = 0
    End Sub

    Private Sub ComboBox_Distribution_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox_Distribution.SelectedIndexChanged
        TextBox_Df1.Enabled = ComboBox_Distribution.SelectedIndex > 0
        TextBox_Df2.Enabled = ComboBox_Distribution.SelectedIndex = 3
    End Sub

    Private Sub Button_Probability_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Probability.Click
        Dim x, df1, df2, lower As Double
        TextBox_Lower.Text = ""
        TextBox_Upper.Text = ""
        If Not (CalculatorFields.ReadValue(TextBox_X.Text, x) And ReadDegrees(df1, df2)) Then Exit Sub
        Select Case ComboBox_Distribution.SelectedIndex
            Case 1
                lower = Reporting.NormalDistribution.Tdist(x, df1)
            Case 2
                lower = Reporting.NormalDistribution.ChiSquareCdf(x, df1)
            Case 3
                lower = Reporting.NormalDistribution.FCdf(x, df1, df2)
            Case Else
                lower = Reporting.NormalDistribution.NormalCdf(x)
        End Select
        CalculatorFields.ShowValue(TextBox_Lower, lower)
        CalculatorFields.ShowValue(TextBox_Upper, 1 - lower)
    End Sub

    Private Sub Button_Quantile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Quantile.Click
        Dim p, df1, df2, x As Double
        TextBox_Quantile.Text = ""
        If Not (CalculatorFields.ReadValue(TextBox_P.Text, p) And ReadDegrees(df1, df2)) Then Exit Sub
        If p <= 0 Or p >= 1 Then Exit Sub
        Select Case ComboBox_Distribution.SelectedIndex
            Case 1
                x = Reporting.NormalDistribution.InvTDist(p, df1)
            Case 2
                x = Reporting.NormalDistribution.ChiSquareQuantile(p, df1)
            Case 3
                x = Reporting.NormalDistribution.FInverse(p, df1, df2)
            Case Else
                x = Reporting.NormalDistribution.ComputeNormalQuantile(p)
        End Select
        CalculatorFields.ShowValue(TextBox_Quantile, x)
    End Sub

    ''' <summary>
    ''' Reads the degrees of freedom the chosen distribution takes; False when one is missing or
    ''' not positive.
    ''' </summary>
    Private Function ReadDegrees(ByRef df1 As Double, ByRef df2 As Double) As Boolean
        If ComboBox_Distribution.SelectedIndex > 0 Then
            If Not CalculatorFields.ReadValue(TextBox_Df1.Text, df1) Or df1 <= 0 Then Return False
        End If
        If ComboBox_Distribution.SelectedIndex = 3 Then
            If Not CalculatorFields.ReadValue(TextBox_Df2.Text, df2) Or df2 <= 0 Then Return False
        End If
        Return True
    End Function

End Class
End Namespace
