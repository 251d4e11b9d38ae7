' Builds a two-by-two cross-tabulation report from the form's cell records, using the stored value
' of each record it reads. Input type 0 or 1 takes counts typed on the form, derives the four
' cells and totals, and calls BuildReport once. Any other input type loads break, frequency,
' column and row variables and runs RunAnalysis once for each column-and-row pairing. The fields
' _crossTab, Profile, ReportSettings and _heModel carry the state between these calls. The saved
' column and row counts are put back on both the normal and the form-error exits.
Imports Reporting

Namespace FENBEFEN
    Partial Public NotInheritable Class Prop2Inference2014

        ''' <summary>
        ''' The three arguments are copied into fields so that BuildReport, RunAnalysis and
        ''' ApplyCrossTabSettings can read them. The arguments themselves are never reassigned here.
        ''' </summary>
        Friend Sub BuildCrossTab(ByRef selectedIndex As Integer, _
                                 ByRef cellRecords() As ReportTypes.CellRecord, _
                                 ByRef panel As PanelFrm)

            Dim colLevels As Integer
            Dim rowLevels As Integer
            Dim optionIndex As Integer
            Dim optionValue As Integer
            Dim varP() As Object
            Dim breakIndex As Integer
            Dim byValues() As Integer
            Dim colIndex As Integer
            Dim rowIndex As Integer

            _selectedIndex = selectedIndex
            Records = cellRecords
            _panelForm = panel

            Call ReportPrinter.InitializeRuler(_heModel.TitleRuler)
            ' Sizes the ruler array to indices 0 to 13, then gives ruler 1 a width of 7 with tab
            ' stops at the listed positions.
            ReDim _rulers(13)
            Call ReportPrinter.SetRulerSixTabStops(_rulers(1), 7L, 0.5, 1.5, 2.75, 4.0, 5.25, 6.5, 7.0, 0, 0, 0, 0, 0, 0, 0)

            Profile.PageLimit = 200
            ' TestResults gets indices 0 to PageLimit, which is 201 slots.
            ReDim Profile.TestResults(Profile.PageLimit)

            ' Only errors raised after this point go to ErrorSub. The setup above runs without a
            ' handler in this method.
            On Error GoTo ErrorSub

            Cursor.Current = Cursors.WaitCursor

            ReportSettings.RulerCounter = 0
            _anySectionShown = 0

            ' Records 268 to 271 fill _sectionSwitches; _anySectionShown becomes 1 if any of them is nonzero
            ' and stays 0 if all are zero.
            For optionIndex = 0 To 3
                ' CInt raises an error on a stored value it cannot convert, which sends control to
                ' ErrorSub.
                optionValue = CInt(Records(optionIndex + 268).ParagraphValues(0))
                _sectionSwitches(optionIndex) = optionValue
                If optionValue <> 0 Then
                    _anySectionShown = 1
                End If
            Next

            Call ValueTools.LoadLabels(selectedIndex, _labels)

            _crossTab.ErrorFlag = 0
            ' The input type picks the branch below: 0 is summarized entry, 1 is table entry, and
            ' any other value reads variables.
            _crossTab.InputType = CInt(Records(108).ParagraphValues(0))

            _hideLabels = CInt(Records(88).ParagraphValues(0))

            ' A nonzero setting clears the cell suffix. A zero setting leaves _cellSuffix as it
            ' was.
            If _hideLabels <> 0 Then
                _cellSuffix = ""
            End If

            ' The current counts are saved here because the entry branch sets them to zero. Both
            ' exits restore them.
            _columnCount = ReportSettings.ColumnCount
            _rowCount = ReportSettings.RowCount

            Call ApplyCrossTabSettings()

            Select Case _crossTab.InputType

                Case 0, 1
                    ReportSettings.ColumnCount = 0
                    ReportSettings.RowCount = 0

                    Select Case _crossTab.InputType
                        Case 0
                            ' Summarized data entry
                            Profile.Label1 = CStr(Records(48).ParagraphValues(0))
                            Profile.Label2 = CStr(Records(59).ParagraphValues(0))
                            Profile.Label3 = CStr(Records(82).ParagraphValues(0))
                            Profile.Label4 = CStr(Records(83).ParagraphValues(0))
                            Profile.Label5 = CStr(Records(85).ParagraphValues(0))
                            Profile.Label6 = CStr(Records(86).ParagraphValues(0))
                            With Profile.InputRecord
                                ' Math.Abs turns negative entries positive. Each first cell is
                                ' capped at its group size, and the second cell is the remainder.
                                ' For example, N1 = 50 with Cell11 = 60 gives Cell11 = 50 and
                                ' Cell12 = 0, while Cell11 = 20 gives Cell12 = 30.
                                .N1 = Math.Abs(MathHelper.ToDouble(Records(119).ParagraphValues(0)))
                                .N2 = Math.Abs(MathHelper.ToDouble(Records(125).ParagraphValues(0)))
                                .Cell11 = Math.Abs(MathHelper.ToDouble(Records(120).ParagraphValues(0)))
                                If .Cell11 > .N1 Then .Cell11 = .N1
                                .Cell21 = Math.Abs(MathHelper.ToDouble(Records(126).ParagraphValues(0)))
                                If .Cell21 > .N2 Then .Cell21 = .N2
                                .Cell12 = .N1 - .Cell11
                                .Cell22 = .N2 - .Cell21
                                .GrandTotal = .N1 + .N2
                            End With

                        Case 1
                            ' 2x2 table data entry
                            Profile.Label1 = CStr(Records(65).ParagraphValues(0))
                            Profile.Label2 = CStr(Records(68).ParagraphValues(0))
                            Profile.Label3 = CStr(Records(69).ParagraphValues(0))
                            Profile.Label4 = CStr(Records(64).ParagraphValues(0))
                            Profile.Label5 = CStr(Records(66).ParagraphValues(0))
                            Profile.Label6 = CStr(Records(67).ParagraphValues(0))
                            With Profile.InputRecord
                                ' Records 1 to 4 hold cells 11, 12, 21 and 22, and the totals are
                                ' row sums. For example, 10, 5, 8 and 7 give N1 = 15, N2 = 15 and
                                ' GrandTotal = 30.
                                .Cell11 = Math.Abs(MathHelper.ToDouble(Records(1).ParagraphValues(0)))
                                .Cell21 = Math.Abs(MathHelper.ToDouble(Records(3).ParagraphValues(0)))
                                .Cell12 = Math.Abs(MathHelper.ToDouble(Records(2).ParagraphValues(0)))
                                .Cell22 = Math.Abs(MathHelper.ToDouble(Records(4).ParagraphValues(0)))
                                .N1 = .Cell11 + .Cell12
                                .N2 = .Cell21 + .Cell22
                                .GrandTotal = .N1 + .N2
                            End With

                    End Select

                    Call ReportPrinter.ResetDocument(_heModel)
                    Call ReportPrinter.ResetPageTitle(_heModel.Ptt)

                    ' Entered counts need no break or frequency variable, so Bp(1) describes a
                    ' single variable, and Bp(2) starts as a clone of it.
                    _crossTab.NumBreakVars = 0
                    With _crossTab.Bp(1)
                        .Freq.VarNo = 0
                        .NumVars = 1
                        .VariableNames = 0
                        .ValueLabels = 0
                    End With
                    _crossTab.Bp(2) = CType(_crossTab.Bp(1).Clone(), ReportTypes.BreakParmType)
                    ' ReDim Preserve resizes Break up to index NumVars and keeps any elements
                    ' already present.
                    ReDim Preserve _crossTab.Break(_crossTab.Bp(1).NumVars)

                    _crossTab.NumRowLevels = 3
                    _crossTab.NumColLevels = 3
                    Call ReportPrinter.ResetDocument(_heModel)
                    Call BuildReport()

                    ' A nonzero flag from BuildReport skips the settings report and goes to the
                    ' message box.
                    If _crossTab.ErrorFlag <> 0 Then GoTo FormErrorSub

                Case Else

                    With _crossTab.Bp(1)
                        ' SpecParser reads the first value in record 442 as the frequency variable
                        ' number. A number of 0 or less means no frequency variable.
                        .Freq.VarNo = SpecParser.ReadFirstValue(0, Records(442).ParagraphValues(0))        'frequency variable
                        .VariableNames = CInt(Records(450).ParagraphValues(0))
                        .ValueLabels = CInt(Records(451).ParagraphValues(0))
                    End With

                    breakIndex = 0
                    ' The same breakIndex and varP are handed to the break loader and to both
                    ' Y-variable calls.
                    ReDim varP(5)

                    Call BreakVariableLoader.LoadBreakVariables(434, 435, 436, 437, 438, 0, 0, 0, _crossTab.Bp(1), _crossTab.Break, breakIndex, varP, Records)
                    ' Bp(2) is cloned after the break variables are loaded, so the row parameters
                    ' begin with the same breaks. The column and row Y variables are then built
                    ' separately, from record 421 and record 426.
                    _crossTab.Bp(2) = CType(_crossTab.Bp(1).Clone(), ReportTypes.BreakParmType)

                    ReDim byValues(2)

                    Call BreakVariableLoader.BuildYVariablesBasic(0, 0, 0, 0, 0, 0, 421, 0, 0, 456, _crossTab.Bp(1), _crossTab.ByCvars, byValues(1), colLevels, breakIndex, varP, Records)

                    Call BreakVariableLoader.BuildYVariablesBasic(0, 0, 0, 0, 0, 0, 426, 0, 0, 456, _crossTab.Bp(2), _crossTab.ByRvars, byValues(2), rowLevels, breakIndex, varP, Records)

                    ' If either side has no Y variables, a form error is set and no analysis runs.
                    If _crossTab.Bp(1).NumYVars <= 0 Then
                        _crossTab.FormError = StringTable.GetString(1186423)
                        _crossTab.ErrorFlag = 1
                        GoTo FormErrorSub
                    End If

                    If _crossTab.Bp(2).NumYVars <= 0 Then
                        _crossTab.FormError = StringTable.GetString(1186520)
                        _crossTab.ErrorFlag = 1
                        GoTo FormErrorSub
                    End If

                    Call ReportPrinter.ResetDocument(_heModel)
                    Call ReportPrinter.ResetPageTitle(_heModel.Ptt)

                    ReportSettings.PageLayout.PageBreakFlag = 0
                    ' Break is laid out as break variables in slots 1 to NumBreakVars, then the
                    ' column slot, then the row slot. For example, 2 break variables give NumVars
                    ' = 4, ColVar = 3 and RowVar = 4.
                    _crossTab.NumBreakVars = _crossTab.Bp(1).NumBreakVars
                    _crossTab.Bp(1).NumVars = _crossTab.NumBreakVars + 2
                    ReDim Preserve _crossTab.Break(_crossTab.Bp(1).NumVars)

                    ' Ranges are computed only when the loader reported a positive value for that
                    ' side.
                    If byValues(1) > 0 Then Call BreakVariableLoader.ComputeVariableRanges(byValues(1), colLevels, _crossTab.ByCvars, _panelForm)
                    If byValues(2) > 0 Then Call BreakVariableLoader.ComputeVariableRanges(byValues(2), rowLevels, _crossTab.ByRvars, _panelForm)

                    _crossTab.ColVar = _crossTab.NumBreakVars + 1
                    _crossTab.RowVar = _crossTab.NumBreakVars + 2

                    ' Footnotes
                    Call NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(894348))

                    _crossTab.ColVarString = ""
                    _crossTab.RowVarString = ""

                    ' With a frequency variable, ColVarString2 is a fixed prefix followed by that
                    ' variable's name.
                    If (_crossTab.Bp(1).Freq.VarNo > 0) Then
                        Profile.ColVar2 = 1
                        Profile.ColVarString2 = StringTable.GetString(941583) & CellWriter.GetVariableName(_crossTab.Bp(1).VariableNames, 0, 0, _crossTab.Bp(1).Freq.VarNo)
                    Else
                        Profile.ColVar2 = 0
                        Profile.ColVarString2 = ""
                    End If

                    ' Every column variable is paired with every row variable. For example, 2
                    ' column variables and 3 row variables give 6 analyses, and each one writes
                    ' into the column and row slots of Break.
                    For colIndex = 1 To _crossTab.Bp(1).NumYVars

                        _crossTab.Break(_crossTab.ColVar) = CType(_crossTab.ByCvars(colIndex).Clone(), Factors.FactorType)

                        For rowIndex = 1 To _crossTab.Bp(2).NumYVars

                            ' These title lines are cleared for each pair because they are set
                            ' further down only under some conditions, and stale text from the
                            ' previous pair would otherwise remain.
                            With _heModel.Ptt
                                .Line2a = ""
                                .Line3a = ""
                                .Line3b = ""
                            End With

                            _crossTab.Break(_crossTab.RowVar) = CType(_crossTab.ByRvars(rowIndex).Clone(), Factors.FactorType)

                            ' Lets the interface process pending events between pairs.
                            Call ProgressReporter.DoEvents()

                            Call SummaryStatistics.ComputeBreakSummary(_crossTab.Bp(1), _crossTab.Break, _crossTab.BreakValues, _crossTab.BreakCounts, _crossTab.BreakLabels, _crossTab.BreakRows, _panelForm)

                            ' For example, 4 breaks give an output width of 10.
                            ReportSettings.PageLayout.OutputWidth = _crossTab.Bp(1).NumBreaks + 6

                            If (_crossTab.Bp(1).Freq.VarNo > 0) Then
                                _heModel.Ptt.Line1a = StringTable.GetString(569377)
                                _heModel.Ptt.Line1b = CellWriter.GetVariableName(_crossTab.Bp(1).VariableNames, 0, 0, _crossTab.Bp(1).Freq.VarNo)
                            End If

                            If _crossTab.Bp(1).NumBreakVars > 0 Then
                                _heModel.Ptt.Line2a = StringTable.GetString(796394)
                            End If

                            Call NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(894348))

                            _crossTab.RowVarString = CellWriter.GetVariableName(_crossTab.Bp(1).VariableNames, 0, 0, _crossTab.ByRvars(rowIndex).Var.VarNo)
                            _crossTab.ColVarString = CellWriter.GetVariableName(_crossTab.Bp(1).VariableNames, 0, 0, _crossTab.ByCvars(colIndex).Var.VarNo)

                            ' The section text is the row name, a separator string and the column
                            ' name.
                            _crossTab.SectionAddShort = _crossTab.RowVarString & StringTable.GetString(560761) & _crossTab.ColVarString

                            Call RunAnalysis()

                            ' The first pair that sets the error flag stops the loops, and the
                            ' remaining pairs are not run.
                            If _crossTab.ErrorFlag <> 0 Then GoTo FormErrorSub

                        Next rowIndex

                    Next colIndex

            End Select

            If _crossTab.ErrorFlag <> 0 Then GoTo FormErrorSub

            ' The settings report is written only when every analysis finished without a form
            ' error.
            _panelForm.WriteProcSettingsReport(1, _heModel)

ExitSub:

            ReportSettings.ColumnCount = _columnCount
            ReportSettings.RowCount = _rowCount

            ' Both the normal path and the ErrorSub path end here, with the page display refreshed
            ' and the cursor restored.
            Call ReportPrinter.RefreshPageDisplay(True)
            Cursor.Current = Cursors.Default

            Exit Sub

ErrorSub:

            ' Error back here
            Cursor.Current = Cursors.Default

            ' After the fatal-error notice, Resume ExitSub clears the error and still restores the
            ' saved counts.
            Call StringSplitter.ShowFatalError()
            Resume ExitSub

FormErrorSub:
            ' Restore original settings
            ReportSettings.ColumnCount = _columnCount
            ReportSettings.RowCount = _rowCount

            ' Show the error message
            Cursor.Current = Cursors.Default

            ' The form-error path does not refresh the page display or write the settings report.
            ' It shows the text in FormError and ends the method.
            MessageBox.Show(_crossTab.FormError, ReportSettings.ProgramTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Sub

    End Class
End Namespace
