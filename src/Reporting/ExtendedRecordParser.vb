' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ExtendedRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 11
                    text = "Functions"
                    count = 8
                    ReDim lines(count)
                    calculator.Push(130, 110)
                    lines(1) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Function 1 of X", "", 0, 1, 400)
                    lines(2) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Function 2 of X", "", 0, 1, 400)
                    lines(3) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Function 3 of X", "", 0, 1, 400)
                    lines(4) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lowest X", "0", 0, 1, 100)
                    lines(5) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Highest X", "10", 0, 1, 100)
                    lines(6) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Points", "11", 0, 1, 100)
                    lines(7) = calculator.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroupsConnected, 8, lines)
                Case 12
                    Throw New NotImplementedException("layout 12 (ExtendedRecordParser) is not in this build")
                Case 13
                    Throw New NotImplementedException("layout 13 (ExtendedRecordParser) is not in this build")
                Case 14
                    Throw New NotImplementedException("layout 14 (ExtendedRecordParser) is not in this build")
                Case 15
                    Throw New NotImplementedException("layout 15 (ExtendedRecordParser) is not in this build")
                Case 16
                    text = "Summaries"
                    count = 9
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Mean 1", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Std Dev 1", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "N 1", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Mean 2", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Std Dev 2", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(6) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "N 2", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(7) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "H0 difference", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(8) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(9) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 17
                    Throw New NotImplementedException("layout 17 (ExtendedRecordParser) is not in this build")
                Case 18
                    Throw New NotImplementedException("layout 18 (ExtendedRecordParser) is not in this build")
                Case 19
                    text = "Variables"
                    count = 5
                    ReDim lines(count)
                    calculator.Push(130, 110)
                    lines(1) = calculator.BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Y variables", "", 0, 3, 400)
                    lines(2) = calculator.BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "X variables (blank: the Y variables)", "", 0, 3, 400)
                    lines(3) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Degree (1 line, 2 quadratic, 3 cubic)", "1", 0, 1, 60)
                    lines(4) = calculator.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.CurveFitManyGroups, 5, lines)
                Case 20
                    Throw New NotImplementedException("layout 20 (ExtendedRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
