' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Imports FENBEFEN.Enums

Namespace Reporting

    Module ValueRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 81
                    Throw New NotImplementedException("layout 81 (ValueRecordParser) is not in this build")
                Case 82
                    Throw New NotImplementedException("layout 82 (ValueRecordParser) is not in this build")
                Case 83
                    Throw New NotImplementedException("layout 83 (ValueRecordParser) is not in this build")
                Case 84
                    Throw New NotImplementedException("layout 84 (ValueRecordParser) is not in this build")
                Case 85
                    text = "Variables" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Plots"
                    count = 70
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(60) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        lines(1) = .BuildCheckedControl(_ButtonType.TextBoxVarsMultiLine_0, "Responses", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Parts", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(6) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Operators", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(24) = .BuildSizedButton(_ButtonType.TextBox_3, "Operator name", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(61) = .BuildHeadingPanel("Specifications", 0, 0, 0)
                        lines(3) = .BuildButton(_ButtonType.Combo_4, "Lower limit", "", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildButton(_ButtonType.Combo_4, "Upper limit", "", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(5) = .BuildButton(_ButtonType.Combo_4, "Reference", "", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(23) = .BuildButton(_ButtonType.Combo_4, "Spread multiplier", "6", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(7) = .BuildButton(_ButtonType.Combo_4, "Confidence", "95", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(62) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        lines(20) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(16) = .BuildCheckBox("Analysis of variance", 1, 0, 0, "", 0, 0)
                        lines(15) = .BuildCheckBox("Variance components", 1, 0, 0, "", 0, 0)
                        lines(18) = .BuildCheckBox("Study variation", 1, 0, 0, "", 0, 0)
                        lines(17) = .BuildCheckBox("Tolerance percents", 1, 0, 0, "", 0, 0)
                        lines(19) = .BuildCheckBox("Results", 1, 0, 0, "", 0, 0)
                        lines(21) = .BuildCheckBox("Means", 1, 0, 0, "", 0, 0)
                        lines(63) = .BuildHeadingPanel("Format", 0, 0, 0)
                        lines(8) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(13) = .BuildNumberedButton(_ButtonType.List_1, "Labels", 0, 0, 0, 0, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(64) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        lines(30) = .BuildCheckBox("Term plots", 0, 0, 0, "", 0, 0)
                        lines(37) = .BuildCheckBox("Common scale", 1, 0, 0, "", 0, 0)
                        lines(35) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot1_61, 36, lines)
                        lines(33) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot2_62, 34, lines)
                        lines(40) = .BuildCheckBox("Operator plots", 0, 0, 0, "", 0, 0)
                        lines(47) = .BuildCheckBox("Common scale", 1, 0, 0, "", 0, 0)
                        lines(43) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot2_62, 44, lines)
                        lines(45) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot1_61, 46, lines)
                        lines(50) = .BuildCheckBox("Part plots", 0, 0, 0, "", 0, 0)
                        lines(57) = .BuildCheckBox("Common scale", 1, 0, 0, "", 0, 0)
                        lines(53) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot2_62, 54, lines)
                        lines(55) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot1_61, 56, lines)
                    End With
                Case 86
                    Throw New NotImplementedException("layout 86 (ValueRecordParser) is not in this build")
                Case 87
                    Throw New NotImplementedException("layout 87 (ValueRecordParser) is not in this build")
                Case 88
                    Throw New NotImplementedException("layout 88 (ValueRecordParser) is not in this build")
                Case 89
                    Throw New NotImplementedException("layout 89 (ValueRecordParser) is not in this build")
                Case 387
                    Throw New NotImplementedException("layout 387 (ValueRecordParser) is not in this build")
                Case 388
                    Throw New NotImplementedException("layout 388 (ValueRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
