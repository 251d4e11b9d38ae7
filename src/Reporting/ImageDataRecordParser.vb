' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ImageDataRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 410
                    ScriptRecordParser.MarginTestPanel(MarginTTests.Design.Paired, MarginTTests.Hypothesis.Superiority, text, count, lines, calculator)
                Case 411
                    ScriptRecordParser.MarginTestPanel(MarginTTests.Design.OneSample, MarginTTests.Hypothesis.NonInferiority, text, count, lines, calculator)
                Case 412
                    ScriptRecordParser.MarginTestPanel(MarginTTests.Design.OneSample, MarginTTests.Hypothesis.Superiority, text, count, lines, calculator)
                Case 413
                    ScriptRecordParser.MarginTestPanel(MarginTTests.Design.OneSample, MarginTTests.Hypothesis.Equivalence, text, count, lines, calculator)
                Case 414
                    text = "Variables"
                    count = 154
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(63) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Response variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(126) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Group variables", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(122) = .BuildCheckBox("Two columns instead", 0, 0, 0, "", 0, 0)
                        lines(123) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "First column", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(124) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Second column", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(69) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Margin", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildCheckBox("Margin below zero", 0, 0, 0, "", 0, 0)
                        lines(142) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(70) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(75) = .BuildCheckBox("Mann-Whitney test", 1, 0, 0, "", 0, 0)
                        lines(76) = .BuildCheckBox("Histograms", 0, 0, 0, "", 0, 0)
                        lines(24) = .HistogramCommand(FENBEFEN.Enums._HistoPlotSubType.Regular, 25, lines)
                        lines(77) = .BuildCheckBox("Probability plots", 0, 0, 0, "", 0, 0)
                        lines(28) = .ProbabilityPlotCommand(FENBEFEN.Enums._ProbPlotSubType.FromProcedure, 29, lines)
                        lines(78) = .BuildCheckBox("Box plots", 0, 0, 0, "", 0, 0)
                        lines(35) = .BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonBoxPlot1_61, 36, lines, 0, 0, 0, 1, 1, 0, 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
