' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ArrayRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 21
                    Throw New NotImplementedException("layout 21 (ArrayRecordParser) is not in this build")
                Case 23
                    Throw New NotImplementedException("layout 23 (ArrayRecordParser) is not in this build")
                Case 24
                    text = "Variables"
                    count = 5
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence level", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Percentile method (1-5)", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildCheckBox("Stem-and-leaf plot", 1, 0, 0, "", 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 27
                    Throw New NotImplementedException("layout 27 (ArrayRecordParser) is not in this build")
                Case 28
                    Throw New NotImplementedException("layout 28 (ArrayRecordParser) is not in this build")
                Case 29
                    ' Fractional factorial design: the cells CodeTableReport.BuildTable reads.
                    text = "Design"
                    count = 4
                    ReDim lines(count)
                    With calculator
                        .Push(160, 200)
                        lines(1) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Factors", "5", 0, 0, 110)
                        lines(2) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Runs (a power of 2)", "8", 0, 0, 110)
                        lines(3) = .BuildCheckBox("Random order", 0, 0)
                        lines(4) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, "First column of the design", "", 0)
                    End With
                Case 30
                    ' Response surface design: the cells PowerReport2.BuildReport reads.
                    text = "Design"
                    count = 6
                    ReDim lines(count)
                    With calculator
                        .Push(160, 200)
                        lines(1) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Factors", "3", 0, 0, 110)
                        lines(2) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Design (0 central composite, 1 Box-Behnken)", "0", 0, 0, 110)
                        lines(3) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Axial distance (0 rotatable)", "0", 0, 0, 110)
                        lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Center points", "4", 0, 0, 110)
                        lines(5) = .BuildCheckBox("Random order", 0, 0)
                        lines(6) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, "First column of the design", "", 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
