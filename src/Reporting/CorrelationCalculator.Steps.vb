Namespace Reporting
Partial Friend NotInheritable Class CorrelationCalculator

    ''' <summary>The rulers the report's sections use (slots 1 to 11).</summary>
    Private Sub SetupVariables()
        ReportPrinter.SetStandardRulers(Rulers, 11)
    End Sub

    ''' <summary>One ROC plot per stratum, a curve for each of the paired tests (RocPlot), counted in SelectedIndex for the picture section.</summary>
    Private Sub WriteDataReport()
        Dim counts(DefaultPointStyle.SetSize) As Integer, names(DefaultPointStyle.SetSize) As String
        Dim fpr(DefaultPointStyle.SetSize)() As Double, tpr(DefaultPointStyle.SetSize)() As Double
        For stratum As Integer = 1 To DefaultPointStyle.StrataCount
            For test As Integer = 1 To DefaultPointStyle.SetSize
                With Axes(stratum).Cells(test)
                    names(test) = .Label
                    counts(test) = RocPlot.CurvePoints(.CountA, .ValuesA, .WeightsA, .CountB, .ValuesB, .WeightsB, fpr(test), tpr(test))
                End With
            Next test
            RocPlot.WriteCurves(DefaultPointStyle.SetSize, names, counts, fpr, tpr, If(DefaultPointStyle.StrataCount > 1, "ROC: " & DefaultPointStyle.StrataLabels(stratum), "ROC"), SelectedIndex, ColumnNames)
        Next stratum
    End Sub

    ''' <summary>Closes the report's sections.</summary>
    Private Sub CreatePlots()
        ReportPrinter.WriteSectionBreaks(HeaderStyle)
    End Sub

End Class
End Namespace
