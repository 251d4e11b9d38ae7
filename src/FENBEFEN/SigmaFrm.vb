Namespace FENBEFEN
''' <summary>
''' Procedure 137: the standard deviation sigma, from typed values (the sample standard deviation,
''' n - 1 in the divisor), from a standard error and n (SE sqrt(n)), or from the limits L and U of
''' a confidence interval of the mean with confidence 1 - alpha and n (sqrt(n) (U - L) / (2 t),
''' t the 1 - alpha / 2 quantile of t with n - 1 degrees of freedom).
''' </summary>
Public Class SigmaFrm

    ''' <summary>Closing the window frees its place among the procedures held in memory.</summary>
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Reporting.ReportSettings.Procs(Reporting.FormKind.SigmaCalc).InMemory = 0
    End Sub

    Private Sub Button_FromValues_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_FromValues.Click
        Dim values As New List(Of Double)
        Dim value, sum, squares, mean As Double
        TextBox_Sigma.Text = ""
        ' The values are separated by spaces or line breaks.
        For Each part As String In TextBox_Values.Text.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            If Not CalculatorFields.ReadValue(part, value) Then Exit Sub
            values.Add(value)
        Next
        TextBox_N.Text = CStr(values.Count)
        If values.Count < 2 Then Exit Sub
        For Each value In values
            sum += value
        Next
        mean = sum / values.Count
        For Each value In values
            squares += (value - mean) ^ 2
        Next
        CalculatorFields.ShowValue(TextBox_Sigma, Math.Sqrt(squares / (values.Count - 1)))
    End Sub

    Private Sub Button_FromSE_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_FromSE.Click
        Dim se, n As Double
        TextBox_Sigma.Text = ""
        If CalculatorFields.ReadValue(TextBox_SE.Text, se) And CalculatorFields.ReadValue(TextBox_N.Text, n) And se >= 0 And n >= 1 Then
            CalculatorFields.ShowValue(TextBox_Sigma, se * Math.Sqrt(n))
        End If
    End Sub

    Private Sub Button_FromInterval_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_FromInterval.Click
        Dim lower, upper, confidence, n As Double
        TextBox_Sigma.Text = ""
        If Not (CalculatorFields.ReadValue(TextBox_Lower.Text, lower) And CalculatorFields.ReadValue(TextBox_Upper.Text, upper) And _
            CalculatorFields.ReadValue(TextBox_Confidence.Text, confidence) And CalculatorFields.ReadValue(TextBox_N.Text, n)) Then Exit Sub
        If upper < lower Or confidence <= 0 Or confidence >= 1 Or n < 2 Then Exit Sub
        Dim t As Double = Reporting.NormalDistribution.InvTDist((1 + confidence) / 2, n - 1)
        CalculatorFields.ShowValue(TextBox_Sigma, Math.Sqrt(n) * (upper - lower) / (2 * t))
    End Sub

End Class
End Namespace
