' Builds a two-stage regression report from option values held in the cell-record array, each read
' by a fixed index. It validates the variable lists, then lays them out in `_model.Vars` in the
' order response, optional intercept, exogenous, endogenous and instruments. For each response it
' reads data and computes the regression. When the resulting state allows, it then draws the
' selected residual plots and writes the selected tables in a fixed order. Helper methods share
' all state through class fields such as `_model`, `_plotSpecs`, `_report` and `_parentPanel`.
' Validation failures go to `ErrorExit`, while runtime errors go to `ErrorHandler`, which resumes
' at `NormalExit` to refresh the page display.
Namespace Reporting
Partial Friend NotInheritable Class TwoStageRegression


#Region "TwoStageRegression - Executive"

   Friend Sub WriteReport(ByRef procIndex As Integer, ByRef plotSpecs() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)

      ' Maps format slots 1 to 9 onto the cell-record indices that hold each slot's decimal
      ' setting; element 0 is unused.
      Dim arr(9) As Integer
      Dim i, j As Integer
      Dim BetaRow, RowName As Integer
      Dim histTitle, histLabel, probLabel As String

      ' Kept in fields so that `ReadData`, `ComputeRegression`, the plotting routines and the
      ' table writers can reach them without parameters.
      _plotSpecs = plotSpecs
      _parentPanel = panel
      Call ReportPrinter.InitializeRuler(_report.TitleRuler)

      System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
      ReportSettings.RulerCounter = 0
      ReDim _groupNames(4)
      ReDim _sectionNames(4)

      ' Only statements from here on are covered by the error handler.
      On Error GoTo ErrorHandler

      Call LoadLabels()

      _nameOption = CInt(_plotSpecs(210).ParagraphValues(0))

      ' Record 1 supplies `_model.YVars` and `_responseCount`, record 2 `XexVars`, record 3
      ' `VenVars` and record 4 `XivVars`; the counts are tested right below.
      Call CellWriter.ReadVariables(_plotSpecs(1).ParagraphValues(0), 0, 0, _responseCount, _model.YVars)
      Call CellWriter.ReadVariables(_plotSpecs(2).ParagraphValues(0), 0, 0, _model.NumXexVars, _model.XexVars)
      Call CellWriter.ReadVariables(_plotSpecs(3).ParagraphValues(0), 0, 0, _model.NumVenVars, _model.VenVars)
      Call CellWriter.ReadVariables(_plotSpecs(4).ParagraphValues(0), 0, 0, _model.NumXivVars, _model.XivVars)

      ' A value of 0 turns the intercept on; any other value turns it off. `Intercept` is kept as
      ' 1 or 0 because it is added directly into counts and loop bounds.
      Select Case _plotSpecs(5).ParagraphValues(0)
         Case 0
            _model.Intercept = 1
         Case Else
            _model.Intercept = 0
      End Select

      ' Exactly one response is accepted, and the endogenous and instrument lists must each be
      ' non-empty; the exogenous list may be empty.
      If _responseCount = 0 Then
         _errorMessage = StringTable.GetString(1333443)
         GoTo ErrorExit
      End If

      If _responseCount > 1 Then
         _errorMessage = StringTable.GetString(1333542)
         GoTo ErrorExit
      End If

      If _model.NumVenVars = 0 Then
         _errorMessage = StringTable.GetString(1333621)
         GoTo ErrorExit
      End If

      If _model.NumXivVars = 0 Then
         _errorMessage = StringTable.GetString(1333744)
         GoTo ErrorExit
      End If


      _printDecimals = CInt(_plotSpecs(211).ParagraphValues(0))

      ' An option value of 1 selects zero decimals; every other value selects two.
      If _printDecimals = 1 Then
         _printDecimals = 0
      Else
         _printDecimals = 2
      End If

      arr(1) = 190
      arr(2) = 195
      arr(3) = 191
      arr(4) = 192
      arr(5) = 193
      arr(6) = 194
      arr(7) = 196
      arr(8) = 197
      arr(9) = 198


      ' A record value of 0 picks a default format chosen by `_printDecimals`; a value n above 0
      ' passes n-1 to `GetDecimalFormat`, so a setting of 3 passes 2.
      For j = 1 To 9
         _lineCount = CInt(_plotSpecs(arr(j)).ParagraphValues(0))
         Select Case _lineCount
            Case 0
               If _printDecimals = 2 Then
                  _formatStrings(j) = StringTable.GetString(180486)
               Else
                  _formatStrings(j) = StringTable.GetString(2549)
               End If
            Case Else
               _formatStrings(j) = IndexHelper.GetDecimalFormat(_lineCount - 1, 20, True)
         End Select
      Next j


      ' With one response, an intercept, 2 exogenous, 1 endogenous and 3 instruments, `NumVars` is
      ' 8 and positions 1 to 8 of `Vars` are used.
      _model.NumVars = _responseCount + _model.Intercept + _model.NumXexVars + _model.NumVenVars + _model.NumXivVars
      ' `Preserve` keeps the parsed exogenous entries while widening the array.
      ReDim Preserve _model.XexVars(_model.NumVars)
      ReDim _model.Vars(_model.NumVars)
      ReDim _model.Collab(_model.NumVars)
      ReDim _model.TypeStr(_model.NumVars + 1)
      i = 1
      _model.iXex_First = 0
      _model.iXex_Last = 0
      _model.iXiv_First = 0
      _model.iXiv_Last = 0
      _model.iVen_First = 0
      _model.iVen_Last = 0
      _model.iY = 1
      _model.Vars(i) = _model.YVars(_model.iY).Clone
      ' `VarId` tags each position's role: 1 response, 2 intercept, 3 exogenous, 4 endogenous, 5
      ' instrument.
      _model.Vars(i).Var.VarId = 1
      If _model.Intercept Then
         'The intercept is the first X variable
         i = i + 1
         ' The intercept opens the exogenous range with `VarNo` 0, so it adds nothing to
         ' `_columnCount` below.
         _model.iXex_First = i
         _model.iXex_Last = i
         With _model.Vars(i)
            .Var.VarNo = 0
            .VarName = StringTable.GetString(387269)
            .VarLabel = StringTable.GetString(387269)
            .Var.VarId = 2
         End With
         _model.TypeStr(i) = StringTable.GetString(1333871)
      End If

      For j = 1 To _model.NumXexVars
         i = i + 1
         If j = 1 Then
            ' With an intercept, `iXex_First` stays on the intercept slot; in the 8-variable
            ' example the exogenous range is 2 to 4.
            If _model.Intercept = 0 Then _model.iXex_First = i
         End If
         _model.iXex_Last = i
         _model.Vars(i) = _model.XexVars(j).Clone
         _model.Vars(i).Var.VarId = 3
         _model.TypeStr(i) = StringTable.GetString(1333871)
      Next j


      For j = 1 To _model.NumVenVars
         i = i + 1
         ' In the 8-variable example, endogenous occupies 5 to 5, and the instrument loop below
         ' then fills 6 to 8.
         If j = 1 Then _model.iVen_First = i
         _model.iVen_Last = i
         _model.Vars(i) = _model.VenVars(j).Clone
         _model.Vars(i).Var.VarId = 4
         _model.TypeStr(i) = StringTable.GetString(1333890)
      Next j

      For j = 1 To _model.NumXivVars
         i = i + 1
         If j = 1 Then _model.iXiv_First = i
         _model.iXiv_Last = i
         _model.Vars(i) = _model.XivVars(j).Clone
         _model.Vars(i).Var.VarId = 5
         _model.TypeStr(i) = StringTable.GetString(1333911)
      Next j

      _variableIndex = 0

      _rowWeight = 1.0#


      'Set column names
      _model.Collab(0) = _labelTable(32)
      ReDim _model.VT(_model.NumVars)
      _columnCount = 0
      For i = 1 To _model.NumVars
         _model.Collab(i) = ColumnWriter.FormatFactor(_model.Vars(i), _nameOption, 0)
         _model.VT(i) = _model.Vars(i).Var
         ' `_columnCount` ends as the largest `VarNo` among all positions.
         If _columnCount < _model.Vars(i).Var.VarNo Then _columnCount = _model.Vars(i).Var.VarNo
      Next i

      _showSummaryReport = CInt(_plotSpecs(213).ParagraphValues(0))
      _showOlsCoefficients = CInt(_plotSpecs(212).ParagraphValues(0))
      _showHausmanTest = CInt(_plotSpecs(225).ParagraphValues(0))
      _showFirstStage = CInt(_plotSpecs(226).ParagraphValues(0))
      _labelWidth = CInt(_plotSpecs(214).ParagraphValues(0))
      _showStructuralEquation = CInt(_plotSpecs(215).ParagraphValues(0))
      _showDetails = CInt(_plotSpecs(223).ParagraphValues(0))
      _showOlsSummary = CInt(_plotSpecs(216).ParagraphValues(0))
      _showEstimates = CInt(_plotSpecs(222).ParagraphValues(0))
      _showResidualHistogram = CInt(_plotSpecs(232).ParagraphValues(0))
      _showResidualProbabilityPlot = CInt(_plotSpecs(231).ParagraphValues(0))
      _showResidualVsResponsePlot = CInt(_plotSpecs(233).ParagraphValues(0))
      _showResidualVsXPlots = CInt(_plotSpecs(234).ParagraphValues(0))


      ' The row-key table has a fixed 14 rows, and `_crossTab` has columns 0 and 1.
      _nonMissingCount = 14

      ReDim _rowKeys(_nonMissingCount)
      ReDim _crossTab(_nonMissingCount, 1)

      Call CellWriter.ParseColumnList(1, _plotSpecs(182).ParagraphValues(0), _rowKeys, _crossTab)
      Call CellWriter.ParseColumnList(2, _plotSpecs(183).ParagraphValues(0), _rowKeys, _crossTab)
      ' `_groupCount` becomes -1 as soon as a row whose key is at least `_responseCount` has a
      ' positive entry in column `_responseCount`; otherwise it stays 0.
      _groupCount = 0
      If _responseCount > 0 Then
         For j = 1 To _nonMissingCount
            If _rowKeys(j) >= _responseCount Then
               _rowStart = _crossTab(j, _responseCount)
               If _rowStart > 0 Then
                  _groupCount = -1
                  Exit For
               End If
            End If
         Next j
      End If


      _dataRowCount = CellWriter.GetCount()
      ' A data set with no rows is rejected before any report output is started.
      If _dataRowCount < 1 Then
         _errorMessage = _labelTable(27)
         GoTo ErrorExit
      End If

      _totalRows = _dataRowCount

      Call ProgressReporter.DoEvents()
      Call ReportPrinter.ResetDocument(_report)
      Call InitRulers()

      ' Because of the earlier checks, this loop runs once.
      For _responseIndex = 1 To _responseCount
         With _parentPanel
            Call NoteWriter.AppendText(.RichTextBox_Notes, _labelTable(143))
         End With
         Call ReadData()
         ' `ReadData` reports failure through a non-empty `_errorMessage`.
         If Len(_errorMessage) > 0 Then GoTo ErrorExit

         Call ComputeRegression()
         _sectionIndex = 0
         _bookmarkIndex = 0

         ' Plots and tables are produced only when `_filterState` is -1 and `_lineHeight` is 0 as
         ' left after `ComputeRegression`; otherwise this response adds no plots or tables here.
         If _filterState = -1 And _lineHeight = 0 Then
            Call ComputeResiduals()
            Call ProgressReporter.DoEvents()

            With _parentPanel
               Call NoteWriter.AppendText(.RichTextBox_Notes, _labelTable(140))
            End With

            If _showResidualVsResponsePlot <> 0 Then
               Call PlotScatter(0, 4, 124, 125, 210)
            End If

            If _showResidualVsXPlots <> 0 Then
               ' `BetaRow` skips position 1 (the response) and, when present, the intercept. With
               ' an intercept, 2 exogenous and 1 endogenous variable, `RowName` runs from 3 to 4.
               If _model.Intercept = 1 Then
                  BetaRow = 3
               Else
                  BetaRow = 2
               End If
               For RowName = BetaRow To _model.NumXexVars + _model.NumVenVars + _model.Intercept
                  Call ProgressReporter.DoEvents()
                  Call PlotScatter(RowName, 5, 24, 25, 210)
               Next RowName
            End If

            If _showResidualHistogram <> 0 Then
               histTitle = StringTable.GetString(897462) & _model.Collab(1)
               histLabel = StringTable.GetString(567891) & _model.Collab(1)
               ' The sort covers only the first `NumRowsNoMissing` values and is repeated before
               ' the probability plot.
               Call ArraySorter.Sort(_model.NumRowsNoMissing, _yValues)
               Call PlotRenderer.CreateHistogram("", _plotSpecs(254).ParagraphValues(0), CInt(_plotSpecs(255).ParagraphValues(0)), _plotSpecs(254).ListIndex, _sectionIndex, _sectionNames, _model.NumRowsNoMissing, _residualSums, histTitle, histLabel, _parentPanel)
               Call ProgressReporter.DoEvents()
            End If

            If _showResidualProbabilityPlot <> 0 Then
               probLabel = StringTable.GetString(567891) & _model.Collab(1)
               Call ArraySorter.Sort(_model.NumRowsNoMissing, _yValues)
               Call PlotRenderer.CreateProbPlot(_plotSpecs(258), _plotSpecs(259), _nameOption, _sectionIndex, _sectionNames, _model.NumRowsNoMissing, _yValues, probLabel, _parentPanel, 1, 0)
            End If

            Call ProgressReporter.DoEvents()

            ' Header fields are set once, so every table section written below shares them.
            _report.Ptt.Title = StringTable.GetString(1333932)
            _report.Ptt.Line1a = StringTable.GetString(583595)
            _report.Ptt.Line1b = _model.Collab(1)
            ReportSettings.PageLayout.PageBreakFlag = 0

            ' Tables appear in this fixed order, and each is gated by its own option flag.
            If _showSummaryReport <> 0 Then
               Call BuildSummaryReport()
            End If
            If _showOlsCoefficients <> 0 Then
               Call WriteOlsCoefficients()
            End If
            If _showStructuralEquation <> 0 Then
               Call WriteStructuralEquation()
            End If
            If _showHausmanTest <> 0 Then
               Call WriteHausmanTest()
            End If
            If _showFirstStage <> 0 Then
               Call WriteFirstStage()
            End If
            If _showOlsSummary <> 0 Then
               Call WriteOlsSummary()
            End If
            If _showEstimates <> 0 Then
               Call WriteEstimates()
            End If
         End If

         ' A picture section is written only if `_sectionIndex` is nonzero after the plotting
         ' calls.
         If _sectionIndex > 0 Then
            _report.FirstSectionTitle = 1
            Call ReportPrinter.WritePictureSection(_sectionIndex, _labelTable(138), 138, 139, 3, _sectionNames, _rulerPosition, _labelTable, _rulers, _sectionLists, _report)
         End If

         ' Page breaks separate responses and are never inserted after the last one.
         If _responseIndex < _responseCount Then
            ReportSettings.PageLayout.PageBreakFlag = -1
            Call ReportPrinter.InsertPageBreakIfNeeded(_report)
            ReportSettings.PageLayout.CurrentPage = 0
         End If
         Call ProgressReporter.DoEvents()
      Next _responseIndex

      ' Runs once, after all responses, and is followed by the procedure-settings report.
      Call ReportPrinter.ReserveSectionSlots(_groupCount, _rulerPosition, _sectionLists, _labelTable)
      Call _parentPanel.WriteProcSettingsReport(1, _report)

NormalExit:

      Call ReportPrinter.RefreshPageDisplay(True)
      System.Windows.Forms.Cursor.Current = Cursors.Default

      Exit Sub
' Restores the cursor, reports the fatal error, then resumes at `NormalExit` so the page display
' is still refreshed.
ErrorHandler:

      System.Windows.Forms.Cursor.Current = Cursors.Default
      Call StringSplitter.ShowFatalError()
      Resume NormalExit

' Validation failures arrive here; the message is shown and the Sub ends without a page refresh.
ErrorExit:
      System.Windows.Forms.Cursor.Current = Cursors.Default
      MsgBox(_errorMessage)

   End Sub

#End Region

End Class
End Namespace
