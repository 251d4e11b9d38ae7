' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Imports FENBEFEN.Enums

Namespace Reporting

    Module ArrayRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 21
                    Throw New NotImplementedException("layout 21 (ArrayRecordParser) is not in this build")
                Case 23
                    text = "Variables" & StringTable.GetString(233995) & "Reports"
                    count = 30
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(25) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        lines(1) = .BuildCheckedControl(_ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(20) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Row label", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(21) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Second label", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(26) = .BuildHeadingPanel("Missing values", 0, 0, 0)
                        lines(3) = .BuildNumberedButton(_ButtonType.List_1, "Estimate", 0, 0, 0, 180, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildButton(_ButtonType.Combo_4, "Iterations", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(6) = .BuildCheckBox("Store estimates", 0, 0, 0, "", 0, 0)
                        lines(22) = .BuildCheckBox("Count all rows", 0, 0, 0, "", 0, 0)
                        lines(27) = .BuildHeadingPanel("Options", 0, 0, 0)
                        lines(2) = .BuildButton(_ButtonType.Combo_4, "Values tracked", "20", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(9) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(8) = .BuildButton(_ButtonType.Combo_4, "Rows listed", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(28) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        lines(12) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(13) = .BuildCheckBox("Normality", 1, 0, 0, "", 0, 0)
                        lines(14) = .BuildCheckBox("Missing pairs", 0, 0, 0, "", 0, 0)
                        lines(15) = .BuildCheckBox("Pair percents", 0, 0, 0, "", 0, 0)
                        lines(16) = .BuildCheckBox("Value counts", 0, 0, 0, "", 0, 0)
                        lines(17) = .BuildCheckBox("Patterns", 1, 0, 0, "", 0, 0)
                        lines(18) = .BuildCheckBox("Rows", 0, 0, 0, "", 0, 0)
                        lines(19) = .BuildCheckBox("Iterations", 0, 0, 0, "", 0, 0)
                        lines(29) = .BuildHeadingPanel("Format", 0, 0, 0)
                        lines(10) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(11) = .BuildNumberedButton(_ButtonType.List_1, "Labels", 0, 0, 0, 0, 0, 0, "", 0, 0, 0)
                    End With
                Case 24
                    Throw New NotImplementedException("layout 24 (ArrayRecordParser) is not in this build")
                Case 27
                    Throw New NotImplementedException("layout 27 (ArrayRecordParser) is not in this build")
                Case 28
                    Throw New NotImplementedException("layout 28 (ArrayRecordParser) is not in this build")
                Case 29
                    Throw New NotImplementedException("layout 29 (ArrayRecordParser) is not in this build")
                Case 30
                    Throw New NotImplementedException("layout 30 (ArrayRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
