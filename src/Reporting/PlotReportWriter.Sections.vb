Namespace Reporting
Partial Friend NotInheritable Class PlotReportWriter

    ''' <summary>
    ''' The study plot of the last forest rows, drawn as ScatterPlotReport2.BuildForestPlot draws
    ''' it (each study's estimate and interval on its row, labelled) into _outputFileName, and its
    ''' picture section after the plots the report already placed.
    ''' </summary>
    Private Sub WriteScatterPlot()
        If _annotations Is Nothing OrElse _scatterMaker.NumRows = 0 Then Exit Sub
        ReDim _scatterPlots(1)
        _outputFileName = ScatterPlotReport2.BuildForestPlot(_scatterInputA, _scatterMaker, _scatterPlots(1), _axisSettings, _annotations, _caption, _lastLabel, _titleText, _groupLabels)
        If _outputFileName = "" Then Exit Sub
        Dim names() As String = {"", _outputFileName}
        _headerFormat.FirstSectionTitle = 1
        ReportPrinter.WritePictureSection(1, _sectionNames(2), "", "", 2, 2, 1, names, _sectionListIndex, _sectionNames, _rulerSpecs, _sectionLists, _headerFormat)
    End Sub

End Class
End Namespace
