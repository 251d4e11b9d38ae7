' Runs one analysis report from an array of settings records: each record index holds one option,
' and its first value is read. RunAnalysis builds number formats, works out which columns to
' analyse and whether factors apply, then makes either one pass or one pass per column. Each pass
' reloads its options through LoadInputParameters, computes averages and writes the enabled pages
' through UpdateNotes. These methods share state through class fields such as _chartStyles,
' _tableColumns, _showFactorNames and _resultCode, so _chartStyles and _numberFormats must be set
' before any pass reads them.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder20
    Friend Sub RunAnalysis(ByRef procedureNo As Integer, ByRef records() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        ' Every later record lookup, in this method and in LoadInputParameters, goes through this
        ' stored array.
        _chartStyles = records
        ' The formats are built with alignment 0. It is set to 1 before LoadInputParameters passes
        ' it to EigenSolver.PopulateWorksheet.
        _defaultAlign = 0

        With _numberFormats
            .Mean = .GetFormat(_chartStyles(122).Values(0), _defaultAlign)
            .SD = .GetFormat(_chartStyles(123).Values(0), _defaultAlign)
            .Prob = .GetFormat(_chartStyles(124).Values(0), _defaultAlign)
            .TS = .GetFormat(_chartStyles(125).Values(0), _defaultAlign)
            .Rank = .GetFormat(_chartStyles(126).Values(0), _defaultAlign)
            .DF = .GetFormat(_chartStyles(128).Values(0), _defaultAlign)
            .AlphaTitle = .GetFormat(_chartStyles(129).Values(0), _defaultAlign)
        End With

        ' The correlation matrices keep their own copies of the mean, test-statistic and
        ' probability formats.
        _correlationMatrices.MeanFormat = _numberFormats.Mean
        _correlationMatrices.TsFormat = _numberFormats.TS
        _correlationMatrices.ProbFormat = _numberFormats.Prob
        _defaultAlign = 1

        Dim sampleCount, effectSize, power As Double
        Dim factorNo, itemNo, varNo As Integer
        effectSize = 1.66
        sampleCount = 4
        power = Probabilities.Evaluate(sampleCount, effectSize)

        _notesPanel = panel
        ReportPrinter.InitializeRuler(_reportSection.TitleRuler)

        MatrixPrinter.ResetPrintType(_matrixPrintMode)
        EigenSolver.InitializeData(_correlationMatrices)

        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        LoadRulerDefaults()
        ' Only failures from here on reach ErrorManova. Errors in the set-up steps above are not
        ' sent to that handler.
        On Error GoTo ErrorManova
        ValueTools.LoadColumnHeaders(procedureNo, _columnHeaders)
        ReportPrinter.ResetDocument(_reportSection)
        _factorIndex = _chartStyles(10).Values(0)
        _rankOffset = _chartStyles(11).Values(0)
        _sectionEnd = _chartStyles(48).Values(0)
        ' The value in record 48 decides where the column list comes from. With 0, it comes from
        ' record 1 and the factors are read. With any other value, it comes from record 50 and
        ' FactorCount is cleared, which rules out the factor branches below.
        Select Case _chartStyles(48).Values(0)
            Case 0
                SpecParser.ParseIndexList(1, _chartStyles(1).Values(0), ReportSettings.SheetColumnCount, _tableColumns, _rankCounts, False, "")
                ColumnWriter.ReadFactors(_factorLevels, 2, 0, _data.FactorCount, _chartStyles)
            Case Else
                SpecParser.ParseIndexList(1, _chartStyles(50).Values(0), ReportSettings.SheetColumnCount, _tableColumns, _rankCounts, False, "")
                _data.FactorCount = 0
        End Select

        ' The number of parsed columns picks the mode. Zero columns shows a message. One column
        ' needs at least one factor. With several columns and FactorCount 0, _showFactorNames
        ' stays 0 and a single pass covers all columns.
        Select Case _tableColumns
            Case 0
                _captionText = StringTable.GetString(798371)
                GoTo L2900
            Case 1
                If _data.FactorCount < 1 Then
                    _captionText = StringTable.GetString(892456)
                    GoTo L2900
                End If
                _showFactorNames = 1
                ' ReDim to the count gives an upper bound equal to the count. The loop fills
                ' elements 1 to _tableColumns and leaves element 0 unused.
                ReDim _factorTypes(_tableColumns)
                For factorNo = 1 To _tableColumns
                    With _factorTypes(factorNo).Var
                        .VarNo = _rankCounts(factorNo)
                    End With
                    ColumnWriter.ResolveVariable(_factorTypes(factorNo))
                Next factorNo
            Case Else
                If _data.FactorCount > 0 Then
                    _showFactorNames = 1
                    ReDim _factorTypes(_tableColumns)
                    For itemNo = 1 To _tableColumns
                        With _factorTypes(itemNo).Var
                            .VarNo = _rankCounts(itemNo)
                        End With
                        ColumnWriter.ResolveVariable(_factorTypes(itemNo))
                    Next itemNo
                Else
                    _showFactorNames = 0
                    ReDim _correlationMatrices.PairIndex(_tableColumns)
                    ReDim _factorTypes(_tableColumns)
                    For varNo = 1 To _tableColumns
                        With _factorTypes(varNo).Var
                            .VarNo = _rankCounts(varNo)
                        End With
                        ColumnWriter.ResolveVariable(_factorTypes(varNo))
                    Next varNo
                End If
        End Select

        _cellIndex = 0
        ReportSettings.PageLayout.OutputWidth = 100

        ' Without factors there is one pass with _resultCode 1. Otherwise the loop variable
        ' _resultCode marks the current column, and UpdateNotes compares it with _tableColumns.
        If _showFactorNames = 0 Then
            _resultCode = 1
            LoadInputParameters()

            GetPlotSequence()
            ' A non-empty caption set while reading the data stops the run and shows that caption
            ' instead of a report.
            If Len(_captionText) > 0 Then GoTo L2900
            If _data.ValidCount > 0 Then
                ComputeAverages()
                ' Sample means feed three later consumers: the Kruskal-Wallis output under
                ' _showKruskalWallis, SaveGroupData and SaveResidualsToSheet.
                If _showKruskalWallis <> 0 Or _storeGroupData <> 0 Or _correlationMatrices.SaveResiduals <> 0 Then ComputeSampleMeans()
                If _storeGroupData <> 0 Then SaveGroupData()
                ReportSettings.PageLayout.OutputWidth = 100
                If _cellIndex = 0 Then InitializePage()
                _reportSection.Ptt.Line1b = _formattedText
                UpdateNotes()
            End If

        Else
            ' Each column starts with fresh storage settings and zeroed counters, so counts from
            ' the previous column do not carry over.
            For _resultCode = 1 To _tableColumns
                With _storageMode
                    .NumSV = 2
                    .IDstr = StringTable.GetString(892529)
                    .FirstCol = 131
                    .DesCol = 132
                    .NCols = New Integer(.NumSV) {}
                    .NCols(1) = 1
                    .NCols(2) = 1
                    AssignStorageColumns(_storageMode, _chartStyles)
                    ' In factor mode, the residual-saving flag comes from the number of storage
                    ' columns that AssignStorageColumns set up.
                    _correlationMatrices.SaveResiduals = .NumSVC
                End With
                _data.RowCount = 0
                _data.ValidCount = 0
                _data.MissingCount = 0
                _data.GroupCount = 0
                _data.GroupLabel = ""
                LoadInputParameters()
                GetPlotSequence()
                If Len(_captionText) > 0 Then GoTo L2900
                If _data.ValidCount > 0 Then
                    ComputeAverages()
                    If _showKruskalWallis <> 0 Or _storeGroupData <> 0 Or _correlationMatrices.SaveResiduals <> 0 Then ComputeSampleMeans()
                    If _storeGroupData <> 0 Then SaveGroupData()
                    ReportSettings.PageLayout.OutputWidth = 100
                    If _cellIndex = 0 Then InitializePage()
                    _reportSection.Ptt.Line1b = _formattedText
                    UpdateNotes()
                End If
            Next

        End If

        ' Runs once, after every pass has finished.
        ReportPrinter.ReserveSectionSlots(0, _rulerCount, _sectionList, _columnHeaders)
        _notesPanel.WriteProcSettingsReport(1, _reportSection)

' Both normal completion and the error handler end here, so the page display is refreshed and the
' cursor restored.
L0:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub

ErrorManova:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume L0

' The early exits only show the caption and restore the cursor. The page display is not refreshed
' on this path.
L2900:
        Cursor.Current = Cursors.Default
        MsgBox(_captionText)

    End Sub

    ''' <summary>
    ''' Appends a note, then writes each page whose flag LoadInputParameters set, in a fixed order.
    ''' It is called once per pass that has valid data.
    ''' </summary>
    Private Sub UpdateNotes()
        With _notesPanel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(798108))
        End With
        If _showNormalityTests <> 0 Then
            BuildNormalityPage()
            BuildFTestPage()
        End If

        If _showMeanPlot <> 0 Then
            _reportSection.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(_endRow, StringTable.GetString(800610), 101, 118, 9,
                _summaryValues, _rulerCount, _columnHeaders, _rulers, _sectionList, _reportSection)
        End If

        If _showPageOne <> 0 Then BuildPageOne()
        If _showSampleTable <> 0 Then BuildSampleTablePage()
        If _showHomogeneity <> 0 Then BuildHomogeneityPage()
        ' WriteSections runs before BuildGroupStatsPage whenever the group statistics page is on.
        If _showGroupStats <> 0 Then
            WriteSections()
            BuildGroupStatsPage()
        End If

        If _showKruskalWallis <> 0 Then WriteKruskalWallisTest()
        ' _sectionEnd holds the record 48 selector, so this report is written only when the column
        ' list came from record 1.
        If _sectionEnd = 0 Then WriteSupportVectorReport()
        If _storeGroupData <> 0 Then
            _reportSection.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(_startRow, StringTable.GetString(806550), 120, 119, 9, _
                _summaryLabels, _rulerCount, _columnHeaders, _rulers, _sectionList, _reportSection)
        End If

        If _correlationMatrices.SaveResiduals <> 0 Then SaveResidualsToSheet()
        If _statsResult.PageFlag <> 0 Then BuildPage()

        ReportSettings.PageLayout.PageBreakFlag = -1
        ' A page break is inserted only in factor mode and only between columns. For example, with
        ' _tableColumns 3, breaks follow the passes for columns 1 and 2 but not column 3.
        If _showFactorNames <> 0 And _resultCode < _tableColumns Then
            ReportPrinter.InsertPageBreakIfNeeded(_reportSection)
            ReportSettings.PageLayout.CurrentPage = 0
        End If
    End Sub

#Region "SubForm Loading"
    ''' <summary>
    ''' Runs at the start of every pass, so all display flags are re-read from the records each
    ''' time.
    ''' </summary>
    Private Sub LoadInputParameters()
        _showNormalityTests = _chartStyles(12).Values(0)
        _showPageOne = _chartStyles(13).Values(0)
        _showSampleTable = _chartStyles(14).Values(0)
        _showHomogeneity = _chartStyles(127).Values(0)
        _showGroupStats = _chartStyles(15).Values(0)
        _colorIndex = _chartStyles(88).Values(0)

        _showKruskalWallis = _chartStyles(16).Values(0)
        _storeGroupData = _chartStyles(17).Values(0)
        _showMeanPlot = _chartStyles(18).Values(0)

        ' The numeric arguments are record indices passed to PopulateWorksheet. The page flag is
        ' then read from position 19 of the resulting parameters.
        Call EigenSolver.PopulateWorksheet(87, 86, 85, _defaultAlign, 27, 1, 0, 19, 20, 21,
            81, 82, 83, 84, 22, 24, 25, 26, 23, 88, _chartStyles, _correlationMatrices)
        _statsResult.PageFlag = _correlationMatrices.ParamPos(19)
        _scatterPlotMode.ConnectPoints = _chartStyles(52).Values(0)

        ' The case range covers rows 1 through the count that CellWriter returns.
        _caseRowCount = CellWriter.GetCount()
        _firstRow = 1
        _lastRow = _caseRowCount

        _probThreshold = MathHelper.ReadDouble(_chartStyles(8).Values(0))
        ' The stored threshold comes from _correlationMatrices.ProbThreshold. The value just read
        ' from record 8 is used only for the alpha text.
        _statsResult.Threshold = _correlationMatrices.ProbThreshold
        _alphaText = Format(_probThreshold, _numberFormats.AlphaTitle)

        ' The tolerance from record 121 is formatted with the same AlphaTitle format as the alpha
        ' text.
        _tolerance = MathHelper.ReadDouble(_chartStyles(121).Values(0))
        _titleSuffix = Format(_tolerance, _numberFormats.AlphaTitle)
    End Sub
#End Region
End Class
End Namespace
