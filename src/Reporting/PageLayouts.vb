' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module PageLayouts
        Public Sub BuildPage(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 181
                    Throw New NotImplementedException("layout 181 (PageLayouts) is not in this build")
                Case 182
                    Throw New NotImplementedException("layout 182 (PageLayouts) is not in this build")
                Case 184
                    text = "Variables"
                    count = 7
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Start variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "End variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Unit (0 days, 1 hours, 2 minutes, 3 seconds, 4 weeks, 5 years)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, "Store the times in", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(6) = .BuildCheckBox("Times", 1, 0, 0, "", 0, 0)
                        lines(7) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                    End With
                Case 186
                    Throw New NotImplementedException("layout 186 (PageLayouts) is not in this build")
                Case 187
                    Throw New NotImplementedException("layout 187 (PageLayouts) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
