' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module HeadingRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 161
                    Throw New NotImplementedException("layout 161 (HeadingRecordParser) is not in this build")
                Case 164
                    Throw New NotImplementedException("layout 164 (HeadingRecordParser) is not in this build")
                Case 165
                    text = "Variables"
                    count = 129
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(75) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(22) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(63) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(129) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Statistics", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 166
                    text = "Variables"
                    count = 2
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Percent decimals", "2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
