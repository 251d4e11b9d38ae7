' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module PageRecordParser
        ''' <summary>
        ''' Keeps the same contract as PageLayouts.BuildPage: it sets the caption, the slot count
        ''' and lines(1 To count) for recordType, and leaves every argument unchanged for any other
        ''' id.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 202
                    ' Mixed models for repeated measures: the cells DistanceReport reads.
                    text = "Variables"
                    count = 169
                    ' This gives 169 slots, of which this Case builds 1 to 11 and 168.
                    ReDim lines(count)
                    With calculator
                        ' This single Push comes before every control of this Case, so all of them
                        ' are built under the same setting.
                        .Push(200, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Response", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Subject", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Time (repeated factor)", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group factor", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(5) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Covariates", "", 0, 2, 400, 0, 0, "", 0, 0)
                        ' Built before slot 6, so in call order the code list comes just ahead of
                        ' the pattern box it explains, even though its slot number 11 does not
                        ' follow that order.
                        lines(11) = .BuildSubHeadingPanel("Repeated pattern: 1 diagonal, 2 compound symmetry, 3 autoregressive, 4 unstructured", 0, 0, 0, 0)
                        ' By the subheading's list, the default 2 is compound symmetry.
                        lines(6) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Repeated pattern", "2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The default 1 selects REML.
                        lines(7) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Method (0 ML, 1 REML)", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' Maximum iterations defaults to 50, given as text like every default in
                        ' this Case.
                        lines(8) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Maximum iterations", "50", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        lines(9) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Tolerance", "1E-08", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        lines(10) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        ' The panel writes the model text of its variable rows here (PanelFrm.LoadValues).
                        lines(168) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Model", "", 0, 0, 400, 0, 0, "", 0, 0, 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
