' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module GroupEndRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            ' Each Case writes its results through the ByRef text, count and lines parameters, so
            ' the caller's own variables are replaced. There is no Case Else, so an id not listed
            ' here returns with all three unchanged.
            Select Case recordType
                Case 390
                    ' The heading is joined from three parts with &, and the middle part is read
                    ' from the string table rather than written inline.
                    text = "Variables" & StringTable.GetString(233995) & "Reports"
                    ' ReDim lines(count) gives slots 0 to 190. The highest slot assigned below is
                    ' 188, so slots 189 and 190 stay Nothing, as do slot 0 and every index no
                    ' statement fills.
                    count = 190
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        ' Each control goes to a fixed slot index, so these statements run out of
                        ' numeric order. Moving a statement changes only the order of calls on
                        ' calculator, not which slot receives the control.
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Response variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(62) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Response reference value", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Numeric X variables", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(21) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Categorical X variables", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(6) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Fit rows variable (1 fit)", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(126) = .BuildCheckBox("No intercept", 0, 0, 0, "", 0, 0)
                        lines(8) = .BuildCheckBox("Select terms", 0, 0, 0, "", 0, 0)
                        ' The text boxes after Select terms carry their defaults as strings: 0 for
                        ' the method, 5 for Most terms and 95 for Confidence.
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Selection method (0-3)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(125) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Most terms", "5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(19) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' Push is called a second time before the block of check boxes, with the
                        ' same 130 and 110 as the first call.
                        .Push(130, 110)
                        lines(36) = .BuildCheckBox("Run summary", 1, 0, 0, "", 0, 0)
                        lines(37) = .BuildCheckBox("Response analysis", 1, 0, 0, "", 0, 0)
                        lines(12) = .BuildCheckBox("Selection summary", 1, 0, 0, "", 0, 0)
                        lines(127) = .BuildCheckBox("Selection detail", 0, 0, 0, "", 0, 0)
                        lines(38) = .BuildCheckBox("Coefficients", 1, 0, 0, "", 0, 0)
                        lines(168) = .BuildCheckBox("Further coefficient tables", 0, 0, 0, "", 0, 0)
                        lines(187) = .BuildCheckBox("Coefficient labels", 0, 0, 0, "", 0, 0)
                        lines(188) = .BuildCheckBox("Model equation", 0, 0, 0, "", 0, 0)
                        lines(20) = .BuildCheckBox("Classification table", 1, 0, 0, "", 0, 0)
                        lines(166) = .BuildCheckBox("Validation classification table", 0, 0, 0, "", 0, 0)
                    End With
                Case 391
                    ' 391 and 392 share BoxPlotPanel and differ only in the button type and the
                    ' first Boolean, which is False for 391 and True for 392. Both pass True as
                    ' the second Boolean, where every BoxPlotPanel call in GroupRecordParser
                    ' passes False.
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonErrorBarPlot1_67, False, True, text, count, lines, calculator)
                Case 392
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonErrorBarPlot2_68, True, True, text, count, lines, calculator)
                Case 395, 396
                    ' The two Passing-Bablok regressions; only 395's run reads the cusum test (45).
                    text = "Variables"
                    ' count is 109, so the array runs from 0 to 109. The last slot in use is the
                    ' one the residual plot command is pointed at.
                    count = 109
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Y variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(13) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "X variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(20) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(43) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(49) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(40) = .BuildCheckBox("Coefficients", 1, 0, 0, "", 0, 0)
                        lines(41) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(42) = .BuildCheckBox("Estimates", 1, 0, 0, "", 0, 0)
                        lines(44) = .BuildCheckBox("Tau test", 1, 0, 0, "", 0, 0)
                        ' For 396 this line is skipped, so slot 45 stays Nothing in that layout
                        ' while every other slot matches 395.
                        If recordType = 395 Then lines(45) = .BuildCheckBox("Cusum test", 1, 0, 0, "", 0, 0)
                        lines(50) = .BuildCheckBox("Data rows", 0, 0, 0, "", 0, 0)
                        lines(100) = .BuildCheckBox("Regression plot", 0, 0, 0, "", 0, 0)
                        ' The command receives lines and 102, the slot after its own. Slots 102 to
                        ' 105 get no assignment in this Case before the check box at 106.
                        lines(101) = .DemingRegressionCommand(FENBEFEN.Enums._PlotSubType.OneGroup, 102, lines)
                        lines(106) = .BuildCheckBox("Groups in one plot", 0, 0, 0, "", 0, 0)
                        lines(107) = .BuildCheckBox("Residual plot", 0, 0, 0, "", 0, 0)
                        ' The number passed here, 109, equals count, the array's last index.
                        lines(108) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ResidvsX, 109, lines)
                    End With
                Case 398
                    ' This Case assigns none of text, count or lines itself. It passes all three
                    ' ByRef to CircularPanel, together with the array literal {10, 22}.
                    PlotLayouts.CircularPanel({10, 22}, text, count, lines, calculator)
                Case 399
                    text = "Variables"
                    ' count is 63 and lines(63) is assigned below, so the last slot of the array
                    ' is filled.
                    count = 63
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(46) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Tails (0 both, 1 upper, 2 lower)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(37) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Coverage (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(36) = .BuildCheckBox("Percentiles instead of coverage", 0, 0, 0, "", 0, 0)
                        ' The default percentiles 2.5 and 97.5 are 95 apart, matching the 95
                        ' default of Coverage. The one-sided defaults below, 95 and 5, add to 100.
                        lines(32) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lower percentile", "2.5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(33) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Upper percentile", "97.5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(63) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Upper one-sided (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(61) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lower one-sided (%)", "5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(39) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence (%)", "90", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(56) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Robust iterations", "20", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(59) = .BuildCheckBox("Bootstrap robust limits", 0, 0, 0, "", 0, 0)
                        lines(60) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Bootstrap samples", "1000", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(26) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Label width", "20", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(15) = .BuildCheckBox("Descriptive statistics", 1, 0, 0, "", 0, 0)
                        lines(49) = .BuildCheckBox("Limits summary", 1, 0, 0, "", 0, 0)
                        lines(16) = .BuildCheckBox("Percentiles", 1, 0, 0, "", 0, 0)
                        lines(20) = .BuildCheckBox("Normal limits", 1, 0, 0, "", 0, 0)
                        lines(17) = .BuildCheckBox("Nonparametric limits", 1, 0, 0, "", 0, 0)
                        lines(21) = .BuildCheckBox("Robust limits", 1, 0, 0, "", 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
