' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ImageDataRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 410
                    text = "Variables"
                    count = 152
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(123) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "First variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(124) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Second variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Better (0 higher, 1 lower)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(69) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Margin", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(70) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(151) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(152) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Probability decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 411
                    text = "Variables"
                    count = 152
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(63) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(149) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Reference mean", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Better (0 higher, 1 lower)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(69) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Margin", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(70) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(151) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(152) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Probability decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 412
                    text = "Variables"
                    count = 152
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(63) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(149) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Reference mean", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Better (0 higher, 1 lower)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(69) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Margin", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(70) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(151) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(152) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Probability decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 413
                    text = "Variables"
                    count = 152
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(63) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(149) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Reference mean", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(69) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lower bound", "-1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(71) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Upper bound", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(70) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(151) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(152) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Probability decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 414
                    Throw New NotImplementedException("layout 414 (ImageDataRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
