' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    ''' <summary>
    ''' Each layout written out here fills the outputs the same way: text gets the caption, count
    ''' gets the array bound, and lines is re-created with indices 0 to count. Each used cell holds
    ''' one control string from the calculator, and cell 0 is never assigned.
    ''' </summary>
    Module MetaRecordParser
        ''' <summary>
        ''' recordType is only read, even though it is passed ByRef. The chosen layout replaces
        ''' text, count and lines, and the inline layouts build every control string through
        ''' calculator.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                ' Ids 300, 301 and 302 share one panel. The id is passed on because BoxCoxPanel
                ' decides what goes into cell 12 by it.
                Case 300
                    BoxCoxPanel(recordType, text, count, lines, calculator)
                Case 301
                    BoxCoxPanel(recordType, text, count, lines, calculator)
                Case 302
                    BoxCoxPanel(recordType, text, count, lines, calculator)
                Case 303
                    text = "Variables"
                    count = 3
                    ' ReDim without Preserve drops whatever the caller's array held, so cells that
                    ' a layout does not assign stay Nothing.
                    ReDim lines(count)
                    With calculator
                        ' In every layout shown, Push is called before any control is built.
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Dichotomous variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 304
                    text = "Variables"
                    count = 7
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        ' All seven cells, 1 to 7, are filled in index order, unlike the sparse
                        ' layouts of 306 to 308.
                        lines(1) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Subjects", "20", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Treatments", "A B", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Block size (0 none)", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Random seed (0 from the clock)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(5) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, "Store the treatments in", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(6) = .BuildCheckBox("List", 1, 0, 0, "", 0, 0)
                        lines(7) = .BuildCheckBox("Counts", 1, 0, 0, "", 0, 0)
                    End With
                Case 305
                    text = "Variables"
                    count = 2
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 306
                    ' Michaelis-Menten fit: the variables, value list, fit controls and the two
                    ' constants' bounds that MichaelisMenten.ReadFitParameters reads.
                    text = "Variables"
                    ' count is 158, but only eighteen cells are assigned: 1, 3, 5, 7, 10 to 15,
                    ' 20, 24, 25, 61, 91, 92, 112 and 114. The gaps stay Nothing. The index
                    ' written on each statement, not the statement order, fixes the cell that
                    ' holds a setting.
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
                        ' The defaults for the lambda increase and decrease, 10 and 0.1, are
                        ' reciprocals (10 × 0.1 = 1).
                        lines(11) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Lambda", "0.04", 0, 0, 110)
                        lines(12) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Lambda increase", "10", 0, 0, 110)
                        lines(13) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Lambda decrease", "0.1", 0, 0, 110)
                        lines(14) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Nash phi", "0", 0, 0, 110)
                        lines(112) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Vmax name", "Vmax", 0, 0, 110)
                        lines(114) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Km name", "Km", 0, 0, 110)
                        ' A second pair is pushed before the check boxes, so the five boxes below
                        ' are built after it rather than after the 160/200 pair used for the
                        ' fields above.
                        .Push(110, 110)
                        lines(7) = .BuildCheckBox("Run summary", 1, 0)
                        lines(5) = .BuildCheckBox("Estimates", 1, 0)
                        lines(10) = .BuildCheckBox("Analysis of variance", 1, 0)
                        lines(24) = .BuildCheckBox("Residuals", 0, 0)
                        lines(25) = .BuildCheckBox("Function plot", 1, 0)
                    End With
                Case 307
                    text = "Variables"
                    ' count 71 equals the last index handed to ScatterPlotCommand below, and the
                    ' assigned cells run from 2 to 70 with gaps.
                    count = 71
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        ' By their labels, cells 16 and 17 go with option 0, cells 2 and 3
                        ' (multi-line column lists) with option 1, and cells 18, 26 and 27 with
                        ' option 2 of this selector. All of them are built whatever its default.
                        lines(14) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Data (0 two variables, 1 paired sets, 2 repeated)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(16) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "First method", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(17) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Second method", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "First method columns", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(3) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Second method columns", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(18) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Subject variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(26) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "First method (repeated)", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(27) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Second method (repeated)", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(53) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(51) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Limits multiplier", "1.96", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(41) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(32) = .BuildCheckBox("Plots", 0, 0, 0, "", 0, 0)
                        ' Each plot command gets the whole lines array and the index just after
                        ' its own cell (61, 68, 71). None of those three cells is assigned by this
                        ' layout.
                        lines(60) = .BlandAltmanCommand(FENBEFEN.Enums._PlotSubType.OneGroup, 61, lines)
                        lines(67) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.DiagonalLine, 68, lines)
                        lines(70) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.OneGroup, 71, lines)
                        lines(66) = .BuildCheckBox("Subject plot", 0, 0, 0, "", 0, 0)
                    End With
                Case 308
                    text = "Variables"
                    ' count is 129, while the highest cell assigned in this layout is 49.
                    count = 129
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        ' The Y and X settings mirror each other at an offset of 10: variable
                        ' 3/13, replicate switch 1/11, replicate columns 2/12, error form 4/14, SD
                        ' 5/15, variance 6/16 and ratio 7/17.
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Y variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(1) = .BuildCheckBox("Y replicates in columns", 0, 0, 0, "", 0, 0)
                        lines(2) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Y replicate columns", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(13) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "X variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(11) = .BuildCheckBox("X replicates in columns", 0, 0, 0, "", 0, 0)
                        lines(12) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "X replicate columns", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(20) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        ' By its label, this selector's 0, 1 and 2 match cells 5, 6 and 7 in turn.
                        ' Cells 14 to 17 repeat the pattern for X.
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Y error as (0 SD, 1 variance, 2 ratio)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Y error SD", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(6) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Y error variance", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(7) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Y error variance ratio", "0.5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(14) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "X error as (0 SD, 1 variance, 2 ratio)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(15) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "X error SD", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(16) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "X error variance", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(17) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "X error variance ratio", "0.5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(30) = .BuildCheckBox("Orthogonal regression", 0, 0, 0, "", 0, 0)
                        lines(34) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Iterations", "100", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(35) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Convergence", "0.000001", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(43) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(45) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(49) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Predict at X values", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 309
                    ' The bar chart layout is not written here. The outputs and the calculator are
                    ' handed on along with a button type and a form option.
                    PlotLayouts.BarChartPanel(FENBEFEN.Enums._ButtonType.Button3DBarChart1_56, ReportWriter4.FormOption.One, "Group variable", text, count, lines, calculator)
            End Select
        End Sub

        ''' <summary>
        ''' The Box-Cox transformations' panel (300 single sample, 301 one-way, 302 regression): the
        ''' cells BoxCoxReport.Analyze reads, with the group variable (301) or the X variables (302) in
        ''' cell 12.
        ''' </summary>
        Private Sub BoxCoxPanel(ByVal id As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            ' The layout is the same for all three ids except cell 12.
            text = "Variables"
            ' count is 12 for every id, so ReDim gives cells 0 to 12 even for 300, which leaves
            ' cell 12 empty.
            count = 12
            ReDim lines(count)
            With calculator
                ' This is the same 160/200 pair that 306 pushes first.
                .Push(160, 200)
                lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Y variable", "", 0)
                ' For 300 neither condition holds, so cell 12 stays Nothing. 301 builds a
                ' single-variable box, and 302 builds a multi-line list.
                If id = 301 Then lines(12) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0)
                If id = 302 Then lines(12) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "X variables", "", 0, 2, 400)
                lines(2) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Shift (added before transforming)", "0", 0, 0, 110)
                ' With the defaults, the range -2 to 2 at a step of 0.5 covers nine points: -2,
                ' -1.5, -1, -0.5, 0, 0.5, 1, 1.5 and 2.
                lines(3) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Lowest lambda", "-2", 0, 0, 110)
                lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Highest lambda", "2", 0, 0, 110)
                lines(5) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Lambda step of the table", "0.5", 0, 0, 110)
                lines(6) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Confidence level (%)", "95", 0, 0, 110)
                lines(7) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Decimals", "4", 0, 0, 110)
                ' Like most check boxes in 306 and 305's neighbours, this one is given 1 as its
                ' second argument, whereas every box in 307 and 308 gets 0.
                lines(8) = .BuildCheckBox("Log likelihood table", 1, 0)
                lines(9) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, "Store the transformed values in", "", 0)
                ' The line plot command gets the array and index 11, the one cell from 1 to 11
                ' this panel does not assign itself.
                lines(10) = .LinePlotCommand(PlotWriter.ChartState.Standard, 11, lines)
            End With
        End Sub
    End Module

End Namespace
