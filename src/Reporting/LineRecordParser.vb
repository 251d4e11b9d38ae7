' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module LineRecordParser
        ''' <summary>
        ''' Fills the panel layout for recordType. text gets the title and count gets the highest
        ''' slot index the case writes. lines is then resized to 0..count, so each control string
        ''' lands in a fixed slot. Slot 0, and any index a case does not assign, stays Nothing.
        ''' Inside a case the assignments do not run in slot order, so the index, not the order of
        ''' the calls, decides where a control goes. An id with no Case leaves text, count and lines
        ''' as the caller passed them.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                ' Slots 1, 2, 3, 21 and 22 hold the inputs, 9 holds the Maximize option, and 10,
                ' 13 and 14 hold the output choices. Slots 4 to 8, 11, 12 and 15 to 20 stay
                ' Nothing.
                Case 361
                    text = "Variables"
                    count = 22
                    ' With count 22 this ReDim gives 23 slots, 0 to 22. If count is ever made
                    ' smaller than the largest index written below, that assignment throws
                    ' IndexOutOfRangeException.
                    ReDim lines(count)
                    With calculator
                        ' Every case calls Push with the same pair, 130 and 110, before its first
                        ' builder call on the calculator.
                        .Push(130, 110)
                        ' The first multiline variable list passes 3 in this position, while the
                        ' extra lists in later cases pass 2.
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Decision variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(21) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Row type variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Relation variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Right side variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(22) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Label variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        ' The option checkbox passes 0 as its second argument, while the output
                        ' checkboxes that follow pass 1.
                        lines(9) = .BuildCheckBox("Maximize", 0, 0, 0, "", 0, 0)
                        lines(13) = .BuildCheckBox("Decision variables", 1, 0, 0, "", 0, 0)
                        lines(14) = .BuildCheckBox("Constraint matrix", 1, 0, 0, "", 0, 0)
                        lines(10) = .BuildCheckBox("Constraints", 1, 0, 0, "", 0, 0)
                    End With
                ' Uses the same slots as 361, plus slots 4 and 11 for two more multiline variable
                ' lists. Those two pass 2 where slot 1 passes 3.
                Case 362
                    text = "Variables"
                    count = 22
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Continuous variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(4) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Integer variables", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(11) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Binary variables", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(21) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Row type variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Relation variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Right side variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(22) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Label variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(9) = .BuildCheckBox("Maximize", 0, 0, 0, "", 0, 0)
                        lines(13) = .BuildCheckBox("Decision variables", 1, 0, 0, "", 0, 0)
                        lines(14) = .BuildCheckBox("Constraint matrix", 1, 0, 0, "", 0, 0)
                        lines(10) = .BuildCheckBox("Constraints", 1, 0, 0, "", 0, 0)
                    End With
                ' Slot 9 holds Half form here, so Maximize moves to 23, the row type variable to
                ' 15 and the label variable to 24. Count is 24 so that slot 24 exists. Slots 2, 3,
                ' 10, 13 and 14 keep the same meaning as in 361.
                Case 363
                    text = "Variables"
                    count = 24
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Linear columns", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(4) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Quadratic columns", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(11) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Half-form quadratic columns", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(9) = .BuildCheckBox("Half form", 0, 0, 0, "", 0, 0)
                        lines(15) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Row type variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Relation variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Right side variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(24) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Label variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(23) = .BuildCheckBox("Maximize", 0, 0, 0, "", 0, 0)
                        lines(13) = .BuildCheckBox("Solution", 1, 0, 0, "", 0, 0)
                        lines(14) = .BuildCheckBox("Constraint matrix", 1, 0, 0, "", 0, 0)
                        lines(10) = .BuildCheckBox("Constraints", 1, 0, 0, "", 0, 0)
                        ' Quadratic matrix passes 1 like the other output checkboxes, and its
                        ' triangle option in slot 21 passes 0.
                        lines(17) = .BuildCheckBox("Quadratic matrix", 1, 0, 0, "", 0, 0)
                        lines(21) = .BuildCheckBox("Quadratic matrix triangle", 0, 0, 0, "", 0, 0)
                    End With
                ' Only slot 1 holds a multiline list. Slot 4 holds a single Total variable box,
                ' and slots 2 and 3 stay Nothing. Slot 14 is written before 13, which changes
                ' nothing about where either lands.
                Case 364
                    text = "Variables"
                    count = 22
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Cost columns", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(4) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Total variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(21) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Row type variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(22) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Label variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(9) = .BuildCheckBox("Maximize", 0, 0, 0, "", 0, 0)
                        lines(14) = .BuildCheckBox("Costs", 1, 0, 0, "", 0, 0)
                        lines(13) = .BuildCheckBox("Shipments", 1, 0, 0, "", 0, 0)
                    End With
                ' Fills only slots 1, 9, 13, 14 and 22, so count 22 exists just to reach the label
                ' variable. Every other slot up to 22 stays Nothing.
                Case 365
                    text = "Variables"
                    count = 22
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Cost columns", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(22) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Label variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(9) = .BuildCheckBox("Maximize", 0, 0, 0, "", 0, 0)
                        lines(14) = .BuildCheckBox("Cost matrix", 1, 0, 0, "", 0, 0)
                        lines(13) = .BuildCheckBox("Assignments", 1, 0, 0, "", 0, 0)
                    End With
                ' The network cases 366 to 369 share a pattern: slot 2 holds the from node, slot 3
                ' the to node and slot 1 the value per arc. Slots 5 and 6 hold output checkboxes.
                ' Here count 9 gives slots 0 to 9, of which 1, 2, 3, 5, 6 and 9 are filled, and 0,
                ' 4, 7 and 8 stay Nothing.
                Case 366
                    text = "Variables"
                    count = 9
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "From node variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "To node variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Distance variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(9) = .BuildCheckBox("Maximum spanning tree", 0, 0, 0, "", 0, 0)
                        lines(6) = .BuildCheckBox("Spanning tree", 1, 0, 0, "", 0, 0)
                        lines(5) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                    End With
                Case 367
                    text = "Variables"
                    ' Count is 12 because the node boxes use slots 11 and 12.
                    count = 12
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "From node variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "To node variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Distance variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        ' The start and end nodes are TextBox_3 boxes from BuildSizedButton with
                        ' empty default text, not variable boxes. They sit in slots 11 and 12.
                        lines(11) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Start node", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(12) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "End node", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' This option checkbox takes slot 10 and passes 0, while slots 5 and 6
                        ' pass 1.
                        lines(10) = .BuildCheckBox("Arcs go both ways", 0, 0, 0, "", 0, 0)
                        lines(6) = .BuildCheckBox("Shortest route", 1, 0, 0, "", 0, 0)
                        lines(5) = .BuildCheckBox("Distances from the start", 1, 0, 0, "", 0, 0)
                    End With
                ' Same slot pattern as 367, with capacity in slot 1, but slot 10 is not written
                ' and stays Nothing.
                Case 368
                    text = "Variables"
                    count = 12
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "From node variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "To node variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Capacity variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(11) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Source node", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(12) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sink node", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(6) = .BuildCheckBox("Flows", 1, 0, 0, "", 0, 0)
                        lines(5) = .BuildCheckBox("Minimum cut", 1, 0, 0, "", 0, 0)
                    End With
                ' Count 16 reaches the node and supply boxes in slots 15 and 16. Slot 4 holds
                ' capacity next to cost in slot 1, and slots 7, 8 and 10 to 14 stay Nothing.
                Case 369
                    text = "Variables"
                    count = 16
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "From node variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "To node variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Cost variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Capacity variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(15) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Node variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        ' A single variable carries both supply and demand, with demand entered as
                        ' a negative value.
                        lines(16) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Supply variable (demand negative)", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(9) = .BuildCheckBox("Maximize", 0, 0, 0, "", 0, 0)
                        lines(6) = .BuildCheckBox("Flows", 1, 0, 0, "", 0, 0)
                        lines(5) = .BuildCheckBox("Nodes", 1, 0, 0, "", 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
