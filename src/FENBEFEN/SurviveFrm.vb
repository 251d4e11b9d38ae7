Namespace FENBEFEN
''' <summary>
''' Procedure 139: converts the parameters of exponential survival. The hazard rate lambda, the
''' median survival time ln 2 / lambda and the proportion S(T) = exp(-lambda T) surviving to time
''' T each give the others; the button beside one fills the rest from it.
''' </summary>
Public Class SurviveFrm

    ''' <summary>Closing the window frees its place among the procedures held in memory.</summary>
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Reporting.ReportSettings.Procs(Reporting.FormKind.SurviveCalc).InMemory = 0
    End Sub

    Private Sub Button_FromHazard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_FromHazard.Click
        Dim hazard As Double
        If CalculatorFields.ReadValue(TextBox_Hazard.Text, hazard) Then ShowAll(hazard) Else ShowAll(0)
    End Sub

    Private Sub Button_FromMedian_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_FromMedian.Click
        Dim median As Double
        If CalculatorFields.ReadValue(TextBox_Median.Text, median) And median > 0 Then ShowAll(Math.Log(2) / median) Else ShowAll(0)
    End Sub

    Private Sub Button_FromSurvival_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_FromSurvival.Click
        Dim survival, time As Double
        If CalculatorFields.ReadValue(TextBox_Survival.Text, survival) And CalculatorFields.ReadValue(TextBox_Time.Text, time) And _
            survival > 0 And survival < 1 And time > 0 Then
            ShowAll(-Math.Log(survival) / time)
        Else
            ShowAll(0)
        End If
    End Sub

    ''' <summary>
    ''' Shows the parameters of the hazard rate. A rate that is not positive empties them, and
    ''' S(T) stays empty without a positive T.
    ''' </summary>
    Private Sub ShowAll(ByVal hazard As Double)
        Dim time As Double
        If hazard <= 0 Then
            TextBox_Hazard.Text = ""
            TextBox_Median.Text = ""
            TextBox_Survival.Text = ""
            Exit Sub
        End If
        CalculatorFields.ShowValue(TextBox_Hazard, hazard)
        CalculatorFields.ShowValue(TextBox_Median, Math.Log(2) / hazard)
        If CalculatorFields.ReadValue(TextBox_Time.Text, time) And time > 0 Then
            CalculatorFields.ShowValue(TextBox_Survival, Math.Exp(-hazard * time))
        Else
            TextBox_Survival.Text = ""
        End If
    End Sub

End Class
End Namespace
