Namespace Reporting
Partial Friend NotInheritable Class ChartForm

    ''' <summary>The rulers the report's sections use (slots 1 to 11).</summary>
    Private Sub InitializeResults()
        ReportPrinter.SetStandardRulers(_rulers, 11)
    End Sub

    ''' <summary>One ROC plot per stratum, a curve for each test (RocPlot), counted in _selectedIndex for the picture section.</summary>
    Private Sub WritePlots()
        Dim counts(_format.ResponseCount) As Integer, names(_format.ResponseCount) As String
        Dim fpr(_format.ResponseCount)() As Double, tpr(_format.ResponseCount)() As Double
        For block As Integer = 1 To _format.BlockCount
            For response As Integer = 1 To _format.ResponseCount
                With _seriesData(block).Responses(response)
                    names(response) = .Label
                    counts(response) = RocPlot.CurvePoints(.Count0, .Values0, .Freqs0, .Count1, .Values1, .Freqs1, fpr(response), tpr(response))
                End With
            Next response
            RocPlot.WriteCurves(_format.ResponseCount, names, counts, fpr, tpr, If(_format.BlockVar > 0, "ROC: " & _format.BlockNames(block), "ROC"), _selectedIndex, _columnNames)
        Next block
    End Sub

    ''' <summary>Closes the report's sections.</summary>
    Private Sub FinishReport()
        ReportPrinter.WriteSectionBreaks(_headerSettings)
    End Sub

End Class
End Namespace
