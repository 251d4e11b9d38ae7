' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    ''' <summary>
    ''' Each layout is a String array indexed by cell number. A procedure reads each setting from a
    ''' fixed cell, so the helpers below must keep writing the same indexes. Cells that no step
    ''' writes stay Nothing.
    ''' </summary>
    Module StyleRecordParser
        ''' <summary>
        ''' All arguments are ByRef, and text, count and lines are outputs. A delegating Case passes
        ''' a literal id, which VB hands over as a temporary, so the caller's recordType is left
        ''' unchanged.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 320
                    text = "Variables"
                    count = 8
                    ' ReDim lines(8) gives cells 0 to 8. Cell 0 stays unset and
                    ' BuildStemLeafOptions fills cells 3 to 8, so 8 is the smallest bound that
                    ' holds them.
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Left variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Right variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                    End With
                    ' Runs after the Push and the two variable boxes above, since this helper
                    ' calls no Push of its own.
                    BuildStemLeafOptions(lines, calculator)
                Case 321
                    ' The caption joins "Variables" and "Options" around the string-table
                    ' placeholder for position 233995.
                    text = "Variables" & StringTable.GetString(233995) & "Options"
                    ' A bound of 251 covers 225, the highest cell that the two helpers write.
                    count = 251
                    ReDim lines(count)
                    ' Subgroup fields go in before the chart options, and each helper calls
                    ' Push(130, 110) before its own cells.
                    BuildSubgroupFields(lines, calculator)
                    BuildChartOptions(lines, calculator)
                Case 322
                    ' Case 322 takes 321's layout unchanged. The nested call sets text and count
                    ' and redimensions lines, so anything already in lines is discarded.
                    Parse(321, text, count, lines, calculator)
                Case 323
                    Parse(321, text, count, lines, calculator)
                    ' Cell 14 is written only after the nested call, because that call's ReDim
                    ' would otherwise wipe it. BuildChartOptions leaves cell 14 free for this
                    ' check box.
                    lines(14) = calculator.BuildCheckBox("Spread from standard deviations", 0, 0, 0, "", 0, 0)
                Case 324
                    Parse(321, text, count, lines, calculator)
                Case 325
                    Parse(321, text, count, lines, calculator)
                Case 326
                    ' Case 326 repeats 321's steps instead of calling it, with one more cell
                    ' (bound 252), and then adds cell 14 as 323 does.
                    text = "Variables" & StringTable.GetString(233995) & "Options"
                    count = 252
                    ReDim lines(count)
                    BuildSubgroupFields(lines, calculator)
                    BuildChartOptions(lines, calculator)
                    lines(14) = calculator.BuildCheckBox("Spread from standard deviations", 0, 0, 0, "", 0, 0)
                    ' HistogramCommand receives the array after every other cell of this layout is
                    ' written, so this call stays last.
                    lines(20) = calculator.HistogramCommand(FENBEFEN.Enums._HistoPlotSubType.Regular, 21, lines)
                Case 327
                    ' Cases 327 and 328 nest two levels deep: 323 builds 321's layout and then
                    ' adds cell 14.
                    Parse(323, text, count, lines, calculator)
                Case 328
                    Parse(323, text, count, lines, calculator)
                Case 329
                    text = "Variables" & StringTable.GetString(233995) & "Options"
                    ' Case 329 keeps the bound of 251 but skips BuildSubgroupFields, so cells 1,
                    ' 207, 209, 211 and 225 stay unset.
                    count = 251
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        ' Here cell 208 holds a multi-line list of variables, while in the
                        ' subgroup layouts the same cell holds the single response variable.
                        lines(208) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Label variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                    End With
                    ' BuildChartOptions pushes (130, 110) again before writing its cells, after
                    ' the two boxes above.
                    BuildChartOptions(lines, calculator)
            End Select
        End Sub

        ''' <summary>
        ''' The plot's options that both stem-and-leaf procedures (319, 320) read in cells 3 to 8,
        ''' on the tab begun before: line width, fence multiplier, stems, leaf step, stem style and
        ''' order.
        ''' </summary>
        Friend Sub BuildStemLeafOptions(ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            ' Writes only cells 3 to 8, so lines needs an upper bound of at least 8. The caller
            ' fills cells 1 and 2 and makes the Push.
            With calculator
                lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Line width", "80", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Fence multiplier", "1.5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Stems (0 chosen)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(6) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Leaf step (0 chosen, 1-4: 1 2 5 10)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(7) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Stem style (0-3)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(8) = .BuildCheckBox("Reverse order", 0, 0, 0, "", 0, 0)
            End With
        End Sub

        ''' <summary>
        ''' The data fields of the variables control charts (321-328, 330), on the first tab: the
        ''' subgroups in columns of a row (207 set, their columns in 1) or a response column (208)
        ''' cut by a subgroup variable (209) or a fixed size (225 set, size in 211); labels in 2.
        ''' </summary>
        Friend Sub BuildSubgroupFields(ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            With calculator
                .Push(130, 110)
                ' The second argument is 1 here, as for the report sections in BuildChartOptions,
                ' so the across-columns form starts checked. Cell 225 starts at 0.
                lines(207) = .BuildCheckBox("Subgroups across columns", 1, 0, 0, "", 0, 0)
                lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Subgroup columns", "", 0, 3, 400, 0, 0, "", 0, 0)
                lines(208) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Response variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                lines(209) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Subgroup variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                lines(225) = .BuildCheckBox("Fixed subgroup size", 0, 0, 0, "", 0, 0)
                ' The default size of 5 is written even while cell 225 is unchecked.
                lines(211) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Subgroup size", "5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Label variable", "", 0, 400, 0, 0, "", 0, 0, 0)
            End With
        End Sub

        ''' <summary>
        ''' The options every variables control chart (321-330) reads in the same cells, on a tab of
        ''' their own: the limits, sigma and mean (estimated or given), the specifications, the
        ''' settings of the smoothed and cusum charts, the report sections and the plots (off).
        ''' </summary>
        Friend Sub BuildChartOptions(ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            ' Cells 14, 16 and 20 are skipped here. Cases 323 and 326 put their own control in
            ' cell 14, and 326 puts one in cell 20, after this runs. The highest cell written here
            ' is 122.
            With calculator
                .Push(130, 110)
                lines(12) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Limit sigmas", "3", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(13) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Second limit sigmas", "2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(15) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sigma (0 from data, 2 given)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(40) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Given sigma", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(36) = .BuildCheckBox("Given mean", 0, 0, 0, "", 0, 0)
                lines(37) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Mean", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(33) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lower specification", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(34) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Upper specification", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(35) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Target", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(19) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(17) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "EWMA weight", "0.2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(18) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Moving average span", "3", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(121) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Cusum h", "5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(122) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Cusum k", "0.5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                ' Report sections 46 to 48 start at 1 and the plot boxes 49 to 55 start at 0,
                ' which gives the plots-off default.
                lines(46) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                lines(47) = .BuildCheckBox("Capability", 1, 0, 0, "", 0, 0)
                lines(48) = .BuildCheckBox("Out-of-limit subgroups", 1, 0, 0, "", 0, 0)
                lines(49) = .BuildCheckBox("Means chart", 0, 0, 0, "", 0, 0)
                lines(50) = .BuildCheckBox("Spread chart", 0, 0, 0, "", 0, 0)
                lines(51) = .BuildCheckBox("EWMA chart", 0, 0, 0, "", 0, 0)
                lines(52) = .BuildCheckBox("EWMA spread chart", 0, 0, 0, "", 0, 0)
                lines(53) = .BuildCheckBox("Moving average chart", 0, 0, 0, "", 0, 0)
                lines(54) = .BuildCheckBox("Cusum chart", 0, 0, 0, "", 0, 0)
                lines(55) = .BuildCheckBox("Histogram", 0, 0, 0, "", 0, 0)
            End With
        End Sub
    End Module

End Namespace
