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
                    GeneralLinearModelLayout(text, count, lines, calculator)
                Case 428
                    Throw New NotImplementedException("layout 428 (SummaryRecordParser) is not in this build")
                Case 429
                    GeneralLinearModelLayout(text, count, lines, calculator)
                Case 430
                    GeneralLinearModelLayout(text, count, lines, calculator)
            End Select
        End Sub

        ''' <summary>
        ''' The panel of the general linear model and the analyses of covariance (427, 429, 430):
        ''' response, factors, covariates, frequency variable, terms (0 main effects, 1-3 up to
        ''' two- to four-factor interactions, 4 all, as the panel's model field 30 shows them),
        ''' alpha levels and the report sections.
        ''' </summary>
        Private Sub GeneralLinearModelLayout(ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            text = "Variables"
            count = 315
            ReDim lines(count)
            With calculator
                .Push(130, 110)
                lines(204) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Responses", "", 0, 3, 400, 0, 0, "", 0, 0)
                lines(247) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Factors", "", 0, 3, 400, 0, 0, "", 0, 0)
                lines(205) = .BuildCheckedControl(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Covariates", "", 0, 3, 400, 0, 0, "", 0, 0)
                lines(206) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                lines(243) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Terms (0 main, 4 all)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(30) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Model", "", 0, 0, 400, 0, 0, "", 0, 0, 0, 0)
                lines(207) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha of tests", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(100) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha of assumptions", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(257) = .BuildCheckBox("Run summary", 1, 0, 0, "", 0, 0)
                lines(212) = .BuildCheckBox("Descriptive statistics", 1, 0, 0, "", 0, 0)
                lines(288) = .BuildCheckBox("Analysis of variance", 1, 0, 0, "", 0, 0)
                lines(214) = .BuildCheckBox("Coefficient tests", 1, 0, 0, "", 0, 0)
                lines(215) = .BuildCheckBox("Coefficient limits", 0, 0, 0, "", 0, 0)
                lines(255) = .BuildCheckBox("Normality tests", 1, 0, 0, "", 0, 0)
            End With
        End Sub
    End Module

End Namespace
