' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    ''' <summary>
    ''' Maps a record type to a panel layout. Type 261 hands CircularPanel thirteen slot numbers, 10
    ''' through 22. Types 262 and 263 fill the panel directly: each sets text and count, resizes
    ''' lines to count, and stores each control string the calculator builds at a fixed index.
    ''' Indexes that are never assigned stay Nothing. Any other type matches no Case and leaves the
    ''' outputs unchanged.
    ''' </summary>
    Module ImageRecordParser
        ''' <summary>
        ''' All arguments are ByRef, and text, count and lines are the outputs the caller reads back
        ''' after this returns.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 261
                    PlotLayouts.CircularPanel({10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22}, text, count, lines, calculator)
                Case 262
                    ' Non-detects: the Kaplan-Meier cells that SurvivalReportBuilder.ReadPanel and
                    ' SurvivalTableBuilder read.
                    text = "Variables"
                    ' The ReDim on the next line gives indexes 0 to 90. The highest slot written
                    ' below is 90 (Scores), so lowering count under 90 would make that assignment
                    ' throw IndexOutOfRangeException.
                    count = 90
                    ReDim lines(count)
                    With calculator
                        ' The text boxes and combos are built after Push(160, 200) and the check
                        ' boxes after Push(110, 110), so a new control goes below the Push that
                        ' matches its kind.
                        .Push(160, 200)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Value variable", "", 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Detected variable", "", 0)
                        lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Detected code", "1", 0, 0, 110)
                        lines(5) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Non-detect code", "0", 0, 0, 110)
                        lines(7) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0)
                        lines(8) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0)
                        ' Each control's slot in lines comes from its index, not from the order of
                        ' these statements, so Alpha sits at 84 even though it is written between
                        ' 8 and 11.
                        lines(84) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 110)
                        lines(11) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Report values", "", 0, 0, 240)
                        lines(34) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Percentiles", "25 50 75", 0, 0, 240)
                        lines(18) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Value decimals", "4", 0, 0, 110)
                        lines(35) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Probability decimals", "4", 0, 0, 110)
                        lines(85) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Test decimals", "4", 0, 0, 110)
                        .Push(110, 110)
                        lines(66) = .BuildCheckBox("Summary", 1, 0)
                        lines(60) = .BuildCheckBox("Table", 1, 0)
                        lines(87) = .BuildCheckBox("Tests", 1, 0)
                        lines(90) = .BuildCheckBox("Scores", 1, 0)
                        lines(59) = .BuildCheckBox("Values", 1, 0)
                        lines(68) = .BuildCheckBox("Percentiles", 1, 0)
                        lines(64) = .BuildCheckBox("Plot", 1, 0)
                        ' LinePlotCommand is handed lines itself, after the controls above it have
                        ' been stored.
                        lines(45) = .LinePlotCommand(PlotWriter.ChartState.Survival, 46, lines)
                        lines(24) = .BuildCheckBox("All groups", 1, 0)
                        lines(25) = .BuildCheckBox("Each group", 1, 0)
                    End With
                Case 263
                    ' Regression of non-detects: the life regression's cells (layout 103) that
                    ' ScatterPlotBuilder2 reads, the detection code standing for a failure (156) and
                    ' the non-detect code for left censoring (158); the distribution list (160)
                    ' keeps its default, the lognormal.
                    text = "Variables"
                    ' The highest index written in this layout is 160, so slots 161 to 212 stay
                    ' Nothing.
                    count = 212
                    ReDim lines(count)
                    With calculator
                        .Push(190, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Response variable", "", 0, 240)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Detected variable", "", 0, 240)
                        lines(156) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Detected code", "1", 0, 0)
                        lines(158) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Non-detect code", "0", 0, 0)
                        ' Covariates is the only multi-line variable box in this layout, built
                        ' with BuildVariableTextBox rather than BuildPlainControl.
                        lines(4) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Covariates", "", 0, 2, 385)
                        lines(5) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 240)
                        lines(160) = .BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, "Distribution", 5, 279, 0, 130)
                        lines(8) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Alpha", "0.05", 0, 0)
                        lines(12) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Maximum iterations", "50", 0, 0)
                        lines(13) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Relative change", "0.00001", 0, 0)
                        lines(18) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Decimals", "4", 0, 0)
                        .Push(110, 110)
                        lines(66) = .BuildCheckBox("Data summary", 1, 0)
                        lines(59) = .BuildCheckBox("Estimates", 1, 0)
                        ' Percentiles and Residuals pass 0 as the check box's second argument,
                        ' where Data summary and Estimates pass 1.
                        lines(68) = .BuildCheckBox("Percentiles", 0, 0)
                        lines(60) = .BuildCheckBox("Residuals", 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
