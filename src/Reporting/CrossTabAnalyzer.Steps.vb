Namespace Reporting
Partial Friend NotInheritable Class CrossTabAnalyzer

    ''' <summary>
    ''' The variables BuildPanelReport read, under the names ComputeTables reads them: the
    ''' condition variable (cell 1) is the group variable, the criterion (cell 3) the response, the
    ''' variable of the independent groups (cell 5) the break variable and cell 6 the frequency.
    ''' </summary>
    Private Sub InitializeTables()
        With _lineStyle
            .VarCount = .FactorCount
            .Variables = .AllFactors
            .GroupVarIndex = .XIndex
            .FirstResponse = .GroupIndex
            .ResponseCount = .GroupCount
            .Responses = .GroupFactors
            .BreakVarIndex = .WeightIndex
            .BreakVars = .WeightFactors
            .FreqVarIndex = .LabelIndex
        End With
    End Sub

    ''' <summary>The ROC curves' plot, which the picture section after the report places.</summary>
    Private Sub DrawPlots()
        CrossProducts.WriteCurvePlot(_lineStyle, _rulerItems, _gridCells, _pictureCount, _columnHeaders)
    End Sub

    ''' <summary>Closes the report's sections.</summary>
    Private Sub FinishReport()
        ReportPrinter.WriteSectionBreaks(_heSettings)
    End Sub

End Class
End Namespace
