' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module FooterRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 393
                    Throw New NotImplementedException("layout 393 (FooterRecordParser) is not in this build")
                Case 397
                    text = "Variables"
                    count = 3
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Percentile method (1-5)", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 424
                    Throw New NotImplementedException("layout 424 (FooterRecordParser) is not in this build")
                Case 425
                    Throw New NotImplementedException("layout 425 (FooterRecordParser) is not in this build")
                Case 426
                    Throw New NotImplementedException("layout 426 (FooterRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
