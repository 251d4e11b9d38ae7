' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module FooterRecordParser
        ''' <summary>
        ''' Fills text, count and lines for the panel whose id is recordType; all four arguments are
        ''' ByRef, so the caller reads the layout back through them.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 393
                    text = "Variables" & StringTable.GetString(233995) & "Layout"
                    count = 196
                    ' The ReDim gives slots 0 to count, and lines are numbered from 1; any slot no
                    ' case assigns stays Nothing (here slot 0, slots 3 to 5, and most of 8 to
                    ' 196).
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        ' Each control lands at a fixed slot index rather than in call order, so
                        ' slot 75 is filled before slots 2, 6, 7 and 1.
                        lines(75) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildCheckBox("Row groups", 0, 0, 0, "", 0, 0)
                        lines(6) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Row group variables", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(7) = .BuildCheckBox("Column groups", 0, 0, 0, "", 0, 0)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Column group variables", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(22) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(129) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Statistics chosen (1 a statistic, 0 not)", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' Push(130, 110) runs a second time here, ahead of the four "… in" boxes
                        ' that choose where data, statistics and groups go.
                        .Push(130, 110)
                        lines(106) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Data in (0 auto, 1 rows, 2 columns, 3 subrows, 4 tables)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(107) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Statistics in (0 auto, 1 rows, 2 columns, 3 subrows, 4 tables)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(109) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Row groups in (0 auto, 1 rows, 2 columns, 3 subrows, 4 tables)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(111) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Column groups in (0 auto, 1 rows, 2 columns, 3 subrows, 4 tables)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' Slots 115, 117, 147 and 148 get empty labels.
                        For Each k As Integer In {115, 117, 147, 148}
                            lines(k) = .BuildLabel("", 0, 0, 0, 0)
                        Next
                        ' The preview of the table's layout that the panel draws: headings 150-154, cells 161-196.
                        For k As Integer = 150 To 154
                            lines(k) = .BuildLabel("", 0, 0, 0, 0)
                        Next
                        ' Six preview rows of six cells each: r = 0 covers slots 161 to 166 and r
                        ' = 5 covers 191 to 196, so the 36 cells end exactly at count = 196.
                        For r As Integer = 0 To 5
                            ' Each row of cells is bracketed by EndScan before it and BeginScan
                            ' after it.
                            .EndScan()
                            For k As Integer = 161 + 6 * r To 166 + 6 * r
                                lines(k) = .BuildLabel("", 0, 0, 0, 0)
                            Next
                            .BeginScan()
                        Next
                    End With
                ' A three-cell panel whose two boxes default to "1" for the percentile method and
                ' "4" for decimals.
                Case 397
                    text = "Variables"
                    count = 3
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Percentile method (1-5)", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                ' Ids 424, 425 and 426 share one builder, which receives the id so it can pick the
                ' response label and decide whether to add the exposure cell.
                Case 424
                    ClusterTrialPanel(recordType, text, count, lines, calculator)
                Case 425
                    ClusterTrialPanel(recordType, text, count, lines, calculator)
                Case 426
                    ClusterTrialPanel(recordType, text, count, lines, calculator)
            End Select
        End Sub

        ''' <summary>
        ''' The cluster-randomized trials' panel (424 means, 425 proportions, 426 rates): the cells
        ''' ClusRandMeansDatabase.ReadTrial reads, with the exposure variable (426) in cell 6.
        ''' </summary>
        Private Sub ClusterTrialPanel(ByVal id As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            ' Every trial panel uses six slots, numbered 1 to 6.
            text = "Variables"
            count = 6
            ReDim lines(count)
            With calculator
                .Push(160, 200)
                ' The label is picked by id - 424, so 424 gives "Response variable", 425 "Response
                ' variable (1 an event)" and 426 "Events variable"; this requires id to be between
                ' 424 and 426.
                lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, {"Response variable", "Response variable (1 an event)", "Events variable"}(id - 424), "", 0)
                ' Slot 6 is filled only for 426; for 424 and 425 it stays Nothing even though
                ' count is 6.
                If id = 426 Then lines(6) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Exposure variable", "", 0)
                lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable (two groups)", "", 0)
                lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Cluster variable", "", 0)
                ' Both combos are placed at width 110, with defaults of 95 for the confidence
                ' level and 4 for decimals.
                lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Confidence level (%)", "95", 0, 0, 110)
                lines(5) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Decimals", "4", 0, 0, 110)
            End With
        End Sub
    End Module

End Namespace
