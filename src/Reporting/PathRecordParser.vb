' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module PathRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 370
                    Throw New NotImplementedException("layout 370 (PathRecordParser) is not in this build")
                Case 371
                    Throw New NotImplementedException("layout 371 (PathRecordParser) is not in this build")
                Case 372
                    Throw New NotImplementedException("layout 372 (PathRecordParser) is not in this build")
                Case 373
                    Throw New NotImplementedException("layout 373 (PathRecordParser) is not in this build")
                Case 374
                    Throw New NotImplementedException("layout 374 (PathRecordParser) is not in this build")
                Case 375
                    ' Acceptance sampling plan: the quality levels, risks and lot size
                    ' PowerCalculator reads.
                    text = "Plan"
                    count = 5
                    ReDim lines(count)
                    With calculator
                        .Push(200, 110)
                        lines(1) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Acceptable quality level", "0.01", 0, 0, 110)
                        lines(2) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Rejectable quality level", "0.05", 0, 0, 110)
                        lines(3) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Producer's risk", "0.05", 0, 0, 110)
                        lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Consumer's risk", "0.1", 0, 0, 110)
                        lines(5) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Lot size (0 unlimited)", "0", 0, 0, 110)
                    End With
                Case 376
                    ' Operating characteristic curve: the plan, lot size, proportions and plot
                    ' InflatedPoissonReport reads.
                    text = "Plan"
                    count = 8
                    ReDim lines(count)
                    With calculator
                        .Push(200, 110)
                        lines(1) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Sample size", "50", 0, 0, 110)
                        lines(2) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Acceptance number", "1", 0, 0, 110)
                        lines(3) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Lot size (0 unlimited)", "0", 0, 0, 110)
                        lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Proportions defective", "", 0, 0, 240)
                        lines(6) = .BuildCheckBox("Plot", 1, 0)
                        lines(7) = .LinePlotCommand(PlotWriter.ChartState.Single, 8, lines)
                    End With
                Case 377
                    Throw New NotImplementedException("layout 377 (PathRecordParser) is not in this build")
                Case 378
                    Throw New NotImplementedException("layout 378 (PathRecordParser) is not in this build")
                Case 379
                    Throw New NotImplementedException("layout 379 (PathRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
