' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module CommentRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 171
                    Throw New NotImplementedException("layout 171 (CommentRecordParser) is not in this build")
                Case 172
                    Throw New NotImplementedException("layout 172 (CommentRecordParser) is not in this build")
                Case 173
                    text = "Counts"
                    count = 12
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 1 true positives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 1 false negatives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 1 false positives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 1 true negatives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 2 true positives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(6) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 2 false negatives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(7) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 2 false positives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(8) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 2 true negatives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(9) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence level", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(10) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Margin", "0.1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(11) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Limits (0 Wald, 8 score, 19 Newcombe)", "19", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(12) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 174
                    Throw New NotImplementedException("layout 174 (CommentRecordParser) is not in this build")
                Case 175
                    text = "Variables"
                    count = 6
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Units with the condition", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Of them positive", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Units without it", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Of them negative", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence level", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(6) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 176
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonHistogram1_81, False, False, text, count, lines, calculator)
                Case 177
                    Throw New NotImplementedException("layout 177 (CommentRecordParser) is not in this build")
                Case 178
                    Throw New NotImplementedException("layout 178 (CommentRecordParser) is not in this build")
                Case 179
                    Throw New NotImplementedException("layout 179 (CommentRecordParser) is not in this build")
                Case 180
                    Throw New NotImplementedException("layout 180 (CommentRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
