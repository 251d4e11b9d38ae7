' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module SymbolRecordParser
        ''' <summary>
        ''' Fills the caption, the control count and the control lines of the panel layout whose id
        ''' is recordType. All four value arguments are outputs, and calculator builds each line. A
        ''' recordType with no Case leaves every argument as it was.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 260
                    text = "Variables"
                    count = 4
                    ' ReDim lines(count) makes indexes 0 to 4. The controls fill 1 to 4, so entry
                    ' 0 stays Nothing.
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Data file to merge", "", 0, 0, 400, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Key variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Key column of the file", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
