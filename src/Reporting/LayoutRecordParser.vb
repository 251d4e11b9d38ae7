' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module LayoutRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 330
                    Throw New NotImplementedException("layout 330 (LayoutRecordParser) is not in this build")
                Case 331
                    text = "Variables"
                    count = 3
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 333
                    text = "Variables"
                    count = 4
                    ReDim lines(count)
                    calculator.Push(130, 110)
                    lines(1) = calculator.BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400)
                    lines(2) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lags", "1", 0, 1, 60)
                    lines(3) = calculator.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.LagPlot, 4, lines)
                Case 334
                    Throw New NotImplementedException("layout 334 (LayoutRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
