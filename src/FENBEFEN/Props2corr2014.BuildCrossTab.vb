' Builds two-by-two cross-tabulation reports, either from four counts typed into the parameter
' rows or from pairs of data variables split by optional break variables. BuildCrossTab keeps the
' parameter rows and panel in shared fields and reads the settings. For typed counts it fills
' _calcState.InputRecord and calls LoadReport once. For variable input it walks every pairing of a
' column variable with a row variable and hands each pair to CalculateCrossTab, which fills
' InputRecord for each break group and calls LoadReport. Failures come back through
' _crossTab.ErrorFlag and FormError, which are checked after each call.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

#Region "Declarations"

#End Region

    '*******************************************************************
    '       SUBROUTINE BuildCrossTab(D,DVAR,PANEL)
    '*******************************************************************
    Friend Sub BuildCrossTab(ByRef D As Integer, ByRef DVAR() As ReportTypes.CellRecord, ByRef PANEL As PanelFrm)
        Dim colLevels, rowLevels As Integer
        ' The arguments are kept in class fields so the other methods of this partial class can
        ' read them without taking parameters.
        _titleCode = D
        _dataRows = DVAR
        _panel = PANEL
        ReportPrinter.InitializeRuler(_document.TitleRuler)
        ' Gives ruler slots 0 through 15; only slot 1 gets tab stops here.
        ReDim _rulers(15)
        ReportPrinter.SetRulerSixTabStops(_rulers(1), 7, 0.5, 1.5, 2.75, 4, 5.25, 6.5, 7, 0, 0, 0, 0, 0, 0, 0)
        _calcState.MaxHypotheses = 200
        ' ReDim to MaxHypotheses gives 201 slots, 0 through 200.
        ReDim _calcState.Hypotheses(_calcState.MaxHypotheses)
        ' From here on, any runtime error jumps to L2, which restores the cursor and leaves
        ' through L1.
        On Error GoTo L2
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        _minWidth = 0
        Dim k As Integer
        Dim lineValue As Integer
        ' Reads parameter rows 268 and 269 into _lineIndexes(0) and (1); _minWidth ends at 1 if
        ' either is nonzero, otherwise it stays 0.
        For k = 0 To 1
            lineValue = CInt(_dataRows(k + 268).ParagraphValues(0))
            _lineIndexes(k) = lineValue
            If lineValue <> 0 Then
                _minWidth = 1
            End If
        Next
        ValueTools.LoadLabels(D, _labels)
        _crossTab.ErrorFlag = 0
        _crossTab.InputType = CInt(_dataRows(108).ParagraphValues(0))
        _hideLabels = CInt(_dataRows(88).ParagraphValues(0))
        ' A nonzero setting in row 88 empties the cell suffix before ApplyCrossTabSettings runs.
        If _hideLabels <> 0 Then
            _cellSuffix = ""
        End If
        ApplyCrossTabSettings()

        ' InputType 0 means the four counts are typed in; any other value builds tables from data
        ' variables.
        Select Case _crossTab.InputType
            Case 0
                _pageCount = ReportSettings.PageCount
                _columnCount = ReportSettings.ColumnCount
                ReportSettings.PageCount = 0
                ReportSettings.ColumnCount = 0
                _calcState.GroupName2 = CStr(_dataRows(65).ParagraphValues(0))
                _calcState.RowTitle = CStr(_dataRows(68).ParagraphValues(0))
                _calcState.ColumnTitle = CStr(_dataRows(69).ParagraphValues(0))
                _calcState.GroupName1 = CStr(_dataRows(64).ParagraphValues(0))
                _calcState.ResponseName1 = CStr(_dataRows(66).ParagraphValues(0))
                _calcState.ResponseName2 = CStr(_dataRows(67).ParagraphValues(0))
                ' Abs turns negative entries into positive counts. Row 2 fills Count12 and row 3
                ' fills Count21, so rows 1 and 2 form the first table row. With 10, 5, 3, 7 in
                ' rows 1 to 4, Row1Total is 15, Row2Total is 10 and Total is 25.
                _calcState.InputRecord.Count11 = Math.Abs(MathHelper.ToNumber(_dataRows(1).ParagraphValues(0)))
                _calcState.InputRecord.Count21 = Math.Abs(MathHelper.ToNumber(_dataRows(3).ParagraphValues(0)))
                _calcState.InputRecord.Count12 = Math.Abs(MathHelper.ToNumber(_dataRows(2).ParagraphValues(0)))
                _calcState.InputRecord.Count22 = Math.Abs(MathHelper.ToNumber(_dataRows(4).ParagraphValues(0)))
                _calcState.InputRecord.Row1Total = _calcState.InputRecord.Count11 + _calcState.InputRecord.Count12
                _calcState.InputRecord.Row2Total = _calcState.InputRecord.Count21 + _calcState.InputRecord.Count22
                _calcState.InputRecord.Total = _calcState.InputRecord.Row1Total + _calcState.InputRecord.Row2Total
                ReportPrinter.ResetDocument(_document)
                ReportPrinter.ResetPageTitle(_document.Ptt)
                ' Typed counts form a single table: no break variables, one variable and no
                ' frequency variable, and Bp(2) is given the same setup.
                _crossTab.NumBreakVars = 0
                With _crossTab.Bp(1)
                    .Freq.VarNo = 0
                    .NumVars = 1
                    .VariableNames = 0
                    .ValueLabels = 0
                End With
                _crossTab.Bp(2) = CType(_crossTab.Bp(1).Clone(), ReportTypes.BreakParmType)
                ReDim Preserve _crossTab.Break(_crossTab.Bp(1).NumVars)
                _crossTab.NumRowLevels = 3
                _crossTab.NumColLevels = 3
                ReportPrinter.ResetDocument(_document)
                LoadReport()
                ' LoadReport reports failure only through ErrorFlag, so the flag is tested right
                ' after the call.
                If _crossTab.ErrorFlag <> 0 Then GoTo L3

            Case Else
                _pageCount = ReportSettings.PageCount
                _columnCount = ReportSettings.ColumnCount
                With _crossTab.Bp(1)
                    .Freq.VarNo = SpecParser.ReadFirstValue(0, _dataRows(442).ParagraphValues(0))
                    .VariableNames = CInt(_dataRows(450).ParagraphValues(0))
                    .ValueLabels = CInt(_dataRows(451).ParagraphValues(0))
                End With
                Dim itemCount As Integer = 0
                Dim itemValues(5) As Object
                ' Break variables come from parameter rows 434 to 438 into Bp(1) and
                ' _crossTab.Break.
                BreakVariableLoader.LoadBreakVariables(434, 435, 436, 437, 438, 0, 0, 0, _crossTab.Bp(1), _crossTab.Break, itemCount, itemValues, _dataRows)
                ' Bp(2) is cloned after the break variables are loaded, so both share that break
                ' setup before each gets its own Y variables below.
                _crossTab.Bp(2) = CType(_crossTab.Bp(1).Clone(), ReportTypes.BreakParmType)
                Dim yVarCounts(2) As Integer
                ' Column variables come from row 421 into Bp(1) and ByCvars, and row variables
                ' from row 426 into Bp(2) and ByRvars. colLevels and rowLevels are filled for the
                ' range step below.
                BreakVariableLoader.BuildYVariablesBasic(0, 0, 0, 0, 0, 0, 421, 0, 0, 456, _crossTab.Bp(1), _crossTab.ByCvars, yVarCounts(1), colLevels, itemCount, itemValues, _dataRows)
                BreakVariableLoader.BuildYVariablesBasic(0, 0, 0, 0, 0, 0, 426, 0, 0, 456, _crossTab.Bp(2), _crossTab.ByRvars, yVarCounts(2), rowLevels, itemCount, itemValues, _dataRows)
                ' At least one column variable and one row variable are required; otherwise a
                ' message is shown at L3 and no report is written.
                If _crossTab.Bp(1).NumYVars <= 0 Then
                    _crossTab.FormError = StringTable.GetString(1186423)
                    _crossTab.ErrorFlag = 1
                    GoTo L3
                End If
                If _crossTab.Bp(2).NumYVars <= 0 Then
                    _crossTab.FormError = StringTable.GetString(1186520)
                    _crossTab.ErrorFlag = 1
                    GoTo L3
                End If
                ReportPrinter.ResetDocument(_document)
                ReportPrinter.ResetPageTitle(_document.Ptt)
                ReportSettings.PageLayout.PageBreakFlag = 0
                _crossTab.NumBreakVars = _crossTab.Bp(1).NumBreakVars
                ' Break holds the break variables first, then the column and row factors. With 2
                ' break variables, slots 1 and 2 are breaks, ColVar is 3, RowVar is 4, and
                ' Preserve keeps the loaded break factors.
                _crossTab.Bp(1).NumVars = _crossTab.NumBreakVars + 2
                ReDim Preserve _crossTab.Break(_crossTab.Bp(1).NumVars)
                If yVarCounts(1) > 0 Then
                    BreakVariableLoader.ComputeVariableRanges(yVarCounts(1), colLevels, _crossTab.ByCvars, _panel)
                End If
                If yVarCounts(2) > 0 Then
                    BreakVariableLoader.ComputeVariableRanges(yVarCounts(2), rowLevels, _crossTab.ByRvars, _panel)
                End If
                _crossTab.ColVar = _crossTab.NumBreakVars + 1
                _crossTab.RowVar = _crossTab.NumBreakVars + 2
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(894348))
                _crossTab.ColVarString = ""
                _crossTab.RowVarString = ""
                If _crossTab.Bp(1).Freq.VarNo > 0 Then
                    _calcState.HasFreqVar = 1
                    _calcState.FreqVarLabel = StringTable.GetString(941583) & CellWriter.GetVariableName(_crossTab.Bp(1).VariableNames, 0, 0, _crossTab.Bp(1).Freq.VarNo)
                Else
                    _calcState.HasFreqVar = 0
                    _calcState.FreqVarLabel = ""
                End If
                Dim colIndex, rowIndex As Integer
                ' Each column variable is paired with each row variable, so 2 column and 3 row
                ' variables give 6 sections, each written by CalculateCrossTab.
                For colIndex = 1 To _crossTab.Bp(1).NumYVars
                    _crossTab.Break(_crossTab.ColVar) = CType(_crossTab.ByCvars(colIndex).Clone(), Factors.FactorType)
                    For rowIndex = 1 To _crossTab.Bp(2).NumYVars
                        ' The title lines are cleared so text from the previous pair does not
                        ' carry into this one.
                        _document.Ptt.Line2a = ""
                        _document.Ptt.Line3a = ""
                        _document.Ptt.Line3b = ""
                        _crossTab.Break(_crossTab.RowVar) = CType(_crossTab.ByRvars(rowIndex).Clone(), Factors.FactorType)
                        ProgressReporter.DoEvents()
                        ' The summary is rebuilt for each pair because Break now holds different
                        ' column and row factors. It supplies NumBreaks, BreakLabels and
                        ' BreakRows, which CalculateCrossTab reads.
                        SummaryStatistics.ComputeBreakSummary(_crossTab.Bp(1), _crossTab.Break, _crossTab.BreakValues, _crossTab.BreakCounts, _crossTab.BreakLabels, _crossTab.BreakRows, _panel)
                        ' The output width follows the group count, for example 4 break groups
                        ' give a width of 10.
                        ReportSettings.PageLayout.OutputWidth = _crossTab.Bp(1).NumBreaks + 6
                        If _crossTab.Bp(1).Freq.VarNo > 0 Then
                            _document.Ptt.Line1a = StringTable.GetString(569377)
                            _document.Ptt.Line1b = CellWriter.GetVariableName(_crossTab.Bp(1).VariableNames, 0, 0, _crossTab.Bp(1).Freq.VarNo)
                        End If
                        If _crossTab.Bp(1).NumBreakVars > 0 Then
                            _document.Ptt.Line2a = StringTable.GetString(796394)
                        End If
                        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1068505))
                        _crossTab.RowVarString = CellWriter.GetVariableName(_crossTab.Bp(1).VariableNames, 0, 0, _crossTab.ByRvars(rowIndex).Var.VarNo)
                        _crossTab.ColVarString = CellWriter.GetVariableName(_crossTab.Bp(1).VariableNames, 0, 0, _crossTab.ByCvars(colIndex).Var.VarNo)
                        _crossTab.SectionAddShort = _crossTab.RowVarString & StringTable.GetString(560761) & _crossTab.ColVarString
                        CalculateCrossTab()
                        ' The first failing pair stops all remaining pairs.
                        If _crossTab.ErrorFlag <> 0 Then
                            GoTo L3
                        End If
                    Next
                Next
        End Select

        If _crossTab.ErrorFlag <> 0 Then
            GoTo L3
        End If
        ReportSettings.PageCount = _pageCount
        ReportSettings.ColumnCount = _columnCount
        ' Section slots are reserved and the settings report is written only after every table has
        ' been produced without error.
        ReportPrinter.ReserveSectionSlots(0, _rulerCount, _sections, _labels)
        _panel.WriteProcSettingsReport(1, _document)
' L1 is the exit shared by normal completion and by the L2 error path.
L1:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
' L2 handles unexpected runtime errors, then resumes at L1 so the page display is still refreshed.
L2:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume L1
' L3 handles validation and LoadReport failures by showing FormError, then the sub ends.
L3:
        Cursor.Current = Cursors.Default
        MsgBox(_crossTab.FormError, MsgBoxStyle.OkOnly)
    End Sub

    ''' <summary>
    ''' Writes one report for each break group of the current pair of variables, from the group's
    ''' two-by-two table of paired responses: rows the row variable's two values, columns the
    ''' column variable's.
    ''' </summary>
    Private Sub CalculateCrossTab()
        Dim counts(,) As Double = Nothing
        Dim rowNames() As String = Nothing
        Dim colNames() As String = Nothing
        ' Both titles are set once for the pair, and every group report below shares them.
        _calcState.RowTitle = _crossTab.RowVarString
        _calcState.ColumnTitle = _crossTab.ColVarString
        For group As Integer = 1 To _crossTab.Bp(1).NumBreaks
            ' The counts are rebuilt for this group only, indexed 1 to 2 on each side: the first
            ' index follows RowVar and the second follows ColVar.
            SummaryStatistics.CountCrossTable(_crossTab.Bp(1), _crossTab.Break, _crossTab.ColVar, _crossTab.RowVar, _crossTab.BreakRows, group, counts, rowNames, colNames)
            ' Without break variables, Line2b is not touched here.
            If _crossTab.Bp(1).NumBreakVars > 0 Then _document.Ptt.Line2b = _crossTab.BreakLabels(group)
            With _calcState.InputRecord
                .Count11 = counts(1, 1)
                .Count12 = counts(1, 2)
                .Count21 = counts(2, 1)
                .Count22 = counts(2, 2)
                ' For counts 4, 6, 1, 9 the row totals are 10 and 10 and Total is 20.
                .Row1Total = .Count11 + .Count12
                .Row2Total = .Count21 + .Count22
                .Total = .Row1Total + .Row2Total
            End With
            LoadReport()
            If _crossTab.ErrorFlag <> 0 Then Exit Sub
        Next group
    End Sub
End Class
End Namespace
