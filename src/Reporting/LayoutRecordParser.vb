' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module LayoutRecordParser
        ''' <summary>
        ''' recordType selects the layout. text, count and lines are all returned through ByRef. The
        ''' text of case 330 joins two words with a string-table entry between them.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 330
                    text = "Variables" & StringTable.GetString(233995) & "Options"
                    count = 253
                    ' ReDim discards the previous contents, giving slots 0 to count, all Nothing.
                    ' Any slot a Case does not assign stays Nothing.
                    ReDim lines(count)
                    ' The two StyleRecordParser builders fill slots of the 253-slot array first.
                    ' Slots 14 and 20 are assigned after them, so these lines override anything
                    ' the builders put there.
                    StyleRecordParser.BuildSubgroupFields(lines, calculator)
                    StyleRecordParser.BuildChartOptions(lines, calculator)
                    lines(14) = calculator.BuildCheckBox("Spread from standard deviations", 0, 0, 0, "", 0, 0)
                    ' HistogramCommand is given the array itself as well as 21, so it can read or
                    ' set other slots while building slot 20.
                    lines(20) = calculator.HistogramCommand(FENBEFEN.Enums._HistoPlotSubType.Regular, 21, lines)
                Case 331
                    text = "Variables"
                    count = 3
                    ReDim lines(count)
                    With calculator
                        ' Push(130, 110) is called before any control is built, as in cases 333
                        ' and 334.
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 333
                    text = "Variables"
                    count = 4
                    ReDim lines(count)
                    calculator.Push(130, 110)
                    ' Case 333 uses shorter argument lists than case 331 for the same builders and
                    ' fills only slots 1 to 3 of its 4.
                    lines(1) = calculator.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400)
                    lines(2) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lags", "1", 0, 1, 60)
                    lines(3) = calculator.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.LagPlot, 4, lines)
                Case 334
                    text = "Variables"
                    count = 50
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        ' A control's place is fixed by its slot number, not by statement order:
                        ' slot 2 is set before slot 1 here, and slots 3 to 7, 19 to 29, 31 to 40
                        ' and 45 to 50 are left as Nothing. Altogether 18 of the 51 slots are
                        ' filled.
                        lines(2) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(1) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Values (0 numbers, 1 two kinds, 2 kinds)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(17) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(18) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Largest n for exact tests", "5000", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The six test check boxes, Summary and Counts pass 1 as their second
                        ' argument. Run details, Run length tables, the three percent boxes and
                        ' Sequence plot pass 0.
                        lines(11) = .BuildCheckBox("Exact runs test", 1, 0, 0, "", 0, 0)
                        lines(12) = .BuildCheckBox("Normal runs test", 1, 0, 0, "", 0, 0)
                        lines(13) = .BuildCheckBox("Corrected normal runs test", 1, 0, 0, "", 0, 0)
                        lines(14) = .BuildCheckBox("Exact up and down test", 1, 0, 0, "", 0, 0)
                        lines(15) = .BuildCheckBox("Normal up and down test", 1, 0, 0, "", 0, 0)
                        lines(16) = .BuildCheckBox("Corrected up and down test", 1, 0, 0, "", 0, 0)
                        lines(8) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(9) = .BuildCheckBox("Run details", 0, 0, 0, "", 0, 0)
                        lines(10) = .BuildCheckBox("Run length tables", 0, 0, 0, "", 0, 0)
                        lines(41) = .BuildCheckBox("Counts", 1, 0, 0, "", 0, 0)
                        lines(42) = .BuildCheckBox("Percent of row", 0, 0, 0, "", 0, 0)
                        lines(43) = .BuildCheckBox("Percent of column", 0, 0, 0, "", 0, 0)
                        lines(44) = .BuildCheckBox("Percent of total", 0, 0, 0, "", 0, 0)
                        lines(30) = .BuildCheckBox("Sequence plot", 0, 0, 0, "", 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
