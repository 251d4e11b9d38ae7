' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module SummaryRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 151
                    Throw New NotImplementedException("layout 151 (SummaryRecordParser) is not in this build")
                Case 153
                    Throw New NotImplementedException("layout 153 (SummaryRecordParser) is not in this build")
                Case 154
                    text = "Variables"
                    count = 3
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 155
                    text = "Variables"
                    count = 3
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "H0 means", "", 0, 0, 400, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 156
                    Throw New NotImplementedException("layout 156 (SummaryRecordParser) is not in this build")
                Case 157
                    Throw New NotImplementedException("layout 157 (SummaryRecordParser) is not in this build")
                Case 158
                    Throw New NotImplementedException("layout 158 (SummaryRecordParser) is not in this build")
                Case 159
                    Throw New NotImplementedException("layout 159 (SummaryRecordParser) is not in this build")
                Case 160
                    Throw New NotImplementedException("layout 160 (SummaryRecordParser) is not in this build")
                Case 427
                    Throw New NotImplementedException("layout 427 (SummaryRecordParser) is not in this build")
                Case 428
                    Throw New NotImplementedException("layout 428 (SummaryRecordParser) is not in this build")
                Case 429
                    Throw New NotImplementedException("layout 429 (SummaryRecordParser) is not in this build")
                Case 430
                    Throw New NotImplementedException("layout 430 (SummaryRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
