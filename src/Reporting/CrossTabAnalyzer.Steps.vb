Namespace Reporting
Partial Friend NotInheritable Class CrossTabAnalyzer

    ''' <summary>The rulers the report's sections use (slots 1 to 11).</summary>
    Private Sub InitializeTables()
        ReportPrinter.SetStandardRulers(_rulers, 11)
    End Sub

    ''' <summary>One ROC plot per group of the break variable, a curve for each test (RocPlot), counted in _colorIndex for the picture section.</summary>
    Private Sub DrawPlots()
        Dim counts(_lineStyle.ResponseCount) As Integer, names(_lineStyle.ResponseCount) As String
        Dim fpr(_lineStyle.ResponseCount)() As Double, tpr(_lineStyle.ResponseCount)() As Double
        For group As Integer = 1 To _lineStyle.GroupCount
            For response As Integer = 1 To _lineStyle.ResponseCount
                With _rulerItems(group).Records(response)
                    names(response) = .Title
                    counts(response) = RocPlot.CurvePoints(.CountX, .ValuesX, .FreqsX, .CountY, .ValuesY, .FreqsY, fpr(response), tpr(response))
                End With
            Next response
            RocPlot.WriteCurves(_lineStyle.ResponseCount, names, counts, fpr, tpr, If(_lineStyle.BreakVarIndex > 0, "ROC: " & _lineStyle.GroupLabels(group), "ROC"), _colorIndex, _columnHeaders)
        Next group
    End Sub

    ''' <summary>Closes the report's sections.</summary>
    Private Sub FinishReport()
        ReportPrinter.WriteSectionBreaks(_heSettings)
    End Sub

End Class
End Namespace
