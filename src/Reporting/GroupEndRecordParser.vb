' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module GroupEndRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 390
                    Throw New NotImplementedException("layout 390 (GroupEndRecordParser) is not in this build")
                Case 391
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonErrorBarPlot1_67, False, True, text, count, lines, calculator)
                Case 392
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonErrorBarPlot2_68, True, True, text, count, lines, calculator)
                Case 395
                    Throw New NotImplementedException("layout 395 (GroupEndRecordParser) is not in this build")
                Case 396
                    Throw New NotImplementedException("layout 396 (GroupEndRecordParser) is not in this build")
                Case 398
                    Throw New NotImplementedException("layout 398 (GroupEndRecordParser) is not in this build")
                Case 399
                    Throw New NotImplementedException("layout 399 (GroupEndRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
