' Reads a Deming regression setup from an indexed array of settings records, computes the
' regression and writes text sections and plots for each grouping level into a report document.
' BuildReport keeps the settings and panel in fields and resolves the Y variable, the X variable
' and at most one grouping variable. It then copies output flags, alpha levels and number formats
' from fixed settings indices and calls ComputeDemingRegression. Each grouping level gets its own
' section followed by a page-break request, and the panel finally writes the settings report.
' State passes between the calls through class fields, apart from the group index.
Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport2
    Dim _sectionSpacing As Integer
    Dim _errorMessage As String
    Dim _panel As FENBEFEN.PanelFrm
    Dim _textDocument As ReportTypes.HeType
    Dim _totalRows As Integer
    Dim _pageCount As Integer
    Dim _plotSettings() As ReportTypes.CellRecord
    Dim _cellValues() As Object
    Dim _startRow As Integer
    Dim _endRow As Integer
    Dim _rulers() As ReportTypes.RulerType
    Dim _sectionIndex As Integer
    Dim _sections() As ReportTypes.SectionListType
    Dim _valueColumnIndex As Integer
    Dim _groupIndex As Integer
    Dim _plotParams As ScatterPlots.SpInParmsType
    Dim _axisLabels As ReportTypes.AxisSettingsType
    Dim _regression As Regression.DemingRegType
    Dim _outputRow As Integer
    Dim _tableRowIndex As Integer
    Dim _columnCount As Integer
    Dim _rowIndex As Integer
    Dim _lineCount As Integer
    Dim _pageRowCount As Integer
    Dim _noteRow As Integer
    Dim _headerRow As Integer
    Dim _footerRow As Integer
    Dim _spacingRow As Integer
    Dim _numberFormat As ReportTypes.DecimalFormatType
    Dim _xColumnName As String
    Dim _yColumnName As String
    Dim _groupColumnName As String
    Dim _plotIndex As Integer
    Dim _markerIndex As Integer
    Dim _labelIndex As Integer
    Dim _groupNames() As String
    Dim _rowLabels() As String
    Dim _columnLabels() As String
    Dim _messageTexts() As String
    ''' <summary>
    ''' Runtime errors jump to L1, which shows a fatal error and resumes at L0 so the page display
    ''' is still refreshed; validation failures jump to L2, which resets the cursor and shows
    ''' _errorMessage without refreshing the display.
    ''' </summary>
    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef settings() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim varNumbers() As Integer
        Dim varLimit As Integer = 396
        Dim C As Integer
        ReportSettings.RulerCounter = 0
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        _plotSettings = settings
        _panel = panel
        On Error GoTo L1
        ValueTools.LoadMessages(procedureId, _messageTexts)
        ReportPrinter.InitializeRuler(_textDocument.TitleRuler)
        InitRulers()
        ' Only the IV input kind is resolved here. Any other kind leaves YVars as it stands. Only
        ' the first parsed index is used even when NumYVars is larger.
        Select Case _regression.Y_InputType
            Case Is = Regression.InputKind.IV
                SpecParser.ParseIndexList(1, _plotSettings(3).Values(0), ReportSettings.SheetColumnCount, _regression.NumYVars, varNumbers, False, "")
                ' An empty or unparseable index list gives zero variables and stops the report
                ' with a message.
                If _regression.NumYVars < 1 Then _errorMessage = StringTable.GetString(997236) : GoTo L2
                ReDim _regression.YVars(1)
                _regression.YVars(1).Var.VarNo = varNumbers(1)
                ColumnWriter.ResolveVariable(_regression.YVars(1))
                _regression.YVars(1).Var.DataType = CellWriter.GetDataType(_regression.YVars(1).Var.VarNo)
        End Select
        Select Case _regression.X_InputType
            Case Is = Regression.InputKind.IV
                ' Same resolution as for Y, but the X index list comes from settings record 13.
                SpecParser.ParseIndexList(1, _plotSettings(13).Values(0), ReportSettings.SheetColumnCount, _regression.NumXVars, varNumbers, False, "")
                If _regression.NumXVars < 1 Then _errorMessage = StringTable.GetString(997382) : GoTo L2
                ReDim _regression.XVars(1)
                _regression.XVars(1).Var.VarNo = varNumbers(1)
                ColumnWriter.ResolveVariable(_regression.XVars(1))
                _regression.XVars(1).Var.DataType = CellWriter.GetDataType(_regression.XVars(1).Var.VarNo)
        End Select
        CellWriter.ReadVariables(_plotSettings(20).Values(0), 0, 0, _regression.NumGroupingVars, _regression.GroupingVars)
        ' Zero grouping variables is allowed (one ungrouped level), but more than one is rejected.
        If _regression.NumGroupingVars > 1 Then _errorMessage = StringTable.GetString(943861) : GoTo L2
        If _regression.NumGroupingVars > 0 Then _regression.GroupingVars(1).Var.DataType = CellWriter.GetDataType(_regression.GroupingVars(1).Var.VarNo)
        _outputRow = CInt(_plotSettings(40).Values(0))
        _tableRowIndex = CInt(_plotSettings(41).Values(0))
        _rowIndex = CInt(_plotSettings(44).Values(0))
        _columnCount = CInt(_plotSettings(42).Values(0))
        ' Setting 43 is a confidence level in percent, so 95 gives Alpha_CI = 1 - 95/100 = 0.05.
        _regression.Alpha_CI = 1 - MathHelper.ReadDouble(_plotSettings(43).Values(0)) / 100
        ' Values not strictly between 0 and 1 fall back to 0.05. For example, 100 percent gives 0
        ' and -20 percent gives 1.2, and both become 0.05.
        _regression.Alpha_CI = If(_regression.Alpha_CI <= 0, 0.05, If(_regression.Alpha_CI >= 1, 0.05, _regression.Alpha_CI))
        ' Unlike the confidence level, setting 49 is read directly as a probability and gets the
        ' same 0.05 fallback.
        _regression.Alpha_Test = MathHelper.ReadDouble(_plotSettings(49).Values(0))
        _regression.Alpha_Test = If(_regression.Alpha_Test <= 0, 0.05, If(_regression.Alpha_Test >= 1, 0.05, _regression.Alpha_Test))
        _noteRow = CInt(_plotSettings(50).Values(0))
        _groupIndex = CInt(_plotSettings(70).Values(0))
        _valueColumnIndex = CInt(_plotSettings(71).Values(0))
        ' _sectionSpacing is 0 while the formats are read and is set to 1 once they are done.
        _sectionSpacing = 0
        With _numberFormat
            .Beta = .GetFormat(_plotSettings(80).Values(0), _sectionSpacing)
            .SD = .GetFormat(_plotSettings(81).Values(0), _sectionSpacing)
            .Mean = .GetFormat(_plotSettings(85).Values(0), _sectionSpacing)
            .Predicted = .GetFormat(_plotSettings(86).Values(0), _sectionSpacing)
            .Resid = .GetFormat(_plotSettings(87).Values(0), _sectionSpacing)
            .ConfLevel = .GetFormat(_plotSettings(83).Values(0), _sectionSpacing)
            .Prob = .GetFormat(_plotSettings(82).Values(0), _sectionSpacing)
            .Alpha = .GetFormat(_plotSettings(84).Values(0), _sectionSpacing)
            .Tau = .GetFormat(_plotSettings(88).Values(0), _sectionSpacing)
            .ZValue = .GetFormat(_plotSettings(89).Values(0), _sectionSpacing)
            .COV = .GetFormat(_plotSettings(91).Values(0), _sectionSpacing)
        End With
        _sectionSpacing = 1
        _regression.AlphaTStr = ValueFormatter.FormatValue(_regression.Alpha_Test, _numberFormat.Alpha)
        ' Converts back to a percent for display: Alpha_CI 0.05 is formatted as 95.
        _regression.AlphaCIStr = ValueFormatter.FormatValue(100 * (1 - _regression.Alpha_CI), _numberFormat.ConfLevel)
        _headerRow = CInt(_plotSettings(100).Values(0))
        _footerRow = CInt(_plotSettings(106).Values(0))
        _spacingRow = CInt(_plotSettings(107).Values(0))
        ReportSettings.PageLayout.LineCount = 0
        _textDocument.Ptt.Title = StringTable.GetString(1178088)
        ComputeDemingRegression()
        ' ComputeDemingRegression reports failure only through _errorMessage, so any non-empty
        ' text ends the report here.
        If Len(_errorMessage) > 0 Then GoTo L2
        ReportPrinter.ResetDocument(_textDocument)
        ' The integer settings act as on/off flags, where any nonzero value enables the section.
        ' This combined plot is built once, before the per-group sections.
        If _footerRow Then BuildGroupedDemingPlot()
        For C = 1 To _regression.NumGroupingLevels
            ' The group subtitle is set only when there are several levels, so an ungrouped run
            ' keeps the plain title.
            If _regression.NumGroupingLevels > 1 Then
                _textDocument.Ptt.Line2a = StringTable.GetString(111410)
                _textDocument.Ptt.Line2b = _regression.GroupingLabels(C)
            End If
            ' A group with a nonzero BetaError, or with 3 or fewer observations, gets only its
            ' header and no statistics or plots.
            If _regression.Group(C).BetaError = 0 Then
                ' Plot, marker and label counters restart at 0 for every group.
                _plotIndex = 0
                _markerIndex = 0
                _labelIndex = 0
                If _outputRow Then WriteRegressionTable(C)
                If _regression.Group(C).N > 3 Then
                    If _tableRowIndex Then WriteSummaryStatistics(C)
                    If _rowIndex Then WriteTauTest(C)
                    If _columnCount Then WriteRegressionEstimates(C)
                    If _noteRow Then WriteResidualRows(C)
                    If _headerRow Then
                        BuildGroupPlot(1, C)
                    End If
                    If _spacingRow Then BuildGroupPlot(3, C)
                Else
                    WriteGroupHeader(C)
                End If
            Else
                WriteGroupHeader(C)
            End If
            ' After every group the flag is set to -1 (True) and the printer is asked for a page
            ' break.
            ReportSettings.PageLayout.PageBreakFlag = -1
            ReportPrinter.InsertPageBreakIfNeeded(_textDocument)
        Next C
        _panel.WriteProcSettingsReport(1, _textDocument)
' Shared exit for normal completion and for the error path through Resume.
L0:     ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Windows.Forms.Cursors.Default
        Exit Sub
' Resume L0 clears the error state so that the refresh at L0 still runs.
L1:     Cursor.Current = Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()
        Resume L0
L2:     Cursor.Current = Windows.Forms.Cursors.Default
        MsgBox(_errorMessage)
    End Sub
End Class
End Namespace
