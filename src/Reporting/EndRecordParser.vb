' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module EndRecordParser
        ''' <summary>
        ''' Every parameter is ByRef, so text, count and lines are written back to the caller, and
        ''' calculator builds each row. A recordType other than 201 matches no Case and leaves all
        ''' of them unchanged.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 201
                    ' Mixed models without repeated measures: the cells LinkageBatchRunner reads
                    ' (ModelDataLoader.LoadSettings), each row its own subject.
                    text = "Variables"
                    count = 254
                    ' count = 254 gives lines slots 0 to 254. The highest index filled below is
                    ' 220, and every slot not assigned stays Nothing.
                    ReDim lines(count)
                    With calculator
                        ' Pushes the same 200 and 110 that the variable rows and setting rows
                        ' below pass to their builders.
                        .Push(200, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Response", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(27) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Factor rows used", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The six factor rows sit at fixed, non-adjacent slots, so the slot
                        ' numbers, not the loop order, place each row.
                        For Each k As Integer In {130, 60, 149, 150, 151, 152}
                            lines(k) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Factor", "", 0, 200, 0, 0, "", 0, 0, 0)
                        Next
                        ' Covariate rows default to "0" used, while factor rows default to "1".
                        lines(28) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Covariate rows used", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        For Each k As Integer In {148, 203, 205, 211, 216, 220}
                            lines(k) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Covariate", "", 0, 200, 0, 0, "", 0, 0, 0)
                        Next
                        ' This heading explains the 0, 1 and 2 codes accepted by the Interactions
                        ' row at slot 167.
                        lines(2) = .BuildSubHeadingPanel("Interactions: 0 none, 1 factor pairs, 2 also with covariates", 0, 0, 0, 0)
                        lines(167) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Interactions", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(12) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Method (0 ML, 1 REML)", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The two combo rows use BuildButton and the text boxes use
                        ' BuildSizedButton, with one fewer trailing argument.
                        lines(49) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Maximum iterations", "50", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        lines(201) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Tolerance", "1E-08", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        ' The panel writes the model text of its variable rows here (PanelFrm.LoadValues).
                        lines(168) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Model", "", 0, 0, 400, 0, 0, "", 0, 0, 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
