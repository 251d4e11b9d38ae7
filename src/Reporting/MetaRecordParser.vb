' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module MetaRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 300
                    Throw New NotImplementedException("layout 300 (MetaRecordParser) is not in this build")
                Case 301
                    Throw New NotImplementedException("layout 301 (MetaRecordParser) is not in this build")
                Case 302
                    Throw New NotImplementedException("layout 302 (MetaRecordParser) is not in this build")
                Case 303
                    text = "Variables"
                    count = 3
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Dichotomous variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 304
                    Throw New NotImplementedException("layout 304 (MetaRecordParser) is not in this build")
                Case 305
                    text = "Variables"
                    count = 2
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 306
                    Throw New NotImplementedException("layout 306 (MetaRecordParser) is not in this build")
                Case 307
                    Throw New NotImplementedException("layout 307 (MetaRecordParser) is not in this build")
                Case 308
                    Throw New NotImplementedException("layout 308 (MetaRecordParser) is not in this build")
                Case 309
                    Throw New NotImplementedException("layout 309 (MetaRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
