' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module BasicRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 1
                    text = "Variables"
                    count = 3
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Responses", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Factors", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 2
                    Throw New NotImplementedException("layout 2 (BasicRecordParser) is not in this build")
                Case 3
                    text = "Variables"
                    count = 4
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Factors", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Model order", "2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 4
                    text = "Variables"
                    count = 3
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Responses", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Factor", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 5
                    Throw New NotImplementedException("layout 5 (BasicRecordParser) is not in this build")
                Case 6
                    Throw New NotImplementedException("layout 6 (BasicRecordParser) is not in this build")
                Case 7
                    Throw New NotImplementedException("layout 7 (BasicRecordParser) is not in this build")
                Case 8
                    Throw New NotImplementedException("layout 8 (BasicRecordParser) is not in this build")
                Case 9
                    Throw New NotImplementedException("layout 9 (BasicRecordParser) is not in this build")
                Case 10
                    Throw New NotImplementedException("layout 10 (BasicRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
