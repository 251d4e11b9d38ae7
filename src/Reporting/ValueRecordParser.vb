' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Imports FENBEFEN.Enums

Namespace Reporting

    Module ValueRecordParser
        ''' <summary>
        ''' Fills the panel layout for procedure recordType through the ByRef arguments: text gets
        ''' the caption string, count the highest slot number and lines one control description per
        ''' slot. An id with no Case leaves all four outputs as the caller passed them.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            ' Cases 82, 87, 88 and 89 hand the same ByRef outputs to PlotLayouts, which then sets
            ' text, count and lines itself; the other cases set them here.
            Select Case recordType
                Case 81
                    text = "Variables"
                    count = 5
                    ' ReDim lines(count) gives slots 0 to count, so count 5 makes six slots. Slot
                    ' 0, and any slot that no line fills, stays Nothing. As the case comments
                    ' note, reports read these slots as cells by number, so an index must not
                    ' change without the reader changing too.
                    ReDim lines(count)
                    ' In each case built here, Push comes before any builder call. The same
                    ' calculator object then serves every builder call in the case.
                    calculator.Push(130, 110)
                    lines(1) = calculator.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Y variables", "", 0, 3, 400)
                    lines(2) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "X variable", "", 0, 200)
                    lines(3) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0, 200)
                    ' The command builder gets count (here 5, the last slot) and the whole array.
                    ' In every case built here, a command builder is handed the slot after its
                    ' own, and no line in this method fills that slot.
                    lines(4) = calculator.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroups, 5, lines)
                Case 82
                    ' Cases 82 and 88 share BoxPlotPanel and differ only by the button type passed
                    ' first.
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonDensityPlot1_63, False, False, text, count, lines, calculator)
                Case 83
                    ' Probit analysis: the cells ScatterPlotReport reads.
                    text = "Variables"
                    ' Slots 8, 9 and 16 are left Nothing; 16 is the slot handed to
                    ' LinePlotCommand.
                    count = 16
                    ReDim lines(count)
                    With calculator
                        .Push(160, 200)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Dose variable", "", 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Responders variable", "", 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Subjects variable", "", 0)
                        lines(4) = .BuildCheckBox("Log10 dose", 1, 0)
                        ' Combo defaults are plain strings: the percents are a space-separated
                        ' list, while alpha and decimals are single numbers.
                        lines(5) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Percents", "1 5 10 25 50 75 90 95 99", 0, 0, 240)
                        lines(6) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 110)
                        lines(7) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Decimals", "4", 0, 0, 110)
                        ' A second Push, with (110, 110), comes before the report check boxes and
                        ' after the inputs built under (160, 200).
                        .Push(110, 110)
                        lines(10) = .BuildCheckBox("Estimates", 1, 0)
                        lines(11) = .BuildCheckBox("Goodness of fit", 1, 0)
                        lines(12) = .BuildCheckBox("Effective doses", 1, 0)
                        lines(13) = .BuildCheckBox("Observed and expected", 1, 0)
                        lines(14) = .BuildCheckBox("Plot", 1, 0)
                        lines(15) = .LinePlotCommand(PlotWriter.ChartState.Standard, 16, lines)
                    End With
                Case 84
                    ' The linear program's panel, which procedure 84 shares with procedure 361.
                    Dim linearProgram As Integer = 361
                    ' Passing a local rather than recordType keeps the caller's id at 84, whatever
                    ' LineRecordParser does with its first argument. Procedure 84 then gets
                    ' exactly the layout that parser gives 361.
                    LineRecordParser.Parse(linearProgram, text, count, lines, calculator)
                Case 85
                    ' The three section names are joined with StringTable entry 233995 between
                    ' each pair, so the separator comes from the string table and is not written
                    ' here.
                    text = "Variables" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Plots"
                    count = 70
                    ' A count of 70 makes room for the heading slots 60 to 64, which sit apart
                    ' from the input slots. Many slots below 60 stay Nothing, among them 9 to 12,
                    ' 14, 22 and the command slots 34, 36, 44, 46, 54 and 56.
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        ' Call order and slot number differ in this case: the Variables heading is
                        ' built first but lives at 60, and Operators at 6 is built before the
                        ' limits at 3 to 5.
                        lines(60) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Responses", "", 0, 3, 400, 0, 0, "", 0, 0)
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
                        ' The caption states the range 0, 1 or 2 for Labels, with a default of
                        ' "0"; nothing here checks the value.
                        lines(13) = .BuildSizedButton(_ButtonType.TextBox_3, "Labels (0 names, 1 labels, 2 both)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        .Push(150, 110)
                        lines(64) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        ' Each plot group is a check box passing 0 as its second argument, where
                        ' the other check boxes here pass 1. It is followed by a "Common scale"
                        ' box and two box-plot commands, each given the slot after its own (35
                        ' gets 36).
                        lines(30) = .BuildCheckBox("Term plots", 0, 0, 0, "", 0, 0)
                        lines(37) = .BuildCheckBox("Common scale", 1, 0, 0, "", 0, 0)
                        lines(35) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot1_61, 36, lines)
                        lines(33) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot2_62, 34, lines)
                        lines(40) = .BuildCheckBox("Operator plots", 0, 0, 0, "", 0, 0)
                        lines(47) = .BuildCheckBox("Common scale", 1, 0, 0, "", 0, 0)
                        ' The operator and part groups call the two plot button types in the
                        ' reverse order of the term group, but each command still gets its own
                        ' slot plus one.
                        lines(43) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot2_62, 44, lines)
                        lines(45) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot1_61, 46, lines)
                        lines(50) = .BuildCheckBox("Part plots", 0, 0, 0, "", 0, 0)
                        lines(57) = .BuildCheckBox("Common scale", 1, 0, 0, "", 0, 0)
                        lines(53) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot2_62, 54, lines)
                        lines(55) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot1_61, 56, lines)
                    End With
                Case 86
                    ' Design generator: the cells SampleBuffer.LoadReport reads.
                    text = "Design"
                    count = 11
                    ReDim lines(count)
                    With calculator
                        .Push(160, 300)
                        ' Chr(64 + k) turns k into a factor letter: k = 1 gives Chr(65), "A", and
                        ' k = 8 gives "H". Only factors A and B default to levels "1 2"; the other
                        ' six start empty.
                        For k As Integer = 1 To 8
                            lines(k) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Factor " & Chr(64 + k) & " levels", If(k <= 2, "1 2", ""), 0, 0, 300)
                        Next
                        ' Slots 9 to 11 follow the eight factor combos, so count 11 is the last
                        ' slot used and no slot from 1 up is left Nothing.
                        lines(9) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Replicates", "1", 0, 0, 110)
                        lines(10) = .BuildCheckBox("Random order", 0, 0)
                        lines(11) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, "First column of the design", "", 0)
                    End With
                Case 87
                    ' Unlike the BoxPlotPanel cases, BarChartPanel also takes a form option and
                    ' the caption of its grouping control.
                    PlotLayouts.BarChartPanel(FENBEFEN.Enums._ButtonType.ButtonBarChart1_71, ReportWriter4.FormOption.One, "Group variable", text, count, lines, calculator)
                Case 88
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonErrorBarPlot1_67, False, False, text, count, lines, calculator)
                Case 89
                    PlotLayouts.CategoryPanel(FENBEFEN.Enums._ButtonType.ButtonPieChart_77, text, count, lines, calculator)
                ' This case fills the same slots as case 81, but with a single Y variable control
                ' and the error-plot command.
                Case 387
                    text = "Variables"
                    count = 5
                    ReDim lines(count)
                    calculator.Push(130, 110)
                    lines(1) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Y variable", "", 0, 200)
                    lines(2) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "X variable", "", 0, 200)
                    lines(3) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0, 200)
                    lines(4) = calculator.ScatterErrorPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroups, 5, lines)
                Case 388
                    text = "Variables"
                    ' A count of 29 covers the error-bar slots 20 to 29; slots 5 to 19, 21 and 23
                    ' stay Nothing.
                    count = 29
                    ReDim lines(count)
                    calculator.Push(130, 110)
                    lines(1) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Y variable", "", 0, 200)
                    lines(2) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "X variable", "", 0, 200)
                    lines(3) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Row labels", "", 0, 200)
                    ' The Y mode defaults to 1 (plus or minus) and the X mode at 22 defaults to 0
                    ' (none). Each mode has its own value slots: Y at 24 to 26 and X at 27 to 29.
                    lines(20) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Y error bars (0 none, 1 plus or minus, 2 limits)", "1", 0, 1, 60)
                    lines(24) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Y plus or minus", "", 0, 200)
                    lines(25) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Y lower limit", "", 0, 200)
                    lines(26) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Y upper limit", "", 0, 200)
                    lines(22) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "X error bars (0 none, 1 plus or minus, 2 limits)", "0", 0, 1, 60)
                    lines(27) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "X plus or minus", "", 0, 200)
                    lines(28) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "X lower limit", "", 0, 200)
                    lines(29) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "X upper limit", "", 0, 200)
                    ' This command is built last although it sits in slot 4, so it is called after
                    ' every other slot of the case is filled. It passes OneGroup, where cases 81
                    ' and 387 pass ManyGroups.
                    lines(4) = calculator.ScatterErrorPlotCommand(FENBEFEN.Enums._PlotSubType.OneGroup, 5, lines)
            End Select
        End Sub
    End Module

End Namespace
