Namespace Reporting
Partial Friend NotInheritable Class CorrelationCalculator

    ''' <summary>A panel entry read as a bounded number (AnalysisHelpers.ReadBoundedValue).</summary>
    Private Sub ValidateValue(ByVal entry As Object, ByVal includeMinimum As Integer, ByVal includeMaximum As Integer, ByVal minimum As Double, ByVal maximum As Double, ByRef value As Double, ByRef errorCount As Integer)
        AnalysisHelpers.ReadBoundedValue(entry, includeMinimum, includeMaximum, minimum, maximum, value, errorCount)
    End Sub

    ''' <summary>
    ''' The variables BuildReport read, under the names ComputeCorrelations reads them: the
    ''' condition variable (cell 1) is the type variable, the criteria (cell 3) the set, the
    ''' partial variable the strata and cell 6 the weight.
    ''' </summary>
    Private Sub SetupVariables()
        With DefaultPointStyle
            .VarCount = .FactorCount
            .InputVars = .AllFactors
            .TypeVar = .FirstVariableIndex
            .FirstVar = .SecondVariableIndex
            .SetSize = .VariableCount
            .DataVars = .VariableFactors
            .StrataVar = .PartialIndex
            .StrataVars = .PartialFactors
            .WeightVar = .FrequencyIndex
        End With
    End Sub

    ''' <summary>The ROC curves' plot, which the picture section after the report places.</summary>
    Private Sub WriteCurvePlot()
        CrossProducts.WriteCurvePlot(DefaultPointStyle, Axes, GridCells, SelectedIndex, ColumnNames)
    End Sub

    ''' <summary>Closes the report's sections.</summary>
    Private Sub CloseSections()
        ReportPrinter.WriteSectionBreaks(HeaderStyle)
    End Sub

End Class
End Namespace
