Namespace Reporting
Partial Friend NotInheritable Class ChartForm

    ''' <summary>
    ''' The variables BuildReport read, under the names Calculate reads them: the condition
    ''' variable (the one factor of cell 1) is the group variable, the criteria (cell 3) are the
    ''' responses, the stratum variable (cell 5) is the block variable and cell 6 the frequency.
    ''' </summary>
    Private Sub InitializeResults()
        With _format
            .MaxVar = .FactorCount
            .Data = .AllFactors
            .GroupVar = .ResponseIndex
            .FirstResponseVar = .GroupIndex
            .ResponseCount = .GroupCount
            .ResponseVars = .GroupFactors
            .BlockVar = .SecondIndex
            .BlockVars = .SecondFactors
            .FreqVar = .ExtraIndex
        End With
    End Sub

    ''' <summary>The ROC curves' plot, which the picture section after the report places.</summary>
    Private Sub WritePlots()
        CrossProducts.WriteCurvePlot(_format, _seriesData, _gridCube, _selectedIndex, _columnNames)
    End Sub

    ''' <summary>Closes the report's sections.</summary>
    Private Sub FinishReport()
        ReportPrinter.WriteSectionBreaks(_headerSettings)
    End Sub

End Class
End Namespace
