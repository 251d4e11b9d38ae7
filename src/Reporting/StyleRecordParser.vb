' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module StyleRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 320
                    text = "Variables"
                    count = 8
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Left variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Right variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Line width", "80", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Fence multiplier", "1.5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Stems (0 chosen)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(6) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Leaf step (0 chosen, 1-4: 1 2 5 10)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(7) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Stem style (0-3)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(8) = .BuildCheckBox("Reverse order", 0, 0, 0, "", 0, 0)
                    End With
                Case 321
                    Throw New NotImplementedException("layout 321 (StyleRecordParser) is not in this build")
                Case 322
                    Throw New NotImplementedException("layout 322 (StyleRecordParser) is not in this build")
                Case 323
                    Throw New NotImplementedException("layout 323 (StyleRecordParser) is not in this build")
                Case 324
                    Throw New NotImplementedException("layout 324 (StyleRecordParser) is not in this build")
                Case 325
                    Throw New NotImplementedException("layout 325 (StyleRecordParser) is not in this build")
                Case 326
                    Throw New NotImplementedException("layout 326 (StyleRecordParser) is not in this build")
                Case 327
                    Throw New NotImplementedException("layout 327 (StyleRecordParser) is not in this build")
                Case 328
                    Throw New NotImplementedException("layout 328 (StyleRecordParser) is not in this build")
                Case 329
                    Throw New NotImplementedException("layout 329 (StyleRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
