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
                    ' Michaelis-Menten fit: the variables, value list, fit controls and the two
                    ' constants' bounds that MichaelisMenten.ReadFitParameters reads.
                    text = "Variables"
                    count = 158
                    ReDim lines(count)
                    With calculator
                        .Push(160, 200)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Rate variable (Y)", "", 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Concentration variable (X)", "", 0)
                        lines(91) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0)
                        lines(92) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0)
                        lines(61) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Predict at X values", "", 0, 0, 240)
                        lines(20) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 110)
                        lines(15) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Maximum iterations", "100", 0, 0, 110)
                        lines(11) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Lambda", "0.04", 0, 0, 110)
                        lines(12) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Lambda increase", "10", 0, 0, 110)
                        lines(13) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Lambda decrease", "0.1", 0, 0, 110)
                        lines(14) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Nash phi", "0", 0, 0, 110)
                        lines(112) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Vmax name", "Vmax", 0, 0, 110)
                        lines(114) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Km name", "Km", 0, 0, 110)
                        .Push(110, 110)
                        lines(7) = .BuildCheckBox("Run summary", 1, 0)
                        lines(5) = .BuildCheckBox("Estimates", 1, 0)
                        lines(10) = .BuildCheckBox("Analysis of variance", 1, 0)
                        lines(24) = .BuildCheckBox("Residuals", 0, 0)
                        lines(25) = .BuildCheckBox("Function plot", 1, 0)
                    End With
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
