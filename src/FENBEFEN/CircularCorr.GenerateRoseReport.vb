Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class CircularCorr

    ''' <summary>
    ''' Procedure 398: the circular correlations between the angle variables, with their circular
    ''' statistics. This class's report sections and rose plots repeat those of
    ''' Reporting.GroupTableBuilder, which also holds the tests comparing the groups; the run hands
    ''' the panel to it.
    ''' </summary>
    Friend Sub GenerateRoseReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Dim builder As New GroupTableBuilder
        builder.BuildRosePlot(procedureId, cells, panel)
    End Sub

End Class
End Namespace
