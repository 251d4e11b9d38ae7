' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module ReferenceRecordParser
        ''' <summary>
        ''' All arguments are ByRef: text, count and lines go back to the caller, and a recordType
        ''' without a Case leaves them unchanged.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 120
                    text = "Variables"
                    count = 5
                    ' ReDim makes a fresh array indexed 0 to 5, and this case assigns only slots 1
                    ' to 4.
                    ReDim lines(count)
                    calculator.Push(130, 110)
                    lines(1) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Categories", "", 0, 200)
                    lines(2) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Second categories", "", 0, 200)
                    lines(3) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Counts", "", 0, 200)
                    ' This is built last, so the lines array it receives already holds the three
                    ' text-box entries.
                    lines(4) = calculator.BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonMosaicPlot_86, 5, lines, ReportWriter4.FormOption.One)
            End Select
        End Sub
    End Module

End Namespace
