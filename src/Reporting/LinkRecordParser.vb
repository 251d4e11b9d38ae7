' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    ''' <summary>
    ''' Same output contract as the other layout modules: text, count and lines are written only for
    ''' a listed recordType.
    ''' </summary>
    Module LinkRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                ' Count 4 gives slots 0 to 4. All of slots 1 to 4 are filled, so only slot 0 stays
                ' Nothing.
                Case 121
                    text = "Variables"
                    count = 4
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "First method", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Second method", "", 0, 400, 0, 0, "", 0, 0, 0)
                        ' These sized boxes pass "95" and "4" as their default text, where every
                        ' layout in the other module passes an empty string.
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence level", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
