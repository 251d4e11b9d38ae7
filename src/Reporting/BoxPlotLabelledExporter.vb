Imports FENBEFEN.Enums

Namespace Reporting
''' <summary>
''' The 3D bar charts (form option One: 309, 310) and 3D line charts (Two: 314, 315): the charts
''' of BoxPlotExporter, each series (variable) one behind another: of the means of each group's
''' values (form OutlierTests: 309, 314) or of the values typed in each row (form
''' SimultaneousOutlierTest: 310, 315). The report is the table of the bars' heights and the chart.
''' </summary>
Friend NotInheritable Class BoxPlotLabelledExporter

    Friend Sub BuildChart(ByVal formType As _FormType, ByVal formOption As ReportWriter4.FormOption, ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel, exporter As New BoxPlotExporter()
        PlotTableReport.Run(Sub() exporter.Chart(formType = _FormType.SimultaneousOutlierTest, formOption = ReportWriter4.FormOption.Two, True, settings, owner))
    End Sub

End Class
End Namespace
