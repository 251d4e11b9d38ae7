' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module SummaryRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 151
                    ' Life table: the Kaplan-Meier cells that SurvivalReportBuilder.ReadPanel and
                    ' ReportWriter2 read.
                    text = "Variables"
                    count = 155
                    ReDim lines(count)
                    With calculator
                        .Push(160, 200)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Time variable", "", 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Censor variable", "", 0)
                        lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Failed code", "1", 0, 0, 110)
                        lines(5) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Censored code", "0", 0, 0, 110)
                        lines(7) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0)
                        lines(8) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0)
                        lines(11) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Interval starts", "", 0, 0, 240)
                        lines(84) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 110)
                        lines(63) = .BuildCheckBox("Randomization tests", 0, 0)
                        lines(32) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Randomizations", "1000", 0, 0, 110)
                        lines(18) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Time decimals", "4", 0, 0, 110)
                        lines(35) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Probability decimals", "4", 0, 0, 110)
                        lines(85) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Test decimals", "4", 0, 0, 110)
                        lines(79) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Ratio decimals", "4", 0, 0, 110)
                        .Push(110, 110)
                        lines(66) = .BuildCheckBox("Summary", 1, 0)
                        lines(60) = .BuildCheckBox("Life table", 1, 0)
                        lines(61) = .BuildCheckBox("Hazard table", 1, 0)
                        lines(87) = .BuildCheckBox("Tests", 1, 0)
                        lines(90) = .BuildCheckBox("Scores", 1, 0)
                        lines(152) = .BuildCheckBox("Hazard ratio counts", 1, 0)
                        lines(153) = .BuildCheckBox("Hazard ratios", 1, 0)
                        lines(155) = .BuildCheckBox("Hazard ratio tests", 1, 0)
                        lines(64) = .BuildCheckBox("Survival plot", 1, 0)
                        lines(45) = .LinePlotCommand(PlotWriter.ChartState.Survival, 46, lines)
                        lines(65) = .BuildCheckBox("Cumulative hazard plot", 0, 0)
                        lines(49) = .LinePlotCommand(PlotWriter.ChartState.CumulativeHazard, 50, lines)
                        lines(21) = .BuildCheckBox("Hazard rate plot", 0, 0)
                        lines(53) = .LinePlotCommand(PlotWriter.ChartState.Hazard, 54, lines)
                        lines(24) = .BuildCheckBox("All groups", 1, 0)
                        lines(25) = .BuildCheckBox("Each group", 1, 0)
                    End With
                Case 153
                    Throw New NotImplementedException("layout 153 (SummaryRecordParser) is not in this build")
                Case 154
                    Throw New NotImplementedException("layout 154 (SummaryRecordParser) is not in this build")
                Case 155
                    Throw New NotImplementedException("layout 155 (SummaryRecordParser) is not in this build")
                Case 156
                    Throw New NotImplementedException("layout 156 (SummaryRecordParser) is not in this build")
                Case 157
                    Throw New NotImplementedException("layout 157 (SummaryRecordParser) is not in this build")
                Case 158
                    Throw New NotImplementedException("layout 158 (SummaryRecordParser) is not in this build")
                Case 159
                    Throw New NotImplementedException("layout 159 (SummaryRecordParser) is not in this build")
                Case 160
                    Throw New NotImplementedException("layout 160 (SummaryRecordParser) is not in this build")
                Case 427
                    Throw New NotImplementedException("layout 427 (SummaryRecordParser) is not in this build")
                Case 428
                    Throw New NotImplementedException("layout 428 (SummaryRecordParser) is not in this build")
                Case 429
                    Throw New NotImplementedException("layout 429 (SummaryRecordParser) is not in this build")
                Case 430
                    Throw New NotImplementedException("layout 430 (SummaryRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
