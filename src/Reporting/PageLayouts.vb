' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module PageLayouts
        ''' <summary>
        ''' Fills three things for the procedure id in recordType: the panel's caption (text), its
        ''' number of control slots (count), and lines(1 To count), each slot one control descriptor
        ''' built by calculator. An id that no Case names leaves all four arguments as they came in.
        ''' </summary>
        Public Sub BuildPage(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 181
                    ' Passes recordType on unchanged, so the meta-analysis builder receives the id
                    ' 181 itself.
                    CommentRecordParser.BuildMetaAnalysis(recordType, text, count, lines, calculator)
                Case 182
                    ' ROC curves: the panel of the one-sample ROC curve (377), whose builder it runs.
                    PathRecordParser.Parse(377, text, count, lines, calculator)
                Case 184
                    text = "Variables"
                    count = 7
                    ' Sizes lines up to index count, so slot 0 is left unset and the seven
                    ' controls take slots 1 to 7.
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Start variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "End variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        ' The label lists the codes the unit box accepts, and its default "0"
                        ' selects days.
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Unit (0 days, 1 hours, 2 minutes, 3 seconds, 4 weeks, 5 years)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, "Store the times in", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(6) = .BuildCheckBox("Times", 1, 0, 0, "", 0, 0)
                        lines(7) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                    End With
                Case 186
                    ' Tolerance intervals: the cells ReportBuilder2 reads.
                    text = "Variables"
                    count = 8
                    ReDim lines(count)
                    With calculator
                        ' Slots here are filled out of index order. The index fixes each control's
                        ' slot, while the order of calls decides which Push setting a control is
                        ' built under, so moving a line across the second Push changes its setting
                        ' but not its slot.
                        .Push(160, 200)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400)
                        ' Defaults are passed as text: the proportion 0.9 and the confidence 0.95
                        ' are fractions rather than percents, and decimals default to 4.
                        lines(3) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Proportion covered", "0.9", 0, 0, 110)
                        lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Confidence", "0.95", 0, 0, 110)
                        lines(8) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Decimals", "4", 0, 0, 110)
                        .Push(110, 110)
                        lines(5) = .BuildCheckBox("Normal, two-sided", 1, 0)
                        lines(6) = .BuildCheckBox("Normal, one-sided", 1, 0)
                        lines(7) = .BuildCheckBox("Distribution-free", 1, 0)
                    End With
                Case 187
                    ' Levey-Jennings chart: the cells XbarReportWriter reads.
                    text = "Variables"
                    count = 14
                    ReDim lines(count)
                    With calculator
                        .Push(160, 200)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Control variable", "", 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Run label variable", "", 0)
                        lines(3) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Target mean", "", 0, 0, 110)
                        lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Target SD", "", 0, 0, 110)
                        .Push(110, 110)
                        lines(10) = .BuildCheckBox("Summary", 1, 0)
                        lines(11) = .BuildCheckBox("Runs", 1, 0)
                        lines(12) = .BuildCheckBox("Chart", 1, 0)
                        ' Receives the line style, the last slot index 14 and the lines array
                        ' itself, and its own result fills slot 13.
                        lines(13) = .QualityControlPlotCommand(DensityPlotTypes.PlotLineStyles.Individuals, 14, lines)
                    End With
            End Select
        End Sub
    End Module

End Namespace
