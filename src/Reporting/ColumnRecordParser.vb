' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module ColumnRecordParser
        ''' <summary>
        ''' Each Case sets text to the panel's heading, count to its number of lines and lines(1 To
        ''' count) to the controls the calculator builds, so lines(0) is left unused.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 61
                    ' Stepwise regression: the cells RulerBuilder.BuildRulers reads.
                    text = "Variables"
                    count = 7
                    ' ReDim drops whatever lines held before, so only this layout's controls
                    ' remain, indexed 1 to count.
                    ReDim lines(count)
                    With calculator
                        .Push(160, 200)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Y variable", "", 0)
                        lines(2) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "X variables", "", 0, 3, 400)
                        ' The weight variable is built third but stored in lines(7), after the
                        ' four settings; its index, not the order of the calls, decides which line
                        ' it fills.
                        lines(7) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Weight variable", "", 0)
                        ' The defaults are method 2 (stepwise), 0.15 for both the entry and
                        ' removal probabilities, and 4 decimals.
                        lines(3) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Method (0 forward, 1 backward, 2 stepwise)", "2", 0, 0, 110)
                        lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Probability to enter", "0.15", 0, 0, 110)
                        lines(5) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Probability to remove", "0.15", 0, 0, 110)
                        lines(6) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Decimals", "4", 0, 0, 110)
                    End With
                Case 63
                    ' The Pareto chart panel is laid out by PlotLayouts.CategoryPanel, which sets
                    ' text, count and lines itself.
                    PlotLayouts.CategoryPanel(FENBEFEN.Enums._ButtonType.ButtonParetoChart_73, text, count, lines, calculator)
                Case 70
                    text = "Variables"
                    count = 6
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        ' The four counts fill a 2-by-2 table in reading order: a and b in row 1,
                        ' c and d in row 2.
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Count a (row 1, column 1)", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Count b (row 1, column 2)", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Count c (row 2, column 1)", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Count d (row 2, column 2)", "", 0, 400, 0, 0, "", 0, 0, 0)
                        ' These two settings are built as sized text boxes, not combos as in case
                        ' 61.
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence level", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(6) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
