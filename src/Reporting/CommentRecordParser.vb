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
                    BuildMetaAnalysis(recordType, text, count, lines, calculator)
            End Select
        End Sub

        ''' <summary>
        ''' The meta-analysis panels (180 means, 181 hazard ratios) with the cells PlotBuilder.LoadReport
        ''' reads: the study columns, label and group variables, alpha, random effects, the report
        ''' parts, their decimals and the plots.
        ''' </summary>
        Friend Sub BuildMetaAnalysis(ByVal recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Dim columns() As String = If(recordType = 181, {"Log hazard ratio", "Standard error"}, {"Treatment n", "Treatment mean", "Treatment SD", "Control n", "Control mean", "Control SD"})
            text = "Variables"
            count = 49
            ReDim lines(count)
            With calculator
                .Push(160, 200)
                For k As Integer = 1 To columns.Length
                    lines(k) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, columns(k - 1), "", 0)
                Next
                lines(7) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Study label", "", 0)
                lines(8) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0)
                lines(12) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 110)
                lines(13) = .BuildCheckBox("Random effects", 0, 0)
                lines(30) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Decimals", "4", 0, 0, 110)
                lines(31) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Limit decimals", "4", 0, 0, 110)
                lines(32) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Weight decimals", "1", 0, 0, 110)
                .Push(110, 110)
                If recordType = 180 Then lines(20) = .BuildCheckBox("Study data", 1, 0)
                lines(21) = .BuildCheckBox("Estimates", 1, 0)
                lines(22) = .BuildCheckBox("Heterogeneity", 1, 0)
                lines(23) = .BuildCheckBox("Effect tests", 1, 0)
                lines(24) = .BuildCheckBox("Notes", 0, 0)
                lines(39) = .BuildCheckBox("Forest plot", 1, 0)
                lines(40) = .ForestPlotCommand(If(recordType = 181, FENBEFEN.Enums._ForestSubType.HazardRatios, FENBEFEN.Enums._ForestSubType.Means), 41, lines)
                If recordType = 180 Then
                    lines(43) = .BuildCheckBox("Treatment against control", 1, 0)
                    lines(44) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroupsTrendLine, 45, lines)
                End If
                lines(47) = .BuildCheckBox("Estimate against precision", 1, 0)
                lines(48) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroupsTrendLine, 49, lines)
            End With
        End Sub
    End Module

End Namespace
