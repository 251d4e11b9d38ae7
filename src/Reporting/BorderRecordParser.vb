' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module BorderRecordParser
        ''' <summary>
        ''' Parse only routes: it passes its ByRef arguments on unchanged, and any work on the text,
        ''' count, lines or calculator happens in the layout it calls.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            ' Each id from 340 to 348 calls the same ProbabilityPlotPanel layout. For example, 343
            ' matches Case 343, while 339 or 349 match no Case, so Parse returns with nothing
            ' done.
            Select Case recordType
                Case 340
                    PlotLayouts.ProbabilityPlotPanel(text, count, lines, calculator)
                Case 341
                    PlotLayouts.ProbabilityPlotPanel(text, count, lines, calculator)
                Case 342
                    PlotLayouts.ProbabilityPlotPanel(text, count, lines, calculator)
                Case 343
                    PlotLayouts.ProbabilityPlotPanel(text, count, lines, calculator)
                Case 344
                    PlotLayouts.ProbabilityPlotPanel(text, count, lines, calculator)
                Case 345
                    PlotLayouts.ProbabilityPlotPanel(text, count, lines, calculator)
                Case 346
                    PlotLayouts.ProbabilityPlotPanel(text, count, lines, calculator)
                Case 347
                    PlotLayouts.ProbabilityPlotPanel(text, count, lines, calculator)
                Case 348
                    ' 348 is the highest id handled; a new id needs its own Case here.
                    PlotLayouts.ProbabilityPlotPanel(text, count, lines, calculator)
            End Select
        End Sub
    End Module

End Namespace
