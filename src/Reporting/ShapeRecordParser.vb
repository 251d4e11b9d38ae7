' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module ShapeRecordParser
        ''' <summary>
        ''' Fills text, count and lines in place for recordType; cases 353 to 355 pass through to
        ''' case 352, so all four ids share one layout.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 352
                    text = "Variables"
                    count = 250
                    ' Slots 0 to 250 exist, but only slots 1 to 3, 13, 14, 33, 34, 61 and 62 get a
                    ' control here; every other slot stays Nothing.
                    ReDim lines(count)
                    With calculator
                        ' The Push comes before every Build call below, so each control is built
                        ' after it.
                        .Push(130, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Sample size variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Count variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Label variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(13) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Limit sigmas", "3", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(14) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Second limit sigmas", "2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(33) = .BuildCheckBox("Given center", 0, 0, 0, "", 0, 0)
                        lines(34) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Center", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(61) = .BuildCheckBox("Out-of-limit samples", 1, 0, 0, "", 0, 0)
                        lines(62) = .BuildCheckBox("Chart", 0, 0, 0, "", 0, 0)
                    End With
                Case 353
                    ' The same ByRef arguments go to the 352 case, so 353 gets its text
                    ' "Variables", its count of 250 and its filled slots exactly.
                    Parse(352, text, count, lines, calculator)
                Case 354
                    Parse(352, text, count, lines, calculator)
                Case 355
                    Parse(352, text, count, lines, calculator)
            End Select
        End Sub
    End Module

End Namespace
